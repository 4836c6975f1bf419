' Shows a modal message box whose icon, text layout and buttons are built at run time, and returns
' which button ended it. Each shared entry point creates a new instance and calls ShowMessageBox
' or ShowCustomMessageBox. These run Initialize (icon, text layout, buttons, client size), set the
' default and cancel buttons, and show the form modally. A button click stores that button's Tag
' in _clickedButtonReply and closes the box. GetReply then turns the click, a Cancel close or any
' other close into the reply. Standard layouts reply with DialogResult values and custom layouts
' with the caller's button indices.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms
Imports Solrato.Help

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Public Class MessageDialogBox
  Inherits CloseableBaseForm

#Region "Message box icon types"

  ''' <summary>
  ''' Win32 MessageBeep sound types that SetupIcon passes. MB_OK is chosen when no icon is shown,
  ''' but that path returns before any beep is played.
  ''' </summary>
  Private Const MB_ICONASTERISK As Integer = 64
  Private Const MB_ICONEXCLAMATION As Integer = 48
  Private Const MB_ICONHAND As Integer = 16
  Private Const MB_ICONQUESTION As Integer = 32
  Private Const MB_OK As Integer = 0

#End Region


  ''' <summary>
  ''' Topic opened by HelpButton_Click; it is non-empty only when a help button was added.
  ''' </summary>
  Private _helpTopic As String
  Private _messageText As String
  ''' <summary>
  ''' Area where OnPaint draws the message. CalculateTextLayout sets it, Initialize may shift it
  ''' down to share the icon's centre, and CreateButtons places the buttons below it.
  ''' </summary>
  Private _messageRectangle As Rectangle
  Private _messageStringFormat As StringFormat
  ''' <summary>
  ''' Buttons in display order. When a help button exists it is element 0, and every other button
  ''' sits one place after its reply index.
  ''' </summary>
  Private _buttonArray() As System.Windows.Forms.Button
  ''' <summary>
  ''' Reply taken from the Tag of the clicked button; -1 means the box closed without a click.
  ''' </summary>
  Private _clickedButtonReply As Int32 = -1
  ''' <summary>
  ''' Reply returned when the box closes neither by a click nor with DialogResult.Cancel, for
  ''' example after a connection loss or a failure while showing.
  ''' </summary>
  Private _abortButtonIndex As Int32
  ''' <summary>
  ''' Reply for a Cancel close without a click. -1 means the layout has none, so such a close falls
  ''' through to the abort reply.
  ''' </summary>
  Private _cancelButtonIndex As Int32 = -1
  Private _leftAligned As Boolean

#Region "Method run chages"


  ''' <summary>
  ''' Set only for the OnlineOnly style. Assigning this WithEvents field hooks
  ''' _instrumentManager_Connection, so the box can close itself while it is open.
  ''' </summary>
  Private WithEvents _instrumentManager As InstrumentManager
#End Region
#Region "Constants"

  ''' <summary>
  ''' Pixel spacing used by the layout code; buttons never shrink below the default width and
  ''' height.
  ''' </summary>
  Const _MARGINAL As Int32 = 10
  Const _MARGINAL_ABOVE_BUTTONS As Int32 = 15
  Const _DEFAULT_BUTTON_WIDTH As Int32 = 80
  Const _DEFAULT_BUTTON_HEIGHT As Int32 = 24
  Const _BUTTON_INTERIOR_X_MARGINAL As Int32 = 2
  Const _BUTTON_INTERIOR_Y_MARGINAL As Int32 = 1
  Const _BUTTON_MARGINAL As Int32 = 6

#End Region


