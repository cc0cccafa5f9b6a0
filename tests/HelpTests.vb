Imports System.Text
Imports System.Windows.Forms
Imports Xunit
Imports priviria

''' <summary>Help → Manual (frmImrBrowser keyword search) and Help → About (frmAboutImr).</summary>
Public Class HelpTests
    Inherits UiTest

    ''' <summary>
    ''' The folder the program's assembly was loaded from. The tests expect the manual files and the
    ''' licence file there.
    ''' </summary>
    Private Shared ReadOnly outDir As String = IO.Path.GetDirectoryName(GetType(frmImrBrowser).Assembly.Location)

    ''' <summary>Opens the manual of the culture (from dir when given) and clicks Find with the keyword.</summary>
    Private Shared Function search(ByVal culture As String, ByVal keyword As String, ByRef copy As String, Optional ByVal dir As String = Nothing) As List(Of String)
        ' cultureCur and DirProgram are shared values, and the browser form reads them when it
        ' loads. They are set before the form is created so that the right manual is used.
        cultureCur = culture
        DirProgram = If(dir, outDir)
        Dim f As New frmImrBrowser
        ' Answering runs the action, answers any message with OK_Button and returns the message
        ' texts. An empty list therefore means no message was shown.
        Dim seen As List(Of String) = TestUi.Answering("OK_Button", Sub()
                                                                          f.Show()
                                                                          Assert.True(f.tstbSearch.Width >= 100)   ' wide enough to type in
                                                                          f.tstbSearch.Text = keyword
                                                                          f.tsbFind.PerformClick()
                                                                      End Sub)
        ' The marked-up copy is a temporary file in DirProgram. It is read while the form is still
        ' open, because closing the form removes it.
        Dim files() As String = IO.Directory.GetFiles(DirProgram, "*__imrBrowserTemp*.html")
        ' The manual is read and written in code page 932. copy stays Nothing when no temporary
        ' file exists, which is the case when the keyword was not found.
        copy = If(files.Length > 0, IO.File.ReadAllText(files(0), Encoding.GetEncoding(932)), Nothing)
        f.Close()
        Return seen
    End Function

    <Fact>
    Public Sub Manual_NavigatingBeforeAnyDocumentKeepsNoPosition()
        ' Both shared values are set before the form is created, for the same reason as in search.
        cultureCur = "en-US"
        DirProgram = outDir
        Dim f As New frmImrBrowser
        f.Show()
        ' An HTML engine raises Navigating for the URL that Load sets, before any document exists
        ' (Mono's WebBrowser raises none, so it is raised here as an engine would).
        Dim e As New WebBrowserNavigatingEventArgs(New Uri(IO.Path.Combine(outDir, "imrManEng.html")), "")
        ' OnNavigating is protected, so reflection calls it on the form's WebBrowser1 with the
        ' manual's own URL.
        GetType(WebBrowser).GetMethod("OnNavigating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.WebBrowser1, {e})
        ' A DarkGray backward button means that navigating before any document left no position to
        ' go back to.
        Assert.Equal(Color.DarkGray, f.tsbBackward.ForeColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub ManualSearch_JapaneseKeyword_WritesCopyWithAnchorsAndRemovesItOnClose()
        Dim copy As String = Nothing
        ' A found keyword shows no message, though Mono's WebBrowser (no HTML engine) loads no page.
        Assert.Empty(search("ja-JP", "画像ウィンドウ", copy))
        Assert.NotNull(copy)
        ' The first match is link text, so its anchor goes before the link.
        Assert.Contains("<a name=""imrINDEX1x1""></a><a href=""#view"">画像ウィンドウ", copy)
        ' The second match gets the next index and only needs to be present; where it sits is not
        ' checked.
        Assert.Contains("<a name=""imrINDEX1x2""></a>", copy)
        ' search has closed the form by now, and no temporary copy may remain in outDir.
        Assert.Empty(IO.Directory.GetFiles(outDir, "*__imrBrowserTemp*.html"))
    End Sub

    <Fact>
    Public Sub ManualSearch_UpperCaseLinkTags_AnchorGoesBeforeTheLink()
        ' A separate folder, so the altered manual never replaces the real one in outDir.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "helptests")
        IO.Directory.CreateDirectory(dir)
        Dim man As String = IO.File.ReadAllText(IO.Path.Combine(outDir, "imrManEng.html"), Encoding.GetEncoding(932))
        ' Only the link tags become upper case. The expected anchor is still written in lower case
        ' and still goes before the link.
        IO.File.WriteAllText(IO.Path.Combine(dir, "imrManEng.html"), man.Replace("<a ", "<A ").Replace("</a>", "</A>"), Encoding.GetEncoding(932))
        Dim copy As String = Nothing
        ' Passing dir points DirProgram at the altered manual.
        Assert.Empty(search("en-US", "Image windows", copy, dir))
        Assert.Contains("<a name=""imrINDEX1x1""></a><A href=""#view"">Image windows</A>", copy)
    End Sub

    <Fact>
    Public Sub ManualSearch_KeywordNotInPage_IsReportedAndWritesNoCopy()
        Dim copy As String = Nothing
        Dim seen As List(Of String) = search("en-US", "zebra", copy)
        ' The whole text must match exactly, with the keyword in double quotes.
        Assert.Equal({"""zebra"" cannot be found."}, seen.ToArray())
        ' A keyword that is not found leaves no temporary file, so copy stays Nothing.
        Assert.Null(copy)
    End Sub

    <Fact>
    Public Sub About_RefusedLicence_ShowsUnknownOwnerAndFallbackTerm_AgreeStoresAgreement()
        cultureCur = "en-US"
        ' imrdllinit reads the licence file from outDir. Its message is answered with OK and
        ' recorded, so the refusal text can be checked.
        Dim seen As List(Of String) = TestUi.Answering("OK_Button", Sub() imrdllinit(IO.Path.Combine(outDir, "imagingrium.lic"), "en-US"))
        Assert.Contains("Please check license file: imagingrium.lic, if it is proper.", seen)
        ' The flag is cleared first, so that setting it by the Agree click can be seen.
        priviria.My.MySettingsProperty.Settings.LicAgreeFlag = False
        Dim f As frmAboutImr = priviria.My.MyProject.Forms.frmAboutImr   ' the instance imrdllinit gives termDate
        f.Show()
        Assert.Equal("License Owner: The license owner is not clear.", f.lblLicensee.Text)
        ' With the licence refused, the form shows no owner and a fallback term date.
        Assert.Equal("License Termination: November 11, 1900", f.lblTerminationDay.Text)
        Assert.StartsWith("Version Number: Ver.", f.LabelVersion.Text)
        Assert.Equal("Agree", f.OKButton.Text)
        Assert.True(f.NGButton.Visible)
        ' Choosing Japanese relabels the open form at once, without opening it again.
        f.rbJp.Checked = True
        Assert.Equal("本ソフトウエアのライセンス終了期日: 1900年11月11日", f.lblTerminationDay.Text)
        Assert.Equal("同意する", f.OKButton.Text)
        ' The OK button, labelled Agree, stores the agreement in the settings.
        f.OKButton.PerformClick()
        Assert.True(priviria.My.MySettingsProperty.Settings.LicAgreeFlag)
    End Sub
End Class
