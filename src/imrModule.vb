Option Strict Off
Option Explicit On
Imports System.IO

''' <summary>
''' The program-wide state shared by the forms: names, culture, the image-window slots, the
''' licence term, the tool-dialog bindings and the rectangle and point marks the timer draws.
''' </summary>
Public Module imrModule
    Public Const PICSHOWMAX As Integer = 20

    Public Enum PicSt
        ERR = -2
        AFile = -1
        ImFile = 0
        procimage = 1
        loadedimage = 4
        outputimage = 3
    End Enum

    Public Enum LOADEDPicShowNew
        hadCloseBecauseOfMemoryError = -3
    End Enum

    Public Enum TRACOL
        MovePicBox
        TargetCol
        Col2col
        FillatClick
        FillOriginalCol
        Rect2UL
        Rect2LR
        ResetPixel
        SetPixelwTargetCol
    End Enum

    Public Enum RECT2SET
        Rect
        Fill
        Line
    End Enum

    Public Enum PLA_DOT
        Invalid
        Point
        Rect1UL
        Rect1LR
        AnotherPoint
    End Enum

    Public Structure PIXCOL
        Dim x As Integer
        Dim y As Integer
        Dim a As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
    End Structure

    Public Structure imrRECTSTR
        Dim x As Integer
        Dim y As Integer
        Dim w As Integer
        Dim h As Integer
    End Structure

    Public Structure CURIMDISPSTR
        Dim picmemid_in As Integer
        Dim picnum_in As Integer
        Dim picmemid_act As Integer
        Dim lastOKpath_in As String
    End Structure

    Public Structure CHKPREDISPSTR
        Dim fn As String
        Dim picmemid As Integer
        Dim w As Integer
        Dim h As Integer
        Dim reduceON As Boolean
    End Structure

    Public APPNAME As String = "imagingrium"
    Public APPVER As String
    Public PROCNAME As String
    Public cultureCur As String = "en-US"
    Public DebugImagingriumExe As Integer
    Public NoSaveFileDialog As Integer
    Public isWinsNT As Integer
    Public wScreen, hScreen As Integer
    Public DirProgram As String
    Public DirExecuted As String
    Public lic_owner As String
    Public lic_term_date As Double
    Public cur_date As Double
    Public necessaryToConfirmExitingThisSoftware As Boolean = True
    Public NewImageNum As Integer = 1

    Public curImdisp As CURIMDISPSTR
    Public chkpredisp1 As CHKPREDISPSTR

    Public PicshowNew(PICSHOWMAX) As frmPicShow
    Public PicshowNewLoaded(PICSHOWMAX) As Integer
    Public Picmemid2Picnum(PICSHOWMAX) As Integer
    Public PixvalNew(PICSHOWMAX) As frmPixVal
    Public Picnumnext As Integer

    Public frmPixelGetSet_picmemid As Integer = -1
    Public frmTranspCol_picmemid As Integer = -1
    Public frmRectSetting_picmemid As Integer = -1
    Public frmAffine_picmemid As Integer = -1
    Public RefreshPBatTimer_picmemid As Integer = -1

    Public imrFileNameDialogOpen As Boolean
    Public autoimdragdrop, autoimindisp, autoimoutdisp, autoimsave As Boolean
    Public ImQualityBeSet As Boolean
    Public Jpeg_quality As Integer = 98
    Public Gif_quality As Integer
    Public ImInWDpi, ImInHDpi As Single
    Public fniminpub, fnimoutpub As String
    Public picshowresizePub_exit As Boolean
    Public LastWindowState As FormWindowState

    Public xRect1, yRect1, wRect1, hRect1 As Integer
    Public xRect1First, yRect1First, xRect1Second, yRect1Second As Integer
    Public xRect1Third, yRect1Third, xRect1Fourth, yRect1Fourth As Integer
    Public xRect2, yRect2, wRect2, hRect2 As Integer
    Public xRect2SSI, yRect2SSI, wRect2SSI, hRect2SSI As Integer
    Public xRect2first, yRect2first, xRect2Second, yRect2Second As Integer
    Public drawPLA_DOT As PLA_DOT

    ''' <summary>
    ''' Shows frmMsgDialog modally and returns its answer as a MsgBoxResult: OK, Cancel, Yes, No,
    ''' or Ignore when an OK-only box is closed from the title bar.
    ''' </summary>
    Public Function myMsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
        Dim dlg As New frmMsgDialog
        dlg.MBStyle = buttons
        dlg.Label1.Text = prompt
        dlg.Text = title
        Return CType(dlg.ShowDialog(), MsgBoxResult)
    End Function

    ''' <summary>
    ''' Shows the text for a negative code: the engine's pending message when it has one, else the
    ''' program's own text for the codes it uses.
    ''' </summary>
    Public Sub ImrErrMsg(ByVal code As Integer)
        Dim msg As String = ""
        Try
            msg = imrdllmsgread()
        Catch ex As Exception
        End Try
        If msg = "" Then
            Select Case code
                Case -1
                    msg = IIf(cultureCur = "ja-JP", "画像サイズまたは引数が正しくありません。", "The image size or an argument is wrong.")
                Case -3
                    msg = IIf(cultureCur = "ja-JP", "画像の状態が正しくありません。", "The image state is wrong.")
                Case -4
                    msg = IIf(cultureCur = "ja-JP", "処理の種類が正しくありません。", "The processing type is unknown.")
                Case -36
                    msg = IIf(cultureCur = "ja-JP", "入力ファイルが存在しません。", "The input file doesn't exist.")
                Case -37
                    msg = IIf(cultureCur = "ja-JP", "ファイルをコピーできませんでした。", "The file could not be copied.")
                Case -65
                    msg = IIf(cultureCur = "ja-JP", "メモリが不足しています。", "Memory could not be allocated.")
                Case -66
                    msg = IIf(cultureCur = "ja-JP", "これ以上画像を表示できません。", "No more image windows can be opened.")
                Case Else
                    msg = IIf(cultureCur = "ja-JP", "エラーが発生しました。", "An error occurred.")
            End Select
        End If
        myMsgBox(msg & " (" & code & ")", MsgBoxStyle.OkOnly, APPNAME)
    End Sub

    ''' <summary>
    ''' The term check for licensed jobs, on OLE Automation days. 39397 (2007-11-11) stands for no
    ''' limitation, and the last day still counts. Returns the days left, or -1 after telling the
    ''' user that the term has ended.
    ''' </summary>
    Public Function imrLicenseComment(ByVal termdate As Double, ByVal today As Double) As Integer
        If Math.Abs(termdate - 39397) < 0.0000000001 Then Return 0
        If termdate - today >= 0 Then Return CInt(Int(termdate - today))
        If cultureCur = "ja-JP" Then
            myMsgBox("ライセンス期間が終了しています。" & vbCrLf & "ライセンス期日： " & Date.FromOADate(termdate).ToString("yyyy/MM/dd"), MsgBoxStyle.OkOnly, APPNAME)
        Else
            myMsgBox("The license term has ended." & vbCrLf & "License Termination: " & Date.FromOADate(termdate).ToString("MMMM d, yyyy"), MsgBoxStyle.OkOnly, APPNAME)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' The slot of an open image window whose picname or pathname is fn, else the
    ''' isPicmemidFnDir code of the file or folder that fn names.
    ''' </summary>
    Public Function fn2picmemid(ByVal fn As String) As Integer
        Dim i As Integer
        If fn Is Nothing OrElse fn = "" Then Return isPicmemidFnDir.FnImNo
        For i = 0 To PICSHOWMAX
            If PicshowNewLoaded(i) > 0 AndAlso PicshowNew(i) IsNot Nothing Then
                If PicshowNew(i).picname = fn Or PicshowNew(i).pathname = fn Then Return i
            End If
        Next
        Try
            If File.Exists(fn) Then
                Select Case UCase(fnExtension(fn))
                    Case "BMP", "GIF", "ICO", "JPG", "JPEG", "PNG", "TIF", "TIFF"
                        Return isPicmemidFnDir.FnImYes
                End Select
                Return isPicmemidFnDir.FnImNo
            End If
            If InStr(fnOnly(fn), "imrScreenCapture") = 1 Then Return isPicmemidFnDir.PrtSc
            If Directory.Exists(System.IO.Path.GetDirectoryName(fn.Replace("\", "/"))) Then Return isPicmemidFnDir.DirYes
        Catch ex As Exception
        End Try
        Return isPicmemidFnDir.DirNo
    End Function

    ''' <summary>
    ''' Reads the width and height of an image file from its header, or of an open image window,
    ''' and returns the text for the file information box. w and h are 0 when it is no image.
    ''' </summary>
    Public Function fnim2wh(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As String
        Dim ret As Integer = -1
        Dim bits As Integer
        Dim id As Integer = fn2picmemid(fn)
        w = 0 : h = 0
        If id >= 0 Then
            w = PicshowNew(id).Wimorg : h = PicshowNew(id).Himorg : ret = 0
        ElseIf id = isPicmemidFnDir.FnImYes Then
            Try
                Select Case UCase(fnExtension(fn))
                    Case "JPG", "JPEG"
                        ret = jpgcheck(fn, w, h)
                    Case "BMP"
                        ret = bmp24and32check(fn, w, h, bits)
                    Case "GIF"
                        ret = gifcheck(fn, w, h)
                    Case "ICO"
                        ret = icocheck(fn, w, h)
                    Case "TIF", "TIFF"
                        ret = tifcheck(fn, w, h)
                    Case "PNG"
                        ret = pngcheck(fn, w, h)
                End Select
            Catch ex As Exception
                ret = -1
            End Try
        End If
        If ret < 0 Or w <= 0 Or h <= 0 Then
            w = 0 : h = 0
            Return IIf(cultureCur = "ja-JP", "画像の大きさを読めません。", "The image size can't be read.")
        End If
        Return IIf(cultureCur = "ja-JP", "大きさ: ", "Size: ") & w & " x " & h
    End Function

    ''' <summary>
    ''' The output size under the main window's size limit. True only when the limit changes the
    ''' size: Reduce and Subsampling fit inside the limit keeping the aspect, Center crops.
    ''' </summary>
    Public Function getwhout(ByVal w As Integer, ByVal h As Integer, ByRef wout As Integer, ByRef hout As Integer) As Boolean
        Dim wl As Integer = CInt(Val(frmImrMain.tbWOutLimit.Text))
        Dim hl As Integer = CInt(Val(frmImrMain.tbHOutLimit.Text))
        wout = w : hout = h
        If Not frmImrMain.cbImSizeLimit.Checked Or w <= 0 Or h <= 0 Or wl <= 0 Or hl <= 0 Then Return False
        If w <= wl And h <= hl Then Return False
        If frmImrMain.imSizeLimitType = frmImrMain.ISLTYPE.CENTER Then
            wout = Math.Min(w, wl) : hout = Math.Min(h, hl)
        ElseIf CLng(w) * hl > CLng(h) * wl Then
            wout = wl : hout = Math.Max(1, CInt(CLng(h) * wl \ w))
        Else
            hout = hl : wout = Math.Max(1, CInt(CLng(w) * hl \ h))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reserves a free slot for picture number picnum, or gives the slot already reserved for it.
    ''' -1 when all slots are in use.
    ''' </summary>
    Public Function picnum2picmemid_get(ByVal picnum As Integer) As Integer
        Dim i As Integer = picnum2picmemid_check(picnum)
        If i >= 0 Then Return i
        For i = 0 To PICSHOWMAX
            If Picmemid2Picnum(i) = -1 And PicshowNewLoaded(i) <= 0 Then
                Picmemid2Picnum(i) = picnum
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>The slot that holds picture number picnum, or -1.</summary>
    Public Function picnum2picmemid_check(ByVal picnum As Integer) As Integer
        Dim i As Integer
        If picnum < 0 Then Return -1
        For i = 0 To PICSHOWMAX
            If Picmemid2Picnum(i) = picnum Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Creates the image window for the next picture number in its reserved slot and loads it:
    ''' state 5 loads fn and shows it, 4 loads it for processing, 3 makes a blank w x h output.
    ''' Returns the slot, -66 without a free slot or -65 when loading failed.
    ''' </summary>
    Public Function picshowNewandRGB(ByVal fn As String, ByVal w As Integer, ByVal h As Integer, ByVal state As Integer) As Integer
        Dim id As Integer = picnum2picmemid_get(Picnumnext)
        If id < 0 Then Return -66
        Dim p As New frmPicShow
        PicshowNew(id) = p
        p.picmemid = id : p.picnum = Picnumnext
        p.Wimorg = w : p.Himorg = h : p.WHimorg = w * h
        p.picstate = state
        p.pathname = fn
        p.picname = IIf(cultureCur = "ja-JP", "画像", "IM") & Format(Picnumnext + 1, "00") & ":" & fnDelExtension(fnOnly(fn))
        p.metext = p.picname & " (" & w & "," & h & ")"
        p.Text = p.metext
        If state = PicSt.outputimage Then p.pb1.Image = New Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
        p.PicShowInit()
        If PicshowNewLoaded(id) < 0 Then
            p.Dispose()
            PicshowNew(id) = Nothing
            Picmemid2Picnum(id) = -1
            Return -65
        End If
        Picnumnext += 1
        If state = 5 Then p.Show()
        Return id
    End Function

    ''' <summary>The file path of the open image window named name, or "".</summary>
    Public Function picname2fullpath(ByVal name As String) As String
        Dim i As Integer = fn2picmemid(name)
        If i >= 0 Then Return PicshowNew(i).pathname
        Return ""
    End Function

    Public Function numofshownpic() As Integer
        Dim i, n As Integer
        For i = 0 To PICSHOWMAX
            If PicshowNewLoaded(i) > 0 Then n += 1
        Next
        Return n
    End Function

    Public Sub sortdatafileitems(ByRef a() As String, ByVal n As Integer)
        Array.Sort(a, 0, n, StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Reads an image file into the planes of cw with its resolution: 32-bit BMP through the
    ''' engine, any other format through a Bitmap. Returns 0, or a negative code.
    ''' </summary>
    Public Function readimagefile(ByVal fn As String, ByRef w As Integer, ByRef h As Integer, ByRef cw As ARGBBUF, ByRef wdpi As Single, ByRef hdpi As Single) As Integer
        Dim bits, xdpi, ydpi As Integer
        Dim transp As BGRACOL
        Try
            If UCase(fnExtension(fn)) = "BMP" AndAlso bmp24and32check(fn, w, h, bits) >= 0 AndAlso bits = 32 Then
                readimagefile = bmp32read(fn, w, h, xdpi, ydpi, cw)
                wdpi = xdpi : hdpi = ydpi
                Exit Function
            End If
            Using src As New Bitmap(fn.Replace("\", "/")), im As New Bitmap(src.Width, src.Height, Imaging.PixelFormat.Format32bppArgb)
                w = src.Width : h = src.Height
                wdpi = src.HorizontalResolution : hdpi = src.VerticalResolution
                ' libgdiplus reads 0 dpi from a file without a resolution; it is 96, as in the image window.
                If wdpi <= 0 Or hdpi <= 0 Then wdpi = 96 : hdpi = 96
                Using g As Graphics = Graphics.FromImage(im)
                    g.DrawImage(src, 0, 0, w, h)
                End Using
                Return im2argbbuf(im, 0, 0, w, h, cw, transp)
            End Using
        Catch ex As Exception
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Makes window picmemid rebuild its view on the next paint and repaints it, and the overlay
    ''' pb2id when it is one.
    ''' </summary>
    Public Sub refreshPb(ByVal picmemid As Integer, ByVal pb2id As Integer)
        If picmemid < 0 OrElse PicshowNew(picmemid) Is Nothing Then Exit Sub
        With PicshowNew(picmemid)
            .pb1DrawLeftClickDownON = True
            .pb1.Refresh()
            If pb2id > 0 AndAlso .pb2(pb2id) IsNot Nothing Then .pb2(pb2id).Refresh()
        End With
    End Sub

    ''' <summary>Integer division rounding toward minus infinity: fintdiv(-7, 2) = -4.</summary>
    Public Function fintdiv(ByVal a As Integer, ByVal b As Integer) As Integer
        Return CInt(Math.Floor(a / b))
    End Function

    ''' <summary>
    ''' Whether r1 and r2 overlap. i1 is the overlap relative to r1's corner and i2 the same area
    ''' relative to r2's corner.
    ''' </summary>
    Public Function getrectOverlap(ByVal r1 As imrRECTSTR, ByVal r2 As imrRECTSTR, ByRef i1 As imrRECTSTR, ByRef i2 As imrRECTSTR) As Boolean
        Dim x0 As Integer = Math.Max(r1.x, r2.x), y0 As Integer = Math.Max(r1.y, r2.y)
        Dim x1 As Integer = Math.Min(r1.x + r1.w, r2.x + r2.w), y1 As Integer = Math.Min(r1.y + r1.h, r2.y + r2.h)
        If x1 <= x0 Or y1 <= y0 Then Return False
        i1.x = x0 - r1.x : i1.y = y0 - r1.y : i1.w = x1 - x0 : i1.h = y1 - y0
        i2.x = x0 - r2.x : i2.y = y0 - r2.y : i2.w = i1.w : i2.h = i1.h
        Return True
    End Function

End Module

''' <summary>The VB6 App object: Path is the program's folder.</summary>
Public Module App
    Public Function Path() As String
        Return System.IO.Path.GetDirectoryName(GetType(App).Assembly.Location)
    End Function
End Module
