Namespace Events
    Public Class VB6BooleanEventDispatcher
        Inherits VB6EventDispatcherBase

        'callback for the "event" declaration.
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, value As Boolean)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            ' args(0) holds the value. A non-negative index selects the control-array handler, and
            ' a negative one marks a single control.
            Dim value As Boolean = CBool(args(0))
            If index >= 0 Then
                ' index is passed ByRef, but Dispatch holds its own copy, so a handler's change to
                ' it is not returned.
                DirectCast(handler, ArrayEventHandler).Invoke(index, value)
            Else
                DirectCast(handler, VB6BooleanEventHandler).Invoke(value)
            End If
        End Sub


        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(value As Boolean)
            Interceptor.DispatchEvent(New Object() {value})
        End Sub

        Public Shared Sub Raise(sender As IVB6Component, eventName As String, value As Boolean)
            Dim parameters As [Object]() = {value}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
        End Sub

    End Class
End Namespace
