' Writes the picture shown in this form to a file, and controls how that picture is zoomed and
' painted. Save_Image builds a bitmap of the whole image or of the xRect/yRect/wRect/hRect region.
' It fills that bitmap from cbuf(picmemid) when pb1's transparency alpha is below 255, or by
' copying pb1.Image otherwise. MergePb2intoPb1 then draws the pb2 overlays listed in
' pb2Zorder2pb2id on top, and the Select Case picks the writer. The zoom menu items only record a
' factor in zoom_disp and call pb1.Refresh. pb1_Paint then calls dispZoomNewSet to size and pan
' pb1, and rebuilds the cached bitmap pb1Imformd (magnified) or pb1Imform (reduced) before drawing
' it.
Imports System.IO

Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form
    '******************************************************************************
    '指定したファイル名で指定した画像形式にフォームの画像を保存する関数
    'fnとは無関係にフォーム上の画像が保存されるため注意が必要である。
    'fn:保存するファイル名
    'imformat:保存する画像形式を指定する定数(imrGraphicModul.bastに定義)
    'OWflag:指定のファイル名(fn)が存在するとき,強制的に上書きする場合にTrueにする。
    '       Falseにした場合は重複確認ダイアログを表示する。
    'quality:gif,jpeg保存の時の品質:0~9 pngは最低と最高の2種類
    '歴史:1998-10-30作成
    '    2000-10-03 原型を作成し,構造を整理した。
    '    2001-04-21 cor_*.*拡張子対応
    '    2001-09-15 トリミング画像の保存が可能になった時の処理追加
    '    2001-10-01 背景が透過の場合の処理が抜けていたので追加した。
    '    2002-02-06 イメージがゼロの場合の処理が抜けていたので追加した。
    '    2002-08-28 onlyImMainを削除
    '    2003-12-21 .NET化に伴い大幅修正
    '    2006-06-01 pngでは透過色が正しく保存されないので,24bit色でのpng保存に変更した。
    '    2006-09-21 OkCancelBox() -> MsgBox()
    '    2007-04-03 ファイル書き込み禁止対応
    '    2007-09-08 透過対応
    '*******************************************************************************
    Public Function Save_Image(fn As String, imformat As Integer, _
                                 OWflag As Boolean, quality As Integer) As Boolean
        ' Returns True after a write. Returns False when fn names a directory, the file is
        ' read-only, the user declines to overwrite, a channel buffer cannot be allocated, or any
        ' step inside the Try throws; in those last cases a message is shown first.
        If Directory.Exists(fn) = True Then Return False

        Dim YesNo As Integer, TrimON As Boolean
        Dim g As System.Drawing.Graphics
        Dim h As Integer
        Dim bmp As System.Drawing.Bitmap
        Dim r As Rectangle
        Dim w As Integer, x As Integer, y As Integer
        Dim pb1imRect As Image
        Dim argbbuftr As ARGBBUF
        Dim bc As BGRACOL
        Dim ex As Exception
        Dim img_banjo As Image
        Dim argbBufMem As ARGBBUF
        Dim rt As BGRACOL
        Dim w_img As Integer
        Dim h_img As Integer
        Dim concolor As Integer
        Dim sz As Integer
        Dim ex2 As Exception
        Dim plt As Imaging.ColorPalette
        Dim bd2 As Imaging.BitmapData
        Dim bd As Imaging.BitmapData
        Dim img8bit As Bitmap
        Dim cpy As Integer
        Dim rct As Rectangle
        Dim lut() As Integer
        Dim Nc As Integer
        Dim em As Integer
        Dim wd As Integer, hg As Integer, sz8b As Integer
        Dim ep1 As System.Drawing.Imaging.EncoderParameter
        Dim eps As System.Drawing.Imaging.EncoderParameters
        Dim jgEncoder As System.Drawing.Imaging.ImageCodecInfo
        Dim ex3 As Exception
        '----保存可能かチェック--------------------------------------
        If fnIsReadOnly(fn) Then
            ' Messages are in Japanese only when cultureCur is exactly ja-JP; any other culture
            ' gets the English text.
            If cultureCur = "ja-JP" Then
                myMsgBox("読み取り専用ファイルのため保存できません。", MsgBoxStyle.OkOnly, _
                        APPNAME)
            Else
                myMsgBox("Read only file cannot be overwritten.", MsgBoxStyle.OkOnly, _
                        APPNAME)
            End If
            Return False
        End If

        '---すでに存在する場合の確認-------------------------------
        If OWflag = False Then
            ' The prompt appears only when OWflag is False and the file already exists. Any answer
            ' other than Ok abandons the save before a bitmap is built.
            If File.Exists(fn) = True Then
                If cultureCur = "ja-JP" Then
                    YesNo = myMsgBox("""" & fnOnly(fn) & """ は存在します。" & vbCrLf & _
                                "上書きしますか。", MsgBoxStyle.OkCancel, _
                            APPNAME)
                Else
                    YesNo = myMsgBox("""" & fnOnly(fn) & """ exists." & vbCrLf & _
                                "Will you overwrite it?", MsgBoxStyle.OkCancel, _
                            APPNAME)
                End If
                If YesNo <> MsgBoxResult.Ok Then Return False
            End If
        End If


        Try
            '----保存する画像を生成する-------------------------------------------------
            If imTrimmingForSaveOrNewImON Then
                ' TrimON is set only when the selection differs from the full Wimorg x Himorg
                ' image. A selection that covers the whole image is therefore saved as untrimmed
                ' and can still update picstate at the end.
                x = xRect : y = yRect : w = wRect : h = hRect
                '---トリミングする場合は,x=0,y=0,w=Wirg,h=Himorgでも
                '---過半画像の読み込みを行っているので,画像のトリミングが必要である。
                If (x <> 0) Or (y <> 0) Or (w <> Wimorg) Or (h <> Himorg) Then
                    TrimON = True
                Else
                    TrimON = False
                End If
            Else
                ' Outside trimming mode the saved region is the whole image, and its size Wimorg x
                ' Himorg becomes the bitmap size.
                x = 0 : y = 0 : w = Wimorg : h = Himorg
                TrimON = False
            End If
            ' An alpha below 255 selects the 32-bit path, where the bitmap is filled from the ARGB
            ' buffer cbuf(picmemid) through imfromargbbuf rather than copied from pb1.Image.
            If argbTranspPb1.a < 255 Then
                '---透過保存の場合---------------------------------
                bmp = New System.Drawing.Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
                pb1imRect = pb1.Image
                ' Copying pb1's resolution gives the file the displayed image's DPI. It also
                ' matches the resolution that MergePb2intoPb1 later forces on each overlay.
                bmp.SetResolution(pb1imRect.HorizontalResolution, _
                                  pb1imRect.VerticalResolution)
                pb1imRect = Nothing '----このタイミングで必要----
                img_banjo = bmp
                '--------確かにトリミングが必要である
                '---この中を実行せず,ImDispMemの内容を直接保存してもOK
                '---trueにすると,中に入りbgraで画像を作り,それを保存している
                '----------------------------------------------
                If TrimON Then
                    ' Each channel array holds w*h bytes, because a VB array declared with upper
                    ' bound sz = w*h-1 has sz+1 elements; for a 200 x 100 region sz is 19999 and
                    ' each array has 20000 bytes.
                    sz = w * h - 1
                    Try
                        argbbuftr.a = New Byte(sz) {}
                        argbbuftr.r = New Byte(sz) {}
                        argbbuftr.g = New Byte(sz) {}
                        argbbuftr.b = New Byte(sz) {}
                    Catch ex2
                        ' If a large region cannot be allocated, the error is shown and the save
                        ' ends with False before anything is written.
                        argbbuftr.a = Nothing
                        argbbuftr.r = Nothing : argbbuftr.g = Nothing
                        argbbuftr.b = Nothing
                        myMsgBox(ex2.Message, MsgBoxStyle.OkOnly, APPNAME)
                        Return False
                    End Try
                    ' cbuf_roi gets the full Wimorg x Himorg buffer plus the region's origin and
                    ' size, and fills argbbuftr, which is sized for w x h. imfromargbbuf then
                    ' turns that buffer into the bitmap at (0,0).
                    concolor = cbuf_roi(cbuf(picmemid), argbbuftr, _
                                        Wimorg, Himorg, x, y, w, h)
                    h_img = imfromargbbuf(img_banjo, 0, 0, w, h, _
                                               argbbuftr, bc)
                    '----screen controlはすでに確保されているので,メモリはあけてよい-
                    argbbuftr.a = Nothing
                    argbbuftr.r = Nothing : argbbuftr.g = Nothing
                    argbbuftr.b = Nothing
                Else
                    ' Without trimming, the whole cbuf(picmemid) buffer goes straight to
                    ' imfromargbbuf, since bmp already has the full image size.
                    h_img = imfromargbbuf(img_banjo, 0, 0, w, h, _
                                          cbuf(picmemid), bc)
                End If
            Else
                '----透過保存でない場合-------------------------
                If imformat = 12288 Then
                    ' Only the icon case (12288) gets a 32bpp ARGB bitmap on the opaque path;
                    ' every other opaque format gets 24bpp RGB, which carries no alpha.
                    bmp = New System.Drawing.Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
                Else
                    bmp = New System.Drawing.Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb)
                End If
                img_banjo = pb1.Image
                bmp.SetResolution(img_banjo.HorizontalResolution, _
                                  img_banjo.VerticalResolution)
                img_banjo = Nothing
                g = System.Drawing.Graphics.FromImage(bmp)
                ' r picks the region x,y,w,h of pb1.Image, measured in its pixels. That region
                ' lands at the top-left corner of bmp, which is exactly w x h.
                r = New Rectangle(x, y, w, h)
                g.DrawImage(pb1.Image, 0, 0, r, GraphicsUnit.Pixel)
                g.Dispose()
            End If

            '-----重なった位置のpb2を貼り付ける-----------------------------------
            If pb2Zordernum > 1 Then
                ' bmp is passed ByRef as an Image and the overlays are drawn straight into it, so
                ' every writer below receives pb1 and pb2 pixels together.
                MergePb2intoPb1(bmp)
            End If

            '----名前を付けて保存-------------------------------------------------
            Select Case imformat
                Case 4096  '-----bmp写込み処理
                    ' An opaque picture uses the stock BMP encoder. A transparent one is read back
                    ' into an ARGB buffer by im2argbbuf and written by bmp32write, with both DPI
                    ' values rounded to whole numbers by CInt.
                    If argbTranspPb1.a = 255 Then
                        bmp.Save(fn, Imaging.ImageFormat.Bmp)
                    Else
                        With bmp
                            w_img = .Width
                            h_img = .Height
                            sz = w_img * h_img - 1
                            Try
                                argbBufMem.r = New Byte(sz) {}
                                argbBufMem.g = New Byte(sz) {}
                                argbBufMem.b = New Byte(sz) {}
                                argbBufMem.a = New Byte(sz) {}
                            Catch ex
                                argbBufMem.r = Nothing : argbBufMem.g = Nothing
                                argbBufMem.b = Nothing : argbBufMem.a = Nothing
                                myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                                Return False
                            End Try
                            im2argbbuf(bmp, 0, 0, w_img, h_img, argbBufMem, rt)
                            bmp32write(fn, w_img, h_img, CInt(.HorizontalResolution), _
                                       CInt(.VerticalResolution), argbBufMem)
                            argbBufMem.r = Nothing
                            argbBufMem.g = Nothing
                            argbBufMem.b = Nothing
                            argbBufMem.a = Nothing
                        End With
                    End If
                Case 8192  '-----gif写込み処理
                    ' Quality 0 leaves colour reduction to the stock GIF encoder. Any other value
                    ' runs imr32to8bitIm with em = 9 - quality, so quality 9 gives em 0 and
                    ' quality 1 gives em 8.
                    If quality = 0 Then
                        bmp.Save(fn, Imaging.ImageFormat.Gif)
                    Else
                        '----まず,8ビットカラー画像bmpを作成する------
                        ReDim lut(255)
                        em = 9 - quality
                        wd = bmp.Width
                        hg = bmp.Height
                        sz8b = wd * hg - 1

                        img8bit = New Bitmap(wd, hg, Imaging.PixelFormat.Format8bppIndexed)
                        img8bit.SetResolution(bmp.HorizontalResolution, _
                                              bmp.VerticalResolution)
                        rct = New Rectangle(0, 0, wd, hg)
                        ' Locking bmp as 32bpp ARGB lets GDI+ present even a 24bpp bitmap in one
                        ' four-byte layout. Both strides are passed because rows can be padded
                        ' beyond width times bytes per pixel.
                        bd2 = bmp.LockBits(rct, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
                        rct = New Rectangle(0, 0, wd, hg)
                        bd = img8bit.LockBits(rct, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format8bppIndexed)
                        h = imr32to8bitIm(bd2.Scan0, bd2.Stride, wd, hg, _
                                          lut, Nc, bd.Scan0, bd.Stride, em)
                        ' Both bitmaps are unlocked before img8bit's palette is replaced and the
                        ' image is saved, since a locked bitmap cannot be saved.
                        img8bit.UnlockBits(bd)
                        bmp.UnlockBits(bd2)

                        '----カラーパレットを更新し,8bitカラーBMPを保存--
                        plt = img8bit.Palette
                        ' Palette returns a copy, so the 256 lut entries are written into plt and
                        ' then assigned back; lut was sized 0 to 255 to match this loop.
                        For cpy = 0 To 255
                            plt.Entries(cpy) = Color.FromArgb(lut(cpy))
                        Next
                        img8bit.Palette = plt
                        img8bit.Save(fn, Imaging.ImageFormat.Gif)
                        img8bit.Dispose()
                        img8bit = Nothing
                    End If
                Case 12288  '-----ico写込み処理
                    h = im2icofile(bmp, fn)
                    ' An icon the engine could not write is reported like any other save error.
                    If h <> 0 Then Throw New IOException(fn)
                Case 16384  '-----jpeg写込み処理
                    ' quality goes to the encoder unchanged as its Quality value, and
                    ' GetEncoderInfo supplies the codec found by its image/jpeg MIME type.
                    eps = New Imaging.EncoderParameters(1)
                    ep1 = New Imaging.EncoderParameter(Imaging.Encoder.Quality, quality)
                    eps.Param(0) = ep1
                    jgEncoder = GetEncoderInfo("image/jpeg")
                    bmp.Save(fn, jgEncoder, eps)
                Case 24576  '-----png写込み処理
                    bmp.Save(fn, Imaging.ImageFormat.Png)
                Case 20480  '-----TIF24ビット全色にした
                    bmp.Save(fn, Imaging.ImageFormat.Tiff)
            End Select
            bmp.Dispose()
            bmp = Nothing
            ' picstate becomes 2 only when the saved name matches pathname after both pass through
            ' fnDelExtension and fnOnly, and TrimON is False. A trimmed save or a save under
            ' another name leaves the state alone.
            If (fnOnly(fnDelExtension(fn)) = fnOnly(fnDelExtension(pathname))) Then
                If TrimON = False Then '---トリミング無しの場合のみ状態遷移
                    picstate = 2
                End If
            End If

        Catch ex3
            ' Any exception from building, merging or writing ends here with a localized message
            ' and False. This includes the IOException raised for an icon that was not written.
            If cultureCur = "ja-JP" Then
                myMsgBox("画像保存エラー" & ex3.Message, MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox("Image Saving Error: " & ex3.Message, MsgBoxStyle.OkOnly, APPNAME)
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Draws each overlay onto pb1imRect at its image position pb2iminpb1im, in the order
    ''' pb2Zorder2pb2id gives for indexes 1 to pb2Zordernum-1, so later entries cover earlier ones.
    ''' Each overlay is clipped to the saved area; in trimming mode its coordinates are shifted so
    ''' that (xRect, yRect) becomes (0,0).
    ''' </summary>
    Private Sub MergePb2intoPb1(ByRef pb1imRect As Image)
        If pb2Zordernum <= 1 Then Return
        Dim i As Integer
        Dim g As System.Drawing.Graphics
        Dim j As Integer
        Dim n1cl As Integer, ndxcl As Integer, i2cl As Integer, ds1cl As Integer
        Dim n2cl As Integer, ndycl As Integer, j2cl As Integer, ds2cl As Integer
        Dim dsxcl As Integer, dsx2cl As Integer, dsycl As Integer, dsy2cl As Integer
        Dim wpb2 As Integer, hpb2 As Integer, xpb1 As Integer, ypb1 As Integer
        Dim nx As Integer, ny As Integer, ndx As Integer, ndy As Integer
        Dim ds1 As Integer, ds2 As Integer
        Dim bmppb2 As Bitmap
        Dim rs As Rectangle

        ' One Graphics on the target serves every overlay and is disposed only after the loop.
        g = System.Drawing.Graphics.FromImage(pb1imRect)
        For j = 1 To pb2Zordernum - 1
            i = pb2Zorder2pb2id(j)
            xpb1 = pb2iminpb1im(i).Left
            ypb1 = pb2iminpb1im(i).Top
            ' The overlay's own size in image pixels; pb2ltwh holds the zoomed display size.
            wpb2 = pb2(i).Image.Width
            hpb2 = pb2(i).Image.Height
            bmppb2 = pb2(i).Image
            With pb1imRect
                ' The overlay's resolution is forced to the target's, so DrawImage with a pixel
                ' source rectangle copies pixels one to one instead of scaling by a DPI ratio.
                bmppb2.SetResolution(.HorizontalResolution, _
                                     .VerticalResolution)
            End With
            If imTrimmingForSaveOrNewImON Then
                ' An overlay is drawn only if its columns xpb1 to xpb1+wpb2-1 meet xRect to
                ' xRect+wRect-1, and its rows meet the region in the same way; otherwise it lies
                ' wholly outside and is skipped.
                If (xpb1 + wpb2 - 1 >= xRect) AndAlso _
                   (xpb1 <= xRect + wRect - 1) AndAlso _
                   (ypb1 + hpb2 - 1 >= yRect) AndAlso _
                   (ypb1 <= yRect + hRect - 1) Then
                    '---この中に入っている時に重なりあった領域と位置関係がある--------
                    '---書き込み開始位置のpb1imRectのx座標
                    If (xpb1 < xRect) Then
                        ' n1cl is the first covered image column, ndxcl the matching column inside
                        ' the overlay and dsxcl the column in the trimmed bitmap; for example,
                        ' xRect 100 and xpb1 80 give n1cl 100, ndxcl 20 and dsxcl 0.
                        n1cl = xRect : ndxcl = xRect - xpb1 : dsxcl = 0
                    Else
                        n1cl = xpb1 : ndxcl = xpb1 - xpb1 : dsxcl = xpb1 - xRect
                    End If

                    '--書き込み終了位置のpb1imRectのx座標
                    '--この時書き込む幅ndx,2座標のpb1imRectとdwkimのコピーする範囲i2,より計算
                    If xpb1 + wpb2 - 1 > xRect + wRect - 1 Then
                        ' Take xRect 100, wRect 200 and an overlay at 80 with width 50: it ends at
                        ' 129, inside 299, so i2cl is 49 and dsx2cl is 29. That gives a source
                        ' width ndx = 49-20+1 = 30, copied from overlay column 20 to bitmap column
                        ' 0.
                        ds1cl = xRect + wRect - 1
                        i2cl = ds1cl - xpb1
                        dsx2cl = wRect - 1
                    Else
                        ds1cl = xpb1 + wpb2 - 1
                        i2cl = wpb2 - 1
                        dsx2cl = ds1cl - xRect
                    End If
                    '--同様にyについて見てみる
                    If (ypb1 < yRect) Then
                        ' Rows follow the same rule as columns, using yRect, hRect and hpb2.
                        n2cl = yRect : ndycl = yRect - ypb1 : dsycl = 0
                    Else
                        n2cl = ypb1 : ndycl = ypb1 - ypb1 : dsycl = ypb1 - yRect
                    End If
                    If ypb1 + hpb2 - 1 > yRect + hRect - 1 Then
                        ds2cl = yRect + hRect - 1
                        j2cl = ds2cl - ypb1
                        dsy2cl = hRect - 1
                    Else
                        ds2cl = ypb1 + hpb2 - 1
                        j2cl = hpb2 - 1
                        dsy2cl = ds2cl - yRect
                    End If
                    '----dwkdmimをpb1imRectにコピーする-------------------
                    nx = ds1cl - n1cl + 1 : ndx = i2cl - ndxcl + 1 : ds1 = dsx2cl - dsxcl + 1
                    ny = ds2cl - n2cl + 1 : ndy = j2cl - ndycl + 1 : ds2 = dsy2cl - dsycl + 1
                    ' rs is the overlay's visible part in its own pixels, and it is placed at
                    ' (dsxcl, dsycl) in the trimmed bitmap.
                    rs = New System.Drawing.Rectangle(ndxcl, ndycl, ndx, ndy)
                    g.DrawImage(pb2(i).Image, dsxcl, dsycl, rs, GraphicsUnit.Pixel)
                End If
            Else
                '-----全体保存でトリミングしない.
                '---描き込みを行う座標計算.本質的には,図1の計算を行っている.
                If (xpb1 < 0) Then
                    ' Without trimming the bitmap covers the whole image, so only negative
                    ' positions and the Wimorg/Himorg edges clip. For example, xpb1 -10 gives n1cl
                    ' 0 and ndxcl 10, dropping the overlay's first ten columns.
                    n1cl = 0 : ndxcl = -xpb1
                Else
                    n1cl = xpb1 : ndxcl = 0
                End If
                If (ypb1 < 0) Then
                    n2cl = 0 : ndycl = -ypb1
                Else
                    n2cl = ypb1 : ndycl = 0
                End If

                '--書き込み終了位置のpb1imRectのx座標
                '--この時書き込む幅ndx,2座標のpb1imRectとdwkimのコピーする範囲i2,より計算
                If xpb1 + wpb2 - 1 > Wimorg - 1 Then
                    ' On a 100-pixel-wide image, an overlay at xpb1 70 with width 50 would end at
                    ' 119, so it is cut at column 99 and i2cl becomes 29, a source width of 30.
                    ds1cl = Wimorg - 1 : i2cl = Wimorg - 1 - xpb1
                Else
                    ds1cl = xpb1 + wpb2 - 1 : i2cl = wpb2 - 1
                End If
                '--同様にyについて見てみる
                If ypb1 + hpb2 - 1 > Himorg - 1 Then
                    ds2cl = Himorg - 1 : j2cl = Himorg - 1 - ypb1
                Else
                    ds2cl = ypb1 + hpb2 - 1 : j2cl = hpb2 - 1
                End If
                '----dwkdmimをpb1imRectにコピーする-------------------
                nx = ds1cl - n1cl + 1 : ndx = i2cl - ndxcl + 1
                ny = ds2cl - n2cl + 1 : ndy = j2cl - ndycl + 1
                rs = New System.Drawing.Rectangle(ndxcl, ndycl, ndx, ndy)
                ' The destination is the image position n1cl, n2cl itself, because the untrimmed
                ' bitmap shares its origin with the image.
                g.DrawImage(pb2(i).Image, n1cl, n2cl, rs, GraphicsUnit.Pixel)
            End If
        Next j
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Makes pathname follow a new full path fn, then rebuilds picname, the size text metext and
    ''' the window title from it. Nothing happens in trimming mode, and only the tbImInFN step can
    ''' run when fn matches pathname after fnDelExtension.
    ''' </summary>
    Public Sub RenamePathname2BeSaved(ByVal fn As String, ByVal ps As Integer)
        'fwkpicがCreateImDmでHeapを確保された画像の場合,
        'pbには必ず画像が表示されている。
        '--------------------------------------------------------------------------
        'FileDialog/mfnの変更にあわせて,視表示中の画像のパス名を変更して,画像の状態、
        '表示されているパスを同期して変更するためのSUB。
        'この処理では,fnはすでにフルパス化されているものとする。
        'パスの変更なしや,'execute'した時、Trimmingにより画像を作成した時は呼び出されな
        'いものとする。
        '----2003-12-28 作成開始--------------------------------------------------------

        If imTrimmingForSaveOrNewImON Then Exit Sub

        If fn <> pathname And pathname <> "" Then
            ' The main form's input box is set to the old pathname, and only while
            ' curImdisp.lastOKpath_in still equals it, before pathname is replaced below.
            If curImdisp.lastOKpath_in = pathname Then
                frmImrMain.tbImInFN.Text = pathname
            End If
        End If

        ' Names that differ only after fnDelExtension keep the current pathname, picstate and
        ' title.
        If fnDelExtension(pathname) = fnDelExtension(fn) Then Exit Sub

        pathname = fn
        picstate = ps
        If cultureCur = "ja-JP" Then
            ' picname numbers the picture from picnum + 1 with at least two digits, so picnum 4
            ' gives the prefix IM05. metext then appends the size, such as (640,480) for a 640 x
            ' 480 image.
            picname = "画像" & Format(picnum + 1, "00") & ":" & fnDelExtension(fnOnly(fn))
        Else
            picname = "IM" & Format(picnum + 1, "00") & ":" & fnDelExtension(fnOnly(fn))
        End If
        metext = picname & " (" & _
                 Format(Wimorg, "0") & "," & _
                 Format(Himorg, "0") & ")"
        Text = metext
    End Sub
    '******************************************************************************
    '利 用 可 能 な ImageCodecInfo を 検 索
    '******************************************************************************
    Private Shared Function GetEncoderInfo(ByVal mineType As String) As System.Drawing.Imaging.ImageCodecInfo
        ' Scans the installed GDI+ encoders for an exact MimeType match and returns the first one
        ' found, or Nothing when none matches.
        Dim i As Integer
        Dim encoders As System.Drawing.Imaging.ImageCodecInfo() = _
                System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()

        For i = 0 To encoders.Length - 1
            If encoders(i).MimeType = mineType Then
                Return encoders(i)
            End If
        Next i
        Return Nothing
    End Function
    '******************************************************************************
    'ここから下は,メニューアイテムの処理部。
    '******************************************************************************
    Private Sub ImDelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Each zoom item passes a factor to zoom_disp. Positive 1, 2, 4 and 8 magnify, and negative
    ''' -2, -4 and -8 shrink to 1/2, 1/4 and 1/8, as the title text in dispZoomNewSet shows.
    ''' </summary>
    Private Sub Zoom1ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom1ToolStripMenuItem.Click
        zoom_disp(1)
    End Sub

    Private Sub Zoom2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom2ToolStripMenuItem.Click
        zoom_disp(2)
    End Sub

    Private Sub Zoom4ToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom4ToolStripMenuItem.Click
        zoom_disp(4)
    End Sub

    Private Sub Zoom8ToolStripMenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom8ToolStripMenuItem.Click
        zoom_disp(8)
    End Sub

    Private Sub ZoomHalfToolStripMenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomHalfToolStripMenuItem.Click
        zoom_disp(-2)
    End Sub

    Private Sub ZoomQuaterToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomQuaterToolStripMenuItem.Click
        zoom_disp(-4)
    End Sub

    Private Sub Zoom1EighthToolStripMenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomEighthToolStripMenuItem.Click
        zoom_disp(-8)
    End Sub
    '----------------------------------------------------------------
    ' PB2 Zooming
    '----------------------------------------------------------------
    Private Sub Zoom1Pb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom1Pb2ToolStripMenuItem.Click
        ' The Pb2 items call the same zoom_disp with the same factors, so they set pb1disp_zoom
        ' exactly as the plain zoom items do.
        zoom_disp(1)
    End Sub

    Private Sub Zoom2pb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom2pb2ToolStripMenuItem.Click
        zoom_disp(2)
    End Sub

    Private Sub Zoom4Pb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom4Pb2ToolStripMenuItem.Click
        zoom_disp(4)
    End Sub

    Private Sub Zoom8Pb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Zoom8Pb2ToolStripMenuItem.Click
        zoom_disp(8)
    End Sub

    Private Sub ZoomHalfPb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomHalfPb2ToolStripMenuItem.Click
        zoom_disp(-2)
    End Sub

    Private Sub ZoomQuaterPb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomQuaterPb2ToolStripMenuItem.Click
        zoom_disp(-4)
    End Sub

    Private Sub ZoomEighthPb2ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ZoomEighthPb2ToolStripMenuItem.Click
        zoom_disp(-8)
    End Sub
    ''' <summary>
    ''' Records the requested factor, updates the Pixel Values frame label, refreshes the shown
    ''' overlays and repaints pb1. The factor takes effect only in pb1_Paint, which compares
    ''' pb1disp_zoom with pb1zm.
    ''' </summary>
    Private Sub zoom_disp(ByVal z As Integer)
        Dim index As Integer
        Dim j As Integer

        pb1disp_zoom = z '----画像pb1の拡大指定がなされたことを記録
        If PixvalnewON Then
            ' The label uses xDisp, yDisp, wDisp and hDisp as computed before pb1_Paint has
            ' recalculated the pan.
            getxywhdispForPixVal()
            If cultureCur = "ja-JP" Then
                PixvalNew(picmemid).lblFrame.Text = _
                "枠左上" & CStr(xDisp) & "," & CStr(yDisp) & _
                "サイズ" & CStr(wDisp) & "," & CStr(hDisp)
            Else
                PixvalNew(picmemid).lblFrame.Text = _
                "UpperLeft:" & CStr(xDisp) & "," & CStr(yDisp) & _
                " Size:" & CStr(wDisp) & "," & CStr(hDisp)
            End If
        End If

        '----pb2の拡大処理---------
        For index = 1 To pb2Zordernum - 1
            j = pb2Zorder2pb2id(index)
            If setpb2ZoomIfShown(j) Then
                pb2(j).Refresh()
            End If
        Next
        ' GetNewpb1LeftTopON makes the next paint recompute pb1Left and pb1Top even when the
        ' factor is unchanged; pb1_Paint clears it once the rebuild is done.
        GetNewpb1LeftTopON = True

        RefreshPBatTimer_picmemid = picmemid
        ' Refresh repaints at once, so pb1_Paint has run by the time zoom_disp returns.
        pb1.Refresh()
    End Sub
    ''' <summary>
    ''' Rebuilds the cached display bitmap only when the zoom, pan or a refresh flag changed, then
    ''' paints it and refreshes the overlays. Magnification caches just the visible window in
    ''' pb1Imformd, so panning forces a rebuild. Reduction caches the whole reduced image in
    ''' pb1Imform, so panning only moves the source rectangle.
    ''' </summary>
    Private Sub pb1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
    Handles pb1.Paint
        Dim i As Integer, j As Integer '----ループ変数
        Dim zoom_new As Integer, zoom_old As Integer '----今回の拡大指定と前回の拡大率
        Dim y_img As Integer, x_img As Integer
        Dim w_img As Integer, h_img As Integer
        Dim c_img As Integer
        Dim sz As Integer
        Dim bc As BGRACOL  '----ダミー変数
        Dim rt As BGRACOL
        Dim ex As Exception
        Dim argbBufMem As ARGBBUF
        Dim img_banjo As Bitmap
        Dim h As Integer  '----ダミー変数
        Dim ex2 As Exception
        Dim br As SolidBrush
        Dim ex3 As Exception

        ' ppbe1Running blocks re-entry while a paint is under way, and every Exit Sub below clears
        ' it again.
        If ppbe1Running Then Exit Sub
        ppbe1Running = True

        '---exec_assy_ctrl()により画像が表示されpbiには画像が入っている状態
        With pb2ltwh(0)
            ' Entry 0 of pb2ltwh mirrors pb1's current position and size.
            .Top = pb1Top
            .Left = pb1Left
            .Width = pb1Width
            .Height = pb1Height
        End With
        pb1PaintCount += 1
        ' A rebuild is needed when the requested zoom differs from pb1zm, one of the
        ' frm..._picmemid values equals picmemid, a refresh flag is raised, or pb1 moved since the
        ' last rebuild. Otherwise only DzoomKeepCounter grows and the cached bitmap is redrawn as
        ' it is.
        If (pb1zm <> pb1disp_zoom) Or _
       frmTranspCol_picmemid = picmemid Or _
       frmRectSetting_picmemid = picmemid Or _
       frmPixelGetSet_picmemid = picmemid Or _
       pb1RotatedON Or _
       pb1DispMemRefreshON Or _
       GetNewpb1LeftTopON Or _
       pb1DrawLeftClickDownON Or _
       (pb1Left <> pb1LeftOrg) Or (pb1Top <> pb1TopOrg) _
       Then
            DzoomKeepCounter = 1
            ' zoom_old keeps the previous factor, so dispZoomNewSet can tell whether the pan must
            ' be recomputed for a new scale.
            zoom_new = pb1disp_zoom : zoom_old = pb1zm
            pb1zm = dispZoomNewSet(zoom_new, zoom_old, xs0, ys0)
            pb1disp_zoom = pb1zm
            If pb1zm <> zoom_new Then
                pb1RotatedON = False
                pb1DispMemRefreshON = False : pb1DrawLeftClickDownON = False
                GetNewpb1LeftTopON = False
                pb1LeftOrg = pb1Left : pb1TopOrg = pb1Top
                ppbe1Running = False : Exit Sub
            End If
            If (zoom_new >= 1) And _
        ((zoom_new <> zoom_old) Or _
         pb1RotatedON Or _
         pb1DispMemRefreshON Or _
         pb1DrawLeftClickDownON Or _
         (pb1Left <> pb1LeftOrg) Or (pb1Top <> pb1TopOrg)) Then
                '----取得したpb1表示領域の大きさを計算------------------------------------
                sz = pb1.Width : c_img = pb1.Height
                ' The magnified window is pb1's size divided by the factor and capped at the image
                ' size. For example, an 800 x 600 pb1 at zoom 2 asks for 400 x 300 source pixels
                ' from column -pb1Left \ 2, so a pb1Left of -300 starts at column 150.
                w_img = sz \ zoom_new
                h_img = c_img \ zoom_new
                ' sz is taken before the cap, so the buffers are never smaller than the capped
                ' w_img x h_img window.
                sz = w_img * h_img - 1
                If w_img > Wimorg Then w_img = Wimorg
                If h_img > Himorg Then h_img = Himorg

                Try
                    argbBufMem.r = New Byte(sz) {}
                    argbBufMem.g = New Byte(sz) {}
                    argbBufMem.b = New Byte(sz) {}
                    argbBufMem.a = New Byte(sz) {}
                Catch ex
                    ' Even on allocation failure the flags are cleared and the pan stored, so an
                    ' unchanged view does not start the same rebuild again on the next paint.
                    argbBufMem.r = Nothing : argbBufMem.g = Nothing
                    argbBufMem.b = Nothing : argbBufMem.a = Nothing
                    pb1RotatedON = False
                    pb1DispMemRefreshON = False : pb1DrawLeftClickDownON = False
                    GetNewpb1LeftTopON = False
                    pb1LeftOrg = pb1Left : pb1TopOrg = pb1Top
                    ppbe1Running = False : Exit Sub
                End Try
                cbuf_roi(cbuf(picmemid), argbBufMem, _
                         Wimorg, Himorg, -pb1Left \ zoom_new, _
                         -pb1Top \ zoom_new, w_img, h_img)
                ''-----ここからdispbuffをwimXhimorgのbmpに書きこむ-------
                img_banjo = New Bitmap(w_img, h_img, Imaging.PixelFormat.Format32bppArgb)
                '----解像度を合わせる
                With PicshowNew(picmemid).pb1.Image
                    img_banjo.SetResolution(.HorizontalResolution, _
                                            .VerticalResolution)
                End With
                ' The previous cached bitmap is disposed before it is replaced, so its GDI+ memory
                ' is released.
                If pb1Imformd IsNot Nothing Then pb1Imformd.Dispose()
                pb1Imformd = img_banjo
                h = imfromargbbuf(pb1Imformd, 0, 0, w_img, h_img, _
                                           argbBufMem, bc)
                argbBufMem.r = Nothing : argbBufMem.g = Nothing
                argbBufMem.b = Nothing : argbBufMem.a = Nothing
            End If

            '-------この中でpb1表示を作る(pb1Inform)は作成されており,
            'pb1Imforgのサイズ>pb1dispサイズである必要がある。
            '呼び出し元のfrmPicShowではpb1Imforg<=pb1dispは保証されている?
            '前提として,pb1Imformはsubccl()で作成されているものとする
            '----まず,Xに対する処理---縮小の場合------------------------------------
            If zoom_new < 0 And _
            ((zoom_new <> zoom_old) Or pb1RotatedON Or _
             pb1DispMemRefreshON Or pb1DrawLeftClickDownON) Then
                '-----x座標の処理が終了-----------------------------------------
                y_img = -zoom_new \ 2 : x_img = y_img
                ' y_img and x_img are both half the reduction factor, which is 2 for zoom -4, and
                ' they go to getReducesSize and disp_reduce together with that factor.
                c_img = getReducesSize(Wimorg, Himorg, -zoom_new, _
                                            y_img, x_img, wReducedPb1, hReducedPb1)
                If wReducedPb1 < 1 Or hReducedPb1 < 1 Then
                    ppbe1Running = False : Exit Sub
                End If
                ' When reducing, pb1Width and pb1Height become the reduced image size, replacing
                ' the full zoomed size set by dispZoomNewSet.
                pb1Width = wReducedPb1 : pb1Height = hReducedPb1
                '----縮小しながらコピーする場合の画像メモリを
                '----pbNewにimrcol.bastの形式で確保する。
                '----pbNew定義---argbBufMem()---Byteの長さでサイズ確保
                sz = pb1Width * pb1Height
                Try
                    argbBufMem.r = New Byte(sz) {}
                    argbBufMem.g = New Byte(sz) {}
                    argbBufMem.b = New Byte(sz) {}
                    argbBufMem.a = New Byte(sz) {}
                Catch ex2
                    argbBufMem.r = Nothing : argbBufMem.g = Nothing
                    argbBufMem.b = Nothing : argbBufMem.a = Nothing
                    ppbe1Running = False : Exit Sub
                End Try
                '----dispbuffの内容をpbNewに縮小セットする------
                c_img = disp_reduce(cbuf(picmemid), argbBufMem, Wimorg, Himorg, _
                                    -zoom_new, y_img, x_img)
                '------------------------------------------
                img_banjo = New Bitmap(pb1Width, pb1Height, Imaging.PixelFormat.Format32bppArgb)
                '---解像度を合わせる
                With PicshowNew(picmemid).pb1.Image
                    img_banjo.SetResolution(.HorizontalResolution, .VerticalResolution)
                End With
                If pb1Imform IsNot Nothing Then pb1Imform.Dispose()
                pb1Imform = img_banjo

                h = imfromargbbuf(pb1Imform, 0, 0, pb1Width, pb1Height, _
                                           argbBufMem, rt)
                argbBufMem.r = Nothing : argbBufMem.g = Nothing
                argbBufMem.b = Nothing : argbBufMem.a = Nothing
            End If
            ' Clearing the flags and storing the pan in pb1LeftOrg/pb1TopOrg marks the cache as
            ' current for the next comparison.
            pb1RotatedON = False
            pb1DispMemRefreshON = False : pb1DrawLeftClickDownON = False
            GetNewpb1LeftTopON = False
            pb1LeftOrg = pb1Left : pb1TopOrg = pb1Top
        Else
            DzoomKeepCounter = DzoomKeepCounter + 1
        End If 'endif  (pb1zm <> pb1disp_zoom.............

        ' A reduced view whose size fell below one pixel has nothing to draw, so the paint ends
        ' here.
        If pb1disp_zoom < 0 And (wReducedPb1 < 1 Or hReducedPb1 < 1) Then
            ppbe1Running = False : Exit Sub
        End If

        Try
            ''----MemGraphicDC()を使う場合
            With Panel1.BackColor
                ' The brush takes Panel1's colour, so transparent parts of pb1 show the panel
                ' colour behind them.
                br = New SolidBrush(Color.FromArgb(.A, .R, .G, .B))
                ' Nearest-neighbour sampling with a half-pixel offset keeps each magnified image
                ' pixel a sharp square block.
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                If pb1zm >= 1 Then
                    If argbTranspPb1.a < 255 Then
                        e.Graphics.FillRectangle(br, 0, 0, pb1.Width, pb1.Height)
                    End If
                    ' When magnified, the whole cached window is stretched over pb1's client area.
                    e.Graphics.DrawImage(pb1Imformd, 0, 0, _
                                         pb1.Width, pb1.Height)
                Else
                    If argbTranspPb1.a < 255 Then
                        e.Graphics.FillRectangle(br, 0, 0, pb1.Width, pb1.Height)
                    End If
                    ' When reduced, the cached image is already at display scale, so the part
                    ' starting at (-pb1Left, -pb1Top) is copied one to one.
                    e.Graphics.DrawImage(pb1Imform, New Rectangle(0, 0, _
                                                                   pb1.Width, pb1.Height), _
                                                  New Rectangle(-pb1Left, -pb1Top, _
                                                                pb1.Width, pb1.Height), _
                                                  GraphicsUnit.Pixel)
                End If

            End With
            br.Dispose()
        Catch ex3
            ' A drawing failure only beeps, so the overlays are still refreshed and the running
            ' flag still reset.
            Beep()
        End Try
        ' Overlays for which setpb2ZoomIfShown returns True are repainted only after pb1 has
        ' drawn.
        For j = 1 To pb2Zordernum - 1
            i = pb2Zorder2pb2id(j)
            If setpb2ZoomIfShown(i) Then
                pb2(i).Refresh()
            End If
        Next j

        ppbe1Running = False
    End Sub
    ''' <summary>
    ''' Sets pb1's full zoomed size, recomputes the pan when the factor changed or
    ''' GetNewpb1LeftTopON is set, and writes the zoom into the title. wzoom and hzoom return the
    ''' zoomed image size through ByRef.
    ''' </summary>
    Private Function dispZoomNewSet(ByVal zoom_new As Integer, _
                                     ByVal zoom_old As Integer, _
                                     ByRef wzoom As Integer, _
                                     ByRef hzoom As Integer) As Integer
        Dim zoomstatus As Integer

        wzoom = wim2zoom(Wimorg)
        hzoom = him2zoom(Himorg)

        ' SizeMode Normal stops the PictureBox from scaling its Image itself, since pb1_Paint does
        ' all the scaling.
        pb1.SizeMode = PictureBoxSizeMode.Normal
        pb1Width = wzoom : pb1Height = hzoom
        pb1disp_zoom = zoom_new : zoomstatus = zoom_new

        '---Zoom,Left,Topを更新する。zoom_newとzoom_oldとで比較してnewに変化があった
        '場合には次の処理で画像をロードする。変化が無い場合には画像ロードをしない。
        If (zoom_old <> zoom_new) Or GetNewpb1LeftTopON Then
            ' getzoomLT gets both factors, the point held in
            ' xpb1RightMdowninPanel1/ypb1RightMdowninPanel1, the panel size and the image size,
            ' and writes the new pb1Left and pb1Top.
            Call getzoomLT(zoom_old, zoom_new, xpb1RightMdowninPanel1, _
                         ypb1RightMdowninPanel1, Panel1.Width, Panel1.Height, _
                         Wimorg, Himorg, pb1Left, pb1Top)
            ' Snapped to whole image pixels, as pb1_MouseUp does, so the readout names the pixel drawn.
            pb1Left = -xim2zoom(ximfromzoom(-pb1Left))
            pb1Top = -yim2zoom(yimfromzoom(-pb1Top))
        End If
        'pb1zm変更によるpb2の初期化は必要なし。

        WHformaxSet(wzoom, hzoom)
        ' The Pixel Values frame is worked out again once the new pan and size are set.
        If PixvalnewON Then getxywhdispForPixVal()

        '--MDI親画面のタイトル表示---------------------------------------
        If pb1disp_zoom = 1 Then
            ' Factor 1 shows metext alone, 3 puts x3 Zoom before it, and -4 puts 1/4 Zoom before
            ' it in the English title.
            Me.Text = metext
        ElseIf pb1disp_zoom > 1 Then
            If cultureCur = "ja-JP" Then
                Me.Text = " " & Format(pb1disp_zoom, "0") & "倍拡大" & metext
            Else
                Me.Text = " x" & Format(pb1disp_zoom, "0") & " Zoom " & metext
            End If
        Else
            If cultureCur = "ja-JP" Then
                Me.Text = " 1/" & Format(-pb1disp_zoom, "0") & "縮小" & metext
            Else
                Me.Text = " 1/" & Format(-pb1disp_zoom, "0") & " Zoom " & metext
            End If
        End If

        ' The value returned is the zoom_new that was passed in, which pb1_Paint stores as pb1zm.
        dispZoomNewSet = zoomstatus
    End Function
End Class
