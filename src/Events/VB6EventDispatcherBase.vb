' Shared base for the event dispatchers. Each subclass supplies Dispatch and a nested delegate
' named ArrayEventHandler, and subclass EventHandler methods forward to the Interceptor held here.
Namespace Events
Public MustInherit Class VB6EventDispatcherBase

	Public MustOverride Sub Dispatch(handler As [Delegate], index As Short, ParamArray args() As Object)

	Public Function GetControlArrayHandler(target As Object, methodInfo As Reflection.MethodInfo) As [Delegate]
#If NETFRAMEWORK Then
		' GetNestedType runs on the runtime subclass. With throwOnBindFailure False, a method
		' whose signature doesn't fit gives Nothing instead of an exception.
		Return [Delegate].CreateDelegate(Me.GetType().GetNestedType("ArrayEventHandler"), target, methodInfo, False)
#Else
        Dim delegateType As Type = Me.GetType().GetNestedType("ArrayEventHandler")
        Return TryCast(methodInfo.CreateDelegate(delegateType, target), [Delegate])
#End If
	End Function

	Private m_Interceptor As VB6VBControlExtender.EventInterceptor
	Public Property Interceptor() As VB6VBControlExtender.EventInterceptor
		Get
			Return m_Interceptor
		End Get
		Set(value As VB6VBControlExtender.EventInterceptor)
			m_Interceptor = value
		End Set
	End Property

End Class

End Namespace
