' Crops an image into a new picture window, promotes an overlay to its own window, and manages the
' overlay picture boxes (pb21 to pb210) that float over the base picture box pb1. Each overlay's
' position is kept in three forms: pb2ltwh holds Panel1 coordinates, pb2inpb1 holds the offset
' from pb1's top-left corner, and pb2iminpb1im holds that offset in unzoomed image pixels.
' Dragging or panning updates these together, and mouse-up snaps them back to the zoom grid. Paste
' depends on an earlier copy setting imrGraphicModule.picmemidCopy, and overlay ids come from the
' z-order tables filled by getnewpb2id.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form

#Region "Function: generateTrimmedImage 画像のトリミング"
    ''' <summary>
    ''' Cuts the rectangle (xRect,yRect,wRect,hRect) out of the cbuf of picmemidin into a newly
    ''' created picture window and shows it with this form's overlays merged in. Returns the new
    ''' picmemid, -1 for a bad or unloaded input, -66 when no slot is free, or the failing helper's
    ''' negative status.
    ''' </summary>
    Private Function generateTrimmedImage(ByVal picmemidin As Integer) As Integer
        If picmemidin < 0 Then
            Return -1
        End If
        If imrModule.PicshowNewLoaded(picmemidin) < 0 Then    'Check Picshow is loaded for picmemidin
            Return -1
        End If
        Dim Wimorg As Integer, Himorg As Integer
        With imrModule.PicshowNew(picmemidin)
            Wimorg = .Wimorg : Himorg = .Himorg
        End With
        ' The flag is False only when the rectangle covers the whole image, e.g. a 640x480 image
        ' with wRect=640 and hRect=480, and True for a 320x240 crop of it.
        If Wimorg = wRect And Himorg = hRect Then
            imTrimmingForSaveOrNewImON = False
        Else
            imTrimmingForSaveOrNewImON = True
        End If

        Dim picnumnext As Integer = imrModule.Picnumnext
        ' The slot for the next picture number is looked up before anything is created, so a
        ' negative result can return -66 with nothing to undo.
        Dim picmemidnext As Integer = imrModule.picnum2picmemid_get(picnumnext)
        If picmemidnext < 0 Then
            Return -66
        End If

        Dim pathnameNew As String = imrModule.PicshowNew(picmemidin).pathname
        ' The new name is the old name without its extension, then "wh", width, "x" and height,
        ' then the old extension; a 320x240 crop adds "wh320x240".
        pathnameNew = imrfnstrModule.fnDelExtension(pathnameNew) & "wh" & wRect & "x" & hRect & "." & imrfnstrModule.fnExtension(pathnameNew)
        Dim status As Integer = imrModule.picshowNewandRGB(pathnameNew, wRect, hRect, imrModule.PicSt.outputimage)
        If status < 0 Then
            ' The reserved slot is released by unmapping it (-1) and marking it unloaded (-2) so
            ' later lookups do not treat it as a live window.
            imrModule.Picmemid2Picnum(picmemidnext) = -1 : imrModule.PicshowNewLoaded(picmemidnext) = -2 : Return status
        End If
        '---From cbuf[picmemidin] to cbuf[picmemidnext], draw partial image specified by (xRect,yRect,wRect,hRect) from cbuf[picmemidin]
        status = imrDLLcallModule.cbuf_roi(cbuf(picmemidin), cbuf(picmemidnext), Wimorg, Himorg, xRect, yRect, wRect, hRect)
        ' The new window already exists at this point, so it is terminated, closed and cleared
        ' before the slot is released.
        If status < 0 Then
            imrModule.PicshowNew(picmemidnext).TerminatePicshowNew()
            imrModule.PicshowNew(picmemidnext).Close()
            imrModule.PicshowNew(picmemidnext) = Nothing
            imrModule.Picmemid2Picnum(picmemidnext) = -1 : imrModule.PicshowNewLoaded(picmemidnext) = -2 : Return status
        End If

        'Display cbuf[picmemidnext] at pb1 for (picmemidnext)
        Dim bm As New Bitmap(wRect, hRect, Imaging.PixelFormat.Format32bppArgb)
        ' The new bitmap takes its DPI from the pb1 image of slot picmemid so both images have the
        ' same resolution.
        With imrModule.PicshowNew(picmemid).pb1.Image
            bm.SetResolution(.HorizontalResolution, .VerticalResolution)
        End With
        imrModule.PicshowNew(picmemidnext).pb1.Image = bm
        With imrModule.PicshowNew(picmemidnext).pb1
            ' Fills the fresh 32bpp bitmap from the cropped buffer, with argbTranspPb1 of the new
            ' window as the transparency colour.
            status = imrGraphicModule.imfromargbbuf(.Image, 0, 0, wRect, hRect, cbuf(picmemidnext), imrModule.PicshowNew(picmemidnext).argbTranspPb1)
        End With
        If status < 0 Then
            imrModule.PicshowNew(picmemidnext).TerminatePicshowNew()
            imrModule.PicshowNew(picmemidnext).Close()
            imrModule.PicshowNew(picmemidnext) = Nothing
            imrModule.Picmemid2Picnum(picmemidnext) = -1 : imrModule.PicshowNewLoaded(picmemidnext) = -2 : Return status
        End If

        ' MergePb2intoPb1 is given the new bitmap, and the pb1 image is then read back into cbuf
        ' so the buffer holds the same pixels as the display, including anything that call drew.
        bm = imrModule.PicshowNew(picmemidnext).pb1.Image
        MergePb2intoPb1(bm)
        With imrModule.PicshowNew(picmemidnext)
            status = imrGraphicModule.im2argbbuf(.pb1.Image, 0, 0, wRect, hRect, cbuf(picmemidnext), .argbTranspPb1)
            .pb1.Visible = True
            .Visible = True
            .picstate = imrModule.PicSt.procimage
        End With
        ' The slot is marked loaded (1) only after every step has succeeded.
        imrModule.PicshowNewLoaded(picmemidnext) = 1
        Return picmemidnext
    End Function
