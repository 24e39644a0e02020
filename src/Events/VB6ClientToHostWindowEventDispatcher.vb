Namespace Events
    Public Class VB6ClientToHostWindowEventDispatcher
        Inherits VB6EventDispatcherBase

        'callback for the "event ClientToHostWindow(ByRef CX As Long, ByRef CY As Long)" declaration
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, ByRef CX As Integer, ByRef CY As Integer)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim CX As Integer = CInt(args(0))
            Dim CY As Integer = CInt(args(1))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, CX, CY)
            Else
                DirectCast(handler, VB6ClientToHostWindowEventHandler).Invoke(CX, CY)
            End If
            ' Both values are ByRef, so both are copied back.
            args(0) = CX
            args(1) = CY
        End Sub


        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(ByRef CX As Integer, ByRef CY As Integer)
            ' CX sits at 0 and CY at 1. Both are written back after dispatch, so handlers can
            ' change either value.
            Dim parameters As Object() = New Object() {CX, CY}
            Interceptor.DispatchEvent(parameters)
            CX = CInt(parameters(0))
            CY = CInt(parameters(1))
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, ByRef CX As Integer,
                                ByRef CY As Integer)
            ' Same layout as EventHandler. CInt throws if a handler leaves a value outside the
            ' Integer range.
            Dim parameters As Object() = New Object() {CX, CY}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            CX = CInt(parameters(0))
            CY = CInt(parameters(1))
        End Sub
    End Class
End Namespace
