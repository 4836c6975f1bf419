''' <summary>
''' Draws a wizard progress bar on _wizardProgressPanel, one equal-width segment per step, with the
''' current step filled in the marker color. It moves between steps when the host calls
''' SetWizardStep or when the user clicks or drags beside the marker. Forward moves depend on
''' CanProceed and on a BehaviourOnCanNotProceed mode picked from a context menu: block silently,
''' show a message, or skip validation. Every state change invalidates the panel, so its Paint
''' handler redraws through UpdateGui, and three events report step, color and behaviour changes.
''' While _timer is active, step changes are ignored.
''' </summary>
Public Class WizardNavigatorUserControl

#Region " Declarations "

    ''' <summary>
    ''' Caption of the can't-proceed message boxes.
    ''' </summary>
    Public Const APPLICATION_NAME As String = "Software Problem Report Wizard"

    ''' <summary>
    ''' Throttle for step changes: SetWizardStep and MouseDown do nothing while it reports IsActive,
    ''' and each SetWizardStep call that passes that guard restarts it, as do MouseUp and
    ''' MouseLeave.
    ''' </summary>
    Private _timer As DelayTimer
    Private _noOfWizardSteps As Integer
    ''' <summary>
    ''' One-based index of the shown step. It is 1 after construction and after NoOfWizardSteps is
    ''' set, and back navigation stops at 1.
    ''' </summary>
    Private _currentWizardStep As Integer
    Private _markerColor As Color
    ''' <summary>
    ''' Fill for the segments other than the marker. Only the MarkerColor setter computes it.
    ''' </summary>
    Private _backgroundColor As Color
    Private _useMarkerGripLines As Boolean
    Private _useMarker3D As Boolean
    ''' <summary>
    ''' Together with _canNotProceedBehaviour this decides forward movement: moving on is allowed
    ''' when it is True or the behaviour is NO_ACTION.
    ''' </summary>
    Private _canProceed As Boolean
    Private _canNotProceedBehaviour As BehaviourOnCanNotProceed
    ''' <summary>
    ''' Text for the can't-proceed message box; a null or empty value falls back to a generic
    ''' prompt.
    ''' </summary>
    Private _cantProceedExplanation As String
    ''' <summary>
    ''' Optional control that gets focus after the can't-proceed message box is closed.
    ''' </summary>
    Private _controlToSetFocusTo As Control
    ''' <summary>
    ''' True between a left-button press on the panel and the next MouseUp or MouseLeave; MouseMove
    ''' only changes steps while it is set.
    ''' </summary>
    Private _pnlMouseDown As Boolean
    ''' <summary>
    ''' Last X seen during a drag, so MouseMove can skip stepping when the pointer has not moved
    ''' horizontally.
    ''' </summary>
    Private _lastMouseX As Integer
    Private _firstMovement As Boolean
    ''' <summary>
    ''' Only changed through AllowNoValidation, whose setter also sets the visibility of the No
    ''' Validation menu item.
    ''' </summary>
    Private _allowNoValidation As Boolean = True
    ''' <summary>
    ''' One-based step numbers that back navigation skips over. It is created on first use by
    ''' SetHiddenStepsOnBackMovement, so Nothing means no step is hidden.
    ''' </summary>
    Private _hiddenStepsOnBack As List(Of Integer)

#End Region


#Region " Events Declarations "

    ''' <summary>
    ''' Raised with the one-based step from the constructor, on Load, when NoOfWizardSteps is set,
    ''' and after each SetWizardStep call that passes its guard, even when that call left the step
    ''' unchanged.
    ''' </summary>
    Public Event WizardStepChanged As EventHandler(Of WizStepChangedEventArgs)
    ''' <summary>
    ''' Carries the marker color together with the background color derived from it.
    ''' </summary>
    Public Event WizardMarkerColorChanged As EventHandler(Of WizStepColorEventArgs)
    ''' <summary>
    ''' Raised on every assignment to CanNotProceedBehaviour and again on Load.
    ''' </summary>
    Public Event WizardCantProceedBehaviourChanged As EventHandler(Of WizNavCantProceedBehaviourChangedEventArgs)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' InitiateNavigator raises WizardStepChanged during construction, before any outside handler
    ''' can subscribe, which is why Load raises the events again.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitiateNavigator()
    End Sub

#End Region

#Region " Properties "


    Public Property CantProceedExplanation() As String
        Get
            Return _cantProceedExplanation
        End Get
        Set(ByVal Value As String)
            _cantProceedExplanation = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning this off hides the No Validation menu item. If NO_ACTION is the current mode, it
    ''' also switches to SHOW_PROBLEM_MESSAGE and updates the menu checks to match, so a hidden mode
    ''' cannot stay selected.
    ''' </summary>
    Public Property AllowNoValidation() As Boolean
        Get
            Return _allowNoValidation
        End Get
        Set(ByVal Value As Boolean)
            _allowNoValidation = Value
            Me._mnuNoValidation.Visible = Value
            If Value = False And Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION Then
                Me._mnuDisableNext.Checked = False
                Me._mnuShowExpectedInput.Checked = True
                Me._mnuNoValidation.Checked = False
                ' Assigning through the property repaints the panel and raises
                ' WizardCantProceedBehaviourChanged.
                CanNotProceedBehaviour = BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE
                Invalidate()
            End If

        End Set
    End Property

    Public Property ControlToSetFocusTo() As Control
        Get
            Return _controlToSetFocusTo
        End Get
        Set(ByVal Value As Control)
            _controlToSetFocusTo = Value
        End Set
    End Property

    ''' <summary>
    ''' The host sets this as the current step's input becomes valid or invalid. The repaint updates
    ''' the greyed Next area in DISABLE_NEXT mode.
    ''' </summary>
    Public Property CanProceed() As Boolean
        Get
            Return _canProceed
        End Get
        Set(ByVal Value As Boolean)
            _canProceed = Value
            Me._wizardProgressPanel.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Repaints because the Next area and text color depend on the mode, then tells listeners. The
    ''' menu check marks are not touched here, so setting the mode from code leaves them as they
    ''' were.
    ''' </summary>
    Public Property CanNotProceedBehaviour() As BehaviourOnCanNotProceed
        Get
            Return _canNotProceedBehaviour
        End Get
        Set(ByVal Value As BehaviourOnCanNotProceed)
            _canNotProceedBehaviour = Value
            _wizardProgressPanel.Invalidate()
            RaiseEvent WizardCantProceedBehaviourChanged(Me, New WizNavCantProceedBehaviourChangedEventArgs(Value))
        End Set
    End Property

    ''' <summary>
    ''' Unlike the grip menu handler, this setter neither repaints nor updates the menu check.
    ''' </summary>
    Public Property MarkerGripLines() As Boolean
        Get
            Return _useMarkerGripLines
        End Get
        Set(ByVal Value As Boolean)
            _useMarkerGripLines = Value
        End Set
    End Property

    Public Property MarkerColor() As Color
        Get
            Return _markerColor
        End Get
        Set(ByVal Value As Color)
            _markerColor = Value

            ' Make a lighter background for unselected wizard steps
            Dim brightness As Double = _markerColor.GetBrightness
            Dim newBrightness As Double = brightness + (1 - brightness) / 1.3F
            Dim newSat As Double = _markerColor.GetSaturation * 0.5
            Dim newHue As Single = _markerColor.GetHue
            _backgroundColor = ColorByHSLProvider.GetColorByHSLProgramatic(newHue, newSat, newBrightness, True)

            _wizardProgressPanel.Invalidate()
            RaiseEvent WizardMarkerColorChanged(Me, New WizStepColorEventArgs(Value, _backgroundColor))
        End Set
    End Property

    ''' <summary>
    ''' Resets to step 1 and raises WizardStepChanged before the repaint; the hidden-step list is
    ''' kept.
    ''' </summary>
    Public Property NoOfWizardSteps() As Integer
        Get
            Return _noOfWizardSteps
        End Get
        Set(ByVal Value As Integer)
            _noOfWizardSteps = Value
            _currentWizardStep = 1
            RaiseEvent WizardStepChanged(Me, New WizStepChangedEventArgs(_currentWizardStep))
            _wizardProgressPanel.Invalidate()
        End Set
    End Property

    Public ReadOnly Property CurrentWizardStepBaseOne() As Integer
        Get
            Return _currentWizardStep
        End Get
    End Property

    ''' <summary>
    ''' With zero steps this is False, because the current step is still 1.
    ''' </summary>
    Public ReadOnly Property IsLastStep() As Boolean
        Get
            Return (_currentWizardStep = _noOfWizardSteps)
        End Get
    End Property

    Public ReadOnly Property IsFirstStep() As Boolean
        Get
            Return (_currentWizardStep = 1)
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for any mode not listed.
    ''' </summary>
    Public ReadOnly Property CantProceedBehaviourDescription() As String
        Get
            Dim desc As String = ""
            Select Case _canNotProceedBehaviour
                Case BehaviourOnCanNotProceed.DISABLE_NEXT
                    desc = "Disable Next"
                Case BehaviourOnCanNotProceed.NO_ACTION
                    desc = "No Validation"
                Case BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE
                    desc = "Show Problem Message"
            End Select
            Return desc
        End Get
    End Property

