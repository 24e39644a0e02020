' Carries a cancellable notification about a control event: the source object, the event name and
' its argument array, all fixed at construction through private setters. Inheriting
' CancelEventArgs gives handlers a Cancel flag. The DispatchEvent overloads hand an event on to
' VB6Utils.DispatchEvent.
Imports System.ComponentModel

Public Class VB6NotifyEventArgs
    Inherits CancelEventArgs

    Public Sub New(ByVal source As Object, ByVal eventName As String, ByVal eventArgs() As Object)
        Me.Source = source
        Me.EventName = eventName
        Me.Arguments = eventArgs
    End Sub

    Public Property Arguments() As Object()
        Get
            Return m_Arguments
        End Get
        Private Set(ByVal value As Object())
            m_Arguments = value
        End Set
    End Property

    Public Property EventName() As String
        Get
            Return m_EventName
        End Get
        Private Set(ByVal value As String)
            m_EventName = value
        End Set
    End Property

    Private m_EventName As String
    Private m_Arguments() As Object

    Public Property Source() As Object
        Get
            Return m_Source
        End Get
        Private Set(ByVal value As Object)
            m_Source = value
        End Set
    End Property

    Private m_Source As Object

    ''' <summary>Call this method to fire the Notify event</summary>
    Public Sub DispatchEvent(ByVal cancel As Boolean)
        ' Source is cast to IVB6Control, so a source of any other type raises InvalidCastException
        ' here; the stored event name and argument array are forwarded as they are.
        Me.DispatchEvent(CType(Me.Source, IVB6Control), Me.EventName, Me.Arguments)
    End Sub

    ''' <summary>Call this method to fire a specific event of a VB6 control</summary>
    Public Sub DispatchEvent(ByVal ctrl As IVB6Control, ByVal eventName As String, ByVal ParamArray arguments() As Object)
        ' ParamArray lets callers list arguments inline; an Object array passed directly, as the
        ' overload above does, goes through as that same array.
        VB6Utils.DispatchEvent(ctrl, eventName, arguments)
    End Sub

End Class
