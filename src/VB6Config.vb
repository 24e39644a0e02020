''' <summary>
''' Holds process-wide settings as Shared fields, most of them read and written through a matching
''' Shared property that stores whatever it is given with no check or side effect. Nothing here acts
''' on a setting. Code elsewhere reads these properties, so a change matters only where and when
''' that code next reads it.
''' </summary>
Public Class VB6Config
    ''' <summary>
    ''' One of just two flags that start as True; the other is m_ConvertUnicodeInKeyPress.
    ''' </summary>
    Private Shared m_ParseAssembliesAtStartup As Boolean = True
    Private Shared m_ThrowOnUnsupportedMembers As Boolean = False
    Private Shared m_LogFatalErrors As Boolean = False
    Private Shared m_FocusEventSupport As Boolean = False
    ''' <summary>
    ''' Taken from VB6VariantMethods.Null6 when the shared fields are first initialized.
    ''' </summary>
    Private Shared m_ReturnedNullValue As Object = VB6VariantMethods.Null6
    ''' <summary>
    ''' Fields with no initializer start at the language defaults: False for Boolean, Nothing for
    ''' String.
    ''' </summary>
    Private Shared m_DDEAppTitle As String
    Private Shared m_DDEAllowLinkSend As Boolean
    Private Shared m_IgnoreExceptionsInFinalizers As Boolean
    Private Shared m_DBCSSupport As Boolean
    Private Shared m_UseVBPowerPack As Boolean
    Private Shared m_UseExCompositeStyle As Boolean
    Private Shared m_DisplayFocusCues As Boolean = False
    ''' <summary>
    ''' Set independently of m_IgnoreAltKeyInMdiParent; changing one does not touch the other.
    ''' </summary>
    Private Shared m_IgnoreAltKeyInMdiChildren As Boolean = False
    Private Shared m_IgnoreAltKeyInMdiParent As Boolean = False
    Private Shared m_AccessibleAppName As String
    Private Shared m_ConvertUnicodeInKeyPress As Boolean = True
    Private Shared m_ConvertIndexIntegerToShortRange As Boolean = False

    ''' <summary>
    ''' Starts as Nothing, not an empty string, until set.
    ''' </summary>
    Public Shared Property AccessibleAppName As String
        Get
            Return m_AccessibleAppName
        End Get
        Set(value As String)
            m_AccessibleAppName = value
        End Set
    End Property

    Public Shared Property ConvertIndexIntegerToShortRange As Boolean
        Get
            Return m_ConvertIndexIntegerToShortRange
        End Get
        Set(value As Boolean)
            m_ConvertIndexIntegerToShortRange = value
        End Set
    End Property

    Public Shared Property ConvertUnicodeInKeyPress As Boolean
        Get
            Return m_ConvertUnicodeInKeyPress
        End Get
        Set(value As Boolean)
            m_ConvertUnicodeInKeyPress = value
        End Set
    End Property

    Public Shared Property DisplayFocusCues As Boolean
        Get
            Return m_DisplayFocusCues
        End Get
        Set(value As Boolean)
            m_DisplayFocusCues = value
        End Set
    End Property

    Public Shared Property FocusEventSupport As Boolean
        Get
            Return m_FocusEventSupport
        End Get
        Set(value As Boolean)
            m_FocusEventSupport = value
        End Set
    End Property

    Public Shared Property IgnoreAltKeyInMdiChildren As Boolean
        Get
            Return m_IgnoreAltKeyInMdiChildren
        End Get
        Set(value As Boolean)
            m_IgnoreAltKeyInMdiChildren = value
        End Set
    End Property

    Public Shared Property IgnoreAltKeyInMdiParent As Boolean
        Get
            Return m_IgnoreAltKeyInMdiParent
        End Get
        Set(value As Boolean)
            m_IgnoreAltKeyInMdiParent = value
        End Set
    End Property

    ''' <summary>
    ''' If set to True, exceptions occuring in finalizer are ignored
    ''' </summary>
    Public Shared Property IgnoreExceptionsInFinalizers As Boolean
        Get
            Return m_IgnoreExceptionsInFinalizers
        End Get
        Set(value As Boolean)
            m_IgnoreExceptionsInFinalizers = value
        End Set
    End Property

    Public Shared Property LogFatalErrors As Boolean
        Get
            Return m_LogFatalErrors
        End Get
        Set(value As Boolean)
            m_LogFatalErrors = value
        End Set
    End Property

    Public Shared Property ParseAssembliesAtStartup As Boolean
        Get
            Return m_ParseAssembliesAtStartup
        End Get
        Set(value As Boolean)
            m_ParseAssembliesAtStartup = value
        End Set
    End Property

    ''' <summary>
    ''' Value to be assigned to a variant when a function returns Nothing.
    ''' Default value: Null6.
    ''' </summary>
    Public Shared Property ReturnedNullValue As Object
        Get
            Return m_ReturnedNullValue
        End Get
        Set(value As Object)
            ' Any object is stored as given, Nothing included, and returned unchanged by the
            ' getter.
            m_ReturnedNullValue = value
        End Set
    End Property

    ''' <summary>
    ''' If true, a NotSupportedException is thrown when a member marked as unsupported is called
    ''' </summary>
    Public Shared Property ThrowOnUnsupportedMembers As Boolean
        Get
            Return m_ThrowOnUnsupportedMembers
        End Get
        Set(value As Boolean)
            ' Only stores the flag; throwing is left to code that reads it.
            m_ThrowOnUnsupportedMembers = value
        End Set
    End Property

    Public Shared Property UseExCompositeStyle As Boolean
        Get
            Return m_UseExCompositeStyle
        End Get
        Set(value As Boolean)
            m_UseExCompositeStyle = value
        End Set
    End Property

    Public Shared Property UseVBPowerPack As Boolean
        Get
            Return m_UseVBPowerPack
        End Get
        Set(value As Boolean)
            m_UseVBPowerPack = value
        End Set
    End Property
End Class