#End Region

#Region " Public "

    ''' <summary>
    ''' Returns the background color for wizard steps that not currently is selected
    ''' No property, as this is set by the navigator based on the marker color
    ''' </summary>
    Public ReadOnly Property MarkerBackColor() As Color
        Get
            Return _backgroundColor
        End Get
    End Property

    ''' <summary>
    ''' Either increments or decrements the current wizard step
    ''' </summary>
    ''' <param name="increment">Wether to increment (*true*) or decrement (*false*) the current wizard step</param>
    Public Sub SetWizardStep(ByVal increment As Boolean)
        ' Does nothing with fewer than two steps or while the timer is active. Repeated calls
        ' during a drag therefore move at most one step until the timer is no longer active.
        If _noOfWizardSteps > 1 AndAlso Not _timer.IsActive Then
            Dim wasFirstStep = (Me.CurrentWizardStepBaseOne = 1)

            ' Forward moves only from a step before the last. When CanProceed is False,
            ' SHOW_PROBLEM_MESSAGE shows the message and stays, NO_ACTION advances anyway, and
            ' DISABLE_NEXT stays silently.
            If Not Me.CurrentWizardStepBaseOne = _noOfWizardSteps And increment Then
                If Me.CanProceed = False And Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE And Me.CanProceed = False Then
                    ShowCantProceedMessage()
                Else
                    If Me.CanProceed Or Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION Then
                        Me._currentWizardStep += 1
                    End If
                End If
            ElseIf Not wasFirstStep And Not increment Then

                ' Handle back. Check for hidden review steps
                Dim stepIsShown As Boolean
                ' Steps back at least once, then keeps stepping while the landed step is in
                ' _hiddenStepsOnBack, stopping at step 1 even if step 1 is listed. Example: from
                ' step 4 with step 3 hidden, it lands on 3, finds it hidden, and stops at 2.
                Do
                    stepIsShown = True
                    _currentWizardStep -= 1

                    If _hiddenStepsOnBack IsNot Nothing Then
                        For Each [step] As Integer In _hiddenStepsOnBack
                            If [step] = _currentWizardStep Then
                                stepIsShown = False
                                Exit For
                            End If
                        Next
                    End If
                Loop Until stepIsShown Or _currentWizardStep <= 1
            End If

            wasFirstStep = (Me.CurrentWizardStepBaseOne = 1)
            Dim isFirstStep = (Me.CurrentWizardStepBaseOne = 1)
            Dim isLastStep = (Me.CurrentWizardStepBaseOne = _noOfWizardSteps)

            ' The event fires and the timer restarts whether or not the step moved, for example
            ' when a forward move was refused.
            RaiseEvent WizardStepChanged(Me, New WizStepChangedEventArgs(_currentWizardStep))

            _wizardProgressPanel.Invalidate()
            _timer.StartTimer()
        End If
    End Sub

    ''' <summary>
    ''' Hide a step on back movement (typically a "view" step.)
    ''' </summary>
    ''' <param name="oneBaseStepIndex">Step no that should be hidden on back movement</param>
    Public Sub SetHiddenStepsOnBackMovement(ByVal oneBaseStepIndex As Integer)
        ' Duplicates are ignored. Numbers outside 1 to NoOfWizardSteps are stored but never
        ' matched by the back loop, and a listed step is still reached when moving forward.
        If _hiddenStepsOnBack Is Nothing Then
            _hiddenStepsOnBack = New List(Of Integer)
        End If

        If Not _hiddenStepsOnBack.Contains(oneBaseStepIndex) Then
            _hiddenStepsOnBack.Add(oneBaseStepIndex)
        End If
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Handles when a user tries to proceed, but hasn't met the requirements
    ''' </summary>
    Private Sub ShowCantProceedMessage()
        ' MessageBox.Show is modal, so focus moves to _controlToSetFocusTo only after the user
        ' closes the box.
        If String.IsNullOrEmpty(_cantProceedExplanation) Then
            MessageBox.Show("Please complete all fields", APPLICATION_NAME, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(_cantProceedExplanation, APPLICATION_NAME, _
             MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If _controlToSetFocusTo IsNot Nothing Then
            _controlToSetFocusTo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Creates the inital variables and raises the WizardStepChanged event
    ''' </summary>
    Private Sub InitiateNavigator()

        ' Must run before any mouse event or SetWizardStep call, since those read _timer.IsActive.
        _timer = New DelayTimer
        _currentWizardStep = 1
        ' The display flags start from the designer check state of the context menu items.
        _useMarker3D = Me._mnuMarker3D.Checked
        _useMarkerGripLines = Me._mnuMarkerGrips.Checked

        ' Raise events so init values are set
        RaiseEvent WizardStepChanged(Me, New WizStepChangedEventArgs(_currentWizardStep))

    End Sub

    ''' <summary>
    ''' Updates the visuals
    ''' </summary>
    ''' <param name="g">The graphics object used to update the visuals</param>
    Private Sub UpdateGui(ByVal g As Graphics)

        ' Step texts
        Dim stepY As Integer = CInt(Me._wizardProgressPanel.Height / 2) - 8

        ' Segment width is panel width divided by step count, rounded by CInt. For a 600-pixel
        ' panel with 4 steps at step 3: width 150, marker from 300 to 450, earlier steps 0 to 300,
        ' later steps 450 to 600.
        If _noOfWizardSteps > 0 Then
            Dim stepTotalWidth = CInt(Me._wizardProgressPanel.Width / _noOfWizardSteps)
            Dim xStepStart As Integer = (_currentWizardStep - 1) * stepTotalWidth

            ' setup the "current step"
            Using markerBrush As New SolidBrush(_markerColor)
                g.FillRectangle(markerBrush, New Rectangle(xStepStart, 0, stepTotalWidth, _wizardProgressPanel.Height))
            End Using

            ' setup previous steps
            Using backBrush As New SolidBrush(_backgroundColor)
                g.FillRectangle(backBrush, New Rectangle(0, 0, xStepStart, _wizardProgressPanel.Height))
            End Using

            ' Setup Next (should be disabled if next least comes false)
            Dim c As Color = _backgroundColor
            ' In DISABLE_NEXT mode with CanProceed False, the later steps take the control's
            ' BackColor instead of the background color, showing Next as unavailable.
            If Me.CanProceed = False And Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.DISABLE_NEXT Then
                c = Me.BackColor
            End If
            Using nextBrush As New SolidBrush(c)
                ' The width is whatever remains to the panel edge, so pixels lost when CInt rounds
                ' stepTotalWidth down are still filled.
                g.FillRectangle(nextBrush, New Rectangle(xStepStart + stepTotalWidth, 0, _wizardProgressPanel.Width - (xStepStart + stepTotalWidth), _wizardProgressPanel.Height))
            End Using

            Dim newBrightness As Double
            Dim newBrightness2 As Double
            Dim col As Color
            Dim col2 As Color
            Dim pen As System.Drawing.Pen = Nothing
            Dim pen2 As System.Drawing.Pen = Nothing
            Dim brightness As Single = _markerColor.GetBrightness
            Dim delimiterWidth As Integer = 2
            ' The 3D border uses a lighter pen (brightness halfway to white, saturation times 0.4)
            ' on the top and left and a darker pen (half brightness) on the right and bottom. For
            ' brightness 0.4 that gives 0.7 and 0.2. The bottom edge sits 2 x delimiterWidth above
            ' the panel bottom.
            If _useMarker3D Then

                newBrightness = brightness + (1 - brightness) / 2
                newBrightness2 = brightness / 2
                col = ColorByHSLProvider.GetColorByHSLProgramatic(_markerColor.GetHue, _markerColor.GetSaturation * 0.4, newBrightness, True)
                col2 = ColorByHSLProvider.GetColorByHSLProgramatic(_markerColor.GetHue, _markerColor.GetSaturation, newBrightness2, True)
                pen = New Drawing.Pen(col, delimiterWidth)
                pen2 = New Drawing.Pen(col2, delimiterWidth)
                Dim TopLeft As Point = New Point(xStepStart, 0)
                Dim TopRight As Point = New Point(xStepStart + stepTotalWidth, 0)
                Dim LowerRight As Point = New Point(xStepStart + stepTotalWidth, _wizardProgressPanel.Height - 2 * delimiterWidth)
                Dim LowerLeft As Point = New Point(xStepStart, _wizardProgressPanel.Height - 2 * delimiterWidth)

                g.DrawLine(pen, TopLeft, TopRight) 'topleft to topright
                g.DrawLine(pen, TopLeft, LowerLeft) 'topleft to lowerleft
                g.DrawLine(pen2, TopRight, LowerRight) 'top right to lower right
                g.DrawLine(pen2, LowerLeft, LowerRight) 'lower left to lover right



            End If

            ' Grip lines are two light/dark pairs of 2-pixel vertical lines near each end of the
            ' marker: at offsets 3/4 and 7/8 from the left edge and 8/7 and 4/3 from the right.
            ' Any pens from the 3D block are disposed first because these variables are
            ' reassigned.
            If _useMarkerGripLines Then

                ' Light pen: brightness an eighth of the way to white with half saturation. Dark
                ' pen: three quarters of the marker brightness.
                newBrightness = brightness + (1 - brightness) * 0.125F
                newBrightness2 = brightness * 0.75F
                col = ColorByHSLProvider.GetColorByHSLProgramatic(_markerColor.GetHue, _markerColor.GetSaturation / 2, newBrightness, True)
                If pen IsNot Nothing Then pen.Dispose()
                If pen2 IsNot Nothing Then pen2.Dispose()
                col2 = ColorByHSLProvider.GetColorByHSLProgramatic(_markerColor.GetHue, _markerColor.GetSaturation, newBrightness2, True)
                pen = New Drawing.Pen(col, delimiterWidth)
                pen2 = New Drawing.Pen(col2, delimiterWidth)

                Dim line As Integer = 2
                ' The lines run from y = 2 to six pixels above the panel bottom.
                Dim height As Integer = _wizardProgressPanel.Height - line - 4


                Dim t2topWidth As Point = New Point(xStepStart + 3, line)
                Dim t3topWidth As Point = New Point(xStepStart + 4, line)
                Dim t2branchWidth As Point = New Point(xStepStart + 7, line)
                Dim t3branchWidth As Point = New Point(xStepStart + 8, line)
                Dim t2bottomTopWidth As Point = New Point(xStepStart + 3, height)
                Dim t3bottomTopWidth As Point = New Point(xStepStart + 4, height)
                Dim t2bottomBranchWidth As Point = New Point(xStepStart + 7, height)
                Dim t3bottomBranchWidth As Point = New Point(xStepStart + 8, height)


                Dim t2topWidthBack As Point = New Point(xStepStart + stepTotalWidth - 8, line)
                Dim t3topWidthBack As Point = New Point(xStepStart + stepTotalWidth - 7, line)
                Dim t2branchWidthBack As Point = New Point(xStepStart + stepTotalWidth - 4, line)
                Dim t3branchWidthBack As Point = New Point(xStepStart + stepTotalWidth - 3, line)
                Dim t2bottomTopWidthBack As Point = New Point(xStepStart + stepTotalWidth - 8, height)
                Dim t3bottomTopWidthBack As Point = New Point(xStepStart + stepTotalWidth - 7, height)
                Dim t2bottomBranchWidthBack As Point = New Point(xStepStart + stepTotalWidth - 4, height)
                Dim t3bottomBranchWidthBack As Point = New Point(xStepStart + stepTotalWidth - 3, height)

                g.DrawLine(pen, t2topWidth, t2bottomTopWidth)
                g.DrawLine(pen2, t3topWidth, t3bottomTopWidth)
                g.DrawLine(pen, t2branchWidth, t2bottomBranchWidth)
                g.DrawLine(pen2, t3branchWidth, t3bottomBranchWidth)

                g.DrawLine(pen, t2topWidthBack, t2bottomTopWidthBack)
                g.DrawLine(pen2, t3topWidthBack, t3bottomTopWidthBack)
                g.DrawLine(pen, t2branchWidthBack, t2bottomBranchWidthBack)
                g.DrawLine(pen2, t3branchWidthBack, t3bottomBranchWidthBack)

            End If
            ' Draw "Step x/n" texts
            Dim stepText As String = "Step " & _currentWizardStep & "/" & _noOfWizardSteps

            ' The -23 here and the -18 offsets below shift each label left so it sits roughly
            ' centered on the computed midpoint.
            g.DrawString(stepText, Me.Font, Brushes.White, xStepStart + CInt(stepTotalWidth / 2) - 23, stepY)

            If _currentWizardStep > 1 Then
                ' The Back label is centered in the area left of the marker and is only drawn past
                ' step 1.
                Dim xBackStep As Integer = CInt(xStepStart / 2) - 18
                g.DrawString("<- Back", Me.Font, Brushes.Black, xBackStep, stepY)
            End If

            If _currentWizardStep < _noOfWizardSteps Then
                Dim xNextStep As Integer = xStepStart + stepTotalWidth
                ' The Next label is centered in the area right of the marker and turns grey in
                ' DISABLE_NEXT mode while CanProceed is False.
                Dim xNextStep2 As Integer = xNextStep + CInt((_wizardProgressPanel.Width - xNextStep) / 2) - 18

                ' These are the shared system brushes, which must not be disposed.
                Dim c2 As SolidBrush = CType(Brushes.Black, SolidBrush)

                If Me.CanProceed = False And Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.DISABLE_NEXT Then c2 = CType(Brushes.Gray, SolidBrush)

                g.DrawString("Next ->", Me.Font, c2, xNextStep2, stepY)
            End If

            ' Pens exist only if the 3D border or grip lines were drawn, hence the null checks.
            If pen IsNot Nothing Then pen.Dispose()
            If pen2 IsNot Nothing Then pen2.Dispose()

        Else
            ' Zero steps; this branch also keeps the width division above from running with a zero
            ' divisor.
            g.DrawString("NO WIZARD STEPS DEFINED", Me.Font, Brushes.Red, 20, stepY)
        End If
    End Sub

    ''' <summary>
    ''' Shows the message, the exception text and the stack trace in an error box captioned with the
    ''' control's Text. The handlers below catch only ApplicationException, so other exception types
    ''' pass through them.
    ''' </summary>
    Private Sub HandleException(ByVal ex As Exception, ByVal message As String)
        Dim ret As String = System.Environment.NewLine
        MessageBox.Show(message & System.Environment.NewLine & "Reason:" & ret & ex.Message & ret & ret & "Stacktrace:" & ret & ret & ex.StackTrace, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

#Region " Control Handles "

    ''' <summary>
    ''' Segment widths are derived from the panel width at paint time, so a resize triggers a full
    ''' redraw.
    ''' </summary>
    Private Sub WizardNavigator_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Try
            Me._wizardProgressPanel.Invalidate()
        Catch ex As ApplicationException
            HandleException(ex, "Failed to resize wizard navigator control")
        End Try
    End Sub

    ''' <summary>
    ''' Re-raises all three events so a host that has subscribed by now receives the initial mode,
    ''' colors and step.
    ''' </summary>
    Private Sub WizardNavigator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'pass on the settings to the parent
            RaiseEvent WizardCantProceedBehaviourChanged(Me, New WizNavCantProceedBehaviourChangedEventArgs(Me._canNotProceedBehaviour))
            RaiseEvent WizardMarkerColorChanged(Me, New WizStepColorEventArgs(Me._markerColor, Me._backgroundColor))
            RaiseEvent WizardStepChanged(Me, New WizStepChangedEventArgs(Me._currentWizardStep))
        Catch ex As ApplicationException
            HandleException(ex, "Fail to load wizard navigator control")
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' A left press with steps defined and the timer inactive starts a drag and acts immediately.
    ''' Right of the marker advances when allowed, left of it goes back, and a press on the marker
    ''' only sets the Hand cursor. Example with 4 steps on 600 pixels at step 2: X 320 advances, X
    ''' 90 goes back, X 200 does neither.
    ''' </summary>
    Private Sub _wizardProgressPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _wizardProgressPanel.MouseDown
        Try
            If e.Button = MouseButtons.Left And Me._noOfWizardSteps > 0 And Not _timer.IsActive Then
                _pnlMouseDown = True
                _firstMovement = True
                _lastMouseX = e.X

                Dim stepTotalWidth As Integer = CInt(Me._wizardProgressPanel.Width / _noOfWizardSteps)
                Dim xStepStart As Integer = (_currentWizardStep - 1) * stepTotalWidth
                Dim stepChanged As Boolean = False
                If e.X > (xStepStart + stepTotalWidth) And (_canProceed Or Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION) Then
                    SetWizardStep(True)
                    stepChanged = True
                ElseIf e.X < xStepStart Then
                    SetWizardStep(False)
                    stepChanged = True
                End If

                ' A press right of the marker while forward is blocked sets the No cursor, and
                ' also shows the message in SHOW_PROBLEM_MESSAGE mode. The advance branch above
                ' was skipped in this case.
                If e.X > (xStepStart + stepTotalWidth) And (Not Me.CanProceed And Not Me.CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION) Then
                    Me.Cursor = Cursors.No
                    If stepChanged = False And _canNotProceedBehaviour = BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE Then
                        ShowCantProceedMessage()
                    End If
                ElseIf e.X > xStepStart And e.X < (xStepStart + stepTotalWidth) Then
                    Me.Cursor = Cursors.Hand
                End If
            End If
        Catch ex As ApplicationException
            HandleException(ex, "Failed to change wizard step")
        End Try
    End Sub

    Private Sub _wizardProgressPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _wizardProgressPanel.Paint
        Try
            UpdateGui(e.Graphics)
        Catch ex As ApplicationException
            HandleException(ex, "Failed to update control")
        End Try
    End Sub

    ''' <summary>
    ''' Ends a drag. Restarting the timer makes a new press right after release be ignored until the
    ''' timer is no longer active.
    ''' </summary>
    Private Sub _wizardProgressPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _wizardProgressPanel.MouseUp
        Try
            _pnlMouseDown = False
            _timer.StartTimer()
        Catch ex As ApplicationException
            HandleException(ex, "Failed to stop timer")
        End Try

    End Sub

    ''' <summary>
    ''' Leaving the panel ends a drag the same way as releasing the button.
    ''' </summary>
    Private Sub _wizardProgressPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _wizardProgressPanel.MouseLeave
        Try
            _pnlMouseDown = False
            _timer.StartTimer()
        Catch ex As ApplicationException
            HandleException(ex, "Failed to start timer")
        End Try
    End Sub

    ''' <summary>
    ''' While dragging, each horizontal move steps once toward the pointer if it lies beyond the
    ''' marker. It uses the same permission check as MouseDown and is throttled by the timer inside
    ''' SetWizardStep, so dragging across several segments walks the marker one step at a time.
    ''' Without a drag, it only sets the panel cursor: Hand over the marker, Default elsewhere.
    ''' </summary>
    Private Sub _wizardProgressPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _wizardProgressPanel.MouseMove
        Try
            Dim stepTotalWidth As Integer
            Dim xStepStart As Integer
            If _noOfWizardSteps > 0 Then
                stepTotalWidth = CInt(Me._wizardProgressPanel.Width / _noOfWizardSteps)
                xStepStart = (_currentWizardStep - 1) * stepTotalWidth
                If _pnlMouseDown Then ' Move the progress bar clicking and draging the mouse
                    If _firstMovement Then
                        _firstMovement = False
                    End If

                    ' Ignores moves with unchanged X, such as purely vertical movement.
                    If e.X <> _lastMouseX Then
                        _lastMouseX = e.X
                        If e.X > (stepTotalWidth + xStepStart) And (CanProceed Or CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION) Then
                            SetWizardStep(True)
                        ElseIf e.X < xStepStart Then
                            SetWizardStep(False)
                        End If
                    End If

                    If e.X > (xStepStart + stepTotalWidth) And (Not CanProceed And CanNotProceedBehaviour <> BehaviourOnCanNotProceed.NO_ACTION) Then
                        Me.Cursor = Cursors.No
                    ElseIf e.X > xStepStart And e.X < (xStepStart + stepTotalWidth) Then
                        Me.Cursor = Cursors.Hand
                    End If
                Else
                    If e.X > xStepStart And e.X < (xStepStart + stepTotalWidth) Then
                        _wizardProgressPanel.Cursor = Cursors.Hand
                    Else
                        _wizardProgressPanel.Cursor = Cursors.Default
                    End If
                End If
            End If
        Catch ex As ApplicationException
            HandleException(ex, "Failed to change wizard step")
        End Try
    End Sub

