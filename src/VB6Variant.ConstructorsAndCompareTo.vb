' Builds VB6Variant values and compares them under VB6-style rules. The Object constructor looks
' at the runtime value and picks a VariantType and a stored Value; the typed Private constructors
' and ConvertFromType feed the same two fields. Every CompareTo overload returns a VB6Variant
' holding the sign of the comparison, or the Null variant itself, so Null propagates. The
' VB6Variant and Object overloads work out the other side's type and then forward to a typed
' overload, which switches on this variant's VarType. CombinedType, CheckIsNull and
' CheckTrueFalseString are helpers for binary operations on the same two fields.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic

#Region "Variant"
Partial Public Structure VB6Variant
    Implements System.Collections.IEnumerable, System.IConvertible

    Public Sub New(value As Object)

        ' Nothing becomes an Object-typed variant with no value rather than an Empty one.
        If (value Is Nothing) Then
            Me.Type = VariantType.Object
            Me.Value = Nothing
        ElseIf (TypeOf value Is VB6Variant) Then
            ' A wrapped VB6Variant is copied field by field, so the new variant does not share
            ' Type with the old one; only arrays get a new Value instance.
            Dim var As VB6Variant = DirectCast(value, VB6Variant)

            If (var.IsArray) Then
                ' Array.Clone is a shallow copy: the array object is new but its elements are
                ' shared. Type is recomputed from the array's runtime type rather than copied.
                Me.Value = DirectCast(var.Value, Array).Clone()
                Me.Type = GetVarType(var.Value.GetType())
            ElseIf (Not var.IsEmpty) Then
                Me.Value = var.Value
                Me.Type = var.VarType
            Else
                ' An Empty source is stored as UserDefinedType with an empty-string Value, the
                ' same pair that the String constructor and the IsEmpty6 branch below produce.
                Me.Type = VariantType.UserDefinedType : Me.Value = ""
            End If

        ElseIf (((TypeOf value Is String) OrElse value.GetType.IsValueType) AndAlso
                (Not value.Equals(VB6VariantMethods.Empty6) AndAlso Not value.Equals(VB6VariantMethods.Null6) AndAlso Not value.Equals(VB6VariantMethods.Missing6))) Then

            ' Strings and value types that are none of the Empty6, Null6 or Missing6 markers take
            ' the type GetVarType derives from their runtime type. The markers fail this test and
            ' fall through to the dedicated branches below.
            Me.Type = GetVarType(value.GetType)
            Me.Value = value

        ElseIf (VB6VariantMethods.IsEmpty6(value)) Then
            Me.Type = VariantType.UserDefinedType : Me.Value = ""
        ElseIf (VB6VariantMethods.IsNull6(value)) Then
            ' The Null marker object itself is kept as Value, so later checks can still recognise
            ' it.
            Me.Type = VariantType.Null : Me.Value = value
        ElseIf (VB6VariantMethods.IsMissing6(value)) Then
            ' Missing is stored as an Error variant whose Value is the same marker text that the
            ' String constructor turns back into Missing.
            Me.Type = VariantType.[Error] : Me.Value = "(Missing Value)" & vbVerticalTab & vbFormFeed
        ElseIf (VB6Methods.IsError6(value)) Then
            ' Value is not assigned here, so it keeps the structure's default.
            Me.Type = VariantType.[Error]
        ElseIf (TypeOf value Is System.Array) Then
            Me.Type = GetVarType(value.GetType)
            ' A raw array is cloned, so later writes to the caller's array do not show through
            ' this variant.
            Me.Value = DirectCast(value, Array).Clone()
        Else
            Me.Type = GetVarType(value.GetType) : Me.Value = value
        End If

    End Sub

    Friend Sub New(value As Object, vType As VariantType)
        ' Runs the full Object constructor first, then overwrites only Type. The Value chosen by
        ' that constructor, including any array clone, is kept.
        Me.New(value) : Type = vType
    End Sub

    Public Sub New(value As System.Array, ty As System.Type)
        ' Unlike the Object constructor, this stores the caller's array reference without cloning
        ' it.
        Me.Value = value
        ' The element type's VarType is combined with the Array flag by a bitwise Or.
        Me.Type = GetVarType(ty) Or VariantType.Array
    End Sub

    Private Sub New(str As String)

        ' A Nothing string becomes an empty String variant, not Empty.
        If (str Is Nothing) Then
            Me.Type = VariantType.String : Me.Value = ""
        ElseIf (("(Empty Value)" & vbVerticalTab & vbFormFeed).Equals(str)) Then
            Me.Type = VariantType.UserDefinedType : Me.Value = ""
        ElseIf (Not ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(str)) Then
            Me.Type = VariantType.String : Me.Value = str
        Else
            Me.Type = VariantType.[Error] : Me.Value = "(Missing Value)" & vbVerticalTab & vbFormFeed
        End If

    End Sub

    Private Sub New(b As Boolean)
        Me.Type = VariantType.Boolean : Me.Value = b
    End Sub

    Private Sub New(b As Byte)
        Me.Type = VariantType.[Byte] : Me.Value = b
    End Sub

    Private Sub New(c As Char)
        Me.Type = VariantType.[Char] : Me.Value = c
    End Sub
    ' Short
    Private Sub New(s As Short)
        Me.Type = VariantType.[Short] : Me.Value = s
    End Sub
    ' Integer
    Private Sub New(i As Integer)
        Me.Type = VariantType.[Integer] : Me.Value = i
    End Sub
    Private Sub New(l As Long)
        Me.Type = VariantType.[Long] : Me.Value = l
    End Sub
    ' Single
    Private Sub New(s As Single)
        Me.Type = VariantType.[Single] : Me.Value = s
    End Sub
    ' Currency & Decimal
    Private Sub New(c As Decimal)
        Me.Type = VariantType.[Decimal] : Me.Value = c
    End Sub
    ' Double
    Private Sub New(d As Double)
        Me.Type = VariantType.[Double] : Me.Value = d
    End Sub
    ' Date
    Private Sub New(dt As Date)
        Me.Type = VariantType.[Date] : Me.Value = dt
    End Sub

    Private Shared Function CanConvertToDecimal(num As Double) As Boolean
        ' The Double is checked against the Decimal range before CDec is called. For example, 1E30
        ' lies outside it, so callers compare as Double instead.
        Return (num >= Decimal.MinValue AndAlso num <= Decimal.MaxValue)
    End Function

    Private Shared Function CanConvertToSingle(num As Double) As Boolean
        ' Decides whether a Double can be narrowed to Single without leaving Single's range.
        ' Infinity fails and NaN fails, because every comparison with NaN is False.
        Return (num >= Single.MinValue AndAlso num <= Single.MaxValue)
    End Function

    ''' <summary>Checks if a object is null (Nothing or Null) and replaces obj with value</summary>
    ''' <returns>True if obj is Null, False otherwise</returns>
    Private Shared Function CheckIsNull(ByRef obj As Object) As Boolean
        ' Nothing is passed to VB6Errors.InvalidUseOfNull before any unwrapping takes place.
        If obj Is Nothing Then VB6Errors.InvalidUseOfNull(Nothing)

        ' A Null variant returns True before obj is changed. Any other variant is unwrapped to its
        ' Value, and then its default member is taken.
        If TypeOf obj Is VB6Variant Then
            With DirectCast(obj, VB6Variant)
                If (.IsNull) Then Return True
                obj = .Value
            End With
        End If

        obj = VB6SpecialMethods.GetDefaultMember6(obj)
        Return False
    End Function

    Private Shared Sub CheckTrueFalseString(var As VB6Variant)
        ' Only String variants with a value are checked. Text equal to "True" or "False", ignoring
        ' case, is passed to VB6Errors.TypeMismatch.
        If var.VarType = VariantType.String AndAlso Not var.Value Is Nothing Then
            Dim str As String = var.Value.ToString()

            If (String.Compare(str, True.ToString, True) = 0 OrElse
                String.Compare(str, False.ToString, True) = 0) Then
                VB6Errors.TypeMismatch(Nothing)
            End If
        End If
    End Sub

    Public Function Clone() As VB6Variant
        ' Boxing Me sends the copy through the VB6Variant branch of the Object constructor, so
        ' arrays are cloned and not shared.
        Return New VB6Variant(DirectCast(Me, Object))
    End Function

    Private Function CombinedType(var As VB6Variant) As VariantType
        ' we return the enclosing VarType which should be used in binary operations

        Dim TypeLeft As VariantType = VarType, TypeRight As VariantType = var.VarType

        ' Both VarTypes are read, but the String/Single test and the final fallback read the raw
        ' Type field instead. For example, Integer with Double gives Double, String with Single
        ' gives Double, and Integer with Long gives the left side's Type.
        If (TypeLeft = TypeRight) Then Return TypeLeft

        ' Decimal:
        If (TypeLeft = VariantType.Decimal OrElse TypeRight = VariantType.Decimal) Then Return VariantType.Decimal
        ' Double:
        If (TypeLeft = VariantType.Double OrElse TypeRight = VariantType.Double) Then Return VariantType.Double

        ' String & Single:
        If ((Me.Type = VariantType.String AndAlso var.Type = VariantType.Single) OrElse
            (Me.Type = VariantType.Single AndAlso var.Type = VariantType.String) _
            ) Then

            Return VariantType.Double
        End If

        ' first: the left type:
        Return Me.Type
    End Function


