Imports System.Reflection
Imports Xunit
Imports priviria

''' <summary>
''' frmTranspCol and frmPixelGetSet on a 20 x 10 image window, opened from its menu and driven
''' through the picture's mouse events and the dialogs' own controls. The image is white with two
''' red blocks, A at (2..5, 2..5) and B at (12..15, 2..5).
''' </summary>
Public Class DialogsTests
    Inherits UiTest
    Implements IDisposable

    ''' <summary>
    ''' The one 20 x 10 window every test draws on; New builds it and Dispose releases it through
    ''' the PicshowNew table.
    ''' </summary>
    Private ReadOnly pv As frmPicShow
    ''' <summary>
    ''' Colours are kept as ARGB integers so they compare directly with px. Green equals the default
    ''' target colour that openTranspCol passes, (0, 200, 0) at alpha 255.
    ''' </summary>
    Private Shared ReadOnly White As Integer = Color.White.ToArgb()
    Private Shared ReadOnly Red As Integer = Color.Red.ToArgb()
    Private Shared ReadOnly Green As Integer = Color.FromArgb(0, 200, 0).ToArgb()

    ''' <summary>
    ''' TC and PG return the program's default form instances, so every test drives the same dialog
    ''' objects. Dispose closes a dialog only while its picmemid global is 0 or more.
    ''' </summary>
    Private Shared ReadOnly Property TC As frmTranspCol
        Get
            Return priviria.My.MyProject.Forms.frmTranspCol
        End Get
    End Property
    Private Shared ReadOnly Property PG As frmPixelGetSet
        Get
            Return priviria.My.MyProject.Forms.frmPixelGetSet
        End Get
    End Property

    ''' <summary>
    ''' Every window slot in the global tables is reset before the image is built, so each test
    ''' starts from the same table state. The two picmemid globals at -1 mean neither dialog is
    ''' open, which the opening asserts and Dispose rely on.
    ''' </summary>
    Public Sub New()
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1 : PicshowNewLoaded(i) = -2
        Next
        frmTranspCol_picmemid = -1 : frmPixelGetSet_picmemid = -1
        pv = newImage(Color.White)
        Using g As Graphics = Graphics.FromImage(pv.pb1.Image)
            ' FillRectangle(2, 2, 4, 4) covers pixels 2..5 on both axes, which gives block A. The
            ' next call gives block B at 12..15.
            g.FillRectangle(Brushes.Red, 2, 2, 4, 4)
            g.FillRectangle(Brushes.Red, 12, 2, 4, 4)
        End Using
        ' The bitmap was drawn directly, so cbuf is copied again here. Tests that read cbuf expect
        ' it to match the picture.
        syncCbuf(pv)
    End Sub

    ''' <summary>
    ''' The dialogs are closed before the windows they edit are disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If frmTranspCol_picmemid >= 0 Then TC.Close()
        If frmPixelGetSet_picmemid >= 0 Then PG.Close()
        For i As Integer = 0 To PICSHOWMAX
            If PicshowNew(i) IsNot Nothing Then PicshowNew(i).Dispose() : PicshowNew(i) = Nothing
        Next
    End Sub

    Private Shared Function newImage(ByVal c As Color) As frmPicShow
        ' picshowNewandRGB returns an index into PicshowNew for a new 20 x 10 window. Its size
        ' must match the fixed 20 x 10 that syncCbuf copies.
        Dim p As frmPicShow = PicshowNew(picshowNewandRGB("/tmp/dlg.png", 20, 10, 3))
        Using g As Graphics = Graphics.FromImage(p.pb1.Image)
            g.Clear(c)
        End Using
        syncCbuf(p)
        Return p
    End Function

    Private Shared Sub syncCbuf(ByVal p As frmPicShow)
        ' Copies the whole 20 x 10 image into the window's cbuf entry, along with its transparent
        ' colour. Only windows of that size fit this copy.
        im2argbbuf(p.pb1.Image, 0, 0, 20, 10, cbuf(p.picmemid), p.argbTranspPb1)
    End Sub

    ''' <summary>A left click on the picture at image point (x, y) (zoom 1, not panned).</summary>
    Private Shared Sub click(ByVal p As frmPicShow, ByVal x As Integer, ByVal y As Integer)
        ' The protected OnMouseDown and OnMouseUp are invoked by reflection, so the window's
        ' handlers run as for a real click without a message loop. Image coordinates equal control
        ' coordinates only at zoom 1 with no panning.
        For Each ev As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(ev, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p.pb1, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        Next
    End Sub

    Private Function px(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Reads the displayed bitmap, not cbuf. Tests check both to see that the dialogs keep them
        ' in step.
        Return CType(pv.pb1.Image, Bitmap).GetPixel(x, y).ToArgb()
    End Function

    ''' <summary>Opens frmTranspCol from the picture menu with a running term, as a test may set it.</summary>
    Private Sub openTranspCol(Optional ByVal r As Integer = 0, Optional ByVal g As Integer = 200, Optional ByVal b As Integer = 0, Optional ByVal a As Integer = 255)
        ' The term runs 30 days past the current OA date. TranspCol_OpensOnlyWhileTheTermRuns sets
        ' it one day in the past to see the refusal.
        cur_date = Now.ToOADate() : lic_term_date = cur_date + 30
        ' PerformClick raises no Click on a disabled item, so the item is enabled first.
        pv.TransparentPb1ToolStripMenuItem.Enabled = True
        pv.TransparentPb1ToolStripMenuItem.PerformClick()
        Assert.Equal(pv.picmemid, frmTranspCol_picmemid)
        ' settargetcol takes alpha first (a, r, g, b), while this helper takes r, g, b, a. The
        ' defaults give Green.
        TC.settargetcol(a, r, g, b)
    End Sub

    Private Sub openPixelDrawing()
        pv.PixelGetSetToolStripMenuItem.PerformClick()
        Assert.Equal(pv.picmemid, frmPixelGetSet_picmemid)
    End Sub

    ''' <summary>Runs action, closing each plain message box (MsgBox) it shows.</summary>
    Private Shared Sub closingMsgBoxes(ByVal action As Action)
        Dim t As New Timer With {.Interval = 30}
        ' The Windows Forms timer ticks on the UI thread while the modal box pumps messages. Each
        ' tick closes the first visible form whose type name contains MessageBox.
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Visible AndAlso f.GetType().Name.Contains("MessageBox") Then f.Close() : Exit For
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            ' Disposing the timer in Finally stops it from closing forms in later tests, even when
            ' action throws.
            t.Dispose()
        End Try
    End Sub

    ' ---------------- opening rules ----------------

    <Fact>
    Public Sub TranspCol_OpensOnlyWhileTheTermRuns()
        ' Sets the term to have ended one day before the current date.
        cur_date = Now.ToOADate() : lic_term_date = cur_date - 1
        pv.TransparentPb1ToolStripMenuItem.Enabled = True
        Dim shown = Answering("OK_Button", Sub() pv.TransparentPb1ToolStripMenuItem.PerformClick())
        Assert.Contains(shown, Function(m) m.Contains("license term has ended"))
        ' Still -1 because the refused click never opened the dialog.
        Assert.Equal(-1, frmTranspCol_picmemid)
        openTranspCol()
        ' The title uses picnum + 1 in two digits; for example, picnum 0 gives "IM01: Color
        ' Replacement".
        Assert.Equal("IM" & Format(pv.picnum + 1, "00") & ": Color Replacement", TC.Text)
    End Sub

    <Fact>
    Public Sub OnlyOneEditingDialogIsOpenInTheWholeProgram()
        ' A second window asks for the other dialog while one is already open for pv.
        Dim other As frmPicShow = newImage(Color.Black)
        openTranspCol()
        ' While frmTranspCol is open, the Pixel Drawing item in the other window shows a message
        ' and opens nothing.
        closingMsgBoxes(Sub() other.PixelGetSetToolStripMenuItem.PerformClick())
        Assert.Equal(-1, frmPixelGetSet_picmemid)
        TC.Close()
        Assert.Equal(-1, frmTranspCol_picmemid)
        openPixelDrawing()
        other.TransparentPb1ToolStripMenuItem.Enabled = True
        ' Seeding alpha 7 shows whether the handler ran. Reading 255 afterwards proves the click
        ' reached it, while frmTranspCol_picmemid at -1 proves the dialog stayed shut.
        other.argbTranspPb2(0).a = 7                   ' the handler copies argbTranspPb1 here first
        closingMsgBoxes(Sub() other.TransparentPb1ToolStripMenuItem.PerformClick())
        Assert.Equal(255, other.argbTranspPb2(0).a)
        Assert.Equal(-1, frmTranspCol_picmemid)
    End Sub

    ' ---------------- frmTranspCol ----------------

    <Fact>
    Public Sub TranspCol_PicksTargetColourFromAnotherWindow()
        Dim other As frmPicShow = newImage(Color.FromArgb(200, 50, 150))
        openTranspCol()
        ' rbTargetCol turns the next click into a colour pick, even in another window.
        TC.rbTargetCol.Checked = True
        click(other, 1, 1)
        Assert.Equal("rgb=(200,50,150)", TC.lblTargetColVal.Text)
        Assert.True(TC.rbFillatClick.Checked)          ' back to the mode used before
        ' Fill at Click now uses the picked colour on block A. Pixel (4, 4) lies inside the block.
        click(pv, 3, 3)
        Assert.Equal(Color.FromArgb(200, 50, 150).ToArgb(), px(4, 4))
    End Sub

    <Fact>
    Public Sub TranspCol_ReplaceSimilarColoursChangesEveryMatchInTheRegion()
        openTranspCol()
        ' Col2col replaces every similar colour in the region, connected or not. Block B changes
        ' although it does not touch A, and the white (0, 0) stays.
        TC.rbCol2col.Checked = True
        click(pv, 3, 3)
        Assert.Equal(Green, px(2, 2)) : Assert.Equal(Green, px(15, 5)) : Assert.Equal(White, px(0, 0))
    End Sub

    <Fact>
    Public Sub TranspCol_FillAtClickThenFillWithOriginalColours()
        openTranspCol()
        click(pv, 3, 3)                                ' Fill at Click is the opening mode
        ' Block B keeps its red because Fill at Click only fills the area connected to the click.
        Assert.Equal(Green, px(5, 5)) : Assert.Equal(Red, px(12, 2))
        TC.rbFillOriginalCol.Checked = True
        ' Fill with Original Colours restores the clicked area's first colours, so A is red again.
        click(pv, 4, 4)
        Assert.Equal(Red, px(5, 5))
    End Sub

    <Fact>
    Public Sub TranspCol_TwoClickRegionIsClampedAndLimitsTheFill()
        openTranspCol()
        TC.rbClickTwice.Checked = True
        Assert.True(TC.rbRect.Checked)
        ' The corners can come in either order. (13, 4) and (8, 1) give x 8, y 1, width 13 - 8 + 1
        ' = 6 and height 4 - 1 + 1 = 4.
        click(pv, 13, 4) : click(pv, 8, 1)
        Assert.Equal({8, 1, 6, 4}, {xRect2, yRect2, wRect2, hRect2})
        Assert.True(TC.rbFillatClick.Checked)
        click(pv, 3, 3)                                ' outside the region: nothing
        Assert.Equal(Red, px(3, 3))
        ' The fill is limited to x 8..13 and y 1..4. So (15, 4) lies outside on x and (13, 5)
        ' outside on y, and both stay red.
        click(pv, 13, 3)
        Assert.Equal(Green, px(13, 4)) : Assert.Equal(Red, px(15, 4)) : Assert.Equal(Red, px(13, 5))
        ' Typed values are clamped. With x at 15, a width of 100 becomes 20 - 15 = 5, and a height
        ' of 0 becomes 1.
        TC.tbxRect2.Text = "15" : TC.tbwRect2.Text = "100" : TC.tbhRect2.Text = "0"
        Assert.Equal({15, 5, 1}, {xRect2, wRect2, hRect2})
    End Sub

    <Fact>
    Public Sub TranspCol_TwoClickFilledRectangleAndLine()
        openTranspCol()
        TC.rbFill.Checked = True
        ' Two clicks fill the rectangle x 0..3, y 7..9 in the target colour. cbuf index 9 * 20 + 3
        ' = 183 shows the buffer was updated too.
        click(pv, 0, 9) : click(pv, 3, 7)
        Assert.Equal(Green, px(0, 7)) : Assert.Equal(Green, px(3, 9)) : Assert.Equal(White, px(4, 9))
        Assert.Equal(200, cbuf(pv.picmemid).g(9 * 20 + 3))
        TC.rbLine.Checked = True
        ' The line covers the whole top row, and row 1 below it stays white.
        click(pv, 0, 0) : click(pv, 19, 0)
        Assert.Equal(Green, px(0, 0)) : Assert.Equal(Green, px(19, 0)) : Assert.Equal(White, px(10, 1))
    End Sub

    <Fact>
    Public Sub TranspCol_SetPixelsUndoThemAndResetToOriginal()
        openTranspCol()
        TC.rbSetPixelwTargetCol.Checked = True
        ' Each click sets one pixel to the target colour. (3, 3) is red in block A, and cbuf index
        ' 2 is pixel (2, 0).
        click(pv, 0, 0) : click(pv, 2, 0) : click(pv, 3, 3)
        Assert.Equal(Green, px(2, 0)) : Assert.Equal(200, cbuf(pv.picmemid).g(2))
        ' Undoes only the last pixel set: (3, 3) turns red again while (2, 0) stays green.
        TC.btnBack2OrgCol.PerformClick()
        Assert.Equal(Red, px(3, 3)) : Assert.Equal(Green, px(2, 0))
        TC.rbResetPixel.Checked = True
        ' Reset Pixel restores just the clicked pixel to its original colour, leaving (0, 0)
        ' green.
        click(pv, 2, 0)
        Assert.Equal(White, px(2, 0)) : Assert.Equal(Green, px(0, 0))
    End Sub

    <Fact>
    Public Sub TranspCol_PixelUndoRingHolds101Steps()
        openTranspCol()
        TC.rbSetPixelwTargetCol.Checked = True
        ' The 102 clicks at (i mod 20, 4 + i \ 20) fill rows 4..8 and then (0, 9) and (1, 9). With
        ' 102 undos against a 101-step ring, only the first click at (0, 4) stays green.
        For i As Integer = 0 To 101
            click(pv, i Mod 20, 4 + i \ 20)
        Next
        For i As Integer = 0 To 101
            TC.btnBack2OrgCol.PerformClick()
        Next
        Assert.Equal(Green, px(0, 4)) : Assert.Equal(White, px(1, 4)) : Assert.Equal(Red, px(2, 4)) : Assert.Equal(White, px(1, 9))
    End Sub

    <Fact>
    Public Sub TranspCol_SwellShrinkAndInverseOfTheTargetArea()
        ' The target is red, so the target area is the two blocks. Swell grows them by one pixel:
        ' (1, 3) turns red and (0, 3) stays white.
        openTranspCol(255, 0, 0)
        TC.btnSwell.PerformClick()
        Assert.Equal(Red, px(1, 3)) : Assert.Equal(White, px(0, 3))
        TC.btnInverse.PerformClick()
        Assert.Equal(White, px(1, 3)) : Assert.Equal(Red, px(0, 0)) : Assert.Equal(Red, px(3, 3))
        ' Undoing Inverse leaves the swollen blocks at 1..6. Shrink then removes one pixel, so
        ' block A is back at 2..5.
        TC.btnC2CBack.PerformClick()
        TC.btnShrink.PerformClick()
        Assert.Equal(White, px(1, 3)) : Assert.Equal(Red, px(2, 3)) : Assert.Equal(White, px(0, 0))
    End Sub

    <Fact>
    Public Sub TranspCol_RegionUndoRingHoldsThreeStepsAndFirstImageReturns()
        openTranspCol()
        TC.rbCol2col.Checked = True
        click(pv, 3, 3)                                ' 1: both blocks green
        For Each x As Integer In {0, 1, 2}             ' 2..4: three more fills
            ' Each pass sets a slightly different blue target, so every fill is a distinct undo
            ' step.
            TC.settargetcol(255, x, 0, 255)
            click(pv, 3, 3)
        Next
        ' Four undos against a ring of three steps, so the fourth finds nothing left.
        For i As Integer = 1 To 4
            TC.btnC2CBack.PerformClick()
        Next
        Assert.Equal(Green, px(3, 3))                  ' the first step is past the ring
        ' Returns both the bitmap and cbuf to the image as first loaded. Red has green 0 at index
        ' 3 * 20 + 3.
        TC.btnInitImBack.PerformClick()
        Assert.Equal(Red, px(3, 3)) : Assert.Equal(0, cbuf(pv.picmemid).g(3 * 20 + 3))
        TC.btnC2CBack.PerformClick()                   ' undoes the return itself
        Assert.Equal(Green, px(3, 3))
    End Sub

    <Fact>
    Public Sub TranspCol_TransparentTargetBecomesTheTransparentColour()
        ' A target with alpha 0 fills A transparent and also sets the window's transparent colour
        ' in both argbTranspPb1 and argbTranspPb2(0). Index 63 is pixel (3, 3).
        openTranspCol(0, 200, 0, 0)
        click(pv, 3, 3)
        Assert.Equal(0, CType(pv.pb1.Image, Bitmap).GetPixel(3, 3).A)
        Assert.Equal(0, pv.argbTranspPb1.a)
        Assert.Equal(0, pv.argbTranspPb2(0).a)
        Assert.Equal(0, cbuf(pv.picmemid).a(3 * 20 + 3))
    End Sub

    ' ---------------- frmPixelGetSet ----------------

    <Fact>
    Public Sub PixelDrawing_PointsWithRgbaAndAlphaOnlyPensAndPointUndoRing()
        openPixelDrawing()
        ' Pen 1 is opaque (10, 20, 30).
        PG.nudRed1.Value = 10 : PG.nudGreen1.Value = 20 : PG.nudBlue1.Value = 30 : PG.nudAlpha1.Value = 255
        For i As Integer = 0 To 101                    ' 102 points, one more than the ring
            click(pv, i Mod 20, 4 + i \ 20)
        Next
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), px(0, 4))
        PG.nudAlpha7.Value = 0                         ' selects pen 7, alpha only
        click(pv, 3, 3)
        ' Index 63 is pixel (3, 3). The alpha-only pen sets alpha 0 and keeps the red RGB.
        Assert.Equal({0, 255, 0, 0}, {cbuf(pv.picmemid).a(63), cbuf(pv.picmemid).r(63), cbuf(pv.picmemid).g(63), cbuf(pv.picmemid).b(63)})
        Assert.Equal(0, CType(pv.pb1.Image, Bitmap).GetPixel(3, 3).A)
        curImdisp.picmemid_act = -1                    ' no picture window activated (none is, without a window manager)
        ' There are 103 steps in all, 102 points plus one alpha-only point. With a 101-step ring,
        ' the first two points, (0, 4) and (1, 4), stay drawn.
        For i As Integer = 0 To 102
            PG.btnBack.PerformClick()
        Next
        Assert.Equal(Red, px(3, 3)) : Assert.Equal(Red, px(2, 4)) : Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), px(1, 4))
    End Sub

    <Fact>
    Public Sub PixelDrawing_GetsAPixelFromAnotherWindowIntoThePen()
        Dim other As frmPicShow = newImage(Color.FromArgb(200, 50, 150))
        openPixelDrawing()
        ' Pixel Get copies the clicked pixel into the pen in use (here pen 1), then switches back
        ' to Pixel Set.
        PG.rbPixelGet.Checked = True
        click(other, 1, 1)
        Assert.Equal({200D, 50D, 150D, 255D}, {PG.nudRed1.Value, PG.nudGreen1.Value, PG.nudBlue1.Value, PG.nudAlpha1.Value})
        Assert.True(PG.rbPixelSet.Checked)
        ' Setting nudAlpha8 selects pen 8, which is alpha-only, as nudAlpha7 does for pen 7.
        PG.nudAlpha8.Value = 7 : PG.rbPixelGet.Checked = True
        click(other, 1, 1)                             ' an alpha-only pen takes the alpha alone
        Assert.Equal(255D, PG.nudAlpha8.Value)
    End Sub

    <Fact>
    Public Sub PixelDrawing_LineRectangleAndGradient()
        openPixelDrawing()
        PG.nudRed1.Value = 0 : PG.nudGreen1.Value = 0 : PG.nudBlue1.Value = 0 : PG.nudAlpha1.Value = 255
        PG.nudRed2.Value = 200 : PG.nudGreen2.Value = 200 : PG.nudBlue2.Value = 200 : PG.nudAlpha2.Value = 255
        ' Pen 1 is black, and the line runs along the bottom row y = 9.
        PG.rbColor1.Checked = True
        PG.rbLine.Checked = True
        click(pv, 0, 9) : click(pv, 19, 9)
        Assert.Equal(Color.Black.ToArgb(), px(10, 9)) : Assert.Equal(White, px(10, 8))
        PG.rbArea.Checked = True
        ' The corners (9, 6) and (7, 0) fill x 7..9, y 0..6, so (10, 6) stays white.
        click(pv, 9, 6) : click(pv, 7, 0)
        Assert.Equal(Color.Black.ToArgb(), px(7, 0)) : Assert.Equal(Color.Black.ToArgb(), px(9, 6)) : Assert.Equal(White, px(10, 6))
        PG.rbGradation.Checked = True                  ' from pen 1 to the second pen, 2
        ' The first two clicks set the line y = 0, and the third click sets the band's far edge at
        ' y = 8. Row 4 is midway, so index 4 * 20 + 15 = 95 is near 100.
        click(pv, 0, 0) : click(pv, 19, 0) : click(pv, 0, 8)
        Assert.Equal(Color.Black.ToArgb(), px(15, 0))
        Assert.Equal(Color.FromArgb(200, 200, 200).ToArgb(), px(15, 8))
        Assert.InRange(CInt(cbuf(pv.picmemid).r(4 * 20 + 15)), 90, 110)
        Assert.Equal(Color.Black.ToArgb(), px(15, 9))  ' the line below the band stays
    End Sub

    <Fact>
    Public Sub PixelDrawing_ShapeUndoRingHoldsThreeSteps()
        openPixelDrawing()
        PG.rbArea.Checked = True
        ' Each click pair fills one full row in the default pen.
        For y As Integer = 6 To 9                      ' four rows, one more than the ring
            click(pv, 0, y) : click(pv, 19, y)
        Next
        For i As Integer = 1 To 4
            PG.btnBackLineArea.PerformClick()
        Next
        ' Of four rows, the three-step ring undoes rows 9, 8 and 7, leaving row 6. cbuf at (10, 7)
        ' is white again.
        Assert.NotEqual(White, px(10, 6)) : Assert.Equal(White, px(10, 7)) : Assert.Equal(White, px(10, 9))
        Assert.Equal(255, cbuf(pv.picmemid).g(7 * 20 + 10))
    End Sub
End Class
