' Handles the main form's display and execute buttons. checkpicstate classifies the path in
' tbImInFN as a file on disk, an image already held by a viewer, or an error. The display path
' then opens or resamples the image into a viewer and tags its dpi. A file load goes through
' picshowNewFromFile, which calls ImSizeLimit to resample in place when getwhout picks a new size;
' an image already in a viewer is resampled into a new viewer by picshowNewFromMem or brought to
' front. Viewers are tracked in the parallel PicshowNew, PicshowNewLoaded and cbuf arrays indexed
' by viewer id, where a loaded code of 1 means shown but not saved, 2 shown and saved, and -2 a
' viewer closed after a failure.
Option Strict Off
Option Explicit On

Partial Public Class frmImrMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the info box colour and text for the current processing type, taking the displayed text
    ''' from the imfileinfo_priv field. Processing types other than the three image types and file
    ''' copy leave the box untouched.
    ''' </summary>
    Private Sub tbImFileInfo_write(ByVal picstate As PicSt, ByVal imfileinfo As String)
        Select Case imProcType

            Case IPTYPE.CGAIN, IPTYPE.OUTLINE, IPTYPE.WHITEBALANCE
                ' A negative state marks an input error and is shown in red.
                If picstate < 0 Then
                    tbImFileInfo.ForeColor = System.Drawing.Color.Red
                Else
                    tbImFileInfo.ForeColor = System.Drawing.Color.Black
                End If
                tbImFileInfo.Text = imfileinfo_priv

            Case IPTYPE.FILECOPY
                ' For file copy a non-image file is still usable input, so it is shown in black;
                ' only the error state is red.
                Select Case picstate
                    Case PicSt.ImFile
                        tbImFileInfo.ForeColor = System.Drawing.Color.Black
                        tbImFileInfo.Text = imfileinfo_priv
                    Case PicSt.AFile
                        tbImFileInfo.ForeColor = System.Drawing.Color.Black
                        If cultureCur = "ja-JP" Then
                            tbImFileInfo.Text = "ファイルは存在しますが、画像ファイルではありません"
                        Else
                            tbImFileInfo.Text = "Although the file exists, it isn't an image file."
                        End If
                    Case PicSt.ERR
                        tbImFileInfo.ForeColor = System.Drawing.Color.Red
                        If cultureCur = "ja-JP" Then
                            tbImFileInfo.Text = "ファイルが存在しません"
                        Else
                            tbImFileInfo.Text = "The file doesn't exists."
                        End If
                    Case Else
                        tbImFileInfo.ForeColor = System.Drawing.Color.Black
                        tbImFileInfo.Text = imfileinfo_priv
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Replaces any earlier extension-and-resolution tail of the info text with one for viewer
    ''' picmem, or only strips it when picmem is negative, so repeated calls never stack tails.
    ''' </summary>
    Public Sub addDPI2tbImFileInfo(ByVal picmem As Integer)
        Dim pic As frmPicShow
        Dim s As String
        Dim i As Integer
        If cultureCur = "ja-JP" Then
            s = " 解像度dpi:"
        Else
            s = " Resolution dpi:"
        End If

        If picmem >= 0 Then
            ' Example: "Size: 640 x 480 jpg Resolution dpi:96-96" is cut at the label to "Size:
            ' 640 x 480 jpg", then at its last space to "Size: 640 x 480", which drops the old
            ' extension token too. A label found at position 5 or earlier is left in place.
            i = InStr(1, tbImFileInfo.Text, s)
            If i > 5 Then
                tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
                i = InStrRev(tbImFileInfo.Text, " ")
                tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
            End If
            pic = PicshowNew(picmem)
            ' The tail has the form " <ext> Resolution dpi:<h>-<v>" (Japanese label under ja-JP),
            ' which is exactly what the stripping above removes on the next call.
            tbImFileInfo.Text = tbImFileInfo.Text & " " & fnExtension(pic.pathname) & s & pic.pb1.Image.HorizontalResolution & "-" & pic.pb1.Image.VerticalResolution
            pic = Nothing
        Else
            i = InStr(1, tbImFileInfo.Text, s)
            If i > 5 Then
                tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
                i = InStrRev(tbImFileInfo.Text, " ")
                tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same strip-and-append as addDPI2tbImFileInfo, but the extension and resolutions are passed
    ''' in, so a dpi just applied can be shown without reading it back from a viewer.
    ''' </summary>
    Private Sub addDPI2tbImFileInfo_ext_res(ByVal ext As String, ByVal hres As Single, ByVal vres As Single)
        Dim s As String
        Dim i As Integer
        If cultureCur = "ja-JP" Then
            s = " 解像度dpi:"
        Else
            s = " Resolution dpi:"
        End If
        i = InStr(1, tbImFileInfo.Text, s)
        If i > 5 Then
            tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
            i = InStrRev(tbImFileInfo.Text, " ")
            tbImFileInfo.Text = Microsoft.VisualBasic.Left(tbImFileInfo.Text, i - 1)
        End If
        tbImFileInfo.Text = tbImFileInfo.Text & " " & ext & s & hres & "-" & vres
    End Sub

    Private Sub tbImOutFN_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Re-entrancy flag for the display button, 1 while a display run is in progress.
    ''' </summary>
    Dim imInDispRunning As Integer
    Private Sub btnImInDisp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImInDisp.Click
        ' A click arriving while a run is still in progress is dropped instead of starting a
        ' second load on the same viewers.
        If imInDispRunning = 1 Then Exit Sub
        imInDispRunning = 1
        btnImInDisp_Click_pub()
        imInDispRunning = 0
    End Sub
    ''' <summary>
    ''' Shows the image named in tbImInFN. A file on disk (state 0) is opened in a new viewer; an
    ''' image already held by a viewer (state 1 or 2) is either resampled into a new viewer or
    ''' brought to front; any other state is reported in a message box. The saved cursor is restored
    ''' before each return.
    ''' </summary>
    Public Sub btnImInDisp_Click_pub()
        Dim picstate As Integer
        Dim w As Integer
        Dim h As Integer
        Dim picnum As Integer

        Dim picmem_out As Integer
        Dim picmemid_check As Integer

        Dim imsizechanged As Boolean


        Dim dpi As Single
        Dim fn As String
        Dim ext As String

        Dim wout As Integer
        Dim hout As Integer

        Dim whout_change As Boolean

        Dim hBmp As Bitmap
        Dim cursor_priv As Cursor

        picmemid_check = -1
        picmem_out = -1


        cursor_priv = Me.Cursor
        Me.Cursor = Cursors.WaitCursor


        ' Val yields 0 for non-numeric text and a negative dpi is clamped to 0; every later use
        ' also requires dpi > 0, so 0 means the image keeps its own resolution.
        dpi = Val(tbDpi.Text)
        If dpi < 0 Then dpi = 0

        fn = tbImInFN.Text
        ' Besides returning the text, checkpicstate sets picstate, picnum, w and h by reference,
        ' and these drive the Select below.
        imfileinfo_priv = checkpicstate(fn, picstate, picnum, w, h)

        Select Case picstate
            Case 0
                ' chkpredisp1 records the file, viewer id and original size of the last file load;
                ' its id is set to -1 when the load fails.
                chkpredisp1.fn = fn

                Dim picstate_out As Integer
                Dim picnum_check As Integer
                ' A file whose size could not be read comes back with w or h of 0; it is not
                ' opened and the current input viewer is cleared.
                If w > 0 And h > 0 Then
                    picmem_out = picshowNewFromFile(fn, w, h, imsizechanged)
                    If picmem_out < 0 Then
                        Me.Cursor = cursor_priv
                        chkpredisp1.picmemid = -1
                        Exit Sub
                    End If

                    chkpredisp1.picmemid = picmem_out
                    chkpredisp1.w = PicshowNew(picmem_out).Wimorg
                    chkpredisp1.h = PicshowNew(picmem_out).Himorg
                    ' reduceON is only updated when the load changed the image size; otherwise it
                    ' keeps its earlier value.
                    If imsizechanged Then
                        If rbReduce.Checked Or rbSubsampling.Checked Then
                            chkpredisp1.reduceON = True
                        Else
                            chkpredisp1.reduceON = False
                        End If
                    End If
                    Dim hres As Single, vres As Single
                    hres = PicshowNew(picmem_out).pb1.Image.HorizontalResolution
                    vres = PicshowNew(picmem_out).pb1.Image.VerticalResolution
                    ext = fnExtension(PicshowNew(picmem_out).pathname)
                    ' A resampled bitmap leaves picshowNewFromFile with the source resolution, so
                    ' a positive dpi that differs by more than 1e-10 is applied here. A resampled
                    ' image never matches the file, hence state 1 whatever the dpi.
                    If imsizechanged Then
                        If (Math.Abs(hres - dpi) > 1.0E-10 Or Math.Abs(vres - dpi) > 1.0E-10) And dpi > 0 Then
                            hBmp = CType(PicshowNew(picmem_out).pb1.Image, Bitmap)
                            hBmp.SetResolution(dpi, dpi)
                            hres = dpi : vres = dpi
                        End If
                        PicshowNewLoaded(picmem_out) = 1
                        PicshowNew(picmem_out).picstate = 1

                        addDPI2tbImFileInfo_ext_res(ext, hres, vres)
                    Else
                        ' For an unresized image the dpi box is applied only with the size-limit
                        ' option on; that makes the image differ from the file, so state 1.
                        ' Otherwise it matches the file and gets state 2.
                        If cbImSizeLimit.Checked And (Math.Abs(hres - dpi) > 1.0E-10 Or Math.Abs(vres - dpi) > 1.0E-10) And dpi > 0 Then
                            hBmp = CType(PicshowNew(picmem_out).pb1.Image, Bitmap)
                            hBmp.SetResolution(dpi, dpi)

                            PicshowNewLoaded(picmem_out) = 1
                            PicshowNew(picmem_out).picstate = 1
                            addDPI2tbImFileInfo_ext_res(ext, dpi, dpi)
                        Else
                            PicshowNewLoaded(picmem_out) = 2
                            PicshowNew(picmem_out).picstate = 2


                            ' The info text is rebuilt after state 2 is set, so checkpicstate now
                            ' finds the open viewer and reports it as shown and saved with its
                            ' size; picstate_out and picnum_check only receive its by-reference
                            ' outputs.
                            tbImFileInfo.Text = checkpicstate(fn, picstate_out, picnum_check, w, h)
                            addDPI2tbImFileInfo_ext_res(ext, hres, vres)
                        End If
                    End If

                Else
                    If cultureCur = "ja-JP" Then
                        imfileinfo_priv = "画像の大きさに誤りがあります。"
                    Else
                        imfileinfo_priv = "The size of the image is wrong."
                    End If
                    curImdisp.picnum_in = -1
                    curImdisp.picmemid_in = -1

                End If

            Case 1, 2
                chkpredisp1.fn = ""

                ' picnum from checkpicstate is mapped back to a viewer id; a negative id means no
                ' viewer was found for a state that claimed one, reported as a programming error.
                picmemid_check = picnum2picmemid_check(picnum)
                If picmemid_check >= 0 Then

                    ' getwhout fills wout and hout and returns True when they differ from w x h;
                    ' then a new viewer is built from the existing viewer's buffer, and the
                    ' existing viewer is not closed here.
                    whout_change = getwhout(w, h, wout, hout)

                    If whout_change Then
                        picmem_out = picshowNewFromMem(cbuf(picmemid_check), PicshowNew(picmemid_check).pathname, w, h, wout, hout)
                        If picmem_out < 0 Then
                            Me.Cursor = cursor_priv
                            Exit Sub
                        Else
                            Dim hres As Single, vres As Single
                            hres = PicshowNew(picmemid_check).pb1.Image.HorizontalResolution
                            vres = PicshowNew(picmemid_check).pb1.Image.VerticalResolution
                            hBmp = CType(PicshowNew(picmem_out).pb1.Image, Bitmap)
                            ' The new bitmap takes the dpi box when it is positive and differs
                            ' from the source; otherwise it copies the source viewer's resolution.
                            If (Math.Abs(hres - dpi) > 1.0E-10 Or Math.Abs(vres - dpi) > 1.0E-10) And dpi > 0 Then
                                hBmp.SetResolution(dpi, dpi)

                            Else
                                With PicshowNew(picmemid_check).pb1.Image
                                    hBmp.SetResolution(.HorizontalResolution, .VerticalResolution)
                                End With
                            End If

                            PicshowNewLoaded(picmem_out) = 1
                            PicshowNew(picmem_out).picstate = 1
                        End If
                    Else
                        ' dpi is re-read without the negative clamp; the dpi > 0 test below
                        ' excludes negative values anyway.
                        dpi = Val(tbDpi.Text)
                        Dim hres As Single, vres As Single
                        hres = PicshowNew(picmemid_check).pb1.Image.HorizontalResolution
                        vres = PicshowNew(picmemid_check).pb1.Image.VerticalResolution
                        ' Same size, so the existing viewer is reused. With the size-limit option
                        ' on and a differing positive dpi, its resolution is changed in place, it
                        ' becomes state 1, and the info text is regenerated with the new dpi tail.
                        If cbImSizeLimit.Checked And (Math.Abs(hres - dpi) > 1.0E-10 Or Math.Abs(vres - dpi) > 1.0E-10) And dpi > 0 Then
                            hBmp = CType(PicshowNew(picmemid_check).pb1.Image, Bitmap)
                            hBmp.SetResolution(dpi, dpi)
                            PicshowNewLoaded(picmemid_check) = 1
                            PicshowNew(picmemid_check).picstate = 1
                            imfileinfo_priv = checkpicstate(fn, picstate, picnum, w, h)
                            tbImFileInfo.Text = imfileinfo_priv
                            addDPI2tbImFileInfo(picmemid_check)
                        End If
                        ' The reused viewer is restored from minimized, brought to front and given
                        ' the background colour from the user settings.
                        With PicshowNew(picmemid_check)
                            .BackColor = My.Settings.BackColor
                            .Panel1.BackColor = My.Settings.BackColor

                            If .WindowState = FormWindowState.Minimized Then
                                .WindowState = FormWindowState.Normal
                            End If
                            .Activate()
                        End With
                    End If

                Else
                    If cultureCur = "ja-JP" Then
                        imfileinfo_priv = "プログラムエラー: picmemid=" & picmemid_check
                    Else
                        imfileinfo_priv = "Programming Error: picmemid=" & picmemid_check
                    End If
                    tbImFileInfo_write(picstate, imfileinfo_priv)
                End If

            ' Any other state, including 6 for a screen capture from checkpicstate, is reported
            ' through the info box and a message box and nothing is opened.
            Case Else
                chkpredisp1.fn = ""
                tbImFileInfo_write(picstate, imfileinfo_priv)

                If cultureCur = "ja-JP" Then
                    myMsgBox(imfileinfo_priv, MsgBoxStyle.OkOnly, "imagingrium　画像表示処理")
                Else
                    myMsgBox(imfileinfo_priv, MsgBoxStyle.OkOnly, "imagingrium　Image Display Process")
                End If
        End Select
        Me.Cursor = cursor_priv
    End Sub
    ''' <summary>
    ''' Opens file fn in a new viewer and returns its id, or a negative code. imsizechanged tells
    ''' the caller whether getwhout chose a different output size, in which case ImSizeLimit has
    ''' resampled the image.
    ''' </summary>
    Public Function picshowNewFromFile(ByRef fn As String, ByVal w As Integer, ByVal h As Integer, ByRef imsizechanged As Boolean) As Integer
        Dim dpi As Single
        Dim picmem_out As Integer
        Dim wout As Integer
        Dim hout As Integer
        Dim reduceOFF As Integer
        Dim sizelimitret As Integer
        Dim hres As Single
        Dim vres As Single
        Dim hBmp As Bitmap
        reduceOFF = 5
        picmem_out = picshowNewandRGB(fn, w, h, reduceOFF)

        If picmem_out >= 0 Then
            ' getwhout turns w x h into the output size wout x hout and reports whether they
            ' differ.
            imsizechanged = getwhout(w, h, wout, hout)
            With PicshowNew(picmem_out).pb1
                hres = .Image.HorizontalResolution
                vres = .Image.VerticalResolution
            End With
            dpi = Val(tbDpi.Text)
            If imsizechanged Then
                ' The loaded bitmap is disposed and replaced by a blank 32-bit ARGB bitmap of the
                ' output size; ImSizeLimit draws the resampled pixels into this bitmap, so it must
                ' exist before that call.
                With PicshowNew(picmem_out).pb1
                    If Not (.Image Is Nothing) Then
                        .Image.Dispose()
                        .Image = Nothing
                    End If
                End With
                hBmp = New Bitmap(wout, hout, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                If cbImSizeLimit.Checked And Math.Abs(dpi) > 1.0E-10 Then
                    hBmp.SetResolution(dpi, dpi)
                Else
                    hBmp.SetResolution(hres, vres)
                End If
                ' After these lines the bitmap carries the source hres x vres;
                ' btnImInDisp_Click_pub applies the dpi box after the call.
                hBmp.SetResolution(hres, vres)
                PicshowNew(picmem_out).pb1.Image = hBmp

                sizelimitret = ImSizeLimit(picmem_out, wout, hout)
                ' A failed size limit has closed the viewer, so its code is returned in place of the id.
                If sizelimitret < 0 Then picmem_out = sizelimitret
            Else
                hBmp = DirectCast(PicshowNew(picmem_out).pb1.Image, Bitmap)
                If cbImSizeLimit.Checked And Math.Abs(dpi) > 1.0E-10 Then
                    hBmp.SetResolution(dpi, dpi)
                Else
                    hBmp.SetResolution(hres, vres)
                End If
                ' When called from btnImInDisp_Click_pub, the state set here is overwritten after
                ' the call in both of its branches.
                If cbImSizeLimit.Checked And (Math.Abs(hres - dpi) > 1.0E-10 Or Math.Abs(vres - dpi) > 1.0E-10) Then
                    PicshowNewLoaded(picmem_out) = 1
                    PicshowNew(picmem_out).picstate = 1
                Else
                    PicshowNewLoaded(picmem_out) = 2
                    PicshowNew(picmem_out).picstate = 2
                End If
                ' The input box and curImdisp are pointed at the newly opened viewer, so later
                ' steps use it as the input image.
                tbImInFN.Text = PicshowNew(picmem_out).picname
                curImdisp.picnum_in = PicshowNew(picmem_out).picnum
                curImdisp.picmemid_in = picmem_out
            End If
        Else
            ' On a failed open the current input image is cleared so nothing refers to a viewer
            ' that was not created.
            imsizechanged = False
            curImdisp.picnum_in = -1
            curImdisp.picmemid_in = -1
        End If
        picshowNewFromFile = picmem_out
    End Function

    ''' <summary>
    ''' Resamples viewer picmemid's ARGB buffer from its original Wimorg x Himorg to wout x hout,
    ''' writes the result back into the same buffer and into pb1's bitmap, then updates the viewer's
    ''' size fields. On failure it closes and releases the viewer, sets its loaded slot to -2 and
    ''' returns a negative code, -65 when an allocation throws.
    ''' </summary>
    Public Function ImSizeLimit(ByVal picmemid As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
        Dim ext As String
        Dim str As String

        Dim argbBufOrg As ARGBBUF
        Dim n As Integer
        Dim Wimorg As Integer
        Dim Himorg As Integer
        Dim lenBuf As Integer
        Dim i As Integer
        ' New Byte(i) {} has upper bound i, so each channel holds wout*hout bytes; for 640 x 480,
        ' i is 307199 and each array has 307200 bytes.
        lenBuf = wout * hout
        i = lenBuf - 1
        Wimorg = PicshowNew(picmemid).Wimorg
        Himorg = PicshowNew(picmemid).Himorg
        Try
            ' A separate buffer is needed because the resample reads the viewer's buffer at the
            ' old size while producing the new size.
            argbBufOrg.r = New Byte(i) {}
            argbBufOrg.g = New Byte(i) {}
            argbBufOrg.b = New Byte(i) {}
            argbBufOrg.a = New Byte(i) {}
        Catch e As Exception
            argbBufOrg.r = Nothing
            argbBufOrg.g = Nothing
            argbBufOrg.b = Nothing
            argbBufOrg.a = Nothing
            Dim msg As String
            msg = e.Message
            myMsgBox(msg, MsgBoxStyle.OkOnly, APPNAME)
            PicshowNew(picmemid).TerminatePicshowNew()
            PicshowNew(picmemid).Close()
            PicshowNew(picmemid) = Nothing
            PicshowNewLoaded(picmemid) = -2
            ImSizeLimit = -65
            Exit Function
        End Try
        ' imsize_limit reads cbuf(picmemid) at Wimorg x Himorg and writes argbBufOrg at wout x
        ' hout.
        n = imsize_limit(cbuf(picmemid), argbBufOrg, Wimorg, Himorg, wout, hout)
        ' On any failure, the viewer is terminated, closed and its slot set to -2, so the caller's
        ' id no longer refers to a live viewer.
        If n < 0 Then
            argbBufOrg.r = Nothing
            argbBufOrg.g = Nothing
            argbBufOrg.b = Nothing
            argbBufOrg.a = Nothing
            PicshowNew(picmemid).TerminatePicshowNew()
            PicshowNew(picmemid).Close()
            PicshowNew(picmemid) = Nothing
            PicshowNewLoaded(picmemid) = -2
            ImSizeLimit = n


            Exit Function
        End If
        ' The viewer's own buffer is (re)allocated for the new size before the result is copied
        ' back into it.
        With cbuf(picmemid)
            Try
                If .r Is Nothing Then
                    .r = New Byte(i) {}
                    .g = New Byte(i) {}
                    .b = New Byte(i) {}
                    .a = New Byte(i) {}
                ElseIf .r.Length <> i Then
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                    .r = New Byte(i) {}
                    .g = New Byte(i) {}
                    .b = New Byte(i) {}
                    .a = New Byte(i) {}
                End If
            Catch e As Exception
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
                Dim msg As String
                msg = e.Message
                myMsgBox(msg, MsgBoxStyle.OkOnly, APPNAME)
                PicshowNew(picmemid).TerminatePicshowNew()
                PicshowNew(picmemid).Close()
                PicshowNew(picmemid) = Nothing
                PicshowNewLoaded(picmemid) = -2
                ImSizeLimit = -65
                Exit Function
            End Try
        End With
        ' The temporary buffer is released right after the copy, whether or not it succeeded.
        n = imrimbufcopy(argbBufOrg, cbuf(picmemid), wout, hout)
        argbBufOrg.r = Nothing
        argbBufOrg.g = Nothing
        argbBufOrg.b = Nothing
        argbBufOrg.a = Nothing
        If n < 0 Then
            PicshowNew(picmemid).TerminatePicshowNew()
            PicshowNew(picmemid).Close()
            PicshowNew(picmemid) = Nothing
            PicshowNewLoaded(picmemid) = -2
            ImSizeLimit = n


            Exit Function
        End If

        With PicshowNew(picmemid).pb1
            ' Draws the buffer into the blank bitmap that picshowNewFromFile created, using the
            ' viewer's transparency setting.
            n = imfromargbbuf(.Image, 0, 0, wout, hout, cbuf(picmemid), PicshowNew(picmemid).argbTranspPb1)
        End With

        If n < 0 Then
            PicshowNew(picmemid).TerminatePicshowNew()
            PicshowNew(picmemid).Close()
            PicshowNew(picmemid) = Nothing
            PicshowNewLoaded(picmemid) = -2
            ImSizeLimit = n


            Exit Function
        End If

        ' The size fields are only changed once every pixel step has succeeded.
        With PicshowNew(picmemid)
            .Wimorg = wout
            .Himorg = hout
            .WHimorg = wout * hout

            .pb1Width = wout
            .pb1Height = hout
        End With
        With PicshowNew(picmemid)
            .WHformaxSet(wout, hout)
            ' With the size-limit option on, the save path gets a method letter (r reduce, s
            ' subsampling, c otherwise) and the new size before the extension. If fnDelExtension
            ' gives "photo" and the extension is jpg, reducing to 800 x 600 yields
            ' "photor800x600.jpg", so the result is saved under a name distinct from the source.
            If cbImSizeLimit.Checked Then
                str = PicshowNew(picmemid).pathname
                ext = fnExtension(str)
                If rbReduce.Checked Then
                    str = fnDelExtension(str) & "r"
                ElseIf rbSubsampling.Checked Then
                    str = fnDelExtension(str) & "s"
                Else
                    str = fnDelExtension(str) & "c"
                End If
                str = str & wout & "x" & hout & "." & ext
                .RenamePathname2BeSaved(str, 1)
            End If
        End With
        ImSizeLimit = n
    End Function

    ''' <summary>
    ''' Creates a new viewer holding cbufin resampled from w x h to wout x hout and returns its id
    ''' or a negative code. It is named after fn with "-WxH" before the extension; if fnDelExtension
    ''' gives "pic" for pic.png, a 2000 x 1500 output is named pic-2000x1500.png.
    ''' </summary>
    Private Function picshowNewFromMem(ByRef cbufin As ARGBBUF, ByVal fn As String, ByVal w As Integer, ByVal h As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
        Dim ext As String
        Dim picmem_out As Integer
        Dim n As Integer
        Dim hBmp As Bitmap
        ext = fnExtension(fn)

        fn = fnDelExtension(fn) & "-" & wout & "x" & hout & "." & ext
        picmem_out = picshowNewandRGB(fn, wout, hout, PicSt.outputimage)


        If picmem_out >= 0 Then
            ' Unlike ImSizeLimit no temporary buffer is needed, since the input buffer and the new
            ' viewer's buffer are separate.
            n = imsize_limit(cbufin, cbuf(picmem_out), w, h, wout, hout)
            ' On failure only the new viewer is closed and its slot set to -2; the source viewer
            ' is left as it was.
            If n < 0 Then
                PicshowNew(picmem_out).TerminatePicshowNew()
                PicshowNew(picmem_out).Close()
                PicshowNew(picmem_out) = Nothing
                PicshowNewLoaded(picmem_out) = -2
                picshowNewFromMem = n


                Exit Function
            End If
            hBmp = New Bitmap(wout, hout, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            PicshowNew(picmem_out).pb1.Image = hBmp

            With PicshowNew(picmem_out).pb1
                n = imfromargbbuf(.Image, 0, 0, wout, hout, cbuf(picmem_out), PicshowNew(picmem_out).argbTranspPb1)

            End With

            If n < 0 Then
                PicshowNew(picmem_out).TerminatePicshowNew()
                PicshowNew(picmem_out).Close()
                PicshowNew(picmem_out) = Nothing
                PicshowNewLoaded(picmem_out) = -2
                picshowNewFromMem = n


                Exit Function
            End If

            ' The resampled output exists only in memory, so it is marked shown but not saved and
            ' made visible.
            PicshowNewLoaded(picmem_out) = 1
            PicshowNew(picmem_out).picstate = 1
            PicshowNew(picmem_out).Visible = True
        End If
        picshowNewFromMem = picmem_out
    End Function

    ''' <summary>
    ''' Classifies fn through fn2picmemid as an image file, a non-image file, one of two path
    ''' errors, a screen capture or an open viewer id, and sets picstate, picnum, w and h. The
    ''' message is stored in imfileinfo_priv as well as returned through LF2CommaSpace.
    ''' </summary>
    Function checkpicstate(ByVal fn As String, ByRef picstate As Integer, ByRef picnum As Integer, ByRef w As Integer, ByRef h As Integer) As String


        Dim picmemid_Loaded As Integer
        picmemid_Loaded = fn2picmemid(fn)
        Select Case picmemid_Loaded

            Case isPicmemidFnDir.FnImYes
                picstate = PicSt.ImFile 'In File
                picnum = -1
                ' fnim2wh returns the info text and fills w and h from the file.
                imfileinfo_priv = fnim2wh(fn, w, h)
            Case isPicmemidFnDir.FnImNo
                picstate = PicSt.AFile
                picnum = -1
                w = 0
                h = 0
                If cultureCur = "ja-JP" Then
                    imfileinfo_priv = "画像ファイルを選択してください。"
                Else
                    imfileinfo_priv = "Select an Image File."
                End If
            Case isPicmemidFnDir.DirYes
                picstate = PicSt.ERR
                picnum = -1
                w = 0
                h = 0
                If cultureCur = "ja-JP" Then
                    imfileinfo_priv = "存在するファイルを選択してください。"
                Else
                    imfileinfo_priv = "Select an existing file."
                End If
            Case isPicmemidFnDir.DirNo
                picstate = PicSt.ERR
                picnum = -1
                w = 0
                h = 0
                If cultureCur = "ja-JP" Then
                    imfileinfo_priv = "ファイル場所の指定に誤りがあります。"
                Else
                    imfileinfo_priv = "The selected file path is wrong."
                End If
            Case isPicmemidFnDir.PrtSc
                ' btnImInDisp_Click_pub has no case for 6, so a screen capture reaches its error
                ' branch.
                picstate = 6
                picnum = -1
                w = 0
                h = 0
                If cultureCur = "ja-JP" Then
                    imfileinfo_priv = "スクリーンキャプチャーの画像です。"
                Else
                    imfileinfo_priv = "Screen-Captured Image"
                End If
            Case Else

                ' Any other value is a viewer id, and its loaded code becomes the state. picnum is
                ' only set when that code is positive; otherwise the caller's value is kept.
                picstate = PicshowNewLoaded(picmemid_Loaded)
                If picstate > 0 Then
                    picstate = PicshowNew(picmemid_Loaded).picstate
                    picnum = PicshowNew(picmemid_Loaded).picnum
                End If
                ' The size comes from the viewer's current original-size fields, so after
                ' ImSizeLimit it reports the resampled size.
                w = PicshowNew(picmemid_Loaded).Wimorg
                h = PicshowNew(picmemid_Loaded).Himorg

                If cultureCur = "ja-JP" Then
                    If picstate = 2 Then
                        imfileinfo_priv = "画像は表示され、保存されています。大きさ: " & Val(w) & " x " & Val(h)
                    ElseIf picstate = 1 Then
                        imfileinfo_priv = "画像は表示されていますが、保存されていません。大きさ: " & Val(w) & " x " & Val(h)
                    Else
                        imfileinfo_priv = "大きさ: " & Val(w) & " x " & Val(h)
                    End If
                Else
                    If picstate = 2 Then
                        imfileinfo_priv = "The image is shown and saved. Size: " & Val(w) & " x " & Val(h)
                    ElseIf picstate = 1 Then
                        imfileinfo_priv = "The image is shown but not saved. Size: " & Val(w) & " x " & Val(h)
                    Else
                        imfileinfo_priv = " Size: " & Val(w) & " x " & Val(h)
                    End If
                End If
        End Select
        checkpicstate = LF2CommaSpace(imfileinfo_priv)

    End Function
    ''' <summary>
    ''' Runs the chosen operation on the input in tbImInFN: image processing through exe_improc, or
    ''' a file copy through redir_rename to the path in tbImOutFN. A negative result is reported by
    ''' ImrErrMsg.
    ''' </summary>
    Private Sub btnExe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExe.Click
        Dim fn As String
        Dim fnout As String
        Dim picmemid_Load As Integer
        Dim n As Integer
        Dim cursor_priv As Cursor
        fn = tbImInFN.Text
        picmemid_Load = fn2picmemid(fn)
        Select Case imProcType
            Case IPTYPE.CGAIN, IPTYPE.OUTLINE, IPTYPE.WHITEBALANCE
                ' Codes below -1 from fn2picmemid are rejected for image processing; the file copy
                ' check below rejects only codes below -2, so it accepts one more code.
                If picmemid_Load < -1 Then
                    If cultureCur = "ja-JP" Then
                        myMsgBox(tbImFileInfo.Text, MsgBoxStyle.OkOnly, "imr: 入力画像エラー")
                    Else
                        myMsgBox(tbImFileInfo.Text, MsgBoxStyle.OkOnly, "imr: Input Image Error")
                    End If
                    Exit Sub
                End If
                cursor_priv = Me.Cursor
                Me.Cursor = Cursors.WaitCursor
                n = exe_improc()
                Me.Cursor = cursor_priv

            Case IPTYPE.FILECOPY
                If picmemid_Load < -2 Then
                    If cultureCur = "ja-JP" Then
                        myMsgBox(tbImFileInfo.Text, MsgBoxStyle.OkOnly, "imr: 入力ファイルエラー")
                    Else
                        myMsgBox(tbImFileInfo.Text, MsgBoxStyle.OkOnly, "imr: Input File Error")
                    End If
                    Exit Sub
                End If
                fnout = tbImOutFN.Text
                cursor_priv = Me.Cursor
                Me.Cursor = Cursors.WaitCursor
                n = redir_rename(fn, fnout, False)
                Me.Cursor = cursor_priv

        End Select
        ' If the pixel get/set form is open, its mode is reset to no effect after the operation.
        If frmPixelGetSet_picmemid >= 0 Then
            frmPixelGetSet.rbNoEffect.Checked = True
        End If

        ' For processing types outside the two cases n stays 0, so no error is shown.
        If n < 0 Then ImrErrMsg(n)



    End Sub
End Class