#End Region
#Region "Function: generate Pb1 fromm Pb2 for PicshowNew"
    '--- Returns the new picmemid for new pb1 generated from pb2
    Private Function generatePb1fromPb2(ByVal picmemidin As Integer, ByVal pb2id As Integer) As Integer
        ' Uses the overlay bitmap's own size for the new window and its buffer, so the new window
        ' matches the overlay pixel for pixel.
        If picmemidin < 0 Or pb2id < 0 Then
            Return -1
        End If
        If imrModule.PicshowNewLoaded(picmemidin) < 0 Then    'Check Picshow is loaded for picmemidin
            Return -1
        End If
        Dim Wimorg As Integer, Himorg As Integer
        With imrModule.PicshowNew(picmemidin).pb2(pb2id).Image
            Wimorg = .Width : Himorg = .Height
        End With
        Dim picnumnext As Integer = imrModule.Picnumnext
        Dim picmemidnext As Integer = imrModule.picnum2picmemid_get(picnumnext)
        If picmemidnext < 0 Then
            Return -66
        End If
        Dim pathnameNew As String = imrModule.PicshowNew(picmemid).pb2pathname(pb2id)
        Dim status As Integer = imrModule.picshowNewandRGB(pathnameNew, Wimorg, Himorg, imrModule.PicSt.outputimage)
        If status < 0 Then
            imrModule.Picmemid2Picnum(picmemidnext) = -1 : imrModule.PicshowNewLoaded(picmemidnext) = -2 : Return status
        End If
        ' Cloning gives the new window its own bitmap, so later edits to the overlay do not change
        ' it.
        imrModule.PicshowNew(picmemidnext).pb1.Image = imrModule.PicshowNew(picmemidin).pb2(pb2id).Image.Clone()
        With imrModule.PicshowNew(picmemidnext)
            status = imrGraphicModule.im2argbbuf(.pb1.Image, 0, 0, Wimorg, Himorg, cbuf(picmemidnext), .argbTranspPb1)
            .pb1.Visible = True
            .Visible = True
            .picstate = imrModule.PicSt.procimage
        End With
        imrModule.PicshowNewLoaded(picmemidnext) = 1
        Return picmemidnext
    End Function
#End Region
#Region "Function: get a new pb2 id and register it to pb2ZorderfromPb2id array"
    '--- Returns a new pb2 id and register it to pb2ZorderfromPb2id array
    Private Function getnewpb2id() As Integer
        ' Scans ids 1..PB2MAX for the first free one (negative z-order), gives it the next z-order
        ' number and records the reverse map. Example: with ids 1 and 2 holding orders 1 and 2 and
        ' pb2Zordernum=3, id 3 gets order 3 and the counter becomes 4. Order 0 is never assigned,
        ' which is why other loops run from 1 to pb2Zordernum-1. Returns -1 when every id is
        ' taken.
        For i As Integer = 1 To PB2MAX
            If pb2ZorderfromPb2id(i) < 0 Then
                pb2ZorderfromPb2id(i) = pb2Zordernum
                pb2Zorder2pb2id(pb2Zordernum) = i : pb2Zordernum = pb2Zordernum + 1
                Return i
            End If
        Next
        Return -1   '--- not available for a new pb2 id
    End Function
