''' --------------------------------------------------------------------------
''' <summary>Contains the resource Ids of the multilingual connection status
'''strings. </summary>
''' --------------------------------------------------------------------------
Public Enum ConnectionStatusMessages
    ''' <summary>
    ''' Online is zero, so an unset field reads as Online. Values follow declaration order, and
    ''' inserting a member shifts later ids.
    ''' </summary>
    Online
    Offline
    NotConnected
    Initiating
    InitializationFailed
    LoadingInstrument
    LoadingConfiguration
    RestartingInstrument
    UnknownLoadMessage
End Enum
