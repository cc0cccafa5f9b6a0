Partial Class frmPicShow
    Inherits System.Windows.Forms.Form

    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImZoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImSaveSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomHalfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomQuaterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomEighthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImDispSameAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pb1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ShowPixValToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CancelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JpegToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BmpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackColorBlackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackColorGrayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackColorWhiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GifToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PngToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TifToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverLapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DispPosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Rotate180ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateMirrorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateUpsideDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imSaveFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JpegFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BmpFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GifFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PngFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TifFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RectDelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrimmedImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pb210 As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FixPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
