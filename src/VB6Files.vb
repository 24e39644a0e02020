Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Provides properties and methods for enumerating <c>File</c> objects.
''' </summary>
<VB6Object("Scripting.Files", DefaultMember:="Item")>
Public Class VB6Files
    Inherits VB6CaseInsensitiveReadOnlyCollection(Of VB6File)

    ''' <summary>
    ''' Initializes a new instance.
    ''' </summary>
    Friend Sub New(path As String)
        ' Only files directly inside the folder are listed, each keyed by its bare file name
        ' rather than its full path.
        For Each filePath In Directory.GetFiles(path)
            Me.Add(IO.Path.GetFileName(filePath), New VB6File(filePath))
        Next
    End Sub

End Class
