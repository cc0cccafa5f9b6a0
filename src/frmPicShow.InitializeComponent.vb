Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form

#Region "WinForm Designer Generated"
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPicShow))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImDispSameAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OverLapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DispPosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowPixValToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImZoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomHalfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomQuaterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomEighthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImSaveSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.JpegToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BmpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GifToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IcoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PngToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TifToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imSaveFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.JpegFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BmpFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GifFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IcoFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PngFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TifFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrimmedImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrimRectWinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrimRectCurToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RectDelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackColorBlackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackColorGrayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackColorWhiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackColorFromTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Rotate180ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateMirrorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateUpsideDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateArbitraryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImCopyPb1ImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imPasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteImfromClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TransparentPb1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PixelGetSetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CancelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pb29 = New System.Windows.Forms.PictureBox
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.bring2FrontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.send2BackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImZoomPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom1Pb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom2pb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom4Pb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom8Pb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomHalfPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomQuaterPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomEighthPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImCopyPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToOneWinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TransparentPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CancelPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FixPb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeletePb2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.pb28 = New System.Windows.Forms.PictureBox
        Me.pb27 = New System.Windows.Forms.PictureBox
        Me.pb26 = New System.Windows.Forms.PictureBox
        Me.pb25 = New System.Windows.Forms.PictureBox
        Me.pb24 = New System.Windows.Forms.PictureBox
        Me.pb23 = New System.Windows.Forms.PictureBox
        Me.pb22 = New System.Windows.Forms.PictureBox
        Me.pb21 = New System.Windows.Forms.PictureBox
        Me.pb210 = New System.Windows.Forms.PictureBox
        Me.pb1 = New System.Windows.Forms.PictureBox
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pb29, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        CType(Me.pb28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb210, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.AccessibleDescription = Nothing
        Me.ContextMenuStrip1.AccessibleName = Nothing
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.BackgroundImage = Nothing
        Me.ContextMenuStrip1.Font = Nothing
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImDispSameAreaToolStripMenuItem, Me.ShowPixValToolStripMenuItem, Me.ImZoomToolStripMenuItem, Me.ImSaveSToolStripMenuItem, Me.imSaveFramingToolStripMenuItem, Me.TrimmedImageToolStripMenuItem, Me.RectDelToolStripMenuItem, Me.BackColorToolStripMenuItem, Me.RotateToolStripMenuItem, Me.ImCopyPb1ImageToolStripMenuItem, Me.imPasteToolStripMenuItem, Me.PasteImfromClipboardToolStripMenuItem, Me.TransparentPb1ToolStripMenuItem, Me.PixelGetSetToolStripMenuItem, Me.CancelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'ImDispSameAreaToolStripMenuItem
        '
        Me.ImDispSameAreaToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImDispSameAreaToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImDispSameAreaToolStripMenuItem, "ImDispSameAreaToolStripMenuItem")
        Me.ImDispSameAreaToolStripMenuItem.BackgroundImage = Nothing
        Me.ImDispSameAreaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OverLapToolStripMenuItem, Me.DispPosToolStripMenuItem})
        Me.ImDispSameAreaToolStripMenuItem.Name = "ImDispSameAreaToolStripMenuItem"
        Me.ImDispSameAreaToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'OverLapToolStripMenuItem
        '
        Me.OverLapToolStripMenuItem.AccessibleDescription = Nothing
        Me.OverLapToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.OverLapToolStripMenuItem, "OverLapToolStripMenuItem")
        Me.OverLapToolStripMenuItem.BackgroundImage = Nothing
        Me.OverLapToolStripMenuItem.Name = "OverLapToolStripMenuItem"
        Me.OverLapToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'DispPosToolStripMenuItem
        '
        Me.DispPosToolStripMenuItem.AccessibleDescription = Nothing
        Me.DispPosToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.DispPosToolStripMenuItem, "DispPosToolStripMenuItem")
        Me.DispPosToolStripMenuItem.BackgroundImage = Nothing
        Me.DispPosToolStripMenuItem.Name = "DispPosToolStripMenuItem"
        Me.DispPosToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ShowPixValToolStripMenuItem
        '
        Me.ShowPixValToolStripMenuItem.AccessibleDescription = Nothing
        Me.ShowPixValToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ShowPixValToolStripMenuItem, "ShowPixValToolStripMenuItem")
        Me.ShowPixValToolStripMenuItem.BackgroundImage = Nothing
        Me.ShowPixValToolStripMenuItem.Name = "ShowPixValToolStripMenuItem"
        Me.ShowPixValToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ImZoomToolStripMenuItem
        '
        Me.ImZoomToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImZoomToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImZoomToolStripMenuItem, "ImZoomToolStripMenuItem")
        Me.ImZoomToolStripMenuItem.BackgroundImage = Nothing
        Me.ImZoomToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zoom1ToolStripMenuItem, Me.Zoom2ToolStripMenuItem, Me.Zoom4ToolStripMenuItem, Me.Zoom8ToolStripMenuItem, Me.ZoomHalfToolStripMenuItem, Me.ZoomQuaterToolStripMenuItem, Me.ZoomEighthToolStripMenuItem})
        Me.ImZoomToolStripMenuItem.Name = "ImZoomToolStripMenuItem"
        Me.ImZoomToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom1ToolStripMenuItem
        '
        Me.Zoom1ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom1ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom1ToolStripMenuItem, "Zoom1ToolStripMenuItem")
        Me.Zoom1ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom1ToolStripMenuItem.Name = "Zoom1ToolStripMenuItem"
        Me.Zoom1ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom2ToolStripMenuItem
        '
        Me.Zoom2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom2ToolStripMenuItem, "Zoom2ToolStripMenuItem")
        Me.Zoom2ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom2ToolStripMenuItem.Name = "Zoom2ToolStripMenuItem"
        Me.Zoom2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom4ToolStripMenuItem
        '
        Me.Zoom4ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom4ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom4ToolStripMenuItem, "Zoom4ToolStripMenuItem")
        Me.Zoom4ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom4ToolStripMenuItem.Name = "Zoom4ToolStripMenuItem"
        Me.Zoom4ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom8ToolStripMenuItem
        '
        Me.Zoom8ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom8ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom8ToolStripMenuItem, "Zoom8ToolStripMenuItem")
        Me.Zoom8ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom8ToolStripMenuItem.Name = "Zoom8ToolStripMenuItem"
        Me.Zoom8ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomHalfToolStripMenuItem
        '
        Me.ZoomHalfToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomHalfToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomHalfToolStripMenuItem, "ZoomHalfToolStripMenuItem")
        Me.ZoomHalfToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomHalfToolStripMenuItem.Name = "ZoomHalfToolStripMenuItem"
        Me.ZoomHalfToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomQuaterToolStripMenuItem
        '
        Me.ZoomQuaterToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomQuaterToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomQuaterToolStripMenuItem, "ZoomQuaterToolStripMenuItem")
        Me.ZoomQuaterToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomQuaterToolStripMenuItem.Name = "ZoomQuaterToolStripMenuItem"
        Me.ZoomQuaterToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomEighthToolStripMenuItem
        '
        Me.ZoomEighthToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomEighthToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomEighthToolStripMenuItem, "ZoomEighthToolStripMenuItem")
        Me.ZoomEighthToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomEighthToolStripMenuItem.Name = "ZoomEighthToolStripMenuItem"
        Me.ZoomEighthToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ImSaveSToolStripMenuItem
        '
        Me.ImSaveSToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImSaveSToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImSaveSToolStripMenuItem, "ImSaveSToolStripMenuItem")
        Me.ImSaveSToolStripMenuItem.BackgroundImage = Nothing
        Me.ImSaveSToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JpegToolStripMenuItem, Me.BmpToolStripMenuItem, Me.GifToolStripMenuItem, Me.IcoToolStripMenuItem, Me.PngToolStripMenuItem, Me.TifToolStripMenuItem})
        Me.ImSaveSToolStripMenuItem.Name = "ImSaveSToolStripMenuItem"
        Me.ImSaveSToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'JpegToolStripMenuItem
        '
        Me.JpegToolStripMenuItem.AccessibleDescription = Nothing
        Me.JpegToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.JpegToolStripMenuItem, "JpegToolStripMenuItem")
        Me.JpegToolStripMenuItem.BackgroundImage = Nothing
        Me.JpegToolStripMenuItem.Name = "JpegToolStripMenuItem"
        Me.JpegToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BmpToolStripMenuItem
        '
        Me.BmpToolStripMenuItem.AccessibleDescription = Nothing
        Me.BmpToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BmpToolStripMenuItem, "BmpToolStripMenuItem")
        Me.BmpToolStripMenuItem.BackgroundImage = Nothing
        Me.BmpToolStripMenuItem.Name = "BmpToolStripMenuItem"
        Me.BmpToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'GifToolStripMenuItem
        '
        Me.GifToolStripMenuItem.AccessibleDescription = Nothing
        Me.GifToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.GifToolStripMenuItem, "GifToolStripMenuItem")
        Me.GifToolStripMenuItem.BackgroundImage = Nothing
        Me.GifToolStripMenuItem.Name = "GifToolStripMenuItem"
        Me.GifToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'IcoToolStripMenuItem
        '
        Me.IcoToolStripMenuItem.AccessibleDescription = Nothing
        Me.IcoToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.IcoToolStripMenuItem, "IcoToolStripMenuItem")
        Me.IcoToolStripMenuItem.BackgroundImage = Nothing
        Me.IcoToolStripMenuItem.Name = "IcoToolStripMenuItem"
        Me.IcoToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'PngToolStripMenuItem
        '
        Me.PngToolStripMenuItem.AccessibleDescription = Nothing
        Me.PngToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.PngToolStripMenuItem, "PngToolStripMenuItem")
        Me.PngToolStripMenuItem.BackgroundImage = Nothing
        Me.PngToolStripMenuItem.Name = "PngToolStripMenuItem"
        Me.PngToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TifToolStripMenuItem
        '
        Me.TifToolStripMenuItem.AccessibleDescription = Nothing
        Me.TifToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TifToolStripMenuItem, "TifToolStripMenuItem")
        Me.TifToolStripMenuItem.BackgroundImage = Nothing
        Me.TifToolStripMenuItem.Name = "TifToolStripMenuItem"
        Me.TifToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'imSaveFramingToolStripMenuItem
        '
        Me.imSaveFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.imSaveFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.imSaveFramingToolStripMenuItem, "imSaveFramingToolStripMenuItem")
        Me.imSaveFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.imSaveFramingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JpegFramingToolStripMenuItem, Me.BmpFramingToolStripMenuItem, Me.GifFramingToolStripMenuItem, Me.IcoFramingToolStripMenuItem, Me.PngFramingToolStripMenuItem, Me.TifFramingToolStripMenuItem})
        Me.imSaveFramingToolStripMenuItem.Name = "imSaveFramingToolStripMenuItem"
        Me.imSaveFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'JpegFramingToolStripMenuItem
        '
        Me.JpegFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.JpegFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.JpegFramingToolStripMenuItem, "JpegFramingToolStripMenuItem")
        Me.JpegFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.JpegFramingToolStripMenuItem.Name = "JpegFramingToolStripMenuItem"
        Me.JpegFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BmpFramingToolStripMenuItem
        '
        Me.BmpFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.BmpFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BmpFramingToolStripMenuItem, "BmpFramingToolStripMenuItem")
        Me.BmpFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.BmpFramingToolStripMenuItem.Name = "BmpFramingToolStripMenuItem"
        Me.BmpFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'GifFramingToolStripMenuItem
        '
        Me.GifFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.GifFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.GifFramingToolStripMenuItem, "GifFramingToolStripMenuItem")
        Me.GifFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.GifFramingToolStripMenuItem.Name = "GifFramingToolStripMenuItem"
        Me.GifFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'IcoFramingToolStripMenuItem
        '
        Me.IcoFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.IcoFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.IcoFramingToolStripMenuItem, "IcoFramingToolStripMenuItem")
        Me.IcoFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.IcoFramingToolStripMenuItem.Name = "IcoFramingToolStripMenuItem"
        Me.IcoFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'PngFramingToolStripMenuItem
        '
        Me.PngFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.PngFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.PngFramingToolStripMenuItem, "PngFramingToolStripMenuItem")
        Me.PngFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.PngFramingToolStripMenuItem.Name = "PngFramingToolStripMenuItem"
        Me.PngFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TifFramingToolStripMenuItem
        '
        Me.TifFramingToolStripMenuItem.AccessibleDescription = Nothing
        Me.TifFramingToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TifFramingToolStripMenuItem, "TifFramingToolStripMenuItem")
        Me.TifFramingToolStripMenuItem.BackgroundImage = Nothing
        Me.TifFramingToolStripMenuItem.Name = "TifFramingToolStripMenuItem"
        Me.TifFramingToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TrimmedImageToolStripMenuItem
        '
        Me.TrimmedImageToolStripMenuItem.AccessibleDescription = Nothing
        Me.TrimmedImageToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TrimmedImageToolStripMenuItem, "TrimmedImageToolStripMenuItem")
        Me.TrimmedImageToolStripMenuItem.BackgroundImage = Nothing
        Me.TrimmedImageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TrimRectWinToolStripMenuItem, Me.TrimRectCurToolStripMenuItem})
        Me.TrimmedImageToolStripMenuItem.Name = "TrimmedImageToolStripMenuItem"
        Me.TrimmedImageToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TrimRectWinToolStripMenuItem
        '
        Me.TrimRectWinToolStripMenuItem.AccessibleDescription = Nothing
        Me.TrimRectWinToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TrimRectWinToolStripMenuItem, "TrimRectWinToolStripMenuItem")
        Me.TrimRectWinToolStripMenuItem.BackgroundImage = Nothing
        Me.TrimRectWinToolStripMenuItem.Name = "TrimRectWinToolStripMenuItem"
        Me.TrimRectWinToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TrimRectCurToolStripMenuItem
        '
        Me.TrimRectCurToolStripMenuItem.AccessibleDescription = Nothing
        Me.TrimRectCurToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TrimRectCurToolStripMenuItem, "TrimRectCurToolStripMenuItem")
        Me.TrimRectCurToolStripMenuItem.BackgroundImage = Nothing
        Me.TrimRectCurToolStripMenuItem.Name = "TrimRectCurToolStripMenuItem"
        Me.TrimRectCurToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RectDelToolStripMenuItem
        '
        Me.RectDelToolStripMenuItem.AccessibleDescription = Nothing
        Me.RectDelToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RectDelToolStripMenuItem, "RectDelToolStripMenuItem")
        Me.RectDelToolStripMenuItem.BackgroundImage = Nothing
        Me.RectDelToolStripMenuItem.Name = "RectDelToolStripMenuItem"
        Me.RectDelToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BackColorToolStripMenuItem
        '
        Me.BackColorToolStripMenuItem.AccessibleDescription = Nothing
        Me.BackColorToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BackColorToolStripMenuItem, "BackColorToolStripMenuItem")
        Me.BackColorToolStripMenuItem.BackgroundImage = Nothing
        Me.BackColorToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackColorBlackToolStripMenuItem, Me.BackColorGrayToolStripMenuItem, Me.BackColorWhiteToolStripMenuItem, Me.BackColorFromTableToolStripMenuItem})
        Me.BackColorToolStripMenuItem.Name = "BackColorToolStripMenuItem"
        Me.BackColorToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BackColorBlackToolStripMenuItem
        '
        Me.BackColorBlackToolStripMenuItem.AccessibleDescription = Nothing
        Me.BackColorBlackToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BackColorBlackToolStripMenuItem, "BackColorBlackToolStripMenuItem")
        Me.BackColorBlackToolStripMenuItem.BackgroundImage = Nothing
        Me.BackColorBlackToolStripMenuItem.Name = "BackColorBlackToolStripMenuItem"
        Me.BackColorBlackToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BackColorGrayToolStripMenuItem
        '
        Me.BackColorGrayToolStripMenuItem.AccessibleDescription = Nothing
        Me.BackColorGrayToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BackColorGrayToolStripMenuItem, "BackColorGrayToolStripMenuItem")
        Me.BackColorGrayToolStripMenuItem.BackgroundImage = Nothing
        Me.BackColorGrayToolStripMenuItem.Name = "BackColorGrayToolStripMenuItem"
        Me.BackColorGrayToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BackColorWhiteToolStripMenuItem
        '
        Me.BackColorWhiteToolStripMenuItem.AccessibleDescription = Nothing
        Me.BackColorWhiteToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BackColorWhiteToolStripMenuItem, "BackColorWhiteToolStripMenuItem")
        Me.BackColorWhiteToolStripMenuItem.BackgroundImage = Nothing
        Me.BackColorWhiteToolStripMenuItem.Name = "BackColorWhiteToolStripMenuItem"
        Me.BackColorWhiteToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'BackColorFromTableToolStripMenuItem
        '
        Me.BackColorFromTableToolStripMenuItem.AccessibleDescription = Nothing
        Me.BackColorFromTableToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.BackColorFromTableToolStripMenuItem, "BackColorFromTableToolStripMenuItem")
        Me.BackColorFromTableToolStripMenuItem.BackgroundImage = Nothing
        Me.BackColorFromTableToolStripMenuItem.Name = "BackColorFromTableToolStripMenuItem"
        Me.BackColorFromTableToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateToolStripMenuItem
        '
        Me.RotateToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateToolStripMenuItem, "RotateToolStripMenuItem")
        Me.RotateToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RotateLToolStripMenuItem, Me.RotateRToolStripMenuItem, Me.Rotate180ToolStripMenuItem, Me.RotateMirrorToolStripMenuItem, Me.RotateUpsideDownToolStripMenuItem, Me.RotateArbitraryToolStripMenuItem})
        Me.RotateToolStripMenuItem.Name = "RotateToolStripMenuItem"
        Me.RotateToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateLToolStripMenuItem
        '
        Me.RotateLToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateLToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateLToolStripMenuItem, "RotateLToolStripMenuItem")
        Me.RotateLToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateLToolStripMenuItem.Name = "RotateLToolStripMenuItem"
        Me.RotateLToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateRToolStripMenuItem
        '
        Me.RotateRToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateRToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateRToolStripMenuItem, "RotateRToolStripMenuItem")
        Me.RotateRToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateRToolStripMenuItem.Name = "RotateRToolStripMenuItem"
        Me.RotateRToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Rotate180ToolStripMenuItem
        '
        Me.Rotate180ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Rotate180ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Rotate180ToolStripMenuItem, "Rotate180ToolStripMenuItem")
        Me.Rotate180ToolStripMenuItem.BackgroundImage = Nothing
        Me.Rotate180ToolStripMenuItem.Name = "Rotate180ToolStripMenuItem"
        Me.Rotate180ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateMirrorToolStripMenuItem
        '
        Me.RotateMirrorToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateMirrorToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateMirrorToolStripMenuItem, "RotateMirrorToolStripMenuItem")
        Me.RotateMirrorToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateMirrorToolStripMenuItem.Name = "RotateMirrorToolStripMenuItem"
        Me.RotateMirrorToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateUpsideDownToolStripMenuItem
        '
        Me.RotateUpsideDownToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateUpsideDownToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateUpsideDownToolStripMenuItem, "RotateUpsideDownToolStripMenuItem")
        Me.RotateUpsideDownToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateUpsideDownToolStripMenuItem.Name = "RotateUpsideDownToolStripMenuItem"
        Me.RotateUpsideDownToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'RotateArbitraryToolStripMenuItem
        '
        Me.RotateArbitraryToolStripMenuItem.AccessibleDescription = Nothing
        Me.RotateArbitraryToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.RotateArbitraryToolStripMenuItem, "RotateArbitraryToolStripMenuItem")
        Me.RotateArbitraryToolStripMenuItem.BackgroundImage = Nothing
        Me.RotateArbitraryToolStripMenuItem.Name = "RotateArbitraryToolStripMenuItem"
        Me.RotateArbitraryToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ImCopyPb1ImageToolStripMenuItem
        '
        Me.ImCopyPb1ImageToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImCopyPb1ImageToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImCopyPb1ImageToolStripMenuItem, "ImCopyPb1ImageToolStripMenuItem")
        Me.ImCopyPb1ImageToolStripMenuItem.BackgroundImage = Nothing
        Me.ImCopyPb1ImageToolStripMenuItem.Name = "ImCopyPb1ImageToolStripMenuItem"
        Me.ImCopyPb1ImageToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'imPasteToolStripMenuItem
        '
        Me.imPasteToolStripMenuItem.AccessibleDescription = Nothing
        Me.imPasteToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.imPasteToolStripMenuItem, "imPasteToolStripMenuItem")
        Me.imPasteToolStripMenuItem.BackgroundImage = Nothing
        Me.imPasteToolStripMenuItem.Name = "imPasteToolStripMenuItem"
        Me.imPasteToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'PasteImfromClipboardToolStripMenuItem
        '
        Me.PasteImfromClipboardToolStripMenuItem.AccessibleDescription = Nothing
        Me.PasteImfromClipboardToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.PasteImfromClipboardToolStripMenuItem, "PasteImfromClipboardToolStripMenuItem")
        Me.PasteImfromClipboardToolStripMenuItem.BackgroundImage = Nothing
        Me.PasteImfromClipboardToolStripMenuItem.Name = "PasteImfromClipboardToolStripMenuItem"
        Me.PasteImfromClipboardToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TransparentPb1ToolStripMenuItem
        '
        Me.TransparentPb1ToolStripMenuItem.AccessibleDescription = Nothing
        Me.TransparentPb1ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TransparentPb1ToolStripMenuItem, "TransparentPb1ToolStripMenuItem")
        Me.TransparentPb1ToolStripMenuItem.BackgroundImage = Nothing
        Me.TransparentPb1ToolStripMenuItem.Name = "TransparentPb1ToolStripMenuItem"
        Me.TransparentPb1ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'PixelGetSetToolStripMenuItem
        '
        Me.PixelGetSetToolStripMenuItem.AccessibleDescription = Nothing
        Me.PixelGetSetToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.PixelGetSetToolStripMenuItem, "PixelGetSetToolStripMenuItem")
        Me.PixelGetSetToolStripMenuItem.BackgroundImage = Nothing
        Me.PixelGetSetToolStripMenuItem.Name = "PixelGetSetToolStripMenuItem"
        Me.PixelGetSetToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'CancelToolStripMenuItem
        '
        Me.CancelToolStripMenuItem.AccessibleDescription = Nothing
        Me.CancelToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.CancelToolStripMenuItem, "CancelToolStripMenuItem")
        Me.CancelToolStripMenuItem.BackgroundImage = Nothing
        Me.CancelToolStripMenuItem.Name = "CancelToolStripMenuItem"
        Me.CancelToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Panel1
        '
        Me.Panel1.AccessibleDescription = Nothing
        Me.Panel1.AccessibleName = Nothing
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.Color.Black
        Me.Panel1.BackgroundImage = Nothing
        Me.Panel1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Panel1.Controls.Add(Me.pb29)
        Me.Panel1.Controls.Add(Me.pb28)
        Me.Panel1.Controls.Add(Me.pb27)
        Me.Panel1.Controls.Add(Me.pb26)
        Me.Panel1.Controls.Add(Me.pb25)
        Me.Panel1.Controls.Add(Me.pb24)
        Me.Panel1.Controls.Add(Me.pb23)
        Me.Panel1.Controls.Add(Me.pb22)
        Me.Panel1.Controls.Add(Me.pb21)
        Me.Panel1.Controls.Add(Me.pb210)
        Me.Panel1.Controls.Add(Me.pb1)
        Me.Panel1.Font = Nothing
        Me.Panel1.Name = "Panel1"
        '
        'pb29
        '
        Me.pb29.AccessibleDescription = Nothing
        Me.pb29.AccessibleName = Nothing
        resources.ApplyResources(Me.pb29, "pb29")
        Me.pb29.BackgroundImage = Nothing
        Me.pb29.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb29.Font = Nothing
        Me.pb29.ImageLocation = Nothing
        Me.pb29.InitialImage = Nothing
        Me.pb29.Name = "pb29"
        Me.pb29.TabStop = False
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.AccessibleDescription = Nothing
        Me.ContextMenuStrip2.AccessibleName = Nothing
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        Me.ContextMenuStrip2.BackgroundImage = Nothing
        Me.ContextMenuStrip2.Font = Nothing
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.bring2FrontToolStripMenuItem, Me.send2BackToolStripMenuItem, Me.ImZoomPb2ToolStripMenuItem, Me.ImCopyPb2ToolStripMenuItem, Me.ToOneWinToolStripMenuItem, Me.TransparentPb2ToolStripMenuItem, Me.CancelPb2ToolStripMenuItem, Me.FixPb2ToolStripMenuItem, Me.DeletePb2ToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        '
        'bring2FrontToolStripMenuItem
        '
        Me.bring2FrontToolStripMenuItem.AccessibleDescription = Nothing
        Me.bring2FrontToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.bring2FrontToolStripMenuItem, "bring2FrontToolStripMenuItem")
        Me.bring2FrontToolStripMenuItem.BackgroundImage = Nothing
        Me.bring2FrontToolStripMenuItem.Name = "bring2FrontToolStripMenuItem"
        Me.bring2FrontToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'send2BackToolStripMenuItem
        '
        Me.send2BackToolStripMenuItem.AccessibleDescription = Nothing
        Me.send2BackToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.send2BackToolStripMenuItem, "send2BackToolStripMenuItem")
        Me.send2BackToolStripMenuItem.BackgroundImage = Nothing
        Me.send2BackToolStripMenuItem.Name = "send2BackToolStripMenuItem"
        Me.send2BackToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ImZoomPb2ToolStripMenuItem
        '
        Me.ImZoomPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImZoomPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImZoomPb2ToolStripMenuItem, "ImZoomPb2ToolStripMenuItem")
        Me.ImZoomPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.ImZoomPb2ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zoom1Pb2ToolStripMenuItem, Me.Zoom2pb2ToolStripMenuItem, Me.Zoom4Pb2ToolStripMenuItem, Me.Zoom8Pb2ToolStripMenuItem, Me.ZoomHalfPb2ToolStripMenuItem, Me.ZoomQuaterPb2ToolStripMenuItem, Me.ZoomEighthPb2ToolStripMenuItem})
        Me.ImZoomPb2ToolStripMenuItem.Name = "ImZoomPb2ToolStripMenuItem"
        Me.ImZoomPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom1Pb2ToolStripMenuItem
        '
        Me.Zoom1Pb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom1Pb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom1Pb2ToolStripMenuItem, "Zoom1Pb2ToolStripMenuItem")
        Me.Zoom1Pb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom1Pb2ToolStripMenuItem.Name = "Zoom1Pb2ToolStripMenuItem"
        Me.Zoom1Pb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom2pb2ToolStripMenuItem
        '
        Me.Zoom2pb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom2pb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom2pb2ToolStripMenuItem, "Zoom2pb2ToolStripMenuItem")
        Me.Zoom2pb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom2pb2ToolStripMenuItem.Name = "Zoom2pb2ToolStripMenuItem"
        Me.Zoom2pb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom4Pb2ToolStripMenuItem
        '
        Me.Zoom4Pb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom4Pb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom4Pb2ToolStripMenuItem, "Zoom4Pb2ToolStripMenuItem")
        Me.Zoom4Pb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom4Pb2ToolStripMenuItem.Name = "Zoom4Pb2ToolStripMenuItem"
        Me.Zoom4Pb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'Zoom8Pb2ToolStripMenuItem
        '
        Me.Zoom8Pb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.Zoom8Pb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.Zoom8Pb2ToolStripMenuItem, "Zoom8Pb2ToolStripMenuItem")
        Me.Zoom8Pb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.Zoom8Pb2ToolStripMenuItem.Name = "Zoom8Pb2ToolStripMenuItem"
        Me.Zoom8Pb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomHalfPb2ToolStripMenuItem
        '
        Me.ZoomHalfPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomHalfPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomHalfPb2ToolStripMenuItem, "ZoomHalfPb2ToolStripMenuItem")
        Me.ZoomHalfPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomHalfPb2ToolStripMenuItem.Name = "ZoomHalfPb2ToolStripMenuItem"
        Me.ZoomHalfPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomQuaterPb2ToolStripMenuItem
        '
        Me.ZoomQuaterPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomQuaterPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomQuaterPb2ToolStripMenuItem, "ZoomQuaterPb2ToolStripMenuItem")
        Me.ZoomQuaterPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomQuaterPb2ToolStripMenuItem.Name = "ZoomQuaterPb2ToolStripMenuItem"
        Me.ZoomQuaterPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ZoomEighthPb2ToolStripMenuItem
        '
        Me.ZoomEighthPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.ZoomEighthPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ZoomEighthPb2ToolStripMenuItem, "ZoomEighthPb2ToolStripMenuItem")
        Me.ZoomEighthPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.ZoomEighthPb2ToolStripMenuItem.Name = "ZoomEighthPb2ToolStripMenuItem"
        Me.ZoomEighthPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ImCopyPb2ToolStripMenuItem
        '
        Me.ImCopyPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.ImCopyPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ImCopyPb2ToolStripMenuItem, "ImCopyPb2ToolStripMenuItem")
        Me.ImCopyPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.ImCopyPb2ToolStripMenuItem.Name = "ImCopyPb2ToolStripMenuItem"
        Me.ImCopyPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'ToOneWinToolStripMenuItem
        '
        Me.ToOneWinToolStripMenuItem.AccessibleDescription = Nothing
        Me.ToOneWinToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.ToOneWinToolStripMenuItem, "ToOneWinToolStripMenuItem")
        Me.ToOneWinToolStripMenuItem.BackgroundImage = Nothing
        Me.ToOneWinToolStripMenuItem.Name = "ToOneWinToolStripMenuItem"
        Me.ToOneWinToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'TransparentPb2ToolStripMenuItem
        '
        Me.TransparentPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.TransparentPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.TransparentPb2ToolStripMenuItem, "TransparentPb2ToolStripMenuItem")
        Me.TransparentPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.TransparentPb2ToolStripMenuItem.Name = "TransparentPb2ToolStripMenuItem"
        Me.TransparentPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'CancelPb2ToolStripMenuItem
        '
        Me.CancelPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.CancelPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.CancelPb2ToolStripMenuItem, "CancelPb2ToolStripMenuItem")
        Me.CancelPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.CancelPb2ToolStripMenuItem.Name = "CancelPb2ToolStripMenuItem"
        Me.CancelPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'FixPb2ToolStripMenuItem
        '
        Me.FixPb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.FixPb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.FixPb2ToolStripMenuItem, "FixPb2ToolStripMenuItem")
        Me.FixPb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.FixPb2ToolStripMenuItem.Name = "FixPb2ToolStripMenuItem"
        Me.FixPb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'DeletePb2ToolStripMenuItem
        '
        Me.DeletePb2ToolStripMenuItem.AccessibleDescription = Nothing
        Me.DeletePb2ToolStripMenuItem.AccessibleName = Nothing
        resources.ApplyResources(Me.DeletePb2ToolStripMenuItem, "DeletePb2ToolStripMenuItem")
        Me.DeletePb2ToolStripMenuItem.BackgroundImage = Nothing
        Me.DeletePb2ToolStripMenuItem.Name = "DeletePb2ToolStripMenuItem"
        Me.DeletePb2ToolStripMenuItem.ShortcutKeyDisplayString = Nothing
        '
        'pb28
        '
        Me.pb28.AccessibleDescription = Nothing
        Me.pb28.AccessibleName = Nothing
        resources.ApplyResources(Me.pb28, "pb28")
        Me.pb28.BackgroundImage = Nothing
        Me.pb28.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb28.Font = Nothing
        Me.pb28.ImageLocation = Nothing
        Me.pb28.InitialImage = Nothing
        Me.pb28.Name = "pb28"
        Me.pb28.TabStop = False
        '
        'pb27
        '
        Me.pb27.AccessibleDescription = Nothing
        Me.pb27.AccessibleName = Nothing
        resources.ApplyResources(Me.pb27, "pb27")
        Me.pb27.BackgroundImage = Nothing
        Me.pb27.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb27.Font = Nothing
        Me.pb27.ImageLocation = Nothing
        Me.pb27.InitialImage = Nothing
        Me.pb27.Name = "pb27"
        Me.pb27.TabStop = False
        '
        'pb26
        '
        Me.pb26.AccessibleDescription = Nothing
        Me.pb26.AccessibleName = Nothing
        resources.ApplyResources(Me.pb26, "pb26")
        Me.pb26.BackgroundImage = Nothing
        Me.pb26.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb26.Font = Nothing
        Me.pb26.ImageLocation = Nothing
        Me.pb26.InitialImage = Nothing
        Me.pb26.Name = "pb26"
        Me.pb26.TabStop = False
        '
        'pb25
        '
        Me.pb25.AccessibleDescription = Nothing
        Me.pb25.AccessibleName = Nothing
        resources.ApplyResources(Me.pb25, "pb25")
        Me.pb25.BackgroundImage = Nothing
        Me.pb25.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb25.Font = Nothing
        Me.pb25.ImageLocation = Nothing
        Me.pb25.InitialImage = Nothing
        Me.pb25.Name = "pb25"
        Me.pb25.TabStop = False
        '
        'pb24
        '
        Me.pb24.AccessibleDescription = Nothing
        Me.pb24.AccessibleName = Nothing
        resources.ApplyResources(Me.pb24, "pb24")
        Me.pb24.BackgroundImage = Nothing
        Me.pb24.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb24.Font = Nothing
        Me.pb24.ImageLocation = Nothing
        Me.pb24.InitialImage = Nothing
        Me.pb24.Name = "pb24"
        Me.pb24.TabStop = False
        '
        'pb23
        '
        Me.pb23.AccessibleDescription = Nothing
        Me.pb23.AccessibleName = Nothing
        resources.ApplyResources(Me.pb23, "pb23")
        Me.pb23.BackgroundImage = Nothing
        Me.pb23.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb23.Font = Nothing
        Me.pb23.ImageLocation = Nothing
        Me.pb23.InitialImage = Nothing
        Me.pb23.Name = "pb23"
        Me.pb23.TabStop = False
        '
        'pb22
        '
        Me.pb22.AccessibleDescription = Nothing
        Me.pb22.AccessibleName = Nothing
        resources.ApplyResources(Me.pb22, "pb22")
        Me.pb22.BackgroundImage = Nothing
        Me.pb22.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb22.Font = Nothing
        Me.pb22.ImageLocation = Nothing
        Me.pb22.InitialImage = Nothing
        Me.pb22.Name = "pb22"
        Me.pb22.TabStop = False
        '
        'pb21
        '
        Me.pb21.AccessibleDescription = Nothing
        Me.pb21.AccessibleName = Nothing
        resources.ApplyResources(Me.pb21, "pb21")
        Me.pb21.BackgroundImage = Nothing
        Me.pb21.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb21.Font = Nothing
        Me.pb21.ImageLocation = Nothing
        Me.pb21.InitialImage = Nothing
        Me.pb21.Name = "pb21"
        Me.pb21.TabStop = False
        '
        'pb210
        '
        Me.pb210.AccessibleDescription = Nothing
        Me.pb210.AccessibleName = Nothing
        resources.ApplyResources(Me.pb210, "pb210")
        Me.pb210.BackgroundImage = Nothing
        Me.pb210.ContextMenuStrip = Me.ContextMenuStrip2
        Me.pb210.Font = Nothing
        Me.pb210.ImageLocation = Nothing
        Me.pb210.InitialImage = Nothing
        Me.pb210.Name = "pb210"
        Me.pb210.TabStop = False
        '
        'pb1
        '
        Me.pb1.AccessibleDescription = Nothing
        Me.pb1.AccessibleName = Nothing
        resources.ApplyResources(Me.pb1, "pb1")
        Me.pb1.BackgroundImage = Nothing
        Me.pb1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.pb1.Font = Nothing
        Me.pb1.ImageLocation = Nothing
        Me.pb1.InitialImage = Nothing
        Me.pb1.Name = "pb1"
        Me.pb1.TabStop = False
        '
        'frmPicShow
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImage = Nothing
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.Panel1)
        Me.Font = Nothing
        Me.MaximizeBox = False
        Me.Name = "frmPicShow"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.pb29, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        CType(Me.pb28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb210, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
