Imports Solrato.ConfigurationManagement.Configuration

''' <summary>
''' Class for handling the S200 dual IFC configuration.
''' </summary>
Public Class CommandIfcConfiguration
    Inherits IniConfiguration

    Public Const SPRAC_MAPPING_SECTION As String = "SPRAC Fc,Spot Mapping"
    Public Const OLD_MAPPING_SECTION As String = "Fc,Spot Mapping"
    Public Const FLOWCELLS As String = "Flowcells"
    Public Const CURVENAME_SECTION As String = "Curve Name"
    Public Const IFCCONFIG_SECTION As String = "IFC Config"
    Public Const IFCDEADVOLUMES_SECTION As String = "IFC Dead Volumes"

    ''' <summary> 
    ''' Constructor for load only. 
    ''' </summary>
    ''' <param name="cmdIfcIniFilePath"></param>
    Friend Sub New(ByVal cmdIfcIniFilePath As String)
        ' The configuration is registered under the name "CmdInfConfiguration", not the class
        ' name. Anything looking this configuration up by name must use that string.
        MyBase.New("CmdInfConfiguration", cmdIfcIniFilePath, True)
    End Sub

End Class
