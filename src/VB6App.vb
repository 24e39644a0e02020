' Exposes VB6 App-object information for a client assembly. Text properties read its assembly
' attributes and fall back to an empty string when the attribute is absent, while version parts
' come from its assembly name. The constructor taking an assembly also decides, once per process,
' whether another copy of the same program is running by opening a named semaphore built from the
' program's folder and name. StartLogging records a mode and a path that LogEvent then uses to
' send text to a file or to the Windows event log.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.Runtime.CompilerServices

<VB6Object("VB.App")>
Public Class VB6App

    Private Const VB6LOGNAME As String = "vbevents.log"
    Private Const NETSOURCENAME As String = ""

    Private m_Info As Object
    Private m_ClientAssembly As Assembly
    ''' <summary>
    ''' Kept for the object's lifetime after taking a slot, so a later process opening the same name
    ''' finds it already existing.
    ''' </summary>
    Private semaphore As Threading.Semaphore
    ''' <summary>
    ''' The semaphore's capacity, so up to this many running copies can each take a slot without
    ''' blocking.
    ''' </summary>
    Private Const MAXCOUNT As Integer = 10000
    ''' <summary>
    ''' Shared so the semaphore check runs only for the first assembly-taking construction in the
    ''' process; later objects reuse m_PrevInstance.
    ''' </summary>
    Private Shared m_PrevInstanceIsValid As Boolean
    Private Shared m_PrevInstance As Boolean

    Public ReadOnly Property Comments As String
        Get
            Dim a As AssemblyDescriptionAttribute = Functions.GetCustomAttribute(Of AssemblyDescriptionAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Description
        End Get
    End Property

    Public ReadOnly Property CompanyName As String
        Get
            Dim a As AssemblyCompanyAttribute = Functions.GetCustomAttribute(Of AssemblyCompanyAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Company
        End Get
    End Property

    Public ReadOnly Property EXEName As String
        Get
            If (m_ClientAssembly Is Nothing) Then Return ""
            Return m_ClientAssembly.GetName().Name
        End Get
    End Property

    Public ReadOnly Property FileDescription As String
        Get
            Dim a As AssemblyTitleAttribute = Functions.GetCustomAttribute(Of AssemblyTitleAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Title
        End Get
    End Property

    Public Property HelpFile As String
        Get
            Return VB6SpecialMethods.ClientHelpFile
        End Get
        Set(value As String)
            VB6SpecialMethods.ClientHelpFile = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the process ID of VB6SpecialMethods.ClientProcess, not a module handle.
    ''' </summary>
    Public ReadOnly Property hInstance As Integer
        Get
            Return VB6SpecialMethods.ClientProcess.Id
        End Get
    End Property

    Public ReadOnly Property LegalCopyright As String
        Get
            Dim a As AssemblyCopyrightAttribute = Functions.GetCustomAttribute(Of AssemblyCopyrightAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Copyright
        End Get
    End Property

    Public ReadOnly Property LegalTrademarks As String
        Get
            Dim a As AssemblyTrademarkAttribute = Functions.GetCustomAttribute(Of AssemblyTrademarkAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Trademark
        End Get
    End Property

    Private m_LogMode As Integer = 0
    Public ReadOnly Property LogMode As Integer
        Get
            Return m_LogMode
        End Get
    End Property

    Private m_LogPath As String = ""
    Public ReadOnly Property LogPath As String
        Get
            Return m_LogPath
        End Get
    End Property

    ''' <summary>
    ''' Major, Minor and Revision convert with CShort, which throws OverflowException for a version
    ''' part above 32767.
    ''' </summary>
    Public ReadOnly Property Major As Short
        Get
            Return CShort(m_ClientAssembly.GetName().Version.Major)
        End Get
    End Property

    Public ReadOnly Property Minor As Short
        Get
            Return CShort(m_ClientAssembly.GetName().Version.Minor)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            ' The folder holding the assembly file, without a trailing separator.
            If (m_ClientAssembly Is Nothing) Then Return ""
            Return System.IO.Path.GetDirectoryName(m_ClientAssembly.Location)
        End Get
    End Property

    Public ReadOnly Property PrevInstance As Boolean
        Get
            Return m_PrevInstance
        End Get
    End Property

    Public ReadOnly Property ProductName As String
        Get
            Dim a As AssemblyProductAttribute = Functions.GetCustomAttribute(Of AssemblyProductAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Product
        End Get
    End Property

    <Obsolete("The RetainedProject property isn't supported and always returns False.")>
    Public ReadOnly Property RetainedProject As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Revision As Short
        Get
            Return CShort(m_ClientAssembly.GetName().Version.Build)
        End Get
    End Property

    Public ReadOnly Property ThreadID As Integer
        Get
            Return Thread.CurrentThread.ManagedThreadId
        End Get
    End Property

    <Obsolete("The Title property isn't fully supported. Reading this property returns the value of My.Application.Info.Title property. Assignments throws an exception. You can change the text displayed in Windows Task Manager by assigning a new value to the main form's Text property.")>
    Public Property Title As String
        Get
            Dim a As AssemblyTitleAttribute = Functions.GetCustomAttribute(Of AssemblyTitleAttribute)(m_ClientAssembly)
            If (a Is Nothing) Then Return ""
            Return a.Title
        End Get
        Set(value As String)
            VB6Errors.UnsupportedMember(Me, "The Title property isn't fully supported. Reading this property returns the value of My.Application.Info.Title property. Assignments throws an exception. You can change the text displayed in Windows Task Manager by assigning a new value to the main form's Text property.")
        End Set
    End Property

    <Obsolete("The UnattendedApp property isn't supported. This replacement property always returns False.")>
    Public ReadOnly Property UnattendedApp As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Takes the assembly and info held by VB6SpecialMethods and does no previous-instance check,
    ''' so PrevInstance stays False unless the other constructor has run.
    ''' </summary>
    Public Sub New()
        m_Info = VB6SpecialMethods.ClientInfo
        m_ClientAssembly = VB6SpecialMethods.ClientAssembly
    End Sub

    Public Sub New(clientAssembly As Assembly, info As Object)
        Me.New()
        ' The assembly must be stored before the semaphore name is built, because Path and EXEName
        ' read it.
        m_ClientAssembly = clientAssembly
        m_Info = info
        If (Not m_PrevInstanceIsValid) Then
            m_PrevInstanceIsValid = True
            Dim created As Boolean = False
            ' The name joins folder and program name and then drops colons and backslashes, e.g.
            ' folder D:\Tools and program Demo give "VB6App_DToolsDemo"; created comes back False
            ' when a semaphore of that name already exists.
            semaphore = New Threading.Semaphore(MAXCOUNT, MAXCOUNT, String.Format("VB6App_{0}\{1}", Path, EXEName).Replace(":", "").Replace("\", ""), created)
            ' Takes one slot; this does not block while fewer than MAXCOUNT slots are taken.
            semaphore.WaitOne()
            m_PrevInstance = Not created
        End If
    End Sub

    ''' <summary>
    ''' Shared across all VB6App objects, so only the first file write in the process can overwrite
    ''' the log.
    ''' </summary>
    Private Shared m_FirstLog As Boolean = True
    ''' <summary>
    ''' The two low bits choose the target: 0 the event log on Windows NT and a file otherwise,
    ''' 1 nothing, 2 a file, 3 the event log. The flag bits above them are masked off, and bit 16
    ''' requests overwriting the file.
    ''' </summary>
    Public Sub LogEvent(logBuffer As String, Optional eventType As Integer = 4)
        ' Worked case: LogMode 18 masks to 2, so the entry goes to the file with the overwrite bit
        ' (16) set; mode 1 matches no case and falls through with no action.
        Select Case LogMode And 3
            Case 0
                If (Environment.OSVersion.Platform <> PlatformID.Win32NT) Then
                    LogToFile(logBuffer, eventType, (LogMode And 16) = 16)
                Else
                    LogToEventLog(logBuffer, eventType)
                End If
            Case 2
                LogToFile(logBuffer, eventType, (LogMode And 16) = 16)
            Case 3
                LogToEventLog(logBuffer, eventType)
        End Select
    End Sub

    ''' <summary>
    ''' VB6's event types 1 (error) and 2 (warning) keep their meaning; any other is information.
    ''' </summary>
    Private Sub LogToEventLog(logBuffer As String, Optional eventType As Integer = 4)
        Dim entryType As EventLogEntryType = EventLogEntryType.Information
        If eventType = 1 Then entryType = EventLogEntryType.Error
        If eventType = 2 Then entryType = EventLogEntryType.Warning
        ' The program's EXEName serves as the event source name.
        EventLog.WriteEntry(EXEName, logBuffer, entryType)
    End Sub

    ''' <summary>
    ''' Appends one line to the log file; with overwrite, the first entry of the run starts the file
    ''' afresh. Without a path set by StartLogging, the entry goes to vbevents.log.
    ''' </summary>
    Private Sub LogToFile(logBuffer As String, Optional eventType As Integer = 4, Optional overwrite As Boolean = False)
        ' Appends unless overwrite is requested and this is the first write: with overwrite, the
        ' first call truncates the file and every later call appends.
        Dim append As Boolean = Not (overwrite AndAlso m_FirstLog)
        m_FirstLog = False
        ' The writer is opened and closed for each entry, so each line is on disk when the call
        ' returns; a relative name such as vbevents.log resolves against the current directory.
        Using writer As New StreamWriter(If(String.IsNullOrEmpty(LogPath), VB6LOGNAME, LogPath), append)
            writer.WriteLine(logBuffer)
        End Using
    End Sub

    ''' <summary>
    ''' Stores the modes as given; LogEvent reads their bits on every call.
    ''' </summary>
    Public Sub StartLogging(logTarget As String, logModes As Integer)
        m_LogMode = logModes
        ' With bit 2 set and no target, the path falls back to vbevents.log: StartLogging("", 2)
        ' sets LogPath to "vbevents.log", while StartLogging("", 0) leaves it empty.
        If (LogMode And 2) <> 0 AndAlso String.IsNullOrEmpty(logTarget) Then
            m_LogPath = VB6LOGNAME
        Else
            m_LogPath = logTarget
        End If
    End Sub


End Class
