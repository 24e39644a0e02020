Option Compare Text

Imports System.Globalization
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Supporting code to simulate VB6 behavior and conversion functions.
''' </summary>
Public Module VB6Support

#Region "DTPicker"
    ''' <summary>
    ''' The minimum date value for the DTPicker control
    ''' </summary>
    Public Const VB6DTPicker_MinDate As Date = #1/1/1753#

    ''' <summary>
    ''' The maximum date value for the DTPicker control
    ''' </summary>
    Public Const VB6DTPicker_MaxDate As Date = #12/31/9998#
#End Region

#Region "EmptyDate"
    ''' <summary>
    ''' The empty date value as defined by VB6 code. VB6's Date functions treat both Nothing and EmptyDate as empty values.
    ''' </summary>
    Public Const EmptyDate6 As Date = #12/30/1899#
#End Region

#Region "CloneArray6, CloneCollection6"
    ''' <summary>
    ''' Clones a 1-dimension array. Elements are cloned as well if deepCloning is True or if the element type requires it.
    ''' </summary>
    ''' <param name="arr">The array to clone.</param>
    ''' <param name="deepCloning">True to clone the elements as well.</param>
    ''' <returns>The cloned array.</returns>
    Public Function CloneArray6(Of T)(arr() As T, Optional deepCloning As Boolean = False) As T()
        Dim elementType As Type = GetType(T)
        ' Even when deepCloning is False, arrays of arrays and of ICloneable structures are
        ' deep-cloned. A shallow copy would share the inner arrays or the references held inside
        ' the structures. Arrays of classes stay shallow unless the caller asks.
        If Not deepCloning Then deepCloning = TypeRequiresDeepCloning(elementType)
        ' Nothing and zero-length arrays come back as the same reference, not a copy.
        If arr Is Nothing OrElse arr.Length = 0 Then
            Return arr
        ElseIf Not deepCloning Then
            ' Shallow copy: value elements are duplicated, reference elements still point to the
            ' same objects.
            Return DirectCast(arr.Clone(), T())
        Else
            ' The copy is zero-based with the source's upper bound.
            Dim result(0 To arr.GetUpperBound(0)) As T
            For i As Integer = 0 To arr.GetUpperBound(0)
                Dim item As Object = arr(i)
                If item IsNot Nothing Then
                    If TypeOf item Is Array Then
                        item = CloneArrayDeep(DirectCast(item, Array))
                    ElseIf TypeOf item Is IVB6Array Then
                        item = DirectCast(item, IVB6Array).Clone(True)
                    Else
                        ' Any other non-null element must implement ICloneable, or this cast
                        ' throws InvalidCastException. Nothing elements stay Nothing.
                        item = DirectCast(item, ICloneable).Clone()
                    End If
                End If
                ' CType converts the clone back to T, so a Clone returning an incompatible type
                ' fails here.
                result(i) = CType(item, T)
            Next
            Return result
        End If
    End Function

    ''' <summary>
    ''' Clones a 2-dimension array. Elements are cloned as well if deepCloning is True or if the element type requires it.
    ''' </summary>
    ''' <param name="arr">The array to clone.</param>
    ''' <param name="deepCloning">True to clone the elements as well.</param>
    ''' <returns>The cloned array.</returns>
    Public Function CloneArray6(Of T)(arr(,) As T, Optional deepCloning As Boolean = False) As T(,)
        Dim elementType As Type = GetType(T)
        ' Same rules as the one-dimension overload.
        If Not deepCloning Then deepCloning = TypeRequiresDeepCloning(elementType)
        If arr Is Nothing OrElse arr.Length = 0 Then
            Return arr
        ElseIf Not deepCloning Then
            Return DirectCast(arr.Clone(), T(,))
        Else
            Dim result(0 To arr.GetUpperBound(0), 0 To arr.GetUpperBound(1)) As T
            For i As Integer = 0 To arr.GetUpperBound(0)
                For j As Integer = 0 To arr.GetUpperBound(1)
                    Dim item As Object = arr(i, j)
                    If item IsNot Nothing Then
                        If TypeOf item Is Array Then
                            item = CloneArrayDeep(DirectCast(item, Array))
                        ElseIf TypeOf item Is IVB6Array Then
                            item = DirectCast(item, IVB6Array).Clone(True)
                        Else
                            item = DirectCast(item, ICloneable).Clone()
                        End If
                    End If
                    result(i, j) = CType(item, T)
                Next
            Next
            Return result
        End If
    End Function

    ''' <summary>
    ''' Clones a 3-dimension array. Elements are cloned as well if deepCloning is True or if the element type requires it.
    ''' </summary>
    ''' <param name="arr">The array to clone.</param>
    ''' <param name="deepCloning">True to clone the elements as well.</param>
    ''' <returns>The cloned array.</returns>
    Public Function CloneArray6(Of T)(arr(,,) As T, Optional deepCloning As Boolean = False) As T(,,)
        Dim elementType As Type = GetType(T)
        If Not deepCloning Then deepCloning = TypeRequiresDeepCloning(elementType)
        If arr Is Nothing OrElse arr.Length = 0 Then
            Return arr
        ElseIf Not deepCloning Then
            Return DirectCast(arr.Clone(), T(,,))
        Else
            Dim result(0 To arr.GetUpperBound(0), 0 To arr.GetUpperBound(1), 0 To arr.GetUpperBound(2)) As T
            For i As Integer = 0 To arr.GetUpperBound(0)
                For j As Integer = 0 To arr.GetUpperBound(1)
                    For k As Integer = 0 To arr.GetUpperBound(2)
                        Dim item As Object = arr(i, j, k)
                        If item IsNot Nothing Then
                            If TypeOf item Is Array Then
                                item = CloneArrayDeep(DirectCast(item, Array))
                            ElseIf TypeOf item Is IVB6Array Then
                                item = DirectCast(item, IVB6Array).Clone(True)
                            Else
                                item = DirectCast(item, ICloneable).Clone()
                            End If
                        End If
                        result(i, j, k) = CType(item, T)
                    Next
                Next
            Next
            Return result
        End If
    End Function

    ''' <summary>
    ''' Clones a 4-dimension array. Elements are cloned as well if deepCloning is True or if the element type requires it.
    ''' </summary>
    ''' <param name="arr">The array to clone.</param>
    ''' <param name="deepCloning">True to clone the elements as well.</param>
    ''' <returns>The cloned array.</returns>
    Public Function CloneArray6(Of T)(arr(,,,) As T, Optional deepCloning As Boolean = False) As T(,,,)
        Dim elementType As Type = GetType(T)
        If Not deepCloning Then deepCloning = TypeRequiresDeepCloning(elementType)
        If arr Is Nothing OrElse arr.Length = 0 Then
            Return arr
        ElseIf Not deepCloning Then
            Return DirectCast(arr.Clone(), T(,,,))
        Else
            Dim result(0 To arr.GetUpperBound(0), 0 To arr.GetUpperBound(1), 0 To arr.GetUpperBound(2), 0 To arr.GetUpperBound(3)) As T
            For i As Integer = 0 To arr.GetUpperBound(0)
                For j As Integer = 0 To arr.GetUpperBound(1)
                    For k As Integer = 0 To arr.GetUpperBound(2)
                        For l As Integer = 0 To arr.GetUpperBound(3)
                            Dim item As Object = arr(i, j, k, l)
                            If item IsNot Nothing Then
                                If TypeOf item Is Array Then
                                    item = CloneArrayDeep(DirectCast(item, Array))
                                ElseIf TypeOf item Is IVB6Array Then
                                    item = DirectCast(item, IVB6Array).Clone(True)
                                ElseIf TypeOf item Is ICloneable Then
                                    item = DirectCast(item, ICloneable).Clone()
                                Else
                                    Throw New ArgumentException("Array contains non-cloneable elements")
                                End If
                            End If
                            result(i, j, k, l) = CType(item, T)
                        Next
                    Next
                Next
            Next
            Return result
        End If
    End Function

    ''' <summary>
    ''' Clones a VB6Array.
    ''' </summary>
    ''' <param name="array">The array to clone.</param>
    ''' <param name="deepCloning">True to clone the elements as well.</param>
    ''' <returns>The cloned array.</returns>
    Public Function CloneArray6(Of T)(array As VB6Array(Of T), Optional deepCloning As Boolean = False) As VB6Array(Of T)
        If array Is Nothing Then
            Return Nothing
        Else
            Return CType(CType(array, IVB6Array).Clone(deepCloning), VB6Array(Of T))
        End If
    End Function

    ''' <summary>
    ''' Clones the specified value if it is an array; otherwise returns the value itself.
    ''' </summary>
    ''' <param name="value">The value to clone.</param>
    ''' <returns>The cloned array or the original value.</returns>
    Public Function CloneArray6(value As Object) As Object
        Dim arr As Array = TryCast(value, Array)
        If arr Is Nothing Then
            Return value
        Else
            ' Only the outer array is copied; its elements, including nested arrays, are shared.
            ' Non-array values are returned unchanged.
            Return arr.Clone()
        End If
    End Function

    ''' <summary>
    ''' Nested arrays are cloned recursively through CloneElement. Ranks above 3 raise
    ''' ArgumentException.
    ''' </summary>
    Private Function CloneArrayDeep(arr As Array) As Array
        If arr Is Nothing OrElse arr.Length = 0 Then
            Return arr
        End If
        If arr.Rank = 1 Then
            ' Cloning first gives the result the same bounds and element type, including non-zero
            ' lower bounds. SetValue then overwrites each slot with its own copy.
            Dim result As Array = DirectCast(arr.Clone(), Array)
            For i As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                result.SetValue(CloneElement(arr.GetValue(i)), i)
            Next
            Return result
        ElseIf arr.Rank = 2 Then
            Dim result As Array = DirectCast(arr.Clone(), Array)
            For i As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                For j As Integer = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                    result.SetValue(CloneElement(arr.GetValue(i, j)), i, j)
                Next
            Next
            Return result
        ElseIf arr.Rank = 3 Then
            Dim result As Array = DirectCast(arr.Clone(), Array)
            For i As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                For j As Integer = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                    For k As Integer = arr.GetLowerBound(2) To arr.GetUpperBound(2)
                        result.SetValue(CloneElement(arr.GetValue(i, j, k)), i, j, k)
                    Next
                Next
            Next
            Return result
        Else
            Throw New ArgumentException("Deep cloning of arrays with 3 or more dimensions isn't supported")
        End If
    End Function

    Private Function CloneElement(element As Object) As Object
        If element Is Nothing Then
            Return element
        ElseIf TypeOf element Is Array Then
            Return CloneArrayDeep(DirectCast(element, Array))
        ElseIf Not TypeOf element Is ICloneable Then
            Return element
        Else
            Return DirectCast(element, ICloneable).Clone()
        End If
    End Function

    Private Function TypeRequiresDeepCloning(type As Type) As Boolean
        ' Primitives, Date, Decimal and Guid hold no references, so a shallow copy already
        ' duplicates them.
        If type.IsPrimitive OrElse type.Equals(GetType(DateTime)) OrElse type.Equals(GetType(Decimal)) OrElse type.Equals(GetType(Guid)) Then
            Return False
        ElseIf type.IsArray OrElse (type.IsValueType AndAlso GetType(ICloneable).IsAssignableFrom(type)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates a copy of the items in a collection.
    ''' </summary>
    ''' <param name="enumerator">The collection to copy.</param>
    ''' <returns>A list with the same items.</returns>
    Public Function CloneCollection6(enumerator As IEnumerable) As IEnumerable
        Dim result As New List(Of Object)
        ' Items are copied by reference into a new List(Of Object); the items themselves are not
        ' cloned.
        For Each item As Object In enumerator
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Creates a copy of the items in a collection.
    ''' </summary>
    ''' <param name="enumerator">The collection to copy.</param>
    ''' <returns>A list with the same items.</returns>
    Public Function CloneCollection6(enumerator As Object) As IEnumerable
        ' A value that is not IEnumerable makes DirectCast throw InvalidCastException.
        Return CloneCollection6(DirectCast(enumerator, IEnumerable))
    End Function
#End Region

#Region "Compare"
    ''' <summary>
    ''' Compares two values. 
    ''' </summary>
    Private Function Compare6(value1 As Object, value2 As Object) As Integer
        ' Empty compares as "" against a string and as 0 against a number, and sorts before
        ' every other value. This is checked before the type tests, so Empty against an object
        ' or array raises no type mismatch.
        If IsEmpty6(value1) Then
            If IsEmpty6(value2) Then Return 0
            Dim other As Object = GetVB6VariantValue(value2)
            If TypeOf other Is String Then Return Compare6("", other)
            If IsNumeric6(other) Then Return Compare6(0, other)
            Return -1
        End If
        If IsEmpty6(value2) Then Return -Compare6(value2, value1)
        If IsObject6(value1) OrElse IsObject6(value2) Then
            VB6Errors.TypeMismatch(Nothing)
        ElseIf IsArray6(value1) OrElse IsArray6(value2) Then
            VB6Errors.TypeMismatch(Nothing)
        ElseIf TypeOf value1 Is String AndAlso TypeOf value2 Is String Then
            ' Two strings compare as text in the current culture, so "10" sorts before "9". A
            ' string against a number takes the numeric branch, where "10" against 9 compares 10.0
            ' with 9.0 and gives 1.
            Return value1.ToString().CompareTo(value2.ToString())
        ElseIf IsNumeric6(value1) OrElse IsNumeric6(value2) Then
            Try
                ' A string that does not parse as a number makes Double.Parse throw, which is
                ' reported as a type mismatch.
                Return GetNumericValue(value1).CompareTo(GetNumericValue(value2))
            Catch ex As System.Exception
                ' E.g. for non-numeric strings
                VB6Errors.TypeMismatch(Nothing)
                Return 0
            End Try
        ElseIf TypeOf value1 Is DateTime OrElse TypeOf value2 Is DateTime Then
            Try
                ' If either side is a Date, both go through CDate6; a value that cannot become a
                ' date is reported as a type mismatch.
                Return CDate6(value1).CompareTo(CDate6(value2))
            Catch ex As System.Exception
                VB6Errors.TypeMismatch(Nothing)
                Return 0
            End Try
        Else
            ' Remaining combinations compare their ToString texts.
            Return value1.ToString().CompareTo(value2.ToString())
        End If
        ' Reached only after one of the two type-mismatch branches above; every other branch
        ' returns.
        Return 0
    End Function

    Private Function GetNumericValue(value As Object) As Double
        value = GetVB6VariantValue(value)
        If TypeOf value Is String Then
            ' Strings are parsed with NumberStyles.Number in the current culture. Signs, group
            ' separators and the local decimal separator are accepted; currency symbols are not.
            ' Under en-US, "1,234.5" gives 1234.5.
            Return Double.Parse(value.ToString(), NumberStyles.Number, CultureInfo.CurrentCulture)
        Else
            Return CDbl(value)
        End If
    End Function
