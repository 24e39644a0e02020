' Passes a Short value from a component's Raise call to VB6Utils.DispatchEvent. EventHandler
' forwards it to the Interceptor, and Dispatch hands it to the handler.
Namespace Events
Public Class VB6ShortEventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short, value As Short)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		Dim value As Short = CType(args(0), Short)

		' A negative index selects the plain VB6ShortEventHandler, which gets no index.
		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index, value)
		Else
			CType(handler, VB6ShortEventHandler).Invoke(value)
		End If
	End Sub

	Public Sub EventHandler([value] As Short)

		Interceptor.DispatchEvent([value])

	End Sub

    Public Shared Sub Raise(sender As IVB6Component, eventName As String, [value] As Short)
		
		VB6Utils.DispatchEvent(sender, eventName, [value])
		
	End Sub

End Class
End Namespace