#End Region
#Region "Handlers: pb2_MouseDown, pb2_MouseMove, pb2_MouseUp, pb2_MouseLeave"
    ''' <summary>
    ''' Records which overlay was pressed and where, for the drag or pan done in pb2_MouseMove, and
    ''' then passes left clicks to whichever tool form targets this window.
    ''' </summary>
    Private Sub pb2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb210.MouseDown, pb29.MouseDown, pb28.MouseDown, pb27.MouseDown, pb26.MouseDown, pb25.MouseDown, pb24.MouseDown, pb23.MouseDown, pb22.MouseDown, pb21.MouseDown
        Dim pb As Windows.Forms.PictureBox = CType(sender, Windows.Forms.PictureBox)
        Dim namepb As String = pb.Name
        ' Extracts the number after "pb2" from the control name: for "pb210", InStr gives 1 and
        ' Len gives 5, so Right takes 5-1-2=2 characters, "10"; for "pb23" it takes 1, "3".
        namepb = VB.Right(namepb, VB.Len(namepb) - InStr(namepb, "pb2") - 2)
        pb2id_curMDown = Val(namepb)
        pb1_isActive = False
        ' The point is shifted by the difference between the control's actual position and the
        ' stored pb2ltwh position, using the id from the last mouse move.
        Dim xim As Integer = e.X + pb2(pb2id_curMMove).Left - pb2ltwh(pb2id_curMMove).Left
        Dim yim As Integer = e.Y + pb2(pb2id_curMMove).Top - pb2ltwh(pb2id_curMMove).Top
        If e.Button = MouseButtons.Left Then
            isLeftMousebtnDownPB2i = True
        End If
        If e.Button = MouseButtons.Right Then  'Right button Mousedown
            isRightMousebtnDownPB2i = True
            ' A right press saves pb1's current offset and the press point in Panel1 coordinates;
            ' MouseMove pans pb1 by the distance from this point.
            pb1leftMdown = pb1Left
            pb1topMdown = pb1Top
            xpb1RightMdowninPanel1 = xim + pb2ltwh(pb2id_curMDown).Left
            ypb1RightMdowninPanel1 = yim + pb2ltwh(pb2id_curMDown).Top
        End If
        '********* WB setting by WB Pixels **********
        Dim xpb2im As Integer = ximfromzoom(xim) : Dim ypb2im As Integer = yimfromzoom(yim)
        Dim wimpb2 As Integer, himpb2 As Integer
        With pb2(pb2id_curMDown).Image
            wimpb2 = .Width : himpb2 = .Height
        End With
        ' dimpb2 is the last index, not the length: a 100x50 overlay gives 4999, so each channel
        ' array holds 5000 elements.
        Dim dimpb2 As Integer = wimpb2 * himpb2 - 1
        ' The press point in Panel1 coordinates and the overlay's starting position are the fixed
        ' origin that MouseMove measures each drag from.
        xMdown2 = xim + pb2ltwh(pb2id_curMDown).Left : yMdown2 = yim + pb2ltwh(pb2id_curMDown).Top
        pb2leftMdown = pb2ltwh(pb2id_curMDown).Left : pb2topMdown = pb2ltwh(pb2id_curMDown).Top
        If frmRectSetting_picmemid = picmemid Then
            setRectRegionPara()
        End If

        With My.Forms.frmImrMain
            Dim status As Integer
            ' White balance is sampled only for a left press while the main form is in pixel-based
            ' white-balance mode with clicking enabled.
            If isLeftMousebtnDownPB2i And .imProcType = frmImrMain.IPTYPE.WHITEBALANCE And .rbWBPixels.Checked And .WBClickON Then
                Dim argbpb2 As imrGraphicModule.ARGBBUF
                Dim argbTransp_tmp As imrGraphicModule.BGRACOL
                Try
                    With argbpb2
                        ReDim .a(dimpb2) : ReDim .r(dimpb2) : ReDim .g(dimpb2) : ReDim .b(dimpb2)
                    End With
                Catch ex As Exception
                    With argbpb2
                        .a = Nothing : .r = Nothing : .g = Nothing : .b = Nothing
                    End With
                    imrModule.myMsgBox(ex.Message, VB.MsgBoxStyle.OkOnly, imrModule.APPNAME) : Return
                End Try
                With pb2(pb2id_curMDown)
                    imrGraphicModule.im2argbbuf(.Image, 0, 0, wimpb2, himpb2, argbpb2, argbTransp_tmp)
                End With
                '--- Calculate avWBSet[0 <= 255] for the selected pixels in the pb2(pb2id_curMDown)
                status = imrDLLcallModule.imrpixvalav(.nudWBPixels.Value, argbpb2, xpb2im, ypb2im, wimpb2, himpb2)
                ' The four channel arrays can be large (one entry per pixel), so they are dropped
                ' as soon as the average has been taken.
                With argbpb2
                    .a = Nothing : .r = Nothing : .g = Nothing : .b = Nothing
                End With
            End If
        End With


        ' In target-colour mode the picked colour comes from the overlay's own bitmap; otherwise,
        ' if the transparency form targets this window and is not in MovePicBox mode, the click is
        ' passed on in pb1 coordinates (Panel1 point minus pb1Left/pb1Top).
        If imrModule.frmTranspCol_picmemid >= 0 And isLeftMousebtnDownPB2i Then
            If My.Forms.frmTranspCol.rbTargetCol.Checked Then
                'Get Pixel color in Picbox2 from mouse emmiting point
                Dim colpb2 As Color = imrGraphicModule.imrGetPixel(pb2(pb2id_curMDown).Image, xpb2im, ypb2im)
                SetColforTragetCol(xpb2im, ypb2im, colpb2)
            Else
                If imrModule.frmTranspCol_picmemid = picmemid Then
                    If My.Forms.frmTranspCol.transpColCase = imrModule.TRACOL.MovePicBox Then
                        'Do nothing
                    Else
                        transpcolFuncCalllwithpb1coord(xim + pb2ltwh(pb2id_curMDown).Left - pb1Left, yim + pb2ltwh(pb2id_curMDown).Top - pb1Top)
                    End If
                End If
            End If
        End If

        If picmemid = imrModule.frmPixelGetSet_picmemid Then
            If imrModule.drawPLA_DOT = imrModule.PLA_DOT.Rect1LR Or imrModule.drawPLA_DOT = imrModule.PLA_DOT.Rect1UL Or imrModule.drawPLA_DOT = imrModule.PLA_DOT.AnotherPoint Then
                My.Forms.frmPixelGetSet.drawLineORArea(xim + pb2ltwh(pb2id_curMDown).Left - pb1Left, yim + pb2ltwh(pb2id_curMDown).Top - pb1Top)
            End If
        End If

        ' The affine form gets the click as an unzoomed image pixel of pb1.
        If imrModule.frmAffine_picmemid >= 0 And isLeftMousebtnDownPB2i Then
            Dim xfom As Integer = ximfromzoom(xim + pb2ltwh(pb2id_curMMove).Left - pb1Left)
            Dim yfom As Integer = yimfromzoom(yim + pb2ltwh(pb2id_curMMove).Top - pb1Top)
            My.Forms.frmAffine.setline(xfom, yfom)
        End If
        If imrModule.frmTranspCol_picmemid = picmemid Or imrModule.frmPixelGetSet_picmemid = picmemid Then
            pb1DrawLeftClickDownON = True
        End If
        pb2(pb2id_curMDown).Refresh()
    End Sub

    ''' <summary>
    ''' Clearing both flags when the pointer leaves an overlay stops any drag or pan, so later moves
    ''' over it do nothing until a new press.
    ''' </summary>
    Private Sub pb2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb210.MouseLeave, pb29.MouseLeave, pb28.MouseLeave, pb27.MouseLeave, pb26.MouseLeave, pb25.MouseLeave, pb24.MouseLeave, pb23.MouseLeave, pb22.MouseLeave, pb21.MouseLeave
        isLeftMousebtnDownPB2i = False  'Reset Left mouse button down flag for pb2id_curMDown
        isRightMousebtnDownPB2i = False
    End Sub

    '--- Modify the location of the moving pb2(pb2id_curMMove) and its PB2LEFTTOP['in pb1' and 'in pb1im'] with its LTWH -----
    Private Sub pb2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb210.MouseMove, pb29.MouseMove, pb28.MouseMove, pb27.MouseMove, pb26.MouseMove, pb25.MouseMove, pb24.MouseMove, pb23.MouseMove, pb22.MouseMove, pb21.MouseMove
        ' These Static values persist between calls and are shared by all ten overlays; they let a
        ' move that does not change the drag offset skip repositioning and repainting.
        Static xdif2old As Integer, ydif2old As Integer

        Dim pb As Windows.Forms.PictureBox = CType(sender, Windows.Forms.PictureBox)
        If pb Is Nothing Then : Exit Sub : End If

        Dim namepb As String = pb.Name
        namepb = VB.Right(namepb, VB.Len(namepb) - InStr(namepb, "pb2") - 2)
        ' This id is also read by pb2_MouseDown, so the hovered overlay must be recorded here
        ' before a press.
        pb2id_curMMove = Val(namepb)
        Dim xcur2 As Integer = e.X + pb2(pb2id_curMMove).Left - pb2ltwh(pb2id_curMMove).Left
        Dim ycur2 As Integer = e.Y + pb2(pb2id_curMMove).Top - pb2ltwh(pb2id_curMMove).Top

        Dim xim As Integer = ximfromzoom(xcur2) : Dim yim As Integer = yimfromzoom(ycur2)
        '********* Show each pixel color in Cbuf[picmemid] and calculate averaged rgb values **********
        Dim colpb2 As Color = imrGraphicModule.imrGetPixel(pb2(pb2id_curMMove).Image, xim, yim)
        showColatMouseforImrMain(xim, yim, colpb2)

        If imrModule.frmTranspCol_picmemid >= 0 Then
            ' Colour under the cursor goes to the target-colour display in target-colour mode, or
            ' when the transparency form works on this same overlay; otherwise it is reported in
            ' pb1 coordinates.
            If My.Forms.frmTranspCol.rbTargetCol.Checked Or (imrModule.frmTranspCol_picmemid = picmemid And My.Forms.frmTranspCol.pb2id = pb2id_curMMove) Then
                showColatMouseforTragetCol(xim, yim, colpb2)
            Else
                If imrModule.frmTranspCol_picmemid = picmemid Then
                    Dim xpb1 As Integer = xcur2 + pb2ltwh(pb2id_curMMove).Left - pb1Left
                    Dim ypb1 As Integer = ycur2 + pb2ltwh(pb2id_curMMove).Top - pb1Top
                    showColatMouseforTragetColinPb1Coord(xpb1, ypb1)
                End If
            End If
        End If

        Dim xim2 As Integer, yim2 As Integer
        Dim xdif2 As Integer, ydif2 As Integer
        Dim newleft2 As Integer, newtop2 As Integer
        Dim leftx As Integer, rightx As Integer, upy As Integer, downy As Integer
        Dim pb2id As Integer

        If isLeftMousebtnDownPB2i Then
            ' Left-drag moves the overlay unless the transparency form targets this window in a
            ' mode other than MovePicBox, where the drag is used for pixel editing instead.
            If imrModule.frmTranspCol_picmemid <> picmemid OrElse My.Forms.frmTranspCol.transpColCase = imrModule.TRACOL.MovePicBox Then
                xim2 = xcur2 + pb2ltwh(pb2id_curMMove).Left : yim2 = ycur2 + pb2ltwh(pb2id_curMMove).Top       'Destination point for moving
                xdif2 = xim2 - xMdown2 : ydif2 = yim2 - yMdown2
                If xdif2 <> xdif2old Or ydif2 <> ydif2old Then
                    '--- Avoiding pb1 should not be out of Panel1 clientarea.
                    Dim abovezoomgrid As Integer = 1
                    If pb1disp_zoom > 0 Then : abovezoomgrid = pb1disp_zoom : End If
                    leftx = -pb2ltwh(pb2id_curMMove).Width + pb1Left + abovezoomgrid
                    rightx = pb1Width + pb1Left - abovezoomgrid
                    upy = -pb2ltwh(pb2id_curMMove).Height + pb1Top + abovezoomgrid
                    downy = pb1Height + pb1Top - abovezoomgrid
                    xdif2old = xdif2 : ydif2old = ydif2
                    newleft2 = pb2leftMdown + xdif2
                    If newleft2 < leftx Then : newleft2 = leftx : End If
                    If newleft2 > rightx Then : newleft2 = rightx : End If
                    newtop2 = pb2topMdown + ydif2
                    If newtop2 < upy Then : newtop2 = upy : End If
                    If newtop2 > downy Then : newtop2 = downy : End If
                    ' All three position records are updated together; the image-pixel form is
                    ' what mouse-up uses to snap the overlay back to the zoom grid.
                    pb2ltwh(pb2id_curMMove).Left = newleft2 : pb2ltwh(pb2id_curMMove).Top = newtop2
                    pb2inpb1(pb2id_curMMove).Left = newleft2 - pb1Left     'Calculate the moving pb2(pb2id_curMMove).Left_in_pb1
                    pb2iminpb1im(pb2id_curMMove).Left = ximfromzoom(pb2inpb1(pb2id_curMMove).Left)
                    pb2inpb1(pb2id_curMMove).Top = newtop2 - pb1Top
                    pb2iminpb1im(pb2id_curMMove).Top = yimfromzoom(pb2inpb1(pb2id_curMMove).Top)
                    pb1.Refresh()   'Clear pb1 to move the currenrt pb2 to pb2MMove image data drawn on pb1 by DrawImage of GDI+
                End If
            End If
        End If

        If isRightMousebtnDownPB2i Then
            xim2 = xcur2 + pb2ltwh(pb2id_curMMove).Left : yim2 = ycur2 + pb2ltwh(pb2id_curMMove).Top       'Destination point for moving
            xdif2 = xim2 - xMdown2 : ydif2 = yim2 - yMdown2
            ' A right-drag of more than 2 pixels on either axis sets CancelContextMenuStrip2ON,
            ' marking the press as a drag rather than a click.
            If Math.Abs(xdif2) > 2 Or Math.Abs(ydif2) > 2 Then : CancelContextMenuStrip2ON = True : End If
            If xdif2 <> xdif2old Or ydif2 <> ydif2old Then
                xdif2old = xdif2 : ydif2old = ydif2
                'Fix limits for the movement of pb1
                If pb1Width < Panel1.Width Then
                    leftx = 0
                Else
                    leftx = -pb1Width + Panel1.Width
                End If
                rightx = 0
                If pb1Height < Panel1.Height Then
                    upy = 0
                Else
                    upy = -pb1Height + Panel1.Height
                End If
                downy = 0

                'Make pb1 move the amount (xdif,ydif)=(xim2-xMdown,yim2-yMdwn)
                pb1Left = pb1leftMdown + xdif2
                If pb1Left < leftx Then : pb1Left = leftx : End If
                If pb1Left > rightx Then : pb1Left = rightx : End If
                pb1Top = pb1topMdown + ydif2
                If pb1Top < upy Then : pb1Top = upy : End If
                If pb1Top > downy Then : pb1Top = downy : End If

                pb1.Refresh()
                ' Overlays follow the pan by re-adding pb1's new offset to their pb1-relative
                ' positions, walking z-orders 1..pb2Zordernum-1 and skipping negative ids.
                For i As Integer = 1 To pb2Zordernum - 1
                    pb2id = pb2Zorder2pb2id(i)
                    If pb2id >= 0 Then
                        pb2ltwh(pb2id).Left = pb2inpb1(pb2id).Left + pb1Left
                        pb2ltwh(pb2id).Top = pb2inpb1(pb2id).Top + pb1Top
                    End If
                Next
                imrModule.RefreshPBatTimer_picmemid = picmemid   'Draw OutOfRange pb2 images again
            End If
        End If
        ' While a rectangle is being resized, the point is passed in pb1-relative coordinates.
        If rectMouseChangeON Then
            Dim xpb2RectChange As Integer = xcur2 + pb2inpb1(pb2id_curMMove).Left
            Dim ypb2RectChange As Integer = ycur2 + pb2inpb1(pb2id_curMMove).Top
            xywhRectChange(xpb2RectChange, ypb2RectChange)
        End If

        ' Holding the left button in SetPixelwTargetCol or ResetPixel mode applies the
        ' transparency operation at every point the drag passes.
        If isLeftMousebtnDownPB2i And imrModule.frmTranspCol_picmemid = picmemid Then
            With My.Forms.frmTranspCol
                If .transpColCase = imrModule.TRACOL.SetPixelwTargetCol Or .transpColCase = imrModule.TRACOL.ResetPixel Then
                    Dim xpb1 As Integer = xcur2 + pb2ltwh(pb2id_curMMove).Left - pb1Left
                    Dim ypb1 As Integer = ycur2 + pb2ltwh(pb2id_curMMove).Top - pb1Top
                    transpcolFuncCalllwithpb1coord(xpb1, ypb1)
                End If
            End With
        End If
        If imrModule.frmTranspCol_picmemid = picmemid Then
            transpcolMouseMoveinpb1coord(xcur2 + pb2ltwh(pb2id_curMMove).Left - pb1Left, ycur2 + pb2ltwh(pb2id_curMMove).Top - pb1Top)
        End If
        ' Any open pixel get/set form receives move points in pb1 coordinates, whichever window it
        ' targets.
        If imrModule.frmPixelGetSet_picmemid >= 0 Then pixgetsetMouseMoveinpb1coord(xcur2 + pb2ltwh(pb2id_curMMove).Left - pb1Left, ycur2 + pb2ltwh(pb2id_curMMove).Top - pb1Top)

        If imrModule.frmAffine_picmemid >= 0 Then
            ' After the first affine point is set, a line is shown from it to the current unzoomed
            ' image pixel.
            If imrModule.frmAffine_picmemid = picmemid And My.Forms.frmAffine.isFirstPointClicked Then
                Dim xfom As Integer = ximfromzoom(xcur2 + pb2ltwh(pb2id_curMMove).Left - pb1Left)
                Dim yfom As Integer = yimfromzoom(ycur2 + pb2ltwh(pb2id_curMMove).Top - pb1Top)
                My.Forms.frmAffine.showline(xfom, yfom)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds rectangle 2 from two clicks: Rect2UL starts a 1x1 rectangle at the first point, and
    ''' Rect2LR spans to the second point in any direction with both ends included. Example: first
    ''' (10,20), second (5,25) gives xRect2=5, wRect2=6, yRect2=20, hRect2=6. Other modes change
    ''' nothing.
    ''' </summary>
    Private Sub DrawRect2fromMousePoint(ByVal xpb2im As Integer, ByVal ypb2im As Integer)
        With My.Forms.frmTranspCol
            Select Case .transpColCase
                Case imrModule.TRACOL.Rect2UL
                    xRect2first = xpb2im : yRect2first = ypb2im
                    xRect2 = xRect2first : yRect2 = yRect2first
                    wRect2 = 1 : hRect2 = 1
                    xRect2Second = xpb2im : yRect2Second = ypb2im
                Case imrModule.TRACOL.Rect2LR
                    If xpb2im >= xRect2first Then
                        xRect2 = xRect2first : wRect2 = xpb2im - xRect2first + 1
                    Else
                        xRect2 = xpb2im : wRect2 = xRect2first - xpb2im + 1
                    End If
                    If ypb2im >= yRect2first Then
                        yRect2 = yRect2first : hRect2 = ypb2im - yRect2first + 1
                    Else
                        yRect2 = ypb2im : hRect2 = yRect2first - ypb2im + 1
                    End If
                    xRect2Second = xpb2im : yRect2Second = ypb2im
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Ends drag and pan, snaps pb1 and the released overlay to whole image pixels, and repaints so
    ''' no trace of the old position stays on pb1.
    ''' </summary>
    Private Sub pb2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb210.MouseUp, pb29.MouseUp, pb28.MouseUp, pb27.MouseUp, pb26.MouseUp, pb25.MouseUp, pb24.MouseUp, pb23.MouseUp, pb22.MouseUp, pb21.MouseUp
        If e.Button = MouseButtons.Left Then 'Left button Mouseup
            isLeftMousebtnDownPB2i = False  'Reset Left mouse button down flag for pb2id_curMDown
        End If
        Dim pb2id As Integer
        If e.Button = MouseButtons.Right Then 'Right button Mouseup
            isRightMousebtnDownPB2i = False 'Reset Right mouse button down flag for pb1
            '---Snap the position of pb1 to the zoom grid
            pb1Left = -xim2zoom(ximfromzoom(-pb1Left))
            pb1Top = -yim2zoom(yimfromzoom(-pb1Top))
            ' Every overlay's Panel1 position is rebuilt from its pb1-relative offset so overlays
            ' stay aligned with the snapped pb1.
            For i As Integer = 1 To pb2Zordernum - 1
                pb2id = pb2Zorder2pb2id(i)
                pb2ltwh(pb2id).Left = pb2inpb1(pb2id).Left + pb1Left
                pb2ltwh(pb2id).Top = pb2inpb1(pb2id).Top + pb1Top
            Next
        End If
        '---------- Set pb2inpb1(pb2id) from pb2iminpb1im(pb2id) and pb2ltwh(pb2id) from pb2inpb1(pb2id) ------------
        Dim pb As Windows.Forms.PictureBox = CType(sender, Windows.Forms.PictureBox)
        If pb Is Nothing Then : Exit Sub : End If
        Dim namepb As String = pb.Name
        namepb = VB.Right(namepb, VB.Len(namepb) - InStr(namepb, "pb2") - 2)
        Dim pb2idMove As Integer = Val(namepb)
        ' The released overlay's position is rebuilt from its image-pixel offset, which drops any
        ' part-pixel drag offset.
        pb2inpb1(pb2idMove).Left = xim2zoom(pb2iminpb1im(pb2idMove).Left)
        pb2inpb1(pb2idMove).Top = yim2zoom(pb2iminpb1im(pb2idMove).Top)
        pb2ltwh(pb2idMove).Left = pb2inpb1(pb2idMove).Left + pb1Left
        pb2ltwh(pb2idMove).Top = pb2inpb1(pb2idMove).Top + pb1Top


        ' pb1 is repainted first to erase the overlay drawn at its old place, and then the
        ' released overlay itself.
        pb1.Refresh()   '--- Delete the pb2 image data drawn on pb1 by Refresh()
        pb.Refresh()

        '--- Refresh the pb2 whose id is larger than pb2idMove
        For i As Integer = 1 To pb2Zordernum - 1
            pb2id = pb2Zorder2pb2id(i)
            If pb2id > pb2idMove Then
                pb2(pb2id).Refresh()
            End If
        Next
    End Sub

