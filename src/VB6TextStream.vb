' Wraps one file as a script-style text stream. One of the Friend open methods must run first: it
' opens the FileStream and then builds either a reader or a writer for the requested mode. Every
' read also appends its text to a buffer, and Line and Column are worked out from that buffer.
' Reads raise error 54 when no reader exists, and writes raise it when no writer exists.
Imports System.IO

''' <summary>
''' Represents a VB6TextStream channel or textfile accessed by FileSystemObject
''' </summary>
<VB6Object("Scripting.TextStream")>
Public Class VB6TextStream
    Implements IDisposable

    ''' <summary>
    ''' The FileStream belongs to this object. Each open creates exactly one of the reader or the
    ''' writer, depending on the mode, and leaves the other as Nothing.
    ''' </summary>
    Private m_FileStream As FileStream = Nothing
    Private m_StreamReader As StreamReader = Nothing
    Private m_StreamWriter As StreamWriter = Nothing
    ''' <summary>
    ''' Holds all text read so far and is never cleared. Writes do not add to it, so Line and Column
    ''' only reflect reading.
    ''' </summary>
    Private m_Buffer As New System.Text.StringBuilder()

    Public ReadOnly Property AtEndOfLine As Boolean
        Get
            ' Peek gives -1 at end of stream, so this is True only when the next character is a
            ' carriage return (code 13) or a line feed (code 10).
            Dim nextChar As Integer = m_StreamReader.Peek()
            Return nextChar = 13 OrElse nextChar = 10 'PRQA S 2437 ' [Functions always return a value.]
        End Get
    End Property

    ''' <summary>
    ''' Like AtEndOfLine, this goes straight to the reader, so it needs a stream opened for reading.
    ''' </summary>
    Public ReadOnly Property AtEndOfStream As Boolean
        Get
            Return m_StreamReader.EndOfStream
        End Get
    End Property

    Public ReadOnly Property Column As Integer
        Get
            ' With NewLine as CR LF, a buffer of "ab" CR LF "cd" splits into "ab" and "cd". The
            ' last segment "cd" has length 2, so Column is 3.
            Dim lines As String() = System.Text.RegularExpressions.Regex.Split(m_Buffer.ToString(), System.Environment.NewLine)
            Dim currentLine As String = lines(lines.Length - 1)
            Return currentLine.Trim((Char.ConvertFromUtf32(10) + Char.ConvertFromUtf32(10)).ToCharArray()).Length + 1
        End Get
    End Property

    ''' <summary>
    ''' An empty buffer gives one segment, so Line is 1. Each NewLine that ReadLine appends adds one
    ''' more segment.
    ''' </summary>
    Public ReadOnly Property Line As Integer
        Get
            Return System.Text.RegularExpressions.Regex.Split(m_Buffer.ToString(), System.Environment.NewLine).Length
        End Get
    End Property

    Public Sub Close()
        m_FileStream.Close()
    End Sub

    ''' <summary>
    ''' Unicode selects UTF-16, and otherwise the system default encoding is used. Every mode except
    ''' ForReading gets a writer, and AutoFlush pushes each write to the FileStream at once.
    ''' </summary>
    Private Sub CreateStreamReaderAndWriter(ioMode As Scripting.IOMode, Optional unicode As Boolean = False)
        Dim textEncoding As System.Text.Encoding = Functions.IIf(Of System.Text.Encoding)(unicode, System.Text.Encoding.Unicode, System.Text.Encoding.Default)
        If ioMode <> Scripting.IOMode.ForReading Then
            m_StreamWriter = New StreamWriter(m_FileStream, textEncoding) With { .AutoFlush = True }
        Else
            m_StreamReader = New StreamReader(m_FileStream, textEncoding)
        End If
    End Sub

    ''' <summary>
    ''' If the file exists, overwrite False raises FileAlreadyExists. Otherwise the file is deleted
    ''' first, so that FileMode.CreateNew, which fails on an existing file, can succeed.
    ''' </summary>
    Friend Sub CreateTextFile(fileName As String, Optional overwrite As Boolean = True, Optional unicode As Boolean = False)
        If File.Exists(fileName) Then
            If overwrite = False Then
                VB6Errors.FileAlreadyExists(Nothing)
            Else
                FsoHelpers.DeleteFile(fileName, True)
            End If
        End If
        m_FileStream = File.Open(fileName, FileMode.CreateNew, FileAccess.Write, FileShare.None)
        CreateStreamReaderAndWriter(Scripting.IOMode.ForWriting, unicode)
    End Sub

    Private disposedValue As Boolean = False ' Detects redundant calls.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Close runs only on the first call, and later calls just set the flag again.
        If Not Me.disposedValue Then
            Close()
        End If
        Me.disposedValue = True
    End Sub

    ' Added by Visual Basic to implement the Dispose pattern correctly.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' A mode not matched below maps to zero, which is not a defined FileAccess member.
    ''' </summary>
    Private Function IOMode2FileAccess(mode As Scripting.IOMode) As FileAccess
        Dim unsupportedMode As FileAccess = CType(0, FileAccess)

        Dim result As FileAccess
        Select Case mode
            Case Scripting.IOMode.ForAppending : result = FileAccess.Write
            Case Scripting.IOMode.ForReading : result = FileAccess.Read
            Case Scripting.IOMode.ForWriting : result = FileAccess.Write
            Case Else : result = unsupportedMode
        End Select

        Return result
    End Function

    ''' <summary>
    ''' ForAppending ignores create, since Append opens the file at its end or creates it.
    ''' ForWriting without create uses Truncate, which needs an existing file and empties it.
    ''' </summary>
    Private Function IOMode2FileMode(mode As Scripting.IOMode, create As Boolean) As FileMode
        Dim unsupportedMode As FileMode = CType(0, FileMode)

        Dim result As FileMode
        Select Case mode
            Case Scripting.IOMode.ForAppending : result = FileMode.Append
            Case Scripting.IOMode.ForReading : result = Functions.IIf(Of FileMode)(create, FileMode.OpenOrCreate, FileMode.Open)
            Case Scripting.IOMode.ForWriting : result = Functions.IIf(Of FileMode)(create, FileMode.Create, FileMode.Truncate)
            Case Else : result = unsupportedMode
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Readers let others read the file at the same time. Writers and appenders lock it
    ''' exclusively.
    ''' </summary>
    Private Function IOMode2FileShare(mode As Scripting.IOMode) As FileShare
        Dim result As FileShare
        If mode = Scripting.IOMode.ForReading Then
            result = FileShare.Read
        Else
            result = FileShare.None
        End If

        Return result
    End Function

    ''' <summary>
    ''' Both conversions hand the work to VB6Variant, so a stream can pass through variant-typed
    ''' code.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6TextStream
        Return VB6Variant.ConvertToType(Of VB6TextStream)(var)
    End Operator

    Public Shared Widening Operator CType(ByVal obj As VB6TextStream) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6TextStream)(obj)
    End Operator

    ''' <summary>
    ''' Unlike OpenTextFile, nothing is checked up front, and create is always False. A missing file
    ''' therefore fails inside File.Open for reading or writing, while appending creates it.
    ''' </summary>
    Friend Sub OpenAsTextStream(fileName As String, Optional ioMode As Scripting.IOMode = Scripting.IOMode.ForReading, Optional format As Scripting.Tristate = Scripting.Tristate.TristateFalse)
        Dim openMode As FileMode = IOMode2FileMode(ioMode, create:=False)
        Dim openAccess As FileAccess = IOMode2FileAccess(ioMode)
        Dim openShare As FileShare = IOMode2FileShare(ioMode)
        m_FileStream = File.Open(fileName, openMode, openAccess, openShare)
        ' Only TristateTrue selects Unicode. Every other Tristate value uses the default encoding.
        CreateStreamReaderAndWriter(ioMode, format = Scripting.Tristate.TristateTrue) 'PRQA S 2888 ' [Default branches are allowed.]
    End Sub

    Friend Sub OpenTextFile(fileName As String, Optional ioMode As Scripting.IOMode = Scripting.IOMode.ForReading, Optional create As Boolean = False, Optional format As Scripting.Tristate = Scripting.Tristate.TristateFalse)
        ' A missing file without create raises the VB6 FileNotFound error before any open is
        ' attempted.
        If create = False AndAlso Not File.Exists(fileName) Then
            VB6Errors.FileNotFound(Nothing)
        End If

        Dim openMode As FileMode = IOMode2FileMode(ioMode, create)
        Dim openAccess As FileAccess = IOMode2FileAccess(ioMode)
        Dim openShare As FileShare = IOMode2FileShare(ioMode)
        m_FileStream = File.Open(fileName, openMode, openAccess, openShare)
        CreateStreamReaderAndWriter(ioMode, format = Scripting.Tristate.TristateTrue) 'PRQA S 2888 ' [Default branches are allowed.]
    End Sub

    Public Function Read(characters As Integer) As String
        ' This guard runs for streams opened for writing or appending, which have no reader.
        If m_StreamReader Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        ' A count of zero makes an empty array and returns an empty string.
        Dim c As Char() = New Char(characters - 1) {} 'PRQA S 2368
        ' Near the end fewer characters may be read; only those are returned.
        Dim count As Integer = m_StreamReader.Read(c, 0, characters)
        Dim result As String = New String(c, 0, count)
        m_Buffer.Append(result)
        Return result
    End Function

    Public Function ReadAll() As String
        If m_StreamReader Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        ' The whole remainder goes into the buffer, so Line and Column then describe the end of
        ' the file.
        Dim result As String = m_StreamReader.ReadToEnd()
        m_Buffer.Append(result)
        Return result
    End Function

    Public Function ReadLine() As String
        If m_StreamReader Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        ' ReadLine drops the line terminator, so NewLine is added back for Line. After reading "a"
        ' and "b", the buffer is "a" NewLine "b" NewLine, so Line is 3 and Column is 1.
        Dim result As String = m_StreamReader.ReadLine()
        m_Buffer.Append(result + System.Environment.NewLine)
        Return result
    End Function

    ''' <summary>
    ''' Skipped text goes through Read and ReadLine, so it still enters the buffer and moves Line
    ''' and Column forward.
    ''' </summary>
    Public Sub Skip(characters As Integer)
        Read(characters)
    End Sub

    Public Sub SkipLine()
        ReadLine()
    End Sub

    Public Sub Write(text As String)
        If m_StreamWriter Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        m_StreamWriter.Write(text)
    End Sub

    Public Sub WriteBlankLines(lines As Integer)
        If m_StreamWriter Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        Dim i As Integer
        ' One empty line is written per count, and zero or a negative count writes nothing.
        For i = 1 To lines
            WriteLine("")
        Next
    End Sub

    Public Sub WriteLine(Optional text As String = "")
        If m_StreamWriter Is Nothing Then
            Err.Raise(54) 'PRQA S 2815 ' [Manually adjusting Err object is not allowed.]
        End If

        ' The writer adds its own line terminator after the text.
        m_StreamWriter.WriteLine(text)
    End Sub
End Class
