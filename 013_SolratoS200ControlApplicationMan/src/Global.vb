' Module-wide helpers. MyShowHelpTopic builds a help topic id from the HelpTopics enum and reports
' any failure through ControlSoftware, and HTML_START with HTML_END wrap message text in a styled
' HTML page.
Option Strict On
Imports Solrato.S200.Control.InstrumentManagement

#Region "Global Scope"
Module [Global]

  Friend Enum HelpTopics
    ClearPositions
    AutomaticPositioning
    PrepareRunProtocol
    RackPositions
    SystemPreparation
    SystemPreparation_NoRunList
    VialMappingIssues
    ApplicationManagement_QuerySave
    DefaultPositions
  End Enum

  Private Const _helpTopicPrefix As String = "ApplicationManagement_"

  ''' <summary>Let help manager show the topic and catch exception</summary>
  Friend Sub MyShowHelpTopic(ByVal owner As System.Windows.Forms.Form, ByVal topic As HelpTopics)
    Try
      ' The topic id is the prefix plus the enum member name; for example ClearPositions gives
      ' ApplicationManagement_ClearPositions.
      Solrato.Help.HelpManager.Instance.ShowHelp(owner, System.Windows.Forms.HelpNavigator.Topic, _helpTopicPrefix & topic.ToString)
    Catch ex As Exception
      ControlSoftware.ShowExceptionMessage(owner, ex)
    End Try

  End Sub

#Region "Message box stuff"
  ''' <summary>
  ''' Text placed between HTML_START and HTML_END receives the shared Arial font sizes and table
  ''' styles. Callers concatenate the two constants around their body content.
  ''' </summary>
  Friend Const HTML_START As String = "<html><head><META http-equiv='Content-Type' content='text/html; charset=iso-8859-1'><style>html{font-family: Arial;} h1{font-size: 12pt;} h2{font-size: 10pt;} h3{font-size: 10pt;} h4{font-size: 10pt;} body{font-size: 10pt;} table{font-size: 10pt} table.subtable{width=300} table.information{width:100%} text{white-space: pre;} th{font-size:10pt;color:black;text-align:left}</style></head><body>"
  Friend Const HTML_END As String = "</body></html>"
#End Region

End Module
#End Region
