' Passes a configuration-change event with its old and new numbers to a handler. A non-negative
' index selects the control-array delegate, which also receives that index. Both numbers are
' passed ByVal, so nothing is copied back into the argument array. EventHandler hands the values
' to the interceptor, and Raise sends them on by sender and event name.
Namespace Events
    Public Class VB6ConfigChangedEventDispatcher
        Inherits VB6EventDispatcherBase

        'callback for the "event" declaration.
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, oldConfigNum As Integer, newConfigNum As Integer)


        ''' <summary>
        ''' Expects args to hold the old number first and the new number second, in the order
        ''' EventHandler and Raise build it.
        ''' </summary>
        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim oldConfigNum As Integer = CInt(args(0))
            Dim newConfigNum As Integer = CInt(args(1))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, oldConfigNum, newConfigNum)
            Else
                DirectCast(handler, VB6ConfigChangedEventHandler).Invoke(oldConfigNum, newConfigNum)
            End If
        End Sub


        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(oldConfigNum As Integer, newConfigNum As Integer)
            Interceptor.DispatchEvent(New Object() {oldConfigNum, newConfigNum})
        End Sub

        Public Shared Sub Raise(sender As IVB6Component, eventName As String, oldConfigNum As Integer,
                                newConfigNum As Integer)
            Dim parameters As [Object]() = {oldConfigNum, newConfigNum}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
        End Sub
    End Class
End Namespace
