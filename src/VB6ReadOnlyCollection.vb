Imports System.Collections.Generic

'''<summary>
''' Represents a readable collection.
'''</summary>
Public MustInherit Class VB6ReadOnlyCollection(Of T)
    Implements IEnumerable(Of T)

    '''<summary>
    ''' Hosts all elements of the collection.
    '''</summary>
    Private list As New List(Of T)

    '''<summary>
    ''' Contains all elements of the collection by key.
    '''</summary>
    Protected keys As New Dictionary(Of String, T)

    '''<summary>
    ''' Returns the number of elements contained in the collection.
    '''</summary>
    Public ReadOnly Property Count As Integer
        Get
            Return list.Count
        End Get
    End Property

    '''<summary>
    ''' Retrieves an element of the collection using a given key or index.
    '''</summary>
    Default Public Overridable ReadOnly Property Item(key As Object) As T
        Get
            ' String keys are looked up by name; any other key is converted with CInt and used
            ' as a zero-based index, so a non-numeric key throws.
            If TypeOf key Is String Then
                Return Item(CStr(key))
            End If
            Return Item(CInt(key))
        End Get
    End Property

    '''<summary>
    ''' Retrieves an element of the collection using a given key.
    '''</summary>
    Default Public Overridable ReadOnly Property Item(key As String) As T
        Get
            ' An unknown name throws instead of returning Nothing; the lookup is
            ' case-sensitive.
            Return keys.Item(key)
        End Get
    End Property

    '''<summary>
    ''' Retrieves an element of the collection using a given index.
    '''</summary>
    Default Public Overridable ReadOnly Property Item(index As Integer) As T
        Get
            ' Indexes are zero-based, in the order the elements were added.
            Return list.Item(index)
        End Get
    End Property

    '''<summary>
    ''' Adds an element to the collection.
    '''</summary>
    Protected Friend Sub Add(key As String, item As T)
        ' Checked before either store is changed, so a rejected key leaves list and keys in
        ' step.
        If keys.ContainsKey(key) Then
            Throw New ArgumentException("Duplicate key")
        End If
        list.Add(item)
        keys.Add(key, item)
    End Sub

    '''<summary>
    ''' Clears the collection.
    '''</summary>
    Protected Friend Sub Clear()
        ' Both stores are cleared together so Count and the key lookup stay in agreement.
        list.Clear()
        keys.Clear()
    End Sub

    ''' <summary>
    ''' Enumeration follows insertion order, so For Each matches index order.
    ''' </summary>
    Protected Overridable Function GetEnumerator() As Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return list.GetEnumerator
    End Function

    Protected Overridable Function GetEnumeratorOfT() As IEnumerator(Of T) Implements Generic.IEnumerable(Of T).GetEnumerator
        Return list.GetEnumerator
    End Function

End Class