#End Region

#Region "Concat"
    ''' <summary>
    ''' Concatenates two or more values (as strings). 
    ''' </summary>
    ''' <param name="args">The values to add (as strings).</param>
    ''' <remarks>VB6 ignores Null and Empty values.</remarks>
    Public Function Concat6(ParamArray args() As Object) As Object
        ' args(0) is taken unchanged, so at least one argument is required. If every later
        ' argument is Null or Empty, the result keeps the first argument's value and type:
        ' Concat6(Null) is Null and Concat6(5) is the Integer 5.
        Dim result As Object = args(0)
        For i As Integer = 1 To UBound(args)
            ' Null and Empty arguments after the first are skipped without touching the result, so
            ' Concat6(Null, "a", Empty, "b") gives "ab".
            If Not IsNull6(args(i)) And Not IsEmpty6(args(i)) Then
                ' If LHS is Null or Empty, it uses "" instead
                If IsNull6(result) Or IsEmpty6(result) Then result = ""
                result = CStr(result) & CStr(args(i))
            End If
        Next
        Return result
    End Function
#End Region

#Region "Date"
    ''' <summary>
    ''' Converts a date to Double type.
    ''' </summary>
    ''' <param name="value">The date to convert.</param>
    ''' <returns>The date as a double.</returns>
    ''' <remarks>Simulates the VB6 behaviour.</remarks>
    Public Function DateToDouble6(value As Date) As Double
        ' OLE Automation date: days since EmptyDate6, with the time as a fraction. 31 Dec 1899
        ' 12:00 gives 1.5. 29 Dec 1899 06:00 gives -1.25, the fraction counting forward from the
        ' negative day.
        Return value.ToOADate()
    End Function

    ''' <summary>
    ''' Converts a date to Double type.
    ''' </summary>
    ''' <param name="value">The date to convert.</param>
    ''' <returns>The date as a Double.</returns>
    ''' <remarks>Simulates the VB6 behaviour.</remarks>
    Public Function DateToDouble6(value As Object) As Double
        ' CDate reads strings in the current culture. Nothing becomes Date.MinValue, which
        ' ToOADate maps to 0.0, the same value as EmptyDate6.
        Return DateToDouble6(CDate(value))
    End Function

    ''' <summary>
    ''' Converts a Double value to a date.
    ''' </summary>
    ''' <param name="value">The value to convert</param>
    ''' <returns>The converted date.</returns>
    ''' <remarks>Simulates the VB6 behaviour.</remarks>
    Public Function DoubleToDate6(value As Double) As Date
        ' Values outside the OLE Automation date range throw ArgumentException; 0.0 gives
        ' EmptyDate6.
        Return Date.FromOADate(value)
    End Function

    ''' <summary>
    ''' Converts the specified value to an date.
    ''' </summary>
    ''' <param name="value">The value to convert</param>
    ''' <returns>The value as date</returns>
    ''' <remarks>Simulates the VB6 behaviour.</remarks>
    Public Function DoubleToDate6(value As Object) As Date
        ' Nothing converts to 0.0 and so gives EmptyDate6.
        Return DoubleToDate6(CDbl(value))
    End Function
#End Region

#Region "Div"
    ''' <summary>
    ''' Divides two values.
    ''' </summary>
    ''' <param name="num1">The dividend.</param>
    ''' <param name="num2">The divisor.</param>
    ''' <returns>The result of the division.</returns>
    ''' <remarks>Division by 0 throws an error (VB6 behaviour) - use a standard division instead.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Function Div6(num1 As Double, num2 As Double) As Double
        ' Without these checks Double division returns NaN for 0/0 and Infinity for x/0. Instead,
        ' error 6 is raised for 0/0 and error 11 for any other division by zero.
        If (num2 = 0.0) Then
            If num1 = 0 Then
                ' Special case for 0/0 = Overflow
                Err.Raise(6)
            Else
                ' Division by zero
                Err.Raise(11)
            End If
        End If

        Return num1 / num2
    End Function


    ''' <summary>
    ''' Divides two values.
    ''' </summary>
    ''' <param name="num1">The dividend.</param>
    ''' <param name="num2">The divisor.</param>
    ''' <returns>The result of the division.</returns>
    ''' <remarks>Division by 0 throws an error (VB6 behaviour) - use a standard division instead.</remarks>
    Public Function Div6(num1 As Object, num2 As Object) As Double
        Try
            ' A value CDbl cannot convert is reported as a type mismatch; Nothing converts to 0.
            Return Div6(CDbl(num1), CDbl(num2))
        Catch ex As InvalidCastException
            VB6Errors.TypeMismatch(Nothing)
            Return 0
        End Try
    End Function
#End Region

#Region "Higher Comparison Methods"
    ''' <summary>
    ''' Compares two values for equality - simulates both VB6 and .NET comparison behavior.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The first value.</param>
    ''' <param name="value2">The second comparand.</param>
    ''' <returns>True if the values are equal, Null if at least one value is Null, False otherwise.</returns>
    Public Function Equal6(value1 As Object, value2 As Object) As Object
        ' Null on either side returns DefaultNullValue6 (False unless changed) instead of
        ' comparing. As a result, Equal6 and NotEqual6 can both return False for the same pair.
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        ' Objects skip Compare6, which raises a type mismatch for them, and use the late-bound =
        ' instead.
        If IsObject6(value1) OrElse IsObject6(value2) Then Return value1 = value2
        Return Compare6(value1, value2) = 0
    End Function

    ''' <summary>
    ''' Compares two values for inequality based on low-level comparison rules.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The LHS value.</param>
    ''' <param name="value2">The RHS value.</param>
    ''' <returns>The result of the comparison (True if LHS and RHS are different, Null if a value is Null, false otherwise)</returns>
    Public Function NotEqual6(value1 As Object, value2 As Object) As Object
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        If IsObject6(value1) OrElse IsObject6(value2) Then Return value1 <> value2
        Return Compare6(value1, value2) <> 0
    End Function

    ''' <summary>
    ''' Compares that the RHS value is less than the LHS value based on low-level comparison rules.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The LHS value.</param>
    ''' <param name="value2">The RHS value.</param>
    ''' <returns>The result of the comparison (True if RHS is less than LHS, Null if a value is Null, false otherwise)</returns>
    Public Function LessThan6(value1 As Object, value2 As Object) As Object
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        ' True when value1 sorts before value2 under Compare6. Unlike in Equal6, objects are not
        ' special-cased and raise a type mismatch.
        Return Compare6(value1, value2) < 0
    End Function

    ''' <summary>
    ''' Compares that the RHS value is less than or equal to the LHS value based on low-level comparison rules.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The LHS value.</param>
    ''' <param name="value2">The RHS value.</param>
    ''' <returns>The result of the comparison (True if RHS is less than or equal to LHS, Null if a value is Null, false otherwise)</returns>
    Public Function LessEqual6(value1 As Object, value2 As Object) As Object
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        Return Compare6(value1, value2) <= 0
    End Function

    ''' <summary>
    ''' Compares that the RHS value is greater than the LHS value based on low-level comparison rules.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The LHS value.</param>
    ''' <param name="value2">The RHS value.</param>
    ''' <returns>The result of the comparison (True if RHS is greater than LHS, Null if a value is Null, false otherwise)</returns>
    Public Function GreaterThan6(value1 As Object, value2 As Object) As Object
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        Return Compare6(value1, value2) > 0
    End Function

    ''' <summary>
    ''' Compares that the RHS value is greater than or equal to the LHS value based on low-level comparison rules.
    ''' If both are objects, it compares the referenced object.
    ''' If one is a value type, it compares the underlying value.
    ''' </summary>
    ''' <param name="value1">The LHS value.</param>
    ''' <param name="value2">The RHS value.</param>
    ''' <returns>The result of the comparison (True if RHS is greater than or equal to LHS, Null if a value is Null, false otherwise)</returns>
    Public Function GreaterEqual6(value1 As Object, value2 As Object) As Object
        If IsNull6(value1) OrElse IsNull6(value2) Then Return DefaultNullValue6
        Return Compare6(value1, value2) >= 0
    End Function
#End Region

#Region "String & ByteArray"
    ''' <summary>
    ''' Converts a Byte array into a String (2 bytes per character).
    ''' </summary>
    ''' <param name="bytes">The byte array to convert.</param>
    ''' <returns>A VB6 compatible string.</returns>
    Public Function ByteArrayToString6(bytes As Byte()) As String
        'Convert into string, not converting into Unicode, but handling it as
        'like a byte array of Unicode chars
        Dim sb As New StringBuilder()
        ' Pairs are read little-endian, so {&H34, &H12} gives ChrW(&H1234). An odd trailing byte
        ' becomes a character with high byte 0, so {&H41, 0, &H42} gives "AB".
        For index As Integer = 0 To bytes.Length - 1 Step 2
            Dim intValue As UInt16 = bytes(index)
            If index + 1 < bytes.Length Then
                intValue += CUShort(bytes(index + 1)) << 8
            End If
            sb.Append(ChrW(intValue))
        Next
        Return sb.ToString()
    End Function


    ''' <summary>
    ''' Converts a Byte array into a String (2 bytes per character).
    ''' </summary>
    ''' <param name="bytes">The byte array to convert.</param>
    ''' <returns>A VB6 compatible string.</returns>
    Public Function ByteArrayToString6(bytes As VB6Array(Of Byte)) As String
        Return ByteArrayToString6(bytes.Items)
    End Function


    ''' <summary>
    ''' Creates a VB Script "Byte array" (actually a string) based on the content of a byte array.
    ''' </summary>
    ''' <param name="value">The value to convert. Values of types other than Byte array are converted to string.</param>
    ''' <returns>A string</returns>
    Public Function ByteArrayToString6(value As Object) As String
        Dim bytes = TryCast(value, Byte())
        ' Only a plain Byte() is decoded; any other non-null value goes through ToString, and
        ' Nothing stays Nothing.
        If bytes IsNot Nothing Then Return ByteArrayToString6(bytes)
        If value Is Nothing Then Return Nothing
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Converts a String into a Byte array (2 bytes per character).
    ''' </summary>
    ''' <param name="text">The text to convert.</param>
    ''' <returns>The result array.</returns>
    Public Function StringToByteArray6(text As String) As Byte()
        ' Two bytes per character; an empty string gives a zero-length array (bounds 0 To -1).
        Dim bytes(0 To text.Length * 2 - 1) As Byte
        Dim byteIndex As Integer = 0
        For stringIndex As Integer = 0 To text.Length - 1
            ' Low byte first, so ChrW(&H1234) gives &H34, &H12. Copying code units directly keeps
            ' unpaired surrogates that Encoding.Unicode.GetBytes would replace.
            Dim intValue As Integer = AscW(text.Chars(stringIndex))
            bytes(byteIndex) = CType(intValue And 255, Byte)
            bytes(byteIndex + 1) = CType(intValue >> 8, Byte)
            byteIndex += 2
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' Converts a String into a Byte array (2 bytes per character). If text is a Byte array already, no conversion will be done.
    ''' </summary>
    ''' <param name="value">The value to convert. Values of types other than Byte array are converted to string.</param>
    ''' <returns>The result array.</returns>
    Public Function StringToByteArray6(value As Object) As Byte()
        Dim text = TryCast(value, Byte())
        ' A Byte() comes back as the same instance, so changes to the result also change the
        ' argument.
        If text IsNot Nothing Then Return text
        If value Is Nothing Then Return Nothing
        Return StringToByteArray6(value.ToString())
    End Function

