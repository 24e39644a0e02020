' Gives VB6Variant the comparison, integer-division, Mod and multiplication operators and the
' implicit conversions that let VB6-style variant code run in .NET. Most overloads only normalize
' the plain operand (Boolean, Byte, Char, Long, Decimal, String or Object) and forward to a small
' core. That core is CompareTo for ordering, the = overloads for inequality, the Integer and
' VB6Variant forms of \, and the Integer, Double and VB6Variant forms of Mod. The arithmetic cores
' hand a Null operand back unchanged before doing any arithmetic. Conversions out rely on CDbl6,
' CDate6 and FromOleColor6; conversions in wrap values in new instances, and typed arrays are
' tagged with their element type combined with VariantType.Array.
Partial Public Structure VB6Variant
    Implements IEnumerable, IConvertible

    ''' <summary>
    ''' Each &gt;= overload is the negation of the matching &lt; overload, so all ordering rules
    ''' stay in CompareTo, which the &lt; overloads call.
    ''' </summary>
    Shared Operator >=(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Shared Operator >=(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        Return Not (var < num)
    End Operator
    Shared Operator >=(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Shared Operator >=(ByVal var As VB6Variant, ByVal num As Date) As VB6Variant
        Return Not (var < num)
    End Operator
    Shared Operator >=(ByVal num As Date, ByVal var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    Shared Operator >=(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return Not (var < num)
    End Operator
    Shared Operator >=(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return Not (num < var)
    End Operator
    ''' <summary>
    ''' The comparison yields a VB6Variant, and the String return type converts it through the
    ''' CType-to-String operator below, which calls ToString. The Char is passed on as a
    ''' one-character String, so it compares exactly like a String operand.
    ''' </summary>
    Shared Operator >=(ByVal var As VB6Variant, ByVal str As Char) As String
        Return var >= CStr(str)
    End Operator
    Shared Operator >=(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(str) >= var
    End Operator
    ''' <summary>
    ''' With two variants, the left operand's CompareTo decides the order through the VB6Variant
    ''' &lt; overload.
    ''' </summary>
    Shared Operator >=(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        Return Not (var < var2)
    End Operator
    ''' <summary>
    ''' Object operands take the Object &lt; overload, which calls var.CompareTo(obj), so the
    ''' variant's own rules handle whatever runtime type obj holds.
    ''' </summary>
    Shared Operator >=(ByVal var As VB6Variant, ByVal obj As Object) As VB6Variant
        Return Not (var < obj)
    End Operator
    Shared Operator >=(ByVal obj As Object, ByVal var As VB6Variant) As VB6Variant
        Return Not (obj < var)
    End Operator

    ''' <summary>
    ''' Converts to Boolean with VB6 truth rules: Null and zero are False, and any other number is
    ''' True.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Boolean
        ' Strings are tested first so that text such as "True" or "False" goes through CBool
        ' instead of a numeric conversion; CBool throws InvalidCastException for text that is
        ' neither a Boolean word nor a number.
        If var.VarType = VariantType.String Then
            Return CBool(var.Value)
        ElseIf var.IsNull OrElse CDbl6(var) = 0 Then
            Return False
        Else
            Return True
        End If
    End Operator
    ''' <summary>
    ''' All the numeric conversions from here through Double go through CDbl6, and the Return
    ''' statement then converts its result to the declared type.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Byte
        Return CDbl6(var)
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As Short
        Return CDbl6(var)
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As Integer
        Return CDbl6(var)
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As Long
        Return CDbl6(var)
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As Single
        Return CDbl6(var)
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As Double
        Return CDbl6(var)
    End Operator
    ''' <summary>
    ''' A value already held as Decimal is returned directly, so its full Decimal precision never
    ''' passes through a Double.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Decimal
        If TypeOf var.Value Is Decimal Then
            Return CDec(var.Value)
        Else
            ' Any other value is turned into a number by CDbl6 and then built with the
            ' Decimal(Double) constructor.
            Return New Decimal(CDbl6(var))
        End If
    End Operator
    ''' <summary>
    ''' Text and other non-numeric values are parsed as dates, while numbers are read as a day count
    ''' from EmptyDate6.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Date
        ' Empty fails this test, so it also takes the day-count branch below instead of being
        ' parsed.
        If var.IsNumeric = False AndAlso var.IsEmpty = False Then
            Return CDate6(var.Value)
        Else
            ' The fractional part becomes a time of day. For example, a value of 1.5 gives
            ' EmptyDate6 plus one day and twelve hours.
            Return EmptyDate6.AddDays(CDbl6(var))
        End If
    End Operator
    Shared Widening Operator CType(ByVal var As VB6Variant) As String
        Return var.ToString()
    End Operator
    ''' <summary>
    ''' Empty converts to Nothing, not to an empty array.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Array
        If var.IsEmpty Then
            Return Nothing
        ElseIf var.IsArray = False AndAlso var.Value IsNot Nothing AndAlso var.Value.GetType().IsArray = False Then
            VB6Errors.TypeMismatch(Nothing)
        End If
        ' DirectCast returns Nothing for a Nothing Value.
        Return DirectCast(var.Value, Array)
    End Operator
    ''' <summary>
    ''' Colors are kept as OLE color numbers, so the value is first read as an Integer through the
    ''' Integer operator above and then decoded by FromOleColor6.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As System.Drawing.Color
        Return FromOleColor6(CType(var, Integer))
    End Operator
    ''' <summary>
    ''' DirectCast throws InvalidCastException when Value holds anything other than a Collection,
    ''' and gives Nothing when Value is Nothing.
    ''' </summary>
    Shared Widening Operator CType(ByVal var As VB6Variant) As Collection
        Return DirectCast(var.Value, Collection)
    End Operator

    ''' <summary>
    ''' Each scalar conversion into the variant wraps the value in the constructor overload for its
    ''' own type, so the variant can record the original VB type.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As Boolean) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Byte) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Short) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Integer) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Long) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Single) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Double) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Decimal) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As Date) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    Shared Widening Operator CType(ByVal val As String) As VB6Variant
        Return New VB6Variant(val)
    End Operator
    ''' <summary>
    ''' CObj makes overload resolution pick the constructor that takes Object, because no typed
    ''' overload exists for a general Array. DBNull and Collection below are passed the same way.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As Array) As VB6Variant
        Return New VB6Variant(CObj(val))
    End Operator
    Shared Widening Operator CType(ByVal val As DBNull) As VB6Variant
        Return New VB6Variant(CObj(val))
    End Operator
    ''' <summary>
    ''' Stores the OLE color number from ToOleColor6, so the Color conversion out reverses it
    ''' through FromOleColor6.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As System.Drawing.Color) As VB6Variant
        Return New VB6Variant(ToOleColor6(val))
    End Operator
    Shared Widening Operator CType(ByVal val As Collection) As VB6Variant
        Return New VB6Variant(CObj(val))
    End Operator

    ''' <summary>
    ''' Typed arrays pass their element type combined with VariantType.Array, in the same form as
    ''' VB's VarType for arrays. For example, an Integer() is tagged 3 Or 8192 = 8195.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As Boolean()) As VB6Variant
        Return New VB6Variant(val, VariantType.Boolean Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Byte()) As VB6Variant
        Return New VB6Variant(val, VariantType.Byte Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Short()) As VB6Variant
        Return New VB6Variant(val, VariantType.Short Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Integer()) As VB6Variant
        Return New VB6Variant(val, VariantType.Integer Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Long()) As VB6Variant
        Return New VB6Variant(val, VariantType.Long Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Single()) As VB6Variant
        Return New VB6Variant(val, VariantType.Single Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Double()) As VB6Variant
        Return New VB6Variant(val, VariantType.Double Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Decimal()) As VB6Variant
        Return New VB6Variant(val, VariantType.Decimal Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Date()) As VB6Variant
        Return New VB6Variant(val, VariantType.Date Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As String()) As VB6Variant
        Return New VB6Variant(val, VariantType.String Or VariantType.Array)
    End Operator
    ''' <summary>
    ''' Object() is tagged with the Object element type, while VB6Variant() below is tagged with
    ''' Variant, so the two kinds of array report different element types.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As Object()) As VB6Variant
        Return New VB6Variant(val, VariantType.Object Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As VB6Variant()) As VB6Variant
        Return New VB6Variant(val, VariantType.Variant Or VariantType.Array)
    End Operator

    ''' <summary>
    ''' Two-dimensional arrays get the same flags as one-dimensional ones, because the flag records
    ''' only the element type and not the rank.
    ''' </summary>
    Shared Widening Operator CType(ByVal val As Boolean(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Boolean Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Byte(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Byte Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Short(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Short Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Integer(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Integer Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Long(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Long Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Single(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Single Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Double(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Double Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Decimal(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Decimal Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Date(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Date Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As String(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.String Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As Object(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Object Or VariantType.Array)
    End Operator
    Shared Widening Operator CType(ByVal val As VB6Variant(,)) As VB6Variant
        Return New VB6Variant(val, VariantType.Variant Or VariantType.Array)
    End Operator
    ''' <summary>
    ''' Each &lt;&gt; overload negates the matching = overload, so equality rules are defined in one
    ''' place only.
    ''' </summary>
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        ' The operands are swapped to reach the (VB6Variant, value) form of =, which is correct
        ' only because equality does not depend on operand order.
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As Date) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As Date, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return Not (var = num)
    End Operator
    Shared Operator <>(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = num)
    End Operator
    ''' <summary>
    ''' The Char becomes a one-character String, and the VB6Variant result is converted to the
    ''' String return type through ToString.
    ''' </summary>
    Shared Operator <>(ByVal var As VB6Variant, ByVal str As Char) As String
        Return var <> CStr(str)
    End Operator
    Shared Operator <>(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(str) <> var
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        Return Not (var = var2)
    End Operator
    Shared Operator <>(ByVal var As VB6Variant, ByVal obj As Object) As VB6Variant
        Return Not (var = obj)
    End Operator
    Shared Operator <>(ByVal obj As Object, ByVal var As VB6Variant) As VB6Variant
        Return Not (var = obj)
    End Operator
    ''' <summary>
    ''' CShort turns True into -1 and False into 0, as in VB. So var \ True divides by -1 (7 \ True
    ''' gives -7), while var \ False reaches integer division by zero.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return var \ CInt(CShort(num))
    End Operator
    ''' <summary>
    ''' A Boolean dividend becomes -1 or 0 and is then divided by the variant through the (Integer,
    ''' VB6Variant) overload.
    ''' </summary>
    Shared Operator \(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        Return CInt(CShort(num)) \ var
    End Operator
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        Return var \ CInt(num)
    End Operator
    Shared Operator \(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        Return CInt(num) \ var
    End Operator
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        Return var \ CInt(num)
    End Operator
    Shared Operator \(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        Return CInt(num) \ var
    End Operator
    ''' <summary>
    ''' This is the core that the Byte, Short, Long, Single, Double, Decimal and String forms reach
    ''' once their operand is an Integer.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        ' A Null dividend makes the whole result Null, as in VB6.
        If var.IsNull Then Return var
        ' The variant is read through StrToDbl and rounded by CInt, which uses banker's rounding.
        ' A zero num is passed straight to Integer division, which throws DivideByZeroException.
        Return CInt(StrToDbl(var)) \ num
    End Operator
    ''' <summary>
    ''' This is the mirror core for an Integer dividend; a Null divisor returns Null.
    ''' </summary>
    Shared Operator \(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        Dim validation As Integer = CInt(StrToDbl(var))
        ' A divisor that rounds to zero, such as 0.4, raises VB runtime error 11 (division by
        ' zero) before any division is attempted.
        If validation = 0 Then Err.Raise(11)
        Return num \ validation
    End Operator
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        ' CInt throws OverflowException for Long values outside the Integer range, so large Long
        ' operands fail here before any division.
        Return var \ CInt(num)
    End Operator
    Shared Operator \(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        Return CInt(num) \ var
    End Operator
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return var \ CInt(num)
    End Operator
    Shared Operator \(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return CInt(num) \ var
    End Operator
    ''' <summary>
    ''' Floating-point operands are rounded to Integer first, so var \ 2.5 divides by CInt(2.5) = 2,
    ''' and var \ 3.5 divides by 4.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        Return var \ CInt(num)
    End Operator
    Shared Operator \(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return CInt(num) \ var
    End Operator
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        ' Convert.ToInt32 rounds a Decimal to the nearest even integer on ties, which matches CInt
        ' on the Double forms.
        Return var \ Convert.ToInt32(num)
    End Operator
    Shared Operator \(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return Convert.ToInt32(num) \ var
    End Operator
    ''' <summary>
    ''' The text is read through StrToDbl and rounded by CInt, then divided through the Integer
    ''' core.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return var \ CInt(StrToDbl(num))
    End Operator
    Shared Operator \(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return CInt(StrToDbl(num)) \ var
    End Operator
    ''' <summary>
    ''' The Char takes the String overload, and the VB6Variant quotient is converted to the declared
    ''' String result.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal str As Char) As String
        Return CStr(var \ CStr(str))
    End Operator
    Shared Operator \(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(CStr(str) \ var)
    End Operator
    ''' <summary>
    ''' Both operands are checked for Null, and the left one is checked first, so a Null dividend is
    ''' returned even when the divisor is also Null.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        If var2.IsNull Then Return var2
        ' The divisor is rounded by CInt before the zero test, so any value from -0.5 to 0.5
        ' counts as zero; the rounded value then goes to the (VB6Variant, Integer) core.
        Dim validation As Integer = CInt(StrToDbl(var2))
        If validation = 0 Then Err.Raise(11)
        Return var \ validation
    End Operator
    ''' <summary>
    ''' When TryCastToVB6Variant succeeds, the operand follows the variant-to-variant rules with
    ''' their Null and zero checks; otherwise it is turned into a number by StrToDbl and reaches a
    ''' typed overload.
    ''' </summary>
    Shared Operator \(ByVal var As VB6Variant, ByVal num As Object) As VB6Variant
        Dim result As VB6Variant
        If TryCastToVB6Variant(num, result) Then
            Return var \ result
        Else
            Return var \ StrToDbl(num)
        End If
    End Operator
    ''' <summary>
    ''' Same dispatch with the Object as dividend; a converted operand goes through the
    ''' variant-to-variant overload, which checks the dividend for Null first.
    ''' </summary>
    Shared Operator \(ByVal num As Object, ByVal var As VB6Variant) As VB6Variant
        Dim result As VB6Variant
        If TryCastToVB6Variant(num, result) Then
            Return result \ var
        Else
            Return StrToDbl(num) \ var
        End If
    End Operator
    ''' <summary>
    ''' The &lt; overloads call CompareTo on the variant, and a negative result means the variant is
    ''' smaller.
    ''' </summary>
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    ''' <summary>
    ''' With the plain value on the left, the test is flipped to CompareTo &gt; 0. For example, 5
    ''' &lt; var where var holds 8 gives var.CompareTo(5) &gt; 0, which is True.
    ''' </summary>
    Shared Operator <(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        Return var.CompareTo(num) = -1
    End Operator
    Shared Operator <(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As Date) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As Date, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return var.CompareTo(num) < 0
    End Operator
    Shared Operator <(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(num) > 0
    End Operator
    ''' <summary>
    ''' The Char is compared as a one-character String, and the VB6Variant result is converted to
    ''' the String return type.
    ''' </summary>
    Shared Operator <(ByVal var As VB6Variant, ByVal str As Char) As String
        Return var < CStr(str)
    End Operator
    Shared Operator <(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(str) < var
    End Operator
    ''' <summary>
    ''' The Boolean from the sign test is turned into the VB6Variant result by the Boolean widening
    ''' conversion.
    ''' </summary>
    Shared Operator <(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        Return var.CompareTo(var2) < 0
    End Operator
    Shared Operator <(ByVal var As VB6Variant, ByVal obj As Object) As VB6Variant
        Return var.CompareTo(obj) < 0
    End Operator
    ''' <summary>
    ''' Object on the left follows the same flip, so the variant's CompareTo is the method that runs
    ''' in every case.
    ''' </summary>
    Shared Operator <(ByVal obj As Object, ByVal var As VB6Variant) As VB6Variant
        Return var.CompareTo(obj) > 0
    End Operator
    ''' <summary>
    ''' Each &lt;= overload is the negation of the matching &gt; overload, with the operands kept in
    ''' the same order.
    ''' </summary>
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As Date) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As Date, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return Not (var > num)
    End Operator
    Shared Operator <=(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return Not (num > var)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal str As Char) As String
        Return var <= CStr(str)
    End Operator
    Shared Operator <=(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(str) <= var
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        Return Not (var > var2)
    End Operator
    Shared Operator <=(ByVal var As VB6Variant, ByVal obj As Object) As VB6Variant
        Return Not (var > obj)
    End Operator
    Shared Operator <=(ByVal obj As Object, ByVal var As VB6Variant) As VB6Variant
        Return Not (obj > var)
    End Operator
    ''' <summary>
    ''' VB6 picks the result type of Mod from its operands. A Boolean counts as a Short (True is
    ''' -1), so the remainder is converted back to Short and the variant keeps a Short type.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        If var.IsNull Then Return var
        ' var Mod CShort(num) calls the (VB6Variant, Short) overload below, and CType then uses
        ' the Short conversion operator on the result.
        Return CType(var Mod CShort(num), Short)
    End Operator
    Shared Operator Mod(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        Return CType(CShort(num) Mod var, Short)
    End Operator
    ''' <summary>
    ''' A Byte with a Byte variant stays Byte, and any other variant type widens the result to
    ''' Short.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Byte) As VB6Variant
        If var.IsNull Then Return var
        ' CByte goes through the Byte conversion operator, and Byte Mod Byte stays a Byte, so the
        ' returned variant wraps a Byte.
        If var.VarType = VariantType.Byte Then
            Return CType(CByte(var) Mod num, Byte)
        Else
            ' Passes through the Short overload, and from there through the Integer, Long and
            ' Double forms for wider variants, before being narrowed to Short.
            Return CType(var Mod CShort(num), Short)
        End If
    End Operator
    Shared Operator Mod(ByVal num As Byte, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        If var.VarType = VariantType.Byte Then
            Return CType(num Mod CByte(var), Byte)
        Else
            Return CType(CShort(num) Mod var, Short)
        End If
    End Operator
    ''' <summary>
    ''' Byte or Short variants are worked out directly as Short, and wider variants go through the
    ''' Integer overload.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Short) As VB6Variant
        If var.IsNull Then Return var
        If var.VarType = VariantType.Byte OrElse var.VarType = VariantType.Short Then
            Return CType(CShort(var) Mod num, Short)
        Else
            ' For a variant holding a Double, the chain goes Integer, then Long, then Double,
            ' ending in CInt rounding. The Integer result is narrowed to Short, which throws
            ' OverflowException when it does not fit.
            Return CType(var Mod CInt(num), Short)
        End If
    End Operator
    Shared Operator Mod(ByVal num As Short, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        If var.VarType = VariantType.Byte OrElse var.VarType = VariantType.Short Then
            Return CType(num Mod CShort(var), Short)
        Else
            ' With Short on the left, a wider variant is handled by the (Integer, VB6Variant)
            ' overload, then narrowed to Short in the same way.
            Return CType(CInt(num) Mod var, Short)
        End If
    End Operator
    ''' <summary>
    ''' An Integer variant is worked out in Integer arithmetic, and any other type is passed on
    ''' through the Long overload.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Integer) As VB6Variant
        If var.IsNull Then Return var
        If var.VarType = VariantType.Integer Then
            Return CInt(var) Mod num
        Else
            ' CLng routes to the Long overload, which turns the operand into a Double and ends in
            ' the Double overload, where both sides are rounded by CInt.
            Return var Mod CLng(num)
        End If
    End Operator
    Shared Operator Mod(ByVal num As Integer, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        If var.VarType = VariantType.Integer Then
            Return num Mod CInt(var)
        Else
            Return CLng(num) Mod var
        End If
    End Operator
    ''' <summary>
    ''' Long operands become Double and reach the Double overload, so values outside the Integer
    ''' range throw OverflowException at its CInt.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Long) As VB6Variant
        Return var Mod CDbl(num)
    End Operator
    Shared Operator Mod(ByVal num As Long, ByVal var As VB6Variant) As VB6Variant
        ' Here CDbl converts the variant to Double, so plain Double Mod is used and any fraction
        ' is kept. For example, 7 Mod a variant holding 2.5 gives 2, stored as a Double variant.
        Return num Mod CDbl(var)
    End Operator
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Single) As VB6Variant
        Return var Mod CDbl(num)
    End Operator
    Shared Operator Mod(ByVal num As Single, ByVal var As VB6Variant) As VB6Variant
        Return num Mod CDbl(var)
    End Operator
    ''' <summary>
    ''' Both sides are rounded by CInt before the remainder. For example, var Mod 2.5 uses 2 as the
    ''' divisor, and a zero divisor makes Integer Mod throw DivideByZeroException.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Double) As VB6Variant
        If var.IsNull Then Return var
        Return CType(CInt(StrToDbl(var)) Mod CInt(num), Integer)
    End Operator
    ''' <summary>
    ''' The num 7.6 becomes 8, so with a divisor that converts to 3 the result is 2.
    ''' </summary>
    Shared Operator Mod(ByVal num As Double, ByVal var As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        Return CType(CInt(num) Mod CInt(StrToDbl(var)), Integer)
    End Operator
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Decimal) As VB6Variant
        ' Decimal operands are turned into Double and follow the Double rounding path.
        Return var Mod Convert.ToDouble(num)
    End Operator
    Shared Operator Mod(ByVal num As Decimal, ByVal var As VB6Variant) As VB6Variant
        Return Convert.ToDouble(num) Mod var
    End Operator
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As Date) As VB6Variant
        ' A Date operand is turned into a number by CDbl6 before the remainder is taken.
        Return var Mod CDbl6(num)
    End Operator
    Shared Operator Mod(ByVal num As Date, ByVal var As VB6Variant) As VB6Variant
        Return CDbl6(num) Mod var
    End Operator
    ''' <summary>
    ''' The text is read through StrToDbl, and the remainder then follows whichever overload matches
    ''' that result.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal num As String) As VB6Variant
        Return var Mod StrToDbl(num)
    End Operator
    Shared Operator Mod(ByVal num As String, ByVal var As VB6Variant) As VB6Variant
        Return StrToDbl(num) Mod var
    End Operator
    ''' <summary>
    ''' The Char is handled as a one-character String, and the remainder is converted to the String
    ''' return type.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal str As Char) As String
        Return CStr(var Mod CStr(str))
    End Operator
    Shared Operator Mod(ByVal str As Char, ByVal var As VB6Variant) As String
        Return CStr(CStr(str) Mod var)
    End Operator
    ''' <summary>
    ''' A Null operand is returned unchanged, and the left one is checked first.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal var2 As VB6Variant) As VB6Variant
        If var.IsNull Then Return var
        If var2.IsNull Then Return var2
        ' Both operands are read through StrToDbl and rounded by CInt, so 7.6 Mod 2.5 becomes 8
        ' Mod 2 = 0. A divisor that rounds to zero makes Integer Mod throw DivideByZeroException.
        Return CInt(StrToDbl(var)) Mod CInt(StrToDbl(var2))
    End Operator
    ''' <summary>
    ''' A converted Object follows the variant-to-variant rules; otherwise its StrToDbl value
    ''' selects a typed overload.
    ''' </summary>
    Shared Operator Mod(ByVal var As VB6Variant, ByVal obj As Object) As VB6Variant
        Dim result As VB6Variant
        If TryCastToVB6Variant(obj, result) Then
            Return var Mod result
        Else
            Return var Mod StrToDbl(obj)
        End If
    End Operator
    ''' <summary>
    ''' Same dispatch with the Object on the left; if TryCastToVB6Variant fails, the StrToDbl result
    ''' becomes the dividend.
    ''' </summary>
    Shared Operator Mod(ByVal obj As Object, ByVal var As VB6Variant) As VB6Variant
        Dim result As VB6Variant
        If TryCastToVB6Variant(obj, result) Then
            Return result Mod var
        Else
            Return StrToDbl(obj) Mod var
        End If
    End Operator
    ''' <summary>
    ''' A Boolean multiplier counts as a Short, so multiplying by True negates the variant and
    ''' multiplying by False gives zero.
    ''' </summary>
    Shared Operator *(ByVal var As VB6Variant, ByVal num As Boolean) As VB6Variant
        Return var * CShort(num)
    End Operator
    Shared Operator *(ByVal num As Boolean, ByVal var As VB6Variant) As VB6Variant
        ' The operands are swapped into the form above, which is correct because multiplication
        ' does not depend on operand order.
        Return var * num
    End Operator
End Structure
