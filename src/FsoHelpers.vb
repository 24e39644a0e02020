' Splits paths and detects wildcards, deletes files and folders while turning .NET exceptions into
' VB runtime errors through Err.Raise, converts between .NET FileAttributes and
' Scripting.FileAttribute, and sums folder sizes recursively. The helpers are stateless Shared
' methods; ContainsWildcards relies on ExtractPathAndFileName for its split.
Imports System.IO

Friend Class FsoHelpers

	''' <summary>
	''' Returns False without assigning sourceFolder or wildcards when source has no * or ?.
	''' Otherwise it splits at the last backslash or slash, so "C:\tmp\*.txt" gives "C:\tmp\" and "*.txt".
	''' </summary>
	Public Shared Function ContainsWildcards(ByVal source As String, ByRef sourceFolder As String, ByRef wildcards As String) As Boolean
		' Wildcards anywhere in the path count, so "C:\t*\a.txt" returns True and splits into
		' "C:\t*\" and "a.txt".
		If Not source.Contains("*") AndAlso Not source.Contains("?") Then
			Return False
		Else
			ExtractPathAndFileName(source, sourceFolder, wildcards)
			Return True
		End If
	End Function

	Public Shared Sub DeleteFile(filePath As String, force As Boolean)
		' Catch order matters: DirectoryNotFoundException and PathTooLongException derive from
		' IOException, so they must come before its catch or they would raise 55 instead.
		Try
			File.Delete(filePath)

		Catch ex As ArgumentException
			' This catch also takes ArgumentNullException, so a Nothing path raises 52.
			Err.Raise(52)

		Catch ex As DirectoryNotFoundException
			Err.Raise(53)

		Catch ex As NotSupportedException
			Err.Raise(52)

		Catch ex As PathTooLongException
			Err.Raise(52)

		Catch ex As IOException
			Err.Raise(55) ' Could be file in use, directory not empty,...

		Catch ex As UnauthorizedAccessException
			Err.Raise(70)

		Catch ex As Exception
			Err.Raise(70)

		End Try
	End Sub

	Public Shared Sub DeleteFolder(folderPath As String, force As Boolean)
		Try
			' Passing True also deletes every file and subfolder inside the folder.
			Directory.Delete(folderPath, True)

		Catch ex As ArgumentException
			Err.Raise(52)

		Catch ex As DirectoryNotFoundException
			Err.Raise(53)

		Catch ex As PathTooLongException
			Err.Raise(52)

		Catch ex As IOException
			Err.Raise(55) ' Could be file in use, directory not empty,...

		Catch ex As UnauthorizedAccessException
			Err.Raise(70)

		Catch ex As Exception
			Err.Raise(70)

		End Try
	End Sub

	Public Shared Sub ExtractPathAndFileName(ByVal source As String, ByRef path As String, ByRef fileName As String)
		' With no backslash or slash, index is -1, so path is empty and fileName is the whole source.
		Dim index As Integer = source.LastIndexOfAny({"\"c, "/"c})
		' The path keeps its trailing separator. A source that ends in one, such as "C:\tmp\",
		' gives that whole string as path and an empty fileName.
		path = source.Substring(0, index + 1)
		fileName = source.Substring(index + 1)
	End Sub

	Public Shared Function FromNetFileAttributes(value As FileAttributes) As Scripting.FileAttribute
		' Only these six flags carry over; any other .NET flag, such as Temporary, is dropped.
		Dim attributes As Scripting.FileAttribute = Scripting.FileAttribute.Normal

		If (value And FileAttributes.Archive) = FileAttributes.Archive Then attributes = attributes Or Scripting.FileAttribute.Archive
		If (value And FileAttributes.Compressed) = FileAttributes.Compressed Then attributes = attributes Or Scripting.FileAttribute.Compressed
		If (value And FileAttributes.Directory) = FileAttributes.Directory Then attributes = attributes Or Scripting.FileAttribute.Directory
		If (value And FileAttributes.Hidden) = FileAttributes.Hidden Then attributes = attributes Or Scripting.FileAttribute.Hidden
		If (value And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then attributes = attributes Or Scripting.FileAttribute.ReadOnly
		If (value And FileAttributes.System) = FileAttributes.System Then attributes = attributes Or Scripting.FileAttribute.System

		Return attributes
	End Function

	Public Shared Function GetFileDescription(ByVal path As String) As String
		' Windows names a type it doesn't know by its extension: "TXT File", or "File" with none.
		Dim extension As String = IO.Path.GetExtension(path).TrimStart("."c).ToUpper()
		Return If(extension = "", "File", extension & " File")
	End Function

	Public Shared Function GetFolderSize(ByVal path As String) As Long
		' Sums the file lengths in path and, through recursion, in every subfolder. An empty
		' folder gives 0. Exceptions from GetFiles or GetDirectories reach the caller uncaught.
		Dim size As Long = 0
		Dim info As DirectoryInfo = New DirectoryInfo(path)

		For Each fileInfo As FileInfo In info.GetFiles
			size += fileInfo.Length
		Next

		For Each folderInfo As DirectoryInfo In info.GetDirectories
			size += GetFolderSize(folderInfo.FullName)
		Next

		Return size
	End Function

	Public Shared Function IsFolder(ByVal path As String) As Boolean
		' Both a file path and a missing path return False.
		Return Directory.Exists(path)
	End Function

	Public Shared Function ToNetFileAttributes(value As Scripting.FileAttribute) As FileAttributes
		' The result always keeps FileAttributes.Normal. Hidden and ReadOnly, for example, give
		' Normal Or Hidden Or ReadOnly.
		Dim attributes As FileAttributes = FileAttributes.Normal

		If (value And Scripting.FileAttribute.Archive) = Scripting.FileAttribute.Archive Then attributes = attributes Or FileAttributes.Archive
		If (value And Scripting.FileAttribute.Compressed) = Scripting.FileAttribute.Compressed Then attributes = attributes Or FileAttributes.Compressed
		If (value And Scripting.FileAttribute.Directory) = Scripting.FileAttribute.Directory Then attributes = attributes Or FileAttributes.Directory
		If (value And Scripting.FileAttribute.Hidden) = Scripting.FileAttribute.Hidden Then attributes = attributes Or FileAttributes.Hidden
		If (value And Scripting.FileAttribute.ReadOnly) = Scripting.FileAttribute.ReadOnly Then attributes = attributes Or FileAttributes.ReadOnly
		If (value And Scripting.FileAttribute.System) = Scripting.FileAttribute.System Then attributes = attributes Or FileAttributes.System

		Return attributes
	End Function

End Class
