Option Strict Off
Option Explicit On
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' One choice of an option dialog, read from its own section of the definition file.
''' </summary>
Friend Class OptCls
    Public szTitle As String = ""					' Text for this option.
    Public szHelpText As String = ""				' Help text for this option.
    Public lNextSeq As Integer						' Next sequence when this option is true at end of seqence
    Private szSectName_lc As String = ""

#Region "Member functions"
    '----------------------------------------------------------------------
    ' Function reads titles, help text and next sequence for an option
    ' dialogs from ini file.
    '
    ' Arguments:    Name of the section which keys contains information
    '               about this combo entry.
    '               Updated by routine. True if this entry has been
    '               selected by default.
    '
    ' Returns:      True if successful, False otherwise.
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/05/98 Initial release.
    '----------------------------------------------------------------------
    Public Function Init(ByVal szSectionName As String, ByRef bSelected As Boolean) As Boolean
        ' Returns False after showing the message if the title is missing or reading fails.
        ' bSelected may already have been written by then. lNextSeq is 0 when no next sequence is
        ' given.
        Try

            szSectName_lc = szSectionName

            Dim Ini As Solrato.IO.IniFile = [Global].wizardDefinition_gb.IniFile
            szTitle = Ini.GetString(szSectName_lc, KEY_TITLE, "")
            szHelpText = Ini.GetString(szSectName_lc, KEY_HELP_TEXT, "")
            lNextSeq = Ini.GetInteger(szSectName_lc, KEY_NEXT_SEQ, 0)
            bSelected = Ini.GetBoolean(szSectName_lc, KEY_DEFAULT, False)
            Ini = Nothing

            ' A title is required. Help text and next sequence may be absent.
            If szTitle = "" Then Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolOptionDataMissing)

            Return True

        Catch ex As Exception

            ControlSoftware.ShowExceptionMessage(ex)

            Return False

        End Try
    End Function
#End Region
End Class
