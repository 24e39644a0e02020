' Implements multiplication, subtraction, negation, Not and truth-testing for VB6Variant, plus
' conversions to date, number and string. Most binary operators dispatch on the left operand's
' VarType: they convert the left value to a concrete .NET type and call the operator again with
' that value and the right variant. Overloads that take an Object first try to unwrap a VB6Variant
' through TryCastToVB6Variant. Failing that, strings go through StrToDbl and other values through
' CDbl6. Subtraction with a primitive is rewritten as adding the negated operand, so it depends on
' the addition operators and on unary minus.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Partial Public Structure VB6Variant

#Region "Multiplication Operators"

    ''' <summary>
    ''' Null on the right is checked before the switch, so it wins over every left type, including
    ''' Empty. Boolean is converted with CShort, so True counts as -1.
    ''' </summary>
    Public Shared Operator *(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        If var2.IsNull Then Return var2
        Select Case var.VarType
            Case VariantType.Empty
                Return 0 * var2
            Case VariantType.Null
                Return var
            Case VariantType.Short, VariantType.Boolean
                Return CShort(var.Value) * var2
            Case VariantType.Integer
                Return CInt(var.Value) * var2
            Case VariantType.Single
                Return CSng(var.Value) * var2
            Case VariantType.Double
                Return CDbl(var.Value) * var2
            Case VariantType.Currency, VariantType.Decimal
                ' Currency or Decimal times Empty returns a zero that keeps the left operand's
                ' type instead of going through a numeric conversion.
                If var2.VarType = VariantType.Empty Then Return New VB6Variant(CObj(0), var.VarType)
                ' When neither side is Decimal, the product is worked out as a Double. For
                ' example, Currency 2.5 times Integer 4 gives Double 10.
                If var.VarType <> VariantType.Decimal AndAlso var2.VarType <> VariantType.Decimal Then
                    Return VB6Methods.CDbl6(CDbl(CDec(var.Value)) * VB6Methods.CDbl6(var2.Value))
                End If
                ' If either side is Decimal, both are converted with CDec and the result is a
                ' Decimal variant. A right operand that CDec cannot convert fails here.
                Return New VB6Variant(CObj(CDec(var.Value) * CDec(var2.Value)), VariantType.Decimal)
            Case VariantType.Date
                ' A Date is multiplied as its Double day count.
                Return VB6Methods.CDbl6(var.Value) * var2
            Case VariantType.String
                Return StrToDbl(var.Value) * var2
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
            Case VariantType.Byte
                Return CByte(var.Value) * var2
            Case VariantType.Long
                Return CLng(var.Value) * var2
            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
        End Select
    End Operator

    ''' <summary>
    ''' TryCastToVB6Variant takes num ByRef, so when num is not a variant it is replaced by its
    ''' default member before the String and CDbl6 branches test it.
    ''' </summary>
    Public Shared Operator *(ByVal var As VB6Variant, ByVal num As Object) As VB6Variant
        Dim variantNum As VB6Variant
        If TryCastToVB6Variant(num, variantNum) Then
            Return var * variantNum
        ElseIf TypeOf num Is String Then
            Return var * StrToDbl(num)
        Else
            Return var * VB6Methods.CDbl6(num)
        End If
    End Operator

    ''' <summary>
    ''' Multiplication is commutative, so the operands are swapped and the variant-first overload is
    ''' reused.
    ''' </summary>
    Public Shared Operator *(ByVal num As Object, ByVal var As VB6Variant) As VB6Variant
        Return var * num
    End Operator

#End Region

#Region "Logical Operators"

    ''' <summary>
    ''' Empty gives -1, the complement of zero. Single, Double, Currency and Decimal are floored and
    ''' range-checked by ToInt32 before the bitwise Not, so 2.7 becomes 2 and then -3.
    ''' </summary>
    Public Shared Operator Not(ByVal var As VB6Variant) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty
                Return -1
            Case VariantType.Null
                Return var
            Case VariantType.Integer
                Return Not CInt(var.Value)
            Case VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                Return Not var.ToInt32()
            Case VariantType.String
                Return Not CInt(StrToDbl(var.Value))
            Case VariantType.Boolean
                Return Not CBool(var.Value)
            Case VariantType.Byte
                ' The Byte complement is taken within 8 bits and stays a Byte. For example, 5
                ' becomes 250.
                Return CByte(255 - CByte(var.Value))
            Case VariantType.Long
                Return Not CInt(var.Value)
            Case Else
                Return Not CInt(var.Value)
        End Select
    End Operator

    ''' <summary>
    ''' Null and Empty are false. Otherwise the text form is tried first as a Boolean and then as a
    ''' Double, so "True" is true, "0.5" is true and "0" is false. Any other text raises a type
    ''' mismatch.
    ''' </summary>
    Public Shared Operator IsTrue(ByVal var As VB6Variant) As Boolean
        If var.VarType = VariantType.Null OrElse var.VarType = VariantType.Empty Then Return False
        Dim text As String = var.GetStringValue()
        Dim boolValue As Boolean = False
        If Boolean.TryParse(text, boolValue) Then Return boolValue
        Dim number As Double = 0
        If Not Double.TryParse(text, number) Then
            VB6Errors.TypeMismatch(Nothing)
            Return False
        End If
        Return number <> 0
    End Operator

#End Region

#Region "Subtraction Operators"

    ''' <summary>
    ''' Subtraction of a primitive is rewritten as adding its negation, so the addition operators
    ''' decide the result type and how Null and Empty are handled.
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return var + -num
    End Operator
    ''' <summary>
    ''' num minus var is computed as the negated variant plus num, so unary minus decides what Null
    ''' and Empty give here.
    ''' </summary>
    Public Shared Operator -(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        Return var + -num
    End Operator
    Public Shared Operator -(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return -var + num
    End Operator

    ''' <summary>
    ''' Text that IsInteger accepts is subtracted as an Integer, for example "3" becomes var - 3.
    ''' Any other text is parsed to a Double by StrToDbl.
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        If IsInteger(num) Then
            Return var - CInt(num)
        Else
            Return var - StrToDbl(num)
        End If
    End Operator
    Public Shared Operator -(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        If IsInteger(num) Then
            Return CInt(num) - var
        Else
            Return StrToDbl(num) - var
        End If
    End Operator

    ''' <summary>
    ''' The Char becomes a one-character string, so it goes through the String overload, and the
    ''' difference is returned as text. For example, a variant holding 8 minus "5" gives "3".
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant, ByVal str As Char) As String
        Return CStr(var - CStr(str))
    End Operator
    Public Shared Operator -(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(CStr(str) - var)
    End Operator

    ''' <summary>
    ''' Null on the right is checked first, so it propagates whatever the left type is.
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        If var2.VarType = VariantType.Null Then Return var2
        Select Case var.VarType
            Case VariantType.Currency
                ' Currency is handled by adding the negated right operand, which leaves Currency
                ' arithmetic to the addition operator.
                Return var + -var2
            Case VariantType.Empty
                ' Empty minus x is simply -x, so Empty minus Integer 4 gives -4.
                Return -var2
            Case VariantType.Null
                Return var
            Case VariantType.Short, VariantType.Boolean
                Return CShort(var.Value) - var2
            Case VariantType.Integer
                Return CInt(var.Value) - var2
            Case VariantType.Single
                Return CSng(var.Value) - var2
            Case VariantType.Double
                Return VB6Methods.CDbl6(var.Value) - var2
            Case VariantType.Decimal
                Return CDec(var.Value) - var2
            Case VariantType.Date
                ' Subtracting a number from a Date moves it back by that day count, and the result
                ' stays a DateTime; the difference of two Dates is a Double day count.
                If var2.VarType = VariantType.Date Then Return VB6Support.DateToDouble6(var.Value) - var2.ToNumber()
                Return CDate(var.Value).AddDays(-var2.ToNumber())
            Case VariantType.String
                Return StrToDbl(var.Value) - var2
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
            Case VariantType.Byte
                Return CByte(var.Value) - var2
            Case VariantType.Long
                Return CLng(var.Value) - var2
            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
        End Select
    End Operator

    ''' <summary>
    ''' As with multiplication, num may be replaced by its default member inside TryCastToVB6Variant
    ''' before it is converted.
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant, ByVal num As Object) As VB6Variant
        Dim variantNum As VB6Variant
        If TryCastToVB6Variant(num, variantNum) Then
            Return var - variantNum
        ElseIf TypeOf num Is String Then
            Return var - StrToDbl(CStr(num))
        Else
            Return var - VB6Methods.CDbl6(num)
        End If
    End Operator

    Public Shared Operator -(ByVal num As Object, ByVal var As VB6Variant) As VB6Variant
        ' The operands are swapped by negating var - num. Null survives the final negation because
        ' unary minus returns Null unchanged.
        Return -(var - num)
    End Operator

    ''' <summary>
    ''' Empty gives a Short 0. Boolean is negated as a Short, so True (-1) becomes 1. Currency and
    ''' Decimal both produce a Decimal, and a Date becomes its negative Double day count.
    ''' </summary>
    Public Shared Operator -(ByVal var As VB6Variant) As VB6Variant
        Select Case var.VarType
            Case VariantType.Empty
                Return New VB6Variant(0S)
            Case VariantType.Null
                Return var
            Case VariantType.Short, VariantType.Boolean
                Return -CShort(var.Value)
            Case VariantType.Integer
                Return -CInt(var.Value)
            Case VariantType.Single
                Return -CSng(var.Value)
            Case VariantType.Double
                Return -VB6Methods.CDbl6(var.Value)
            Case VariantType.Currency, VariantType.Decimal
                Return -CDec(var.Value)
            Case VariantType.Date
                Return -VB6Support.DateToDouble6(var.Value)
            Case VariantType.String
                Return -StrToDbl(var.Value)
            Case VariantType.Object, VariantType.Error, VariantType.Variant, VariantType.DataObject, VariantType.Char
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
            Case VariantType.Byte
                Return -CByte(var.Value)
            Case VariantType.Long
                Return -CLng(var.Value)
            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return Nothing
        End Select
    End Operator

#End Region

    ''' <summary>
    ''' Numbers are read as a day offset from EmptyDate6, with the fraction giving the time of day,
    ''' so 1.5 is one day and twelve hours after it. Empty and Null fall to Case Else and raise a
    ''' type mismatch.
    ''' </summary>
    Public Function ToDate() As DateTime
        Select Case VarType
            Case VariantType.Byte, VariantType.Short, VariantType.Integer, VariantType.Long, VariantType.Single, VariantType.Double, VariantType.Decimal, VariantType.Boolean, VariantType.Currency
                Return EmptyDate6.AddDays(CDbl(Value))
            Case VariantType.String
                Return VB6Methods.CDate6(Value)
            Case VariantType.Date
                Return CDate(Value)
            Case VariantType.Error, VariantType.Object, VariantType.DataObject, VariantType.Char, VariantType.Variant
                VB6Errors.TypeMismatch(Nothing)
                Return EmptyDate6
            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return EmptyDate6
        End Select
    End Function

    ''' <summary>
    ''' Int floors toward negative infinity, so -1.5 becomes -2. Values outside the Int32 range
    ''' raise error number 6 before CInt can throw its own exception.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Private Function ToInt32() As Integer
        Dim d As Double = Int(CDbl(Value))
        If d < Int32.MinValue OrElse d > Int32.MaxValue Then Err.Raise(6)
        Return CInt(d)
    End Function

    '***************************************************************
    'Name:   ToNumber() Function (any data type to number)
    'Return: Double (converted numeric form of the value)
    '***************************************************************
    Public Function ToNumber() As Double
        ' Null raises a type mismatch here, whereas the operators pass Null through. Strings use
        ' CDbl directly, not StrToDbl, so StrToDbl's check on "True" and "False" does not apply.
        Select Case VarType
            Case VariantType.Empty
                Return 0
            Case VariantType.Null, VariantType.Error, VariantType.Object, VariantType.DataObject, VariantType.Char, VariantType.Variant
                VB6Errors.TypeMismatch(Nothing)
                Return 0
            Case VariantType.Byte, VariantType.Short, VariantType.Integer, VariantType.Long, VariantType.Single, VariantType.Double, VariantType.Decimal, VariantType.Boolean, VariantType.Currency
                Return CDbl(Value)
            Case VariantType.Date
                ' The time of day is kept as the fraction of the day count.
                Return VB6Support.DateToDouble6(Value)
            Case VariantType.String
                Return CDbl(Value)
            Case Else
                VB6Errors.TypeMismatch(Nothing)
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' TimeSpan.Days keeps only whole days and truncates toward zero, so the time of day is
    ''' dropped. For example, 2 days and 18 hours give 2.
    ''' </summary>
    Private Shared Function ToNumber(ByVal value As Date) As Double
        Return value.Subtract(EmptyDate6).Days
    End Function

    ''' <summary>
    ''' The checks run in order: Empty or a Nothing value gives "", Null gives "Null", a missing
    ''' argument gives "Error 448", and an error value gives "Error " plus its value. Arrays raise a
    ''' type mismatch, and anything else uses its string value.
    ''' </summary>
    Public Overrides Function ToString() As String
        If VarType = VariantType.Empty OrElse Value Is Nothing Then Return ""
        If VarType = VariantType.Null Then Return "Null"
        If IsMissing Then Return "Error 448"
        If IsError Then Return "Error " & GetStringValue()
        If (VarType And VariantType.Array) <> 0 Then
            VB6Errors.TypeMismatch(Nothing)
            Return Nothing
        End If
        Return GetStringValue()
    End Function

    Public Function UBound(Optional ByVal rank As Integer = 1) As Integer
        ' rank is 1-based, as in VB6, and is converted to the 0-based dimension index, so rank 1
        ' reads dimension 0. A rank outside the array's dimensions makes GetUpperBound throw.
        Return GetInnerArray().GetUpperBound(rank - 1)
    End Function

#Region "Helper Functions"
#If Not VT_CURRENCY_IS_DECIMAL Then
    ''' <summary>
    ''' If either operand is Decimal, division by zero is always raised. Otherwise a zero or Empty
    ''' numerator raises overflow and any other numerator raises division by zero, so 0/0 is an
    ''' overflow and 5/0 is a division by zero.
    ''' </summary>
    Private Shared Sub RaiseDivisionByZeroError(ByVal numerator As VB6Variant, ByVal denominator As VB6Variant)
        If numerator.VarType = VariantType.Decimal OrElse denominator.VarType = VariantType.Decimal Then
            VB6Errors.DivisionByZero(Nothing)
        ElseIf numerator.VarType = VariantType.Empty OrElse VB6Methods.CDbl6(numerator.Value) = 0 Then
            VB6Errors.Overflow(Nothing)
        Else
            VB6Errors.DivisionByZero(Nothing)
        End If
    End Sub
#End If

    ''' <summary>
    ''' A non-string variant is boxed and passed to CDbl6, while a string variant is checked by the
    ''' String overload.
    ''' </summary>
    Private Shared Function StrToDbl(ByVal var As VB6Variant) As Double
        If var.VarType <> VariantType.String Then
            Return VB6Methods.CDbl6(CObj(var))
        Else
            Return StrToDbl(var.Value.ToString())
        End If
    End Function

    ''' <summary>
    ''' Nothing fails the TypeOf test, so it goes to CDbl6 rather than to the String overload.
    ''' </summary>
    Private Shared Function StrToDbl(ByVal obj As Object) As Double
        If TypeOf obj Is String AndAlso obj IsNot Nothing Then
            Return StrToDbl(obj.ToString())
        Else
            Return VB6Methods.CDbl6(obj)
        End If
    End Function

    Private Shared Function StrToDbl(ByVal value As String) As Double
        ' "True" and "False", in any letter case, raise a type mismatch before CDbl6 converts the
        ' text, so Boolean words are not accepted as numbers in arithmetic.
        If String.Compare(value, "True", True) = 0 OrElse String.Compare(value, "False", True) = 0 Then
            VB6Errors.TypeMismatch(Nothing)
        End If
        Return VB6Methods.CDbl6(value)
    End Function

    ''' <summary>
    ''' Nothing raises a null reference error. Any other non-variant is replaced in place by the
    ''' result of its default member, called with no arguments, and False tells the caller to
    ''' convert that replaced value itself.
    ''' </summary>
    Private Shared Function TryCastToVB6Variant(ByRef obj As Object, ByRef var As VB6Variant) As Boolean
        If obj Is Nothing Then VB6Errors.NullReference(Nothing)
        If Not TypeOf obj Is VB6Variant Then
            obj = VB6SpecialMethods.GetDefaultMember6(obj, New Object() {})
            Return False
        End If
        var = DirectCast(obj, VB6Variant)
        Return True
    End Function
#End Region

End Structure
