' Implements the Or, & and / operators for the variant against primitive, Date, String, Char,
' Object and variant operands. Most overloads only convert the other operand and forward to a core
' overload: Or(VB6Variant, Double), Or(VB6Variant, VB6Variant), &(VB6Variant, String),
' &(VB6Variant, VB6Variant), and / with a Single, Double or Decimal on either side. The core
' overloads share a few rules. Null propagates, and Empty adds nothing to a concatenation. Zero
' divisors go to RaiseDivisionByZeroError, and unsupported VarTypes go to VB6Errors.TypeMismatch.
' StrToDbl turns strings and other values into numbers throughout.
Partial Public Structure VB6Variant
    Implements IConvertible, IEnumerable

#Region "Operator overloads"

    ''' <summary>
    ''' Core Or for a numeric operand. A -1 operand short-circuits to True, and a 0 operand returns
    ''' the variant itself. Any other value converts both sides to Integer and ORs them bitwise, so
    ''' a variant "5" with 2 gives 5 Or 2 = 7.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, num As Double) As VB6Variant

        ' This test comes before the Null check, so Null Or -1 gives True rather than Null.
        If num = -1 Then

            CheckTrueFalseString(var)

            Return True
        End If

        If var.IsNull Then Return var

        ' Zero cannot change any bit, so the variant is returned with its original VarType instead
        ' of being converted to Integer.
        If num = 0 Then
            CheckTrueFalseString(var)

            Return var
        End If

        ' CInt rounds half to even and overflows outside the Int32 range. So 3.6 Or 1 becomes 4 Or
        ' 1 = 5, and 2.5 rounds to 2.
        Return CInt(StrToDbl(var)) Or CInt(num)

    End Operator

    ''' <summary>
    ''' Or is commutative, so the reversed form just swaps the operands.
    ''' </summary>
    Public Shared Operator Or(num As Double, var As VB6Variant) As VB6Variant

        Return var Or num

    End Operator

    ''' <summary>
    ''' The Decimal becomes a Double before the integer conversion, so digits beyond Double
    ''' precision are lost.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, num As Decimal) As VB6Variant

        Return var Or CDbl(num)

    End Operator

    Public Shared Operator Or(num As Decimal, var As VB6Variant) As VB6Variant

        Return var Or CDbl(num)

    End Operator

    ''' <summary>
    ''' Dates have no -1 or 0 shortcut. Only Null propagates, and otherwise the date's numeric value
    ''' from CDbl6 is rounded to Integer and ORed.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, num As Date) As VB6Variant

        If var.IsNull Then Return var

        Return CInt(StrToDbl(var)) Or CInt(VB6Methods.CDbl6(num))

    End Operator

    Public Shared Operator Or(num As Date, var As VB6Variant) As VB6Variant

        Return var Or num

    End Operator

    ''' <summary>
    ''' The string is parsed first, so "-1" and "0" reach the Double overload's True and identity
    ''' shortcuts.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, num As String) As VB6Variant

        Return var Or StrToDbl(num)

    End Operator

    Public Shared Operator Or(num As String, var As VB6Variant) As VB6Variant

        Return var Or num

    End Operator

    ''' <summary>
    ''' The Char becomes a one-character string. The variant result is then converted to String to
    ''' fit the declared return type.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, str As Char) As String

        Return var Or CStr(str)

    End Operator

    Public Shared Operator Or(str As Char, var As VB6Variant) As String

        Return CStr(str) Or var

    End Operator

    ''' <summary>
    ''' Core Or for two variants. The checks run in a fixed order: two Booleans, then either side
    ''' True, then either numeric side -1, then Null, then a bitwise integer Or. For example, Null
    ''' Or True reaches the second Boolean check and gives True, while Null Or 3 falls through to
    ''' Null.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        If var.VarType = VariantType.Boolean AndAlso var2.VarType = VariantType.Boolean Then Return CBool(var.Value) Or CBool(var2.Value)

        If var.VarType = VariantType.Boolean AndAlso CBool(var.Value) Then

            CheckTrueFalseString(var2)

            Return True
        End If

        If var2.VarType = VariantType.Boolean AndAlso CBool(var2.Value) Then

            CheckTrueFalseString(var)

            Return True
        End If

        ' These return Integer -1, not Boolean True, so the result's VarType depends on which
        ' check matched first.
        If var.IsNumeric AndAlso CDbl(var.Value) = -1 Then Return -1
        If var2.IsNumeric AndAlso CDbl(var2.Value) = -1 Then Return -1

        ' Empty is not Null, so it falls through to StrToDbl and the integer Or.
        If var.IsNull OrElse var2.IsNull Then Return Null

        Return CInt(StrToDbl(var)) Or CInt(StrToDbl(var2))

    End Operator

    ''' <summary>
    ''' An operand that converts to a variant uses the two-variant rules. Anything else is parsed to
    ''' a Double and goes through the numeric overload.
    ''' </summary>
    Public Shared Operator Or(var As VB6Variant, obj As Object) As VB6Variant

        Dim var2 As New VB6Variant

        If TryCastToVB6Variant(obj, var2) Then
            Return var Or var2

        Else
            Return var Or StrToDbl(obj)

        End If

    End Operator

    Public Shared Operator Or(obj As Object, var As VB6Variant) As VB6Variant

        Return var Or obj

    End Operator

    ''' <summary>
    ''' Empty and Null add nothing, so Null &amp; "x" gives the String "x" rather than Null. The
    ''' string is normalised with FixNullString before joining.
    ''' </summary>
    Public Shared Operator &(var As VB6Variant, str As String) As String

        str = Functions.FixNullString(str)

        Select Case var.VarType

            Case VariantType.Empty, VariantType.Null
                Return str

            Case Else
                Return var.ToString() & str

        End Select

    End Operator

    ''' <summary>
    ''' This mirrors the overload above with the variant's text placed after the string.
    ''' </summary>
    Public Shared Operator &(str As String, var As VB6Variant) As String

        str = Functions.FixNullString(str)

        Select Case var.VarType

            Case VariantType.Empty, VariantType.Null
                Return str

            Case Else
                Return str & var.ToString()

        End Select

    End Operator

    ''' <summary>
    ''' The Char is widened to a one-character string and handled by the String overload.
    ''' </summary>
    Public Shared Operator &(var As VB6Variant, str As Char) As String

        Return var & CStr(str)

    End Operator

    Public Shared Operator &(str As Char, var As VB6Variant) As String

        Return CStr(str) & var

    End Operator

    ''' <summary>
    ''' A convertible operand goes through the two-variant concatenation, whose variant result is
    ''' converted to String on return. Other objects are normalised with FixNullString and joined as
    ''' text.
    ''' </summary>
    Public Shared Operator &(var As VB6Variant, num As Object) As String

        Dim numVB6 As New VB6Variant

        If TryCastToVB6Variant(num, numVB6) Then
            Return var & numVB6

        Else
            Return var & Functions.FixNullString(num)

        End If

    End Operator

    ''' <summary>
    ''' This mirrors the overload above, with the object's text placed first.
    ''' </summary>
    Public Shared Operator &(num As Object, var As VB6Variant) As String

        Dim numVB6 As New VB6Variant

        If TryCastToVB6Variant(num, numVB6) Then
            Return numVB6 & var

        Else
            Return Functions.FixNullString(num) & var

        End If

    End Operator

    ''' <summary>
    ''' Only Null &amp; Null gives Null. Any other Empty or Null side is dropped by forwarding to
    ''' the String overloads, so Empty &amp; Null falls into the first ElseIf and gives a String,
    ''' not Null.
    ''' </summary>
    Public Shared Operator &(var As VB6Variant, var2 As VB6Variant) As VB6Variant

        If var.VarType = VariantType.Null AndAlso var2.VarType = VariantType.Null Then
            Return var

        ElseIf var.VarType = VariantType.Empty OrElse var.VarType = VariantType.Null Then
            Return "" & var2

        ElseIf var2.VarType = VariantType.Empty OrElse var2.VarType = VariantType.Null Then
            Return var & ""

        Else
            Return var.ToString() & var2.ToString()

        End If

    End Operator

    ''' <summary>
    ''' A Boolean divisor becomes CShort(num), which is -1 for True and 0 for False. The conversion
    ''' target follows the dividend's VarType, so a Single dividend stays Single and a Decimal
    ''' dividend stays Decimal. For example, Single 3 / True = 3 / -1F = -3. Dividing by False
    ''' reaches the zero check in the target overload.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Boolean) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return var / CSng(CShort(num))

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return var / CDbl(CShort(num))

            Case VariantType.String
                Return var / StrToDbl(num)

            Case VariantType.Decimal
                Return var / CDec(num)

            Case Else
                Return var / CDbl(CShort(num))

        End Select

    End Operator

    ''' <summary>
    ''' This mirrors the overload above. The divisor's VarType picks whether the Boolean, as -1 or
    ''' 0, is widened to Single, Double or Decimal before the variant overload divides.
    ''' </summary>
    Public Shared Operator /(num As Boolean, var As VB6Variant) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return CSng(CShort(num)) / var

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return CDbl(CShort(num)) / var

            Case VariantType.String
                Return StrToDbl(num) / var

            Case VariantType.Decimal
                Return CDec(num) / var

            Case Else
                Return CDbl(CShort(num)) / var

        End Select

    End Operator

    ''' <summary>
    ''' A Byte divisor is widened to match the dividend: Single for Single, Decimal for Decimal and
    ''' Double otherwise. StrToDbl is used for String dividends.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Byte) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return var / CSng(num)

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return var / CDbl(num)

            Case VariantType.String
                Return var / StrToDbl(num)

            Case VariantType.Decimal
                Return var / CDec(num)

            Case Else
                Return var / CDbl(num)

        End Select

    End Operator

    ''' <summary>
    ''' Mirror of the Byte overload, with the Byte as the dividend.
    ''' </summary>
    Public Shared Operator /(num As Byte, var As VB6Variant) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return CSng(num) / var

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return CDbl(num) / var

            Case VariantType.String
                Return StrToDbl(num) / var

            Case VariantType.Decimal
                Return CDec(num) / var

            Case Else
                Return CDbl(num) / var

        End Select

    End Operator

    ''' <summary>
    ''' Same dispatch as the Byte overload, applied to a Short divisor.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Short) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return var / CSng(num)

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return var / CDbl(num)

            Case VariantType.String
                Return var / StrToDbl(num)

            Case VariantType.Decimal
                Return var / CDec(num)

            Case Else
                Return var / CDbl(num)

        End Select

    End Operator

    ''' <summary>
    ''' Mirror of the Short overload, with the Short as the dividend.
    ''' </summary>
    Public Shared Operator /(num As Short, var As VB6Variant) As VB6Variant

        Select Case var.VarType

            Case VariantType.Single
                Return CSng(num) / var

            Case VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return CDbl(num) / var

            Case VariantType.String
                Return StrToDbl(num) / var

            Case VariantType.Decimal
                Return CDec(num) / var

            Case Else
                Return CDbl(num) / var

        End Select

    End Operator

    ''' <summary>
    ''' There is no Single case here, so a Single dividend divided by an Integer is computed in
    ''' Double precision through Case Else.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Integer) As VB6Variant

        Select Case var.VarType

            Case VariantType.String
                Return var / StrToDbl(num)

            Case VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return var / CDbl(num)

            Case VariantType.Decimal
                Return var / CDec(num)

            Case Else
                Return var / CDbl(num)

        End Select

    End Operator

    ''' <summary>
    ''' Mirror of the Integer overload. It likewise has no Single branch.
    ''' </summary>
    Public Shared Operator /(num As Integer, var As VB6Variant) As VB6Variant

        Select Case var.VarType

            Case VariantType.String
                Return StrToDbl(num) / var

            Case VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                Return CDbl(num) / var

            Case VariantType.Decimal
                Return CDec(num) / var

            Case Else
                Return CDbl(num) / var

        End Select

    End Operator

    ''' <summary>
    ''' Long always goes through Double, so magnitudes above 2^53 lose precision before dividing.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Long) As VB6Variant

        Return var / CDbl(num)

    End Operator

    Public Shared Operator /(num As Long, var As VB6Variant) As VB6Variant

        Return CDbl(num) / var

    End Operator

    ''' <summary>
    ''' Core division by a Single. The small integer types, Single, Boolean and Empty produce a
    ''' Single, for example Short 7 / 2F = CSng(3.5). Double, Currency, Date and String produce a
    ''' Double. A Decimal dividend yields a Decimal variant.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Single) As VB6Variant

        Dim var2 As New VB6Variant

        If var.IsNull Then Return var

        ' The Null test runs first, so Null / 0 returns Null instead of reaching the
        ' division-by-zero check.
        If num = 0 Then RaiseDivisionByZeroError(var, num)

        Select Case var.VarType

            Case VariantType.Empty, VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Boolean, VariantType.Byte, VariantType.Long
                Return CSng(VB6Methods.CDbl6(var.Value) / num)

            Case VariantType.Null, VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, CType(15, VariantType), CType(16, VariantType), VariantType.Char, CType(19, VariantType)
                ' Returns a default variant after the mismatch so that every path has a value.
                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Double, VariantType.Currency
                Return CDbl(var.Value) / num

            Case VariantType.Date
                Return VB6Methods.CDbl6(var.Value) / num

            Case VariantType.String
                Return StrToDbl(var.Value) / num

            Case VariantType.Decimal
                ' Both operands are converted to Decimal, and the result is tagged explicitly so
                ' it keeps the Decimal VarType.
                Return New VB6Variant(CDec(var.Value) / CDec(num), VariantType.Decimal)

            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return var2

        End Select

    End Operator

    ''' <summary>
    ''' Core division of a Single by a variant. The divisor is converted for its VarType and tested
    ''' for zero before dividing. Short, Single, Boolean and Byte divisors divide in Single, while
    ''' Integer, Double, Currency and Long divide in Double. For example, 1F / "4" parses to 4 and
    ''' gives 0.25.
    ''' </summary>
    Public Shared Operator /(num As Single, var As VB6Variant) As VB6Variant

        Dim var2 As New VB6Variant

        Select Case var.VarType

            ' An Empty divisor counts as zero and always goes to the division-by-zero error,
            ' followed by the mismatch call.
            Case VariantType.Empty
                RaiseDivisionByZeroError(num, var)

                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Null
                Return var

            Case VariantType.Short, VariantType.Single, VariantType.Boolean, VariantType.Byte

                Dim val As Single = CSng(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return num / val

            Case VariantType.Integer, VariantType.Double, VariantType.Currency, VariantType.Long
                Dim val As Double = CDbl(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return num / val

            Case VariantType.Date, VariantType.String
                ' Date and String divisors are both converted through StrToDbl, not CDbl.
                Dim val As Double = StrToDbl(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return num / val

            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, CType(15, VariantType), CType(16, VariantType), VariantType.Char, CType(19, VariantType)
                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Decimal
                Dim val As Decimal = CDec(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return New VB6Variant(CDec(num) / val, VariantType.Decimal)

            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return var2

        End Select

    End Operator

    ''' <summary>
    ''' Core division by a Double. Empty, Date and String dividends are converted with StrToDbl, so
    ''' "10" / 4.0 = 2.5. Numeric kinds use CDbl, and a Decimal dividend keeps Decimal precision.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Double) As VB6Variant

        Dim var2 As New VB6Variant

        If var.IsNull Then Return var
        If num = 0 Then RaiseDivisionByZeroError(var, num)

        Select Case var.VarType

            Case VariantType.Empty, VariantType.Date, VariantType.String
                Return StrToDbl(var.Value) / num

            Case VariantType.Null, VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, CType(15, VariantType), CType(16, VariantType), VariantType.Char, CType(19, VariantType)
                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Boolean, VariantType.Byte, VariantType.Long
                Return CDbl(var.Value) / num

            Case VariantType.Decimal
                Return New VB6Variant(CDec(var.Value) / CDec(num), VariantType.Decimal)

            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return var2

        End Select

    End Operator

    ''' <summary>
    ''' Core division of a Double by a variant. Zero is tested after converting the divisor, so a
    ''' Boolean True divides as -1, for example 6 / True = -6.
    ''' </summary>
    Public Shared Operator /(num As Double, var As VB6Variant) As VB6Variant

        Dim var2 As New VB6Variant

        Select Case var.VarType

            Case VariantType.Empty
                RaiseDivisionByZeroError(num, var)

                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Null
                Return var

            Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Boolean, VariantType.Byte, VariantType.Long

                Dim val As Double = CDbl(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return num / val

            Case VariantType.Date, VariantType.String
                Dim val As Double = StrToDbl(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return num / val

            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, CType(15, VariantType), CType(16, VariantType), VariantType.Char, CType(19, VariantType)
                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Decimal
                Dim val As Decimal = CDec(var.Value)
                If val = 0 Then RaiseDivisionByZeroError(num, var)

                Return New VB6Variant(CDec(num) / val, VariantType.Decimal)

            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return var2

        End Select

    End Operator

    ''' <summary>
    ''' Core division by a Decimal. The result type depends on the dividend and on the shared
    ''' TreatCurrencyAsDecimal setting. With the setting off, Integer 1 / 3D is computed as a Double
    ''' rather than a Decimal.
    ''' </summary>
    Public Shared Operator /(var As VB6Variant, num As Decimal) As VB6Variant

        Dim var2 As New VB6Variant

        If var.IsNull Then Return var
        If num = 0 Then RaiseDivisionByZeroError(var, num)

        Select Case var.VarType

            Case VariantType.Empty
                ' An Empty dividend counts as zero, so the quotient is Decimal 0 without any
                ' division once the divisor is known to be nonzero.
                Return CDec(0)

            Case VariantType.Null, VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, CType(15, VariantType), CType(16, VariantType), VariantType.Char, CType(19, VariantType)
                VB6Errors.TypeMismatch(Nothing)
                Return var2

            Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.String, VariantType.Boolean, VariantType.Byte, VariantType.Long

                ' The setting chooses a Decimal quotient through CDec6 or a Double quotient
                ' through StrToDbl, for every listed dividend type including String and Date.
                If TreatCurrencyAsDecimal Then
                    Return New VB6Variant(CDec6(var.Value) / num, VariantType.Decimal)

                Else
                    Return New VB6Variant(StrToDbl(var.Value) / CDbl(num), VariantType.Double)

                End If

            Case VariantType.Decimal
                ' A Decimal divided by a Decimal stays in Decimal arithmetic whatever the setting
                ' is.
                Return New VB6Variant(CDec(var.Value) / num, VariantType.Decimal)

            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return var2

        End Select

    End Operator

#End Region

End Structure
