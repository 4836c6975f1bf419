' Reads the test configuration through the ConfigurationManager instance. XML sections are found
' by slash path and settings by name; ini sections are found by name plus file name. A directly
' built IniConfiguration is addressed as section/key.
Imports Solrato.ConfigurationManagement
Imports Solrato.XmlManagement

Public Class ConfigurationTests

    <Fact>
    Public Sub SectionsAndSettingsAreLookedUpByPath()
        Dim limits As XmlHashTable = CType(ConfigurationManager.Instance.GetSection("frameworkTests/limits"), XmlHashTable)
        Assert.Equal("100", limits("MaxFlow"))
        Dim settings As XmlSection = CType(ConfigurationManager.Instance.GetSection("settings"), XmlSection)
        Assert.Equal("0", settings.GetString("debugMode"))
        ' A repeated lookup returns the same object, so sections are kept after the first read.
        Assert.Same(limits, ConfigurationManager.Instance.GetSection("frameworkTests/limits"))
        ' Missing sections and settings give Nothing, not an exception.
        Assert.Null(ConfigurationManager.Instance.GetSection("frameworkTests/missing"))
        Assert.Equal("3", ConfigurationManager.Instance.GetSetting("comPort"))
        Assert.Null(ConfigurationManager.Instance.GetSetting("missing"))
    End Sub

    <Fact>
    Public Sub IniConfigurationIsReadBySectionAndKey()
        Dim lines As ArrayList = CType(ConfigurationManager.Instance.GetSection("ERROR CODE LIST", "FrameworkTests.ini"), ArrayList)
        ' An ini section comes back as an ArrayList of its raw lines in file order.
        Assert.Equal(New Object() {"001 Command not found", "005:003 Timeout"}, lines.ToArray())
        Assert.Null(ConfigurationManager.Instance.GetSection("Missing", "FrameworkTests.ini"))
        Dim ini As New Configuration.IniConfiguration("Tests", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FrameworkTests.ini"), True)
        Assert.Equal("2", ini.GetSetting("DETECTOR VIEWER/FirstRow"))
        ' The key is absent even though its section exists, as the next line shows.
        Assert.False(ini.ContainsSetting("DETECTOR VIEWER/LastRow"))
        Assert.True(ini.ContainsSection("DETECTOR VIEWER"))
    End Sub

End Class
