' Holds one tool's definition as read from the wizard definition INI: name, help file path, dialog
' sequences, experiment collection and result dialog section. Init must succeed before navigation,
' because it loads sections DlgSeq1..DlgSeqN into a 1-based Collection. lCurDlgSeq_lc selects the
' current sequence; NextDlg and BackDlg delegate to that sequence and change the index when it
' reports a move to another sequence. Experiment timing runs through colExp: SetStartTime clears
' pause accounting, PauseTime and ContinueTime add up paused time, and SetEndTime subtracts that
' total from the measured duration.
Option Explicit On 

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.IO
Friend Class ToolCls
	Implements System.Collections.IEnumerable

	Private szName As String = "" ' Short name of tool
	Private szHelpFile As String = "" ' Full path to HLP file
    Private colExp As BWToolDriver.ExperimentCol
	Private bCloseFilesOnStart As Boolean
    Private _resultDialogSectionName As String
	''' <summary>
	''' 1-based position in colDlgSeqs_lc, read by CurrentDlgSeqCls.
	''' </summary>
	Private lCurDlgSeq_lc As Integer
	''' <summary>
	''' Read from DlgSeqCount; must be at least 1.
	''' </summary>
	Private lNumbOfSeqs_lc As Integer
    Private colDlgSeqs_lc As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Running total of paused time since the last SetStartTime; one tracker is shared by every
    ''' experiment of the tool.
    ''' </summary>
    Private _pauseStartTime As DateTime = _NOTIME
    Private _pauseTime As TimeSpan
    ''' <summary>
    ''' Declared after _pauseStartTime, so that initializer reads this field's default value, which
    ''' equals DateTime.MinValue anyway.
    ''' </summary>
    Private ReadOnly _NOTIME As DateTime = DateTime.MinValue
    '14.12.2004 Class Support Code Begin
	Public Property Name() As String
		Get
			Name = szName
		End Get
		Set(ByVal Value As String)
			szName = Value
		End Set
	End Property

	Public Property HelpFile() As String
		Get
			HelpFile = szHelpFile
		End Get
		Set(ByVal Value As String)
			szHelpFile = Value
		End Set
	End Property

	Public Property ExperimentCollection() As BWToolDriver.ExperimentCol
		Get
			ExperimentCollection = colExp
		End Get
		Set(ByVal Value As BWToolDriver.ExperimentCol)
			colExp = Value
		End Set
	End Property

	Public Property CloseFilesOnStart() As Boolean
		Get
			CloseFilesOnStart = bCloseFilesOnStart
		End Get
		Set(ByVal Value As Boolean)
			bCloseFilesOnStart = Value
		End Set
	End Property


    ''' <summary>
    ''' Contains the section name of the Definition File which specifies the
    ''' definition file of the results dialog.
    ''' </summary>
    ''' <remarks>This key/value is located in the Driver-defintion file under "[Config]" and is called
    '''  "ResultSectionName" This sectionn name is then used to search for the
    '''  "DefinitionFile" in the Experiment definition file (INI File under "[ResultSection]"
    ''' </remarks>
    Public Property ResultDialogSectionName() As String
        Get
            Return _resultDialogSectionName
        End Get
        Set(value As String)
            _resultDialogSectionName = value
        End Set
    End Property

    ''' <summary>
    ''' If a result dialog section is defined, a new dialog definition for the
    ''' result will be created.
    ''' </summary>
    ''' <returns>If no result dialog is supported, Nothing is returned.</returns>
    ''' <remarks>The dialog is created every time this method is called. Care should be taken to dispose the Dialog when not needed.</remarks>
    Public Function GetResultDialog() As BWToolDriver.DlgCls
        Dim rDlg As BWToolDriver.DlgCls = Nothing
        If Not String.IsNullOrEmpty(_resultDialogSectionName) Then
            Dim dlgSeqCls As BWToolDriver.DlgSeqCls = New BWToolDriver.DlgSeqCls
            rDlg = dlgSeqCls.CreateDialog(_resultDialogSectionName, _
                                          Nothing, False)
        End If
        Return rDlg
    End Function

    ''' <summary>
    ''' Uses the same test as GetResultDialog, so it is True exactly when that method returns a
    ''' dialog.
    ''' </summary>
    Public Function SupportsTemporaryResultDialog() As Boolean
        Return Not String.IsNullOrEmpty(Me._resultDialogSectionName)
    End Function

	''' <summary>
	''' Index 1 is set before any sequence exists; CurrentDlgSeqCls fails until Init has loaded one.
	''' </summary>
	Public Sub New()
		MyBase.New()
		colExp = New BWToolDriver.ExperimentCol
		lCurDlgSeq_lc = 1
	End Sub

	''' <summary>
	''' Returns True only when the header, config and every sequence load; all failures are shown
	''' and reported as False.
	''' </summary>
	Public Function Init() As Boolean
		Dim X As Integer
		Dim objIni As Solrato.IO.IniFile

        Try
            ' With no definition file, defaults are set and the function returns False because
            ' Init is never assigned.
            If wizardDefinition_gb.FileName = "" Then
                szName = ""
                szHelpFile = ""
                lNumbOfSeqs_lc = 0
                bCloseFilesOnStart = True
                Me._resultDialogSectionName = String.Empty
                Exit Function
            End If


            objIni = wizardDefinition_gb.IniFile

            szName = objIni.GetString("Header", "Name", "")
            szHelpFile = objIni.GetString("Config", "HelpFile", "")
            ' Search order is the options path, then the system path, then the startup folder, and
            ' the first file found wins. An empty HelpFile key combines to the folder itself,
            ' which File.Exists rejects, so the result is "".
            If System.IO.File.Exists(System.IO.Path.Combine(Solrato.S200.Control.ApplicationManagement.ControlSoftware.PathToIFCOptions, szHelpFile)) Then
                szHelpFile = System.IO.Path.Combine(Solrato.S200.Control.ApplicationManagement.ControlSoftware.PathToIFCOptions, szHelpFile)
            ElseIf System.IO.File.Exists(System.IO.Path.Combine(Solrato.S200.Control.ApplicationManagement.ControlSoftware.PathToSystem, szHelpFile)) Then
                szHelpFile = System.IO.Path.Combine(Solrato.S200.Control.ApplicationManagement.ControlSoftware.PathToSystem, szHelpFile)
            ElseIf System.IO.File.Exists(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, szHelpFile)) Then
                szHelpFile = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, szHelpFile)
            Else
                szHelpFile = ""
            End If
            lNumbOfSeqs_lc = objIni.GetInteger("Config", "DlgSeqCount", 0)
            bCloseFilesOnStart = objIni.GetBoolean("Config", "CloseFilesOnStart", True)
            _resultDialogSectionName = objIni.GetString("Config", "ResultSectionName", String.Empty)

            ' This exception is caught below, shown, and turned into a False result.
            If lNumbOfSeqs_lc < 1 Then
                Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolNumberOfRunsTooLow)
            End If

            ' Releases the local reference only; wizardDefinition_gb keeps its INI object.
            objIni = Nothing


            Dim objDlgSeq As BWToolDriver.DlgSeqCls
            ' Example: DlgSeqCount=3 loads DlgSeq1, DlgSeq2, DlgSeq3. A failing section stops the
            ' loop, leaving the earlier ones in the collection.
            For X = 1 To lNumbOfSeqs_lc
                objDlgSeq = New BWToolDriver.DlgSeqCls
                If Not objDlgSeq.Init("DlgSeq" & CStr(X)) Then
                    Init = False
                    Exit Function
                End If

                colDlgSeqs_lc.Add(objDlgSeq)
            Next

            If colDlgSeqs_lc.Count > 0 Then
                lCurDlgSeq_lc = 1
                Dim dialog As BWToolDriver.DlgCls = CurrentDlgSeqCls.GetDlg()
                If dialog IsNot Nothing Then
                    ' Marks the very first dialog with bBack = False.
                    dialog.bBack = False
                End If
            End If

            Init = True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Init = False
        End Try

    End Function

    ''' <summary>
    ''' Reads the section name from the global MyTool_gb rather than from this instance, and returns
    ''' "" when that name is empty.
    ''' </summary>
    Public Function GetDefinitionFileName() As String
        Dim resultFileName As String

        resultFileName = String.Empty

        If Not String.IsNullOrEmpty(MyTool_gb.ResultDialogSectionName) Then
            resultFileName = _
                wizardDefinition_gb.IniFile.GetString( _
                    MyTool_gb.ResultDialogSectionName, _
                    "DefinitionFile", _
                    "")
        End If

        Return resultFileName

    End Function

    ''' <summary>
    ''' Forwards to each sequence in load order; the first exception ends the loop and is shown.
    ''' </summary>
    Public Sub BagIO(ByVal direction As BagIODirection)
        Try
            ' Call BagIO for all dialog seq
            Dim objDlgSeq As BWToolDriver.DlgSeqCls
            For Each objDlgSeq In colDlgSeqs_lc
                objDlgSeq.BagIO(direction)
            Next
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' On eBackSeq, lPrevSeq is read from the sequence being left, and callers receive a plain
    ''' eBack. After an exception the result is the enum's default value.
    ''' </summary>
    Public Function BackDlg() As BWToolDriver.DlgSeqCls.eBackDlg
        Try
            Dim e As BWToolDriver.DlgSeqCls.eBackDlg
            e = CurrentDlgSeqCls.BackDlg()
            Select Case e
                Case BWToolDriver.DlgSeqCls.eBackDlg.eBackSeq
                    lCurDlgSeq_lc = CurrentDlgSeqCls.lPrevSeq
                    BackDlg = DlgSeqCls.eBackDlg.eBack
                Case Else
                    BackDlg = e
            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Function NextDlg() As BWToolDriver.DlgSeqCls.eNextDlg
        Try
            Dim lSeq As Integer
            Dim e As BWToolDriver.DlgSeqCls.eNextDlg
            e = CurrentDlgSeqCls.NextDlg()
            Select Case e
                Case DlgSeqCls.eNextDlg.eNextSeq
                    lSeq = lCurDlgSeq_lc
                    ' NextSeq returns the target index, and 0 means no target. After the switch,
                    ' CurrentDlgSeqCls is the new sequence, which is reset with the index of the
                    ' one just left.
                    lCurDlgSeq_lc = CurrentDlgSeqCls.NextSeq()
                    If lCurDlgSeq_lc = 0 Then
                        Resources.MessageBox(MessageResourceId.NextSequenceNotFound, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand)
                        NextDlg = DlgSeqCls.eNextDlg.eEnd
                    Else
                        CurrentDlgSeqCls.ResetDialogSequence(lSeq)
                        NextDlg = DlgSeqCls.eNextDlg.eNext
                    End If
                Case Else
                    NextDlg = e
            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Sub AddExperiment(ByVal szExpr As String, Optional ByVal bInclude As Boolean = False)
        colExp.Add(szExpr, bInclude)
    End Sub

    Public Function GetDlg() As BWToolDriver.DlgCls
        GetDlg = CurrentDlgSeqCls.GetDlg()
    End Function

    Public Function GetFrm() As BWToolDriver.TooldriverBaseForm
        GetFrm = CurrentDlgSeqCls.GetFrm()
    End Function

    ''' <summary>
    ''' Seconds, as TimerDlg.StartTimer reads them.
    ''' </summary>
    Public Function GetRunTime() As Integer
        GetRunTime = colExp.GetRunTime()
    End Function

    ''' <summary>
    ''' This flag belongs to the current sequence, not to the tool.
    ''' </summary>
    Public Function IsTimerStarted() As Boolean
        IsTimerStarted = CurrentDlgSeqCls.bTimerStarted
    End Function

    Public Sub SetTimerStarted(ByRef bStarted As Boolean)
        CurrentDlgSeqCls.bTimerStarted = bStarted
    End Sub

	''' <summary>
	''' Starts the experiment clock and drops any pause state left from an earlier experiment.
	''' </summary>
	Public Sub SetStartTime(ByRef szName As String)
        _pauseStartTime = _NOTIME
        _pauseTime = TimeSpan.Zero
        colExp.SetStartTime(szName, Now)
	End Sub

	''' <summary>
	''' A second call before ContinueTime moves the pause start to the later time.
	''' </summary>
	Public Sub PauseTime()
        _pauseStartTime = Now
	End Sub
	
	''' <summary>
	''' Adds the span only if a pause is open, so unmatched calls do nothing.
	''' </summary>
	Public Sub ContinueTime()
        If Not _pauseStartTime = _NOTIME Then
            _pauseTime = _pauseTime.Add(Now.Subtract(_pauseStartTime))
            _pauseStartTime = _NOTIME
        End If
	End Sub
	
	''' <summary>
	''' Experiment seconds equal now minus start minus paused total, rounded by CInt. Example: start
	''' 10:00:00, end 10:05:00, 30 s paused, gives 270. A pause still open is not subtracted.
	''' </summary>
	Public Sub SetEndTime(ByRef szName As String)
        Dim startTime As DateTime
        Dim experimentTime As TimeSpan
        startTime = colExp.GetStartTime(szName)
        experimentTime = Now.Subtract(startTime)
        experimentTime = experimentTime.Subtract(_pauseTime)
        colExp.SetExperimentTime(szName, CInt(experimentTime.TotalSeconds))
	End Sub
	
	''' <summary>
	''' szName must already be in colExp.
	''' </summary>
	Public Sub SetExpFinished(ByRef szName As String, ByRef bFinished As Boolean)
        colExp.Item(szName).bFinished = bFinished
	End Sub
	
	Public Sub StoreExpTimes()
		colExp.Save()
	End Sub
	
	
	''' <summary>
	''' Largest width reported by any sequence. Returns 0 with no sequences and also after an
	''' exception, since GetMaxWidth is then never assigned.
	''' </summary>
	Public Function GetMaxWidth() As Integer
		Dim objDlg As BWToolDriver.DlgSeqCls
		Dim lWidth As Integer
		
        Try
            lWidth = 0

            For Each objDlg In colDlgSeqs_lc
                If lWidth < objDlg.GetMaxWidth() Then
                    lWidth = objDlg.GetMaxWidth()
                End If
            Next

            GetMaxWidth = lWidth
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

	''' <summary>
	''' Same rule as GetMaxWidth, applied to heights.
	''' </summary>
	Public Function GetMaxHeight() As Integer
		Dim objDlg As BWToolDriver.DlgSeqCls
		Dim lHeight As Integer
		
        Try
            lHeight = 0

            For Each objDlg In colDlgSeqs_lc
                If lHeight < objDlg.GetMaxHeight() Then
                    lHeight = objDlg.GetMaxHeight()
                End If
            Next
            GetMaxHeight = lHeight
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

	''' <summary>
	''' Yields the DlgSeqCls objects in load order.
	''' </summary>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		GetEnumerator = colDlgSeqs_lc.GetEnumerator()
	End Function
	
	Private ReadOnly Property CurrentDlgSeqCls() As DlgSeqCls
		Get
			' An Integer key selects by 1-based position, so an index outside 1..Count throws.
			CurrentDlgSeqCls = DirectCast(colDlgSeqs_lc.Item(lCurDlgSeq_lc), DlgSeqCls)
		End Get
	End Property
End Class
