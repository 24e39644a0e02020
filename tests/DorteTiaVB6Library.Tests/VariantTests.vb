Imports Xunit

''' <summary>
''' Level, the default member with value 2, is what a Gauge turns into when compared at 236 and 237.
''' </summary>
<VB6Object("Tests.Gauge", DefaultMember:="Level")>
Public Class Gauge
    Public Property Level As Double = 2
End Class

Public Class VariantTests
    <Fact>
    Public Sub VariantValuesReportTheirType()
        Assert.Equal("Double", TypeName6(CVar6(1.5)))
        Assert.Equal(VariantType.String, VarType6(CVar6("a")))
        Assert.True(IsEmpty6(VB6Variant.Empty))
        Assert.True(IsNull6(VB6Variant.Null))
        Assert.Equal("Null", TypeName6(VB6Variant.Null))
        Assert.True(IsNumeric6(CVar6("12")))
        Assert.True(IsDate6("2024-05-03"))
        Assert.True(IsError6(CVErr6(5)))
        Assert.True(IsArray6(CVar6(New Integer() {1})))
        Assert.True(IsObject6(New Collection))
        Assert.False(IsObject6("s"))
        Assert.False(IsNull6(New Widget()))
        ' An object wrapped in a variant still counts as an object.
        Dim held As VB6Variant = CVar6(New Collection)
        Assert.True(IsObject6(held))
    End Sub

    <Fact>
    Public Sub OperatorsFollowVB6Rules()
        ' "3" is converted to a number, so + adds (2 + 3 = 5) instead of concatenating.
        Assert.Equal(5, CInt(CVar6(2) + CVar6("3")))
        ' And is bitwise: 1100 And 1010 = 1000, which is 8.
        Assert.Equal(8, CInt(CVar6(12) And CVar6(10)))
        ' & treats Null as an empty string, so the result is "a", not Null.
        Assert.Equal("a", CStr(CVar6("a") & VB6Variant.Null))
        Assert.Equal(3, CInt(CVar6(7) \ CVar6(2)))
        Assert.Equal(1, CInt(CVar6(7) Mod CVar6(2)))
        Assert.Equal(8.0, CDbl(CVar6(2) ^ CVar6(3)))
        Assert.Equal(-4, CInt(-CVar6(4)))
        Assert.True(CBool(CVar6(2) < CVar6(3)))
        ' Not is bitwise, giving -x-1: Not 0 = -1, Not 100000 = -100001, and Empty counts as 0.
        Assert.Equal(-1, CInt(Not CVar6(0)))
        Assert.Equal(-100001, CInt(Not CVar6(100000)))
        Assert.Equal(-1, CInt(Not VB6Variant.Empty))
    End Sub

    <Fact>
    Public Sub BooleanCurrencyAndDateOperandsFollowVB6()
        ' True counts as -1: 5 + -1 = 4 and 5 / -1 = -5.
        Assert.Equal(4, CInt(CVar6(5) + True))
        Assert.Equal(-5, CInt(CVar6(5) / True))
        ' Decimal minus Integer stays Decimal, giving 3.5D.
        Dim cost As VB6Variant = CVar6(5.5D) - CVar6(2)
        Assert.Equal(3.5D, CDec(cost.Value))
        ' Date minus Date gives Double days: 12 hours is 0.5.
        Dim days As VB6Variant = CVar6(#1/10/2020#) - CVar6(#1/9/2020 12:00:00 PM#)
        Assert.Equal(0.5, days.Value)
        ' And, Or and Xor on two Booleans return Booleans, not numbers.
        Assert.Equal(True, (CVar6(True) And CVar6(True)).Value)
        Assert.Equal(False, (CVar6(False) Or CVar6(False)).Value)
        Assert.Equal(False, (CVar6(True) Xor CVar6(True)).Value)
        ' "1.5" is converted to 1.5 days, so Jan 1 moves to Jan 2 at noon.
        Assert.Equal(#1/2/2020 12:00:00 PM#, (CVar6(#1/1/2020#) + "1.5").Value)
        ' #1/2/1900# is serial 3, and 3 ^ 2 = 9.0.
        Assert.Equal(9.0, (CVar6(#1/2/1900#) ^ CVar6(2)).Value)
        ' Date minus Decimal 2 stays a Date, two days earlier.
        Assert.Equal(#1/8/2020#, (CVar6(#1/10/2020#) - CVar6(2D)).Value)
        Assert.Equal(#1/1/1900#, CVar6(2D).ToDate())
        Assert.Equal(246913.578, (CVar6(123456.789D) * 2.0F).Value)
        ' TreatCurrencyAsDecimal is shared, so the Finally block resets it even when an assertion
        ' fails, keeping other tests unaffected. With the flag set, 3D and the date serial 3
        ' divide to 1D.
        VB6Variant.TreatCurrencyAsDecimal = True
        Try
            Assert.Equal(1D, (3D / CVar6(#1/2/1900#)).Value)
            Assert.Equal(1D, (CVar6(#1/2/1900#) / 3D).Value)
        Finally
            VB6Variant.TreatCurrencyAsDecimal = False
        End Try
    End Sub

    <Fact>
    Public Sub ComparisonsConvertDatesAndDefaultMembers()
        ' "2" is compared with the date's serial 3, so the result is -1.
        Assert.Equal(-1, CInt(CVar6("2").CompareTo(#1/2/1900#).Value))
        ' The Gauge is compared through Level, 2, against serial 3.
        Assert.Equal(-1, CInt(CVar6(New Gauge()).CompareTo(#1/2/1900#).Value))
        Assert.True(CBool(CVar6(1.5F) < CVar6(New Gauge())))
        ' Version has no VB6Object attribute, yet two Versions still compare, with 1.0 below 2.0.
        Assert.True(CBool(CVar6(New Version(1, 0)) < CVar6(New Version(2, 0))))
    End Sub

    <Fact>
    Public Sub NullPropagatesAndEmptyIsZero()
        ' Null spreads through + and =, while Empty acts as 0 in both.
        Assert.True(IsNull6(VB6Variant.Null + 1))
        Assert.True(IsNull6(CVar6(1) = VB6Variant.Null))
        Assert.Equal(3, CInt(VB6Variant.Empty + 3))
        Assert.True(CBool(VB6Variant.Empty = 0))
    End Sub

    <Fact>
    Public Sub VariantArithmeticRaisesVB6Errors()
        ' Division by zero raises 11, a non-numeric string raises 13, and 40000 overflows Short's
        ' 32767 limit with 6. Converting Null to String or Integer raises 94.
        Assert.Equal(11, RaisedError(Function() CVar6(1) / CVar6(0)))
        Assert.Equal(13, RaisedError(Function() CVar6("x") * 2))
        Assert.Equal(6, RaisedError(Function() CShort6(40000)))
        Assert.Equal(94, RaisedError(Function() CStr6(VB6Variant.Null)))
        Assert.Equal(94, RaisedError(Function() CInt6(VB6Variant.Null)))
    End Sub

    <Fact>
    Public Sub VB6VarFunctionsReturnVariants()
        Assert.Equal("b", CStr(VB6Var.Choose(2, "a", "b")))
        Assert.Equal("FF", CStr(VB6Var.Hex(255)))
        ' Int rounds down, so -1.5 gives -2, while Fix6 at 280 truncates to -1. Both pass Null
        ' through.
        Assert.Equal(-2, CInt(VB6Var.Int(-1.5)))
        Assert.True(IsNull6(VB6Var.Int(VB6Variant.Null)))
        Assert.True(IsNull6(VB6Var.Fix(VB6Variant.Null)))
        Assert.Equal("x", CStr(VB6Var.IIf(True, "x", "y")))
        Assert.Equal(30, CInt(VB6Var.DateDiff("d", #1/1/2000#, #1/31/2000#)))
        ' CallByName with CallType.Get reads the Name property.
        Assert.Equal("widget", CStr(VB6Var.CallByName(New Widget(), "Name", CallType.Get, New Object() {})))
    End Sub

    <Fact>
    Public Sub ConversionFunctionsGiveVB6Results()
        Assert.Equal("5", CStr6(5))
        Assert.Equal("0.5", CStr6(0.5))
        ' An object is converted through its default member Name.
        Assert.Equal("widget", CStr6(New Widget()))
        Assert.Equal(0, CInt6(VB6Variant.Empty))
        ' Index 3 with only two choices gives Null.
        Assert.True(IsNull6(Choose6(3, "a", "b")))
        ' Val6 stops at the first character that is not a number, so "12abc" gives 12.
        Assert.Equal(12.0, Val6("12abc"))
        Assert.Equal("FF", Hex6(255))
        Assert.Equal("17", Oct6(15))
        Assert.Equal(-1, Fix6(-1.5))
        Assert.Equal("b", Choose6(2, "a", "b"))
        ' "2.5" rounds half to even, giving 2.
        Assert.Equal(2, CInt6("2.5"))
        Assert.Equal(2.5D, CDec6("2.5"))
        Assert.True(CBool6("True"))
        Assert.Equal(#5/3/2024#, CDate6("2024-05-03"))
        Assert.Equal("ab", Concat6("a", "b"))
        Assert.Equal("", FixNullString0(CObj(Nothing)))
        Assert.Equal("", FixNullValue6(VB6Variant.Null))
    End Sub

    <Fact>
    Public Sub OptionalAndByRefVariantParameters()
        ' FixOptionalParameter6 turns the missing marker into Null in place.
        Dim omitted As Object = MissingNull6
        FixOptionalParameter6(omitted)
        Assert.True(IsNull6(omitted))
        Dim text As Object = "a"
        ' The variant's value "b" is written back into the ByRef Object.
        AssignVariantParameters6(text, CVar6("b"))
        Assert.Equal("b", text)
    End Sub
End Class
