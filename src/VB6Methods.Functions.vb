' Provides VB6-compatible versions of conversion, math, string, date, type-inspection and
' message-box functions. Most take Object, unwrap VB6Variant values and class default members with
' GetDefaultMember6 or GetVB6VariantValue, and report Null or mismatched input through VB6Errors.
' After that they hand off to the Microsoft.VisualBasic runtime or System.Math. CDate6 and IsDate6
' share one chain of string rewrites tried in the same order: month names, dotted times, swapped
' day and month, then year-first order. StrConv6 routes from a public Object entry to private
' String and Byte() overloads that reshape bytes for vbUnicode and vbFromUnicode.
Imports System.IO
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    ''' <summary>
    ''' Same value as VB6's vbObjectError; user-defined error numbers are added to it.
    ''' </summary>
    Public Const VBObjectError6 As Integer = -2147221504

    ''' <summary>
    ''' CShort(True) is -1 in VB, so True gives 1 and False gives 0.
    ''' </summary>
    Public Function Abs6(value As Boolean) As Integer
        Return Math.Abs(CShort(value))
    End Function
    Public Function Abs6(value As SByte) As SByte
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Short) As Short
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Integer) As Integer
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Long) As Long
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Single) As Single
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Double) As Double
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As Decimal) As Decimal
        Return Math.Abs(value)
    End Function
    Public Function Abs6(value As String) As Double
        Return Math.Abs(CDbl(value))
    End Function
    ''' <summary>
    ''' Re-dispatches on the held value and wraps the result back into a variant with CVar6.
    ''' </summary>
    Public Function Abs6(value As VB6Variant) As VB6Variant
        Return CVar6(Abs6(value.Value))
    End Function
    Public Function Abs6(value As Object) As Object
        If TypeOf value Is Decimal Then
            ' we can't let the generic Double overload coerce a Decimal to Double,
            ' because that can flag RunTimeBinder exceptions in edge cases like
            ' Abs(CDec(922337203685477.5807))
            Return Abs6(CDec(value))
        Else
            ' Null is reported before any conversion. Every non-Decimal value, even a boxed Short
            ' such as -3, comes back as a Double (3.0).
            If IsNull6(value) Then VB6Errors.InvalidUseOfNull(Nothing)
            value = GetVB6VariantValue(value)
            Return Abs6(CDbl(value))
        End If
    End Function

    ''' <summary>
    ''' Returns the ParamArray array itself, so a call with no arguments gives a zero-length Object
    ''' array.
    ''' </summary>
    Public Function Array6(ParamArray args() As Object) As Object
        Return args
    End Function

    ''' <summary>
    ''' Strings are trimmed first, so " True " converts. A variant is unwrapped and converted
    ''' recursively, and anything else goes to CBool, where nonzero numbers are True.
    ''' </summary>
    Public Function CBool6(value As Object) As Boolean
        value = TrimString0(value)
        If IsNull6(value) Then VB6Errors.InvalidUseOfNull(Nothing)
        value = GetDefaultMember6(Of Boolean)(value)
        If TypeOf value Is VB6Variant Then
            Return CBool6(CType(value, VB6Variant).Value)
        Else
            Return CBool(value)
        End If
    End Function

    ''' <summary>
    ''' A variant is converted with CDbl6, and the Double is narrowed to Byte on return with VB's
    ''' round-half-to-even, so 2.5 gives 2 and 3.5 gives 4. Other values are trimmed and converted
    ''' implicitly; values outside 0 to 255 overflow.
    ''' </summary>
    Public Function CByte6(value As Object) As Byte
        If TypeOf value Is VB6Variant Then Return CDbl6(value)
        Return TrimString0(value)
    End Function

    Public Function CDate6(value As Object) As Date
        ' The return variable starts at the default date. It is passed ByRef to
        ' IsDateWithMonthNames, which fills it only when a month-name pattern matches.
        CDate6 = Nothing
        value = GetDefaultMember6(Of Date)(value)
        If IsDate(value) Then
            Return CDate(value)
        End If
        If TypeOf value Is String Then
            ' try to convert a string with month names like "Fri, Oct 23, 1998"
            If IsDateWithMonthNames(value, CDate6) Then
                Return CDate6
            End If
            ' try to convert a string with dots, like "10.01.2018" into CDate()
            Dim withColons As String = ReplaceDots(value)
            If withColons IsNot Nothing Then
                If IsDate(withColons) Then
                    Return CDate(withColons)
                Else
                    value = withColons
                End If
            End If
        End If
        ' try reversing day and month
        Dim reordered As String = ReverseDayMonth(value)
        If reordered IsNot Nothing AndAlso IsDate(reordered) Then
            Return CDate(reordered)
        End If
        ' try reversing year with month-day, i.e. ISO format
        reordered = ReverseYearMonthDay(value)
        If reordered IsNot Nothing AndAlso IsDate(reordered) Then
            Return CDate(reordered)
        End If
        If Not IsNumeric(value) Then
            VB6Errors.TypeMismatch(Nothing)
            Return EmptyDate6
        Else
            ' A number is a count of days from EmptyDate6, and the fraction is the time of day.
            ' For example, 1.5 gives EmptyDate6 plus one day and twelve hours.
            Dim days As Double = CDbl(value)
            Return EmptyDate6.AddDays(days)
        End If
    End Function

    ''' <summary>
    ''' Strings are trimmed before testing. An Empty variant gives 0, and an object variant converts
    ''' its default member recursively. A Date becomes its serial number through DateToDouble6, and
    ''' numeric text goes through CDbl. Null reports Invalid use of Null, and anything else reports
    ''' a type mismatch.
    ''' </summary>
    Public Function CDbl6(value As Object) As Double
        ' Nothing here is 0.0. It is what the Null branch returns after the error is reported.
        CDbl6 = Nothing
        value = TrimString0(value)
        If TypeOf value Is VB6Variant Then
            Dim var As VB6Variant = CType(value, VB6Variant)
            If var.IsEmpty Then Return Nothing
            If var.VarType = VB.VariantType.Object Then
                If var.Value Is Nothing Then VB6Errors.NullReference(Nothing)
                Return CDbl6(GetDefaultMember6(var.Value))
            Else
                value = TrimString0(var.Value)
            End If
        End If
        If TypeOf value Is Date Then
            Return DateToDouble6(value)
        ElseIf IsNumeric6_Optimized(value) Then
            Return CDbl(value)
        ElseIf Not IsNull6(value) Then
            VB6Errors.TypeMismatch(Nothing)
            Return Nothing
        Else
            VB6Errors.InvalidUseOfNull(Nothing)
            Return CDbl6
        End If
    End Function

    ''' <summary>
    ''' Mirrors CDbl6 but yields Decimal. A non-object variant recurses on its value, and a Date's
    ''' Double serial number is narrowed to Decimal on return.
    ''' </summary>
    Public Function CDec6(value As Object) As Decimal
        CDec6 = Nothing
        value = TrimString0(value)
        If TypeOf value Is VB6Variant Then
            Dim var As VB6Variant = CType(value, VB6Variant)
            If var.IsEmpty Then
                Return Nothing
            ElseIf var.VarType <> VB.VariantType.Object Then
                Return CDec6(var.Value)
            Else
                If var.Value Is Nothing Then VB6Errors.NullReference(Nothing)
                Return CDec6(GetDefaultMember6(var.Value))
            End If
        ElseIf TypeOf value Is Date Then
            Return DateToDouble6(value)
        ElseIf IsNumeric6_Optimized(value) Then
            Return CDec(value)
        ElseIf Not IsNull6(value) Then
            VB6Errors.TypeMismatch(Nothing)
            Return Nothing
        Else
            VB6Errors.InvalidUseOfNull(Nothing)
            Return CDec6
        End If
    End Function

    Public Function Choose6(index As Integer, ParamArray values As Object()) As Object
        ' Every value has its default member resolved, including the ones not chosen. For example,
        ' Choose6(2, "a", "b") picks position 1 and returns "b".
        For i As Integer = 0 To values.Length - 1
            values(i) = GetDefaultMember6(values(i))
        Next
        ' VB6's index is 1-based; Functions.Choose is 0-based. An index out of range gives Null.
        If index < 1 OrElse index > values.Length Then Return Null6
        Return Functions.Choose(Of Object)(index - 1, values)
    End Function

    Public Function CInt6(value As Object) As Integer
        If TypeOf value Is VB6Variant Then Return CDbl6(value)
        Return TrimString0(value)
    End Function

    ''' <summary>
    ''' Without a server name, types from the client assembly registered under the ProgID are
    ''' created directly with Activator, after VB6Utils.ParseClientAssembly has run. Otherwise, or
    ''' when the ProgID is not found there, the request goes to VB.CreateObject.
    ''' </summary>
    Public Function CreateObject6(progId As String, Optional serverName As String = "") As Object
        If String.IsNullOrEmpty(serverName) Then
            ' assembly?
            VB6Utils.ParseClientAssembly()
            Dim type As Type = Nothing
            If VB6Utils.TypesWithProgID.TryGetValue(progId, type) Then
                Return Activator.CreateInstance(type)
            End If
        End If
        Return VB.CreateObject(progId, serverName)
    End Function
    Public Function CreateObject6(progId As Object, Optional serverName As String = "") As Object
        Return CreateObject6(FixNullString0(progId), serverName)
    End Function

    Public Function CShort6(value As Object) As Short
        If TypeOf value Is VB6Variant Then Return CDbl6(value)
        Return TrimString0(value)
    End Function

    Public Function CSng6(value As Object) As Single
        If TypeOf value Is VB6Variant Then Return CDbl6(value)
        Return TrimString0(value)
    End Function

    ''' <summary>
    ''' Nothing and Empty give "". Null reports Invalid use of Null and returns Nothing. Variants
    ''' recurse on their value, and Byte() is decoded by ByteArrayToString6.
    ''' </summary>
    Public Function CStr6(value As Object) As String
        If value Is Nothing OrElse IsEmpty6(value) Then Return ""
        If IsNull6(value) Then
            VB6Errors.InvalidUseOfNull(Nothing)
            Return Nothing
        End If
        If TypeOf value Is VB6Variant Then
            Return CStr6(CType(value, VB6Variant).Value)
        ElseIf TypeOf value Is String Then
            Return value.ToString
        ElseIf TypeOf value Is Byte() Then
            Return ByteArrayToString6(value)
        Else
            ' An object gives its default member's text.
            Return CStr(GetDefaultMember6(value))
        End If
    End Function

    ''' <summary>
    ''' Wraps the number in a variant of Error subtype, which IsError6 recognises directly.
    ''' </summary>
    Public Function CVErr6(errNumber As Integer) As Object
        Return New VB6Variant(errNumber, VB.VariantType.[Error])
    End Function

    Public Function DoEvents6() As Integer
        ' Pending messages are processed, and the number of open forms is returned. The
        ' overload with milliseconds first blocks the calling thread for that long.
        Application.DoEvents()
        Return Application.OpenForms.Count
    End Function
    Public Function DoEvents6(milliseconds As Integer) As Integer
        Threading.Thread.Sleep(milliseconds)
        Return DoEvents6()
    End Function

    ''' <summary>
    ''' A directory gives its creation time. A file goes to VB.FileDateTime, which reports the last
    ''' write time.
    ''' </summary>
    Public Function FileDateTime6(pathName As String) As Date
        If Directory.Exists(pathName) Then
            Return Directory.GetCreationTime(pathName)
        Else
            Return VB.FileDateTime(pathName)
        End If
    End Function
    Public Function FileDateTime6(pathName As Object) As Date
        Return FileDateTime6(FixNullString0(pathName))
    End Function

    ''' <summary>
    ''' Null is passed on as DBNull.Value and Empty as "". Any other value is passed as its default
    ''' member before the shared Format implementation runs.
    ''' </summary>
    Public Function Format6(expression As Object, Optional style As String = Nothing) As String
        If IsNull6(expression) Then
            expression = DBNull.Value
        ElseIf Not IsEmpty6(expression) Then
            expression = GetDefaultMember6(expression)
        Else
            expression = ""
        End If
        ' forward to managed implementation
        Return SupportMethods.Format(expression, style)
    End Function

    ''' <summary>
    ''' Both values are already evaluated by the caller. Only the chosen one has its default member
    ''' resolved.
    ''' </summary>
    Public Function IIf6(expression As Boolean, trueValue As Object, falseValue As Object) As Object
        If expression Then
            Return GetDefaultMember6(trueValue)
        Else
            Return GetDefaultMember6(falseValue)
        End If
    End Function

    Public Function IsArray6(value As Object) As Boolean
        ' IVB6Array implementations count as arrays even though they are not .NET arrays. A
        ' variant is unwrapped before VB.IsArray decides.
        If value IsNot Nothing AndAlso TypeOf value Is IVB6Array Then
            Return True
        Else
            value = GetVB6VariantValue(value)
            Return IsArray(value)
        End If
    End Function
    Public Function IsArray6(value As VB6Variant) As Boolean
        ' A VB6Array held in a variant is an array too.
        Return value.IsArray OrElse TypeOf value.Value Is IVB6Array
    End Function
    ''' <summary>
    ''' Typed arrays of rank 1 to 3 are matched at compile time and always report True.
    ''' </summary>
    Public Function IsArray6(Of T)(array As T()) As Boolean
        Return True
    End Function
    Public Function IsArray6(Of T)(array As T(,)) As Boolean
        Return True
    End Function
    Public Function IsArray6(Of T)(array As T(,,)) As Boolean
        Return True
    End Function

    Public Function IsDate6(value As Object) As Boolean
        ' Nothing and Empty variants are not dates. Unlike CDate6, numbers are not read here as
        ' day counts, so the result only reflects the string rewrites and VB.IsDate.
        If value Is Nothing Then Return False
        If TypeOf value Is VB6Variant AndAlso CType(value, VB6Variant).IsEmpty Then Return False
        value = GetDefaultMember6(Of Date)(value)
        If IsDate(value) Then
            Return True
        ElseIf TypeOf value Is String Then
            ' try to convert a string with month names like "Fri, Oct 23, 1998"
            If IsDateWithMonthNames(value, EmptyDate6) Then
                Return True
            End If
            ' try to convert a string with dots, like "10.01.2018"
            Dim date1 As String = ReplaceDots(value)
            If date1 IsNot Nothing Then
                If IsDate(date1) Then
                    Return True
                Else
                    value = date1
                End If
            End If
        End If
        ' try reversing
        Dim date2 As String = ReverseDayMonth(value)
        If date2 IsNot Nothing Then
            If IsDate(date2) Then
                Return True
            End If
        End If
        date2 = ReverseYearMonthDay(value)
        If date2 IsNot Nothing Then
            If IsDate(date2) Then
                Return True
            End If
        End If
        ' can't parse
        Return False
    End Function

    ''' <summary>
    ''' Tries the month-first pattern, then day-first, and maps the three-letter month through
    ''' monthNames. Two-digit years 0 to 29 go to the 2000s and 30 to 99 to the 1900s. For example,
    ''' "Oct 23, 98" gives 1998-10-23 and "5 Jan 07" gives 2007-01-05. dateValue is written only on
    ''' success.
    ''' </summary>
    Private Function IsDateWithMonthNames(value As Object, ByRef dateValue As DateTime) As Boolean
        Dim text As String = FixNullString(value)
        Dim match As Match = reRepDate1.Match(text)
        If Not match.Success Then
            match = reRepDate2.Match(text)
        End If
        If Not match.Success Then
            Return False
        Else
            ' The regex guarantees digits here, so the implicit String-to-Integer conversion
            ' cannot fail on format.
            Dim day As Integer = match.Groups("d").Value
            Dim month As Integer = Array.IndexOf(monthNames, match.Groups("m").Value.ToLower()) + 1
            Dim year As Integer = match.Groups("y").Value
            If year >= 0 AndAlso year <= 29 Then
                year += 2000
            ElseIf year >= 30 AndAlso year <= 99 Then
                year += 1900
            End If
            ' A day that does not exist in the month, such as "Feb 30, 2020", is no date.
            If day < 1 OrElse day > DateTime.DaysInMonth(year, month) Then Return False
            dateValue = New DateTime(year, month, day)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Both patterns need the whole string, apart from surrounding spaces, to be a three-letter
    ''' month, a day and a 2 to 4 digit year, separated by spaces or commas and matched
    ''' case-insensitively. A leading weekday or a full month name such as "October" does not match.
    ''' </summary>
    Private reRepDate1 As New Regex("^\s*(?<m>Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)[ ,]+(?<d>\d{1,2})[ ,]+(?<y>\d{2,4})\s*$", RegexOptions.IgnoreCase)
    Private reRepDate2 As New Regex("^\s*(?<d>\d{1,2})[ ,]+(?<m>Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)[ ,]+(?<y>\d{2,4})\s*$", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' The position in this lowercase list plus one is the month number, so "oct" gives 10.
    ''' </summary>
    Private monthNames As String() = {"jan", "feb", "mar", "apr", "may", "jun", "jul", "aug", "sep", "oct", "nov", "dec"}

    ''' <summary>
    ''' An Error-subtype variant is True at once. Otherwise the unwrapped value goes to VB.IsError,
    ''' which is True for Exception instances.
    ''' </summary>
    Public Function IsError6(value As Object) As Boolean
        If TypeOf value Is VB6Variant Then
            Dim var As VB6Variant = CType(value, VB6Variant)
            If var.IsError Then Return True
            value = var.Value
        End If
        Return IsError(value)
    End Function

    Public Function IsNothing6(value As Object) As Boolean
        value = GetVB6VariantValue(value)
        Return IsNothing(value)
    End Function

    ''' <summary>
    ''' Strings are trimmed, and an Empty variant counts as numeric, as it would convert to 0.
    ''' </summary>
    Public Function IsNumeric6(value As Object) As Boolean
        value = TrimString0(value)
        If TypeOf value Is VB6Variant AndAlso CType(value, VB6Variant).IsEmpty Then Return True
        value = GetVB6VariantValue(value)
        Return IsNumeric(value)
    End Function
    ''' <summary>
    ''' value is ByRef so that CDbl6 and CDec6 go on with the plain string taken from a fixed string
    ''' or StringBuilder6, instead of the wrapper.
    ''' </summary>
    Private Function IsNumeric6_Optimized(ByRef value As Object) As Boolean
        If TypeOf value Is IVB6FixedString Then
            ' we don't need to call TrimString0(), because when IsNumeric()
            ' receives a String parameter, it is processed exactly as VB6
            value = DirectCast(value, IVB6FixedString).Value
        ElseIf TypeOf value Is StringBuilder6 Then
            value = value.ToString() ' avoid copy in FixNullString0()
        End If
        Return IsNumeric(value)
    End Function

    Public Function Len6(value As String) As Integer
        If value Is Nothing Then
            Return 0
        Else
            Return value.Length
        End If
    End Function
    ''' <summary>
    ''' Chr(0) counts as length 0 and any other character as 1.
    ''' </summary>
    Public Function Len6(value As Char) As Integer
        Return Functions.IIF(Of Integer)(VB.Asc(value) = 0, 0, 1)
    End Function
    ''' <summary>
    ''' Typed numeric, Boolean and Date values give VB.Len's storage size in bytes, e.g. 4 for
    ''' Integer and 8 for Double, not the length of their text.
    ''' </summary>
    Public Function Len6(value As Byte) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Boolean) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Short) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Integer) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Long) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Single) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Double) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Decimal) As Integer
        Return VB.Len(value)
    End Function
    Public Function Len6(value As Date) As Integer
        Return VB.Len(value)
    End Function
    ''' <summary>
    ''' The length is that of the whole buffer.
    ''' </summary>
    Public Function Len6(value As StringBuilder6) As Integer
        Return value.Buffer.Length
    End Function
    Public Function Len6(value As VB6FixedString) As Integer
        Return value.Value.Length
    End Function
    Public Function Len6(value As VB6Variant) As Integer
        Return Len6(value.Value)
    End Function
    Public Function Len6(value As ValueType) As Integer
        Return Runtime.InteropServices.Marshal.SizeOf(Of ValueType)(value)
    End Function
    Public Function Len6(value As Object) As Integer
        If value Is Nothing Then
            Return 0
        ElseIf TypeOf value Is String Then
            Return Len6(CStr(value))
        ElseIf TypeOf value Is IVB6FixedString Then
            Return Len6(DirectCast(value, IVB6FixedString).Value)
        ElseIf TypeOf value Is StringBuilder6 Then
            Return DirectCast(value, StringBuilder6).Buffer.Length
        ElseIf TypeOf value Is Decimal OrElse TypeOf value Is Date OrElse value.GetType().IsPrimitive Then
            ' A boxed number, Boolean or Date is measured by its text, e.g. 12.5D gives 4, not by
            ' its storage size.
            Return VB.Len(CStr(value))
        ElseIf TypeOf value Is VB6Variant Then
            ' Variants go to the VB6Variant overload, which measures the held value through this
            ' same method.
            Return Len6(DirectCast(value, VB6Variant))
        Else
            Return VB.Len(value)
        End If
    End Function

    ''' <summary>
    ''' The result keeps var's length: value is padded on the right or cut. With var "12345", "ab"
    ''' gives "ab   " and "abcdefg" gives "abcde". var must not be Nothing.
    ''' </summary>
    Public Sub LSet6(ByRef var As String, value As String)
        var = value.PadRight(var.Length).Substring(0, var.Length)
    End Sub
    Public Sub LSet6(ByRef var As String, value As Object)
        LSet6(var, FixNullString(value))
    End Sub
    ''' <summary>
    ''' Copies a structure's bytes into another structure type through a block of unmanaged memory
    ''' sized by VB.Len(source). The block is then read back as TDest and freed.
    ''' </summary>
    Friend Sub LSet6_Safe(Of TDest As Structure, TSource As Structure)(ByRef dest As TDest, source As TSource)
        Dim bytes As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(VB.Len(source))
        Runtime.InteropServices.Marshal.StructureToPtr(source, bytes, False)
        dest = CType(Runtime.InteropServices.Marshal.PtrToStructure(bytes, GetType(TDest)), TDest)
        Runtime.InteropServices.Marshal.FreeHGlobal(bytes)
    End Sub

    Public Function MsgBox6(prompt As Object, Optional buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional title As String = Nothing) As MsgBoxResult
        ' handle IVB6Class and VB6Variant default members
        prompt = GetDefaultMemberIfObject(prompt)
        ' filter invalid values
        If (buttons And (MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.DefaultButton3)) = (MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.DefaultButton3) Then
            ' warning: we allow only 1st and 2nd buttons to be defaults
            buttons = buttons And (MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or
                                   MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                   MsgBoxStyle.Information Or MsgBoxStyle.SystemModal Or
                                   MsgBoxStyle.MsgBoxHelp Or MsgBoxStyle.MsgBoxRight Or
                                   MsgBoxStyle.MsgBoxRtlReading Or MsgBoxStyle.MsgBoxSetForeground)
        End If
        ' A Nothing title falls back to the client's application title; an explicit "" is kept.
        If title Is Nothing Then
            title = VB6SpecialMethods.ClientInfo_Title()
        End If
        ' display message
        Try
            ' The flag stays set only while the dialog is open. Finally clears it even if
            ' VB.MsgBox throws.
            IsMsgBoxActive = True
            Return VB.MsgBox(VB6Utils.GetDisplayString(prompt), buttons, title)
        Finally
            IsMsgBoxActive = False
        End Try
    End Function

    ''' <summary>
    ''' The search is not anchored. When a date with / or - separators is followed by a dotted time,
    ''' every dot in the whole string becomes a colon; with no such match, Nothing is returned.
    ''' </summary>
    Private Function ReplaceDots(value As Object) As String
        Dim vbdate As String = FixNullString(value)
        Dim m As Match = Regex.Match(vbdate, "(?<dd>\d+)(?<sep>[/-])(?<mm>\d+)\k<sep>(?<yy>\d+)\s*(?<hh>\d+)\.(?<min>\d+)(\.(?<sec>\d+))?")
        ' return null if already with the right separator
        If Not m.Success Then Return Nothing
        ' replace dots
        Return vbdate.Replace(".", ":")
    End Function

    ''' <summary>
    ''' Swaps the first two numbers and keeps the separator and the rest, so "05/13/2018 10:00"
    ''' gives "13/05/2018 10:00". Nothing means no match.
    ''' </summary>
    Private Function ReverseDayMonth(value As Object) As String
        ' reverse day and month, if possible
        Dim m As Match = Regex.Match(FixNullString(value), "(?<mm>\d+)(?<sep>[/-])(?<dd>\d+)\k<sep>(?<yy>\d+)(?<hh>.*)")
        ' return null if pattern doesn't match
        If Not m.Success Then Return Nothing
        ' reverse day and month
        Return String.Format("{1}{0}{2}{0}{3}{4}",
            m.Groups("sep").Value, m.Groups("dd").Value, m.Groups("mm").Value,
            m.Groups("yy").Value, m.Groups("hh").Value)
    End Function

    ' this not used
    Private Function ReverseTailDayMonth(value As Object) As String
        ' reverse day and month, if possible
        Dim m As Match = Regex.Match(FixNullString(value), "(?<yy>\d+)(?<sep>[/-])(?<dd>\d+)\k<sep>(?<mm>\d+)(?<hh>.*)")
        ' return null if pattern doesn't match
        If Not m.Success Then Return Nothing
        ' reverse day and month
        Return String.Format("{1}{0}{2}{0}{3}{4}",
            m.Groups("sep").Value, m.Groups("yy").Value, m.Groups("mm").Value,
            m.Groups("dd").Value, m.Groups("hh").Value)
    End Function

    ''' <summary>
    ''' The middle group only accepts 1 to 12 with an optional leading zero. The year and the day
    ''' change places, so "2018-5-13" gives "13-5-2018".
    ''' </summary>
    Private Function ReverseYearMonthDay(value As Object) As String
        ' reverse year and day, if possible
        Dim m As Match = Regex.Match(FixNullString(value), "(?<yy>\d+)(?<sep>[/-])(?<mm>0?[1-9]|1[0-2])\k<sep>(?<dd>\d+)(?<hh>.*)")
        ' return null if pattern doesn't match
        If Not m.Success Then Return Nothing
        ' reverse year and day
        Return String.Format("{1}{0}{2}{0}{3}{4}",
            m.Groups("sep").Value, m.Groups("dd").Value, m.Groups("mm").Value,
            m.Groups("yy").Value, m.Groups("hh").Value)
    End Function

    Public Function Round6(value As Byte, Optional numDigits As Integer = 0) As Byte
        Return Math.Round(CDec(value), numDigits)
    End Function
    Public Function Round6(value As Short, Optional numDigits As Integer = 0) As Short
        Return Math.Round(CDec(value), numDigits)
    End Function
    Public Function Round6(value As Integer, Optional numDigits As Integer = 0) As Integer
        Return Math.Round(CDec(value), numDigits)
    End Function
    ''' <summary>
    ''' Single is rounded as a Double and then narrowed back to Single on return.
    ''' </summary>
    Public Function Round6(value As Single, Optional numDigits As Integer = 0) As Single
        Return Math.Round(CDbl(value), numDigits)
    End Function
    ''' <summary>
    ''' Math.Round uses round-half-to-even by default, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Function Round6(value As Double, Optional numDigits As Integer = 0) As Double
        Return Math.Round(value, numDigits)
    End Function
    Public Function Round6(value As Decimal, Optional numDigits As Integer = 0) As Decimal
        Return Math.Round(value, numDigits)
    End Function
    Public Function Round6(value As String, Optional numDigits As Integer = 0) As Double
        Return Math.Round(CDbl(value), numDigits)
    End Function
    ''' <summary>
    ''' A Null variant is returned unchanged, not reported as an error.
    ''' </summary>
    Public Function Round6(value As VB6Variant, Optional numDigits As Integer = 0) As VB6Variant
        If value.IsNull Then Return value
        Return CVar6(Round6(value.Value, numDigits))
    End Function
    ''' <summary>
    ''' A Decimal stays Decimal and Null passes through unchanged. Anything else is unwrapped and
    ''' rounded as a Double.
    ''' </summary>
    Public Function Round6(value As Object, Optional numDigits As Integer = 0) As Object
        If TypeOf value Is Decimal Then
            Return Round6(CDec(value), numDigits)
        ElseIf IsNull6(value) Then
            Return value
        Else
            value = GetVB6VariantValue(value)
            Return Round6(CDbl(value), numDigits)
        End If
    End Function

    ''' <summary>
    ''' The result keeps var's length: value is padded on the left or cut from its start. With var
    ''' "12345", "ab" gives "   ab" and "abcdefg" gives "abcde".
    ''' </summary>
    Public Sub RSet6(ByRef var As String, value As String)
        var = value.PadLeft(var.Length).Substring(0, var.Length)
    End Sub
    Public Sub RSet6(ByRef var As String, value As Object)
        RSet6(var, FixNullString(value))
    End Sub

    ''' <summary>
    ''' Returns -1, 0 or 1. A Decimal keeps full precision, Null is reported, and other values are
    ''' compared as Double.
    ''' </summary>
    Public Function Sign6(value As Object) As Integer
        If TypeOf value Is Decimal Then
            Return Math.Sign(CDec(value))
        Else
            If IsNull6(value) Then VB6Errors.InvalidUseOfNull(Nothing)
            value = GetVB6VariantValue(value)
            Return Math.Sign(CDbl(value))
        End If
    End Function

    Public Function Sqrt6(value As Object) As Double
        If TypeOf value Is Decimal Then
            Return Math.Sqrt(CDec(value))
        Else
            If IsNull6(value) Then VB6Errors.InvalidUseOfNull(Nothing)
            value = GetVB6VariantValue(value)
            Return Math.Sqrt(CDbl(value))
        End If
    End Function

    ''' <summary>
    ''' Dates get a leading space like positive numbers. Numbers go through VB.Str, which always
    ''' uses "." as the decimal separator. Anything else raises error 13.
    ''' </summary>
    Public Function Str6(value As Object) As String
        value = GetDefaultMember6(Of Integer)(value)
        If IsDate6(value) Then
            Return " " & VB.Format(value, "")
        ElseIf IsNumeric(value) Then
            ' the VB6 function Str() doesn't replace the decimal dot, so
            ' in the German locale Str(ReturnDoubleValue(3.14)) = "3" and not "3,14",
            ' as done instead by the .NET Str() function
            Return VB.Conversion.Str(value)
        Else
            Err.Raise(13, Nothing, "Type mismatch", Nothing, Nothing)
            Return Nothing
        End If
    End Function

    Public Function StrConv6(value As Object, convType As VBA.VbStrConv, Optional localeID As Integer = 0) As Object
        Dim bytes As Byte() = TryCast(value, Byte())
        If bytes IsNot Nothing Then
            bytes = StrConv6(bytes, convType, localeID)
            ' Odd-length byte results converted with vbFromUnicode stay Byte(). Otherwise the
            ' bytes become a string and the remaining flags, without vbUnicode and
            ' vbFromUnicode (the byte conversion did those), are applied to it.
            If bytes.Length Mod 2 <> 0 And (convType And VBA.VbStrConv.vbFromUnicode) <> 0 Then
                ' return a Byte() when resulting array has odd length and we need to convert
                ' the current DBCS -> Unicode (VBA doesn't exactly handle this case!)
                Return bytes
            Else
                Dim s1 As String = ByteArrayToString6(bytes)
                convType = convType And Not (VBA.VbStrConv.vbUnicode Or VBA.VbStrConv.vbFromUnicode)
                Return StrConv6(s1, convType)
            End If
        Else
            ' convert the current Unicode -> DBCS and then to Byte()
            value = GetDefaultMember6(value)
            Dim valueString As String = CStr(value)
            ' An odd-length string with vbFromUnicode, such as "abc", is turned into bytes first,
            ' so the byte path can return an odd-length Byte() result. All other strings use the
            ' String overload.
            If valueString.Length Mod 2 <> 0 And (convType And VBA.VbStrConv.vbFromUnicode) <> 0 Then
                bytes = StringToByteArray6(valueString)
                Return StrConv6(bytes, convType)
            Else
                Return StrConv6(valueString, convType)
            End If
        End If
    End Function
    ''' <summary>
    ''' For vbUnicode or vbFromUnicode the string is reshaped here, and the flag is removed. The
    ''' remaining flags, with localeID, go to VB.StrConv.
    ''' </summary>
    Private Function StrConv6(value As String, convType As VBA.VbStrConv, Optional localeID As Integer = 0) As String

        If (convType And VBA.VbStrConv.vbUnicode) <> 0 Then
            ' force conversion from MBCS to Unicode
            Dim sb As New Text.StringBuilder()
            For Each ch As Char In value
                ' Each character becomes two: its low byte, then its high byte. "A" (&H41) gives
                ' Chr(&H41) & Chr(0).
                sb.Append(VB.Chr(AscW(ch) And &HFF))
                sb.Append(VB.Chr(AscW(ch) >> 8))
            Next
            value = sb.ToString()
            ' redirect conversion to native VB function
            convType = convType And Not (VBA.VbStrConv.vbUnicode Or VBA.VbStrConv.vbFromUnicode)

        ElseIf (convType And VBA.VbStrConv.vbFromUnicode) <> 0 Then
            ' force conversion from Unicode to MBCS
            Dim sb As New Text.StringBuilder()
            For i As Integer = 0 To value.Length - 1
                Dim code As UInt16 = AscW(value(i))
                If i + 1 < value.Length Then
                    ' Two adjacent characters become one code unit, the first as the low byte and
                    ' the second as the high byte. Chr(&H41) & Chr(0) gives "A". A final unpaired
                    ' character is kept alone.
                    code += CType(AscW(value(i + 1)), UInt16) << 8
                End If
                sb.Append(ChrW(code))
                ' With the loop's own increment this steps by 2, so each pair is consumed once.
                i += 1
            Next
            value = sb.ToString()
            ' redirect conversion to native VB function
            convType = convType And Not (VBA.VbStrConv.vbFromUnicode)

        End If
        ' forward to native function
        Return VB.StrConv(value, CType(convType, VB.VbStrConv), localeID)
    End Function

    ''' <summary>
    ''' Reshapes bytes only. vbUnicode widens each byte into two, through VB.Chr and
    ''' StringToByteArray6. vbFromUnicode packs byte pairs into one character and re-encodes it with
    ''' Encoding.Default. Other flags are left for the caller.
    ''' </summary>
    Private Function StrConv6(value As Byte(), convType As VBA.VbStrConv, Optional localeID As Integer = 0) As Byte()
        Dim destOffset As Integer = 0
        ' With neither vbUnicode nor vbFromUnicode set, the bytes are returned as given.
        Dim bytes As Byte() = value
        If (convType And VBA.VbStrConv.vbUnicode) <> 0 Then
            ' force conversion from MBCS to Unicode
            ReDim bytes(value.Length * 2 - 1)
            For i As Integer = 0 To value.Length - 1
                Dim result As Byte() = StringToByteArray6(VB.Chr(value(i)))
                bytes(destOffset) = result(0)
                bytes(destOffset + 1) = result(1)
                destOffset += 2
            Next

        ElseIf (convType And VBA.VbStrConv.vbFromUnicode) <> 0 Then
            ' force conversion from Unicode to MBCS
            Dim l As New List(Of Byte)()
            For i As Integer = 0 To value.Length - 1
                Dim code As UInt16 = value(i)
                If i + 1 < value.Length Then
                    ' The bytes are little-endian, so {&H41, 0} packs to &H41, which is "A".
                    code += CType(value(i + 1), UInt16) << 8
                End If
                Dim ch As Char = VB.ChrW(code)
                l.AddRange(System.Text.Encoding.Default.GetBytes(CStr(ch)))
                ' Together with Next this moves two bytes at a time.
                i += 1
            Next
            bytes = l.ToArray()
        End If

        ' forward to native function
        Return bytes
    End Function

    ''' <summary>
    ''' A zero count or a Null character gives "". An Integer is taken as a character code, so
    ''' String6(3, 65) gives "AAA". Otherwise only the first character of the text is repeated:
    ''' String6(2, "xy") gives "xx".
    ''' </summary>
    Public Function String6(number As Integer, character As Object) As String
        character = GetDefaultMember6(Of Char)(character)
        If number = Nothing OrElse IsNull6(character) Then
            Return ""
        ElseIf Not TypeOf character Is Integer Then
            Return VB.StrDup(number, character.ToString())
        Else
            Return VB.StrDup(number, VB.Chr(CInt(character)))
        End If
    End Function

    ''' <summary>
    ''' Seconds since midnight, narrowed from VB.Timer's Double to Single.
    ''' </summary>
    Public Function Timer6() As Single
        Return CSng(VB.Timer)
    End Function

    ''' <summary>
    ''' Only String values change: they pass through FixNullString0 and then lose leading and
    ''' trailing spaces, so " 12 " gives "12". Every other value is returned as given.
    ''' </summary>
    Private Function TrimString0(value As Object) As Object
        If TypeOf value Is String AndAlso value IsNot Nothing Then
            ' apply the same processing as string literals
            Return VB.Trim(FixNullString0(value.ToString()))
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Nothing gives "Nothing" and a variant reports its own TypeName. COM objects lose a "Class"
    ''' suffix. An array reports its element type's VB6 name followed by "()", so Integer() gives
    ''' "Long()".
    ''' </summary>
    Public Function TypeName6(value As Object) As String
        If value Is Nothing Then
            Return "Nothing"
        ElseIf TypeOf value Is VB6Variant Then
            ' convert from VB vbXXXX constants to type names
            Return DirectCast(value, VB6Variant).TypeName
        ElseIf value.[GetType]().IsCOMObject Then
            ' remove "Class" suffix from self-declared classes
            Return DeleteSuffix(VB.TypeName(value), "Class")
        ElseIf Not value.[GetType]().IsArray Then
            ' generic case
            Return TypeName6(value.[GetType]())
        Else
            ' if value is an Array, take the element type
            Return TypeName6(value.[GetType]().GetElementType()) & "()"
        End If
    End Function
    ''' <summary>
    ''' A VB6ObjectAttribute name wins and keeps the part after its first dot. Otherwise, Int16,
    ''' Int32, DateTime and Decimal map to VB6 names. Decimal gives "Decimal" or "Currency"
    ''' depending on VB6Variant.TreatCurrencyAsDecimal. Any other type keeps its .NET Name, such as
    ''' "String".
    ''' </summary>
    Private Function TypeName6(type As Type) As String
        ' VB6-aliased types
        Dim attr As VB6ObjectAttribute = Nothing
        If TryGetCustomAttribute(Of VB6ObjectAttribute)(type, attr) Then
            Return attr.TypeName.Split("."c)(1)
        End If
        ' VB6 type names are different from .NET ones
        If type.Equals(GetType(VB6Variant)) Then
            Return "Variant"
        Else
            Select Case type.FullName
                Case "System.Int16"
                    Return "Integer"
                Case "System.Int32"
                    Return "Long"
                Case "System.DateTime"
                    Return "Date"
                Case "System.Decimal"
                    Return Functions.IIF(Of String)(VB6Variant.TreatCurrencyAsDecimal, "Decimal", "Currency")
                Case Else
                    Return type.Name
            End Select
        End If
    End Function

    ''' <summary>
    ''' Nothing gives Empty. An IVB6Array combines the Array flag with the var type of its first
    ''' generic argument. A variant reports its own VarType, and other values are unwrapped and
    ''' classified by their .NET type.
    ''' </summary>
    Public Function VarType6(value As Object) As VB.VariantType
        Dim var As New VB6Variant()
        If value Is Nothing Then
            Return VB.VariantType.Empty
        ElseIf TypeOf value Is IVB6Array Then
            Dim type As Type = value.GetType()
            Return VB.VariantType.Array Or VB6Variant.GetVarType(type.GetGenericArguments()(0))
        ElseIf Not TypeOf value Is VB6Variant Then
            value = GetVB6VariantValue(value)
            Return VB6Variant.GetVarType(value.GetType())
        Else
            Dim v As Object = value
            Dim rv As VB6Variant = If(v IsNot Nothing, CType(v, VB6Variant), var)
            Return rv.VarType
        End If
    End Function

End Module
