' Splits text with VB.Split, except that Nothing or an empty string gives a zero-length array
' rather than one empty element.
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    Public Function Split6(Expression As String, Optional Delimiter As String = " ", Optional Limit As Integer = -1, Optional Compare As CompareMethod = CompareMethod.Binary) As String()
        If String.IsNullOrEmpty(Expression) Then Return {}
        Return VB.Split(Expression, Delimiter, Limit, Compare)
    End Function

End Module
