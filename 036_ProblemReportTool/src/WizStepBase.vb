' Base UserControl for one wizard step: derived steps call the protected notifier methods, which
' turn validation results, changed info, preview, save, print, data collection and errors into
' events for whatever hosts the step. Validation stores its outcome in CanProceed, and info is
' only forwarded when the step has flagged a local change. A derived step must hand its group box
' to SetMainGroupBox before OrderNoBaseOne is set, because that setter writes the step title into
' it, and must override both virtual methods, whose base versions throw.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Reflection
Imports ProblemReportShared
Friend Class WizStepBase
	Inherits UserControl

	Private _isFirst As Boolean
	Private _isLast As Boolean
	Private _allowNavigation As Boolean = True
	Private _orderNo As Integer
	Private _canProceed As Boolean
	'Variable describing if the wizardinfo has been changed - ie. need for saving info
	Private _wizardInfoChanged As Boolean = True

	Private _mainGroupBox As GroupBox
	'Local variable - only used by an individual step
	Private _localInfoChanged As Boolean

#Region " Events "
	Friend Event WizStepValidationEvent(ByVal sender As Object, ByVal e As WizStepValidationArgs)
	Friend Event WizStepInfoEvent(ByVal sender As Object, ByVal e As WizStepInfoArgs)
	Friend Event WizShowPreviewEvent(ByVal sender As Object, ByVal e As EventArgs)
	Friend Event WizPrintInfoEvent(ByVal sender As Object, ByVal e As EventArgs)
	Friend Event WizSaveInfoEvent(ByVal sender As Object, ByVal e As WizSaveEventArgs)
	Friend Event WizCollectSystemData(ByVal sender As Object, ByVal e As WizCollectDataEventArgs)
	Friend Event WizStepErrorOccured(ByVal sender As Object, ByVal e As WizStepErrorEventArgs)
#End Region

#Region " Notifiers "
	''' <summary>
	''' Passing Nothing, or only valid packs, yields an empty message and CanProceed True. Each
	''' invalid pack adds one line labelled with its control's Tag and gets an error icon, valid
	''' ones have their icon cleared, and only the first invalid control is reported so the host can
	''' point at it.
	''' </summary>
	Protected Sub ValidateInput(ByVal controlsToValidate As WizStepCtrlValidationPack())
		Dim errorMessage As String = ""
		Dim errorControl As Control = Nothing
		If Not controlsToValidate Is Nothing Then
			For Each controlToValidate As WizStepCtrlValidationPack In controlsToValidate
				If Not controlToValidate.IsValid Then
					_errorProvider.SetError(controlToValidate.TheControl, controlToValidate.ErrorMessage)
					errorMessage += "The input field " & CStr(controlToValidate.TheControl.Tag) & " needs correct input: " & controlToValidate.ErrorMessage & Environment.NewLine
					If errorControl Is Nothing Then
						errorControl = controlToValidate.TheControl
					End If
				Else
					_errorProvider.SetError(controlToValidate.TheControl, "")
				End If
			Next
		End If

		_canProceed = errorMessage.Length = 0
		RaiseEvent WizStepValidationEvent(Me, New WizStepValidationArgs(_canProceed, errorMessage, errorControl))
	End Sub

	''' <summary>
	''' The flag is cleared even when theInfo is Nothing, so a later call sends nothing until
	''' SetLocalInfoChanged is called again.
	''' </summary>
	Protected Sub SendInfo(ByVal theInfo As ProblemReportDs.InformationTypeRow)
		If _localInfoChanged Then
			If Not theInfo Is Nothing Then
				RaiseEvent WizStepInfoEvent(Me, New WizStepInfoArgs(theInfo, OrderNoBaseOne))
			End If
			_localInfoChanged = False
		End If
	End Sub

	Protected Sub ShowPreview()
		RaiseEvent WizShowPreviewEvent(Me, New EventArgs())
	End Sub

	Protected Sub SaveInfo(ByVal fileName As String)
		RaiseEvent WizSaveInfoEvent(Me, New WizSaveEventArgs(fileName))
	End Sub

	Protected Sub PrintInfo()
		RaiseEvent WizPrintInfoEvent(Me, New EventArgs())
	End Sub

	Protected Sub CollectSystemData(ByVal statusProvider As StatusProvider)
		RaiseEvent WizCollectSystemData(Me, New WizCollectDataEventArgs(statusProvider))
	End Sub

	Protected Sub ErrorOccured(ByVal ex As Exception)
		RaiseEvent WizStepErrorOccured(Me, New WizStepErrorEventArgs(ex))
	End Sub

	''' <summary>
	''' Leaves both change flags False, since the SetLocalInfoChanged call is undone two lines
	''' later. The resource name must match an icon embedded in this assembly.
	''' </summary>
	Private Sub InitiateStep()
		WizardInfoChanged = False
		SetLocalInfoChanged()
		_errorProvider.Icon = New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("ProblemReportTool.ValidationBlankIcon.ico"))
		_localInfoChanged = False
	End Sub

	Protected Sub SetLocalInfoChanged()
		_localInfoChanged = True
	End Sub

	Protected Sub SetMainGroupBox(ByVal theMainGroupBox As GroupBox)
		_mainGroupBox = theMainGroupBox
	End Sub
#End Region

#Region " Constructor "
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		InitiateStep()

		' NeverBlink keeps the error icon from blinking (what a BlinkRate of zero means on .NET; Mono rejects the zero rate).
		_errorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink
	End Sub
#End Region

#Region " Properties "
	Friend Property IsFirst() As Boolean
		Get
			Return _isFirst
		End Get
		Set(ByVal Value As Boolean)
			_isFirst = Value
		End Set
	End Property

	Friend Property AllowNavigation() As Boolean
		Get
			Return _allowNavigation
		End Get
		Set(ByVal Value As Boolean)
			_allowNavigation = Value
		End Set
	End Property

	'Variable describing if the wizardinfo has been changed - ie. need for saving info
	Friend Property WizardInfoChanged() As Boolean
		Get
			Return _wizardInfoChanged
		End Get
		Set(ByVal Value As Boolean)
			_wizardInfoChanged = Value
		End Set
	End Property

	Friend Property IsLast() As Boolean
		Get
			Return _isLast
		End Get
		Set(ByVal Value As Boolean)
			_isLast = Value
		End Set
	End Property

	Friend Property OrderNoBaseOne() As Integer
		Get
			Return _orderNo
		End Get
		Set(ByVal Value As Integer)
			_orderNo = Value
			' Example: a value of 3 with Tag "Details" titles the box "Step 3 - Details";
			' _mainGroupBox must already be set or this line fails.
			_mainGroupBox.Text = "Step " & CStr(OrderNoBaseOne) & " - " & CStr(Tag)
		End Set
	End Property

	Friend ReadOnly Property CanProceed() As Boolean
		Get
			Return _canProceed
		End Get
	End Property

	Friend ReadOnly Property LocalInfoChanged() As Boolean
		Get
			Return _localInfoChanged
		End Get
	End Property
#End Region

#Region " Virtuals "
	''' <summary>
	''' Both throw, so any step that is asked to validate or send its info must supply its own
	''' version.
	''' </summary>
	Friend Overridable Sub TestAllControlsValid()
		Throw New Exception("Dont use TestAllControlsValid baseclass implementation")
	End Sub
	Friend Overridable Sub SendLocalInfo()
		Throw New Exception("Dont use SendLocalInfo baseclass implementation")
	End Sub
#End Region

End Class
