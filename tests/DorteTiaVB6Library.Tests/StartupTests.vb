Imports System.IO
Imports Xunit

''' <summary>
''' The lookup at 19 uses "tests.widget" while this attribute says "Tests.Widget", so the test
''' expects ProgID lookups to ignore case.
''' </summary>
<VB6Object("Tests.Widget", DefaultMember:="Name")>
Public Class Widget
    Public Property Name As String = "widget"
End Class

Public Class StartupTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this call runs before every test. The
    ''' second-call test relies on the first call's "help.chm" staying in force.
    ''' </summary>
    Public Sub New()
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
    End Sub

    <Fact>
    Public Sub InitializeLibraryRegistersTheLibraryAndClientTypes()
        Assert.Equal(GetType(VB6Dictionary), VB6Utils.TypesWithProgID("scripting.dictionary"))
        Assert.Equal(GetType(VB6FileSystemObject), VB6Utils.TypesWithProgID("scripting.filesystemobject"))
        Assert.Equal(GetType(Widget), VB6Utils.TypesWithProgID("tests.widget"))
    End Sub

    <Fact>
    Public Sub ASecondInitializeLibraryChangesNothing()
        ' Every argument differs from the constructor's call, including the library's own
        ' assembly. The assertions expect all of them to be ignored.
        InitializeLibrary(GetType(VB6App).Assembly, Process.GetCurrentProcess(), Nothing, Nothing, "other.chm", 1, 0)
        Assert.Equal("help.chm", App6.HelpFile)
        ' A fresh VB6App still reports the test assembly's name, not the library assembly passed
        ' above.
        Assert.Equal("DorteTiaVB6Library.Tests", New VB6App().EXEName)
    End Sub

    <Fact>
    Public Sub AppDescribesTheClientAssembly()
        Assert.Equal("DorteTiaVB6Library.Tests", App6.EXEName)
        Assert.Equal(Path.GetDirectoryName(GetType(StartupTests).Assembly.Location), App6.Path)
        Assert.Equal({2S, 3S, 4S}, {App6.Major, App6.Minor, App6.Revision})
        Assert.Equal("help.chm", App6.HelpFile)
        Assert.False(App6.PrevInstance)
    End Sub

    <Fact>
    Public Sub LogEventWritesOneLineAnEntry()
        ' The file starts with "old" so the overwrite flag can be shown to discard earlier
        ' content.
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "old" & vbCrLf)
        ' With the overwrite flag (16), the first entry of the run starts the file afresh.
        App6.StartLogging(file, 2 Or 16)
        App6.LogEvent("x")
        ' Without flag 16 the second run appends, so the file ends as "x" then "y" and "old" is
        ' gone.
        App6.StartLogging(file, 2)
        App6.LogEvent("y")
        Assert.Equal({"x", "y"}, IO.File.ReadAllLines(file))

        ' Before StartLogging, the entry goes to vbevents.log in the current folder.
        Dim defaultLog As String = Path.Combine(CurDir6(), "vbevents.log")
        ' This is a new VB6App that has not had StartLogging called on it, so it falls back to the
        ' default file.
        Call New VB6App().LogEvent("z")
        Assert.Equal("z", IO.File.ReadAllLines(defaultLog).Last())
        IO.File.Delete(defaultLog)

        ' The flag bits are masked off the mode: 0 Or 16 logs to the file here, 3 to the event log.
        App6.StartLogging(file, 0 Or 16)
        App6.LogEvent("auto")
        ' Mode 3 sends "event log" away from the file, which is why "auto" stays the last line
        ' read at 60.
        App6.StartLogging(file, 3)
        App6.LogEvent("event log")
        Assert.Equal("auto", IO.File.ReadAllLines(file).Last())
        IO.File.Delete(file)
    End Sub
End Class
