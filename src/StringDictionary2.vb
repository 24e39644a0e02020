' Keeps string-keyed values sorted longest key first and, among keys of equal length,
' case-insensitively, so enumeration yields longer keys before shorter ones.
Imports System.Collections.Generic

<Serializable>
Public Class StringDictionary2(Of TValue)
    Inherits SortedDictionary(Of String, TValue)

    <Serializable>
    Private Class CaseInsensitiveLengthComparer
        Implements IComparer(Of String)

        ''' <summary>
        ''' Longer strings sort first: "abc" precedes "Zz", while "Ab" and "aB" compare as 0 and so
        ''' are one key.
        ''' </summary>
        Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
            If x.Length < y.Length Then Return 1
            If x.Length > y.Length Then Return -1
            Return String.Compare(x, y, True)
        End Function

    End Class

    Public Sub New()
        MyBase.New(New CaseInsensitiveLengthComparer())
    End Sub

    Public Function GetValue(key As String, defValue As TValue) As TValue
        Dim value As TValue = Nothing
        If Not TryGetValue(key, value) Then value = defValue
        Return value
    End Function

    Public Overloads Function TryGetValue(key As String, ByRef value As TValue) As Boolean
        Return MyBase.TryGetValue(key, value)
    End Function

End Class
