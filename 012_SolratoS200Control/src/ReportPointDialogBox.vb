' Shows a modal dialog that adds a report point to a curve, or edits an existing one, and can
' apply the change to every curve in the same window. The two shared DoModal overloads create the
' form, set either the report point (edit) or the curve (add), fill the controls and show it.
' Which of those two fields is non-null decides the path taken by every later method. OK runs
' Verify, which checks the id, uniqueness, time and window against each affected curve, and then
' makes the changes through a DataModifier inside one audit-trail batch.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Forms
Imports Solrato.Windows.Forms
Imports Solrato.Data.ControlDataManagement
Imports System.Globalization

Public Class ReportPointDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region " Variables "

    'Module level variables to reference objects passed into method call
    Dim _dataManager As DataManager
    ''' <summary>
    ''' Set only by the edit overload of DoModal. When non-null it takes precedence over _curve in
    ''' every branch of the dialog.
    ''' </summary>
    Dim _reportPoint As ReportPointItem
    ''' <summary>
    ''' Set only by the add overload of DoModal. It is the curve that receives the new point and
    ''' whose window supplies the other curves when applying to all.
    ''' </summary>
    Dim _curve As CurveItem

    ''' <summary>
    ''' Decides only the caption of the apply-to-all check box in OnShown; data handling branches on
    ''' _reportPoint and _curve instead.
    ''' </summary>
    Private _mode As ModeTypes

    ''' <summary>
    ''' Used both as the text box MaxLength and as the length limit in VerifyReportPointId, so
    ''' changing it keeps the two checks in step.
    ''' </summary>
    Private Const MAX_ID_LENGTH As Integer = 20

#End Region

#Region " Private Constructor "

    'Private constructor means that class can only be instantiated by itself (through shared method calls)
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Set maximum text lengths (since designer does not support setting this)
        _idTextBox.MaxLength = MAX_ID_LENGTH
    End Sub

#End Region

#Region " DoModal methods "

    ''' <summary>
    ''' Add mode. defaultTime pre-fills the time box. The dialog is disposed before returning, so
    ''' the caller only gets the DialogResult, which is OK only when the points were created.
    ''' </summary>
    Public Shared Function DoModal(ByVal parent As Form, ByVal dataManager As DataManager, ByVal curve As CurveItem, ByVal allowBaselineChanges As Boolean, ByVal defaultTime As Double) As DialogResult
        Dim reportPointDialogBox As New ReportPointDialogBox
        reportPointDialogBox._dataManager = dataManager
        reportPointDialogBox._reportPoint = Nothing
        ' The fields must be assigned before InitializeDialog, because it chooses the add or edit
        ' layout by testing them.
        reportPointDialogBox._curve = curve

        'Set up screen values before showing dialog
        reportPointDialogBox.InitializeDialog(allowBaselineChanges, defaultTime)

        'Set mode
        reportPointDialogBox.Mode = ModeTypes.AddDelete

        'Center on parent
        reportPointDialogBox.StartPosition = FormStartPosition.CenterParent

        'Show dialog
        reportPointDialogBox.ShowDialog(parent)

        ' DialogResult is read before Dispose so the result is still available after the form is
        ' released.
        Dim result As DialogResult = reportPointDialogBox.DialogResult
        reportPointDialogBox.Dispose()
        Return result

    End Function

    ''' <summary>
    ''' Edit mode. The time box is filled from the report point, so the default time passed on is
    ''' unused here.
    ''' </summary>
    Public Shared Function DoModal(ByVal parent As Form, ByVal dataManager As DataManager, ByVal reportPoint As ReportPointItem, ByVal allowBaselineChanges As Boolean) As DialogResult
        Dim reportPointDialogBox As New ReportPointDialogBox
        reportPointDialogBox._dataManager = dataManager
        reportPointDialogBox._reportPoint = reportPoint
        reportPointDialogBox._curve = Nothing

        'Set up screen values before showing dialog
        reportPointDialogBox.InitializeDialog(allowBaselineChanges, 0)

        'Set mode
        reportPointDialogBox.Mode = ModeTypes.Edit

        'Center on parent
        reportPointDialogBox.StartPosition = FormStartPosition.CenterParent

        'Show dialog
        reportPointDialogBox.ShowDialog(parent)

        Dim result As DialogResult = reportPointDialogBox.DialogResult
        reportPointDialogBox.Dispose()
        Return result

    End Function
#End Region

