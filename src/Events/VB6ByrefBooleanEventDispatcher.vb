Namespace Events
    Public Class VB6ByrefBooleanEventDispatcher
        Inherits VB6EventDispatcherBase

        'event handler for value changes in a control array.
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, ByRef value As Boolean)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim value As Boolean = CBool(args(0))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, value)
            Else
                DirectCast(handler, VB6ByrefBooleanEventHandler).Invoke(value)
            End If
            ' The handler may change the ByRef value, so it is copied back for the caller.
            args(0) = value
        End Sub

        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(ByRef value As Boolean)
            ' Boxed so handlers can change the value. The copy-back must stay after DispatchEvent.
            Dim parameters As [Object]() = New [Object]() {value}
            Interceptor.DispatchEvent(parameters)
            value = CBool(parameters(0))
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, ByRef value As Boolean)
            ' CBool converts whatever the handlers left in parameters(0).
            Dim parameters As [Object]() = New [Object]() {value}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            value = CBool(parameters(0))
        End Sub
    End Class
End Namespace
