Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The start: frmImrMain's Load runs imrinit (file check, the engine's culture and licence, the
''' defaults and the agreement) against the refusing engine stand-in.
''' </summary>
Public Class StartTests
    Inherits UiTest
    ''' <summary>
    ''' The program's settings object is shared by every test here. LicAgreeFlag, encTypeText and
    ''' culture written by one test remain for the next unless the Finally block resets them.
    ''' </summary>
    Private Shared ReadOnly S As Global.priviria.My.MySettings = Global.priviria.My.MySettings.Default

    ''' <summary>Shows f while message boxes are answered with No/OK and About with aboutButton.</summary>
    Private Shared Function Starting(ByVal f As Form, ByVal aboutButton As String) As List(Of String)
        ' Two timers run while f.Show runs Load. Message boxes are answered with Cancel_Button,
        ' which is No on a Yes/No box or OK where Cancel is hidden. Any frmAboutImr is answered
        ' with aboutButton. The prompts shown are returned.
        Dim shown As List(Of String) = Nothing
        TestUi.Clicking(Of frmAboutImr)(aboutButton, Sub() shown = TestUi.Answering("Cancel_Button", Sub() f.Show()))
        Return shown
    End Function

    Private Shared Sub Quit(ByVal f As Form)
        ' With the flag False, Close skips the exit question, a modal box that nothing would
        ' answer here. The flag is set back to True so the next test starts with the question on.
        necessaryToConfirmExitingThisSoftware = False
        f.Close()
        f.Dispose()
        necessaryToConfirmExitingThisSoftware = True
    End Sub

    <Fact>
    Public Sub StartReachesTheMainWindowInExpiredModeWithTheRefusingEngine()
        ' English is chosen so that the prompt texts below match.
        cultureCur = "en-US"
        S.LicAgreeFlag = True
        ' The start must restore this saved batch format into the combDragDropOutFNExt combo box.
        S.encTypeText = "PNG"   ' the batch format chosen before
        Dim f As New frmImrMain
        Dim shown As List(Of String) = Starting(f, "OKButton")
        Try
            Assert.True(f.Visible)
            ' The start shows the file check question naming Interop.Shell32.dll and a prompt that
            ' carries the code (-100).
            Assert.Contains(shown, Function(p) p.Contains("Interop.Shell32.dll"))
            Assert.Contains(shown, Function(p) p.Contains("(-100)"))
            ' The term date lies before the current date, so the window runs in expired mode.
            ' These menu items stay disabled and the job type stays at OUTLINE.
            Assert.True(lic_term_date < cur_date)
            Assert.False(f.imrColGainCToolStripMenuItem.Enabled)
            Assert.False(f.WhiteBalanceToolStripMenuItem.Enabled)
            Assert.False(f.IcoSaveToolStripMenuItem.Enabled)
            Assert.Equal(frmImrMain.IPTYPE.OUTLINE, f.imProcType)
            ' Find searches child controls recursively, so the combo box can be found wherever it
            ' sits.
            Assert.Equal("PNG", f.Controls.Find("combDragDropOutFNExt", True)(0).Text)
        Finally
            Quit(f)
        End Try
    End Sub

    <Fact>
    Public Sub AgreementFlagDecidesBetweenTheDialogAndTheMainWindow()
        cultureCur = "en-US"
        ' With no agreement on record, About is answered with NGButton. The program then shows its
        ' closing message, keeps the flag False and never shows the main window.
        S.LicAgreeFlag = False
        Dim refused As New frmImrMain
        Dim shown As List(Of String) = Starting(refused, "NGButton")
        Assert.Contains("This software is closed because there is no agreement.", shown)
        Assert.False(S.LicAgreeFlag)
        Assert.False(refused.Visible)
        ' The refused form is disposed before the second start in the same test.
        refused.Dispose()

        Dim agreed As New frmImrMain
        ' OKButton on About records the agreement, and the start goes on to the main window.
        shown = Starting(agreed, "OKButton")
        Try
            Assert.True(S.LicAgreeFlag)
            Assert.True(agreed.Visible)
            Assert.DoesNotContain("This software is closed because there is no agreement.", shown)
        Finally
            Quit(agreed)
        End Try
    End Sub

    <Fact>
    Public Sub ScreenCaptureKeepsTheMainWindowAndDoesNotStartAgain()
        cultureCur = "en-US"
        S.LicAgreeFlag = True
        Dim f As New frmImrMain
        Starting(f, "OKButton")
        Try
            ' File copy is chosen and an input name is typed, so that the test can check that
            ' screen capture keeps both.
            f.FileCopyCToolStripMenuItem.PerformClick()
            f.tbImInFN.Text = IO.Path.Combine(IO.Path.GetTempPath(), "kept.png")
            ' The capture starts from an empty clipboard.
            Clipboard.Clear()
            ' The capture must show no message box at all, so neither the file check nor About
            ' runs again.
            Dim shown As List(Of String) = TestUi.Answering("Cancel_Button", Sub() f.ScreenCaptureToolStripMenuItem.PerformClick())
            Assert.Empty(shown)                                 ' no start dialogs again
            Assert.True(f.Visible)
            Assert.Equal(frmImrMain.IPTYPE.FILECOPY, f.imProcType)
            Assert.Equal(IO.Path.Combine(IO.Path.GetTempPath(), "kept.png"), f.tbImInFN.Text)
            ' On screen, once the window has painted, a spin box's arrows are above its text box again.
            For k As Integer = 1 To 10 : Application.DoEvents() : Thread.Sleep(50) : Next
            ' The test takes the first child of nudSuffix as its arrow part and samples one pixel
            ' in the middle column, a quarter of the way down.
            Dim arrows As Control = f.nudSuffix.Controls(0)
            Using b As New Bitmap(1, 1)
                Using g As Graphics = Graphics.FromImage(b)
                    ' CopyFromScreen reads the real display, so this needs a mapped window. A
                    ' pixel in the box's back colour would mean the text box is painted over the
                    ' arrows.
                    g.CopyFromScreen(arrows.PointToScreen(New Point(arrows.Width \ 2, arrows.Height \ 4)), Point.Empty, New Size(1, 1))
                End Using
                Assert.NotEqual(f.nudSuffix.BackColor.ToArgb(), b.GetPixel(0, 0).ToArgb())
            End Using
        Finally
            Quit(f)
        End Try
    End Sub

    <Fact>
    Public Sub LanguageSwitchAnsweredNoAsksAgainAndTheHiddenDialogLeavesNothingOnScreen()
        ' Both thread cultures are saved because starting the language dialog changes them.
        Dim ui As CultureInfo = Thread.CurrentThread.CurrentUICulture, cc As CultureInfo = Thread.CurrentThread.CurrentCulture
        S.LicAgreeFlag = True
        S.culture = "en-US"
        ' This is the default instance, the one the program reaches through My.Forms, so the
        ' Languages menu item below reopens this same dialog.
        Dim j As frmImrJporEn = priviria.My.MyProject.Forms.frmImrJporEn
        Starting(j, "OKButton")
        Dim main As frmImrMain = priviria.My.MyProject.Forms.frmImrMain
        Try
            ' After the start the language dialog must be neither visible nor mapped on the
            ' display.
            Assert.False(OnScreen(j))                            ' after the start
            ' The test runs twice to show that a No answer leaves the dialog ready for another
            ' attempt.
            For Each attempt As Integer In {1, 2}
                main.LanguagesToolStripMenuItem.PerformClick()
                j.RadioButtonJP.Checked = True
                ' Cancel_Button answers No to the language change question, which must be the only
                ' prompt.
                Dim asked As List(Of String) = TestUi.Answering("Cancel_Button", Sub() j.ButtonSetting.PerformClick())   ' No
                Assert.StartsWith("To change language", Assert.Single(asked))
                Assert.Equal("en-US", cultureCur)                ' still running in English
                Assert.False(j.Visible)
                Assert.False(OnScreen(j))
            Next
            main.LanguagesToolStripMenuItem.PerformClick()
            ' Its close box must leave nothing on screen, while the object stays usable for the
            ' next menu click.
            j.Close()                                            ' its close box
            Assert.False(OnScreen(j))
            main.LanguagesToolStripMenuItem.PerformClick()
            ' The main window's exit question is cancelled, so the main window stays and the
            ' language dialog opened just before must be off screen.
            TestUi.Answering("Cancel_Button", Sub() main.Close())   ' the main window's exit, cancelled
            Assert.False(j.Visible)
            Assert.False(OnScreen(j))
        Finally
            Quit(main)
            ' With closefrmImrJporEnflag set, Close really closes the dialog, which the close box
            ' in the test did not.
            j.closefrmImrJporEnflag = True
            j.Close()
            Thread.CurrentThread.CurrentUICulture = ui : Thread.CurrentThread.CurrentCulture = cc
            ' S.culture is emptied so that later starts do not pick up a saved language.
            cultureCur = "en-US" : S.culture = ""
        End Try
    End Sub

    ''' <summary>Whether Mono has the form's window mapped on the display.</summary>
    Private Shared Function OnScreen(ByVal f As Form) As Boolean
        ' This reflects into Mono's internal Hwnd class. ObjectFromHandle turns the form's handle
        ' into its Hwnd, and Mapped says whether that window is mapped on the display. On a
        ' runtime without this type, GetType returns Nothing.
        Dim hwnd As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Hwnd")
        Return CBool(hwnd.GetProperty("Mapped").GetValue(hwnd.GetMethod("ObjectFromHandle").Invoke(Nothing, New Object() {f.Handle})))
    End Function

    <Fact>
    Public Sub FileCheckQuestion_JapaneseLabelShowsItsLastLine()
        ' Japanese makes the question use the Japanese text.
        cultureCur = "ja-JP"
        ' The test assembly's folder has no Interop.Shell32.dll, so imrfilecheck asks its
        ' question.
        DirProgram = IO.Path.GetDirectoryName(GetType(frmImrMain).Assembly.Location)   ' no Interop.Shell32.dll there
        ' The value stays -1 if no dialog opens, and then the final assertion fails.
        Dim inkRows As Integer = -1
        TestUi.Answering(Of frmMsgDialog)(Sub(d)
                                              With d.Label1
                                                  Using b As New Bitmap(.Width, .Height)
                                                      ' The label is drawn as laid out, and its lowest 16
                                                      ' rows are scanned. A row counts as inked when any
                                                      ' pixel has brightness below 0.5. More than 3 inked
                                                      ' rows means the last line, the question, is drawn
                                                      ' inside the label.
                                                      .DrawToBitmap(b, New Rectangle(0, 0, .Width, .Height))
                                                      ' the last line, the question, is the lowest text
                                                      inkRows = Enumerable.Range(.Height - 16, 16).Count(Function(y) Enumerable.Range(0, .Width).Any(Function(x) b.GetPixel(x, y).GetBrightness() < 0.5))
                                                  End Using
                                              End With
                                              ' The question is answered only after the
                                              ' measurement, so that imrfilecheck can return.
                                              d.Cancel_Button.PerformClick()
                                          End Sub,
                                          Sub() GetType(frmImrMain).GetMethod("imrfilecheck", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(priviria.My.MyProject.Forms.frmImrMain, New Object() {DirProgram}))
        ' English is restored before the assertion, so a failure cannot leave Japanese for later
        ' tests.
        cultureCur = "en-US"
        Assert.True(inkRows > 3)
    End Sub

    <Fact>
    Public Sub LanguageSettingPicksTheCulture()
        Dim ui As CultureInfo = Thread.CurrentThread.CurrentUICulture, cc As CultureInfo = Thread.CurrentThread.CurrentCulture
        S.LicAgreeFlag = True
        Try
            ' Each culture gets a fresh language dialog whose start reads S.culture.
            For Each c As String In {"ja-JP", "en-US"}
                S.culture = c
                Dim j As New frmImrJporEn
                Starting(j, "OKButton")
                Assert.Equal(c, cultureCur)
                ' Japanese runs under the invariant UI culture, whose name is empty, and English
                ' under en-US. The radio button must show the same choice.
                Assert.Equal(If(c = "ja-JP", "", "en-US"), Thread.CurrentThread.CurrentUICulture.Name)
                Assert.Equal(c = "ja-JP", j.RadioButtonJP.Checked)
                ' Each start opens the default main window, which is closed before the next round
                ' starts.
                Quit(priviria.My.MyProject.Forms.frmImrMain)
                j.closefrmImrJporEnflag = True
                j.Close()
            Next
        Finally
            Thread.CurrentThread.CurrentUICulture = ui : Thread.CurrentThread.CurrentCulture = cc
            cultureCur = "en-US" : S.culture = ""
        End Try
    End Sub
End Class