#End Region

#Region "Encode InputB, LeftB, RightB, MidB, StrConv*"
    ''' <summary>
    ''' A Byte() is returned as the same instance, not copied. Anything else is unwrapped,
    ''' null-fixed and encoded as UTF-16LE, 2 bytes per character.
    ''' </summary>
    Private Function EncodeAsTextBytes(source As Object) As Byte()
        If TypeOf source Is Byte() Then
            Return DirectCast(source, Byte())
        Else
            source = GetVB6VariantValue(source)
            Dim sourceString As String = FixNullString(source)
            Return Encoding.Unicode.GetBytes(sourceString)
        End If
    End Function

    ''' <summary>
    ''' start is a 0-based byte offset and length a byte count. A start beyond the data gives an
    ''' empty result, and start + length beyond it keeps only the remaining bytes.
    ''' </summary>
    Private Function EncodeExtractSubstring(textBytes() As Byte, start As Integer, length As Integer, Optional returnByteArray As Boolean = False) As Object
        ' A negative start or length raises an invalid procedure call; EncodeMidB6 reaches this
        ' with a 1-based start of 0.
        If start < 0 OrElse length < 0 Then VB6Errors.InvalidProcedureCall(Nothing)
        Dim length2 As Integer = length
        If Not returnByteArray AndAlso length Mod 2 <> 0 Then
            ' Length param is a BYTE count, not a CHAR count
            ' If the output is returned as string (2 byte per char),
            ' the results must be in increments of 2
            length2 += 1
        End If

        If start > textBytes.Length Then
            length2 = 0
        ElseIf (start + length) > textBytes.Length Then
            length2 = textBytes.Length - start
            length = length2
        End If
        Dim bytes(0 To length2 - 1) As Byte
        ' When an odd length was rounded up, only length bytes are copied and the extra byte stays
        ' 0. LeftB of "ABC" with 3 copies 41 00 42 and returns 41 00 42 00, i.e. "AB".
        If length2 > 0 Then Array.Copy(textBytes, start, bytes, 0, length)
        If returnByteArray Then
            Return bytes
        Else
            Return Encoding.Unicode.GetString(bytes)
        End If
    End Function

    ''' <summary>
    ''' Simulates the VB6 InputB function
    ''' </summary>
    ''' <param name="number">The number of bytes to extract. If this value is odd, the result will be an even number of bytes (treats the data as a Unicode string)</param>
    ''' <param name="filenum">The file number.</param>
    ''' <param name="returnBytes">Pass True to return a byte array, or False to return a string.</param>
    ''' <returns>A String or a Byte array, depending on <paramref name="returnBytes"/>. </returns>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Function EncodeInputB6(number As Integer, filenum As Integer, Optional returnBytes As Boolean = False) As Object
        ' Whole characters are read, so an odd byte count is rounded up. For example, 5 reads 3
        ' characters (6 bytes). The extraction then returns 5 bytes for byte output, or 6 bytes
        ' with the last set to 0 for string output.
        Dim number2 As Integer = IIF(number Mod 2 = 0, number, number + 1)
        Dim data As String = InputString(filenum, CInt(number2 / 2))
        Dim bytes() As Byte = EncodeAsTextBytes(data)
        Return EncodeExtractSubstring(bytes, 0, number, returnBytes)
    End Function

    ''' <summary>
    ''' Simulates the VB6 LeftB/LeftB$ function.
    ''' </summary>
    ''' <param name="text">The input text.</param>
    ''' <param name="length">The length (byte counts; an odd value returns more output bytes).</param>
    ''' <param name="returnByteArray">Pass True to return a byte array, or False to return a string.</param>
    ''' <returns>A string or a byte array depending on returnByteArray.</returns>
    Public Function EncodeLeftB6(text As Object, length As Integer, Optional returnByteArray As Boolean = False) As Object
        Dim bytes() As Byte = EncodeAsTextBytes(text)
        Return EncodeExtractSubstring(bytes, 0, length, returnByteArray)
    End Function

    ''' <summary>
    ''' Simulates the VB6 MidB/MidB$ function.
    ''' </summary>
    ''' <param name="text">The input text.</param>
    ''' <param name="start">The 1-based start (byte counts; an odd value returns more output bytes)>.</param>
    ''' <param name="returnByteArray">Pass True to return a byte array, or False to return a string.</param>
    ''' <returns>A string or a byte array depending on returnByteArray.</returns>
    Public Function EncodeMidB6(text As Object, start As Integer, Optional returnByteArray As Boolean = False) As Object
        Return EncodeMidB6(text, start, Integer.MaxValue, returnByteArray)
    End Function

    ''' <summary>
    ''' Simulates the VB6 MidB/MidB$ function.
    ''' </summary>
    ''' <param name="text">The input text.</param>
    ''' <param name="start">The 1-based start (byte counts; an odd value returns more output bytes)>.</param>
    ''' <param name="length">The length (byte counts; an odd value returns more output bytes).</param>
    ''' <param name="returnByteArray">Pass True to return a byte array, or False to return a string.</param>
    ''' <returns>A string or a byte array depending on returnByteArray.</returns>
    Public Function EncodeMidB6(text As Object, start As Integer, length As Integer, Optional returnByteArray As Boolean = False) As Object

        Dim bytes() As Byte = EncodeAsTextBytes(text)
        If start > bytes.Length Then
            If Not returnByteArray Then Return ""
            Return New Byte() {}
        End If
        ' A length of Integer.MaxValue, as passed by the overload without length, means the rest
        ' of the data. With 10 bytes and start 3 this gives 8, i.e. offsets 2 to 9.
        If length = Integer.MaxValue Then length = bytes.Length - start + 1
        Return EncodeExtractSubstring(bytes, start - 1, length, returnByteArray)
    End Function

    ''' <summary>
    ''' Simulates the VB6 RightB/RightB$ function.
    ''' </summary>
    ''' <param name="text">The input text.</param>
    ''' <param name="length">The length (byte counts; an odd value returns more output bytes).</param>
    ''' <param name="returnByteArray">Pass True to return a byte array, or False to return a string.</param>
    ''' <returns>A string or a byte array depending on returnByteArray.</returns>
    Public Function EncodeRightB6(text As Object, length As Integer, Optional returnByteArray As Boolean = False) As Object
        Dim bytes() As Byte = EncodeAsTextBytes(text)
        ' The offset is the byte count minus length, clamped at 0. With 6 bytes, length 4 starts
        ' at offset 2; length 10 starts at 0 and is cut to the 6 available bytes.
        Return EncodeExtractSubstring(bytes, Math.Max(bytes.Length - length, 0), length, returnByteArray)
    End Function

    ''' <summary>
    ''' Simulates the VB6 StrConv function.
    ''' </summary>
    ''' <param name="value">The value to convert.</param>
    ''' <param name="convType">The conversion type.</param>
    ''' <param name="localeID">The locale ID passed to StrConv.</param>
    ''' <param name="returnByteArray">If True, the function returns a Byte array - otherwise, a String is returned.</param>
    ''' <returns>The VB6 compatible string (uses the system ANSI code page to exchange string data with the API functions and interfaces) or Byte array (if returnByteArray is True).</returns>
    Public Function EncodeStr6(value As Object, convType As VBA.VbStrConv, Optional localeID As Integer = 0, Optional returnByteArray As Boolean = False) As Object
        Dim bytes() As Byte = TryCast(value, Byte())
        If bytes Is Nothing Then
            ' From string to string
            If value Is Nothing Then value = ""
            value = VB6SpecialMethods.GetDefaultMember6(value)
            Dim sourceString As String = CStr(value)
            Dim sourceStringBytes() As Byte = Encoding.Unicode.GetBytes(sourceString)
            ' vbFromUnicode is tested first, so a value carrying both flags is handled as
            ' vbFromUnicode here and in the byte branch. Both paths recurse with the UTF-16 bytes
            ' so the byte branch does the conversion.
            If (convType And VBA.VbStrConv.vbFromUnicode) <> 0 Then
                ' From string to byte array
                Return EncodeStr6(sourceStringBytes, convType, localeID, returnByteArray)
            ElseIf (convType And VBA.VbStrConv.vbUnicode) <> 0 Then
                ' From string to byte array
                Return EncodeStr6(sourceStringBytes, convType, localeID, returnByteArray)
            Else
                ' Other conversions are done by StrConv
                Return StrConv(sourceString, CType(convType, Microsoft.VisualBasic.VbStrConv), localeID)
            End If
        Else
            ' Byte input without vbFromUnicode is read as text in the system ANSI code page
            ' (Encoding.Default) and widened to UTF-16. With vbFromUnicode it is read as UTF-16
            ' and narrowed to ANSI.
            If (convType And VBA.VbStrConv.vbFromUnicode) = 0 Then
                ' We need to massage the Unicode bytes into DBCS bytes. If the last byte is a 0 and
                ' the byte count is even, assume that the source string had an odd number of bytes
                ' and was padded by a 0 byte to prevent the last byte from being invalid when
                ' interpreted as Unicode.
                If bytes.Length > 0 AndAlso bytes(bytes.Length - 1) = 0 AndAlso bytes.Length Mod 2 = 0 Then
                    ' Walk the DBCS characters and look for the terminating 0 byte
                    Dim index As Integer = 0
                    While index < bytes.Length
                        If APIWrappers.IsDBCSLeadingByte(bytes(index)) Then
                            index += 2
                        Else
                            index += 1
                        End If
                        ' Trim only when the walk lands exactly on the last byte and it is 0. If a
                        ' lead byte carried the walk past it, that 0 is the trail byte of a
                        ' double-byte character and stays. For example, {&H41, &H42, &H43, 0}
                        ' trims to three bytes and converts to "ABC" rather than "ABC" followed by
                        ' a null character.
                        If index = bytes.Length - 1 AndAlso bytes(index) = 0 Then
                            ' This string was padded with a trailing null byte - remove it. 
                            ReDim Preserve bytes(0 To index - 1)
                        End If
                    End While
                End If

                ' Convert the DBCS representation in this Byte array into Unicode
                bytes = Encoding.Convert(Encoding.Default, Encoding.Unicode, bytes)
                ' With returnByteArray, the UTF-16 bytes are returned as they are and no other
                ' conversion flag is applied.
                If returnByteArray Then
                    Return bytes
                End If
            Else
                ' Convert the Unicode representation in this Byte array into DBCS
                ' (as in the ANSI VB6 version)
                bytes = Encoding.Convert(Encoding.Unicode, Encoding.Default, bytes)
                ' With returnByteArray, the ANSI bytes are returned without padding and no other
                ' conversion flag is applied.
                If returnByteArray Then
                    ' From Byte array to byte array (return pure output from this API)
                    Return bytes
                End If

                ' The following is undocumented VB6 behavior - from Byte array to string
                If bytes.Length Mod 2 <> 0 AndAlso bytes(bytes.Length - 1) <> 0 Then
                    ' An odd ANSI result is padded with one 0 byte so every byte lands in a UTF-16
                    ' code unit. "ABC" narrows to 41 42 43, becomes 41 42 43 00, and is packed
                    ' into the two characters U+4241 and U+0043.
                    ReDim Preserve bytes(0 To bytes.Length)
                End If
            End If
            ' Keep only bits 0-5 (drop vbUnicode and vbFromUnicode)
            convType = convType And CType(63, VBA.VbStrConv)
            ' Create a string by treating bytes as UniCode characters for subsequent processing
            Dim interimOutput As String = Encoding.Unicode.GetString(bytes)
            ' The And 63 above drops vbUnicode (64) and vbFromUnicode (128), which are already
            ' applied, so only the remaining flags reach StrConv.
            Return StrConv(interimOutput, CType(convType, Microsoft.VisualBasic.VbStrConv), localeID)
        End If
    End Function

