Imports System.IO
Imports Xunit

Public Class FileSystemObjectTests
    Implements IDisposable

    ''' <summary>
    ''' CreateObject6 returns the object as Object, so calls bind late. Not every test creates the
    ''' folder, so Dispose deletes it only if it exists.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "vb6fso-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly fso As Object = CreateObject6("Scripting.FileSystemObject")

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub FoldersAndFilesDescribeTheDisk()
        ' A second CreateFolder on an existing path raises 58. File lookup in Files ignores case.
        ' Type comes from the extension, and the root folder's ParentFolder is Nothing.
        Assert.Equal(Path.GetFileName(folder), fso.CreateFolder(folder).Name)
        Assert.Equal(58, RaisedError(Function() fso.CreateFolder(folder)))
        Dim file As String = Path.Combine(folder, "x.txt")
        IO.File.WriteAllText(file, "abc")
        Assert.Equal(1, fso.GetFolder(folder).Files.Count)
        Assert.Equal(3L, fso.GetFolder(folder).Files("X.TXT").Size)
        Assert.Equal("TXT File", fso.GetFile(file).Type)
        Assert.Equal(folder, fso.GetFile(file).ParentFolder.Path)
        Assert.Null(fso.GetFolder("/").ParentFolder)
        Assert.False(IO.File.Exists(Path.Combine(Path.GetTempPath(), fso.GetTempName())))
        Assert.Equal("s1", fso.GetFolder(folder).SubFolders.Add("s1").Name)
        ' Copying onto a folder path puts the file inside it under its own name.
        fso.CopyFile(file, Path.Combine(folder, "s1"))
        Assert.True(fso.FileExists(Path.Combine(folder, "s1", "x.txt")))
        fso.DeleteFolder(Path.Combine(folder, "s1"))
        Assert.False(fso.FolderExists(Path.Combine(folder, "s1")))
        ' Only the last extension counts: "a.tar.gz" gives "gz" and "a.tar". The temp folder path
        ' comes back without its trailing "/".
        Assert.Equal("gz", fso.GetExtensionName("a.tar.gz"))
        Assert.Equal("a.tar", fso.GetBaseName("a.tar.gz"))
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), fso.GetSpecialFolder(Scripting.SpecialFolderConst.TemporaryFolder).Path)
    End Sub

    <Fact>
    Public Sub WildcardsWorkOnBackslashPaths()
        fso.CreateFolder(folder)
        IO.File.WriteAllText(Path.Combine(folder, "x.txt"), "abc")
        For Each name In {"s1", "s2", "t"}
            fso.CreateFolder(Path.Combine(folder, name))
        Next
        ' Backslash paths are accepted, with wildcards in the last part. A trailing backslash on
        ' the target copies or moves into that folder. "s*" copies s1 and s2 into t, and
        ' DeleteFolder "s*" later removes both, leaving t empty.
        Dim windowsFolder As String = folder.Replace("/", "\")
        fso.CopyFile(windowsFolder & "\*.txt", windowsFolder & "\s1\")
        fso.MoveFile(windowsFolder & "\s1\*.txt", windowsFolder & "\s2\")
        Assert.True(IO.File.Exists(Path.Combine(folder, "s2", "x.txt")))
        fso.CopyFolder(windowsFolder & "\s*", windowsFolder & "\t\")
        Assert.True(IO.File.Exists(Path.Combine(folder, "t", "s2", "x.txt")))
        fso.DeleteFile(windowsFolder & "\t\s2\*.txt")
        fso.DeleteFolder(windowsFolder & "\t\s*")
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(folder, "t")))

        ' The paths that BuildPath and Folder.Path give here use "/".
        fso.CopyFile(fso.BuildPath(folder, "*.txt"), fso.GetFolder(Path.Combine(folder, "t")).Path & "/")
        Assert.True(IO.File.Exists(Path.Combine(folder, "t", "x.txt")))
        fso.CopyFolder(Path.Combine(folder, "s2"), Path.Combine(folder, "t") & "/")
        Assert.True(IO.File.Exists(Path.Combine(folder, "t", "s2", "x.txt")))
        fso.GetFolder(folder).CreateTextFile("infolder.txt").Close()
        Assert.True(IO.File.Exists(Path.Combine(folder, "infolder.txt")))
    End Sub

    <Fact>
    Public Sub DrivesListTheRoot()
        ' Exactly one drive, the root, is listed. An unknown drive letter raises 35601, while a
        ' Nothing key returns Nothing rather than raising.
        Assert.Equal(1, fso.Drives.Count)
        Dim drive As VB6Drive = fso.GetDrive("/")
        Assert.Equal(Scripting.DriveTypeConst.Fixed, drive.DriveType)
        Assert.True(drive.IsReady)
        Assert.True(drive.TotalSize >= drive.FreeSpace)
        Assert.Equal("/", drive.RootFolder.Path)
        Assert.Equal("/", drive.Path)
        Assert.Equal(35601, RaisedError(Function() fso.Drives("z")))
        Dim drives As VB6Drives = fso.Drives
        Assert.Null(drives(CStr(Nothing)))
    End Sub

    <Fact>
    Public Sub TextStreamsReadWhatWasWritten()
        fso.CreateFolder(folder)
        Dim file As String = Path.Combine(folder, "t.txt")
        Dim writer As VB6TextStream = fso.CreateTextFile(file)
        writer.WriteLine("ab")
        writer.Write("cd")
        ' A stream opened for writing can't read, so ReadLine raises 54.
        Assert.Equal(54, RaisedError(Function() writer.ReadLine()))
        writer.Close()
        Dim reader As VB6TextStream = fso.OpenTextFile(file)
        Assert.Equal("ab", reader.ReadLine())
        ' Line is the 1-based number of the next line, 2 after one ReadLine. Appending "e" makes
        ' the file "ab", a line break, then "cde".
        Assert.Equal(2, reader.Line)
        Assert.Equal("c", reader.Read(1))
        Assert.Equal("d", reader.ReadAll())
        Assert.True(reader.AtEndOfStream)
        reader.Close()
        Dim appender As VB6TextStream = fso.OpenTextFile(file, Scripting.IOMode.ForAppending)
        appender.Write("e")
        appender.Close()
        reader = fso.GetFile(file).OpenAsTextStream()
        reader.SkipLine()
        Assert.Equal("cde", reader.ReadAll())
        reader.Close()
        reader = fso.OpenTextFile(file)
        ' Read(2) stops exactly at the line end, so AtEndOfLine is true. Read(5) returns only the
        ' three characters left.
        Assert.Equal("ab", reader.Read(2))
        Assert.True(reader.AtEndOfLine)
        reader.SkipLine()
        Assert.Equal("cde", reader.Read(5))
        reader.Close()
        Dim wide As String = Path.Combine(folder, "w.txt")
        writer = fso.OpenTextFile(wide, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateTrue)
        writer.Write("q")
        writer.Close()
        ' TristateTrue writes UTF-16LE with the byte order mark FF FE. Appending in the same mode
        ' adds no second mark, so the text reads back as "qz". Opening a missing file raises 53.
        Assert.Equal(New Byte() {&HFF, &HFE, &H71, 0}, IO.File.ReadAllBytes(wide))
        writer = fso.GetFile(wide).OpenAsTextStream(Scripting.IOMode.ForAppending, Scripting.Tristate.TristateTrue)
        writer.Write("z")
        writer.Close()
        Assert.Equal("qz", IO.File.ReadAllText(wide))
        Assert.Equal(53, RaisedError(Function() fso.OpenTextFile(Path.Combine(folder, "missing.txt"))))
    End Sub

    <Fact>
    Public Sub FixedStringsAndStringBuildersKeepVB6Lengths()
        ' A fixed string pads a shorter value with spaces to its length, so "ab" becomes "ab   ".
        ' StringBuilder6 accepts += and &= and converts with CStr and Len6.
        Dim fixedText As New VB6FixedString(5)
        fixedText.Value = "ab"
        Assert.Equal("ab   ", fixedText.Value)
        Dim builder As New StringBuilder6
        builder += "ab"
        builder &= "cd"
        Assert.Equal("abcd", CStr(builder))
        Assert.Equal(4, Len6(builder))
    End Sub
End Class
