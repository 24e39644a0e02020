' Contract for a multi-dimensional array object whose elements are addressed by a variable-length
' list of integer indices, with per-rank bounds, redimensioning, clearing and cloning.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Public Interface IVB6Array

    ReadOnly Property Rank As Integer
    Sub Clear()
    Function Clone(deepCloning As Boolean) As Object
    Function [GetType]() As Type
    Function GetValue(ParamArray args() As Integer) As Object
    ''' <summary>
    ''' Rank defaults to 1, so LBound() and UBound() with no argument refer to the first dimension.
    ''' </summary>
    Function LBound(Optional rank As Integer = 1) As Integer
    Sub [ReDim](ParamArray bounds() As Integer)
    Sub ReDimPreserve(ParamArray bounds() As Integer)
    ''' <summary>
    ''' The value comes first because a ParamArray must be the last parameter.
    ''' </summary>
    Sub SetValue(value As Object, ParamArray args() As Integer)
    Function UBound(Optional rank As Integer = 1) As Integer

End Interface
