' Loads an image file, or takes an output image already shown, into this picture window. It copies
' the pixels into the channel buffers cbuf(picmemid) and records the result in
' PicshowNewLoaded(picmemid). PicShowInit calls resize_sub first; on its first run that calls
' formSizeInit, which sizes the form from Wimorg/Himorg and the saved settings. PicShowInit then
' decodes the file, turns it into a 32bpp ARGB bitmap, fills cbuf and resets the overlay picture
' box tables. The Resize handler reuses resize_sub and moves the overlays, and TerminatePicshowNew
' frees the buffers and controls and clears every shared id that points at this slot.
Option Strict Off
Option Explicit On


Partial Public Class frmPicShow
	Inherits System.Windows.Forms.Form

	Private Sub frmPicShow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Marks this slot as the active one for shared tools; TerminatePicshowNew sets it back to
        ' -1 when this slot closes.
        curImdisp.picmemid_act = picmemid
	End Sub

	Private Sub PicShow_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' The scroll offset of pb1 starts at the panel's top-left corner; resize_sub later keeps
		' it between pb1leftmin/pb1topmin and zero.
		pb1Left = 0
		pb1Top = 0
		pb1.Left = pb1Left
		pb1.Top = pb1Top
        BackColor = My.Settings.BackColor
        Panel1.BackColor = My.Settings.BackColor
        ' While the main form's colour-gain item is disabled, the transparency and icon items here
        ' are disabled as well.
        If frmImrMain.imrColGainCToolStripMenuItem.Enabled = False Then
            TransparentPb1ToolStripMenuItem.Enabled = False
            TransparentPb2ToolStripMenuItem.Enabled = False
            IcoToolStripMenuItem.Enabled = False
        End If
	End Sub

    ''' <summary>
    ''' Before the call, picstate, pathname, picmemid, Wimorg and Himorg must be set, because
    ''' sizing, bitmap allocation and the final size check read them. The result goes to
    ''' PicshowNewLoaded(picmemid): 2 or PicSt.loadedimage for a loaded file, 3 for an output image,
    ''' PicSt.ERR when the buffer fill fails, and -2 for any other failure.
    ''' </summary>
    Public Sub PicShowInit()
        Dim ret As Integer
        Dim wimNew, himNew, dpiX, dpiY As Integer
        ' Becomes True only on the direct 32-bit BMP path, which fills cbuf itself, so the later
        ' copy into cbuf is skipped there.
        Dim diffsamesizeON As Boolean = False
        ' bmp24and32check writes the bit depth here, so any file that is not a BMP or ICO keeps 0
        ' and never takes the direct 32-bit read.
        BMP24or32bits = 0
        ' Runs before the image is loaded; on its first call it goes through formSizeInit, which
        ' sets pb1Width/pb1Height and the form limits from Wimorg/Himorg.
        resize_sub()
        ' Opaque black is the default transparency colour for the ARGB buffer conversions, and
        ' overlay slot 0 copies it below.
        argbTranspPb1.A = 255 : argbTranspPb1.R = 0 : argbTranspPb1.G = 0 : argbTranspPb1.B = 0
        Select Case picstate
            ' State 5 follows the same loading path as a loaded image but ends in state 2 instead
            ' of PicSt.loadedimage.
            Case PicSt.loadedimage, 5
                Dim extC As String
                Dim pbim As System.Drawing.Bitmap
                extC = UCase(fnExtension(pathname))
                Try
                    Select Case extC
                        Case "BMP", "ICO"
                            ret = bmp24and32check(pathname, wimNew, himNew, BMP24or32bits)
                            If BMP24or32bits = 32 And ret >= 0 Then
                                Dim idx As Integer
                                ' Last index of a w*h pixel array; for example, 640x480 gives
                                ' 307199, so each channel array holds 307200 entries.
                                idx = wimNew * himNew - 1
                                With cbuf(picmemid)
                                    Try
                                        If .r Is Nothing Then
                                            ReDim .r(idx)
                                            ReDim .g(idx)
                                            ReDim .b(idx)
                                            ReDim .a(idx)
                                        ElseIf .r.Length <> idx Then
                                            .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                                            ReDim .r(idx)
                                            ReDim .g(idx)
                                            ReDim .b(idx)
                                            ReDim .a(idx)
                                        End If
                                    Catch ex As Exception
                                        ' If allocation fails, for example on a very large image,
                                        ' all four channels are dropped together so none is left
                                        ' half-sized, and the slot is marked failed.
                                        .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                                        myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                                        PicshowNewLoaded(picmemid) = -2
                                        Exit Sub
                                    End Try
                                End With
                                ' The 32-bit BMP is read straight into the channel buffers. An
                                ' ARGB bitmap is then built from them so the alpha channel is
                                ' kept, and it gets the file's own dpi.
                                ret = bmp32read(pathname, wimNew, himNew, dpiX, dpiY, cbuf(picmemid))
                                ' bmp32read has shown its message; the slot is marked failed.
                                If ret <> 0 Then PicshowNewLoaded(picmemid) = -2 : Exit Sub
                                pbim = New Bitmap(wimNew, himNew, Imaging.PixelFormat.Format32bppArgb)
                                ret = imfromargbbuf(pbim, 0, 0, wimNew, himNew, cbuf(picmemid), argbTranspPb1)
                                pbim.SetResolution(dpiX, dpiY)
                                diffsamesizeON = True
                            ElseIf extC = "ICO" Then
                                ret = icocheck(pathname, wimNew, himNew)
                                If ret >= 0 And wimNew > 1 And himNew > 1 Then
                                    Dim iconobj As System.Drawing.Icon
                                    iconobj = New System.Drawing.Icon(pathname)
                                    pbim = iconobj.ToBitmap
                                    ' ToBitmap returns a new bitmap, so the icon can be released
                                    ' right away.
                                    iconobj.Dispose()
                                    iconobj = Nothing
                                Else
                                    pbim = New Bitmap(pathname)
                                End If
                            Else
                                pbim = New Bitmap(pathname)
                            End If
                        Case Else
                            pbim = New Bitmap(pathname)
                    End Select
                Catch ex As Exception
                    If cultureCur = "ja-JP" Then
                        myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                    Else
                        myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                    End If
                    ' A file that could not be read leaves the slot marked failed, not as it was.
                    PicshowNewLoaded(picmemid) = -2
                    Exit Sub
                End Try

                ' libgdiplus reads 0 dpi from a file without a resolution (GDI+ gives 96), and a 0 dpi
                ' made SetResolution below throw.
                If pbim.HorizontalResolution <= 0 Or pbim.VerticalResolution <= 0 Then pbim.SetResolution(96, 96)
                ' The palette is read here, while pbim still exists; pbim is disposed further
                ' down.
                palettepb1 = pbim.Palette

                ' Stored as the last input that opened; on close, TerminatePicshowNew shows it in
                ' the main form's file box if pathname no longer exists.
                curImdisp.lastOKpath_in = pathname

                ' Every image shown ends up as a new 32bpp ARGB bitmap of Wimorg x Himorg with the
                ' source's resolution. 8-bit indexed sources are expanded through their palette,
                ' and any other format is drawn onto it.
                If pbim.PixelFormat <> Imaging.PixelFormat.Format32bppArgb Then
                    '結局、可視化画像は24ビットか32ビットが前提
                    Dim imNew As New Bitmap(Wimorg, Himorg, Imaging.PixelFormat.Format32bppArgb)
                    imNew.SetResolution(pbim.HorizontalResolution, pbim.VerticalResolution)
                    If pbim.PixelFormat = Imaging.PixelFormat.Format8bppIndexed Then
                        ' A 256-entry lookup table: each 8-bit pixel index picks one packed ARGB
                        ' value.
                        Dim ipal(255) As Integer
                        Dim i, nEntries As Integer, palRet As Integer
                        Dim dat1, dat32 As Imaging.BitmapData
                        ' Both bitmaps are locked so imr32from8bitIm can read indices and write
                        ' pixels through raw row pointers. Each row is reached by its stride,
                        ' which can be wider than the image; an 8-bit row of width 101 has stride
                        ' 104.
                        dat32 = imNew.LockBits(New Rectangle(0, 0, Wimorg, Himorg), Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
                        dat1 = pbim.LockBits(New Rectangle(0, 0, Wimorg, Himorg), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format8bppIndexed)
                        With pbim.Palette
                            nEntries = .Entries.Length
                            For i = 0 To nEntries - 1
                                With .Entries(i)
                                    ' CInt(.A) * 16777216 overflowed for any alpha of 128 or more, so no
                                    ' paletted image opened; ToArgb packs the same ARGB bits.
                                    ipal(i) = .ToArgb()
                                End With
                            Next
                        End With
                        ret = imr32from8bitIm(dat32.Scan0, dat32.Stride, Wimorg, Himorg, ipal, palRet, _
                                            dat1.Scan0, dat1.Stride)
                        ' Both locks are released before the new image goes to pb1 and the source
                        ' is disposed.
                        pbim.UnlockBits(dat1)
                        imNew.UnlockBits(dat32)
                        pb1.Image = imNew
                        pb1.SizeMode = PictureBoxSizeMode.Normal
                        pb1Width = Wimorg : pb1Height = Himorg
                        pbim.Dispose() : pbim = Nothing
                    Else
                        ' With AutoSize on while the image is assigned, pb1 takes the image's
                        ' size; setting Normal afterwards keeps that size for resize_sub to
                        ' adjust.
                        pb1.SizeMode = PictureBoxSizeMode.AutoSize
                        pb1.Image = imNew
                        ' DrawImage turns the remaining formats, such as 24-bit, into the 32bpp
                        ' canvas, which has the source's resolution so the drawing is not scaled.
                        With Graphics.FromImage(pb1.Image)
                            .DrawImage(pbim, 0, 0)
                            pb1.SizeMode = PictureBoxSizeMode.Normal
                            pb1Width = Wimorg : pb1Height = Himorg
                            pbim.Dispose() : pbim = Nothing
                            .Dispose()
                        End With
                    End If
                    ' For converted sources, cbuf is filled from the image now on pb1; the direct
                    ' 32-bit BMP path filled cbuf already and skips this.
                    If diffsamesizeON = False Then ret = setim2cbufAtPicShowInit(pb1.Image)
                Else
                    '32ビット色の場合
                    ret = setim2cbufAtPicShowInit(pbim)
                    ' The 32bpp source is copied into cbuf first, and the shown bitmap is then
                    ' rebuilt from cbuf with argbTranspPb1, so the screen and the buffer hold the
                    ' same pixels.
                    Dim imNew As New Bitmap(Wimorg, Himorg, Imaging.PixelFormat.Format32bppArgb)
                    imNew.SetResolution(pbim.HorizontalResolution, pbim.VerticalResolution)
                    imfromargbbuf(imNew, 0, 0, Wimorg, Himorg, cbuf(picmemid), argbTranspPb1)
                    pb1.SizeMode = PictureBoxSizeMode.AutoSize
                    pb1.Image = imNew
                    pb1.SizeMode = PictureBoxSizeMode.Normal
                    pb1Width = Wimorg : pb1Height = Himorg
                    pbim.Dispose() : pbim = Nothing
                End If
                ' Success needs the shown image to match Wimorg x Himorg and the buffer fill to
                ' have returned 0. On a size mismatch the message is shown and the slot is marked
                ' -2, while picstate stays as it was.
                If pb1.Image.Width = Wimorg And pb1.Image.Height = Himorg Then
                    If ret = 0 Then
                        ' State 5 turns into 2 and every other state into PicSt.loadedimage; the
                        ' new state is also the slot's result.
                        If picstate = 5 Then
                            picstate = 2
                        Else
                            picstate = PicSt.loadedimage
                        End If
                        PicshowNewLoaded(picmemid) = picstate
                    Else
                        ' ret can be -65 or -66 from setim2cbufAtPicShowInit; the negative code
                        ' that it stored on -66 is replaced by PicSt.ERR here.
                        picstate = PicSt.ERR : PicshowNewLoaded(picmemid) = picstate
                    End If
                Else
                    If cultureCur = "ja-JP" Then
                        myMsgBox("画像サイズが、画像の内容とImage1.Pictureプロパティでことなります。", , _
                                 "PicShow's PicShowInit()")
                    Else
                        myMsgBox("Size of Image1.Picture is different from one of an actual image.", , _
                                 "PicShow's PicShowInit()")
                    End If
                    PicshowNewLoaded(picmemid) = -2
                End If

            Case PicSt.outputimage
                ' The image already on pb1 goes through a local because the parameter is ByRef,
                ' and it is assigned back afterwards. Success marks the slot 3.
                Dim pi As Image = pb1.Image
                ret = setim2cbufAtPicShowInit(pi)
                pb1.Image = pi
                If ret = 0 Then
                    PicshowNewLoaded(picmemid) = 3
                Else
                    PicshowNewLoaded(picmemid) = -2
                End If

            Case Else
                PicshowNewLoaded(picmemid) = -2
        End Select
        ' Lowest allowed scroll offsets: a 1000-pixel-wide image in a 600-pixel panel gives
        ' pb1leftmin = -400. An image smaller than the panel gives a positive value, which
        ' resize_sub caps at 0.
        pb1leftmin = Wimorg - Panel1.Width : pb1leftmin = -pb1leftmin
        pb1topmin = Himorg - Panel1.Height : pb1topmin = -pb1topmin
        ' Zoom starts again at 1; whenever pb1disp_zoom is above 1, resize_sub rounds pb1's size
        ' to a multiple of it.
        pb1disp_zoom = 1

        ' Overlay slot 0 is pb1 itself at Z-order 0. Slots 1 to PB2MAX start unused (-1) with
        ' opaque black transparency, and pb2Zordernum = 1 means only pb1 is in the stack.
        pb2ZorderfromPb2id(0) = 0
        For ret = 1 To PB2MAX
            pb2ZorderfromPb2id(ret) = -1
        Next ret
        pb2Zorder2pb2id(0) = 0
        argbTranspPb2(0).A = argbTranspPb1.A : argbTranspPb2(0).R = argbTranspPb1.R : argbTranspPb2(0).G = argbTranspPb1.G : argbTranspPb2(0).B = argbTranspPb1.B
        For ret = 1 To PB2MAX
            pb2Zorder2pb2id(ret) = -1 : argbTranspPb2(ret).A = 255 : argbTranspPb2(ret).R = 0 : argbTranspPb2(ret).G = 0 : argbTranspPb2(ret).B = 0
        Next ret
        pb2Zordernum = 1
        pb2inpb1(0).Left = 0 : pb2inpb1(0).Top = 0
        pb2iminpb1im(0).Left = 0 : pb2iminpb1im(0).Top = 0
        ' Slot 0 covers the whole image at the origin.
        With pb2ltwh(0)
            .Left = 0
            .Top = 0
            .Width = Wimorg
            .Height = Himorg
        End With
        ' Ids 1 to 9 and PB2MAX point to the ten overlay boxes pb21 to pb210.
        pb2(0) = pb1
        pb2(1) = pb21 : pb2(2) = pb22 : pb2(3) = pb23 : pb2(4) = pb24
        pb2(5) = pb25 : pb2(6) = pb26 : pb2(7) = pb27 : pb2(8) = pb28
        pb2(9) = pb29 : pb2(PB2MAX) = pb210
        pb1roiforPb2fixON = False
    End Sub

    Private Sub PicShow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    Private Sub frmPicShow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        TerminatePicshowNew()
    End Sub
    Public Sub TerminatePicshowNew()
        ' terminatedON lets the teardown run only once, since both FormClosed and direct callers
        ' reach it.
        If terminatedON Then Exit Sub Else terminatedON = True
        ' Tool windows and shared ids bound to this slot are closed or set back to -1, so nothing
        ' keeps pointing at the closing window.
        If frmTranspCol_picmemid = picmemid Then
            frmTranspCol_picmemid = -1
            frmTranspCol.Close()
        End If
        If frmPixelGetSet_picmemid = picmemid Then
            frmPixelGetSet_picmemid = -1
            frmPixelGetSet.Close()
        End If
        If curImdisp.picmemid_act = picmemid Then
            curImdisp.picmemid_act = -1
        End If
        If RefreshPBatTimer_picmemid = picmemid Then RefreshPBatTimer_picmemid = -1

        If PixvalnewON Then
            PixvalNew(picmemid).TerminatePixValNew()
            PixvalNew(picmemid).Close()
        End If

        ' Slots that came from a file (states 2, loadedimage, 5) are set to 0; processed, output
        ' and error states are set to -2. Any other state leaves the slot's value unchanged.
        Select Case picstate
            Case 2, PicSt.loadedimage, 5
                PicshowNewLoaded(picmemid) = 0
            Case PicSt.procimage, PicSt.outputimage, 6
                PicshowNewLoaded(picmemid) = -2
            Case PicSt.ERR, PicSt.AFile, PicSt.ImFile
                PicshowNewLoaded(picmemid) = -2
        End Select

        Picmemid2Picnum(picmemid) = -1
        Dim i As Integer
        ' Other loaded windows of the same image size that have a pixel-value window open get
        ' PixVal(-1, -1).
        For i = 0 To PICSHOWMAX
            If i <> picmemid Then
                With PicshowNew(i)
                    If PicshowNewLoaded(i) > 0 Then
                        If .PixvalnewON Then
                            If .Wimorg = Wimorg And .Himorg = Himorg Then
                                PixvalNew(i).PixVal(-1, -1)
                            End If
                        End If
                    End If
                End With
            End If
        Next
        With cbuf(picmemid)
            .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
        End With

        ' The image is disposed before its picture box.
        If pb1.Image IsNot Nothing Then pb1.Image.Dispose() : pb1.Image = Nothing
        pb1.Dispose() : pb1 = Nothing

        ' Errors from closing the rectangle settings form are ignored.
        Try
            If frmRectSetting_picmemid = picmemid Then
                frmRectSetting.Close()
            End If
        Catch exs As Exception
            'なんの意味も無い行
        End Try
        If picmemid = picmemidCopy Then picmemidCopy = -1
        ' Only overlays that are in the Z-order (value >= 0) own a box to dispose; after that
        ' every overlay entry and path is cleared.
        For i = 1 To PB2MAX
            If pb2ZorderfromPb2id(i) >= 0 Then pb2(i).Dispose() : pb2(i) = Nothing : pb2ZorderfromPb2id(i) = -1
            pb2Zorder2pb2id(i) = -1 : pb2pathname(i) = ""
        Next
        pb2Zordernum = 1

        If chkpredisp1.picmemid = picmemid Then chkpredisp1.fn = "" : chkpredisp1.w = 0 : chkpredisp1.h = 0 : chkpredisp1.reduceON = False : chkpredisp1.picmemid = -1
        ' When this was the main input, the main form's file box shows pathname if that file still
        ' exists, and otherwise lastOKpath_in.
        If curImdisp.picmemid_in = picmemid Then
            'メイン入力画像無しの場合
            curImdisp.picmemid_in = -1 : curImdisp.picnum_in = -1

            If System.IO.File.Exists(pathname) Then
                frmImrMain.tbImInFN.Text = pathname
            Else
                frmImrMain.tbImInFN.Text = curImdisp.lastOKpath_in
            End If
        End If

        ' Checking the My.Forms backing field first keeps the frmAffine default instance from
        ' being created just to close it.
        If frmAffine_picmemid = picmemid AndAlso Not My.Forms.m_frmAffine Is Nothing Then
            frmAffine.Close()

        End If
    End Sub

    Private Sub PicShow_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        ' formSizeInit and resize_sub set the exit1/exit2 flags around their own size changes, so
        ' the Resize events those changes raise do not start resize_sub again.
        If picshowresizePub_exit Then Exit Sub
        If picshowresize_exit1 Or picshowresize_exit2 Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub

        resize_sub()
        If PixvalnewON Then getxywhdispForPixVal()


        Dim i, i2 As Integer
        ' Each overlay's position is its offset inside pb1 plus pb1's scroll offset; an overlay at
        ' 50 with pb1Left = -30 lands at 20.
        For i = 1 To pb2Zordernum - 1
            i2 = pb2Zorder2pb2id(i)
            If i2 >= 0 Then
                With pb2ltwh(i2)
                    .Left = pb2inpb1(i2).Left + pb1Left
                    .Top = pb2inpb1(i2).Top + pb1Top
                End With
            End If
        Next

        ' The flag is set before Refresh so the repaint rebuilds the display from memory.
        pb1DispMemRefreshON = True
        pb1.Refresh()
    End Sub

    Public Sub resize_sub()
        If picshowresize_exit1 Or picshowresize_exit2 Then Exit Sub
        ' firstON survives between calls: the first call runs formSizeInit, and later calls in
        ' Normal state save the form size to the settings.
        Static firstON As Boolean

        picshowresize_exit2 = True
        If firstON Then
            If WindowState = FormWindowState.Normal Then
                My.Settings.wFrmPicShow = Me.Width
                My.Settings.hFrmPicShow = Me.Height
            End If
        Else
            formSizeInit()
            firstON = True
        End If

        ' Minimum limits first, then maximum; formSizeInit keeps each maximum at least as large as
        ' its minimum, so the size ends up in range.
        If Me.Width < Wformmin Then Me.Width = Wformmin
        If Me.Height < Hformmin Then Me.Height = Hformmin
        If Me.Width > Wformmax Then Me.Width = Wformmax
        If Me.Height > Hformmax Then Me.Height = Hformmax

        Panel1.Width = Me.Width - FrameWidth2 - MarginWidth2
        Panel1.Height = Me.Height - HeaderPlusFrameWidth - MarginWidth2

        Dim z As Integer = pb1disp_zoom
        If Panel1.Width >= pb1Width Then
            pb1.Width = pb1Width
        Else
            If z > 1 Then 'zの整数倍に統一
                ' Rounds up to a multiple of z; a 605-pixel panel with z = 4 gives 608.
                pb1.Width = ((Panel1.Width + z - 1) \ z) * z
            Else
                pb1.Width = Panel1.Width
            End If
        End If
        If Panel1.Height >= pb1Height Then
            pb1.Height = pb1Height
        Else
            If z > 1 Then 'zの整数倍に統一
                pb1.Height = ((Panel1.Height + z - 1) \ z) * z
            Else
                pb1.Height = Panel1.Height
            End If
        End If

        ' The offset limit is capped at 0 so an image smaller than the panel cannot scroll; the
        ' current offsets are then pulled inside the limits.
        pb1leftmin = pb1Width - Panel1.Width : pb1leftmin = -pb1leftmin : If pb1leftmin > 0 Then pb1leftmin = 0
        pb1topmin = pb1Height - Panel1.Height : pb1topmin = -pb1topmin : If pb1topmin > 0 Then pb1topmin = 0
        If pb1Left < pb1leftmin Then pb1Left = pb1leftmin
        If pb1Top < pb1topmin Then pb1Top = pb1topmin
        LastWindowState = WindowState
        picshowresize_exit2 = False
    End Sub

    Private Sub formSizeInit()
        picshowresize_exit1 = True
        pb1.SizeMode = PictureBoxSizeMode.Normal
        pb1Width = Wimorg : pb1Height = Himorg

        Wformmin = 0
        Hformmin = 0
        ' Setting the height to 0 lets the form fall to its own minimum, which is read back as the
        ' height of the title bar plus the frame.
        Me.Height = 0
        HeaderPlusFrameWidth = Me.Height
        Wformmin = 200
        Hformmin = 200
        FrameWidth2 = 8
        Dim MW As Integer = 8 * 2
        MarginWidth2 = MW * 2
        ' Largest useful form size; Wimorg = 1000 gives 1000 + 8 + 32 = 1040, with the minimum of
        ' 200 as the floor.
        Wformmax = Wimorg + FrameWidth2 + MarginWidth2
        If Wformmax < Wformmin Then Wformmax = Wformmin
        Hformmax = Himorg + HeaderPlusFrameWidth + MarginWidth2
        If Hformmax < Hformmin Then Hformmax = Hformmin

        Panel1.Left = MW : Panel1.Top = MW
        pb1Left = 0 : pb1Top = 0
        pb1.Left = pb1Left : pb1.Top = pb1Top

        picshowresize_exit1 = False

        wScreen = My.Computer.Screen.Bounds.Width : hScreen = My.Computer.Screen.Bounds.Height
        ' The saved size is limited to the screen and set to 300 when it is too small, and the
        ' form takes that size.
        If My.Settings.wFrmPicShow > wScreen Then
            My.Settings.wFrmPicShow = wScreen
            Me.Width = wScreen
        ElseIf My.Settings.wFrmPicShow >= 300 Then
            Me.Width = My.Settings.wFrmPicShow
        Else
            My.Settings.wFrmPicShow = 300
            Me.Width = 300
        End If

        If My.Settings.hFrmPicShow > hScreen Then
            My.Settings.hFrmPicShow = hScreen
            Me.Height = hScreen
        ElseIf My.Settings.hFrmPicShow > 300 Then
            Me.Height = My.Settings.hFrmPicShow
        Else
            My.Settings.hFrmPicShow = 300
            Me.Height = 300
        End If

    End Sub

    ''' <summary>
    ''' Sizes cbuf(picmemid) to the image, or to Wimorg x Himorg when im is Nothing, and fills it
    ''' only for states 5 and loadedimage. It returns 0 on success, -65 when allocation fails and
    ''' -66 when the conversion fails; on -66 it also stores the conversion's code in
    ''' PicshowNewLoaded and frees the buffers.
    ''' </summary>
    Private Function setim2cbufAtPicShowInit(ByRef im As System.Drawing.Image) As Integer
        Dim isize As Integer
        Dim w, h, ret As Integer
        If im Is Nothing Then
            w = Wimorg : h = Himorg
        Else
            w = im.Width : h = im.Height
        End If

        isize = w * h - 1
        With cbuf(picmemid)
            Try
                If .r Is Nothing Then
                    ReDim .r(isize)
                    ReDim .g(isize)
                    ReDim .b(isize)
                    ReDim .a(isize)
                ElseIf .r.Length <> isize Then
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                    ReDim .r(isize)
                    ReDim .g(isize)
                    ReDim .b(isize)
                    ReDim .a(isize)
                End If
            Catch ex As Exception
                .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                Return -65
            End Try
        End With
        If picstate = 5 Or picstate = PicSt.loadedimage Then
            ret = im2argbbuf(im, 0, 0, w, h, cbuf(picmemid), argbTranspPb1)
            If ret < 0 Then
                If cultureCur = "ja-JP" Then
                    myMsgBox("picobj2rgbbuf()にメモリエラーがありました。", , "imr: Form_Load() of PicShow")
                Else
                    myMsgBox("picobj2rgbbuf() had a memory error.", , "imr: Form_Load() of PicShow")
                End If
                PicshowNewLoaded(picmemid) = ret
                With cbuf(picmemid)
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                End With
                Return -66
            End If
        End If
        Return 0
    End Function

    Private Sub ZoomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub StretchToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OverLapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverLapToolStripMenuItem.Click
        ' Overlap calls picsameszpszmCall with True; the display position item calls it with
        ' False.
        picsameszpszmCall(True)
    End Sub

    Private Sub DispPosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DispPosToolStripMenuItem.Click
        picsameszpszmCall(False)
    End Sub
End Class
