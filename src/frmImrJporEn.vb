Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Threading
Imports System.Globalization

Public Class frmImrJporEn
    '閉じるボタンを無効とする
    Public closefrmImrJporEnflag As Boolean
    Private loadedOnce As Boolean

    ''' <summary>Mono raises Load again each time ShowInTaskbar rebuilds the window; as on .NET, it runs once.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If loadedOnce Then Exit Sub
        loadedOnce = True
        MyBase.OnLoad(e)
    End Sub

    Private Sub frmImrJporEn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'The present culture selected as default of CPU
        Dim cultureCPU As System.Globalization.CultureInfo = My.Computer.Info.InstalledUICulture

        frmTranspCol_picmemid = -1
        frmPixelGetSet_picmemid = -1

        closefrmImrJporEnflag = False

        If (My.Settings.culture = "") Then
            ' Only an exact "ja-JP" installed UI culture picks Japanese on first run; anything
            ' else, such as "ja" or "en-GB", falls back to "en-US".
            If (cultureCPU.IetfLanguageTag = "ja-JP") Then
                My.Settings.culture = "ja-JP"
            Else
                My.Settings.culture = "en-US"
            End If
        End If

        cultureCur = My.Settings.culture

        If (cultureCur = "ja-JP") Then
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("")
            RadioButtonJP.Checked = True
        Else
            My.Application.ChangeCulture(cultureCur)
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(cultureCur)
            RadioButtonEn.Checked = True
        End If
        ' The UI culture copies whichever CurrentCulture was set just above, so both branches must
        ' set it first.
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture


        If (cultureCur = "ja-JP") Then
            APPNAME = "imagingrium画像処理ソフトウエア"
            PROCNAME = "色彩処理"
        Else
            APPNAME = "imagingrium Image Processing Software"
            PROCNAME = "Color Processing"
        End If

        If DebugImagingriumExe > 0 Then
            myMsgBox("My.Settings.culture=" & My.Settings.culture, MsgBoxStyle.OkOnly, APPNAME)
        End If

        frmImrMain.Show()
        With frmImrMain
            ' Centres this dialog on the main form, which must already be shown so its bounds are
            ' set; e.g. main Top 100, Height 600 and dialog Height 100 give Top 100 + 300 - 50 =
            ' 350.
            Me.Top = .Top + .Height / 2 - Me.Height / 2
            Me.Left = .Left + .Width / 2 - Me.Width / 2
        End With

        Me.Hide()
        frmImrMain.Activate()
    End Sub
    ''' <summary>
    ''' Mono makes the start form visible after Load, and a window whose taskbar setting changes
    ''' during Load can't be shown again, so both are done once it has been shown.
    ''' </summary>
    Private Sub frmImrJporEn_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Hide()
        Me.ShowInTaskbar = False
    End Sub
    ''' <summary>
    ''' Mono creates the window that ShowInTaskbar rebuilds as shown even while the form is hidden;
    ''' here a hidden form's window is created hidden, so nothing is left on screen.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            If Not Visible Then cp.Style = cp.Style And Not &H10000000 'WS_VISIBLE
            Return cp
        End Get
    End Property
    Private Sub frmImrJporEn_FormClosing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless the flag is set, closing only hides the form, so this instance and its state stay
        ' alive.
        If (closefrmImrJporEnflag = False) Then
            '閉じるボタンを無効とする
            e.Cancel = True
            Me.Visible = False
            Me.ShowInTaskbar = False
        End If
    End Sub

    Private Sub ButtonSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetting.Click
        Dim res As Integer

        If (RadioButtonJP.Checked = True) Then
            My.Settings.culture = "ja-JP"
        Else
            My.Settings.culture = "en-US"
        End If

        If (My.Settings.culture = cultureCur) Then
            Me.Visible = False
            Me.ShowInTaskbar = False
        Else
            res = myMsgBox("To change language, this software must be closed." & vbCrLf & _
                           "Will you close it?" & vbCrLf & _
                            "---------------------------------------------------" & vbCrLf & _
                           "本ソフトを再立ち上げしないと、言語の変更ができません。" & vbCrLf & _
                           "終了しますか。", MsgBoxStyle.YesNo, "Language Selection (言語変更)")
            If (res = vbYes) Then
                ' Yes closes the main form without a second exit prompt; the new language only
                ' takes effect after a restart.
                necessaryToConfirmExitingThisSoftware = False
                frmImrMain.Close()
            Else
                necessaryToConfirmExitingThisSoftware = True
                Me.Visible = False
                Me.ShowInTaskbar = False
            End If
        End If
    End Sub
End Class
