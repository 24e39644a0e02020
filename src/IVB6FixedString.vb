''' <summary>
''' Exposes its string content through a single read-write Value property.
''' </summary>
Public Interface IVB6FixedString

    Property Value As String

End Interface