#End Region

#Region "ConvertFormat, FromOleColor, ToOleColor"

    ''' <summary>
    ''' Converts an Ole color to System.Drawing.Color.
    ''' </summary>
    ''' <param name="value">The color to convert.</param>
    ''' <returns>A Color object for the specified value.</returns>
    Public Function FromOleColor6(value As Integer) As Color
        Return VB6Utils.FromOleColor(value)
    End Function

    ''' <summary>
    ''' Converts an Ole color to System.Drawing.Color.
    ''' </summary>
    ''' <param name="value">The color to convert.</param>
    ''' <returns>A Color object for the specified value.</returns>
    Public Function FromOleColor6(value As Long) As Color
        Return FromOleColor6(VB6Utils.LongToInt(value))
    End Function

    ''' <summary>
    ''' Converts the specified value to a system color. The value can be an integer or 2 short values.
    ''' </summary>
    ''' <param name="value">The ole color to convert.</param>
    ''' <returns>The converted color value..</returns>
    ''' <remarks>The conversion is reversed by ToOleColor6.</remarks>
    Public Function FromOleColor6(value As Object) As Color
        If TypeOf value Is Color Then
            Return DirectCast(value, Color)
        ElseIf (TypeOf value Is Short) OrElse (TypeOf value Is Integer) OrElse (Not value Is Nothing AndAlso value.GetType().IsEnum) Then
            Return FromOleColor6(CInt(value))
        ElseIf IsNumeric(value) Then
            Return FromOleColor6(CLng(value))
        Else
            Throw New ArgumentException("Invalid color value")
        End If
    End Function

    ''' <summary>
    ''' Converts a System.Drawing.Color to an Ole color.
    ''' </summary>
    ''' <param name="value">The color to convert.</param>
    ''' <returns>The Ole color value.</returns>
    Public Function ToOleColor6(value As Color) As Integer
        Return VB6Utils.ToOleColor(value)
    End Function

    ''' <summary>
    ''' Converts a color or a numeric value to an Ole color.
    ''' </summary>
    ''' <param name="value">The value to convert.</param>
    ''' <returns>The Ole color value.</returns>
    Public Function ToOleColor6(value As Object) As Integer
        If TypeOf value Is Color Then
            Return ToOleColor6(DirectCast(value, Color))
        ElseIf IsNumeric(value) Then
            ' Numbers pass through as they are; CInt throws OverflowException outside the Integer
            ' range.
            Return CInt(value)
        Else
            Throw New ArgumentException("Invalid color value")
        End If
    End Function

