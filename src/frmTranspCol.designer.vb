<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTranspCol
    Inherits System.Windows.Forms.Form

    'フォームで Dispose をオーバーライドしてコンポーネントのリストをクリーンアップします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 次のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTranspCol))
        Me.lblCoordAndColor = New System.Windows.Forms.Label()
        Me.lblColMouse = New System.Windows.Forms.Label()
        Me.btnSelColTable = New System.Windows.Forms.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.rbMovePicBox = New System.Windows.Forms.RadioButton()
        Me.rbClickTwice = New System.Windows.Forms.RadioButton()
        Me.tbhRect2 = New System.Windows.Forms.TextBox()
        Me.tbwRect2 = New System.Windows.Forms.TextBox()
        Me.tbyRect2 = New System.Windows.Forms.TextBox()
        Me.tbxRect2 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.nudDelIsoArea = New System.Windows.Forms.NumericUpDown()
        Me.btnInitImBack = New System.Windows.Forms.Button()
        Me.btnBack2OrgCol = New System.Windows.Forms.Button()
        Me.rbSetPixelwTargetCol = New System.Windows.Forms.RadioButton()
        Me.rbResetPixel = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnC2CBack = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.rbBp1 = New System.Windows.Forms.RadioButton()
        Me.rbGp1 = New System.Windows.Forms.RadioButton()
        Me.rbRp1 = New System.Windows.Forms.RadioButton()
        Me.rbNop1 = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnWholeImRegion = New System.Windows.Forms.Button()
        Me.btnDispRegion = New System.Windows.Forms.Button()
        Me.gbRectOrLine = New System.Windows.Forms.GroupBox()
        Me.rbLine = New System.Windows.Forms.RadioButton()
        Me.rbFill = New System.Windows.Forms.RadioButton()
        Me.rbRect = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.nudC1024tol = New System.Windows.Forms.NumericUpDown()
        Me.nudV255tol = New System.Windows.Forms.NumericUpDown()
        Me.rbCol2col = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.nudAt = New System.Windows.Forms.NumericUpDown()
        Me.rbTargetCol = New System.Windows.Forms.RadioButton()
        Me.lblTargetColRect = New System.Windows.Forms.Label()
        Me.lblTargetColVal = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbFillOriginalCol = New System.Windows.Forms.RadioButton()
        Me.rbFillatClick = New System.Windows.Forms.RadioButton()
        Me.btnSwell = New System.Windows.Forms.Button()
        Me.btnShrink = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnInverse = New System.Windows.Forms.Button()
        CType(Me.nudDelIsoArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbRectOrLine.SuspendLayout()
        CType(Me.nudC1024tol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudV255tol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudAt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCoordAndColor
        '
        Me.lblCoordAndColor.AccessibleDescription = Nothing
        Me.lblCoordAndColor.AccessibleName = Nothing
        resources.ApplyResources(Me.lblCoordAndColor, "lblCoordAndColor")
        Me.lblCoordAndColor.Font = Nothing
        Me.lblCoordAndColor.Name = "lblCoordAndColor"
        '
        'lblColMouse
        '
        Me.lblColMouse.AccessibleDescription = Nothing
        Me.lblColMouse.AccessibleName = Nothing
        resources.ApplyResources(Me.lblColMouse, "lblColMouse")
        Me.lblColMouse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblColMouse.Font = Nothing
        Me.lblColMouse.Name = "lblColMouse"
        '
        'btnSelColTable
        '
        Me.btnSelColTable.AccessibleDescription = Nothing
        Me.btnSelColTable.AccessibleName = Nothing
        resources.ApplyResources(Me.btnSelColTable, "btnSelColTable")
        Me.btnSelColTable.BackgroundImage = Nothing
        Me.btnSelColTable.Font = Nothing
        Me.btnSelColTable.Name = "btnSelColTable"
        Me.btnSelColTable.UseVisualStyleBackColor = True
        '
        'rbMovePicBox
        '
        Me.rbMovePicBox.AccessibleDescription = Nothing
        Me.rbMovePicBox.AccessibleName = Nothing
        resources.ApplyResources(Me.rbMovePicBox, "rbMovePicBox")
        Me.rbMovePicBox.BackColor = System.Drawing.Color.Transparent
        Me.rbMovePicBox.BackgroundImage = Nothing
        Me.rbMovePicBox.Font = Nothing
        Me.rbMovePicBox.Name = "rbMovePicBox"
        Me.rbMovePicBox.UseVisualStyleBackColor = False
        '
        'rbClickTwice
        '
        Me.rbClickTwice.AccessibleDescription = Nothing
        Me.rbClickTwice.AccessibleName = Nothing
        resources.ApplyResources(Me.rbClickTwice, "rbClickTwice")
        Me.rbClickTwice.BackgroundImage = Nothing
        Me.rbClickTwice.Font = Nothing
        Me.rbClickTwice.Name = "rbClickTwice"
        Me.rbClickTwice.UseVisualStyleBackColor = True
        '
        'tbhRect2
        '
        Me.tbhRect2.AccessibleDescription = Nothing
        Me.tbhRect2.AccessibleName = Nothing
        resources.ApplyResources(Me.tbhRect2, "tbhRect2")
        Me.tbhRect2.BackgroundImage = Nothing
        Me.tbhRect2.Font = Nothing
        Me.tbhRect2.Name = "tbhRect2"
        '
        'tbwRect2
        '
        Me.tbwRect2.AccessibleDescription = Nothing
        Me.tbwRect2.AccessibleName = Nothing
        resources.ApplyResources(Me.tbwRect2, "tbwRect2")
        Me.tbwRect2.BackgroundImage = Nothing
        Me.tbwRect2.Font = Nothing
        Me.tbwRect2.Name = "tbwRect2"
        '
        'tbyRect2
        '
        Me.tbyRect2.AccessibleDescription = Nothing
        Me.tbyRect2.AccessibleName = Nothing
        resources.ApplyResources(Me.tbyRect2, "tbyRect2")
        Me.tbyRect2.BackgroundImage = Nothing
        Me.tbyRect2.Font = Nothing
        Me.tbyRect2.Name = "tbyRect2"
        '
        'tbxRect2
        '
        Me.tbxRect2.AccessibleDescription = Nothing
        Me.tbxRect2.AccessibleName = Nothing
        resources.ApplyResources(Me.tbxRect2, "tbxRect2")
        Me.tbxRect2.BackgroundImage = Nothing
        Me.tbxRect2.Font = Nothing
        Me.tbxRect2.Name = "tbxRect2"
        '
        'Label16
        '
        Me.Label16.AccessibleDescription = Nothing
        Me.Label16.AccessibleName = Nothing
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Font = Nothing
        Me.Label16.Name = "Label16"
        '
        'nudDelIsoArea
        '
        Me.nudDelIsoArea.AccessibleDescription = Nothing
        Me.nudDelIsoArea.AccessibleName = Nothing
        resources.ApplyResources(Me.nudDelIsoArea, "nudDelIsoArea")
        Me.nudDelIsoArea.Font = Nothing
        Me.nudDelIsoArea.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudDelIsoArea.Name = "nudDelIsoArea"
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
        'btnBack2OrgCol
        '
        Me.btnBack2OrgCol.AccessibleDescription = Nothing
        Me.btnBack2OrgCol.AccessibleName = Nothing
        resources.ApplyResources(Me.btnBack2OrgCol, "btnBack2OrgCol")
        Me.btnBack2OrgCol.BackgroundImage = Nothing
        Me.btnBack2OrgCol.Font = Nothing
        Me.btnBack2OrgCol.Name = "btnBack2OrgCol"
        Me.btnBack2OrgCol.UseVisualStyleBackColor = True
        '
        'rbSetPixelwTargetCol
        '
        Me.rbSetPixelwTargetCol.AccessibleDescription = Nothing
        Me.rbSetPixelwTargetCol.AccessibleName = Nothing
        resources.ApplyResources(Me.rbSetPixelwTargetCol, "rbSetPixelwTargetCol")
        Me.rbSetPixelwTargetCol.BackgroundImage = Nothing
        Me.rbSetPixelwTargetCol.Font = Nothing
        Me.rbSetPixelwTargetCol.Name = "rbSetPixelwTargetCol"
        Me.rbSetPixelwTargetCol.TabStop = True
        Me.rbSetPixelwTargetCol.UseVisualStyleBackColor = True
        '
        'rbResetPixel
        '
        Me.rbResetPixel.AccessibleDescription = Nothing
        Me.rbResetPixel.AccessibleName = Nothing
        resources.ApplyResources(Me.rbResetPixel, "rbResetPixel")
        Me.rbResetPixel.BackgroundImage = Nothing
        Me.rbResetPixel.Font = Nothing
        Me.rbResetPixel.Name = "rbResetPixel"
        Me.rbResetPixel.TabStop = True
        Me.rbResetPixel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'btnC2CBack
        '
        Me.btnC2CBack.AccessibleDescription = Nothing
        Me.btnC2CBack.AccessibleName = Nothing
        resources.ApplyResources(Me.btnC2CBack, "btnC2CBack")
        Me.btnC2CBack.BackgroundImage = Nothing
        Me.btnC2CBack.Font = Nothing
        Me.btnC2CBack.Name = "btnC2CBack"
        Me.btnC2CBack.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.AccessibleDescription = Nothing
        Me.GroupBox5.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.BackgroundImage = Nothing
        Me.GroupBox5.Controls.Add(Me.rbBp1)
        Me.GroupBox5.Controls.Add(Me.rbGp1)
        Me.GroupBox5.Controls.Add(Me.rbRp1)
        Me.GroupBox5.Controls.Add(Me.rbNop1)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'rbBp1
        '
        Me.rbBp1.AccessibleDescription = Nothing
        Me.rbBp1.AccessibleName = Nothing
        resources.ApplyResources(Me.rbBp1, "rbBp1")
        Me.rbBp1.BackgroundImage = Nothing
        Me.rbBp1.Font = Nothing
        Me.rbBp1.Name = "rbBp1"
        Me.rbBp1.UseVisualStyleBackColor = True
        '
        'rbGp1
        '
        Me.rbGp1.AccessibleDescription = Nothing
        Me.rbGp1.AccessibleName = Nothing
        resources.ApplyResources(Me.rbGp1, "rbGp1")
        Me.rbGp1.BackgroundImage = Nothing
        Me.rbGp1.Font = Nothing
        Me.rbGp1.Name = "rbGp1"
        Me.rbGp1.UseVisualStyleBackColor = True
        '
        'rbRp1
        '
        Me.rbRp1.AccessibleDescription = Nothing
        Me.rbRp1.AccessibleName = Nothing
        resources.ApplyResources(Me.rbRp1, "rbRp1")
        Me.rbRp1.BackgroundImage = Nothing
        Me.rbRp1.Font = Nothing
        Me.rbRp1.Name = "rbRp1"
        Me.rbRp1.UseVisualStyleBackColor = True
        '
        'rbNop1
        '
        Me.rbNop1.AccessibleDescription = Nothing
        Me.rbNop1.AccessibleName = Nothing
        resources.ApplyResources(Me.rbNop1, "rbNop1")
        Me.rbNop1.BackColor = System.Drawing.Color.Transparent
        Me.rbNop1.BackgroundImage = Nothing
        Me.rbNop1.Checked = True
        Me.rbNop1.Font = Nothing
        Me.rbNop1.Name = "rbNop1"
        Me.rbNop1.TabStop = True
        Me.rbNop1.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = Nothing
        Me.Label8.AccessibleName = Nothing
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'GroupBox4
        '
        Me.GroupBox4.AccessibleDescription = Nothing
        Me.GroupBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.BackgroundImage = Nothing
        Me.GroupBox4.Controls.Add(Me.btnWholeImRegion)
        Me.GroupBox4.Controls.Add(Me.btnDispRegion)
        Me.GroupBox4.Controls.Add(Me.tbwRect2)
        Me.GroupBox4.Controls.Add(Me.tbhRect2)
        Me.GroupBox4.Controls.Add(Me.tbyRect2)
        Me.GroupBox4.Controls.Add(Me.tbxRect2)
        Me.GroupBox4.Controls.Add(Me.rbClickTwice)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.gbRectOrLine)
        Me.GroupBox4.Font = Nothing
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'btnWholeImRegion
        '
        Me.btnWholeImRegion.AccessibleDescription = Nothing
        Me.btnWholeImRegion.AccessibleName = Nothing
        resources.ApplyResources(Me.btnWholeImRegion, "btnWholeImRegion")
        Me.btnWholeImRegion.BackgroundImage = Nothing
        Me.btnWholeImRegion.Font = Nothing
        Me.btnWholeImRegion.Name = "btnWholeImRegion"
        Me.btnWholeImRegion.UseVisualStyleBackColor = True
        '
        'btnDispRegion
        '
        Me.btnDispRegion.AccessibleDescription = Nothing
        Me.btnDispRegion.AccessibleName = Nothing
        resources.ApplyResources(Me.btnDispRegion, "btnDispRegion")
        Me.btnDispRegion.BackgroundImage = Nothing
        Me.btnDispRegion.Font = Nothing
        Me.btnDispRegion.Name = "btnDispRegion"
        Me.btnDispRegion.UseVisualStyleBackColor = True
        '
        'gbRectOrLine
        '
        Me.gbRectOrLine.AccessibleDescription = Nothing
        Me.gbRectOrLine.AccessibleName = Nothing
        resources.ApplyResources(Me.gbRectOrLine, "gbRectOrLine")
        Me.gbRectOrLine.BackColor = System.Drawing.Color.Transparent
        Me.gbRectOrLine.BackgroundImage = Nothing
        Me.gbRectOrLine.Controls.Add(Me.rbLine)
        Me.gbRectOrLine.Controls.Add(Me.rbFill)
        Me.gbRectOrLine.Controls.Add(Me.rbRect)
        Me.gbRectOrLine.Font = Nothing
        Me.gbRectOrLine.Name = "gbRectOrLine"
        Me.gbRectOrLine.TabStop = False
        '
        'rbLine
        '
        Me.rbLine.AccessibleDescription = Nothing
        Me.rbLine.AccessibleName = Nothing
        resources.ApplyResources(Me.rbLine, "rbLine")
        Me.rbLine.BackgroundImage = Nothing
        Me.rbLine.Font = Nothing
        Me.rbLine.Name = "rbLine"
        Me.rbLine.TabStop = True
        Me.rbLine.UseVisualStyleBackColor = True
        '
        'rbFill
        '
        Me.rbFill.AccessibleDescription = Nothing
        Me.rbFill.AccessibleName = Nothing
        resources.ApplyResources(Me.rbFill, "rbFill")
        Me.rbFill.BackgroundImage = Nothing
        Me.rbFill.Font = Nothing
        Me.rbFill.Name = "rbFill"
        Me.rbFill.TabStop = True
        Me.rbFill.UseVisualStyleBackColor = True
        '
        'rbRect
        '
        Me.rbRect.AccessibleDescription = Nothing
        Me.rbRect.AccessibleName = Nothing
        resources.ApplyResources(Me.rbRect, "rbRect")
        Me.rbRect.BackgroundImage = Nothing
        Me.rbRect.Font = Nothing
        Me.rbRect.Name = "rbRect"
        Me.rbRect.TabStop = True
        Me.rbRect.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'nudC1024tol
        '
        Me.nudC1024tol.AccessibleDescription = Nothing
        Me.nudC1024tol.AccessibleName = Nothing
        resources.ApplyResources(Me.nudC1024tol, "nudC1024tol")
        Me.nudC1024tol.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudC1024tolValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudC1024tol.Font = Nothing
        Me.nudC1024tol.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.nudC1024tol.Name = "nudC1024tol"
        Me.nudC1024tol.Value = My.MySettings.Default.nudC1024tolValue
        '
        'nudV255tol
        '
        Me.nudV255tol.AccessibleDescription = Nothing
        Me.nudV255tol.AccessibleName = Nothing
        resources.ApplyResources(Me.nudV255tol, "nudV255tol")
        Me.nudV255tol.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudV255tolValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudV255tol.Font = Nothing
        Me.nudV255tol.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudV255tol.Name = "nudV255tol"
        Me.nudV255tol.Value = My.MySettings.Default.nudV255tolValue
        '
        'rbCol2col
        '
        Me.rbCol2col.AccessibleDescription = Nothing
        Me.rbCol2col.AccessibleName = Nothing
        resources.ApplyResources(Me.rbCol2col, "rbCol2col")
        Me.rbCol2col.BackgroundImage = Nothing
        Me.rbCol2col.Font = Nothing
        Me.rbCol2col.Name = "rbCol2col"
        Me.rbCol2col.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.nudAt)
        Me.GroupBox1.Controls.Add(Me.rbTargetCol)
        Me.GroupBox1.Controls.Add(Me.lblTargetColRect)
        Me.GroupBox1.Controls.Add(Me.lblTargetColVal)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Controls.Add(Me.btnSelColTable)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'nudAt
        '
        Me.nudAt.AccessibleDescription = Nothing
        Me.nudAt.AccessibleName = Nothing
        resources.ApplyResources(Me.nudAt, "nudAt")
        Me.nudAt.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudAtValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudAt.Font = Nothing
        Me.nudAt.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudAt.Name = "nudAt"
        Me.nudAt.Value = My.MySettings.Default.nudAtValue
        '
        'rbTargetCol
        '
        Me.rbTargetCol.AccessibleDescription = Nothing
        Me.rbTargetCol.AccessibleName = Nothing
        resources.ApplyResources(Me.rbTargetCol, "rbTargetCol")
        Me.rbTargetCol.BackgroundImage = Nothing
        Me.rbTargetCol.Font = Nothing
        Me.rbTargetCol.Name = "rbTargetCol"
        Me.rbTargetCol.UseVisualStyleBackColor = True
        '
        'lblTargetColRect
        '
        Me.lblTargetColRect.AccessibleDescription = Nothing
        Me.lblTargetColRect.AccessibleName = Nothing
        resources.ApplyResources(Me.lblTargetColRect, "lblTargetColRect")
        Me.lblTargetColRect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTargetColRect.Font = Nothing
        Me.lblTargetColRect.Name = "lblTargetColRect"
        '
        'lblTargetColVal
        '
        Me.lblTargetColVal.AccessibleDescription = Nothing
        Me.lblTargetColVal.AccessibleName = Nothing
        resources.ApplyResources(Me.lblTargetColVal, "lblTargetColVal")
        Me.lblTargetColVal.Font = Nothing
        Me.lblTargetColVal.Name = "lblTargetColVal"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = Nothing
        Me.GroupBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.BackgroundImage = Nothing
        Me.GroupBox2.Controls.Add(Me.rbFillOriginalCol)
        Me.GroupBox2.Controls.Add(Me.rbFillatClick)
        Me.GroupBox2.Controls.Add(Me.nudDelIsoArea)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.nudC1024tol)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.nudV255tol)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.rbCol2col)
        Me.GroupBox2.Font = Nothing
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'rbFillOriginalCol
        '
        Me.rbFillOriginalCol.AccessibleDescription = Nothing
        Me.rbFillOriginalCol.AccessibleName = Nothing
        resources.ApplyResources(Me.rbFillOriginalCol, "rbFillOriginalCol")
        Me.rbFillOriginalCol.BackgroundImage = Nothing
        Me.rbFillOriginalCol.Font = Nothing
        Me.rbFillOriginalCol.Name = "rbFillOriginalCol"
        Me.rbFillOriginalCol.UseVisualStyleBackColor = True
        '
        'rbFillatClick
        '
        Me.rbFillatClick.AccessibleDescription = Nothing
        Me.rbFillatClick.AccessibleName = Nothing
        resources.ApplyResources(Me.rbFillatClick, "rbFillatClick")
        Me.rbFillatClick.BackgroundImage = Nothing
        Me.rbFillatClick.Checked = True
        Me.rbFillatClick.Font = Nothing
        Me.rbFillatClick.Name = "rbFillatClick"
        Me.rbFillatClick.TabStop = True
        Me.rbFillatClick.UseVisualStyleBackColor = True
        '
        'btnSwell
        '
        Me.btnSwell.AccessibleDescription = Nothing
        Me.btnSwell.AccessibleName = Nothing
        resources.ApplyResources(Me.btnSwell, "btnSwell")
        Me.btnSwell.BackgroundImage = Nothing
        Me.btnSwell.Font = Nothing
        Me.btnSwell.Name = "btnSwell"
        Me.btnSwell.UseVisualStyleBackColor = True
        '
        'btnShrink
        '
        Me.btnShrink.AccessibleDescription = Nothing
        Me.btnShrink.AccessibleName = Nothing
        resources.ApplyResources(Me.btnShrink, "btnShrink")
        Me.btnShrink.BackgroundImage = Nothing
        Me.btnShrink.Font = Nothing
        Me.btnShrink.Name = "btnShrink"
        Me.btnShrink.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.AccessibleDescription = Nothing
        Me.GroupBox3.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackgroundImage = Nothing
        Me.GroupBox3.Controls.Add(Me.btnBack2OrgCol)
        Me.GroupBox3.Controls.Add(Me.rbResetPixel)
        Me.GroupBox3.Controls.Add(Me.rbSetPixelwTargetCol)
        Me.GroupBox3.Font = Nothing
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'btnInverse
        '
        Me.btnInverse.AccessibleDescription = Nothing
        Me.btnInverse.AccessibleName = Nothing
        resources.ApplyResources(Me.btnInverse, "btnInverse")
        Me.btnInverse.BackgroundImage = Nothing
        Me.btnInverse.Font = Nothing
        Me.btnInverse.Name = "btnInverse"
        Me.btnInverse.UseVisualStyleBackColor = True
        '
        'frmTranspCol
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.btnInverse)
        Me.Controls.Add(Me.btnInitImBack)
        Me.Controls.Add(Me.btnSwell)
        Me.Controls.Add(Me.btnShrink)
        Me.Controls.Add(Me.btnC2CBack)
        Me.Controls.Add(Me.rbMovePicBox)
        Me.Controls.Add(Me.lblCoordAndColor)
        Me.Controls.Add(Me.lblColMouse)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "ftmTranspColLocation", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = My.MySettings.Default.ftmTranspColLocation
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTranspCol"
        Me.TopMost = True
        CType(Me.nudDelIsoArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.gbRectOrLine.ResumeLayout(False)
        Me.gbRectOrLine.PerformLayout()
        CType(Me.nudC1024tol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudV255tol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudAt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCoordAndColor As System.Windows.Forms.Label
    Friend WithEvents lblColMouse As System.Windows.Forms.Label
    Friend WithEvents btnSelColTable As System.Windows.Forms.Button
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents rbMovePicBox As System.Windows.Forms.RadioButton
    Friend WithEvents rbClickTwice As System.Windows.Forms.RadioButton
    Friend WithEvents tbhRect2 As System.Windows.Forms.TextBox
    Friend WithEvents tbwRect2 As System.Windows.Forms.TextBox
    Friend WithEvents tbyRect2 As System.Windows.Forms.TextBox
    Friend WithEvents tbxRect2 As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents rbRp1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbNop1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbBp1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbGp1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnC2CBack As System.Windows.Forms.Button
    Friend WithEvents rbResetPixel As System.Windows.Forms.RadioButton
    Friend WithEvents rbSetPixelwTargetCol As System.Windows.Forms.RadioButton
    Friend WithEvents btnBack2OrgCol As System.Windows.Forms.Button
    Friend WithEvents btnInitImBack As System.Windows.Forms.Button
    Friend WithEvents nudDelIsoArea As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnDispRegion As System.Windows.Forms.Button
    Friend WithEvents gbRectOrLine As System.Windows.Forms.GroupBox
    Friend WithEvents rbLine As System.Windows.Forms.RadioButton
    Friend WithEvents rbFill As System.Windows.Forms.RadioButton
    Friend WithEvents rbRect As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents nudC1024tol As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudV255tol As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbCol2col As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTargetColVal As System.Windows.Forms.Label
    Friend WithEvents btnSwell As System.Windows.Forms.Button
    Friend WithEvents btnShrink As System.Windows.Forms.Button
    Friend WithEvents rbFillatClick As System.Windows.Forms.RadioButton
    Friend WithEvents nudAt As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbTargetCol As System.Windows.Forms.RadioButton
    Friend WithEvents lblTargetColRect As System.Windows.Forms.Label
    Friend WithEvents rbFillOriginalCol As System.Windows.Forms.RadioButton
    Friend WithEvents btnWholeImRegion As System.Windows.Forms.Button
    Friend WithEvents btnInverse As System.Windows.Forms.Button
End Class
