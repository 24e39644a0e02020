Namespace Events
    ''' <summary>
    ''' Represents a VB6 SettingChanged EventHandler.
    ''' </summary>
    Public Delegate Sub VB6SettingChangedEventHandler(ByVal item As Short)
End Namespace
