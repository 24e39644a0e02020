Namespace Events
    Public Class VB6AsyncPropertyEventDispatcher
        Inherits VB6EventDispatcherBase

        'event handler for property changes in a control array.
        Public Delegate Sub ArrayEventHandler(ByRef index As Short, ByRef prop As VB6AsyncProperty)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim prop As VB6AsyncProperty = DirectCast(args(0), VB6AsyncProperty)
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, prop)
            Else
                DirectCast(handler, VB6AsyncPropertyEventHandler).Invoke(prop)
            End If
            ' The handler may replace the ByRef property, so it is copied back for the caller.
            args(0) = prop
        End Sub

        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(ByRef prop As VB6AsyncProperty)
            ' Boxed into an array so a handler can replace the property. The element is copied
            ' back into the ByRef argument after dispatch.
            Dim parameters As [Object]() = New [Object]() {prop}
            Interceptor.DispatchEvent(parameters)
            prop = DirectCast(parameters(0), VB6AsyncProperty)
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, ByRef prop As VB6AsyncProperty)
            ' Same copy-back as EventHandler. The element must still be a VB6AsyncProperty or
            ' DirectCast throws.
            Dim parameters As [Object]() = New [Object]() {prop}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            prop = DirectCast(parameters(0), VB6AsyncProperty)
        End Sub
    End Class
End Namespace
