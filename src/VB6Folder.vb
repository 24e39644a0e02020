Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Provides properties, methods, and events for manipulating folders. Use the <c>Folder</c> object and its properties
''' to obtain information about a folder or to move, copy, rename, or delete a folder.
''' </summary>
<VB6Object("Scripting.Folder", DefaultMember:="Path")>
Public Class VB6Folder

    ''' <summary>
    ''' Delete sets this to Nothing, and every member first calls EnsureFolderIsValid, which
    ''' then raises error 76. DirectoryInfo caches its data after the first read and this class
    ''' never calls Refresh, so later values may not reflect changes on disk.
    ''' </summary>
    Private m_FolderInfo As DirectoryInfo = Nothing

    ''' <summary>
    ''' Returns the attributes of a folder.
    ''' </summary>
    Public Property Attributes As Scripting.FileAttribute
        Get
            EnsureFolderIsValid()
            ' The helpers translate in both directions between the scripting attribute flags
            ' and .NET FileAttributes.
            Return FsoHelpers.FromNetFileAttributes(m_FolderInfo.Attributes)
        End Get
        Set(value As Scripting.FileAttribute)
            EnsureFolderIsValid()
            m_FolderInfo.Attributes = FsoHelpers.ToNetFileAttributes(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the creation date and time of the specified folder.
    ''' </summary>
    Public ReadOnly Property DateCreated As Date
        Get
            EnsureFolderIsValid()
            Return m_FolderInfo.CreationTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the date and time that the specified folder was last accessed.
    ''' </summary>
    Public ReadOnly Property DateLastAccessed As Date
        Get
            EnsureFolderIsValid()
            Return m_FolderInfo.LastAccessTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the date and time that the specified folder was last modified.
    ''' </summary>
    Public ReadOnly Property DateLastModified As Date
        Get
            EnsureFolderIsValid()
            Return m_FolderInfo.LastWriteTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the drive letter of the drive on which the specified folder resides.
    ''' </summary>
    Public ReadOnly Property Drive As VB6Drive
        Get
            EnsureFolderIsValid()
            ' Root.Name is the root of the full path, e.g. "C:\" for "C:\data\logs".
            Return New VB6Drive(m_FolderInfo.Root.Name)
        End Get
    End Property

    ''' <summary>
    ''' Returns a <c>Files</c> collection consisting of all <c>File</c> objects contained in the specified folder, 
    ''' including those with hidden and system file attributes set.
    ''' </summary>
    Public ReadOnly Property Files As VB6Files
        Get
            EnsureFolderIsValid()
            ' A new collection is built on each read, listing the files present at that
            ' moment.
            Return New VB6Files(Me.Path)
        End Get
    End Property

    ''' <summary>
    ''' Returns <see langword="true"/> if the folder is the root folder.
    ''' </summary>
    Public ReadOnly Property IsRootFolder As Boolean
        Get
            EnsureFolderIsValid()
            ' DirectoryInfo.Parent is Nothing only for a root such as "C:\".
            Return m_FolderInfo.Parent Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of the specified folder.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            EnsureFolderIsValid()
            Return m_FolderInfo.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the folder object for the parent of the specified folder.
    ''' </summary>
    Public ReadOnly Property ParentFolder As VB6Folder
        Get
            EnsureFolderIsValid()
            ' A drive root has no parent.
            If m_FolderInfo.Parent Is Nothing Then Return Nothing
            Return New VB6Folder(m_FolderInfo.Parent.FullName)
        End Get
    End Property

    ''' <summary>
    ''' Returns the path for the specified folder.
    ''' </summary>
    Public ReadOnly Property Path As String
        Get
            EnsureFolderIsValid()
            ' FullName is absolute; a relative path given to the constructor is resolved
            ' against the current directory when the object is created.
            Return m_FolderInfo.FullName
        End Get
    End Property

    ''' <summary>
    ''' Returns the short name of the specified folder. This is the DOS 8.3 name (file name limited to 8 characters,
    ''' followed by a period and a three-character extension).
    ''' </summary>
    Public ReadOnly Property ShortName As String
        Get
            EnsureFolderIsValid()
            Dim root As String = ""
            Dim fileName As String = ""
            ' fileName receives the last part of the short path, which is the folder's own
            ' short name.
            FsoHelpers.ExtractPathAndFileName(ShortPath, root, fileName)
            Return fileName
        End Get
    End Property

    ''' <summary>
    ''' Returns the short path of the specified folder. This is the DOS 8.3 (TRUNCATE~1) style path.
    ''' </summary>
    Public ReadOnly Property ShortPath As String
        Get
            EnsureFolderIsValid()
            Return APIWrappers.GetShortFileName(m_FolderInfo.FullName)
        End Get
    End Property

    ''' <summary>
    ''' Returns the total size, in bytes, of all files and subfolders in the specified folder.
    ''' </summary>
    Public ReadOnly Property Size As Long
        Get
            EnsureFolderIsValid()
            ' The helper runs on every read; nothing is cached.
            Return FsoHelpers.GetFolderSize(m_FolderInfo.FullName)
        End Get
    End Property

    ''' <summary>
    ''' Returns a <c>Folders</c> collection consisting of all folders contained in the specified folder, 
    ''' including those with hidden and system file attributes set.
    ''' </summary>
    Public ReadOnly Property SubFolders As VB6Folders
        Get
            EnsureFolderIsValid()
            Return New VB6Folders(m_FolderInfo.FullName)
        End Get
    End Property

    ''' <summary>
    ''' Returns the type of the specified folder.
    ''' </summary>
    Public ReadOnly Property [Type] As String
        Get
            EnsureFolderIsValid()
            ' Non-root folders are always "File Folder". A root reports its drive type, and
            ' any unlisted type falls back to "Local Disk".
            If (Not Me.IsRootFolder) Then
                Return "File Folder"
            End If
            Select Case New VB6Drive(Me.Path).DriveType
                Case Scripting.DriveTypeConst.Removable
                    Return "Removable Disk"
                Case Scripting.DriveTypeConst.Fixed
                    Return "Local Disk"
                Case Scripting.DriveTypeConst.Remote
                    Return "Remote Disk"
                Case Scripting.DriveTypeConst.CDRom
                    Return "CD Drive"
                Case Else
                    Return "Local Disk"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance.
    ''' </summary>
    Friend Sub New(path As String)
        ' Existence isn't checked here; a missing path only fails when a member reads data
        ' from disk.
        Me.m_FolderInfo = New DirectoryInfo(path)
    End Sub

    ''' <summary>
    ''' Copies a folder from one location to another.
    ''' </summary>
    Public Sub Copy(destination As String, Optional overWriteFiles As Boolean = True)
        EnsureFolderIsValid()
        ' Me.Path holds no wildcards, so CopyFolder copies to destination itself. This object
        ' keeps referring to the source.
        With New VB6FileSystemObject()
            .CopyFolder(Me.Path, destination, overWriteFiles)
        End With
    End Sub

    ''' <summary>
    ''' Creates a specified file name and returns a <see cref="VB6TextStream"/> that can be used to read from or write to the file.
    ''' </summary>
    Public Function CreateTextFile(fileName As String, Optional overwrite As Boolean = True, Optional unicode As Boolean = False) As VB6TextStream
        ' The file is created in this folder.
        EnsureFolderIsValid()
        Dim textStream As VB6TextStream = New VB6TextStream()
        textStream.CreateTextFile(IO.Path.Combine(Me.Path, fileName), overwrite, unicode)
        Return textStream
    End Function

    ''' <summary>
    ''' Removes a folder and all its contents from disk.
    ''' </summary>
    Public Sub Delete(Optional force As Boolean = False)
        EnsureFolderIsValid()
        Dim fso As New VB6FileSystemObject()
        fso.DeleteFolder(Me.m_FolderInfo.FullName, force)
        ' Any further use of this instance raises error 76.
        m_FolderInfo = Nothing
    End Sub

    ''' <summary>
    ''' Ensures that the underlying folder isn't deleted or moved.
    ''' </summary>
    Private Sub EnsureFolderIsValid()
        If Me.m_FolderInfo Is Nothing Then Err.Raise(76)
    End Sub

    ''' <summary>
    ''' Moves a folder from one location to another.
    ''' </summary>
    Public Sub Move(destination As String)
        EnsureFolderIsValid()
        Dim fso As New VB6FileSystemObject()
        ' Existence is read before the move because the move itself creates destination. As in
        ' MoveFolder, it decides whether the folder ended up inside destination.
        Dim destinationExists As Boolean = Directory.Exists(destination)
        fso.MoveFolder(m_FolderInfo.FullName, destination)
        If destinationExists Then
            ' m_FolderInfo still holds the old location, so Name is the moved folder's own
            ' name.
            destination = IO.Path.Combine(destination, m_FolderInfo.Name)
        End If
        ' Re-points this object at the new location so later members act on the moved folder.
        m_FolderInfo = New DirectoryInfo(destination)
    End Sub

    ''' <summary>
    ''' Converts a <see cref="VB6Variant"/> to a <c>Folder</c> object.
    ''' </summary>
    Public Shared Widening Operator CType(var As VB6Variant) As VB6Folder
        Return VB6Variant.ConvertToType(Of VB6Folder)(var)
    End Operator

    ''' <summary>
    ''' Converts a <c>Folder</c> object to a <see cref="VB6Variant"/>.
    ''' </summary>
    Public Shared Widening Operator CType(obj As VB6Folder) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

    ''' <summary>
    ''' Returns a string representing the path of the folder.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Path
    End Function

End Class
