Namespace Events

    ''' <summary>
    ''' Represents a VB6 EventHandler.
    ''' </summary>
    Public Delegate Sub VB6EventHandler()

    ''' <summary>
    ''' Represents a VB6 EventHandler for a String value.
    ''' </summary>
    Public Delegate Sub VB6StringEventHandler(ByVal name As String)

    ''' <summary>
    ''' Represents a VB6 EventHandler for a Short value.
    ''' </summary>
    Public Delegate Sub VB6ShortEventHandler(ByVal value As Short)

    ''' <summary>
    ''' Represents a VB6 EventHandler for an Integer value.
    ''' </summary>
    Public Delegate Sub VB6IntegerEventHandler(ByVal value As Integer)

    ''' <summary>
    ''' Represents a VB6 EventHandler for a Boolean value.
    ''' </summary>
    Public Delegate Sub VB6BooleanEventHandler(ByVal value As Boolean)


    ''' <summary>
    ''' Represents a VB6 EventHandler for an Boolean value by reference.
    ''' </summary>
    Public Delegate Sub VB6ByrefBooleanEventHandler(ByRef value As Boolean)

    ''' <summary>
    ''' Represents a VB6 EventHandler for an Integer value by reference.
    ''' </summary>
    Public Delegate Sub VB6ByrefIntegerEventHandler(ByRef value As Integer)

    ''' <summary>
    ''' Represents a VB6 EventHandler for a Short value by reference.
    ''' </summary>
    Public Delegate Sub VB6ByrefShortEventHandler(ByRef value As Short)

    ''' <summary>
    ''' Represents a VB6 EventHandler for a String value by reference.
    ''' </summary>
    Public Delegate Sub VB6ByrefStringEventHandler(ByRef value As String)

    ''' <summary>
    ''' Represents a VB6 EventHandler for an AsyncProperty value by reference.
    ''' </summary>
    Public Delegate Sub VB6AsyncPropertyEventHandler(ByRef prop As VB6AsyncProperty)

    ''' <summary>
    ''' Represents a VB6 CallbackKeyDown EventHandler.
    ''' </summary>
    Public Delegate Sub VB6CallbackKeyDownEventHandler(ByVal keyCode As Short, ByVal shift As Short, ByVal callbackField As String, ByRef callbackDate As DateTime)

    ''' <summary>
    ''' Represents a VB6 ClientToHostWindow EventHandler.
    ''' </summary>
    Public Delegate Sub VB6ClientToHostWindowEventHandler(ByRef CX As Integer, ByRef CY As Integer)

    ''' <summary>
    ''' Represents a VB6 ConfigChanged EventHandler.
    ''' </summary>
    Public Delegate Sub VB6ConfigChangedEventHandler(ByVal oldConfigNum As Integer, ByVal newConfigNum As Integer)

End Namespace
