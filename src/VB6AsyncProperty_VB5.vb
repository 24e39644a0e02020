''' <summary>
''' Holds the type, property name and value of an asynchronous property request; all three are set
''' once by the Friend constructor and are read-only afterwards.
''' </summary>
<VB6Object("VBRUN.AsyncProperty_VB5", DefaultMember:="Value")> _
Public Class VB6AsyncProperty_VB5
    Private m_AsyncType As VBRUN.AsyncTypeConstants
    Private m_PropertyName As String
    ''' <summary>
    ''' The value whose Nothing state the subclass reports as an error status.
    ''' </summary>
    Private m_Value As Object

    Public ReadOnly Property AsyncType As VBRUN.AsyncTypeConstants
        Get
            Return m_AsyncType
        End Get
    End Property

    Public ReadOnly Property PropertyName As String
        Get
            Return m_PropertyName
        End Get
    End Property

    Public ReadOnly Property Value As Object
        Get
            Return m_Value
        End Get
    End Property

    Friend Sub New(asyncType As VBRUN.AsyncTypeConstants, propertyName As String, value As Object)
        Me.m_AsyncType = asyncType
        Me.m_PropertyName = propertyName
        Me.m_Value = value
    End Sub

End Class
