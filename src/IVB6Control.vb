''' <summary>
''' Extends the component contract with a settable Container object.
''' </summary>
Public Interface IVB6Control
    Inherits IVB6Component

    Property Container As Object

End Interface
