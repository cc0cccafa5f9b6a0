Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Xunit
Imports priviria

''' <summary>
''' The image engine (the stand-in in stubs/imagingrium) reached through the program's own wrappers
''' in imrDLLcallModule.
''' </summary>
Public Class EngineTests
    Inherits UiTest

    ''' <summary>
    ''' Allocates the four channel arrays with n entries each, every pixel grey v and opaque.
    ''' </summary>
    Private Shared Function buf(ByVal n As Integer, Optional ByVal v As Byte = 0) As ARGBBUF
        Dim c As ARGBBUF
        c.r = New Byte(n - 1) {} : c.g = New Byte(n - 1) {} : c.b = New Byte(n - 1) {} : c.a = New Byte(n - 1) {}
        For i As Integer = 0 To n - 1
            c.r(i) = v : c.g(i) = v : c.b(i) = v : c.a(i) = 255
        Next
        Return c
    End Function

    Private Shared Function tmp(ByVal name As String) As String
        ' Files go to the temp folder under a fixed prefix, and tests reuse the names.
        Return System.IO.Path.Combine(System.IO.Path.GetTempPath(), "imrEngineTest_" & name)
    End Function

    <Fact>
    Public Sub Init_AlwaysRefusesAndShowsTheEngineMessage()
        Dim term As Double
        ' Init is given a file name that does not exist. It returns an OA date, and the about
        ' form's termDate goes negative.
        Dim shown As List(Of String) = Answering("OK_Button", Sub() term = imrdllinit(tmp("any.lic"), "en-US"))
        Assert.Equal(DateSerial(1900, 11, 11).ToOADate(), term)
        Assert.True(priviria.My.MyProject.Forms.frmAboutImr.termDate < 0)
        Assert.Contains(shown, Function(m) m.Contains("license was not accepted"))
    End Sub

    <Fact>
    Public Sub Rotate_QuarterTurnsAndArbitraryAngleAgree()
        ' 3 x 2: 0 1 2 / 3 4 5 turned clockwise is 2 x 3: 3 0 / 4 1 / 5 2.
        Dim c As ARGBBUF = buf(6)
        ' Red values 0, 10 … 50 mark each pixel of 0 1 2 / 3 4 5.
        For i As Integer = 0 To 5
            c.r(i) = CByte(i * 10)
        Next
        Dim arb As ARGBBUF = buf(6)
        ' The arbitrary-angle version writes the 90-degree turn into a separate 2 x 3 buffer.
        ' imrRotate turns c in place and returns 0, and the two results must match.
        imrRotateArbit(90.0, 0, 3, 2, c, 2, 3, arb)
        Assert.Equal(0, imrRotate(90, 3, 2, c))
        Assert.Equal(New Byte() {30, 0, 40, 10, 50, 20}, c.r)
        Assert.Equal(c.r, arb.r)
        Assert.Equal(0, imrRotate(-90, 2, 3, c))           ' left-right mirror
        Assert.Equal(New Byte() {0, 30, 10, 40, 20, 50}, c.r)
    End Sub

    <Fact>
    Public Sub Bmp32_WrittenAndReadBackWithAlphaAndDpi()
        Dim fn As String = tmp("a32.bmp")
        Dim c As ARGBBUF = buf(12)
        For i As Integer = 0 To 11
            ' Each channel differs, and alpha runs from 255 down to 35. The round trip therefore
            ' shows that 32-bit alpha survives.
            c.r(i) = CByte(i) : c.g(i) = CByte(2 * i) : c.b(i) = CByte(3 * i) : c.a(i) = CByte(255 - 20 * i)
        Next
        Assert.Equal(0, bmp32write(fn, 4, 3, 72, 150, c))
        Dim w, h, bits As Integer
        Assert.Equal(0, bmp24and32check(fn, w, h, bits))
        Assert.Equal({4, 3, 32}, {w, h, bits})
        Dim d As ARGBBUF = buf(12)
        Dim xdpi, ydpi As Integer
        Assert.Equal(0, bmp32read(fn, 4, 3, xdpi, ydpi, d))
        Assert.Equal(c.r, d.r) : Assert.Equal(c.g, d.g) : Assert.Equal(c.b, d.b) : Assert.Equal(c.a, d.a)
        Assert.Equal({72, 150}, {xdpi, ydpi})
    End Sub

    <Fact>
    Public Sub FileChecks_ReadSizesOfWrittenFilesAndRejectOthers()
        Dim bmp As New Bitmap(37, 21, PixelFormat.Format32bppArgb)
        Dim w, h As Integer
        ' Each check writes width and height through the ByRef w and h captured by its lambda.
        Dim checks As New Dictionary(Of ImageFormat, Func(Of String, Integer)) From {
            {ImageFormat.Png, Function(f) pngcheck(f, w, h)}, {ImageFormat.Jpeg, Function(f) jpgcheck(f, w, h)},
            {ImageFormat.Gif, Function(f) gifcheck(f, w, h)}, {ImageFormat.Tiff, Function(f) tifcheck(f, w, h)}}
        For Each kv In checks
            Dim fn As String = tmp("c." & kv.Key.ToString())
            bmp.Save(fn, kv.Key)
            ' w and h are reset so that the assert proves the check set them.
            w = 0 : h = 0
            Assert.Equal(0, kv.Value(fn))
            Assert.Equal({37, 21}, {w, h})
        Next
        ' An ICO as the program saves it: 37 x 21 becomes a 32 x 32 icon.
        Dim ico As String = tmp("c.ico")
        Assert.Equal(0, im2icofile(bmp, ico))
        Assert.Equal(0, icocheck(ico, w, h))
        Assert.Equal({32, 32}, {w, h})
        Assert.Equal(32, New Icon(ico).Width)
        ' bits is seeded with -1, so reading 0 shows that the check set it while rejecting the
        ' icon with a negative result.
        Dim bits As Integer = -1
        Assert.True(bmp24and32check(ico, w, h, bits) < 0)
        Assert.Equal(0, bits)
        ' A JPEG given to the PNG check fails and sets the sizes to 0.
        Assert.True(pngcheck(tmp("c.Jpeg"), w, h) < 0)
        Assert.Equal({0, 0}, {w, h})
    End Sub

    <Fact>
    Public Sub Filter_KnownKernelDrawsTheEdgeOnTheDarkSide()
        ' The Line Drawing level-1 kernel, divisor 16, offset 255, no LUT, on a 50 | 200 step.
        Dim fp As FILTERPAR
        ' The weights sum to 0, so flat areas give the offset, 255. At x = 1 (value 50, next to
        ' 200), the sum is 2400 - 850 - 700 - 3400 = -2550. Dividing by 16 and adding 255 gives
        ' about 96. At x = 2 the sum is +2550, which clips to 255.
        fp.wfilter = 3 : fp.hfilter = 3 : fp.filterdiv = 16 : fp.filteroffset = 255 : fp.filtercolsel = 5
        fp.filterG00 = -5 : fp.filterG01 = -7 : fp.filterG02 = -5
        fp.filterG03 = -7 : fp.filterG04 = 48 : fp.filterG05 = -7
        fp.filterG06 = -5 : fp.filterG07 = -7 : fp.filterG08 = -5
        Dim cin As ARGBBUF = buf(25, 200), cout As ARGBBUF = buf(25)
        For i As Integer = 0 To 24
            ' Columns 0 and 1 are 50 and the rest 200. Alpha 77 is then checked to pass through
            ' unchanged.
            If i Mod 5 < 2 Then cin.r(i) = 50 : cin.g(i) = 50 : cin.b(i) = 50
            cin.a(i) = 77
        Next
        Assert.Equal(0, filgenpurp(cin, cout, 5, 5, fp))
        Assert.Equal(New Byte() {255, 96, 255, 255, 255}, cout.r.Skip(10).Take(5).ToArray())
        Assert.Equal(cout.r, cout.b)
        Assert.Equal(cin.a, cout.a)
    End Sub

    <Fact>
    Public Sub WhiteBalance_ColourTemperatureCorrectionMovesChannelAverages()
        Dim r, g, b As Integer
        imrcolorTemp2rgb(3000, r, g, b)             ' warm light: R > G > B
        Assert.True(r > g AndAlso g > b)
        Dim main As frmImrMain = priviria.My.MyProject.Forms.frmImrMain
        ' The correction reads its gains and mode from the main form, so they are set there. On
        ' grey 128, red falls and blue rises while green stays.
        main.rWBTem1024 = r : main.gWBTem1024 = g : main.bWBTem1024 = b
        main.rbColorTemp.Checked = True
        main.rbCorrection.Checked = True
        Dim cin As ARGBBUF = buf(16, 128), cout As ARGBBUF = buf(16)
        Assert.Equal(0, imrwhitebalance(cin, cout, 4, 4))
        Assert.True(cout.r.Average(Function(v) CInt(v)) < 128)
        Assert.Equal(cin.g, cout.g)
        Assert.True(cout.b.Average(Function(v) CInt(v)) > 128)
        Assert.Equal(cin.a, cout.a)
    End Sub

    <Fact>
    Public Sub ColourGain_BaseGainBrightensMidtonesInPlaceAndKeepsAlpha()
        Dim gp As CGAINPAR
        ' The luminance weights are the well-known 0.299 / 0.587 / 0.114.
        gp.coef.rk = 0.299 : gp.coef.gk = 0.587 : gp.coef.bk = 0.114
        gp.gc.kg0 = 1.4 : gp.gc.c1 = 0.2 : gp.gc.kg1 = 1.4 : gp.gc.c2 = 0.4 : gp.gc.kg2 = 1.2 : gp.gc.nrep = 1
        Dim c As ARGBBUF = buf(4, 80)
        c.a(0) = 9
        ' c is both input and output, so the gain works in place. Grey 80 brightens with equal
        ' channels, and alpha 9 is kept.
        Assert.Equal(0, rgbcgain(921, c, c, 2, 2, gp))
        Assert.True(c.g(3) > 80 AndAlso c.g(3) = c.r(3))
        Assert.Equal(CByte(9), c.a(0))
    End Sub

    <Fact>
    Public Sub Scaling_ReduceAveragesAndIconCanvasPastes()
        Dim c As ARGBBUF = buf(16), o As ARGBBUF = buf(4)
        ' Red runs from 0 to 150 across the 4 x 4 buffer.
        For i As Integer = 0 To 15
            c.r(i) = CByte(i * 10)
        Next
        ' Each output pixel is the average of a 2 x 2 block; for example, 0, 10, 40, 50 average to
        ' 25 and 100, 110, 140, 150 average to 125.
        Assert.Equal(0, reduce_simple(c, o, 4, 4, 2, 2))
        Assert.Equal(New Byte() {25, 45, 105, 125}, o.r)
        Dim big As ARGBBUF = buf(16, 9)
        ' Pasting at (3, 3) lets only o's first pixel land, at index 15. Index 14 keeps 9.
        imrCbuf2toCbuf1(o, 2, 2, big, 4, 4, 3, 3)                  ' clipped to one pixel
        Assert.Equal(CByte(25), big.r(15))
        Assert.Equal(CByte(9), big.r(14))
    End Sub

    <Fact>
    Public Sub Gradation_RunsFromTheFirstLineToTheThirdClickInTheBitmap()
        Dim bmp As New Bitmap(4, 2, PixelFormat.Format32bppArgb)
        Dim c1, c2 As BGRACOL
        ' c1 is opaque red and c2 is transparent blue. One third of the way along, at x = 1, this
        ' gives alpha and red 170 and blue 85.
        c1.r = 255 : c1.a = 255 : c2.b = 255 : c2.a = 0
        imrGradateArea(bmp, False, c1, False, c2, 0, 0, 0, 1, 3, 0)   ' the line x = 0, then a click at x = 3
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), bmp.GetPixel(0, 1))
        Assert.Equal(Color.FromArgb(170, 170, 0, 85), bmp.GetPixel(1, 0))
        Assert.Equal(0, bmp.GetPixel(3, 1).A)
    End Sub

    <Fact>
    Public Sub Col2Col_FillAtClickReplacesOnlyTheConnectedMatch()
        ' 10 10 200 / 10 200 200 / 200 200 10; the click at (0,0) takes the three connected 10s.
        Dim cin As ARGBBUF = buf(9, 200), cout As ARGBBUF = buf(9)
        ' Indices 0, 1, 3 and 8 are 10, which gives the layout above.
        For Each i As Integer In {0, 1, 3, 8}
            cin.r(i) = 10 : cin.g(i) = 10 : cin.b(i) = 10
        Next
        Dim p As C2CPAR
        p.rav = 10 : p.gav = 10 : p.bav = 10 : p.v1 = 0 : p.v2 = 0 : p.v3 = 30 : p.v4 = 30
        ' The connected 10s become the target (1, 2, 3) at alpha 0, as cout.b(3) = 3 shows. Index
        ' 8 is also 10 but not connected, so it keeps r 10.
        p.correl1 = 1000 : p.correl2 = 1000 : p.c2cType = 1 : p.rtar = 1 : p.gtar = 2 : p.btar = 3 : p.atar = 0
        Assert.Equal(0, imrCol2Col(cin, cout, cin, 3, 3, p))
        Assert.Equal(New Byte() {0, 0, 255, 0, 255, 255, 255, 255, 255}, cout.a)
        Assert.Equal(CByte(3), cout.b(3))
        Assert.Equal(CByte(10), cout.r(8))
    End Sub

    <Fact>
    Public Sub Icon_AFileThatCannotBeWrittenIsReported()
        Using b As New Bitmap(20, 10, PixelFormat.Format32bppArgb)
            Dim im As Image = b
            ' The write reports a non-zero result and leaves no file behind.
            Dim fn As String = tmp("nodir/a.ico")                      ' in a folder that does not exist
            Assert.NotEqual(0, im2icofile(im, fn))
            Assert.False(IO.File.Exists(fn))
        End Using
    End Sub
End Class
