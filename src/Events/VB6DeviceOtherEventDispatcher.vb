' Carries a device event with a device type, an event name and a data pointer. Raise hands it from
' a component to VB6Utils.DispatchEvent, EventHandler passes it to the base's Interceptor, and
' Dispatch calls the final handler.
Namespace Events
Public Class VB6DeviceOtherEventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short, deviceType As Integer, ByVal [eventName] As String, dataPointer As Integer)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		' args must hold the device type, event name and data pointer in that order, each
		' convertible by CType.
		Dim deviceType As Integer = CType(args(0), Integer)
		Dim [eventName] As String = CType(args(1), String)
		Dim dataPointer As Integer = CType(args(2), Integer)

		' An index of 0 or more selects the control-array delegate, which also receives the index
		' ByRef.
		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index, deviceType, [eventName], dataPointer)
		Else
			CType(handler, VB6DeviceOtherEventHandler).Invoke(deviceType, [eventName], dataPointer)
		End If
	End Sub

	Public Sub EventHandler(deviceType As Integer, ByVal [eventName] As String, dataPointer As Integer) 

		Interceptor.DispatchEvent(deviceType, eventName, dataPointer)

	End Sub 

    Public Shared Sub Raise(sender As IVB6Component, eventName As String, deviceType As Integer, [deviceEventName] As String, dataPointer As Integer)
    	
		VB6Utils.DispatchEvent(sender, eventName, deviceType, [deviceEventName], dataPointer)
		
	End Sub

End Class
End Namespace
