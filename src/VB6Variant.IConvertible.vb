' Gives VB6Variant its conversions, enumeration and mixed-type addition. IConvertible calls are
' passed on to IConvertibleValue. ConvertToType, GetNumericValue and GetStringValue first apply
' VB-style rules for Empty, Null, objects with a default member, and arrays. GetVarType maps a
' .NET type to a VariantType, and for arrays it combines the Array flag with the element type, so
' the helpers test for arrays with a bitwise And. Each + operator picks its result type from the
' variant's VarType, keeps Null as Null and reports a type mismatch for anything that is not
' numeric, date or string.
Partial Public Structure VB6Variant
    Implements IConvertible, IEnumerable

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the check is "explicitly created Empty" or "Null". An
    ''' Empty that was never explicitly created still reaches the conversion.
    ''' </summary>
    Public Shared Function ConvertToType(Of T)(ByVal var As VB6Variant) As T
        If var.IsEmpty AndAlso var.ExplicitlyCreated OrElse var.IsNull Then VB6Errors.ObjectRequired()
        ' Any exception from the runtime conversion is reported as a type mismatch, and the
        ' default of T is returned if the error helper comes back.
        Try
            Return CType(CType(var.Value, Object), T) 'cast to Object avoids VB.Net casting inferences for .NET types
        Catch ex As Exception
            VB6Errors.TypeMismatch()
            Return Nothing
        End Try
    End Function

