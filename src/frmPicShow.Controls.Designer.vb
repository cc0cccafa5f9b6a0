Partial Class frmPicShow
    Inherits System.Windows.Forms.Form

    Friend WithEvents DeletePb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImCopyPb1ImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imPasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CancelPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PixelGetSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransparentPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pb29 As System.Windows.Forms.PictureBox
    Friend WithEvents pb28 As System.Windows.Forms.PictureBox
    Friend WithEvents pb27 As System.Windows.Forms.PictureBox
    Friend WithEvents pb26 As System.Windows.Forms.PictureBox
    Friend WithEvents pb25 As System.Windows.Forms.PictureBox
    Friend WithEvents pb24 As System.Windows.Forms.PictureBox
    Friend WithEvents pb23 As System.Windows.Forms.PictureBox
    Friend WithEvents pb22 As System.Windows.Forms.PictureBox
    Friend WithEvents pb21 As System.Windows.Forms.PictureBox
    Friend WithEvents bring2FrontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents send2BackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImCopyPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrimRectWinToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrimRectCurToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToOneWinToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IcoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IcoFramingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackColorFromTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ImZoomPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom1Pb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom2pb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom4Pb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom8Pb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomHalfPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomQuaterPb2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
