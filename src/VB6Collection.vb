''' <summary>
''' Keeps a 1-based list of values reached by position or by string key, with values and keys in
''' parallel lists and each key's position cached in a dictionary. Inserting or removing in the
''' middle shifts later positions, so those calls lower FirstInvalidIndex to the first position
''' whose cached entry may be stale instead of rewriting the cache. IndexFromKey rebuilds the cache
''' from that point on the next lookup that lands there, and Object or variant arguments are reduced
''' to a key or a position before the typed overloads run.
''' </summary>
Public Class VB6Collection(Of T)
    Implements IEnumerable

    Private Values As New List(Of T)
    ''' <summary>
    ''' Key of the item at the same list index in Values, or Nothing when the item was added without
    ''' one.
    ''' </summary>
    Private Keys As New List(Of String)
    ''' <summary>
    ''' Maps each current key to its position; entries at or above FirstInvalidIndex may be out of
    ''' date.
    ''' </summary>
    Private Indices As New StringDictionary(Of Integer)
    ''' <summary>
    ''' Lowest position whose cached entry may be stale; Integer.MaxValue means no entry is stale.
    ''' </summary>
    Private FirstInvalidIndex As Integer = Integer.MaxValue

    ' Public properties.
    Public ReadOnly Property Count() As Integer
        Get
            Return Values.Count
        End Get
    End Property

    Default Public Property Item(ByVal key As Object) As T
        Get
            key = VB6SpecialMethods.GetDefaultMember6(key)
            ' Nothing and strings are looked up as keys, and anything else goes through CInt,
            ' which rounds half to even, so 2.5 reads position 2 and 3.5 reads position 4.
            If key IsNot Nothing AndAlso Not TypeOf key Is String Then
                Return Item(CInt(key))
            Else
                Return Item(Functions.FixNullString(key))
            End If
        End Get
        Set(ByVal value As T)
            key = VB6SpecialMethods.GetDefaultMember6(key)
            If key Is Nothing OrElse TypeOf key Is String Then
                Item(Functions.FixNullString(key)) = value
            Else
                Item(CInt(key)) = value
            End If
        End Set
    End Property

    Default Public Property Item(ByVal index As Short) As T
        Get
            Return Item(CInt(index))
        End Get
        Set(ByVal value As T)
            Item(CInt(index)) = value
        End Set
    End Property

    Default Public Property Item(ByVal index As Integer) As T
        Get
            ValidateIndex(index)
            Return Values(index - 1)
        End Get
        Set(ByVal value As T)
            ValidateIndex(index)
            Values(index - 1) = value
        End Set
    End Property

    Default Public Property Item(ByVal key As String) As T
        Get
            ' IndexFromKey reports an unknown key through VB6Errors.InvalidProcedureCall and
            ' refreshes stale cache entries when the key's cached position is among them.
            Return Values(IndexFromKey(key) - 1)
        End Get
        Set(ByVal value As T)
            Values(IndexFromKey(key) - 1) = value
        End Set
    End Property

    Default Public Property Item(ByVal key As VB6Variant) As T
        Get
            Return Item(VB6VariantMethods.GetVB6VariantValue(key))
        End Get
        Set(ByVal value As T)
            Item(VB6VariantMethods.GetVB6VariantValue(key)) = value
        End Set
    End Property

    ' Public methods.

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function _NewEnum() As IEnumerator
        Return GetEnumerator()
    End Function

    Public Sub Add(ByVal value As T, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
        ' simulate copy by value
        If GetType(T).Equals(GetType(Object)) Then
            value = CType(VB6VariantMethods.GetVB6VariantValue(value), T)
        ElseIf GetType(T).Equals(GetType(VB6Variant)) Then
            value = CType(CObj(New VB6Variant(value)), T)
        ElseIf TypeOf value Is Array Then
            ' Array.Clone copies the array shallowly, so later writes to the caller's array
            ' elements are not seen here, while objects those elements point to are still shared.
            value = CType(DirectCast(value, ICloneable).Clone(), T)
        End If

        ' parse before and after
        before = VB6SpecialMethods.GetDefaultMember6(before)
        after = VB6SpecialMethods.GetDefaultMember6(after)
        Dim index As Integer
        If before Is Nothing Then
            ' With three items and after = 2, index is 3, so the new item takes position 3 and the
            ' old third item moves to 4.
            index = If(after Is Nothing, Values.Count + 1, IndexFromArgument(after) + 1)
        Else
            ' Giving both before and after is reported as an invalid procedure call.
            If after IsNot Nothing Then VB6Errors.InvalidProcedureCall(Nothing)
            ' With before = k the new item takes position k and the old item k moves up one.
            index = IndexFromArgument(before)
        End If

        ' convert default key to Nothing
        If key IsNot Nothing Then
            ' The key enters the cache before either list changes, so a duplicate key raises error
            ' 457 with the collection unchanged. Any other exception in this block, including one
            ' from FixNullString0, is also reported as 457.
            Try
                key = VB6Support.FixNullString0(key)
                Indices.Add(key, index)
            Catch ex As Exception
                Err.Raise(457, Description:="The key is already associated with an element of this collection")
            End Try
        End If

        ' Inserting inside 1 to Count shifts every later item up one, so the stale mark drops to
        ' index; appending at Count + 1 shifts nothing.
        If index <= Values.Count Then
            Values.Insert(index - 1, value)
            Keys.Insert(index - 1, key)
            If FirstInvalidIndex > index Then FirstInvalidIndex = index
        Else
            Values.Add(value)
            Keys.Add(key)
        End If
    End Sub

    Public Sub AddRange(ByVal ParamArray values() As T)
        For Each value In values
            Add(value)
        Next
    End Sub

    Public Sub AddRange(ByVal values As System.Collections.Generic.IEnumerable(Of T), Optional ByVal keys As System.Collections.Generic.IEnumerable(Of String) = Nothing)
        'When keys are specified, the process stops at the shortest array
        Dim v As IEnumerator(Of T) = Nothing
        ' Values and keys are paired in order until either runs out, so three values with two keys
        ' add two items; Exit Sub still disposes both enumerators.
        If keys IsNot Nothing Then
            Using k As IEnumerator(Of String) = keys.GetEnumerator(), vk As IEnumerator(Of T) = values.GetEnumerator()
                While vk.MoveNext
                    If k.MoveNext Then
                        Me.Add(vk.Current, k.Current)
                    Else
                        Exit Sub
                    End If
                End While
            End Using
            Exit Sub
        End If

        Try
            v = values.GetEnumerator()
            While v.MoveNext
                Add(v.Current)
            End While
        Finally
            If v IsNot Nothing Then v.Dispose()
        End Try
    End Sub

    Public Sub Clear()
        Values.Clear()
        Keys.Clear()
        Indices.Clear()
        FirstInvalidIndex = Integer.MaxValue
    End Sub

    Public Function Contains(ByVal key As String) As Boolean
        Return Indices.ContainsKey(key)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates a copy, so adding or removing items inside a For Each neither throws nor
        ' changes the running loop.
        Dim arr() As T = Values.ToArray()
        Return arr.GetEnumerator
    End Function

    ' Return the New index of the value identified by the argument.
    Private Function IndexFromArgument(ByVal arg As Object) As Integer
        ' Strings locate by key and Short or Integer by position. Anything else is converted
        ' to Double and floored, so 2.7 gives 2. A value that will not convert, or a position
        ' outside 1 to Count, goes to InvalidProcedureCall before Add changes anything.
        Dim index As Integer
        If TypeOf arg Is String Then
            Return IndexFromKey(arg.ToString())
        ElseIf TypeOf arg Is Short Or TypeOf arg Is Integer Then
            index = CInt(arg)
        Else
            Try
                index = CInt(Math.Floor(CDbl(arg)))
            Catch ex As Exception
                VB6Errors.InvalidProcedureCall(Nothing)
                Return 0
            End Try
        End If
        If index < 1 OrElse index > Values.Count Then VB6Errors.InvalidProcedureCall(Nothing)
        Return index
    End Function

    Private Function IndexFromKey(ByVal key As String) As Integer
        ' Locate the index of the value with the indicated key.
        key = VB6Support.FixNullString0(key)
        Dim index As Integer = 0
        ' An unknown key leaves index at 0, which is below any mark, so no rebuild follows.
        If Indices.TryGetValue(key, index) = False Then
            VB6Errors.InvalidProcedureCall(Nothing)
        End If

        ' Test whether all the indices up to the Values.Count have been
        ' calculated. Preferring the lazy evaluation approach here, so the
        ' indices and hashtable are built only when and if needed.
        If index >= FirstInvalidIndex Then
            ' Update the hashtable and locate the index for the indicated key.
            For i = FirstInvalidIndex To Keys.Count
                ' Rewrites the cached position of each key from FirstInvalidIndex to the end, so
                ' no stale position is left behind. Keyless slots are skipped.
                Dim cachedKey As String = Keys(i - 1)
                If cachedKey Is Nothing Then Continue For
                ' Example: keys a, b, c sit at 1 to 3, then x is inserted before 2, leaving a = 1,
                ' x = 2, b = 2, c = 3 with the mark at 2. Looking up c then writes x = 2, b = 3, c
                ' = 4 and returns 4.
                Indices(cachedKey) = i
                If String.Equals(key, cachedKey, StringComparison.InvariantCultureIgnoreCase) Then index = i
            Next
            FirstInvalidIndex = Integer.MaxValue
        End If

        Return index
    End Function

    'Required in every sub-class
    Public Shared Widening Operator CType(var As VB6Variant) As VB6Collection(Of T)
        Return VB6Variant.ConvertToType(Of VB6Collection(Of T))(var)
    End Operator


    'Required in every sub-class
    Public Shared Widening Operator CType(obj As VB6Collection(Of T)) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6Collection(Of T))(obj)
    End Operator

    Public Sub Remove(ByVal index As Short)
        Remove(CInt(index))
    End Sub

    Public Sub Remove(ByVal index As Integer)
        ValidateIndex(index)
        Dim key As String = Keys(index - 1)
        ' The key leaves the cache and the item leaves both lists at the same list index, keeping
        ' Values and Keys parallel.
        If key IsNot Nothing Then Indices.Remove(key)
        Values.RemoveAt(index - 1)
        Keys.RemoveAt(index - 1)

        ' With three items and no mark, removing 3 resets the mark, while removing 2 moves the old
        ' third item to 2 and sets the mark to 2.
        If index > Values.Count AndAlso FirstInvalidIndex > Values.Count Then
            ' If we removed the last item and no earlier index is pending, the FirstInvalidIndex property can be reset to its original value.
            FirstInvalidIndex = Integer.MaxValue
        ElseIf FirstInvalidIndex > index Then
            FirstInvalidIndex = index
        End If
    End Sub

    Public Sub Remove(ByVal key As String)
        Remove(IndexFromKey(key))
    End Sub

    Public Sub Remove(ByVal key As Object)
        key = VB6SpecialMethods.GetDefaultMember6(key)
        If key Is Nothing OrElse TypeOf key Is String Then
            Remove(Functions.FixNullString(key))
        Else
            Remove(CInt(key))
        End If
    End Sub

    Public Sub Remove(ByVal key As VB6Variant)
        Remove(VB6VariantMethods.GetVB6VariantValue(key))
    End Sub

    Public Sub RemoveRange(ByVal ParamArray keys() As String)
        ' Each key is removed in turn, so earlier keys are already gone when a later unknown key
        ' is reported.
        For Each key In keys
            Remove(key)
        Next
    End Sub

    Public Sub RemoveRange(ByVal keys As System.Collections.Generic.IEnumerable(Of String))
        Dim s As IEnumerator(Of String) = Nothing
        Try
            s = keys.GetEnumerator
            While s.MoveNext
                Remove(s.Current)
            End While
        Finally
            If s IsNot Nothing Then s.Dispose()
        End Try
    End Sub

    Public Sub RemoveRange(ByVal ParamArray indices() As Integer)
        'Remove by reverse order to preserve original indices
        Array.Sort(indices)
        Array.Reverse(indices)
        For Each index In indices
            Remove(CShort(index))
        Next
    End Sub

    Public Sub RemoveRange(ByVal indices As System.Collections.Generic.IEnumerable(Of Short))
        'Remove by reverse order to preserve original indices
        Dim i As IEnumerator(Of Short) = Nothing
        Dim i16List As New List(Of Short)
        i = indices.GetEnumerator
        While i.MoveNext
            i16List.Add(i.Current)
        End While
        i.Dispose()
        i16List.Sort()
        i16List.Reverse()
        For Each index In i16List
            Remove(index)
        Next
    End Sub

    Public Sub RemoveRange(ByVal indices As System.Collections.Generic.IEnumerable(Of Integer))
        'Remove by reverse order to preserve original indices
        Dim i As IEnumerator(Of Integer) = Nothing
        Dim i16List As New List(Of Short)
        i = indices.GetEnumerator
        While i.MoveNext
            ' Every position is converted before anything is removed, so one outside the Short
            ' range raises an overflow with the collection unchanged.
            i16List.Add(CShort(i.Current))
        End While
        i.Dispose()
        RemoveRange(i16List)
    End Sub

    Private Sub ValidateIndex(ByVal index As Integer)
        If index < 1 OrElse index > Values.Count Then VB6Errors.SubscriptOutOfRange(Nothing)
    End Sub

End Class

Public Class VB6Collection
    Inherits VB6Collection(Of Object)
End Class

''' <summary>
''' Collection of VB6Variant items; the Add here takes any Object and wraps it before calling the
''' base Add, which passes it through the VB6Variant constructor once more.
''' </summary>
<VB6Object("VBA.CollectionVariant", DefaultMember:="Item")> _
Public Class VB6CollectionVariant
    Inherits VB6Collection(Of VB6Variant)

    Public Overloads Sub Add(ByVal value As Object, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
        Dim v As New VB6Variant(value)
        MyBase.Add(v, key, before, after)
    End Sub
End Class