#Region "Private Helpers"

    ''' <summary>
    ''' Returns the 1-based position of the last argument that does not equal the sentinel string.
    ''' Each sentinel argument is replaced through ByRef with Type.Missing. For example, if arg1 and
    ''' arg3 are real and arg2 and arg4 to arg10 are sentinels, the result is 3 and those arguments
    ''' become Type.Missing.
    ''' </summary>
    Private Function EvalArgumentCount(ByRef arg1 As Object,
                                       ByRef arg2 As Object,
                                       ByRef arg3 As Object,
                                       ByRef arg4 As Object,
                                       ByRef arg5 As Object,
                                       ByRef arg6 As Object,
                                       ByRef arg7 As Object,
                                       ByRef arg8 As Object,
                                       ByRef arg9 As Object,
                                       ByRef arg10 As Object) As Integer

        'missing arguments are initialized with Type.Missing

        Dim result As Integer = 0

        ' A sentinel in an earlier position does not stop counting: a real arg5 still sets the
        ' result to 5 even when arg1 to arg4 are missing.
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg1) Then
            result = 1
        Else
            arg1 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg2) Then
            result = 2
        Else
            arg2 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg3) Then
            result = 3
        Else
            arg3 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg4) Then
            result = 4
        Else
            arg4 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg5) Then
            result = 5
        Else
            arg5 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg6) Then
            result = 6
        Else
            arg6 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg7) Then
            result = 7
        Else
            arg7 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg8) Then
            result = 8
        Else
            arg8 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg9) Then
            result = 9
        Else
            arg9 = System.Type.Missing
        End If
        If Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(arg10) Then
            result = 10
        Else
            arg10 = System.Type.Missing
        End If

        ' The result is 0 when all ten arguments are sentinels.
        Return result

    End Function

    ''' <summary>
    ''' Maps a .NET type to a VariantType code, with enums reduced to their underlying integral type
    ''' first.
    ''' </summary>
    Friend Shared Function GetVarType(ty As System.Type) As VariantType
        If ty.IsEnum Then ty = System.Enum.GetUnderlyingType(ty)
        If ty.IsArray Then
            ' Recurses on the element type and ORs in the Array flag, so Integer() gives Array Or
            ' Integer and jagged arrays nest the same way.
            Return VariantType.Array Or GetVarType(ty.GetElementType())
        ElseIf ty.Equals(GetType(Boolean)) Then
            Return VariantType.Boolean
        ElseIf ty.Equals(GetType(Byte)) Then
            Return VariantType.Byte
        ElseIf ty.Equals(GetType(Char)) Then
            Return VariantType.Char
        ElseIf ty.Equals(GetType(Short)) Then
            Return VariantType.Short
        ElseIf ty.Equals(GetType(Int32)) Then
            Return VariantType.Integer
        ElseIf ty.Equals(GetType(Int64)) Then
            Return VariantType.Long
        ElseIf ty.Equals(GetType([Single])) Then
            Return VariantType.Single
        ElseIf ty.Equals(GetType([Double])) Then
            Return VariantType.Double
        ElseIf ty.Equals(GetType([Decimal])) Then
            ' Decimal maps to CurrencyVariantType rather than VariantType.Decimal.
            Return CurrencyVariantType
        ElseIf ty.Equals(GetType(String)) Then
            Return VariantType.String
        ElseIf ty.Equals(GetType(DateTime)) Then
            Return VariantType.Date
        ElseIf GetType(Exception).IsAssignableFrom(ty) Then
            Return VariantType.Error
        ElseIf ty.Equals(GetType(DBNull)) Then
            Return VariantType.Null
        ElseIf ty.Equals(GetType(VB6Variant)) Then
            Return VariantType.Variant
        ElseIf ty.IsValueType Then
            Return VariantType.UserDefinedType
        Else 'interface, delegate or class
            Return VariantType.Object
        End If
    End Function

    ''' <summary>
    ''' Returns the wrapped array for bound queries. It reports a type mismatch when the variant is
    ''' not an array or is Missing, and subscript out of range when the array reference is Nothing.
    ''' </summary>
    Private Function GetInnerArray() As Array
        If Not IsArray OrElse IsMissing Then VB6Errors.TypeMismatch()
        Dim arr As Array = DirectCast(Value, Array)
        If arr Is Nothing Then VB6Errors.SubscriptOutOfRange()
        Return arr
    End Function

    ''' <summary>
    ''' Produces the numeric value used in arithmetic. Empty counts as 0, Null is an invalid use of
    ''' Null, and an object is replaced by its default member value from GetDefaultMember6.
    ''' </summary>
    Private Function GetNumericValue() As Double
        Dim inner As Object = Value

        Select Case VarType
            Case VariantType.Empty
                inner = 0
            Case VariantType.Null
                VB6Errors.InvalidUseOfNull()
            Case VariantType.Object
                inner = VB6SpecialMethods.GetDefaultMember6(inner)
            Case Else
                ' Array is tested as a bit flag because array VarTypes carry the element type in
                ' the other bits.
                If (VarType And VariantType.Array) <> 0 OrElse VarType = VariantType.DataObject OrElse VarType = VariantType.UserDefinedType Then
                    VB6Errors.TypeMismatch()
                End If
        End Select

        ' A Nothing value, for example a default member that returned Nothing, is treated as 0
        ' before CDbl.
        If inner Is Nothing Then inner = 0
        Return CDbl(inner)
    End Function

    ''' <summary>
    ''' Produces the string form with the same Empty, Null and object rules as GetNumericValue.
    ''' Empty becomes an empty string, and dates go through CStr so they use VB date formatting
    ''' instead of DateTime.ToString.
    ''' </summary>
    Private Function GetStringValue() As String
        Dim inner As Object = Value

        Select Case VarType
            Case VariantType.Empty
                inner = ""
            Case VariantType.Null
                VB6Errors.InvalidUseOfNull()
            Case VariantType.Object
                inner = VB6SpecialMethods.GetDefaultMember6(inner)
            Case VariantType.Date
                inner = CStr(inner)
            Case Else
                ' The Guid test comes before the UserDefinedType test, so a Guid gives a braced
                ' string such as "{...}" instead of a type mismatch.
                If TypeOf Value Is Guid Then
                    inner = DirectCast(inner, Guid).ToString("B")
                ElseIf (VarType And VariantType.Array) <> 0 OrElse VarType = VariantType.DataObject OrElse VarType = VariantType.UserDefinedType Then
                    VB6Errors.TypeMismatch()
                End If
        End Select

        If inner Is Nothing Then inner = ""
        Return inner.ToString()
    End Function

#End Region

#Region "Private IConvertible Methods"

    ''' <summary>
    ''' Null and Empty report TypeCode.Object, as does a variant with no IConvertibleValue. Other
    ''' variants report the type code of the wrapped value.
    ''' </summary>
    Private Function GetTypeCode() As System.TypeCode Implements System.IConvertible.GetTypeCode
        If Not (IsNull OrElse IsEmpty) AndAlso IConvertibleValue IsNot Nothing Then
            Return IConvertibleValue.GetTypeCode()
        Else
            Return TypeCode.Object
        End If
    End Function
    ''' <summary>
    ''' This conversion and the ones after it pass the provider straight to IConvertibleValue and
    ''' add no VB-specific rules.
    ''' </summary>
    Private Function ToBoolean(provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
        Return IConvertibleValue.ToBoolean(provider)
    End Function
    Private Function ToByte(provider As IFormatProvider) As Byte Implements IConvertible.ToByte
        Return IConvertibleValue.ToByte(provider)
    End Function
    Private Function ToChar(provider As IFormatProvider) As Char Implements IConvertible.ToChar
        Return IConvertibleValue.ToChar(provider)
    End Function
    Private Function ToDateTime(provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
        Return IConvertibleValue.ToDateTime(provider)
    End Function
    Private Function ToDecimal(provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
        Return IConvertibleValue.ToDecimal(provider)
    End Function
    Private Function ToDouble(provider As IFormatProvider) As Double Implements IConvertible.ToDouble
        Return IConvertibleValue.ToDouble(provider)
    End Function
    Private Function ToInt16(provider As IFormatProvider) As Short Implements IConvertible.ToInt16
        Return IConvertibleValue.ToInt16(provider)
    End Function
    Private Function ToInt32(provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
        Return IConvertibleValue.ToInt32(provider)
    End Function
    Private Function ToInt64(provider As IFormatProvider) As Long Implements IConvertible.ToInt64
        Return IConvertibleValue.ToInt64(provider)
    End Function
    Private Function ToSByte(provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
        Return IConvertibleValue.ToSByte(provider)
    End Function
    Private Function ToSingle(provider As IFormatProvider) As Single Implements IConvertible.ToSingle
        Return IConvertibleValue.ToSingle(provider)
    End Function
    Private Overloads Function ToString(provider As IFormatProvider) As String Implements IConvertible.ToString
        Return IConvertibleValue.ToString(provider)
    End Function
    Private Function ToType(conversionType As System.Type, provider As IFormatProvider) As Object Implements IConvertible.ToType
        Return IConvertibleValue.ToType(conversionType, provider)
    End Function
    Private Function ToUInt16(provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
        Return IConvertibleValue.ToUInt16(provider)
    End Function
    Private Function ToUInt32(provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
        Return IConvertibleValue.ToUInt32(provider)
    End Function
    Private Function ToUInt64(provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
        Return IConvertibleValue.ToUInt64(provider)
    End Function

#End Region

#Region "Shared Helpers"

    ''' <summary>
    ''' Decimal and Currency are both stored as Decimal, matching the + operators that keep either
    ''' subtype.
    ''' </summary>
    Private Function IsDecimal() As Boolean
        Select Case VarType
            Case VariantType.Decimal, VariantType.Currency
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Uses Double.TryParse with the current culture, so "3.5" passes and an empty string fails.
    ''' </summary>
    Private Shared Function IsDouble(text As String) As Boolean
        Dim result As [Double] = 0
        Return [Double].TryParse(text, result)
    End Function

    ''' <summary>
    ''' Object inputs go through Functions.FixNullString first and then use the string overload.
    ''' </summary>
    Private Shared Function IsDouble(obj As Object) As Boolean
        Return IsDouble(Functions.FixNullString(obj))
    End Function

    ''' <summary>
    ''' Uses Integer.TryParse with its default integer style, so "42" passes but "3.0" fails even
    ''' though IsDouble accepts it.
    ''' </summary>
    Private Shared Function IsInteger(text As String) As Boolean
        Dim result As Integer = 0
        Return Integer.TryParse(text, result)
    End Function

    Private Shared Function IsInteger(obj As Object) As Boolean
        Return IsInteger(Functions.FixNullString(obj))
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' rank is 1-based as in VB while GetLowerBound is 0-based, so LBound(2) asks for dimension
    ''' index 1.
    ''' </summary>
    Public Function LBound(Optional rank As Integer = 1) As Integer
        Return GetInnerArray().GetLowerBound(rank - 1)
    End Function

    ''' <summary>
    ''' Enumerates any IEnumerable value directly, so a String variant yields its characters. Other
    ''' objects raise error 438, and non-objects or Nothing report that an object is required.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        If TypeOf Value Is IEnumerable Then Return DirectCast(Value, IEnumerable).GetEnumerator()
        If Value IsNot Nothing AndAlso VB6VariantMethods.IsObject6(Value) Then
            Err.Raise(438)
        Else
            VB6Errors.ObjectRequired()
        End If
        Return Nothing
    End Function

