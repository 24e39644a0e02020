Imports Xunit

Public Class StartupTests
    <Fact>
    Public Sub InitializeLibraryRecordsTheCallingAssembly()
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
        Assert.Equal("DorteTiaVB6Library.Tests", App6.EXEName)
    End Sub
End Class
