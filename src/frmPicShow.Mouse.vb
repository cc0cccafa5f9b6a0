' Handles mouse moves, presses, releases and double-clicks on the image window's picture box pb1,
' its panel Panel1 and the form itself. Each handler turns the event's position into a zoomed pb1
' coordinate, and where needed into an image pixel through ximfromzoom and yimfromzoom. That
' coordinate goes to whichever helper dialog its *_picmemid field binds to this window (picmemid):
' pixel value, rectangle setting, pixel get/set, transparent colour or affine. A left-button drag
' on pb1 pans the view by changing pb1Left and pb1Top, and the overlay boxes pb2 move with it. The
' drag takes its press-time anchor from xMdown, yMdown, pb1leftMdown and pb1topMdown, and MouseUp
' snaps the final offset.
Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form

#Region "pb2match"

#End Region

    ''' <summary>
    ''' e is in pb1 control coordinates, and pb1Left and pb1Top are zero or negative view offsets,
    ''' so xpb1 and ypb1 are positions in the whole zoomed image. Example: e.X 30 with pb1Left -100
    ''' gives xpb1 130.
    ''' </summary>
    Private Sub pb1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb1.MouseMove
        ' Static, so the last drag offset survives between calls and a move that does not change
        ' it causes no repaint or overlay update.
        Static al, ap As Integer
        Dim xpb1 As Integer = e.X - pb1Left
        Dim ypb1 As Integer = e.Y - pb1Top
        '-----show col in mouse xy
        Dim x, y As Integer
        x = ximfromzoom(xpb1)
        y = yimfromzoom(ypb1)
        ' The colour is read from the pb1 of the PicshowNew entry for picmemid, and the bitmap is
        ' assigned back to that box after the read.
        Dim pbShow As PictureBox = PicshowNew(picmemid).pb1
        Dim bmptmp As Bitmap = pbShow.Image
        Dim ncol As Color = imrGetPixel(bmptmp, x, y)
        pbShow.Image = bmptmp
        showColatMouseforImrMain(x, y, ncol)
        ' The target-colour readout updates when the transparent colour dialog is bound to some
        ' window and either its target-colour option is checked or it works on this window's pb1
        ' (pb2id 0).
        If frmTranspCol_picmemid >= 0 AndAlso (frmTranspCol.rbTargetCol.Checked Or (frmTranspCol_picmemid = picmemid And frmTranspCol.pb2id = 0)) Then
            showColatMouseforTragetCol(x, y, ncol)
        End If
        '-----
        xim1mouse = xpb1
        yim1mouse = ypb1
        ' Panning needs the left button down and no drawing mode that claims the drag. Either the
        ' pixel get/set dialog is not bound here or it is set to no effect. Likewise, either the
        ' transparent colour dialog is not bound here, or it targets an overlay (pb2id not 0), or
        ' its mode is MovePicBox.
        If isLeftMousebtnDownPB1 = True Then
            If Not frmPixelGetSet_picmemid = picmemid OrElse frmPixelGetSet.rbNoEffect.Checked Then
                If Not frmTranspCol_picmemid = picmemid OrElse Not (frmTranspCol.pb2id = 0 And Not frmTranspCol.transpColCase = TRACOL.MovePicBox) Then
                    Dim xnew, ynew As Integer
                    xnew = e.X
                    ynew = e.Y
                    Dim difx As Integer = xnew - xMdown
                    Dim dify As Integer = ynew - yMdown
                    ' Repaint only when the drag distance changed since the previous move.
                    If Not difx = al Or Not dify = ap Then
                        al = difx
                        ap = dify
                        ' When the zoomed image is narrower than the panel the minimum is 0, so it
                        ' cannot be panned. Otherwise the minimum is Panel1.Width - pb1Width.
                        ' Example: pb1Width 800 and Panel1.Width 500 allow pb1Left from -300 to 0.
                        If pb1Width < Panel1.Width Then
                            pb1leftmin = 0
                        Else
                            pb1leftmin = -pb1Width + Panel1.Width
                        End If
                        pb1leftmax = 0
                        If pb1Height < Panel1.Height Then
                            pb1topmin = 0
                        Else
                            pb1topmin = -pb1Height + Panel1.Height
                        End If
                        pb1topmax = 0

                        al = difx
                        ap = dify

                        ' The new offset is the offset at press time plus the drag distance,
                        ' clamped to the range above. Example: pb1leftMdown -50 and difx -400 give
                        ' -450, which is clamped to -300.
                        pb1Left = pb1leftMdown + difx
                        pb1Top = pb1topMdown + dify
                        If pb1Left < pb1leftmin Then pb1Left = pb1leftmin
                        If pb1Left > 0 Then pb1Left = 0
                        If pb1Top < pb1topmin Then pb1Top = pb1topmin
                        If pb1Top > 0 Then pb1Top = 0
                        pb1.Refresh()

                        Dim j, idj As Integer
                        ' Each overlay keeps its position relative to the image (pb2inpb1), and
                        ' its on-screen box pb2ltwh is that position shifted by the new offset.
                        ' Z-order slots from 1 up are walked, and slots holding a negative id are
                        ' skipped.
                        For j = 1 To pb2Zordernum - 1
                            idj = pb2Zorder2pb2id(j)
                            If idj >= 0 Then
                                pb2ltwh(idj).Left = pb2inpb1(idj).Left + pb1Left
                                pb2ltwh(idj).Top = pb2inpb1(idj).Top + pb1Top
                            End If
                        Next
                    End If
                End If
            End If
        End If
        '-----pixel information dialog 
        If PixvalnewON And pixvalshownpicSTOP = False Then
            ' The pixel value dialog is put back to the normal window state before each update, so
            ' a minimised or maximised one is restored while the mouse moves.
            If Not PixvalNew(picmemid).WindowState = FormWindowState.Normal Then
                PixvalNew(picmemid).WindowState = FormWindowState.Normal
            End If
            ' PixVal gets the zoomed pb1 coordinates, not image pixel coordinates.
            PixvalNew(picmemid).PixVal(xim1mouse, yim1mouse)
        End If
        '-----
        '----- rect setting
        If rectMouseChangeON Then
            ' While rectangle corner editing is on, the selected corner follows the mouse.
            xywhRectChange(xim1mouse, yim1mouse)
        End If
        '----- pixel get set color abgr
        If frmPixelGetSet_picmemid >= 0 Then
            pixgetsetMouseMoveinpb1coord(xpb1, ypb1)
        End If
        'transparent color new--------
        If isLeftMousebtnDownPB1 And frmTranspCol_picmemid = picmemid AndAlso frmTranspCol.pb2id = 0 Then
            With frmTranspCol
                If .transpColCase = TRACOL.SetPixelwTargetCol Or .transpColCase = TRACOL.ResetPixel Then
                    transpcolFuncCalllwithpb1coord(xpb1, ypb1)
                End If
            End With
        End If
        If frmTranspCol_picmemid = picmemid Then
            transpcolMouseMoveinpb1coord(xpb1, ypb1)
        End If
        '-------- set rect region limit region
        If frmAffine_picmemid >= 0 AndAlso (frmAffine_picmemid = picmemid And frmAffine.isFirstPointClicked) Then
            frmAffine.showline(x, y)
        End If
    End Sub
    ''' <summary>
    ''' Maps a zoomed pb1 position into the picture the transparent colour dialog targets: pb1
    ''' itself when pb2id is 0, otherwise overlay pb2(pb2id). It then reads that picture's pixel and
    ''' passes it to doTranspColFunc. The parameters are Object and are converted to Integer on
    ''' assignment.
    ''' </summary>
    Private Sub transpcolFuncCalllwithpb1coord(ByVal xpb1 As Object, ByVal ypb1 As Object)
        If frmTranspCol_picmemid <> picmemid Then
            Exit Sub
        End If
        Dim pb1w, pb1h As Integer
        Dim i, xim, yim, r, g, b, a As Integer
        Dim TargetBmp As Bitmap
        Dim isIMGcoordOK As Boolean = True
        i = frmTranspCol.pb2id
        Dim xtmp, ytmp As Integer
        If i = 0 Then
            xtmp = xpb1
            ytmp = ypb1
            pb1w = pb1Width
            pb1h = pb1Height
        Else
            ' pb2ltwh.Left equals pb2inpb1.Left + pb1Left, so this gives xpb1 - pb2inpb1.Left, the
            ' position inside the overlay. Example: xpb1 130 and an overlay at 100 give 30.
            With pb2ltwh(i)
                xtmp = xpb1 - .Left + pb1Left
                ytmp = ypb1 - .Top + pb1Top
                pb1w = .Width
                pb1h = .Height
            End With
        End If
        ' A position outside the target is pulled to its nearest edge, and isIMGcoordOK records
        ' this for doTranspColFunc. Example: width 200 and xtmp 250 give 199 with the flag False.
        If xtmp < 0 Then
            xtmp = 0
            isIMGcoordOK = False
        ElseIf xtmp > pb1w - 1 Then
            xtmp = pb1w - 1
            isIMGcoordOK = False
        End If
        If ytmp < 0 Then
            ytmp = 0
            isIMGcoordOK = False
        ElseIf ytmp > pb1h - 1 Then
            ytmp = pb1h - 1
            isIMGcoordOK = False
        End If
        xim = ximfromzoom(xtmp)
        yim = yimfromzoom(ytmp)

        TargetBmp = pb2(i).Image
        Dim rC As Color
        ' If the pixel cannot be read, the handler ends with no colour call and no refresh.
        Try
            rC = imrGetPixel(TargetBmp, xim, yim)
        Catch ex As Exception
            Exit Sub
        End Try
        a = rC.A : r = rC.R : g = rC.G : b = rC.B
        frmTranspCol.doTranspColFunc(xim, yim, a, r, g, b, isIMGcoordOK)
        pb2(i).Refresh()
    End Sub
    ''' <summary>
    ''' Acts only in the Rect2UL and Rect2LR modes and moves the second rectangle's corner to the
    ''' mouse. Every other mode leaves it doing nothing.
    ''' </summary>
    Private Sub transpcolMouseMoveinpb1coord(ByVal xpb1 As Integer, ByVal ypb1 As Integer)
        If frmTranspCol_picmemid <> picmemid Then
            Exit Sub
        End If
        Select Case frmTranspCol.transpColCase
            Case TRACOL.Rect2UL, TRACOL.Rect2LR
                Dim pbid As Integer = frmTranspCol.pb2id
                Dim xtmp, ytmp, xim, yim, i, idj As Integer
                ' On pb1 the position is passed on unclamped. On an overlay it is made relative to
                ' the overlay, as in transpcolFuncCalllwithpb1coord, and clamped to its size.
                If pbid = 0 Then
                    xtmp = xpb1
                    ytmp = ypb1
                Else
                    i = pbid
                    With pb2ltwh(i)
                        xtmp = xpb1 - .Left + pb1Left
                        ytmp = ypb1 - .Top + pb1Top
                        If xtmp < 0 Then
                            xtmp = 0
                        ElseIf xtmp > .Width - 1 Then
                            xtmp = .Width - 1
                        End If
                        If ytmp < 0 Then
                            ytmp = 0
                        ElseIf ytmp > .Height - 1 Then
                            ytmp = .Height - 1
                        End If
                    End With
                End If
                xim = ximfromzoom(xtmp)
                yim = yimfromzoom(ytmp)
                '-----
                DrawRect2fromMousePoint(xim, yim)
                '-----
                For j As Integer = 1 To pb2Zordernum - 1
                    ' pb2(pbid) is refreshed once for each z-order slot whose id is greater than
                    ' pb2id_curMMove. When no slot qualifies, nothing is refreshed.
                    idj = pb2Zorder2pb2id(j)
                    If idj > pb2id_curMMove Then
                        pb2(pbid).Refresh()
                    End If
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Shows the colour under the mouse in the pixel get/set dialog. When that dialog works on this
    ''' window, it also sets single pixels and tracks the rectangle and parallel-line points it
    ''' draws.
    ''' </summary>
    Private Sub pixgetsetMouseMoveinpb1coord(ByVal xpb1 As Integer, ByVal ypb1 As Integer)
        If frmPixelGetSet_picmemid < 0 Then Exit Sub
        Dim xim, yim As Integer
        Dim i, r, g, b, alpha As Integer
        xim = ximfromzoom(xpb1)
        yim = yimfromzoom(ypb1)
        '-----
        If xim >= Wimorg Then xim = Wimorg - 1 Else If xim < 0 Then xim = 0
        If yim >= Himorg Then yim = Himorg - 1 Else If yim < 0 Then yim = 0
        i = yim * Wimorg + xim
        r = cbuf(picmemid).r(i) : g = cbuf(picmemid).g(i) : b = cbuf(picmemid).b(i) : alpha = cbuf(picmemid).a(i)
        '-----
        If frmPixelGetSet_picmemid >= 0 Then
            With frmPixelGetSet
                ' The swatch is always drawn opaque, while the text still shows the stored alpha,
                ' zero-padded to 3 digits (coordinates to 4).
                .lblColMouse.BackColor = Color.FromArgb(255, r, g, b)
                .lblCoordAndColor.Text = "(" & Formatnchar(4, xim, "0") & "," & Formatnchar(4, yim, "0") _
                    & ")=>argb(" & Formatnchar(3, alpha, "0") & "," & Formatnchar(3, r, "0") & "," & Formatnchar(3, g, "0") & "," & Formatnchar(3, b, "0") _
                    & ")"
            End With
        End If
        '-----
        If picmemid <> frmPixelGetSet_picmemid Then Exit Sub
        '-----
        With frmPixelGetSet
            ' Point-set mode writes the pixel under the mouse on every move with the left button
            ' held. When iColor is NPENM2 or more, setpixelpb1 receives -1 for red, green and blue
            ' in place of a colour, while alpha still comes from nudAlpha.
            If isLeftMousebtnDownPB1 And .rbPixelSet.Checked And .rbPoint.Checked Then
                If .iColor >= frmPixelGetSet.NPENM2 Then
                    r = -1 : g = -1 : b = -1
                Else
                    r = .nudRed(.iColor).Value : g = .nudGreen(.iColor).Value : b = .nudBlue(.iColor).Value
                End If
                alpha = .nudAlpha(.iColor).Value
                frmPixelGetSet.setpixelpb1(xim, yim, r, g, b, alpha)
            End If
        End With
        '-----
        If drawPLA_DOT = PLA_DOT.Rect1LR Then
            ' The second corner follows the mouse, and the rectangle is kept with xRect1 and
            ' yRect1 as the smaller ends and a size that counts both ends. Example: xRect1First 50
            ' and mouse 40 give xRect1 40 and wRect1 11.
            xRect1Second = xim
            If xRect1First > xim Then
                wRect1 = xRect1First - xim + 1
                xRect1 = xim
            Else
                wRect1 = xim - xRect1First + 1
                xRect1 = xRect1First
            End If
            yRect1Second = yim
            If yRect1First > yim Then
                hRect1 = yRect1First - yim + 1
                yRect1 = yim
            Else
                hRect1 = yim - yRect1First + 1
                yRect1 = yRect1First
            End If
        End If
        ' Builds the line through the mouse pixel parallel to the segment from the first to the
        ' second point. It is extended to the image border, and its two ends are stored as the
        ' third and fourth points. A zero-length segment leaves them unchanged.
        If drawPLA_DOT = PLA_DOT.AnotherPoint Then
            Dim dx, dy, xtop, ytop, xbottom, ybottom As Integer
            dx = xRect1Second - xRect1First
            dy = yRect1Second - yRect1First
            ' A horizontal segment gives a full-width row at yim, and a vertical one gives a
            ' full-height column at xim.
            If dy = 0 Then
                If dx = 0 Then
                    Exit Sub
                End If
                xRect1Third = 0 : yRect1Third = yim : xRect1Fourth = PicshowNew(picmemid).Wimorg - 1 : yRect1Fourth = yim
            ElseIf dx = 0 Then
                xRect1Third = xim : yRect1Third = 0 : xRect1Fourth = xim : yRect1Fourth = PicshowNew(picmemid).Himorg - 1
            ElseIf dx * dy > 0 Then
                ytop = 0
                xtop = fintdiv(-dx * yim + dy * xim, dy)
                If xtop < 0 Then
                    xtop = 0
                    ytop = fintdiv(-dy * xim + dx * yim, dx)
                End If
                xbottom = PicshowNew(picmemid).Wimorg - 1
                ybottom = fintdiv(dy * (xbottom - xim) + dx * yim, dx)
                If ybottom >= PicshowNew(picmemid).Himorg Then
                    ybottom = PicshowNew(picmemid).Himorg - 1
                    xbottom = fintdiv((ybottom - yim) * dx + xim * dy, dy)
                End If
                xRect1Third = xtop : yRect1Third = ytop : xRect1Fourth = xbottom : yRect1Fourth = ybottom
            Else 'dx*dy<0
                ' On a rising slope the top point may fall past the right edge and is moved onto x
                ' = Wimorg - 1. The other end is taken on the left edge x = 0, or on the bottom
                ' row if it meets that first.
                ytop = 0
                xtop = fintdiv(-dx * yim + dy * xim, dy)
                If xtop >= PicshowNew(picmemid).Wimorg Then
                    xtop = PicshowNew(picmemid).Wimorg - 1
                    ytop = fintdiv((xtop - xim) * dy + yim * dx, dx)
                End If
                xbottom = 0
                ybottom = fintdiv(-dy * xim + dx * yim, dx)
                If ybottom >= PicshowNew(picmemid).Himorg Then
                    ybottom = PicshowNew(picmemid).Himorg - 1
                    xbottom = fintdiv((ybottom - yim) * dx + xim * dy, dy)
                End If
                xRect1Third = xtop : yRect1Third = ytop : xRect1Fourth = xbottom : yRect1Fourth = ybottom
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rounding -pb1Left through ximfromzoom and back through xim2zoom puts the offset on a value
    ''' xim2zoom gives for a whole image coordinate. The overlays are then placed again from that
    ''' snapped offset.
    ''' </summary>
    Private Sub pb1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            pb1Left = -xim2zoom(ximfromzoom(-pb1Left))
            pb1Top = -yim2zoom(yimfromzoom(-pb1Top))
            Dim j, idj As Integer
            For j = 1 To pb2Zordernum - 1
                idj = pb2Zorder2pb2id(j)
                pb2ltwh(idj).Left = pb2inpb1(idj).Left + pb1Left
                pb2ltwh(idj).Top = pb2inpb1(idj).Top + pb1Top
            Next
            isLeftMousebtnDownPB1 = False
        End If
        ' The right-button flag is cleared on release of any button, while the left flag is
        ' cleared only for the left button.
        isRightMousebtnDownPB1 = False
        If PixvalnewON Then getxywhdispForPixVal()
    End Sub
    ''' <summary>
    ''' Leaving pb1 ends any drag, so returning with the button still held does not resume panning.
    ''' </summary>
    Private Sub pb1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb1.MouseLeave
        isLeftMousebtnDownPB1 = False
        isRightMousebtnDownPB1 = False
    End Sub
    Private Sub frmPicShow_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        imwin_doubleclick()
    End Sub
    Private Sub Panel1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.DoubleClick
        imwin_doubleclick()
    End Sub
    Private Sub pb1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb1.DoubleClick
        imwin_doubleclick()
    End Sub
    Private Sub pb2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb21.DoubleClick, pb22.DoubleClick, pb23.DoubleClick, pb24.DoubleClick, pb25.DoubleClick, pb26.DoubleClick, pb27.DoubleClick, pb28.DoubleClick, pb29.DoubleClick, pb210.DoubleClick
        imwin_doubleclick()
    End Sub
    ''' <summary>
    ''' Makes this window the current image in frmImrMain by setting its name, ids and file
    ''' information, and saves the window size to My.Settings.
    ''' </summary>
    Private Sub imwin_doubleclick()
        frmImrMain.tbImInFN.Text = picname 'here name is one of anyname 
        curImdisp.picmemid_in = picmemid
        curImdisp.picnum_in = picnum
        My.Settings.wFrmPicShow = Me.Width
        My.Settings.hFrmPicShow = Me.Height
        Dim statedummy, numdummy, wdummy, hdummy As Integer 'not used, just for function state bmp or jpg usage
        With frmImrMain
            ' Only the text returned by checkpicstate is used; the four ByRef outputs are
            ' discarded.
            .tbImFileInfo.Text = .checkpicstate(picname, statedummy, numdummy, wdummy, hdummy)
            .addDPI2tbImFileInfo(picmemid) '20130219
        End With
    End Sub
    ''' <summary>
    ''' Form coordinates become pb1 control coordinates by subtracting Panel1's position. The
    ''' right-click point is stored clamped to 0 to pb1.Width - 1.
    ''' </summary>
    Private Sub frmPicShow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim xpb1, ypb1 As Integer
            xpb1 = e.X - Panel1.Left
            ypb1 = e.Y - Panel1.Top
            If xpb1 < 0 Then
                xpb1RightMdowninPanel1 = 0
            ElseIf xpb1 < pb1.Width Then
                xpb1RightMdowninPanel1 = xpb1
            Else
                xpb1RightMdowninPanel1 = pb1.Width - 1
            End If
            If ypb1 < 0 Then
                ypb1RightMdowninPanel1 = 0
            ElseIf ypb1 < pb1.Height Then
                ypb1RightMdowninPanel1 = ypb1
            Else
                ypb1RightMdowninPanel1 = pb1.Height - 1
            End If
        End If
        ' Any button press on the form ends rectangle corner editing and applies the rectangle.
        If frmRectSetting_picmemid = picmemid Then
            setRectRegionPara()
        End If
        If frmTranspCol_picmemid = picmemid Then
            ' Subtracting pb1Left as well gives the zoomed image coordinate. Example: e.X 120,
            ' Panel1.Left 10 and pb1Left -200 give 310.
            transpcolFuncCalllwithpb1coord(e.X - Panel1.Left - pb1Left, e.Y - Panel1.Top - pb1Top)
        End If
        '-----
        If picmemid = frmPixelGetSet_picmemid AndAlso
        (drawPLA_DOT = PLA_DOT.Rect1LR Or
        drawPLA_DOT = PLA_DOT.Rect1UL Or
        drawPLA_DOT = PLA_DOT.AnotherPoint) Then
            frmPixelGetSet.drawLineORArea(e.X - Panel1.Left - pb1Left, e.Y - Panel1.Top - pb1Top)
        End If
        '-----
        If frmTranspCol_picmemid = picmemid Or frmPixelGetSet_picmemid = picmemid Then
            ' Set for any button whenever either drawing dialog is bound to this window.
            pb1DrawLeftClickDownON = True
        End If
        pb1.Refresh()
    End Sub
    Private Sub frmPicShow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If xywhRectDispON Then
            If rectMouseChangeON Then
                xywhRectChange_withMousePoint(e.X, e.Y)
            End If

        End If
        '-----
        If frmTranspCol_picmemid = picmemid Then
            transpcolMouseMoveinpb1coord(e.X - Panel1.Left - pb1Left, e.Y - Panel1.Top - pb1Top)
        End If
        '-----
        If frmPixelGetSet_picmemid >= 0 Then
            pixgetsetMouseMoveinpb1coord(e.X - Panel1.Left - pb1Left, e.Y - Panel1.Top - pb1Top)
        End If
    End Sub
    ''' <summary>
    ''' Same steps as frmPicShow_MouseDown, but e is already in panel coordinates, so only the view
    ''' offset is subtracted. Unlike the form handler, this one ends without a pb1.Refresh.
    ''' </summary>
    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.X < pb1.Width Then
                xpb1RightMdowninPanel1 = e.X 'dummy process for pb1 right mouse move xy.
            Else
                xpb1RightMdowninPanel1 = pb1.Width - 1
            End If
            If e.Y < pb1.Height Then
                ypb1RightMdowninPanel1 = e.Y 'dummy process for pb1 right mouse move xy.
            Else
                ypb1RightMdowninPanel1 = pb1.Height - 1
            End If
        End If
        '-----
        If frmRectSetting_picmemid = picmemid Then
            setRectRegionPara()
        End If
        '-----
        If frmTranspCol_picmemid = picmemid Then
            transpcolFuncCalllwithpb1coord(e.X - pb1Left, e.Y - pb1Top)
        End If
        '-----
        If picmemid = frmPixelGetSet_picmemid AndAlso
        (drawPLA_DOT = PLA_DOT.Rect1LR Or
        drawPLA_DOT = PLA_DOT.Rect1UL Or
        drawPLA_DOT = PLA_DOT.AnotherPoint) Then
            frmPixelGetSet.drawLineORArea(e.X - pb1Left, e.Y - pb1Top)
        End If
        '-----
        If frmTranspCol_picmemid = picmemid Or frmPixelGetSet_picmemid = picmemid Then
            pb1DrawLeftClickDownON = True
        End If
    End Sub
    Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove
        If xywhRectDispON Then
            If rectMouseChangeON Then
                ' Panel1's position is added back because xywhRectChange_withMousePoint takes form
                ' coordinates.
                xywhRectChange_withMousePoint(e.X + Panel1.Left, e.Y + Panel1.Top)
            End If
        End If
        '-----
        If frmTranspCol_picmemid = picmemid Then
            transpcolMouseMoveinpb1coord(e.X - pb1Left, e.Y - pb1Top)
        End If
        '-----
        If frmPixelGetSet_picmemid >= 0 Then
            pixgetsetMouseMoveinpb1coord(e.X - pb1Left, e.Y - pb1Top)
        End If
    End Sub
    ''' <summary>
    ''' Turns a form coordinate into a zoomed image coordinate for the rectangle corner, clamped to
    ''' what can be seen. Left of or above the panel gives the first visible column or row. When the
    ''' image is larger than the panel, past its far edge gives the last visible column or row. When
    ''' the image is smaller, past the image's own end gives its last column or row.
    ''' </summary>
    Private Sub xywhRectChange_withMousePoint(xform As Integer, yform As Integer)
        If xform < Panel1.Left Then
            xim1mouse = -pb1Left
        ElseIf Panel1.Width <= pb1Width Then
            If xform > Panel1.Left + Panel1.Width - 1 Then
                xim1mouse = -pb1Left + Panel1.Width - 1
            Else
                xim1mouse = -pb1Left + (xform - Panel1.Left)
            End If
        Else
            If xform > Panel1.Left + pb1Width - 1 Then
                xim1mouse = pb1Width - 1
            Else
                xim1mouse = -pb1Left + (xform - Panel1.Left) 'same as above
            End If
        End If
        If yform < Panel1.Top Then
            yim1mouse = -pb1Top
        ElseIf Panel1.Height <= pb1Height Then
            If yform > Panel1.Top + Panel1.Height - 1 Then
                yim1mouse = -pb1Top + Panel1.Height - 1
            Else
                yim1mouse = -pb1Top + (yform - Panel1.Top)
            End If
        Else
            If yform > Panel1.Top + pb1Height - 1 Then
                yim1mouse = pb1Height - 1
            Else
                yim1mouse = -pb1Top + (yform - Panel1.Top)
            End If
        End If
        ' The last limit uses the bitmap's own size, not pb1Width.
        If xim1mouse >= pb1Width Then xim1mouse = pb1.Image.Width - 1
        If yim1mouse >= pb1Height Then yim1mouse = pb1.Image.Height - 1
        xywhRectChange(xim1mouse, yim1mouse)
    End Sub
    ''' <summary>
    ''' The checked radio button picks which corner moves. The upper-left corner moves with the
    ''' lower-right corner held fixed, and the lower-right corner moves with xRect and yRect held
    ''' fixed. Both also update the corner's colour swatch and its label text, in Japanese when
    ''' cultureCur is ja-JP.
    ''' </summary>
    Private Sub xywhRectChange(xzoom As Integer, yzoom As Integer)
        Dim xnew, ynew As Integer
        Dim i, r, g, b, alpha As Integer
        If frmRectSetting.rbUpperLeft.Checked Then
            xnew = ximfromzoom(xzoom)
            ynew = yimfromzoom(yzoom)
            i = ynew * Wimorg + xnew
            ' If the pixel cannot be read, the handler goes on. Components not yet read stay 0, so
            ' the swatch can show black or a partly read colour.
            Try
                With cbuf(picmemid)
                    r = .r(i) : g = .g(i) : b = .b(i) : alpha = .a(i)
                End With
            Catch ex As Exception
            End Try
            With frmRectSetting
                .lblCol1.BackColor = Color.FromArgb(255, r, g, b)
                If cultureCur = "ja-JP" Then
                    .rbUpperLeft.Text = "左上座標(" & xnew & "," & ynew & ")"
                Else
                    .rbUpperLeft.Text = "Upper Left(" & xnew & "," & ynew & ")"
                End If
            End With
            Dim xr2, yr2 As Integer 'rv2 連続呼び出しでsetRECT..OFF=TRUE,FALSEでは上位方向からも反映されない
            ' The lower-right corner is taken from the old values before xRect and yRect change.
            ' Example: xRect 10 and wRect 20 give xr2 29, and a new xnew of 15 then gives wRect
            ' 15.
            xr2 = xRect + wRect - 1
            yr2 = yRect + hRect - 1
            xRect = xnew : yRect = ynew : wRect = xr2 - xnew + 1 : hRect = yr2 - ynew + 1
            pb1.Refresh()
        End If
        If frmRectSetting.rbLowerRight.Checked Then
            xnew = ximfromzoom(xzoom)
            ynew = yimfromzoom(yzoom)
            i = ynew * Wimorg + xnew
            With cbuf(picmemid)
                r = .r(i) : g = .g(i) : b = .b(i) : alpha = .a(i)
            End With
            With frmRectSetting
                .lblCol2.BackColor = Color.FromArgb(255, r, g, b)
                If cultureCur = "ja-JP" Then
                    .rbLowerRight.Text = "右下座標(" & xnew & "," & ynew & ")"
                Else
                    .rbLowerRight.Text = "Lower Right(" & xnew & "," & ynew & ")"
                End If
            End With
            ' The size counts both corners. A corner left of or above xRect, yRect gives a zero
            ' or negative size, which setRectRegionPara flips.
            wRect = xnew - xRect + 1 : hRect = ynew - yRect + 1
            pb1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Ends mouse corner editing and fixes the rectangle. It unchecks both corner buttons, flips a
    ''' negative size, and writes the values to the dialog's text boxes. It then refreshes both
    ''' corner labels and colour swatches from cbuf.
    ''' </summary>
    Private Sub setRectRegionPara()
        If frmRectSetting_picmemid < 0 Then
            Exit Sub
        End If
        rectMouseChangeON = False
        With frmRectSetting
            Dim i, r, g, b, alpha As Integer
            If .rbUpperLeft.Checked Then .rbUpperLeft.Checked = False
            If .rbLowerRight.Checked Then .rbLowerRight.Checked = False
            ' A zero or negative width means the lower-right corner went left of xRect, so the box
            ' is flipped to cover both corners. Example: xRect 20 with wRect -5 puts the other
            ' corner at 14. The result is xRect 14 and wRect 7, which covers columns 14 to 20.
            If wRect <= 0 Then
                xRect = xRect + wRect - 1 : wRect = -wRect + 2
            End If
            If hRect <= 0 Then
                yRect = yRect + hRect - 1 : hRect = -hRect + 2
            End If
            ' setValuesOfRectSettingOFF is True exactly while the four boxes are written, and
            ' False again once they hold the final values.
            .setValuesOfRectSettingOFF = True
            .TextBox1.Text = xRect : .TextBox2.Text = yRect
            .TextBox3.Text = wRect : .TextBox4.Text = hRect
            .setValuesOfRectSettingOFF = False
            '----update display after imfuncs
            Dim xr2, yr2 As Integer 'rv2 連続呼び出しで
            xr2 = xRect + wRect - 1
            yr2 = yRect + hRect - 1
            If cultureCur = "ja-JP" Then
                .rbUpperLeft.Text = "左上座標(" & xRect & "," & yRect & ")"
                .rbLowerRight.Text = "右下座標(" & xr2 & "," & yr2 & ")"
            Else
                .rbUpperLeft.Text = "Upper Left(" & xRect & "," & yRect & ")"
                .rbLowerRight.Text = "Lower Right(" & xr2 & "," & yr2 & ")"
            End If

            ' The swatches are read from cbuf at index y * Wimorg + x for the upper-left and
            ' lower-right corners, using the flipped values.
            i = yRect * Wimorg + xRect
            With cbuf(picmemid)
                r = .r(i) : g = .g(i) : b = .b(i) : alpha = .a(i)
            End With
            .lblCol1.BackColor = Color.FromArgb(255, r, g, b)
            i = yr2 * Wimorg + xr2
            With cbuf(picmemid)
                r = .r(i) : g = .g(i) : b = .b(i) : alpha = .a(i)
            End With
            .lblCol2.BackColor = Color.FromArgb(255, r, g, b)
        End With
        Me.Refresh()
    End Sub
End Class
