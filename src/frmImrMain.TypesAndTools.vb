' Declares the main form's settings structures and enums, and handles its white-balance,
' screen-capture, output-format and overlay-redraw controls. A screen capture hides the form,
' sends Ctrl+PrintScreen, and loads the clipboard image into a new picture window whose index
' PrtScDisp returns, negative on failure. The white-balance handlers keep the temperature and
' pixel modes apart, recompute a target colour and repaint the lblCol swatch through setWB_lblcol.
' Timer ticks redraw rectangle and line overlays in whichever helper windows have a non-negative
' picture index, and refresh those picture boxes on one tick in four. Many setting handlers end
' with a call to notate_imoutfn.
#Region "Imports"
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Win32

#End Region

#Region "frmImrMain Class"
Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

#Region "Private Variables ------------------------------------------------------------"

#End Region

#Region "Structures ------------------------------------------------------------"

    Structure imrLICENSE
        Dim lic_term_date As Integer
        Dim cur_date As Integer
        Dim license_term As Integer
        Dim lic_term_precaution As Integer
        Dim lic_term_tol As Integer
        Dim lic_owner As String
    End Structure

    Public Structure myXY
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Groups three imrPROCPAR records of the same shape, held in the fields cg, ol and fc.
    ''' </summary>
    Public Structure imrPROC
        Dim cg As imrPROCPAR
        Dim ol As imrPROCPAR
        Dim fc As imrPROCPAR
    End Structure

    Public Structure imrPROCPAR
        Dim nudproclevel As Integer
        Dim cbproclevel As Boolean
        Dim nudgraygainctrl As Integer
        Dim nudedgelevel As Integer
        Dim cbedgelevel As Boolean
    End Structure


    Public Structure priviRiaDefault
        Dim WBType As Integer
        Dim CTempOrPixVal As Integer
        Dim CTemp As Integer
        Dim NumPixels As Integer
    End Structure

    Public Structure imrPROCSTEP
        Dim cbimindisp As Boolean
        Dim cbimoutdisp As Boolean
        Dim cbimoutsave As Boolean
        Dim enctype As String
        Dim jpeg_quality As Integer
    End Structure

    Public Structure imrIMOUTFNAUTODEFAULT
        Dim cbiminfn As Boolean
        Dim cbproctag As Boolean
        Dim tbprefix As String
        Dim tbsuffix As String
        Dim cbsuffix As Boolean
        Dim nudsuffix As Integer
    End Structure

#End Region

#Region "Enumerators -----------------------------------------------------------"

    Public Enum IPTYPE
        CGAIN
        OUTLINE
        FILECOPY
        WHITEBALANCE
    End Enum

    Public Enum ISLTYPE
        NOSIZILIMIT
        CENTER
        REDUCE
        SUBSAMP
    End Enum

#End Region

#Region "WB Menu"
    ' 05/01/24
    Private Sub ScreenCaptureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScreenCaptureToolStripMenuItem.Click
        ' The opacity is saved so it can be restored exactly after the capture. Hiding the form,
        ' removing it from the taskbar and setting opacity to zero together keep it out of the
        ' screenshot.
        Dim loadopacitybk As Double
        loadopacitybk = Me.Opacity
        Me.Visible = False
        Me.ShowInTaskbar = False
        Me.Opacity = 0.0
        ' DoEvents lets the hide take effect on screen before PrtScDisp sends the capture
        ' keystroke.
        System.Windows.Forms.Application.DoEvents()
        Dim retint As Integer

        retint = PrtScDisp()
        ' A negative index means no capture was made, and the input filename box is left as it
        ' was.
        If (retint >= 0) Then
            tbImInFN.Text = PicshowNew(retint).picname
        End If
        ' When frmPixelGetSet has a picture (its index is not negative), its rbNoEffect option is
        ' selected.
        If (Not frmPixelGetSet_picmemid < 0) Then
            frmPixelGetSet.rbNoEffect.Checked = True
        End If
        Me.Opacity = loadopacitybk  ' 09/07/11
        Me.ShowInTaskbar = True
        Me.Visible = True
        ' Mono's rebuilt window leaves each spin box's text box above its arrows: the text box is
        ' raised, then the arrows above it, so they draw and click again.
        For Each ud As NumericUpDown In New NumericUpDown() {nudProcLevel, nudEdgeLevel, nudSuffix, nudImQuality}
            ud.Controls(1).BringToFront()
            ud.Controls(1).BringToFront()
        Next
    End Sub

    ' 05/01/24
    Public Function PrtScDisp() As Integer
        Dim imfnstr As String
        Dim imfnidx As Integer
        ' The save folder comes from the input box. If its text names an open picture, that
        ' picture's path is used, otherwise the text itself; only the folder part is kept, and the
        ' program folder is used when that folder does not exist.
        imfnidx = fn2picmemid(tbImInFN.Text)
        If (imfnidx >= 0) Then
            imfnstr = PicshowNew(imfnidx).pathname
        Else
            imfnstr = tbImInFN.Text
        End If
        imfnstr = fnPathOnly(imfnstr)
        If (Directory.Exists(imfnstr) = False) Then
            imfnstr = DirProgram
        End If
        Dim screenCaptureFN As String
        ' Example: with ScCapNum at 3 the name is imrScreenCapture3.bmp in that folder. The
        ' counter advances even when the clipboard then turns out to hold no image.
        screenCaptureFN = imfnstr & "\" & "imrScreenCapture" & CStr(ScCapNum) & ".bmp"
        ScCapNum = ScCapNum + 1
        ' SendWait sends Ctrl+PrintScreen and waits for it to be processed before the clipboard is
        ' read below.
        SendKeys.SendWait("^{PRTSC}")

        Dim img0 As System.Drawing.Image
        If (Not Clipboard.GetImage() Is Nothing) Then
            Dim xdim, ydim As Integer
            xdim = Clipboard.GetImage().Width
            ydim = Clipboard.GetImage().Height
            img0 = New System.Drawing.Bitmap(xdim, ydim)
            ' An image that is not already 32bpp ARGB is redrawn into a new 32bpp ARGB bitmap of
            ' the same size. An ARGB clipboard image is used as it is, and the placeholder bitmap
            ' is disposed in both branches.
            If (Clipboard.GetImage().PixelFormat <> Imaging.PixelFormat.Format32bppArgb) Then
                Dim g As Graphics
                img0.Dispose()
                img0 = New System.Drawing.Bitmap(xdim, ydim, Imaging.PixelFormat.Format32bppArgb)
                g = Graphics.FromImage(img0)
                g.DrawImage(Clipboard.GetImage(), 0, 0, xdim, ydim)
                g.Dispose()
            Else
                img0.Dispose()
                img0 = Clipboard.GetImage()
            End If
            Dim idx1 As Integer
            ' picshowNewandRGB creates a window sized xdim by ydim under the capture filename. A
            ' negative index aborts before the image is attached.
            idx1 = picshowNewandRGB(screenCaptureFN, xdim, ydim, PicSt.outputimage)
            If idx1 < 0 Then Return idx1
            Dim pic1 As frmPicShow
            pic1 = PicshowNew(idx1)
            ' With AutoSize on, assigning the image resizes pb1 to fit it; switching back to
            ' Normal keeps that size.
            pic1.pb1.SizeMode = PictureBoxSizeMode.AutoSize
            pic1.pb1.Image = img0
            pic1.pb1.SizeMode = PictureBoxSizeMode.Normal
            pic1.pb1Width = xdim
            pic1.pb1Height = ydim
            Dim b4 As System.Drawing.Bitmap
            b4 = PicshowNew(idx1).pb1.Image
            ' The bitmap is stamped at 96 dpi, whatever resolution the clipboard image carried.
            Dim res As Single = 96
            b4.SetResolution(res, res)
            With pic1.pb1
                Dim dm As Integer
                ' Copies the pixels into cbuf(idx1), the buffer for this window. A negative result
                ' is reported as a memory error and returned to the caller.
                dm = imrGraphicModule.im2argbbuf(.Image, 0, 0, xdim, ydim, cbuf(idx1), pic1.argbTranspPb1)

                If (dm < 0) Then
                    If (cultureCur = "ja-JP") Then      ' 08/12/24
                        Call myMsgBox("picobj2rgbbuf()にメモリエラーがありました。", vbOKOnly, "imr: setbuf() of PicShow")
                    Else
                        Call myMsgBox("picobj2rgbbuf() had a memory error.", vbOKOnly, "imr: setbuf() of PicShow")
                    End If
                    Return (dm)
                End If
                ' The window is shown and marked loaded in PicshowNewLoaded and picstate only
                ' after the buffer copy succeeds.
                PicshowNew(idx1).Visible = True
                PicshowNewLoaded(idx1) = 1
                PicshowNew(idx1).picstate = 1
            End With
            Return (idx1)
        End If
        ' Without a clipboard image this returned 0, and the caller read window 0 (an error when empty).
        Return -1
    End Function

    ''' <summary>
    ''' Runs on both check and uncheck. Only checking switches the inputs to temperature mode, but
    ''' the swatch is repainted from the temperature colour either way.
    ''' </summary>
    Private Sub rbColorTemp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbColorTemp.CheckedChanged
        If (rbColorTemp.Checked) Then
            nudColorTemp.Enabled = True
            lblKelvin.Enabled = True
            nudWBPixels.Enabled = False
            lblPixAv.Enabled = False
        End If
        Call Me.setWB_lblcol(rWBTem1024, gWBTem1024, bWBTem1024)
        Call Me.notate_imoutfn()
    End Sub

    Private Sub nudColorTemp_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudColorTemp.ValueChanged
        If (rbColorTemp.Checked) Then
            ' The conversion runs only while temperature mode is selected. The swatch is then
            ' repainted from the same three variables passed to it, which
            ' rbColorTemp_CheckedChanged also paints from.
            Dim res As Integer = imrcolorTemp2rgb(nudColorTemp.Value, rWBTem1024, gWBTem1024, bWBTem1024)  'rgbC for 1024x1024 scale
            Call Me.setWB_lblcol(rWBTem1024, gWBTem1024, bWBTem1024)
        End If
        Call Me.notate_imoutfn()
    End Sub

    Private Sub rbWhitePixels_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbWBPixels.CheckedChanged
        ' Selecting pixel mode also turns click sampling on, and the button then offers Off.
        If (rbWBPixels.Checked) Then
            nudColorTemp.Enabled = False
            lblKelvin.Enabled = False
            nudWBPixels.Enabled = True
            lblPixAv.Enabled = True
            WBClickON = True   ' 05/01/20
            btnWBClickOnOff.Text = "Off"
        End If
        Call Me.setWB_lblcol(rWBPix1024, gWBPix1024, bWBPix1024)
        Call Me.notate_imoutfn()
    End Sub

    Private Sub nudPixels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudWBPixels.Click

    End Sub

    Private Sub nudPixels_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudWBPixels.ValueChanged
        Dim Pixnum As Integer
        Pixnum = nudWBPixels.Value
        ' The value is clamped first so that the value written back stays inside the control's
        ' range, which NumericUpDown requires.
        If (Pixnum < nudWBPixels.Minimum) Then
            Pixnum = nudWBPixels.Minimum
        ElseIf (Pixnum > nudWBPixels.Maximum) Then
            Pixnum = nudWBPixels.Maximum
        End If
        If (Pixnum > 0) Then
            ' Rounds down to the form 4k+1. Example: 10 gives (9\4)*4+1 = 9, 8 gives 5, and 1
            ' stays 1. Zero stays 0 and selects the whole-image average label.
            Pixnum = ((Pixnum - 1) \ 4) * 4 + 1
        Else
            Pixnum = 0
        End If
        ' Writing the snapped value raises ValueChanged again. A snapped value maps to itself, so
        ' the second pass changes nothing.
        nudWBPixels.Value = Pixnum

        If (Pixnum = 0) Then
            If (cultureCur = "ja-JP") Then
                lblPixAv.Text = "全画素" & vbCrLf & "平均"
            Else
                lblPixAv.Text = "Total Pixel Av."
            End If
        Else
            If (cultureCur = "ja-JP") Then
                lblPixAv.Text = "画素" & vbCrLf & "平均"
            Else
                lblPixAv.Text = "Pixel Average"
            End If
        End If
        Call Me.notate_imoutfn()
    End Sub

    ''' <summary>
    ''' Paints lblCol with the colour of an RGB triple. The channels are clamped at zero, scaled so
    ''' the largest becomes 255, and then passed through a gamma curve with a linear segment near
    ''' black.
    ''' </summary>
    Public Sub setWB_lblcol(ByVal rin As Integer, ByVal gin As Integer, ByVal bin As Integer)

        ' Declared with upper bound 256, so it has 257 entries; only 0 to 255 are filled and
        ' indexed.
        Static sRGBTab(256) As Byte
        ' Once sRGBTabBuilt is True the table is not rebuilt. As a Static local it is built once per
        ' form instance.
        Static sRGBTabBuilt As Boolean
        ' 08/12/01
        If (sRGBTabBuilt = False) Then
            Dim b As Double
            Dim i As Integer
            For i = 0 To 255
                ' The curve is 4.5*b below 0.018 and 1.099*b^0.45-0.099 otherwise, rounded to
                ' 0..255. Example: i=128 gives b≈0.502, then 1.099*0.7333-0.099≈0.707, and
                ' 0.707*255+0.5≈180.8, stored as 180. The values 0 and 255 map to themselves.
                b = i / 255
                If (b >= 0.018) Then
                    b = 1.099 * (b ^ 0.45) - 0.099
                Else
                    b = 4.5 * b
                End If
                b = b * 255 + 0.5
                sRGBTab(i) = Int(b)
            Next
            sRGBTabBuilt = True
        End If

        If (rin < 0) Then rin = 0
        If (gin < 0) Then gin = 0
        If (bin < 0) Then bin = 0
        Dim max As Integer
        max = Math.Max(Math.Max(rin, gin), bin)
        Dim rr, gg, bb As Integer
        ' Example: (512, 1024, 256) has max 1024 and scales with rounding to (128, 255, 64).
        ' All-zero input gives white.
        If (max > 0) Then
            rr = (rin * 255 + max \ 2) \ max
            gg = (gin * 255 + max \ 2) \ max
            bb = (bin * 255 + max \ 2) \ max
        Else
            rr = 255
            gg = 255
            bb = 255
        End If

        Dim colcorfactor As Single
        Dim rrr, ggg, bbb As Integer
        rrr = sRGBTab(rr)
        ggg = sRGBTab(gg)
        bbb = sRGBTab(bb)
        ' With the factor at 1, the table values are used unchanged.
        colcorfactor = 1
        rrr = colcorfactor * rrr
        ggg = colcorfactor * ggg
        bbb = colcorfactor * bbb
        lblCol.BackColor = Color.FromArgb(255, rrr, ggg, bbb)
    End Sub
    Private Sub lblCol_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCol.BackColorChanged
    End Sub

    Private Sub lblCol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCol.Click

    End Sub

    ''' <summary>
    ''' Toggles only in pixel mode. The button text names the state that the next click switches to.
    ''' </summary>
    Private Sub btnWBClickOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWBClickOnOff.Click
        If (rbWBPixels.Checked) Then
            If (WBClickON = True) Then
                WBClickON = False
                btnWBClickOnOff.Text = "On"
            Else
                WBClickON = True
                btnWBClickOnOff.Text = "Off"
            End If
        End If
    End Sub
#End Region

#Region " Change Image to Another "
    Private Sub NewImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewImageToolStripMenuItem.Click
        frmNewImage.Show()
        ' When frmPixelGetSet has a picture, its effect choice is reset to rbNoEffect.
        If (Not frmPixelGetSet_picmemid < 0) Then
            frmPixelGetSet.rbNoEffect.Checked = True
        End If
    End Sub

    Private Sub cbImSizeLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbImSizeLimit.CheckedChanged
        Call Me.notate_imoutfn()
    End Sub

    Private Sub tbWOutLimit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbWOutLimit.TextChanged
        Call Me.notate_imoutfn()
    End Sub

    Private Sub tbHOutLimit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbHOutLimit.TextChanged
        Call Me.notate_imoutfn()
    End Sub
#End Region

#Region " Redraw Line and Rect Regions "

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Call displayLineRectTimer()
    End Sub

    '10/01/16
    Public Sub displayLineRectTimer()
        Static CountRedrawLineRect As Integer
        Dim i As Integer
        If (Not frmRectSetting_picmemid < 0) Then
            With PicshowNew(frmRectSetting_picmemid)
                ' The rectangle is drawn only while xywhRectDispON is set.
                If (.xywhRectDispON) Then
                    Call .imrDrawRectPb1(.xRect, .yRect, .wRect, .hRect)
                End If
            End With
            If (CountRedrawLineRect >= 3) Then
                PicshowNew(frmRectSetting_picmemid).pb1.Refresh()
            End If
        End If

        If (Not frmTranspCol_picmemid < 0) Then
            ' In Rect2LR mode, rbLine chooses a line between the two stored points instead of the
            ' rectangle. Other modes always draw the rectangle.
            If (frmTranspCol.transpColCase = TRACOL.Rect2LR) Then
                If (frmTranspCol.rbLine.Checked) Then
                    frmTranspCol.imrDrawLineinPb2(xRect2first, yRect2first, xRect2Second, yRect2Second)
                Else
                    frmTranspCol.imrDrawRect2Pb2(xRect2, yRect2, wRect2, hRect2)
                End If
            Else
                frmTranspCol.imrDrawRect2Pb2(xRect2, yRect2, wRect2, hRect2)
            End If
            If (CountRedrawLineRect >= 3) Then
                PicshowNew(frmTranspCol_picmemid).pb1.Refresh()
            End If
        End If
        ' 10/01/16
        If (Not frmPixelGetSet_picmemid < 0) Then
            ' Overlays for frmPixelGetSet are drawn only in the Rect1LR and AnotherPoint states.
            ' In gradation mode, AnotherPoint adds a second line from the third and fourth points.
            If (drawPLA_DOT = PLA_DOT.Rect1LR Or drawPLA_DOT = PLA_DOT.AnotherPoint) Then
                If (frmPixelGetSet.rbLine.Checked) Then
                    frmPixelGetSet.imrDrawLineinPb1(xRect1First, yRect1First, xRect1Second, yRect1Second)
                ElseIf (frmPixelGetSet.rbGradation.Checked) Then
                    If (drawPLA_DOT = PLA_DOT.AnotherPoint) Then
                        frmPixelGetSet.imrDraw2LinesinPb1(xRect1First, yRect1First, xRect1Second, yRect1Second, xRect1Third, yRect1Third, xRect1Fourth, yRect1Fourth)
                    Else
                        frmPixelGetSet.imrDrawLineinPb1(xRect1First, yRect1First, xRect1Second, yRect1Second)
                    End If
                ElseIf (frmPixelGetSet.rbArea.Checked) Then
                    With PicshowNew(frmPixelGetSet_picmemid)
                        Call .imrDrawRectPb1(xRect1, yRect1, wRect1, hRect1)
                    End With
                End If
                If (CountRedrawLineRect >= 3) Then
                    PicshowNew(frmPixelGetSet_picmemid).pb1.Refresh()
                End If
            End If
        End If

        If (Not frmAffine_picmemid < 0) Then
            With frmAffine
                If (.showAngleLineON) Then
                    Call .imrAngleLineinPb1(.nudx1.Value, .nudy1.Value, .nudx2.Value, .nudy2.Value)
                End If
            End With
            If (CountRedrawLineRect >= 3) Then
                PicshowNew(frmAffine_picmemid).pb1.Refresh()
            End If
        End If

        ' This is a one-shot request. pb1 and the pb2 boxes at z-order positions 1 onward are
        ' refreshed, then the index is reset to -1 so the next tick skips it.
        If (Not RefreshPBatTimer_picmemid < 0) Then
            With PicshowNew(RefreshPBatTimer_picmemid)
                .pb1.Refresh()
                For i = 1 To .pb2Zordernum - 1
                    Dim j As Integer
                    j = .pb2Zorder2pb2id(i)
                    .pb2(j).Refresh()
                Next
            End With
            RefreshPBatTimer_picmemid = -1
        End If
        CountRedrawLineRect = CountRedrawLineRect + 1  ' 10/09/26
        ' The counter wraps from 4 back to 0.
        If (CountRedrawLineRect >= 4) Then CountRedrawLineRect = 0
    End Sub

#End Region

#Region " Graphic File Format Setting "

    Private Sub combDragDropOutFNExt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles combDragDropOutFNExt.SelectedIndexChanged
        My.Settings.encTypeText = combDragDropOutFNExt.Text   ' Mono's ComboBox raises no TextChanged for its binding
        Call Me.setDDImFormatControl()
    End Sub

    ''' <summary>
    ''' Shows the format and quality controls only when cbImOutSave is checked. For GIF and JPG the
    ''' quality box gets that format's range and stored value; for BMP, ICO, PNG and TIF it is
    ''' hidden; INPUT or any other text leaves it as it was.
    ''' </summary>
    Private Sub setDDImFormatControl()
        Dim selstr As String
        If (cbImOutSave.Checked = True) Then
            selstr = UCase(combDragDropOutFNExt.Text)
            Select Case selstr

                Case "GIF"
                    If (cultureCur = "ja-JP") Then
                        lblImQuality.Text = "GIFタイプ" & vbCrLf & "(0～5) "
                    Else
                        lblImQuality.Text = "GIF Type" & vbCrLf & "(0 to 5) "
                    End If

                    ' The range is widened before Value is set, because NumericUpDown rejects a
                    ' Value outside Minimum..Maximum and the box may still hold the other format's
                    ' range. GIF quality is clamped to 0..5, and the range is then narrowed to
                    ' match.
                    nudImQuality.Minimum = -10000
                    nudImQuality.Maximum = 1000
                    If (Gif_quality < 0) Then
                        Gif_quality = 0
                    ElseIf (Gif_quality > 5) Then
                        Gif_quality = 5
                    End If
                    nudImQuality.Value = Gif_quality
                    nudImQuality.Minimum = 0
                    nudImQuality.Maximum = 5
                    lblImQuality.Visible = True
                    nudImQuality.Visible = True
                Case "JPG"
                    If (cultureCur = "ja-JP") Then
                        lblImQuality.Text = "JPEG画質" & vbCrLf & "(1～100) "
                    Else
                        lblImQuality.Text = "JPG Quality" & vbCrLf & "(1～100) "
                    End If
                    ' Same pattern for JPG with 1..100; for example, a stored 0 becomes 1.
                    nudImQuality.Minimum = -10000
                    nudImQuality.Maximum = 1000
                    If (Jpeg_quality < 1) Then
                        Jpeg_quality = 1
                    ElseIf (Jpeg_quality > 100) Then
                        Jpeg_quality = 100
                    End If
                    nudImQuality.Value = Jpeg_quality
                    nudImQuality.Minimum = 1
                    nudImQuality.Maximum = 100
                    lblImQuality.Visible = True
                    nudImQuality.Visible = True
                Case "BMP", "ICO", "PNG", "TIF"   ' 09/02/08
                    lblImQuality.Visible = False
                    nudImQuality.Visible = False
                Case "INPUT"
                Case Else

            End Select
            combDragDropOutFNExt.Visible = True
            lblImFormat.Visible = True
        Else
            combDragDropOutFNExt.Visible = False
            lblImFormat.Visible = False
            nudImQuality.Visible = False
            lblImQuality.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Setting Value in setDDImFormatControl also lands here and writes the same value back. For
    ''' other formats the change is not stored.
    ''' </summary>
    Private Sub nudImQuality_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudImQuality.ValueChanged
        Dim selstr As String
        selstr = UCase(combDragDropOutFNExt.Text)
        Select Case selstr
            Case "GIF"
                Gif_quality = nudImQuality.Value
            Case "JPG"
                Jpeg_quality = nudImQuality.Value

        End Select
    End Sub

    Private Sub rbCorEff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEffect.CheckedChanged, rbCorrection.CheckedChanged
        Call notate_imoutfn()
    End Sub

    Private Sub frmImrMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

    End Sub
    Private Sub nudNoiseDel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudNoiseDel.ValueChanged
        Call Me.notate_imoutfn()
    End Sub
#End Region

End Class
#End Region
