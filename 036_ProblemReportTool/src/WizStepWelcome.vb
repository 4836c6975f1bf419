' Shows the wizard's welcome page: the header, instructions, a bullet heading and three bullet
' lines from the first configuration row are painted straight onto a panel with GDI+, next to
' three green arrow bullets with drop shadows. The constructor calls ValidateInput(Nothing) and
' then InitiateStep, which registers the frame group box and gives the message panel a lighter
' tint of the step's background. Each Paint of the panel works out the layout again from the panel
' width and fixed heights. The More Info button builds a file path under the startup folder from
' configuration and shows a dialog only when that file is accepted.
#Region "Imports statements"

Option Strict On
Option Explicit On 

Imports WizardNavigator
Imports ProblemReportShared.Configuration
Imports ProblemReportShared.Utils

#End Region

''' <summary>
''' This WizardNavigator-derived step is the first step of the wizard in which the user can check whether the proper wizard version
''' is being used, review the introductory tips and gain insight to what this wizard is going to be used for.
''' </summary>
''' <remarks></remarks>
Friend Class WizStepWelcome
    Inherits WizStepBase


#Region "Constants"

    Private Const MARGIN_SINGLE As Integer = 7
    Private Const MARGIN_DOUBLE As Integer = MARGIN_SINGLE * 2
    ''' <summary>
    ''' 7 / 2 gives 3.5, and CInt rounds half to even, so MARGIN_HALF is 4.
    ''' </summary>
    Private Const MARGIN_HALF As Integer = CInt(MARGIN_SINGLE / 2)

    Private Const HEIGHT_HEADER As Integer = 20
    Private Const HEIGHT_INSTR As Integer = 50
    Private Const HEIGHT_BULLET_HDR As Integer = 20
    Private Const HEIGHT_BULLETS As Integer = 15

#End Region