#End Region

#Region "DefaultNullValue6/Property"
    ''' <summary>
    ''' Helds the current global value used for NULL value (in comparisons/concatenations); should be False following the VB6 convention.
    ''' </summary>
    Private m_DefaultNullValue6 As Object = False
    ''' <summary>
    ''' Gets/sets the current global value used for NULL value (in comparisons/concatenations); should be False following the VB6 convention.
    ''' </summary>
    Public Property DefaultNullValue6 As Object
        Get
            Return m_DefaultNullValue6
        End Get
        Set(value As Object)
            ' This value is module-wide and shared by all threads, so a change affects every
            ' comparison function in the process.
            m_DefaultNullValue6 = value
        End Set
    End Property
#End Region

#Region "GetHandle6"

    Private GetHandleMethodInfo As MethodInfo

#End Region

#Region "FixNullValue6/String6"
    ''' <summary>
    ''' Fixes/standardizes NULL strings.
    ''' </summary>
    ''' <param name="value">The value to fix.</param>
    ''' <returns>A string.</returns>
    ''' <remarks>Simulates the VB6 behaviour.</remarks>
    Public Function FixNullString6(value As String) As String
        If value Is Nothing Then value = ""
        Return value
    End Function

    ''' <summary>
    ''' Fixes NULL strings and truncates the string at the first null character.
    ''' </summary>
    ''' <param name="value">The value to fix.</param>
    ''' <returns>A string.</returns>
    Public Function FixNullString0(value As String) As String
        If value Is Nothing Then Return ""
        ' Truncates at the first ChrW(0), so "abc" & ChrW(0) & "xyz" gives "abc".
        Dim index As Integer = value.IndexOf(ChrW(0))
        If index >= 0 Then value = value.Remove(index)
        Return value
    End Function

    ''' <summary>
    ''' Converts the specified value to a string and truncates it at the first null character.
    ''' Byte arrays are converted with ByteArrayToString6.
    ''' </summary>
    ''' <param name="value">The value to fix.</param>
    ''' <returns>A string.</returns>
    Public Function FixNullString0(value As Object) As String
        value = GetVB6VariantValue(value)
        Dim bytes As Byte() = TryCast(value, Byte())
        If bytes IsNot Nothing Then
            ' Byte arrays are decoded but not truncated at a null character.
            Return ByteArrayToString6(bytes)
        ElseIf value Is Nothing Then
            Return ""
        Else
            Return FixNullString0(value.ToString())
        End If
    End Function

    ''' <summary>
    ''' Replaces the NULL strings in an array with empty strings.
    ''' </summary>
    ''' <param name="array">The array to fix.</param>
    ''' <returns>The same array.</returns>
    Public Function FixNullStringArray6(array As String()) As String()
        ' The array is changed in place; the return value is the same instance.
        If array IsNot Nothing Then
            For i As Integer = 0 To array.Length - 1
                If array(i) Is Nothing Then array(i) = ""
            Next
        End If
        Return array
    End Function

    ''' <summary>
    ''' Fixes/standardizes NULL values: Nothing, Null and Empty become an empty string.
    ''' </summary>
    ''' <param name="value">The value to fix.</param>
    ''' <returns>The value or an empty string.</returns>
    Public Function FixNullValue6(value As Object) As Object
        ' Nothing, Null and Empty all become "". Any other value, including an empty string or 0,
        ' is returned unchanged.
        If value IsNot Nothing AndAlso Not IsNull6(value) AndAlso Not IsEmpty6(value) Then
            Return value
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' ThreadStatic: each thread has its own flag, starting as False.
    ''' </summary>
    <ThreadStatic()> Private m_IsMsgBoxActive As Boolean

    ''' <summary>
    ''' Gets/sets a boolean that tells whether a MsgBox function in VB6 Library is being called.
    ''' </summary>
    Public Property IsMsgBoxActive As Boolean
        Get
            Return m_IsMsgBoxActive
        End Get
        Set(value As Boolean)
            m_IsMsgBoxActive = value
        End Set
    End Property


#End Region

#Region "Weekday6"
    ''' <summary>
    ''' Simulates the VB6 Weekday method.
    ''' </summary>
    ''' <param name="dateValue">The date value</param>
    ''' <param name="firstDayOfWeek">The first day of the week (the default is 1, i.e., Sunday)</param>
    ''' <returns>A number (1-7), indicating the weekday of the specified date and first week day.</returns>
    Public Function Weekday6(dateValue As DateTime, Optional firstDayOfWeek As Integer = 1) As Short
        ' firstDayOfWeek follows FirstDayOfWeek: 0 uses the system setting, 1 is Sunday through 7
        ' Saturday. A Monday with firstDayOfWeek 2 gives 1.
        Return CShort(Weekday(dateValue, CType(firstDayOfWeek, Microsoft.VisualBasic.FirstDayOfWeek)))
    End Function
#End Region

#Region "ADODB DataTypeEnum"
    Public Const ADODB_DataTypeEnum_adDBFileTime As Short = &H87

#End Region

#Region "FromObjectPtr"

    ''' <summary>
    ''' Tracks the object references used in the application.
    ''' </summary>
    Dim ObjectRefs As New Dictionary(Of Integer, WeakReference)
    ''' <summary>
    ''' Tracks the objects added to ObjectRefs
    ''' </summary>
    Dim ObjectID As Integer = &H1000

    ''' <summary>
    ''' Returns the object that corresponds to a value returned by ObjectPtr6.
    ''' </summary>
    ''' <param name="ptr">The value returned by ObjectPtr6.</param>
    ''' <param name="throwIfNotFound">True to throw an exception if the object isn't found.</param>
    ''' <returns>The object, or Nothing if not found.</returns>
    Public Function ObjectFromPtr6(ptr As Integer, Optional throwIfNotFound As Boolean = True) As Object
        Dim weakRef As WeakReference = Nothing
        ' A handle whose object has been collected counts as not found.
        If ObjectRefs.TryGetValue(ptr, weakRef) AndAlso weakRef.Target IsNot Nothing Then
            Return weakRef.Target
        ElseIf throwIfNotFound Then
            Throw New ApplicationException("Object not found")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a unique integer value for the specified object (simulates VB6 ObjPtr).
    ''' </summary>
    ''' <param name="obj">The object.</param>
    ''' <param name="forceGC">True to run a garbage collection and remove the references to collected objects.</param>
    ''' <returns>The integer value associated with the object.</returns>
    Public Function ObjectPtr6(obj As Object, Optional forceGC As Boolean = False) As Integer
        ' Entries of collected objects are removed only here; otherwise ObjectRefs gains one entry
        ' per distinct object and never shrinks.
        If forceGC Then
            GC.Collect()
            Dim deadKeys As New List(Of Integer)
            For Each kvp As KeyValuePair(Of Integer, WeakReference) In ObjectRefs
                If kvp.Value.Target Is Nothing Then deadKeys.Add(kvp.Key)
            Next
            For Each key As Integer In deadKeys
                ObjectRefs.Remove(key)
            Next
            ' With no live entries the counter restarts, so handles of collected objects can be
            ' issued again to new objects.
            If ObjectRefs.Count = 0 Then ObjectID = &H1000
        End If
        ' Linear search by reference identity, so a live object keeps the same handle while its
        ' entry remains.
        For Each kvp As KeyValuePair(Of Integer, WeakReference) In ObjectRefs
            If kvp.Value.Target Is obj Then
                Return kvp.Key
            End If
        Next
        ' Handles start at &H1008 and grow by 8: the first object gets &H1008, the second &H1010.
        ObjectID += 8
        ObjectRefs.Add(ObjectID, New WeakReference(obj))
        Return ObjectID
    End Function

#End Region

#Region "IsRecursiveMethodCall6, IsRunningVB6"
    ''' <summary>
    ''' Returns TRUE if current method is invoked recursively. Performance may be slow.
    ''' </summary>
    Public Function IsRecursiveMethodCall6() As Boolean
        ' Get the previous stack frame; if it contains the same method then
        ' it means that the current call is recursive
        Dim stack As New StackTrace()
        ' Frame 0 is this function and frame 1 its caller. The caller counts as recursive if its
        ' method appears in any deeper frame, so recursion through other methods also returns
        ' True.
        Dim currentMethod As MethodBase = stack.GetFrame(1).GetMethod()
        For index As Integer = 2 To stack.FrameCount - 1
            If currentMethod.Equals(stack.GetFrame(index).GetMethod()) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns TRUE if the assembly is running on a VB6 environment. Always returns FALSE.
    ''' </summary>
    Public Function IsRunningVB6() As Boolean
        Return False
    End Function
#End Region

#Region "InitializeArray6"
    ''' <summary>
    ''' Initializes an empty 1-dimension array to a given upper bound.
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array() As T, ubound As Integer)
        ' The caller's variable is replaced with a new array from CreateArray6, and the old
        ' contents are not kept.
        array = CreateArray6(Of T)(0, ubound)
    End Sub

    ''' <summary>
    ''' Initializes an empty 2-dimension array to a given upper bounds.
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array(,) As T, ubound As Integer, ubound2 As Integer)
        array = CreateArray6(Of T)(0, ubound, 0, ubound2)
    End Sub

    ''' <summary>
    ''' Initializes an empty 3-dimension array to a given upper bounds.
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array(,,) As T, ubound As Integer, ubound2 As Integer, ubound3 As Integer)
        array = CreateArray6(Of T)(0, ubound, 0, ubound2, 0, ubound3)
    End Sub

    ''' <summary>
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array() As T)
        ' The existing array supplies its own bounds, so it must not be Nothing.
        InitializeArray6(Of T)(array, array.GetUpperBound(0))
    End Sub

    ''' <summary>
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array(,) As T)
        InitializeArray6(Of T)(array, array.GetUpperBound(0), array.GetUpperBound(1))
    End Sub

    ''' <summary>
    ''' Restores the array to empty (eq. growing dimension to lower value).
    ''' </summary>
    Public Sub InitializeArray6(Of T As New)(ByRef array(,,) As T)
        InitializeArray6(Of T)(array, array.GetUpperBound(0), array.GetUpperBound(1), array.GetUpperBound(2))
    End Sub
#End Region
End Module
