' Handles events with no arguments. Raise sends a component's named event to
' VB6Utils.DispatchEvent, EventHandler forwards to the Interceptor, and Dispatch invokes the
' handler.
Namespace Events
Public Class VB6EventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		' An index of 0 or more selects the control-array delegate, which receives the index
		' ByRef.
		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index)
		Else
			CType(handler, VB6EventHandler).Invoke()
		End If
	End Sub

	Public Sub EventHandler()
		Interceptor.DispatchEvent()
	End Sub

    Public Shared Sub Raise(sender As IVB6Component, eventName As String)
		
		VB6Utils.DispatchEvent(sender, eventName)
	
	End Sub

End Class
End Namespace
