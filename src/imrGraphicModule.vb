' Graphics helpers for the picture views. They check the screen colour depth at startup and later,
' and move pixel regions between System.Drawing bitmaps and per-channel byte buffers (ARGBBUF)
' through locked 32-bit ARGB data. They also rebuild a PictureBox image from such buffers through
' a GDI DIB, draw filled rectangles and lines in colour or alpha, derive percentile levels from
' histograms, and compute panel offsets for zoom and rotation. Drawing on the main view (pb2id 0)
' also updates the full-size buffer cbuf(picmemid), and each drawing routine lowers the picture's
' stored transparency colour to the least alpha drawn. firstDispRes must run before
' currentDispResolution, which compares against the depth it stores.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Module imrGraphicModule

    ''' <summary>
    ''' Fields are in blue, green, red, alpha order, the byte order of one 32-bit ARGB pixel in
    ''' memory; the type serves both as a drawing colour and as a picture's transparency colour.
    ''' </summary>
    Public Structure BGRACOL
        Dim b As Byte
        Dim g As Byte
        Dim r As Byte
        Dim a As Byte
    End Structure
    Public Structure WHRGBBUF
        Dim w As Integer
        Dim h As Integer
        Dim r() As Byte
        Dim g() As Byte
        Dim b() As Byte
        Dim a() As Byte
    End Structure
    ''' <summary>
    ''' One byte array per channel; the drawing routines index every plane as y * image width + x,
    ''' so a w by h image needs w * h entries per plane.
    ''' </summary>
    Public Structure ARGBBUF
        Dim r() As Byte
        Dim g() As Byte
        Dim b() As Byte
        Dim a() As Byte
    End Structure

    ''' <summary>
    ''' Nine Integers and two Shorts give the 40-byte BITMAPINFOHEADER layout, which is why
    ''' argbbuf2picobj sets bmSize to 40; no colour table is needed for 32-bit BI_RGB data.
    ''' </summary>
    Private Structure BITMAPINFO
        Dim bmSize As Integer
        Dim bmWidth As Integer
        Dim bmHeight As Integer
        Dim bmPlanes As Short
        Dim bmBitCount As Short
        Dim bmCompression As Integer
        Dim bmSizeImage As Integer
        Dim bmXPixPerMeter As Integer
        Dim bmYPixPerMeter As Integer
        Dim bmClrUsed As Integer
        Dim bmClrImportant As Integer
    End Structure
    Private Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Public picmemidCopy As Integer
    Public picpb2idCopy As Integer
    Private Const PICMEMIDMAX As Integer = PICSHOWMAX
    ''' <summary>
    ''' One full-image buffer per picture slot, indexed by picmemid from 0 to PICMEMIDMAX inclusive,
    ''' kept in step with the image by the rectangle and line routines when they draw on the main
    ''' view.
    ''' </summary>
    Public cbuf(PICMEMIDMAX) As ARGBBUF

    Public cwa As ARGBBUF
    Public ClipboardNum As Integer
    Public hDCdesktop As Integer

    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' Passing the first element of an Integer array to the ByRef lpBits hands GDI the address of
    ''' the whole pixel block; wUsage 0 is DIB_RGB_COLORS.
    ''' </summary>
    Private Declare Function GetDIBits Lib "gdi32" (ByVal aHDC As Integer, ByVal hBitmap As Integer, ByVal nStartScan As Integer, ByVal nNumScans As Integer, ByRef lpBits As Integer, ByRef lpBI As BITMAPINFO, ByVal wUsage As Integer) As Integer
    Private Declare Function SetDIBits Lib "gdi32" (ByVal aHDC As Integer, ByVal hBitmap As Integer, ByVal nStartScan As Integer, ByVal nNumScans As Integer, ByRef lpBits As Integer, ByRef lpBI As BITMAPINFO, ByVal wUsage As Integer) As Integer

    Private Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hdc As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Private Declare Function SelectObject Lib "gdi32" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
    Private Declare Function GetCursorPos Lib "user32" (ByVal lpPoint As POINTAPI) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer

    ''' <summary>
    ''' Depth recorded by firstDispRes and used by currentDispResolution as its baseline.
    ''' </summary>
    Public numbitsdispresfirst As Integer


    ''' <summary>
    ''' Returns False only when the primary screen has under 24 bits per pixel and the user answers
    ''' anything but Yes to the warning, whose language follows cultureCur; at 24 bits or more it
    ''' returns True without asking.
    ''' </summary>
    Function firstDispRes() As Boolean
        numbitsdispresfirst = Screen.PrimaryScreen.BitsPerPixel
        Dim i As Integer
        If numbitsdispresfirst < 24 Then
            If cultureCur = "ja-JP" Then
                i = myMsgBox("表示色が荒くなるため、画面プロパティの色はアプリケーション起動前に" & vbCrLf & "24ビット以上を設定してください。   継続しますか。", MsgBoxStyle.YesNo, APPNAME)
            Else
                i = myMsgBox("The current display setting is not enough to show full color images." & vbCrLf & "The color depth setting of the display properties should be more or equal to 24 bits" & vbCrLf & "before starting this software." & vbCrLf & "Will you continue to start up?", MsgBoxStyle.YesNo, APPNAME)
            End If
            If i <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        If DebugImagingriumExe > 0 Then
            myMsgBox("numbitsdispresfirst=" & CStr(numbitsdispresfirst), MsgBoxStyle.OkOnly, APPNAME)
        End If
        Return True
    End Function

    Sub currentDispResolution()
        ' bh is Static, so it survives between calls; after the "depth raised after startup"
        ' message it becomes 1 and every later call returns at once. The "depth lowered" branch
        ' leaves bh alone, so that warning repeats on each call while the depth stays below 24.
        Static bh As Integer
        If bh = 1 Then Exit Sub
        Dim n As Integer
        n = Screen.PrimaryScreen.BitsPerPixel

        ' Only a crossing of the 24-bit line produces a message; starting at 32 and now at 24
        ' shows nothing.
        If numbitsdispresfirst >= 24 And n < 24 Then
            If cultureCur = "ja-JP" Then
                myMsgBox("アプリケーションの起動後に、画面プロパティの" & vbCrLf & "色ビット数が小さくなりました。", MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox("The color depth of the display properties" & vbCrLf & "was made less than the previous state.", MsgBoxStyle.OkOnly, APPNAME)

            End If
        ElseIf numbitsdispresfirst < 24 And n >= 24 Then
            If cultureCur = "ja-JP" Then
                myMsgBox("画面プロパティの色の変更は、アプリケーションの起動前に" & vbCrLf & "行わないと有効にならない場合があります。", MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox("The color depth of the display properties " & vbCrLf & "should be changed before the start up.", MsgBoxStyle.OkOnly, APPNAME)

            End If
            bh = 1
        End If

    End Sub


    ''' <summary>
    ''' The low byte is red: &amp;HFF8040 gives r = 64, g = 128, b = 255. b takes everything above
    ''' the second byte, so it exceeds 255 if bits above 23 are set.
    ''' </summary>
    Sub PointVal2RGB(ByVal bgr As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer)
        r = bgr Mod 256 : bgr = bgr \ 256
        g = bgr Mod 256 : b = bgr \ 256
    End Sub

    ''' <summary>
    ''' Copies the wroi by hroi region at (x, y) of im into cbuffer and returns 0. It returns -1
    ''' after a message when plane r, g or b is missing, a size is below 1, a corner is negative or
    ''' the region runs past the image. On a 30-wide image, x = 10 with wroi = 20 passes and wroi =
    ''' 21 fails. im must hold a Bitmap, or CType throws.
    ''' </summary>
    Function im2argbbuf(ByRef im As Image, ByVal x As Integer, ByVal y As Integer, ByVal wroi As Integer, ByVal hroi As Integer, ByRef cbuffer As ARGBBUF, ByRef alpha As BGRACOL) As Integer

        If cbuffer.r Is Nothing Or cbuffer.g Is Nothing Or cbuffer.b Is Nothing Or
                        x < 0 Or y < 0 Or wroi < 1 Or hroi < 1 Or im Is Nothing Then
            myMsgBox("im2argbbuf() argument error", MsgBoxStyle.OkOnly, APPNAME)
            Return -1
        End If

        Dim wim As Integer = im.Width
        Dim him As Integer = im.Height
        If x + wroi > wim Or y + hroi > him Then
            myMsgBox("im2argbbuf() argument error", MsgBoxStyle.OkOnly, APPNAME)
            Return -1
        End If

        Dim bmp As Bitmap = CType(im, Bitmap)

        ' The whole image is locked and presented as 32-bit ARGB whatever its stored format, so
        ' the DLL routine receives base pointer, stride and full width and applies the region
        ' offset itself.
        Dim bmpdata As BitmapData = bmp.LockBits( _
                            New Rectangle(0, 0, wim, him), _
                            ImageLockMode.ReadOnly, _
                            PixelFormat.Format32bppArgb)
        Dim p As IntPtr = bmpdata.Scan0
        imrDLLcallModule.bmpdata2cbuf(p, bmpdata.Stride, wim, x, y, wroi, hroi, cbuffer, alpha)
        bmp.UnlockBits(bmpdata)
        Return 0
    End Function

    ''' <summary>
    ''' Inverse of im2argbbuf with the same checks and return codes: writes cbuffer into the region
    ''' at (x, y) through a ReadWrite lock, so the changes reach the bitmap at UnlockBits.
    ''' </summary>
    Function imfromargbbuf(ByRef im As Image, ByVal x As Integer, ByVal y As Integer, ByVal wroi As Integer, ByVal hroi As Integer, ByRef cbuffer As ARGBBUF, ByRef argbtransp As BGRACOL) As Integer

        If cbuffer.r Is Nothing Or cbuffer.g Is Nothing Or cbuffer.b Is Nothing Or
                        x < 0 Or y < 0 Or wroi < 1 Or hroi < 1 Or im Is Nothing Then
            myMsgBox("imfromargbbuf() argument error", MsgBoxStyle.OkOnly, APPNAME)
            Return -1
        End If
        Dim wim As Integer = im.Width
        Dim him As Integer = im.Height
        If x + wroi > wim Or y + hroi > him Then
            myMsgBox("imfromargbbuf() argument error", MsgBoxStyle.OkOnly, APPNAME)
            Return -1
        End If

        Dim bmp As Bitmap = CType(im, Bitmap)

        Dim bmpdata As BitmapData = bmp.LockBits( _
                            New Rectangle(0, 0, wim, him), _
                            ImageLockMode.ReadWrite, _
                            PixelFormat.Format32bppArgb)
        Dim p As IntPtr = bmpdata.Scan0
        imrDLLcallModule.bmpdatafromcbuf(p, bmpdata.Stride, wim, x, y, wroi, hroi, cbuffer, argbtransp)
        bmp.UnlockBits(bmpdata)
        Return 0
    End Function


    ''' <summary>
    ''' Returns 0 on success, -65 when the DIB array cannot be allocated, and -68 when a GDI or GDI+
    ''' step throws or SetDIBits copies fewer than h rows. If a plane is missing, Exit Function
    ''' leaves the result at 0 and nothing is drawn.
    ''' </summary>
    Function argbbuf2picobj(ByRef cbuffer As ARGBBUF, ByRef cTransp As BGRACOL, ByVal w As Integer, ByVal h As Integer, ByRef pbout As PictureBox) As Integer

        If cbuffer.r Is Nothing Or cbuffer.g Is Nothing Or cbuffer.b Is Nothing Then Exit Function
        Dim cdib() As Integer
        Try
            cdib = Nothing
            ' One 32-bit Integer per pixel; w * h must be positive and fit in an Integer for the
            ' ReDim to succeed.
            ReDim cdib(w * h - 1)
        Catch ex As Exception
            cdib = Nothing
            myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
            Return -65
        End Try
        imrDLLcallModule.argb2dib4byte(cbuffer, cTransp, w, h, cdib)

        Dim bmpinfo As BITMAPINFO
        bmpinfo.bmSize = 40
        bmpinfo.bmWidth = w
        ' A positive height makes GDI read the rows bottom-up, so the first w entries of cdib form
        ' the bottom scan line.
        bmpinfo.bmHeight = h
        bmpinfo.bmPlanes = 1
        bmpinfo.bmBitCount = 32
        bmpinfo.bmCompression = 0 ' 0=BI_RGB(圧縮なし)

        pbout.BorderStyle = BorderStyle.None
        Dim bmp0 As Bitmap
        Dim myimg0 As Image
        Dim myGr0 As Graphics
        Dim myhBmp0 As Integer
        Dim myhDCTemp0 As Integer
        Dim rec As Integer
        Try
            bmp0 = New Bitmap(w, h, PixelFormat.Format32bppArgb)
            myGr0 = Graphics.FromImage(bmp0)
            ' GetHbitmap creates a GDI copy owned by this code; it is freed with DeleteObject once
            ' FromHbitmap has made its own image from it.
            myhBmp0 = CInt(bmp0.GetHbitmap())
            myhDCTemp0 = CInt(myGr0.GetHdc())
            ' SetDIBits returns the number of scan lines copied; rec is compared with h after the
            ' Try.
            rec = SetDIBits(myhDCTemp0, myhBmp0, 0, h, cdib(0), bmpinfo, 0)
            myimg0 = Image.FromHbitmap(New System.IntPtr(myhBmp0))
            myGr0.ReleaseHdc(New System.IntPtr(myhDCTemp0))
            myGr0.Dispose()
            DeleteObject(myhBmp0)
            ' A new Graphics is needed because the first was disposed after its HDC was released;
            ' drawing myimg0 onto bmp0 puts the DIB pixels into the bitmap the PictureBox will
            ' hold.
            myGr0 = Graphics.FromImage(bmp0)
            myGr0.DrawImage(myimg0, 0, 0)
            If pbout.Image IsNot Nothing Then pbout.Image.Dispose()
            pbout.Image = CType(bmp0, Image)
            myimg0.Dispose() : myimg0 = Nothing
            myGr0.Dispose()

        Catch ex As Exception
            cdib = Nothing
            myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
            Return -68
        End Try

        cdib = Nothing
        If rec = h Then
            pbout.Refresh()
            Return 0
        Else
            Return -68
        End If

    End Function
    ''' <summary>
    ''' Finds the bitmap selected into hdc without changing the DC. SelectObject returns the object
    ''' it displaces, so selecting a throwaway 1x1 bitmap yields the current one. Selecting that
    ''' back returns the throwaway, which is then deleted.
    ''' </summary>
    Private Function GethBmp(ByVal hdc As Integer) As Integer
        Dim hbuf As Integer

        Dim buft As Integer
        buft = CreateCompatibleBitmap(hdc, 1, 1)
        hbuf = SelectObject(hdc, buft)
        buft = SelectObject(hdc, hbuf)
        DeleteObject(buft)
        GethBmp = hbuf
    End Function


    ''' <summary>
    ''' The target is percentup percent of WHimorg, rounded: 0.5 percent of 1,000,000 gives (500000
    ''' + 50) \ 100 = 5000. Counts accumulate per channel from level 255 down, and the first level
    ''' where any one channel reaches the target is taken. The result is thus the highest such level
    ''' among red, green and blue.
    ''' </summary>
    Sub ptileUpCalc(ByRef percentup As Double, ByRef WHimorg As Integer, ByRef hr() As Integer, ByRef hg() As Integer, ByRef hb() As Integer, ByRef ptilethup As Integer)
        Dim i As Integer
        Dim ihr As Integer
        Dim ihg As Integer
        Dim ihb As Integer
        Dim WHpup As Integer

        WHpup = CInt((percentup * WHimorg + 50) \ 100)
        ihr = 0 : ihg = 0 : ihb = 0
        ' A target of 0 succeeds at once and gives 255; if no channel reaches the target,
        ' ptilethup keeps its incoming value.
        For i = 255 To 0 Step -1
            ihr = ihr + hr(i)
            If ihr >= WHpup Then
                ptilethup = i
                Exit Sub
            End If
            ihg = ihg + hg(i)
            If ihg >= WHpup Then
                ptilethup = i
                Exit Sub
            End If
            ihb = ihb + hb(i)
            If ihb >= WHpup Then
                ptilethup = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of ptileUpCalc scanning up from 0, giving the lowest level where any channel's
    ''' cumulative count reaches the target; a target of 0 gives 0, and an unreached target leaves
    ''' ptilethlo unchanged.
    ''' </summary>
    Sub ptileLoCalc(ByRef percentlo As Double, ByRef WHimorg As Integer, ByRef hr() As Integer, ByRef hg() As Integer, ByRef hb() As Integer, ByRef ptilethlo As Integer)
        Dim i As Integer
        Dim ihr As Integer
        Dim ihg As Integer
        Dim ihb As Integer
        Dim WHplo As Integer

        WHplo = CInt((percentlo * WHimorg + 50) \ 100)
        ihr = 0 : ihg = 0 : ihb = 0

        For i = 0 To 255
            ihr = ihr + hr(i)
            If ihr >= WHplo Then
                ptilethlo = i
                Exit Sub
            End If
            ihg = ihg + hg(i)
            If ihg >= WHplo Then
                ptilethlo = i
                Exit Sub
            End If
            ihb = ihb + hb(i)
            If ihb >= WHplo Then
                ptilethlo = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' GetDC with a null window returns a device context for the whole screen, which the caller
    ''' must return with ReleaseDC(0, hdc).
    ''' </summary>
    Function getDestTopHDC() As Integer
        Return GetDC(0)
    End Function


    ''' <summary>
    ''' Fills the inclusive rectangle between two corners with c in im, and for pb2id 0 with
    ''' picmemid of 0 or more also in cbuf(picmemid) at the same place.
    ''' </summary>
    Public Sub imrSetRect(ByRef im As Image, ByVal c As BGRACOL, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal picmemid As Integer, ByVal pb2id As Integer)

        Dim alphastmp As BGRACOL
        Dim rectbuf As ARGBBUF
        Dim i, w, h, p, lx, ly, rc As Integer

        ' The stored transparency colour is replaced only when c is more transparent, so it keeps
        ' the lowest alpha drawn; picmemid indexes PicshowNew here before the later >= 0 test, so
        ' it must already be a valid index.
        If pb2id = 0 Then
            With PicshowNew(picmemid).argbTranspPb1
                If .a > c.a Then
                    .a = c.a : .r = c.r : .g = c.g : .b = c.b
                End If
            End With
        Else
            With PicshowNew(picmemid).argbTranspPb2(pb2id)
                If .a > c.a Then
                    .a = c.a : .r = c.r : .g = c.g : .b = c.b
                End If
            End With
        End If
        ' Corners may come in either order; sizes are inclusive, so x1 = 5, x2 = 2 becomes 2..5
        ' with w = 4.
        If x1 > x2 Then lx = x1 : x1 = x2 : x2 = lx
        If y1 > y2 Then ly = y1 : y1 = y2 : y2 = ly
        w = x2 - x1 + 1 : h = y2 - y1 + 1
        p = w * h - 1
        Try
            ReDim rectbuf.a(p)
            ReDim rectbuf.r(p)
            ReDim rectbuf.g(p)
            ReDim rectbuf.b(p)
        Catch ex As Exception
            rectbuf.a = Nothing : rectbuf.r = Nothing : rectbuf.g = Nothing : rectbuf.b = Nothing
            myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
            Exit Sub
        End Try
        For i = 0 To p
            rectbuf.a(i) = c.a : rectbuf.r(i) = c.r : rectbuf.g(i) = c.g : rectbuf.b(i) = c.b
        Next
        rc = imfromargbbuf(im, x1, y1, w, h, rectbuf, alphastmp)
        If pb2id = 0 Then
            If picmemid >= 0 Then
                Dim wimorg As Integer = im.Width
                Dim himorg As Integer = im.Height
                ' The full image size is passed so the w by h block lands at (x1, y1) inside the
                ' full-size planes.
                imrDLLcallModule.imrCbuf2toCbuf1(rectbuf, w, h, cbuf(picmemid), wimorg, himorg, x1, y1)
            End If
        End If
        rectbuf.a = Nothing : rectbuf.r = Nothing : rectbuf.g = Nothing : rectbuf.b = Nothing
    End Sub

    ''' <summary>
    ''' Changes only alpha in an inclusive rectangle: the region is read first and written back
    ''' after its alpha plane is overwritten, so colours survive. alpha outside 0..255 makes CByte
    ''' throw OverflowException.
    ''' </summary>
    Public Sub imrSetRectAlpha(ByRef im As Image, ByVal alpha As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal picmemid As Integer, ByVal pb2id As Integer)

        Dim alphastmp As BGRACOL
        Dim rectbuf As ARGBBUF
        Dim i, w, h, p, lx, ly, rc As Integer

        If pb2id = 0 Then
            ' Here the transparency record becomes white with the new alpha whenever that alpha is
            ' lower than the stored one.
            With PicshowNew(picmemid).argbTranspPb1
                If .a > alpha Then
                    .a = CByte(alpha) : .r = 255 : .g = 255 : .b = 255
                End If
            End With

        Else

            With PicshowNew(picmemid).argbTranspPb2(pb2id)
                If .a > alpha Then
                    .a = CByte(alpha) : .r = 255 : .g = 255 : .b = 255
                End If
            End With

        End If

        If x1 > x2 Then lx = x1 : x1 = x2 : x2 = lx
        If y1 > y2 Then ly = y1 : y1 = y2 : y2 = ly
        w = x2 - x1 + 1 : h = y2 - y1 + 1
        p = w * h - 1
        Try
            ReDim rectbuf.a(p)
            ReDim rectbuf.r(p)
            ReDim rectbuf.g(p)
            ReDim rectbuf.b(p)
        Catch ex As Exception
            rectbuf.a = Nothing : rectbuf.r = Nothing : rectbuf.g = Nothing : rectbuf.b = Nothing
            myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
            Exit Sub
        End Try
        rc = im2argbbuf(im, x1, y1, w, h, rectbuf, alphastmp)
        For i = 0 To p
            rectbuf.a(i) = CByte(alpha)
        Next
        rc = imfromargbbuf(im, x1, y1, w, h, rectbuf, alphastmp)
        If pb2id = 0 Then
            If picmemid >= 0 Then
                Dim wimorg As Integer = im.Width
                Dim himorg As Integer = im.Height
                imrDLLcallModule.imrCbuf2toCbuf1(rectbuf, w, h, cbuf(picmemid), wimorg, himorg, x1, y1)
            End If
        End If
        rectbuf.a = Nothing : rectbuf.r = Nothing : rectbuf.g = Nothing : rectbuf.b = Nothing

    End Sub

    ''' <summary>
    ''' Draws a one-pixel line in c into im, and for pb2id 0 into cbuf(picmemid), then calls
    ''' refreshPb; a negative picmemid draws nothing.
    ''' </summary>
    Public Sub imrSetLine(ByRef im As Image, ByVal c As BGRACOL, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal picmemid As Integer, ByVal pb2id As Integer)

        If picmemid < 0 Then Exit Sub

        If pb2id = 0 Then
            With PicshowNew(picmemid).argbTranspPb1
                If .a > c.a Then
                    .a = c.a : .r = c.r : .g = c.g : .b = c.b
                End If
            End With

        Else

            With PicshowNew(picmemid).argbTranspPb2(pb2id)
                If .a > c.a Then
                    .a = c.a : .r = c.r : .g = c.g : .b = c.b
                End If
            End With

        End If

        Dim im2 As Bitmap = CType(im, Bitmap)

        Dim dx, dy, dxy, ind, wimorg, xmin, xmax, ymin, ymax, y, x, xi, yi As Integer
        Dim a, b, xr, xr2, yr, yr2 As Single
        wimorg = im.Width : xr = x1 : yr = y1 : xr2 = x2 : yr2 = y2
        dx = Math.Abs(x2 - x1) : dy = Math.Abs(y2 - y1) : dxy = dx - dy
        ' A single point is handled apart because both slope formulas below would divide 0 by 0.
        If dx = 0 And dy = 0 Then
            Dim cc As Color = Color.FromArgb(CInt(c.a), CInt(c.r), CInt(c.g), CInt(c.b))
            imrSetPixel(im2, x1, y1, cc)
            If pb2id = 0 Then
                ind = y1 * wimorg + x1
                With cbuf(picmemid)
                    .a(ind) = c.a : .r(ind) = c.r : .g(ind) = c.g : .b(ind) = c.b
                End With
            End If
        ElseIf dxy >= 0 Then
            ' When the horizontal span is at least the vertical one, x steps by one and y comes
            ' from the slope; xr2 - xr is nonzero here. CInt rounds halves to even, so (0,0) to
            ' (4,2) gives slope 0.5 and y = 0, 0, 1, 2, 2.
            a = (yr2 - yr) / (xr2 - xr)
            b = yr - a * xr
            If x2 >= x1 Then
                xmin = x1 : xmax = x2
            Else
                xmin = x2 : xmax = x1
            End If
            For xi = xmin To xmax
                x = xi
                y = CInt(a * x + b)
                Dim cc As Color = Color.FromArgb(CInt(c.a), CInt(c.r), CInt(c.g), CInt(c.b))
                ' imrSetPixel takes x and y ByRef and clamps them into the image, so ind below is
                ' computed from the clamped point; the loop runs on xi, which the clamp leaves alone.
                imrSetPixel(im2, x, y, cc)
                If pb2id = 0 Then
                    ' cbuf planes are row-major over the full image width, so this index matches
                    ' the pixel just set.
                    ind = y * wimorg + x
                    With cbuf(picmemid)
                        .a(ind) = c.a : .r(ind) = c.r : .g(ind) = c.g : .b(ind) = c.b
                    End With
                End If
            Next

        Else
            ' Steeper lines step along y and take x from the inverse slope, so every row gets one
            ' pixel; yr2 - yr is nonzero because dy > dx.
            a = (xr2 - xr) / (yr2 - yr)
            b = xr - a * yr

            If y2 >= y1 Then
                ymin = y1 : ymax = y2
            Else
                ymin = y2 : ymax = y1
            End If
            For yi = ymin To ymax
                y = yi
                x = CInt(a * y + b)
                Dim cc As Color = Color.FromArgb(CInt(c.a), CInt(c.r), CInt(c.g), CInt(c.b))
                imrSetPixel(im2, x, y, cc)
                If pb2id = 0 Then
                    ind = y * wimorg + x
                    With cbuf(picmemid)
                        .a(ind) = c.a : .r(ind) = c.r : .g(ind) = c.g : .b(ind) = c.b
                    End With
                End If
            Next

        End If

        refreshPb(picmemid, pb2id)

    End Sub

    ''' <summary>
    ''' Like imrSetLine but on the main view only: each pixel's colour is read back and rewritten
    ''' with the new alpha, and only the alpha plane of cbuf(picmemid) is updated.
    ''' </summary>
    Public Sub imrSetLineAlpha(ByRef im As Image, ByVal alpha As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal picmemid As Integer)
        If picmemid < 0 Then Exit Sub
        With PicshowNew(picmemid).argbTranspPb1
            If .a > alpha Then
                .a = CByte(alpha) : .r = 255 : .g = 255 : .b = 255
            End If
        End With

        Dim im2 As Bitmap = CType(im, Bitmap)

        Dim dx, dy, dxy, ind, wimorg, xmin, xmax, ymin, ymax, y, x, xi, yi As Integer
        Dim a, b, xr, xr2, yr, yr2 As Single
        wimorg = im.Width : xr = x1 : yr = y1 : xr2 = x2 : yr2 = y2
        dx = Math.Abs(x2 - x1) : dy = Math.Abs(y2 - y1) : dxy = dx - dy
        Dim cc As Color
        Dim ccol As Color
        If dx = 0 And dy = 0 Then
            ' imrGetPixel clamps x and y through ByRef, so the write and the cbuf index both use
            ' the clamped point.
            ccol = imrGetPixel(im2, x1, y1)
            cc = Color.FromArgb(alpha, CInt(ccol.R), CInt(ccol.G), CInt(ccol.B))
            imrSetPixel(im2, x1, y1, cc)
            If picmemid >= 0 Then
                ind = y1 * wimorg + x1
                cbuf(picmemid).a(ind) = CByte(alpha)
            End If
        ElseIf dxy >= 0 Then
            a = (yr2 - yr) / (xr2 - xr)
            b = yr - a * xr
            If x2 >= x1 Then
                xmin = x1 : xmax = x2
            Else
                xmin = x2 : xmax = x1
            End If
            For xi = xmin To xmax
                x = xi
                y = CInt(a * x + b)
                ccol = imrGetPixel(im2, x, y)
                cc = Color.FromArgb(alpha, CInt(ccol.R), CInt(ccol.G), CInt(ccol.B))
                imrSetPixel(im2, x, y, cc)
                If picmemid >= 0 Then
                    ind = y * wimorg + x
                    cbuf(picmemid).a(ind) = CByte(alpha)
                End If
            Next

        Else
            a = (xr2 - xr) / (yr2 - yr)
            b = xr - a * yr

            If y2 >= y1 Then
                ymin = y1 : ymax = y2
            Else
                ymin = y2 : ymax = y1
            End If
            For yi = ymin To ymax
                y = yi
                x = CInt(a * y + b)
                ccol = imrGetPixel(im2, x, y)
                cc = Color.FromArgb(alpha, CInt(ccol.R), CInt(ccol.G), CInt(ccol.B))
                imrSetPixel(im2, x, y, cc)
                If picmemid >= 0 Then
                    ind = y * wimorg + x
                    cbuf(picmemid).a(ind) = CByte(alpha)
                End If
            Next

        End If

        refreshPb(picmemid, 0)

    End Sub

    ''' <summary>
    ''' Clamps x and y into the bitmap and writes the clamped values back to the caller. On a 100 by
    ''' 50 bitmap, x = -3 and y = 60 read pixel (0, 49) and leave x = 0, y = 49.
    ''' </summary>
    Public Function imrGetPixel(ByRef mybmp As Bitmap, ByRef x As Integer, ByRef y As Integer) As Color
        Dim xmax, ymax As Integer
        With mybmp
            xmax = .Width - 1
            ymax = .Height - 1
        End With

        If x < 0 Then
            x = 0
        ElseIf x > xmax Then
            x = xmax
        End If
        If y < 0 Then
            y = 0
        ElseIf y > ymax Then
            y = ymax
        End If
        Return mybmp.GetPixel(x, y)
    End Function

    ''' <summary>
    ''' Bitmap.SetPixel throws for indexed pixel formats, so the bitmap must use a non-indexed one.
    ''' </summary>
    Public Sub imrSetPixel(ByRef mybmp As Bitmap, ByRef x As Integer, ByRef y As Integer, ByRef col As Color)
        Dim xmax, ymax As Integer
        With mybmp
            xmax = .Width - 1
            ymax = .Height - 1
        End With

        If x < 0 Then
            x = 0
        ElseIf x > xmax Then
            x = xmax
        End If
        If y < 0 Then
            y = 0
        ElseIf y > ymax Then
            y = ymax
        End If
        mybmp.SetPixel(x, y, col)
    End Sub

    ''' <summary>
    ''' Rotates the four corners about the image centre by d degrees, and their extremes give the
    ''' rotated size wout by hout. For example, 100 by 50 at 90 degrees puts corners at ±24.5,
    ''' ±49.5, giving wout = 50 and hout = 100. It then derives the new left and top for the picture
    ''' in the panel.
    ''' </summary>
    Public Sub getrotwhoutLT( _
            ByVal d As Double, ByVal win As Integer, ByVal hin As Integer, ByRef wout As Integer, ByRef hout As Integer, _
            ByVal zoom As Integer, _
            ByVal wpanel1 As Integer, ByVal hpanel1 As Integer, _
            ByRef l As Integer, ByRef t As Integer)

        Dim x_cen, y_cen, xp, xm, xp2, xm2, yp, ym, yp2, ym2 As Double
        Dim xpp, xmp, xpp2, xmp2, ypp, ymp, ypp2, ymp2 As Double

        Dim wi, hi As Integer
        wi = win - 1
        hi = hin - 1

        Dim xl, xr, yb, yt, xlz, ytz As Double
        Dim xlp, ytp As Double
        Dim xlz2, ytz2 As Integer

        Dim ss, cc As Double
        ss = Math.Sin(d * 3.141592653589793 / 180.0#)
        cc = Math.Cos(d * 3.141592653589793 / 180.0#)

        Dim w, h As Integer
        xp = -wi / 2.0# : yp = -hi / 2.0#
        xm = xp : ym = -yp
        xp2 = -xp : yp2 = -yp
        xm2 = xp2 : ym2 = yp

        xpp = xp * cc - yp * ss
        ypp = xp * ss + yp * cc
        xmp = xm * cc - ym * ss
        ymp = xm * ss + ym * cc
        xpp2 = xp2 * cc - yp2 * ss
        ypp2 = xp2 * ss + yp2 * cc
        xmp2 = xm2 * cc - ym2 * ss
        ymp2 = xm2 * ss + ym2 * cc


        xl = Math.Min(xpp, xmp) : xl = Math.Min(xl, xpp2) : xl = Math.Min(xl, xmp2)
        yb = Math.Min(ypp, ymp) : yb = Math.Min(yb, ypp2) : yb = Math.Min(yb, ymp2)
        xr = Math.Max(xpp, xmp) : xr = Math.Max(xr, xpp2) : xr = Math.Max(xr, xmp2)
        yt = Math.Max(ypp, ymp) : yt = Math.Max(yt, ypp2) : yt = Math.Max(yt, ymp2)

        wout = CInt(xr - xl + 1)
        hout = CInt(yt - yb + 1)

        xlp = l
        ytp = t

        ' A positive zoom multiplies and a negative zoom -n shrinks by n, rounding to nearest:
        ' wout = 101 at zoom -2 gives (101 + 1) \ 2 = 51.
        If zoom >= 0 Then
            xlz = xl * zoom
            ytz = yb * zoom
            xlz2 = CInt(xp * zoom)
            ytz2 = CInt(yp * zoom)
            w = wout * zoom
            h = hout * zoom
        Else
            xlz = xl \ (-zoom)
            ytz = yb \ (-zoom)
            xlz2 = CInt(xp \ (-zoom))
            ytz2 = CInt(yp \ (-zoom))
            w = (wout + (-zoom) \ 2) \ (-zoom)
            h = (hout + (-zoom) \ 2) \ (-zoom)
        End If

        ' v_x, v_y is the panel centre measured from the image centre at the old offsets. It is
        ' rotated by d, and the new offsets place that rotated point back under the panel centre.
        x_cen = (wpanel1 - 1.0#) / 2.0# : y_cen = (hpanel1 - 1.0#) / 2.0# : Dim v_x, v_y As Double


        v_x = x_cen - (xlp - xlz2) : v_y = y_cen - (ytp - ytz2)
        Dim v_x2, v_y2 As Double
        v_x2 = v_x * cc - v_y * ss : v_y2 = v_x * ss + v_y * cc

        l = CInt(xlz - (v_x2 - x_cen))
        t = CInt(ytz - (v_y2 - y_cen))

        ' Offsets are clamped so no gap shows at either edge: a 400 panel with w = 1000 keeps l in
        ' -600..0, and a picture narrower than the panel is pinned at 0. t follows the same rule.
        If l > 0 Then
            l = 0
        ElseIf l < wpanel1 - w Then
            l = wpanel1 - w
            If l > 0 Then
                l = 0
            End If
        End If
        If t > 0 Then
            t = 0
        ElseIf t < hpanel1 - h Then
            t = hpanel1 - h
            If t > 0 Then
                t = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the point (xc, yc) to unzoomed image coordinates, scales it to znew and moves it to
    ''' the panel centre. With zcur 1, znew 2, xc 100 and pb1left -50, image x 150 becomes 300, and
    ''' a 401-wide panel gives pb1left = 200 - 300 = -100.
    ''' </summary>
    Public Sub getzoomLT(ByVal zcur As Integer, ByVal znew As Integer, ByVal xc As Integer, ByVal yc As Integer, ByVal wpanel1 As Integer, ByVal hpanel1 As Integer, ByVal wim As Integer, ByVal him As Integer, ByRef pb1left As Integer, ByRef pb1top As Integer)
        Dim xcz, ycz, xczn, yczn As Double
        Dim w2, h2 As Integer

        xcz = xc - pb1left
        ycz = yc - pb1top
        If zcur > 0 Then
            xczn = xcz / zcur : yczn = ycz / zcur
        Else
            xczn = xcz * (-zcur) : yczn = ycz * (-zcur)
        End If
        If znew > 0 Then
            xcz = xczn * znew : ycz = yczn * znew
            w2 = wim * znew : h2 = him * znew
        Else
            xcz = xczn / (-znew) : ycz = yczn / (-znew)
            ' Unary minus binds before \, so -znew \ 2 is half the shrink factor and the size
            ' rounds to nearest.
            w2 = (wim + -znew \ 2) \ (-znew)
            h2 = (him + -znew \ 2) \ (-znew)
        End If
        pb1left = CInt((wpanel1 - 1) \ 2 - xcz)
        pb1top = CInt((hpanel1 - 1) \ 2 - ycz)
        ' Same clamping as getrotwhoutLT: a 300-wide image at zoom 2 is 600 wide, so on a 401
        ' panel pb1left must lie in -199..0 and -100 is kept.
        If pb1left > 0 Then
            pb1left = 0
        ElseIf pb1left < wpanel1 - w2 Then
            pb1left = wpanel1 - w2
            If pb1left > 0 Then
                pb1left = 0
            End If
        End If
        If pb1top > 0 Then
            pb1top = 0
        ElseIf pb1top < hpanel1 - h2 Then
            pb1top = hpanel1 - h2
            If pb1top > 0 Then
                pb1top = 0
            End If
        End If
    End Sub

End Module
