''' <summary>
'''  Implements a Variant datatype for VB5/VB6.
''' </summary>
Partial Public Structure VB6Variant
    Implements IConvertible
    Implements IEnumerable

    ''' <summary>
    '''  Contains the value this <c>VB6Variant</c> holds.
    ''' </summary>
    Public ReadOnly Value As Object
    ''' <summary>
    '''  Holds the Variant's VarType.
    ''' </summary>
    Friend ReadOnly Type As VariantType

#Region "Public Variables (Shared)"

    ''' <summary>
    '''  Represents the 'Empty' value in a <c>VB6Variant</c>.
    ''' </summary>
    Public Shared ReadOnly Empty As VB6Variant = New VB6Variant("(Empty Value)" & vbVerticalTab & vbFormFeed)
    ''' <summary>
    '''  Represents the 'Null' value in a <c>VB6Variant</c>.
    ''' </summary>
    Public Shared ReadOnly Null As VB6Variant = New VB6Variant(DBNull.Value)
    ''' <summary>
    '''  Represents the 'Nothing' value in a <c>VB6Variant</c>.
    ''' </summary>
    Public Shared ReadOnly [Nothing] As VB6Variant = New VB6Variant(Nothing, VariantType.Object)

    ''' <summary>
    '''  Controls whether a decimal value should be transformed to a <c>Currency</c> value if possible.
    ''' </summary>
    Public Shared TreatCurrencyAsDecimal As Boolean = False

#End Region

#Region "Private Variables"

    ''' <summary>
    '''  Gets type C[urrency] based on TreatCurrencyAsDecimal.
    ''' </summary>
    Private Shared ReadOnly Property CurrencyVariantType As VariantType
        Get
            ' TreatCurrencyAsDecimal is a shared field read on every call, so changing it affects
            ' every later read across all instances, not just ones created afterwards.
            If TreatCurrencyAsDecimal Then
                Return VariantType.Decimal
            Else
                Return VariantType.Currency
            End If
        End Get
    End Property

#End Region

#Region "Private Helper Properties"

    ''' <summary>
    '''  Tests if this instance was explicitly created.
    ''' </summary>
    Private ReadOnly Property ExplicitlyCreated As Boolean
        Get
            ' A default-initialised structure has Type zero, which is VariantType.Empty, so this
            ' is False unless a value was given a non-Empty type.
            Return Type <> VariantType.Empty
        End Get
    End Property

    ''' <summary>
    ''' Returns the value of <c>Value</c> as <c>IConvertible</c> or <c>Nothing</c>.
    ''' </summary>
    Private ReadOnly Property IConvertibleValue As IConvertible
        Get
            ' Gives Nothing when Value is Nothing or its type does not implement IConvertible (for
            ' example an array), so callers must check before converting.
            Return TryCast(Value, IConvertible)
        End Get
    End Property

