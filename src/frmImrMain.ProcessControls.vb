' Runs the white balance and outline processes and keeps the processing and naming controls of the
' main form in step with the current parameter set. White balance takes its input from a file or
' from an open picture window. When the output size is limited, it can reduce that input into a
' temporary buffer, balance it into the output window's channel buffers and then draw those
' buffers into a new bitmap. The outline process builds filter parameters from the form's controls
' and passes them with input and output file names to the filter DLL. Shared arrays indexed by
' memory id (PicshowNew, cbuf, PicshowNewLoaded, Picmemid2Picnum) carry the state between these
' steps. The parameter handlers copy control values into ipp and refresh the output file name
' preview.
Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Produces a white-balanced image in a picture window and returns that window's memory id, or
    ''' a negative code. The codes are -66 when no memory id can be reserved, -1 when the size check
    ''' fails, -65 when a channel buffer cannot be allocated and -3 for an unexpected window state;
    ''' other negative statuses are passed through from callees. A negative picnumin means the input
    ''' is read from the file fnin; otherwise picnumin names an open picture whose buffers are the
    ''' input. Every failure after the output id is reserved releases that id again.
    ''' </summary>
    Private Function whitebalanceproccmd(ByVal wbtype As Integer, ByVal picnumin As Integer, _
                                         ByVal fnin As String, ByVal fnout As String, _
                                         ByVal rcorr As Integer, ByVal bcorr As Integer) As Integer
        '戻り値：succeed: picmemid of the output image, failed: 負の整数値

        Dim statnum As Integer
        ' Win and Hin hold the source size; Wn and Hn hold the output size after the size limit is
        ' applied.
        Dim Win As Integer, Hin As Integer, memidin As Integer
        Dim memidout As Integer, picnumout As Integer
        Dim msg As String
        Dim sizelimited As Boolean
        ' procstate stays False unless the bitmap is built and the window state is valid, and the
        ' cleanup at the end depends on it.
        Dim procstate As Boolean
        Dim imbmapout As Bitmap
        Dim Wn As Integer, Hn As Integer, sizeofbuf As Integer, maxid As Integer
        ' Temporary channel buffer that holds the reduced input when size limiting applies.
        Dim ibufin As imrGraphicModule.ARGBBUF

        Dim msgstr As String

        ' In the file case, input and output share one memory id: the file is loaded into the
        ' window that becomes the output, so memidin equals memidout from here on.
        If picnumin <= -1 Then
            '
            'Case: Input a file
            '
            'Ascertain that the memory id is available

            picnumout = Picnumnext
            ' Reserves the memory id for the next picture number; a negative id means no slot is
            ' available.
            memidout = picnum2picmemid_get(Picnumnext)
            memidin = memidout

            If memidout < 0 Then
                'Memory error
                whitebalanceproccmd = -66
                Exit Function
            End If

            msg = fnim2wh(fnin, Win, Hin)
            ' getwhout derives the output size Wn x Hn from Win x Hin, and its result tells
            ' whether the output is reduced; the branches below depend on both.
            sizelimited = getwhout(Win, Hin, Wn, Hn)

            ' A file input must give an output of at least 8 by 8 pixels. A smaller size shows a
            ' message in the current culture's language, undoes the reservation by setting the
            ' id's picture number mapping to -1, and returns -1.
            If Wn < 8 Or Hn < 8 Then
                If cultureCur = "ja-JP" Then
                    msgstr = "画像サイズは " & Wn & "x" & Hn & " です。" & vbCrLf & _
                             "8(横の画素数））x8（縦の画素数）以上が必要です。"
                    myMsgBox(msgstr, MsgBoxStyle.OkOnly, "imr: 画像サイズエラー")
                Else
                    msgstr = "The image size is " & Wn & "x" & Hn & "." & vbCrLf & _
                    "Image size must be larger or equal to 8(pixel width））x8（pixel height)."
                    myMsgBox(msgstr, MsgBoxStyle.OkOnly, "imr: Image Size Error")
                End If
                Picmemid2Picnum(memidout) = -1
                whitebalanceproccmd = -1
                Exit Function
            End If

            ' Loads the file into a new window at the reserved slot and fills its channel buffers.
            ' Success is signalled by getting that same memory id back, so any other value is
            ' treated as failure and returned unchanged.
            statnum = picshowNewandRGB(fnin, Win, Hin, PicSt.loadedimage)
            If statnum <> memidin Then
                'memory error
                Picmemid2Picnum(memidout) = -1
                whitebalanceproccmd = statnum
                Exit Function
            End If
            ' The input resolution is read before the loaded bitmap is disposed, so the output can
            ' later carry the same DPI.
            ImInWDpi = PicshowNew(memidin).pb1.Image.HorizontalResolution
            ImInHDpi = PicshowNew(memidin).pb1.Image.VerticalResolution
            ' Only the channel buffers are needed from here on, so the decoded bitmap is released
            ' and its reference cleared, leaving room for the new output bitmap.
            PicshowNew(statnum).pb1.Image.Dispose()
            PicshowNew(statnum).pb1.Image = Nothing


        Else
            'Case: Input a memoryid
            memidin = picnum2picmemid_check(picnumin)

            ' Maps the existing picture number to its memory id; a negative id means the picture
            ' is not loaded.
            If memidin < 0 Then
                'Memory error
                whitebalanceproccmd = -66
                Exit Function
            End If
            ' The source size is taken from the stored width and height of the open window.
            With PicshowNew(memidin)
                Win = .Wimorg
                Hin = .Himorg
            End With

            ' Unlike the file case, the output gets its own memory id, separate from memidin.
            picnumout = Picnumnext
            memidout = picnum2picmemid_get(picnumout)

            If memidout < 0 Then
                'Memory error
                whitebalanceproccmd = -66
                Exit Function
            End If


            sizelimited = getwhout(Win, Hin, Wn, Hn)

            ' Only a zero or negative output size is rejected on this path, so an open picture may
            ' give an output smaller than 8 by 8.
            If Wn < 1 Or Hn < 1 Then
                Picmemid2Picnum(memidout) = -1
                whitebalanceproccmd = -1
                Exit Function
            End If

            ' Creates the output window at Wn x Hn with state outputimage; that state later
            ' decides how the result is registered.
            statnum = picshowNewandRGB(fnout, Wn, Hn, PicSt.outputimage)
            If statnum < 0 Then
                Picmemid2Picnum(memidout) = -1
                whitebalanceproccmd = statnum
                Exit Function
            End If
            ' The DPI is read from the input picture, which is still displayed.
            ImInWDpi = PicshowNew(memidin).pb1.Image.HorizontalResolution
            ImInHDpi = PicshowNew(memidin).pb1.Image.VerticalResolution
        End If

        '
        'Common 
        '
        If sizelimited Then
            '
            ' size limitted
            '
            sizeofbuf = Wn * Hn
            ' The buffers hold one element per pixel. For a 600 by 400 output, sizeofbuf is 240000
            ' and each channel array is dimensioned 0 to 239999.
            maxid = sizeofbuf - 1
            ' The old arrays are released before ReDim so that their memory can be reclaimed
            ' before the new allocation. An allocation failure clears all four channels, closes
            ' the output window and returns -65.
            Try
                ibufin.r = Nothing
                ibufin.g = Nothing
                ibufin.b = Nothing
                ibufin.a = Nothing

                ReDim ibufin.r(maxid)
                ReDim ibufin.g(maxid)
                ReDim ibufin.b(maxid)
                ReDim ibufin.a(maxid)
            Catch ex As Exception
                With ibufin
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                End With
                msgstr = ex.Message
                myMsgBox(msgstr, MsgBoxStyle.OkOnly, APPNAME)
                With PicshowNew(memidout)
                    .TerminatePicshowNew()
                    .Close()
                    PicshowNew(memidout) = Nothing
                    ' A loaded flag of -2 marks the slot whose window has just been closed and
                    ' released.
                    PicshowNewLoaded(memidout) = -2
                End With
                whitebalanceproccmd = -65
                Exit Function
            End Try

            ' imsize_limit reduces the source channels cbuf(memidin), of size Win x Hin, into
            ' ibufin at Wn x Hn; a negative status closes the output window and is returned.
            statnum = imsize_limit(cbuf(memidin), ibufin, Win, Hin, Wn, Hn)

            If statnum < 0 Then
                With PicshowNew(memidout)
                    .TerminatePicshowNew()
                    .Close()
                    PicshowNew(memidout) = Nothing
                    PicshowNewLoaded(memidout) = -2
                End With
                whitebalanceproccmd = statnum
                Exit Function
            End If

            ' The output buffers are reallocated at the reduced size only after the reduction. In
            ' the file case cbuf(memidout) is the same buffer as cbuf(memidin), and it must still
            ' hold the full-size source while imsize_limit reads it.
            Try
                With cbuf(memidout)
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing

                    ReDim .r(maxid)
                    ReDim .g(maxid)
                    ReDim .b(maxid)
                    ReDim .a(maxid)
                End With
            Catch ex As Exception
                cbuf(memidout).r = Nothing
                cbuf(memidout).g = Nothing
                cbuf(memidout).b = Nothing
                cbuf(memidout).a = Nothing

                msgstr = ex.Message
                myMsgBox(msgstr, MsgBoxStyle.OkOnly, APPNAME)
                With PicshowNew(memidout)
                    .TerminatePicshowNew()
                    .Close()
                    PicshowNew(memidout) = Nothing
                    PicshowNewLoaded(memidout) = -2
                End With
                whitebalanceproccmd = -65
                Exit Function
            End Try

            ' The output window is set to the reduced size before balancing, so its bitmap,
            ' picture box size and stored width and height all match Wn x Hn.
            With PicshowNew(memidout)
                .pb1.SizeMode = PictureBoxSizeMode.Normal
                imbmapout = New Bitmap(Wn, Hn)
                ' The previous image is disposed before it is replaced, so its GDI resources are
                ' freed.
                If Not (.pb1.Image Is Nothing) Then .pb1.Image.Dispose()
                .pb1.Image = imbmapout
                .pb1Height = Hn
                .pb1Width = Wn
                .Wimorg = Wn
                .Himorg = Hn
            End With

            ' Balances the reduced copy into the output buffers. ibufin is then released, since
            ' only cbuf(memidout) is used afterwards.
            statnum = imrwhitebalance(ibufin, cbuf(memidout), Wn, Hn)

            With ibufin
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
            End With

        Else
            ' Without size limiting, the input buffers are balanced straight into the output
            ' buffers; in the file case both arguments name the same memory id.
            statnum = imrwhitebalance(cbuf(memidin), cbuf(memidout), Wn, Hn)
        End If

        If statnum < 0 Then
            whitebalanceproccmd = statnum
            procstate = False
        Else
            ' A fresh 32-bit ARGB bitmap receives the result, replacing any earlier one, and
            ' starts with the input's resolution.
            imbmapout = New Bitmap(Wn, Hn, Imaging.PixelFormat.Format32bppArgb)
            imbmapout.SetResolution(ImInWDpi, ImInHDpi)
            If Not (PicshowNew(memidout).pb1.Image Is Nothing) Then PicshowNew(memidout).pb1.Image.Dispose()
            PicshowNew(memidout).pb1.Image = CType(imbmapout, System.Drawing.Image)

            With PicshowNew(memidout).pb1
                ' Writes the Wn x Hn channel buffers into the bitmap from the top-left corner,
                ' using the window's transparency setting; a negative status is reported as a
                ' memory error.
                statnum = imfromargbbuf(.Image, 0, 0, Wn, Hn, cbuf(memidout), _
                                        PicshowNew(memidout).argbTranspPb1)
            End With

            If statnum >= 0 Then
                ' With size limiting on, a positive DPI typed in tbDpi overrides the input
                ' resolution. Val returns 0 for empty or non-numeric text, so "300" gives 300 by
                ' 300 DPI, while an empty box keeps the input's values.
                If cbImSizeLimit.Checked = True Then
                    Dim dpi As Single
                    dpi = CSng(Val(tbDpi.Text))
                    Dim imb As Bitmap
                    imb = CType(PicshowNew(memidout).pb1.Image, Bitmap)
                    If dpi > 0.0F Then
                        imb.SetResolution(dpi, dpi)
                    Else
                        imb.SetResolution(ImInWDpi, ImInHDpi)
                    End If
                Else
                    Dim imb As Bitmap = CType(PicshowNew(memidout).pb1.Image, Bitmap)
                    imb.SetResolution(ImInWDpi, ImInHDpi)
                End If

                PicshowNew(memidout).pb1.Visible = True

                ' In automatic drag-and-drop mode the output window is shown only when output
                ' display is enabled; in all other modes it is shown.
                If autoimdragdrop = True Then
                    If autoimoutdisp = True Then
                        PicshowNew(memidout).Visible = True
                    Else
                        PicshowNew(memidout).Visible = False
                    End If
                Else
                    PicshowNew(memidout).Visible = True
                End If

                procstate = True

                ' The state set when the window was created decides how the result is registered.
                ' An output window becomes a processed image, and a window loaded from a file is
                ' renamed to fnout for saving. Both cases mark the slot as loaded and return
                ' memidout.
                Select Case PicshowNew(memidout).picstate
                    Case PicSt.outputimage
                        PicshowNew(memidout).picstate = PicSt.procimage
                        PicshowNewLoaded(memidout) = 1
                        whitebalanceproccmd = memidout

                    Case PicSt.loadedimage
                        PicshowNew(memidout).RenamePathname2BeSaved(fnout, 1)
                        PicshowNewLoaded(memidout) = 1
                        whitebalanceproccmd = memidout

                    ' Any other state is reported and treated as an error, which sends the window
                    ' to the cleanup below.
                    Case Else
                        ' >>> Error
                        msg = "picstate: " & PicshowNew(memidout).picstate & _
                              " is wrong. check this."
                        myMsgBox(msg, MsgBoxStyle.OkOnly, "gainingproccmd() of imr")
                        whitebalanceproccmd = -3
                        procstate = False
                End Select
            Else
                msg = "Memory Error at rgbbuf2picobj()"
                myMsgBox(msg, MsgBoxStyle.OkOnly, "gainingproccmd() of GainingProc")
                whitebalanceproccmd = statnum
                procstate = False
            End If
        End If

        ' On success the window's maximum size is set to the output size. On any error after the
        ' output id was reserved, the window is terminated and closed, and its slot and mapping
        ' are released.
        If procstate Then
            ' NORMAL END
            PicshowNew(memidout).WHformaxSet(Wn, Hn)
        Else
            ' ERROR found: terminate the output instance.
            If memidout >= 0 Then
                With PicshowNew(memidout)
                    .TerminatePicshowNew()
                    .Close()
                    PicshowNew(memidout) = Nothing
                    PicshowNewLoaded(memidout) = -2
                    Picmemid2Picnum(memidout) = -1
                End With
            End If
        End If

    End Function

 
    ''' <summary>
    ''' Builds the filter parameters from the form's controls and runs the general-purpose filter on
    ''' the input named in tbImInFN, returning the filter call's status. The processing level
    ''' chooses the kernel size and its coefficients, and the edge level chooses the divisor applied
    ''' with them.
    ''' </summary>
    Private Function outlineproc() As Integer
        Dim filpar As imrDLLcallModule.FILTERPAR
        Dim rgbcoefyfilter As imrDLLcallModule.RGBCOEF
        Dim tsum As Integer, tcol As Integer, statnum As Integer, tproclevel As Integer
        Dim msg As String
        Dim tedgelevel As Integer
        Dim title As String

        filpar.filaddsubt = 0
        If cbProcLevel.Checked = True Then
            ' The cbProcLevel checkbox selects filter colour mode 6 instead of 5.
            filpar.filtercolsel = 6
        Else
            filpar.filtercolsel = 5
        End If
        filpar.filremisopthre = 0
        filpar.filteroffset = 255

        ' Six lookup-table input and output points are passed to the filter; cbEdgeLevel changes
        ' only the last two input points, from 250 and 251 to 242 and 243.
        filpar.fillutin0 = 182
        filpar.fillutin1 = 183
        filpar.fillutin2 = 230
        filpar.fillutin3 = 231

        If cbEdgeLevel.Checked = True Then
            filpar.fillutin4 = 242
            filpar.fillutin5 = 243
        Else
            filpar.fillutin4 = 250
            filpar.fillutin5 = 251

        End If

        filpar.fillutout0 = 69
        filpar.fillutout1 = 160
        filpar.fillutout2 = 160
        filpar.fillutout3 = 224
        filpar.fillutout4 = 224
        filpar.fillutout5 = 255

        tproclevel = CType(Me.nudProcLevel.Value, Integer)
        tedgelevel = CType(Me.nudEdgeLevel.Value, Integer)

        ' Processing levels 1, 2 and 3 select a 3x3, 7x7 or 8x8 kernel; any other level matches no
        ' case and leaves the kernel fields unassigned.
        Select Case tproclevel
            Case 1
                ' The coefficients of the 3x3 kernel add up to zero: the eight neighbours give -48
                ' and the centre gives 48.
                filpar.hfilter = 3
                filpar.wfilter = 3
                filpar.filterG00 = -5
                filpar.filterG01 = -7
                filpar.filterG02 = -5
                filpar.filterG03 = -7
                filpar.filterG04 = 48
                filpar.filterG05 = -7
                filpar.filterG06 = -5
                filpar.filterG07 = -7
                filpar.filterG08 = -5
                ' The sum check warns only if the coefficients are edited so they no longer cancel
                ' out; at this level the warning text is in Japanese only.
                tsum = (filpar.filterG00 + filpar.filterG01 + _
                        filpar.filterG02)
                tsum = tsum + filpar.filterG03 + filpar.filterG04 + filpar.filterG05
                tsum = tsum + filpar.filterG06 + filpar.filterG07 + filpar.filterG08
                If tsum <> 0 Then
                    msg = "フィルタ値の合計は、" & CStr(tsum) & "　です"
                    title = "imrpicedgeproc()"
                    myMsgBox(msg, MsgBoxStyle.OkOnly, title)
                End If

                ' Each edge-level step halves the divisor, from 64 at level 1 down to 4 at level
                ' 5; levels outside 1 to 5 leave filterdiv unassigned.
                Select Case tedgelevel
                    Case 1
                        filpar.filterdiv = 64
                    Case 2
                        filpar.filterdiv = 32
                    Case 3
                        filpar.filterdiv = 16
                    Case 4
                        filpar.filterdiv = 8
                    Case 5
                        filpar.filterdiv = 4
                End Select


            Case 2
                ' The 7x7 kernel is symmetric. Its rows add up to -112, -324, -936, 2744, -936,
                ' -324 and -112, for a total of zero.
                filpar.hfilter = 7
                filpar.wfilter = 7
                filpar.filterG00 = 0
                filpar.filterG01 = 0
                filpar.filterG02 = -36
                filpar.filterG03 = -40
                filpar.filterG04 = -36
                filpar.filterG05 = 0
                filpar.filterG06 = 0
                filpar.filterG07 = 0
                filpar.filterG08 = -45
                filpar.filterG09 = -72
                filpar.filterG10 = -90
                filpar.filterG11 = -72
                filpar.filterG12 = -45
                filpar.filterG13 = 0
                filpar.filterG14 = -36
                filpar.filterG15 = -72
                filpar.filterG16 = -180
                filpar.filterG17 = -360
                filpar.filterG18 = -180
                filpar.filterG19 = -72
                filpar.filterG20 = -36
                filpar.filterG21 = -40
                filpar.filterG22 = -90
                filpar.filterG23 = -360
                filpar.filterG24 = 3724
                filpar.filterG25 = -360
                filpar.filterG26 = -90
                filpar.filterG27 = -40
                filpar.filterG28 = -36
                filpar.filterG29 = -72
                filpar.filterG30 = -180
                filpar.filterG31 = -360
                filpar.filterG32 = -180
                filpar.filterG33 = -72
                filpar.filterG34 = -36
                filpar.filterG35 = 0
                filpar.filterG36 = -45
                filpar.filterG37 = -72
                filpar.filterG38 = -90
                filpar.filterG39 = -72
                filpar.filterG40 = -45
                filpar.filterG41 = 0
                filpar.filterG42 = 0
                filpar.filterG43 = 0
                filpar.filterG44 = -36
                filpar.filterG45 = -40
                filpar.filterG46 = -36
                filpar.filterG47 = 0
                filpar.filterG48 = 0
                ' Adds up all 49 coefficients in chunks; a nonzero total is reported in the
                ' current culture's language.
                tsum = filpar.filterG00 + filpar.filterG01 + filpar.filterG02 + _
                       filpar.filterG03 + filpar.filterG04
                tsum = tsum + filpar.filterG05 + filpar.filterG06 + filpar.filterG07 + _
                       filpar.filterG08 + filpar.filterG09
                tsum = tsum + filpar.filterG10 + filpar.filterG11 + filpar.filterG12 + _
                       filpar.filterG13 + filpar.filterG14
                tsum = tsum + filpar.filterG15 + filpar.filterG16 + filpar.filterG17 + _
                                       filpar.filterG18 + filpar.filterG19
                tsum = tsum + filpar.filterG20 + filpar.filterG21 + filpar.filterG22 + _
                                                      filpar.filterG23 + filpar.filterG24
                tsum = tsum + filpar.filterG25 + filpar.filterG26 + filpar.filterG27 + _
                                                                             filpar.filterG28 + filpar.filterG29
                tsum = tsum + filpar.filterG30 + filpar.filterG31 + filpar.filterG32 + _
                                                                                               filpar.filterG33 + filpar.filterG34
                tsum = tsum + filpar.filterG35 + filpar.filterG36 + filpar.filterG37 + _
                                                filpar.filterG38 + filpar.filterG39
                tsum = tsum + filpar.filterG40 + filpar.filterG41 + filpar.filterG42 + _
                                                filpar.filterG43 + filpar.filterG44
                tsum = tsum + filpar.filterG45 + filpar.filterG46 + filpar.filterG47 + _
                                             filpar.filterG48

                If tsum <> 0 Then
                    If cultureCur = "ja-JP" Then
                        msg = "フィルタ値の合計は、" & CStr(tsum) & "　です"
                        title = "imrpicedgeproc()"
                        myMsgBox(msg, MsgBoxStyle.OkOnly, title)
                    Else
                        msg = "The total value of the filter elements is " & CStr(tsum) & "."
                        title = "imrpicedgeproc()"
                        myMsgBox(msg, MsgBoxStyle.OkOnly, title)
                    End If
                End If

                ' The divisors halve with each edge level, from 6144 at level 1 down to 384 at
                ' level 5.
                Select Case tedgelevel
                    Case 1
                        filpar.filterdiv = 6144
                    Case 2
                        filpar.filterdiv = 3072
                    Case 3
                        filpar.filterdiv = 1536
                    Case 4
                        filpar.filterdiv = 768
                    Case 5
                        filpar.filterdiv = 384
                End Select

            Case 3
                ' In the 8x8 kernel only the first, fourth, fifth and last rows are nonzero. They
                ' add up to -4, 4, 4 and -4, so the total is zero.
                filpar.hfilter = 8
                filpar.wfilter = 8
                filpar.filterG00 = -1
                filpar.filterG01 = 0
                filpar.filterG02 = 0
                filpar.filterG03 = -1
                filpar.filterG04 = -1
                filpar.filterG05 = 0
                filpar.filterG06 = 0
                filpar.filterG07 = -1
                filpar.filterG08 = 0
                filpar.filterG09 = 0
                filpar.filterG10 = 0
                filpar.filterG11 = 0
                filpar.filterG12 = 0
                filpar.filterG13 = 0
                filpar.filterG14 = 0
                filpar.filterG15 = 0
                filpar.filterG16 = 0
                filpar.filterG17 = 0
                filpar.filterG18 = 0
                filpar.filterG19 = 0
                filpar.filterG20 = 0
                filpar.filterG21 = 0
                filpar.filterG22 = 0
                filpar.filterG23 = 0
                filpar.filterG24 = -1
                filpar.filterG25 = 0
                filpar.filterG26 = 0
                filpar.filterG27 = 3
                filpar.filterG28 = 3
                filpar.filterG29 = 0
                filpar.filterG30 = 0
                filpar.filterG31 = -1
                filpar.filterG32 = -1
                filpar.filterG33 = 0
                filpar.filterG34 = 0
                filpar.filterG35 = 3
                filpar.filterG36 = 3
                filpar.filterG37 = 0
                filpar.filterG38 = 0
                filpar.filterG39 = -1
                filpar.filterG40 = 0
                filpar.filterG41 = 0
                filpar.filterG42 = 0
                filpar.filterG43 = 0
                filpar.filterG44 = 0
                filpar.filterG45 = 0
                filpar.filterG46 = 0
                filpar.filterG47 = 0
                filpar.filterG48 = 0
                filpar.filterG49 = 0
                filpar.filterG50 = 0
                filpar.filterG51 = 0
                filpar.filterG52 = 0
                filpar.filterG53 = 0
                filpar.filterG54 = 0
                filpar.filterG55 = 0
                filpar.filterG56 = -1
                filpar.filterG57 = 0
                filpar.filterG58 = 0
                filpar.filterG59 = -1
                filpar.filterG60 = -1
                filpar.filterG61 = 0
                filpar.filterG62 = 0
                filpar.filterG63 = -1
                ' Adds up all 64 coefficients in chunks, with the same bilingual warning as the
                ' 7x7 case.
                tsum = filpar.filterG00 + filpar.filterG01 + filpar.filterG02 + _
                       filpar.filterG03 + filpar.filterG04
                tsum = tsum + filpar.filterG05 + filpar.filterG06 + filpar.filterG07 + _
                       filpar.filterG08 + filpar.filterG09
                tsum = tsum + filpar.filterG10 + filpar.filterG11 + filpar.filterG12 + _
                       filpar.filterG13 + filpar.filterG14
                tsum = tsum + filpar.filterG15 + filpar.filterG16 + filpar.filterG17 + _
                                       filpar.filterG18 + filpar.filterG19
                tsum = tsum + filpar.filterG20 + filpar.filterG21 + filpar.filterG22 + _
                                                      filpar.filterG23 + filpar.filterG24
                tsum = tsum + filpar.filterG25 + filpar.filterG26 + filpar.filterG27 + _
                                                                             filpar.filterG28 + filpar.filterG29
                tsum = tsum + filpar.filterG30 + filpar.filterG31 + filpar.filterG32 + _
                                                                                               filpar.filterG33 + filpar.filterG34
                tsum = tsum + filpar.filterG35 + filpar.filterG36 + filpar.filterG37 + _
                                                filpar.filterG38 + filpar.filterG39
                tsum = tsum + filpar.filterG40 + filpar.filterG41 + filpar.filterG42 + _
                                                filpar.filterG43 + filpar.filterG44
                tsum = tsum + filpar.filterG45 + filpar.filterG46 + filpar.filterG47 + _
                                             filpar.filterG48 + filpar.filterG49
                tsum = tsum + filpar.filterG50 + filpar.filterG51 + filpar.filterG52 + _
                                                             filpar.filterG53 + filpar.filterG54
                tsum = tsum + filpar.filterG55 + filpar.filterG56 + filpar.filterG57 + _
                                                                            filpar.filterG58 + filpar.filterG59
                tsum = tsum + filpar.filterG60 + filpar.filterG61 + filpar.filterG62 + _
                                             filpar.filterG63
                If tsum <> 0 Then
                    If cultureCur = "ja-JP" Then
                        msg = "フィルタ値の合計は、" & CStr(tsum) & "　です"
                        title = "imrpicedgeproc()"
                        myMsgBox(msg, MsgBoxStyle.OkOnly, title)
                    Else
                        msg = "The total value of the filter elements is " & CStr(tsum) & "."
                        title = "imrpicedgeproc()"
                        myMsgBox(msg, MsgBoxStyle.OkOnly, title)
                    End If
                End If

                ' The divisors halve with each edge level, from 32 at level 1 down to 2 at level
                ' 5.
                Select Case tedgelevel
                    Case 1
                        filpar.filterdiv = 32
                    Case 2
                        filpar.filterdiv = 16
                    Case 3
                        filpar.filterdiv = 8
                    Case 4
                        filpar.filterdiv = 4
                    Case 5
                        filpar.filterdiv = 2
                End Select

        End Select

        ' The standard luma weights 0.299, 0.587 and 0.114 are registered with the DLL before the
        ' filter call.
        rgbcoefyfilter.rk = 0.299
        rgbcoefyfilter.gk = 0.587
        rgbcoefyfilter.bk = 0.114
        tcol = imrDLLcallModule.setrgbcoef_yfilter(rgbcoefyfilter)

        ' Resolves the text to a full path; when the result is empty, the typed text itself is
        ' used as the input path.
        fniminpub = picname2fullpath(Me.tbImInFN.Text)
        If fniminpub = "" Then
            fniminpub = Me.tbImInFN.Text
        End If
        ' The output name joins the output box text and the input's extension with a dot. Both
        ' names are kept in the shared fields fniminpub and fnimoutpub.
        fnimoutpub = Me.tbImOutFN.Text & "." & fnExtension(fniminpub)
        statnum = imrDLLcallModule.filgenpurp_memorfile(fniminpub, fnimoutpub, filpar)

        outlineproc = statnum
    End Function


    ''' <summary>
    ''' Typing in the input box and clicking it both run the same refresh routine.
    ''' </summary>
    Private Sub tbImInFN_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbImInFN.TextChanged
        set_tbImFileInfoLicInit()
    End Sub

    Private Sub tbImInFN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbImInFN.Click
        set_tbImFileInfoLicInit()

    End Sub

    ''' <summary>
    ''' Refreshes the input file information and the output name preview from the input box. First
    ''' it compares the numeric value of the text with a number derived from today's local date. On
    ''' a match it clears the stored licence dates and agreement flag and reports that the licence
    ''' period was reset.
    ''' </summary>
    Private Sub set_tbImFileInfoLicInit()
        Dim sdirstr As String
        Dim state1 As Integer, state2 As Integer
        Dim serial As Integer
        Dim today As Date

        sdirstr = Me.tbImInFN.Text

        today = Microsoft.VisualBasic.Today

        ' The derived number combines the day, month and year of the current local date, so the
        ' value that matches changes every day.
        serial = CInt(today.ToLocalTime.Day * 100 + today.ToLocalTime.Month)
        serial = serial * 10001 + today.ToLocalTime.Year
        serial = 87654321 - serial
        Dim ivalinp As Integer
        ivalinp = CInt(Val(sdirstr))
        If serial = ivalinp Then
            My.Settings.exeCreatedDateOADate = 0.0#
            My.Settings.exeRevDateOADate = 0.0#
            My.Settings.lastAccessDateOADate = 0.0#
            My.Settings.LicAgreeFlag = False
            '
            If cultureCur = "ja-JP" Then
                myMsgBox("ライセンス期間が初期化されました。", MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox("The license period was initialized.", MsgBoxStyle.OkOnly, APPNAME)
            End If
        End If

        Dim ipicmemid As Integer
        Dim picstate As Integer
        Dim stp As String
        Dim statnum1 As Integer

        ' If the text names a picture already in memory, that picture's memory id and picture
        ' number become the current input in curImdisp.
        ipicmemid = fn2picmemid(sdirstr)
        If ipicmemid >= 0 Then
            sdirstr = PicshowNew(ipicmemid).pathname
            curImdisp.picnum_in = PicshowNew(ipicmemid).picnum
            curImdisp.picmemid_in = ipicmemid
        End If

        '
        imfileinfo_priv = checkpicstate(Me.tbImInFN.Text, picstate, state1, statnum1, state2)
        tbImFileInfo_write(CType(picstate, PicSt), imfileinfo_priv)

        '
        'add dpi following the figure
        '
        addDPI2tbImFileInfo(ipicmemid)

        ' The output name preview is refreshed whatever the picture state is.
        If picstate >= 0 Then
            stp = notate_imoutfn()
        Else
            stp = notate_imoutfn()
        End If

    End Sub

    Private Sub btnDefaultPar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaultPar.Click
        btnDefaultPar_set()
    End Sub

    ''' <summary>
    ''' Restores all processing, naming, step and size-limit parameters to their defaults and pushes
    ''' them into the controls. ipCur is reset from ipDef, and ipp is assigned the default set for
    ''' the current processing type; for white balance no set is chosen, so ipp keeps its current
    ''' contents.
    ''' </summary>
    Private Sub btnDefaultPar_set()
        ipCur = ipDef

        Select Case imProcType
            Case IPTYPE.CGAIN
                ipp = ipCur.cg
            Case IPTYPE.OUTLINE
                ipp = ipCur.ol
            Case IPTYPE.FILECOPY
                ipp = ipCur.fc
            Case IPTYPE.WHITEBALANCE
        End Select

        ' Setting these controls raises their change handlers, which write the same values back
        ' into ipp and refresh the output name.
        Me.nudProcLevel.Value = ipp.nudproclevel
        Me.cbProcLevel.Checked = ipp.cbproclevel
        Me.nudGrayGainCtrl.Value = ipp.nudgraygainctrl
        Me.nudEdgeLevel.Value = ipp.nudedgelevel
        Me.cbEdgeLevel.Checked = ipp.cbedgelevel

        cbImInFn.Checked = imoutfnautodefault.cbiminfn
        cbProcTag.Checked = imoutfnautodefault.cbproctag
        tbPrefix.Text = imoutfnautodefault.tbprefix
        tbSuffix.Text = imoutfnautodefault.tbsuffix
        cbSuffix.Checked = imoutfnautodefault.cbsuffix
        nudSuffix.Value = imoutfnautodefault.nudsuffix

        cbImInDisp.Checked = procstep.cbimindisp
        cbImOutDisp.Checked = procstep.cbimoutdisp
        cbImOutSave.Checked = procstep.cbimoutsave
        combDragDropOutFNExt.Text = procstep.enctype
        nudImQuality.Value = procstep.jpeg_quality

        'limit the output image size as follows.
        cbImSizeLimit.Checked = True
        ' By default the output is reduced to at most 600 by 600 pixels. The empty DPI box means
        ' white balance keeps the input resolution.
        rbReduce.Checked = True
        tbWOutLimit.Text = "600"
        tbHOutLimit.Text = "600"
        tbDpi.Text = ""


        'White balance
        If wbdefault.WBType = 1 Then
            ' A WBType of 1 selects correction; any other value selects effect.
            rbCorrection.Checked = True
        Else
            rbEffect.Checked = True
        End If

        ' A CTempOrPixVal of 1 selects colour temperature mode; any other value selects pixel
        ' count mode.
        If wbdefault.CTempOrPixVal = 1 Then
            rbColorTemp.Checked = True
        Else
            rbWBPixels.Checked = True
        End If

        ' Both numeric defaults are set whichever mode is selected.
        nudColorTemp.Value = wbdefault.CTemp
        nudWBPixels.Value = wbdefault.NumPixels

    End Sub

    ''' <summary>
    ''' Each parameter handler copies its control's value into ipp so the current parameter set
    ''' keeps it, then refreshes the output name preview; the returned text is discarded.
    ''' </summary>
    Private Sub nudProclevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudProcLevel.ValueChanged
        Dim stp As String
        ipp.nudproclevel = CType(Me.nudProcLevel.Value, Integer)
        stp = notate_imoutfn()
    End Sub

    Private Sub cbProcLevel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbProcLevel.CheckedChanged
        Dim stp As String
        ipp.cbproclevel = Me.cbProcLevel.Checked
        stp = notate_imoutfn()
    End Sub

    Private Sub nudGrayGainCtrl_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudGrayGainCtrl.ValueChanged
        Dim stp As String
        ipp.nudgraygainctrl = CType(Me.nudGrayGainCtrl.Value, Integer)
        stp = notate_imoutfn()
    End Sub

    Private Sub nudEdgeLevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudEdgeLevel.ValueChanged
        Dim stp As String
        ipp.nudedgelevel = CType(Me.nudEdgeLevel.Value, Integer)
        stp = notate_imoutfn()
    End Sub

    Private Sub cbEdgeLevel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEdgeLevel.CheckedChanged
        Dim stp As String
        ipp.cbedgelevel = Me.cbEdgeLevel.Checked
        stp = notate_imoutfn()
    End Sub

    Private Sub gbEdgeLevel_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gbEdgeLevel.Enter

    End Sub

    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)

    End Sub

    ''' <summary>
    ''' The naming controls only refresh the output file name preview; they store nothing in ipp.
    ''' </summary>
    Private Sub nudsuffix_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSuffix.ValueChanged
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private Sub cbSerialNum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private Sub cbprocname_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private Sub tbSuffix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSuffix.TextChanged
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private btnPrefixColorOrg As Color
    ''' <summary>
    ''' The button's original colour is captured on the first change, while btnPrefixColorOrg is still the default
    ''' Color. The button is tinted while the prefix contains a directory part and returns to its
    ''' original colour when it does not.
    ''' </summary>
    Private Sub tbPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPrefix.TextChanged
        Dim errstr As String, stemp As String

        If btnPrefixColorOrg = Nothing Then
            btnPrefixColorOrg = btnPrefix.BackColor
        End If

        errstr = notate_imoutfn()
        With Me.tbPrefix
            stemp = fnPathOnly(.Text)
        End With
        If stemp = "" Then
            btnPrefix.BackColor = btnPrefixColorOrg
        Else
            btnPrefix.BackColor = Color.Aquamarine
        End If
    End Sub

    Private Sub cbSuffix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSuffix.CheckedChanged
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private Sub cbImInFn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbImInFn.CheckedChanged
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

    Private Sub cbProcTag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbProcTag.CheckedChanged
        Dim errstr As String
        errstr = notate_imoutfn()
    End Sub

End Class
