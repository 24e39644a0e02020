' Wraps an IO.FileInfo for one path and exposes it as a Scripting-style file object whose default
' member is its full path. Each member first calls EnsureFileIsValid, which raises error 53 once
' Delete has cleared the wrapped info; it does not check that the file exists on disk, so a
' missing file surfaces from FileInfo itself. Copy, Delete and Move delegate to a fresh
' VB6FileSystemObject, and Move then re-points the wrapper at the file's new location.
Imports DorteTia.VB6Library.Scripting

<VB6Object("Scripting.File", DefaultMember:=NameOf(VB6File.Path))>
Public Class VB6File

    ''' <summary>
    ''' Set by the constructor and becomes Nothing only after Delete, which turns every later member
    ''' call into error 53.
    ''' </summary>
    Private m_FileInfo As IO.FileInfo = Nothing

    Public Property Attributes As Scripting.FileAttribute
        Get
            EnsureFileIsValid()
            Return FsoHelpers.FromNetFileAttributes(m_FileInfo.Attributes)
        End Get
        Set(value As Scripting.FileAttribute)
            EnsureFileIsValid()
            m_FileInfo.Attributes = FsoHelpers.ToNetFileAttributes(value)
        End Set
    End Property

    Public ReadOnly Property DateCreated As Date
        Get
            EnsureFileIsValid()
            Return m_FileInfo.CreationTime
        End Get
    End Property

    Public ReadOnly Property DateLastAccessed As Date
        Get
            EnsureFileIsValid()
            Return m_FileInfo.LastAccessTime
        End Get
    End Property

    Public ReadOnly Property DateLastModified As Date
        Get
            EnsureFileIsValid()
            Return m_FileInfo.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property Drive As VB6Drive
        Get
            EnsureFileIsValid()
            ' The drive comes from the path root, so a file at C:\data\a.txt yields a drive for
            ' C:\.
            Return New VB6Drive(IO.Path.GetPathRoot(m_FileInfo.FullName))
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            EnsureFileIsValid()
            Return m_FileInfo.Name
        End Get
    End Property

    Public ReadOnly Property ParentFolder As VB6Folder
        Get
            EnsureFileIsValid()
            Return New VB6Folder(m_FileInfo.DirectoryName)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            EnsureFileIsValid()
            Return m_FileInfo.FullName
        End Get
    End Property

    Public ReadOnly Property ShortName As String
        Get
            EnsureFileIsValid()
            Dim folder As String = ""
            Dim name As String = ""
            ' Splits the short 8.3 path and returns only its name part; the folder part is
            ' discarded.
            FsoHelpers.ExtractPathAndFileName(ShortPath, folder, name)
            Return name
        End Get
    End Property

    Public ReadOnly Property ShortPath As String
        Get
            EnsureFileIsValid()
            Return APIWrappers.GetShortFileName(m_FileInfo.FullName)
        End Get
    End Property

    Public ReadOnly Property Size As Long
        Get
            EnsureFileIsValid()
            Return m_FileInfo.Length
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            EnsureFileIsValid()
            Return FsoHelpers.GetFileDescription(m_FileInfo.FullName)
        End Get
    End Property

    Friend Sub New(path As String)
        m_FileInfo = New IO.FileInfo(path)
    End Sub

    ''' <summary>
    ''' Overwriting defaults to True, and the wrapper keeps pointing at the source file afterwards.
    ''' </summary>
    Public Sub Copy(destination As String, Optional overWriteFiles As Boolean = True)
        EnsureFileIsValid()
        Dim fso As New VB6FileSystemObject
        fso.CopyFile(Me.Path, destination, overWriteFiles)
    End Sub

    Public Sub Delete(Optional force As Boolean = False)
        EnsureFileIsValid()
        Dim fso As New VB6FileSystemObject
        fso.DeleteFile(m_FileInfo.FullName, force)
        ' Cleared only after DeleteFile returns, so a failed delete leaves the object usable.
        m_FileInfo = Nothing
    End Sub

    Private Sub EnsureFileIsValid()
        ' Uses the same number as VB6Errors.FileNotFound but without a description.
        If m_FileInfo Is Nothing Then Err.Raise(53)
    End Sub

    Public Sub Move(destination As String)
        EnsureFileIsValid()
        Dim fso As New VB6FileSystemObject
        fso.MoveFile(m_FileInfo.FullName, destination)
        ' When the destination is a folder the file now sits inside it under its old name, so
        ' D:\archive becomes D:\archive\a.txt; m_FileInfo still holds the old name here because it
        ' is replaced only on the next line.
        If FsoHelpers.IsFolder(destination) Then
            destination = IO.Path.Combine(destination, m_FileInfo.Name)
        End If
        m_FileInfo = New IO.FileInfo(destination)
    End Sub

    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6File
        ' Both conversions go through the generic VB6Variant helpers, letting a file object be
        ' assigned to and from a variant.
        Return VB6Variant.ConvertToType(Of VB6File)(var)
    End Operator

    Public Shared Widening Operator CType(ByVal obj As VB6File) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6File)(obj)
    End Operator

    Public Function OpenAsTextStream(Optional ioMode As IOMode = IOMode.ForReading, Optional format As Scripting.Tristate = Scripting.Tristate.TristateFalse) As VB6TextStream
        EnsureFileIsValid()
        Dim ts As New VB6TextStream
        ' The stream opens the current full path; by default it reads with format TristateFalse.
        ts.OpenAsTextStream(m_FileInfo.FullName, ioMode, format)
        Return ts
    End Function

    Public Overrides Function ToString() As String
        ' Returns Path, so ToString also raises error 53 after Delete.
        Return Path
    End Function

End Class
