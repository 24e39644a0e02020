''' <summary>
''' Represents one traced method call: its owning app trace, method name and stack trace, plus the
''' parent's finalization-thread check and exclude mode, both captured once when the object is
''' built.
''' </summary>
<VB6Object("VB6TraceLib.VB6MethodTrace")>
Public Class VB6MethodTrace
    Public Parent As VB6AppTrace
    Public MethodName As String
    Public HasExited As Boolean
    Public StackTrace As StackTrace
    Public InsideFinalization As Boolean
    Public SaveExcludeMode As Boolean

    Friend Sub New(ByVal parent As VB6AppTrace, ByVal methodName As String, ByVal stackTrace As StackTrace)
        Me.Parent = parent
        Me.MethodName = methodName
        Me.InsideFinalization = parent.IsFinalizationThread()
        Me.SaveExcludeMode = parent.ExcludeMode
        Me.StackTrace = stackTrace
    End Sub

    Public Sub Trace(ByVal text As String)
        ' Prefixes the method name, so MethodName "Load" with text "start" sends "Load: start" to
        ' the parent.
        Me.Parent.Trace(Me.MethodName & ": " & text)
    End Sub

End Class
