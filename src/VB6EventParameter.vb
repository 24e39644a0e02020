''' <summary>
''' Name-value pair for one event argument; the name is fixed at construction, while Value stays
''' writable and is the default member, so the object stands for its value.
''' </summary>
<VB6Object("VBRUN.EventParameter", DefaultMember:=NameOf(VB6EventParameter.Value))>
Public Class VB6EventParameter

    Private m_Name As String
    Private m_Value As Object

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    Public Property Value As Object
        Get
            Return m_Value
        End Get
        Set(value As Object)
            m_Value = value
        End Set
    End Property

    Friend Sub New(name As String, value As Object)
        Me.m_Name = name
        Me.m_Value = value
    End Sub

End Class
