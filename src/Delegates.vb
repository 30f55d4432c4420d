''' <summary>
''' Three delegate types: one with no parameters and two taking a Boolean.
''' </summary>
Public Delegate Sub updateDelegate()
Public Delegate Sub updateConnectLabelDelegate(flag As Boolean)
Public Delegate Sub closeConnectionDelegate(errorDisconnect As Boolean)
