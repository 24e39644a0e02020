''' <summary>
''' Exposes VB6-style intrinsic functions as shared members. Each one hands its arguments to a
''' helper routine and passes the helper's result through VB6VariantMethods.CVar6, so it returns a
''' VB6Variant instead of a raw value. Parameters declared without a type are Object, which lets
''' callers pass any value and leaves conversion to the helpers. The nested Collection wraps a
''' Microsoft.VisualBasic.Collection. Its Item returns items as VB6Variant, while enumeration yields
''' the stored objects unchanged.
''' </summary>
Public Class VB6Var

    Public Shared Function CallByName(obj As Object, ProcName As String, CallType As CallType, Args() As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.CallByName6(obj, ProcName, CallType, Args))
    End Function

    Public Shared Function Choose(index As Integer, ParamArray values() As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6Methods.Choose6(index, values))
    End Function

    <Obsolete("The Chr function is obsolete. In .Net 6.0 it requires a reference to the System.Text.Encoding.CodePages Nuget package. Change all calls to this function to use native .Net calls instead.")>
    Public Shared Function Chr(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Chr6(obj))
    End Function

    Public Shared Function CurDir(Optional obj = "") As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.CurDir6(obj))
    End Function

    ''' <summary>
    ''' This overload calls the framework DateAdd directly, while the String-interval overload below
    ''' goes through DateAdd6 and accepts any object as the date.
    ''' </summary>
    Public Shared Function DateAdd(Interval As DateInterval, Number As Double, DateValue As Date) As VB6Variant
        Return VB6VariantMethods.CVar6(Microsoft.VisualBasic.DateAndTime.DateAdd(Interval, Number, DateValue))
    End Function
    Public Shared Function DateAdd(Interval As String, Number As Double, DateValue As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.DateAdd6(Interval, Number, DateValue))
    End Function

    ''' <summary>
    ''' Week-based intervals are counted with Sunday as the first day of the week and the week
    ''' containing January 1 as the first week, and callers cannot change either setting.
    ''' </summary>
    Public Shared Function DateDiff(Interval As DateInterval, Date1 As Date, Date2 As Date) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.DateDiff6(Interval, Date1, Date2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
    End Function
    Public Shared Function DateDiff(Interval As String, Date1 As Object, Date2 As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.DateDiff6(Interval, Date1, Date2, vbSunday, FirstWeekOfYear.Jan1))
    End Function

    ''' <summary>
    ''' Uses the same fixed Sunday and January 1 rules as DateDiff, which matter for week and
    ''' weekday parts.
    ''' </summary>
    Public Shared Function DatePart(Interval As DateInterval, DateValue As Date) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.DatePart6(Interval, DateValue, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
    End Function
    Public Shared Function DatePart(Interval As String, DateValue As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.DatePart6(Interval, DateValue, vbSunday, FirstWeekOfYear.Jan1))
    End Function

    Public Shared Function Environ(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Environ6(obj))
    End Function

    Public Shared Function Fix(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Fix6(obj))
    End Function

    Public Shared Function Hex(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Hex6(obj))
    End Function

    Public Shared Function IIf(expression As Boolean, trueValue As Object, falseValue As Object) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6Methods.IIf6(expression, trueValue, falseValue))
    End Function

    Public Shared Function Int(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Int6(obj))
    End Function

    Public Shared Function LCase(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.LCase6(obj))
    End Function

    Public Shared Function Left(obj, length) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Left6(obj, length))
    End Function

    Public Shared Function LTrim(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.LTrim6(obj))
    End Function

    Public Shared Function Mid(obj, start) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Mid6(obj, start))
    End Function
    Public Shared Function Mid(obj, start, length) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Mid6(obj, start, length))
    End Function

    Public Shared Function Oct(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Oct6(obj))
    End Function

    Public Shared Function Right(obj, length) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Right6(obj, length))
    End Function

    Public Shared Function RTrim(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.RTrim6(obj))
    End Function

    Public Shared Function Space(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Space6(obj))
    End Function

    Public Shared Function Trim(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.Trim6(obj))
    End Function

    Public Shared Function UCase(obj) As VB6Variant
        Return VB6VariantMethods.CVar6(VB6VariantMethods.UCase6(obj))
    End Function

    Public Class Collection
        Implements IEnumerable

        ''' <summary>
        ''' Holds every item, and all members of this class read or change only this underlying
        ''' collection; being Protected, it is also reachable from derived classes.
        ''' </summary>
        Protected Col As New Microsoft.VisualBasic.Collection

        ''' <summary>
        ''' A key left as Nothing stores the item without a key, and before and after are passed on
        ''' unchanged. A duplicate key makes the underlying collection raise an error.
        ''' </summary>
        Public Sub Add(item As Object, Optional key As String = Nothing, Optional before As Object = Nothing, Optional after As Object = Nothing)
            Col.Add(item, key, before, after)
        End Sub

        Public Function Count() As Integer
            Return Col.Count
        End Function

        ''' <summary>
        ''' Enumeration returns the stored objects directly, without the CVar6 wrapping that Item
        ''' applies.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Col.GetEnumerator()
        End Function

        ''' <summary>
        ''' The integer is a 1-based position, so Item(1) is the first item unless before or after
        ''' placed another ahead of it.
        ''' </summary>
        Public Function Item(index As Integer) As VB6Variant
            Return VB6VariantMethods.CVar6(Col.Item(index))
        End Function
        Public Function Item(index As String) As VB6Variant
            Return VB6VariantMethods.CVar6(Col.Item(index))
        End Function
        ''' <summary>
        ''' GetDefaultMember6 first resolves the argument, and the result goes to the underlying
        ''' collection as Object, which then treats it as a position or a key.
        ''' </summary>
        Public Function Item(index) As VB6Variant
            index = VB6SpecialMethods.GetDefaultMember6(index)
            Return VB6VariantMethods.CVar6(Col.Item(index))
        End Function

        ''' <summary>
        ''' Widening operators let a VB6Variant and this Collection be assigned to each other
        ''' without an explicit conversion.
        ''' </summary>
        Public Shared Widening Operator CType(var As VB6Variant) As Collection
            Return VB6Variant.ConvertToType(Of Collection)(var)
        End Operator

        Public Shared Widening Operator CType(obj As Collection) As VB6Variant
            Return VB6Variant.ConvertFromType(Of Collection)(obj)
        End Operator

        Public Sub Remove(key As Integer)
            Col.Remove(key)
        End Sub
        Public Sub Remove(key As String)
            Col.Remove(key)
        End Sub
        ''' <summary>
        ''' Unlike Item, the untyped form chooses the overload itself. A Double 2.0 removes the
        ''' second item, while the String "2" is used as a key even though IsNumeric accepts it.
        ''' </summary>
        Public Sub Remove(key)
            key = VB6SpecialMethods.GetDefaultMember6(key)
            ' Any numeric value other than a String is a 1-based position, as in Item.
            If IsNumeric(key) AndAlso Not TypeOf key Is String Then
                ' CInt rounds halves to the nearest even integer, so 2.5 removes position 2 and
                ' 3.5 removes position 4.
                Col.Remove(CInt(key))
            ElseIf TypeOf key Is String Then
                Col.Remove(CStr(key))
            Else
                ' Values that are neither numeric nor String, such as Nothing or a Date, fall
                ' through to this branch.
                VB6Errors.InvalidProcedureCall(Nothing)
            End If
        End Sub

    End Class

End Class
