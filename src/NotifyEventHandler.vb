''' <summary>
''' Handler signature that takes one VB6NotifyEventArgs argument and returns nothing.
''' </summary>
Public Delegate Sub NotifyEventHandler(e As VB6NotifyEventArgs)
