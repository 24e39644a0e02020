Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
'''   A set of methods to control the operation of the migrated VB6 project.
''' </summary>
''' <remarks>
'''   They all depend on the presence of a fix file that has been prepared by the migration process
'''   for a specific purpose.
'''   <para>Fix files end with the extension "fixes" and contain any of the following lines:
'''   <example>AppendTrace = True|False</example>
'''   <example>AutoCollectLevel = &lt;level&gt;</example>
'''   <example>AxImpPattern1 = {*}.ocx|mscomct32.ocx</example>
'''   <example>AxImpPattern2 = lib*.ocx</example>
'''   <example>ButtonImageSize = &lt;size&gt;</example>
'''   <example>ConditionalBreakLevel = &lt;level&gt;</example>
'''   <example>DisabledPragmas = (?i:NullOperandIsError)</example>
'''   <example>FireballUsesENUS = True|False</example>
'''   <example>FrxFileEncoding  = iso-8859-1|default</example>
'''   <example>LoadFilesOnStartup = .*</example>
'''   <example>PrintFormUsesSize = True|False</example>
'''   <example>ProjectFileEncoding  = iso-8859-1|default</example>
'''   <example>ResFileEncoding  = iso-8859-1|default</example>
'''   <example>SaveIconsAsBitmap = True|False</example>
'''   <example>ShowTimeInLog = True|False</example>
'''   <example>TextFileEncoding = default</example>
'''   <example>TraceLevel = &lt;level&gt;</example></para></remarks>
Public Class DebugHelpers
  Const FIX_FILENAME_NAME As String = "VBMigrationPartner.fixes"
  ''' <summary>
  ''' Replaced in the shared constructor by a path under the folder from
  ''' GetVBMigrationPartnerFolder.
  ''' </summary>
  Private Shared FIX_FILENAME As String = "c:\VBMigrationPartner.fixes"

  Const TRACE_FILENAME_NAME As String = "VBMigrationPartner.trace"
  Private Shared TRACE_FILENAME As String = "C:\VBMigrationPartner.trace"

  Private Shared ValueDict As New StringDictionary(Of String)
  Private Shared m_DisabledPragmaRegex As Regex

  ''' <summary>
  ''' Runs once, before any member is used. Every fix is read from ValueDict, so a missing or
  ''' unreadable file leaves every setting at its default.
  ''' </summary>
  Shared Sub New()
    'if the fix file exists, read it and place key/value in dictionary
    Dim rootFolder As String = GetVBMigrationPartnerFolder()

    FIX_FILENAME = Path.Combine(rootFolder, FIX_FILENAME_NAME)
    TRACE_FILENAME = Path.Combine(rootFolder, TRACE_FILENAME_NAME)

    If File.Exists(FIX_FILENAME) Then
      'get all fixes
      Try
        Dim lines() As String = File.ReadAllLines(FIX_FILENAME)
        For ndx As Integer = 0 To lines.Length - 1
          ' The name stops before any spaces that precede the first "=", and the value is the rest
          ' of the line, trimmed. "TraceLevel = 3" gives name "TraceLevel" and value "3". Lines
          ' without "=" are skipped.
          Dim match As Match = Regex.Match(lines(ndx), "^(?<name>.+?)\s*=(?<value>.+)$", RegexOptions.IgnoreCase)
          ' The first occurrence of a name wins, and later duplicates are ignored.
          If match.Success AndAlso Not ValueDict.ContainsKey(match.Groups("name").Value) Then
            ValueDict.Add(match.Groups("name").Value, match.Groups("value").Value.Trim())
          End If
        Next
      Catch e As Exception

      End Try

      'delete or extend the output trace file
      Try
        ' Must run after the dictionary is filled, because AppendTrace reads it. This only happens
        ' when a fix file exists.
        If File.Exists(TRACE_FILENAME) Then
          If Not AppendTrace Then
            File.Delete(TRACE_FILENAME)
          Else
            ' Separator between runs: a newline, 100 dashes, then two newlines.
            File.AppendAllText(TRACE_FILENAME, String.Format("{0}{1}{0}{0}", Environment.NewLine, New String("-"c, 100)))
          End If
        End If
      Catch e As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  '''   Return true if a VB6 SplashScreen should be displayed on startup.
  ''' </summary>
  Public Shared ReadOnly Property SplashScreen As Boolean
    Get
      ' Any value other than "True" turns this off, even though the default is True.
      Return ReadFixValue("SplashScreen", True)
    End Get
  End Property

  ''' <summary>
  '''   Return true if the trace file should be appended.
  ''' </summary>
  Public Shared ReadOnly Property AppendTrace As Boolean
    Get
      Return ReadFixValue("AppendTrace", False)
    End Get
  End Property

  Public Shared ReadOnly Property AssemblyNoLock As Boolean
    Get
      Return ReadFixValue("AssemblyNoLocks", False)
    End Get
  End Property

  ''' <summary>
  '''   Return the level used by <see cref="ConditionalBreak" />. Defaults to 3.
  ''' </summary>
  Public Shared ReadOnly Property ConditionalBreakLevel As Integer
    Get
      Return ReadFixValue("ConditionalBreakLevel", 3)
    End Get
  End Property

  Public Shared ReadOnly Property DisableIsNot As Boolean
    Get
      Return ReadFixValue("DisableIsNot", False)
    End Get
  End Property

  ''' <summary>
  '''   Return the level at which the <see cref="GCCollect" /> method should be activated.
  ''' </summary>
  ''' <remarks>
  '''   Defaults to 0.
  ''' </remarks>
  Public Shared Function AutoCollectLevel() As Integer
    ' With the default 0, GCCollect at its default level 1 never collects.
    Return ReadFixValue("AutoCollectLevel", 0)
  End Function

  ''' <summary>
  '''   Return a string default used for the Resource Editor with a single or multiple
  '''   pattern(s) of .OCX/.DLL files and/or component names that should produce a typed wrapper
  '''   with "aximp".
  ''' </summary>
  Public Shared Function AxImpPattern(n As Integer, defaultPattern As String) As String
    Return ReadFixValue(String.Format("AxImpPattern{0}", n), defaultPattern)
  End Function

  ''' <summary>
  '''   Return the size of the button images in a toolbar to be used with VB controls.
  ''' </summary>
  Public Shared Function ButtonImageSize() As Integer
    Return ReadFixValue("ButtonImageSize", 0)
  End Function

  ''' <summary>
  '''   Trace the message and break into the debugger if a conditional break is enabled.
  ''' </summary>
  ''' <remarks>
  '''   This method allows to turn on or off several breakpoints at runtime, depending on the value
  '''   of the fix file.
  ''' </remarks>
  Public Shared Sub ConditionalBreak(level As Integer, message As String)
    Trace(level, message)
    If VB6SpecialMethods.ConditionalBreak(level) Then
      System.Diagnostics.Debugger.Break()
    End If
  End Sub

  Public Shared Function ConvertIconsToImages() As Boolean
    Return ReadFixValue("ConvertIconsToImages", True)
  End Function

  ''' <summary>
  ''' An empty name returns Nothing, and a number such as "1252" is taken as a code page. Another
  ''' name that GetEncoding knows, such as "iso-8859-1", gives that encoding, and any other name
  ''' falls back to Encoding.Default. GetEncoding throws for an unknown code page number.
  ''' </summary>
  Private Shared Function CreateEncoding(encodingName As String) As Encoding
    Dim codepage As Integer
    Select Case encodingName.ToLower
      Case "" : Return Nothing
      Case "utf8" : Return Encoding.UTF8
      Case "utf32" : Return Encoding.UTF32
      Case "unicode" : Return Encoding.Unicode
      Case "ascii" : Return Encoding.ASCII
      Case "bigendianunicode" : Return Encoding.BigEndianUnicode
      Case Else
        If Integer.TryParse(encodingName, codepage) Then
          Return Encoding.GetEncoding(codepage)
        Else
          Try
            Return Encoding.GetEncoding(encodingName)
          Catch ex As ArgumentException
            Return Encoding.Default
          End Try
        End If
    End Select
  End Function

  Public Shared Function FireballUsesENUS() As Boolean
    'default to not enabled
    Return ReadFixValue("FireballUsesENUS", False)
  End Function

  ''' <summary>
  '''   Return the desired file encoding for FRX files.
  ''' </summary>
  Public Shared Function FrxFileEncoding(defaultValue As System.Text.Encoding) As System.Text.Encoding
    Return ReadFixValue("FrxFileEncoding", defaultValue)
  End Function

  ''' <summary>
  '''   Call the GC.Collect() method to free up as much memory as possible.
  ''' </summary>
  Public Shared Sub GCCollect(Optional level As Integer = 1)
    ' For example, AutoCollectLevel 2 enables calls at levels 1 and 2.
    If level <= DebugHelpers.AutoCollectLevel() Then
      GC.Collect()
      ' Waiting lets finalizers release their resources before the memory total is traced.
      GC.WaitForPendingFinalizers()
      ' False means reading the total does not force another collection.
      Trace("Forced GC. Total memory = {0}", GC.GetTotalMemory(False).ToString())
    End If
  End Sub

  Private Shared Function GetVBMigrationPartnerFolder() As String
    Dim rootFolder As String = Environment.GetEnvironmentVariable("VBMPPATH")
    If String.IsNullOrEmpty(rootFolder) Then
      ' GetPathRoot keeps the trailing separator, so "C:\" becomes "C:\VB Migration Partner".
      rootFolder = Path.GetPathRoot(Environment.SystemDirectory) & "VB Migration Partner"
    End If
    Return rootFolder
  End Function

  ''' <summary>
  '''   Return a regex string to selectively control which .NET resources will load on startup. Loading too
  '''   many resources may degrade the initial loading performance of the main form. Delaying the loading
  '''   of some resources may be desirable to improve the responsiveness of the startup form.
  ''' </summary>
  ''' <remarks>
  '''   Returns ".*" indicating that all resources should be loaded.
  ''' </remarks>
  Public Shared Function LoadFilesOnStartup() As String
    Return ReadFixValue("LoadFilesOnStartup", ".*")
  End Function

  Public Shared Function PrintFormUsesSize() As Boolean
    Return ReadFixValue("PrintFormUsesSize", False)
  End Function

  ''' <summary>
  '''   Return the desired file encoding for .VBP files.
  ''' </summary>
  Public Shared Function ProjectFileEncoding(defaultValue As System.Text.Encoding) As System.Text.Encoding
    Return ReadFixValue("ProjectFileEncoding", defaultValue)
  End Function

  ''' <summary>
  ''' A non-Encoding value is converted from its raw string to T, so a value that does not convert
  ''' throws instead of returning the default. Boolean defaults bind to the non-generic overload
  ''' below.
  ''' </summary>
  Public Shared Function ReadFixValue(Of T)(fixName As String, defaultValue As T) As T
    Dim value As String = Nothing
    If ValueDict.TryGetValue(fixName, value) Then
      ' Decided by the runtime type of the default, so only a non-Nothing Encoding default makes
      ' the value be parsed as an encoding name.
      If TypeOf defaultValue Is Encoding Then
        defaultValue = CType(CObj(CreateEncoding(value)), T)
      Else
        defaultValue = CType(CObj(value), T)
      End If
    End If
    Return defaultValue
  End Function

  Public Shared Function ReadFixValue(fixName As String, defaultValue As Boolean) As Boolean
    Dim value As String = Nothing
    If ValueDict.TryGetValue(fixName, value) Then
      ' Any value other than "True" gives False, even when the default is True.
      defaultValue = Functions.EqualStrings(value.Trim(), "True")
    End If
    Return defaultValue
  End Function

  ''' <summary>
  '''   Return a regular expression identifying the pragmas that should be disabled with a '
  '''   "Option Pragma Disable NullOperandIsError" statement added to each .VB file.
  ''' </summary>
  Public Shared ReadOnly Property DisabledPragmasRegex As Regex
    Get
      If m_DisabledPragmaRegex Is Nothing Then
        Try
          Dim pattern As String = ReadFixValue("DisabledPragmas", "")
          m_DisabledPragmaRegex = New Regex("^" & pattern & "$", RegexOptions.IgnoreCase)
        Catch e As Exception
          'catches bad characters in pattern
          m_DisabledPragmaRegex = New Regex("^$")
        End Try
      End If
      Return m_DisabledPragmaRegex
    End Get
  End Property

  Public Shared Function ResFileEncoding(defaultValue As System.Text.Encoding) As System.Text.Encoding
    If Not ValueDict.ContainsKey("ResFileEncoding") Then
      Return defaultValue
    Else
      ' Encoding.Default is passed only so that ReadFixValue takes its Encoding branch. The key is
      ' known to exist here.
      Return ReadFixValue("ResFileEncoding", Encoding.Default)
    End If
  End Function

  ''' <summary>
  '''   Return True if all icons should be saved as transparent .BMP instead of .ICO files for use
  '''   as images in ImageList.
  ''' </summary>
  Public Shared Function SaveIconsAsBitmap() As Boolean
    Return ReadFixValue("SaveIconsAsBitmap", False)
  End Function

  Public Shared Function ShowTimeInLog() As Boolean
    Return ReadFixValue("ShowTimeInLog", False)
  End Function

  ''' <summary>
  '''   Return the desired file encoding for all non-resource text files.
  ''' </summary>
  Public Shared Function TextFileEncoding(defaultValue As System.Text.Encoding) As System.Text.Encoding
    Return ReadFixValue("TextFileEncoding", defaultValue)
  End Function

  ''' <summary>
  '''   Trace the message if <paramref name="level" /> is not higher than the current <see cref="TraceLevel" />.
  ''' </summary>
  ''' <param name="message">Text to be logged.</param>
  Public Shared Sub Trace(level As Integer, message As String, ParamArray args() As String)
    ' TraceLevel defaults to 0, so unless it is configured only messages at level 0 or lower pass.
    ' The fix is read on every call.
    If level <= DebugHelpers.TraceLevel Then
      Trace(message, args)
    End If
  End Sub

  ''' <summary>
  '''   Return the level at which the <see cref="Trace" /> method should be activated.
  ''' </summary>
  Public Shared ReadOnly Property TraceLevel As Integer
    Get
      Return ReadFixValue("TraceLevel", 0)
    End Get
  End Property

  ''' <summary>
  '''   Send the formatted message to System.Diagnostics.Trace when <see cref="TraceLevel" /> is above 0.
  ''' </summary>
  Public Shared Sub Trace(message As String, ParamArray args() As String)
    If TraceLevel > 0 Then System.Diagnostics.Trace.WriteLine(String.Format(message, args))
  End Sub

  Public Shared Function UseLoadFrom() As Boolean
    Return ReadFixValue("UseLoadFrom", False)
  End Function

  ''' <summary>
  '''   Return the Visual Studio target.
  ''' </summary>
  Public Shared Function VSTarget(defaultValue As String) As String
    Return ReadFixValue("VSTarget", defaultValue)
  End Function

End Class
