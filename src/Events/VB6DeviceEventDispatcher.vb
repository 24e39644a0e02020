Namespace Events
    Public Class VB6DeviceEventDispatcher
        Inherits VB6EventDispatcherBase

        'callback for the "event Command(Device As DEVICE_TYPE, ID As Integer, Name As String, Data As Integer)" declaration
        Public Delegate Sub [ArrayEventHandler](ByRef index As Short, deviceType As Integer, deviceID As Integer,
                                                deviceName As String, deviceData As Integer)


        ''' <summary>
        ''' args must hold type, ID, name and data in that order. Fewer than four elements throws,
        ''' and each is converted from its boxed value.
        ''' </summary>
        Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As [Object])
            Dim deviceType As Integer = CInt(args(0))
            Dim deviceID As Integer = CInt(args(1))
            Dim deviceName As String = CStr(args(2))
            Dim deviceData As Integer = CInt(args(3))
            ' A non-negative index goes to the control-array handler along with the element index,
            ' and a negative one to the single-control VB6DeviceEventHandler.
            If index >= 0 Then
                DirectCast(handler, ArrayEventHandler).Invoke(index, deviceType, deviceID, deviceName, deviceData)
            Else
                DirectCast(handler, VB6DeviceEventHandler).Invoke(deviceType, deviceID, deviceName, deviceData)
            End If
        End Sub


        'Raise event as a sink. Intercepts a call on the sink and calls the appropriate callback.
        Public Sub EventHandler(deviceType As Integer, deviceID As Integer, deviceName As String,
                                deviceData As Integer)
            ' All arguments are ByVal, so changes made by handlers are not returned.
            Interceptor.DispatchEvent(New Object() {deviceType, deviceID, deviceName, deviceData})
        End Sub

        'Raise event as an extender.
        Public Shared Sub Raise(sender As IVB6Component, eventName As String, deviceType As Integer,
                                deviceID As Integer, deviceName As String, deviceData As Integer)
            ' Same order as EventHandler, which Dispatch relies on when it unpacks args.
            Dim parameters As [Object]() = {deviceType, deviceID, deviceName, deviceData}
            VB6Utils.DispatchEvent(sender, eventName, parameters)
        End Sub
    End Class
End Namespace
