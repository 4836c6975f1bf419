''' <summary>
''' Values of BCommunicationLink.ConnectionState.
''' </summary>
Public Enum BCommunicationLinkConnectionState
    Connected = 3
End Enum
