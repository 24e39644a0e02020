''' <summary>
''' Carries VB6-related metadata on any code element: class-level flags, per-procedure flags such as
''' GraphicMethod, ControlRef and GeneratedOverload, a warning ID, parameter data and resource
''' layout values. Every property is plain storage read and written by callers, with no validation
''' or interplay between them. Because AttributeUsage names only the targets, the usual defaults
''' apply: one instance per element, inherited by derived classes.
''' </summary>
<AttributeUsage(AttributeTargets.All)>
Public Class VB6AnnotationAttribute
    Inherits Attribute

    '-----------------
    '
    '-- Common to Class and Proc attribute
    '
    '-----------------
    Private m_UseClassSuffix As Boolean
    Public Property UseClassSuffix() As Boolean
        Get
            Return m_UseClassSuffix
        End Get
        Set(value As Boolean)
            m_UseClassSuffix = value
        End Set
    End Property

    '-----------------
    '
    '-- Class attributes
    '
    '-----------------
    Private m_GlobalClass As Boolean
    Public Property GlobalClass() As Boolean
        Get
            Return m_GlobalClass
        End Get
        Set(value As Boolean)
            m_GlobalClass = value
        End Set
    End Property

    '-----------------
    '
    '-- Proc attributes
    '
    '-----------------
    Private m_GraphicMethod As Boolean
    Public Property GraphicMethod() As Boolean
        Get
            Return m_GraphicMethod
        End Get
        Set(value As Boolean)
            m_GraphicMethod = value
        End Set
    End Property

    Private m_ControlRef As Boolean
    Public Property ControlRef() As Boolean
        Get
            Return m_ControlRef
        End Get
        Set(value As Boolean)
            m_ControlRef = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at VB6WarningID.None when the attribute usage names no WarningID.
    ''' </summary>
    Private m_WarningID As VB6WarningID = VB6WarningID.None
    Public Property WarningID() As VB6WarningID
        Get
            Return m_WarningID
        End Get
        Set(value As VB6WarningID)
            m_WarningID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string calls on an unset value don't fail.
    ''' </summary>
    Private m_ScalarParams As String = ""
    Public Property ScalarParams() As String
        Get
            Return m_ScalarParams
        End Get
        Set(value As String)
            m_ScalarParams = value
        End Set
    End Property

    Private m_GeneratedOverload As Boolean = False
    Public Property GeneratedOverload() As Boolean
        Get
            Return m_GeneratedOverload
        End Get
        Set(value As Boolean)
            m_GeneratedOverload = value
        End Set
    End Property

    ''' <summary>
    ''' Has no default: reads return Nothing until an array is assigned.
    ''' </summary>
    Private m_ParamDefaultValues() As Object
    Public Property ParamDefaultValues() As Object()
        Get
            Return m_ParamDefaultValues
        End Get
        Set(value As Object())
            m_ParamDefaultValues = value
        End Set
    End Property


    '-----------------
    '
    '-- Properties for custom attribute
    '
    '-----------------
    Private m_ResFormat As VB6ResFormat = VB6ResFormat.Custom
    ''' <summary>
    ''' Defaults to VB6ResFormat.Custom when the usage does not set it.
    ''' </summary>
    Public Property ResFormat() As VB6ResFormat
        Get
            Return m_ResFormat
        End Get
        Set(value As VB6ResFormat)
            m_ResFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to -1, as ResDataOffset does, when the usage gives no value.
    ''' </summary>
    Private m_ResLengthOffset As Integer = -1
    Public Property ResLengthOffset() As Integer
        Get
            Return m_ResLengthOffset
        End Get
        Set(value As Integer)
            m_ResLengthOffset = value
        End Set
    End Property

    Private m_ResDataOffset As Integer = -1
    Public Property ResDataOffset() As Integer
        Get
            Return m_ResDataOffset
        End Get
        Set(value As Integer)
            m_ResDataOffset = value
        End Set
    End Property

End Class
