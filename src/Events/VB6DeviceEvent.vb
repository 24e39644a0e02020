Namespace Events

    ''' <summary>
    ''' Represents a VB6 device EventHandler.
    ''' </summary>
    Public Delegate Sub VB6DeviceEventHandler(ByVal deviceType As Integer, ByVal deviceID As Integer, ByVal deviceName As String, ByVal deviceData As Integer)

    ''' <summary>
    ''' Represents a VB6 device EventHandler that can be canceled.
    ''' </summary>
    Public Delegate Sub VB6DeviceCancelEventHandler(ByVal deviceType As Integer, ByVal deviceID As Integer, ByVal deviceName As String, ByVal deviceData As Integer, ByRef cancel As Boolean)

    ''' <summary>
    ''' Represents a VB6 device EventHandler for other device events.
    ''' </summary>
    Public Delegate Sub VB6DeviceOtherEventHandler(ByVal deviceType As Integer, ByVal eventName As String, ByVal dataPointer As Integer)

End Namespace
