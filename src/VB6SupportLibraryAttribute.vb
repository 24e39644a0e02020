''' <summary>
''' Designates a VB6 SupportLibrary.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public Class VB6SupportLibraryAttribute
    Inherits Attribute

    ''' <summary>
    ''' ReadOnly, so only the initializer or the rootNamespace constructor can set it; with the
    ''' other constructor it stays "".
    ''' </summary>
    Private ReadOnly m_RootNamespace As String = ""
    ''' <summary>
    ''' Stays False when the rootNamespace constructor is used.
    ''' </summary>
    Private m_DesignTimeOnly As Boolean
    Private m_Description As String = ""

    ''' <summary>
    ''' Gets or sets the description of the VB6 SupportLibrary.
    ''' </summary>
    ''' <value>Any description.</value>
    ''' <returns>The current description or an empty string.</returns>
    Public Property Description() As String 'PRQA S 3400 ' [Converted property that buffers a field is allowed.]
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = Functions.FixNullString(value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the VB6 SupportLibrary provides design-time support only.
    ''' </summary>
    ''' <returns>True if the VB6 SupportLibrary provides design-time support only; False otherwise.</returns>
    ''' <remarks>This property initialized from within the constructor.</remarks>
    Public ReadOnly Property DesignTimeOnly As Boolean 'PRQA S 3400 ' [Converted property that buffers a field is allowed.]
        Get
            Return m_DesignTimeOnly
        End Get
    End Property

    ''' <summary>
    ''' The root namespace of the library.
    ''' </summary>
    ''' <value>Any root namespace.</value>
    ''' <returns>The library's root namespace as specified upon construction.</returns>
    ''' <remarks>This property is initialized from within the constructor.</remarks>
    Public ReadOnly Property RootNamespace As String 'PRQA S 3400 ' [Property should be accessible.]
        Get
            Return m_RootNamespace
        End Get
    End Property

    'PRQA S 1624 4 ' [Double condition is allowed.]

    ''' <summary>
    ''' Initializes a new instance of the <see cref="VB6SupportLibraryAttribute"/> class.
    ''' </summary>
    ''' <param name="designTimeOnly"><c>True</c> if the library is design time only otherwise <c>False</c>.</param>
    Public Sub New(designTimeOnly As Boolean)
        ' This constructor leaves RootNamespace at its "" initializer.
        m_DesignTimeOnly = designTimeOnly
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="VB6SupportLibraryAttribute"/> class.
    ''' </summary>
    ''' <param name="rootNamespace">The name of root namespace. If <c>Nothing</c> is specified the root namespace is set to an empty string.</param>
    ''' <remarks>The assembly constructor can deal with <c>Nothing</c> values for its parameters.
    ''' However this constructor handles this by converting a passed value for <paramref name="rootNamespace"/> to just an empty string.</remarks>
    Public Sub New(rootNamespace As String)
        ' Each constructor sets only one of RootNamespace and DesignTimeOnly, so an attribute
        ' never carries both a namespace and design-time-only True.
        m_RootNamespace = Functions.IIf(Of String)(rootNamespace IsNot Nothing, rootNamespace, "")
    End Sub
End Class
