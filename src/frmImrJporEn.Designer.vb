<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImrJporEn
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImrJporEn))
        Me.RadioButtonJP = New System.Windows.Forms.RadioButton
        Me.RadioButtonEn = New System.Windows.Forms.RadioButton
        Me.ButtonSetting = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'RadioButtonJP
        '
        Me.RadioButtonJP.AutoSize = True
        Me.RadioButtonJP.Location = New System.Drawing.Point(22, 12)
        Me.RadioButtonJP.Name = "RadioButtonJP"
        Me.RadioButtonJP.Size = New System.Drawing.Size(116, 16)
        Me.RadioButtonJP.TabIndex = 0
        Me.RadioButtonJP.TabStop = True
        Me.RadioButtonJP.Text = "Japanese(日本語)"
        Me.RadioButtonJP.UseVisualStyleBackColor = True
        '
        'RadioButtonEn
        '
        Me.RadioButtonEn.AutoSize = True
        Me.RadioButtonEn.Location = New System.Drawing.Point(22, 34)
        Me.RadioButtonEn.Name = "RadioButtonEn"
        Me.RadioButtonEn.Size = New System.Drawing.Size(60, 16)
        Me.RadioButtonEn.TabIndex = 1
        Me.RadioButtonEn.TabStop = True
        Me.RadioButtonEn.Text = "English"
        Me.RadioButtonEn.UseVisualStyleBackColor = True
        '
        'ButtonSetting
        '
        Me.ButtonSetting.Location = New System.Drawing.Point(198, 26)
        Me.ButtonSetting.Name = "ButtonSetting"
        Me.ButtonSetting.Size = New System.Drawing.Size(89, 24)
        Me.ButtonSetting.TabIndex = 2
        Me.ButtonSetting.Text = "OK"
        Me.ButtonSetting.UseVisualStyleBackColor = True
        '
        'frmImrJporEn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(309, 68)
        Me.Controls.Add(Me.ButtonSetting)
        Me.Controls.Add(Me.RadioButtonEn)
        Me.Controls.Add(Me.RadioButtonJP)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImrJporEn"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Imagingrium Language Selection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RadioButtonJP As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonEn As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonSetting As System.Windows.Forms.Button
End Class