#End Region
#Region "Handlers: Copy & Paste"
    ''' <summary>
    ''' Puts pb1's image on the clipboard and records this window as the copy source, with
    ''' picpb2idCopy=-1 meaning pb1 rather than an overlay; both cursors show waiting during the
    ''' copy and are restored afterwards.
    ''' </summary>
    Private Sub ImCopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImCopyPb1ImageToolStripMenuItem.Click
        Dim orgcur As Windows.Forms.Cursor = My.Forms.frmImrMain.Cursor
        Dim orgcur2 As Windows.Forms.Cursor = imrModule.PicshowNew(picmemid).Cursor
        My.Forms.frmImrMain.Cursor = Cursors.WaitCursor
        imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor
        Clipboard.SetImage(pb1.Image)

        '--- Register the image of PicshowNew(picmemid).pb1 as copy data for otherPicshowNew
        imrGraphicModule.picmemidCopy = picmemid
        imrGraphicModule.picpb2idCopy = -1      'Not clicked Pb2 for CopyImage

        My.Forms.frmImrMain.Cursor = orgcur
        imrModule.PicshowNew(picmemid).Cursor = orgcur2
    End Sub

    Private Sub imPasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imPasteToolStripMenuItem.Click
        ' Paste does nothing until a copy has set picmemidCopy, or when the source window is no
        ' longer loaded.
        If imrGraphicModule.picmemidCopy < 0 Then
            Return
        End If
        ' A zoom of zero or less is treated as 1 so the cascade offsets below are never zero.
        Dim zoom As Integer
        If pb1disp_zoom > 0 Then
            zoom = pb1disp_zoom
        Else
            zoom = 1
        End If

        If imrModule.PicshowNewLoaded(imrGraphicModule.picmemidCopy) < 0 Then
            Return              'Check Picshow is loaded for picmemidin
        End If

        ' The id is taken before the cursors change, so the early returns on failure leave no wait
        ' cursor behind.
        Dim pb2idnew As Integer = getnewpb2id()
        If pb2idnew < 0 Then
            Dim msgst As String
            If imrModule.cultureCur = "ja-JP" Then
                msgst = "合成用画像枠はこれ以上増やせません。"
                myMsgBox(msgst, VB.MsgBoxStyle.OkOnly, imrModule.APPNAME) : Return
            Else
                msgst = "No more new image can be pasted."
                myMsgBox(msgst, VB.MsgBoxStyle.OkOnly, imrModule.APPNAME) : Return
            End If
        End If
        Dim orgcur As Windows.Forms.Cursor = My.Forms.frmImrMain.Cursor
        Dim orgcur2 As Windows.Forms.Cursor = imrModule.PicshowNew(picmemid).Cursor
        My.Forms.frmImrMain.Cursor = Cursors.WaitCursor
        imrModule.PicshowNew(picmemid).Cursor = Cursors.WaitCursor

        pb2(pb2idnew).ContextMenuStrip = ContextMenuStrip2

        ' picpb2idCopy chooses the source: -1 copies the source window's pb1, otherwise that
        ' overlay; the bitmap is cloned, and the transparency colour and pathname are copied with
        ' it.
        If imrGraphicModule.picpb2idCopy < 0 Then
            pb2(pb2idnew).Image = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).pb1.Image.Clone()
            argbTranspPb2(pb2idnew) = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).argbTranspPb1       'Copy the new argbTranspPb2
            pb2pathname(pb2idnew) = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).pathname         'Copy the pathname
        Else
            pb2(pb2idnew).Image = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).pb2(imrGraphicModule.picpb2idCopy).Image.Clone()
            argbTranspPb2(pb2idnew) = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).argbTranspPb2(imrGraphicModule.picpb2idCopy)    'Copy the new argbTranspPb2
            pb2pathname(pb2idnew) = imrModule.PicshowNew(imrGraphicModule.picmemidCopy).pb2pathname(imrGraphicModule.picpb2idCopy)        'Copy the pathname
        End If
        ' The pasted bitmap is given pb1's resolution so both images use the same DPI when drawn.
        Dim bm As Bitmap = CType(pb2(pb2idnew).Image, Bitmap)
        bm.SetResolution(pb1.Image.HorizontalResolution, pb1.Image.VerticalResolution)
        pb2(pb2idnew).SizeMode = PictureBoxSizeMode.Normal
        pb2ltwh(pb2idnew).Width = pb2(pb2idnew).Image.Width
        pb2ltwh(pb2idnew).Height = pb2(pb2idnew).Image.Height
        ' Each paste moves the start point 8 and 4 zoom steps and wraps at 40. At zoom 1, starting
        ' from 0, left runs 8,16,24,32,0 and top runs 4,8,...,36,0, so repeated pastes do not land
        ' on each other.
        pb2startLeft = (pb2startLeft + 8 * zoom) Mod (40 * zoom)    'Make sequential positions for multiple overlay images to be pasted into pb1
        pb2startTop = (pb2startTop + 4 * zoom) Mod (40 * zoom)
        If pb2startTop > 40 * zoom Then
            pb2startLeft = 0 : pb2startTop = 0
        End If
        ' Keeps the start point inside pb1 so at least part of the new overlay is over it.
        If pb2startLeft > pb1Width - zoom Then
            pb2startLeft = xim2zoom(ximfromzoom(pb1Width - zoom))
        End If
        If pb2startTop > pb1Height - zoom Then
            pb2startTop = xim2zoom(ximfromzoom(pb1Height - zoom))
        End If
        ' The start point is used as the Panel1 position, and the pb1-relative and image-pixel
        ' positions are derived from it.
        pb2ltwh(pb2idnew).Left = pb2startLeft                     'Set pb2idnew.Left_pb2 by pb2startLeft
        pb2ltwh(pb2idnew).Top = pb2startTop
        pb2(pb2idnew).Visible = True
        pb2(pb2idnew).BringToFront()
        pb2inpb1(pb2idnew).Left = pb2ltwh(pb2idnew).Left - pb1Left  'Set the Left_in_pb1 of the pb2idnew
        pb2iminpb1im(pb2idnew).Left = ximfromzoom(pb2inpb1(pb2idnew).Left)
        pb2inpb1(pb2idnew).Top = pb2ltwh(pb2idnew).Top - pb1Top     'Set the Top_in_pb1 of the pb2idnew
        pb2iminpb1im(pb2idnew).Top = yimfromzoom(pb2inpb1(pb2idnew).Top)
        ' The pasted overlay becomes both the hovered and pressed overlay, so the next mouse
        ' handlers act on it.
        pb1_isActive = False : pb2id_curMMove = pb2idnew : pb2id_curMDown = pb2idnew
        My.Forms.frmImrMain.Cursor = orgcur
        imrModule.PicshowNew(picmemid).Cursor = orgcur2
    End Sub

#End Region
End Class