#Region "CompareTo"

    Public Function CompareTo(num As Boolean) As VB6Variant
        ' Boolean, Byte, Short, Integer and Long arguments are all widened to Double, so they
        ' share the Double overload's rules.
        Return Me.CompareTo(CDbl(num))
    End Function

    Public Function CompareTo(num As Byte) As VB6Variant
        Return Me.CompareTo(CDbl(num))
    End Function

    Public Function CompareTo(num As Short) As VB6Variant
        Return Me.CompareTo(CDbl(num))
    End Function

    Public Function CompareTo(num As Integer) As VB6Variant
        Return Me.CompareTo(CDbl(num))
    End Function

    Public Function CompareTo(num As Long) As VB6Variant
        Return Me.CompareTo(CDbl(num))
    End Function

    Public Function CompareTo(num As Single) As VB6Variant
        Dim s1 As Single, d1 As Double

        Select Case VarType
            Case VariantType.Empty
                ' Empty counts as 0 here, so an Empty variant compared with 2.5F yields -1.
                Return CType(CSng(0.0).CompareTo(num), VB6Variant)
            Case VariantType.Null
                ' Null returns this same variant, so the caller receives Null rather than a
                ' number.
                Return Me
            Case VariantType.Short, VariantType.Integer, VariantType.Error,
                 VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                ' Types listed here are converted with CDbl6 and compared as Double. The Single
                ' argument is widened exactly, so no precision is lost.
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
            Case VariantType.[Single]
                s1 = CSng(Value) : Return CType(s1.CompareTo(num), VB6Variant)
            Case VariantType.[Double], VariantType.[Date]
                d1 = VB6Methods.CDbl6(Value)
                ' Inside Single range the Double is narrowed first, so both sides have the same
                ' precision. For example, 0.1 narrowed equals 0.1F and gives 0, whereas 0.1
                ' compared with 0.1F widened to Double (0.100000001490116) would give -1.
                If (Not CanConvertToSingle(d1)) Then Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
                Return CType(CSng(d1).CompareTo(num), VB6Variant)
            Case VariantType.Currency, VariantType.[Decimal]
                d1 = CDbl(Value) : Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
            Case VariantType.[String]
                ' A String variant that is Nothing or empty always yields 1, whatever the
                ' argument.
                If (Value Is Nothing OrElse Value.ToString.Length = 0) Then
                    Return CType(1, VB6Variant)
                ElseIf (Not Me.IsNumeric) Then
                    ' Non-numeric text is compared culture-sensitively with num's ToString.
                    ' Numeric text falls through and is compared as a Double.
                    Return CType(Value.ToString.CompareTo(num.ToString), VB6Variant)
                End If
                d1 = VB6Methods.CDbl6(Value)
                Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
            Case VariantType.Object
                ' Object variants are compared through GetNumericValue rather than the raw Value.
                d1 = VB6Methods.CDbl6(GetNumericValue()) : Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
            Case Else
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
        End Select
    End Function

    Public Function CompareTo(num As Double) As VB6Variant
        Dim d1 As Double, s1 As Single, d As Decimal

        Select Case VarType
            Case VariantType.Empty
                ' Empty counts as 0.0 in the comparison.
                Return CType(CDbl(0).CompareTo(num), VB6Variant)
            Case VariantType.Null
                Return Me
            Case VariantType.Short, VariantType.Integer, VariantType.Error,
                 VariantType.Boolean, VariantType.Variant, VariantType.DataObject
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(num), VB6Variant)
            Case VariantType.[Single]
                ' The Double argument is narrowed to Single only when it fits. Otherwise the
                ' Single is widened, so 1E300 compared with a Single still gives -1 rather than
                ' failing the conversion.
                If (CanConvertToSingle(num)) Then
                    s1 = CSng(Value) : Return CType(s1.CompareTo(CSng(num)), VB6Variant)
                Else
                    Return CType(CDbl(Value).CompareTo(num), VB6Variant)
                End If
            Case VariantType.[Double]
                d1 = CDbl(Value) : Return CType(d1.CompareTo(num), VB6Variant)
            Case VariantType.Currency, VariantType.[Decimal]
                ' The Decimal comparison is used only when the argument fits Decimal's range.
                ' Larger magnitudes fall back to comparing as Double.
                If (CanConvertToDecimal(num)) Then
                    d = CDec(Value) : Return CType(d.CompareTo(CDec(num)), VB6Variant)
                Else
                    Return CType(CDbl(Value).CompareTo(num), VB6Variant)
                End If
            Case VariantType.[Date]
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(num), VB6Variant)
            Case VariantType.[String]
                ' Same string rules as the Single overload: empty gives 1, non-numeric text
                ' compares with num's ToString, and numeric text compares as Double.
                If (Value Is Nothing OrElse Value.ToString.Length = 0) Then
                    Return CType(1, VB6Variant)
                ElseIf (Not Me.IsNumeric) Then
                    Return CType(Value.ToString.CompareTo(num.ToString), VB6Variant)
                End If
                d1 = VB6Methods.CDbl6(Value)
                Return CType(d1.CompareTo(num), VB6Variant)
            Case VariantType.Object
                d1 = VB6Methods.CDbl6(GetNumericValue()) : Return CType(d1.CompareTo(num), VB6Variant)
            Case Else
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(num), VB6Variant)
        End Select
    End Function

    Public Function CompareTo(num As Decimal) As VB6Variant
        Dim d1 As Double, d As Decimal

        Select Case VarType
            Case VariantType.Empty
                ' Empty counts as 0D here.
                d = 0D
                Return CType(d.CompareTo(num), VB6Variant)
            Case VariantType.Null
                Return Me
            Case VariantType.Short, VariantType.Integer, VariantType.Currency
                ' These integral types and Currency convert to Decimal exactly, so the comparison
                ' stays in Decimal.
                d = CDec(Value) : Return CType(d.CompareTo(num), VB6Variant)
            Case VariantType.[Single]
                ' this conv. is necessary, because decimal has a higher precision and may return 0 instead of (correct) -1
                Return CType(CDbl(Value).CompareTo(CDbl(num)), VB6Variant)
            Case VariantType.[Double], VariantType.[Date]
                d1 = VB6Methods.CDbl6(Value)
                ' A Double or Date value outside Decimal range is compared as Double; otherwise it
                ' is converted to Decimal and compared there.
                If (Not CanConvertToDecimal(d1)) Then Return CType(d1.CompareTo(CDbl(num)), VB6Variant)
                d = CDec(d1) : Return CType(d.CompareTo(num), VB6Variant)
            Case VariantType.[String]
                If (Value Is Nothing OrElse Value.ToString.Length = 0) Then
                    Return CType(1, VB6Variant)
                ElseIf (Not Me.IsNumeric) Then
                    Return CType(Value.ToString.CompareTo(num.ToString), VB6Variant)
                End If
                ' Numeric text is converted with CDec here, not CDbl6 as in the other overloads.
                d = CDec(Value)
                Return CType(d.CompareTo(num), VB6Variant)
            Case VariantType.Object
                d = CDec(GetNumericValue()) : Return CType(d.CompareTo(num), VB6Variant)
            Case Else
                d = CDec(Value) : Return CType(d.CompareTo(num), VB6Variant)
        End Select
    End Function

    Public Function CompareTo(num As Date) As VB6Variant
        Dim dt1 As Date, d1 As Double

        Select Case VarType
            Case VariantType.Empty
                ' An Empty variant is first converted to Date through the structure's own
                ' conversion, then compared as a Date.
                dt1 = CType(Me, Date)
                Return CType(dt1.CompareTo(num), VB6Variant)
            Case VariantType.Null
                Return Me
            Case VariantType.Short, VariantType.Integer, VariantType.Single,
                 VariantType.[Double], VariantType.Currency, VariantType.[Date]
                ' Numeric and Date variants are compared as Doubles, with the Date argument also
                ' converted through CDbl6.
                d1 = VB6Methods.CDbl6(Value)
                Return CType(d1.CompareTo(VB6Methods.CDbl6(num)), VB6Variant)
            Case VariantType.[String]
                If (Value Is Nothing OrElse Value.ToString.Length = 0) Then
                    Return CType(1, VB6Variant)
                ElseIf (Me.IsNumeric) Then
                    d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(VB6Methods.CDbl6(num)), VB6Variant)
                ElseIf (Not VB6Methods.IsDate6(Value)) Then
                    Return CType(Value.ToString.CompareTo(num.ToString), VB6Variant)
                Else
                    dt1 = VB6Methods.CDate6(Value)
                    Return CType(dt1.CompareTo(num), VB6Variant)
                End If
            Case VariantType.Object
                ' Object variants go through GetNumericValue and CDbl6, as in the other numeric
                ' overloads.
                d1 = VB6Methods.CDbl6(GetNumericValue()) : Return CType(d1.CompareTo(VB6Methods.CDbl6(num)), VB6Variant)
            Case Else
                d1 = VB6Methods.CDbl6(Value) : Return CType(d1.CompareTo(VB6Methods.CDbl6(num)), VB6Variant)
        End Select
    End Function

    Public Function CompareTo(num As String) As VB6Variant
        Select Case VarType
            Case VariantType.Empty
                ' Empty is treated as an empty string in the comparison.
                Return CType("".CompareTo(num), VB6Variant)
            Case VariantType.Null
                Return Me
            Case VariantType.Short, VariantType.Integer, VariantType.Single,
                 VariantType.[Double], VariantType.Currency, VariantType.[Date]
                ' All non-Null, non-Empty types are compared as text from GetStringValue, using
                ' culture-sensitive String.CompareTo. For example, the number 10 against "9" gives
                ' -1, because "1" sorts before "9".
                Return CType(Me.GetStringValue.CompareTo(num), VB6Variant)
            Case VariantType.[String]
                Return CType(Me.GetStringValue.CompareTo(num), VB6Variant)
            Case Else
                Return CType(Me.GetStringValue.CompareTo(num), VB6Variant)
        End Select

        '-1  Expression1 is less than Expression2.
        '0   Expression1 is equal to Expression2.
        '1   Expression1 is greater than Expression2.
        'Null    Expression1 or Expression2 is Null.
    End Function

    Public Function CompareTo(num As Char) As VB6Variant
        ' A Char is widened to a one-character String and uses the String rules.
        Return CompareTo(CStr(num))
    End Function

    Public Function CompareTo(var As VB6Variant) As VB6Variant
        ' Null on either side returns that Null variant, the left one first.
        If (Me.IsNull) Then Return Me
        If (var.IsNull) Then Return var

        ' A left Object with a right non-Object swaps the two sides. The reversed result is
        ' negated, so the sign is still from this side's point of view.
        If (VarType = VariantType.Object AndAlso
            var.VarType <> VariantType.Object) Then

            Return -var.CompareTo(Me)
        End If

        Select Case var.VarType
            Case VariantType.Empty
                ' Empty can be: empty string or number-value 0 or boolean "False"
                If (Me.IsEmpty) Then Return CType(0, VB6Variant)

                If (VarType = VariantType.String OrElse VarType = VariantType.Char) Then
                    Return CompareTo("")
                Else
                    Return CompareTo(0)
                End If
            Case VariantType.Null
                ' handled above already
            Case VariantType.[Error]
            Case VariantType.[Variant]
            Case VariantType.DataObject

            Case VariantType.Short, VariantType.Integer, VariantType.Double,
                 VariantType.Boolean, VariantType.[Byte], VariantType.Long

                ' Each right-hand type is converted to the matching .NET type and passed to the
                ' typed overload, which then switches on this side's VarType.
                Return CompareTo(VB6Methods.CDbl6(var.Value))
            Case VariantType.[Single]
                Return CompareTo(CSng(var.Value))
            Case VariantType.[Decimal], VariantType.Currency
                Return CompareTo(CDec(var.Value))
            Case VariantType.[Date]
                Return CompareTo(CDate(var.Value))
            Case VariantType.String, VariantType.Char
                Return CompareTo(VB6Methods.CStr6(var.Value))

            Case VariantType.Object

                ' Only a right-hand Object gets here; the left side is never Object unless both
                ' sides are.
                Select Case VarType
                    Case VariantType.Empty
                        Dim obj As Object = VB6SpecialMethods.GetDefaultMember6(var.Value)
                        ' An Empty left side is equal to an Object whose default member is empty
                        ' or Nothing, or is numeric zero. A default member that is itself an
                        ' object is a TypeMismatch, and anything else makes the left side smaller,
                        ' giving -1.
                        If (Not VB6VariantMethods.IsEmpty6(var)) AndAlso obj IsNot Nothing AndAlso Not "".Equals(obj) Then
                            If (VB6Methods.IsNumeric6(obj) AndAlso VB6Methods.CDbl6(obj) = 0.0) Then Return CType(0, VB6Variant)
                            If (VB6VariantMethods.IsObject6(obj)) Then VB6Errors.TypeMismatch(Nothing) : Return Nothing
                            Return CType(-1, VB6Variant)
                        End If
                        Return CType(0, VB6Variant)
                    Case VariantType.Null
                        ' handled above already
                    Case VariantType.[Error]
                    Case VariantType.[Variant]
                    Case VariantType.DataObject

                    Case VariantType.Short, VariantType.Integer, VariantType.Double,
                         VariantType.[Date], VariantType.Boolean, VariantType.[Byte], VariantType.Long

                        ' The left side is a plain type here, so the right-hand Object is reduced
                        ' through GetNumericValue or GetStringValue to a value that the typed
                        ' overloads accept.
                        Return CompareTo(VB6Methods.CDbl6(var.GetNumericValue()))
                    Case VariantType.[Single]
                        Return CompareTo(CSng(var.GetNumericValue()))
                    Case VariantType.[Decimal], VariantType.Currency
                        Return CompareTo(CDec(var.GetNumericValue()))
                    Case VariantType.[String], VariantType.Char
                        Return CompareTo(VB6Methods.CStr6(var.GetStringValue))

                    Case VariantType.Object
                        ' When both sides are Objects, the left Value must implement IComparable;
                        ' otherwise VB6Errors.TypeMismatch is raised.
                        Dim dt As System.IComparable : dt = TryCast(Me.Value, System.IComparable)
                        If dt Is Nothing Then
                            VB6Errors.TypeMismatch(Nothing) : Return Nothing
                        End If
                        ' The left value's IComparable receives the right-hand value.
                        Return CType(dt.CompareTo(var.Value), VB6Variant)

                End Select
        End Select

        ' Any combination that no branch above returns from ends in VB6Errors.TypeMismatch.
        VB6Errors.TypeMismatch(Nothing) : Return Nothing
    End Function

    Public Function CompareTo(obj As Object) As VB6Variant
        Dim var As VB6Variant = Nothing

        ' Anything that TryCastToVB6Variant accepts uses the VB6Variant rules, including Null
        ' propagation from the right side.
        If (TryCastToVB6Variant(obj, var)) Then Return CompareTo(var)

        ' Null on this side returns this same variant before obj is converted.
        If (Me.IsNull) Then Return Me

        ' check explicit Casting
        If (TypeOf obj Is String OrElse TypeOf obj Is Char) Then
            ' String and Char arguments use text comparison. Any other object is converted with
            ' CDbl6 and compared as a Double.
            Return CompareTo(CStr(obj))
        End If

        ' check implicit casting
        Return CompareTo(VB6Methods.CDbl6(obj))
    End Function

#End Region

    Public Shared Function ConvertFromType(Of T)(obj As T) As VB6Variant
        ' Boxing routes every T through the Object constructor. A Nothing reference becomes an
        ' Object variant, and arrays are cloned.
        Return New VB6Variant(DirectCast(obj, Object))
    End Function

End Structure
#End Region