#Region " Initialization "

    ''' <summary>
    ''' Fills the controls from the report point when editing, or with defaults when adding; if both
    ''' fields are null, no control values or caption are set.
    ''' </summary>
    Private Sub InitializeDialog(ByVal allowBaselineChanges As Boolean, ByVal defaultTime As Double)

        If Not Me._reportPoint Is Nothing Then
            Me.Text = "Edit Report Point"
            Me._idTextBox.Text = Me._reportPoint.Name
            Me._windowTextBox.Text = Me._reportPoint.Window.ToString()
            Me._timeTextBox.Text = Me._reportPoint.Time.ToString()
            Me._baselineCheckBox.Checked = Me._reportPoint.IsBaseline
            ' Apply-to-all starts checked in both modes, so by default an OK affects every curve
            ' of the window.
            Me._applyToAllCurvesCheckBox.Checked = True
            Me._applyToAllCurvesCheckBox.Enabled = True

        ElseIf Not Me._curve Is Nothing Then
            Me.Text = "Add Report Point"
            Me._idTextBox.Text = ""
            Me._windowTextBox.Text = CStr(5)
            ' One decimal place: a default time of 12.345 shows as "12.3".
            Me._timeTextBox.Text = defaultTime.ToString("#0.0")
            Me._baselineCheckBox.Checked = True
            Me._applyToAllCurvesCheckBox.Checked = True
            Me._applyToAllCurvesCheckBox.Enabled = True

        End If

        ' The baseline box is enabled in every case, regardless of allowBaselineChanges.
        Me._baselineCheckBox.Enabled = True

    End Sub
#End Region