#End Region

#Region "Arithmetic Operator Overloads"

    Public Overloads Shared Operator +(var As VB6Variant, num As Boolean) As VB6Variant
        ' CShort(True) is -1, so True adds -1 and False adds 0.
        Return var + CShort(num) 'Boolean is bitwise (0xFFFF)
    End Operator
    Public Overloads Shared Operator +(num As Boolean, var As VB6Variant) As VB6Variant
        ' Addition is commutative here, so the reversed operand order forwards to the operator
        ' above.
        Return var + num 'Boolean is bitwise (0xFFFF)
    End Operator

    ''' <summary>
    ''' The result type follows the variant's subtype: Empty takes the Byte as is, and Null stays
    ''' Null whatever is added.
    ''' </summary>
    Public Shared Operator +(var As VB6Variant, num As Byte) As VB6Variant
        Dim result As New VB6Variant()

        Select Case var.VarType
            Case VariantType.Empty
                Return CByte(num)
            Case VariantType.Null
                Return var
            Case VariantType.Byte
                ' Byte plus Byte is evaluated in Byte, so the sum stays Byte.
                Return CByte(var.Value) + num
            Case VariantType.Short, VariantType.Boolean 'Boolean is bitwise (0xFFFF)
                ' Boolean is handled as Short: True plus a Byte of 5 gives CShort(-1 + 5) = 4.
                Return CShort(CShort(var.Value) + num)
            Case VariantType.Integer
                Return CInt(var.Value) + CInt(num)
            Case VariantType.Long
                Return CLng(var.Value) + CLng(num)
            Case VariantType.Single
                Return CSng(var.Value) + CSng(num)
            Case VariantType.Double
                Return CDbl(var.Value) + CDbl(num)
            Case VariantType.Decimal, VariantType.Currency
                ' Builds the variant with the original VarType, so a Currency operand stays
                ' Currency rather than being retagged from the Decimal sum.
                Return New VB6Variant(
                    CDec(var.Value) + CDec(num),
                    var.VarType
                )
            Case VariantType.Date
                ' The number is added as whole days, so a Date plus 3 moves three days later.
                Return CDate(var.Value).AddDays(CDbl(num))
            Case VariantType.String
                ' A string is converted to a number with StrToDbl and added as a Double, so "2" +
                ' 3 gives 5, not "23".
                Return CDbl(StrToDbl(var.Value)) + CDbl(num)
            Case Else
                ' Other subtypes, such as objects, arrays and user-defined types, report a type
                ' mismatch and return an Empty variant.
                VB6Errors.TypeMismatch()
                Return result
        End Select
    End Operator
    Public Overloads Shared Operator +(num As Byte, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    ''' <summary>
    ''' The same subtype dispatch as the Byte overload, with Byte and Boolean operands widened to
    ''' Short.
    ''' </summary>
    Public Overloads Shared Operator +(var As VB6Variant, num As Short) As VB6Variant
        Dim result As New VB6Variant()

        Select Case var.VarType
            Case VariantType.Empty
                Return CShort(num)
            Case VariantType.Null
                Return var
            Case VariantType.Byte
                ' A Byte operand is widened so the sum and result are Short, for example 200 + 100
                ' gives the Short 300.
                Return CShort(CByte(var.Value) + num)
            Case VariantType.Short, VariantType.Boolean 'Boolean is bitwise (0xFFFF)
                Return CShort(CShort(var.Value) + num)
            Case VariantType.Integer
                Return CInt(var.Value) + CInt(num)
            Case VariantType.Long
                Return CLng(var.Value) + CType(num, Long)
            Case VariantType.Single
                Return CSng(var.Value) + CSng(num)
            Case VariantType.Double
                Return CDbl(var.Value) + CDbl(num)
            Case VariantType.Decimal, VariantType.Currency
                Return New VB6Variant(
                    CDec(var.Value) + CDec(num),
                    var.VarType
                )
            Case VariantType.Date
                Return CDate(var.Value).AddDays(CDbl(num))
            Case VariantType.String
                Return CDbl(StrToDbl(var.Value)) + CDbl(num)
            Case Else
                VB6Errors.TypeMismatch()
                Return result
        End Select
    End Operator
    Public Overloads Shared Operator +(num As Short, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    ''' <summary>
    ''' With an Integer operand, Empty, Byte, Short and Boolean results widen to Integer. Long,
    ''' Single, Double, Decimal and Currency keep their own type.
    ''' </summary>
    Public Overloads Shared Operator +(var As VB6Variant, num As Integer) As VB6Variant
        Dim result As New VB6Variant()

        Select Case var.VarType
            Case VariantType.Empty
                Return CInt(num)
            Case VariantType.Null
                Return var
            Case VariantType.Byte
                Return CInt(CByte(var.Value)) + CInt(num)
            Case VariantType.Short, VariantType.Boolean 'Boolean is bitwise (0xFFFF)
                ' Short plus Integer is evaluated as Integer, so no CShort narrowing is applied
                ' here, unlike the Byte and Short overloads.
                Return CShort(var.Value) + num
            Case VariantType.Integer
                Return CInt(var.Value) + num
            Case VariantType.Long
                Return CLng(var.Value) + CType(num, Long)
            Case VariantType.Single
                Return CSng(var.Value) + CSng(num)
            Case VariantType.Double
                Return CDbl(var.Value) + CDbl(num)
            Case VariantType.Decimal, VariantType.Currency
                Return New VB6Variant(
                    CDec(var.Value) + CDec(num),
                    var.VarType
                )
            Case VariantType.Date
                Return CDate(var.Value).AddDays(CDbl(num))
            Case VariantType.String
                Return CDbl(StrToDbl(var.Value)) + CDbl(num)
            Case Else
                VB6Errors.TypeMismatch()
                Return result
        End Select
    End Operator
    Public Overloads Shared Operator +(num As Integer, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

    ''' <summary>
    ''' With a Long operand, Empty, Byte, Short, Boolean and Integer results widen to Long. Single
    ''' and Double still win because the Long is converted to them.
    ''' </summary>
    Public Overloads Shared Operator +(var As VB6Variant, num As Long) As VB6Variant
        Dim result As New VB6Variant()

        Select Case var.VarType
            Case VariantType.Empty
                Return CType(num, Long)
            Case VariantType.Null
                Return var
            Case VariantType.Byte
                Return CByte(var.Value) + CLng(num)
            Case VariantType.Short, VariantType.Boolean 'Boolean is bitwise (0xFFFF)
                Return CShort(var.Value) + num
            Case VariantType.Integer
                Return CInt(var.Value) + num
            Case VariantType.Long
                Return CLng(var.Value) + num
            Case VariantType.Single
                ' The Long is converted to Single, so large values can lose precision in the sum.
                Return CSng(var.Value) + CSng(num)
            Case VariantType.Double
                Return CDbl(var.Value) + CDbl(num)
            Case VariantType.Decimal, VariantType.Currency
                Return New VB6Variant(
                    CDec(var.Value) + CDec(num),
                    var.VarType
                )
            Case VariantType.Date
                Return CDate(var.Value).AddDays(CDbl(num))
            Case VariantType.String
                Return CDbl(StrToDbl(var.Value)) + CDbl(num)
            Case Else
                VB6Errors.TypeMismatch()
                Return result
        End Select
    End Operator
    Public Overloads Shared Operator +(num As Long, var As VB6Variant) As VB6Variant
        Return var + num
    End Operator

#End Region

End Structure
