' Keeps string-keyed values in a hash dictionary where keys differing only in letter case count as
' one key, and adds a lookup that returns a caller's default when the key is absent. The
' serialization constructor lets the base dictionary rebuild itself, including its comparer, from
' serialized data.
Imports System.Collections.Generic
Imports System.Runtime.Serialization

<Serializable>
Public Class StringDictionary(Of TValue)
    Inherits Dictionary(Of String, TValue)

    <Serializable>
    Private Class CaseInsensitiveEqualityComparer
        Implements IEqualityComparer(Of String)

        ''' <summary>
        ''' Compares with the current culture while ignoring case, so "Key" and "KEY" match.
        ''' </summary>
        Public Overloads Function Equals(x As String, y As String) As Boolean Implements IEqualityComparer(Of String).Equals
            Return String.Compare(x, y, True) = 0
        End Function

        ''' <summary>
        ''' Hashes the lowered key so any two keys that Equals treats as equal land in the same
        ''' bucket.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
            Return obj.ToLower().GetHashCode()
        End Function

    End Class

    Public Sub New()
        MyBase.New(New CaseInsensitiveEqualityComparer())
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Function GetValue(key As String, defValue As TValue) As TValue
        Dim value As TValue = Nothing
        If Not TryGetValue(key, value) Then value = defValue
        Return value
    End Function

    Public Shadows Function TryGetValue(key As String, ByRef value As TValue) As Boolean
        Return MyBase.TryGetValue(key, value)
    End Function

End Class
