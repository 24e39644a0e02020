' Traces method entry and exit as text lines sent to the debugger through OutputDebugString and,
' unless turned off, to a file. EnterMethod pushes a VB6MethodTrace on a call stack and ExitMethod
' pops back to it; methods that returned without calling ExitMethod are found by stack depth or by
' being skipped over and are reported as implicit exits. The thread that created the tracer keeps
' one stack and exclusion flag, and any other thread is treated as the finalizer thread with its
' own. SendToTrace applies the enable, thread, exclusion and option checks to every line, and
' Dispose drains both stacks and closes the file.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.Runtime.CompilerServices

''' <summary>
''' used primarily to trace application events
''' </summary>
''' <remarks>
''' In .NET the debug is a method of the System.Diagnostics.Trace object.
''' </remarks>
<VB6Object("VB6TraceLib.VB6AppTrace")>
Public Class VB6AppTrace
    Implements IDisposable

    ''' <summary>
    ''' When False, EnterMethod hands back an inert tracer and no line is written.
    ''' </summary>
    Public Enabled As Boolean
    Public Options As AppTraceOptions
    Public TraceFileName As String
    Public ExcludePattern As String
    'start time of the trace
    Private StartTime As Single
    Private writer As StreamWriter
    'track method nesting
    Private MethodLevel As Integer
    Private ExcludeRegex As Regex
    ''' <summary>
    ''' Tracers entered on the creating thread; FinalizeStack holds those entered on any other
    ''' thread.
    ''' </summary>
    Private CallStack As New Stack(Of VB6MethodTrace)
    Private FinalizeStack As New Stack(Of VB6MethodTrace)
    ''' <summary>
    ''' Captured when the tracer is constructed; IsFinalizationThread compares against it, so calls
    ''' from any other thread count as finalization calls.
    ''' </summary>
    Friend MainThread As Thread = Thread.CurrentThread
    Private m_ExcludeMode As Boolean
    Private m_ExcludeModeFinalization As Boolean

    ''' <summary>
    ''' Exclusion state is kept separately for each kind of thread, so a finalizer running while an
    ''' excluded method is open is not suppressed by it.
    ''' </summary>
    Friend Property ExcludeMode As Boolean
        Get
            If IsFinalizationThread() Then
                Return m_ExcludeModeFinalization
            Else
                Return m_ExcludeMode
            End If
        End Get
        Set(value As Boolean)
            If IsFinalizationThread() Then
                m_ExcludeModeFinalization = value
            Else
                m_ExcludeMode = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the ANSI entry point, so the text is converted to the system code page for the
    ''' debugger.
    ''' </summary>
    Private Declare Sub OutputDebugString Lib "kernel32.dll" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

    Public Sub New()
        Me.Enabled = True
        ' Used unless Init or a direct assignment changes it.
        Me.TraceFileName = "C:\TRACE_NET.TXT"
        Me.Options = AppTraceOptions.None
        ' A negative StartTime marks that tracing has not started; the first enabled EnterMethod
        ' sets it.
        Me.StartTime = -1
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs pending finalizers first so any tracing they do lands before the END line, then
        ' reports every still-open method as an implicit exit, finalizer-thread ones first.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        While FinalizeStack.Count <> 0
            TraceImplicitExit(FinalizeStack.Pop())
        End While
        While CallStack.Count <> 0
            TraceImplicitExit(CallStack.Pop())
        End While
        SendToTrace("--- END   -------------------------")
        If (writer IsNot Nothing) Then
            writer.Close()
        End If
    End Sub
    Public Function EnterMethod(methodName As String, ParamArray args() As Object) As VB6MethodTrace
        If Not Me.Enabled Then
            ' The returned tracer has no stack and is never pushed, and ExitMethod also returns
            ' early while disabled, so nothing is popped for it.
            Return New VB6MethodTrace(Me, methodName, Nothing)
        End If
        'the first call to EnterMethod triggers logging
        If Me.StartTime < 0 Then
            Me.StartTime = VB6Methods.Timer6()
            ' A pattern assigned to the ExcludePattern field applies as one handed to Init does.
            If Not String.IsNullOrEmpty(Me.ExcludePattern) Then Me.ExcludeRegex = New Regex(Me.ExcludePattern, RegexOptions.IgnoreCase)
            SendToTrace("--- START -------------------------")
        End If
        If ((Me.Options And AppTraceOptions.AutoGC) <> 0) Then
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
        ' The recorded depth leaves out EnterMethod and the traced method itself, so a nested call
        ' gets a larger count than its caller and a sibling gets the same count.
        Dim stack As New StackTrace(2)
        Dim currentStack As Stack(Of VB6MethodTrace) = Me.GetCallStack()
        ' An open tracer whose depth is not below the current one has already returned without
        ' ExitMethod: if B was entered at depth 6 and never exited, and its sibling C now enters
        ' at depth 6, B is popped and reported as an implicit exit.
        While (currentStack.Count > 0)
            If (currentStack.Peek().StackTrace.FrameCount < stack.FrameCount) Then Exit While
            Dim tr As VB6MethodTrace = currentStack.Pop()
            Me.MethodLevel -= 1
            Me.TraceImplicitExit(tr)
            Me.ExcludeMode = tr.SaveExcludeMode
        End While
        Dim method As VB6MethodTrace = New VB6MethodTrace(Me, methodName, stack)
        ' The tracer is pushed before the exclusion test and the Enter line is sent after it, so
        ' an excluded method's own Enter line is suppressed too.
        currentStack.Push(method)
        'check if the method or the property is excluded
        If Not Me.ExcludeMode AndAlso (Me.ExcludeRegex IsNot Nothing) Then
            ' Once a method is excluded, nested methods are not tested and stay silent until the
            ' excluded method's exit restores the saved mode.
            Me.ExcludeMode = Me.ExcludeRegex.IsMatch(methodName)
        End If
        'let's trace the call
        Me.SendToTrace(("Enter " & methodName & " " & Me.GetParamText(args)))
        ' The level rises after the Enter line, so lines written inside the method indent one step
        ' deeper than its Enter line.
        Me.MethodLevel += 1
        Return method
    End Function
    Public Sub ExitMethod(tracer As VB6MethodTrace, ParamArray args() As Object)
        If Not Me.Enabled Then Return
        ' Pops back to this tracer first, closing any inner methods left open and lowering the
        ' level, so the Exit line is indented like its Enter line.
        Me.SyncCallStack(tracer)
        tracer.HasExited = True
        Me.SendToTrace(("Exit  " & tracer.MethodName & " " & Me.GetParamText(args)))
        ' Restored after the Exit line, so an excluded method's Exit line is suppressed like its
        ' Enter line.
        Me.ExcludeMode = tracer.SaveExcludeMode
    End Sub

    Private Function GetCallStack() As Stack(Of VB6MethodTrace)
        If IsFinalizationThread() Then
            Return FinalizeStack
        Else
            Return CallStack
        End If
    End Function
    Private Function GetParamText(ParamArray args() As Object) As String
        Dim buffer As String = ""
        For Each parm As Object In args
            ' Joins the values with ", ", e.g. arguments "x" and 5 give the text "x", 5, with the
            ' string quoted.
            If (Len(buffer) > 0) Then
                buffer = buffer & ", "
            End If
            buffer = buffer & Me.GetValueText(parm)
        Next
        Return buffer
    End Function

    Private Function GetValueText(var As Object) As String
        Try
            ' Strings, dates and arrays are tested before IsObject6 so each gets its own form; any
            ' exception while building the text yields an empty string.
            If TypeOf var Is String Then
                Return ("""" & CStr(var) & """")
            End If
            If TypeOf var Is DateTime Then
                Return ("#" & var.ToString & "#")
            End If
            If TypeOf var Is Array Then
                Return "{Array}"
            End If
            If VB6VariantMethods.IsNull6(var) Then Return "{Null}"
            If VB6VariantMethods.IsObject6(var) Then
                Return If(var IsNot Nothing, "{" & TypeName(var) & "}", "{Nothing}")
            End If
            Return var.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Sub Init(Optional options As AppTraceOptions = AppTraceOptions.None, Optional excludePattern As String = "", Optional traceFileName As String = "(Missing Value)" & vbVerticalTab & vbFormFeed)
        ' An empty pattern leaves any earlier ExcludeRegex in place.
        If Not String.IsNullOrEmpty(excludePattern) Then
            Me.ExcludeRegex = New Regex(excludePattern, RegexOptions.IgnoreCase)
        End If
        ' Only a file name that IsMissing6 does not report as missing changes the file and masks
        ' the options; "VB6" in the name is replaced case-sensitively by "NET", so "VB6TRACE.TXT"
        ' becomes "NETTRACE.TXT".
        If Not VB6VariantMethods.IsMissing6(traceFileName) Then
            Me.TraceFileName = traceFileName.Replace("VB6", "NET")
            options = options And CType(783, AppTraceOptions)
        End If
        Me.Options = options
    End Sub
    Friend Function IsFinalizationThread() As Boolean
        If Thread.CurrentThread.Equals(MainThread) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Shared ReadOnly reIsTerminateMethod As New Regex("\.(Class|Form|UserControl|UserDocument)_Terminate$", RegexOptions.IgnoreCase)
    Private Function IsTerminateMethod(methodName As String) As Boolean
        Return reIsTerminateMethod.IsMatch(methodName)
    End Function

    Private Sub SendToTrace(text As String, Optional omitTime As Boolean = False)
        If Not Me.Enabled Then Return
        ' Lines from other threads are dropped unless IncludeTerminate is set, and every line is
        ' dropped while ExcludeMode is on.
        If (Me.IsFinalizationThread() And (Me.Options And AppTraceOptions.IncludeTerminate) = 0) OrElse Me.ExcludeMode Then Return
        'indent the text if required
        If (Me.Options And AppTraceOptions.IndentTrace) <> 0 Then
            text = Space(Me.MethodLevel * 2) & text
        End If
        ' Lines from other threads get a leading ** after indenting.
        If Me.IsFinalizationThread Then text = "**" & text
        'add time info if required
        If (Me.Options And AppTraceOptions.ShowTime) <> 0 Then
            ' The time is the Timer6 difference since the first EnterMethod, e.g. 3.5 gives
            ' "0003.50:"; with omitTime the same width of spaces keeps implicit-exit lines
            ' aligned.
            Dim time As String = Format(VB6Methods.Timer6() - Me.StartTime, "0000.00") & ":"
            If omitTime Then
                text = Space(time.Length) & text
            Else
                text = time & text
            End If
        End If
        OutputDebugString(text)
        'write the string to file if required
        If (Me.Options And AppTraceOptions.OmitFile) = 0 AndAlso Len(Me.TraceFileName) > 0 Then
            ' Any failure while opening or writing the file is swallowed, so the debugger output
            ' still receives every line.
            Try
                'create the text file if it isn't open
                If Me.writer Is Nothing Then
                    ' Opened lazily on the first write. This StreamWriter constructor overwrites
                    ' an existing file; a file that can't be opened is not traced to.
                    Me.writer = New StreamWriter(Me.TraceFileName)
                End If
                'write the string to file
                Me.writer.WriteLine(text)
                'flush if not.FastWrite option
                If (Me.Options And AppTraceOptions.FastWrite) = 0 Then
                    ' With FastWrite, lines stay buffered until the writer flushes on its own or
                    ' Dispose closes it.
                    Me.writer.Flush()
                End If
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Pops until the given tracer, reporting each inner one as an implicit exit: with A, B and C
    ''' open and ExitMethod(A), C and B are reported and the level drops by three. If the tracer is
    ''' not on this thread's stack, the stack is emptied and a warning line is written.
    ''' </summary>
    Private Sub SyncCallStack(tracer As VB6MethodTrace)
        Dim stack As Stack(Of VB6MethodTrace) = Me.GetCallStack()
        While stack.Count <> 0
            Dim toExit As VB6MethodTrace = stack.Pop()
            Me.MethodLevel -= 1
            'return if we're back to the preceding method
            If toExit.Equals(tracer) Then Return
            'add a line if a method has been omitted because of implicit exit
            Me.TraceImplicitExit(toExit)
            Me.ExcludeMode = toExit.SaveExcludeMode
        End While
        'warn about anomalies
        Me.SendToTrace(">>> Call stack is empty!!!", True)
    End Sub

    ''' <summary>
    ''' Writes free text through the same filters, indentation and timing as the Enter and Exit
    ''' lines.
    ''' </summary>
    Public Sub Trace(text As String)
        Me.SendToTrace(text)
    End Sub

    ''' <summary>
    ''' Implicit exits are written only when IncludeImplicit is set; the callers pop the stack
    ''' either way.
    ''' </summary>
    Private Sub TraceImplicitExit(tracer As VB6MethodTrace)
        If (Me.Options And AppTraceOptions.IncludeImplicit) <> 0 Then
            Me.SendToTrace("Exit  " & tracer.MethodName, True)
        End If
    End Sub


End Class
