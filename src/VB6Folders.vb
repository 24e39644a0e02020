Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Provides properties and methods for enumerating <c>Folder</c> objects.
''' </summary>
<VB6Object("Scripting.Folders", DefaultMember:="Item")>
Public Class VB6Folders
    Inherits VB6CaseInsensitiveReadOnlyCollection(Of VB6Folder)

    ''' <summary>
    ''' Kept so Add can create new folders under this parent.
    ''' </summary>
    Private FolderPath As String

    ''' <summary>
    ''' Initializes a new instance.
    ''' </summary>
    Friend Sub New(path As String)
        FolderPath = path
        ' Only direct subfolders are listed, each keyed by its bare name.
        For Each subFolderPath In Directory.GetDirectories(path)
            Me.Add(IO.Path.GetFileName(subFolderPath), New VB6Folder(subFolderPath))
        Next
    End Sub

    ''' <summary>
    ''' Creates a new folder and adds it to the <c>Folders</c> collection.
    ''' </summary>
    Public Overloads Function Add(folderName As String) As VB6Folder
        Dim newFolderPath As String = IO.Path.Combine(Me.FolderPath, folderName)
        ' An existing folder raises the classic VB "File already exists" error (58).
        If Directory.Exists(newFolderPath) Then
            Err.Raise(58)
        Else
            Directory.CreateDirectory(newFolderPath)
        End If
        ' The new folder is added to this collection and returned.
        Dim newFolder As New VB6Folder(newFolderPath)
        Me.Add(IO.Path.GetFileName(newFolderPath), newFolder)
        Return newFolder
    End Function

    ''' <summary>
    ''' Converts a <see cref="VB6Variant"/> to a <c>Folders</c> object.
    ''' </summary>
    Public Shared Widening Operator CType(var As VB6Variant) As VB6Folders
        Return VB6Variant.ConvertToType(Of VB6Folders)(var)
    End Operator

    ''' <summary>
    ''' Converts a <c>Folders</c> object to a <see cref="VB6Variant"/>.
    ''' </summary>
    Public Shared Widening Operator CType(obj As VB6Folders) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

End Class
