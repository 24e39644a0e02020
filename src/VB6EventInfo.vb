''' <summary>
''' Read-only description of an event: the name fixed at construction plus its own parameter
''' collection, returned by reference so callers see one shared instance.
''' </summary>
<VB6Object("VBRUN.EventInfo", DefaultMember:=NameOf(VB6EventInfo.Name))>
Public Class VB6EventInfo

    Private m_Name As String
    Private m_EventParameters As New VB6EventParameters

    Public ReadOnly Property EventParameters As VB6EventParameters
        Get
            Return m_EventParameters
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    Friend Sub New(name As String)
        Me.m_Name = name
    End Sub

End Class
