' Turns a value into text the way a VB6-style Format call would, mapping VB6 named styles and date
' codes onto .NET format strings before calling ToString. Dates get their own translation of named
' formats, single-letter interval codes and custom patterns. Booleans are formatted as the numbers
' -1 and 0, numeric types take the style as a .NET format, and strings come back unchanged. Option
' Compare Text makes the = and Select Case string tests here ignore case, so "Fixed" and "fixed"
' choose the same style.
Option Compare Text

Imports System.Security
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing

Public Class SupportMethods

    Public Const LOCALSUPPORT As Boolean = False

    Public Shared Function Format(Expression As Object, Optional Style As String = "") As String
        If Expression Is Nothing Then Return String.Empty
        If TypeOf Expression Is DBNull Then Return String.Empty
        If String.IsNullOrWhiteSpace(Style) Then Return Expression.ToString()
        ' The named number formats become the .NET formats that give the same text. Yes/No,
        ' True/False and On/Off use the zero section for 0 and the others for any other number.
        Select Case Style
            Case "general number" : Style = "G"
            Case "currency" : Style = "C"
            Case "fixed" : Style = "0.00"
            Case "standard" : Style = "#,##0.00"
            Case "percent" : Style = "0.00%"
            Case "scientific" : Style = "0.00E+00"
            Case "yes/no" : Style = """Yes"";""Yes"";""No"""
            Case "true/false" : Style = """True"";""True"";""False"""
            Case "on/off" : Style = """On"";""On"";""Off"""
        End Select
        If TypeOf Expression Is DateTime Then
            Dim value As DateTime = CType(Expression, DateTime)
            Dim networkFormat As String = Style
            ' A one-letter style is a VB6 interval code; the % prefix makes .NET read it as a
            ' single custom specifier, so "n" gives the minute and "m" the month. Letters not
            ' listed pass through as .NET standard formats, such as "t" for short time.
            If Style.Length = 1 Then
                Select Case Style
                    Case "s", "S" : networkFormat = "%s"
                    Case "n", "N" : networkFormat = "%m"
                    Case "h", "H" : networkFormat = "%H"
                    Case "d", "D" : networkFormat = "%d"
                    Case "m", "M" : networkFormat = "%M"
                    ' Returns the day number within the year, e.g. 32 for the first day of
                    ' February.
                    Case "y", "Y" : Return value.DayOfYear.ToString()
                    Case "q", "Q" : Return SupportMethods.GetQuarter(value)
                End Select
                Return value.ToString(networkFormat)
            ElseIf String.Compare(networkFormat, "short date", True) = 0 Then
                Return value.ToString("d")
            ElseIf String.Compare(networkFormat, "short time", True) = 0 Then
                Return value.ToString("t")
            ElseIf String.Compare(networkFormat, "medium time", True) = 0 Then
                ' Twelve-hour time without seconds, e.g. 14:05 gives "2:05 PM" where the culture's
                ' PM designator is "PM".
                Return value.ToString("h:mm tt")
            ElseIf String.Compare(networkFormat, "general date", True) = 0 Then
                ' A date without a time of day shows the date alone.
                Return value.ToString(If(value.TimeOfDay.Ticks = 0, "d", "G"))
            ElseIf String.Compare(networkFormat, "long date", True) = 0 Then
                Return value.ToString("D")
            ElseIf String.Compare(networkFormat, "medium date", True) = 0 Then
                ' Two-digit day, abbreviated month name and two-digit year joined by hyphens.
                Return value.ToString("dd-MMM-yy")
            ElseIf String.Compare(networkFormat, "long time", True) = 0 Then
                Return value.ToString("T")
            Else
                ' am is set only when both a lowercase a and p appear, and pm only for uppercase A
                ' and P; either flag selects the "tt"/"t" designator and later decides the case of
                ' the whole result.
                Dim am As Boolean = networkFormat.Contains("a") AndAlso networkFormat.Contains("p")
                Dim pm As Boolean = networkFormat.Contains("A") AndAlso networkFormat.Contains("P")
                If am Or pm Then
                    networkFormat = networkFormat.Replace("ampm", "tt")
                    networkFormat = networkFormat.Replace("AMPM", "tt")
                    networkFormat = networkFormat.Replace("am/pm", "tt")
                    networkFormat = networkFormat.Replace("AM/PM", "tt")
                    networkFormat = networkFormat.Replace("a/p", "t")
                    networkFormat = networkFormat.Replace("A/P", "t")
                End If
                ' A bare "mm" means month in VB6 but minutes in .NET; under Option Compare Text
                ' this test also matches "MM" or "Mm".
                If networkFormat = "mm" Then networkFormat = "MM"
                ' VB6 uses m for both month and minute, so an m next to a date part (y, d, a slash
                ' or hyphen, or three or four in a row) becomes .NET's month M, and any m left
                ' over stays as minutes; longer runs are replaced first so "mmmm" is not split.
                If networkFormat.Contains("m") Then
                    networkFormat = networkFormat.Replace("mmmm", "MMMM")
                    networkFormat = networkFormat.Replace("mmm", "MMM")
                    networkFormat = networkFormat.Replace("-mm", "-MM")
                    networkFormat = networkFormat.Replace("/mm", "/MM")
                    networkFormat = networkFormat.Replace("mm-", "MM-")
                    networkFormat = networkFormat.Replace("mm/", "MM/")
                    networkFormat = networkFormat.Replace("yymm", "yyMM")
                    networkFormat = networkFormat.Replace("mmdd", "MMdd")
                    networkFormat = networkFormat.Replace("-m", "-M")
                    networkFormat = networkFormat.Replace("/m", "/M")
                    networkFormat = networkFormat.Replace("m-", "M-")
                    networkFormat = networkFormat.Replace("m/", "M/")
                    networkFormat = networkFormat.Replace("ym", "yM")
                    networkFormat = networkFormat.Replace("md", "Md")
                End If
                ' n, VB6's minute code, becomes .NET's m only after the month pass so it is never
                ' turned into M.
                networkFormat = networkFormat.Replace("n", "m")
                ' Without an AM/PM marker the hours use the 24-hour clock (H); with one they use
                ' the 12-hour clock (h).
                If networkFormat.Contains("h") AndAlso Not (am Or pm) Then
                    networkFormat = networkFormat.Replace("h", "H")
                ElseIf networkFormat.Contains("H") Then
                    If (am Or pm) Then networkFormat = networkFormat.Replace("H", "h")
                End If
                networkFormat = networkFormat.Replace("Y", "y")
                If networkFormat.ToLower().Contains("q") Then
                    Dim quarter As String = SupportMethods.GetQuarter(value)
                    ' Each unescaped q becomes an escaped quarter digit that .NET prints
                    ' literally, e.g. "yyyy q" in May becomes "yyyy \2".
                    networkFormat = Regex.Replace(networkFormat, "((?<!\\)[Qq])", "\" + quarter)
                End If
                ' Worked case: "hh:nn ampm" at 14:05 becomes the pattern "hh:mm tt" and gives
                ' "02:05 PM", which the lowercase marker then turns into "02:05 pm".
                Dim s As String = value.ToString(networkFormat)
                ' The marker's case sets the case of the whole string, month and day names
                ' included.
                If am Then
                    s = s.ToLower()
                ElseIf pm Then
                    s = s.ToUpper()
                End If
                Return s
            End If
        ElseIf TypeOf Expression Is Boolean Then
            Dim number As Integer = 0
            ' True becomes -1 and False 0, so number styles, including the Yes/No-type sections,
            ' treat them as integers.
            If CBool(Expression) Then number = -1
            Return number.ToString(Style)
        ElseIf TypeOf Expression Is Byte Then
            Return (CType(Expression, Byte)).ToString(Style)
        ElseIf TypeOf Expression Is Decimal Then
            Return (CType(Expression, Decimal)).ToString(Style)
        ElseIf TypeOf Expression Is Double Then
            Return (CType(Expression, Double)).ToString(Style)
        ElseIf TypeOf Expression Is Integer Then
            Return (CType(Expression, Integer)).ToString(Style)
        ElseIf TypeOf Expression Is Long Then
            Return (CType(Expression, Long)).ToString(Style)
        ElseIf TypeOf Expression Is SByte Then
            Return (CType(Expression, SByte)).ToString(Style)
        ElseIf TypeOf Expression Is Short Then
            Return (CType(Expression, Short)).ToString(Style)
        ElseIf TypeOf Expression Is Single Then
            Return (CType(Expression, Single)).ToString(Style)
        ElseIf TypeOf Expression Is String Then
            ' Strings ignore the style and are returned as they are.
            Return CStr(Expression)
        ElseIf TypeOf Expression Is UInteger Then
            Return (CType(Expression, UInteger)).ToString(Style)
        ElseIf TypeOf Expression Is ULong Then
            Return (CType(Expression, ULong)).ToString(Style)
        ElseIf TypeOf Expression Is UShort Then
            Return (CType(Expression, UShort)).ToString(Style)
        End If
        ' Any other type, such as a Char or an object, falls back to its own ToString and ignores
        ' the style.
        Return Expression.ToString()
    End Function

    ''' <summary>
    ''' Maps months 1–3 to "1", 4–6 to "2", 7–9 to "3" and the rest to "4", as text ready to splice
    ''' into the output.
    ''' </summary>
    Private Shared Function GetQuarter(d As DateTime) As String
        Select Case d.Month
            Case 1, 2, 3 : Return "1"
            Case 4, 5, 6 : Return "2"
            Case 7, 8, 9 : Return "3"
            Case Else
                Return "4"
        End Select
    End Function

End Class