#Region " Private properties "

    Private Property Mode() As ModeTypes
        Get
            Return _mode
        End Get
        Set(ByVal Value As ModeTypes)
            _mode = Value
        End Set
    End Property

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Runs during ShowDialog, after DoModal has set Mode, so the caption matches the mode.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)

        MyBase.OnShown(e)

        'Set apply to all text
        Select Case Me.Mode
            Case ModeTypes.[Edit]
                ' EDIT_TEXT's {0} takes the current name, e.g. a point "P1" gives: Apply to all
                ' occurrences of "P1" in this cycle.
                Me._applyToAllCurvesCheckBox.Text = [String].Format(EDIT_TEXT, Me._reportPoint.Name)
            Case ModeTypes.AddDelete
                Me._applyToAllCurvesCheckBox.Text = ADD_TEXT
        End Select

    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Dim dataModifier As DataModifier
        Dim reportPoint As ReportPointItem
        Dim reportPointName As String
        Dim auditBatchOpen As Boolean = False
        Try

            ' On failed validation the method returns without setting DialogResult, so the dialog
            ' stays open for correction.
            If Not Me.Verify() Then
                Return
            End If


            dataModifier = Me._dataManager.GetDataModifier()
            If Not Me._reportPoint Is Nothing Then


                '======================================================================================
                ' Editing existing reportpoint
                ' Change the reportpoint in current curve and also the ones in other curves if the
                ' apply-checkbox is checked 
                '======================================================================================
                Me._dataManager.GetDataModifier().BeginAuditTrailBatchUpdate()
                ' Tracks an open audit batch so the catch block can close it with a failure
                ' message if an edit throws part way.
                auditBatchOpen = True
                If Me._applyToAllCurvesCheckBox.Checked Then
                    ' The old name is captured before any edit, because EditReportPoint may rename
                    ' the point; each curve is then looked up, and the audit text written, with
                    ' the name it had before.
                    reportPointName = Me._reportPoint.Name
                    ' Walks every curve in the edited point's window; curves without a point of
                    ' that name are skipped rather than given a new one.
                    For Each curve As CurveItem In Me._reportPoint.Curve.Window.Curves
                        If curve.ReportPoints.ContainsKey(reportPointName) Then
                            reportPoint = curve.ReportPoints(reportPointName)
                            dataModifier.EditReportPoint(reportPoint, Me._idTextBox.Text, CDbl(Me._timeTextBox.Text), CDbl(Me._windowTextBox.Text), Me._baselineCheckBox.Checked)
                        End If
                    Next curve 'Next curve in window 
                    Me._dataManager.GetDataModifier().EndAuditTrailBatchUpdate(String.Format("Edited the report point '{0}' for all curves in cycle {1}.", reportPointName, Me._reportPoint.Curve.Window.Cycle.Name))
                Else
                    'Only change the reportpoint in current curve
                    reportPointName = _reportPoint.Name
                    dataModifier.EditReportPoint(Me._reportPoint, Me._idTextBox.Text, CDbl(Me._timeTextBox.Text), CDbl(Me._windowTextBox.Text), Me._baselineCheckBox.Checked)
                    Me._dataManager.GetDataModifier().EndAuditTrailBatchUpdate(String.Format("Edited the report point '{0}' in curve '{1}' in cycle {2}.", reportPointName, Me._reportPoint.Curve.Name, Me._reportPoint.Curve.Window.Cycle.Name))
                End If

            ElseIf Not Me._curve Is Nothing Then
                Me._dataManager.GetDataModifier().BeginAuditTrailBatchUpdate()
                auditBatchOpen = True
                If Me._applyToAllCurvesCheckBox.Checked Then
                    ' Every curve in the window gets a new point, including _curve itself.
                    For Each curve As CurveItem In Me._curve.Window.Curves
                        dataModifier.CreateReportPoint(Me._idTextBox.Text, CDbl(Me._timeTextBox.Text), CDbl(Me._windowTextBox.Text), Me._baselineCheckBox.Checked, curve)
                    Next curve

                    Me._dataManager.GetDataModifier().EndAuditTrailBatchUpdate(String.Format("Added the report point '{0}' to all curves in cycle {1}.", Me._idTextBox.Text, Me._curve.Window.Cycle.Name))
                Else
                    dataModifier.CreateReportPoint(Me._idTextBox.Text, CDbl(Me._timeTextBox.Text), CDbl(Me._windowTextBox.Text), Me._baselineCheckBox.Checked, Me._curve)

                    Me._dataManager.GetDataModifier().EndAuditTrailBatchUpdate(String.Format("Added the report point '{0}' to curve '{1}' in cycle {2}.", Me._idTextBox.Text, Me._curve.Name, Me._curve.Window.Cycle.Name))
                End If
            End If

            ' Cleared before DialogResult is set, so a later exception cannot close the batch a
            ' second time.
            auditBatchOpen = False
            ' Setting DialogResult on a modal form closes it and ends ShowDialog in DoModal.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            ' Only closes the batch if BeginAuditTrailBatchUpdate ran, so a failure before that
            ' point writes no audit entry.
            If auditBatchOpen Then
                Me._dataManager.GetDataModifier().EndAuditTrailBatchUpdate("The report point change did not complete.")
            End If
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which focuses the offending box and shows
    ''' a message: id present, id characters and length, id uniqueness, time parse, window parse,
    ''' then curve-range checks.
    ''' </summary>
    Private Function Verify() As Boolean

        Dim dataSelection As New DataSelection()

        'Trim spaces from the end and start of text boxes
        Me._idTextBox.Text = Me._idTextBox.Text.Trim()

        'Make sure something was entered for report point id
        If Me._idTextBox.Text.Length = 0 Then
            Me._idTextBox.Focus()
            MessageDialogBox.MessageBox(Me, "Enter a id", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Filled by VerifyReportPointId through ByRef only when it returns False.
        Dim returnedErrorMessage As String = ""

        'Make sure the text does not contain illegal characters/exceeds max length
        If Not Me.VerifyReportPointId(Me._idTextBox.Text, "report point id", returnedErrorMessage) Then
            Me._idTextBox.Focus()
            MessageDialogBox.MessageBox(Me, returnedErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        'Check if name is unique in context
        If Not Me._reportPoint Is Nothing Then 'Editing
            ' Case-insensitive compare: renaming "P1" to "p1" counts as unchanged and skips the
            ' uniqueness lookup.
            If [String].Compare(Me._reportPoint.Name, (Me._idTextBox.Text.Trim()), True) <> 0 Then
                ' The lookup is scoped to the cycle and name, and narrowed to the single curve
                ' when not applying to all, so a duplicate in another curve blocks only
                ' apply-to-all changes.
                dataSelection.AddCycle(Me._reportPoint.Curve.Window.Cycle.Name)
                dataSelection.AddReportPoint(Me._idTextBox.Text.Trim())
                If Not Me._applyToAllCurvesCheckBox.Checked Then
                    dataSelection.AddCurve(Me._reportPoint.Curve.Name)
                End If
                If Me._dataManager.GetDataReader().GetReportPoints(dataSelection).Count > 0 Then
                    Me._idTextBox.Focus()
                    MessageDialogBox.MessageBox(Me, "The Id must be unique within the specified context.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If 'Found id
            End If 'Did not change id

        ElseIf Not Me._curve Is Nothing Then
            ' When adding, the uniqueness lookup always runs, with the same cycle and curve
            ' scoping as editing.
            dataSelection.AddCycle(Me._curve.Window.Cycle.Name)
            dataSelection.AddReportPoint(Me._idTextBox.Text.Trim())
            If Not Me._applyToAllCurvesCheckBox.Checked Then
                dataSelection.AddCurve(Me._curve.Name)
            End If
            If Me._dataManager.GetDataReader().GetReportPoints(dataSelection).Count > 0 Then
                Me._idTextBox.Focus()
                MessageDialogBox.MessageBox(Me, "The Id must be unique within the specified context.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If 'Found id

        End If

        'Make sure time is correctly entered
        Dim time As Double
        Dim window As Integer
        Try
            ' Parse throws on text that is not a number in the current culture; the catch turns
            ' that into a message instead of an error.
            time = Double.Parse(Me._timeTextBox.Text, CultureInfo.CurrentCulture)
        Catch ex As Exception
            Me._timeTextBox.Focus()
            MessageDialogBox.MessageBox(Me, "Time must be a numeric value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        'Make sure window is correctly entered
        Try
            If Me._windowTextBox.Text.Length = 0 Then
                ' An empty window box counts as 0, which makes ValidateReportpoint skip the window
                ' checks.
                window = 0
            Else
                window = Int32.Parse(Me._windowTextBox.Text)
            End If
        Catch ex As Exception
            Me._windowTextBox.Focus()
            MessageDialogBox.MessageBox(Me, "Window must be a numeric value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        ' With apply-to-all, every curve in the window must accept the time and window; the first
        ' curve that fails stops validation with its own message.
        If Me._applyToAllCurvesCheckBox.Checked Then

            Dim windowToCheck As WindowItem = Nothing
            If Not Me._reportPoint Is Nothing Then
                windowToCheck = Me._reportPoint.Curve.Window
            ElseIf Not Me._curve Is Nothing Then
                windowToCheck = Me._curve.Window
            End If
            'Get all curves and check whether we can add a reportpoint to those curves too
            For Each curveToCheck As CurveItem In windowToCheck.Curves
                If Not ValidateReportpoint(curveToCheck, time, window) Then
                    Return False
                End If
            Next curveToCheck
        Else
            If Not Me._reportPoint Is Nothing Then
                If Not ValidateReportpoint(Me._reportPoint.Curve, time, window) Then
                    Return False
                End If
            ElseIf Not Me._curve Is Nothing Then
                If Not ValidateReportpoint(Me._curve, time, window) Then
                    Return False
                End If
            End If
        End If


        Return True

    End Function

    ''' <summary>
    ''' Returns False with a ready-made message for the first rule broken; dataName is lower-cased
    ''' in the text and capitalised at the start of the second sentence, e.g. "report point id"
    ''' gives "Report point id may not include...".
    ''' </summary>
    Private Function VerifyReportPointId(ByVal text As [String], ByVal dataName As [String], ByRef returnedErrorMessage As [String]) As Boolean
        Dim errorMessage As New StringBuilder()

        'Trim spaces from the end and start of text boxes
        text = (text.Trim())

        'Check for illegal characters
        If text.IndexOf(Microsoft.VisualBasic.ChrW(34)) >= 0 OrElse text.IndexOf("!"c) >= 0 OrElse text.IndexOf("~"c) >= 0 OrElse text.IndexOf("@"c) >= 0 OrElse text.IndexOf(";"c) >= 0 OrElse text.IndexOf(Microsoft.VisualBasic.ChrW(13)) >= 0 OrElse text.IndexOf(vbCrLf) >= 0 OrElse text.IndexOf(Microsoft.VisualBasic.ChrW(10)) >= 0 OrElse text.IndexOf(Microsoft.VisualBasic.ChrW(13) + Microsoft.VisualBasic.ChrW(10)) >= 0 OrElse text.IndexOf(Microsoft.VisualBasic.ChrW(0)) >= 0 Then
            errorMessage.Append("Illegal character(s) in ")
            errorMessage.Append(dataName.ToLower())
            errorMessage.Append("."c)
            errorMessage.Append(Microsoft.VisualBasic.ChrW(10))
            errorMessage.Append(dataName.Substring(0, 1).ToUpper())
            errorMessage.Append(dataName.Substring(1).ToLower())
            errorMessage.Append(" may not include quotation marks (""), exclamation marks (!),")
            errorMessage.Append(Microsoft.VisualBasic.ChrW(10))
            errorMessage.Append("semicolon (;), the @ character, the ~ character, TAB or ENTER.")
            returnedErrorMessage = errorMessage.ToString()
            Return False
        End If

        'Check for maximum length
        If text.Length > MAX_ID_LENGTH Then
            errorMessage.Append("Too many characters in ")
            errorMessage.Append(dataName.ToLower())
            errorMessage.Append(". Maximum number of characters is ")
            errorMessage.Append(MAX_ID_LENGTH.ToString())
            errorMessage.Append("."c)
            returnedErrorMessage = errorMessage.ToString()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks one curve: the time must lie within the curve's start and end values, and a non-zero
    ''' window must fit around the time within the bounds computed below; shows its own message and
    ''' focuses the box on failure.
    ''' </summary>
    Private Function ValidateReportpoint(ByVal curve As CurveItem, ByVal time As Double, ByVal window As Integer) As Boolean
        'Validate time against curve limits and window against available data
        Dim curveStartTime As Double
        Dim curveEndTime As Double
        Dim minValue As Double
        Dim maxValue As Double
        ' The start and end values it supplies bound the allowed time and are the basis of the
        ' window limits.
        curve.BDataCurve.GetMinMax(curveStartTime, curveEndTime, minValue, maxValue)

        ' Both ends are inclusive: with a range 0 to 10, time 10 passes and 10.5 is rejected.
        If time < curveStartTime Or time > curveEndTime Then
            Me._timeTextBox.Focus()
            MessageDialogBox.MessageBox(Me, "Time is out of range for " + curve.Name + ", valid range " + curveStartTime.ToString("G6") + " - " + curveEndTime.ToString("G6"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Dim aPoint As New System.Drawing.PointF
        Dim indexAfter As Integer
        Dim OK As Integer

        ' The returned index is treated as the data point after the requested time; its neighbours
        ' are read below.
        indexAfter = curve.BDataCurve.GetPointFromX(time, aPoint)
        If OK <> 0 Then
            Me._timeTextBox.Focus()
            MessageDialogBox.MessageBox(Me, "Failed to set report point on " + curve.Name + " at time " + time.ToString("G6"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' A window of 0 means no window, so no neighbour or width checks are made.
        If window <> 0 Then
            Dim minWindow As Double
            Dim maxWindow As Double = 2 * System.Math.Min((curveEndTime - time), (time - curveStartTime))
            Dim t As Double
            Try
                curve.BDataCurve.GetPoint(indexAfter - 1, curveStartTime, t)
            Catch ex As Exception
                If OK <> 0 Then
                    Me._timeTextBox.Focus()
                    MessageDialogBox.MessageBox(Me, "Cannot set report point, not enough data points in " + curve.Name + " before t=" + time.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End Try
            Try
                ' Reading the point after indexAfter fails when the time is too close to the end
                ' of the data, which is reported as too few points after t.
                curve.BDataCurve.GetPoint(indexAfter + 1, curveEndTime, t)
            Catch ex As Exception
                Me._timeTextBox.Focus()
                MessageDialogBox.MessageBox(Me, "Cannot set report point, not enough data points in " + curve.Name + " after t=" + time.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
            ' The width limits are twice the larger and twice the smaller distance from time to
            ' the two bounds as they stand here; e.g. bounds 3.5 and 4.5 with time 4 give both
            ' limits as 1, so a window of 1 passes.
            minWindow = 2 * System.Math.Max((curveEndTime - time), (time - curveStartTime))
            ' The 0.001 tolerance lets a window that differs from a limit only by rounding still
            ' pass.
            If (window - minWindow < -0.001) Or (window - maxWindow > 0.001) Then
                Me._windowTextBox.Focus()
                ' When the lower limit exceeds the upper one no width can pass, so a different
                ' message is shown instead of an empty range.
                If minWindow > maxWindow Then
                    MessageDialogBox.MessageBox(Me, "Cannot set report point, no valid window at requested time", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageDialogBox.MessageBox(Me, "Not enough data points for requested window in " + curve.Name + ", allowed range " + minWindow.ToString() + " - " + maxWindow.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Chooses the help topic from the same test as the rest of the dialog: a report point means
    ''' edit, otherwise add.
    ''' </summary>
    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            If Not Me._reportPoint Is Nothing Then
                MyShowHelpTopic(Me, HelpTopics.EditReportPoint)
            Else
                MyShowHelpTopic(Me, HelpTopics.AddReportpoint)
            End If
        Catch exception As Exception
            ExceptionDialogBox.ShowDialog(Me, exception)
        End Try
    End Sub
#End Region

#Region " Private enumerations "

    ''' <summary>
    ''' Edit is set by the report point overload of DoModal and AddDelete by the curve overload.
    ''' </summary>
    Private Enum ModeTypes
        [Edit]
        AddDelete
    End Enum

#End Region

#Region " Private constants "

    ''' <summary>
    ''' Composite format string; {0} receives the report point's name in OnShown.
    ''' </summary>
    Const EDIT_TEXT As String = "Apply to all occurrences of ""{0}"" in this cycle"
    Const ADD_TEXT As String = "Add to all curves in this cycle"

#End Region


End Class 'ReportPointDialogBox
