Imports System.Drawing
Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

Public Class DiagnosticsTests
    ''' <summary>
    ''' Collects everything written to Trace, so the output of DebugPrint6 and DebugHelpers.Trace
    ''' can be compared as a string.
    ''' </summary>
    Private Class TextListener
        Inherits TraceListener
        Public ReadOnly Text As New System.Text.StringBuilder
        Public Overrides Sub Write(message As String)
            Text.Append(message)
        End Sub
        Public Overrides Sub WriteLine(message As String)
            Text.AppendLine(message)
        End Sub
    End Class

    ''' <summary>
    ''' The listener is removed in Finally, so a failing action never leaves it attached to the
    ''' process-wide Trace.Listeners, where it would collect output from later tests.
    ''' </summary>
    Private Function Traced(action As Action) As String
        Dim listener As New TextListener
        Trace.Listeners.Add(listener)
        Try
            action()
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Return listener.Text.ToString()
    End Function

    <Fact>
    Public Sub DebugPrintWritesVB6SpacingToTrace()
        Dim text As String = Traced(Sub()
                                        ' The number is written with a leading and a trailing
                                        ' space, giving "a 5 ". The call with no arguments only
                                        ' ends the line.
                                        DebugPrint6("a", 5)
                                        DebugPrintLine6()
                                    End Sub)
        Assert.Equal("a 5 " & vbCrLf, text)
        ' TAB(10) pads to column 10: "ab" fills columns 1 and 2, and seven spaces put "c" in
        ' column 10.
        Assert.Equal("ab       c" & vbCrLf, Traced(Sub() DebugPrintLine6("ab", TAB(10), "c")))
    End Sub

    <Fact>
    Public Sub ErrorsRaiseVB6Numbers()
        Assert.Equal(9, RaisedError(Sub() VB6Errors.SubscriptOutOfRange()))
        Assert.Equal(5, RaisedError(Sub() VB6Errors.InvalidProcedureCall()))
        Assert.Equal(94, RaisedError(Sub() VB6Errors.InvalidUseOfNull()))
        ' RaisedError gives 0 when nothing is raised. By default UnsupportedMember is silent; with
        ' ThrowOnUnsupportedMembers set it raises 999 with the member name in the message.
        ' CheckSupportedValue raises only when its two values differ.
        Assert.Equal(0, RaisedError(Sub() VB6Errors.UnsupportedMember(Nothing, "Refresh")))
        VB6Config.ThrowOnUnsupportedMembers = True
        Try
            Assert.Equal(999, RaisedError(Sub() VB6Errors.UnsupportedMember(Nothing, "Refresh")))
            Assert.Equal("Unsupported member: Refresh", Assert.ThrowsAny(Of Exception)(Sub() VB6Errors.UnsupportedMember(Nothing, "Refresh")).Message)
            Assert.Equal(0, RaisedError(Sub() VB6Errors.CheckSupportedValue(Nothing, 1, 1, "Mode")))
            Assert.Equal(999, RaisedError(Sub() VB6Errors.CheckSupportedValue(Nothing, 2, 1, "Mode")))
        Finally
            ' The flag is global, so it is reset even when an assertion fails.
            VB6Config.ThrowOnUnsupportedMembers = False
        End Try
        ' GetReturnLabel6 pops the label 7, and a second call on the now-empty stack raises 3.
        Dim returns As New Stack(Of Integer)({7})
        Assert.Equal(7, GetReturnLabel6(returns))
        Assert.Equal(3, RaisedError(Function() GetReturnLabel6(returns)))
    End Sub

    <Fact>
    Public Sub AppTraceWritesEnterAndExitLines()
        Dim file As String = Path.GetTempFileName()
        ' Dispose writes the END line, so it must come before the file is read. String arguments
        ' are quoted, trace lines are indented and prefixed with the method name, and M.Hidden
        ' matches ExcludePattern, so it writes nothing at all.
        Dim tracer As New VB6AppTrace With {.TraceFileName = file, .Options = AppTraceOptions.IndentTrace, .ExcludePattern = "Hidden"}
        Dim method As VB6MethodTrace = tracer.EnterMethod("M.F", 1, "a")
        method.Trace("inside")
        tracer.ExitMethod(method)
        tracer.ExitMethod(tracer.EnterMethod("M.Hidden"))
        tracer.Dispose()
        Assert.Equal({"--- START -------------------------", "Enter M.F 1, ""a""", "  M.F: inside", "Exit  M.F ",
                      "--- END   -------------------------"}, IO.File.ReadAllLines(file))
        ' The path treats a file as a folder, so the trace file can't be created. Enter and Exit
        ' must still return without raising.
        Dim unwritable As New VB6AppTrace With {.TraceFileName = Path.Combine(file, "no.txt")}
        unwritable.ExitMethod(unwritable.EnterMethod("M.F"))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub FixesFileSetsTheTraceLevel()
        ' The assertions rest on a trace level of 3: a Trace call at level 2 is written and one at
        ' level 4 writes nothing. ReadFixValue returns the given default 5 for the absent key "X".
        Assert.Equal(3, DebugHelpers.TraceLevel)
        Assert.Equal(5, DebugHelpers.ReadFixValue("X", 5))
        Assert.Contains("loading 7", Traced(Sub() DebugHelpers.Trace(2, "loading {0}", "7")))
        Assert.Equal("", Traced(Sub() DebugHelpers.Trace(4, "too deep")))
        Assert.Equal(28591, DebugHelpers.FrxFileEncoding(System.Text.Encoding.UTF8).CodePage)
        Assert.Matches(DebugHelpers.DisabledPragmasRegex, "NullOperandIsError")
    End Sub

    <Fact>
    Public Sub LateBindingReachesMembersByName()
        ' InitializeLibrary runs before CreateObject6 resolves "Tests.Widget". Other tests call it
        ' as well, so it must tolerate repeated calls.
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
        Assert.IsType(Of VB6Dictionary)(CreateObject6("Scripting.Dictionary"))
        Assert.IsType(Of Widget)(CreateObject6("Tests.Widget"))
        Dim item As New Widget()
        Assert.Equal("widget", CallByName6(item, "Name", CallType.Get, New Object() {}))
        Assert.Equal("ABC", InvokeMethod6("abc", "ToUpperInvariant"))
        Assert.True(IsTypeOf6(item, GetType(Widget)))
        Dim col As New VB6Collection
        col.Add("x", "k")
        ' GetDefaultMember6 reaches the collection's item by key. AutoNew6 fills the Nothing
        ' variable through its reference and returns that same instance, and SetNothing6 clears
        ' the variable again.
        Assert.Equal("x", GetDefaultMember6(col, "k"))
        Dim late As Widget = Nothing
        Assert.Same(AutoNew6(late), late)
        SetNothing6(late)
        Assert.Null(late)
        Assert.Equal({"a"}, GetParamArray6("a", Nothing))
    End Sub

    <Fact>
    Public Sub ColorsConvertToOleValues()
        ' OLE colors hold red in the low byte, so pure red is 255. CVar6(255) converts back to the
        ' same red. The high-bit value maps to a system color.
        Assert.Equal(255, VB6Utils.ToOleColor(Color.Red))
        Assert.Equal(SystemColors.Control, VB6Utils.FromOleColor(&H8000000F))
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), CType(CVar6(255), Color).ToArgb())
    End Sub

    <Fact>
    Public Sub AssemblyLoaderLoadsBuiltFiles()
        Dim file As String = GetType(VB6Utils).Assembly.Location
        ' Loading an already loaded file returns the same Assembly. A copy loaded from bytes still
        ' reports the file's path, also from another thread. An unknown name gives Nothing, while
        ' "DorteTia.Embedded" resolves only after InitializeLibrary.
        Assert.Same(GetType(VB6Utils).Assembly, AssemblyLoader.LoadFile(file))
        Assert.Equal(file, AssemblyLoader.GetLocation(GetType(VB6Utils).Assembly))
        Dim copy = AssemblyLoader.LoadAsBytes(file)
        Assert.Equal("DorteTiaVB6Library", copy.GetName().Name)
        Assert.Equal(file, AssemblyLoader.GetLocation(copy))
        Assert.Equal(file, Task.Factory.StartNew(Function() AssemblyLoader.GetLocation(copy), TaskCreationOptions.LongRunning).Result)
        Assert.Null(AssemblyLoader.Load("No.Such.Assembly"))
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
        Assert.Equal("DorteTiaVB6Library", AssemblyLoader.Load("DorteTia.Embedded").GetName().Name)
    End Sub

    <Fact>
    Public Sub ObsoleteShimsKeepTheirAnswers()
        ' Pointer shims throw NotSupportedException rather than returning a number.
        Assert.Equal(0, Calendar6)
        Assert.Throws(Of NotSupportedException)(Function() ObjPtr6(New Object))
        Assert.Throws(Of NotSupportedException)(Function() StrPtr6("a"))
    End Sub
End Class
