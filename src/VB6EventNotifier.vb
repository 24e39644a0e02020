Public Class VB6EventNotifier

    ''' <summary>
    ''' Shared by all threads, so Enable and Disable affect every thread. The guard below is per
    ''' thread.
    ''' </summary>
    Private Shared NotificationIsEnabled As Boolean
    ''' <summary>
    ''' While this is True on the current thread, EventHasListeners reports no listeners, which
    ''' blocks nested notifications.
    ''' </summary>
    <ThreadStatic>
    Private Shared NotificationIsActive As Boolean

    Public Shared ReadOnly Property IsEnabled As Boolean
        Get
            Return NotificationIsEnabled
        End Get
    End Property

    Public Shared Sub Disable()
        NotificationIsEnabled = False
    End Sub

    Public Shared Sub Enable()
        NotificationIsEnabled = True
    End Sub

    ''' <summary>
    ''' Returns False for a Nothing delegate, and also while a notification is active on this
    ''' thread.
    ''' </summary>
    Private Shared Function EventHasListeners(deleg As [Delegate]) As Boolean
        If NotificationIsActive Then Return False
        If deleg Is Nothing Then Return False
        If deleg.GetInvocationList Is Nothing Then Return False
        Return True
    End Function

    ' notify AFTER the control event has been raised
    Friend Shared Sub NotifyAfterEvent(ByVal source As Object, eventName As String, eventArgs() As Object)
        Notify(AfterControlEventEvent, source, eventName, eventArgs)
    End Sub

    ' notify BEFORE the control event is raised
    Friend Shared Function NotifyBeforeEvent(ByVal source As Object, eventName As String, eventArgs() As Object) As Boolean
        Return Notify(BeforeControlEventEvent, source, eventName, eventArgs)
    End Function

    ''' <summary>
    ''' Raises one of the two events while notification is enabled and it has listeners, and
    ''' returns the Cancel its handlers left.
    ''' </summary>
    Private Shared Function Notify(handler As NotifyEventHandler, ByVal source As Object, eventName As String, eventArgs() As Object) As Boolean
        If Not NotificationIsEnabled OrElse Not EventHasListeners(handler) Then Return False
        Dim e As New VB6NotifyEventArgs(source, eventName, eventArgs)
        NotificationIsActive = True
        Try
            handler.Invoke(e)
        Finally
            NotificationIsActive = False
        End Try
        Return e.Cancel
    End Function

    Public Shared Event AfterControlEvent As NotifyEventHandler
    Public Shared Event BeforeControlEvent As NotifyEventHandler

End Class