#Region "Public Shared methods"

  ''' <summary>
  ''' Standard button layouts return the DialogResult of the clicked button. Each call uses a new
  ''' instance, so no state carries over between boxes.
  ''' </summary>
  Public Shared Function MessageBox(ByVal owner As System.Windows.Forms.Form, _
          ByVal message As String, _
          ByVal buttons As MessageBoxButtons, _
          ByVal icon As MessageBoxIcon) As DialogResult

    Dim aDialogBox As New MessageDialogBox
    Return aDialogBox.ShowMessageBox(owner, message, buttons, icon)

  End Function

  Public Shared Function MessageBox(ByVal owner As System.Windows.Forms.Form, _
          ByVal message As String, _
          ByVal buttons As MessageBoxButtons, _
          ByVal icon As MessageBoxIcon, _
          ByVal defaultButton As MessageBoxDefaultButton) As DialogResult

    Dim aDialogBox As New MessageDialogBox
    Return aDialogBox.ShowMessageBox(owner, message, buttons, icon, defaultButton)

  End Function

  ''' <summary>
  ''' Custom layouts take button labels separated by '|' and return the zero-based index of the
  ''' clicked label. The cancel index is returned for a Cancel close and the abort index for any
  ''' other close without a click.
  ''' </summary>
  Public Shared Function CustomMessageBox(ByVal owner As System.Windows.Forms.Form, _
          ByVal message As String, _
          ByVal buttonsString As String, _
          ByVal icon As MessageBoxIcon, _
          ByVal defalutButtonIndex As Int32, _
          ByVal cancelButtonIndex As Int32, _
          ByVal abortButtonIndex As Int32) As Int32

    Dim aDialogBox As New MessageDialogBox
    Return aDialogBox.ShowCustomMessageBox(owner, message, buttonsString, icon, _
        defalutButtonIndex, cancelButtonIndex, abortButtonIndex, Nothing)
  End Function

  Public Shared Function CustomMessageBox(ByVal owner As System.Windows.Forms.Form, _
      ByVal message As String, _
      ByVal buttonsString As String, _
      ByVal icon As MessageBoxIcon, _
      ByVal defalutButtonIndex As Int32, _
      ByVal cancelButtonIndex As Int32, _
      ByVal abortButtonIndex As Int32, _
      ByVal flags As MessageDialogBoxStyles, _
      Optional ByVal helpTopic As String = Nothing) As Int32

    Dim aDialogBox As New MessageDialogBox
    ' Style flags are decoded before showing because CalculateTextLayout reads _leftAligned during
    ' Initialize, and the connection handler must be hooked before the box opens.
    aDialogBox._leftAligned = (flags And MessageDialogBoxStyles.LeftAligned) = MessageDialogBoxStyles.LeftAligned
    If (flags And MessageDialogBoxStyles.OnlineOnly) = MessageDialogBoxStyles.OnlineOnly Then
      aDialogBox._instrumentManager = InstrumentManager.Instance
    End If
    Return aDialogBox.ShowCustomMessageBox(owner, message, buttonsString, icon, _
      defalutButtonIndex, cancelButtonIndex, abortButtonIndex, helpTopic)
  End Function

  Public Shared Function CustomMessageBox(ByVal owner As System.Windows.Forms.Form, _
      ByVal message As String, _
      ByVal buttonsString As String, _
      ByVal icon As MessageBoxIcon, _
      ByVal defalutButtonIndex As Int32, _
      ByVal cancelButtonIndex As Int32, _
      ByVal abortButtonIndex As Int32, _
      ByVal helpTopic As String) As Int32

    Dim aDialogBox As New MessageDialogBox
    Return aDialogBox.ShowCustomMessageBox(owner, message, buttonsString, icon, _
        defalutButtonIndex, cancelButtonIndex, abortButtonIndex, helpTopic)
  End Function

  ''' <summary>
  ''' Returns the DialogResult a standard box reports when it closes without a click and not as
  ''' Cancel, such as No for YesNo or Cancel for OKCancel, so callers can recognise an aborted box.
  ''' </summary>
  Public Shared Function GetAbortReply(ByVal buttons As MessageBoxButtons) As DialogResult

    Dim buttonString As String = ""
    Dim defaultButtonIndex, cancelButtonIndex, abortButtonIndex As Integer
    Dim replyArray() As DialogResult = Nothing

    TranslateMessageBoxButtonCode(buttons, buttonString, _
        defaultButtonIndex, cancelButtonIndex, abortButtonIndex, replyArray)

    Return replyArray(abortButtonIndex)
  End Function

  ''' <summary>
  ''' Maps a standard layout to its localized label string, its default, cancel and abort positions,
  ''' and the DialogResult for each position. Cancel stays -1 for AbortRetryIgnore and YesNo, so
  ''' closing those boxes reports the abort reply, Abort or No. Unlisted values fall back to a
  ''' single OK button.
  ''' </summary>
  Private Shared Sub TranslateMessageBoxButtonCode(ByVal buttons As MessageBoxButtons, _
      ByRef buttonString As String, _
      ByRef defaultButtonIndex As Int32, _
      ByRef cancelButtonIndex As Int32, _
      ByRef abortButtonIndex As Int32, _
      ByRef replyArray() As DialogResult)

    ' Reset first because the AbortRetryIgnore and YesNo cases never assign cancelButtonIndex.
    defaultButtonIndex = -1
    cancelButtonIndex = -1

    Select Case buttons

      Case MessageBoxButtons.AbortRetryIgnore
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.AbortRetryIgnore)
        defaultButtonIndex = 0
        abortButtonIndex = 0
        ReDim replyArray(2)
        replyArray(0) = DialogResult.Abort
        replyArray(1) = DialogResult.Retry
        replyArray(2) = DialogResult.Ignore

      Case MessageBoxButtons.OK
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.OK)
        defaultButtonIndex = 0
        cancelButtonIndex = 0
        abortButtonIndex = 0
        ReDim replyArray(0)
        replyArray(0) = DialogResult.OK

      Case MessageBoxButtons.OKCancel
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.OKCancel)
        defaultButtonIndex = 0
        cancelButtonIndex = 1
        abortButtonIndex = 1
        ReDim replyArray(1)
        replyArray(0) = DialogResult.OK
        replyArray(1) = DialogResult.Cancel

      Case MessageBoxButtons.RetryCancel
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.RetryCancel)
        defaultButtonIndex = 0
        cancelButtonIndex = 1
        abortButtonIndex = 1
        ReDim replyArray(1)
        replyArray(0) = DialogResult.Retry
        replyArray(1) = DialogResult.Cancel

      Case MessageBoxButtons.YesNo
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.YesNo)
        defaultButtonIndex = 0
        abortButtonIndex = 1
        ReDim replyArray(1)
        replyArray(0) = DialogResult.Yes
        replyArray(1) = DialogResult.No

      Case MessageBoxButtons.YesNoCancel
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.YesNoCancel)
        defaultButtonIndex = 0
        cancelButtonIndex = 2
        abortButtonIndex = 2
        ReDim replyArray(2)
        replyArray(0) = DialogResult.Yes
        replyArray(1) = DialogResult.No
        replyArray(2) = DialogResult.Cancel

      Case Else
        buttonString = MyMessageBox.GetButtonString(ButtonResourceId.OK)
        defaultButtonIndex = 0
        cancelButtonIndex = 0
        abortButtonIndex = 0
        ReDim replyArray(0)
        replyArray(0) = DialogResult.OK

    End Select

  End Sub

#End Region

  Public Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Shows the system icon for the requested kind at the top-left margin and plays the matching
  ''' system sound. Information shares its value with Asterisk, Error with Hand, and Warning with
  ''' Exclamation. Any other value hides the picture box silently.
  ''' </summary>
  Private Sub SetupIcon(ByVal icon As MessageBoxIcon)

    _iconPictureBox.Visible = True
    Dim messageBeepType As Int32
    Select Case icon
      Case MessageBoxIcon.Asterisk
        _iconPictureBox.Image = SystemIcons.Asterisk.ToBitmap()
        messageBeepType = MB_ICONASTERISK

      Case MessageBoxIcon.Hand
        _iconPictureBox.Image = SystemIcons.Error.ToBitmap()
        messageBeepType = MB_ICONHAND

      Case MessageBoxIcon.Exclamation
        _iconPictureBox.Image = SystemIcons.Exclamation.ToBitmap()
        messageBeepType = MB_ICONEXCLAMATION

      Case MessageBoxIcon.Question
        _iconPictureBox.Image = SystemIcons.Question.ToBitmap()
        messageBeepType = MB_ICONQUESTION

      Case Else
        _iconPictureBox.Visible = False
        messageBeepType = MB_OK
        ' Returns before an image is assigned. The layout code tests the image for Nothing to
        ' decide whether to reserve room for an icon.
        Return

    End Select

    _iconPictureBox.Location = New Point(_MARGINAL, _MARGINAL)

    ' Outside Windows user32 has no MessageBeep, and the box shows without the sound.
    Try
      MessageBeep(messageBeepType)
    Catch ex As EntryPointNotFoundException
    Catch ex As DllNotFoundException
    End Try

  End Sub

