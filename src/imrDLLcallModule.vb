' Wraps the native imagingrium library for the rest of the program. It declares the exported
' functions under their stdcall names, defines the structures they read, and offers thin VB
' functions that pass element 0 of each colour plane, so the native code works directly on managed
' byte arrays. Most image routines take ARGBBUF values with separate r, g, b and a planes of w*h
' bytes and return a native status, negative on failure. Many wrappers then show any pending
' library text read through imrdllmsgread. imrdllinit runs the license setup, and
' filgenpurp_memorfile and im2icofile chain several calls, allocating temporary planes and
' releasing them on their exit paths.
Imports System.DateTime
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging

Module imrDLLcallModule
    Public Const SHADOWNOPROC = 0
    Public Const SHADOWGAMMA = 1
    Public Const SHADOWYONLY = 2
    Public Const SHADOWYRGB = 3
    Public Const SHADOWCMAX = 4
    Public Const SHADOWAUTO = 5
    Public Enum Par921
        PARBASEGAIN = 0                'parbase gain
        PARCTRL = 1                'parctrl
        PARCMAX = 2               'parcmaxctrl
        PARSHADOW = 3
        PARRANGE = 4
    End Enum
    ''' <summary>
    ''' Passed ByRef to imr_filgenpurp and imr_bmp24filgenpurp, so the native side reads this block
    ''' field by field. VB structures use sequential layout by default, so the order, count and
    ''' Integer type of every field must stay as declared, or the native code reads shifted values.
    ''' The layout is wfilter and hfilter, 64 coefficients G00 to G63, filterdiv, filteroffset,
    ''' filtercolsel and filremisopthre, six fillutin/fillutout pairs numbered 0 to 5, and
    ''' filaddsubt.
    ''' </summary>
    Structure FILTERPAR
        Dim wfilter As Integer
        Dim hfilter As Integer
        ''' <summary>
        ''' Because the coefficients are separate members, they marshal inline as 64 consecutive
        ''' Integers; an array field would need MarshalAs ByValArray to keep the same layout.
        ''' </summary>
        Dim filterG00 As Integer
        Dim filterG01 As Integer
        Dim filterG02 As Integer
        Dim filterG03 As Integer
        Dim filterG04 As Integer
        Dim filterG05 As Integer
        Dim filterG06 As Integer
        Dim filterG07 As Integer
        Dim filterG08 As Integer
        Dim filterG09 As Integer
        Dim filterG10 As Integer
        Dim filterG11 As Integer
        Dim filterG12 As Integer
        Dim filterG13 As Integer
        Dim filterG14 As Integer
        Dim filterG15 As Integer
        Dim filterG16 As Integer
        Dim filterG17 As Integer
        Dim filterG18 As Integer
        Dim filterG19 As Integer
        Dim filterG20 As Integer
        Dim filterG21 As Integer
        Dim filterG22 As Integer
        Dim filterG23 As Integer
        Dim filterG24 As Integer
        Dim filterG25 As Integer
        Dim filterG26 As Integer
        Dim filterG27 As Integer
        Dim filterG28 As Integer
        Dim filterG29 As Integer
        Dim filterG30 As Integer
        Dim filterG31 As Integer
        Dim filterG32 As Integer
        Dim filterG33 As Integer
        Dim filterG34 As Integer
        Dim filterG35 As Integer
        Dim filterG36 As Integer
        Dim filterG37 As Integer
        Dim filterG38 As Integer
        Dim filterG39 As Integer
        Dim filterG40 As Integer
        Dim filterG41 As Integer
        Dim filterG42 As Integer
        Dim filterG43 As Integer
        Dim filterG44 As Integer
        Dim filterG45 As Integer
        Dim filterG46 As Integer
        Dim filterG47 As Integer
        Dim filterG48 As Integer
        Dim filterG49 As Integer
        Dim filterG50 As Integer
        Dim filterG51 As Integer
        Dim filterG52 As Integer
        Dim filterG53 As Integer
        Dim filterG54 As Integer
        Dim filterG55 As Integer
        Dim filterG56 As Integer
        Dim filterG57 As Integer
        Dim filterG58 As Integer
        Dim filterG59 As Integer
        Dim filterG60 As Integer
        Dim filterG61 As Integer
        Dim filterG62 As Integer
        Dim filterG63 As Integer
        Dim filterdiv As Integer
        Dim filteroffset As Integer
        Dim filtercolsel As Integer
        Dim filremisopthre As Integer
        Dim fillutin0 As Integer
        Dim fillutin1 As Integer
        Dim fillutin2 As Integer
        Dim fillutin3 As Integer
        Dim fillutin4 As Integer
        Dim fillutin5 As Integer
        Dim fillutout0 As Integer
        Dim fillutout1 As Integer
        Dim fillutout2 As Integer
        Dim fillutout3 As Integer
        Dim fillutout4 As Integer
        Dim fillutout5 As Integer
        Dim filaddsubt As Integer
    End Structure
    ''' <summary>
    ''' Each Alias is a stdcall decorated export name, where the number after @ is the total byte
    ''' size of the arguments; here two string pointers make 8. Changing a parameter list means
    ''' changing that suffix as well. The suffixes throughout count 4 bytes per pointer, IntPtr and
    ''' ByRef argument, which is the layout of a 32-bit process. MarshalAs forces the license owner
    ''' text to an ANSI C string.
    ''' </summary>
    Private Declare Function imr_init Lib "imagingrium" Alias "_imr_init@8" (<MarshalAs(UnmanagedType.LPStr)> ByVal licenseowner As String, ByVal fnlic As String) As Integer
    ''' <summary>
    ''' imrdllinit calls this with the culture name before imr_init.
    ''' </summary>
    Private Declare Function imr_culture Lib "imagingrium" Alias "_imr_culture@4" (ByVal cul As String) As Integer
    '**************************************************************************************************************
    Private Declare Function imr_dllmsgread Lib "imagingrium" Alias "_imr_dllmsgread@4" (ByVal st As String) As Integer
    ''' <summary>
    ''' The check functions report the image width and height through ByRef wim and him, and the BMP
    ''' variant also reports the bit depth; the Integer result is the native status.
    ''' </summary>
    Private Declare Function imr_jpgcheck Lib "imagingrium" Alias "_imr_jpgcheck@12" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer) As Integer
    Private Declare Function imr_bmp24and32check Lib "imagingrium" Alias "_imr_bmp24and32check@16" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer, ByRef bmp24or32bits As Integer) As Integer
    Private Declare Function imr_gifcheck Lib "imagingrium" Alias "_imr_gifcheck@12" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer) As Integer
    Private Declare Function imr_icocheck Lib "imagingrium" Alias "_imr_icocheck@12" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer) As Integer
    Private Declare Function imr_tifcheck Lib "imagingrium" Alias "_imr_tifcheck@12" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer) As Integer
    Private Declare Function imr_pngcheck Lib "imagingrium" Alias "_imr_pngcheck@12" (ByVal fnimin As String, ByRef wim As Integer, ByRef him As Integer) As Integer
    Private Declare Function imr_bmp24framing Lib "imagingrium" Alias "_imr_bmp24framing@24" (ByVal fnin As String, ByVal fnout As String, ByVal x0 As Integer, ByVal y0 As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
    ''' <summary>
    ''' Byte planes are declared ByRef Byte, so callers pass element 0 of an array. The marshaller
    ''' hands over the address of that element, and the native code reads or writes the following
    ''' bytes, so each plane has to hold at least w*h entries.
    ''' </summary>
    Private Declare Function imr_bmp24read Lib "imagingrium" Alias "_imr_bmp24read@32" (ByVal fnin As String, ByVal x0 As Integer, ByVal y0 As Integer, ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte) As Integer
    Private Declare Function imr_bmp24write Lib "imagingrium" Alias "_imr_bmp24write@24" (ByVal fnout As String, ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte) As Integer
    ''' <summary>
    ''' The 32-bit BMP routines exchange dpi as ByRef Single; bmp32read and bmp32write convert to
    ''' and from Integer around the call.
    ''' </summary>
    Private Declare Function imr_bmp32read Lib "imagingrium" Alias "_imr_bmp32read@36" (ByVal fn As String, ByVal w As Integer, ByVal h As Integer, ByRef xdpi As Single, ByRef ydpi As Single, ByRef bufr As Byte, ByRef bufg As Byte, ByRef bufb As Byte, ByRef bufa As Byte) As Integer
    Private Declare Function imr_bmp32write Lib "imagingrium" Alias "_imr_bmp32write@36" (ByVal fn As String, ByVal w As Integer, ByVal h As Integer, ByRef xdpi As Single, ByRef ydpi As Single, ByRef bufr As Byte, ByRef bufg As Byte, ByRef bufb As Byte, ByRef bufa As Byte) As Integer
    ''' <summary>
    ''' Takes a raw pixel pointer and stride from Bitmap.LockBits rather than byte planes;
    ''' im2icofile supplies them.
    ''' </summary>
    Private Declare Function imr_im2icofile Lib "imagingrium" Alias "_imr_im2icofile@20" (ByVal Imdatap As IntPtr, ByVal wStride As Integer, ByVal wim As Integer, ByVal him As Integer, ByVal fn As String) As Integer
    Private Declare Function imr_zooming Lib "imagingrium" Alias "_imr_zooming@68" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef rzoom As Byte, ByRef gzoom As Byte, ByRef bzoom As Byte, ByRef azoom As Byte, ByVal worg As Integer, ByVal horg As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal zoompar As Integer, ByVal xsamp As Integer, ByVal ysamp As Integer) As Integer
    Private Declare Function imr_reduce_simple Lib "imagingrium" Alias "_imr_reduce_simple@48" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef rzoom As Byte, ByRef gzoom As Byte, ByRef bzoom As Byte, ByRef azoom As Byte, ByVal w As Integer, ByVal h As Integer, ByVal wzoom As Integer, ByVal hzoom As Integer) As Integer
    Private Declare Function imr_reduce_subsamp Lib "imagingrium" Alias "_imr_reduce_subsamp@48" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef rzoom As Byte, ByRef gzoom As Byte, ByRef bzoom As Byte, ByRef azoom As Byte, ByVal w As Integer, ByVal h As Integer, ByVal wzoom As Integer, ByVal hzoom As Integer) As Integer
    ''' <summary>
    ''' Takes no pixel buffers. It returns wr and hr for the same w, h, nratio, xstart and ystart
    ''' that imr_disp_reduce receives.
    ''' </summary>
    Private Declare Function imr_disp_reduced_size Lib "imagingrium" Alias "_imr_disp_reduced_size@28" (ByVal w As Integer, ByVal h As Integer, ByVal nratio As Integer, ByVal xstart As Integer, ByVal ystart As Integer, ByRef wr As Integer, ByRef hr As Integer) As Integer
    Private Declare Function imr_disp_reduce Lib "imagingrium" Alias "_imr_disp_reduce@52" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte,
                                                                                    ByRef rzoom As Byte, ByRef gzoom As Byte, ByRef bzoom As Byte, ByRef p7 As Byte,
                                                                                    ByVal w As Integer, ByVal h As Integer,
                                                                                    ByVal nration As Integer, ByVal xstart As Integer, ByVal ystart As Integer) As Integer
    ''' <summary>
    ''' The ROI routines copy a wout x hout window starting at xin, yin out of a win x hin plane.
    ''' This module uses imr_roibyte one plane at a time, and a full-size window at 0,0 acts as a
    ''' plain plane copy.
    ''' </summary>
    Private Declare Function imr_roi4byte Lib "imagingrium" Alias "_imr_roi4byte@32" (ByRef picin As Integer, ByRef picout As Integer, ByVal win As Integer, ByVal hin As Integer, ByVal xin As Integer, ByVal yin As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
    Private Declare Function imr_roibyte Lib "imagingrium" Alias "_imr_roibyte@32" (ByRef picin As Byte, ByRef picout As Byte, ByVal win As Integer, ByVal hin As Integer, ByVal xin As Integer, ByVal yin As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
    Private Declare Function imr_swapcbuf2tocbuf1 Lib "imagingrium" Alias "_imr_swapcbuf2tocbuf1@56" (ByRef r2 As Byte, ByRef g2 As Byte, ByRef b2 As Byte, ByRef a2 As Byte, ByVal w2 As Integer, ByVal h2 As Integer, ByRef r1 As Byte, ByRef g1 As Byte, ByRef b1 As Byte, ByRef a1 As Byte, ByVal w1 As Integer, ByVal h1 As Integer, ByVal x1 As Integer, ByVal y1 As Integer) As Integer
    Private Declare Function imr_cbuf2tocbuf1 Lib "imagingrium" Alias "_imr_cbuf2tocbuf1@56" (ByRef r2 As Byte, ByRef g2 As Byte, ByRef b2 As Byte, ByRef a2 As Byte, ByVal w2 As Integer, ByVal h2 As Integer, ByRef r1 As Byte, ByRef g1 As Byte, ByRef b1 As Byte, ByRef a1 As Byte, ByVal w1 As Integer, ByVal h1 As Integer, ByVal x1 As Integer, ByVal y1 As Integer) As Integer
    ''' <summary>
    ''' These move pixels between one Integer per pixel and separate byte planes; the argb forms
    ''' also take a BGRACOL transparency colour by reference.
    ''' </summary>
    Private Declare Sub imr_dib4byte2rgb Lib "imagingrium" Alias "_imr_dib4byte2rgb@24" (ByRef dib As Integer, ByVal w As Integer, ByVal h As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte)
    Private Declare Sub imr_dib4byte2argb Lib "imagingrium" Alias "_imr_dib4byte2argb@32" (ByRef dib As Integer, ByVal w As Integer, ByVal h As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef cTransp As BGRACOL)
    Private Declare Sub imr_rgb2dib4byte Lib "imagingrium" Alias "_imr_rgb2dib4byte@24" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByVal w As Integer, ByVal h As Integer, ByRef dib As Integer)
    Private Declare Sub imr_argb2dib4byte Lib "imagingrium" Alias "_imr_argb2dib4byte@32" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef cTransp As BGRACOL, ByVal w As Integer, ByVal h As Integer, ByRef dib As Integer)
    Private Declare Sub imr_argb2lockbits4byte Lib "imagingrium" Alias "_imr_argb2lockbits4byte@32" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef cTransp As BGRACOL, ByVal w As Integer, ByVal h As Integer, ByRef pixvalto4bytesp As Integer)
    ''' <summary>
    ''' Both take a LockBits pointer with its stride in bytes (sridebytes) and the full image width
    ''' wim, and work on the w x h region at x, y: one from bitmap memory to the planes, the other
    ''' from the planes to bitmap memory.
    ''' </summary>
    Private Declare Function imr_bmpdata2cbuf Lib "imagingrium" Alias "_imr_bmpdata2cbuf@48" (ByVal bmpdatap As IntPtr, ByVal sridebytes As Integer, ByVal wim As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef argbTranspPb As BGRACOL) As Integer
    Private Declare Function imr_bmpdatafromcbuf Lib "imagingrium" Alias "_imr_bmpdatafromcbuf@48" (ByVal bmpdatap As IntPtr, ByVal sridebytes As Integer, ByVal wim As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef a As Byte, ByRef argbTranspPb As BGRACOL) As Integer
    ''' <summary>
    ''' Both bitmaps are addressed by raw pointers with their own strides, and pal is passed as
    ''' element 0 of an Integer array.
    ''' </summary>
    Private Declare Function imr_32from8bitim Lib "imagingrium" Alias "_imr_32from8bitim@32" (ByVal bit32imp As IntPtr, ByVal sride32 As Integer, ByVal w As Integer, ByVal h As Integer, ByRef pal As Integer, ByRef npaltransp As Integer, ByVal bit8imp As IntPtr, ByVal sride8 As Integer) As Integer
    Private Declare Function imr_32to8bitim Lib "imagingrium" Alias "_imr_32to8bitim@36" (ByVal bit32imp As IntPtr, ByVal sride32 As Integer, ByVal w As Integer, ByVal h As Integer, ByRef pal As Integer, ByRef npaltotal As Integer, ByVal bit8imp As IntPtr, ByVal sride8 As Integer, ByVal nvshift As Integer) As Integer
    Private Declare Function imr_rgb2y Lib "imagingrium" Alias "_imr_rgb2y@24" (ByVal w As Integer, ByVal h As Integer, ByRef rp As Byte, ByRef gp As Byte, ByRef bp As Byte, ByRef yp As Byte) As Integer
    Private Declare Function imr_y2rgb Lib "imagingrium" Alias "_imr_y2rgb@40" (ByVal w As Integer, ByVal h As Integer, ByRef rinp As Byte, ByRef ginp As Byte, ByRef binp As Byte, ByRef yinp As Byte, ByRef youtp As Byte, ByRef routp As Byte, ByRef goutp As Byte, ByRef boutp As Byte) As Integer
    Private Declare Sub imr_yrgbshist Lib "imagingrium" Alias "_imr_yrgbshist@52" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByVal w As Integer, ByVal h As Integer, ByRef yhmax As Integer, ByRef histy As Integer, ByRef rgbhmax As Integer, ByRef histr As Integer, ByRef histg As Integer, ByRef histb As Integer, ByRef shmax As Integer, ByRef hists As Integer)
    ''' <summary>
    ''' arraynum is the histogram length; histstatistic always passes 256.
    ''' </summary>
    Private Declare Function imr_histstatistic Lib "imagingrium" Alias "_imr_histstatistic@16" (ByVal arraynum As Integer, ByRef hist As Integer, ByRef av As Double, ByRef stddiv As Double) As Integer
    Private Declare Function imr_div2mulshift Lib "imagingrium" Alias "_imr_div2mulshift@24" (ByVal divident As Integer, ByVal divisor As Integer, ByVal numbitavailable As Integer, ByRef num As Integer, ByRef shift As Integer, ByRef toround As Integer) As Integer
    Private Declare Function imr_inv_nxnmatrix Lib "imagingrium" Alias "_imr_inv_nxnmatrix@12" (ByVal n As Integer, ByRef a As Double, ByRef b As Double) As Integer
    ''' <summary>
    ''' The fixed rotations take a single set of planes and no output planes, so their results come
    ''' back in the buffers passed in.
    ''' </summary>
    Private Declare Function imr_rotate90 Lib "imagingrium" Alias "_imr_rotate90@24" (ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte, ByRef abuf As Byte) As Integer
    Private Declare Function imr_rotate180 Lib "imagingrium" Alias "_imr_rotate180@24" (ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte, ByRef abuf As Byte) As Integer
    Private Declare Function imr_rotate270 Lib "imagingrium" Alias "_imr_rotate270@24" (ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte, ByRef abuf As Byte) As Integer
    Private Declare Function imr_rotateh Lib "imagingrium" Alias "_imr_rotateh@24" (ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte, ByRef abuf As Byte) As Integer
    Private Declare Function imr_rotatev Lib "imagingrium" Alias "_imr_rotatev@24" (ByVal w As Integer, ByVal h As Integer, ByRef rbuf As Byte, ByRef gbuf As Byte, ByRef bbuf As Byte, ByRef abuf As Byte) As Integer
    Private Declare Function imr_rotatearbit Lib "imagingrium" Alias "_imr_rotatearbit@60" (ByVal deg As Double, ByVal vcol As Integer, ByVal win As Integer, ByVal hin As Integer, ByRef rbufin As Byte, ByRef gbufin As Byte, ByRef bbufin As Byte, ByRef abufin As Byte, ByVal wout As Integer, ByVal hout As Integer, ByRef rbufout As Byte, ByRef gbufout As Byte, ByRef bbufout As Byte, ByRef abufout As Byte) As Integer
    '
    Structure CGAINPAR
        ''' <summary>
        ''' Passed ByRef to imr_bmp24cgain and imr_rgbcgain, so, like FILTERPAR, this structure and
        ''' the structures nested in it form a fixed native layout. Its Double and Integer fields
        ''' must not be reordered, retyped or removed.
        ''' </summary>
        Dim skycolor As HSVREPLACE
        Dim skincolor As HSVREPLACE
        Dim dr As DYNRNG
        Dim gc As GCTRL
        Dim gccmax As GCTRL
        Dim gcrgbctrl As GCTRL
        Dim gcshd As GCTRL
        Dim coef As RGBCOEF
        Dim cs As COLSAT
        Dim skycolorON As Integer
        Dim skincolorON As Integer
        Dim suppress As Integer
        Dim y1suppress As Integer
        Dim y2suppress As Integer
        Dim n1suppress As Integer
        Dim n2suppress As Integer
        Dim ShadowType As Integer
        Dim sharpen As Integer
        Dim edgethresh As Integer
        Dim divforlap7x7 As Integer
        Dim isolatethresh As Integer
        Dim noisedellevel As Integer
    End Structure
    Structure COLSAT
        Dim norm1 As Integer
        Dim norm2 As Integer
        Dim norm3 As Integer
        Dim norm4 As Integer
    End Structure
    Structure DYNRNG
        Dim c1in As Double
        Dim c1out As Double
        Dim c2in As Double
        Dim c2out As Double
        Dim c3in As Double
        Dim c3out As Double
        Dim c4in As Double
        Dim c4out As Double
        Dim onoff As Integer
        Dim curveon As Integer
    End Structure
    Structure GCTRL
        Dim kg0 As Double
        Dim c1 As Double
        Dim kg1 As Double
        Dim c2 As Double
        Dim kg2 As Double
        Dim cp2 As Double
        Dim nrep As Integer
        Dim reserve As Integer
    End Structure
    Structure RGBCOEF
        Dim rk As Double
        Dim gk As Double
        Dim bk As Double
    End Structure
    Structure HREPLACE
        Dim h0 As Double
        Dim h1 As Double
        Dim h2 As Double
        Dim h3 As Double
        Dim h4 As Double
        Dim slopeh0 As Double
    End Structure
    Structure SREPLACE
        Dim s0 As Double
        Dim s1 As Double
        Dim s2 As Double
        Dim s3 As Double
        Dim s4 As Double
        Dim slopes0 As Double
    End Structure
    Structure VREPLACE
        Dim v0 As Double
        Dim v1 As Double
        Dim v2 As Double
        Dim v3 As Double
        Dim v4 As Double
        Dim slopev0 As Double
    End Structure
    Structure HSVREPLACE
        Dim h As HREPLACE
        Dim s As SREPLACE
        Dim v As VREPLACE
    End Structure
    ''' <summary>
    ''' Passed ByRef to imr_col2col, so the same fixed-layout rule applies to these eighteen
    ''' Integers.
    ''' </summary>
    Structure C2CPAR       'serial number 210412-1
        Dim rav As Integer
        Dim gav As Integer
        Dim bav As Integer
        Dim rtar As Integer
        Dim gtar As Integer
        Dim btar As Integer
        Dim atar As Integer
        Dim correl1 As Integer
        Dim correl2 As Integer
        Dim v1 As Integer
        Dim v2 As Integer
        Dim v3 As Integer
        Dim v4 As Integer
        Dim rgbp1m1 As Integer
        Dim delisopixs As Integer
        Dim c2cType As Integer
        Dim xclick As Integer
        Dim yclick As Integer
    End Structure
    ''' <summary>
    ''' The field order is b, g, r, a, and it has to stay that way because the native side reads the
    ''' fields by position.
    ''' </summary>
    Structure COLSEA
        Dim b As Integer
        Dim g As Integer
        Dim r As Integer
        Dim a As Integer
    End Structure
    Structure STATCOLSTR    ' "STATCOL"
        Dim rav As Integer
        Dim gav As Integer
        Dim bav As Integer
        Dim cmaxav As Integer
        Dim sigmaCmax As Integer
        Dim costav1024 As Integer
        Dim sigmacost1024 As Integer
    End Structure
    '
    Private Declare Function imr_bmp24cgain Lib "imagingrium" Alias "_imr_bmp24cgain@16" (ByVal gainmethod As Integer, ByVal fnin As String, ByVal fnout As String, ByRef gpar As CGAINPAR) As Integer
    ''' <summary>
    ''' Only r, g and b are processed here; rgbcgain copies alpha separately.
    ''' </summary>
    Private Declare Function imr_rgbcgain Lib "imagingrium" Alias "_imr_rgbcgain@40" (ByVal gainmethod As Integer, ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByVal w As Integer, ByVal h As Integer, ByRef gpar As CGAINPAR) As Integer
    Private Declare Function imr_creplace Lib "imagingrium" Alias "_imr_creplace@36" (ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByVal w As Integer, ByVal h As Integer, ByRef hsv As HSVREPLACE) As Integer
    Private Declare Function imr_setrgbcoef_yfilter Lib "imagingrium" Alias "_imr_setrgbcoef_yfilter@4" (ByRef coef As RGBCOEF) As Integer
    '
    Private Declare Function imr_colortemp2rgb Lib "imagingrium" Alias "_imr_colortemp2rgb@16" (ByVal coltempK As Integer, ByRef rx1024 As Integer, ByRef gx1024 As Integer, ByRef bx1024 As Integer) As Integer
    Private Declare Function imr_imgrgbav Lib "imagingrium" Alias "_imr_imgrgbav@28" (ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByVal wh As Integer, ByRef rav As Integer, ByRef gav As Integer, ByRef bav As Integer) As Integer
    ''' <summary>
    ''' Takes the pixel count wh = w*h rather than a width and a height.
    ''' </summary>
    Private Declare Function imr_whitebalance Lib "imagingrium" Alias "_imr_whitebalance@40" (ByVal wbtype As Integer, ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByVal wh As Integer, ByVal rcorrx1024 As Integer, ByVal bcorrx1024 As Integer) As Integer
    '
    Private Declare Function imr_statcol Lib "imagingrium" Alias "_imr_statcol@20" (ByVal ncol As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte, ByRef statcol As STATCOLSTR) As Integer
    Private Declare Function imr_col2col Lib "imagingrium" Alias "_imr_col2col@60" (ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ai As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByRef ao As Byte, ByRef rorg As Byte, ByRef gorg As Byte, ByRef borg As Byte, ByRef aorg As Byte, ByVal w As Integer, ByVal h As Integer, ByRef c2c As C2CPAR) As Integer
    Private Declare Function imr_c2cswell Lib "imagingrium" Alias "_imr_c2cswell@60" (ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ai As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByRef ao As Byte, ByRef rorg As Byte, ByRef gorg As Byte, ByRef borg As Byte, ByRef aorg As Byte, ByVal w As Integer, ByVal h As Integer, ByRef csea As COLSEA) As Integer
    Private Declare Function imr_c2cinverse Lib "imagingrium" Alias "_imr_c2cinverse@60" (ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ai As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByRef ao As Byte, ByRef rorg As Byte, ByRef gorg As Byte, ByRef borg As Byte, ByRef aorg As Byte, ByVal w As Integer, ByVal h As Integer, ByRef csea As COLSEA) As Integer
    Private Declare Function imr_c2cshrink Lib "imagingrium" Alias "_imr_c2cshrink@44" (ByRef ri As Byte, ByRef gi As Byte, ByRef bi As Byte, ByRef ai As Byte, ByRef ro As Byte, ByRef go As Byte, ByRef bo As Byte, ByRef ao As Byte, ByVal w As Integer, ByVal h As Integer, ByRef csea As COLSEA) As Integer
    '
    Private Declare Function imr_gradatearea Lib "imagingrium" Alias "_imr_gradatearea@52" (ByVal pboutImp As IntPtr, ByVal wsride As Integer, ByVal wim As Integer, ByVal him As Integer, ByVal coltype As Integer, ByVal c1 As BGRACOL, ByVal c2 As BGRACOL, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer) As Integer
    '
    Private Declare Function imr_bmp24filgenpurp Lib "imagingrium" Alias "_imr_bmp24filgenpurp@12" (ByVal fnimin As String, ByVal fnimout As String, ByRef filpar As FILTERPAR) As Integer
    Private Declare Function imr_filgenpurp Lib "imagingrium" Alias "_imr_filgenpurp@36" (ByRef rin As Byte, ByRef gin As Byte, ByRef bin As Byte, ByRef rout As Byte, ByRef gout As Byte, ByRef bout As Byte, ByVal wim As Integer, ByVal him As Integer, ByRef filpar As FILTERPAR) As Integer
    Private Declare Function imr_remove_yisolatedpoints Lib "imagingrium" Alias "_imr_remove_yisolatedpoints@24" (ByVal isomax As Integer, ByVal wim As Integer, ByVal him As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte) As Integer

    Public whichpar As Par921
    Public imsaveformat As Integer
    Public imsavejpegquality As Integer
    ''' <summary>
    ''' Returns the license term as an OLE Automation date, in days as a Double, after running
    ''' imr_init. A rejected license gives a fixed past date. The method also stores the term as a
    ''' yyyymmdd Integer in frmAboutImr.termDate and updates the stored settings that record the
    ''' last start and the executable's times.
    ''' </summary>
    Public Function imrdllinit(ByVal fnlic As String, ByVal cul As String) As Double
        Dim rc As Double
        Dim termdate As Integer
        Dim year, month, day As Integer
        Dim tdate As Double
        Dim fnlicexist As Boolean
        Dim cultureCustom As Integer            '21010614
        Dim i As Integer
        '
        Try
            ' The culture is set before imr_init; if this call throws, the message is shown and
            ' initialisation carries on.
            i = imr_culture(cul)
        Catch ex As Exception
            Call myMsgBox("exception error: " + ex.Message, , "imrdllinit")
        End Try
        ' Any culture other than ja-JP selects the second owner text.
        If cul = "ja-JP" Then
            lic_owner = "イメージングリューム ライセンス所有者:　〒１００－０００１　東京都架空市見本町１番地１　サンプル工房　山田太郎（やまだたろう）"
        Else
            lic_owner = "imagingrium Image Processing Software License Owner: Taro Yamada, Sample Workshop, 1-1 Mihon-cho Kakuu-shi, Tokyo, Japan, zip code: 100-0001"
        End If
        '
        Try
            ' imr_init returns the term packed as a yyyymmdd Integer, or a negative error code.
            termdate = imr_init(lic_owner, fnlic)
            If DebugImagingriumExe > 0 Then
                Call myMsgBox("fnlic=" & fnlic & _
                    vbCrLf & "lic_owner=" & lic_owner, , APPNAME)
                Call myMsgBox("termDate=" & termdate, , APPNAME)
            End If
        Catch ex As Exception
            Call myMsgBox("exception error: " + ex.Message, , "imrdllinit")
            ' If the call throws, for example because the library cannot be loaded, a fixed packed
            ' value is used so the code below still sees a positive term, and the owner text is
            ' replaced by a marker.
            termdate = 20071116
            lic_owner = "imr_init Error"
        End Try
        '
        If termdate < 0 Then
            ' A rejected license maps to a fixed past date, so the returned date already lies
            ' behind today.
            year = 1900
            month = 11
            day = 11
            Call ImrErrMsg(termdate)
            If cultureCur = "ja-JP" Then
                Call myMsgBox("ライセンスファイルimagingrium.lic が正しいかご確認ください。", , "imagingrium 初期化エラー")
                tdate = DateSerial(year, month, day).ToOADate()
                lic_owner = "ライセンス所有者は不明です"
            Else
                Call myMsgBox("Please check license file: imagingrium.lic, if it is proper.", , "imagingrium Initialization Error")
                tdate = DateSerial(year, month, day).ToOADate()
                lic_owner = "The license owner is not clear."
            End If
            ' In this branch termDate receives the negative error code itself, not a date.
            frmAboutImr.termDate = termdate
        Else
            '
            year = termdate \ 10000
            ' Splits the packed value: integer division by 10000 keeps the year digits, the
            ' hundreds of the remainder are the month, and what is left is the day.
            month = (termdate - year * 10000) \ 100
            day = termdate - year * 10000 - month * 100
            tdate = DateSerial(year, month, day).ToOADate()

            Dim today As Double
            ' Both values are OADates, counted in whole days as Doubles, so each tolerance written
            ' as 2.0 * 8 below is 16 days.
            today = DateTime.Today.ToOADate()
            'imagingrium.exeの作成日をチェック
            '
            'ライセンスファイルが無い場合
            'mySettings.exeCreatedDateOADateデフォールト値：0
            Dim efi As System.IO.FileInfo
            ' The name is relative, so it resolves against the current working directory.
            efi = My.Computer.FileSystem.GetFileInfo("imagingrium.exe")
            Dim exeCreatedDate As Double = efi.CreationTime.ToOADate
            Dim exeModifiedDate As Double = efi.LastWriteTime.ToOADate
            '★★　追加
            If efi.LastWriteTime.ToOADate > My.Settings.exeRevDateOADate Then
                ' A write time newer than the stored one clears LicAgreeFlag and stores the new
                ' time, so this happens once for each change of the executable's write time.
                My.Settings.LicAgreeFlag = False
                My.Settings.exeRevDateOADate = efi.LastWriteTime.ToOADate
            End If
            '
            fnlicexist = System.IO.File.Exists(fnlic)
            ' The checks below run only when the license file is missing; when the file is
            ' present, the term from imr_init stands.
            If fnlicexist = False Then
                ' Example: with the last recorded start on day N, a clock showing N-20 gives N-4 <
                ' N and counts as set back, while N-10 gives N+6 and passes.
                If today + 2.0 * 8 < My.Settings.lastAccessDateOADate Then            '時間が戻されている
                    If cultureCur = "ja-JP" Then
                        Call myMsgBox("パソコンの現時間が、本ソフトウエアの前回の起動時間より以前に設定されています。", , "imagingrium 初期化エラー")
                    Else
                        Call myMsgBox("The current time is earlier than the time when this software was started up last time.", , "imagingrium Initialization Error")
                    End If
                    ' A clock set back maps to another fixed past date.
                    year = 1900
                    month = 11
                    day = 12
                    tdate = DateSerial(year, month, day).ToOADate()
                ElseIf Abs(exeModifiedDate - My.Settings.exeCreatedDateOADate) > 2.0 * 8 Then
                    ' This branch is reached when the executable's write time differs from the
                    ' stored creation time by more than 16 days. A stored value near zero means
                    ' nothing is recorded yet, so the creation time is saved and the term from
                    ' imr_init is kept.
                    If My.Settings.exeCreatedDateOADate < 1.0E-10 Then
                        My.Settings.exeCreatedDateOADate = exeCreatedDate
                        tdate = tdate
                    Else
                        If DebugImagingriumExe > 0 Then
                            If cultureCur = "ja-JP" Then
                                Call myMsgBox("imagingrium.exeの作成日時が変更されています。", , "imagingrium 初期化エラー")
                            Else
                                Call myMsgBox("The installation date of imagingrium has been changed.", , "imagingrium Initialization Error")
                            End If
                        End If
                        'exeをコピーインストールしてきた場合
                        Dim imrexeDate As Date = DateTime.FromOADate(Min(exeCreatedDate, My.Settings.exeCreatedDateOADate) + 2.0 * 8)
                        ' Otherwise the term becomes 16 days after the earlier of the current and
                        ' the stored creation time.
                        year = imrexeDate.Year
                        month = imrexeDate.Month
                        day = imrexeDate.Day
                        tdate = DateSerial(year, month, day).ToOADate()
                    End If
                Else
                    tdate = tdate
                End If
            End If
            ' The stored last access date only moves forward, which keeps the set-back test above
            ' meaningful.
            If My.Settings.lastAccessDateOADate < today Then               '最新の使用日の記録
                My.Settings.lastAccessDateOADate = today
            End If
            ' termDate is rebuilt from year, month and day, so it reflects any replacement date
            ' chosen above rather than the raw value from imr_init.
            frmAboutImr.termDate = year * 10000 + month * 100 + day
        End If
        Return tdate
    End Function

    ''' <summary>
    ''' The six check wrappers pass straight through: w and h come back ByRef, and the status is
    ''' returned without any message.
    ''' </summary>
    Public Function jpgcheck(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As Integer
        Dim rc As Integer
        rc = imr_jpgcheck(fn, w, h)
        jpgcheck = rc
    End Function
    Public Function bmp24and32check(ByVal fn As String, ByRef w As Integer, ByRef h As Integer, ByRef bmp24or32bits As Integer) As Integer
        Dim rc As Integer
        rc = imr_bmp24and32check(fn, w, h, bmp24or32bits)
        bmp24and32check = rc
    End Function
    Public Function gifcheck(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As Integer
        Dim rc As Integer
        rc = imr_gifcheck(fn, w, h)
        gifcheck = rc
    End Function
    Public Function icocheck(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As Integer
        Dim rc As Integer
        rc = imr_icocheck(fn, w, h)
        icocheck = rc
    End Function
    Public Function tifcheck(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As Integer
        Dim rc As Integer
        rc = imr_tifcheck(fn, w, h)
        tifcheck = rc
    End Function
    Public Function pngcheck(ByVal fn As String, ByRef w As Integer, ByRef h As Integer) As Integer
        Dim rc As Integer
        rc = imr_pngcheck(fn, w, h)
        pngcheck = rc
    End Function
    ''' <summary>
    ''' A nonzero status is reported through ImrErrMsg and still returned.
    ''' </summary>
    Public Function bmp24filgenpurp(ByVal imfnin As String, ByVal imfnout As String, ByRef filpar As FILTERPAR) As Integer
        Dim rc As Integer
        rc = imr_bmp24filgenpurp(imfnin, imfnout, filpar)
        If rc Then
            Call ImrErrMsg(rc)
        End If
        bmp24filgenpurp = rc
    End Function
    ''' <summary>
    ''' Filters the r, g and b planes, then copies the alpha plane unchanged with a full-size ROI,
    ''' so cout keeps cin's transparency. On a nonzero status, the code is reported, any library
    ''' message is shown and the status is returned before alpha is touched.
    ''' </summary>
    Public Function filgenpurp(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByRef wim As Integer, ByRef him As Integer, ByRef filpar As FILTERPAR) As Integer
        Dim errmsg As String
        Dim rc As Integer
        rc = imr_filgenpurp(cin.r(0), cin.g(0), cin.b(0), cout.r(0), cout.g(0), cout.b(0), _
                            wim, him, filpar)
        If rc Then
            Call ImrErrMsg(rc)
            filgenpurp = rc
            errmsg = imrdllmsgread()
            If errmsg <> "" Then
                Call myMsgBox(errmsg, , "imr_filgenpurp()")
            End If
            Return rc
        ElseIf rc < 0 Then
            Return rc
        End If
        '初期化の場合、cin.rなどがnothing
        rc = imr_roibyte(cin.a(0), cout.a(0), wim, him, _
                            0, 0, wim, him)
        Return rc
    End Function
    '
    Public Function remove_yisolatedpoints(ByVal isomax As Integer, ByVal wim As Integer, ByVal him As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte) As Integer
        ' A pass-through; r, g and b are ByRef Byte, so callers pass element 0 of each plane.
        Dim rc As Integer
        rc = imr_remove_yisolatedpoints(isomax, wim, him, r, g, b)
        remove_yisolatedpoints = rc
    End Function
    '
    Public Function setrgbcoef_yfilter(ByRef coef As RGBCOEF) As Integer
        Dim rc As Integer
        ' If the native call throws, the message is shown and rc keeps its default of 0.
        Try
            rc = imr_setrgbcoef_yfilter(coef)
        Catch ex As Exception
            Call myMsgBox("imr_setrgbcoef_yfilter error: " + ex.Message, , "setrgbcoef_yfilter")
        End Try
        Return rc
    End Function
    '２画素積分に変更,, 2010.4.17
    Public Function zooming(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, ByRef win As Integer, ByRef hin As Integer, ByRef xin As Integer, ByRef yin As Integer, ByRef w As Integer, ByRef h As Integer, ByRef zoompar As Integer, ByRef xsamp As Integer, ByRef ysamp As Integer) As Integer
        ' At zoom parameter 1, each plane including alpha is copied as a w x h window from xin,
        ' yin. Other values go to imr_zooming together with the sampling steps.
        Dim errmsg As String
        Dim rc As Integer
        ' zoompar is ByRef, so the caller's variable is also changed from 0 or -1 to 1.
        If zoompar = 0 Or zoompar = -1 Then       '拡大率１と同じ
            zoompar = 1
        End If
        If zoompar = 1 Then
            rc = imr_roibyte(cbufin.r(0), cbufout.r(0), win, hin, xin, yin, w, h)
            rc = imr_roibyte(cbufin.g(0), cbufout.g(0), win, hin, xin, yin, w, h)
            rc = imr_roibyte(cbufin.b(0), cbufout.b(0), win, hin, xin, yin, w, h)
            rc = imr_roibyte(cbufin.a(0), cbufout.a(0), win, hin, xin, yin, w, h)
        Else
            rc = imr_zooming(cbufin.r(0), cbufin.g(0), cbufin.b(0), cbufin.a(0), _
                cbufout.r(0), cbufout.g(0), cbufout.b(0), cbufout.a(0), _
                        win, hin, xin, yin, w, h, zoompar, xsamp, ysamp)
        End If
        ' The library message is read on both paths, so text from the ROI copies is shown as well.
        errmsg = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_zooming()")
        End If
        Return rc
    End Function
    '２画素積分に変更し、並列処理に。,, 2010.4.22
    Public Function reduce_simple(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef wzoom As Integer, ByRef hzoom As Integer) As Integer
        ' Shrinks a w x h image into wzoom x hzoom planes, all four including alpha, then shows
        ' any library message.
        Dim errmsg As String
        Dim rc As Integer
        rc = imr_reduce_simple(cbufin.r(0), cbufin.g(0), cbufin.b(0), cbufin.a(0), _
                               cbufout.r(0), cbufout.g(0), cbufout.b(0), cbufout.a(0), _
                                w, h, wzoom, hzoom)
        errmsg = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_reduce_simple()")
        End If
        Return rc
    End Function
    ''' <summary>
    ''' Same arguments as reduce_simple. imsize_limit uses this variant for SUBSAMP, and im2icofile
    ''' uses it for icons.
    ''' </summary>
    Public Function reduce_subsamp(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef wzoom As Integer, ByRef hzoom As Integer) As Integer
        Dim errmsg As String
        Dim rc As Integer
        rc = imr_reduce_subsamp(cbufin.r(0), cbufin.g(0), cbufin.b(0), cbufin.a(0), _
                               cbufout.r(0), cbufout.g(0), cbufout.b(0), cbufout.a(0), _
                                w, h, wzoom, hzoom)
        errmsg = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_reduce_simple()")
        End If
        Return rc
    End Function
    'jgetReducesSize
    Public Function getReducesSize(ByVal w As Integer, ByVal h As Integer, ByVal nratio As Integer, ByVal xstart As Integer, ByVal ystart As Integer, ByRef wr As Integer, ByRef hr As Integer) As Integer
        ' The status is returned, and the reduced size comes back through wr and hr.
        Dim rc As Integer
        rc = imr_disp_reduced_size(w, h, nratio, xstart, ystart, wr, hr)
        Dim errmsg As String = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_disp_reduced_size()")
        End If
        Return rc
    End Function
    ''' <summary>
    ''' nratio, xstart and ystart match getReducesSize, which reports wr and hr for the same values.
    ''' </summary>
    Public Function disp_reduce(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, _
                                        ByVal w As Integer, ByVal h As Integer, ByVal nratio As Integer, ByVal xstart As Integer, ByVal ystart As Integer) As Integer
        Dim errmsg As String
        Dim rc As Integer
        rc = imr_disp_reduce(cbufin.r(0), cbufin.g(0), cbufin.b(0), cbufin.a(0), _
                               cbufout.r(0), cbufout.g(0), cbufout.b(0), cbufout.a(0), _
                               w, h, nratio, xstart, ystart)
        errmsg = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_reduce_simple()")
        End If
        Return rc
    End Function
    ''' <summary>
    ''' The caller's w and h are copied into locals, so the native read cannot change them. The dpi
    ''' values are converted to Single for the call and back afterwards; CType rounds half to even,
    ''' so 71.5 becomes 72 and 72.5 also becomes 72.
    ''' </summary>
    Public Function bmp32read(ByVal fnin As String, ByRef w As Integer, ByRef h As Integer, ByRef xdpi As Integer, ByRef ydpi As Integer, ByRef cbuf As ARGBBUF) As Integer
        Dim win As Integer = w
        Dim hin As Integer = h
        Dim rc As Integer
        Dim xdpis As Single = xdpi
        Dim ydpis As Single = ydpi
        rc = imr_bmp32read(fnin, win, hin, xdpis, ydpis, _
            cbuf.r(0), cbuf.g(0), cbuf.b(0), cbuf.a(0))
        ydpi = CType(ydpis, Integer)
        xdpi = CType(xdpis, Integer)
        bmp32read = rc
        If rc Then
            Call ImrErrMsg(rc)
        End If
    End Function
    ''' <summary>
    ''' Same conversions as bmp32read; the native dpi parameters are ByRef, so the values are copied
    ''' back even on a write.
    ''' </summary>
    Public Function bmp32write(ByVal fnout As String, ByRef w As Integer, ByRef h As Integer, ByRef xdpi As Integer, ByRef ydpi As Integer, ByRef cbuf As ARGBBUF) As Integer
        Dim win As Integer = w
        Dim hin As Integer = h
        Dim rc As Integer
        Dim xdpis As Single = xdpi
        Dim ydpis As Single = ydpi
        rc = imr_bmp32write(fnout, win, hin, xdpis, ydpis, _
            cbuf.r(0), cbuf.g(0), cbuf.b(0), cbuf.a(0))
        ydpi = CType(ydpis, Integer)
        xdpi = CType(xdpis, Integer)
        bmp32write = rc
        If rc Then
            Call ImrErrMsg(rc)
        End If
    End Function
    ''' <summary>
    ''' The native call receives x0, y0, w and h by value, so these ByRef parameters stay unchanged,
    ''' and no message is shown for a failed read.
    ''' </summary>
    Public Function bmp24read(ByVal fnin As String, ByRef x0 As Integer, ByRef y0 As Integer, ByRef w As Integer, ByRef h As Integer, ByRef cbuf As ARGBBUF) As Integer
        Dim rc As Integer
        rc = imr_bmp24read(fnin, x0, y0, w, h, cbuf.r(0), cbuf.g(0), cbuf.b(0))
        bmp24read = rc
    End Function
    Public Function bmp24write(ByVal fnout As String, ByRef w As Integer, ByRef h As Integer, ByRef cbuf As ARGBBUF) As Integer
        Dim rc As Integer
        rc = imr_bmp24write(fnout, w, h, cbuf.r(0), cbuf.g(0), cbuf.b(0))
        If rc Then
            Call ImrErrMsg(rc)
        End If
        bmp24write = rc
    End Function
    ''' <summary>
    ''' Runs the gain from file to file and returns the native status without a message.
    ''' </summary>
    Public Function bmp24cgain(ByRef gainmethod As Integer, ByVal fnin As String, ByVal fnout As String, ByRef gainpar As CGAINPAR) As Integer
        bmp24cgain = imr_bmp24cgain(gainmethod, fnin, fnout, gainpar)
    End Function
    ''' <summary>
    ''' Applies the gain to r, g and b and, on success, copies the alpha plane unchanged into bufo.
    ''' </summary>
    Public Function rgbcgain(ByRef gainmethod As Integer, ByRef bufi As ARGBBUF, ByRef bufo As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef gainpar As CGAINPAR) As Integer
        Dim rc As Integer
        rc = imr_rgbcgain(gainmethod, bufi.r(0), bufi.g(0), bufi.b(0), bufo.r(0), bufo.g(0), bufo.b(0), w, h, gainpar)
        Dim errmsg As String
        ' Any nonzero status shows only a generic localized message, and the function returns
        ' before the library message buffer is read.
        If rc Then
            If cultureCur = "ja-JP" Then
                Call myMsgBox("色彩処理エラー", , APPNAME)
            Else
                Call myMsgBox("Color Processing Error", , APPNAME)
            End If
            Return rc
        End If
        errmsg = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_rgbcgain()")
        End If
        ' The alpha copy runs only after a zero status, and its own status becomes the result.
        rc = imr_roibyte(bufi.a(0), bufo.a(0), w, h, 0, 0, w, h)
        Return rc
    End Function
    'jimcreplace
    Public Function imrcreplacing(ByRef bufi As ARGBBUF, ByRef bufo As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef hsv As HSVREPLACE) As Integer
        ' Unlike rgbcgain, this leaves bufo's alpha plane as it was.
        Dim rc As Integer
        rc = imr_creplace(bufi.r(0), bufi.g(0), bufi.b(0), bufo.r(0), bufo.g(0), bufo.b(0), w, h, hsv)
        Dim errmsg As String = imrdllmsgread()
        If errmsg <> "" Then
            Call myMsgBox(errmsg, , "imr_creplacing()")
        End If
        Return rc
    End Function
    'jimrdllmsgread
    Public Function imrdllmsgread() As String
        ' The native side writes its message into this space-filled buffer of 1025 characters and
        ' returns the number of characters written. Left keeps just those, so a count of 0 gives
        ' an empty string, which callers read as no message.
        Dim str As String = Space(1025)
        Dim bc As Integer
        bc = imr_dllmsgread(str)
        imrdllmsgread = Left(str, bc)
    End Function
    'jdib4byte2rgb
    Public Sub dib4byte2rgb(ByRef dib4byte() As Integer, ByRef w As Integer, ByRef h As Integer, ByRef cbuf As ARGBBUF)
        ' Passing element 0 of dib4byte hands the native code the whole Integer array, one value
        ' per pixel.
        imr_dib4byte2rgb(dib4byte(0), w, h, cbuf.r(0), cbuf.g(0), cbuf.b(0))
    End Sub
    'jdib4byte2argb
    Public Sub dib4byte2argb(ByRef dib4byte() As Integer, ByRef w As Integer, ByRef h As Integer, ByRef cbuf As ARGBBUF, ByRef cTransp As BGRACOL)
        imr_dib4byte2argb(dib4byte(0), w, h, cbuf.r(0), cbuf.g(0), cbuf.b(0), cbuf.a(0), cTransp)
    End Sub
    'jrgb2dib4byte
    Public Sub rgb2dib4byte(ByRef cbuf As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef dib4byte() As Integer)
        imr_rgb2dib4byte(cbuf.r(0), cbuf.g(0), cbuf.b(0), w, h, dib4byte(0))
    End Sub
    'jargb2dib4byte
    Public Sub argb2dib4byte(ByRef cbuf As ARGBBUF, ByRef cTransp As BGRACOL, ByRef w As Integer, ByRef h As Integer, ByRef dib4byte() As Integer)
        imr_argb2dib4byte(cbuf.r(0), cbuf.g(0), cbuf.b(0), cbuf.a(0), cTransp, w, h, dib4byte(0))
    End Sub
    ''' <summary>
    ''' Same argument order as argb2dib4byte, but the lockbits variant fills the Integer array as
    ''' its last parameter.
    ''' </summary>
    Public Sub argb2lockbits4byte(ByRef cbuf As ARGBBUF, ByRef cTransp As BGRACOL, ByRef w As Integer, ByRef h As Integer, ByRef dib4byte() As Integer)
        imr_argb2lockbits4byte(cbuf.r(0), cbuf.g(0), cbuf.b(0), cbuf.a(0), cTransp, w, h, dib4byte(0))
    End Sub
    '----------------01020827---------
    Public Sub bmpdata2cbuf(ByVal bmpdatap As IntPtr, ByVal sridebytes As Integer, ByVal wim As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal cbufp As ARGBBUF, ByRef argbTransp As BGRACOL)
        ' The bitmap memory is addressed by bmpdatap and sridebytes, and x, y, w and h select the
        ' region within an image wim pixels wide.
        Dim rc As Integer
        rc = imr_bmpdata2cbuf(bmpdatap, sridebytes, wim, x, y, w, h, cbufp.r(0), cbufp.g(0), cbufp.b(0), cbufp.a(0), argbTransp)
    End Sub
    '----------------01020827---------
    Public Sub bmpdatafromcbuf(ByVal bmpdatap As IntPtr, ByVal sridebytes As Integer, ByVal wim As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal cbufp As ARGBBUF, ByRef argbTransp As BGRACOL)
        Dim rc As Integer
        rc = imr_bmpdatafromcbuf(bmpdatap, sridebytes, wim, x, y, w, h, cbufp.r(0), cbufp.g(0), cbufp.b(0), cbufp.a(0), argbTransp)
    End Sub
    '
    Public Sub gethist(ByRef cbuf As ARGBBUF, ByRef w As Integer, ByRef h As Integer, ByRef yhmax As Integer, ByRef hy() As Integer, ByRef rgbhmax As Integer, ByRef hr() As Integer, ByRef hg() As Integer, ByRef hb() As Integer, ByRef shmax As Integer, ByRef hs() As Integer)
        ' The histogram arrays are passed by their first element, and yhmax, rgbhmax and shmax
        ' come back ByRef.
        imr_yrgbshist(cbuf.r(0), cbuf.g(0), cbuf.b(0), w, h, yhmax, hy(0), rgbhmax, hr(0), hg(0), hb(0), shmax, hs(0))
    End Sub
    'jroi4byte
    Public Function roi4byte(ByRef picin() As Integer, ByRef picout() As Integer, ByVal worg As Integer, ByVal horg As Integer, ByVal x0 As Integer, ByVal y0 As Integer, ByVal w As Integer, ByVal h As Integer) As Integer
        ' The same window copy as imr_roibyte, but with one Integer per pixel.
        roi4byte = imr_roi4byte(picin(0), picout(0), worg, horg, x0, y0, w, h)
    End Function

    'jhiststatistic
    Public Function histstatistic(ByRef hist() As Integer, ByRef average As Double, ByRef stddiv As Double) As Integer
        ' The length is fixed at 256, so hist needs at least 256 entries; average and stddiv come
        ' back ByRef.
        histstatistic = imr_histstatistic(256, hist(0), average, stddiv)
    End Function
    'jdiv2mulshift
    Public Function div2mulshift(ByRef divident As Integer, ByRef divisor As Integer, ByRef numavailablebit As Integer, ByRef num As Integer, ByRef sh As Integer, ByRef toround As Integer) As Integer
        div2mulshift = imr_div2mulshift(divident, divisor, numavailablebit, num, sh, toround)
    End Function
    'jinvnxnmatrix
    Public Function imrinvnxnmatrix(ByRef n As Integer, ByRef a() As Double, ByRef b() As Double) As Integer
        ' a and b are flat Double arrays passed by their first element.
        imrinvnxnmatrix = imr_inv_nxnmatrix(n, a(0), b(0))
    End Function
    '
    Public Function filgenpurp_memorfile(ByVal fnimin As String, ByVal fnimout As String, ByVal filpar As FILTERPAR) As Integer
        ' Filters either a picture already in memory or a file into a new output picture and
        ' returns that picture's id. Errors come back as negative codes: -65 for a failed
        ' allocation, -66 when no output slot is free, -3 for an unexpected picture state,
        ' otherwise the code of the failing step. When the size limit applies, imsize_limit first
        ' reduces or crops the input into the temporary cwb, and the filter runs on that copy.
        Dim ii As Integer
        Dim wimin, himin, picin As Integer
        Dim wimout, himout, picout As Integer
        Dim errmsg As String
        Dim sizelimited As Boolean
        Dim bmpout As Bitmap
        Dim dpi As Single
        Dim rc As Integer
        Dim cwb As ARGBBUF
        '
        picin = fn2picmemid(fnimin)
        ' A negative id means the file is not loaded. It is read into the shared work buffer cwa,
        ' and the exit paths below set cwa's planes to Nothing so that buffer does not stay
        ' allocated after the call.
        If picin < 0 Then
            errmsg = fnim2wh(fnimin, wimin, himin)
            ' The last index of a w*h plane: 640 x 480 gives 307199, so ReDim allocates 307200
            ' bytes per plane.
            Dim picsize As Integer = wimin * himin - 1
            Try
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
                ' The planes are set to Nothing before ReDim, so the old arrays are no longer
                ' referenced while the new ones are allocated.
                ReDim cwa.r(picsize)
                ReDim cwa.g(picsize)
                ReDim cwa.b(picsize)
                ReDim cwa.a(picsize)
            Catch ex As Exception
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
                Call myMsgBox(ex.Message, , APPNAME)
                Return -65
            End Try
            '
            rc = readimagefile(fnimin, wimin, himin, cwa, ImInWDpi, ImInHDpi)
            If rc < 0 Then
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
                Return rc
            End If
            ' Here the id is only checked for a free slot; the picture actually used comes from
            ' picshowNewandRGB below.
            picout = picnum2picmemid_get(Picnumnext)
            If picout < 0 Then
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
                Return -66
            End If
            '
            sizelimited = getwhout(wimin, himin, wimout, himout)
            ' Creates the output window at the output size in state outputimage; a nonnegative
            ' result is the new picture id.
            rc = picshowNewandRGB(fnimout, wimout, himout, PicSt.outputimage)
            If rc < 0 Then
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
                Return rc
            End If
            picout = rc
            ' sizelimited comes from getwhout and decides whether the filter reads the reduced
            ' copy in cwb or reads cwa directly.
            If sizelimited = True Then
                Dim picsizeout As Integer = wimout * himout - 1
                Try
                    cwb.r = Nothing
                    cwb.g = Nothing
                    cwb.b = Nothing
                    cwb.a = Nothing
                    ReDim cwb.r(picsizeout)
                    ReDim cwb.g(picsizeout)
                    ReDim cwb.b(picsizeout)
                    ReDim cwb.a(picsizeout)
                Catch ex As Exception
                    cwb.r = Nothing
                    cwb.g = Nothing
                    cwb.b = Nothing
                    cwb.a = Nothing
                    cwa.r = Nothing
                    cwa.g = Nothing
                    cwa.b = Nothing
                    cwa.a = Nothing
                    Call myMsgBox(ex.Message, , APPNAME)
                    Return -65
                End Try
                '
                rc = imsize_limit(cwa, cwb, wimin, himin, wimout, himout)
                If rc <> 0 Then
                    cwa.r = Nothing
                    cwa.g = Nothing
                    cwa.b = Nothing
                    cwa.a = Nothing
                    Return rc
                End If
                ' The filter writes straight into the output picture's buffer cbuf(picout), and
                ' cwb is released right after.
                rc = filgenpurp(cwb, _
                         cbuf(picout), wimout, himout, filpar)
                cwb.r = Nothing
                cwb.g = Nothing
                cwb.b = Nothing
                cwb.a = Nothing
                If rc < 0 Then
                    cwa.r = Nothing
                    cwa.g = Nothing
                    cwa.b = Nothing
                    cwa.a = Nothing
                    Return rc
                End If
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
            Else
                rc = filgenpurp(cwa, cbuf(picout), wimin, himin, filpar)
                If rc < 0 Then
                    cwa.r = Nothing
                    cwa.g = Nothing
                    cwa.b = Nothing
                    cwa.a = Nothing
                    Return rc
                End If
                cwa.r = Nothing
                cwa.g = Nothing
                cwa.b = Nothing
                cwa.a = Nothing
            End If
        Else
            ' In-memory path: size and resolution come from the existing picture window and its
            ' image, and cbuf(picin) is read directly, so no cwa copy is made.
            wimin = PicshowNew(picin).Wimorg
            himin = PicshowNew(picin).Himorg
            ImInWDpi = PicshowNew(picin).pb1.Image.HorizontalResolution
            ImInHDpi = PicshowNew(picin).pb1.Image.VerticalResolution
            picout = picnum2picmemid_get(Picnumnext)
            If picout < 0 Then
                Return -66
            End If
            '
            sizelimited = getwhout(wimin, himin, wimout, himout)
            rc = picshowNewandRGB(fnimout, wimout, himout, PicSt.outputimage)
            If rc < 0 Then
                Return rc
            End If
            If sizelimited = True Then
                Dim picsizeout As Integer = wimout * himout - 1
                Try
                    cwb.r = Nothing
                    cwb.g = Nothing
                    cwb.b = Nothing
                    cwb.a = Nothing
                    ReDim cwb.r(picsizeout)
                    ReDim cwb.g(picsizeout)
                    ReDim cwb.b(picsizeout)
                    ReDim cwb.a(picsizeout)
                Catch ex As Exception
                    cwb.r = Nothing
                    cwb.g = Nothing
                    cwb.b = Nothing
                    cwb.a = Nothing
                    Call myMsgBox(ex.Message, , APPNAME)
                    Return -65
                End Try
                '
                rc = imsize_limit(cbuf(picin), cwb, wimin, himin, _
                    wimout, himout)
                If rc <> 0 Then
                    Return rc
                End If
                rc = filgenpurp(cwb, _
                    cbuf(picout), wimout, himout, filpar)
                cwb.r = Nothing
                cwb.g = Nothing
                cwb.b = Nothing
                cwb.a = Nothing
                If rc < 0 Then
                    Return rc
                End If
            Else
                rc = filgenpurp(cbuf(picin), _
                     cbuf(picout), wimin, himin, filpar)
                If rc < 0 Then
                    Return rc
                End If
            End If
        End If
        ' A new 32-bit ARGB bitmap of the output size replaces the window's image and is filled
        ' from cbuf(picout).
        Dim Im1out As New Bitmap(wimout, himout, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Im1out.SetResolution(ImInWDpi, ImInHDpi)
        PicshowNew(picout).pb1.Image = Im1out
        rc = imfromargbbuf(PicshowNew(picout).pb1.Image, 0, 0, wimout, himout, cbuf(picout), PicshowNew(picout).argbTranspPb1)
        If rc < 0 Then
            errmsg = "Memory Error at rgbbuf2picobj()"
            Call myMsgBox(errmsg, , APPNAME)
            ' If filling fails, the picture box and the window are disposed and the slot is
            ' cleared before the error is returned.
            PicshowNew(picout).pb1.Dispose()
            PicshowNew(picout).pb1 = Nothing
            PicshowNew(picout).Dispose()
            PicshowNew(picout) = Nothing
            Return rc
        End If
        '
        If frmImrMain.cbImSizeLimit.Checked Then
            ' Val yields 0 for text that is not a number, so an empty or invalid entry falls back
            ' to the input resolution.
            dpi = Val(frmImrMain.tbDpi.Text)
            bmpout = PicshowNew(picout).pb1.Image
            If dpi > 0.0# Then
                bmpout.SetResolution(dpi, dpi)
            Else
                bmpout.SetResolution(ImInWDpi, ImInHDpi)
            End If
        Else
            bmpout = PicshowNew(picout).pb1.Image
            bmpout.SetResolution(ImInWDpi, ImInHDpi)
        End If
        ' With autoimdragdrop set, the window stays hidden; otherwise the picture box and the
        ' window are shown.
        If autoimdragdrop = True Then
        Else
            PicshowNew(picout).pb1.Visible = True
            PicshowNew(picout).Visible = True
        End If
        ' The picture must still be in the outputimage state it was created with; only then is it
        ' promoted to procimage and its id returned.
        ii = PicshowNew(picout).picstate
        If ii <> PicSt.outputimage Then
            errmsg = "picstate: " & ii & " is wrong. check this."
            Call myMsgBox(errmsg, , "filgenpurp_memorfile() of imr")
            Return -3
        End If
        PicshowNew(picout).picstate = PicSt.procimage
        Return picout
    End Function
    'jimsize_limit
    Public Function imsize_limit(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, ByVal win As Integer, ByVal hin As Integer, ByVal wo As Integer, ByVal ho As Integer) As Integer
        '
        Select Case frmImrMain.imSizeLimitType
            ' Fills cbufout with a wo x ho version of cbufin, using the method chosen on the main
            ' form: REDUCE and SUBSAMP scale the whole image, and CENTER cuts a centred window.
            ' Any other type leaves cbufout alone and returns 0, the function's default value.
            Case frmImrMain.ISLTYPE.REDUCE                  'reduce
                imsize_limit = reduce_simple(cbufin, cbufout, win, hin, wo, ho)
            Case frmImrMain.ISLTYPE.SUBSAMP                       'subsamp
                imsize_limit = reduce_subsamp(cbufin, cbufout, win, hin, wo, ho)
            Case frmImrMain.ISLTYPE.CENTER                       'center
                ' The centre offset rounds half up: with win 1001 and wo 800, (1001 - 800 + 1) \ 2
                ' = 101, leaving 101 columns on the left and 100 on the right.
                Dim xin As Integer = (win - wo + 1) \ 2
                Dim yin As Integer = (hin - ho + 1) \ 2
                ' The copy stops at the first plane with a negative status; the alpha copy's
                ' status is returned as is.
                imsize_limit = imr_roibyte(cbufin.r(0), cbufout.r(0), win, hin, xin, yin, wo, ho)
                If imsize_limit < 0 Then Return imsize_limit
                imsize_limit = imr_roibyte(cbufin.g(0), cbufout.g(0), win, hin, xin, yin, wo, ho)
                If imsize_limit < 0 Then Return imsize_limit
                imsize_limit = imr_roibyte(cbufin.b(0), cbufout.b(0), win, hin, xin, yin, wo, ho)
                If imsize_limit < 0 Then Return imsize_limit
                imsize_limit = imr_roibyte(cbufin.a(0), cbufout.a(0), win, hin, xin, yin, wo, ho)
        End Select
    End Function
    'jcbuf_roi
    Public Function cbuf_roi(ByRef cbufin As ARGBBUF, ByRef cbufout As ARGBBUF, ByVal win As Integer, ByVal hin As Integer, ByVal xin As Integer, ByVal yin As Integer, ByVal wout As Integer, ByVal hout As Integer) As Integer
        '
        cbuf_roi = imr_roibyte(cbufin.r(0), cbufout.r(0), win, hin, xin, yin, wout, hout)
        ' Copies the same window from all four planes in r, g, b, a order and stops at the first
        ' negative status; the result is the last status obtained.
        If cbuf_roi < 0 Then Return cbuf_roi
        cbuf_roi = imr_roibyte(cbufin.g(0), cbufout.g(0), win, hin, xin, yin, wout, hout)
        If cbuf_roi < 0 Then Return cbuf_roi
        cbuf_roi = imr_roibyte(cbufin.b(0), cbufout.b(0), win, hin, xin, yin, wout, hout)
        If cbuf_roi < 0 Then Return cbuf_roi
        cbuf_roi = imr_roibyte(cbufin.a(0), cbufout.a(0), win, hin, xin, yin, wout, hout)
        If cbuf_roi < 0 Then Return cbuf_roi
    End Function
    'jimrimbufcopy
    Public Function imrimbufcopy(ByVal bufin As ARGBBUF, ByVal bufout As ARGBBUF, ByVal win As Integer, ByVal hin As Integer) As Integer
        ' Copies whole planes with a window at 0,0 of the full input size, one plane after another
        ' until one fails. The planes are arrays, so the copies land in the caller's arrays even
        ' though the buffers are passed ByVal.
        Dim rc, wpic, hpic As Integer
        wpic = win
        hpic = hin
        rc = imr_roibyte(bufin.r(0), bufout.r(0), win, hin, 0, 0, wpic, hpic)
        If rc >= 0 Then
            rc = imr_roibyte(bufin.g(0), bufout.g(0), win, hin, 0, 0, wpic, hpic)
            If rc >= 0 Then
                rc = imr_roibyte(bufin.b(0), bufout.b(0), win, hin, 0, 0, wpic, hpic)
                If rc >= 0 Then
                    rc = imr_roibyte(bufin.a(0), bufout.a(0), win, hin, 0, 0, wpic, hpic)
                End If
            End If
        End If
        imrimbufcopy = rc
    End Function
    'jimrRotate
    Public Function imrRotate(ByVal d As Double, ByVal w As Integer, ByVal h As Integer, ByVal buf As ARGBBUF) As Integer
        ' Dispatches on the angle with a tolerance of 1e-10 either side: 90, 180 and 270 call the
        ' rotations, -90 calls imr_rotateh and -180 calls imr_rotatev. Any other angle, including
        ' 0, returns -1 without touching the planes.
        Dim rc As Integer
        If d < 90.0000000001 And d > 89.9999999999 Then
            rc = imr_rotate90(w, h, buf.r(0), buf.g(0), buf.b(0), buf.a(0))
        ElseIf d < 180.0000000001 And d > 179.9999999999 Then
            rc = imr_rotate180(w, h, buf.r(0), buf.g(0), buf.b(0), buf.a(0))
        ElseIf d < 270.0000000001 And d > 269.9999999999 Then
            rc = imr_rotate270(w, h, buf.r(0), buf.g(0), buf.b(0), buf.a(0))
        ElseIf d < -89.9999999999 And d > -90.0000000001 Then
            rc = imr_rotateh(w, h, buf.r(0), buf.g(0), buf.b(0), buf.a(0))
        ElseIf d < -179.9999999999 And d > -180.0000000001 Then
            rc = imr_rotatev(w, h, buf.r(0), buf.g(0), buf.b(0), buf.a(0))
        ElseIf d >= 0.0# Then
            rc = -1
        Else
            rc = -1
        End If
        imrRotate = rc
    End Function
    Public Function imrRotateArbit(ByVal deg As Double, ByVal vcol As Integer, _
                    ByVal win As Integer, ByVal hin As Integer, ByVal bufin As ARGBBUF, _
                    ByVal wout As Integer, ByVal hout As Integer, ByVal bufout As ARGBBUF) As Integer
        Dim rc As Integer
        rc = imr_rotatearbit(deg, vcol, _
                                  win, hin, bufin.r(0), bufin.g(0), bufin.b(0), bufin.a(0), _
                                  wout, hout, bufout.r(0), bufout.g(0), bufout.b(0), bufout.a(0))
        imrRotateArbit = rc
    End Function
    'jimrwhitebalance
    Public Function imrwhitebalance(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByVal w As Integer, ByVal h As Integer) As Integer
        ' Builds red and blue correction factors scaled by 1024 relative to green, taken from
        ' either the colour temperature values or the picked pixel values stored on the main form.
        ' It applies them to r, g and b, then copies alpha unless the status is negative.
        Dim rc As Integer
        Dim rcorrx1024, bcorrx1024, wh As Integer
        ' Reading the buffer first shows any message left from an earlier call before this
        ' operation can add its own.
        Dim errormsg As String = imrdllmsgread()
        Dim wbtype As Integer
        If errormsg <> "" Then
            Call myMsgBox(errormsg, , APPNAME + ": error message stored")
        End If
        With frmImrMain
            If .rbCorrection.Checked = True Then
                wbtype = 1
            Else
                wbtype = 2
            End If
            If .rbColorTemp.Checked = True Then
                ' A rounded ratio times 1024, computed in Long because of the &H400L literal: r
                ' 512 and g 1024 give (524288 + 512) \ 1024 = 512, which is half of green.
                rcorrx1024 = (.rWBTem1024 * &H400L + .gWBTem1024 \ 2L) \ .gWBTem1024
                bcorrx1024 = (.bWBTem1024 * &H400L + .gWBTem1024 \ 2L) \ .gWBTem1024
            Else
                rcorrx1024 = (.rWBPix1024 * &H400L + .gWBPix1024 \ 2L) \ .gWBPix1024
                bcorrx1024 = (.bWBPix1024 * &H400L + .gWBPix1024 \ 2L) \ .gWBPix1024
            End If
        End With
        ' The native call takes the pixel count, not the width and height.
        wh = w * h
        ' The factors are kept at 1 or more, so a black pick or a ratio that rounds to 0 never
        ' passes 0 to the native call.
        If rcorrx1024 < 1 Then
            rcorrx1024 = 1
        End If
        If bcorrx1024 < 1 Then
            bcorrx1024 = 1
        End If
        rc = imr_whitebalance(wbtype, cin.r(0), cin.g(0), cin.b(0), cout.r(0), cout.g(0), cout.b(0), _
            wh, rcorrx1024, bcorrx1024)
        ' Any nonzero status shows a generic message, but only a negative one skips the alpha copy
        ' below.
        If rc Then
            If cultureCur = "ja-JP" Then
                Call myMsgBox("ホワイトバランス処理エラー", , APPNAME)
            Else
                Call myMsgBox("White Balance Process Error", , APPNAME)
            End If
        End If
        errormsg = imrdllmsgread()
        If Not errormsg = "" Then
            Call myMsgBox(errormsg, , APPNAME)
        End If
        If rc < 0 Then Return rc
        '
        rc = imr_roibyte(cin.a(0), cout.a(0), w, h, 0, 0, w, h)
        Return rc
    End Function
    'jimrcolorTemp2rgb
    Public Function imrcolorTemp2rgb(ByVal ctempK As Integer, ByRef rx1024 As Integer, ByRef gx1024 As Integer, ByRef bx1024 As Integer) As Integer
        ' Clamps the temperature to the range of the nudColorTemp control before asking the
        ' library for r, g and b values scaled by 1024.
        If ctempK < frmImrMain.nudColorTemp.Minimum Then
            ctempK = frmImrMain.nudColorTemp.Minimum
        ElseIf ctempK > frmImrMain.nudColorTemp.Maximum Then
            ctempK = frmImrMain.nudColorTemp.Maximum
        End If
        imrcolorTemp2rgb = imr_colortemp2rgb(ctempK, rx1024, gx1024, bx1024)
    End Function
    'jimrPixValAv
    Public Function imrpixvalav(ByVal pixnum As Integer, ByRef cin As ARGBBUF, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Integer
        ' Sets the main form's picked-pixel white balance values from either the whole-image
        ' average (pixnum 0) or a sum over a small pattern of pixels around x, y. Red and blue are
        ' stored as ratios to green scaled by 1024, with green fixed at 1024. All three channels
        ' are summed over the same pixels, so the sample count cancels and the sums need no
        ' division. Returns the average's status, 0 for the pattern cases, or -1 for a point
        ' outside the image.
        Dim rav, gav, bav, r, g, b, wh, rc, yv, j, i, tmp As Integer
        Dim r1, g1 As Double
        '
        Static flag As Boolean
        ' bo1 is built once, guarded by the static flag, and maps each value from 0 to 255 to
        ' linear light; it has 257 slots, of which 0 to 255 are filled.
        Static bo1(256) As Byte
        '
        If flag = False Then
            For i = 0 To 255
                r1 = i
                r1 /= 255.0#
                ' Above 0.0812, the value is undone with ((v + 0.099) / 1.099)^(1/0.45); at or
                ' below it, the value is divided by 4.5. For example, 10 gives 10/255/4.5*255 =
                ' 2.22, stored as Int(2.72) = 2, while 255 stays 255.
                If r1 > 0.0812 Then
                    g1 = ((r1 + 0.099) / (1.099)) ^ (1 / 0.45)
                Else
                    g1 = r1 / 4.5
                End If
                bo1(i) = Int(g1 * 255.0# + 0.5)
            Next i
            flag = True
        End If
        '
        If pixnum = 0 Then           'average
            wh = w * h
            rc = imr_imgrgbav(cin.r(0), cin.g(0), cin.b(0), wh, rav, gav, bav)
            If rc < 0 Then Return rc
        Else
            ' The pattern cases need x, y inside the image; neighbours that fall outside are
            ' mirrored back in by getithpix and ijwithinim.
            If (x < 0) Or (y < 0) Or (x >= w) Or (y >= h) Then Return -1
            rav = 0
            gav = 0
            bav = 0
            ' Any pixnum not listed leaves the sums at 0, and the clamps below turn that into
            ' factors of 1024.
            Select Case pixnum
                Case 1
                    tmp = y * w + x
                    rav = bo1(CType(cin.r(tmp), Integer))
                    gav = bo1(CType(cin.g(tmp), Integer))
                    bav = bo1(CType(cin.b(tmp), Integer))
                ' Five samples: the pixel and its four direct neighbours.
                Case 5
                    i = x
                    j = y - 1
                    tmp = getithpix(i, j, w, h)
                    rav = bo1(CType(cin.r(tmp), Integer)) + rav
                    gav = bo1(CType(cin.g(tmp), Integer)) + gav
                    bav = bo1(CType(cin.b(tmp), Integer)) + bav
                    For i = x - 1 To x + 1
                        j = y
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                    Next i
                    i = x
                    j = y + 1
                    tmp = getithpix(i, j, w, h)
                    rav = bo1(CType(cin.r(tmp), Integer)) + rav
                    gav = bo1(CType(cin.g(tmp), Integer)) + gav
                    bav = bo1(CType(cin.b(tmp), Integer)) + bav
                ' 9 is the 3 x 3 block; 13 adds the four pixels two steps away along the axes, 17
                ' adds the four at (±3, ±2), and 21 adds the four at (±2, ±3), so each step grows
                ' the sample by four pixels.
                Case 9, 13, 17, 21
                    For j = y - 1 To y + 1
                        yv = ijwithinim(j, h)
                        For i = x - 1 To x + 1
                            tmp = ijwithinim(i, w)
                            tmp = yv * w + tmp
                            rav = bo1(CType(cin.r(tmp), Integer)) + rav
                            gav = bo1(CType(cin.g(tmp), Integer)) + gav
                            bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        Next i
                    Next j
                    If pixnum >= 13 Then
                        i = x
                        j = y - 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x - 2
                        j = y
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x + 2
                        j = y
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x
                        j = y + 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                    End If
                    If pixnum >= 17 Then
                        i = x - 3
                        j = y - 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x + 3
                        j = y - 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x - 3
                        j = y + 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x + 3
                        j = y + 2
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                    End If
                    If pixnum = 21 Then             '21
                        i = x - 2
                        j = y - 3
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x + 2
                        j = y - 3
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x - 2
                        j = y + 3
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        i = x + 2
                        j = y + 3
                        tmp = getithpix(i, j, w, h)
                        rav = bo1(CType(cin.r(tmp), Integer)) + rav
                        gav = bo1(CType(cin.g(tmp), Integer)) + gav
                        bav = bo1(CType(cin.b(tmp), Integer)) + bav
                    End If
                ' 25 is the full 5 x 5 block.
                Case 25
                    For j = y - 2 To y + 2
                        yv = ijwithinim(j, h)
                        For i = x - 2 To x + 2
                            tmp = ijwithinim(i, w)
                            tmp = yv * w + tmp
                            rav = bo1(CType(cin.r(tmp), Integer)) + rav
                            gav = bo1(CType(cin.g(tmp), Integer)) + gav
                            bav = bo1(CType(cin.b(tmp), Integer)) + bav
                        Next i
                    Next j
            End Select
        End If
        With frmImrMain
            ' Sums of 0 are raised to 1, so the division by gav cannot fail and no ratio comes out
            ' as 0.
            If rav = 0 Then
                rav = 1
            End If
            If gav = 0 Then
                gav = 1
            End If
            If bav = 0 Then
                bav = 1
            End If
            ' A rounded ratio to green: sums of r 300 and g 600 give (307200 + 300) \ 600 = 512.
            .rWBPix1024 = (rav * &H400 + gav \ 2) \ gav
            .gWBPix1024 = 1024
            .bWBPix1024 = (bav * &H400 + gav \ 2) \ gav
            .setWB_lblcol(.rWBPix1024, .gWBPix1024, .bWBPix1024)
            g = .gWBPix1024
            r = .rWBPix1024
            b = .bWBPix1024
            ' Red and blue are then limited to the range 1 to g * 1024, which is 1048576 with
            ' green at 1024; the label above was set before this limit.
            If r > g * 1024 Then
                .rWBPix1024 = g * 1024
            ElseIf r < 1 Then
                .rWBPix1024 = 1
            End If
            If b > g * 1024 Then
                .bWBPix1024 = g * 1024
            ElseIf b < 1 Then
                .bWBPix1024 = 1
            End If
        End With
        imrpixvalav = rc
    End Function
    ''' <summary>
    ''' Mirrors a coordinate into 0..w-1: with w 10, -2 becomes 2, 10 becomes 9 and 11 becomes 8. It
    ''' reflects only once, so the result stays in range only while the overshoot is smaller than w;
    ''' the patterns above reach up to 3 pixels out.
    ''' </summary>
    Private Function ijwithinim(ByVal i As Integer, ByVal w As Integer) As Integer
        If i < 0 Then
            ijwithinim = (-i)
        ElseIf i < w Then
            ijwithinim = i
        Else
            ijwithinim = (w * 2 - i - 1)
        End If
    End Function

    ''' <summary>
    ''' Returns the row-major index of the pixel at column i, row j after mirroring both into the
    ''' image; the parameters have no declared type and are converted on use.
    ''' </summary>
    Private Function getithpix(ByVal i, ByVal j, ByVal w, ByVal h) As Integer
        Dim v1 As Integer = ijwithinim(j, h)
        getithpix = v1 * w + ijwithinim(i, w)
    End Function
    'jimrSwapCbuf2toCbuf1
    Public Function imrSwapCbuf2toCbuf1(ByRef cbuf2 As ARGBBUF, ByVal w2 As Integer, ByVal h2 As Integer, ByRef cbuf1 As ARGBBUF, ByVal w1 As Integer, ByVal h1 As Integer, ByVal x1 As Integer, ByVal y1 As Integer) As Integer
        imrSwapCbuf2toCbuf1 = imr_swapcbuf2tocbuf1(cbuf2.r(0), cbuf2.g(0), cbuf2.b(0), cbuf2.a(0), w2, h2, _
                             cbuf1.r(0), cbuf1.g(0), cbuf1.b(0), cbuf1.a(0), w1, h1, x1, y1)
    End Function
    'jimrCbuf2toCbuf1
    Public Function imrCbuf2toCbuf1(ByRef cbuf2 As ARGBBUF, ByVal w2 As Integer, ByVal h2 As Integer, ByRef cbuf1 As ARGBBUF, ByVal w1 As Integer, ByVal h1 As Integer, ByVal x1 As Integer, ByVal y1 As Integer) As Integer
        ' Places the w2 x h2 planes of cbuf2 into the w1 x h1 cbuf1 at x1, y1; im2icofile uses
        ' this to centre the scaled icon image.
        imrCbuf2toCbuf1 = imr_cbuf2tocbuf1(cbuf2.r(0), cbuf2.g(0), cbuf2.b(0), cbuf2.a(0), w2, h2, _
                             cbuf1.r(0), cbuf1.g(0), cbuf1.b(0), cbuf1.a(0), w1, h1, x1, y1)
    End Function
    'imrCol2Col
    Function imrCol2Col(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByRef corg As ARGBBUF, ByVal w As Integer, ByVal h As Integer, ByRef c2cpar As C2CPAR) As Integer
        ' Passes input, output and corg planes, all w x h, together with c2cpar by reference.
        imrCol2Col = imr_col2col(cin.r(0), cin.g(0), cin.b(0), cin.a(0), _
                        cout.r(0), cout.g(0), cout.b(0), cout.a(0), _
                        corg.r(0), corg.g(0), corg.b(0), corg.a(0), _
                        w, h, c2cpar)
    End Function
    ''' <summary>
    ''' COLSEA arrives by value, so the native call sees this method's copy and the caller's value
    ''' stays unchanged.
    ''' </summary>
    Function imrC2CSwell(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByRef corg As ARGBBUF, ByVal w As Integer, ByVal h As Integer, ByVal csea As COLSEA) As Integer
        imrC2CSwell = imr_c2cswell(cin.r(0), cin.g(0), cin.b(0), cin.a(0), _
                        cout.r(0), cout.g(0), cout.b(0), cout.a(0), _
                        corg.r(0), corg.g(0), corg.b(0), corg.a(0), _
                        w, h, csea)
    End Function
    Function imrC2CInverse(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByRef corg As ARGBBUF, ByVal w As Integer, ByVal h As Integer, ByVal csea As COLSEA) As Integer
        imrC2CInverse = imr_c2cinverse(cin.r(0), cin.g(0), cin.b(0), cin.a(0), _
                        cout.r(0), cout.g(0), cout.b(0), cout.a(0), _
                        corg.r(0), corg.g(0), corg.b(0), corg.a(0), _
                        w, h, csea)
    End Function
    Function imrC2CShrink(ByRef cin As ARGBBUF, ByRef cout As ARGBBUF, ByVal w As Integer, ByVal h As Integer, ByVal csea As COLSEA) As Integer
        imrC2CShrink = imr_c2cshrink(cin.r(0), cin.g(0), cin.b(0), cin.a(0), _
            cout.r(0), cout.g(0), cout.b(0), cout.a(0), w, h, csea)
    End Function
    'jimrStatCol
    Public Function imrStatCol(ByVal ncol As Integer, ByRef c4stat As ARGBBUF, ByRef statcol As STATCOLSTR) As Integer
        ' Only the r, g and b planes are passed; ncol goes to the native side as given.
        imrStatCol = imr_statcol(ncol, c4stat.r(0), c4stat.g(0), c4stat.b(0), statcol)
    End Function
    ''' <summary>
    ''' Both images are addressed by LockBits pointers with their own strides; pal is passed from
    ''' element 0, and npaltransp returns through ByRef.
    ''' </summary>
    Public Function imr32from8bitIm(ByVal bit32imp As IntPtr, ByVal sride32 As Integer, ByVal w As Integer, ByVal h As Integer, ByRef pal() As Integer, ByRef npaltransp As Integer, ByVal bit8imp As IntPtr, ByVal sride8 As Integer) As Integer
        Dim rc As Integer
        rc = imr_32from8bitim(bit32imp, sride32, w, h, pal(0), npaltransp, bit8imp, sride8)
        imr32from8bitIm = rc
    End Function
    Public Function imr32to8bitIm(ByVal bit32imp As IntPtr, ByVal sride32 As Integer, ByVal w As Integer, ByVal h As Integer, ByRef pal() As Integer, ByRef npaltotal As Integer, ByVal bit8imp As IntPtr, ByVal sride8 As Integer, ByVal nvshift As Integer) As Integer
        Dim rc As Integer
        rc = imr_32to8bitim(bit32imp, sride32, w, h, pal(0), npaltotal, bit8imp, sride8, nvshift)
        imr32to8bitIm = rc
    End Function

    ''' <summary>
    ''' Writes an image as an icon file. It scales the image to fit a square of 64, 48, 32 or 16
    ''' pixels while keeping its aspect ratio, centres it on a square canvas with a transparent
    ''' fill, copies that into a 32-bit bitmap and hands the locked pixels to imr_im2icofile.
    ''' Returns -1 for a missing image or name, -65 when an allocation fails, otherwise the status
    ''' of the final native call.
    ''' </summary>
    Public Function im2icofile(ByRef im As Image, ByVal fn As String) As Integer
        Dim imicoarg As BGRACOL
        Dim cbo, cbt1, cbt2 As ARGBBUF
        Dim himo, himt As Integer
        Dim rc As Integer
        Dim bmp As Bitmap
        Dim imdata As BitmapData
        Dim imtopp As IntPtr
        Dim imsquare As Integer
        Dim wimo, wimt, pic2size As Integer
        '
        If im Is Nothing Or fn = "" Then
            Call myMsgBox("im2icofile() argument error", , APPNAME)
            Return -1
        End If
        '
        wimt = im.Width
        himt = im.Height
        '
        imsquare = Math.Max(wimt, himt)
        ' The square side is the largest of 64, 48, 32 and 16 that does not exceed the longer
        ' edge; an image under 16 pixels keeps its size here and is centred on a 16 x 16 canvas
        ' below.
        If imsquare >= 64 Then
            imsquare = 64
        ElseIf imsquare >= 48 Then
            imsquare = 48
        ElseIf imsquare >= 32 Then
            imsquare = 32
        ElseIf imsquare >= 16 Then
            imsquare = 16
        End If
        ' The longer edge takes the square size and the other edge is scaled with rounding: 200 x
        ' 100 gives 64 and (100 * 64 + 100) \ 200 = 32.
        If wimt >= himt Then
            wimo = imsquare
            himo = (himt * wimo + wimt \ 2) \ wimt
        Else
            himo = imsquare
            wimo = (wimt * himo + himt \ 2) \ himt
        End If
        If wimo < 1 Then wimo = 1
        If himo < 1 Then himo = 1
        ' A 10 x 5 image keeps its 10 x 5 size and lands at ((16 - 10) \ 2, (16 - 5) \ 2) = (3, 5)
        ' on the 16 x 16 canvas.
        If imsquare < 16 Then
            imsquare = 16
        End If
        ' cbt1 holds the full-size image, cbt2 the scaled one and cbo the square canvas.
        Dim picEnd As Integer = wimt * himt - 1
        Try
            cbt1.a = New Byte(picEnd) {}
            cbt1.r = New Byte(picEnd) {}
            cbt1.g = New Byte(picEnd) {}
            cbt1.b = New Byte(picEnd) {}
        Catch ex As Exception
            cbt1.r = Nothing
            cbt1.g = Nothing
            cbt1.b = Nothing
            cbt1.a = Nothing
            Call myMsgBox(ex.Message, , APPNAME)
            Return -65
        End Try
        '
        Dim picsizeout As Integer = wimo * himo - 1
        Try
            cbt2.a = New Byte(picsizeout) {}
            cbt2.r = New Byte(picsizeout) {}
            cbt2.g = New Byte(picsizeout) {}
            cbt2.b = New Byte(picsizeout) {}
        Catch ex As Exception
            cbt2.r = Nothing
            cbt2.g = Nothing
            cbt2.b = Nothing
            cbt2.a = Nothing
            cbt1.r = Nothing
            cbt1.g = Nothing
            cbt1.b = Nothing
            cbt1.a = Nothing
            Call myMsgBox(ex.Message, , APPNAME)
            Return -65
        End Try
        '
        rc = im2argbbuf(im, 0, 0, wimt, himt, cbt1, imicoarg)
        ' Subsamples the full-size cbt1 into wimo x himo in cbt2; imicoarg now holds the
        ' transparency colour returned by im2argbbuf.
        rc = reduce_subsamp(cbt1, cbt2, wimt, himt, wimo, himo)
        '　画像は長方形ないし正方形であるが、アイコンは正方形であるため
        'その資源となる小画像も正方形でなければならない
        'ために、正方形画像を作っておく必要がある。
        pic2size = imsquare * imsquare - 1
        Dim btr, btg, btb As Byte
        ' In either branch below, the canvas alpha is 0, so the area around the centred image is
        ' transparent.
        Dim bta As Byte = imicoarg.a    '0以外なら透明は背景色
        If bta = 0 Then                  '0は表で最透明。もっと透明の場合はbackcolor
            btr = imicoarg.r
            btg = imicoarg.g
            btb = imicoarg.b
        Else                              'それ以外は背景不透明
            bta = 0
            btr = 0
            btg = 0
            btb = 0
        End If
        '
        Try
            cbo.a = New Byte(pic2size) {}
            cbo.r = New Byte(pic2size) {}
            cbo.g = New Byte(pic2size) {}
            cbo.b = New Byte(pic2size) {}
        Catch ex As Exception
            cbo.a = Nothing
            cbo.r = Nothing
            cbo.g = Nothing
            cbo.b = Nothing
            Call myMsgBox(ex.Message, , APPNAME)
            Return -65
        End Try
        For i As Integer = 0 To pic2size
            cbo.a(i) = bta
            cbo.r(i) = btr
            cbo.g(i) = btg
            cbo.b(i) = btb
        Next i
        ' The centring offsets are half the size difference, rounded down.
        Call imrCbuf2toCbuf1(cbt2, wimo, himo, cbo, _
            imsquare, imsquare, (imsquare - wimo) \ 2, (imsquare - himo) \ 2)
        '
        bmp = New System.Drawing.Bitmap(imsquare, imsquare, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        rc = imfromargbbuf(bmp, 0, 0, imsquare, imsquare, cbo, imicoarg)
        ' Locking as 32bpp ARGB gives imr_im2icofile a pointer to the pixel rows and their stride;
        ' the bitmap is unlocked right after the call and then disposed.
        imdata = bmp.LockBits(New Rectangle(0, 0, imsquare, imsquare), _
            Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        imtopp = imdata.Scan0()
        rc = imr_im2icofile(imtopp, imdata.Stride(), imsquare, imsquare, fn)
        bmp.UnlockBits(imdata)
        bmp.Dispose()
        cbt1.a = Nothing
        cbt1.r = Nothing
        cbt1.g = Nothing
        cbt1.b = Nothing
        cbt2.a = Nothing
        cbt2.r = Nothing
        cbt2.g = Nothing
        cbt2.b = Nothing
        cbo.a = Nothing
        cbo.r = Nothing
        cbo.g = Nothing
        cbo.b = Nothing
        Return rc
    End Function

    ''' <summary>
    ''' Hands the bitmap's locked pixels to imr_gradatearea together with colours c1 and c2, the
    ''' three points and a coltype derived from the two flags.
    ''' </summary>
    Public Sub imrGradateArea(ByRef imbmp As Bitmap, ByVal aonly1 As Boolean, ByVal c1 As BGRACOL, ByVal aonly2 As Boolean, ByVal c2 As BGRACOL, _
                              ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, _
                              ByVal x3 As Integer, ByVal y3 As Integer)
        Dim coltype, rc, wim, him As Integer
        Dim imbmpdata As BitmapData
        Dim pbout As IntPtr
        wim = imbmp.Width
        him = imbmp.Height
        ' The two flags fold into coltype 0 to 3: both set gives 0, only aonly2 gives 1, only
        ' aonly1 gives 2 and neither gives 3, that is 2 when aonly2 is clear plus 1 when aonly1 is
        ' clear.
        If aonly2 = True Then
            If aonly1 = True Then
                coltype = 0
            Else
                coltype = 1
            End If
        Else
            If aonly1 = True Then
                coltype = 2
            Else
                coltype = 3
            End If
        End If
        '
        imbmpdata = imbmp.LockBits(New Rectangle(0, 0, wim, him), _
                Imaging.ImageLockMode.ReadWrite, _
                Imaging.PixelFormat.Format32bppArgb)
        ' The native call writes into the locked 32bpp ARGB memory at Scan0 using its stride;
        ' UnlockBits afterwards commits those writes to the bitmap.
        pbout = imbmpdata.Scan0()
        rc = imr_gradatearea(pbout, imbmpdata.Stride, wim, him, coltype, c1, c2, x1, y1, x2, y2, x3, y3)
        imbmp.UnlockBits(imbmpdata)
    End Sub

End Module
