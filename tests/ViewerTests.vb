Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports priviria

''' <summary>
''' The image window's jobs, each run through its own menu items and mouse/key handlers on a
''' window made by picshowNewandRGB from a small generated PNG.
''' </summary>
Public Class ViewerTests
    Inherits UiTest
    Implements IDisposable

    ''' <summary>
    ''' One folder holds every generated PNG and saved file. Each test opens files under its own
    ''' names, so save tests do not read each other's output.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "viewertests")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and Dispose after
    ''' it. With NoSaveFileDialog at 1, the save tests answer no file dialog and expect the file
    ''' beside the opened PNG.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(dir)
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1
        Next
        NoSaveFileDialog = 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 0 To PICSHOWMAX
            ' Every window a test left open is closed and its slot freed, and NoSaveFileDialog
            ' goes back to 0 for other test classes.
            If PicshowNew(i) IsNot Nothing Then PicshowNew(i).Close() : PicshowNew(i) = Nothing
            Picmemid2Picnum(i) = -1 : PicshowNewLoaded(i) = 0
        Next
        NoSaveFileDialog = 0
    End Sub

    ''' <summary>
    ''' Every pixel gets a colour that tells where it came from: red is 7x mod 256, green is 11y mod
    ''' 256, blue is 50, and it is opaque. For example, Col(5,0) is (35, 0, 50).
    ''' </summary>
    Private Shared Function Col(ByVal x As Integer, ByVal y As Integer) As Color
        Return Color.FromArgb(255, (x * 7) Mod 256, (y * 11) Mod 256, 50)
    End Function

    ''' <summary>Opens a w x h PNG whose pixel (x, y) is Col(x, y), as a user's file open does.</summary>
    Private Function Open(ByVal w As Integer, ByVal h As Integer, Optional ByVal name As String = "im") As frmPicShow
        Dim fn As String = IO.Path.Combine(dir, name & ".png")
        Using b As New Bitmap(w, h)
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    b.SetPixel(x, y, Col(x, y))
                Next
            Next
            b.Save(fn, Imaging.ImageFormat.Png)
        End Using
        Dim id As Integer = picshowNewandRGB(fn, w, h, 5)
        Assert.True(id >= 0)
        ' The new window's Load and first paint run before the tests read it.
        Application.DoEvents()
        Return PicshowNew(id)
    End Function

    Private Shared Function Px(ByVal p As frmPicShow, ByVal x As Integer, ByVal y As Integer) As Color
        ' cbuf rows are Wimorg wide, so pixel (x, y) is index y * Wimorg + x. This reads the
        ' slot's buffer, not the shown bitmap.
        Dim i As Integer = y * p.Wimorg + x
        With cbuf(p.picmemid)
            Return Color.FromArgb(.a(i), .r(i), .g(i), .b(i))
        End With
    End Function

    Private Shared Sub Fire(ByVal c As Control, ByVal onName As String, ByVal e As EventArgs)
        ' Control's protected On method is called by reflection. It raises the event as real input
        ' would, with no mouse or keyboard.
        GetType(Control).GetMethod(onName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Private Shared Sub Key(ByVal p As frmPicShow, ByVal k As Keys)
        Fire(p, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    ''' <summary>frmRectSetting answered with the rectangle x, y, w, h.</summary>
    Private Shared Sub WithRect(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal action As Action)
        ' Each frmRectSetting that opens during action gets x, y, w and h in its four boxes, and
        ' then its Button1 is clicked.
        TestUi.Clicking(Of frmRectSetting)("Button1", action, Sub(f)
                                                          f.TextBox1.Text = x : f.TextBox2.Text = y
                                                          f.TextBox3.Text = w : f.TextBox4.Text = h
                                                      End Sub)
    End Sub

    <Fact>
    Public Sub Open_ShowsTheImageAtItsSizeWithItsPixels()
        Dim p As frmPicShow = Open(30, 20)
        Assert.True(p.Visible)
        Assert.Equal(New Size(30, 20), p.pb1.Image.Size)
        ' The last pixel matching proves that the whole image reached the buffer.
        Assert.Equal(Col(29, 19).ToArgb(), Px(p, 29, 19).ToArgb())
    End Sub

    <Fact>
    Public Sub Zoom_EachItemSetsItsFactorAndKeepsTheClickedPointCentred()
        Dim p As frmPicShow = Open(300, 200)
        Dim items() As ToolStripMenuItem = {p.Zoom2ToolStripMenuItem, p.Zoom4ToolStripMenuItem, p.Zoom8ToolStripMenuItem,
            p.ZoomHalfToolStripMenuItem, p.ZoomQuaterToolStripMenuItem, p.ZoomEighthToolStripMenuItem, p.Zoom1ToolStripMenuItem}
        ' Negative numbers are reductions, so -2 is half size.
        Dim zooms() As Integer = {2, 4, 8, -2, -4, -8, 1}
        For i As Integer = 0 To items.Length - 1
            items(i).PerformClick()
            Assert.Equal(zooms(i), p.pb1disp_zoom)
        Next
        ' Back at 1, the title must again equal metext.
        Assert.Equal(p.metext, p.Text)
        ' Right click at panel point (100, 80), then x4: image point (100, 80) goes to the panel
        ' centre, the offset snapped to a whole image pixel.
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 100, 80, 0))
        p.Zoom4ToolStripMenuItem.PerformClick()
        ' At x4, image point 100 lies at panel pixel 400. It goes to the panel centre (Width-1)\2,
        ' and the offset is cut to whole image pixels. With a panel 301 wide, for example, the
        ' centre is 150, (400-150)\4 = 62 and the left is -248.
        Assert.Equal(-((400 - (p.Panel1.Width - 1) \ 2) \ 4) * 4, p.pb1Left)
        Assert.Equal(-((320 - (p.Panel1.Height - 1) \ 2) \ 4) * 4, p.pb1Top)
    End Sub

    <Fact>
    Public Sub Pan_ArrowKeysAndDragStayWithinTheImage()
        Dim p As frmPicShow = Open(300, 200)
        p.Zoom4ToolStripMenuItem.PerformClick()
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0))
        Fire(p.pb1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0))
        Dim l0 As Integer = p.pb1Left
        Key(p, Keys.Left)
        ' One arrow press moves the view by one image pixel, which is 4 panel pixels at x4.
        Assert.Equal(l0 - 4, p.pb1Left)
        Key(p, Keys.Right) : Key(p, Keys.Right)
        ' pb1Left can never rise above 0, because that would pull the image's left edge into the
        ' panel.
        Assert.Equal(Math.Min(0, l0 + 4), p.pb1Left)
        ' A long drag down-right stops at the image's top-left corner.
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 5000, 5000, 0))
        ' A drag far down and right is held at offset 0, which puts the image's top-left corner at
        ' the panel's.
        Assert.Equal(0, p.pb1Left) : Assert.Equal(0, p.pb1Top)
        ' ... and up-left at the bottom-right one.
        Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, -9000, -9000, 0))
        Fire(p.pb1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, -9000, -9000, 0))
        ' At x4 the 300 x 200 image is 1200 x 800 panel pixels. The lowest offsets put its right
        ' and bottom edges on the panel's edges.
        Assert.Equal(p.Panel1.Width - 1200, p.pb1Left)
        Assert.Equal(p.Panel1.Height - 800, p.pb1Top)
    End Sub

    <Fact>
    Public Sub BackColour_White()
        Dim p As frmPicShow = Open(20, 20)
        p.BackColorWhiteToolStripMenuItem.PerformClick()
        Assert.Equal(Color.White.ToArgb(), p.Panel1.BackColor.ToArgb())
    End Sub

    <Fact>
    Public Sub SameDisplayArea_OtherSameSizeWindowFollowsZoomAndPan()
        Dim a As frmPicShow = Open(300, 200, "a")
        Dim b As frmPicShow = Open(300, 200, "b")
        a.Zoom2ToolStripMenuItem.PerformClick()
        a.pb1Left = -40 : a.pb1Top = -20
        ' The other window of the same image size takes over zoom and offsets. DoEvents lets it
        ' apply them.
        a.DispPosToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Assert.Equal(2, b.pb1disp_zoom)
        Assert.Equal(-40, b.pb1Left) : Assert.Equal(-20, b.pb1Top)
    End Sub

    <Fact>
    Public Sub ShowPixelValues_OpensOneWindowFollowingTheMouse()
        Dim p As frmPicShow = Open(20, 20)
        p.ShowPixValToolStripMenuItem.PerformClick()
        Dim pv As frmPixVal = PixvalNew(p.picmemid)
        Assert.True(p.PixvalnewON)
        p.ShowPixValToolStripMenuItem.PerformClick()
        ' PixvalNew is indexed by slot, and a second click must reuse the open window, not make
        ' another.
        Assert.Same(pv, PixvalNew(p.picmemid))
        Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 3, 4, 0))
        ' At zoom 1, mouse point (3,4) is image point (3,4).
        Assert.Contains("3,4", pv.lblPos.Text)
        pv.Close()
    End Sub

    <Fact>
    Public Sub PixelValues_FrameLabelNamesTheAreaShownAfterAZoom()
        Dim p As frmPicShow = Open(256, 256)
        p.ShowPixValToolStripMenuItem.PerformClick()
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 120, 70, 0))
        p.Zoom4ToolStripMenuItem.PerformClick()
        ' The shown area, in image pixels rounded up, is the smaller of image and panel size
        ' divided by 4. A 203-pixel panel, for example, gives (203+3)\4 = 51.
        Dim w As Integer = (Math.Min(p.pb1Width, p.Panel1.Width) + 3) \ 4
        Dim h As Integer = (Math.Min(p.pb1Height, p.Panel1.Height) + 3) \ 4
        Assert.Equal("Upper Left:" & (-p.pb1Left \ 4) & "," & (-p.pb1Top \ 4) & " Size:" & w & "," & h,
                     PixvalNew(p.picmemid).lblFrame.Text)
        PixvalNew(p.picmemid).Close()
    End Sub

    <Theory>
    <InlineData("BMP")>
    <InlineData("PNG")>
    <InlineData("TIF")>
    <InlineData("GIF")>
    <InlineData("JPG")>
    Public Sub SaveImage_EachFormatWritesTheImage(ByVal fmt As String)
        Dim p As frmPicShow = Open(40, 30, "sv" & fmt)
        Dim item As ToolStripMenuItem = Nothing
        Select Case fmt
            Case "BMP" : item = p.BmpToolStripMenuItem
            Case "PNG" : item = p.PngToolStripMenuItem
            Case "TIF" : item = p.TifToolStripMenuItem
            ' The save reads these globals. Quality 100 keeps the JPEG loss within the tolerance
            ' below.
            Case "GIF" : item = p.GifToolStripMenuItem : Gif_quality = 0
            Case "JPG" : item = p.JpegToolStripMenuItem : Jpeg_quality = 100
        End Select
        ' The file is saved beside the source under its window name, with a lower-case extension:
        ' jpg for JPG and tif for TIF.
        Dim fn As String = IO.Path.Combine(dir, "sv" & fmt & "." & LCase(If(fmt = "JPG", "jpg", fmt)))
        If fmt = "TIF" Then fn = IO.Path.Combine(dir, "svTIF.tif")
        ' A file left by an earlier run is removed, so reading the file proves this run wrote it.
        ' File.Delete does not throw when the file is missing.
        IO.File.Delete(fn)
        ' Where frmImQuality opens, it is answered with btnOK.
        TestUi.Clicking(Of frmImQuality)("btnOK", Sub() item.PerformClick())
        Using b As New Bitmap(fn)
            Assert.Equal(New Size(40, 30), b.Size)
            Dim c As Color = b.GetPixel(20, 10)
            ' Lossless formats must match exactly. For GIF and JPG the summed red and green
            ' difference may be up to 40.
            Assert.InRange(Math.Abs(CInt(c.R) - Col(20, 10).R) + Math.Abs(CInt(c.G) - Col(20, 10).G), 0, If(fmt = "GIF" Or fmt = "JPG", 40, 0))
        End Using
    End Sub

    <Fact>
    Public Sub SaveImage_AtAReducedZoomWritesEachOverlayWhole()
        Dim p As frmPicShow = Open(40, 30, "svz")
        Dim q As frmPicShow = Open(10, 10, "q")
        ' The 10 x 10 image of q is copied and then pasted on p at half zoom. It lands at image
        ' point (17,9), so file pixel (26,18) must be q's corner Col(9,9), which proves the
        ' overlay is written at full size.
        q.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        p.ZoomHalfToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()       ' at image point (17, 9)
        p.pb1.Refresh()
        p.PngToolStripMenuItem.PerformClick()
        Using b As New Bitmap(IO.Path.Combine(dir, "svz.png"))
            Assert.Equal(Col(9, 9).ToArgb(), b.GetPixel(26, 18).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub SaveImage_IcoWritesAnIconOfTheImage()
        ' The term is set to end 30 days from today. Expired mode disables the ICO item, as the
        ' start test shows.
        lic_term_date = Today.ToOADate + 30 : cur_date = Today.ToOADate
        Dim p As frmPicShow = Open(40, 30, "svICO")
        p.IcoToolStripMenuItem.PerformClick()
        Using ic As New Icon(IO.Path.Combine(dir, "svICO.ico"))
            ' The 40 x 30 image is written as a 32-wide icon.
            Assert.Equal(32, ic.Width)
        End Using
        ' An icon that cannot be written is reported, not taken as saved.
        Dim saved As Boolean = True
        ' Saving into a missing folder must show one message box and return False.
        Assert.Single(TestUi.Answering("OK_Button", Sub() saved = p.Save_Image(IO.Path.Combine(dir, "nodir", "svICO.ico"), 12288, True, -1)))
        Assert.False(saved)
    End Sub

    <Fact>
    Public Sub SaveRegion_WritesTheRectangleSet()
        Dim p As frmPicShow = Open(40, 30, "rg")
        ' For the rectangle at (5,6) of size 12 x 8, the file is 12 x 8, and its last pixel (11,7)
        ' is source pixel (5+11, 6+7) = (16,13).
        WithRect(5, 6, 12, 8, Sub() p.PngFramingToolStripMenuItem.PerformClick())
        Using b As New Bitmap(IO.Path.Combine(dir, "rg.png"))
            Assert.Equal(New Size(12, 8), b.Size)
            Assert.Equal(Col(5, 6).ToArgb(), b.GetPixel(0, 0).ToArgb())
            Assert.Equal(Col(16, 13).ToArgb(), b.GetPixel(11, 7).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Trim_MakesANewWindowOfTheRectangle()
        Dim p As frmPicShow = Open(40, 30, "tr")
        WithRect(3, 4, 10, 7, Sub() p.TrimRectWinToolStripMenuItem.PerformClick())
        ' The trimmed window takes the next picture number, so its slot is found through p.picnum
        ' + 1.
        Dim n As frmPicShow = PicshowNew(picnum2picmemid_check(p.picnum + 1))
        Assert.Equal(10, n.Wimorg) : Assert.Equal(7, n.Himorg)
        Assert.EndsWith("trwh10x7.png", n.pathname)
        Assert.Equal(Col(3, 4).ToArgb(), Px(n, 0, 0).ToArgb())
        ' The window's last pixel (9,6) is source pixel (3+9, 4+6) = (12,10).
        Assert.Equal(Col(12, 10).ToArgb(), Px(n, 9, 6).ToArgb())
    End Sub

    <Fact>
    Public Sub Trim_AZeroWidthAndNegativeHeightAreHeldToOnePixelBeforeOKAccepts()
        Dim p As frmPicShow = Open(40, 30, "tz")
        Dim n As Integer
        Dim seen As List(Of String) = TestUi.Answering("OK_Button",
            Sub() TestUi.Answering(Of frmRectSetting)(Sub(f)
                                                          ' While the message box is open, the rectangle
                                                          ' dialog stays visible beneath it. Its OK is not
                                                          ' clicked again until the outer Answering has closed
                                                          ' the box.
                                                          If Application.OpenForms.OfType(Of frmMsgDialog)().Any() Then Exit Sub
                                                          n += 1
                                                          ' Only the first pass enters width 0 and height -2.
                                                          ' The second pass clicks OK on whatever the dialog
                                                          ' now shows.
                                                          If n = 1 Then f.TextBox1.Text = 3 : f.TextBox2.Text = 4 : f.TextBox3.Text = 0 : f.TextBox4.Text = -2
                                                          f.Button1.PerformClick()
                                                      End Sub, Sub() p.TrimRectWinToolStripMenuItem.PerformClick()))
        ' The first OK shows the held values (3, 4) 1 x 1 with a message; the second accepts them.
        Assert.Equal(2, n)
        Assert.Single(seen)
        Dim t As frmPicShow = PicshowNew(picnum2picmemid_check(p.picnum + 1))
        Assert.Equal(1, t.Wimorg) : Assert.Equal(1, t.Himorg)
        Assert.Equal(Col(3, 4).ToArgb(), Px(t, 0, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub Rectangle_OnOffTogglesAndABadRectangleBecomesTheWholeImage()
        Dim p As frmPicShow = Open(40, 30)
        ' Width 0 makes the rectangle invalid, so turning the rectangle on must replace it with
        ' the whole 40 x 30 image.
        p.xywhRectDispON = False : p.wRect = 0
        p.RectDelToolStripMenuItem.PerformClick()
        Assert.True(p.xywhRectDispON)
        Assert.Equal(40, p.wRect) : Assert.Equal(30, p.hRect)
        p.RectDelToolStripMenuItem.PerformClick()
        Assert.False(p.xywhRectDispON)
    End Sub

    <Fact>
    Public Sub Rotate_SizesAndPixelsFollowEachTurnAndFlip()
        Dim p As frmPicShow = Open(6, 4)
        ' Col(5,0) of the 6 x 4 image goes to (3,5) and comes back to (5,0) on the left turn. The
        ' 180 turn takes it to (0,3), the mirror to (5,3), and upside down back to (5,0). Each
        ' step adds its suffix to picname.
        p.RotateRToolStripMenuItem.PerformClick()          ' clockwise: old (x, y) -> (3 - y, x)
        Assert.Equal(4, p.Wimorg) : Assert.Equal(6, p.Himorg)
        Assert.Equal(New Size(4, 6), p.pb1.Image.Size)
        Assert.Equal(Col(5, 0).ToArgb(), Px(p, 3, 5).ToArgb())
        p.RotateLToolStripMenuItem.PerformClick()
        Assert.Equal(Col(5, 0).ToArgb(), Px(p, 5, 0).ToArgb())
        p.Rotate180ToolStripMenuItem.PerformClick()
        Assert.Equal(Col(5, 0).ToArgb(), Px(p, 0, 3).ToArgb())
        p.RotateMirrorToolStripMenuItem.PerformClick()
        Assert.Equal(Col(5, 0).ToArgb(), Px(p, 5, 3).ToArgb())
        p.RotateUpsideDownToolStripMenuItem.PerformClick()
        Assert.Equal(Col(5, 0).ToArgb(), Px(p, 5, 0).ToArgb())
        Assert.EndsWith("r90r-90r180rhrv", p.picname)
    End Sub

    <Fact>
    Public Sub CopyPaste_OverlaysStackAndReorder()
        Dim p As frmPicShow = Open(40, 30)
        p.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()
        Assert.Equal(3, p.pb2Zordernum)
        ' pb2Zorder2pb2id maps an order position to an overlay id, and a higher position is nearer
        ' the front. After two pastes the positions are 1 and 2 and pb2Zordernum is 3.
        Dim first As Integer = p.pb2Zorder2pb2id(1), second As Integer = p.pb2Zorder2pb2id(2)
        Assert.True(p.pb2(first).Visible AndAlso p.pb2(second).Visible)
        Assert.Equal(New Size(40, 30), p.pb2(second).Image.Size)
        ' Bring the lower one to the front, then send it back again.
        p.pb2id_curMDown = first
        p.bring2FrontToolStripMenuItem.PerformClick()
        Assert.Equal(first, p.pb2Zorder2pb2id(2)) : Assert.Equal(second, p.pb2Zorder2pb2id(1))
        p.send2BackToolStripMenuItem.PerformClick()
        Assert.Equal(first, p.pb2Zorder2pb2id(1))
        ' Delete keeps the order compact.
        TestUi.Answering("OK_Button", Sub() p.DeletePb2ToolStripMenuItem.PerformClick())
        ' After the deletion, which asks one OK, the remaining overlay drops to position 1 and the
        ' count to 2.
        Assert.Equal(2, p.pb2Zordernum) : Assert.Equal(second, p.pb2Zorder2pb2id(1))
        ' To its own window.
        p.pb2id_curMDown = second
        p.ToOneWinToolStripMenuItem.PerformClick()
        ' The overlay's own window takes the next picture number and the overlay's 40 x 30 size.
        Assert.Equal(New Size(40, 30), PicshowNew(picnum2picmemid_check(p.picnum + 1)).pb1.Image.Size)
    End Sub

    <Fact>
    Public Sub CopyPaste_AfterTheCopiedOverlayIsDeletedPastesNothing()
        Dim p As frmPicShow = Open(40, 30)
        Dim q As frmPicShow = Open(10, 10, "q")
        q.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()
        p.pb2id_curMDown = p.pb2Zorder2pb2id(1)
        ' The copy now names the overlay, which is then deleted. Pasting must add nothing, so the
        ' count stays at 1 as with no overlay.
        p.ImCopyPb2ToolStripMenuItem.PerformClick()
        TestUi.Answering("OK_Button", Sub() p.DeletePb2ToolStripMenuItem.PerformClick())
        p.imPasteToolStripMenuItem.PerformClick()
        Assert.Equal(1, p.pb2Zordernum)
        p.pb1.Refresh()                                 ' still paints
        ' The paste point (8,4) still shows p's own pixel, so no deleted image was painted there.
        Assert.Equal(Col(8, 4).ToArgb(), CType(p.pb1.Image, Bitmap).GetPixel(8, 4).ToArgb())
    End Sub

    <Fact>
    Public Sub Close_RightAfterAnEditThrowsNothingOnTheNextTick()
        Dim p As frmPicShow = Open(40, 30)
        p.Zoom2ToolStripMenuItem.PerformClick()         ' asks the main window's timer to refresh it
        p.Close()
        ' The main window's timer tick is run at once on the default main form. The test passes if
        ' the refresh aimed at the closed window throws nothing.
        GetType(frmImrMain).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F.frmImrMain, New Object() {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub FixOverlay_WritesItIntoTheImageAndCtrlXUndoes()
        Dim p As frmPicShow = Open(40, 30)
        Dim q As frmPicShow = Open(10, 10, "q")
        q.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        ' The paste lands at image point (8,4). Writing it in must put q's corner Col(0,0) there
        ' in both cbuf and the bitmap, and Ctrl+X must restore the earlier pixel in both.
        p.imPasteToolStripMenuItem.PerformClick()       ' staggered to image point (8, 4)
        Dim before As Integer = Px(p, 8, 4).ToArgb()
        TestUi.Answering("OK_Button", Sub() p.FixPb2ToolStripMenuItem.PerformClick())
        Assert.Equal(Col(0, 0).ToArgb(), Px(p, 8, 4).ToArgb())
        Assert.Equal(Col(0, 0).ToArgb(), CType(p.pb1.Image, Bitmap).GetPixel(8, 4).ToArgb())
        Key(p, Keys.Control Or Keys.X)
        Assert.Equal(before, Px(p, 8, 4).ToArgb())
        Assert.Equal(before, CType(p.pb1.Image, Bitmap).GetPixel(8, 4).ToArgb())
    End Sub

    ''' <summary>What a picture box paints now, as the user sees it.</summary>
    Private Shared Function Shown(ByVal pb As PictureBox) As Bitmap
        Dim b As New Bitmap(pb.Width, pb.Height)
        ' DrawToBitmap renders the picture box's own painting, so a reduced zoom is checked as
        ' drawn rather than through the image buffer.
        pb.DrawToBitmap(b, New Rectangle(0, 0, pb.Width, pb.Height))
        Return b
    End Function

    <Fact>
    Public Sub FixOverlay_AtAReducedZoomTheViewShowsIt()
        Dim p As frmPicShow = Open(40, 30)
        Dim q As frmPicShow = Open(10, 10, "q")
        q.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        p.ZoomHalfToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()       ' at view point (8, 4): image point (17, 9)
        TestUi.Answering("OK_Button", Sub() p.FixPb2ToolStripMenuItem.PerformClick())
        ' At half zoom view (8,4) is image (17,9), so view (9,5) is image (19,11). That is the
        ' overlay's (2,2), which is why Col(2,2) is expected.
        Using b As Bitmap = Shown(p.pb1)                ' view point (9, 5) shows image point (19, 11)
            Assert.Equal(Col(2, 2).ToArgb(), b.GetPixel(9, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Overlay_PartlyLeftOfAReducedViewShowsItsOwnVisiblePart()
        Dim p As frmPicShow = Open(100, 80)
        Dim q As frmPicShow = Open(40, 40, "q")
        q.ImCopyPb1ImageToolStripMenuItem.PerformClick()
        p.ZoomQuaterToolStripMenuItem.PerformClick()
        p.imPasteToolStripMenuItem.PerformClick()       ' 10 view pixels wide, at view point (8, 4)
        ' At a quarter zoom the 40-wide overlay is 10 view pixels. Eleven presses of one view
        ' pixel each move it from view x 8 to -3, which hides 3 view pixels, or 12 image columns.
        For i As Integer = 1 To 11                      ' to view x -3: columns 12 to 39 stay in view
            Key(p, Keys.Left)
        Next
        Using b As Bitmap = Shown(p.pb2(p.pb2id_curMDown))
            ' One view pixel covers columns 12 to 15, so the first pixel shown has a red value
            ' between Col(12,0) and Col(15,0), 84 to 105.
            Assert.InRange(CInt(b.GetPixel(0, 0).R), CInt(Col(12, 0).R), CInt(Col(15, 0).R))
        End Using
    End Sub

    <Fact>
    Public Sub Picking_TheLastColumnAndRowOfAReducedViewTakesTheCornerPixel()
        ' The term is set to end 30 days from today, so the pixel tools are not limited by expired
        ' mode.
        lic_term_date = Today.ToOADate + 30 : cur_date = Today.ToOADate
        Dim p As frmPicShow = Open(31, 23)
        p.ZoomHalfToolStripMenuItem.PerformClick()
        ' At half zoom the odd 31 x 23 image ends in a view row and column that must map to the
        ' corner pixel (30,22).
        Dim x As Integer = p.pb1.Width - 1, y As Integer = p.pb1.Height - 1
        Dim c As Color = Col(30, 22)
        p.PixelGetSetToolStripMenuItem.PerformClick()
        F.frmPixelGetSet.rbPixelGet.Checked = True
        Click(p, x, y)
        With F.frmPixelGetSet
            Assert.Equal({CDec(c.R), CDec(c.G), CDec(c.B)}, {.nudRed1.Value, .nudGreen1.Value, .nudBlue1.Value})
            .Close()
        End With
        ' A disabled menu item ignores PerformClick, so it is enabled first.
        p.TransparentPb1ToolStripMenuItem.Enabled = True
        p.TransparentPb1ToolStripMenuItem.PerformClick()
        F.frmTranspCol.rbTargetCol.Checked = True
        Click(p, x, y)
        Assert.Equal("rgb=(" & c.R & "," & c.G & "," & c.B & ")", F.frmTranspCol.lblTargetColVal.Text)
        F.frmTranspCol.Close()
    End Sub

    <Fact>
    Public Sub DoubleClick_MakesTheImageTheMainInput()
        Dim p As frmPicShow = Open(20, 20)
        ' The value is emptied so that only the double click can set it.
        curImdisp.picmemid_in = -1
        Fire(p.pb1, "OnDoubleClick", EventArgs.Empty)
        Assert.Equal(p.picmemid, curImdisp.picmemid_in)
    End Sub

    Private Shared ReadOnly Property F As priviria.My.MyProject.MyForms
        Get
            ' This gives the default instances, the same forms the program itself opens and uses.
            Return priviria.My.MyProject.Forms
        End Get
    End Property

    Private Shared Sub Click(ByVal p As frmPicShow, ByVal x As Integer, ByVal y As Integer)
        ' Down and up at the same point make a click as pb1's handlers see it.
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Fire(p.pb1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    <Fact>
    Public Sub RotateArbitrary_TwoClicksGiveTheAngleExecuteTurnsAndRestoreReturns()
        Dim p As frmPicShow = Open(40, 20, "ra")
        Dim q As frmPicShow = Open(30, 30, "rq")
        p.RotateArbitraryToolStripMenuItem.PerformClick()
        Click(p, 0, 0)
        Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 15, 15, 0))   ' the line follows the mouse
        ' The clicks at (0,0) and then (15,15) set the first point and an angle of -45 degrees.
        Click(p, 15, 15)
        ' A click on another window must change neither the point nor the angle.
        Click(q, 7, 9)                                  ' another image's click is not a point
        Assert.Equal(0D, F.frmAffine.nudx1.Value)
        Assert.Equal(-45D, F.frmAffine.nudDegree.Value)
        F.frmAffine.btnExe.PerformClick()
        ' A 40 x 20 image turned 45 degrees needs (40+20) * cos 45, about 42.4, so it becomes 42 x
        ' 42.
        Assert.Equal(42, p.Wimorg) : Assert.Equal(42, p.Himorg)
        Assert.EndsWith("rot-45", p.picname)
        ' Restoring must bring back the original size and its last pixel.
        F.frmAffine.btnInitImBack.PerformClick()
        Assert.Equal(New Size(40, 20), p.pb1.Image.Size)
        Assert.Equal(Col(39, 19).ToArgb(), Px(p, 39, 19).ToArgb())
        F.frmAffine.Close()
    End Sub

    <Fact>
    Public Sub PixelDrawing_CtrlZUndoesTheLastPixel()
        Dim p As frmPicShow = Open(20, 20)
        p.PixelGetSetToolStripMenuItem.PerformClick()  ' opens in Draw / Point with pen 1
        With F.frmPixelGetSet
            ' Opaque black, so the drawn pixel differs from Col(5,6).
            .nudRed1.Value = 0 : .nudGreen1.Value = 0 : .nudBlue1.Value = 0 : .nudAlpha1.Value = 255
        End With
        Click(p, 5, 6)
        Assert.Equal(Color.Black.ToArgb(), Px(p, 5, 6).ToArgb())
        ' Ctrl+Z must restore the last pixel in both the buffer and the shown bitmap.
        Key(p, Keys.Control Or Keys.Z)
        Assert.Equal(Col(5, 6).ToArgb(), Px(p, 5, 6).ToArgb())
        Assert.Equal(Col(5, 6).ToArgb(), CType(p.pb1.Image, Bitmap).GetPixel(5, 6).ToArgb())
        F.frmPixelGetSet.Close()
    End Sub

    <Fact>
    Public Sub PixelReadout_MainWindowShowsPositionAndColourUnderTheMouse()
        Dim p As frmPicShow = Open(30, 20)
        p.Zoom2ToolStripMenuItem.PerformClick()
        ' At x2, panel point (7,9) is image point (7\2, 9\2) = (3,4). The readout starts with
        ' alpha 255.
        Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 7, 9, 0))
        Assert.Matches("^\(\s*3,\s*4\)->\(255,", F.frmImrMain.lblpixcoordcol.Text)
        Assert.Equal(Col(3, 4).ToArgb(), F.frmImrMain.lblpixcolcol.BackColor.ToArgb())
    End Sub

    <Fact>
    Public Sub PixelReadout_AfterAZoomNamesThePixelDrawnUnderTheMouse()
        Dim p As frmPicShow = Open(300, 200)
        Fire(p.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 101, 67, 0))
        p.Zoom4ToolStripMenuItem.PerformClick()
        ' At x4, panel columns 0 to 3 all fall in the first drawn image column, and the readout
        ' must name that column each time.
        For x As Integer = 0 To 3                       ' pb1_Paint draws from column -pb1Left \ 4
            Fire(p.pb1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, 0, 0))
            Assert.Matches("^\(\s*" & (-p.pb1Left \ 4) & ",\s*" & (-p.pb1Top \ 4) & "\)", F.frmImrMain.lblpixcoordcol.Text)
        Next
    End Sub

    <Fact>
    Public Sub SameDisplayArea_FollowsAWindowThatHasItsOwnZoomAndCentre()
        Dim a As frmPicShow = Open(300, 200, "a")
        Dim b As frmPicShow = Open(300, 200, "b")
        ' Window b is first given its own zoom 2 about (10,10). Window a's display area must then
        ' fully replace it.
        Fire(b.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        b.Zoom2ToolStripMenuItem.PerformClick()
        Fire(a.pb1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
        a.Zoom4ToolStripMenuItem.PerformClick()
        a.DispPosToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Assert.Equal(4, b.pb1disp_zoom)
        Assert.Equal(a.pb1Left, b.pb1Left) : Assert.Equal(a.pb1Top, b.pb1Top)
    End Sub

    <Fact>
    Public Sub Open_APalettedPngShowsItsColours()
        Dim fn As String = IO.Path.Combine(dir, "pal.png")
        ' Every pixel of the new indexed bitmap is expected at index 0, so each one shows palette
        ' entry 0. The last pixel matching proves that the palette is turned into colours.
        Using b As New Bitmap(4, 3, Imaging.PixelFormat.Format8bppIndexed)
            Dim pal As Imaging.ColorPalette = b.Palette
            pal.Entries(0) = Color.FromArgb(255, 10, 200, 30)
            b.Palette = pal
            b.Save(fn, Imaging.ImageFormat.Png)
        End Using
        Dim id As Integer = picshowNewandRGB(fn, 4, 3, 5)
        Assert.True(id >= 0)
        Assert.Equal(Color.FromArgb(255, 10, 200, 30).ToArgb(), Px(PicshowNew(id), 3, 2).ToArgb())
    End Sub

End Class
