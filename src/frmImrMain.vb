' Declares the designer-attributed half of the main form: its state for image processing,
' grayscale adjustment, white balance and screen capture, and the WithEvents fields that hold the
' form's menu items, dialogs and input controls. The constructor only calls InitializeComponent,
' so the field initialisers and the language defaults set all other starting state. Dispose
' releases the component container before handing off to the base form. These fields are members
' of the partial class frmImrMain, so any change to their type, default or visibility reaches all
' of its code.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts True, unlike the other Boolean fields here, which start False by default.
    ''' </summary>
    Private exit_notate_imoutfn As Boolean = True
    ''' <summary>
    ''' Public, so code outside the form can read or set it; starts False.
    ''' </summary>
    Public imrPROCSTOP As Boolean
    Private imrInitFalse As Boolean

    '==============================
    ' imrImage define
    '==============================
    '==================================
    Public imProcType As IPTYPE
    Public imSizeLimitType As ISLTYPE
    Private lic As imrLICENSE
    Private ipp As imrPROCPAR


    '=========================================
    ' used for refining final image options 
    '=========================================
    Public ipDef As imrPROC, ipCur As imrPROC
    Private imoutfnautodefault As imrIMOUTFNAUTODEFAULT

    '======================================
    '     procedure management
    '======================================
    Public procstep As imrPROCSTEP


    ''' <summary>
    ''' Starts as Nothing, not an empty string, until something assigns it.
    ''' </summary>
    Private imfileinfo_priv As String

    '=======================================================================
    '       for dragging and droping start of processing button
    '=======================================================================

    '============================
    '    grayscale adjustments
    '============================
    Private GainSel As Integer
    Private gpar As imrDLLcallModule.CGAINPAR
    Private DynRngOffOnAuto As Integer ' off by default *************
    Private DivisorForLap7x7filter As Integer


    Private btnStopDragDropProcPos As myXY, cbProcLevelPos As myXY

    '================================================
    '   whitebalance
    '================================================
    Private RCorrx1024 As Integer, BCorrx1024 As Integer
    ''' <summary>
    ''' Public and starting False, so other code can read or toggle it.
    ''' </summary>
    Public WBClickON As Boolean
    Private wbdefault As priviRiaDefault

    ''' <summary>
    ''' Three public values with the r, g and b prefixes, all starting at 0 until assigned.
    ''' </summary>
    Public rWBTem1024 As Integer, gWBTem1024 As Integer, bWBTem1024 As Integer
    ''' <summary>
    ''' A second public r, g, b triplet kept beside the one above; it also starts at 0 and is stored
    ''' separately from it.
    ''' </summary>
    Public rWBPix1024 As Integer, gWBPix1024 As Integer, bWBPix1024 As Integer

    '=====================================================
    '   screen capture
    '=====================================================
    Private ScCapNum As Integer

    ''' <summary>
    ''' Builds the form through InitializeComponent; field initialisers run before this body, so
    ''' exit_notate_imoutfn is already True when it starts.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form dispose itself even if disposing the component container
        ' throws.
        Try
            ' The container is released only on an explicit Dispose call, where disposing is True,
            ' and only if it was ever created, since it may still be Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets Handles clauses bind to their events; assigning a new
    ''' instance to one of these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents BmpSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GifSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PngSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TifSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveImageROIToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JpegFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BmpFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GifFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PngFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TifFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LanguagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblGrayGainCtrl As System.Windows.Forms.Label
    Friend WithEvents nudGrayGainCtrl As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can read and change these
    ''' controls without marshalling.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents gbCorrectionOrEffect As System.Windows.Forms.GroupBox
    Friend WithEvents rbEffect As System.Windows.Forms.RadioButton
    Friend WithEvents rbCorrection As System.Windows.Forms.RadioButton
    Friend WithEvents gbWhiteBalance As System.Windows.Forms.GroupBox
    Friend WithEvents lblPixAv As System.Windows.Forms.Label
    Friend WithEvents nudWBPixels As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblKelvin As System.Windows.Forms.Label
    Friend WithEvents nudColorTemp As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbWBPixels As System.Windows.Forms.RadioButton
    Friend WithEvents rbColorTemp As System.Windows.Forms.RadioButton
    Friend WithEvents lblCol As System.Windows.Forms.Label
    Friend WithEvents WhiteBalanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnWBClickOnOff As System.Windows.Forms.Button
    Friend WithEvents ScreenCaptureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IcoSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IcoFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbPixelCol As System.Windows.Forms.GroupBox
    Friend WithEvents lblpixcoordcol As System.Windows.Forms.Label
    Friend WithEvents lblpixcolcol As System.Windows.Forms.Label
    Friend WithEvents rbSubsampling As System.Windows.Forms.RadioButton
    Friend WithEvents lblNoiseDel As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal, so reading these controls into the Integer fields above
    ''' needs an explicit conversion.
    ''' </summary>
    Friend WithEvents nudNoiseDel As System.Windows.Forms.NumericUpDown

End Class
