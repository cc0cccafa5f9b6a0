''' <summary>
''' Paints onto the picture selected by picmemid. It can set single pixels, draw straight lines,
''' fill rectangles, or lay a two-colour gradation, using one of eight pens: six RGB pens with alpha
''' and two alpha-only pens at indices 6 and 7. drawLineORArea takes a picture-box position, clamps
''' it into the image, and steps the shared imrModule.drawPLA_DOT state from Rect1UL to Rect1LR (and
''' to AnotherPoint for gradations) before calling drawArea, drawLine or gradateArea. Point writes
''' go through setpixelpb1, which updates both imrGraphicModule.cbuf and the bitmap and pushes the
''' old colour onto a 101-slot ring that pixelColBack_pb1 pops. Line, area and gradation strokes
''' first copy the affected region into a three-slot ring through cbufpb1roiBackup, and
''' btnBackLineArea_Click restores the newest slot. The radio buttons and nudCol2 keep drawType,
''' drawPLA_DOT and the pink marker on the second gradation pen in step with each other.
''' </summary>
Public Class frmPixelGetSet

    ''' <summary>
    ''' One saved region for line/area/gradation undo: per-channel arrays for the w×h block at
    ''' (x,y), and the transparency colour that im2argbbuf fills in for that block.
    ''' </summary>
    Structure CBUF1ROIDATA
        Dim buf As imrGraphicModule.ARGBBUF
        Dim x As Integer
        Dim y As Integer
        Dim w As Integer
        Dim h As Integer
        Dim argbTransp As imrGraphicModule.BGRACOL
    End Structure


    ''' <summary>
    ''' The current drawing mode. It changes only when the mode radio buttons change, while
    ''' imrModule.drawPLA_DOT tracks which click of a shape comes next.
    ''' </summary>
    Enum DTYPE
        Invalid
        Point
        Line
        Area
        Gradation
    End Enum
    ''' <summary>
    ''' Eight pens. NPENM2 (6) is how many of them have red/green/blue spinners, so the RGB arrays
    ''' hold indices 0..5, while the alpha, swatch and radio arrays hold 0..7. Pens 6 and 7 carry
    ''' only an alpha value.
    ''' </summary>
    Public Const NPEN As Integer = 8
    Public Const NPENM2 As Integer = NPEN - 2
    Public nudRed(NPENM2 - 1) As NumericUpDown
    Public nudGreen(NPENM2 - 1) As NumericUpDown
    Public nudBlue(NPENM2 - 1) As NumericUpDown
    Public nudAlpha(NPEN - 1) As NumericUpDown
    Dim lblCol(NPEN - 1) As Label
    Dim rbColor(NPEN - 1) As RadioButton
    ''' <summary>
    ''' Zero-based index of the selected pen, kept by rbColor1_CheckedChanged. A value of NPENM2 or
    ''' more means an alpha-only pen, and every drawing routine branches on that test.
    ''' </summary>
    Public iColor As Integer
    ''' <summary>
    ''' Copied from the global frmPixelGetSet_picmemid at load. All drawing and undo here address
    ''' the picture through this id.
    ''' </summary>
    Dim picmemid As Integer

    ''' <summary>
    ''' Image size read once at load. It sets the full-image region that gradation backs up and the
    ''' size re-read into cbuf after a gradation.
    ''' </summary>
    Public WidthIm As Integer
    Public HeightIm As Integer

    Dim drawType As DTYPE

    ''' <summary>
    ''' DrawBGRA1 holds the current pen's colour for every draw. DrawBGRA2 holds the second
    ''' gradation colour chosen by nudCol2.
    ''' </summary>
    Dim DrawBGRA1 As imrGraphicModule.BGRACOL
    Dim DrawBGRA2 As imrGraphicModule.BGRACOL
    ''' <summary>
    ''' The array is declared with upper bound 100, so the point-undo ring has 101 slots (0..100).
    ''' _last is the newest entry and _count is how many entries can still be undone, capped at 101.
    ''' </summary>
    Const SAVEPIXCOLMAX As Integer = 100
    Dim savepixcol_pb1(SAVEPIXCOLMAX) As imrModule.PIXCOL
    Dim savepixcol_pb1_last As Integer
    Dim savepixcol_pb1_count As Integer

    ''' <summary>
    ''' The region-undo ring has three slots (0..2). cbuf1roiEnd points at the newest saved region
    ''' and cbuf1roiCount, capped at 3, is how many can be restored.
    ''' </summary>
    Const cbuf1roiMAX As Integer = 2
    Dim cbuf1roi(cbuf1roiMAX) As CBUF1ROIDATA
    Dim cbuf1roiEnd As Integer
    Dim cbuf1roiCount As Integer

    ''' <summary>
    ''' Binds the form to the picture chosen by the caller and fills the control arrays. Every
    ''' handler that indexes those arrays depends on this; the ones that can fire earlier test
    ''' rbColor(0) Is Nothing and return.
    ''' </summary>
    Private Sub frmPixelGetSet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starting at the top index makes the first push in setpixelpb1 wrap to slot 0.
        savepixcol_pb1_last = SAVEPIXCOLMAX
        savepixcol_pb1_count = 0

        picmemid = frmPixelGetSet_picmemid

        Dim picnum As Integer
        ' The caption shows the 1-based, two-digit picture number, e.g. picnum 0 gives "IM01" or
        ' its Japanese equivalent, chosen by imrModule.cultureCur.
        picnum = imrModule.Picmemid2Picnum(picmemid)
        If imrModule.cultureCur = "ja-JP" Then
            Me.Text = "画像" & Format(picnum + 1, "00") & ": 画素描画（点・線・矩形）"
        Else
            Me.Text = "IM" & Format(picnum + 1, "00") & ": Pixel Drawing"
        End If

        WidthIm = imrModule.PicshowNew(picmemid).pb1.Image.Width
        HeightIm = imrModule.PicshowNew(picmemid).pb1.Image.Height

        Dim i As Integer
        lblCol(0) = lblCol1
        lblCol(1) = lblCol2
        lblCol(2) = lblCol3
        lblCol(3) = lblCol4
        lblCol(4) = lblCol5
        lblCol(5) = lblCol6
        lblCol(6) = lblCol7
        lblCol(7) = lblCol8

        rbColor(0) = rbColor1
        rbColor(1) = rbColor2
        rbColor(2) = rbColor3
        rbColor(3) = rbColor4
        rbColor(4) = rbColor5
        rbColor(5) = rbColor6
        rbColor(6) = rbColor7
        rbColor(7) = rbColor8

        nudRed(0) = nudRed1
        nudRed(1) = nudRed2
        nudRed(2) = nudRed3
        nudRed(3) = nudRed4
        nudRed(4) = nudRed5
        nudRed(5) = nudRed6

        nudGreen(0) = nudGreen1
        nudGreen(1) = nudGreen2
        nudGreen(2) = nudGreen3
        nudGreen(3) = nudGreen4
        nudGreen(4) = nudGreen5
        nudGreen(5) = nudGreen6

        nudBlue(0) = nudBlue1
        nudBlue(1) = nudBlue2
        nudBlue(2) = nudBlue3
        nudBlue(3) = nudBlue4
        nudBlue(4) = nudBlue5
        nudBlue(5) = nudBlue6

        nudAlpha(0) = nudAlpha1
        nudAlpha(1) = nudAlpha2
        nudAlpha(2) = nudAlpha3
        nudAlpha(3) = nudAlpha4
        nudAlpha(4) = nudAlpha5
        nudAlpha(5) = nudAlpha6
        nudAlpha(6) = nudAlpha7
        nudAlpha(7) = nudAlpha8

        ' RGB pens show their colour fully opaque. The two alpha-only pens below show their alpha
        ' as a grey level, e.g. alpha 128 paints the swatch (128,128,128).
        For i = 0 To NPENM2 - 1
            lblCol(i).BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed(i).Value), CInt(nudGreen(i).Value), CInt(nudBlue(i).Value))
        Next
        i = 6
        lblCol(i).BackColor = System.Drawing.Color.FromArgb(255, CInt(nudAlpha(i).Value), CInt(nudAlpha(i).Value), CInt(nudAlpha(i).Value))
        i = 7
        lblCol(i).BackColor = System.Drawing.Color.FromArgb(255, CInt(nudAlpha(i).Value), CInt(nudAlpha(i).Value), CInt(nudAlpha(i).Value))

        ' Starts every session in point mode with pen 0 selected, after clearing any pen radio
        ' state left by the designer.
        For i = 0 To NPEN - 1
            rbColor(i).Checked = False
        Next
        rbPoint.Checked = True
        rbPixelSet.Checked = True
        drawPLA_DOT = PLA_DOT.Point
        drawType = frmPixelGetSet.DTYPE.Point
        iColor = 0
        rbColor(iColor).Checked = True
    End Sub

    ''' <summary>
    ''' Resetting the global to -1 marks that no picture is bound. btnBack_Click tests this value
    ''' before undoing.
    ''' </summary>
    Private Sub frmPixelGetSet_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        frmPixelGetSet_picmemid = -1
    End Sub

    Private Sub btnSelCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelCol.Click
        ' The colour dialog applies only to RGB pens. For the two alpha-only pens the click is
        ' ignored.
        If iColor >= NPENM2 Then Exit Sub
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim c As System.Drawing.Color = ColorDialog1.Color
            ' Each assignment fires the matching nudRGBn_ValueChanged handler, which also repaints
            ' the swatch and selects the pen through setrbcol.
            nudRed(iColor).Value = c.R
            nudGreen(iColor).Value = c.G
            nudBlue(iColor).Value = c.B
            lblCol(iColor).BackColor = System.Drawing.Color.FromArgb(255, c.R, c.G, c.B)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all eight pen buttons. It returns on the event raised by the button being
    ''' unchecked, so iColor follows only the newly checked one, matched by control name.
    ''' </summary>
    Private Sub rbColor1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbColor1.CheckedChanged, rbColor2.CheckedChanged, rbColor3.CheckedChanged, rbColor4.CheckedChanged, rbColor5.CheckedChanged, rbColor6.CheckedChanged, rbColor7.CheckedChanged, rbColor8.CheckedChanged
        Dim rb As RadioButton
        rb = CType(sender, RadioButton)
        If Not rb.Checked Then Exit Sub
        Select Case rb.Name
            Case rbColor1.Name
                iColor = 0
            Case rbColor2.Name
                iColor = 1
            Case rbColor3.Name
                iColor = 2
            Case rbColor4.Name
                iColor = 3
            Case rbColor5.Name
                iColor = 4
            Case rbColor6.Name
                iColor = 5
            Case rbColor7.Name
                iColor = 6
            Case rbColor8.Name
                iColor = 7
            Case Else
                iColor = 0
        End Select
    End Sub

    ''' <summary>
    ''' Called with a 1-based pen number when that pen's spinner changes. It forces Pixel Set mode
    ''' and selects the pen. In gradation mode it leaves the selection alone when the pen is already
    ''' checked or is the second gradation colour, e.g. with nudCol2 = 3, editing pen 3 does not
    ''' move the first colour onto it.
    ''' </summary>
    Private Sub setrbcol(ByVal icol As Integer)
        rbPixelSet.Checked = True
        If rbColor(0) Is Nothing Then Exit Sub

        If drawType = frmPixelGetSet.DTYPE.Gradation Then
            If rbColor(icol - 1).Checked = True Or nudCol2.Value = icol Then
                Exit Sub
            Else
                rbColor(icol - 1).Checked = True
            End If
        Else
            rbColor(icol - 1).Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The swatch is always painted opaque, so an alpha change on pens 1-6 only reselects the pen
    ''' without altering the swatch.
    ''' </summary>
    Private Sub nudRGB1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed1.ValueChanged, nudGreen1.ValueChanged, nudBlue1.ValueChanged, nudAlpha1.ValueChanged

        lblCol1.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed1.Value), CInt(nudGreen1.Value), CInt(nudBlue1.Value))
        setrbcol(1)
    End Sub

    Private Sub nudRGB2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed2.ValueChanged, nudGreen2.ValueChanged, nudBlue2.ValueChanged, nudAlpha2.ValueChanged
        lblCol2.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed2.Value), CInt(nudGreen2.Value), CInt(nudBlue2.Value))
        setrbcol(2)
    End Sub


    Private Sub nudRGB3_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed3.ValueChanged, nudGreen3.ValueChanged, nudBlue3.ValueChanged, nudAlpha3.ValueChanged
        lblCol3.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed3.Value), CInt(nudGreen3.Value), CInt(nudBlue3.Value))
        setrbcol(3)
    End Sub

    Private Sub nudRGB4_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed4.ValueChanged, nudGreen4.ValueChanged, nudBlue4.ValueChanged, nudAlpha4.ValueChanged
        lblCol4.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed4.Value), CInt(nudGreen4.Value), CInt(nudBlue4.Value))
        setrbcol(4)
    End Sub

    Private Sub nudRGB5_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed5.ValueChanged, nudGreen5.ValueChanged, nudBlue5.ValueChanged, nudAlpha5.ValueChanged
        lblCol5.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed5.Value), CInt(nudGreen5.Value), CInt(nudBlue5.Value))
        setrbcol(5)
    End Sub

    Private Sub nudRGB6_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed6.ValueChanged, nudGreen6.ValueChanged, nudBlue6.ValueChanged, nudAlpha6.ValueChanged
        lblCol6.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudRed6.Value), CInt(nudGreen6.Value), CInt(nudBlue6.Value))
        setrbcol(6)
    End Sub

    ''' <summary>
    ''' Pens 7 and 8 have only an alpha spinner. Their swatch shows that value as grey, and editing
    ''' it selects the pen.
    ''' </summary>
    Private Sub nudRGB7_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudAlpha7.ValueChanged
        lblCol7.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudAlpha7.Value), CInt(nudAlpha7.Value), CInt(nudAlpha7.Value))
        setrbcol(7)
    End Sub


    Private Sub nudAlpha8_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudAlpha8.ValueChanged
        lblCol8.BackColor = System.Drawing.Color.FromArgb(255, CInt(nudAlpha8.Value), CInt(nudAlpha8.Value), CInt(nudAlpha8.Value))
        setrbcol(8)
    End Sub

    ''' <summary>
    ''' Pixel undo runs while the dialog is bound to a picture. The picture is redrawn in either case.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Tested the activated window (curImdisp.picmemid_act), which stays -1 until a picture is activated, so Undo Point did nothing.
        If frmPixelGetSet_picmemid >= 0 Then
            ' Undoes exactly one pixel per click, the newest entry in setpixelpb1's ring.
            pixelColBack_pb1()
        End If
        With imrModule.PicshowNew(frmPixelGetSet_picmemid)
            .pb1DrawLeftClickDownON = True
            .pb1.Refresh()
        End With
    End Sub


    ''' <summary>
    ''' Handles one click at picture-box position (xpb1, ypb1). It converts the position to image
    ''' coordinates, advances the shape state machine in imrModule.drawPLA_DOT, and draws once a
    ''' shape's last point arrives. Lines and areas need two clicks and gradations three, and shared
    ''' corner values live in imrModule between clicks.
    ''' </summary>
    Sub drawLineORArea(ByVal xpb1 As Integer, ByVal ypb1 As Integer)
        Dim xim As Integer, yim As Integer
        ' The zoom helpers map screen pixels to image pixels. Clamping then keeps clicks outside
        ' the image on its border, e.g. an x of Wimorg or more becomes Wimorg-1 and a negative y
        ' becomes 0.
        xim = imrModule.PicshowNew(picmemid).ximfromzoom(xpb1)
        yim = imrModule.PicshowNew(picmemid).yimfromzoom(ypb1)
        If xim < 0 Then
            xim = 0
        ElseIf xim >= imrModule.PicshowNew(picmemid).Wimorg Then
            xim = imrModule.PicshowNew(picmemid).Wimorg - 1
        End If
        If yim < 0 Then
            yim = 0
        ElseIf yim >= imrModule.PicshowNew(picmemid).Himorg Then
            yim = imrModule.PicshowNew(picmemid).Himorg - 1
        End If
        Select Case drawPLA_DOT
            ' First click: the anchor becomes both corners and a 1×1 rectangle, and the next click
            ' will be handled as Rect1LR.
            Case PLA_DOT.Rect1UL
                imrModule.xRect1 = xim
                imrModule.yRect1 = yim
                imrModule.wRect1 = 1
                imrModule.hRect1 = 1
                imrModule.xRect1First = xim
                imrModule.yRect1First = yim
                imrModule.xRect1Second = xim
                imrModule.yRect1Second = yim
                imrModule.drawPLA_DOT = PLA_DOT.Rect1LR

            Case PLA_DOT.Rect1LR
                ' Normalises the rectangle whichever way the user dragged. For example, First
                ' (10,5) and second click (4,8) give xRect1=4, wRect1=7, yRect1=5, hRect1=4. The
                ' First and Second points keep click order for line drawing.
                If imrModule.xRect1First > xim Then
                    imrModule.wRect1 = imrModule.xRect1First - xim + 1
                    imrModule.xRect1 = xim
                Else
                    imrModule.wRect1 = xim - imrModule.xRect1First + 1
                    imrModule.xRect1 = imrModule.xRect1First
                End If
                If imrModule.yRect1First > yim Then
                    imrModule.hRect1 = imrModule.yRect1First - yim + 1
                    imrModule.yRect1 = yim
                Else
                    imrModule.hRect1 = yim - imrModule.yRect1First + 1
                    imrModule.yRect1 = imrModule.yRect1First
                End If
                imrModule.xRect1Second = xim
                imrModule.yRect1Second = yim
                ' A gradation uses the two clicks only as a direction, extending it to the image
                ' border. The third click (AnotherPoint) then completes it.
                If rbGradation.Checked Then
                    Dim dx As Integer = imrModule.xRect1Second - imrModule.xRect1First
                    Dim dy As Integer = imrModule.yRect1Second - imrModule.yRect1First
                    If dy = 0 Then
                        ' Two identical clicks give no direction, so the routine returns without
                        ' advancing the state and without refreshing. The next click is treated as
                        ' a new second point.
                        If dx = 0 Then
                            Exit Sub
                        Else
                            ' A horizontal drag spans the full width at the clicked rows, and a
                            ' vertical drag, below, spans the full height.
                            imrModule.xRect1First = 0
                            imrModule.xRect1Second = imrModule.PicshowNew(picmemid).Wimorg - 1
                        End If
                    Else
                        If dx = 0 Then
                            imrModule.yRect1First = 0
                            imrModule.yRect1Second = imrModule.PicshowNew(picmemid).Himorg - 1
                        Else
                            ' Positive slope (down-right). Left1 is the x where the line through
                            ' First meets y=0: x1 − y1·dx/dy. If that is negative, the line leaves
                            ' through the left edge and Left2 is its y at x=0. Example, 100×100
                            ' image, First (10,20), second (20,30): Left1 = (−200+100)/10 = −10,
                            ' so Left1 becomes 0 and Left2 = (−100+200)/10 = 10.
                            If dx * dy > 0 Then
                                '+
                                '右下へ単調に増加（または左上へ単調に減少）

                                'NET2.0では左に限りなく-で、右に限りなく+であれば、NET2.0では0が使われる
                                '面倒なので、負数に変換して処理。

                                Dim Left1, Right1 As Integer
                                Dim dxy As Integer
                                Dim Left2 As Integer = 0
                                Left1 = imrModule.fintdiv(-dx * imrModule.yRect1First + dy * imrModule.xRect1First, dy)
                                If Left1 < 0 Then
                                    'x=0の時点で上枠に到達
                                    Left1 = 0
                                    Left2 = imrModule.fintdiv(-dy * imrModule.xRect1First + dx * imrModule.yRect1First, dx)
                                End If
                                Right1 = imrModule.PicshowNew(picmemid).Wimorg - 1
                                ' dxy is the line's y at the right border x=Wimorg-1. If it passes
                                ' the bottom, the end point moves to y=Himorg-1 and x is solved
                                ' back. Continuing the example: dxy = (890+200)/10 = 109, clamped
                                ' to 99, so Right1 = (790+100)/10 = 89, and the axis becomes
                                ' (0,10)-(89,99).
                                dxy = imrModule.fintdiv(dy * (Right1 - imrModule.xRect1First) + dx * imrModule.yRect1First, dx)
                                If dxy >= imrModule.PicshowNew(picmemid).Himorg Then
                                    'y=0、x=0の順に第1辺の辺数値を満たした後、下枠到達
                                    dxy = imrModule.PicshowNew(picmemid).Himorg - 1
                                    Right1 = imrModule.fintdiv((dxy - imrModule.yRect1First) * dx + imrModule.xRect1First * dy, dy)
                                End If
                                imrModule.xRect1First = Left1
                                imrModule.yRect1First = Left2
                                imrModule.xRect1Second = Right1
                                imrModule.yRect1Second = dxy
                            Else
                                '-
                                '右上へ単調に減少（または左下へ単調に増加）

                                'NET2.0では左に限りなく-で、右に限りなく+であれば、NET2.0では0が使われる
                                '面倒なので、負数に変換して処理。

                                Dim Left1, Right1 As Integer
                                Dim dxy As Integer
                                Dim Right2 As Integer = 0
                                ' Negative slope. Left1 is the x where the line meets y=0. If it
                                ' is beyond the right border, Right2 becomes the y at x=Wimorg-1
                                ' instead. The far end starts at x=0 with dxy, its y there, and
                                ' moves to the bottom edge when dxy would fall below it. Example,
                                ' First (50,10), second (40,20): Left1 = (100+500)/10 = 60 and dxy
                                ' = (−500−100)/−10 = 60, giving (60,0)-(0,60).
                                Left1 = imrModule.fintdiv(-dx * imrModule.yRect1First + dy * imrModule.xRect1First, dy)
                                If Left1 >= imrModule.PicshowNew(picmemid).Wimorg Then
                                    'y=0、x=最大の順に第1辺の辺数値を満たした後、右枠到達
                                    Left1 = imrModule.PicshowNew(picmemid).Wimorg - 1
                                    Right2 = imrModule.fintdiv((Left1 - imrModule.xRect1First) * dy + imrModule.yRect1First * dx, dx)
                                End If
                                Right1 = 0
                                dxy = imrModule.fintdiv(-dy * imrModule.xRect1First + dx * imrModule.yRect1First, dx)
                                If dxy >= imrModule.PicshowNew(picmemid).Himorg Then
                                    'x=0、y=最大の順に第1辺の辺数値を満たした後、下枠到達
                                    dxy = imrModule.PicshowNew(picmemid).Himorg - 1
                                    Right1 = imrModule.fintdiv((dxy - imrModule.yRect1First) * dx + imrModule.xRect1First * dy, dy)
                                End If
                                imrModule.xRect1First = Left1
                                imrModule.yRect1First = Right2
                                imrModule.xRect1Second = Right1
                                imrModule.yRect1Second = dxy
                            End If
                        End If
                    End If
                    ' Both extended end points are now stored in the First/Second globals, and the
                    ' next click supplies the third point for gradateArea.
                    imrModule.drawPLA_DOT = PLA_DOT.AnotherPoint
                Else
                    ' Lines and areas save the normalised bounding rectangle before drawing, and
                    ' that rectangle contains any line between the two clicks, so
                    ' btnBackLineArea_Click can restore exactly the changed block.
                    cbufpb1roiBackup()
                    Dim scurtbk As System.Windows.Forms.Cursor
                    scurtbk = frmImrMain.Cursor
                    frmImrMain.Cursor = Cursors.WaitCursor
                    Dim scur As System.Windows.Forms.Cursor
                    scur = imrModule.PicshowNew(picmemid).Cursor
                    imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor
                    ' Both drawing routines take their corners from the First/Second globals. The
                    ' state then returns to Rect1UL, so the next click starts a new shape.
                    If rbArea.Checked Then
                        drawArea(imrModule.xRect1, imrModule.yRect1, imrModule.wRect1, imrModule.hRect1)
                    Else
                        drawLine(imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second)
                    End If
                    imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
                    frmImrMain.Cursor = scurtbk
                    imrModule.PicshowNew(picmemid).Cursor = scur
                End If
            ' Third gradation click. rbGradation is checked here, so cbufpb1roiBackup saves the
            ' whole image before gradateArea rewrites it.
            Case PLA_DOT.AnotherPoint
                Dim scurtbk As System.Windows.Forms.Cursor
                scurtbk = frmImrMain.Cursor
                frmImrMain.Cursor = Cursors.WaitCursor
                Dim scur As System.Windows.Forms.Cursor
                scur = imrModule.PicshowNew(picmemid).Cursor
                imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor
                imrModule.xRect1Third = xim
                imrModule.yRect1Third = yim
                cbufpb1roiBackup()
                gradateArea(imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second, imrModule.xRect1Third, imrModule.yRect1Third)
                imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
                frmImrMain.Cursor = scurtbk
                imrModule.PicshowNew(picmemid).Cursor = scur
        End Select
        ' Repaints after every handled click, including the first, so the partial state is
        ' visible.
        imrModule.refreshPb(picmemid, 0)
    End Sub


    ''' <summary>
    ''' Fills the rectangle between the First and Second corners. Alpha-only pens send just their
    ''' alpha to imrSetRectAlpha, while RGB pens send a full BGRA colour to imrSetRect.
    ''' </summary>
    Private Sub drawArea(ByVal x1 As Integer, ByVal y1 As Integer, ByVal w As Integer, ByVal h As Integer)
        Dim image1 As System.Drawing.Image = imrModule.PicshowNew(picmemid).pb1.Image
        Dim Alpha1 As Integer
        If iColor >= NPENM2 Then 'i.e. iColor=6,7
            Alpha1 = CInt(nudAlpha(iColor).Value)
            imrGraphicModule.imrSetRectAlpha(image1, Alpha1, imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second, picmemid, 0)
        Else
            DrawBGRA1.r = nudRed(iColor).Value
            DrawBGRA1.g = nudGreen(iColor).Value
            DrawBGRA1.b = nudBlue(iColor).Value
            DrawBGRA1.a = nudAlpha(iColor).Value
            imrGraphicModule.imrSetRect(image1, DrawBGRA1, imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second, picmemid, 0)
        End If
    End Sub

    ''' <summary>
    ''' Builds the two gradation end colours, the current pen and pen nudCol2 (1-based, hence the
    ''' −1), and passes them with the three points to imrGradateArea. For an alpha-only pen, RGB is
    ''' zeroed and its flag (b1 or b2) is True, so the DLL is told which ends carry only alpha.
    ''' </summary>
    Private Sub gradateArea(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer)
        Dim image1 As System.Drawing.Image = imrModule.PicshowNew(picmemid).pb1.Image
        Dim b1, b2 As Boolean
        Dim scurtbk As System.Windows.Forms.Cursor
        Dim scur As System.Windows.Forms.Cursor
        Dim icol2 As Integer
        DrawBGRA1.a = nudAlpha(iColor).Value
        If iColor < NPENM2 Then
            DrawBGRA1.r = nudRed(iColor).Value
            DrawBGRA1.g = nudGreen(iColor).Value
            DrawBGRA1.b = nudBlue(iColor).Value
            b1 = False
        Else
            DrawBGRA1.r = 0
            DrawBGRA1.g = 0
            DrawBGRA1.b = 0
            b1 = True
        End If
        icol2 = nudCol2.Value - 1
        DrawBGRA2.a = nudAlpha(icol2).Value
        If icol2 < NPENM2 Then
            DrawBGRA2.r = nudRed(icol2).Value
            DrawBGRA2.g = nudGreen(icol2).Value
            DrawBGRA2.b = nudBlue(icol2).Value
            b2 = False
        Else
            DrawBGRA2.r = 0
            DrawBGRA2.g = 0
            DrawBGRA2.b = 0
            b2 = True
        End If
        ' The caller has already switched to WaitCursor, so the cursors saved here are wait
        ' cursors. The caller's own restore brings back the originals afterwards.
        scurtbk = frmImrMain.Cursor
        scur = imrModule.PicshowNew(picmemid).Cursor
        frmImrMain.Cursor = Cursors.WaitCursor
        imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor
        Dim ret As Integer
        Dim imbmp As Bitmap = image1
        imrDLLcallModule.imrGradateArea(imbmp, b1, DrawBGRA1, b2, DrawBGRA2, x1, y1, x2, y2, x3, y3)
        image1 = imbmp
        ' Re-reads the whole gradated bitmap into cbuf(picmemid), so the channel buffer that
        ' setpixelpb1 and the undo routines index matches what is on screen.
        ret = imrGraphicModule.im2argbbuf(image1, 0, 0, WidthIm, HeightIm, imrGraphicModule.cbuf(picmemid), imrModule.PicshowNew(picmemid).argbTranspPb1)
        frmImrMain.Cursor = scurtbk
        imrModule.PicshowNew(picmemid).Cursor = scur

    End Sub


    ''' <summary>
    ''' Draws from First to Second in click order. Alpha-only pens use imrSetLineAlpha with the
    ''' alpha value, and RGB pens use imrSetLine with the full colour.
    ''' </summary>
    Private Sub drawLine(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Dim image1 As System.Drawing.Image = imrModule.PicshowNew(picmemid).pb1.Image
        Dim Alpha1 As Integer
        If iColor >= NPENM2 Then 'i.e. iColor=6,7
            Alpha1 = CInt(nudAlpha(iColor).Value)
            imrGraphicModule.imrSetLineAlpha(image1, Alpha1, imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second, picmemid)
        Else
            DrawBGRA1.r = nudRed(iColor).Value
            DrawBGRA1.g = nudGreen(iColor).Value
            DrawBGRA1.b = nudBlue(iColor).Value
            DrawBGRA1.a = nudAlpha(iColor).Value
            imrGraphicModule.imrSetLine(image1, DrawBGRA1, imrModule.xRect1First, imrModule.yRect1First, imrModule.xRect1Second, imrModule.yRect1Second, picmemid, 0)
        End If
    End Sub

    ''' <summary>
    ''' Draws a temporary rectangle outline on pb1 through CreateGraphics, so it vanishes at the
    ''' next repaint. The pen colour is dashed 4-2 and overlaid by its complement dashed 3-3, so one
    ''' of them shows on any background. Alpha-only pens use blue and its complement yellow.
    ''' </summary>
    Public Sub imrDrawRect1Pb1(ByVal x1 As Integer, ByVal y1 As Integer, ByVal w As Integer, ByVal h As Integer)
        Dim colfore As System.Drawing.Color
        Dim colback As System.Drawing.Color
        Dim r0, g0, b0 As Integer
        If iColor >= NPENM2 Then 'i.e. iColor=6,7
            r0 = 0
            g0 = 0
            b0 = 255
        Else
            r0 = nudRed(iColor).Value
            g0 = nudGreen(iColor).Value
            b0 = nudBlue(iColor).Value
        End If
        colfore = System.Drawing.Color.FromArgb(255, r0, g0, b0)
        colback = System.Drawing.Color.FromArgb(255, 255 - r0, 255 - g0, 255 - b0)
        Dim pen1 As Pen = New Pen(colfore, 1.0F)
        Dim pen2 As Pen = New Pen(colback, 1.0F)

        Dim pattern1() As Single = {4, 2}
        Dim pattern2() As Single = {3, 3}
        Dim x2, y2 As Integer
        ' Corners are inclusive, e.g. x1=4, w=7 gives x2=10.
        x2 = x1 + (w - 1)
        y2 = y1 + (h - 1)
        Dim grfx As System.Drawing.Graphics
        Dim xf1, yf1, xf2, yf2, zoom_m1, zoom As Integer
        zoom = imrModule.PicshowNew(picmemid).pb1disp_zoom
        ' With zoom above 1 each image pixel covers zoom screen pixels, and the far corner takes
        ' the last screen pixel of its cell: zoom 3, x2=4 gives 12+2 = 14. A negative zoom means
        ' shrink by −zoom, e.g. −2 maps 10 to 5. A zoom of 0 or 1 maps one to one.
        If zoom > 1 Then
            zoom_m1 = zoom - 1
            xf1 = x1 * zoom
            yf1 = y1 * zoom
            xf2 = x2 * zoom + zoom_m1
            yf2 = y2 * zoom + zoom_m1
        ElseIf zoom < 0 Then
            zoom = -zoom
            xf1 = x1 \ zoom
            yf1 = y1 \ zoom
            xf2 = x2 \ zoom
            yf2 = y2 \ zoom
        Else
            xf1 = x1
            yf1 = y1
            xf2 = x2
            yf2 = y2
        End If
        pen1.DashPattern = pattern1
        pen2.DashPattern = pattern2
        grfx = imrModule.PicshowNew(picmemid).pb1.CreateGraphics
        ' Repainting first wipes the previous preview, so only the current outline is shown.
        imrModule.PicshowNew(picmemid).Refresh()
        grfx.DrawLine(pen1, xf1, yf1, xf2, yf1)
        grfx.DrawLine(pen1, xf2, yf1, xf2, yf2)
        grfx.DrawLine(pen1, xf2, yf2, xf1, yf2)
        grfx.DrawLine(pen1, xf1, yf2, xf1, yf1)
        grfx.DrawLine(pen2, xf1, yf1, xf2, yf1)
        grfx.DrawLine(pen2, xf2, yf1, xf2, yf2)
        grfx.DrawLine(pen2, xf2, yf2, xf1, yf2)
        grfx.DrawLine(pen2, xf1, yf2, xf1, yf1)
        grfx.Dispose()
        pen1.Dispose()
        pen2.Dispose()
    End Sub

    ''' <summary>
    ''' Previews a line from one image pixel to another on pb1 and on every overlay pb2 box, each
    ''' drawn solid LightSalmon under a DarkBlue 3-3 dash. At zoom above 1 it aims at pixel centres:
    ''' zoom 4, x=3 gives 12+2 = 14.
    ''' </summary>
    Public Sub imrDrawLineinPb1(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Dim grfx As System.Drawing.Graphics
        Dim i As Integer
        Dim xf1, yf1, xf2, yf2, zoom, half_dot As Integer
        Dim pattern2() As Single
        Dim l1, t1, l2, t2 As Integer

        Dim penback As Pen = New Pen(System.Drawing.Color.LightSalmon, 1.0F)
        Dim penfore As Pen = New Pen(System.Drawing.Color.DarkBlue, 1.0F)
        pattern2 = {3, 3}
        penfore.DashPattern = pattern2
        zoom = imrModule.PicshowNew(picmemid).pb1disp_zoom
        half_dot = zoom \ 2
        If zoom > 1 Then
            If x1 <= x2 Then
                xf1 = x1 * zoom + half_dot
                xf2 = x2 * zoom + half_dot
            Else
                xf2 = x2 * zoom + half_dot
                xf1 = x1 * zoom + half_dot
            End If
            If y1 <= y2 Then
                yf1 = y1 * zoom + half_dot
                yf2 = y2 * zoom + half_dot
            Else
                yf2 = y2 * zoom + half_dot
                yf1 = y1 * zoom + half_dot
            End If
        ElseIf zoom < 0 Then
            zoom = -zoom
            xf1 = x1 \ zoom
            yf1 = y1 \ zoom
            xf2 = x2 \ zoom
            yf2 = y2 \ zoom
        Else
            xf1 = x1
            yf1 = y1
            xf2 = x2
            yf2 = y2
        End If
        With imrModule.PicshowNew(picmemid)
            ' pb1Left/pb1Top are added for the pb1 drawing and removed again before the same
            ' coordinates are reused for the pb2 boxes.
            xf1 += .pb1Left
            xf2 += .pb1Left
            yf1 += .pb1Top
            yf2 += .pb1Top
            grfx = .pb1.CreateGraphics
            grfx.DrawLine(penback, xf1, yf1, xf2, yf2)
            grfx.DrawLine(penfore, xf1, yf1, xf2, yf2)
            grfx.Dispose()
            'ピクチャボックスに描くために一旦左上の差を削る。
            xf1 -= .pb1Left
            xf2 -= .pb1Left
            yf1 -= .pb1Top
            yf2 -= .pb1Top
            'pb2に向けても描く
            For i = 1 To .pb2Zordernum - 1
                Dim pb2id As Integer = .pb2Zorder2pb2id(i)
                If pb2id >= 0 Then
                    Dim pb2offx As Integer
                    Dim pb2offy As Integer
                    pb2offx = .pb2ltwh(pb2id).Left
                    pb2offy = .pb2ltwh(pb2id).Top
                    If pb2offx > 0 Then
                        pb2offx = 0
                    End If
                    If pb2offy > 0 Then
                        pb2offy = 0
                    End If

                    l1 = xf1 - .pb2inpb1(pb2id).Left + pb2offx
                    t1 = yf1 - .pb2inpb1(pb2id).Top + pb2offy
                    l2 = xf2 - .pb2inpb1(pb2id).Left + pb2offx
                    t2 = yf2 - .pb2inpb1(pb2id).Top + pb2offy
                    .pb2(pb2id).Refresh()
                    grfx = .pb2(pb2id).CreateGraphics
                    grfx.DrawLine(penback, l1, t1, l2, t2)
                    grfx.DrawLine(penfore, l1, t1, l2, t2)
                    grfx.Dispose()
                End If
            Next
        End With
        penback.Dispose()
        penfore.Dispose()
    End Sub
    ''' <summary>
    ''' Same mapping and pb2 fan-out as imrDrawLineinPb1, but for two segments (x1,y1)-(x2,y2) and
    ''' (x3,y3)-(x4,y4) drawn together.
    ''' </summary>
    Public Sub imrDraw2LinesinPb1(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer, ByVal x4 As Integer, ByVal y4 As Integer)
        Dim grfx As System.Drawing.Graphics
        Dim i As Integer
        Dim xf1, yf1, xf2, yf2, zoom, half_dot As Integer
        Dim pattern2() As Single
        Dim l1, t1, l2, t2 As Integer
        Dim xf3, yf3, xf4, yf4 As Integer
        Dim l3, t3, l4, t4 As Integer

        Dim penback As Pen = New Pen(System.Drawing.Color.LightSalmon, 1.0F)
        Dim penfore As Pen = New Pen(System.Drawing.Color.DarkBlue, 1.0F)
        pattern2 = {3, 3}
        penfore.DashPattern = pattern2
        zoom = imrModule.PicshowNew(picmemid).pb1disp_zoom
        half_dot = zoom \ 2
        If zoom > 1 Then
            xf1 = x1 * zoom + half_dot
            xf2 = x2 * zoom + half_dot
            yf1 = y1 * zoom + half_dot
            yf2 = y2 * zoom + half_dot
            xf3 = x3 * zoom + half_dot
            xf4 = x4 * zoom + half_dot
            yf3 = y3 * zoom + half_dot
            yf4 = y4 * zoom + half_dot
        ElseIf zoom < 0 Then
            zoom = -zoom
            xf1 = x1 \ zoom
            yf1 = y1 \ zoom
            xf2 = x2 \ zoom
            yf2 = y2 \ zoom
            xf3 = x3 \ zoom
            yf3 = y3 \ zoom
            xf4 = x4 \ zoom
            yf4 = y4 \ zoom
        Else
            xf1 = x1
            yf1 = y1
            xf2 = x2
            yf2 = y2
            xf3 = x3
            yf3 = y3
            xf4 = x4
            yf4 = y4
        End If
        With imrModule.PicshowNew(picmemid)
            xf1 += .pb1Left
            xf2 += .pb1Left
            xf3 += .pb1Left
            xf4 += .pb1Left
            yf1 += .pb1Top
            yf2 += .pb1Top
            yf3 += .pb1Top
            yf4 += .pb1Top
            grfx = .pb1.CreateGraphics
            grfx.DrawLine(penback, xf1, yf1, xf2, yf2)
            grfx.DrawLine(penfore, xf1, yf1, xf2, yf2)
            grfx.DrawLine(penback, xf3, yf3, xf4, yf4)
            grfx.DrawLine(penfore, xf3, yf3, xf4, yf4)
            grfx.Dispose()
            'ピクチャボックスに描くために一旦左上の差を削る。
            xf1 -= .pb1Left
            xf2 -= .pb1Left
            xf3 -= .pb1Left
            xf4 -= .pb1Left
            yf1 -= .pb1Top
            yf2 -= .pb1Top
            yf3 -= .pb1Top
            yf4 -= .pb1Top
            'pb2に向けても描く
            For i = 1 To .pb2Zordernum - 1
                Dim pb2id As Integer = .pb2Zorder2pb2id(i)
                If pb2id >= 0 Then
                    Dim pb2offx As Integer
                    Dim pb2offy As Integer
                    pb2offx = .pb2ltwh(pb2id).Left
                    pb2offy = .pb2ltwh(pb2id).Top
                    If pb2offx > 0 Then
                        pb2offx = 0
                    End If
                    If pb2offy > 0 Then
                        pb2offy = 0
                    End If

                    l1 = xf1 - .pb2inpb1(pb2id).Left + pb2offx
                    t1 = yf1 - .pb2inpb1(pb2id).Top + pb2offy
                    l2 = xf2 - .pb2inpb1(pb2id).Left + pb2offx
                    t2 = yf2 - .pb2inpb1(pb2id).Top + pb2offy
                    l3 = xf3 - .pb2inpb1(pb2id).Left + pb2offx
                    t3 = yf3 - .pb2inpb1(pb2id).Top + pb2offy
                    l4 = xf4 - .pb2inpb1(pb2id).Left + pb2offx
                    t4 = yf4 - .pb2inpb1(pb2id).Top + pb2offy
                    grfx = .pb2(pb2id).CreateGraphics
                    grfx.DrawLine(penback, l1, t1, l2, t2)
                    grfx.DrawLine(penfore, l1, t1, l2, t2)
                    grfx.DrawLine(penback, l3, t3, l4, t4)
                    grfx.DrawLine(penfore, l3, t3, l4, t4)
                    grfx.Dispose()

                End If
            Next
        End With
        penback.Dispose()
        penfore.Dispose()

    End Sub

    ''' <summary>
    ''' Writes one pixel to cbuf and the bitmap and records its old colour for undo. r = −1 means
    ''' keep the existing RGB and change only alpha. Negative coordinates are ignored, and the index
    ''' is row-major: y·width + x.
    ''' </summary>
    Public Sub setpixelpb1(ByVal xim1 As Integer, ByVal yim1 As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByVal a As Integer)
        If xim1 < 0 Or yim1 < 0 Then Exit Sub
        Dim bmp As Bitmap = imrModule.PicshowNew(picmemid).pb1.Image

        Dim rbk As Integer
        Dim gbk As Integer
        Dim bbk As Integer
        Dim abk As Integer
        Dim ind As Integer
        With imrModule.PicshowNew(picmemid)
            .setwithinIm(bmp, xim1, yim1)
            ind = yim1 * .pb1.Image.Width + xim1
        End With
        With imrGraphicModule.cbuf(picmemid)
            rbk = .r(ind)
            gbk = .g(ind)
            bbk = .b(ind)
            abk = .a(ind)
        End With
        ' No-op writes return before the undo push, whether an identical colour or an alpha-only
        ' write with unchanged alpha, so every undo entry reverts a real change.
        If r = rbk And g = gbk And b = bbk And a = abk Then
            Exit Sub
        ElseIf r = -1 And a = abk Then
            Exit Sub
        ElseIf r = -1 Then
            r = rbk
            g = gbk
            b = bbk
        End If
        With imrModule.PicshowNew(picmemid)
            ' argbTranspPb1 follows the lowest alpha written so far: writing a=0 over a recorded
            ' alpha of 255 stores this colour as the picture's transparency colour.
            If .argbTranspPb1.a > a Then
                .argbTranspPb1.a = a
                .argbTranspPb1.r = r
                .argbTranspPb1.g = g
                .argbTranspPb1.b = b
            End If
        End With

        Try
            With imrGraphicModule.cbuf(picmemid)
                .r(ind) = r
                .g(ind) = g
                .b(ind) = b
                .a(ind) = a
                Dim ccol As System.Drawing.Color = System.Drawing.Color.FromArgb(a, r, g, b)
                imrGraphicModule.imrSetPixel(bmp, xim1, yim1, ccol)
            End With
            With imrModule.PicshowNew(picmemid)
                If .argbTranspPb1.a > a Then
                    With .argbTranspPb1
                        .a = a
                        .r = r
                        .g = g
                        .b = b
                    End With
                End If
            End With
        Catch ex As Exception
            Dim Message As String
            Message = ex.Message
            myMsgBox(Message, MsgBoxStyle.OkOnly, APPNAME)
            Exit Sub
        End Try
        ' Ring push: _last advances with wrap (100 → 0). The count stops at 101, so once the ring
        ' is full the oldest entry is overwritten and lost.
        savepixcol_pb1_last += 1
        If savepixcol_pb1_last > SAVEPIXCOLMAX Then
            savepixcol_pb1_last = 0
        End If
        If savepixcol_pb1_count <= SAVEPIXCOLMAX Then savepixcol_pb1_count += 1
        With savepixcol_pb1(savepixcol_pb1_last)
            .x = xim1
            .y = yim1
            .r = rbk
            .g = gbk
            .b = bbk
            .a = abk
        End With
        imrModule.refreshPb(picmemid, 0)
    End Sub


    ''' <summary>
    ''' Pops the newest point-undo entry and writes its saved colour back to cbuf and the bitmap,
    ''' then steps _last backwards with wrap (0 → 100). With an empty ring it only repaints.
    ''' </summary>
    Public Sub pixelColBack_pb1()
        If savepixcol_pb1_count > 0 Then
            savepixcol_pb1_count -= 1
            Dim yim, xim As Integer
            Dim r, g, b, a, ind As Integer
            With savepixcol_pb1(savepixcol_pb1_last)
                xim = .x
                yim = .y
                r = .r
                g = .g
                b = .b
                a = .a
            End With
            savepixcol_pb1_last -= 1
            If savepixcol_pb1_last < 0 Then
                savepixcol_pb1_last = SAVEPIXCOLMAX
            End If
            Dim bmp As Bitmap = imrModule.PicshowNew(picmemid).pb1.Image
            With imrModule.PicshowNew(picmemid)
                .setwithinIm(bmp, xim, yim)
                ' The entry's coordinates pass through setwithinIm before the row-major index is
                ' taken, as in setpixelpb1.
                ind = yim * .Wimorg + xim
            End With
            With imrGraphicModule.cbuf(picmemid)
                .r(ind) = r
                .g(ind) = g
                .b(ind) = b
                .a(ind) = a
            End With
            Try
                Dim ccol As System.Drawing.Color = System.Drawing.Color.FromArgb(a, r, g, b)
                imrGraphicModule.imrSetPixel(bmp, xim, yim, ccol)
            Catch ex As Exception
                Dim Message As String
                Message = ex.Message
                myMsgBox(Message, MsgBoxStyle.OkOnly, APPNAME)
            End Try
        End If
        imrModule.refreshPb(picmemid, 0)
    End Sub

    ''' <summary>
    ''' Saves the region a line, area or gradation is about to change into the next ring slot
    ''' (End+1, wrapping 2 → 0). End and Count are advanced only after the copy, so a failed
    ''' allocation leaves the ring as it was.
    ''' </summary>
    Private Sub cbufpb1roiBackup()
        Dim image1 As System.Drawing.Image
        Dim ncbuf1roiEnd As Integer
        Dim ret As Integer
        Dim dlen As Integer
        '最後に取得
        ncbuf1roiEnd = cbuf1roiEnd + 1
        If ncbuf1roiEnd > cbuf1roiMAX Then
            ncbuf1roiEnd = 0
        End If
        With cbuf1roi(ncbuf1roiEnd)
            ' Gradation changes the whole image, so it saves everything. Lines and areas save only
            ' the normalised rectangle from drawLineORArea.
            If rbGradation.Checked Then
                .x = 0
                .y = 0
                .w = WidthIm
                .h = HeightIm
            Else
                .x = imrModule.xRect1
                .y = imrModule.yRect1
                .w = imrModule.wRect1
                .h = imrModule.hRect1
            End If
            ' Upper bound for ReDim: a 7×4 region gives dlen 27, i.e. 28 elements per channel.
            dlen = .w * .h - 1
            Try
                ' The slot's old arrays are released before ReDim, so memory from the previous
                ' occupant can be reclaimed before the new allocation.
                .buf.r = Nothing
                .buf.g = Nothing
                .buf.b = Nothing
                .buf.a = Nothing
                ReDim .buf.r(dlen)
                ReDim .buf.g(dlen)
                ReDim .buf.b(dlen)
                ReDim .buf.a(dlen)
            Catch ex As Exception
                .buf.r = Nothing
                .buf.g = Nothing
                .buf.b = Nothing
                .buf.a = Nothing
                Dim Message As String = "Memory Error"
                myMsgBox(Message, MsgBoxStyle.OkOnly, APPNAME)
                Exit Sub
            End Try
            image1 = imrModule.PicshowNew(picmemid).pb1.Image
            ret = imrGraphicModule.im2argbbuf(image1, .x, .y, .w, .h, .buf, .argbTransp)
        End With
        cbuf1roiEnd = ncbuf1roiEnd
        ' The count caps at three, so a fourth backup overwrites the oldest slot.
        If cbuf1roiCount <= cbuf1roiMAX Then cbuf1roiCount += 1
    End Sub

    ''' <summary>
    ''' Restores the newest saved region. It writes the saved block straight into the locked bitmap
    ''' memory at its (x,y) using the row stride, copies it back into cbuf, frees the slot and pops
    ''' it. At most three strokes can be undone.
    ''' </summary>
    Private Sub btnBackLineArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackLineArea.Click
        Dim argbTransp As imrGraphicModule.BGRACOL
        If cbuf1roiCount > 0 Then
            Dim scurtbk As System.Windows.Forms.Cursor
            scurtbk = frmImrMain.Cursor
            frmImrMain.Cursor = Cursors.WaitCursor
            Dim scur As System.Windows.Forms.Cursor
            scur = imrModule.PicshowNew(picmemid).Cursor
            imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor
            Dim bmp1 As Bitmap = imrModule.PicshowNew(picmemid).pb1.Image
            '画像の大きさを取得
            Dim width, height As Integer
            width = bmp1.Width
            height = bmp1.Height
            'Bitmapをロックする。メソッドBitmap.UnlockBitsで解除必要。
            Dim bmpdata As System.Drawing.Imaging.BitmapData
            ' While locked the bitmap can't be drawn, so every path from here must reach
            ' UnlockBits.
            bmpdata = bmp1.LockBits( _
                New Rectangle(0, 0, width, height), _
                Imaging.ImageLockMode.WriteOnly, _
                Imaging.PixelFormat.Format32bppArgb)
            'Bitmapにロックした範囲のストライドを取得しておく
            Dim stride As Integer
            stride = bmpdata.Stride
            Dim pBits As IntPtr
            pBits = bmpdata.Scan0

            Dim ind1 As Integer
            ind1 = cbuf1roiEnd
            imrDLLcallModule.bmpdatafromcbuf(pBits, stride, width, cbuf1roi(ind1).x, cbuf1roi(ind1).y, _
                cbuf1roi(ind1).w, cbuf1roi(ind1).h, cbuf1roi(ind1).buf, argbTransp)
            ' cbuf must be updated as well as the bitmap, because setpixelpb1 and point undo read
            ' colours from cbuf.
            imrDLLcallModule.imrCbuf2toCbuf1(cbuf1roi(ind1).buf, cbuf1roi(ind1).w, cbuf1roi(ind1).h, _
                imrGraphicModule.cbuf(picmemid), width, height, cbuf1roi(ind1).x, cbuf1roi(ind1).y)
            cbuf1roi(ind1).buf.r = Nothing
            cbuf1roi(ind1).buf.g = Nothing
            cbuf1roi(ind1).buf.b = Nothing
            cbuf1roi(ind1).buf.a = Nothing
            'ロックを解除する
            bmp1.UnlockBits(bmpdata)

            With imrModule.PicshowNew(picmemid)
                ' The picture's transparency colour takes argbTransp, as it stands after
                ' bmpdatafromcbuf, only when that has the lower alpha.
                If .argbTranspPb1.a > argbTransp.a Then
                    .argbTranspPb1 = argbTransp
                End If
            End With
            ' Pops the ring: End steps back with wrap (0 → 2), so the next click restores the
            ' previous stroke.
            cbuf1roiCount -= 1
            cbuf1roiEnd -= 1
            If cbuf1roiEnd < 0 Then cbuf1roiEnd = cbuf1roiMAX
            frmImrMain.Cursor = scurtbk
            imrModule.PicshowNew(picmemid).Cursor = scur
        End If
        ' Repaints through the global id, so the redraw happens even when there was nothing to
        ' undo.
        With imrModule.PicshowNew(frmPixelGetSet_picmemid)
            .pb1DrawLeftClickDownON = True
            .pb1.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Checking Pixel Set reselects the shape button matching drawType and resets drawPLA_DOT, so
    ''' any half-finished shape is dropped. Unchecking it clears every shape button and sets
    ''' drawPLA_DOT to Invalid, so clicks stop drawing.
    ''' </summary>
    Private Sub rbPixelSet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPixelSet.CheckedChanged
        If rbPixelSet.Checked Then
            Select Case drawType
                Case frmPixelGetSet.DTYPE.Point
                    rbPoint.Checked = True
                    rbLine.Checked = False
                    rbArea.Checked = False
                    rbGradation.Checked = False
                    imrModule.drawPLA_DOT = PLA_DOT.Point
                    drawType = frmPixelGetSet.DTYPE.Point
                Case frmPixelGetSet.DTYPE.Line
                    rbPoint.Checked = False
                    rbLine.Checked = True
                    rbArea.Checked = False
                    rbGradation.Checked = False
                    imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
                    drawType = frmPixelGetSet.DTYPE.Line
                Case frmPixelGetSet.DTYPE.Area
                    rbPoint.Checked = False
                    rbLine.Checked = False
                    rbArea.Checked = True
                    rbGradation.Checked = False
                    imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
                    drawType = frmPixelGetSet.DTYPE.Area
                Case frmPixelGetSet.DTYPE.Gradation
                    rbPoint.Checked = False
                    rbLine.Checked = False
                    rbArea.Checked = False
                    rbGradation.Checked = True
                    imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
                    drawType = frmPixelGetSet.DTYPE.Gradation
                Case Else
                    rbPoint.Checked = True
                    rbLine.Checked = False
                    rbArea.Checked = False
                    rbGradation.Checked = False
                    imrModule.drawPLA_DOT = PLA_DOT.Point
                    drawType = frmPixelGetSet.DTYPE.Point
            End Select
        Else
            rbPoint.Checked = False
            rbLine.Checked = False
            rbArea.Checked = False
            rbGradation.Checked = False
            imrModule.drawPLA_DOT = PLA_DOT.Invalid
        End If
    End Sub

    ''' <summary>
    ''' Runs for the button being checked and the one being unchecked. Each call reads all four
    ''' buttons, so the final state follows whichever is checked at that moment. It clears all pen
    ''' highlights and, in gradation mode, re-marks the second-colour pen in pink.
    ''' </summary>
    Private Sub rbDrawPLA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPoint.CheckedChanged, rbLine.CheckedChanged, rbArea.CheckedChanged, rbGradation.CheckedChanged
        If rbColor(0) Is Nothing Then Exit Sub
        Dim i As Integer
        For i = 0 To NPEN - 1
            rbColor(i).BackColor = Me.BackColor
        Next
        If rbPoint.Checked Then
            imrModule.drawPLA_DOT = PLA_DOT.Point
            drawType = frmPixelGetSet.DTYPE.Point
            rbPixelSet.Checked = True
        ElseIf rbLine.Checked Then
            imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
            drawType = frmPixelGetSet.DTYPE.Line
            rbPixelSet.Checked = True
        ElseIf rbArea.Checked Then
            imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
            drawType = frmPixelGetSet.DTYPE.Area
            rbPixelSet.Checked = True
        ElseIf rbGradation.Checked Then
            imrModule.drawPLA_DOT = PLA_DOT.Rect1UL
            drawType = frmPixelGetSet.DTYPE.Gradation
            rbPixelSet.Checked = True
            ' nudCol2 is 1-based, so its value must be 1..8 to index rbColor.
            rbColor(nudCol2.Value - 1).BackColor = Color.Pink
        Else
            imrModule.drawPLA_DOT = PLA_DOT.Invalid
            rbPixelSet.Checked = False
        End If
    End Sub

    Private Sub rbNoEffect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNoEffect.CheckedChanged
        ' Pixel Get and No Effect both set the state to Invalid, so clicks on the picture no
        ' longer draw.
        imrModule.drawPLA_DOT = PLA_DOT.Invalid
        imrModule.refreshPb(picmemid, 0)
    End Sub

    Private Sub rbPixelGet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPixelGet.CheckedChanged
        imrModule.drawPLA_DOT = PLA_DOT.Invalid
        imrModule.refreshPb(picmemid, 0)
    End Sub

    ''' <summary>
    ''' Choosing a second gradation pen moves the pink marker to it and switches to gradation mode.
    ''' The value is 1-based and must stay within 1..8.
    ''' </summary>
    Private Sub nudCol2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudCol2.ValueChanged
        If rbColor(0) Is Nothing Then Exit Sub
        Dim i As Integer
        For i = 0 To NPEN - 1
            rbColor(i).BackColor = Me.BackColor
        Next
        rbGradation.Checked = True
        rbColor(nudCol2.Value - 1).BackColor = Color.Pink
    End Sub

End Class
