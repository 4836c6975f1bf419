''' <summary>
''' Key/value settings read from XML, for example a configuration section of
''' &lt;add key="..." value="..."/&gt; lines.
''' </summary>
Public Class XmlHashTable
    Inherits Hashtable
End Class
