' Passes one String argument from Raise to VB6Utils.DispatchEvent, from EventHandler to the
' Interceptor, and from Dispatch to the handler.
Namespace Events
Public Class VB6StringEventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short, name As String)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		' CType of Nothing to String stays Nothing, so a missing name reaches the handler as
		' Nothing.
		Dim name As String = CType(args(0), String)

		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index, name)
		Else
			CType(handler, VB6StringEventHandler).Invoke(name)
		End If
	End Sub

	Public Sub EventHandler([name] As String) 

		Interceptor.DispatchEvent([name])

	End Sub 

    Public Shared Sub Raise(sender As IVB6Component, eventName As String, value As String)
		
		VB6Utils.DispatchEvent(sender, eventName, value)
	
	End Sub

End Class
End Namespace
