' Holds the state of a picture-display form: the position and size of the main picture box pb1, up
' to eleven overlay picture boxes pb2 with their z-order and placement, and the zoom, sampling and
' display-window values. It also keeps the rectangle selection, transparency colours and
' mouse-drag flags. The constructor builds the designer controls, and Dispose releases the
' component container before the base form.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Convert

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form

    'frmMainim.vb with imrGraphicModule.vb

    'Windows ƒtƒH[ƒ€ ƒfƒU[ƒiƒT[‚Åg—p‚³‚ê‚Ü‚·
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers that name these menu items in a Handles clause bind to their
    ''' events.
    ''' </summary>
    Friend WithEvents ZoomEighthPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransparentPb1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteImfromClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateArbitraryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Public Wimorg As Integer
    Public Himorg As Integer
    Public WHimorg As Integer
    Public pb1Left As Integer
    Public pb1Top As Integer
    Public pb1Width As Integer
    Public pb1Height As Integer
    Public tempLeft As Integer
    Public tempTop As Integer
    Public pathname As String
    Public picname As String
    ''' <summary>
    ''' picnum and picmemid start at -1 rather than the Integer default of 0.
    ''' </summary>
    Public picnum As Integer = -1
    Public picmemid As Integer = -1
    Public picstate As Integer
    Public metext As String
    Public BMP24or32bits As Integer

    Private FrameWidth2, MarginWidth2, Wformmin, Wformmax, Hformmin, Hformmax As Integer
    Private picshowresize_exit1, picshowresize_exit2 As Boolean
    Private isLeftMousebtnDownPB1 As Boolean
    Private isLeftMousebtnDownPB2i As Boolean
    Private isRightMousebtnDownPB1 As Boolean
    Private isRightMousebtnDownPB2i As Boolean
    Private xMdown, yMdown, pb1leftMdown, pb1topMdown As Integer
    Private xpb1RightMdowninPanel1, ypb1RightMdowninPanel1 As Integer
    Private xMdown2, yMdown2, pb2leftMdown, pb2topMdown As Integer  '2011.7.6
    Private pb1leftmin, pb1topmin, pb1leftmax, pb1topmax As Integer
    Public PixvalnewON As Boolean = False
    Public pixvalshownpicSTOP As Boolean = False
    Private terminatedON, ppbe1Running As Boolean
    Private pb1PaintCount, DzoomKeepCounter, pb1LeftOrg, pb1TopOrg, xs0, ys0, wReducedPb1, hReducedPb1 As Integer
    Private pb1Imformd, pb1Imform As Image

    ''' <summary>
    ''' Both pb2 paint counters start at -1 instead of 0.
    ''' </summary>
    Private pb2_paint_init As Integer = -1
    Private pb2_paint_doing As Integer = -1
    Public pb2id_curMMove As Integer
    Public pb2id_curMDown As Integer
    ''' <summary>
    ''' VB array declarations give the upper bound, so every array sized with PB2MAX = 10 has 11
    ''' elements, indices 0 through 10.
    ''' </summary>
    Private Const PB2MAX As Integer = 10
    ''' <summary>
    ''' Declaring the array creates no PictureBox; each element stays Nothing until one is assigned.
    ''' </summary>
    Public pb2(PB2MAX) As PictureBox
    ''' <summary>
    ''' The trailing As Integer applies to all three names, so the two z-order tables are 11-element
    ''' arrays and pb2Zordernum is a single Integer.
    ''' </summary>
    Public pb2ZorderfromPb2id(PB2MAX), pb2Zorder2pb2id(PB2MAX), pb2Zordernum As Integer
    Public pb1_isActive As Boolean
    Public pb2inpb1(PB2MAX), pb2iminpb1im(PB2MAX) As PB2LEFTTOP
    Public pb2ltwh(PB2MAX), pb2imshown(PB2MAX) As LTWH
    Public pb2pathname(PB2MAX) As String
    Private pb2startLeft, pb2startTop As Integer
    Private pb1roiforPb2fixON As Boolean
    Private pb1imroiPb2fix_x, pb1imroiPb2fix_y, pb1imroiPb2fix_w, pb1imroiPb2fix_h As Integer
    Private cbuf_pb1imroi_backup As ARGBBUF
    Private alpha_pb1imroi_backup As BGRACOL

    ''' <summary>
    ''' pb1disp_zoom starts at 1 while pb1zm starts at 0.
    ''' </summary>
    Public pb1disp_zoom As Integer = 1
    Public pb1zm As Integer = 0
    Public xsamp, ysamp As Integer  'Sampling interval
    Public Xulmin, Yulmin, Xulmax, Yulmax, Xrclick, Yrclick, xim1mouse, yim1mouse As Integer
    Private strzoom As String
    Private imSave_priv As Integer
    Public xDisp As Integer 'x of upper left of display window in original image
    Public yDisp As Integer 'y  *
    Public wDisp As Integer 'width of display
    Public hDisp As Integer 'height  *
    Public xRect, yRect, wRect, hRect As Integer
    Public xywhRectDispON As Boolean ' ‹éŒ`•`‰æãŒÀON
    Public xywhRectFixedOK As Boolean
    Public rectMouseChangeON As Boolean
    Public argbTranspPb2(PB2MAX) As BGRACOL
    Public argbTranspPb1 As BGRACOL
    Private palettepb1 As System.Drawing.Imaging.ColorPalette
    Public imTrimmingForSaveOrNewImON As Boolean
    Public pb1RotatedON As Boolean = False
    Public pb1DispMemRefreshON As Boolean = False
    Public pb1DrawLeftClickDownON As Boolean = False
    Private GetNewpb1LeftTopON As Boolean = False
    Private CancelContextMenuStrip2ON As Boolean
    Private pb1ImReduced As System.Drawing.Image

    ''' <summary>
    ''' Frees a GDI object through its handle and returns nonzero on success.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' InitializeComponent must run first so the designer-created controls exist before any other
    ''' code uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'ƒƒ‚: ˆÈ‰º‚ÌƒvƒƒV[ƒWƒƒ‚Í Windows ƒtƒH[ƒ€ ƒfƒU[ƒiƒT[‚ð•K—v‚Æ‚µ‚Ü‚·B
    'Windows ƒtƒH[ƒ€ ƒfƒU[ƒiƒT[‚ðg—p‚µ‚Ä‹““®‚³‚¹‚é‚±‚Æ‚Í‚Å‚«‚Ü‚·B
    ' ƒR[ƒhƒGƒfƒBƒ^‚ðŽg—p‚µ‚Ä•ÏX‚µ‚Ä‚­‚¾‚³‚¢B
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the components throws.
        Try
            ' disposing is False on the finalizer path, so the components are released only on
            ' explicit disposal, and only if the container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
