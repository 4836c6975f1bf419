Option Strict Off
Option Explicit On

Imports Solrato.S200.Control.ApplicationManagement
Imports System.Windows.Forms
Imports Solrato.IO
Imports System.Text
Imports System.Resources
Imports Solrato.Windows.Forms.Report


''' <summary>
''' Holds one dialog sequence read from the wizard definition file and tracks the current position
''' in it. Positions are 1-based, as in the VB Collection that stores the dialogs.
''' </summary>
Friend Class DlgSeqCls
    Implements IEnumerable
    Dim colDlgs_lc As Collection

    Public bTimerStarted As Boolean
    Public lPrevSeq As Integer

    ''' <summary>
    ''' 1-based index of the current dialog. GetDlg and GetFrm return Nothing when it is 0 or less.
    ''' </summary>
    Private lCurrentDlg_lc As Integer

    Public Sub New()
        colDlgs_lc = New Collection
    End Sub

    '--------------------------------------------------------------------
    ' Description:  Function which loops through the ini file looking
    '               for all possible sequencies of dialog boxes (one for
    '               each environment). The number of dialogs per sequence
    '               is initially unknown and they are therefore read until
    '               a NULL string is encountered.
    '
    ' Arguments:    Start section key name
    '
    ' Returns:      True - success, False - fail
    '
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Function Init(ByRef szSectName As String) As Boolean
        Try
            Init = False

            ' Keys are the numbers 1, 2, 3 and so on. Reading stops at the first number whose
            ' value is missing or empty, so a gap ends the sequence.
            Dim lN As Integer = 1
            Dim szKey As String = [Global].wizardDefinition_gb.IniFile.GetString(szSectName, lN, "")
            ' Passed from one dialog to the next through CreateDialog. It is True right after a
            ' run dialog.
            Dim bRunDlg As Boolean

            While (Not (szKey = ""))
                ' CreateDialog returns Nothing for an eNone type or a rejected result dialog, and
                ' that entry is not added, so the position passed is the next free one.
                Dim dialog As DlgCls = CreateDialog(szKey, colDlgs_lc.Count + 1, bRunDlg)
                If Not dialog Is Nothing Then
                    colDlgs_lc.Add(dialog)
                End If
                ' Get next dialog.
                lN = lN + 1
                szKey = [Global].wizardDefinition_gb.IniFile.GetString(szSectName, lN, "")

            End While

            ' All tool must end with a results dialog, even if this result 
            ' dialog is not allowed to alter any options, since if it ends 
            ' with a run dialog there is no way to know when the run has
            ' finished and you can continue.
            If CType(colDlgs_lc.Item(colDlgs_lc.Count), DlgCls).eType <> DlgCls.eDlgType.eOption Then
                ' The last dialog ends the tool unless it is an option dialog, which leads on to
                ' another sequence through NextSeq. With an empty section Item(0) throws, the
                ' message is shown and Init returns False.
                CType(colDlgs_lc.Item(colDlgs_lc.Count), DlgCls).bEnd = True
            End If

            Dim maxDummy As Integer = 0
            ' Passing 0 leaves lPrevSeq at 0, so Back on the first dialog reports eNoBack.
            ResetDialogSequence(maxDummy)

            Init = True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' dialogIndex is the position the dialog will take, so dialogIndex - 1 is the dialog added
    ''' just before it. bRunDlg comes in True when the previous dialog was a run dialog. It goes out
    ''' True only after a run dialog, and is left unchanged when Nothing is returned.
    ''' </summary>
    Public Function CreateDialog(ByVal dialogName As String, ByVal dialogIndex As Integer, ByRef bRunDlg As Boolean) As DlgCls
        Dim Dialog As DlgCls = New DlgCls
        Dim Type As DlgCls.eDlgType = Dialog.Init(dialogName, Not bRunDlg)

        Select Case Type

            Case DlgCls.eDlgType.eNone
                Return Nothing
            Case DlgCls.eDlgType.eRun
                ' A run dialog without a rack marks the dialog before it as the start point. The
                ' first dialog has no predecessor, hence dialogIndex > 1.
                If Not Dialog.bRackUsed And dialogIndex > 1 Then
                    CType(colDlgs_lc.Item(dialogIndex - 1), DlgCls).bStart = True
                End If

                bRunDlg = True
            Case DlgCls.eDlgType.eResult
                ' A result dialog is only allowed when files are closed on start. Otherwise the
                ' message is shown and Nothing is returned.
                If [Global].MyTool_gb.CloseFilesOnStart = False Then
                    Resources.MessageBox(MessageResourceId.NoResultDialogAllowedWithoutClosingPreviousBLR, _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Exclamation)
                    Return Nothing
                End If

                ' A dialog that directly follows a run dialog gets no Back.
                Dialog.bBack = IIf(bRunDlg, False, True)
                bRunDlg = False
            Case Else
                Dialog.bBack = IIf(bRunDlg, False, True)
                bRunDlg = False
        End Select

        Return Dialog
    End Function

    '--------------------------------------------------------------------
    ' Description:
    '
    ' Arguments:    None
    '
    ' Returns:      Nothing
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Sub ResetDialogSequence(Optional ByRef lPSeq As Integer = 0)

        lCurrentDlg_lc = 1
        bTimerStarted = False
        lPrevSeq = lPSeq

    End Sub

    Public Sub BagIO(ByVal direction As BagIODirection)
        Try
            Dim dlg As DlgCls
            For Each dlg In colDlgs_lc
                dlg.BagIO(direction)
            Next

        Catch ex As Exception

            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' At the first dialog the index stays at 1. eBackSeq is returned only when a previous sequence
    ''' was recorded.
    ''' </summary>
    Public Function BackDlg() As eBackDlg
        BackDlg = eBackDlg.eNoBack

        If lCurrentDlg_lc > 1 Then
            lCurrentDlg_lc = lCurrentDlg_lc - 1
            BackDlg = eBackDlg.eBack
        ElseIf lPrevSeq > 0 Then
            BackDlg = eBackDlg.eBackSeq
        End If
    End Function

    ''' <summary>
    ''' The order of the checks matters: a dialog marked bStart advances before the end test. Past
    ''' the last dialog, an option dialog gives eNextSeq and any other type gives eEnd, and the
    ''' index does not move.
    ''' </summary>
    Public Function NextDlg() As eNextDlg
        Try
            If GetDlg.bStart Then
                lCurrentDlg_lc = lCurrentDlg_lc + 1
                NextDlg = eNextDlg.eStart
            ElseIf lCurrentDlg_lc < colDlgs_lc.Count Then
                lCurrentDlg_lc = lCurrentDlg_lc + 1
                ' Arriving at a run dialog also reports eStart.
                If GetDlg.eType = DlgCls.eDlgType.eRun Then
                    NextDlg = eNextDlg.eStart
                Else
                    NextDlg = eNextDlg.eNext
                End If

            ElseIf GetDlg.eType = DlgCls.eDlgType.eOption Then
                NextDlg = eNextDlg.eNextSeq
            Else
                NextDlg = eNextDlg.eEnd
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    ''' <summary>
    ''' Only option dialogs carry a next sequence. 0 is returned for every other type.
    ''' </summary>
    Public Function NextSeq() As Integer
        Try
            If Me.GetDlg.eType = DlgCls.eDlgType.eOption Then
                NextSeq = GetDlg.NextSeq
            Else
                NextSeq = 0
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    '--------------------------------------------------------------------
    ' Description:
    '
    ' Arguments:    None
    '
    ' Returns:      Nothing
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Function GetDlg() As DlgCls

        Try
            ' An index beyond Count makes Item throw. The message is shown and Nothing is
            ' returned.
            If lCurrentDlg_lc > 0 Then
                GetDlg = CType(colDlgs_lc.Item(lCurrentDlg_lc), DlgCls)
            Else
                GetDlg = Nothing
            End If

        Catch ex As Exception

            ControlSoftware.ShowExceptionMessage(ex)

            GetDlg = Nothing
        End Try
    End Function

    '--------------------------------------------------------------------
    ' Description: Return current form.
    '
    ' Arguments:    None
    '
    ' Returns:      ban form object
    '
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Function GetFrm() As TooldriverBaseForm

        Try
            If lCurrentDlg_lc > 0 Then
                GetFrm = Me.GetDlg().GetFrm()
            Else
                GetFrm = Nothing
            End If

        Catch ex As Exception

            ControlSoftware.ShowExceptionMessage(ex)

            GetFrm = Nothing
        End Try
    End Function

    '--------------------------------------------------------------------
    ' Description:  Function that steps through all dialog boxes in the
    '               current sequence and returns the maximum width value.
    '
    ' Arguments:    None
    '
    ' Returns:      Maximum number of horizontal pixels for any dialog box
    '               in the current sequence.
    '
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Function GetMaxWidth() As Integer
        Try
            Dim Dialog As DlgCls
            Dim lMaxWidth As Integer = 0

            For Each Dialog In colDlgs_lc
                ' Result dialogs are left out of the size. When only result dialogs exist, the
                ' result is 0.
                If (Dialog.eType <> DlgCls.eDlgType.eResult) And _
                (lMaxWidth < Dialog.lWidth) Then
                    lMaxWidth = Dialog.lWidth
                End If
            Next

            GetMaxWidth = lMaxWidth

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)

        End Try

    End Function

    '--------------------------------------------------------------------
    ' Description:  Function that steps through all dialog boxes in the
    '               current sequence and returns the maximum height value.
    '
    ' Arguments:    None
    '
    ' Returns:      Maximum number of vertical pixels for any dialog box
    '               in the current sequence.
    '
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 11/07/98 Initial release.
    '--------------------------------------------------------------------
    Public Function GetMaxHeight() As Integer
        Try
            Dim Dialog As DlgCls
            Dim lMaxHeight As Integer = 0

            For Each Dialog In colDlgs_lc
                If (Dialog.eType <> DlgCls.eDlgType.eResult) And _
                (lMaxHeight < Dialog.lHeight) Then
                    lMaxHeight = Dialog.lHeight
                End If
            Next

            GetMaxHeight = lMaxHeight

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)

        End Try

    End Function

    ' Needed to get VB syntax "For Each Dialog In colDlgs_lc"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = colDlgs_lc.GetEnumerator
    End Function

    ''' <summary>
    ''' eStart is returned when leaving a bStart dialog or arriving at a run dialog.
    ''' </summary>
    Public Enum eNextDlg
        eNext
        eStart
        eEnd
        eNextSeq
    End Enum

    Public Enum eBackDlg
        eNoBack
        eBack
        eBackSeq
    End Enum

End Class
