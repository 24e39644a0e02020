Imports Xunit

Public Class StringDateTests
    <Fact>
    Public Sub StringFunctionsFollowVB6()
        ' Mid6 counts from 1: "Hello" from position 2 for 3 characters gives "ell".
        Assert.Equal("ell", Mid6("Hello", 2, 3))
        Assert.Equal("lo", Right6("Hello", 2))
        Assert.Equal("a", Trim6("  a  "))
        Assert.Empty(Split6(""))
        ' String6 repeats only the first character of "ab".
        Assert.Equal("aaa", String6(3, "ab"))
        Dim text As String = "1234"
        ' RSet6 keeps the target's length of 4. "ab" is right-aligned behind two spaces, and the
        ' longer "abcdef" is cut to "abcd".
        RSet6(text, "ab")
        Assert.Equal("  ab", text)
        RSet6(text, "abcdef")
        Assert.Equal("abcd", text)
        ' LSet6 also keeps 4 characters, left-aligned, so "vwxyz" becomes "vwxy".
        LSet6(text, "vwxyz")
        Assert.Equal("vwxy", text)
        Assert.Equal("Abc Def", StrConv6("abc def", VBA.VbStrConv.vbProperCase))
        ' Len6 of a numeric variant counts the characters of its string form "123456".
        Assert.Equal(6, Len6(CVar6(123456)))
    End Sub

    <Fact>
    Public Sub NullAndBadArgumentsInStringFunctions()
        Assert.True(IsNull6(Left6(VB6Variant.Null, 2)))
        ' Start 0 raises error 5 because positions begin at 1. A negative count in String6 also
        ' raises 5.
        Assert.Equal(5, RaisedError(Function() Mid6("abc", 0)))
        Assert.Equal(5, RaisedError(Function() String6(-1, "a")))
    End Sub

    <Fact>
    Public Sub ByteStringsCountBytes()
        Dim ansi As Object = StrConv6("abc", VBA.VbStrConv.vbFromUnicode)
        Assert.Equal(New Byte() {97, 98, 99}, ansi)
        Assert.Equal("abc", StrConv6(ansi, VBA.VbStrConv.vbUnicode))
        Assert.Equal("abc", EncodeStr6(EncodeStr6("abc", VBA.VbStrConv.vbFromUnicode), VBA.VbStrConv.vbUnicode))
        Assert.Equal(65, AscB6("A"))
        ' Byte functions see two bytes per character, so "abc" is 6 bytes.
        Assert.Equal(6, LenB6("abc"))
        ' The bytes of "abcd" are a,0,b,0,c,0,d,0. Four bytes from byte 3 are b,0,c,0, which gives
        ' "bc".
        Assert.Equal("bc", MidB6("abcd", 3, 4))
        ' "c" starts at byte 5. At 103, start 9 lies past the 4 bytes of "ab", so the result is 0.
        Assert.Equal(5, InStrB6("abcd", "c"))
        Assert.Equal(0, InStrB6(9, "ab", "b"))
        ' Byte arrays are read as UTF-16 little-endian pairs: {97,0,98,0} is "ab", which is then
        ' uppercased.
        Assert.Equal("AB", StrConv6(New Byte() {97, 0, 98, 0}, VBA.VbStrConv.vbUpperCase))
        Assert.Equal("AB", ByteArrayToString6(New Byte() {65, 0, 66, 0}))
        ' Start 9 is past the 4 bytes of "ab", so the result is an empty byte array.
        Assert.Equal(New Byte() {}, EncodeMidB6("ab", 9, returnByteArray:=True))
    End Sub

    <Fact>
    Public Sub DatesFollowVB6()
        ' From Jan 1 to Jan 31 is 30 day boundaries.
        Assert.Equal(30L, DateDiff6("d", #1/1/2000#, #1/31/2000#))
        ' Jan 31 plus one month is clamped to Feb 29, the last day of February in the leap year
        ' 2000.
        Assert.Equal(#2/29/2000#, DateAdd6("m", 1, #1/31/2000#))
        Assert.Equal(2, DatePart6("q", #5/31/2000#))
        ' May 3, 2024 is a Friday, which is 6 when Sunday counts as 1.
        Assert.Equal(6S, Weekday6(#5/3/2024#))
        ' OLE date serials count from Dec 30, 1899, so Jan 1, 1900 is 2.0 and 2.5 is noon that
        ' day.
        Assert.Equal(2.0, DateToDouble6(#1/1/1900#))
        Assert.Equal(#1/1/1900 12:00:00 PM#, DoubleToDate6(2.5))
        ' A non-date string raises 13 and an unknown interval raises 5.
        Assert.Equal(13, RaisedError(Function() DateAdd6("m", 1, "abc")))
        Assert.Equal(5, RaisedError(Function() DateAdd6("zz", 1, #1/1/2000#)))
        Assert.False(IsDate6("Feb 30, 2020"))
    End Sub

    <Fact>
    Public Sub FormatFollowsVB6Styles()
        ' "mm" after "dd" is the month, "nn" is minutes and "hh" uses a 24-hour clock, so 2:05 PM
        ' becomes 14:05.
        Assert.Equal("03/05/2024 14:05", Format6(#5/3/2024 2:05:00 PM#, "dd/mm/yyyy hh:nn"))
        Assert.Equal("3.50", Format6(3.5, "0.00"))
        Assert.Equal("15", Format6(#3:00:00 PM#, "h"))
        Assert.Equal("1,234.50", FormatNumber6(1234.5, 2))
        Assert.Equal("25.6%", FormatPercent6(0.256, 1))
        Assert.Equal("25.60%", Format6(0.256, "Percent"))
        Assert.Equal("Yes", Format6(True, "Yes/No"))
        Assert.Equal("03-May-24", Format6(#5/3/2024#, "Medium Date"))
        ' For a date with no time, General Date matches the current culture's short date.
        Assert.Equal(#5/3/2024#.ToString("d"), Format6(#5/3/2024#, "General Date"))
    End Sub

    <Fact>
    Public Sub MathAndLooseComparisons()
        ' Round6 rounds halves to even, so 2.5 gives 2.
        Assert.Equal(2.0, Round6(2.5))
        Assert.Equal(3, Abs6(-3))
        ' Division by zero raises 11 for both typed and Object arguments.
        Assert.Equal(11, RaisedError(Function() Div6(1, 0)))
        Assert.Equal(11, RaisedError(Function() Div6(CObj(1), CObj(0))))
        Assert.True(LessThan6("a", "b"))
        ' The string "2" is compared as a number.
        Assert.True(GreaterThan6(3, "2"))
        Assert.Equal(False, Equal6(VB6Variant.Null, 1))
        ' Empty acts as 0: 0 >= 0 is true and 0 < -1 is false.
        Assert.True(GreaterEqual6(VB6Variant.Empty, 0))
        Assert.False(LessThan6(VB6Variant.Empty, -1))
    End Sub
End Class
