<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDDSameFN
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
        Me.lblQuestion = New System.Windows.Forms.Label
        Me.btnOverWriteYes = New System.Windows.Forms.Button
        Me.btnOverWriteNo = New System.Windows.Forms.Button
        Me.btnAskAlways = New System.Windows.Forms.Button
        Me.btnProcEnd = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.AutoSize = True
        Me.lblQuestion.Location = New System.Drawing.Point(12, 14)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(0, 12)
        Me.lblQuestion.TabIndex = 0
        '
        'btnOverWriteYes
        '
        Me.btnOverWriteYes.Location = New System.Drawing.Point(12, 52)
        Me.btnOverWriteYes.Name = "btnOverWriteYes"
        Me.btnOverWriteYes.Size = New System.Drawing.Size(116, 26)
        Me.btnOverWriteYes.TabIndex = 1
        Me.btnOverWriteYes.UseVisualStyleBackColor = True
        '
        'btnOverWriteNo
        '
        Me.btnOverWriteNo.Location = New System.Drawing.Point(134, 52)
        Me.btnOverWriteNo.Name = "btnOverWriteNo"
        Me.btnOverWriteNo.Size = New System.Drawing.Size(116, 26)
        Me.btnOverWriteNo.TabIndex = 2
        Me.btnOverWriteNo.UseVisualStyleBackColor = True
        '
        'btnAskAlways
        '
        Me.btnAskAlways.Location = New System.Drawing.Point(256, 52)
        Me.btnAskAlways.Name = "btnAskAlways"
        Me.btnAskAlways.Size = New System.Drawing.Size(116, 26)
        Me.btnAskAlways.TabIndex = 3
        Me.btnAskAlways.UseVisualStyleBackColor = True
        '
        'btnProcEnd
        '
        Me.btnProcEnd.Location = New System.Drawing.Point(378, 52)
        Me.btnProcEnd.Name = "btnProcEnd"
        Me.btnProcEnd.Size = New System.Drawing.Size(116, 26)
        Me.btnProcEnd.TabIndex = 4
        Me.btnProcEnd.UseVisualStyleBackColor = True
        '
        'frmDDSameFN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnProcEnd
        Me.ClientSize = New System.Drawing.Size(506, 92)
        Me.Controls.Add(Me.btnProcEnd)
        Me.Controls.Add(Me.btnAskAlways)
        Me.Controls.Add(Me.btnOverWriteNo)
        Me.Controls.Add(Me.btnOverWriteYes)
        Me.Controls.Add(Me.lblQuestion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDDSameFN"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents btnOverWriteYes As System.Windows.Forms.Button
    Friend WithEvents btnOverWriteNo As System.Windows.Forms.Button
    Friend WithEvents btnAskAlways As System.Windows.Forms.Button
    Friend WithEvents btnProcEnd As System.Windows.Forms.Button
End Class
