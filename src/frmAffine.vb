''' <summary>
''' Rotates one picture window's image by an angle and lets the user restore the image as it was
''' before the first rotation. The angle can be typed into nudDegree or taken from a line the user
''' marks with two clicks on the picture, which setline, showline and the coordinate spinners turn
''' into degrees through setangle. imrAngleLineinPb1 draws that line over pb1 and its overlaid pb2
''' panes. Before each rotation, cbufpb1orgBackup keeps a copy of the unrotated pixels and names in
''' pb1org, which btnInitImBack writes back. The two flags exit_nudx1y1x2y2 and calcAngleON stop the
''' spinner handlers from reacting to values the code itself sets.
''' </summary>
Public Class frmAffine
    Dim picmemid As Integer
    ''' <summary>
    ''' Snapshot record for the picture window: its position in image pixels, its size, the ARGB
    ''' channel buffers and the naming fields, so that all of them can be restored together.
    ''' </summary>
    Public Structure PB
        Public left As Integer
        Public top As Integer
        Public width As Integer
        Public height As Integer
        Public picstate As Integer
        Public argbTransp As BGRACOL
        Public cbuf As ARGBBUF
        Public cbufON As Boolean
        Public picname As String
        Public pathname As String
        Public metext As String
    End Structure
    ''' <summary>
    ''' Holds the image from before the first rotation. cbufON stays True once it is filled, so
    ''' later rotations do not overwrite it.
    ''' </summary>
    Dim pb1org As PB

    Public isFirstPointClicked As Boolean = False
    Public showAngleLineON As Boolean = False
    Dim calcAngleON As Boolean = False
    ''' <summary>
    ''' While True, the four coordinate spinner handlers return at once, so that setting nudx2/nudy2
    ''' from code does not start a second angle calculation and repaint.
    ''' </summary>
    Dim exit_nudx1y1x2y2 As Boolean = False

    Private Sub frmAffine_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim pn As Integer
        ' The target picture slot comes from the shared frmAffine_picmemid. For example, picnum 0
        ' gives the title "IM01: Rotation".
        picmemid = frmAffine_picmemid
        pn = PicshowNew(picmemid).picnum
        If cultureCur = "ja-JP" Then
            Me.Text = "画像" & Format(pn + 1, "00") + "：回転処理"
        Else
            Me.Text = "IM" & Format(pn + 1, "00") + ": Rotation"
        End If
        pb1org.cbufON = False
        lbl1stPoint.BackColor = Color.LightSalmon
        lbl2ndPoint.BackColor = BackColor
    End Sub

    Private Sub frmAffine_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the backup buffers. The refresh erases the guide line, which was drawn straight
        ' onto the control surface. The shared id is then reset to -1.
        pb1org.cbuf.r = Nothing
        pb1org.cbuf.g = Nothing
        pb1org.cbuf.b = Nothing
        pb1org.cbuf.a = Nothing
        pb1org.cbufON = False
        If Not (PicshowNew(frmAffine_picmemid).pb1 Is Nothing) Then
            PicshowNew(frmAffine_picmemid).pb1.Refresh()
        End If
        frmAffine_picmemid = -1
    End Sub

    Private Sub btnEnd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnd.Click
        Me.Close()
    End Sub

    Private Sub btnExe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExe.Click
        Dim d As Double
        Dim fmnow As Cursor, pbnow As Cursor, frmnow As Cursor

        d = nudDegree.Value
        ' An angle of practically zero would only reallocate and rename the image, so it is
        ' skipped.
        If Math.Abs(d) < 0.0000000001 Then
            Exit Sub
        End If

        showAngleLineON = False

        fmnow = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor
        pbnow = PicshowNew(picmemid).Cursor
        PicshowNew(picmemid).Cursor = Cursors.WaitCursor
        frmnow = Cursor
        Cursor = Cursors.WaitCursor

        ' The backup must be taken before rotating. It also records the current display position
        ' on every run, even when the pixel copy already exists.
        cbufpb1orgBackup()

        ' cbuf is passed ByRef, so the shared slot ends up holding the newly allocated rotated
        ' arrays.
        pb1RotateArbit(d, cbuf(frmAffine_picmemid))

        ' The cursors are restored in the reverse order of the saves.
        Cursor = frmnow
        PicshowNew(picmemid).Cursor = pbnow
        frmImrMain.Cursor = fmnow
    End Sub

    ''' <summary>
    ''' Works as a two-click state machine. The first click puts both end points at the clicked
    ''' pixel, so the angle becomes 0 and the second label is highlighted. The second click fixes
    ''' the end point through showline and returns the highlight to the first label.
    ''' </summary>
    Public Sub setline(ByVal xpb1im As Integer, ByVal ypb1im As Integer)
        If isFirstPointClicked Then
            isFirstPointClicked = False
            showline(xpb1im, ypb1im)
            lbl1stPoint.BackColor = Color.LightSalmon
            lbl2ndPoint.BackColor = BackColor
            showAngleLineON = True
        Else
            isFirstPointClicked = True
            nudx1.Value = xpb1im
            nudy1.Value = ypb1im
            nudx2.Value = xpb1im
            nudy2.Value = ypb1im
            lbl1stPoint.BackColor = BackColor
            lbl2ndPoint.BackColor = Color.LightSalmon
            showAngleLineON = True
        End If
    End Sub

    ''' <summary>
    ''' Moves only the end point, and only between the two clicks, so the line follows the mouse.
    ''' The flag around it stops the spinner handler from running setangle a second time.
    ''' </summary>
    Public Sub showline(ByVal xpb1im As Integer, ByVal ypb1im As Integer)
        exit_nudx1y1x2y2 = True
        If isFirstPointClicked Then
            nudx2.Value = xpb1im
            nudy2.Value = ypb1im
            setangle()
            showAngleLineON = True
            PicshowNew(frmAffine_picmemid).pb1.Refresh()
        End If

        exit_nudx1y1x2y2 = False
    End Sub

    ''' <summary>
    ''' Measures the tilt of the line from whichever axis it lies closer to, so the result stays
    ''' within -45..45 degrees. For example, (10,10)→(20,15) gives dx=10, dy=5, tan=-0.5 and
    ''' -26.57°. (10,10)→(12,20) gives tan=2/10 and 11.31°. A line along either axis gives 0.
    ''' </summary>
    Private Sub setangle()
        Dim x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer
        Dim angleRad As Double
        Dim dx As Integer, dy As Integer
        Dim tanval As Double

        x1 = nudx1.Value
        y1 = nudy1.Value
        x2 = nudx2.Value
        y2 = nudy2.Value

        If x1 = x2 Then
            angleRad = 0.0
        ElseIf y1 = y2 Then
            angleRad = 0.0
        Else
            dx = x2 - x1
            dy = y2 - y1
            If Math.Abs(dx) >= Math.Abs(dy) Then
                tanval = -dy / dx
            Else
                tanval = dx / dy
            End If
            angleRad = Math.Atan(tanval)
        End If
        ' calcAngleON tells nudDegree_ValueChanged that this value was computed, so the line is
        ' kept instead of cleared.
        calcAngleON = True
        nudDegree.Value = angleRad * 180 / Math.PI
        calcAngleON = False
    End Sub

    Public Sub imrAngleLineinPb1(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If Not showAngleLineON Then
            Exit Sub
        End If

        Dim gr As Graphics
        Dim i As Integer
        Dim pb2id As Integer
        Dim px1 As Integer, py1 As Integer, px2 As Integer, py2 As Integer
        Dim Pen1 As New System.Drawing.Pen(Color.LightSalmon, 1)
        Dim Pen2 As New System.Drawing.Pen(Color.DarkBlue, 1)
        Dim draw_x1 As Integer, draw_y1 As Integer, draw_x2 As Integer, draw_y2 As Integer
        Dim pb2left As Integer, pb2top As Integer
        Dim dash As Single() = {3, 3}
        Dim draw_zoom As Integer, draw_zoomHalf As Integer

        Pen2.DashPattern = dash

        ' Maps image pixels to display pixels. A zoom above 1 enlarges and centres the point in
        ' the enlarged pixel: zoom 4, x=10 gives 42. A negative zoom means reduction by that
        ' factor with integer division: zoom -2, x=11 gives 5. Zoom 0 or 1 leaves the point
        ' unchanged.
        draw_zoom = PicshowNew(picmemid).pb1disp_zoom
        draw_zoomHalf = draw_zoom \ 2
        If draw_zoom > 1 Then
            If x1 <= x2 Then
                draw_x1 = x1 * draw_zoom
                draw_x1 += draw_zoomHalf
                draw_x2 = x2 * draw_zoom
                draw_x2 += draw_zoomHalf
            Else
                draw_x2 = x2 * draw_zoom
                draw_x2 += draw_zoomHalf
                draw_x1 = x1 * draw_zoom
                draw_x1 += draw_zoomHalf
            End If
            If y1 <= y2 Then
                draw_y1 = y1 * draw_zoom
                draw_y1 += draw_zoomHalf
                draw_y2 = y2 * draw_zoom
                draw_y2 += draw_zoomHalf
            Else
                draw_y2 = y2 * draw_zoom
                draw_y2 += draw_zoomHalf
                draw_y1 = y1 * draw_zoom
                draw_y1 += draw_zoomHalf
            End If
        ElseIf draw_zoom < 0 Then
            draw_zoom = -draw_zoom
            draw_x1 = x1 \ draw_zoom
            draw_y1 = y1 \ draw_zoom
            draw_x2 = x2 \ draw_zoom
            draw_y2 = y2 \ draw_zoom
        Else
            draw_x1 = x1
            draw_y1 = y1
            draw_x2 = x2
            draw_y2 = y2
        End If

        ' The line is drawn with CreateGraphics rather than into the image, so any Refresh wipes
        ' it until it is drawn again.
        With PicshowNew(picmemid)
            draw_x1 += .pb1Left
            draw_x2 += .pb1Left
            draw_y1 += .pb1Top
            draw_y2 += .pb1Top

            gr = .pb1.CreateGraphics
            gr.DrawLine(Pen1, draw_x1, draw_y1, draw_x2, draw_y2)
            ' A dashed dark-blue line is drawn over the solid salmon one, so the line shows on
            ' both light and dark pixels.
            gr.DrawLine(Pen2, draw_x1, draw_y1, draw_x2, draw_y2)
            gr.Dispose()

            ' The pb1 offset is removed again so that the per-pane conversion below starts from
            ' pb1 content coordinates.
            draw_x1 -= .pb1Left
            draw_x2 -= .pb1Left
            draw_y1 -= .pb1Top
            draw_y2 -= .pb1Top

            ' Index 0 of the Z-order is not used in this loop. Each pane's offset inside pb1 is
            ' subtracted, and its own left/top is added only when negative (clamped to at most 0).
            For i = 1 To .pb2Zordernum - 1
                pb2id = .pb2Zorder2pb2id(i)
                If pb2id >= 0 Then
                    pb2left = .pb2ltwh(pb2id).Left
                    pb2top = .pb2ltwh(pb2id).Top
                    If pb2left > 0 Then : pb2left = 0 : End If
                    If pb2top > 0 Then : pb2top = 0 : End If
                    px1 = draw_x1 - .pb2inpb1(pb2id).Left + pb2left
                    py1 = draw_y1 - .pb2inpb1(pb2id).Top + pb2top
                    px2 = draw_x2 - .pb2inpb1(pb2id).Left + pb2left
                    py2 = draw_y2 - .pb2inpb1(pb2id).Top + pb2top
                    gr = .pb2(pb2id).CreateGraphics()
                    gr.DrawLine(Pen1, px1, py1, px2, py2)
                    gr.DrawLine(Pen2, px1, py1, px2, py2)
                    gr.Dispose()
                End If
            Next
        End With
        Pen1.Dispose()
        Pen2.Dispose()
    End Sub

    Private Sub nudx1y1x2y2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudx1.ValueChanged, nudy1.ValueChanged, nudx2.ValueChanged, nudy2.ValueChanged
        If exit_nudx1y1x2y2 Then
            Exit Sub
        End If
        ' A manual edit of any coordinate recomputes the angle and repaints, which clears the old
        ' line.
        showAngleLineON = True
        setangle()
        PicshowNew(frmAffine_picmemid).pb1.Refresh()
    End Sub

    Private Sub nudDegree_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudDegree.ValueChanged
        ' Only a value typed by the user gets here with calcAngleON False. It cancels the clicked
        ' line and resets the click state to expect a first point.
        If Not calcAngleON Then
            showAngleLineON = False
            isFirstPointClicked = False
            lbl1stPoint.BackColor = Color.LightSalmon
            lbl2ndPoint.BackColor = BackColor
            PicshowNew(frmAffine_picmemid).pb1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Rotates buf in place and returns a negative code on failure: -65 when allocation fails, or
    ''' the result of imfromargbbuf. getrotwhoutLT supplies the rotated size. The pixels are rotated
    ''' into a temporary buffer, buf is reallocated to that size and filled with the whole result,
    ''' and a new bitmap is painted from it.
    ''' </summary>
    Public Function pb1RotateArbit(ByVal d As Double, ByRef buf As ARGBBUF) As Integer
        Dim cbufsizepb1Rotate As Integer, wrot As Integer, hrot As Integer
        Dim cbuftmp As ARGBBUF
        Dim wim As Integer, him As Integer
        Dim ret As Integer
        Dim strupd As String
        Dim strExt As String
        Dim fl As Integer
        Dim strEX As String
        Dim ImResolutionX As Integer, ImResolutionY As Integer
        Dim bmp As Bitmap
        Dim transp As Integer

        With PicshowNew(frmAffine_picmemid)
            wim = .Wimorg : him = .Himorg
            getrotwhoutLT(d, wim, him, wrot, hrot, .pb1disp_zoom, .Panel1.Width, .Panel1.Height, .pb1Left, .pb1Top)
        End With

        ' This is the upper index, so each channel gets wrot*hrot bytes. For example, a 100×50
        ' result gives indexes 0..4999.
        cbufsizepb1Rotate = wrot * hrot - 1

        strupd = "rot" & Double2String(d, 2)
        ' transp is 0 when "transparent" is chosen and 1 otherwise. imrRotateArbit receives it for
        ' the area outside the rotated image.
        If rbTransparent.Checked = True Then
            transp = 0
        Else
            transp = 1
        End If

        Try
            'allocate cbuftmp
            cbuftmp.a = New Byte(cbufsizepb1Rotate) {}
            cbuftmp.r = New Byte(cbufsizepb1Rotate) {}
            cbuftmp.g = New Byte(cbufsizepb1Rotate) {}
            cbuftmp.b = New Byte(cbufsizepb1Rotate) {}
        Catch ex As Exception
            cbuftmp.a = Nothing
            cbuftmp.r = Nothing
            cbuftmp.g = Nothing
            cbuftmp.b = Nothing
            strEX = ex.Message
            myMsgBox(strEX, MsgBoxStyle.OkOnly, APPNAME)
            ret = -65
            GoTo Errorpb1Rotate
        End Try

        ret = imrRotateArbit(d, transp, wim, him, buf, wrot, hrot, cbuftmp)
        ' The old channel arrays are released before the new size is allocated, so the old and new
        ' buffers are not both held at once.
        buf.a = Nothing
        buf.r = Nothing
        buf.g = Nothing
        buf.b = Nothing

        Try
            'allocate cbuf
            buf.a = New Byte(cbufsizepb1Rotate) {}
            buf.r = New Byte(cbufsizepb1Rotate) {}
            buf.g = New Byte(cbufsizepb1Rotate) {}
            buf.b = New Byte(cbufsizepb1Rotate) {}
        Catch ex As Exception
            buf.a = Nothing
            buf.r = Nothing
            buf.g = Nothing
            buf.b = Nothing
            strEX = ex.Message
            myMsgBox(strEX, MsgBoxStyle.OkOnly, APPNAME)
            ret = -65
            GoTo Errorpb1Rotate
        End Try

        With PicshowNew(picmemid)
            ' The size is updated before the bitmap is rebuilt, because the zoom conversions and
            ' the new Bitmap both read Wimorg/Himorg.
            .Wimorg = wrot : .Himorg = hrot
            ret = cbuf_roi(cbuftmp, buf, wrot, hrot, 0, 0, wrot, hrot)
            cbuftmp.a = Nothing
            cbuftmp.r = Nothing
            cbuftmp.g = Nothing
            cbuftmp.b = Nothing

            .pb1Width = .wim2zoom(.Wimorg)
            .pb1Height = .him2zoom(.Himorg)
            .WHformaxSet(.pb1Width, .pb1Height)
            'ResolutionX & Y
            With .pb1.Image
                ' The resolution is read before the old image is disposed, and it is then carried
                ' over to the new 32bpp bitmap.
                ImResolutionX = .HorizontalResolution
                ImResolutionY = .VerticalResolution
                .Dispose()
            End With
            bmp = New Bitmap(.Wimorg, .Himorg, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            bmp.SetResolution(ImResolutionX, ImResolutionY)
            .pb1.Image = bmp
            fl = imfromargbbuf(.pb1.Image, 0, 0, .Wimorg, .Himorg, buf, .argbTranspPb1)
            If fl < 0 Then
                If cultureCur = "ja-JP" Then
                    strupd = "メモリエラーです。"
                    myMsgBox(strupd, MsgBoxStyle.OkOnly, APPNAME)
                Else
                    strupd = "Memory Error"
                    myMsgBox(strupd, MsgBoxStyle.OkOnly, APPNAME)
                End If
                ' If painting fails, the whole picture window is shut down and its slot is marked
                ' -2, not left half-rotated.
                .TerminatePicshowNew()
                Me.Close()
                PicshowNewLoaded(picmemid) = -2
                Return (fl)
            Else
                ' The "rot" suffix is added both to the display name and to the file name before
                ' its extension, so a saved result gets a distinct name.
                .picname = .picname & strupd
                strExt = fnExtension(.pathname)
                .pathname = fnDelExtension(.pathname) & strupd & "." & strExt
                .metext = .picname & " (" & Format(.Wimorg, "0") & "," & Format(.Himorg, "0") & ")"
                .picstate = 1
                If picmemid = curImdisp.picmemid_in Then
                    frmImrMain.tbImInFN.Text = .picname
                End If
                .pb1RotatedON = True
                .resize_sub()
                .pb1.Refresh()
                Return (fl)
            End If
        End With

Errorpb1Rotate:
        Return (ret)

    End Function

    Private Sub btnInitImBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInitImBack.Click
        Dim cursorold As Cursor
        Dim bmp As Bitmap
        Dim cbufsize As Integer, wRestore As Integer, hRestore As Integer, ImResolutionX As Single, ImResolutionY As Single
        Dim fl As Integer
        Dim strEX As String
        Dim strupd As String

        ' Does nothing until a rotation has stored a backup.
        If Not pb1org.cbufON Then
            Exit Sub
        End If

        cursorold = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor

        bmp = PicshowNew(picmemid).pb1.Image
        With pb1org
            wRestore = .width : hRestore = .height
            With bmp
                ImResolutionX = .HorizontalResolution
                ImResolutionY = .VerticalResolution
                ' The old image is disposed only after its resolution has been copied, and it is
                ' replaced at once so that pb1 never holds a disposed image.
                bmp.Dispose()
            End With
            bmp = New Bitmap(wRestore, hRestore, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            bmp.SetResolution(ImResolutionX, ImResolutionY)
            PicshowNew(picmemid).pb1.Image = bmp

            'allocate cbufpb1orig
            With cbuf(picmemid)
                .a = Nothing : .r = Nothing : .g = Nothing : .b = Nothing
                cbufsize = wRestore * hRestore - 1

                Try
                    .a = New Byte(cbufsize) {} : .r = New Byte(cbufsize) {} : .g = New Byte(cbufsize) {} : .b = New Byte(cbufsize) {}
                Catch ex As Exception
                    .a = Nothing : .r = Nothing : .g = Nothing : .b = Nothing
                    strEX = ex.Message
                    myMsgBox(strEX, MsgBoxStyle.OkOnly, APPNAME)
                    ' The pixels are gone, so the window ends as on the memory error below.
                    PicshowNew(picmemid).TerminatePicshowNew()
                    Me.Close()
                    PicshowNewLoaded(picmemid) = -2
                    frmImrMain.Cursor = cursorold
                    Exit Sub
                End Try
            End With

            'Set Original cbufs
            With PicshowNew(picmemid)
                .Wimorg = wRestore : .Himorg = hRestore
                ' The backup is copied into the shared buffer and also painted, but pb1org keeps
                ' its own copy. This lets the restore be repeated and later rotations still start
                ' from the same original.
                fl = cbuf_roi(pb1org.cbuf, cbuf(picmemid), wRestore, hRestore, 0, 0, wRestore, hRestore)

                fl = imfromargbbuf(.pb1.Image, 0, 0, wRestore, hRestore, pb1org.cbuf, .argbTranspPb1)
                If fl < 0 Then
                    If cultureCur = "ja-JP" Then
                        strupd = "メモリエラーです。"
                        myMsgBox(strupd, MsgBoxStyle.OkOnly, APPNAME)
                    Else
                        strupd = "Memory Error"
                        myMsgBox(strupd, MsgBoxStyle.OkOnly, APPNAME)
                    End If
                    .TerminatePicshowNew()
                    Me.Close()
                    PicshowNewLoaded(picmemid) = -2
                    frmImrMain.Cursor = cursorold
                    Exit Sub
                Else
                    .pb1Width = .wim2zoom(.Wimorg)
                    .pb1Height = .him2zoom(.Himorg)
                    ' The position is converted back from the stored image coordinates through the
                    ' current zoom, so the restore stays correct if the zoom changed after the
                    ' rotation.
                    .pb1Left = .xim2zoom(pb1org.left)
                    .pb1Top = .yim2zoom(pb1org.top)
                    .WHformaxSet(.pb1Width, .pb1Height)
                    .picname = pb1org.picname : .pathname = pb1org.pathname : .metext = pb1org.metext : .picstate = pb1org.picstate
                    If picmemid = curImdisp.picmemid_in Then
                        frmImrMain.tbImInFN.Text = .picname
                    End If
                    .pb1RotatedON = True
                    .resize_sub()
                    With PicshowNew(picmemid)
                        .pb1.Refresh()
                    End With

                End If

            End With
            ' Any guide line is dropped and the click state starts over from the first point.
            showAngleLineON = False
            isFirstPointClicked = False
            lbl1stPoint.BackColor = Color.LightSalmon
            lbl2ndPoint.BackColor = BackColor
        End With
        frmImrMain.Cursor = cursorold
    End Sub
    Private Sub cbufpb1orgBackup()
        Dim cursorold As Cursor
        Dim bmp As Image
        Dim cbufsize, fl As Integer
        Dim strEX As String

        bmp = PicshowNew(picmemid).pb1.Image

        With PicshowNew(picmemid)
            ' The display offset is converted to image pixels on every call, before the cbufON
            ' check, so the position is refreshed even when the pixels are already saved.
            pb1org.left = .ximfromzoom(.pb1Left)
            pb1org.top = .yimfromzoom(.pb1Top)
        End With

        If pb1org.cbufON Then
            Exit Sub
        End If

        cursorold = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor

        'pb1org.cbuf transp
        With pb1org
            ' The size is taken from the image currently shown, which is the one about to be
            ' rotated.
            .width = bmp.Width
            .height = bmp.Height
            cbufsize = .width * .height - 1
            Try
                .cbuf.r = New Byte(cbufsize) {} : .cbuf.g = New Byte(cbufsize) {} : .cbuf.b = New Byte(cbufsize) {} : .cbuf.a = New Byte(cbufsize) {}
            Catch ex As Exception
                .cbuf.r = Nothing : .cbuf.g = Nothing : .cbuf.b = Nothing : .cbuf.a = Nothing
                strEX = ex.Message
                myMsgBox(strEX, MsgBoxStyle.OkOnly, APPNAME)
                Exit Sub
            End Try
            'save wih(org) & cbuf
            fl = im2argbbuf(bmp, 0, 0, .width, .height, .cbuf, .argbTransp)
            .picname = PicshowNew(picmemid).picname
            .pathname = PicshowNew(picmemid).pathname
            .metext = PicshowNew(picmemid).metext
            .picstate = PicshowNew(picmemid).picstate
        End With

        ' A failed capture leaves cbufON False and frees the arrays, so the restore button stays a
        ' no-op and the next rotation tries again.
        If fl >= 0 Then
            pb1org.cbufON = True
        Else
            pb1org.cbufON = False
            pb1org.cbuf.r = Nothing : pb1org.cbuf.g = Nothing : pb1org.cbuf.b = Nothing : pb1org.cbuf.a = Nothing
        End If

        frmImrMain.Cursor = cursorold

    End Sub
End Class
