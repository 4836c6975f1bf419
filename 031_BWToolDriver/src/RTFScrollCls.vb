' Scrolls a RichTextBox vertically through user32 calls, by line or by page, and reports whether
' its view is at the top or the bottom. Init must run before the other members, because they act
' on the window handle of the box it stores. Position checks read the vertical scroll bar with
' GetScrollInfo, while moves send WM_VSCROLL messages to the same handle. The protocol-page
' methods combine a check with a move, and return False when there is no further page in that
' direction.
Imports System.Runtime.InteropServices
Imports Solrato.S200.Control.ApplicationManagement

Friend Class RTFScrollCls

    Private ResRTEd As RichTextBox
    Private ResFrm As Form

    ''' <summary>
    ''' SB_VERT tells GetScrollInfo to read the vertical bar. The SB_ codes below it are the scroll
    ''' requests that WM_VSCROLL carries in the low word of wParam.
    ''' </summary>
    Private Const SB_VERT As Integer = &H1
    Private Const SB_LINEUP As Integer = &H0
    Private Const SB_LINEDOWN As Integer = &H1
    Private Const SB_PAGEUP As Integer = &H2
    Private Const SB_PAGEDOWN As Integer = &H3
    Private Const SB_THUMBPOSITION As Integer = &H4

    Private Const WM_VSCROLL As Integer = &H115

    ''' <summary>
    ''' These flags choose which SCROLLINFO fields GetScrollInfo fills. SIF_ALL asks for range, page
    ''' and position.
    ''' </summary>
    Private Const SIF_RANGE As Integer = &H1
    Private Const SIF_PAGE As Integer = &H2
    Private Const SIF_POS As Integer = &H4
    Private Const SIF_DISABLENOSCROLL As Integer = &H8
    Private Const SIF_TRACKPOS As Integer = &H10
    Private Const SIF_ALL As Integer = (SIF_RANGE Or SIF_PAGE Or _
        SIF_POS Or SIF_TRACKPOS)


    Private Declare Function SendMessage Lib "user32" _
        Alias "SendMessageA" _
        (ByVal hWnd As IntPtr, ByVal Msg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer


    Private Declare Function GetScrollInfo Lib "user32" _
        (ByVal hWnd As IntPtr, _
        ByVal n As Integer, _
        ByRef lpScrollInfo As SCROLLINFO) As Boolean

    ''' <summary>
    ''' The field order must match the Win32 SCROLLINFO layout, because the structure is passed
    ''' ByRef straight to GetScrollInfo.
    ''' </summary>
    Private Structure SCROLLINFO
        Public cbSize As Integer
        Public lMask As Integer
        Public lMin As Integer
        Public lMax As Integer
        Public lPage As Integer
        Public lPos As Integer
    End Structure

    Public Sub Init(ByVal InFrm As Form, ByVal InRTEd As RichTextBox)
        Try
            ResFrm = InFrm
            ResRTEd = InRTEd

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)

        End Try
    End Sub

    Public Function IsLastPage() As Boolean
        Try
            Dim rScrollInfo As SCROLLINFO
            Dim nRet As Integer

            ' cbSize must hold the byte size of the structure for GetScrollInfo to accept it.
            rScrollInfo.cbSize = Len(rScrollInfo)
            rScrollInfo.lMask = SIF_ALL

            ' Retrieve vertical scroll position of known window
            nRet = GetScrollInfo(ResRTEd.Handle, SB_VERT, rScrollInfo)

            ' A failed read counts as the last page, so callers stop paging forward.
            If nRet = 0 Then
                ' Fel påträffat.Antagligen DllImports fel. 
                Return True
            End If
            ' The view is at the bottom once the visible page reaches the range end. For example,
            ' lPos 60 plus lPage 40 gives 100, which is at least an lMax of 99.
            If rScrollInfo.lPos + rScrollInfo.lPage >= rScrollInfo.lMax Then
                Return True
            End If
            Return False
        Catch ex As TypeLoadException
            ' No user32 scroll calls (Mono): taken as a failed call, as above.
            Return True
        Catch ex As Exception
            ' After an exception the function falls through and returns the default value, False.
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Function IsFirstPage() As Boolean
        Try
            Dim rScrollInfo As SCROLLINFO
            Dim nRet As Integer

            rScrollInfo.cbSize = Len(rScrollInfo)
            rScrollInfo.lMask = SIF_ALL

            ' Retrieve vertical scroll position of known window
            nRet = GetScrollInfo(ResRTEd.Handle, SB_VERT, rScrollInfo)

            If nRet = 0 Then
                ' Fel påträffat.Antagligen DllImports fel. 
                Return True
            End If
            ' The view is at the top only when the position has not moved past lMin.
            If rScrollInfo.lPos <= rScrollInfo.lMin Then
                Return True
            End If
            Return False

        Catch ex As TypeLoadException
            ' No user32 scroll calls (Mono): taken as a failed call, as above.
            Return True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Sub PageDown()
        Try
            Dim rScrollInfo As SCROLLINFO
            Dim nRet As Integer

            rScrollInfo.cbSize = Len(rScrollInfo)
            rScrollInfo.lMask = SIF_ALL

            nRet = GetScrollInfo(ResRTEd.Handle, SB_VERT, rScrollInfo)

            If nRet = 0 Then
                ' Fel på träffat. Antagligen DllImports fel.
                Exit Sub
            End If
            ' Nothing is sent when the view already reaches lMax.
            If rScrollInfo.lPos + rScrollInfo.lPage < rScrollInfo.lMax Then
                ' A normal page-down is sent only if a whole further page still fits. Otherwise
                ' the thumb goes straight to lMax. For example, with lPos 30, lPage 40 and lMax
                ' 99: 70 is less than 99, but 110 is greater than 99, so the position 99 is sent
                ' in the high word.
                If rScrollInfo.lPos + rScrollInfo.lPage _
                    + rScrollInfo.lPage <= rScrollInfo.lMax Then
                    nRet = SendMessage(ResRTEd.Handle, WM_VSCROLL, _
                        SB_PAGEDOWN, 0)
                Else
                    nRet = SendMessage(ResRTEd.Handle, WM_VSCROLL, _
                        SB_THUMBPOSITION Or (rScrollInfo.lMax << 16), 0)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike PageDown, this sends the request without reading the position first and has no
    ''' exception handling.
    ''' </summary>
    Public Sub PageUp()
        SendMessage(ResRTEd.Handle, WM_VSCROLL, _
                        SB_PAGEUP, 0)
    End Sub

    Public Function OnKeyDown(ByVal keyEventArgs As KeyEventArgs) As Boolean
        Try
            ' Only these four keys are consumed. Setting Handled keeps the RichTextBox from also
            ' processing the key, and any other key returns False.
            Select Case keyEventArgs.KeyCode
                Case Keys.Up
                    Dim nRet As Integer
                    nRet = SendMessage(ResRTEd.Handle, WM_VSCROLL, _
                        SB_LINEUP, 0)
                    keyEventArgs.Handled = True
                    Return True
                Case Keys.Down
                    Dim nRet As Integer
                    nRet = SendMessage(ResRTEd.Handle, WM_VSCROLL, _
                        SB_LINEDOWN, 0)
                    keyEventArgs.Handled = True
                    Return True
                Case Keys.PageUp
                    PageUp()
                    keyEventArgs.Handled = True
                    Return True
                Case Keys.PageDown
                    PageDown()
                    keyEventArgs.Handled = True
                    Return True

            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
        Return False
    End Function

    Public Function GotoNextProtocolPage() As Boolean
        ' Move to next protocol page
        Try
            ' At the bottom, the function returns False without moving focus or scrolling.
            If (IsLastPage() = True) Then
                Return False
            End If
            ResRTEd.Focus()
            If (IsLastPage() = False) Then
                PageDown()
            Else
                Beep()
            End If

            ' True means a move was attempted. An exception skips this line and gives the default,
            ' False.
            Return True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Function GotoPrevProtocolPage() As Boolean
        ' Move to previous protocol page
        Try
            ' At the top, the function returns False. Otherwise it pages up and then focuses the
            ' box.
            If (IsFirstPage() = True) Then
                Return False
            End If
            PageUp()
            ResRTEd.Focus()
            Return True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return False
        End Try
    End Function

End Class
