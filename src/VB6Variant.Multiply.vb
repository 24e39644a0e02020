' Multiplication operators for VB6Variant paired with each .NET primitive (Byte, Short, Integer,
' Long, Single, Double, Decimal, Date, String, Char), in either operand order. Each variant-first
' operator switches on var.VarType, converts the stored Value to a matching .NET type, multiplies,
' and wraps the product back into a VB6Variant. The result type therefore follows .NET widening of
' the two operand types, except where a tag is passed explicitly to the constructor.
' Reversed-order operators delegate to the variant-first ones. String operands are routed to the
' Integer or Double overload, and Char operands go through the String overload.
Option Explicit On
Option Infer Off

Partial Public Structure VB6Variant
    Implements IEnumerable, IConvertible

#Region "Properties"

#End Region

#Region "Operators: Multiply"

#Region "With Byte"

    ''' <summary>
    ''' Each result type comes from VB.NET widening of the converted value and the Byte. Short*Byte
    ''' gives Short, Integer*Byte gives Integer and Long*Byte gives Long, so the result is never
    ''' narrower than the variant's own type.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Byte) As VB6Variant
        Select Case var.VarType
            ' Empty is returned unchanged here, so the product stays Empty. The other integral
            ' overloads instead turn Empty into a numeric zero.
            Case VariantType.Empty : Return var
            ' Null propagates through multiplication, so the result is the same Null variant.
            Case VariantType.Null : Return var
            ' Boolean goes through CShort, where True becomes -1, so True * 3 yields Short -3.
            Case VariantType.Short, VariantType.Boolean : Return CType(CShort(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Integer : Return CType(CInt(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            ' Passing var.VarType to the constructor keeps the tag, so a Currency operand stays
            ' Currency and a Decimal stays Decimal.
            Case VariantType.Currency, VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * num, var.VarType)
            ' The date is turned into its Double serial by CDbl6, so the product is a Double.
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            ' The text is parsed by StrToDbl, so "1.5" * 2 gives Double 3.0.
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            ' Return Nothing yields the default VB6Variant and is reached only if TypeMismatch
            ' returns instead of raising.
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' Byte*Byte stays Byte in VB.NET, so 200 * 2 exceeds 255.
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    ''' <summary>
    ''' Operand order does not change the result, so this only swaps the arguments.
    ''' </summary>
    Public Shared Operator *(num As Byte, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Short"

    ''' <summary>
    ''' Same dispatch as the Byte overload, but every integral product is at least Short.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Short) As VB6Variant
        Select Case var.VarType
            ' Empty counts as zero, giving a Short 0 rather than Empty.
            Case VariantType.Empty : Return CType(0S * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Null : Return var
            Case VariantType.Short, VariantType.Boolean : Return CType(CShort(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Integer : Return CType(CInt(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            Case VariantType.Currency, VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * num, var.VarType)
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' Byte*Short widens to Short, so 200 * 200 = 40000 exceeds the Short range.
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Short, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Integer"

    ''' <summary>
    ''' Byte, Short and Boolean values all widen to Integer here, while Long stays Long.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Integer) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty : Return CType(0I * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Null : Return var
            ' Short*Integer yields Integer, so Short 300 * 200 = 60000 fits, whereas it would
            ' overflow in the Short overload.
            Case VariantType.Short, VariantType.Boolean : Return CType(CShort(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Integer : Return CType(CInt(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            Case VariantType.Currency, VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * num, var.VarType)
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Integer, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Long"

    ''' <summary>
    ''' Every integral case widens to Long, so only products beyond the Long range overflow.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Long) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty : Return CType(0L * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Null : Return var
            Case VariantType.Short, VariantType.Boolean : Return CType(CShort(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Integer : Return CType(CInt(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            Case VariantType.Currency, VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * num, var.VarType)
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant) ' checked, can produce overflow
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Long, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Single"

    ''' <summary>
    ''' Integral values become Single products, but a Double operand keeps the result Double.
    ''' Currency is always computed in Double.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Single) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty : Return CType(0.0F * num, VB6Variant)
            Case VariantType.Null : Return var
            ' The explicit Single conversion makes the product Single, so True * 1.5F gives -1.5.
            Case VariantType.Short, VariantType.Boolean : Return CType(CType(CShort(var.Value), Single) * num, VB6Variant)
            Case VariantType.Integer : Return CType(CType(CInt(var.Value), Single) * num, VB6Variant)
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            ' Single times Double widens to Double, so this branch never returns a Single.
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            ' The result is always Double, whatever TreatCurrencyAsDecimal says.
            Case VariantType.Currency : Return CType(CDbl(var.Value) * num, VB6Variant) ' precision loss only if Currency is treated as Decimal
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' The Decimal is narrowed to Single before multiplying, yet the product is stored
            ' under the Decimal tag.
            Case VariantType.Decimal : Return New VB6Variant(CSng(CDec(var.Value)) * num, VariantType.Decimal) ' precision loss
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' Byte*Single widens to Single, so no integer overflow can occur here.
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant)
            ' Long*Single yields Single in VB.NET, so large Long values lose low-order digits.
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant)
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Single, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Double"

    ''' <summary>
    ''' Every branch except Decimal produces a Double product.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Double) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty : Return CType(0.0 * num, VB6Variant)
            Case VariantType.Null : Return var
            Case VariantType.Short, VariantType.Boolean : Return CType(CType(CShort(var.Value), Double) * num, VB6Variant)
            Case VariantType.Integer : Return CType(CType(CInt(var.Value), Double) * num, VB6Variant)
            Case VariantType.Single : Return CType(CSng(var.Value) * num, VB6Variant)
            Case VariantType.Double : Return CType(CDbl(var.Value) * num, VB6Variant)
            ' Currency goes through CDec first, then CDbl, so the result is a Double.
            Case VariantType.Currency : Return CType(CDbl(CDec(var.Value)) * num, VB6Variant) ' precision loss only if Currency is treated as Decimal
            Case VariantType.Date : Return CType(VB6Methods.CDbl6(var.Value) * num, VB6Variant)
            Case VariantType.String : Return CType(StrToDbl(var.Value) * num, VB6Variant)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' num is converted to Decimal so the arithmetic stays decimal. CDec fails for a num
            ' outside the Decimal range or for NaN.
            Case VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * CDec(num), VariantType.Decimal)
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Byte : Return CType(CByte(var.Value) * num, VB6Variant)
            Case VariantType.Long : Return CType(CLng(var.Value) * num, VB6Variant)
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Double, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Decimal"

    ''' <summary>
    ''' Integral, Boolean and Currency operands produce a value tagged CurrencyVariantType. Single,
    ''' Double, Date and String operands produce Decimal or Double, depending on
    ''' TreatCurrencyAsDecimal.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Decimal) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty : Return CType(0D * num, VB6Variant) ' the VarType.Empty case returns Decimal as VB6
            Case VariantType.Null : Return var
            ' Integer 3 * 2.5D gives 7.5, stored with CurrencyVariantType rather than Decimal.
            Case VariantType.Short, VariantType.Integer, VariantType.Currency : Return New VB6Variant(CDec(var.Value) * num, CurrencyVariantType)
            ' With TreatCurrencyAsDecimal off, Double 1.5 * 2D becomes Double 3.0. With it on, the
            ' same product is Decimal 3.0 computed through CDec6.
            Case VariantType.Single, VariantType.Double : If TreatCurrencyAsDecimal Then Return New VB6Variant(VB6Methods.CDec6(var.Value) * num, VariantType.Decimal) Else Return New VB6Variant(VB6Methods.CDbl6(var.Value) * CDbl(num), VariantType.Double)
            ' Dates and strings go through CDec6 or CDbl6, so they follow the same flag-driven
            ' choice as the floating types.
            Case VariantType.Date, VariantType.String : If TreatCurrencyAsDecimal Then Return New VB6Variant(VB6Methods.CDec6(var.Value) * num, VariantType.Decimal) Else Return New VB6Variant(VB6Methods.CDbl6(var.Value) * CDbl(num), VariantType.Double)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * num, VariantType.Decimal)
            Case VariantType.Boolean : Return New VB6Variant(CDec(var.Value) * num, CurrencyVariantType)
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' Byte and Long are handled like Short and Integer, giving a CurrencyVariantType
            ' result.
            Case VariantType.Byte, VariantType.Long : Return New VB6Variant(CDec(var.Value) * num, CurrencyVariantType)
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    ''' <summary>
    ''' Delegates to the variant-first overload, so the flag-dependent typing applies in both
    ''' operand orders.
    ''' </summary>
    Public Shared Operator *(num As Decimal, var As VB6Variant) As VB6Variant
        Return var * num ' commutative
    End Operator

