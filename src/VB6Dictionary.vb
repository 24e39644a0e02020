''' <summary>
''' Provides a VB6 compatible Dictionary object similar to <see cref="Dictionary(Of Object, Object)"/>.
''' </summary>
<VB6Object("Scripting.Dictionary", DefaultMember:="Item")>
Public Class VB6Dictionary
    Implements IEnumerable
    ''' <summary>
    ''' Numeric keys compare by value, so 1 and 1.0 are the same key, but a numeric key never
    ''' equals a non-numeric one, so "1" and 1 are different keys.
    ''' </summary>
    Private Class DictionaryComparer
        Implements IEqualityComparer(Of Object), IEqualityComparer

        Public CaseInsensitive As Boolean

        Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals, IEqualityComparer.Equals

            If KeyIsNumeric(x) Then
                If Not KeyIsNumeric(y) Then Return False
                ' Boolean counts as numeric and CDbl(True) is -1, so True and -1 are the same
                ' key. Long and Decimal keys that differ only beyond Double precision also
                ' collide.
                Equals = CDbl(x) = CDbl(y)
            Else
                If KeyIsNumeric(y) Then Return False
                If TypeOf x Is String AndAlso TypeOf y Is String Then
                    ' TextCompare makes this comparison case-insensitive. GetHashCode must put
                    ' any two keys that compare equal here into the same bucket.
                    Equals = String.Compare(x.ToString, y.ToString, CaseInsensitive) = 0
                Else
                    ' The shared NothingKey sentinel matches only itself here.
                    Equals = Object.Equals(x, y)
                End If
            End If

        End Function

        Public Overloads Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode, IEqualityComparer.GetHashCode
            If KeyIsNumeric(obj) Then
                ' Hashing the Double gives numerically equal keys of different types the same
                ' hash, e.g. Integer 2 and Double 2.0.
                GetHashCode = CDbl(obj).GetHashCode
            ElseIf TypeOf obj Is String AndAlso CaseInsensitive Then
                ' Lower-casing gives "ABC" and "abc" the same hash, matching the
                ' case-insensitive Equals.
                GetHashCode = obj.ToString.ToLower.GetHashCode
            Else
                GetHashCode = obj.ToString.GetHashCode
            End If
        End Function

        Private Function KeyIsNumeric(key As Object) As Boolean
            Return TypeOf key Is Short OrElse TypeOf key Is Integer OrElse TypeOf key Is Long OrElse
                   TypeOf key Is Byte OrElse TypeOf key Is Boolean OrElse
                   TypeOf key Is Single OrElse TypeOf key Is Double OrElse TypeOf key Is Decimal
        End Function
    End Class

    ''' <summary>
    ''' Keys, Items and For Each give the entries in the order they were added.
    ''' </summary>
    Private Dictionary As Specialized.OrderedDictionary
    Private Comparer As DictionaryComparer
    ''' <summary>
    ''' Dictionary(Of Object, Object) rejects a Nothing key, so Nothing is stored as this
    ''' sentinel and turned back into Nothing by Keys.
    ''' </summary>
    Private Shared NothingKey As New Object
    Private m_CompareMode As Scripting.CompareMethod = Scripting.CompareMethod.BinaryCompare

    Public Property CompareMode As Scripting.CompareMethod
        Get
            Return m_CompareMode
        End Get
        Set

            ' Stored keys were hashed under the old mode, so changing the mode with entries
            ' present is reported as an invalid procedure call.
            If Count > 0 Then VB6Errors.InvalidProcedureCall(Nothing)

            m_CompareMode = Value
            ' Any mode other than BinaryCompare, such as TextCompare, makes keys
            ' case-insensitive.
            Comparer.CaseInsensitive = Value <> Scripting.CompareMethod.BinaryCompare

        End Set
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return Dictionary.Count
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets an item by key. Note that if the key you specify does not exist, it is added with an Empty item.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Default Public Property Item(key As Object) As Object
        Get
            key = GetKeyValue(key)
            ' A read of a missing key inserts it with Empty, so reads can raise Count. Use Exists
            ' to test without that side effect.
            If Exists(key) = False Then Add(key, Nothing)
            Return Dictionary.Item(key)
        End Get
        Set(value As Object)
            key = GetKeyValue(key)
            ' Only a new key goes through Add. Replacing the value of an existing key stores
            ' it as given, with no array clone or variant conversion.
            If Exists(key) = True Then Dictionary.Item(key) = value Else Add(key, value)
        End Set
    End Property
    ''' <summary>
    ''' Changes one key in the dictionary by another key (erasing the old key), while keeping the same value.
    ''' </summary>
    ''' <param name="oldKey">The old key which we are going to replace.</param>
    ''' <value>The new key.</value>
    Public WriteOnly Property Key(oldKey As Object) As Object
        Set(value As Object)
            oldKey = GetKeyValue(oldKey)
            If Exists(oldKey) = False Then Err.Raise(32811)
            Dim item = Me.Item(oldKey)
            ' The value was read through Item, which does not insert here because the key
            ' exists, and is moved to the new key without being copied again. A new key that is
            ' already taken raises 457 and keeps the entry.
            value = GetKeyValue(value)
            If Exists(value) Then Err.Raise(457)
            Dictionary.Remove(oldKey)
            Dictionary.Add(value, item)
        End Set
    End Property

    Public Sub New()
        Comparer = New DictionaryComparer
        Dictionary = New Specialized.OrderedDictionary(Comparer)
    End Sub

    Public Sub Add(key As Object, value As Object)

        key = GetKeyValue(key)

        If Dictionary.Contains(key) Then
            ' Error 457 is raised for a duplicate key, so the entry is never added.
            Err.Raise(457)
        End If
        If TypeOf value Is VB6Variant Then
            value = New VB6Variant(value)
        ElseIf TypeOf value Is Array Then
            value = DirectCast(value, ICloneable).Clone
        Else
            value = VB6VariantMethods.GetVB6VariantValue(value)
        End If
        Dictionary.Add(key, value)

    End Sub
    Public Function Exists(key As Object) As Boolean

        key = GetKeyValue(key)
        Return Dictionary.Contains(key)

    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' For Each runs over a snapshot of the keys, not the values, so removing entries
        ' inside the loop is allowed.
        Return Keys().GetEnumerator()
    End Function
    Private Function GetKeyValue(key As Object) As Object
        If key Is Nothing Then
            Return NothingKey
        Else
            Return VB6VariantMethods.GetVB6VariantValue(key)
        End If

    End Function
    Public Function Items() As Object()

        ' When the dictionary is empty this is arr(-1), which gives a zero-length array.
        Dim arr(Count - 1) As Object
        Dictionary.Values.CopyTo(arr, 0)
        Return arr

    End Function
    Public Function Keys() As Object()

        Dim arr(Count - 1) As Object
        Dictionary.Keys.CopyTo(arr, 0)

        ' Keys are unique, so at most one sentinel can be present.
        Dim index = Array.IndexOf(arr, NothingKey)

        If index >= 0 Then arr(index) = Nothing

        Return arr

    End Function
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Dictionary
        Return VB6Variant.ConvertToType(Of VB6Dictionary)(var)
    End Operator
    Public Shared Widening Operator CType(ByVal obj As VB6Dictionary) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6Dictionary)(obj)
    End Operator
    Public Sub Remove(key As Object)
        key = GetKeyValue(key)
        If Dictionary.Contains(key) = False Then
            ' Error 32811 is raised for a missing key, so the entry is never removed.
            Err.Raise(32811, , "Method 'Remove' of object 'IDictionary' failed.")
        End If
        Dictionary.Remove(key)
    End Sub
    Public Sub RemoveAll()
        Dictionary.Clear()
    End Sub

End Class
