' Rotates and flips the displayed image, sets the form's background colour, and converts between
' image pixels and display pixels for the rest of the form. Image size Wimorg/Himorg is kept in
' image pixels. pb1Left/pb1Top, pb1Width/pb1Height and the overlay boxes pb2 are kept in display
' pixels under the integer zoom pb1disp_zoom, where a value above 1 magnifies by that factor and a
' negative value shrinks by its magnitude. Each overlay box keeps three positions that must stay
' in step: pb2iminpb1im in image pixels, pb2inpb1 in display pixels relative to the image, and
' pb2ltwh relative to Panel1, which is pb2inpb1 plus the pb1 offset. Rotation rewrites the pixel
' buffer, rebuilds pb1's bitmap and resizes the form through WHformaxSet, while the key and mouse
' handlers scroll the view, nudge an overlay box, or pass clicked image coordinates to whichever
' dialog is bound to this image through its picmemid.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports priviria.imrModule
Imports priviria.imrGraphicModule

Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Added to the content height when WHformaxSet computes the largest form height; Shadows hides
    ''' any inherited member of the same name.
    ''' </summary>
    Shadows Private HeaderPlusFrameWidth As Integer

    ''' <summary>
    ''' Lays out overlay box pb2id for the current zoom and scroll, and returns False when none of
    ''' it falls inside Panel1. The image-pixel position in pb2iminpb1im is scaled to display units,
    ''' stored in pb2inpb1 and shifted by the pb1 offset into pb2ltwh. getrectOverlap then
    ''' intersects the box with the visible panel area, both given relative to the image. The
    ''' control is sized to that overlap, and pb2imshown records the shown part back in image
    ''' pixels.
    ''' </summary>
    Function setpb2ZoomIfShown(ByRef pb2id As Integer) As Boolean
        Dim w, h As Integer
        Dim rcmn As imrRECTSTR
        Dim rcmn2 As imrRECTSTR
        Dim rS1 As imrRECTSTR
        Dim rL1 As imrRECTSTR
        Dim pbx As PictureBox
        Dim isOverlapped As Boolean

        If pb2id = 0 Then
            myMsgBox("pb2id=0 at setpb2ZoomIfShown()", MsgBoxStyle.OkOnly, APPNAME)
        End If

        pbx = pb2(pb2id)
        pbx.SizeMode = PictureBoxSizeMode.Normal
        ' The box size comes from the overlay image's own pixel size, scaled by the same zoom as
        ' pb1.
        w = wim2zoom(pbx.Image.Width)
        h = him2zoom(pbx.Image.Height)
        pb2ltwh(pb2id).Width = w
        pb2ltwh(pb2id).Height = h
        pb2inpb1(pb2id).Left = xim2zoom(pb2iminpb1im(pb2id).Left)
        pb2inpb1(pb2id).Top = yim2zoom(pb2iminpb1im(pb2id).Top)
        pb2ltwh(pb2id).Left = pb2inpb1(pb2id).Left + pb1Left
        pb2ltwh(pb2id).Top = pb2inpb1(pb2id).Top + pb1Top

        rS1.x = pb2inpb1(pb2id).Left
        rS1.y = pb2inpb1(pb2id).Top
        rS1.w = pb2ltwh(pb2id).Width
        rS1.h = pb2ltwh(pb2id).Height
        ' This is the visible window in image-display coordinates. pb1Left and pb1Top are negative
        ' when the image is scrolled, so negating them gives the display offset of the panel's
        ' top-left corner. Example: pb1Left -120 with a 400-wide panel covers display x 120 to
        ' 519.
        rL1.x = -pb1Left
        rL1.y = -pb1Top
        rL1.w = Panel1.Width
        rL1.h = Panel1.Height
        pb2(pb2id).SizeMode = PictureBoxSizeMode.Normal
        isOverlapped = getrectOverlap(rS1, rL1, rcmn, rcmn2)
        If isOverlapped Then
            With pb2(pb2id)
                ' The overlap size is rounded up to a whole number of magnified pixels so a partly
                ' visible image pixel is still drawn in full; see wzoomPmargin.
                .Width = wzoomPmargin(rcmn.w)
                .Height = hzoomPmargin(rcmn.h)
                ' A non-zero overlap offset pins the control to the panel's edge; imrDrawRectPb1
                ' matches this by using the smaller of pb2ltwh.Left and 0 as the control's origin
                ' shift.
                If rcmn.x = 0 Then
                    .Left = pb2ltwh(pb2id).Left
                Else
                    .Left = 0
                End If
                If rcmn.y = 0 Then
                    .Top = pb2ltwh(pb2id).Top
                Else
                    .Top = 0
                End If
            End With
        Else
            ' With no overlap the control shrinks to 1 by 1 at its nominal position instead of
            ' being hidden, and pb2imshown is left as it was.
            pb2(pb2id).Width = 1
            pb2(pb2id).Height = 1
            pb2(pb2id).Left = pb2ltwh(pb2id).Left
            pb2(pb2id).Top = pb2ltwh(pb2id).Top
            Return False
        End If
        ' Converts the shown part back to image pixels. When magnifying, the widths divide exactly
        ' because the overlap was first rounded to whole zoom steps.
        With pb2imshown(pb2id)
            .Width = wimfromzoom(pb2(pb2id).Width)
            .Height = himfromzoom(pb2(pb2id).Height)
            .Left = ximfromzoom(rcmn.x)
            .Top = yimfromzoom(rcmn.y)
        End With
        Return True
    End Function
    ''' <summary>
    ''' Sets the largest form size that fits w by h display pixels of content plus frame and
    ''' margins, never below the minimum form size, and then lets resize_sub apply it.
    ''' </summary>
    Sub WHformaxSet(ByVal w As Integer, ByVal h As Integer)
        Wformmax = w + FrameWidth2 + MarginWidth2
        If Wformmax < Wformmin Then Wformmax = Wformmin
        Hformmax = h + HeaderPlusFrameWidth + MarginWidth2
        If Hformmax < Hformmin Then Hformmax = Hformmin

        resize_sub()
    End Sub

    ''' <summary>
    ''' Each background choice is written to My.Settings and applied to both Panel1 and the form, so
    ''' the area around a small or scrolled image takes the same colour.
    ''' </summary>
    Private Sub BackColorBlackToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackColorBlackToolStripMenuItem.Click
        My.Settings.BackColor = Color.Black
        Panel1.BackColor = Color.Black
        Me.BackColor = Color.Black
    End Sub

    Private Sub BackColorGrayToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackColorGrayToolStripMenuItem.Click
        My.Settings.BackColor = Color.Gray
        Panel1.BackColor = Color.Gray
        Me.BackColor = Color.Gray
    End Sub

    Private Sub BackColorWhiteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackColorWhiteToolStripMenuItem.Click
        My.Settings.BackColor = Color.White
        Panel1.BackColor = Color.White
        Me.BackColor = Color.White
    End Sub

    Private Sub BackColorFromTableToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackColorFromTableToolStripMenuItem.Click
        ' Cancelling the colour dialog leaves the current colour and the setting unchanged.
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            My.Settings.BackColor = ColorDialog1.Color
            Panel1.BackColor = ColorDialog1.Color
            Me.BackColor = ColorDialog1.Color
        End If
    End Sub

    ''' <summary>
    ''' Each rotate item passes an angle code and this image's pixel buffer to pb1Rotate: 90, 180
    ''' and 270 turn the image, while pb1Rotate treats -90 and -180 as horizontal and vertical flips
    ''' that keep the size. The status is not used here because pb1Rotate shows its own error
    ''' message.
    ''' </summary>
    Private Sub RotateLToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateLToolStripMenuItem.Click
        Dim retint As Integer
        retint = pb1Rotate(270, cbuf(picmemid))
    End Sub

    Private Sub RotateRToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateRToolStripMenuItem.Click
        Dim retint As Integer
        retint = pb1Rotate(90, cbuf(picmemid))
    End Sub

    Private Sub Rotate180StripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rotate180ToolStripMenuItem.Click
        Dim retint As Integer
        retint = pb1Rotate(180, cbuf(picmemid))
    End Sub

    Private Sub RotateMirrorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateMirrorToolStripMenuItem.Click
        Dim retint As Integer
        retint = pb1Rotate(-90, cbuf(picmemid))
    End Sub

    Private Sub RotateUpsideDownToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateUpsideDownToolStripMenuItem.Click
        Dim retint As Integer
        retint = pb1Rotate(-180, cbuf(picmemid))
    End Sub

    Private Sub RotateArbitraryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateArbitraryToolStripMenuItem.Click
        Dim mstr As String

        ' A negative frmAffine_picmemid means the rotation dialog is free. It is bound to this
        ' image before being shown, and the mouse-down handler then sends clicked points to it
        ' only from this image.
        If frmAffine_picmemid < 0 Then
            frmAffine_picmemid = picmemid
            frmAffine.Show()
        Else
            If cultureCur = "ja-JP" Then
                mstr = "回転処理ダイアログボックスは既に使用されています。"
            Else
                mstr = "Rotation Dialog Box is already open."
            End If
            myMsgBox(mstr, MsgBoxStyle.OkOnly, APPNAME)
            frmAffine.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Rotates or flips the pixel buffer by angle d, then rebuilds pb1, the form size, the title
    ''' and the file name to match. When imrRotate or imfromargbbuf fails it returns a negative
    ''' status, closes the form and marks it as closed for a memory error; otherwise it returns the
    ''' imfromargbbuf status. The main form's cursor is restored on each of the three exit paths.
    ''' </summary>
    Function pb1Rotate(ByVal d As Double, ByRef buf As ARGBBUF) As Integer
        Dim bm As Bitmap
        Dim mstr As String
        Dim ret As Integer
        Dim reti As Integer
        Dim w As Integer
        Dim h As Integer
        Dim dpi_h, dpi_v As Integer
        Dim cmemdr As String
        Dim extstr As String
        Dim wz As Integer
        Dim hz As Integer
        Dim cur As Cursor

        cur = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor

        wz = Wimorg
        hz = Himorg
        ' Angles are matched within 1e-10 of 90, 180, 270, -90 and -180; any other value counts as
        ' an arbitrary rotation that keeps the stored size here. For turns, getrotwhoutLT returns
        ' the new size in w and h from the size before rotation in wz and hz. Each case also picks
        ' the suffix later added to the names.
        If d < 90.0000000001 And d > 89.9999999999 Then
            getrotwhoutLT(d, wz, hz, w, h, pb1disp_zoom, Panel1.Width, Panel1.Height, pb1Left, pb1Top)
            Wimorg = w
            Himorg = h
            cmemdr = "r90"
        ElseIf d < 180.0000000001 And d > 179.9999999999 Then
            getrotwhoutLT(d, wz, hz, w, h, pb1disp_zoom, Panel1.Width, Panel1.Height, pb1Left, pb1Top)
            Wimorg = w
            Himorg = h
            cmemdr = "r180"
        ElseIf d < 270.0000000001 And d > 269.9999999999 Then
            getrotwhoutLT(d, wz, hz, w, h, pb1disp_zoom, Panel1.Width, Panel1.Height, pb1Left, pb1Top)
            Wimorg = w
            Himorg = h
            ' A 270-degree turn is labelled r-90, the same as a quarter turn the other way.
            cmemdr = "r-90"
        ElseIf d < -89.9999999999 And d > -90.0000000001 Then
            Wimorg = wz
            Himorg = hz
            w = wim2zoom(wz)

            ' A horizontal flip mirrors the scroll offset so the same part of the image stays in
            ' view: new left = panel width - zoomed width - old left. Example: panel 400, zoomed
            ' width 1000 and left -100 give -500. An image narrower than the panel would give a
            ' positive value, so it is clamped to 0.
            pb1Left = Panel1.Width - w - pb1Left
            If pb1Left > 0 Then pb1Left = 0
            cmemdr = "rh"
        ElseIf d < -179.9999999999 And d > -180.0000000001 Then
            Wimorg = wz
            Himorg = hz
            h = him2zoom(hz)
            ' Same mirroring, applied vertically, for the flip about the horizontal axis.
            pb1Top = Panel1.Height - h - pb1Top
            If pb1Top > 0 Then pb1Top = 0
            cmemdr = "rv"
        Else
            Wimorg = wz
            Himorg = hz
            cmemdr = "rot"
        End If

        ret = imrRotate(d, wz, hz, buf)
        If ret < 0 Then
            If cultureCur = "ja-JP" Then
                mstr = "メモリエラーです。"
                myMsgBox(mstr, MsgBoxStyle.OkOnly, APPNAME)
            Else
                mstr = "Memory Error"
                myMsgBox(mstr, MsgBoxStyle.OkOnly, APPNAME)
            End If

            ' On failure the form is shut down and its PicshowNewLoaded entry records that it
            ' closed for a memory error. The cursor is restored before leaving.
            TerminatePicshowNew()
            Me.Close()

            PicshowNewLoaded(picmemid) = LOADEDPicShowNew.hadCloseBecauseOfMemoryError
            pb1Rotate = ret
            frmImrMain.Cursor = cur
            Exit Function
        End If

        ' Display size and form limits are recomputed from the new image size before the bitmap is
        ' rebuilt.
        pb1Width = wim2zoom(Wimorg)
        pb1Height = him2zoom(Himorg)
        Call WHformaxSet(pb1Width, pb1Height)

        ' The resolution is read before the old image is disposed, then copied onto a new 32-bit
        ' ARGB bitmap of the rotated size. A quarter turn of a w by h image yields h by w, so a
        ' new bitmap is needed.
        dpi_h = pb1.Image.HorizontalResolution
        dpi_v = pb1.Image.VerticalResolution
        pb1.Image.Dispose()
        bm = New Bitmap(Wimorg, Himorg, Imaging.PixelFormat.Format32bppArgb)
        bm.SetResolution(dpi_h, dpi_v)
        pb1.Image = bm
        ' imfromargbbuf fills the new bitmap from the rotated buffer, with argbTranspPb1 passed
        ' through.
        reti = imfromargbbuf(pb1.Image, 0, 0, Wimorg, Himorg, buf, argbTranspPb1)
        If reti < 0 Then
            If cultureCur = "ja-JP" Then
                mstr = "メモリエラーです。"
                myMsgBox(mstr, MsgBoxStyle.OkOnly, APPNAME)
            Else
                mstr = "Memory Error"
                myMsgBox(mstr, MsgBoxStyle.OkOnly, APPNAME)
            End If

            TerminatePicshowNew()
            Me.Close()

            PicshowNewLoaded(picmemid) = LOADEDPicShowNew.hadCloseBecauseOfMemoryError

            pb1Rotate = reti
            frmImrMain.Cursor = cur
            Exit Function
        End If

        ' The operation suffix is appended to the picture name and inserted before the path's
        ' extension. Repeated operations stack, so r90 followed by rh gives a name ending in
        ' r90rh.
        picname = picname & cmemdr
        extstr = fnExtension(pathname)
        pathname = fnDelExtension(pathname) & cmemdr & "." & extstr
        ' The title shows the name with the new size, for example photor90 (480,640).
        metext = picname & " (" & Format(Wimorg, "0") & "," & Format(Himorg, "0") & ")"
        Text = metext
        picstate = PicSt.procimage
        ' The main window's input-name box is updated only when this image is its current input.
        If picmemid = curImdisp.picmemid_in Then
            frmImrMain.tbImInFN.Text = picname
        End If

        pb1RotatedON = True
        Call resize_sub()
        pb1.Refresh()

        pb1Rotate = reti
        frmImrMain.Cursor = cur
    End Function

    ''' <summary>
    ''' Draws a rectangle given in image pixels (x1, y1, width w, height h) on pb1 and then on every
    ''' overlay box in the z-order list. It uses a LightSalmon line with a dark-blue dashed line
    ''' over it, so the frame shows on both light and dark areas. Drawing goes through
    ''' CreateGraphics, so the frame lasts only until the control next repaints.
    ''' </summary>
    Sub imrDrawRectPb1(ByVal x1 As Integer, ByVal y1 As Integer, ByVal w As Integer, ByVal h As Integer)
        Dim gr As Graphics
        Dim pn1 As Pen
        Dim pn2 As Pen
        Dim i As Integer
        Dim dashValues As Single()
        Dim w1 As Integer
        Dim h1 As Integer
        Dim xz1 As Integer
        Dim yz1 As Integer
        Dim xz2 As Integer
        Dim yz2 As Integer
        Dim xz1pb2 As Integer
        Dim yz1pb2 As Integer
        Dim xz2pb2 As Integer
        Dim yz2pb2 As Integer
        Dim izm As Integer
        Dim pb2id As Integer
        Dim x1pb2g As Integer
        Dim y1pb2g As Integer

        pn1 = New Pen(Color.LightSalmon, 1)
        pn2 = New Pen(Color.DarkBlue, 1)
        dashValues = {3, 3}
        pn2.DashPattern = dashValues
        ' w1 and h1 are the inclusive right and bottom image pixels. When magnifying, the far
        ' corner moves to the last display pixel of that image pixel: zoom 3, x1 2 and w 4 give w1
        ' 5, xz1 6 and xz2 5*3+2 = 17.
        w1 = x1 + w - 1
        h1 = y1 + h - 1
        If pb1disp_zoom > 1 Then
            izm = pb1disp_zoom
            Dim iz1 As Integer = izm - 1
            xz1 = x1 * izm
            yz1 = y1 * izm
            xz2 = w1 * izm + iz1
            yz2 = h1 * izm + iz1
        ElseIf pb1disp_zoom < 0 Then
            ' When reducing, both corners are divided down, so a rectangle narrower than the
            ' factor can collapse to a single display column.
            izm = -pb1disp_zoom
            xz1 = x1 \ izm
            yz1 = y1 \ izm
            xz2 = w1 \ izm
            yz2 = h1 \ izm
        Else
            xz1 = x1
            yz1 = y1
            xz2 = w1
            yz2 = h1
        End If
        ' The image is drawn on pb1 at pb1Left, pb1Top, so the offset is added for drawing on pb1
        ' and removed again afterwards for the overlay boxes.
        xz1 += pb1Left
        xz2 += pb1Left
        yz1 += pb1Top
        yz2 += pb1Top

        gr = pb1.CreateGraphics()
        gr.DrawLine(pn1, xz1, yz1, xz2, yz1)
        gr.DrawLine(pn1, xz2, yz1, xz2, yz2)
        gr.DrawLine(pn1, xz2, yz2, xz1, yz2)
        gr.DrawLine(pn1, xz1, yz2, xz1, yz1)

        gr.DrawLine(pn2, xz1, yz1, xz2, yz1)
        gr.DrawLine(pn2, xz2, yz1, xz2, yz2)
        gr.DrawLine(pn2, xz2, yz2, xz1, yz2)
        gr.DrawLine(pn2, xz1, yz2, xz1, yz1)
        gr.Dispose()
        xz1 -= pb1Left
        xz2 -= pb1Left
        yz1 -= pb1Top
        yz2 -= pb1Top

        ' Z-order slots are read from 1 up, and negative ids are skipped.
        For i = 1 To pb2Zordernum - 1
            pb2id = pb2Zorder2pb2id(i)
            If pb2id >= 0 Then
                ' A box whose panel position is negative has its control pinned at 0 and shows its
                ' image from that offset. Adding the clamped position converts a point into the
                ' control's own pixels. Example: pb2ltwh.Left -50 and a point 60 display pixels
                ' into the box give local x 10.
                x1pb2g = PicshowNew(picmemid).pb2ltwh(pb2id).Left
                y1pb2g = PicshowNew(picmemid).pb2ltwh(pb2id).Top
                If x1pb2g > 0 Then x1pb2g = 0
                If y1pb2g > 0 Then y1pb2g = 0

                xz1pb2 = xz1 - pb2inpb1(pb2id).Left + x1pb2g
                yz1pb2 = yz1 - pb2inpb1(pb2id).Top + y1pb2g
                xz2pb2 = xz2 - pb2inpb1(pb2id).Left + x1pb2g
                yz2pb2 = yz2 - pb2inpb1(pb2id).Top + y1pb2g
                ' Refresh repaints the box first, clearing any frame drawn on it earlier before
                ' the new one goes on.
                pb2(pb2id).Refresh()

                gr = pb2(pb2id).CreateGraphics()
                gr.DrawLine(pn1, xz1pb2, yz1pb2, xz2pb2, yz1pb2)
                gr.DrawLine(pn1, xz2pb2, yz1pb2, xz2pb2, yz2pb2)
                gr.DrawLine(pn1, xz2pb2, yz2pb2, xz1pb2, yz2pb2)
                gr.DrawLine(pn1, xz1pb2, yz2pb2, xz1pb2, yz1pb2)

                gr.DrawLine(pn2, xz1pb2, yz1pb2, xz2pb2, yz1pb2)
                gr.DrawLine(pn2, xz2pb2, yz1pb2, xz2pb2, yz2pb2)
                gr.DrawLine(pn2, xz2pb2, yz2pb2, xz1pb2, yz2pb2)
                gr.DrawLine(pn2, xz1pb2, yz2pb2, xz1pb2, yz1pb2)
                gr.Dispose()
            End If
        Next
        pn1.Dispose()
        pn2.Dispose()
    End Sub

    Private Sub RectDelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RectDelToolStripMenuItem.Click
        showdelRectDisp(-1)
    End Sub

    ''' <summary>
    ''' Converts display x, relative to the image origin, to image x. When magnifying it uses floor
    ''' division, shifting negative input because \ truncates toward zero; zoom 3 maps -1 to -1 and
    ''' 5 to 1. When reducing it returns the centre of the covered block, so factor 4 maps 5 to 22.
    ''' Results are not clamped to the image.
    ''' </summary>
    Function ximfromzoom(ByVal xz As Integer) As Integer
        If pb1disp_zoom = 1 Then
            ximfromzoom = xz
        ElseIf pb1disp_zoom > 1 Then
            If xz >= 0 Then
                ximfromzoom = xz \ pb1disp_zoom
            Else
                ximfromzoom = (xz - pb1disp_zoom + 1) \ pb1disp_zoom
            End If
        Else
            Dim izr As Integer = -pb1disp_zoom
            ximfromzoom = xz * izr + izr \ 2
        End If
    End Function

    ''' <summary>
    ''' Same conversion as ximfromzoom, for the vertical axis.
    ''' </summary>
    Function yimfromzoom(ByVal yz As Integer) As Integer
        If pb1disp_zoom = 1 Then
            yimfromzoom = yz
        ElseIf pb1disp_zoom > 1 Then
            If yz >= 0 Then
                yimfromzoom = yz \ pb1disp_zoom
            Else
                yimfromzoom = (yz - pb1disp_zoom + 1) \ pb1disp_zoom
            End If
        Else
            Dim izr As Integer = -pb1disp_zoom
            yimfromzoom = yz * izr + izr \ 2
        End If
    End Function

    ''' <summary>
    ''' Converts image x to display x. When reducing it uses floor division by the factor, with the
    ''' same negative shift as ximfromzoom; factor 4 maps -1 to -1 and 9 to 2.
    ''' </summary>
    Function xim2zoom(ByVal xim As Integer) As Integer
        If pb1disp_zoom = 1 Then
            xim2zoom = xim
        ElseIf pb1disp_zoom > 1 Then
            xim2zoom = xim * pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            If xim >= 0 Then
                xim2zoom = xim \ izr
            Else
                xim2zoom = (xim - izr + 1) \ izr
            End If
        End If
    End Function

    ''' <summary>
    ''' Same conversion as xim2zoom, for the vertical axis.
    ''' </summary>
    Function yim2zoom(ByVal yim As Integer) As Integer
        If pb1disp_zoom = 1 Then
            yim2zoom = yim
        ElseIf pb1disp_zoom > 1 Then
            yim2zoom = yim * pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            If yim >= 0 Then
                yim2zoom = yim \ izr
            Else
                yim2zoom = (yim - izr + 1) \ izr
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts image width to display width. When reducing it rounds to nearest and never goes
    ''' below 1: a 10-pixel width at factor 4 gives (10+2)\4 = 3, and a 1-pixel width still gives 1.
    ''' </summary>
    Function wim2zoom(ByVal wim As Integer) As Integer
        If pb1disp_zoom = 1 Then
            wim2zoom = wim
        ElseIf pb1disp_zoom > 1 Then
            wim2zoom = wim * pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            wim2zoom = (wim + izr \ 2) \ izr
            If wim2zoom < 1 Then wim2zoom = 1
        End If
    End Function

    ''' <summary>
    ''' Same conversion as wim2zoom, for heights.
    ''' </summary>
    Function him2zoom(ByVal him As Integer) As Integer
        If pb1disp_zoom = 1 Then
            him2zoom = him
        ElseIf pb1disp_zoom > 1 Then
            him2zoom = him * pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            him2zoom = (him + izr \ 2) \ izr
            If him2zoom < 1 Then him2zoom = 1
        End If
    End Function

    ''' <summary>
    ''' Converts display width to image width. When reducing it is not an exact inverse of wim2zoom:
    ''' 10 becomes 3 and then 12. Magnified widths truncate, which setpb2ZoomIfShown avoids by
    ''' rounding to whole zoom steps first.
    ''' </summary>
    Function wimfromzoom(ByVal wzoom As Integer) As Integer
        If pb1disp_zoom = 1 Then
            wimfromzoom = wzoom
        ElseIf pb1disp_zoom > 1 Then
            wimfromzoom = wzoom \ pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            wimfromzoom = wzoom * izr
        End If
    End Function

    ''' <summary>
    ''' Same conversion as wimfromzoom, for heights.
    ''' </summary>
    Function himfromzoom(ByVal hzoom As Integer) As Integer
        If pb1disp_zoom = 1 Then
            himfromzoom = hzoom
        ElseIf pb1disp_zoom > 1 Then
            himfromzoom = hzoom \ pb1disp_zoom
        Else
            Dim izr As Integer = -pb1disp_zoom
            himfromzoom = hzoom * izr
        End If
    End Function

    ''' <summary>
    ''' Rounds a magnified display length up to a whole number of zoom steps, so zoom 3 turns 10
    ''' into 12. Without magnification the length passes through unchanged.
    ''' </summary>
    Function wzoomPmargin(ByVal wzoom As Integer) As Integer
        If pb1disp_zoom > 1 Then
            wzoomPmargin = ((wzoom + pb1disp_zoom - 1) \ pb1disp_zoom) * pb1disp_zoom
            Exit Function
        Else
            Return wzoom
        End If
    End Function

    Function hzoomPmargin(ByVal hzoom As Integer) As Integer
        If pb1disp_zoom > 1 Then
            hzoomPmargin = ((hzoom + pb1disp_zoom - 1) \ pb1disp_zoom) * pb1disp_zoom
        Else
            Return hzoom
        End If
    End Function

    ''' <summary>
    ''' Ctrl+Z and Ctrl+X go to whichever undo applies to this image. Arrow keys scroll pb1 when it
    ''' is active, and otherwise nudge the overlay box held in pb2id_curMDown.
    ''' </summary>
    Private Sub frmPicShow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim izm As Integer
        Dim pb2idm1 As Integer
        Dim pb2id As Integer
        Dim ldmax As Integer
        Dim rdmax As Integer
        Dim utmax As Integer
        Dim dtmax As Integer

        ' Ctrl+Z goes to the transparent-colour dialog if it serves this image, and otherwise to
        ' the pixel dialog if that one does.
        If e.Control And e.KeyCode = Keys.Z Then
            If frmTranspCol_picmemid = picmemid Then
                frmTranspCol.pixelColBack_pb2()
            ElseIf frmPixelGetSet_picmemid = picmemid Then
                frmPixelGetSet.pixelColBack_pb1()
            End If
        End If
        If e.Control And e.KeyCode = Keys.X Then
            If pb1roiforPb2fixON Then pb1imbeforeFixingBack()
        End If

        ' Each step is one image pixel: zoom display pixels when magnified, one display pixel
        ' otherwise.
        If pb1disp_zoom > 1 Then
            izm = pb1disp_zoom
        Else
            izm = 1
        End If
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down _
        Or e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            If pb1_isActive Then
                Select Case e.KeyCode
                    Case Keys.Up
                        ' Scrolling happens only when the image is taller than the panel, and
                        ' pb1Top stays between Panel1.Height - pb1Height and 0. Example: a
                        ' 300-high panel and a 500-high image give a range of -200 to 0.
                        If Panel1.Height < pb1Height Then
                            If pb1Top > Panel1.Height - pb1Height Then
                                pb1Top -= izm
                                If pb1Top < Panel1.Height - pb1Height Then _
                                    pb1Top = Panel1.Height - pb1Height
                            End If
                        End If
                    Case Keys.Down
                        If Panel1.Height < pb1Height Then
                            If pb1Top < 0 Then
                                pb1Top += izm
                                If pb1Top > 0 Then pb1Top = 0
                            End If
                        End If
                    Case Keys.Left
                        If Panel1.Width < pb1Width Then
                            If pb1Left > Panel1.Width - pb1Width Then
                                pb1Left -= izm
                                If pb1Left < Panel1.Width - pb1Width Then _
                                    pb1Left = Panel1.Width - pb1Width
                            End If
                        End If
                    Case Keys.Right
                        If Panel1.Width < pb1Width Then
                            If pb1Left < 0 Then
                                pb1Left += izm
                                If pb1Left > 0 Then pb1Left = 0
                            End If
                        End If
                End Select
                ' After a scroll the overlay boxes' panel positions follow the new offset; their
                ' positions relative to the image in pb2inpb1 stay the same.
                For pb2idm1 = 1 To pb2Zordernum - 1
                    pb2id = pb2Zorder2pb2id(pb2idm1)
                    If pb2id >= 0 Then
                        pb2ltwh(pb2id).Left = pb2inpb1(pb2id).Left + pb1Left
                        pb2ltwh(pb2id).Top = pb2inpb1(pb2id).Top + pb1Top
                    End If
                Next
                pb1.Refresh()
            ElseIf pb2id_curMDown >= 0 Then
                If pb2ZorderfromPb2id(pb2id_curMDown) >= 0 Then
                    With pb2ltwh(pb2id_curMDown)
                        ' These limits keep at least one display pixel of the box over the image
                        ' on each side. For example, ldmax = -width + pb1Left + 1 lets the box
                        ' hang off the left until only its last column remains.
                        ldmax = -.Width + pb1Left + 1
                        rdmax = pb1Width + pb1Left - 1
                        utmax = -.Height + pb1Top + 1
                        dtmax = pb1Height + pb1Top - 1
                        Select Case e.KeyCode
                            Case Keys.Up
                                If .Top > utmax Then
                                    .Top = .Top - izm
                                    If .Top < utmax Then .Top = utmax
                                    ' Each move sets the panel position first, then the display
                                    ' position relative to the image, then the image-pixel
                                    ' position, keeping all three in step.
                                    pb2inpb1(pb2id_curMDown).Top = .Top - pb1Top
                                    pb2iminpb1im(pb2id_curMDown).Top = yimfromzoom(pb2inpb1(pb2id_curMDown).Top)
                                End If
                            Case Keys.Down
                                If .Top < dtmax Then
                                    .Top = .Top + izm
                                    If .Top > dtmax Then .Top = dtmax
                                    pb2inpb1(pb2id_curMDown).Top = .Top - pb1Top
                                    pb2iminpb1im(pb2id_curMDown).Top = yimfromzoom(pb2inpb1(pb2id_curMDown).Top)
                                End If
                            Case Keys.Left
                                If .Left > ldmax Then
                                    .Left = .Left - izm
                                    If .Left < ldmax Then .Left = ldmax
                                    pb2inpb1(pb2id_curMDown).Left = .Left - pb1Left
                                    pb2iminpb1im(pb2id_curMDown).Left = ximfromzoom(pb2inpb1(pb2id_curMDown).Left)
                                End If
                            Case Keys.Right
                                If .Left < rdmax Then
                                    .Left = .Left + izm
                                    If .Left > rdmax Then .Left = rdmax
                                    pb2inpb1(pb2id_curMDown).Left = .Left - pb1Left
                                    pb2iminpb1im(pb2id_curMDown).Left = ximfromzoom(pb2inpb1(pb2id_curMDown).Left)
                                End If
                        End Select

                    End With
                End If
                pb2(pb2id_curMDown).Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records which button went down and where, along with the pb1 offset at that moment, then
    ''' passes the clicked point to each dialog that takes it. xz and yz are display pixels relative
    ''' to the image origin and are converted to image pixels where a dialog needs them.
    ''' </summary>
    Private Sub pb1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb1.MouseDown
        Dim xz As Integer
        Dim yz As Integer
        Dim x As Integer
        Dim y As Integer
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim A As Integer
        Dim cndx As Integer
        Dim pc As Color
        Dim ret As Integer

        xz = e.X - pb1Left
        yz = e.Y - pb1Top

        If e.Button = Windows.Forms.MouseButtons.Left Then
            isLeftMousebtnDownPB1 = True
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            isRightMousebtnDownPB1 = True
            xpb1RightMdowninPanel1 = e.X
            ypb1RightMdowninPanel1 = e.Y
        End If

        pb1_isActive = True
        xMdown = e.X
        yMdown = e.Y
        pb1leftMdown = pb1Left
        pb1topMdown = pb1Top

        ' Each left click toggles whether the pixel-value window follows the pointer or stays on
        ' fixed coordinates, and its status text says which.
        If PixvalnewON = True And isLeftMousebtnDownPB1 = True Then
            If pixvalshownpicSTOP = True Then
                pixvalshownpicSTOP = False
                If cultureCur = "ja-JP" Then
                    PixvalNew(picmemid).tsslPixValComment.Text = "座標変更表示中：左クリックで固定"
                Else
                    PixvalNew(picmemid).tsslPixValComment.Text = "Coordinates vary: Left Click to Fix"
                End If
            Else
                pixvalshownpicSTOP = True
                If cultureCur = "ja-JP" Then
                    PixvalNew(picmemid).tsslPixValComment.Text = "現在座標固定：左クリックで変更"
                Else
                    PixvalNew(picmemid).tsslPixValComment.Text = "Fixed Coordinates: Left Click to Vary"
                End If
            End If
        End If

        If frmRectSetting_picmemid = picmemid Then
            setRectRegionPara()
        End If
        With frmImrMain
            ' For white balance by clicked pixels, the value is averaged around the clicked image
            ' point, with the amount taken from nudWBPixels.
            If isLeftMousebtnDownPB1 And .imProcType = frmImrMain.IPTYPE.WHITEBALANCE _
            And .rbWBPixels.Checked And .WBClickON Then
                x = ximfromzoom(xz)
                y = yimfromzoom(yz)
                ret = imrpixvalav(.nudWBPixels.Value, cbuf(picmemid), x, y, Wimorg, Himorg)
            End If
        End With

        ' Pixel get works on any image while the pixel dialog is open; pixel set applies only to
        ' the image the dialog is bound to.
        If frmPixelGetSet_picmemid >= 0 And isLeftMousebtnDownPB1 _
        AndAlso frmPixelGetSet.rbNoEffect.Checked = False Then
            x = ximfromzoom(xz)
            y = yimfromzoom(yz)
            ' The last display column or row of a reduced view can map past the image.
            If x >= Wimorg Then x = Wimorg - 1 Else If x < 0 Then x = 0
            If y >= Himorg Then y = Himorg - 1 Else If y < 0 Then y = 0
            ' Row-major index into the colour buffer: width 640, x 5 and y 2 give 1285.
            cndx = y * Wimorg + x
            With frmPixelGetSet
                If .rbPixelGet.Checked Then
                    R = cbuf(picmemid).r(cndx)
                    G = cbuf(picmemid).g(cndx)
                    B = cbuf(picmemid).b(cndx)
                    A = cbuf(picmemid).a(cndx)

                    With frmPixelGetSet
                        If .iColor >= 0 And .iColor <= frmPixelGetSet.NPENM2 - 1 Then
                            .nudRed(.iColor).Value = R
                            .nudGreen(.iColor).Value = G
                            .nudBlue(.iColor).Value = B
                        End If
                        .nudAlpha(.iColor).Value = A
                    End With

                    ' After a pick the dialog switches to set mode, so the next click here goes to
                    ' the set branch with the picked colour.
                    frmPixelGetSet.rbPixelSet.Checked = True

                ElseIf frmPixelGetSet_picmemid = picmemid AndAlso _
                    frmPixelGetSet.rbPixelSet.Checked Then

                    With frmPixelGetSet
                        ' Slots from NPENM2 up hold no RGB values, so R, G and B are passed as -1
                        ' and only alpha is taken from the dialog.
                        If .iColor >= frmPixelGetSet.NPENM2 Then
                            R = -1
                            G = -1
                            B = -1
                        Else
                            R = .nudRed(.iColor).Value
                            G = .nudGreen(.iColor).Value
                            B = .nudBlue(.iColor).Value
                        End If
                        A = .nudAlpha(.iColor).Value
                    End With

                    ' Point mode is given image pixels; the line and area modes are given display
                    ' coordinates instead.
                    If frmPixelGetSet.rbPoint.Checked Then
                        frmPixelGetSet.setpixelpb1(x, y, R, G, B, A)
                    ElseIf drawPLA_DOT = PLA_DOT.Rect1LR Or drawPLA_DOT = PLA_DOT.Rect1UL Or _
                        drawPLA_DOT = PLA_DOT.AnotherPoint Then
                        frmPixelGetSet.drawLineORArea(xz, yz)
                    End If
                End If
            End With
        End If

        If frmTranspCol_picmemid >= 0 And isLeftMousebtnDownPB1 Then
            ' Target-colour picking reads the clicked pixel from any image; other
            ' transparent-colour actions go only to the dialog's own image, in display
            ' coordinates.
            If frmTranspCol.rbTargetCol.Checked Then
                x = ximfromzoom(xz)
                y = yimfromzoom(yz)
                If x >= Wimorg Then x = Wimorg - 1 Else If x < 0 Then x = 0
                If y >= Himorg Then y = Himorg - 1 Else If y < 0 Then y = 0
                cndx = y * Wimorg + x
                With cbuf(picmemid)
                    pc = Color.FromArgb(.a(cndx), .r(cndx), .g(cndx), .b(cndx))
                End With
                SetColforTragetCol(x, y, pc)
            ElseIf frmTranspCol_picmemid = picmemid Then
                transpcolFuncCalllwithpb1coord(xz, yz)
            End If
        End If

        ' Only the image the rotation dialog serves: a click on another image set its points.
        If frmAffine_picmemid = picmemid And isLeftMousebtnDownPB1 Then
            x = ximfromzoom(xz)
            y = yimfromzoom(yz)
            frmAffine.setline(x, y)
        End If

        ' Flags that a press happened while one of these dialogs serves this image.
        If frmTranspCol_picmemid = picmemid Or frmPixelGetSet_picmemid = picmemid Then
            pb1DrawLeftClickDownON = True
        End If

        pb1.Refresh()
    End Sub

End Class
