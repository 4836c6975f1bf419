''' <summary>An object that writes itself as XML, for example into a configuration file.</summary>
Public Interface IXmlSerializable
    ReadOnly Property IsDirty() As Boolean
    Function ToXml() As String
End Interface
