' Wraps VB.Dir so that a directory listing can begin with the "." and ".." entries. The call with
' a pattern gets the first match from VB.Dir and starts a fresh per-thread queue. The result
' becomes "." and the queue holds ".." and the real first match when four conditions hold:
' directories are requested, the resolved root exists, it is not a drive root, and the pattern is
' empty or of the "*.*" form. Each parameterless call empties that queue before asking VB.Dir for
' further matches, so the pattern call must come first on the thread.
Imports System.IO
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    <ThreadStatic> Private dirQueue As Queue(Of String)
    Public Function Dir6(objPathName As Object, Optional attributes As FileAttribute = VB.FileAttribute.Normal) As String
        objPathName = GetDefaultMember6(objPathName)
        ' get result of 1st Dir
        Dim pathName As String = FixNullString0(objPathName)
        Dim result As String = FixNullString(VB.Dir(pathName, attributes))
        ' init enumeration
        dirQueue = New Queue(Of String)
        ' determine root path
        Dim fileSpec As String = Path.GetFileName(pathName)
        ' The root is the directory part of the pattern, made absolute. A pattern with no
        ' directory part lists the current directory.
        If Not String.IsNullOrEmpty(pathName) Then
            pathName = Path.GetDirectoryName(pathName)
        End If
        If pathName Is Nothing Then pathName = ""
        If pathName.Length > 0 Then
            pathName = Path.GetFullPath(pathName)
        Else
            pathName = Directory.GetCurrentDirectory()
        End If
        ' handle Attributes
        If ((attributes And VB.FileAttribute.Directory) <> 0 _
            AndAlso Directory.Exists(pathName) _
            AndAlso Not Regex.IsMatch(pathName, "^\p{L}:\\?$")) _
        Then
            ' The pattern test accepts "*.", "*.*" and "*..", but not "*.txt", so a filtered
            ' listing gets no "." or ".." entries.
            If String.IsNullOrEmpty(fileSpec) OrElse Regex.IsMatch(fileSpec, "^\*\.+\*?$") Then
                dirQueue.Enqueue("..")
                dirQueue.Enqueue(result)
                result = "."
            End If
        End If
        ' result
        Return result
    End Function

    Public Function Dir6() As String
        If dirQueue IsNot Nothing AndAlso dirQueue.Count > 0 Then
            Return dirQueue.Dequeue()
        Else
            Return FixNullString(VB.Dir())
        End If
    End Function

End Module
