''' <summary>
''' Describes a finished asynchronous property request backed by a file. The base class keeps the
''' type, property name and value, and this class adds the path, byte counts read from the file and
''' a status taken from the value.
''' </summary>
<VB6Object("VBRUN.AsyncProperty", DefaultMember:="Value")>
Public Class VB6AsyncProperty
    Inherits VB6AsyncProperty_VB5
    Private m_Target As String

    Public ReadOnly Property BytesMax As Integer
        Get
            ' Each access reads the whole file to measure it, and a missing file counts as 0.
            If Not IO.File.Exists(Me.Target) Then
                Return 0
            Else
                Return IO.File.ReadAllBytes(Me.Target).Length
            End If
        End Get
    End Property

    Public ReadOnly Property BytesRead As Integer
        Get
            ' Same figure as BytesMax, so the read always looks complete.
            Return BytesMax
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property StatusCode As VBRUN.AsyncStatusCodeConstants
        Get
            If Me.Value Is Nothing Then Return VBRUN.AsyncStatusCodeConstants.vbAsyncStatusCodeError
            Return VBRUN.AsyncStatusCodeConstants.vbAsyncStatusCodeEndSyncOperation
        End Get
    End Property

    Public ReadOnly Property Target As String
        Get
            Return m_Target
        End Get
    End Property

    Friend Sub New(target As String, asyncType As VBRUN.AsyncTypeConstants, propertyName As String, value As Object)
        MyBase.New(asyncType, propertyName, value)
        Me.m_Target = target
    End Sub


End Class
