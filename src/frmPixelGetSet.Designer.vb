<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPixelGetSet
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPixelGetSet))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSelCol = New System.Windows.Forms.Button()
        Me.gbPLA = New System.Windows.Forms.GroupBox()
        Me.nudCol2 = New System.Windows.Forms.NumericUpDown()
        Me.rbGradation = New System.Windows.Forms.RadioButton()
        Me.btnBackLineArea = New System.Windows.Forms.Button()
        Me.rbArea = New System.Windows.Forms.RadioButton()
        Me.rbLine = New System.Windows.Forms.RadioButton()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.rbPoint = New System.Windows.Forms.RadioButton()
        Me.rbNoEffect = New System.Windows.Forms.RadioButton()
        Me.rbPixelSet = New System.Windows.Forms.RadioButton()
        Me.rbPixelGet = New System.Windows.Forms.RadioButton()
        Me.lblCol1 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.lblCol2 = New System.Windows.Forms.Label()
        Me.rbColor2 = New System.Windows.Forms.RadioButton()
        Me.lblCol3 = New System.Windows.Forms.Label()
        Me.rbColor3 = New System.Windows.Forms.RadioButton()
        Me.lblCol7 = New System.Windows.Forms.Label()
        Me.rbColor7 = New System.Windows.Forms.RadioButton()
        Me.lblColMouse = New System.Windows.Forms.Label()
        Me.lblCoordAndColor = New System.Windows.Forms.Label()
        Me.lblAlpha = New System.Windows.Forms.Label()
        Me.nudAlpha7 = New System.Windows.Forms.NumericUpDown()
        Me.nudAlpha3 = New System.Windows.Forms.NumericUpDown()
        Me.nudAlpha2 = New System.Windows.Forms.NumericUpDown()
        Me.nudAlpha1 = New System.Windows.Forms.NumericUpDown()
        Me.nudBlue3 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen3 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed3 = New System.Windows.Forms.NumericUpDown()
        Me.nudBlue2 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen2 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed2 = New System.Windows.Forms.NumericUpDown()
        Me.nudBlue1 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen1 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed1 = New System.Windows.Forms.NumericUpDown()
        Me.rbColor1 = New System.Windows.Forms.RadioButton()
        Me.nudAlpha6 = New System.Windows.Forms.NumericUpDown()
        Me.nudAlpha5 = New System.Windows.Forms.NumericUpDown()
        Me.nudAlpha4 = New System.Windows.Forms.NumericUpDown()
        Me.nudBlue6 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen6 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed6 = New System.Windows.Forms.NumericUpDown()
        Me.lblCol6 = New System.Windows.Forms.Label()
        Me.rbColor6 = New System.Windows.Forms.RadioButton()
        Me.nudBlue5 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen5 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed5 = New System.Windows.Forms.NumericUpDown()
        Me.lblCol5 = New System.Windows.Forms.Label()
        Me.rbColor5 = New System.Windows.Forms.RadioButton()
        Me.nudBlue4 = New System.Windows.Forms.NumericUpDown()
        Me.nudGreen4 = New System.Windows.Forms.NumericUpDown()
        Me.nudRed4 = New System.Windows.Forms.NumericUpDown()
        Me.lblCol4 = New System.Windows.Forms.Label()
        Me.rbColor4 = New System.Windows.Forms.RadioButton()
        Me.nudAlpha8 = New System.Windows.Forms.NumericUpDown()
        Me.lblCol8 = New System.Windows.Forms.Label()
        Me.rbColor8 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.gbPLA.SuspendLayout()
        CType(Me.nudCol2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlue4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGreen4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRed4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSelCol)
        Me.GroupBox1.Controls.Add(Me.gbPLA)
        Me.GroupBox1.Controls.Add(Me.rbNoEffect)
        Me.GroupBox1.Controls.Add(Me.rbPixelSet)
        Me.GroupBox1.Controls.Add(Me.rbPixelGet)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'btnSelCol
        '
        resources.ApplyResources(Me.btnSelCol, "btnSelCol")
        Me.btnSelCol.Name = "btnSelCol"
        Me.btnSelCol.UseVisualStyleBackColor = True
        '
        'gbPLA
        '
        Me.gbPLA.BackColor = System.Drawing.Color.Transparent
        Me.gbPLA.Controls.Add(Me.nudCol2)
        Me.gbPLA.Controls.Add(Me.rbGradation)
        Me.gbPLA.Controls.Add(Me.btnBackLineArea)
        Me.gbPLA.Controls.Add(Me.rbArea)
        Me.gbPLA.Controls.Add(Me.rbLine)
        Me.gbPLA.Controls.Add(Me.btnBack)
        Me.gbPLA.Controls.Add(Me.rbPoint)
        resources.ApplyResources(Me.gbPLA, "gbPLA")
        Me.gbPLA.Name = "gbPLA"
        Me.gbPLA.TabStop = False
        '
        'nudCol2
        '
        resources.ApplyResources(Me.nudCol2, "nudCol2")
        Me.nudCol2.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nudCol2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCol2.Name = "nudCol2"
        Me.nudCol2.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'rbGradation
        '
        resources.ApplyResources(Me.rbGradation, "rbGradation")
        Me.rbGradation.Name = "rbGradation"
        Me.rbGradation.UseVisualStyleBackColor = True
        '
        'btnBackLineArea
        '
        resources.ApplyResources(Me.btnBackLineArea, "btnBackLineArea")
        Me.btnBackLineArea.Name = "btnBackLineArea"
        Me.btnBackLineArea.UseVisualStyleBackColor = True
        '
        'rbArea
        '
        resources.ApplyResources(Me.rbArea, "rbArea")
        Me.rbArea.Name = "rbArea"
        Me.rbArea.UseVisualStyleBackColor = True
        '
        'rbLine
        '
        resources.ApplyResources(Me.rbLine, "rbLine")
        Me.rbLine.Name = "rbLine"
        Me.rbLine.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        resources.ApplyResources(Me.btnBack, "btnBack")
        Me.btnBack.Name = "btnBack"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'rbPoint
        '
        Me.rbPoint.Checked = True
        resources.ApplyResources(Me.rbPoint, "rbPoint")
        Me.rbPoint.Name = "rbPoint"
        Me.rbPoint.TabStop = True
        Me.rbPoint.UseVisualStyleBackColor = True
        '
        'rbNoEffect
        '
        resources.ApplyResources(Me.rbNoEffect, "rbNoEffect")
        Me.rbNoEffect.BackColor = System.Drawing.Color.Transparent
        Me.rbNoEffect.Name = "rbNoEffect"
        Me.rbNoEffect.UseVisualStyleBackColor = False
        '
        'rbPixelSet
        '
        resources.ApplyResources(Me.rbPixelSet, "rbPixelSet")
        Me.rbPixelSet.Checked = True
        Me.rbPixelSet.Name = "rbPixelSet"
        Me.rbPixelSet.TabStop = True
        Me.rbPixelSet.UseVisualStyleBackColor = True
        '
        'rbPixelGet
        '
        resources.ApplyResources(Me.rbPixelGet, "rbPixelGet")
        Me.rbPixelGet.Name = "rbPixelGet"
        Me.rbPixelGet.UseVisualStyleBackColor = True
        '
        'lblCol1
        '
        Me.lblCol1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol1, "lblCol1")
        Me.lblCol1.Name = "lblCol1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Green
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Name = "Label3"
        '
        'lblCol2
        '
        Me.lblCol2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol2, "lblCol2")
        Me.lblCol2.Name = "lblCol2"
        '
        'rbColor2
        '
        resources.ApplyResources(Me.rbColor2, "rbColor2")
        Me.rbColor2.Name = "rbColor2"
        Me.rbColor2.UseVisualStyleBackColor = True
        '
        'lblCol3
        '
        Me.lblCol3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol3, "lblCol3")
        Me.lblCol3.Name = "lblCol3"
        '
        'rbColor3
        '
        resources.ApplyResources(Me.rbColor3, "rbColor3")
        Me.rbColor3.Name = "rbColor3"
        Me.rbColor3.UseVisualStyleBackColor = True
        '
        'lblCol7
        '
        Me.lblCol7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol7, "lblCol7")
        Me.lblCol7.Name = "lblCol7"
        '
        'rbColor7
        '
        resources.ApplyResources(Me.rbColor7, "rbColor7")
        Me.rbColor7.Name = "rbColor7"
        Me.rbColor7.UseVisualStyleBackColor = True
        '
        'lblColMouse
        '
        Me.lblColMouse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblColMouse, "lblColMouse")
        Me.lblColMouse.Name = "lblColMouse"
        '
        'lblCoordAndColor
        '
        resources.ApplyResources(Me.lblCoordAndColor, "lblCoordAndColor")
        Me.lblCoordAndColor.Name = "lblCoordAndColor"
        '
        'lblAlpha
        '
        resources.ApplyResources(Me.lblAlpha, "lblAlpha")
        Me.lblAlpha.ForeColor = System.Drawing.Color.DimGray
        Me.lblAlpha.Name = "lblAlpha"
        '
        'nudAlpha7
        '
        Me.nudAlpha7.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA7SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha7, "nudAlpha7")
        Me.nudAlpha7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha7.Name = "nudAlpha7"
        Me.nudAlpha7.Value = My.MySettings.Default.nudA7SetPixValue
        '
        'nudAlpha3
        '
        Me.nudAlpha3.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA3SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha3, "nudAlpha3")
        Me.nudAlpha3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha3.Name = "nudAlpha3"
        Me.nudAlpha3.Value = My.MySettings.Default.nudA3SetPixValue
        '
        'nudAlpha2
        '
        Me.nudAlpha2.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA2SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha2, "nudAlpha2")
        Me.nudAlpha2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha2.Name = "nudAlpha2"
        Me.nudAlpha2.Value = My.MySettings.Default.nudA2SetPixValue
        '
        'nudAlpha1
        '
        Me.nudAlpha1.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA1SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha1, "nudAlpha1")
        Me.nudAlpha1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha1.Name = "nudAlpha1"
        Me.nudAlpha1.Value = My.MySettings.Default.nudA1SetPixValue
        '
        'nudBlue3
        '
        Me.nudBlue3.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB3SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue3, "nudBlue3")
        Me.nudBlue3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue3.Name = "nudBlue3"
        Me.nudBlue3.Value = My.MySettings.Default.nudB3SetPixValue
        '
        'nudGreen3
        '
        Me.nudGreen3.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG3SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen3, "nudGreen3")
        Me.nudGreen3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen3.Name = "nudGreen3"
        Me.nudGreen3.Value = My.MySettings.Default.nudG3SetPixValue
        '
        'nudRed3
        '
        Me.nudRed3.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR3SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed3, "nudRed3")
        Me.nudRed3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed3.Name = "nudRed3"
        Me.nudRed3.Value = My.MySettings.Default.nudR3SetPixValue
        '
        'nudBlue2
        '
        Me.nudBlue2.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB2SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue2, "nudBlue2")
        Me.nudBlue2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue2.Name = "nudBlue2"
        Me.nudBlue2.Value = My.MySettings.Default.nudB2SetPixValue
        '
        'nudGreen2
        '
        Me.nudGreen2.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG2SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen2, "nudGreen2")
        Me.nudGreen2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen2.Name = "nudGreen2"
        Me.nudGreen2.Value = My.MySettings.Default.nudG2SetPixValue
        '
        'nudRed2
        '
        Me.nudRed2.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR2SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed2, "nudRed2")
        Me.nudRed2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed2.Name = "nudRed2"
        Me.nudRed2.Value = My.MySettings.Default.nudR2SetPixValue
        '
        'nudBlue1
        '
        Me.nudBlue1.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB1SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue1, "nudBlue1")
        Me.nudBlue1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue1.Name = "nudBlue1"
        Me.nudBlue1.Value = My.MySettings.Default.nudB1SetPixValue
        '
        'nudGreen1
        '
        Me.nudGreen1.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG1SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen1, "nudGreen1")
        Me.nudGreen1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen1.Name = "nudGreen1"
        Me.nudGreen1.Value = My.MySettings.Default.nudG1SetPixValue
        '
        'nudRed1
        '
        Me.nudRed1.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR1SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed1, "nudRed1")
        Me.nudRed1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed1.Name = "nudRed1"
        Me.nudRed1.Value = My.MySettings.Default.nudR1SetPixValue
        '
        'rbColor1
        '
        resources.ApplyResources(Me.rbColor1, "rbColor1")
        Me.rbColor1.Checked = True
        Me.rbColor1.Name = "rbColor1"
        Me.rbColor1.TabStop = True
        Me.rbColor1.UseVisualStyleBackColor = True
        '
        'nudAlpha6
        '
        Me.nudAlpha6.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA6SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha6, "nudAlpha6")
        Me.nudAlpha6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha6.Name = "nudAlpha6"
        Me.nudAlpha6.Value = My.MySettings.Default.nudA6SetPixValue
        '
        'nudAlpha5
        '
        Me.nudAlpha5.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA5SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha5, "nudAlpha5")
        Me.nudAlpha5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha5.Name = "nudAlpha5"
        Me.nudAlpha5.Value = My.MySettings.Default.nudA5SetPixValue
        '
        'nudAlpha4
        '
        Me.nudAlpha4.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA4SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha4, "nudAlpha4")
        Me.nudAlpha4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha4.Name = "nudAlpha4"
        Me.nudAlpha4.Value = My.MySettings.Default.nudA4SetPixValue
        '
        'nudBlue6
        '
        Me.nudBlue6.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB6SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue6, "nudBlue6")
        Me.nudBlue6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue6.Name = "nudBlue6"
        Me.nudBlue6.Value = My.MySettings.Default.nudB6SetPixValue
        '
        'nudGreen6
        '
        Me.nudGreen6.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG6SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen6, "nudGreen6")
        Me.nudGreen6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen6.Name = "nudGreen6"
        Me.nudGreen6.Value = My.MySettings.Default.nudG6SetPixValue
        '
        'nudRed6
        '
        Me.nudRed6.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR6SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed6, "nudRed6")
        Me.nudRed6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed6.Name = "nudRed6"
        Me.nudRed6.Value = My.MySettings.Default.nudR6SetPixValue
        '
        'lblCol6
        '
        Me.lblCol6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol6, "lblCol6")
        Me.lblCol6.Name = "lblCol6"
        '
        'rbColor6
        '
        resources.ApplyResources(Me.rbColor6, "rbColor6")
        Me.rbColor6.Name = "rbColor6"
        Me.rbColor6.UseVisualStyleBackColor = True
        '
        'nudBlue5
        '
        Me.nudBlue5.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB5SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue5, "nudBlue5")
        Me.nudBlue5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue5.Name = "nudBlue5"
        Me.nudBlue5.Value = My.MySettings.Default.nudB5SetPixValue
        '
        'nudGreen5
        '
        Me.nudGreen5.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG5SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen5, "nudGreen5")
        Me.nudGreen5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen5.Name = "nudGreen5"
        Me.nudGreen5.Value = My.MySettings.Default.nudG5SetPixValue
        '
        'nudRed5
        '
        Me.nudRed5.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR5SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed5, "nudRed5")
        Me.nudRed5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed5.Name = "nudRed5"
        Me.nudRed5.Value = My.MySettings.Default.nudR5SetPixValue
        '
        'lblCol5
        '
        Me.lblCol5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol5, "lblCol5")
        Me.lblCol5.Name = "lblCol5"
        '
        'rbColor5
        '
        resources.ApplyResources(Me.rbColor5, "rbColor5")
        Me.rbColor5.Name = "rbColor5"
        Me.rbColor5.UseVisualStyleBackColor = True
        '
        'nudBlue4
        '
        Me.nudBlue4.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudB4SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudBlue4, "nudBlue4")
        Me.nudBlue4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBlue4.Name = "nudBlue4"
        Me.nudBlue4.Value = My.MySettings.Default.nudB4SetPixValue
        '
        'nudGreen4
        '
        Me.nudGreen4.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudG4SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudGreen4, "nudGreen4")
        Me.nudGreen4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudGreen4.Name = "nudGreen4"
        Me.nudGreen4.Value = My.MySettings.Default.nudG4SetPixValue
        '
        'nudRed4
        '
        Me.nudRed4.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudR4SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudRed4, "nudRed4")
        Me.nudRed4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRed4.Name = "nudRed4"
        Me.nudRed4.Value = My.MySettings.Default.nudR4SetPixValue
        '
        'lblCol4
        '
        Me.lblCol4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol4, "lblCol4")
        Me.lblCol4.Name = "lblCol4"
        '
        'rbColor4
        '
        resources.ApplyResources(Me.rbColor4, "rbColor4")
        Me.rbColor4.Name = "rbColor4"
        Me.rbColor4.UseVisualStyleBackColor = True
        '
        'nudAlpha8
        '
        Me.nudAlpha8.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudA8SetPixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.nudAlpha8, "nudAlpha8")
        Me.nudAlpha8.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAlpha8.Name = "nudAlpha8"
        Me.nudAlpha8.Value = My.MySettings.Default.nudA8SetPixValue
        '
        'lblCol8
        '
        Me.lblCol8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol8, "lblCol8")
        Me.lblCol8.Name = "lblCol8"
        '
        'rbColor8
        '
        resources.ApplyResources(Me.rbColor8, "rbColor8")
        Me.rbColor8.Name = "rbColor8"
        Me.rbColor8.UseVisualStyleBackColor = True
        '
        'frmPixelGetSet
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudAlpha8)
        Me.Controls.Add(Me.lblCol8)
        Me.Controls.Add(Me.rbColor8)
        Me.Controls.Add(Me.nudAlpha6)
        Me.Controls.Add(Me.nudAlpha5)
        Me.Controls.Add(Me.nudAlpha4)
        Me.Controls.Add(Me.nudBlue6)
        Me.Controls.Add(Me.nudGreen6)
        Me.Controls.Add(Me.nudRed6)
        Me.Controls.Add(Me.lblCol6)
        Me.Controls.Add(Me.rbColor6)
        Me.Controls.Add(Me.nudBlue5)
        Me.Controls.Add(Me.nudGreen5)
        Me.Controls.Add(Me.nudRed5)
        Me.Controls.Add(Me.lblCol5)
        Me.Controls.Add(Me.rbColor5)
        Me.Controls.Add(Me.nudBlue4)
        Me.Controls.Add(Me.nudGreen4)
        Me.Controls.Add(Me.nudRed4)
        Me.Controls.Add(Me.lblCol4)
        Me.Controls.Add(Me.rbColor4)
        Me.Controls.Add(Me.nudAlpha7)
        Me.Controls.Add(Me.nudAlpha3)
        Me.Controls.Add(Me.nudAlpha2)
        Me.Controls.Add(Me.lblAlpha)
        Me.Controls.Add(Me.nudAlpha1)
        Me.Controls.Add(Me.lblCoordAndColor)
        Me.Controls.Add(Me.lblColMouse)
        Me.Controls.Add(Me.lblCol7)
        Me.Controls.Add(Me.rbColor7)
        Me.Controls.Add(Me.nudBlue3)
        Me.Controls.Add(Me.nudGreen3)
        Me.Controls.Add(Me.nudRed3)
        Me.Controls.Add(Me.lblCol3)
        Me.Controls.Add(Me.rbColor3)
        Me.Controls.Add(Me.nudBlue2)
        Me.Controls.Add(Me.nudGreen2)
        Me.Controls.Add(Me.nudRed2)
        Me.Controls.Add(Me.lblCol2)
        Me.Controls.Add(Me.rbColor2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudBlue1)
        Me.Controls.Add(Me.nudGreen1)
        Me.Controls.Add(Me.nudRed1)
        Me.Controls.Add(Me.lblCol1)
        Me.Controls.Add(Me.rbColor1)
        Me.Controls.Add(Me.GroupBox1)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "pixDrawPos", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = My.MySettings.Default.pixDrawPos
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPixelGetSet"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbPLA.ResumeLayout(False)
        Me.gbPLA.PerformLayout()
        CType(Me.nudCol2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlue4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGreen4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRed4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbPixelSet As System.Windows.Forms.RadioButton
    Friend WithEvents rbPixelGet As System.Windows.Forms.RadioButton
    Friend WithEvents rbColor1 As System.Windows.Forms.RadioButton
    Friend WithEvents lblCol1 As System.Windows.Forms.Label
    Friend WithEvents nudRed1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBlue1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents nudBlue2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol2 As System.Windows.Forms.Label
    Friend WithEvents rbColor2 As System.Windows.Forms.RadioButton
    Friend WithEvents nudBlue3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol3 As System.Windows.Forms.Label
    Friend WithEvents rbColor3 As System.Windows.Forms.RadioButton
    Friend WithEvents lblCol7 As System.Windows.Forms.Label
    Friend WithEvents rbColor7 As System.Windows.Forms.RadioButton
    Friend WithEvents btnSelCol As System.Windows.Forms.Button
    Friend WithEvents rbNoEffect As System.Windows.Forms.RadioButton
    Friend WithEvents lblColMouse As System.Windows.Forms.Label
    Friend WithEvents lblCoordAndColor As System.Windows.Forms.Label
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents nudAlpha7 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAlpha3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAlpha2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAlpha As System.Windows.Forms.Label
    Friend WithEvents nudAlpha1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbPLA As System.Windows.Forms.GroupBox
    Friend WithEvents rbArea As System.Windows.Forms.RadioButton
    Friend WithEvents rbLine As System.Windows.Forms.RadioButton
    Friend WithEvents rbPoint As System.Windows.Forms.RadioButton
    Friend WithEvents btnBackLineArea As System.Windows.Forms.Button
    Friend WithEvents nudAlpha6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAlpha5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAlpha4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBlue6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol6 As System.Windows.Forms.Label
    Friend WithEvents rbColor6 As System.Windows.Forms.RadioButton
    Friend WithEvents nudBlue5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol5 As System.Windows.Forms.Label
    Friend WithEvents rbColor5 As System.Windows.Forms.RadioButton
    Friend WithEvents nudBlue4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGreen4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRed4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol4 As System.Windows.Forms.Label
    Friend WithEvents rbColor4 As System.Windows.Forms.RadioButton
    Friend WithEvents nudAlpha8 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCol8 As System.Windows.Forms.Label
    Friend WithEvents rbColor8 As System.Windows.Forms.RadioButton
    Friend WithEvents rbGradation As System.Windows.Forms.RadioButton
    Friend WithEvents nudCol2 As System.Windows.Forms.NumericUpDown
End Class
