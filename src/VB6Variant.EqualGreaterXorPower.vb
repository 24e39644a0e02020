' Operator overloads for the VB6Variant structure covering division, equality, Xor,
' exponentiation, IsFalse, greater-than and greater-or-equal, each with forms for primitives,
' Date, String, Char, Object and a second VB6Variant. Most typed forms only convert their plain
' operand, with CDbl, CShort or StrToDbl, and forward to another overload of the same operator, so
' a few central overloads hold the real rules. Comparisons all start from CompareTo and test the
' sign of its result. Division, Xor and exponentiation return a Null operand unchanged instead of
' computing. Char forms turn the character into a one-character String, reuse the String form and
' return the outcome as text. Object forms first try TryCastToVB6Variant and parse the object with
' StrToDbl only when that fails.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic.Strings

Partial Public Structure VB6Variant
    Implements IEnumerable, IConvertible

#Region "Public Fields"

#End Region

#Region "Operators"

    ''' <summary>
    ''' Divides a Decimal by a variant, with the divisor's VarType choosing between an error, Null
    ''' propagation and the result type. For example, 10D divided by a String variant "4" gives a
    ''' Double 2.5 when TreatCurrencyAsDecimal is off, or a Decimal 2.5 when it is on.
    ''' </summary>
    Public Overloads Shared Operator /(num As Decimal, var As VB6Variant) As VB6Variant
        ' Returned only after an error call, so every path of the function still yields a value if
        ' that call returns instead of raising.
        Dim emptyResult As New VB6Variant()

        Select Case var.VarType
            Case VariantType.Empty
                ' Treat Empty as 0
                ' Will raise an error
                RaiseDivisionByZeroError(num, var)
                ' This Type Mismatch call and the Empty return are reached only if
                ' RaiseDivisionByZeroError returns without raising.
                VB6Errors.TypeMismatch(Nothing)
                Return emptyResult
            Case VariantType.Null
                ' A Null divisor makes the quotient the same Null variant.
                Return var
            Case VariantType.Boolean,
                 VariantType.Short, VariantType.Integer, VariantType.Long,
                 VariantType.Byte,
                 VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Date,
                 VariantType.String
                ' Convert to double since string can be something like 1e6

                If StrToDbl(var.Value) = 0 Then
                    ' Any value that StrToDbl reads as 0, including a string form of zero, raises
                    ' the division error before either division below is tried.
                    RaiseDivisionByZeroError(num, var)
                End If

                ' With the flag on, CDec6 and Decimal.Divide keep decimal digits, so 1D divided by
                ' Integer 3 gives a 28-digit Decimal; with it off, both sides become Double.
                If TreatCurrencyAsDecimal Then ' treat Currency as Decimal
                    Return New VB6Variant(Decimal.Divide(num, CDec6(var.Value)), VariantType.Decimal)
                Else
                    ' CDbl6 supplies the Double divisor; a zero divisor has already been routed to
                    ' the error call above.
                    Return New VB6Variant((CDbl(num) / CDbl6(var.Value)), VariantType.Double)
                End If

            ' Object-like types and Char have no numeric reading in this operator and give Type
            ' Mismatch.
            Case VariantType.Object,
                 VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                ' Object error.
                VB6Errors.TypeMismatch(Nothing)
                Return emptyResult

            ' A Decimal divisor gives a Decimal quotient whatever TreatCurrencyAsDecimal says.
            Case VariantType.Decimal
                Dim divisor As Decimal = CDec(var.Value)
                If divisor = 0 Then
                    ' Decimal.Divide throws DivideByZeroException on a zero divisor, so this check
                    ' raises the VB-style error first.
                    RaiseDivisionByZeroError(num, var)
                End If
                Return New VB6Variant(Decimal.Divide(num, divisor), VariantType.Decimal)

            Case Else
                ' Unknown type, should never happen.
                VB6Errors.TypeMismatch(Nothing)
                Return emptyResult

        End Select

    End Operator

    ''' <summary>
    ''' The String operand is parsed with StrToDbl and the division goes to whichever overload
    ''' matches that parsed value.
    ''' </summary>
    Public Overloads Shared Operator /(var As VB6Variant, num As String) As VB6Variant
        Return var / StrToDbl(num)
    End Operator
    Public Overloads Shared Operator /(num As String, var As VB6Variant) As VB6Variant
        Return StrToDbl(num) / var
    End Operator
    ''' <summary>
    ''' The Char becomes a one-character String, the String overload does the division, and the
    ''' variant quotient comes back converted to String.
    ''' </summary>
    Public Overloads Shared Operator /(var As VB6Variant, str As Char) As String
        Return CStr(var / CStr(str))
    End Operator
    Public Overloads Shared Operator /(str As Char, var As VB6Variant) As String
        Return CStr(CStr(str) / var)
    End Operator

    ''' <summary>
    ''' General variant-by-variant division. Apart from Decimal, the dividend is turned into its
    ''' native .NET value according to its VarType and the division is sent again to a
    ''' native-by-variant overload, so the divisor's type rules live in those overloads.
    ''' </summary>
    Public Overloads Shared Operator /(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        Dim result As VB6Variant
        Dim emptyResult As New VB6Variant()

        ' A Null operand on either side is returned unchanged, the left one being checked first,
        ' before any type switch runs.
        If var.IsNull Then
            result = var
        ElseIf var2.IsNull Then
            result = var2
        Else
            Select Case var.VarType
                ' An Empty dividend acts as Integer 0, so the divisor's type still decides the
                ' result and any zero-divisor error.
                Case VariantType.Empty
                    ' Treats Empty as 0.
                    result = (0 / var2)
                Case VariantType.Null, VariantType.Object,
                     VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                    ' Object with value handling.
                    VB6Errors.TypeMismatch(Nothing)
                    result = emptyResult
                ' Each native conversion re-enters a primitive-by-variant overload, which applies
                ' the divisor's type handling.
                Case VariantType.Short
                    result = CShort(var.Value) / var2
                Case VariantType.Integer
                    result = CInt(var.Value) / var2
                Case VariantType.Single
                    result = CSng(var.Value) / var2
                Case VariantType.Double
                    result = CDbl(var.Value) / var2
                ' Currency and Date dividends both go through CDbl6, so they divide as Doubles.
                Case VariantType.Currency
                    result = CDbl6(var.Value) / var2
                Case VariantType.Date
                    result = CDbl6(var.Value) / var2
                ' A String dividend is parsed with StrToDbl, so text such as "1e6" divides as
                ' 1000000.
                Case VariantType.String
                    result = StrToDbl(var.Value) / var2
                ' The Boolean is passed as a Boolean; its numeric value is whatever the overload
                ' it reaches gives it.
                Case VariantType.Boolean
                    result = CBool(var.Value) / var2
                ' A Decimal dividend is handled inline so that the quotient stays Decimal.
                Case VariantType.Decimal
                    Select Case var2.VarType
                        ' An Empty divisor counts as zero and goes straight to the division error.
                        Case VariantType.Empty
                            ' Empty is treated as 0, raises error
                            RaiseDivisionByZeroError(var, var2)
                            ' not reached
                            VB6Errors.TypeMismatch(Nothing)
                            result = emptyResult
                        Case VariantType.Null, VariantType.Object,
                             VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                            ' Object with value handling.
                            VB6Errors.TypeMismatch(Nothing)
                            result = emptyResult
                        ' CDec keeps the quotient in Decimal; for example Decimal 1 divided by
                        ' Integer 4 gives Decimal 0.25, and a Boolean True divisor converts to -1,
                        ' so Decimal 5 divided by True gives -5.
                        Case VariantType.Short, VariantType.Integer, VariantType.Long,
                             VariantType.Byte,
                             VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Boolean, VariantType.Decimal
                            ' Manual conversion to prevent error
                            Dim divisor As Decimal = CDec(var2.Value)
                            If divisor = 0 Then
                                ' Zero division check in case of integers (throws exception in case of double or single)
                                RaiseDivisionByZeroError(var, var2)
                            End If
                            result = New VB6Variant(Decimal.Divide(CDec(var.Value), divisor), VariantType.Decimal)
                        ' Date and String divisors are converted with CDec6 instead of CDec before
                        ' the same zero check.
                        Case VariantType.Date,
                         VariantType.String
                            ' Manual conversion to prevent error
                            Dim divisor As Decimal = CDec6(var2.Value)
                            If divisor = 0 Then
                                ' Zero division check in case of integers (throws exception in case of double or single)
                                RaiseDivisionByZeroError(var, var2)
                            End If
                            result = New VB6Variant(Decimal.Divide(CDec(var.Value), divisor), VariantType.Decimal)
                        Case Else
                            VB6Errors.TypeMismatch(Nothing)
                            result = emptyResult
                    End Select
                ' Byte and Long dividends re-enter the native-by-variant overloads in the same way
                ' as the other integer types.
                Case VariantType.Byte
                    result = CByte(var.Value) / var2
                Case VariantType.Long
                    result = CLng(var.Value) / var2
                Case Else
                    ' Unknown type.
                    VB6Errors.TypeMismatch(Nothing)
                    result = emptyResult
            End Select
        End If
        Return result
    End Operator


    ''' <summary>
    ''' If the object converts to a VB6Variant, the full variant-by-variant rules apply; otherwise
    ''' the object is parsed with StrToDbl. numVB6 receives the converted value.
    ''' </summary>
    Public Overloads Shared Operator /(var As VB6Variant, num As Object) As VB6Variant
        Dim numVB6 As New VB6Variant
        If TryCastToVB6Variant(num, numVB6) Then
            Return var / numVB6
        Else
            Return var / StrToDbl(num)
        End If
    End Operator
    ''' <summary>
    ''' Mirror of the overload above, with the object as the dividend.
    ''' </summary>
    Public Overloads Shared Operator /(num As Object, var As VB6Variant) As VB6Variant
        Dim numVB6 As New VB6Variant
        If TryCastToVB6Variant(num, numVB6) Then
            Return numVB6 / var
        Else
            Return StrToDbl(num) / var
        End If
    End Operator

    ''' <summary>
    ''' Equality holds when CompareTo returns zero; the reversed form below only swaps its operands,
    ''' because equality is symmetric.
    ''' </summary>
    Public Overloads Shared Operator =(var As VB6Variant, num As Boolean) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Boolean, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Byte) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Byte, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Int16) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Int16, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    ''' <summary>
    ''' The CompareTo result is kept as a VB6Variant and returned as it is when it is Null, so
    ''' comparing with Null gives Null rather than False; otherwise its value is tested against 0.
    ''' </summary>
    Public Overloads Shared Operator =(var As VB6Variant, num As Int32) As VB6Variant
        Dim result As VB6Variant = var.CompareTo(num)
        If result.IsNull Then
            Return result
        Else
            Return CInt(result.Value) = 0
        End If
    End Operator
    Public Overloads Shared Operator =(num As Int32, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Int64) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Int64, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Single) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Single, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Double) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Double, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Decimal) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Decimal, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As Date) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As Date, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    Public Overloads Shared Operator =(var As VB6Variant, num As String) As VB6Variant
        Return var.CompareTo(num) = 0
    End Operator
    Public Overloads Shared Operator =(num As String, var As VB6Variant) As VB6Variant
        Return var = num
    End Operator
    ''' <summary>
    ''' The Char is compared as a one-character String and the outcome of the comparison is returned
    ''' as text.
    ''' </summary>
    Public Overloads Shared Operator =(var As VB6Variant, str As Char) As String
        Return CStr(var = CStr(str))
    End Operator
    Public Overloads Shared Operator =(str As Char, var As VB6Variant) As String
        Return CStr(CStr(str) = var)
    End Operator
    ''' <summary>
    ''' Both operands are variants, so CompareTo alone decides equality, including any type coercion
    ''' between them.
    ''' </summary>
    Public Overloads Shared Operator =(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        Return var.CompareTo(var2) = 0
    End Operator
    ''' <summary>
    ''' Equality against an arbitrary object also goes through CompareTo; the reversed form swaps
    ''' its operands.
    ''' </summary>
    Public Overloads Shared Operator =(var As VB6Variant, obj As Object) As VB6Variant
        Return var.CompareTo(obj) = 0
    End Operator
    Public Overloads Shared Operator =(obj As Object, var As VB6Variant) As VB6Variant
        Return var = obj
    End Operator

    ''' <summary>
    ''' A Null variant propagates. False leaves the variant unchanged after CheckTrueFalseString
    ''' checks it. True becomes CShort(True) = -1, so an Integer 5 variant ends up as 5 Xor -1 = -6
    ''' through the Int16 and Double overloads.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Boolean) As VB6Variant
        Dim result As VB6Variant
        If var.IsNull Then
            result = var
        ElseIf Not num Then
            CheckTrueFalseString(var)
            result = var
        Else
            result = CShort(num) Xor var
        End If
        Return result
    End Operator
    Public Overloads Shared Operator Xor(num As Boolean, var As VB6Variant) As VB6Variant
        Return var Xor num
    End Operator

    ''' <summary>
    ''' Byte, Int16, Int32, Int64, Single and Decimal operands widen to Double and use the Double
    ''' overload; Xor is commutative, so each reversed form makes the same call.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Byte) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Byte, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator

    Public Overloads Shared Operator Xor(var As VB6Variant, num As Int16) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Int16, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Int32) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Int32, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Int64) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Int64, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Single) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Single, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    ''' <summary>
    ''' Central numeric Xor. A Null variant propagates, and zero leaves the variant unchanged after
    ''' CheckTrueFalseString checks it. Otherwise both sides go through CInt, which rounds halves to
    ''' even (2.5 becomes 2, 3.5 becomes 4) and throws OverflowException outside the Int32 range.
    ''' For example, "6" Xor 3.0 gives 6 Xor 3 = 5.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Double) As VB6Variant
        Dim result As VB6Variant
        If var.IsNull Then
            result = var
        ElseIf num = 0 Then
            CheckTrueFalseString(var)
            result = var
        Else
            result = CInt(StrToDbl(var)) Xor CInt(num)
        End If
        Return result
    End Operator
    Public Overloads Shared Operator Xor(num As Double, var As VB6Variant) As VB6Variant
        Return var Xor num
    End Operator
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Decimal) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    Public Overloads Shared Operator Xor(num As Decimal, var As VB6Variant) As VB6Variant
        Return var Xor CDbl(num)
    End Operator
    ''' <summary>
    ''' The Date is turned into a number with CDbl6 and then CInt; unlike the Double form, there is
    ''' no shortcut for a zero value.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, num As Date) As VB6Variant
        Dim result As VB6Variant
        If var.IsNull Then
            result = var
        Else
            result = CInt(StrToDbl(var)) Xor CInt(CDbl6(num))
        End If
        Return result
    End Operator
    Public Overloads Shared Operator Xor(num As Date, var As VB6Variant) As VB6Variant
        Return var Xor num
    End Operator
    ''' <summary>
    ''' The String is parsed with StrToDbl and handled by the numeric Xor overload that matches the
    ''' parsed value.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, num As String) As VB6Variant
        Return var Xor StrToDbl(num)
    End Operator
    ''' <summary>
    ''' Xor is commutative, so the reversed String form forwards to the variant-first String
    ''' overload.
    ''' </summary>
    Public Overloads Shared Operator Xor(num As String, var As VB6Variant) As VB6Variant
        Return var Xor num
    End Operator
    ''' <summary>
    ''' The Char goes through the String overload and the variant result is returned as text.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, str As Char) As String
        Return CStr(var Xor CStr(str))
    End Operator
    Public Overloads Shared Operator Xor(str As Char, var As VB6Variant) As String
        Return CStr(CStr(str) Xor var)
    End Operator
    ''' <summary>
    ''' The cases are checked in order. Two Booleans give a logical Xor. A False Boolean on either
    ''' side returns the other operand. A numeric zero on either side returns the other operand.
    ''' Null on either side gives Null. Anything else is converted with StrToDbl and CInt and XORed
    ''' bitwise, so Integer 12 Xor String "10" gives 6.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        If var.VarType = VariantType.Boolean AndAlso var2.VarType = VariantType.Boolean Then Return CBool(var.Value) Xor CBool(var2.Value)
        Dim result As VB6Variant
        If var.VarType = VariantType.Boolean AndAlso Not CBool(var.Value) Then
            ' False Xor var2 = var2
            StrToDbl(var2)
            ' The StrToDbl result above is discarded, so that call matters only for any error it
            ' raises on the returned operand.
            result = var2
        ElseIf var2.VarType = VariantType.Boolean AndAlso Not CBool(var2.Value) Then
            ' var Xor False = var
            StrToDbl(var)
            result = var
        ElseIf var.IsNumeric AndAlso CDbl(var.Value) = 0 Then
            ' 0 Xor var2 = var2
            result = var2
        ElseIf var2.IsNumeric AndAlso CDbl(var2.Value) = 0 Then
            ' var Xor 0 = var
            result = var
        ElseIf var.IsNull OrElse var2.IsNull Then
            ' Reached only when neither operand is a False Boolean or numeric zero, so a zero
            ' paired with Null returns the Null through the earlier branches instead.
            result = [Null]
        Else
            result = CInt(StrToDbl(var)) Xor CInt(StrToDbl(var2))
        End If
        Return result
    End Operator


    ''' <summary>
    ''' A convertible object takes the variant-by-variant rules; otherwise it is parsed with
    ''' StrToDbl. The reversed form swaps its operands, since Xor is commutative.
    ''' </summary>
    Public Overloads Shared Operator Xor(var As VB6Variant, obj As Object) As VB6Variant
        Dim numVB6 As New VB6Variant
        If TryCastToVB6Variant(obj, numVB6) Then
            Return var Xor numVB6
        Else
            Return var Xor StrToDbl(obj)
        End If
    End Operator
    Public Overloads Shared Operator Xor(obj As Object, var As VB6Variant) As VB6Variant
        Return var Xor obj
    End Operator

    ' Exponentiation operator
    Public Overloads Shared Operator ^(var As VB6Variant, num As Boolean) As VB6Variant
        ' A Boolean exponent or base becomes CShort's -1 or 0 and then a Double, so a variant 2
        ' raised to True gives 2 ^ -1 = 0.5.
        Return var ^ CDbl(CShort(num))
    End Operator
    Public Overloads Shared Operator ^(num As Boolean, var As VB6Variant) As VB6Variant
        Return CDbl(CShort(num)) ^ var
    End Operator

    ''' <summary>
    ''' Byte, Int16, Int32, Int64, Single and Decimal operands widen to Double, and each side keeps
    ''' its position, because exponentiation is not commutative.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, num As Byte) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Byte, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator

    Public Overloads Shared Operator ^(var As VB6Variant, num As Int16) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Int16, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator
    Public Overloads Shared Operator ^(var As VB6Variant, num As Int32) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Int32, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator
    Public Overloads Shared Operator ^(var As VB6Variant, num As Int64) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Int64, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator
    Public Overloads Shared Operator ^(var As VB6Variant, num As Single) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Single, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator
    ''' <summary>
    ''' A Null base propagates; otherwise the base is read with StrToDbl and raised as a Double, so
    ''' a String "3" raised to 2.0 gives 9.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, num As Double) As VB6Variant
        Dim result As VB6Variant
        If var.IsNull Then
            result = var
        Else
            result = CDbl(StrToDbl(var)) ^ CDbl(num)
        End If
        Return result
    End Operator
    ''' <summary>
    ''' Here the variant is the exponent: a Null exponent propagates, and otherwise it is read with
    ''' StrToDbl.
    ''' </summary>
    Public Overloads Shared Operator ^(num As Double, var As VB6Variant) As VB6Variant
        Dim result As VB6Variant
        If var.IsNull Then
            result = var
        Else
            result = num ^ CDbl(StrToDbl(var))
        End If
        Return result
    End Operator
    Public Overloads Shared Operator ^(var As VB6Variant, num As Decimal) As VB6Variant
        Return var ^ CDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As Decimal, var As VB6Variant) As VB6Variant
        Return CDbl(num) ^ var
    End Operator
    ''' <summary>
    ''' The String side is parsed with StrToDbl and stays on its own side of the operator.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, num As String) As VB6Variant
        Return var ^ StrToDbl(num)
    End Operator
    Public Overloads Shared Operator ^(num As String, var As VB6Variant) As VB6Variant
        Return StrToDbl(num) ^ var
    End Operator
    ''' <summary>
    ''' The Char goes through the String overload and the variant result is returned as text.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, str As Char) As String
        Return CStr(var ^ CStr(str))
    End Operator
    Public Overloads Shared Operator ^(str As Char, var As VB6Variant) As String
        Return CStr(CStr(str) ^ var)
    End Operator
    ''' <summary>
    ''' The Null exponent is checked before the base, so Null wins even over an Empty base.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        Dim result As VB6Variant

        If var2.VarType = VariantType.Null Then
            ' Null handling. Returns Null.
            result = var2
            Return result
        End If
        Select Case var.VarType
            ' An Empty base gives Integer 0 whatever the exponent, unless the exponent is also
            ' Empty, in which case error 6 is raised first.
            Case VariantType.Empty
                ' Treats Empty as 0.
                If var2.VarType = VariantType.Empty Then
                    Err.Raise(6, Nothing, Nothing, Nothing, Nothing)
                End If
                result = New VB6Variant(0)
            Case VariantType.Null
                result = var
            ' For these bases CDbl6 converts the base, while the exponent always goes through
            ' plain CDbl, so a String exponent relies on CDbl's parsing and not on StrToDbl.
            Case VariantType.Short, VariantType.Integer,
                 VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Date
                result = New VB6Variant(CDbl6(var.Value) ^ CDbl(var2.Value))
            ' A String base is read with StrToDbl, so a base such as "1e2" counts as 100.
            Case VariantType.String
                result = New VB6Variant(StrToDbl(var.Value) ^ CDbl(var2.Value))
            ' Long, Byte, Boolean, Decimal and any remaining types use CDbl on the base as well.
            Case Else
                ' Other types.
                result = New VB6Variant(CDbl(var.Value) ^ CDbl(var2.Value))
        End Select
        Return result
    End Operator


    ''' <summary>
    ''' A convertible object takes the variant-by-variant rules, while any other object is parsed
    ''' with StrToDbl and keeps its side of the operator.
    ''' </summary>
    Public Overloads Shared Operator ^(var As VB6Variant, num As Object) As VB6Variant
        Dim numVB6 As New VB6Variant
        If TryCastToVB6Variant(num, numVB6) Then
            Return var ^ numVB6
        Else
            Return var ^ StrToDbl(num)
        End If
    End Operator
    Public Overloads Shared Operator ^(num As Object, var As VB6Variant) As VB6Variant
        Dim numVB6 As New VB6Variant
        If TryCastToVB6Variant(num, numVB6) Then
            Return numVB6 ^ var
        Else
            Return StrToDbl(num) ^ var
        End If
    End Operator

    ''' <summary>
    ''' VB uses IsFalse when it applies AndAlso to this structure; the result is simply the negation
    ''' of CBool on the variant.
    ''' </summary>
    Public Shared Operator IsFalse(var As VB6Variant) As Boolean
        If CBool(var) Then
            Return False
        End If
        Return True
    End Operator

    ''' <summary>
    ''' Greater-than tests for a positive CompareTo result. Each reversed form asks whether the
    ''' variant compares below the other operand, because num &gt; var is the same as var &lt; num.
    ''' </summary>
    Public Overloads Shared Operator >(var As VB6Variant, num As Boolean) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Boolean, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Byte) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Byte, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Int16) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Int16, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    ''' <summary>
    ''' This Int32 form tests for a CompareTo result equal to 1, where the other forms accept any
    ''' positive result.
    ''' </summary>
    Public Overloads Shared Operator >(var As VB6Variant, num As Int32) As VB6Variant
        Return var.CompareTo(num) = 1
    End Operator
    Public Overloads Shared Operator >(num As Int32, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Int64) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Int64, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Single) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Single, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Double) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Double, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Decimal) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Decimal, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As Date) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As Date, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Public Overloads Shared Operator >(var As VB6Variant, num As String) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Public Overloads Shared Operator >(num As String, var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    ''' <summary>
    ''' The Char is compared as a one-character String and the outcome of the comparison is returned
    ''' as text.
    ''' </summary>
    Public Overloads Shared Operator >(var As VB6Variant, str As Char) As String
        Return CStr(var > CStr(str))
    End Operator
    Public Overloads Shared Operator >(str As Char, var As VB6Variant) As String
        Return CStr(CStr(str) > var)
    End Operator
    ''' <summary>
    ''' Both sides are variants, so the sign of CompareTo alone decides the result.
    ''' </summary>
    Public Overloads Shared Operator >(var As VB6Variant, var2 As VB6Variant) As VB6Variant
        Return var.CompareTo(var2) > 0
    End Operator

    ''' <summary>
    ''' An object operand is passed straight to CompareTo; the reversed form flips the sign test
    ''' instead of its operands.
    ''' </summary>
    Public Overloads Shared Operator >(var As VB6Variant, obj As Object) As VB6Variant
        Return var.CompareTo(obj) > 0
    End Operator
    Public Overloads Shared Operator >(obj As Object, var As VB6Variant) As VB6Variant
        Return var.CompareTo(obj) < 0
    End Operator

    ''' <summary>
    ''' Greater-or-equal is built as the Not of the matching less-than comparison, so the result is
    ''' whatever Not gives for that comparison's result.
    ''' </summary>
    Public Overloads Shared Operator >=(var As VB6Variant, num As Boolean) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Boolean, var As VB6Variant) As VB6Variant
        ' In each reversed form, num >= var becomes Not (num < var), which keeps the operands in
        ' their written order.
        Return Not (num < var)
    End Operator
    Public Overloads Shared Operator >=(var As VB6Variant, num As Byte) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Byte, var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Public Overloads Shared Operator >=(var As VB6Variant, num As Int16) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Int16, var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Public Overloads Shared Operator >=(var As VB6Variant, num As Int32) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Int32, var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Public Overloads Shared Operator >=(var As VB6Variant, num As Int64) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Int64, var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Public Overloads Shared Operator >=(var As VB6Variant, num As Single) As VB6Variant
        Return Not (var < num)
    End Operator
    Public Overloads Shared Operator >=(num As Single, var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator

    ''' <summary>
    ''' The Double form uses the same negated less-than pattern as the other types.
    ''' </summary>
    Public Overloads Shared Operator >=(var As VB6Variant, num As Double) As VB6Variant
        Return Not (var < num)
    End Operator

#End Region

End Structure