#Region "GDI-theme variables"

    ' Bullet image
    Private _bBlack As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Brightness is doubled and saturation cut to 60%, which gives a lighter green for the bullet
    ''' face.
    ''' </summary>
    Private _bGreenBright As New SolidBrush(ColorByHSLProvider.GetColorByHSLProgramatic(Color.Green.GetHue, Color.Green.GetSaturation * 0.6, Color.Green.GetBrightness * 2, True))
    ''' <summary>
    ''' Brightness times 0 makes the shadow as dark as the provider allows, whatever the hue.
    ''' </summary>
    Private _bGreenShadow As New SolidBrush(ColorByHSLProvider.GetColorByHSLProgramatic(Color.Green.GetHue, Color.Green.GetSaturation, Color.Green.GetBrightness * 0, True))
    Private _bBlue As New SolidBrush(ColorByHSLProvider.GetColorByHSLProgramatic(Color.SteelBlue.GetHue, Color.SteelBlue.GetSaturation, Color.SteelBlue.GetBrightness * 0.7, True))


    ''' <summary>
    ''' Family and style come from the control's Font when the fields are initialised. Or
    ''' FontStyle.Regular adds nothing because Regular is 0, so those fonts keep the inherited
    ''' style.
    ''' </summary>
    Private _fontHeader As New Font(Font.FontFamily, 12, Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
    Private _fontInstruction As New Font(Font.FontFamily, 9, Font.Style Or FontStyle.Regular, GraphicsUnit.Point)
    Private _fontBulletHeader As New Font(Font.FontFamily, 10, Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
    Private _fontBullet As New Font(Font.FontFamily, 9, Font.Style Or FontStyle.Regular, GraphicsUnit.Point)

#End Region

#Region "Construction and initialization"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Avoids this step is enabled by default
        ValidateInput(Nothing)

        InitiateStep()
    End Sub

    Private Sub InitiateStep()
        ' Make sure no panel follow SkinonSteps setting but uses caption-gradient
        SetMainGroupBox(_gbxFrame)

        ' Brightness times 1.15 lifts the panel slightly above the step's own BackColor.
        _welcomeMessagePanel.BackColor = ColorByHSLProvider.GetColorByHSLProgramatic( _
            BackColor.GetHue, _
            BackColor.GetSaturation, _
            BackColor.GetBrightness * 1.15, _
            True)
    End Sub

#End Region

#Region "Control - handling methods"

    Private Sub WelcomeMessage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _welcomeMessagePanel.Paint
        Dim g As Graphics = Nothing

        Try
            g = e.Graphics

            ' Header rectangles
            Dim rectHeader As New RectangleF(MARGIN_SINGLE, MARGIN_DOUBLE, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_HEADER)
            ' Each box starts below the previous one. For example, the header sits at y 14 with
            ' height 20, the instruction at 14+20+7 = 41 with height 50, and the bullet header at
            ' 41+50+14 = 105. The bullets then fall at 132, 151 and 170, because each one adds 15
            ' + 4.
            Dim rectInstruction As New RectangleF(MARGIN_SINGLE, rectHeader.Y + rectHeader.Height + MARGIN_SINGLE, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_INSTR)
            Dim rectBulletHeader As New RectangleF(MARGIN_SINGLE, rectInstruction.Y + rectInstruction.Height + MARGIN_DOUBLE, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_BULLET_HDR)

            ' Bullet rectangles
            Dim rectBullet1 As New RectangleF(32, rectBulletHeader.Y + rectBulletHeader.Height + MARGIN_SINGLE, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_BULLETS)
            Dim rectBullet2 As New RectangleF(32, rectBullet1.Y + rectBullet1.Height + MARGIN_HALF, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_BULLETS)
            Dim rectBullet3 As New RectangleF(32, rectBullet2.Y + rectBullet2.Height + MARGIN_HALF, _welcomeMessagePanel.Width - MARGIN_SINGLE, HEIGHT_BULLETS)


            ' Greenish bullet
            Dim lf As Integer = 7 ' Left offset
            ' The seven-point arrow is a shaft from x 7 to 19 and a head from 19 to a tip at 27.
            ' With tpBul = 132 the points are (7,137), (19,137), (19,132), (27,140), (19,148),
            ' (19,143) and (7,143).
            Dim ln As Integer = 19 ' Left necks offset
            Dim rt As Integer = 27 ' Right offset
            Dim tpBul As Integer = CInt(rectBullet1.Y)
            Dim tpBulNeckT As Integer = tpBul + 5
            Dim tpBulNeckM As Integer = tpBul + 8
            Dim tpBulNeckB As Integer = tpBul + 11
            Dim btmBull As Integer = tpBul + 16 ' Bottom (three numbers used for outline)
            Dim i, yOf, shadowOffsetY As Integer ' X and Y offset for shadow, and number of loop = number of seperate triangles needed
            ' 19 equals HEIGHT_BULLETS plus MARGIN_HALF, so arrow i starts exactly at the y of
            ' bullet text i.
            Dim spcBul As Integer = 19
            Dim shsyBullets, shsxBullets As Integer
            Dim n As Integer = 7
            Dim BulletCoordinates(n - 1) As Point

            ' This needs at least one ConfigItems row. Only ApplicationException is caught below,
            ' so other exceptions leave the handler.
            Dim cfgRow As ConfigItemsRow = ConfigurationDs.ConfigItems(0)

            g.DrawString(cfgRow.WelcomeHeader, _fontHeader, _bBlue, rectHeader)
            g.DrawString(cfgRow.WelcomeText, _fontInstruction, _bBlack, rectInstruction)
            g.DrawString(cfgRow.WelcomeBulletHeader, _fontBulletHeader, _bBlue, rectBulletHeader)
            g.DrawString(cfgRow.WelcomeBullet1, _fontBullet, _bBlack, rectBullet1)
            g.DrawString(cfgRow.WelcomeBullet2, _fontBullet, _bBlack, rectBullet2)
            g.DrawString(cfgRow.WelcomeBullet3, _fontBullet, _bBlack, rectBullet3)

            cfgRow = Nothing

            ' In each pass the shadow is filled before the bright arrow, so the bright arrow
            ' covers it and only the offset edge stays visible. Swapping the two fills would paint
            ' the shadow over the arrow.
            For i = 0 To 2
                yOf = spcBul * i
                ' shadowOffsetY moves the shadow down 3 px and shsxBullets moves it right 2 px.
                shadowOffsetY = 3
                shsyBullets = 2
                shsxBullets = 2

                ' The shadow is the same shape moved 2 px right and 3 px down.
                BulletCoordinates(0) = New Point(lf + shsxBullets, tpBulNeckT + yOf + shadowOffsetY)
                BulletCoordinates(1) = New Point(ln + shsxBullets, tpBulNeckT + yOf + shadowOffsetY)
                BulletCoordinates(2) = New Point(ln + shsxBullets, tpBul + yOf + shadowOffsetY)
                BulletCoordinates(3) = New Point(rt + shsxBullets, tpBulNeckM + yOf + shadowOffsetY)
                BulletCoordinates(4) = New Point(ln + shsxBullets, btmBull + yOf + shadowOffsetY)
                BulletCoordinates(5) = New Point(ln + shsxBullets, tpBulNeckB + yOf + shadowOffsetY)
                BulletCoordinates(6) = New Point(lf + shsxBullets, tpBulNeckB + yOf + shadowOffsetY)

                g.FillPolygon(_bGreenShadow, BulletCoordinates)

                ' Greenbright bullet with outline
                BulletCoordinates(0) = New Point(lf, tpBulNeckT + yOf)
                BulletCoordinates(1) = New Point(ln, tpBulNeckT + yOf)
                BulletCoordinates(2) = New Point(ln, tpBul + yOf)
                BulletCoordinates(3) = New Point(rt, tpBulNeckM + yOf)
                BulletCoordinates(4) = New Point(ln, btmBull + yOf)
                BulletCoordinates(5) = New Point(ln, tpBulNeckB + yOf)
                BulletCoordinates(6) = New Point(lf, tpBulNeckB + yOf)

                g.FillPolygon(_bGreenBright, BulletCoordinates)
            Next

            ' When skin engine enabled we must set transparent backcolor 
            ' of button, otherwise ugly scars appear
            _moreInfoButton.BackColor = BackColor

        Catch ex As ApplicationException
            ' ErrorOccured comes from the base step and handles reporting.
            ErrorOccured(ex)
        Finally
            ' Only the local reference is cleared. The Graphics belongs to the PaintEventArgs and
            ' is not disposed here.
            If g IsNot Nothing Then
                g = Nothing
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' This override is empty, so the wizard's validity check does nothing for this step.
    ''' </summary>
    Friend Overrides Sub TestAllControlsValid()
    End Sub

    ''' <summary>
    ''' This override is empty, so this step sends no local information.
    ''' </summary>
    Friend Overrides Sub SendLocalInfo()
    End Sub

    Private Sub _btnMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moreInfoButton.Click
        ' The wait cursor is restored in Finally, even if opening the dialog throws.
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim infoDlg As WizStepWelcomeMoreInfo = WizStepWelcomeMoreInfo.GetInstance()

            ' Path.Combine returns the configured name unchanged when it is already an absolute
            ' path. The dialog is shown modally, owned by this step, only when SetContentsFileName
            ' returns True.
            If infoDlg.SetContentsFileName(System.IO.Path.Combine(Application.StartupPath, ConfigurationDs.ConfigItems(0).MoreInformationFileName)) Then
                infoDlg.ShowDialog(Me)
            End If

        Catch ex As Exception
            ' Unlike the Paint handler, this catches every exception type.
            ErrorOccured(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