#End Region

#Region "With Date"

    ''' <summary>
    ''' The date is multiplied as its Double serial number. Decimal is the only operand type that
    ''' keeps a non-Double result.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As Date) As VB6Variant
        Select Case var.VarType
            ' Empty yields an Integer 0, not a Date or Double.
            Case VariantType.Empty : Return CType(0, VB6Variant)
            Case VariantType.Null : Return var
            Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.String, VariantType.Boolean, VariantType.Byte, VariantType.Long
                ' Both sides pass through CDbl6, so a String or Boolean operand is converted the
                ' same way as a number.
                Return CType(VB6Methods.CDbl6(var.Value) * VB6Methods.CDbl6(num), VB6Variant)
            ' A Date times a Date is rejected as a type mismatch rather than multiplied as two
            ' serials.
            Case VariantType.Date, VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            ' CDec6 converts the date to Decimal, so the product keeps the Decimal tag.
            Case VariantType.Decimal : Return New VB6Variant(CDec(var.Value) * VB6Methods.CDec6(num), VariantType.Decimal)
            Case VariantType.Char : VB6Errors.TypeMismatch(Nothing) : Return Nothing
            Case Else : VB6Errors.TypeMismatch(Nothing) : Return Nothing
        End Select
    End Operator

    Public Shared Operator *(num As Date, var As VB6Variant) As VB6Variant
        Return var * num ' commutative
    End Operator

#End Region

#Region "With String"

    ''' <summary>
    ''' The text selects which numeric overload does the work, so the result type depends on how the
    ''' string looks.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, num As String) As VB6Variant
        If IsInteger(num) Then
            ' "3" takes the Integer overload, so Short 100 * "3" gives Integer 300.
            Return var * CInt(num)
        Else
            ' "2.5" takes the Double overload, so Integer 4 * "2.5" gives Double 10.0.
            Return var * StrToDbl(num)
        End If
    End Operator

    ''' <summary>
    ''' Operand order does not change the result, so this only swaps the arguments.
    ''' </summary>
    Public Shared Operator *(num As String, var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "With Char"

    ''' <summary>
    ''' The Char is multiplied as a one-character String, and the resulting VB6Variant is then
    ''' passed through CStr. For example, "4"c with Integer 2 produces the Integer 8 variant before
    ''' conversion.
    ''' </summary>
    Public Shared Operator *(var As VB6Variant, str As Char) As String
        Return CStr(var * CStr(str))
    End Operator

    Public Shared Operator *(str As Char, var As VB6Variant) As String
        ' This goes through the String-first overload, which swaps back to the variant-first path.
        Return CStr(CStr(str) * var)
    End Operator

#End Region

#End Region

End Structure
