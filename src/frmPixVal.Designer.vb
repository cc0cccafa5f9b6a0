<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPixVal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFrame = New System.Windows.Forms.Label
        Me.lblPos = New System.Windows.Forms.Label
        Me.tbPixVal = New System.Windows.Forms.TextBox
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.tsslPixValComment = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFrame
        '
        Me.lblFrame.AutoSize = True
        Me.lblFrame.Location = New System.Drawing.Point(8, 6)
        Me.lblFrame.Name = "lblFrame"
        Me.lblFrame.Size = New System.Drawing.Size(0, 12)
        Me.lblFrame.TabIndex = 0
        '
        'lblPos
        '
        Me.lblPos.AutoSize = True
        Me.lblPos.Location = New System.Drawing.Point(8, 24)
        Me.lblPos.Name = "lblPos"
        Me.lblPos.Size = New System.Drawing.Size(0, 12)
        Me.lblPos.TabIndex = 1
        '
        'tbPixVal
        '
        Me.tbPixVal.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPixVal.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.tbPixVal.Location = New System.Drawing.Point(8, 42)
        Me.tbPixVal.Multiline = True
        Me.tbPixVal.Name = "tbPixVal"
        Me.tbPixVal.ReadOnly = True
        Me.tbPixVal.Size = New System.Drawing.Size(496, 206)
        Me.tbPixVal.TabIndex = 2
        Me.tbPixVal.WordWrap = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslPixValComment})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 254)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(512, 22)
        Me.StatusStrip1.TabIndex = 3
        '
        'tsslPixValComment
        '
        Me.tsslPixValComment.Name = "tsslPixValComment"
        Me.tsslPixValComment.Size = New System.Drawing.Size(0, 17)
        '
        'frmPixVal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 276)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.tbPixVal)
        Me.Controls.Add(Me.lblPos)
        Me.Controls.Add(Me.lblFrame)
        Me.MaximizeBox = False
        Me.Name = "frmPixVal"
        Me.ShowIcon = False
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFrame As System.Windows.Forms.Label
    Friend WithEvents lblPos As System.Windows.Forms.Label
    Friend WithEvents tbPixVal As System.Windows.Forms.TextBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslPixValComment As System.Windows.Forms.ToolStripStatusLabel
End Class