#Region "Api functions"

  <DllImport("user32", SetLastError:=True)> _
  Private Shared Function MessageBeep(ByVal wType As Int32) As Int32
  End Function

#End Region

  ''' <summary>
  ''' Fixes _messageRectangle and _messageStringFormat for OnPaint. The text is first measured
  ''' without wrapping. If that width plus the icon's room exceeds three fifths of the working area,
  ''' the text is measured again wrapped to that width. Example: a working area 1920 wide gives a
  ''' limit of 1152, so with startX 52 and an unwrapped width of 1300 the text is rewrapped at 1100
  ''' pixels and grows taller.
  ''' </summary>
  Private Sub CalculateTextLayout(ByVal message As String)

    ' Line breaks are normalized before measuring, and OnPaint later draws this same string, so
    ' the measured and drawn text match.
    _messageText = message.Replace(vbCrLf, vbLf)

    Dim startX As Int32
    If _iconPictureBox.Image Is Nothing Then
      _messageRectangle.Location = New Point(_MARGINAL, _MARGINAL)
      startX = 0
    Else
      _messageRectangle.Location = _iconPictureBox.Location
      _messageRectangle.Offset(_iconPictureBox.Width + _MARGINAL, 0)
      ' startX is the text's left edge. It is 0 without an icon, so the left margin is not counted
      ' against the width limit.
      startX = _iconPictureBox.Left + _iconPictureBox.Width + _MARGINAL
    End If

    Dim sz As New Size(0, 0)

    _messageStringFormat = New StringFormat(StringFormatFlags.NoWrap)
    If Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
      _messageStringFormat.FormatFlags = _messageStringFormat.FormatFlags Or _
          StringFormatFlags.DirectionRightToLeft
    End If
    If _leftAligned Then
      _messageStringFormat.Alignment = StringAlignment.Near
    End If

    ' Measuring with this form's Graphics and Font matches what OnPaint draws; the Graphics is
    ' disposed at the end.
    Dim g As Graphics = MyBase.CreateGraphics
    Dim sizeTextRect As SizeF = g.MeasureString(_messageText, Me.Font, New PointF(0.0F, 0.0F), _messageStringFormat)
    _messageRectangle.Size = New Size(CInt(System.Math.Ceiling(sizeTextRect.Width)), CInt(System.Math.Ceiling(sizeTextRect.Height)))

    If _messageRectangle.Size.Width + startX > SystemInformation.WorkingArea.Size.Width * 3 / 5 Then
      _messageStringFormat = New StringFormat
      If Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
        _messageStringFormat.FormatFlags = _messageStringFormat.FormatFlags Or _
            StringFormatFlags.DirectionRightToLeft
      End If
      ' With the width overload, GDI+ wraps the text, so the resulting width can be below the
      ' limit.
      sizeTextRect = g.MeasureString(_messageText, Me.Font, CInt(SystemInformation.WorkingArea.Size.Width * 3 / 5) - startX, _messageStringFormat)
      _messageRectangle.Size = New Size(CInt(System.Math.Ceiling(sizeTextRect.Width)), CInt(System.Math.Ceiling(sizeTextRect.Height)))
    End If

    g.Dispose()

  End Sub

  ''' <summary>
  ''' Builds one button per '|'-separated label and prepends the localized Help label when a help
  ''' topic is given. When Help is first, Tags of the other buttons are shifted down by one to match
  ''' the caller's numbering. Help gets -1 and its own handler, which never closes the box.
  ''' </summary>
  Private Sub CreateButtons(ByVal buttons As String, ByVal helpTopic As String)

    Dim helpButtonAdded As Boolean = False
    If helpTopic IsNot Nothing AndAlso helpTopic.Length > 0 Then
      helpButtonAdded = True
      buttons = MyMessageBox.GetButtonString(ButtonResourceId.Help) & "|" & buttons
    End If

    Dim buttonSplit As String() = buttons.Split("|".ToCharArray)
    Dim aButton As System.Windows.Forms.Button
    Dim helpButton As System.Windows.Forms.Button = Nothing
    Dim bsz As Size
    Dim width As Int32 = 0

    ReDim _buttonArray(buttonSplit.GetUpperBound(0))

    Dim sf As New StringFormat(StringFormatFlags.NoWrap)
    If Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
      sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
    End If

    Dim bIsHelpButton As Boolean
    Dim g As Graphics = MyBase.CreateGraphics

    For i As Int32 = 0 To buttonSplit.GetUpperBound(0)

      aButton = New System.Windows.Forms.Button
      _buttonArray(i) = aButton

      aButton.Text = buttonSplit(i)
      aButton.TabIndex = i

      If helpButtonAdded Then
        aButton.Tag = i - 1
        bIsHelpButton = (i = 0)
      Else
        aButton.Tag = i
        bIsHelpButton = False
      End If

      aButton.Name = "Button" + i.ToString

      ' Size is the text size plus both 3D borders and interior margins, never less than 80 by 24.
      ' Example: a 90-pixel label with 2-pixel borders becomes 90 + 4 + 4 = 98 wide.
      bsz = Size.Ceiling(g.MeasureString(buttonSplit(i), Font, New PointF(0, 0), sf))
      bsz.Width = bsz.Width + (SystemInformation.Border3DSize.Width * 2 + _BUTTON_INTERIOR_X_MARGINAL * 2)
      bsz.Height = bsz.Height + (SystemInformation.Border3DSize.Height * 2 + _BUTTON_INTERIOR_Y_MARGINAL * 2)
      aButton.Size = New Size(System.Math.Max(_DEFAULT_BUTTON_WIDTH, bsz.Width), System.Math.Max(_DEFAULT_BUTTON_HEIGHT, bsz.Height))

      width = width + (aButton.Size.Width + _BUTTON_MARGINAL)

      If bIsHelpButton Then
        AddHandler aButton.Click, AddressOf HelpButton_Click
        helpButton = aButton
      Else
        AddHandler aButton.Click, AddressOf Button_Click
      End If

    Next

    ' Removes the gap counted after the last button, so three 80-pixel buttons total 3*80 + 2*6 =
    ' 252.
    width = width - _BUTTON_MARGINAL
    g.Dispose()

    ' The button row starts below whichever is lower, the icon or the text; without an icon only
    ' the text counts.
    Dim startLocationPoint As New Point(_MARGINAL, System.Math.Max(_iconPictureBox.Location.Y + _iconPictureBox.Height, _messageRectangle.Bottom) + _MARGINAL_ABOVE_BUTTONS)
    If _iconPictureBox.Image Is Nothing Then
      startLocationPoint.Y = _messageRectangle.Bottom + _MARGINAL_ABOVE_BUTTONS
    End If

    ' The row is moved right only when it fits inside the text area. Otherwise it starts at the
    ' left margin, and Initialize widens the form to fit. Example: a text right edge of 400 and a
    ' row width of 252 give X = 10 + 390\2 - 252\2 = 79 when centred, or 10 + 390 - 252 = 148 with
    ' Help.
    If width < _messageRectangle.Right - _MARGINAL Then
      If helpButtonAdded Then
        ' Align in lower right corner.
        startLocationPoint.X = startLocationPoint.X + _messageRectangle.Right - _MARGINAL - width
      Else
        ' Align horizontally centered
        startLocationPoint.X = startLocationPoint.X + (_messageRectangle.Right - _MARGINAL) \ 2 - width \ 2
      End If
    End If

    ' Lays the buttons out in array order. With Help, this leaves Help's slot at the head of the
    ' row before the next step moves it.
    For Each aButton In _buttonArray
      aButton.Location = startLocationPoint
      startLocationPoint.X = startLocationPoint.X + _BUTTON_MARGINAL + aButton.Size.Width
    Next

    ' The help button is pulled back to the left margin, apart from the other buttons.
    If helpButtonAdded Then
      startLocationPoint.X = _MARGINAL
      helpButton.Location = startLocationPoint
    End If

    MyBase.Controls.AddRange(_buttonArray)

  End Sub

  ''' <summary>
  ''' Rotates the tab order so the default button gets 0 and the rest follow cyclically. For
  ''' example, default 1 of three buttons gives buttons 1, 2 and 0 the tab indices 0, 1 and 2.
  ''' AcceptButton makes Enter click it, and the index must be a valid array position.
  ''' </summary>
  Private Sub SetDefaultButton(ByVal defaultButtonIndex As Int32)
    For i As Int32 = 0 To _buttonArray.GetUpperBound(0)
      _buttonArray((defaultButtonIndex + i) Mod _buttonArray.Length).TabIndex = i
    Next
    Me.AcceptButton = _buttonArray(defaultButtonIndex)
  End Sub

  ''' <summary>
  ''' Builds the whole layout in this order because text layout reads the icon's image and position,
  ''' buttons are placed under the text, and the client size comes from the text and button
  ''' positions.
  ''' </summary>
  Private Sub Initialize(ByVal message As String, _
      ByVal buttons As String, _
      ByVal icon As MessageBoxIcon, _
      ByVal helpTopic As String)

    MyBase.Text = "Solrato S200"

    _helpTopic = helpTopic

    SetupIcon(icon)

    CalculateTextLayout(message)

    ' When the icon is taller than the text, the text moves down so both share a vertical centre.
    ' For example, an icon 32 high and text 14 high shift the text by 16 - 7 = 9.
    If _iconPictureBox.Image IsNot Nothing Then
      If _iconPictureBox.Height > _messageRectangle.Height Then
        _messageRectangle.Offset(0, _iconPictureBox.Height \ 2 - _messageRectangle.Height \ 2)
      Else
        _iconPictureBox.Location.Offset(0, _messageRectangle.Height \ 2 - _iconPictureBox.Height \ 2)
      End If
    End If

    CreateButtons(buttons, helpTopic)

    ' Height ends 10 pixels below the button row, and the width covers both the text and the last
    ' button.
    Dim aSize As Size = New Size(_messageRectangle.Right + _MARGINAL, _buttonArray(0).Top + _buttonArray(0).Height + _MARGINAL)
    Dim aButton As System.Windows.Forms.Button = _buttonArray(_buttonArray.GetUpperBound(0))

    'make the width big enough so that there is 10 pixels to the right of the last button
    aSize.Width = System.Math.Max(aSize.Width, aButton.Left + aButton.Width + _MARGINAL)
    MyBase.ClientSize = aSize

  End Sub

  ''' <summary>
  ''' Standard-layout setup. Afterwards each button's Tag holds its DialogResult instead of an
  ''' index, so a click reports that DialogResult value. The cancel and abort replies hold
  ''' DialogResults too, so closing the box without a click reports, for example, Cancel for
  ''' OKCancel and No for YesNo.
  ''' </summary>
  Private Sub Initialize(ByVal text As String, _
      ByVal buttons As MessageBoxButtons, _
      ByVal icon As MessageBoxIcon)

    Dim defaultButtonIndex, cancelButtonIndex, abortButtonIndex As Int32
    Dim buttonString As String = ""
    Dim replyArray() As DialogResult = Nothing

    TranslateMessageBoxButtonCode(buttons, buttonString, _
        defaultButtonIndex, cancelButtonIndex, abortButtonIndex, replyArray)

    Initialize(text, buttonString, icon, Nothing)

    If defaultButtonIndex >= 0 Then
      SetDefaultButton(defaultButtonIndex)
    End If

    If cancelButtonIndex >= 0 Then
      MyBase.CancelButton = _buttonArray(cancelButtonIndex)
      _cancelButtonIndex = replyArray(cancelButtonIndex)
    End If

    _abortButtonIndex = replyArray(abortButtonIndex)

    ' These assignments replace the index Tags set by CreateButtons. No help button exists here,
    ' so array positions and reply slots line up.
    For i As Int32 = 0 To replyArray.GetUpperBound(0)
      _buttonArray(i).Tag = replyArray(i)
    Next

  End Sub
  ''' <summary>
  ''' Turns how the box closed into a reply. A click comes first, then a Cancel close when a cancel
  ''' reply exists, otherwise the abort reply. The values are DialogResults for standard layouts and
  ''' caller indices for custom ones.
  ''' </summary>
  Protected Function GetReply() As Int32

    If _clickedButtonReply >= 0 Then
      Return _clickedButtonReply
    End If

    If MyBase.DialogResult = DialogResult.Cancel AndAlso _cancelButtonIndex >= 0 Then
      Return _cancelButtonIndex
    End If

    Return _abortButtonIndex

  End Function


  ''' <summary>
  ''' Any failure during setup or show is reported through ExceptionDialogBox. A reply is still
  ''' computed, normally the abort reply because no button was clicked.
  ''' </summary>
  Protected Function ShowMessageBox(ByVal owner As System.Windows.Forms.Form, _
      ByVal message As String, _
      ByVal buttons As MessageBoxButtons, _
      ByVal icon As MessageBoxIcon) As DialogResult

    Try
      Initialize(message, buttons, icon)

      If owner Is Nothing Then
        MyBase.ShowDialog()
      Else
        MyBase.ShowDialog(owner)
        ' After the modal box closes, the owner is activated again if the application still has an
        ' active form; failures here are ignored.
        Try
          If owner IsNot Nothing AndAlso System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
            owner.Activate()
          End If
        Catch
        End Try
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(owner, ex)
    End Try
    Return GetReply()

  End Function


  Protected Function ShowMessageBox(ByVal owner As System.Windows.Forms.Form, _
      ByVal message As String, _
      ByVal buttons As MessageBoxButtons, _
      ByVal icon As MessageBoxIcon, _
      ByVal defaultButton As MessageBoxDefaultButton) As DialogResult

    Try
      Dim defaultButtonIndex As Int32
      Initialize(message, buttons, icon)
      ' Unlisted values keep index 0; this replaces the default of 0 chosen during Initialize.
      Select Case defaultButton
        Case MessageBoxDefaultButton.Button1 : defaultButtonIndex = 0
        Case MessageBoxDefaultButton.Button2 : defaultButtonIndex = 1
        Case MessageBoxDefaultButton.Button3 : defaultButtonIndex = 2
      End Select
      SetDefaultButton(defaultButtonIndex)

      If owner Is Nothing Then
        ' Without an owner, the box gets its own taskbar entry.
        MyBase.ShowInTaskbar = True
        MyBase.ShowDialog()
      Else
        MyBase.ShowDialog(owner)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(owner, ex)
    End Try
    Return GetReply()
  End Function

  ''' <summary>
  ''' Caller indices count only the labels in buttonsString. When a help button is added, they are
  ''' shifted by one to reach array positions. _cancelButtonIndex and _abortButtonIndex keep the
  ''' caller's numbers because they are returned as replies, like the Tags.
  ''' </summary>
  Protected Function ShowCustomMessageBox(ByVal owner As System.Windows.Forms.Form, _
      ByVal message As String, _
      ByVal buttonsString As String, _
      ByVal icon As MessageBoxIcon, _
      ByVal defaultButtonIndex As Int32, _
      ByVal cancelButtonIndex As Int32, _
      ByVal abortButtonIndex As Int32, _
      ByVal helpTopic As String) As Int32

    Try
      Initialize(message, buttonsString, icon, helpTopic)
      Dim helpOffset As Int32 = 0
      If Not helpTopic Is Nothing AndAlso helpTopic.Length > 0 Then
        helpOffset = 1
      End If
      If defaultButtonIndex >= 0 Then
        SetDefaultButton(defaultButtonIndex + helpOffset)
      End If
      If cancelButtonIndex >= 0 Then
        _cancelButtonIndex = cancelButtonIndex
        MyBase.CancelButton = _buttonArray(cancelButtonIndex + helpOffset)
      End If
      _abortButtonIndex = abortButtonIndex

      If owner Is Nothing Then
        MyBase.ShowInTaskbar = True
        MyBase.ShowDialog()
      Else
        MyBase.ShowDialog(owner)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(owner, ex)
    End Try

    Return GetReply()
  End Function

  ''' <summary>
  ''' Draws the message into the rectangle and format prepared by CalculateTextLayout; the icon and
  ''' buttons are child controls.
  ''' </summary>
  Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    e.Graphics.DrawString(_messageText, Font, SystemBrushes.ControlText, _messageRectangle, _messageStringFormat)
  End Sub

  ''' <summary>
  ''' Setting any DialogResult other than None ends ShowDialog. OK only signals the close, and the
  ''' reply is the Tag saved just before.
  ''' </summary>
  Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim aButton As System.Windows.Forms.Button = CType(sender, System.Windows.Forms.Button)
      _clickedButtonReply = CInt(aButton.Tag)

      MyBase.DialogResult = DialogResult.OK
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub

  ''' <summary>
  ''' Opens help without closing the box. The prefix is stored back into _helpTopic, and the
  ''' underscore check stops later clicks from adding it twice.
  ''' </summary>
  Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Try
      If _helpTopic.IndexOf("_") < 0 Then
        'this is a workaround to get the control help links to work
        _helpTopic = "Control_" + _helpTopic
      End If
      HelpManager.Instance.ShowHelp(MyBase.Owner, HelpNavigator.Topic, _helpTopic)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub

#Region "Method Run Changes  "
  ''' <summary>
  ''' Any connection state other than Ready closes the box with Abort. GetReply then returns the
  ''' abort reply unless a button was already clicked.
  ''' </summary>
  Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As InstrumentManagement.ConnectionEventArgs) Handles _instrumentManager.Connection
    Try
      If e.Connection <> InstrumentConnectionState.Ready Then
        MyBase.DialogResult = DialogResult.Abort
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
#End Region

End Class
