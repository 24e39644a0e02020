Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Provides methods for list of files and subfolders in a specified folder.
''' </summary>
<VB6Object("Scripting.FileSystemObject")>
Public Class VB6FileSystemObject

    ''' <summary>
    ''' Built on the first read of Drives; every later read on this object returns that same
    ''' instance.
    ''' </summary>
    Private m_Drives As VB6Drives = Nothing

    ''' <summary>
    ''' Initializes a new instance of the <see cref="VB6FileSystemObject"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Appends the name of a file or folder to an existing path.
    ''' </summary>
    Public Function BuildPath(path As String, name As String) As String
        ' Path.Combine returns the second part alone when it starts with a separator, so one
        ' leading separator is dropped first. For example, BuildPath("C:\a", "\b") gives
        ' "C:\a\b" rather than "\b".
        If name.StartsWith(IO.Path.DirectorySeparatorChar) Then
            name = name.Substring(1)
        End If

        Return IO.Path.Combine(path, name)
    End Function

    ''' <summary>
    ''' Copies one or more files from one location to another.
    ''' </summary>
    Public Sub CopyFile(source As String, destination As String, Optional overWriteFiles As Boolean = True)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        ' When source holds wildcards, folderPath and searchString receive the folder to
        ' search and the pattern used below.
        If FsoHelpers.ContainsWildcards(source, folderPath, searchString) Then
            ' Only the top level of folderPath is matched; files in subfolders are never
            ' copied.
            Dim files = My.Computer.FileSystem.GetFiles(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If files.Count > 0 Then
                For Each filePath In files
                    ' With wildcards, destination is always treated as a folder and each file
                    ' keeps its own name. Files are copied one at a time, so a failure part
                    ' way leaves the earlier copies in place.
                    System.IO.File.Copy(filePath, Path.Combine(destination, Path.GetFileName(filePath)), overWriteFiles)
                Next
            Else
                ' An empty match raises the classic VB "File not found" error (53) instead of
                ' doing nothing.
                Err.Raise(53)
            End If
        Else
            ' If destination is an existing folder, the file goes into it under its source
            ' name; otherwise destination is the full target file path.
            If FsoHelpers.IsFolder(destination) Then
                destination = Path.Combine(destination, Path.GetFileName(source))
            End If
            ' With overWriteFiles False, File.Copy throws an IOException when the target file
            ' already exists.
            System.IO.File.Copy(source, destination, overWriteFiles)
        End If
    End Sub

    ''' <summary>
    ''' Recursively copies a folder and its contents (including files and subfolders) from one location to another.
    ''' </summary>
    Public Sub CopyFolder(source As String, destination As String, Optional overWriteFiles As Boolean = True)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        If FsoHelpers.ContainsWildcards(source, folderPath, searchString) Then
            Dim folders = My.Computer.FileSystem.GetDirectories(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If folders.Count > 0 Then
                For Each folder In folders
                    ' Each matched folder's name is appended to destination. The runtime gives the
                    ' matched path with the system's own separator, so its name is taken as
                    ' CopyFile takes a file's.
                    My.Computer.FileSystem.CopyDirectory(folder, Path.Combine(destination, Path.GetFileName(folder)), overWriteFiles)
                Next
            Else
                ' An empty folder match raises the classic VB "Path not found" error (76).
                Err.Raise(76)
            End If
        Else
            ' Without wildcards, destination names the copy itself, unless it ends in a path
            ' separator: then it names the folder to copy into, under the source's name.
            If destination.EndsWith("\") OrElse destination.EndsWith("/") Then destination = Path.Combine(destination, New DirectoryInfo(source).Name)
            My.Computer.FileSystem.CopyDirectory(source, destination, overWriteFiles)
        End If
    End Sub

    ''' <summary>
    ''' Creates a folder.
    ''' </summary>
    Public Function CreateFolder(path As String) As VB6Folder
        ' An existing folder raises the classic VB "File already exists" error (58), so the
        ' returned object always refers to a folder created by this call.
        If Directory.Exists(path) Then
            Err.Raise(58)
        Else
            Directory.CreateDirectory(path)
        End If
        Return New VB6Folder(path)
    End Function

    ''' <summary>
    ''' Creates a specified file name and returns a <see cref="VB6TextStream"/> that can be used to read from or write to the file.
    ''' </summary>
    Public Function CreateTextFile(fileName As String, Optional overwrite As Boolean = True, Optional unicode As Boolean = False) As VB6TextStream
        Dim textStream As New VB6TextStream()
        textStream.CreateTextFile(fileName, overwrite, unicode)
        Return textStream
    End Function

    ''' <summary>
    ''' Deletes a specified file.
    ''' </summary>
    Public Sub DeleteFile(fileSpec As String, Optional force As Boolean = False)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        If FsoHelpers.ContainsWildcards(fileSpec, folderPath, searchString) Then
            Dim files = My.Computer.FileSystem.GetFiles(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If files.Count > 0 Then
                For Each filePath In files
                    ' force is passed on for every matched file. An error on one file stops
                    ' the loop, and the earlier deletions stay done.
                    FsoHelpers.DeleteFile(filePath, force)
                Next
            Else
                ' Same "File not found" error (53) as CopyFile when nothing matches.
                Err.Raise(53)
            End If
        Else
            FsoHelpers.DeleteFile(fileSpec, force)
        End If
    End Sub

    ''' <summary>
    ''' Recursively deletes a specified folder and its contents.
    ''' </summary>
    Public Sub DeleteFolder(fileSpec As String, Optional force As Boolean = False)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        If FsoHelpers.ContainsWildcards(fileSpec, folderPath, searchString) Then
            ' Unlike the other wildcard operations, an empty folder match is ignored here and
            ' raises no error.
            Dim folders = My.Computer.FileSystem.GetDirectories(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If folders.Count > 0 Then
                For Each folder In folders
                    FsoHelpers.DeleteFolder(folder, force)
                Next
            End If
        Else
            FsoHelpers.DeleteFolder(fileSpec, force)
        End If
    End Sub

    ''' <summary>
    ''' Returns the collection of the available drives.
    ''' </summary>
    Public ReadOnly Property Drives() As VB6Drives
        Get
            If (m_Drives Is Nothing) Then m_Drives = New VB6Drives()
            Return m_Drives
        End Get
    End Property

    ''' <summary>
    ''' Returns a <see cref="Boolean"/> value that indicates whether a specified drive exists.
    ''' </summary>
    Public Function DriveExists(driveSpec As String) As Boolean
        ' The spec is upper-cased and completed to the "X:\" form that
        ' Environment.GetLogicalDrives returns, because Array.IndexOf compares strings
        ' case-sensitively. Both "c" and "c:" become "C:\"; a longer spec must match an entry
        ' exactly.
        Dim drive As String = driveSpec.ToUpper()
        If drive.Length = 1 Then
            drive &= ":\"
        ElseIf drive.Length = 2 Then
            drive &= "\"
        End If
        Return Array.IndexOf(Environment.GetLogicalDrives, drive) > -1
    End Function

    ''' <summary>
    ''' Returns a <see cref="Boolean"/> value that indicates whether a specified file exists.
    ''' </summary>
    Public Function FileExists(fileSpec As String) As Boolean
        ' VB6 Behaviour
        ' https://www.tek-tips.com/viewthread.cfm?qid=605364
        Return File.Exists(VB6Support.FixNullString0(fileSpec))
    End Function

    ''' <summary>
    ''' Returns a <see cref="Boolean"/> value that indicates whether a specified folder exists.
    ''' </summary>
    Public Function FolderExists(folderSpec As String) As Boolean
        Return Directory.Exists(folderSpec)
    End Function

    ''' <summary>
    ''' Returns a complete and unambiguous path.
    ''' </summary>
    Public Function GetAbsolutePathName(path As String) As String
        ' Relative paths resolve against the process current directory at call time.
        Return My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.CurrentDirectory, path)
    End Function

    ''' <summary>
    ''' Returns the base name of a specified file or folder.
    ''' </summary>
    Public Function GetBaseName(path As String) As String
        ' Only the last extension is removed: "a.tar.gz" gives "a.tar".
        Return IO.Path.GetFileNameWithoutExtension(path)
    End Function

    ''' <summary>
    ''' Returns a <c>Drive</c> object corresponding to the drive in a specified path.
    ''' </summary>
    Public Function GetDrive(driveSpec As String) As VB6Drive
        Return New VB6Drive(driveSpec)
    End Function

    ''' <summary>
    ''' Returns a string containing the drive name of a specified path.
    ''' </summary>
    Public Function GetDriveName(path As String) As String
        ' Only a leading letter and colon count as a drive. "c:\dir" gives "C:", while a UNC
        ' path or a path shorter than two characters gives "".
        If (path.Length < 2) Then Return ""
        Dim drive As String = path.Substring(0, 2)
        Return Functions.IIF(Of String)(drive.EndsWith(":"), drive.ToUpper(), "")
    End Function

    ''' <summary>
    ''' Returns the extension name for the last file in a path.
    ''' </summary>
    Public Function GetExtensionName(path As String) As String
        ' GetExtension includes the dot, e.g. ".txt", and returns Nothing or "" when there is
        ' none; both of those cases yield "".
        Dim extension As String = IO.Path.GetExtension(path)
        If String.IsNullOrEmpty(extension) Then Return ""
        ' VB6 Emulation: Return only the extension and skip the dot.
        Return extension.Substring(1)
    End Function

    ''' <summary>
    ''' Returns a <c>File</c> object corresponding to the file in a specified path.
    ''' </summary>
    Public Function GetFile(filePath As String) As VB6File
        Return New VB6File(filePath)
    End Function

    ''' <summary>
    ''' Returns the name of the last file or folder in a specified path.
    ''' </summary>
    Public Function GetFileName(path As String) As String
        Return IO.Path.GetFileName(path)
    End Function

    ''' <summary>
    ''' Returns a string containing the file version for a file as contained in the file's header.
    ''' </summary>
    Public Function GetFileVersion(fileName As String) As String
        ' A missing file yields "" rather than an error.
        If Not File.Exists(fileName) Then
            Return ""
        End If

        ' The version is built from the numeric parts, not from the FileVersion string, which
        ' can hold free text.
        Dim info = FileVersionInfo.GetVersionInfo(fileName)

        ' VB6 format is <Major>.<Minor>.<Build>.<Revision> (exactly 4 parts)
        Dim version As String = $"{info.FileMajorPart}.{info.FileMinorPart}.{info.FileBuildPart.ToString()}.{info.FilePrivatePart.ToString()}"

        ' VB6 returns an empty string if version number is zero.
        Return If(version = "0.0.0.0", "", version)
    End Function

    ''' <summary>
    ''' Returns a <c>Folder</c> object corresponding to the folder in a specified path.
    ''' </summary>
    Public Function GetFolder(folderPath As String) As VB6Folder
        Return New VB6Folder(folderPath)
    End Function

    ''' <summary>
    ''' Returns the parent folder name.
    ''' </summary>
    Public Function GetParentFolderName(path As String) As String
        Return My.Computer.FileSystem.GetParentPath(path)
    End Function

    ''' <summary>
    ''' Returns the special folder object corresponding to the specified special folder constant.
    ''' </summary>
    Public Function GetSpecialFolder(SpecialFolder As Scripting.SpecialFolderConst) As VB6Folder
        ' Any other constant leaves folderPath empty, and DirectoryInfo rejects an empty path
        ' with an ArgumentException.
        Dim folderPath As String = ""
        Select Case SpecialFolder
            Case Scripting.SpecialFolderConst.WindowsFolder
                ' The Windows folder is taken as the parent of the system folder, e.g.
                ' "C:\Windows\System32" gives "C:\Windows".
                folderPath = My.Computer.FileSystem.GetParentPath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
            Case Scripting.SpecialFolderConst.SystemFolder
                folderPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
            Case Scripting.SpecialFolderConst.TemporaryFolder
                folderPath = My.Computer.FileSystem.SpecialDirectories.Temp
        End Select
        Return New VB6Folder(folderPath)
    End Function

    ''' <summary>
    ''' Returns a file stream corresponding to the standard input, standard output, or standard error streams.
    ''' </summary>
    <Obsolete("GetStandardStream method isn't supported. This replacement property always returns Nothing. Use the System.Console class if you're authoring a console application.")>
    <VB6Annotation(WarningID:=VB6WarningID.FileSystemObject_GetStandardStream)>
    Public Function GetStandardStream(standardStreamType As Scripting.StandardStreamTypes, Optional unicode As Boolean = False) As VB6TextStream
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a randomly generated temporary file name.
    ''' </summary>
    Public Function GetTempName() As String
        ' Path.GetTempFileName creates a zero-byte file in the temp folder; only its name is
        ' returned, and the file is removed again.
        Dim tempFile As String = Path.GetTempFileName()
        File.Delete(tempFile)
        Return Path.GetFileName(tempFile)
    End Function

    ''' <summary>
    ''' Moves one or more files from one folder to another.
    ''' </summary>
    Public Sub MoveFile(source As String, destination As String)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        If FsoHelpers.ContainsWildcards(source, folderPath, searchString) Then
            Dim files = My.Computer.FileSystem.GetFiles(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If files.Count > 0 Then
                For Each filePath In files
                    ' File.Move is given no overwrite option, so an existing target file makes
                    ' it throw an IOException.
                    File.Move(filePath, Path.Combine(destination, Path.GetFileName(filePath)))
                Next
            Else
                ' No match raises "File not found" (53).
                Err.Raise(53)
            End If
        Else
            ' Same destination rule as CopyFile.
            If FsoHelpers.IsFolder(destination) Then
                destination = Path.Combine(destination, Path.GetFileName(source))
            End If
            File.Move(source, destination)
        End If
    End Sub

    ''' <summary>
    ''' Moves a specified folder and its contents from one location to another.
    ''' </summary>
    Public Sub MoveFolder(source As String, destination As String)
        Dim folderPath As String = ""
        Dim searchString As String = ""
        If FsoHelpers.ContainsWildcards(source, folderPath, searchString) Then
            Dim folders = My.Computer.FileSystem.GetDirectories(folderPath, FileIO.SearchOption.SearchTopLevelOnly, searchString)
            If folders.Count > 0 Then
                For Each folder In folders
                    My.Computer.FileSystem.MoveDirectory(folder, Path.Combine(destination, Path.GetFileName(folder)))
                Next
            Else
                ' No match raises "Path not found" (76).
                Err.Raise(76)
            End If
        Else
            ' If destination exists, the folder moves into it under its own name; otherwise
            ' destination becomes the folder's new full path. Folder.Move relies on this rule.
            If Directory.Exists(destination) Then
                destination = Path.Combine(destination, New DirectoryInfo(source).Name)
            End If
            My.Computer.FileSystem.MoveDirectory(source, destination)
        End If
    End Sub

    ''' <summary>
    ''' Opens a specified file and returns a <see cref="VB6TextStream"/> object that can be used to read from, write to, or append to the file.
    ''' </summary>
    Public Function OpenTextFile(fileName As String, Optional ioMode As Scripting.IOMode = Scripting.IOMode.ForReading, Optional create As Boolean = False, Optional format As Scripting.Tristate = Scripting.Tristate.TristateFalse) As VB6TextStream
        Dim textStream As New VB6TextStream()
        ' The defaults open the file for reading, without creating it, in non-Unicode format.
        textStream.OpenTextFile(fileName, ioMode, create, format)
        Return textStream
    End Function

    ''' <summary>
    ''' Converts a <see cref="VB6Variant"/> to a <c>FileSystemObject</c> object.
    ''' </summary>
    Public Shared Widening Operator CType(var As VB6Variant) As VB6FileSystemObject
        Return VB6Variant.ConvertToType(Of VB6FileSystemObject)(var)
    End Operator

    ''' <summary>
    ''' Converts a <c>FileSystemObject</c> object to a <see cref="VB6Variant"/>.
    ''' </summary>
    Public Shared Widening Operator CType(obj As VB6FileSystemObject) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

End Class
