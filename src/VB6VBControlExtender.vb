Imports System.Reflection
Imports DorteTia.VB6Library.Events

''' <summary>
''' Wraps an object and raises one ObjectEvent for each event of it that a registered
''' dispatcher serves. A handler that changes a parameter's Value changes the ByRef argument.
''' </summary>
<VB6Object("VBRUN.VBControlExtender")>
Public Class VB6VBControlExtender

    Public Event ObjectEvent(info As VB6EventInfo)

    Public Sub New(obj As Object)
        ' Each event gets its own dispatcher, whose EventHandler hands the call to the
        ' interceptor that knows the event.
        For Each ev As EventInfo In obj.GetType().GetEvents()
            Dim dispatcher As VB6EventDispatcherBase = Nothing
            If VB6Utils.EventDispatchers.TryGetValue(ev.EventHandlerType, dispatcher) Then
                Dim sink = CType(Activator.CreateInstance(dispatcher.GetType()), VB6EventDispatcherBase)
                sink.Interceptor = New EventInterceptor(Me, ev)
                ev.AddEventHandler(obj, [Delegate].CreateDelegate(ev.EventHandlerType, sink, "EventHandler"))
            End If
        Next
    End Sub

    Private Sub RaiseObjectEvent(info As VB6EventInfo)
        RaiseEvent ObjectEvent(info)
    End Sub

    Public Class EventInterceptor
        Private ReadOnly m_Extender As VB6VBControlExtender
        Private ReadOnly m_Event As EventInfo

        Friend Sub New(extender As VB6VBControlExtender, ev As EventInfo)
            m_Extender = extender
            m_Event = ev
        End Sub

        ''' <summary>
        ''' The parameters take their names from the event's delegate, and their values are
        ''' written back into args after ObjectEvent.
        ''' </summary>
        Public Sub DispatchEvent(ParamArray args() As Object)
            Dim info As New VB6EventInfo(m_Event.Name)
            Dim params = m_Event.EventHandlerType.GetMethod("Invoke").GetParameters()
            For i As Integer = 0 To args.Length - 1
                info.EventParameters.Add(New VB6EventParameter(params(i).Name, args(i)))
            Next
            m_Extender.RaiseObjectEvent(info)
            For i As Integer = 0 To args.Length - 1
                args(i) = info.EventParameters(i + 1).Value
            Next
        End Sub
    End Class

End Class