#Region " Context Menu Handles "

    Private Sub _mnuSetMarkerColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuSetMarkerColor.Click
        Try
            If _colorDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Assigning MarkerColor derives the background color, repaints the panel and
                ' raises WizardMarkerColorChanged.
                MarkerColor = _colorDialog.Color
                _wizardProgressPanel.Invalidate() ' force repaint
                RaiseEvent WizardMarkerColorChanged(Me, New WizStepColorEventArgs(_markerColor, _backgroundColor))
            End If
        Catch ex As ApplicationException
            HandleException(ex, "Failed to set color")
        End Try
    End Sub

    Private Sub _mnuMarkerGrips_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuMarkerGrips.Click
        Try
            ' The menu check is toggled first and then copied into the field that UpdateGui reads.
            Me._mnuMarkerGrips.Checked = Not _mnuMarkerGrips.Checked
            _useMarkerGripLines = Me._mnuMarkerGrips.Checked
            _wizardProgressPanel.Invalidate()
        Catch ex As ApplicationException
            HandleException(ex, "Failed to update grip lines")
        End Try
    End Sub

    Private Sub _mnuMarker3D_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuMarker3D.Click
        Try
            ' Same pattern as the grip lines item: the toggled check decides whether UpdateGui
            ' draws the 3D border.
            Me._mnuMarker3D.Checked = Not Me._mnuMarker3D.Checked
            _useMarker3D = Me._mnuMarker3D.Checked
            _wizardProgressPanel.Invalidate()
        Catch ex As ApplicationException
            HandleException(ex, "Failed to update 3D settings")
        End Try
    End Sub

    ''' <summary>
    ''' The three behaviour items act as a radio group. Each click checks one item, unchecks the
    ''' other two, and sets the mode through the property, so the panel repaints and listeners are
    ''' told.
    ''' </summary>
    Private Sub _mnuDisableNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuDisableNext.Click
        Try
            Me._mnuDisableNext.Checked = True
            Me._mnuShowExpectedInput.Checked = False
            Me._mnuNoValidation.Checked = False
            CanNotProceedBehaviour = BehaviourOnCanNotProceed.DISABLE_NEXT
        Catch ex As ApplicationException
            HandleException(ex, "Failed to disable next step")
        End Try
    End Sub

    Private Sub _mnuShowExpectedInput_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuShowExpectedInput.Click
        Try
            Me._mnuDisableNext.Checked = False
            Me._mnuShowExpectedInput.Checked = True
            Me._mnuNoValidation.Checked = False
            CanNotProceedBehaviour = BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE
        Catch ex As ApplicationException
            HandleException(ex, "Failed to set proceed behaviour")
        End Try
    End Sub

    ''' <summary>
    ''' This mode lets Next through regardless of CanProceed. Setting AllowNoValidation to False
    ''' hides this item.
    ''' </summary>
    Private Sub _mnuNoValidation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuNoValidation.Click
        Try
            Me._mnuDisableNext.Checked = False
            Me._mnuShowExpectedInput.Checked = False
            Me._mnuNoValidation.Checked = True
            CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION
        Catch ex As ApplicationException
            HandleException(ex, "Failed to set no validation behaviour")
        End Try
    End Sub
#End Region

End Class
