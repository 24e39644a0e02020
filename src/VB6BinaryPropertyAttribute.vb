''' <summary>
''' Tags a property with a binary format plus optional length and data offsets, all fixed at
''' construction and exposed read-only.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class VB6BinaryPropertyAttribute
    Inherits Attribute
    Private m_BinaryFormat As VB6BinaryFormat = VB6BinaryFormat.None
    ''' <summary>
    ''' -1 stands for an offset that was not given.
    ''' </summary>
    Private m_DataOffset As Integer = -1
    Private m_LengthOffset As Integer = -1

    Public ReadOnly Property BinaryFormat As VB6BinaryFormat
        Get
            Return m_BinaryFormat
        End Get
    End Property

    Public ReadOnly Property DataOffset As Integer
        Get
            Return m_DataOffset
        End Get
    End Property

    Public ReadOnly Property LengthOffset As Integer
        Get
            Return m_LengthOffset
        End Get
    End Property

    ''' <summary>
    ''' The optional parameters come length first, then data, which is the reverse of the field
    ''' order.
    ''' </summary>
    Public Sub New(binaryFormat As VB6BinaryFormat, Optional lengthOffset As Integer = -1, Optional dataOffset As Integer = -1)
        Me.m_BinaryFormat = binaryFormat
        Me.m_LengthOffset = lengthOffset
        Me.m_DataOffset = dataOffset
    End Sub

End Class
