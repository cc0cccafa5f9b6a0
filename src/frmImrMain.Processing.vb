' Runs the form's image-processing commands and the file copy and recycle-bin steps around them.
' exe_improc dispatches on imProcType. The contrast-gain route goes through cgainproc, which fills
' gpar from ipp and the form controls and resolves the input and output names into fniminpub and
' fnimoutpub. It then calls gainingproccmd, which reserves a display slot, optionally resamples,
' builds a tone curve through setgpardr and getc1234inoutAUT, and renders the result into that
' slot's window. The slot arrays PicshowNew, cbuf, Picmemid2Picnum and PicshowNewLoaded are shared
' by all of these, and nudSuffix advances after each successful copy or process so that the next
' output name differs.
Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices

Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies fnin to fnout, overwriting it. When OWflag is False and fnout already exists, the
    ''' user is asked first. A Cancel answer returns 0 with no copy and no trashing, the same code
    ''' as success. After a completed copy, the source goes to the recycle bin when cbProcLevel is
    ''' checked. The cursor is restored on every exit path.
    ''' </summary>
    Private Function redir_rename(ByVal fnin As String, ByRef fnout As String, ByRef OWflag As Boolean) As Integer
        'Ret,    0= redirection(or rename) successfully completed
        'Ret,<0= redirection(or rename) unsuccessful
        'Ret, -36= input file doesn't exist
        'Ret, -37= Copy failure
        Dim copyflag As Boolean = False
        Dim savecursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        ' If fnin names a picture already loaded in a display slot, that slot's pathname is copied
        ' instead of the text as given.
        Dim picmemid As Integer = fn2picmemid(fnin)
        If picmemid >= 0 Then
            fnin = PicshowNew(picmemid).pathname
        End If

        ' The existence check uses the resolved path, so a loaded picture whose file has gone away
        ' also returns -36.
        If Not File.Exists(fnin) Then
            redir_rename = -36
            Me.Cursor = savecursor
            Exit Function
        End If

        Try
            ' VB's And does not short-circuit, so File.Exists runs even when OWflag is True; the
            ' result is the same either way.
            If (Not OWflag) And File.Exists(fnout) Then
                Dim retbox As Long
                If cultureCur = "ja-JP" Then
                    retbox = myMsgBox("""" & fnout & """ は存在します。" & vbNewLine & "上書きしますか。", MsgBoxStyle.OkCancel, "imr; フォルダ、ファイル名変更")
                Else
                    retbox = myMsgBox("""" & fnout & """ exists." & vbNewLine & "Will you overwrite it?", MsgBoxStyle.OkCancel, "imr; Rename Folder and/or File")
                End If
                If retbox = MsgBoxResult.Ok Then
                    File.Copy(fnin, fnout, True)
                    ' The suffix counter moves only after File.Copy has returned, so a failed copy
                    ' leaves the next output name unchanged.
                    If cbSuffix.Checked Then
                        nudSuffix.Value += 1
                    End If
                    redir_rename = 0
                    copyflag = True
                Else
                    redir_rename = 0
                    Me.Cursor = savecursor
                    Exit Function
                End If
            Else
                File.Copy(fnin, fnout, True)
                If cbSuffix.Checked Then
                    nudSuffix.Value += 1
                End If
                redir_rename = 0
                copyflag = True
            End If
        Catch ex As Exception
            ' Any copy exception lands here before copyflag is set, so the source is never trashed
            ' after a failed copy.
            redir_rename = -37
            Me.Cursor = savecursor
            Exit Function
        End Try

        ' Trashing depends on copyflag, so the source is removed only once a copy of it exists at
        ' fnout.
        If copyflag Then
            If cbProcLevel.Checked Then
                toTrash(fnin)
            End If
        End If
        Me.Cursor = savecursor
    End Function


    ''' <summary>
    ''' Sends fn to the recycle bin and then updates tbImFileInfo. With ThrowException, a user
    ''' cancel also raises and is handled like a delete failure: a message is shown and nothing else
    ''' changes. If fn belongs to a loaded picture, that slot's picstate becomes 1 and the info text
    ''' is rebuilt by checkpicstate; otherwise a plain "deleted" message is shown.
    ''' </summary>
    Public Sub toTrash(ByRef fn As String)
        Try
            My.Computer.FileSystem.DeleteFile(fn, FileIO.UIOption.OnlyErrorDialogs, _
            FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
        Catch ex As Exception
            If cultureCur = "ja-JP" Then
                myMsgBox("ファイルを削除できません：　" & fn, MsgBoxStyle.OkOnly, "imr: ファイル削除関数")
            Else
                myMsgBox("Cannot delete file: " & fn, MsgBoxStyle.OkOnly, "imr: File Deletion Function")
            End If
            Exit Sub
        End Try

        Dim mpid As Integer
        mpid = fn2picmemid(fn)
        If mpid >= 0 Then
            PicshowNew(mpid).picstate = 1
            Dim picstate As Integer, picnum As Integer, w As Integer, h As Integer
            tbImFileInfo.Text = checkpicstate(fn, picstate, picnum, w, h)
        Else
            If cultureCur = "ja-JP" Then
                tbImFileInfo.Text = "ファイルは削除され、存在しません"
            Else
                tbImFileInfo.Text = "File is deleted and doesn't exist."
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs the processing chosen by imProcType and returns its result. A value of 0 or more is a
    ''' PicshowNew slot index; a negative value is an error. An unknown type gives -4. The
    ''' contrast-gain and white-balance routes first require a non-negative imrLicenseComment result
    ''' and return that value otherwise.
    ''' </summary>
    Private Function exe_improc() As Integer
        Dim wrkcur As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Dim ret As Integer
        Select Case imProcType
            Case IPTYPE.CGAIN
                Dim retlc As Integer = imrLicenseComment(lic_term_date, cur_date)
                If retlc < 0 Then
                    Return retlc
                End If
                ret = cgainproc()
            Case IPTYPE.OUTLINE
                ret = outlineproc()
            Case IPTYPE.WHITEBALANCE
                Dim retlc As Integer = imrLicenseComment(lic_term_date, cur_date)
                If retlc < 0 Then
                    Return retlc
                End If
                ret = whitebalanceproc()
            Case Else
                ret = -4
        End Select

        ' After a successful run, the new window copies the input window's zoom, size, colours and
        ' scroll offsets, so both show the same view. This happens only when both have the same
        ' original dimensions. Because gainingproccmd sets Wimorg and Himorg to the output size, a
        ' resampled output (for example 4000x3000 reduced to 1600x1200) keeps its own default
        ' view.
        If ret >= 0 Then
            Dim mpid As Integer = fn2picmemid(tbImInFN.Text)
            If mpid >= 0 Then
                With PicshowNew(ret)
                    If (.Wimorg = PicshowNew(mpid).Wimorg And .Himorg = PicshowNew(mpid).Himorg) Then
                        Try
                            .pb1disp_zoom = PicshowNew(mpid).pb1disp_zoom
                            .Focus()
                            .Refresh()

                            ' The limits are first set from the input's picture-box size, and
                            ' after the window size and offsets are copied they are set again from
                            ' the window size. Zoom is assigned both before and after that sizing.
                            Dim tmpWimdisp As Integer = PicshowNew(mpid).pb1Width
                            Dim tmpHimdisp As Integer = PicshowNew(mpid).pb1Height
                            .WHformaxSet(tmpWimdisp, tmpHimdisp)
                            .Width = PicshowNew(mpid).Width
                            .Height = PicshowNew(mpid).Height
                            .BackColor = PicshowNew(mpid).BackColor
                            .Panel1.BackColor = PicshowNew(mpid).Panel1.BackColor

                            .pb1Left = PicshowNew(mpid).pb1Left
                            .pb1Top = PicshowNew(mpid).pb1Top
                            .pb1disp_zoom = PicshowNew(mpid).pb1disp_zoom
                            .WHformaxSet(.Width, .Height)

                            .Refresh()
                            .Visible = True
                            .Focus()
                        Catch ex As Exception
                            Dim mes As String = ex.Message
                            myMsgBox(mes, MsgBoxStyle.OkOnly, APPNAME)
                            Cursor = wrkcur
                        End Try
                    End If
                End With
            End If
            ' Every branch here adds one, so the suffix advances on any successful run while
            ' cbSuffix is checked.
            If cbSuffix.Checked Then
                If autoimdragdrop Then
                    If autoimoutdisp Then
                        nudSuffix.Value += 1
                    Else
                        nudSuffix.Value += 1
                    End If
                Else
                    nudSuffix.Value += 1
                End If
            End If
        End If

        Cursor = wrkcur
        Return ret
    End Function


    ''' <summary>
    ''' Turns the ipp settings and nudNoiseDel into gpar, builds the input and output names, and
    ''' starts the gain run. The three sub-stage repeat counts are 1 whenever gc.nrep is positive
    ''' and 0 otherwise. suppress is (4 - nudgraygainctrl) * 256, so a setting of 1 gives 768 and 4
    ''' gives 0. sharpen is the edge level plus one (2 gives 3), or 0 when the edge level is 0.
    ''' divforlap7x7 is 16*16*64 = 16384 when cbedgelevel is set.
    ''' </summary>
    Private Function cgainproc() As Integer
        gpar.gc.nrep = ipp.nudproclevel
        If gpar.gc.nrep > 0 Then
            gpar.gccmax.nrep = 1
            gpar.gcrgbctrl.nrep = 1
            gpar.gcshd.nrep = 1
        Else
            gpar.gccmax.nrep = 0
            gpar.gcrgbctrl.nrep = 0
            gpar.gcshd.nrep = 0
        End If
        gpar.suppress = (4 - ipp.nudgraygainctrl) * 256
        If ipp.nudedgelevel > 0 Then
            gpar.sharpen = ipp.nudedgelevel + 1
        Else
            gpar.sharpen = 0
        End If
        If ipp.cbedgelevel Then
            gpar.divforlap7x7 = 16 * 16 * 64
        Else
            gpar.divforlap7x7 = 0
        End If
        gpar.noisedellevel = CType(nudNoiseDel.Value, Integer)

        ' When picname2fullpath returns an empty string, the box text is used as the path itself.
        fniminpub = picname2fullpath(tbImInFN.Text)
        If fniminpub = "" Then
            fniminpub = tbImInFN.Text
        End If

        Dim wpicnumin As Integer, mpid As Integer, retmpid As Integer
        mpid = fn2picmemid(tbImInFN.Text)
        ' A picture already in memory is passed by its picnum; -1 tells gainingproccmd to load
        ' from the file. Both branches name the output as the tbImOutFN text plus the input's
        ' extension, e.g. "out" and "a.png" give "out.png".
        If mpid >= 0 Then
            wpicnumin = PicshowNew(mpid).picnum
            fnimoutpub = tbImOutFN.Text & "." & fnExtension(fniminpub)
        Else
            wpicnumin = -1
            fnimoutpub = tbImOutFN.Text & "." & fnExtension(fniminpub)
        End If

        retmpid = gainingproccmd(GainSel, wpicnumin, fniminpub, fnimoutpub, gpar)
        Return retmpid
    End Function


    ''' <summary>
    ''' Produces the gain output in a newly reserved slot and returns that slot index. It returns
    ''' -66 when no slot is available, -1 for an output under 8x8, -65 when buffer allocation fails,
    ''' -3 for an unexpected picstate, or the negative code from a called routine. Failures before
    ''' the output window exists only release the reservation through Picmemid2Picnum. Later
    ''' failures terminate and close the window, clear PicshowNew and set PicshowNewLoaded to -2.
    ''' </summary>
    Private Function gainingproccmd(ByVal gainselect As Integer, ByVal picnumin As Integer, _
                                    ByVal fnin As String, ByVal fnout As String, ByVal gainparam As CGAINPAR) As Integer
        Dim ret As Integer
        Dim picmemid As Integer, retpsn As Integer
        Dim Wim As Integer, Him As Integer
        Dim sizelimited As Boolean, Wout As Integer, Hout As Integer
        If picnumin <= -1 Then
            Dim dir As String

            '分岐点：picnumin = -1 (filename input)
            retpsn = picnum2picmemid_get(Picnumnext)
            picmemid = retpsn
            If retpsn < 0 Then
                Return -66
            End If

            ' getwhout derives the output size from the source size. Its Boolean result says
            ' whether the pixels must be resampled to that size.
            dir = fnim2wh(fnin, Wim, Him)
            sizelimited = getwhout(Wim, Him, Wout, Hout)
            ' Both output dimensions must be at least 8; a 640x4 result is rejected even though
            ' its width is fine.
            If Wout < 8 Or Hout < 8 Then
                If cultureCur = "ja-JP" Then
                    myMsgBox("画像サイズは " & Wout & "x" & Hout & " です。" & vbNewLine & "8(横の画素数））x8（縦の画素数）以上が必要です。", MsgBoxStyle.OkOnly, "imr: 画像サイズエラー")
                Else
                    myMsgBox("The image size is " & Wout & "x" & Hout & "." & vbNewLine & "Image size must be larger or equal to 8(pixel width））x8（pixel height).", MsgBoxStyle.OkOnly, "imr: Image Size Error")
                End If
                Picmemid2Picnum(retpsn) = -1
                Return -1
            End If

            Dim wretx As Integer
            ' In the file route the image is loaded into the reserved slot itself, so picmemid and
            ' retpsn name the same slot, and cbuf(picmemid) is the buffer read by the later steps.
            wretx = picshowNewandRGB(fnin, Wim, Him, PicSt.loadedimage)
            ' If the loader used a different slot or failed, the reserved one is released and the
            ' loader's result is passed back.
            If wretx = retpsn Then
            Else
                Picmemid2Picnum(retpsn) = -1
                Return wretx
            End If
            ' The DPI must be read before the loaded bitmap is disposed; the slot later gets a new
            ' bitmap from the rendering step below.
            ImInWDpi = PicshowNew(picmemid).pb1.Image.HorizontalResolution
            ImInHDpi = PicshowNew(picmemid).pb1.Image.VerticalResolution
            PicshowNew(wretx).pb1.Image.Dispose()
            PicshowNew(wretx).pb1.Image = Nothing
        Else
            '分岐点：picnumin <> -1 (picnumin input)
            picmemid = picnum2picmemid_check(picnumin)
            If picmemid < 0 Then
                Return -66
            End If
            ' In the in-memory route, the size comes from the existing picture, and a separate
            ' slot is reserved for the output.
            With PicshowNew(picmemid)
                Wim = .Wimorg
                Him = .Himorg
            End With

            retpsn = picnum2picmemid_get(Picnumnext)
            If retpsn < 0 Then
                Return -66
            End If

            sizelimited = getwhout(Wim, Him, Wout, Hout)
            If Wout < 8 Or Hout < 8 Then
                If cultureCur = "ja-JP" Then
                    myMsgBox("画像サイズは " & Wout & "x" & Hout & " です。" & vbNewLine & "8(横の画素数））x8（縦の画素数）以上が必要です。", MsgBoxStyle.OkOnly, "imr: 画像サイズエラー")
                Else
                    myMsgBox("The image size is " & Wout & "x" & Hout & "." & vbNewLine & "Image size must be larger or equal to 8(pixel width））x8（pixel height).", MsgBoxStyle.OkOnly, "imr: Image Size Error")
                End If
                Picmemid2Picnum(retpsn) = -1
                Return -1
            End If
            Dim wretx As Integer
            ' The output window is created at the output size in the outputimage state. Only a
            ' negative result is treated as a failure here.
            wretx = picshowNewandRGB(fnout, Wout, Hout, PicSt.outputimage)
            If wretx < 0 Then
                Picmemid2Picnum(retpsn) = -1
                Return wretx
            End If
            ImInWDpi = PicshowNew(picmemid).pb1.Image.HorizontalResolution
            ImInHDpi = PicshowNew(picmemid).pb1.Image.VerticalResolution
        End If

EP2:
        Dim ret12 As Integer
        ' When sizelimited is true, the source is first resampled into a Wout x Hout buffer. For
        ' 640x480 that is 307200 elements, indices 0..307199.
        If sizelimited Then
            Dim sizeofbuf As Integer, maxid As Integer
            Dim cbufsh As ARGBBUF

            ' The temporary buffer holds one element per output pixel in each of the four channel
            ' arrays.
            sizeofbuf = Wout * Hout
            maxid = sizeofbuf - 1
            Try
                With cbufsh
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                    ReDim .r(maxid) : ReDim .g(maxid) : ReDim .b(maxid) : ReDim .a(maxid)
                End With
            Catch ex As Exception
                With cbufsh
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                End With
                Dim mes = ex.Message
                myMsgBox(mes, MsgBoxStyle.OkOnly, APPNAME)
                PicshowNew(retpsn).TerminatePicshowNew()
                PicshowNew(retpsn).Close()
                PicshowNew(retpsn) = Nothing
                PicshowNewLoaded(retpsn) = -2
                Return -65
            End Try

            ' imsize_limit resamples the source buffer at Wim x Him into cbufsh at Wout x Hout.
            ret12 = imsize_limit(cbuf(picmemid), cbufsh, Wim, Him, Wout, Hout)

            If ret12 < 0 Then
                PicshowNew(retpsn).TerminatePicshowNew()
                PicshowNew(retpsn).Close()
                PicshowNew(retpsn) = Nothing
                PicshowNewLoaded(retpsn) = -2
                Return ret12
            End If
            ' The tone curve is measured on the full-size source buffer, not on the resampled
            ' copy.
            setgpardr(cbuf(picmemid), Wim, Him, gainparam.dr)

            Try
                ' The output slot's arrays are reallocated to the output size before rgbcgain
                ' writes into them.
                With cbuf(retpsn)
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                    ReDim .r(maxid) : ReDim .g(maxid) : ReDim .b(maxid) : ReDim .a(maxid)
                End With
            Catch ex As Exception
                With cbuf(retpsn)
                    .r = Nothing : .g = Nothing : .b = Nothing : .a = Nothing
                End With
                Dim mes = ex.Message
                myMsgBox(mes, MsgBoxStyle.OkOnly, APPNAME)
                PicshowNew(retpsn).TerminatePicshowNew()
                PicshowNew(retpsn).Close()
                PicshowNew(retpsn) = Nothing
                PicshowNewLoaded(retpsn) = -2
                Return -65
            End Try
            'new PictureBoxの仮定
            With PicshowNew(retpsn)
                ' Wimorg and Himorg become the output size. This is what makes exe_improc skip
                ' copying the view when resampling changed the dimensions.
                .pb1.SizeMode = PictureBoxSizeMode.Normal
                Dim bitbuf1 As New Bitmap(Wout, Hout)
                If Not (.pb1.Image Is Nothing) Then .pb1.Image.Dispose()
                .pb1.Image = bitbuf1
                .pb1Height = Hout : .pb1Width = Wout
                .Wimorg = Wout : .Himorg = Hout
            End With

            ret12 = rgbcgain(gainselect, cbufsh, cbuf(retpsn), Wout, Hout, gainparam)
            ' The temporary buffer is dropped once rgbcgain has read from it.
            cbufsh.r = Nothing : cbufsh.g = Nothing : cbufsh.b = Nothing : cbufsh.a = Nothing
        Else
            setgpardr(cbuf(picmemid), Wim, Him, gainparam.dr)
            ret12 = rgbcgain(gainselect, cbuf(picmemid), cbuf(retpsn), Wout, Hout, gainparam)
        End If
        If ret12 < 0 Then
            PicshowNew(retpsn).TerminatePicshowNew()
            PicshowNew(retpsn).Close()
            PicshowNew(retpsn) = Nothing
            PicshowNewLoaded(retpsn) = -2
            Return ret12
        End If

        Dim ret16 As Integer, bmpx As Bitmap
        ' A fresh 32-bit ARGB bitmap replaces any previous image, and imfromargbbuf fills it from
        ' cbuf(retpsn).
        bmpx = New Bitmap(Wout, Hout, Imaging.PixelFormat.Format32bppArgb)
        If Not (PicshowNew(retpsn).pb1.Image Is Nothing) Then PicshowNew(retpsn).pb1.Image.Dispose()
        PicshowNew(retpsn).pb1.Image = bmpx
        ret16 = imfromargbbuf(PicshowNew(retpsn).pb1.Image, 0, 0, Wout, Hout, cbuf(retpsn), PicshowNew(retpsn).argbTranspPb1)

        If ret16 >= 0 Then
            ' With cbImSizeLimit checked, a positive tbDpi value such as "300" sets 300x300 DPI.
            ' Val gives 0 for empty or non-numeric text, which falls back to the input's DPI.
            If cbImSizeLimit.Checked Then
                Dim rs As Single = CSng(Val(tbDpi.Text))
                Dim bmpx1 As Bitmap = CType(PicshowNew(retpsn).pb1.Image, Bitmap)
                If rs > 0 Then
                    bmpx1.SetResolution(rs, rs)
                Else
                    bmpx1.SetResolution(ImInWDpi, ImInHDpi)
                End If
            Else
                Dim bmpx1 As Bitmap = CType(PicshowNew(retpsn).pb1.Image, Bitmap)
                bmpx1.SetResolution(ImInWDpi, ImInHDpi)
            End If

            PicshowNew(retpsn).pb1.Visible = True
            ' Only when both auto flags are set and autoimoutdisp is False does the output window
            ' stay hidden.
            If autoimdragdrop Then
                If autoimoutdisp Then
                    PicshowNew(retpsn).Visible = True
                Else
                    PicshowNew(retpsn).Visible = False
                End If
            Else
                PicshowNew(retpsn).Visible = True
            End If
retmpID:
            ' The state set at creation tells the two routes apart. An in-memory source
            ' (outputimage) becomes procimage. A file source (loadedimage) is renamed to fnout,
            ' ready to be saved. Both mark the slot as loaded with 1.
            Select Case PicshowNew(retpsn).picstate
                Case PicSt.outputimage
                    PicshowNew(retpsn).picstate = PicSt.procimage
                    PicshowNewLoaded(retpsn) = 1
                    ret = retpsn
                Case PicSt.loadedimage
                    PicshowNew(retpsn).RenamePathname2BeSaved(fnout, 1)
                    PicshowNewLoaded(retpsn) = 1
                    ret = retpsn
                Case Else
                    Dim mssg As String = "picstate: " & PicshowNew(retpsn).picstate & " is wrong. check this."
                    myMsgBox(mssg, MsgBoxStyle.OkOnly, "gainingproccmd() of imr")
                    ret = -3
                    PicshowNew(retpsn).TerminatePicshowNew()
                    PicshowNew(retpsn).Close()
                    PicshowNew(retpsn) = Nothing
                    PicshowNewLoaded(retpsn) = -2
                    Return ret
            End Select

        Else
            If ret16 < 0 Then
                Dim mssg As String = "Memory Error at rgbbuf2picobj()"
                myMsgBox(mssg, MsgBoxStyle.OkOnly, "gainingproccmd() of GainingProc")
                PicshowNew(retpsn).TerminatePicshowNew()
                PicshowNew(retpsn).Close()
                PicshowNew(retpsn) = Nothing
                PicshowNewLoaded(retpsn) = -2
                Return ret16
            End If
        End If
EP5:
        ' The window's size limits are set to the output image size before the slot index is
        ' returned.
        PicshowNew(retpsn).WHformaxSet(Wout, Hout)
        Return ret
    End Function

    ''' <summary>
    ''' Fills the dr curve fields of the gain parameters from the source histogram. When
    ''' ipp.cbproclevel is off, both curveon and onoff are 0 and nothing else is set. Otherwise
    ''' getc1234inoutAUT supplies four control points, and p35 and p65 from histstatistic are
    ''' rescaled by 1/(c4in - c1in). c2out and c3out are then pulled toward the straight line
    ''' through (c1in,c1out) and (c4in,c4out), where cd1AUT and cd2AUT are that line's values at
    ''' c2in and c3in.
    ''' </summary>
    Private Sub setgpardr(ByVal cb As ARGBBUF, ByVal w As Integer, ByVal h As Integer, ByRef dr As DYNRNG)
        Dim nr(255) As Integer
        Dim th(255) As Integer
        Dim tg(255) As Integer
        Dim tb(255) As Integer
        Dim ir(255) As Integer

        Dim p35 As Double, p65 As Double, pos As Double, kch As Double

        If ipp.cbproclevel = False Then
            dr.curveon = 0
            dr.onoff = 0
            Exit Sub
        End If

        Dim N, x, pinr As Integer, gainminpxNUM As Integer

        gethist(cb, w, h, N, nr, x, th, tg, tb, pinr, ir)

        gainminpxNUM = w * h
        Dim lop As Double, xx As Integer
        lop = 0.1
        ' xx is the 10% low percentile of ir, and it is used only as a weight for the upper bend
        ' below.
        ptileLoCalc(lop, gainminpxNUM, ir, ir, ir, xx)
        getc1234inoutAUT(gainminpxNUM, th, tg, tb, dr)
        N = histstatistic(ir, p35, p65)
        Dim sx As Double
        sx = 1 / (dr.c4in - dr.c1in)
        p35 *= sx : p65 *= sx
        Dim kk As Double
        kk = (dr.c4out - dr.c1out) / (dr.c4in - dr.c1in)
        Dim kb As Double, cd1AUT As Double, cd2AUT As Double
        kb = dr.c1out - kk * dr.c1in
        cd1AUT = kk * dr.c2in + kb
        cd2AUT = kk * dr.c3in + kb

        pos = p35 + p65
        ' The lower bend is kept with weight max(sx, kk). sx is (pos - 90)/20 for pos between 90
        ' and 110, and kk is (p65 - 35)/10 for p65 between 35 and 45. For example, pos 100 and p65
        ' 40 give 0.5, which sets c2out halfway between its computed value and cd1AUT. Outside the
        ' gate, c2out lies on the line.
        If pos < 110 And p65 < 45 Then
            If pos > 90 Then
                sx = (pos - 90) / 20
            Else
                sx = 0
            End If
            If p65 > 35 Then
                kk = (p65 - 35) / 10
            Else
                kk = 0
            End If
            dr.c2out = Max(sx, kk) * (cd1AUT - dr.c2out) + dr.c2out
            dr.curveon = 1
        Else
            dr.c2out = cd1AUT
            dr.curveon = 0
        End If
        kch = p35 - p65
moretonemapping:
        ' The upper bend uses weight min(sx, kk). sx reaches 1 at kch 90, and kk is xx/30, capped
        ' at 1. For example, kch 80 and xx 15 give 0.5, halfway between cd2AUT and the computed
        ' c3out. Adding 2 lets curveon record both bends, with values from 0 to 3.
        If kch > 70 And xx > 0 Then
            If kch >= 90 Then
                sx = 1
            Else
                sx = (kch - 70) / 20
            End If
            If xx >= 30 Then
                kk = 1
            Else
                kk = (xx - 0) / 30
            End If
            dr.c3out = Min(sx, kk) * (dr.c3out - cd2AUT) + cd2AUT
            dr.curveon = 2 + dr.curveon
        Else
            dr.c3out = cd2AUT
        End If
        ' Even with no bend kept, the mapping stays on when the input range is narrower than 0..1,
        ' because the straight stretch still changes the pixels.
        If dr.curveon > 0 Then
            dr.onoff = 1
        Else
            If dr.c1in > 0.0000000001 Or dr.c4in < 0.9999999999 Then
                dr.onoff = 1
            Else
                dr.onoff = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the four control points of the tone curve from the three channel histograms. The 10%
    ''' percentiles give c1in and c4in, and the 20% percentiles give c2in and c3in. The low limits
    ''' are clamped to 0..32 and the high limits to 223..255, then divided by 255; for example, 10
    ''' and 240 give c1in ≈ 0.039 and c4in ≈ 0.941. Outputs run from 0 to 1.
    ''' </summary>
    Private Sub getc1234inoutAUT(ByVal wh As Integer, ByRef histr() As Integer, _
                                 ByRef histg() As Integer, ByRef histb() As Integer, _
                                 ByRef dr As DYNRNG)

        Dim c1in, c1out, c2in, c2out, c3in, c3out, c4in, c4out As Double

        Dim lrate As Double = 0.1
        Dim lolmt As Double
        ptileLoCalc(lrate, wh, histr, histg, histb, lolmt)
        Dim uplmt As Double
        Dim urate As Double = 0.1
        ptileUpCalc(urate, wh, histr, histg, histb, uplmt)
        Dim lowlmt As Integer
        lowlmt = 255 - 32
        Dim uplmtrng As Integer
        uplmtrng = 32

        Dim limitin, limitout As Double
        If lolmt < 0 Then
            limitin = 0
        Else
            If lolmt > uplmtrng Then
                limitin = uplmtrng
            Else
                limitin = lolmt
            End If
        End If
        If uplmt > 255 Then
            limitout = 255
        Else
            If uplmt < lowlmt Then
                limitout = lowlmt
            Else
                limitout = uplmt
            End If
        End If
        c1in = limitin / 255
        c1out = 0 / 255
        c4in = limitout / 255
        c4out = 255 / 255

        lrate = 0.2
        ptileLoCalc(lrate, wh, histr, histg, histb, lolmt)

        urate = 0.2
        ptileUpCalc(urate, wh, histr, histg, histb, uplmt)
        If lolmt < 0 Then
            limitin = 0
        Else
            If lolmt > uplmtrng Then
                limitin = uplmtrng
            Else
                limitin = lolmt
            End If
        End If
        If uplmt > 255 Then
            limitout = 255
        Else
            If uplmt < lowlmt Then
                limitout = lowlmt
            Else
                limitout = uplmt
            End If
        End If

        ' c2in and c3in are kept strictly inside the range from c1in to c4in, so the curve
        ' segments never have zero width.
        c2in = limitin / 255
        If c2in < c1in + 0.0000000001 Then
            c2in = c1in + 0.0000000002
        End If

        c3in = limitout / 255
        If c3in > c4in - 0.0000000001 Then
            c3in = c4in - 0.0000000002
        End If

        ' Each outer segment gets 0.8 times the end-to-end slope, measured from its own end. The
        ' rise left over goes to the middle segment, which makes it steeper than the straight
        ' line.
        Dim kxc As Double
        kxc = (c4out - c1out) / (c4in - c1in)
        Dim sxc As Double = 0.8
        kxc = sxc * kxc
        c2out = c1out + kxc * (c2in - c1in)
        c3out = c4out - kxc * (c4in - c3in)

        dr.c1in = c1in
        dr.c1out = c1out
        dr.c2in = c2in
        dr.c2out = c2out
        dr.c3in = c3in
        dr.c3out = c3out
        dr.c4in = c4in
        dr.c4out = c4out
    End Sub


    ''' <summary>
    ''' Resolves the input and output names the same way cgainproc does, then calls
    ''' whitebalanceproccmd with RCorrx1024 and BCorrx1024. WBType is 1 for colour temperature and 2
    ''' for white-balance pixels. If neither option is checked, it keeps the Integer default of 0.
    ''' </summary>
    Private Function whitebalanceproc() As Integer
        Dim ret As Integer

        fniminpub = picname2fullpath(tbImInFN.Text)
        If fniminpub = "" Then
            fniminpub = tbImInFN.Text
        End If

        Dim picid As Integer, wpicnum As Integer
        picid = fn2picmemid(tbImInFN.Text)
        If picid >= 0 Then
            wpicnum = PicshowNew(picid).picnum
        Else
            wpicnum = -1
        End If
        fnimoutpub = tbImOutFN.Text & "." & fnExtension(fniminpub)

        Dim WBType As Integer
        If rbColorTemp.Checked Then
            WBType = 1
        ElseIf rbWBPixels.Checked Then
            WBType = 2
        End If
        ret = whitebalanceproccmd(WBType, wpicnum, fniminpub, fnimoutpub, RCorrx1024, BCorrx1024)
        Return ret
    End Function

End Class
