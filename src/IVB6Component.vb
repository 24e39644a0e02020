''' <summary>
''' Contract for a named item with a read-only parent object and a read-only Short index.
''' </summary>
Public Interface IVB6Component

    ReadOnly Property Parent As Object
    Property Name As String
    ReadOnly Property Index As Short

End Interface
