Namespace Events
    Public Class VB6CallbackKeyDownEventDispatcher
        Inherits VB6EventDispatcherBase

        'event handler for a control array. Callback KeyDown events have variant arguments that actually should be byref.
        Public Delegate Sub ArrayEventHandler(ByRef index As Short, keyCode As Short, shift As Short,
               callbackField As String, ByRef callbackDate As Date)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim keyCode As Short = CShort(args(0))
            Dim shift As Short = CShort(args(1))
            Dim callbackField As String = CStr(args(2))
            Dim callbackDate As Date = VB6Methods.CDate6(args(3))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, keyCode, shift, callbackField, callbackDate)
            Else
                DirectCast(handler, VB6CallbackKeyDownEventHandler).Invoke(keyCode, shift, callbackField, callbackDate)
            End If
            ' Only callbackDate is ByRef, so only it is copied back.
            args(3) = callbackDate
        End Sub

        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(keyCode As Short, shift As Short, callbackField As String, ByRef callbackDate As Date)
            ' The order keyCode, shift, callbackField, callbackDate is fixed. Only index 3 is read
            ' back, so changes to the other three are dropped.
            Dim parameters As [Object]() = New [Object]() {keyCode, shift, callbackField, callbackDate}
            Interceptor.DispatchEvent(parameters)
            callbackDate = VB6Methods.CDate6(parameters(3))
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, keyCode As Short,
            shift As Short, callbackField As String, ByRef callbackDate As Date)
            ' Same layout and copy-back as EventHandler. The date goes through CDate6 because the
            ' element is typed Object.
            Dim parameters As [Object]() = New [Object]() {keyCode, shift, callbackField, callbackDate}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            callbackDate = VB6Methods.CDate6(parameters(3))
        End Sub
    End Class
End Namespace
