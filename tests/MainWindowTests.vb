Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection

''' <summary>
''' The jobs of the main window (frmImrMain, its default instance) run through its own handlers
''' and routines, on small images written into a temporary folder. Each test starts the way
''' imrinit leaves the form (without its start dialogs) and closes every image window after.
''' </summary>
Public Class MainWindowTests
    Inherits UiTest
    Implements IDisposable

    ''' <summary>
    ''' The default instance is shared by every test and never shown, so its state carries over
    ''' between tests; the constructor resets the parts the tests rely on.
    ''' </summary>
    Private Shared ReadOnly Property M As frmImrMain
        Get
            ' Every use of M in this class goes through this same instance.
            Return priviria.My.MyProject.Forms.frmImrMain
        End Get
    End Property
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so each test gets its own folder, made
    ''' unique by eight hex digits of a GUID.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "imrmain" & Guid.NewGuid().ToString("N").Substring(0, 8))

    Public Sub New()
        IO.Directory.CreateDirectory(dir)
        M.Timer1.Enabled = False                                  ' running only when a start test showed the window
        cultureCur = "en-US"
        NoSaveFileDialog = 1
        lic_term_date = 315 : cur_date = Today.ToOADate     ' the refusing engine's term: expired
        ' Every slot mapping is reset to -1 and no window is active, so nothing refers to images
        ' left by an earlier test.
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1
        Next
        curImdisp.picmemid_act = -1
        ' The initialisation routines are called by name through Run, which reaches them whether
        ' they are public or not.
        For Each s As String In {"imrInitProcParDefult", "imrInitProcParCur", "imrInitGuiPar", "imrInitGainPar", "setDDImFormatControl"}
            Run(s)
        Next
        ' exit_notate_imoutfn is a private field, so it can only be set through reflection; it is
        ' set before the clicks below.
        GetType(frmImrMain).GetField("exit_notate_imoutfn", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(M, False)
        ' Default parameters plus the line-drawing menu item give the starting job. Its output
        ' name for a.png is aOL1cE3n, which the later tests expect.
        Click(M.btnDefaultPar)
        M.imrOutLineLToolStripMenuItem.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Reset so that the next test's rectangle save starts from no chosen window.
        frmRectSetting_picmemid = -1
        For i As Integer = 0 To PICSHOWMAX
            ' Each open window is closed and disposed, and its shared slot is cleared, so OpenIds
            ' starts empty in the next test.
            If PicshowNew(i) IsNot Nothing Then PicshowNew(i).Close() : PicshowNew(i).Dispose()
            PicshowNew(i) = Nothing : PicshowNewLoaded(i) = 0 : Picmemid2Picnum(i) = -1
        Next
        ' A failed delete, for example of a file still open, is ignored so that cleanup never
        ' fails a test.
        Try
            IO.Directory.Delete(dir, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' GetMethod returns Nothing for an unknown name, and the call then throws; a name with
        ' several overloads throws AmbiguousMatchException.
        Return GetType(frmImrMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(M, args)
    End Function

    ''' <summary>A button of the unshown main window, clicked through its handler.</summary>
    Private Shared Sub Click(ByVal b As Button)
        ' The handler is found by the name_Click pattern and called directly, because PerformClick
        ' does nothing on a main window that is not shown.
        Run(b.Name & "_Click", b, EventArgs.Empty)
    End Sub

    ''' <summary>A w x h picture file: red left half, blue right half, a green pixel at (1, 1).</summary>
    Private Function MakeImage(ByVal name As String, Optional ByVal w As Integer = 120, Optional ByVal h As Integer = 80) As String
        Dim fn As String = IO.Path.Combine(dir, name)
        Using b As New Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Red)
            ' The blue part starts at w \ 2 and is w - w \ 2 wide, so odd widths are covered too.
            ' For w = 120, columns 60 to 119 are blue.
            g.FillRectangle(Brushes.Blue, w \ 2, 0, w - w \ 2, h)
            ' The lime pixel is a marker that the save test reads back.
            b.SetPixel(1, 1, Color.Lime)
            ' The extension chooses the encoder. Any other extension, .jpg included, gets JPEG
            ' data.
            Select Case IO.Path.GetExtension(name)
                Case ".png" : b.Save(fn, Imaging.ImageFormat.Png)
                Case ".bmp" : b.Save(fn, Imaging.ImageFormat.Bmp)
                Case ".tiff" : b.Save(fn, Imaging.ImageFormat.Tiff)
                Case Else : b.Save(fn, Imaging.ImageFormat.Jpeg)
            End Select
        End Using
        Return fn
    End Function

    Private Shared Function OpenIds() As List(Of Integer)
        Dim l As New List(Of Integer)
        For i As Integer = 0 To PICSHOWMAX
            ' A slot counts as open only when its loaded flag is positive and its window object
            ' exists.
            If PicshowNewLoaded(i) > 0 AndAlso PicshowNew(i) IsNot Nothing Then l.Add(i)
        Next
        Return l
    End Function

    ''' <summary>The control's own Visible flag (the unshown main window hides every child).</summary>
    Private Shared Function Shown(ByVal c As Control) As Boolean
        ' is_visible is the private Visible field on Mono. Where that field does not exist, the
        ' private GetState method is asked instead.
        Dim f As FieldInfo = GetType(Control).GetField("is_visible", BindingFlags.Instance Or BindingFlags.NonPublic)
        If f IsNot Nothing Then Return CBool(f.GetValue(c))
        Return CBool(GetType(Control).GetMethod("GetState", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {2}))
    End Function

    Private Shared Function Size(ByVal fn As String) As Size
        ' Using disposes the bitmap, which releases the file so it can be deleted or written again
        ' later.
        Using b As New Bitmap(fn)
            Return b.Size
        End Using
    End Function

    ' ---- input, display ----

    <Fact>
    Public Sub SelectInput_FileOkShowsSizeAndBuildsOutputName()
        Dim fn As String = MakeImage("a.png")
        M.OpenFileDialog1.FileName = fn
        ' The FileOk handler is called as if the dialog had returned fn.
        Run("OpenFileDialog1_FileOk", M.OpenFileDialog1, New ComponentModel.CancelEventArgs)
        Assert.Equal(fn, M.tbImInFN.Text)
        Assert.Contains("Size: 120 x 80", M.tbImFileInfo.Text)
        ' The output name is the input's folder, then its base name, then the job tag, with no
        ' extension.
        Assert.Equal(IO.Path.Combine(dir, "aOL1cE3n"), M.tbImOutFN.Text)
    End Sub

    <Fact>
    Public Sub Display_ShowsTheFileInAWindowNamedInTheInputBox()
        ' The size limit is off, so the file is shown at its own 120 x 80 size.
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.jpg")
        Click(M.btnImInDisp)
        Dim id As Integer = Assert.Single(OpenIds())
        ' The tests expect picstate 2 for a file shown unchanged and 1 for a resampled or
        ' processed image.
        Assert.Equal(2, PicshowNew(id).picstate)
        Assert.Equal(PicshowNew(id).picname, M.tbImInFN.Text)
        Assert.Equal(New Size(120, 80), PicshowNew(id).pb1.Image.Size)
    End Sub

    <Theory>
    <InlineData("rbReduce", 60, 40, "ar60x40")>
    <InlineData("rbSubsampling", 60, 40, "as60x40")>
    <InlineData("rbCenter", 60, 60, "ac60x60")>
    Public Sub Display_SizeLimitResamplesSetsDpiAndNamesTheOutput(ByVal rb As String, ByVal w As Integer, ByVal h As Integer, ByVal tag As String)
        M.cbImSizeLimit.Checked = True
        CType(M.gbImSizeLimit.Controls(rb), RadioButton).Checked = True
        ' The 120 x 80 input within a 60 x 60 limit: Reduce and Subsampling scale by 60 / 120 =
        ' 0.5 and give 60 x 40, while Center gives 60 x 60.
        M.tbWOutLimit.Text = "60" : M.tbHOutLimit.Text = "60" : M.tbDpi.Text = "150"
        M.tbImInFN.Text = MakeImage("a.png")
        ' The method letter and the resulting size go in front of the job tag, for example ar60x40
        ' for Reduce.
        Assert.Equal(IO.Path.Combine(dir, tag & "OL1cE3n"), M.tbImOutFN.Text)
        Click(M.btnImInDisp)
        Dim id As Integer = Assert.Single(OpenIds())
        With PicshowNew(id).pb1.Image
            Assert.Equal(New Size(w, h), .Size)
            Assert.Equal(150.0F, .HorizontalResolution)
        End With
        Assert.Equal(1, PicshowNew(id).picstate)
    End Sub

    ' ---- execute ----

    <Fact>
    Public Sub Execute_LineDrawingMakesAnUnsavedWindowWithTheOutputName()
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.png")
        ' These levels, with both check boxes off, change the tag from OL1cE3n to OL2E1.
        M.nudProcLevel.Value = 2 : M.cbProcLevel.Checked = False : M.nudEdgeLevel.Value = 1 : M.cbEdgeLevel.Checked = False
        Assert.Equal(IO.Path.Combine(dir, "aOL2E1"), M.tbImOutFN.Text)
        Click(M.btnExe)
        Dim id As Integer = Assert.Single(OpenIds())
        Assert.Equal(1, PicshowNew(id).picstate)
        Assert.Equal(New Size(120, 80), PicshowNew(id).pb1.Image.Size)
        Assert.Contains("aOL2E1", PicshowNew(id).picname)
        ' Flat colour areas become white paper; the red/blue border becomes a line.
        Dim b As Bitmap = CType(PicshowNew(id).pb1.Image, Bitmap)
        ' x = 20 lies inside the flat red half, so it must turn white.
        Assert.Equal(Color.White.ToArgb(), b.GetPixel(20, 40).ToArgb())
        ' The red and blue halves meet at x = 60, so x from 50 to 69 must contain at least one
        ' pixel that is not white.
        Assert.Contains(Enumerable.Range(50, 20), Function(x) b.GetPixel(x, 40).ToArgb() <> Color.White.ToArgb())
    End Sub

    <Fact>
    Public Sub Execute_ColourProcessingStaysBehindTheLicenceTerm()
        M.imrColGainCToolStripMenuItem.PerformClick()
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.png")
        M.nudNoiseDel.Value = 2
        Assert.Equal(IO.Path.Combine(dir, "aCG1drG1E1wn2"), M.tbImOutFN.Text)
        ' The constructor's expired term makes this run stop with a message and open no window.
        Dim seen As List(Of String) = TestUi.Answering("OK_Button", Sub() Click(M.btnExe))
        Assert.Contains(seen, Function(s) s.StartsWith("The license term has ended."))
        Assert.Empty(OpenIds())
        lic_term_date = cur_date + 10                         ' the test's own term
        Click(M.btnExe)
        Dim id As Integer = Assert.Single(OpenIds())
        Assert.Contains("aCG1drG1E1wn2", PicshowNew(id).picname)
        Assert.Equal(New Size(120, 80), PicshowNew(id).pb1.Image.Size)
    End Sub

    <Fact>
    Public Sub Execute_WhiteBalanceByTemperatureAndByClickedPixels()
        ' A term ten days ahead passes the licence check that refused the colour job in the test
        ' above.
        lic_term_date = cur_date + 10
        M.WhiteBalanceToolStripMenuItem.PerformClick()
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.png")
        M.nudColorTemp.Value = 3000
        Assert.Equal(IO.Path.Combine(dir, "aWBc3000K"), M.tbImOutFN.Text)
        M.rbEffect.Checked = True
        ' Choosing Effect changes the c in the tag to e.
        Assert.Equal(IO.Path.Combine(dir, "aWBe3000K"), M.tbImOutFN.Text)
        Click(M.btnExe)
        Dim id As Integer = Assert.Single(OpenIds())
        ' x = 100 lies in the blue half; the 3000 K effect must change pure blue.
        Dim p As Color = CType(PicshowNew(id).pb1.Image, Bitmap).GetPixel(100, 40)
        Assert.NotEqual(Color.Blue.ToArgb(), p.ToArgb())
        ' Clicked pixels: On/Off toggles the click mode; the count snaps to 4k+1.
        M.rbWBPixels.Checked = True
        ' In pixel mode the temperature is left out of the tag.
        Assert.Equal(IO.Path.Combine(dir, "aWBe"), M.tbImOutFN.Text)
        M.WBClickON = False
        Click(M.btnWBClickOnOff)
        Assert.True(M.WBClickON)
        Assert.Equal("Off", M.btnWBClickOnOff.Text)
        Click(M.btnWBClickOnOff)
        Assert.False(M.WBClickON)
        ' Under the 4k+1 rule, 7 must end at a value such as 5 or 9.
        M.nudWBPixels.Value = 7
        Assert.Equal(0, (CInt(M.nudWBPixels.Value) - 1) Mod 4)
        ' The pixel sums are set directly instead of by clicking on the image.
        M.rWBPix1024 = 2048 : M.gWBPix1024 = 1024 : M.bWBPix1024 = 1024
        M.rbCorrection.Checked = True
        Click(M.btnExe)
        ' The first window stays open, so the second run makes two.
        Assert.Equal(2, OpenIds().Count)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Execute_ADamagedInputFileEndsWithAnErrorMessage(ByVal whiteBalance As Boolean)
        lic_term_date = cur_date + 10
        ' Both colour jobs are checked against the same cut-off file.
        If whiteBalance Then M.WhiteBalanceToolStripMenuItem.PerformClick() Else M.imrColGainCToolStripMenuItem.PerformClick()
        M.cbImSizeLimit.Checked = False
        Dim fn As String = MakeImage("b.png")
        IO.File.WriteAllBytes(fn, IO.File.ReadAllBytes(fn).Take(40).ToArray())  ' the size is read, the data is cut off
        M.tbImInFN.Text = fn
        Dim seen As List(Of String) = TestUi.Answering("OK_Button", Sub() Click(M.btnExe))
        ' Each job reports an error whose text ends with the code (-65), and no window opens.
        Assert.Contains(seen, Function(s) s.EndsWith("(-65)"))
        Assert.Empty(OpenIds())
    End Sub

    <Fact>
    Public Sub Execute_FileCopyCopiesAndDeletesTheOriginalWhenAsked()
        M.WhiteBalanceToolStripMenuItem.PerformClick()          ' White Balance hides the panel of Delete Original
        M.FileCopyCToolStripMenuItem.PerformClick()
        ' With FileCopy, the level panel and its check box, which act as Delete Original, are
        ' visible again, and both white-balance panels are hidden.
        Assert.True(Shown(M.gbProcLevel) And Shown(M.cbProcLevel))
        Assert.False(Shown(M.gbWhiteBalance) Or Shown(M.gbCorrectionOrEffect))
        Dim fn As String = MakeImage("a.jpg")
        M.tbImInFN.Text = fn
        ' With suffix number 3, the copy keeps the input's extension: aFC3.jpg.
        M.cbSuffix.Checked = True : M.nudSuffix.Value = 3
        Dim outfn As String = IO.Path.Combine(dir, "aFC3.jpg")
        Assert.Equal(outfn, M.tbImOutFN.Text)
        Click(M.btnExe)
        Assert.True(IO.File.Exists(outfn))
        ' A successful copy raises the suffix number by one, so the next copy is named aFC4.
        Assert.Equal(4D, M.nudSuffix.Value)
        M.cbProcLevel.Checked = True                          ' Delete Original
        Click(M.btnExe)
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "aFC4.jpg")))
        ' With Delete Original checked, the input file is gone after the copy.
        Assert.False(IO.File.Exists(fn))
    End Sub

    ' ---- naming ----

    <Fact>
    Public Sub OutputName_PrefixFolderSuffixNumberWarningAndDefaults()
        M.tbImInFN.Text = MakeImage("a.png")
        ' The prefix goes before the base name; the suffix and then the number go after the job
        ' tag.
        M.tbPrefix.Text = "p_" : M.tbSuffix.Text = "_s" : M.cbSuffix.Checked = True : M.nudSuffix.Value = 7
        Assert.Equal(IO.Path.Combine(dir, "p_aOL1cE3n_s7"), M.tbImOutFN.Text)
        M.cbProcTag.Checked = False : M.cbImInFn.Checked = False
        ' With no job tag and no input name, only the prefix, suffix and number are left.
        Assert.Equal(IO.Path.Combine(dir, "p__s7"), M.tbImOutFN.Text)
        M.cbImInFn.Checked = True
        Assert.False(Shown(M.lblNoDir))
        M.tbPrefix.Text = dir & "/none/"                       ' a folder as the prefix
        ' The prefix is used exactly as typed, slashes included, instead of being joined to the
        ' input's folder. lblNoDir appears because that folder does not exist.
        Assert.Equal(dir & "/none/a_s7", M.tbImOutFN.Text)
        Assert.True(Shown(M.lblNoDir))
        ' Default parameters clear the prefix, the suffix and the number, and hide the warning.
        Click(M.btnDefaultPar)
        Assert.Equal(IO.Path.Combine(dir, "aOL1cE3n"), M.tbImOutFN.Text)
        Assert.False(Shown(M.lblNoDir))
    End Sub

    ' ---- save ----

    <Theory>
    <InlineData("Jpeg", ".jpg")>
    <InlineData("Bmp", ".bmp")>
    <InlineData("Gif", ".gif")>
    <InlineData("Ico", ".ico")>
    <InlineData("Png", ".png")>
    <InlineData("Tif", ".tif")>
    Public Sub SaveActiveImageAndRectangleFromTheFileMenu(ByVal item As String, ByVal ext As String)
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.tiff", 40, 30)         ' the saves go beside it as a.<ext>
        Click(M.btnImInDisp)
        Dim id As Integer = OpenIds()(0)
        ' The shown window is made the active one, so the File menu saves it.
        curImdisp.picmemid_act = id
        Dim menu As ToolStripMenuItem = CType(M.SaveImageToolStripMenuItem.DropDownItems(item & "SaveToolStripMenuItem"), ToolStripMenuItem)
        ' Clicking presses btnOK on the quality form as soon as it appears during the menu click.
        TestUi.Clicking(Of frmImQuality)("btnOK", Sub() menu.PerformClick())
        Dim fn As String = IO.Path.Combine(dir, "a" & ext)
        Assert.Equal(If(ext = ".ico", New Size(32, 32), New Size(40, 30)), Size(fn))   ' an icon is square
        ' JPEG, GIF and icon output is not checked pixel by pixel. For the others, the lime marker
        ' must stay at (1, 1), and (30, 20) must stay blue, since blue starts at x = 20 when w =
        ' 40.
        If ext <> ".jpg" And ext <> ".gif" And ext <> ".ico" Then
            Using b As New Bitmap(fn)
                Assert.Equal(Color.Lime.ToArgb(), b.GetPixel(1, 1).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), b.GetPixel(30, 20).ToArgb())
            End Using
        End If
        ' Deleted so that the rectangle save writes a fresh file under the same name.
        IO.File.Delete(fn)
        ' The rectangle (2, 3) 10 x 5 is confirmed in frmRectSetting.
        With PicshowNew(id)
            .xRect = 2 : .yRect = 3 : .wRect = 10 : .hRect = 5
        End With
        frmRectSetting_picmemid = -1
        Dim framing As ToolStripMenuItem = CType(M.SaveImageROIToolStripMenuItem.DropDownItems(item & "FramingToolStripMenuItem"), ToolStripMenuItem)
        ' While the menu click waits on frmRectSetting, the timer checks every 60 ms for the
        ' visible form, enters the same rectangle and confirms it.
        Dim t As New Timer With {.Interval = 60}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   Dim r As frmRectSetting = TryCast(f, frmRectSetting)
                                   If r IsNot Nothing AndAlso r.Visible Then
                                       r.TextBox1.Text = "2" : r.TextBox2.Text = "3" : r.TextBox3.Text = "10" : r.TextBox4.Text = "5"
                                       r.Button1.PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            TestUi.Clicking(Of frmImQuality)("btnOK", Sub() framing.PerformClick())
        Finally
            ' The timer is stopped even if the save fails, so it cannot act in a later test.
            t.Stop() : t.Dispose()
        End Try
        ' The saved file is the 10 x 5 rectangle; for an icon it is 16 x 16.
        Assert.Equal(If(ext = ".ico", New Size(16, 16), New Size(10, 5)), Size(fn))
    End Sub

    ' ---- batch by drag and drop ----

    Private Function Drop(ByVal ParamArray names() As String) As List(Of String)
        Dim fns() As String = names.Select(Function(n) IO.Path.Combine(dir, n)).ToArray()
        ' The array is wrapped in an Object() so that it reaches procDragDrop as one argument,
        ' instead of being spread over Run's ParamArray.
        Return TestUi.Answering("OK_Button", Sub() Run("procDragDrop", New Object() {fns}))
    End Function

    <Theory>
    <InlineData("btnOverWriteYes", 2, 1)>
    <InlineData("btnOverWriteNo", 0, 1)>
    <InlineData("btnAskAlways", 2, 3)>
    <InlineData("btnProcEnd", 0, 2)>
    Public Sub Batch_DropSavesEachAndAsksOnceWhenOutputsExist(ByVal answer As String, ByVal rewritten As Integer, ByVal prompts As Integer)
        MakeImage("a.png") : MakeImage("b.png")
        M.cbImInDisp.Checked = False : M.cbImOutDisp.Checked = False : M.cbImOutSave.Checked = True
        ' The format box is the only ComboBox in gbDropProc.
        M.gbDropProc.Controls.OfType(Of ComboBox)().Single().Text = "TIF"    ' the output format
        Assert.Equal("TIF", priviria.My.MySettings.Default.encTypeText)      ' remembered for the next start
        ' The first drop finds no outputs yet, so it shows no message.
        Assert.Empty(Drop("b.png", "a.png"))
        Dim outs() As String = {IO.Path.Combine(dir, "aOL1cE3n.tif"), IO.Path.Combine(dir, "bOL1cE3n.tif")}
        For Each o As String In outs
            Assert.Equal(New Size(120, 80), Size(o))
            ' The outputs are backdated, so a rewrite shows up as a later year.
            IO.File.SetLastWriteTime(o, New Date(2001, 1, 1))
        Next
        Assert.Empty(OpenIds())
        Dim seen As List(Of String) = Nothing
        ' Ask each time asks again per file (Save_Image's overwrite question, answered OK).
        Assert.Equal(1, TestUi.Clicking(Of frmDDSameFN)(answer, Sub() seen = Drop("a.png", "b.png")))
        ' Yes rewrites both, No and End rewrite none, and Ask rewrites both after asking again.
        Assert.Equal(rewritten, outs.Count(Function(o) IO.File.GetLastWriteTime(o).Year > 2001))
        ' The prompt count is the frmDDSameFN prompt plus the messages: Ask adds two overwrite
        ' questions, End adds its stop notice, and Yes and No add none.
        Assert.Equal(prompts, seen.Count + 1)
        If answer = "btnProcEnd" Then Assert.StartsWith(vbNewLine & "The process stopped", seen(0))
    End Sub

    <Fact>
    Public Sub Batch_FilesWithoutAResolutionAreProcessed()
        MakeImage("a.bmp") : MakeImage("b.jpg")                 ' libgdiplus writes both without a resolution
        M.cbImInDisp.Checked = False : M.cbImOutDisp.Checked = False : M.cbImOutSave.Checked = True
        M.gbDropProc.Controls.OfType(Of ComboBox)().Single().Text = "PNG"
        Assert.Empty(Drop("a.bmp", "b.jpg"))
        Assert.Equal(New Size(120, 80), Size(IO.Path.Combine(dir, "aOL1cE3n.png")))
        Assert.Equal(New Size(120, 80), Size(IO.Path.Combine(dir, "bOL1cE3n.png")))
    End Sub

    <Fact>
    Public Sub Batch_StopButtonEndsTheRunAndListsTheRest()
        MakeImage("a.png") : MakeImage("b.png")
        M.cbImInDisp.Checked = False : M.cbImOutDisp.Checked = False : M.cbImOutSave.Checked = True
        ' The first drop makes the outputs, so the second drop meets the same-name question.
        Drop("a.png", "b.png")
        Dim seen As List(Of String) = Nothing
        ' When the same-name form is visible, the timer presses the stop button, so stopping
        ' happens while a question is open.
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               If priviria.My.MyProject.Forms.frmDDSameFN.Visible Then Click(M.btnStopDragDropProc)
                           End Sub
        t.Start()
        TestUi.Clicking(Of frmDDSameFN)("btnOverWriteYes", Sub() seen = Drop("a.png", "b.png"))
        t.Stop() : t.Dispose()
        ' One message lists both files that were left unprocessed.
        Assert.Contains(" a.png", Assert.Single(seen))
        Assert.Contains(" b.png", seen(0))
        Assert.False(autoimdragdrop)
    End Sub

    <Fact>
    Public Sub Batch_DroppedLicenceIsRefusedWithTheProgramsMessage()
        ' A dropped file with the .lic extension is handled as a licence; this one holds only "x".
        IO.File.WriteAllText(IO.Path.Combine(dir, "new.lic"), "x")
        Dim seen As List(Of String) = Drop("new.lic")
        Assert.Contains(seen, Function(s) s.StartsWith("Please check license file"))
        ' The refused licence leaves the expired term in place.
        Assert.True(lic_term_date < cur_date)
    End Sub

    ' ---- tools ----

    <Fact>
    Public Sub DeleteImages_ClosesAllWindowsOnlyAfterOK()
        M.cbImSizeLimit.Checked = False
        M.tbImInFN.Text = MakeImage("a.png")
        ' Showing the input and then processing it gives two windows.
        Click(M.btnImInDisp) : Click(M.btnExe)
        Assert.Equal(2, OpenIds().Count)
        ' Answering Cancel must leave both windows open.
        TestUi.Answering("Cancel_Button", Sub() M.imrImDelDToolStripMenuItem.PerformClick())
        Assert.Equal(2, OpenIds().Count)
        Dim seen As List(Of String) = TestUi.Answering("OK_Button", Sub() M.imrImDelDToolStripMenuItem.PerformClick())
        Assert.StartsWith("Will you delete all of the images?", Assert.Single(seen))
        Assert.Empty(OpenIds())
    End Sub

    <Fact>
    Public Sub NewImage_MakesANewWindowOfTheGivenSizeAndColour()
        ' The menu item opens the new-image dialog's default instance, which is then filled in and
        ' confirmed.
        M.NewImageToolStripMenuItem.PerformClick()
        With priviria.My.MyProject.Forms.frmNewImage
            .tbWnewim.Text = "30" : .tbHnewim.Text = "20" : .tbDpi.Text = "72"
            .nudRed.Value = 10 : .nudGreen.Value = 20 : .nudBlue.Value = 30 : .nudAlpha.Value = 255
            .btnOK.PerformClick()
        End With
        Dim id As Integer = Assert.Single(OpenIds())
        Dim b As Bitmap = CType(PicshowNew(id).pb1.Image, Bitmap)
        Assert.Equal(New Size(30, 20), b.Size)
        ' The bottom-right pixel, (29, 19), shows that the whole 30 x 20 area was filled with the
        ' chosen colour.
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), b.GetPixel(29, 19).ToArgb())
    End Sub

    <Fact>
    Public Sub ScreenCapture_WithoutAClipboardImageMakesNoWindow()
        M.tbImInFN.Text = MakeImage("a.png")
        Clipboard.Clear()                                       ' no image left by another test
        ' The capture routine of Tools > Screen Capture (its menu handler shows the unshown window).
        Assert.Equal(-1, CInt(Run("PrtScDisp")))              ' Mono's clipboard gives no image here
        Assert.Empty(OpenIds())
    End Sub
End Class
