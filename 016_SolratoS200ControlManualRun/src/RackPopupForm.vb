' Shows one shared popup window holding the two-rack tray, so a user can pick a vial with the
' mouse or the arrow keys. SetupRacks loads the racks and sorts the vials by rows. Popup parses a
' vial name, preselects that vial or the first one, and shows the window at a given point under an
' owner form. Arrow keys become a new vial name through MyFindNewVialWithKeyboard and its row and
' column helpers, which rely on that row-sorted list; each accepted change raises
' SelectionChanged. Hiding detaches the window from its owner, and closing it clears the shared
' instance, so the guarded shared methods throw until SetupRacks runs again.
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows.Forms
Imports Solrato.Windows.Forms.RackTray
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

Partial Public Class RackPopupForm
	Inherits Form

    ''' <summary>
    ''' Handlers receive the full vial name, built either by keyboard navigation or by a click on
    ''' the tray.
    ''' </summary>
    Public Delegate Sub SelectionChangedEventHandler(ByVal newPositionName As String)

    ''' <summary>
    ''' Holds the name of the currently selected vial; Popup, keyboard navigation and vial clicks
    ''' all overwrite it.
    ''' </summary>
    Private _position As String = "R1 A1"
	''' <summary>
	''' The pattern is not anchored, so it can match anywhere in the text. It allows whitespace
	''' between the rack digit and the letter and ignores case, so "r1 a12" gives rack 1, alpha a
	''' and num 12.
	''' </summary>
	Private Shared _positionRegex As New Regex("R(?<rack>[12])\s*(?<alpha>[a-z])(?<num>\d+)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)

    ''' <summary>
    ''' This is created when the type is first used, and OnClosed sets it back to Nothing, so later
    ''' shared calls must cope with that.
    ''' </summary>
    Private Shared _instance_st As New RackPopupForm()

    ''' <summary>
    ''' Recreates the window if it was closed before, so this is the only shared entry point that
    ''' brings the popup back after FinalClose.
    ''' </summary>
    Public Shared Sub SetupRacks(ByVal rack1 As Rack, ByVal rack2 As Rack)
        If _instance_st Is Nothing Then
            _instance_st = New RackPopupForm()
        End If

        With _instance_st
            ._rackTray.SetRacks(rack1, rack2)
            .ClientSize = ._rackTray.GetUsedSize()
            ' The row-ascending order is what FindNextVialInRow and FindPreviousVialInRow depend
            ' on, and it also decides which vial index 0 and GetVialName refer to.
            ._rackTray.Vials.Sort(SortOrder.Ascending, VialSortByOptions.ByRows, SortOrder.Ascending)
            ' Manual start position makes the Location set in Popup take effect instead of a
            ' default placement.
            .StartPosition = FormStartPosition.Manual
        End With
    End Sub

    Public Shared Function GetUsedRackBase() As RackBase
        With _instance_st
            Return New RackBase(._rackTray.RackR1, ._rackTray.RackR2)
        End With
    End Function

    ''' <summary>
    ''' Returns the same shared instance every time, so callers subscribe to SelectionChanged on one
    ''' object that they reuse.
    ''' </summary>
    Public Shared Function Popup(ByVal parent As Form, ByVal x As Integer, ByVal y As Integer, ByVal vialName As String) As RackPopupForm
        If _instance_st Is Nothing Then Throw New ManualRunException(ManualRunExceptionType.RackPopupNotInitializedOrUnloaded)

		With _instance_st
			Dim vialToSelect As Vial

            Dim positionMatch As Match = _positionRegex.Match(vialName)
            If positionMatch.Success Then
                ' Normalises the match to "R" + rack + upper-case letter + number, with no space;
                ' for example "r2 b3" becomes "R2B3".
                ._position = "R" & positionMatch.Groups("rack").value & positionMatch.Groups("alpha").Value.ToUpper & positionMatch.Groups("num").value
                ' A well-formed name that is not on the tray, such as one beyond the last row,
                ' falls back to the first vial of the sorted list.
                If Not ._rackTray.IsVialPresent(._position) Then
                    vialToSelect = ._rackTray.Vials(0)
                    ._position = vialToSelect.FullName
                Else
                    vialToSelect = ._rackTray.GetVial(._position)
                End If
            Else
                vialToSelect = ._rackTray.Vials(0)
                ._position = vialToSelect.FullName
            End If

			' The vial is selected before Show, so the window appears with it already highlighted.
			._rackTray.SelectedVial = vialToSelect 

            .Owner = parent
            .Location = New Point(x, y)
            .Show()

            Return _instance_st
        End With
    End Function

    ''' <summary>
    ''' Close triggers OnClosed, which clears the shared instance.
    ''' </summary>
    Public Shared Sub FinalClose()
        If _instance_st IsNot Nothing Then
            _instance_st.Close()
        End If
    End Sub

    ''' <exception cref="ManualRunException" />
    Public Shared Function FindNewVialWithKeyboard(ByVal originalPosition As String, ByVal keyCode As Keys) As String

        If _instance_st Is Nothing Then Throw New ManualRunException(ManualRunExceptionType.RackPopupNotInitializedOrUnloaded)

        Return _instance_st.MyFindNewVialWithKeyboard(originalPosition, keyCode)
    End Function

    Public Shared Function IsVialNameValid(ByVal name As String) As Boolean
        If _instance_st Is Nothing Then Throw New ManualRunException(ManualRunExceptionType.RackPopupNotInitializedOrUnloaded)

        ' The name is passed through RackTray.FormatVialName first, so callers may pass it in a
        ' form other than the tray's own.
        Return _instance_st._rackTray.IsVialPresent(RackTray.FormatVialName(name, False))
    End Function

    Public Shared Function GetVialDeadVolume(ByVal name As String) As Integer
        If _instance_st Is Nothing Then Throw New ManualRunException(ManualRunExceptionType.RackPopupNotInitializedOrUnloaded)

        Return _instance_st._rackTray.GetVial(RackTray.FormatVialName(name, False)).MinVolume
    End Function

    ''' <summary>
    ''' An index of -1 means the last vial in the row-sorted list.
    ''' </summary>
    Public Shared Function GetVialName(ByVal index As Integer) As String
        If index = -1 Then
            index = _instance_st._rackTray.Vials.Count - 1
        End If
        Return _instance_st._rackTray.Vials.Item(index).FullName
    End Function

    ' events
    Public Event SelectionChanged As SelectionChangedEventHandler

	''' <summary>
	''' The tray is first stretched to the designer client size, and then the form shrinks to the
	''' area the tray actually uses.
	''' </summary>
	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
        Me._rackTray.Size = ClientSize
        ClientSize = Me._rackTray.GetUsedSize()
    End Sub

    ''' <summary>
    ''' Counts upward from 2 and stops at the first gap, so it returns the last number in the
    ''' unbroken run. If A1 to A4 exist, it returns 4. It returns 1 when number 2 is absent, without
    ''' checking number 1, and it never looks past 50.
    ''' </summary>
    Private Function FindLastVialInColumn(ByVal rackNumber As Integer, ByVal alpha As Char) As Integer
        Dim name As String = "R" & rackNumber.ToString & alpha
        Dim lastNumber As Integer = 1
        For i = 2 To 50
            If Not _rackTray.IsVialPresent(name & i.ToString) Then
                Exit For
            End If
            lastNumber = i
        Next

        Return lastNumber
    End Function

    ''' <summary>
    ''' Works like FindLastVialInColumn over the letters B to Z, returning 'A' when the B vial is
    ''' absent.
    ''' </summary>
    Private Function FindLastVialInRow(ByVal rackNumber As Integer, ByVal row As Integer) As Char
        Dim name As String = "R" & rackNumber.ToString
        Dim rowName As String = row.ToString
        Dim lastAlpha As Integer = AscW("A")
        For i = AscW("B") To AscW("Z")
            If Not _rackTray.IsVialPresent(name & ChrW(i) & rowName) Then
                Exit For
            End If
            lastAlpha = i
        Next

        Return ChrW(lastAlpha)
    End Function

    Private Function FindNextVialInRow(ByVal rowNumber As Integer, ByVal startVial As Vial) As Vial
        ' find index of start vial in vials list
        Dim index As Integer
        ' The search compares references; if startVial is not in the list, index stays 0.
        For i As Integer = 0 To _rackTray.Vials.Count - 1
            If _rackTray.Vials(i) Is startVial Then
                index = i
                Exit For
            End If

        Next

        ' The next vial counts as part of the row when its number equals rowNumber; its rack and
        ' letter are not compared.
        If index + 1 < _rackTray.Vials.Count Then
            ' first easy case: the next vial in the list has the same row number, or belongs to a different rack
            Dim possibleNextVial As Vial = _rackTray.Vials(index + 1)
            Dim nextMatch = _positionRegex.Match(possibleNextVial.FullName)

            If nextMatch.Success AndAlso CInt(nextMatch.Groups("num").value) = rowNumber Then
                Return possibleNextVial
            End If
        End If

        ' At the end of a row it wraps around by walking backwards while the numbers still match.
        ' In a run R1A3, R1B3, R1C3, starting from R1C3 it returns R1A3, and a lone vial returns
        ' itself.
        Dim lastVialInNextColumn As Vial = startVial
        Dim m As Match
        For i As Integer = index - 1 To 0 Step -1
            Dim possibleNextVial As Vial = _rackTray.Vials(i)
            m = _positionRegex.Match(possibleNextVial.FullName)
            If Not m.Success Then Return lastVialInNextColumn

            If CInt(m.Groups("num").Value) <> rowNumber Then
                Return lastVialInNextColumn
            End If

            lastVialInNextColumn = possibleNextVial
        Next

        Return lastVialInNextColumn

    End Function

    Private Function FindPreviousVialInRow(ByVal rowNumber As Integer, ByVal startVial As Vial) As Vial
        ' find index of start vial in vials list
        Dim index As Integer
        For i As Integer = 0 To _rackTray.Vials.Count - 1
            If _rackTray.Vials(i) Is startVial Then
                index = i
                Exit For
            End If

        Next
        ' This mirrors FindNextVialInRow: it takes the previous list entry if its number matches,
        ' and otherwise wraps forward to the last vial of the same-number run.
        If index - 1 >= 0 Then
            ' first easy case: the previous vial in the list has the same row number, or belongs to a different rack
            Dim possiblePreviousVial As Vial = _rackTray.Vials(index - 1)
            Dim previousMatch = _positionRegex.Match(possiblePreviousVial.FullName)
            If previousMatch.Success AndAlso CInt(previousMatch.Groups("num").value) = rowNumber Then
                Return possiblePreviousVial
            End If
        End If

        Dim lastVialInNextColumn As Vial = startVial
        Dim m As Match
        For i As Integer = index + 1 To _rackTray.Vials.Count - 1
            Dim possiblePreviousVial As Vial = _rackTray.Vials(i)
            m = _positionRegex.Match(possiblePreviousVial.FullName)
            If Not m.Success Then
                Return lastVialInNextColumn
            End If

            If CInt(m.Groups("num").Value) <> rowNumber Then
                Return lastVialInNextColumn
            End If

            lastVialInNextColumn = possiblePreviousVial
        Next
        Return lastVialInNextColumn
    End Function

    ''' <exception cref="ManualRunException" />
    Private Function MyFindNewVialWithKeyboard(ByVal originalPosition As String, ByVal keyCode As Keys) As String
        Dim retVal As String

        Dim positionMatch As Match = _positionRegex.Match(originalPosition)
        ' An unparsable position is replaced by the first vial; if that name also fails to parse,
        ' it is returned unchanged.
        If Not positionMatch.Success Then
            Dim firstVial As Vial = _rackTray.Vials(0)
            originalPosition = firstVial.FullName
            positionMatch = _positionRegex.Match(originalPosition)
            If Not positionMatch.Success Then
                Return originalPosition
            End If
        End If

        Dim rackNumber As Integer = CInt(positionMatch.Groups("rack").Value)
        Dim alpha As Char = Char.ToUpper(positionMatch.Groups("alpha").Value(0))
        Dim num As Integer = CInt(positionMatch.Groups("num").Value)

        Select Case keyCode
            Case Keys.Up
                num = num + 1
                ' Moving past the top of a column goes to number 1, in the other rack when that
                ' rack holds the same letter at 1, and otherwise in the same rack. With R1B5 as
                ' the top and R2B1 present, Up gives R2B1.
                If Not _rackTray.IsVialPresent("R" & rackNumber.ToString & alpha & num.ToString) Then
                    'Go to the other rack if it exists
                    If rackNumber = 2 Then
                        If Not _rackTray.SampleRack.IsEmpty AndAlso _rackTray.SampleRack.IsVialPresent("R1" & alpha & 1) Then
                            rackNumber = 1
                        End If
                    Else
                        If Not _rackTray.ReagentRack.IsEmpty AndAlso _rackTray.ReagentRack.IsVialPresent("R2" & alpha & 1) Then
                            rackNumber = 2
                        End If
                    End If
                    num = 1
                End If

                ' The result is not checked here; OnKeyDown beeps when the built name is not on
                ' the tray.
                retVal = "R" & rackNumber & alpha & num

            Case Keys.Down
                    ' Moving below number 1 goes to the top of the same letter's column, in the
                    ' other rack when it has that letter at 1. From R2C1 with R1C1 to R1C8
                    ' present, Down gives R1C8.
                    num = num - 1
                    If num <= 0 Then
                        ' Go to the other rack, if it exists
                        If rackNumber = 1 Then
                            If Not _rackTray.ReagentRack.IsEmpty AndAlso _rackTray.ReagentRack.IsVialPresent("R2" & alpha & 1) Then
                                rackNumber = 2
                            End If
                        Else
                            If Not _rackTray.SampleRack.IsEmpty AndAlso _rackTray.SampleRack.IsVialPresent("R1" & alpha & 1) Then
                                rackNumber = 1
                            End If
                        End If

                        num = FindLastVialInColumn(rackNumber, alpha)
                    End If
                    retVal = "R" & rackNumber & alpha & num

            Case Keys.Left
                Dim currentVial As Vial = _rackTray.GetVial(originalPosition)
                currentVial = FindPreviousVialInRow(num, currentVial)
                retVal = currentVial.FullName

            Case Keys.Right
                Dim currentVial As Vial = _rackTray.GetVial(originalPosition)
                currentVial = FindNextVialInRow(num, currentVial)
                retVal = currentVial.FullName

            ' Non-arrow keys return the position unchanged, so OnKeyDown makes no selection change
            ' for them.
            Case Else
                retVal = originalPosition

        End Select

		Return retVal

	End Function

	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try

			' Alt+Up and Alt+Down close the popup without navigating, in the way a drop-down
			' closes.
			If e.Alt Then
				If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
					' Don't blow up
					Visible = False
					Exit Sub
				End If
			End If

            ' If we're going to navigate applicable keys, we handle them here.
            Dim newPosition As String = MyFindNewVialWithKeyboard(_position, e.KeyCode)
            ' A change is applied and announced only when the vial exists. Otherwise the selection
            ' stays where it was and the user hears a beep.
            If newPosition <> _position Then
                If _rackTray.isVialPresent(newPosition) Then
                    _rackTray.selectedVial = _rackTray.GetVial(newPosition)
                    _position = newPosition

                    RaiseEvent SelectionChanged(newPosition)
                Else
                    Beep()
                End If
                
            End If

			' now process the non-navigation keys
			Select Case e.KeyCode

				' Enter and Escape both only hide the window, because any navigation has already
				' raised SelectionChanged.
				Case Keys.Enter ' Accept

					Visible = False

				Case Keys.Escape ' Cancel

					Visible = False

				Case Keys.Tab

                    ' This must run before Visible is set to False, because hiding makes
                    ' OnVisibleChanged set Owner to Nothing. Shift reverses the direction of the
                    ' focus move.
                    Me.Owner.SelectNextControl(Me.Owner.ActiveControl, Not e.Shift, True, True, True)
                    Visible = False

            End Select

		Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Owner, ex)

		End Try

	End Sub

	Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)

		' On hide, the owner is reactivated only when the application still has an active form,
		' and then it is detached so the next Popup can set any owner.
		If Not Visible AndAlso (Owner IsNot Nothing) Then
            If System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
                Owner.Activate()
            End If
            Owner.RemoveOwnedForm(Me)
            Owner = Nothing
        End If
        MyBase.OnVisibleChanged(e)

	End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
        ' Clicking or switching away from the popup dismisses it.
        Visible = False
        MyBase.OnDeactivate(e)
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' With this cleared, the guarded shared methods throw ManualRunException until SetupRacks
        ' creates a new window.
        _instance_st = Nothing
        MyBase.OnClosed(e)
    End Sub

    Private Sub _rackTray_VialClick(ByVal sender As Object, ByVal e As Solrato.Windows.Forms.RackTray.VialClickEventArgs) Handles _rackTray.VialClick
        Try
            ' A click accepts the vial at once: it stores the name, raises the event and hides the
            ' window in one step.
            _position = e.Vial.FullName
            RaiseEvent SelectionChanged(_position)
            Visible = False
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

End Class
