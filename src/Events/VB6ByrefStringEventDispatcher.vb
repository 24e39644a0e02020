Namespace Events
    Public Class VB6ByrefStringEventDispatcher
        Inherits VB6EventDispatcherBase

        'event handler for value changes in a control array.
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, ByRef value As [String])


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim value As [String] = CStr(args(0))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, value)
            Else
                DirectCast(handler, VB6ByrefStringEventHandler).Invoke(value)
            End If
            ' The handler may change the ByRef value, so it is copied back for the caller.
            args(0) = value
        End Sub

        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(ByRef value As [String])
            ' Boxed so handlers can change the value, then copied back after DispatchEvent
            ' returns.
            Dim parameters As [Object]() = New [Object]() {value}
            Interceptor.DispatchEvent(parameters)
            value = CStr(parameters(0))
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, ByRef value As [String])
            Dim parameters As [Object]() = New [Object]() {value}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            ' CStr of Nothing gives Nothing, so a handler can clear the caller's string.
            value = CStr(parameters(0))
        End Sub
    End Class
End Namespace