#End Region

    Friend ReadOnly Property IsArray As Boolean
        Get
            ' VariantType.Array is a flag bit combined with the element type, so a String array (8
            ' Or 8192 = 8200) tests True here.
            Return (VarType And VariantType.Array) <> 0
        End Get
    End Property

    Friend ReadOnly Property IsEmpty As Boolean
        Get
            ' Goes through VarType rather than Type, so a UserDefinedType whose Value is an empty
            ' string also counts as Empty.
            Return VarType = VariantType.Empty
        End Get
    End Property

    Friend ReadOnly Property IsError As Boolean
        Get
            Return VarType = VariantType.Error
        End Get
    End Property

    Friend ReadOnly Property IsMissing As Boolean
        Get
            ' Missing is an Error-typed variant whose Value equals this marker string; an Error
            ' variant holding any other value is not Missing.
            If IsError AndAlso ("(Missing Value)" & vbVerticalTab & vbFormFeed).Equals(Value) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Friend ReadOnly Property IsNull As Boolean
        Get
            ' The DBNull check makes a variant wrapping DBNull.Value report Null whatever type it
            ' was stored with.
            If VarType = VariantType.Null OrElse TypeOf Value Is DBNull Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Friend ReadOnly Property IsNumeric As Boolean
        Get
            Dim result As Boolean
            Select Case VarType
                ' Boolean counts as numeric here; Date, Empty, Null and objects fall to Case Else
                ' and are not numeric.
                Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Boolean, VariantType.Decimal, VariantType.Byte, VariantType.Long
                    result = True
                Case VariantType.String
                    Dim number As Double
                    ' Strings are numeric only if Double.TryParse accepts them under the current
                    ' culture; for example "1e3" passes, while "" and "abc" fail.
                    result = Double.TryParse(CStr(Value), number)
                Case Else
                    result = False
            End Select
            Return result
        End Get
    End Property

    Default Public Property Item(ByVal arg As Object, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Object, ByVal arg5 As Object, ByVal arg6 As Object, ByVal arg7 As Object, ByVal arg8 As Object, ByVal arg9 As Object, ByVal arg10 As Object) As VB6Variant
        Get
            Dim result As Object
            ' The count returned for arg1 to arg10 selects how many indexes go with arg into the
            ' late-bound call on Value; counts from 0 to 10 are handled and any other count
            ' throws.
            Select Case EvalArgumentCount(arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10)
                Case 0
                    result = Value(arg)
                Case 1
                    result = Value(arg, arg1)
                Case 2
                    result = Value(arg, arg1, arg2)
                Case 3
                    result = Value(arg, arg1, arg2, arg3)
                Case 4
                    result = Value(arg, arg1, arg2, arg3, arg4)
                Case 5
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5)
                Case 6
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5, arg6)
                Case 7
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7)
                Case 8
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8)
                Case 9
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9)
                Case 10
                    result = Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10)
                Case Else
                    Throw New Exception("Too many arguments in late-bound calls")
            End Select
            ' The raw element or member result is passed through CVar6 before it is returned, so
            ' callers always get a VB6Variant.
            Return VB6VariantMethods.CVar6(result)
        End Get
        Set(ByVal newValue As VB6Variant)
            ' By default the whole wrapper is stored, which suits arrays of VB6Variant and
            ' non-array targets.
            Dim element As Object = newValue
            Dim elementType As System.Type
            ' Value must not be Nothing here, because GetType on Nothing raises
            ' NullReferenceException before any assignment is made.
            If Value.GetType().IsArray Then
                elementType = Value.GetType().GetElementType()
                If Not elementType.Equals(GetType(VB6Variant)) Then
                    element = newValue.Value
                    If TypeOf element Is IConvertible Then
                        ' Typed arrays get the inner value converted to their element type; for
                        ' example, a Double 2.7 stored into an Integer array becomes 3. Values
                        ' that do not implement IConvertible are stored unconverted.
                        element = Convert.ChangeType(newValue.Value, elementType)
                    End If
                End If
            End If
            ' The same count dispatch as the getter, so reads and writes address elements
            ' identically.
            Select Case EvalArgumentCount(arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10)
                Case 0
                    Value(arg) = element
                Case 1
                    Value(arg, arg1) = element
                Case 2
                    Value(arg, arg1, arg2) = element
                Case 3
                    Value(arg, arg1, arg2, arg3) = element
                Case 4
                    Value(arg, arg1, arg2, arg3, arg4) = element
                Case 5
                    Value(arg, arg1, arg2, arg3, arg4, arg5) = element
                Case 6
                    Value(arg, arg1, arg2, arg3, arg4, arg5, arg6) = element
                Case 7
                    Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7) = element
                Case 8
                    Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8) = element
                Case 9
                    Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9) = element
                Case 10
                    Value(arg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10) = element
                Case Else
                    Throw New Exception("Too many arguments in late-bound calls")
            End Select
        End Set
    End Property

    Friend ReadOnly Property TypeName As String
        Get
            Dim result As String
            ' Masking with 63 keeps the base type and drops the Array flag; for example, 8200 And
            ' 63 gives 8, which is named "String", and the flag check below then adds "()" to give
            ' "String()".
            Select Case VarType And CType(63, VariantType)
                Case VariantType.Empty
                    result = "Empty"
                Case VariantType.Null
                    result = "Null"
                ' The names follow VB6, where the 16-bit type is called Integer and the 32-bit one
                ' Long.
                Case VariantType.Short
                    result = "Integer"
                Case VariantType.Long
                    result = "Long"
                Case VariantType.Single
                    result = "Single"
                Case VariantType.Double
                    result = "Double"
                Case VariantType.Currency
                    result = "Currency"
                Case VariantType.Date
                    result = "Date"
                Case VariantType.String, VariantType.Char
                    result = "String"
                Case VariantType.Error
                    result = "Error"
                Case VariantType.Boolean
                    result = "Boolean"
                Case VariantType.Variant
                    result = "Variant"
                Case VariantType.DataObject, VariantType.UserDefinedType
                    result = "Object"
                Case VariantType.Decimal
                    result = "Decimal"
                Case VariantType.Byte
                    result = "Byte"
                Case Else
                    ' This branch returns at once, so the Null override and the "()" suffix below
                    ' are not applied to types not listed here.
                    Return VB6Methods.TypeName6(Value)
            End Select
            ' A value that is DBNull is named "Null" even when its stored type is something else.
            If IsNull Then
                result = "Null"
            End If
            If (VarType And VariantType.Array) <> 0 Then
                result &= "()"
            End If
            Return result
        End Get
    End Property

    Friend ReadOnly Property VarType As VariantType
        Get
            ' A UserDefinedType holding an empty string is reported as Empty; every other case
            ' returns the stored Type unchanged, which is why IsEmpty, IsArray and TypeName all
            ' read through this property.
            If Type = VariantType.UserDefinedType AndAlso "".Equals(Value) Then
                Return VariantType.Empty
            Else
                Return Type
            End If
        End Get
    End Property

End Structure
