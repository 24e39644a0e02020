' Implements Visual Basic 6 style `+`, `And` and `Or` for the variant structure. Each
' variant-first overload switches on `VarType`, converts `Value` to a matching .NET type and wraps
' the result back in a variant. Null propagates, and Empty gives back the other operand. Types
' with no case go to `VB6Errors.TypeMismatch`. Most operand-first overloads swap the operands and
' delegate, but string-first addition concatenates in its own order. Variant-plus-variant unwraps
' the left side into a typed value and re-enters the operators, so the right variant's type
' decides the result.
Partial Public Structure VB6Variant
    Implements IEnumerable, IConvertible

    ' ##########################
    ' operators
    ' ##########################

#Region "Operator Addition"

    Public Shared Operator +(var As VB6Variant, num As Single) As VB6Variant
        Select Case var.VarType

            ' Empty acts as zero, so the number comes back as its own subtype.
            Case VariantType.Empty
                Return CType(num, VB6Variant)

            Case VariantType.Null
                ' Null absorbs the addition and is returned as is.
                Return var

            ' A Boolean converts to Int16 as -1 or 0, so True + 1.5! gives 0.5.
            Case VariantType.Boolean, VariantType.Short
                Return CType(CType(var.Value, Int16) + num, VB6Variant)

            Case VariantType.Integer
                Return CType(CType(var.Value, Int32) + num, VB6Variant)

            Case VariantType.Single
                Return CType(CType(var.Value, Single) + CSng(num), VB6Variant)

            Case VariantType.Double
                Return CType(CType(var.Value, Double) + num, VB6Variant)

            ' The constructor's second argument keeps Decimal or Currency as the result subtype.
            Case VariantType.Decimal, VariantType.Currency
                Return New VB6Variant(CDec(var.Value) + CDec(num), var.VarType)

            Case VariantType.Date
                ' The number counts as days, and any fraction adds time: 0.5 adds twelve hours.
                Return CType(CDate(var.Value).AddDays(num), VB6Variant)

            Case VariantType.String
                ' The string is parsed with `StrToDbl`, so "2" + 1.5! gives the Double 3.5.
                Return CType(StrToDbl(var.Value) + CDbl(num), VB6Variant)

            Case VariantType.Byte
                ' `Byte + Single` is computed as Single, so 200 + 100! gives 300 with no byte
                ' overflow.
                Return CType(CByte(var.Value) + num, VB6Variant)

            Case VariantType.Long
                Return CType(CLng(var.Value) + num, VB6Variant)

            Case Else
                VB6Errors.TypeMismatch(Nothing)

        End Select
    End Operator

    Public Shared Operator +(num As Single, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    Public Shared Operator +(var As VB6Variant, num As Double) As VB6Variant
        Select Case var.VarType

            Case VariantType.Empty
                Return CType(num, VB6Variant)

            Case VariantType.Null
                Return var

            Case VariantType.Boolean, VariantType.Short
                Return CType(CType(var.Value, Int16) + num, VB6Variant)

            Case VariantType.Integer
                ' An Int32 plus a Double is a Double, so a fractional `num` is not truncated.
                Return CType(CType(var.Value, Int32) + CDbl(num), VB6Variant)

            Case VariantType.Single
                Return CType(CType(var.Value, Single) + num, VB6Variant)

            Case VariantType.Double
                Return CType(CType(var.Value, Double) + num, VB6Variant)

            Case VariantType.Decimal, VariantType.Currency
                Return New VB6Variant(CDec(var.Value) + CDec(num), var.VarType)

            Case VariantType.Date
                Return CType(CDate(var.Value).AddDays(num), VB6Variant)

            Case VariantType.String
                Return CType(StrToDbl(var.Value) + CDbl(num), VB6Variant)

            Case VariantType.Byte
                Return CType(CByte(var.Value) + num, VB6Variant)

            Case VariantType.Long
                Return CType(CLng(var.Value) + num, VB6Variant)

            Case Else
                VB6Errors.TypeMismatch(Nothing)

        End Select
    End Operator

    Public Shared Operator +(num As Double, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    Public Shared Operator +(var As VB6Variant, num As Decimal) As VB6Variant
        Select Case var.VarType

            Case VariantType.Empty
                Return CType(num, VB6Variant)

            Case VariantType.Null
                Return var

            ' Every listed subtype, including String through `CDec`, is added as Decimal and
            ' tagged with `CurrencyVariantType` rather than Decimal.
            Case VariantType.Boolean,
                 VariantType.Short,
                 VariantType.Integer,
                 VariantType.Long,
                 VariantType.Byte,
                 VariantType.String,
                 VariantType.Single,
                 VariantType.Double,
                 VariantType.Currency
                Return New VB6Variant(CDec(var.Value) + num, CurrencyVariantType)

            ' Only a Decimal operand keeps the Decimal subtype.
            Case VariantType.Decimal
                Return New VB6Variant(CDec(var.Value) + num, VariantType.Decimal)

            ' The date is turned into its day-number Double by `CDbl6`, so the result is a Decimal
            ' number, not a Date.
            Case VariantType.Date
                Return CType(CDec(CDbl6(var.Value)) + num, VB6Variant)

            Case Else
                VB6Errors.TypeMismatch(Nothing)

        End Select
    End Operator

    Public Shared Operator +(num As Decimal, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    Public Shared Operator +(var As VB6Variant, num As Date) As VB6Variant
        Select Case var.VarType

            Case VariantType.Empty
                Return CType(num, VB6Variant)

            Case VariantType.Null
                Return var

            ' A Boolean True converts to -1, which moves the date back one day.
            Case VariantType.Boolean, VariantType.Short
                Return CType(num.AddDays(CType(var.Value, Int16)), VB6Variant)

            Case VariantType.Integer
                Return CType(num.AddDays(CType(var.Value, Int32)), VB6Variant)

            Case VariantType.Single
                Return CType(num.AddDays(CType(var.Value, Single)), VB6Variant)

            Case VariantType.Double
                Return CType(num.AddDays(CDbl6(var.Value)), VB6Variant)

            Case VariantType.Decimal, VariantType.Currency
                Return CType(num.AddDays(CDec(var.Value)), VB6Variant)

            ' The right-hand date is converted to a day count by `DateToDouble6` and added as days
            ' to the stored date.
            Case VariantType.Date
                Return CType(CDate(var.Value).AddDays(DateToDouble6(num)), VB6Variant)

            ' A string is parsed as a day count, so "2" moves the date two days forward.
            Case VariantType.String
                Return CType(num.AddDays(StrToDbl(var.Value)), VB6Variant)

            Case VariantType.Byte
                Return CType(num.AddDays(CByte(var.Value)), VB6Variant)

            Case VariantType.Long
                Return CType(num.AddDays(CLng(var.Value)), VB6Variant)

            Case Else
                VB6Errors.TypeMismatch(Nothing)

        End Select
    End Operator

    Public Shared Operator +(num As Date, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    Public Shared Operator +(var As VB6Variant, str As String) As VB6Variant
        ' The string is normalized before any check, so the branches below always see the value
        ' `FixNullString` returns.
        str = FixNullString(str)
        Select Case var.VarType

            Case VariantType.Empty
                Return CType(str, VB6Variant)

            Case VariantType.Null
                Return var

            ' Numbers and a numeric string add as Doubles: 2 + "3" gives 5. A non-numeric string
            ' falls through to the type mismatch below.
            Case VariantType.Boolean, VariantType.Short, VariantType.Integer, VariantType.Single,
                 VariantType.Double, VariantType.Byte,
                 VariantType.Error, VariantType.Object, VariantType.DataObject, VariantType.Variant, VariantType.Long
                If IsNumeric6(str) Then Return CType(CDbl(var.Value) + CDbl(str), VB6Variant)

            ' `CDec6` parses the string with no `IsNumeric6` guard, and the result keeps the left
            ' subtype.
            Case VariantType.Currency, VariantType.Decimal
                Return New VB6Variant(CDec(var.Value) + CDec6(str), var.VarType)

            Case VariantType.Date
                If IsNumeric6(str) Then
                    ' The group separator is stripped before parsing, so "1,000" adds 1000 days.
                    str = str.Replace(Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")
                    Return CType(CDate(var.Value).AddDays(CDbl(str)), VB6Variant)
                End If

            ' A String or Char variant concatenates instead of adding numerically: "a" + "1" gives
            ' "a1".
            Case VariantType.String, VariantType.Char
                Return CType(CStr(var.Value) & str, VB6Variant)

            Case Else
                ' Other subtypes add numerically only when the string is numeric.
                If IsNumeric6(str) Then Return CType(CDbl(var.Value) + CDbl(str), VB6Variant)

        End Select

        ' Reached whenever a branch above did not return.
        VB6Errors.TypeMismatch(Nothing)
    End Operator

    Public Shared Operator +(str As String, var As VB6Variant) As VB6Variant
        str = FixNullString(str)
        Select Case var.VarType

            ' Only a String variant needs this overload's own handling, to keep `str` on the left
            ' of the concatenation; other subtypes add the same either way, so they delegate.
            Case VariantType.String
                Return CType(str & CStr(var.Value), VB6Variant)

            Case Else
                Return var + str

        End Select
    End Operator

    ''' <summary>
    ''' The char becomes a one-character string and goes through the string overload. The variant
    ''' result is then converted to the declared String return type.
    ''' </summary>
    Public Shared Operator +(var As VB6Variant, str As Char) As String
        Return var + CStr(str)
    End Operator

    Public Shared Operator +(str As Char, var As VB6Variant) As String
        Return CStr(str) + var
    End Operator


    Public Shared Operator +(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        ' Null on the right is checked first, so Empty + Null and 5 + Null both give Null.
        If var2.VarType = VariantType.Null Then Return var2
        Select Case var.VarType

            Case VariantType.Empty
                Return var2

            Case VariantType.Null
                Return var

            ' The left value is unwrapped to Int16 (True becomes -1) and added again with the
            ' right variant still wrapped, so the right side's type picks the result type.
            Case VariantType.Boolean, VariantType.Short
                Return CType(var.Value, Int16) + var2

            Case VariantType.Integer
                Return CType(var.Value, Int32) + var2

            Case VariantType.Single
                Return CType(var.Value, Single) + var2

            Case VariantType.Double
                Return CType(var.Value, Double) + var2

            ' A Decimal or Currency left side switches on the right type. A Decimal right side
            ' promotes the result to Decimal; the listed types keep the left subtype; others fall
            ' through to the mismatch.
            Case VariantType.Decimal, VariantType.Currency
                Select Case var2.VarType

                    Case VariantType.Empty
                        Return var

                    Case VariantType.Boolean,
                         VariantType.Short,
                         VariantType.Integer,
                         VariantType.Long,
                         VariantType.Byte,
                         VariantType.String,
                         VariantType.Single,
                         VariantType.Double,
                         VariantType.Date,
                         VariantType.Currency
                        ' `CDec6` handles the String and Date right-hand values.
                        Return New VB6Variant(CDec(var.Value) + CDec6(var2.Value), var.VarType)

                    Case VariantType.Decimal
                        Return New VB6Variant(CDec(var.Value) + CDec(var2.Value), VariantType.Decimal)

                End Select

            ' The date overload adds the right side as days.
            Case VariantType.Date
                Return CDate(var.Value) + var2

            ' The string-first overload concatenates when the right side is also a String and
            ' otherwise adds.
            Case VariantType.String
                Return CStr(var.Value) + var2

            Case VariantType.Byte
                Return CByte(var.Value) + var2

            Case VariantType.Long
                Return CLng(var.Value) + var2

        End Select
        ' Reached for left subtypes with no case, and for Decimal or Currency with an unlisted
        ' right type.
        VB6Errors.TypeMismatch(Nothing)
    End Operator

    Public Shared Operator +(var As VB6Variant, num As Object) As VB6Variant
        Dim var2 As VB6Variant = Nothing
        ' An object that converts to a variant uses variant addition. If not, a String left side
        ' concatenates with `&`, and anything else is added as a Double from `CDbl6`.
        If TryCastToVB6Variant(num, var2) Then
            Return var + var2
        ElseIf var.VarType = VariantType.String Then
            Return var & num
        Else
            Return var + CDbl6(num)
        End If
    End Operator

    Public Shared Operator +(num As Object, var As VB6Variant) As VB6Variant
        Dim var2 As VB6Variant = Nothing
        ' The converted object stays on the left, so concatenation keeps the caller's operand
        ' order.
        If TryCastToVB6Variant(num, var2) Then
            Return var2 + var
        Else
            Return var + num
        End If
    End Operator

#End Region

#Region "Operator And"

    ''' <summary>
    ''' False And anything is False, but `CheckTrueFalseString` still runs on `var` first.
    ''' </summary>
    Public Shared Operator And(var As VB6Variant, num As Boolean) As VB6Variant
        If num = False Then
            CheckTrueFalseString(var)
            Return False
        ElseIf var.IsNull Then
            Return var
        ElseIf num Then
            CheckTrueFalseString(var)
            Return var
        Else
            Return var And CShort(-CInt(num))
        End If

    End Operator

    Public Shared Operator And(num As Boolean, var As VB6Variant) As VB6Variant
        Return var And num
    End Operator

    ''' <summary>
    ''' Byte, Int16, Int32, Int64, Single and Decimal operands all widen to Double and share the
    ''' Double overload's rules.
    ''' </summary>
    Public Shared Operator And(var As VB6Variant, num As Byte) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Byte, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Int16) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Int16, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Int32) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Int32, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Int64) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Int64, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Single) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Single, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Double) As VB6Variant
        ' Zero clears every bit, so the result is Integer 0 even when `var` is Null, because this
        ' test runs before the Null test.
        If num = 0 Then
            CheckTrueFalseString(var)
            Return CInt(0)
        ElseIf var.IsNull Then
            Return var
        ElseIf num = -1 Then
            CheckTrueFalseString(var)
            Return var
        Else
            ' Both sides are rounded to Int32 with `CInt` and combined bit by bit: 12 And 10 gives
            ' 8. Banker's rounding applies, so 2.5 becomes 2.
            Return CInt(StrToDbl(var)) And CInt(num)
        End If
    End Operator

    Public Shared Operator And(num As Double, var As VB6Variant) As VB6Variant
        Return var And num
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Decimal) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(num As Decimal, var As VB6Variant) As VB6Variant
        Return var And CDbl(num)
    End Operator

    Public Shared Operator And(var As VB6Variant, num As Date) As VB6Variant
        If var.IsNull Then
            Return var
        Else
            ' The date becomes its day number through `CDbl6`, then `CInt`, and is combined bit by
            ' bit with `var`.
            Return CInt(StrToDbl(var)) And CInt(CDbl6(num))
        End If
    End Operator

    Public Shared Operator And(num As Date, var As VB6Variant) As VB6Variant
        Return var And num
    End Operator

    Public Shared Operator And(var As VB6Variant, num As String) As VB6Variant
        ' The string is parsed by `StrToDbl` and takes the Double path, so "0" gives Integer 0.
        Return var And StrToDbl(num)
    End Operator

    Public Shared Operator And(num As String, var As VB6Variant) As VB6Variant
        Return var And num
    End Operator

    Public Shared Operator And(var As VB6Variant, str As Char) As String
        Return var And CStr(str)
    End Operator

    Public Shared Operator And(str As Char, var As VB6Variant) As String
        Return CStr(str) And var
    End Operator

    Public Shared Operator And(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        ' Two Booleans give a Boolean result rather than the Integer the bitwise path returns.
        If var.VarType = VariantType.Boolean AndAlso var2.VarType = VariantType.Boolean Then Return CBool(var.Value) And CBool(var2.Value)
        ' TRUE AND FALSE --> FALSE
        If var.VarType = VariantType.Boolean AndAlso CBool(var.Value) = False Then
            CheckTrueFalseString(var2)
            Return False
        ElseIf var2.VarType = VariantType.Boolean AndAlso CBool(var2.Value) = False Then
            CheckTrueFalseString(var)
            Return False
        ElseIf var.IsNumeric AndAlso CDbl(var.Value) = 0.0# Then
            Return CInt(0)
        ElseIf var2.IsNumeric AndAlso CDbl(var2.Value) = 0.0# Then
            Return CInt(0)
        ElseIf var.IsNull OrElse var2.IsNull Then
            Return Null
        Else
            ' Both sides are parsed to Double, rounded to Int32 and combined bit by bit.
            Return CInt(StrToDbl(var)) And CInt(StrToDbl(var2))
        End If
    End Operator

    Public Shared Operator And(var As VB6Variant, obj As Object) As VB6Variant
        Dim var2 As VB6Variant = Nothing
        ' An object that converts to a variant takes the variant-and-variant rules; otherwise it
        ' is parsed as a Double.
        If TryCastToVB6Variant(obj, var2) Then Return var And var2
        Return var And StrToDbl(obj)
    End Operator

    Public Shared Operator And(obj As Object, var As VB6Variant) As VB6Variant
        Return var And obj
    End Operator

#End Region

#Region "Operator Or"

    Public Shared Operator Or(var As VB6Variant, num As Boolean) As VB6Variant
        ' True Or anything is True once `var` passes `CheckTrueFalseString`.
        If num Then
            CheckTrueFalseString(var)
            Return True
        ElseIf var.IsNull Then
            Return var
        ElseIf num = False Then
            CheckTrueFalseString(var)
            Return var
        Else
            Return CShort(-CInt(num)) Or var
        End If
    End Operator

    Public Shared Operator Or(num As Boolean, var As VB6Variant) As VB6Variant
        Return var Or num
    End Operator

    ''' <summary>
    ''' Numeric operands widen to Double before the Or, matching the And overloads.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, num As Byte) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(num As Byte, var As VB6Variant) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(var As VB6Variant, num As Int16) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(num As Int16, var As VB6Variant) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(var As VB6Variant, num As Int32) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(num As Int32, var As VB6Variant) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(var As VB6Variant, num As Int64) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(num As Int64, var As VB6Variant) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(var As VB6Variant, num As Single) As VB6Variant
        Return var Or CDbl(num)
    End Operator

    Public Shared Operator Or(num As Single, var As VB6Variant) As VB6Variant
        Return var Or CDbl(num)
    End Operator

#End Region


End Structure
