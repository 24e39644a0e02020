' Carries one Integer event value. Raise passes it from a component to VB6Utils.DispatchEvent,
' EventHandler passes it to the Interceptor, and Dispatch passes it to the handler.
Namespace Events
Public Class VB6IntegerEventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short, value As Integer)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		' args(0) must convert to Integer. When the index is 0 or more, the control-array handler
		' receives the index as well.
		Dim value As Integer = CType(args(0), Integer)

		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index, value)
		Else
			CType(handler, VB6IntegerEventHandler).Invoke(value)
		End If
	End Sub

	Public Sub EventHandler(value As Integer) 

		Interceptor.DispatchEvent(value)

	End Sub 

    Public Shared Sub Raise(sender As IVB6Component, eventName As String, value As Integer)
		
		VB6Utils.DispatchEvent(sender, eventName, value)
	
	End Sub

End Class
End Namespace
