''' <summary>
''' Delegate signatures that match, by parameter type, the two one-way callbacks declared in
''' ICoreUIServiceEvents.
''' </summary>
Public Delegate Sub StationChangedDelegate(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)
Public Delegate Sub ServiceStateChangedDelegate(ByVal Status As ServiceStatus)
