''' <summary>
''' Attribute that tags enums, structures, classes and interfaces with a required type name and a
''' set of optional string, type, flag and priority settings. The constructor rejects a null or
''' empty name, so TypeName is never empty on a constructed instance. Every other setting starts as
''' an empty string, Nothing, False or 0 and is changed through named arguments. AlternateName falls
''' back to TypeName while unset, and IgnoreMembers passes assigned values through
''' Functions.FixNullString before storing them.
''' </summary>
<AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Struct Or AttributeTargets.Class Or AttributeTargets.Interface)>
Public Class VB6ObjectAttribute
    Inherits Attribute

    Public Sub New(ByVal typeName As String)
        ' Checking here keeps the empty initializer of m_TypeName from ever surviving
        ' construction, since every successful call overwrites it.
        If String.IsNullOrEmpty(typeName) Then Throw New ArgumentException("TypeName can't be empty or null")
        Me.m_TypeName = typeName
    End Sub

    Private m_TypeName As String = ""
    Public ReadOnly Property TypeName() As String
        Get
            Return Me.m_TypeName
        End Get
    End Property


    ' = list of names of the ActiveX DLLs that should be passed to the Reference keyword of the "using" clause
    Private m_DependsOnAssemblies As String = ""
    Public Property DependsOnAssemblies() As String
        Get
            Return Me.m_DependsOnAssemblies
        End Get
        Set(ByVal value As String)
            Me.m_DependsOnAssemblies = value
        End Set
    End Property

    ''' <summary>Comma-separated list of COM class names used by the current class</summary>
    ''' <remarks>The names are interpreted within the TypeLibraryNamespace</remarks>
    Private m_DependsOnComClasses As String = ""
    Public Property DependsOnComClasses() As String
        Get
            Return Me.m_DependsOnComClasses
        End Get
        Set(ByVal value As String)
            Me.m_DependsOnComClasses = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other string settings it starts as an empty string, but the setter stores whatever
    ''' is assigned, Nothing included.
    ''' </summary>
    Private m_InheritedMembers As String = ""
    Public Property InheritedMembers() As String
        Get
            Return Me.m_InheritedMembers
        End Get
        Set(ByVal value As String)
            Me.m_InheritedMembers = value
        End Set
    End Property

    Private m_IgnoreMembers As String = ""
    Public Property IgnoreMembers() As String
        Get
            Return Me.m_IgnoreMembers
        End Get
        Set(ByVal value As String)
            ' Unlike the other string setters, this one routes the assigned value through
            ' Functions.FixNullString before storing it.
            Me.m_IgnoreMembers = Functions.FixNullString(value)
        End Set
    End Property

    Private m_TranslateProperties As String = ""
    Public Property TranslateProperties() As String
        Get
            Return Me.m_TranslateProperties
        End Get
        Set(ByVal value As String)
            Me.m_TranslateProperties = value
        End Set
    End Property

    Private m_TranslateMembers As String = ""
    Public Property TranslateMembers() As String
        Get
            Return Me.m_TranslateMembers
        End Get
        Set(ByVal value As String)
            Me.m_TranslateMembers = value
        End Set
    End Property

    Private m_TranslateEvents As String = ""
    Public Property TranslateEvents() As String
        Get
            Return Me.m_TranslateEvents
        End Get
        Set(ByVal value As String)
            Me.m_TranslateEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here means unset, which is what the getter tests to decide on the TypeName fallback.
    ''' </summary>
    Private m_AlternateName As String = Nothing
    Public Property AlternateName() As String
        Get
            ' The first read with no assigned name copies TypeName into the field, so a type
            ' tagged "VB6TraceLib.VB6MethodTrace" with no AlternateName reports that same string;
            ' assigning Nothing later brings the fallback back on the next read.
            If Me.m_AlternateName Is Nothing Then
                Me.m_AlternateName = Me.TypeName
            End If
            Return Me.m_AlternateName
        End Get
        Set(ByVal value As String)
            Me.m_AlternateName = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless assigned; no fallback to TypeName applies here, unlike AlternateName.
    ''' </summary>
    Private m_DefaultMember As String = Nothing
    Public Property DefaultMember() As String
        Get
            Return Me.m_DefaultMember
        End Get
        Set(ByVal value As String)
            Me.m_DefaultMember = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the named argument is omitted; the getter returns it without a fallback.
    ''' </summary>
    Private m_MappingType As Type = Nothing
    Public Property MappingType() As Type
        Get
            Return Me.m_MappingType
        End Get
        Set(ByVal value As Type)
            Me.m_MappingType = value
        End Set
    End Property

    Private m_TreatAsEnum As Boolean = False
    Public Property TreatAsEnum() As Boolean
        Get
            Return Me.m_TreatAsEnum
        End Get
        Set(ByVal value As Boolean)
            Me.m_TreatAsEnum = value
        End Set
    End Property

    Private m_DefaultPropertyValues As String = ""
    Public Property DefaultPropertyValues() As String
        Get
            Return Me.m_DefaultPropertyValues
        End Get
        Set(ByVal value As String)
            Me.m_DefaultPropertyValues = value
        End Set
    End Property

    Private m_TypeLibraryNamespace As String = ""
    Public Property TypeLibraryNamespace() As String
        Get
            Return Me.m_TypeLibraryNamespace
        End Get
        Set(ByVal value As String)
            Me.m_TypeLibraryNamespace = value
        End Set
    End Property

    Private m_TypeLibrary As String = ""
    Public Property TypeLibrary() As String
        Get
            Return Me.m_TypeLibrary
        End Get
        Set(ByVal value As String)
            Me.m_TypeLibrary = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 when the named argument is omitted; any Integer, negative included, is stored
    ''' as given.
    ''' </summary>
    Private m_Priority As Integer = 0
    Public Property Priority() As Integer
        Get
            Return Me.m_Priority
        End Get
        Set(ByVal value As Integer)
            Me.m_Priority = value
        End Set
    End Property

End Class
