Namespace Events
    Public Class VB6DeviceCancelEventDispatcher
        Inherits VB6EventDispatcherBase

        'callback for the "event Command(Device As DEVICE_TYPE, ID As Integer, Name As String, Data As Integer, ByRef Cancel As Boolean)" declaration
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, deviceType As Integer, deviceID As Integer,
                    deviceName As [String], deviceData As Integer, ByRef cancel As Boolean)


        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim deviceType As Integer = CInt(args(0))
            Dim deviceID As Integer = CInt(args(1))
            Dim deviceName As String = CStr(args(2))
            Dim deviceData As Integer = CInt(args(3))
            Dim cancel As Boolean = CBool(args(4))
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, deviceType, deviceID, deviceName, deviceData, cancel)
            Else
                DirectCast(handler, VB6DeviceCancelEventHandler).Invoke(deviceType, deviceID, deviceName, deviceData, cancel)
            End If
            ' Only cancel is ByRef, so only it is copied back.
            args(4) = cancel
        End Sub

        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(ByVal deviceType As Integer, ByVal deviceID As Integer,
             ByVal deviceName As String, ByVal deviceData As Integer, ByRef cancel As Boolean)
            ' cancel comes last, at index 4, and is the only element read back. Changes to the
            ' other four are dropped.
            Dim parameters As [Object]() = New [Object]() {deviceType, deviceID, deviceName, deviceData, cancel}
            Interceptor.DispatchEvent(parameters)
            cancel = CBool(parameters(4))
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, ByVal deviceType As Integer,
                                ByVal deviceID As Integer, ByVal deviceName As String, ByVal deviceData As Integer, ByRef cancel As Boolean)
            ' Same layout as EventHandler. If parameters are added, the index 4 used for cancel
            ' must be kept in step.
            Dim parameters As [Object]() = New [Object]() {deviceType, deviceID, deviceName, deviceData, cancel}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
            cancel = CBool(parameters(4))
        End Sub
    End Class
End Namespace
