<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewImage
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewImage))
        Me.lblpixwidth = New System.Windows.Forms.Label
        Me.lblpixheight = New System.Windows.Forms.Label
        Me.lblimagename = New System.Windows.Forms.Label
        Me.tbDpi = New System.Windows.Forms.TextBox
        Me.lblCol = New System.Windows.Forms.Label
        Me.btnbackcolor = New System.Windows.Forms.Button
        Me.tbNamenewim = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblDip = New System.Windows.Forms.Label
        Me.tbCancel = New System.Windows.Forms.Button
        Me.nudAlpha = New System.Windows.Forms.NumericUpDown
        Me.nudBlue = New System.Windows.Forms.NumericUpDown
        Me.nudGreen = New System.Windows.Forms.NumericUpDown
        Me.nudRed = New System.Windows.Forms.NumericUpDown
        Me.tbHnewim = New System.Windows.Forms.TextBox
        Me.tbWnewim = New System.Windows.Forms.TextBox
        CType(Me.nudAlpha, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblpixwidth
        '
        resources.ApplyResources(Me.lblpixwidth, "lblpixwidth")
        Me.lblpixwidth.Name = "lblpixwidth"
        '
        'lblpixheight
        '
        resources.ApplyResources(Me.lblpixheight, "lblpixheight")
        Me.lblpixheight.Name = "lblpixheight"
        '
        'lblimagename
        '
        resources.ApplyResources(Me.lblimagename, "lblimagename")
        Me.lblimagename.Name = "lblimagename"
        '
        'tbDpi
        '
        resources.ApplyResources(Me.tbDpi, "tbDpi")
        Me.tbDpi.Name = "tbDpi"
        '
        'lblCol
        '
        Me.lblCol.BackColor = System.Drawing.Color.White
        Me.lblCol.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol, "lblCol")
        Me.lblCol.Name = "lblCol"
        '
        'btnbackcolor
        '
        resources.ApplyResources(Me.btnbackcolor, "btnbackcolor")
        Me.btnbackcolor.Name = "btnbackcolor"
        Me.btnbackcolor.UseVisualStyleBackColor = True
        '
        'tbNamenewim
        '
        resources.ApplyResources(Me.tbNamenewim, "tbNamenewim")
        Me.tbNamenewim.Name = "tbNamenewim"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblDip
        '
        resources.ApplyResources(Me.lblDip, "lblDip")
        Me.lblDip.Name = "lblDip"
        '
        'tbCancel
        '
        resources.ApplyResources(Me.tbCancel, "tbCancel")
        Me.tbCancel.Name = "tbCancel"
        Me.tbCancel.UseVisualStyleBackColor = True
        '
        'nudAlpha
        '
        Me.nudAlpha.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudAlphaNewImValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha, "nudAlpha")
        Me.nudAlpha.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha.Name = "nudAlpha"
        Me.nudAlpha.Value = My.MySettings.Default.nudAlphaNewImValue
        '
        'nudBlue
        '
        Me.nudBlue.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudBlueNewImValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue, "nudBlue")
        Me.nudBlue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue.Name = "nudBlue"
        Me.nudBlue.Value = My.MySettings.Default.nudBlueNewImValue
        '
        'nudGreen
        '
        Me.nudGreen.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudGreenNewImValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen, "nudGreen")
        Me.nudGreen.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen.Name = "nudGreen"
        Me.nudGreen.Value = My.MySettings.Default.nudGreenNewImValue
        '
        'nudRed
        '
        Me.nudRed.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudRedNewImValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed, "nudRed")
        Me.nudRed.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed.Name = "nudRed"
        Me.nudRed.Value = My.MySettings.Default.nudRedNewImValue
        '
        'tbHnewim
        '
        Me.tbHnewim.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbHNewImText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbHnewim, "tbHnewim")
        Me.tbHnewim.Name = "tbHnewim"
        Me.tbHnewim.Text = My.MySettings.Default.tbHNewImText
        '
        'tbWnewim
        '
        Me.tbWnewim.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbWNewImText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbWnewim, "tbWnewim")
        Me.tbWnewim.Name = "tbWnewim"
        Me.tbWnewim.Text = My.MySettings.Default.tbWNewImText
        '
        'frmNewImage
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudAlpha)
        Me.Controls.Add(Me.tbCancel)
        Me.Controls.Add(Me.lblDip)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tbNamenewim)
        Me.Controls.Add(Me.btnbackcolor)
        Me.Controls.Add(Me.nudBlue)
        Me.Controls.Add(Me.nudGreen)
        Me.Controls.Add(Me.nudRed)
        Me.Controls.Add(Me.lblCol)
        Me.Controls.Add(Me.tbDpi)
        Me.Controls.Add(Me.tbHnewim)
        Me.Controls.Add(Me.tbWnewim)
        Me.Controls.Add(Me.lblimagename)
        Me.Controls.Add(Me.lblpixheight)
        Me.Controls.Add(Me.lblpixwidth)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewImage"
        CType(Me.nudAlpha, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblpixwidth As System.Windows.Forms.Label
    Friend WithEvents lblpixheight As System.Windows.Forms.Label
    Friend WithEvents lblimagename As System.Windows.Forms.Label
    Friend WithEvents tbWnewim As System.Windows.Forms.TextBox
    Friend WithEvents tbHnewim As System.Windows.Forms.TextBox
    Friend WithEvents tbDpi As System.Windows.Forms.TextBox
    Friend WithEvents nudBlue As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol As System.Windows.Forms.Label
    Friend WithEvents btnbackcolor As System.Windows.Forms.Button
    Friend WithEvents tbNamenewim As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblDip As System.Windows.Forms.Label
    Friend WithEvents tbCancel As System.Windows.Forms.Button
    Friend WithEvents nudAlpha As System.Windows.Forms.NumericUpDown
End Class
