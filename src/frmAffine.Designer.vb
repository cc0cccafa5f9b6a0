<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAffine
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAffine))
        Me.btnExe = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.lblDegree = New System.Windows.Forms.Label()
        Me.nudx1 = New System.Windows.Forms.NumericUpDown()
        Me.nudy1 = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbl1stPoint = New System.Windows.Forms.Label()
        Me.lbl2ndPoint = New System.Windows.Forms.Label()
        Me.nudy2 = New System.Windows.Forms.NumericUpDown()
        Me.nudx2 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudDegree = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbImageFlip = New System.Windows.Forms.RadioButton()
        Me.rbTransparent = New System.Windows.Forms.RadioButton()
        Me.btnInitImBack = New System.Windows.Forms.Button()
        CType(Me.nudx1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudy1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudy2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudx2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDegree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExe
        '
        Me.btnExe.AccessibleDescription = Nothing
        Me.btnExe.AccessibleName = Nothing
        resources.ApplyResources(Me.btnExe, "btnExe")
        Me.btnExe.BackgroundImage = Nothing
        Me.btnExe.Font = Nothing
        Me.btnExe.Name = "btnExe"
        Me.btnExe.UseVisualStyleBackColor = True
        '
        'btnEnd
        '
        Me.btnEnd.AccessibleDescription = Nothing
        Me.btnEnd.AccessibleName = Nothing
        resources.ApplyResources(Me.btnEnd, "btnEnd")
        Me.btnEnd.BackgroundImage = Nothing
        Me.btnEnd.Font = Nothing
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'lblDegree
        '
        Me.lblDegree.AccessibleDescription = Nothing
        Me.lblDegree.AccessibleName = Nothing
        resources.ApplyResources(Me.lblDegree, "lblDegree")
        Me.lblDegree.Font = Nothing
        Me.lblDegree.Name = "lblDegree"
        '
        'nudx1
        '
        Me.nudx1.AccessibleDescription = Nothing
        Me.nudx1.AccessibleName = Nothing
        resources.ApplyResources(Me.nudx1, "nudx1")
        Me.nudx1.Font = Nothing
        Me.nudx1.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudx1.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudx1.Name = "nudx1"
        '
        'nudy1
        '
        Me.nudy1.AccessibleDescription = Nothing
        Me.nudy1.AccessibleName = Nothing
        resources.ApplyResources(Me.nudy1, "nudy1")
        Me.nudy1.Font = Nothing
        Me.nudy1.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudy1.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudy1.Name = "nudy1"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'lbl1stPoint
        '
        Me.lbl1stPoint.AccessibleDescription = Nothing
        Me.lbl1stPoint.AccessibleName = Nothing
        resources.ApplyResources(Me.lbl1stPoint, "lbl1stPoint")
        Me.lbl1stPoint.Font = Nothing
        Me.lbl1stPoint.Name = "lbl1stPoint"
        '
        'lbl2ndPoint
        '
        Me.lbl2ndPoint.AccessibleDescription = Nothing
        Me.lbl2ndPoint.AccessibleName = Nothing
        resources.ApplyResources(Me.lbl2ndPoint, "lbl2ndPoint")
        Me.lbl2ndPoint.Font = Nothing
        Me.lbl2ndPoint.Name = "lbl2ndPoint"
        '
        'nudy2
        '
        Me.nudy2.AccessibleDescription = Nothing
        Me.nudy2.AccessibleName = Nothing
        resources.ApplyResources(Me.nudy2, "nudy2")
        Me.nudy2.Font = Nothing
        Me.nudy2.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudy2.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudy2.Name = "nudy2"
        '
        'nudx2
        '
        Me.nudx2.AccessibleDescription = Nothing
        Me.nudx2.AccessibleName = Nothing
        resources.ApplyResources(Me.nudx2, "nudx2")
        Me.nudx2.Font = Nothing
        Me.nudx2.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudx2.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudx2.Name = "nudx2"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'nudDegree
        '
        Me.nudDegree.AccessibleDescription = Nothing
        Me.nudDegree.AccessibleName = Nothing
        resources.ApplyResources(Me.nudDegree, "nudDegree")
        Me.nudDegree.DecimalPlaces = 2
        Me.nudDegree.Font = Nothing
        Me.nudDegree.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudDegree.Location = My.MySettings.Default.undDegreeLocation
        Me.nudDegree.Maximum = New Decimal(New Integer() {3600, 0, 0, 65536})
        Me.nudDegree.Minimum = New Decimal(New Integer() {3600, 0, 0, -2147418112})
        Me.nudDegree.Name = "nudDegree"
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.rbImageFlip)
        Me.GroupBox1.Controls.Add(Me.rbTransparent)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'rbImageFlip
        '
        Me.rbImageFlip.AccessibleDescription = Nothing
        Me.rbImageFlip.AccessibleName = Nothing
        resources.ApplyResources(Me.rbImageFlip, "rbImageFlip")
        Me.rbImageFlip.BackgroundImage = Nothing
        Me.rbImageFlip.Font = Nothing
        Me.rbImageFlip.Name = "rbImageFlip"
        Me.rbImageFlip.UseVisualStyleBackColor = True
        '
        'rbTransparent
        '
        Me.rbTransparent.AccessibleDescription = Nothing
        Me.rbTransparent.AccessibleName = Nothing
        resources.ApplyResources(Me.rbTransparent, "rbTransparent")
        Me.rbTransparent.BackgroundImage = Nothing
        Me.rbTransparent.Checked = True
        Me.rbTransparent.Font = Nothing
        Me.rbTransparent.Name = "rbTransparent"
        Me.rbTransparent.TabStop = True
        Me.rbTransparent.UseVisualStyleBackColor = True
        '
        'btnInitImBack
        '
        Me.btnInitImBack.AccessibleDescription = Nothing
        Me.btnInitImBack.AccessibleName = Nothing
        resources.ApplyResources(Me.btnInitImBack, "btnInitImBack")
        Me.btnInitImBack.BackgroundImage = Nothing
        Me.btnInitImBack.Font = Nothing
        Me.btnInitImBack.Name = "btnInitImBack"
        Me.btnInitImBack.UseVisualStyleBackColor = True
        '
        'frmAffine
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.btnInitImBack)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbl2ndPoint)
        Me.Controls.Add(Me.nudy2)
        Me.Controls.Add(Me.nudx2)
        Me.Controls.Add(Me.lbl1stPoint)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudy1)
        Me.Controls.Add(Me.nudx1)
        Me.Controls.Add(Me.nudDegree)
        Me.Controls.Add(Me.lblDegree)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnExe)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "frmAffine_Location", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = My.MySettings.Default.frmAffine_Location
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAffine"
        Me.TopMost = True
        CType(Me.nudx1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudy1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudy2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudx2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDegree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnExe As System.Windows.Forms.Button
    Friend WithEvents btnEnd As System.Windows.Forms.Button
    Friend WithEvents nudDegree As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDegree As System.Windows.Forms.Label
    Friend WithEvents nudx1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudy1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbl1stPoint As System.Windows.Forms.Label
    Friend WithEvents lbl2ndPoint As System.Windows.Forms.Label
    Friend WithEvents nudy2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudx2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbImageFlip As System.Windows.Forms.RadioButton
    Friend WithEvents rbTransparent As System.Windows.Forms.RadioButton
    Friend WithEvents btnInitImBack As System.Windows.Forms.Button
End Class
