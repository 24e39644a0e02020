''' <summary>
''' Ordered collection of event parameters that only this assembly can fill, indexed from 1 or
''' looked up by name, and enumerable in the order parameters were added.
''' </summary>
<VB6Object("VBRUN.EventParameters", DefaultMember:=NameOf(VB6EventParameters.Item))>
Public Class VB6EventParameters
    Implements IEnumerable

    Private items As New List(Of VB6EventParameter)

    Public ReadOnly Property Count As Integer
        Get
            Return items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As VB6EventParameter
        Get
            ' Strings are looked up by name and anything else goes through CInt, so an index of
            ' 2.0 or "2"-free numeric types reach the positional overload.
            If TypeOf index Is String Then Return Me(CStr(index))
            Return Me(CInt(index))
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As VB6EventParameter
        Get
            ' Positions are 1-based, so index 1 reads items(0); an index outside 1 to Count fails
            ' with the List's own ArgumentOutOfRangeException, not error 9.
            Return items(index - 1)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As VB6EventParameter
        Get
            For Each param As VB6EventParameter In items
                ' The first parameter with a matching name wins if names repeat.
                If param.Name = name Then Return param
            Next
            ' An unknown name raises error 9, Subscript out of range.
            VB6Errors.SubscriptOutOfRange()
            Return Nothing
        End Get
    End Property

    Friend Sub New()
    End Sub

    Friend Sub Add(evPar As VB6EventParameter)
        items.Add(evPar)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return items.GetEnumerator
    End Function

End Class
