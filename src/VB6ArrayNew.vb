''' <summary>
''' Base class for VB6 array that take care of instantiating created (i.e. actually not null, excluded the default Nothing case) items
''' Used when the original VB6 array is declared as Dim x(n) As New Class
''' </summary>
Public Class VB6ArrayNew(Of T As New)
    Inherits VB6Array(Of T)

    Public Sub New(ParamArray bounds() As Integer)
        MyBase.New(bounds)
    End Sub

    ''' <summary>
    ''' Only a read fills an empty slot with a new T. A write passes straight through, so
    ''' storing Nothing empties the slot and the next read creates a fresh instance.
    ''' </summary>
    Protected Overrides Function GetItemIndex(index As Integer, Optional reading As Boolean = False) As Integer
        Dim i = MyBase.GetItemIndex(index, reading)
        If reading AndAlso Items(i) Is Nothing Then
            Items(i) = New T
        End If
        Return i
    End Function

    ''' <summary>
    ''' Same lazy creation for two-dimensional access. The base class resolves the flat slot
    ''' first, and that slot is then filled on read.
    ''' </summary>
    Protected Overrides Function GetItemIndex(index As Integer, index2 As Integer, Optional reading As Boolean = False) As Integer
        Dim i = MyBase.GetItemIndex(index, index2, reading)
        If reading AndAlso Items(i) Is Nothing Then
            Items(i) = New T
        End If
        Return i
    End Function

    ''' <summary>
    ''' Same lazy creation for three-dimensional access.
    ''' </summary>
    Protected Overrides Function GetItemIndex(index As Integer, index2 As Integer, index3 As Integer, Optional reading As Boolean = False) As Integer
        Dim i = MyBase.GetItemIndex(index, index2, index3, reading)
        If reading AndAlso Items(i) Is Nothing Then
            Items(i) = New T
        End If
        Return i
    End Function

    'Required in every sub-class
    Public Shared Widening Operator CType(var As VB6Variant) As VB6ArrayNew(Of T)
        Return VB6Variant.ConvertToType(Of VB6ArrayNew(Of T))(var)
    End Operator

    'Required in every sub-class
    Public Shared Widening Operator CType(obj As VB6ArrayNew(Of T)) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6ArrayNew(Of T))(obj)
    End Operator

End Class
