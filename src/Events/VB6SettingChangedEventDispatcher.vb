' Carries a Short item for a setting-changed event. Raise passes it to VB6Utils.DispatchEvent,
' EventHandler passes it to the Interceptor, and Dispatch passes it to the handler.
Namespace Events
Public Class VB6SettingChangedEventDispatcher
	Inherits VB6EventDispatcherBase

	Delegate Sub ArrayEventHandler(ByRef index As Short, item As Short)

	Public Overrides Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)
		' args(0) must convert to Short; a boxed value outside the Short range throws
		' OverflowException.
		Dim item As Short = CType(args(0), Short)

		If index >= 0 Then
			CType(handler, ArrayEventHandler).Invoke(index, item)
		Else
			CType(handler, VB6SettingChangedEventHandler).Invoke(item)
		End If
	End Sub

	Public Sub EventHandler([item] As Short) 

		Interceptor.DispatchEvent([item])

	End Sub 

    Public Shared Sub Raise(sender As IVB6Component, eventName As String, [item] As Short)
		
		VB6Utils.DispatchEvent(sender, eventName, [item])
	
	End Sub

End Class
End Namespace
