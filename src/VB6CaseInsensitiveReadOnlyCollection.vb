''' <summary>
''' Sets the inherited keys dictionary to one built on the nested comparer, so key lookups ignore
''' case. The comparer matches strings case-insensitively and hashes their upper-cased form, so keys
''' that differ only in case hash alike; Nothing hashes to 0.
''' </summary>
Public MustInherit Class VB6CaseInsensitiveReadOnlyCollection(Of T)
    Inherits VB6ReadOnlyCollection(Of T)

    Protected Sub New()
        Me.keys = New Dictionary(Of String, T)(New InsensitiveStringComparer)
    End Sub

    Friend Class InsensitiveStringComparer : Implements IEqualityComparer(Of String)
        Public Overloads Function Equals(x As String, y As String) As Boolean Implements IEqualityComparer(Of String).Equals
            Return String.Compare(x, y, True) = 0
        End Function

        Public Overloads Function GetHashCode(obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
            If obj Is Nothing Then Return 0
            Return obj.ToUpper.GetHashCode()
        End Function
    End Class

End Class
