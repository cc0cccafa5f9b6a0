Partial Class frmImrMain
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャはデザイナに必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImrMain))
        Me.btnExe = New System.Windows.Forms.Button
        Me.gbImInSel = New System.Windows.Forms.GroupBox
        Me.tbImFileInfo = New System.Windows.Forms.TextBox
        Me.tbImInFN = New System.Windows.Forms.TextBox
        Me.btnImInSel = New System.Windows.Forms.Button
        Me.btnImInDisp = New System.Windows.Forms.Button
        Me.gbWhiteBalance = New System.Windows.Forms.GroupBox
        Me.btnWBClickOnOff = New System.Windows.Forms.Button
        Me.nudColorTemp = New System.Windows.Forms.NumericUpDown
        Me.nudWBPixels = New System.Windows.Forms.NumericUpDown
        Me.lblKelvin = New System.Windows.Forms.Label
        Me.rbWBPixels = New System.Windows.Forms.RadioButton
        Me.rbColorTemp = New System.Windows.Forms.RadioButton
        Me.lblCol = New System.Windows.Forms.Label
        Me.lblPixAv = New System.Windows.Forms.Label
        Me.gbProcLevel = New System.Windows.Forms.GroupBox
        Me.nudGrayGainCtrl = New System.Windows.Forms.NumericUpDown
        Me.lblGrayGainCtrl = New System.Windows.Forms.Label
        Me.nudProcLevel = New System.Windows.Forms.NumericUpDown
        Me.lblProcLevel = New System.Windows.Forms.Label
        Me.cbProcLevel = New System.Windows.Forms.CheckBox
        Me.gbEdgeLevel = New System.Windows.Forms.GroupBox
        Me.lblNoiseDel = New System.Windows.Forms.Label
        Me.nudNoiseDel = New System.Windows.Forms.NumericUpDown
        Me.nudEdgeLevel = New System.Windows.Forms.NumericUpDown
        Me.lblEdgeLevel = New System.Windows.Forms.Label
        Me.cbEdgeLevel = New System.Windows.Forms.CheckBox
        Me.gbDropProc = New System.Windows.Forms.GroupBox
        Me.nudImQuality = New System.Windows.Forms.NumericUpDown
        Me.combDragDropOutFNExt = New System.Windows.Forms.ComboBox
        Me.lblImFormat = New System.Windows.Forms.Label
        Me.lblImQuality = New System.Windows.Forms.Label
        Me.cbImOutSave = New System.Windows.Forms.CheckBox
        Me.cbImOutDisp = New System.Windows.Forms.CheckBox
        Me.cbImInDisp = New System.Windows.Forms.CheckBox
        Me.btnDefaultPar = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.gbImOut = New System.Windows.Forms.GroupBox
        Me.nudSuffix = New System.Windows.Forms.NumericUpDown
        Me.tbSuffix = New System.Windows.Forms.TextBox
        Me.tbImOutFN = New System.Windows.Forms.TextBox
        Me.lblNoDir = New System.Windows.Forms.Label
        Me.btnPrefix = New System.Windows.Forms.Button
        Me.cbSuffix = New System.Windows.Forms.CheckBox
        Me.cbProcTag = New System.Windows.Forms.CheckBox
        Me.cbImInFn = New System.Windows.Forms.CheckBox
        Me.tbPrefix = New System.Windows.Forms.TextBox
        Me.lblSuffix = New System.Windows.Forms.Label
        Me.gbCorrectionOrEffect = New System.Windows.Forms.GroupBox
        Me.rbEffect = New System.Windows.Forms.RadioButton
        Me.rbCorrection = New System.Windows.Forms.RadioButton
        Me.btnStopDragDropProc = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.gbImSizeLimit = New System.Windows.Forms.GroupBox
        Me.rbSubsampling = New System.Windows.Forms.RadioButton
        Me.tbWOutLimit = New System.Windows.Forms.TextBox
        Me.rbCenter = New System.Windows.Forms.RadioButton
        Me.rbReduce = New System.Windows.Forms.RadioButton
        Me.tbDpi = New System.Windows.Forms.TextBox
        Me.lblDpi = New System.Windows.Forms.Label
        Me.tbHOutLimit = New System.Windows.Forms.TextBox
        Me.lblHOutLimit = New System.Windows.Forms.Label
        Me.lblWOutLimit = New System.Windows.Forms.Label
        Me.cbImSizeLimit = New System.Windows.Forms.CheckBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.imrFileFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImInSelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.JpegSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BmpSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GifSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IcoSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PngSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TifSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveImageROIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.JpegFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BmpFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GifFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IcoFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PngFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TifFramingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imrAppExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imrImProcToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imrColGainCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WhiteBalanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imrOutLineLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileCopyCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScreenCaptureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.imrImDelDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ヘルプHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.openManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutThisSoftwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LanguagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.gbPixelCol = New System.Windows.Forms.GroupBox
        Me.lblpixcolcol = New System.Windows.Forms.Label
        Me.lblpixcoordcol = New System.Windows.Forms.Label
        Me.gbImInSel.SuspendLayout()
        Me.gbWhiteBalance.SuspendLayout()
        CType(Me.nudColorTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWBPixels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbProcLevel.SuspendLayout()
        CType(Me.nudGrayGainCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudProcLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbEdgeLevel.SuspendLayout()
        CType(Me.nudNoiseDel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEdgeLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDropProc.SuspendLayout()
        CType(Me.nudImQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbImOut.SuspendLayout()
        CType(Me.nudSuffix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCorrectionOrEffect.SuspendLayout()
        Me.gbImSizeLimit.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.gbPixelCol.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExe
        '
        Me.btnExe.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Int32), CType(CType(192, Byte), Int32), CType(CType(255, Byte), Int32))
        resources.ApplyResources(Me.btnExe, "btnExe")
        Me.btnExe.Name = "btnExe"
        Me.btnExe.UseVisualStyleBackColor = True
        '
        'gbImInSel
        '
        Me.gbImInSel.Controls.Add(Me.tbImFileInfo)
        Me.gbImInSel.Controls.Add(Me.tbImInFN)
        Me.gbImInSel.Controls.Add(Me.btnImInSel)
        Me.gbImInSel.Controls.Add(Me.btnImInDisp)
        resources.ApplyResources(Me.gbImInSel, "gbImInSel")
        Me.gbImInSel.Name = "gbImInSel"
        Me.gbImInSel.TabStop = False
        '
        'tbImFileInfo
        '
        Me.tbImFileInfo.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.tbImFileInfo, "tbImFileInfo")
        Me.tbImFileInfo.Name = "tbImFileInfo"
        Me.tbImFileInfo.ReadOnly = True
        Me.tbImFileInfo.TabStop = False
        '
        'tbImInFN
        '
        Me.tbImInFN.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbImInFNText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbImInFN, "tbImInFN")
        Me.tbImInFN.Name = "tbImInFN"
        Me.tbImInFN.Text = My.MySettings.Default.tbImInFNText
        '
        'btnImInSel
        '
        resources.ApplyResources(Me.btnImInSel, "btnImInSel")
        Me.btnImInSel.Name = "btnImInSel"
        Me.btnImInSel.UseVisualStyleBackColor = True
        '
        'btnImInDisp
        '
        resources.ApplyResources(Me.btnImInDisp, "btnImInDisp")
        Me.btnImInDisp.Name = "btnImInDisp"
        Me.btnImInDisp.UseVisualStyleBackColor = True
        '
        'gbWhiteBalance
        '
        Me.gbWhiteBalance.BackColor = System.Drawing.SystemColors.Control
        Me.gbWhiteBalance.Controls.Add(Me.btnWBClickOnOff)
        Me.gbWhiteBalance.Controls.Add(Me.nudColorTemp)
        Me.gbWhiteBalance.Controls.Add(Me.nudWBPixels)
        Me.gbWhiteBalance.Controls.Add(Me.lblKelvin)
        Me.gbWhiteBalance.Controls.Add(Me.rbWBPixels)
        Me.gbWhiteBalance.Controls.Add(Me.rbColorTemp)
        Me.gbWhiteBalance.Controls.Add(Me.lblCol)
        Me.gbWhiteBalance.Controls.Add(Me.lblPixAv)
        resources.ApplyResources(Me.gbWhiteBalance, "gbWhiteBalance")
        Me.gbWhiteBalance.Name = "gbWhiteBalance"
        Me.gbWhiteBalance.TabStop = False
        '
        'btnWBClickOnOff
        '
        resources.ApplyResources(Me.btnWBClickOnOff, "btnWBClickOnOff")
        Me.btnWBClickOnOff.Name = "btnWBClickOnOff"
        Me.btnWBClickOnOff.UseVisualStyleBackColor = True
        '
        'nudColorTemp
        '
        Me.nudColorTemp.Increment = New Decimal(New Integer() {200, 0, 0, 0})
        resources.ApplyResources(Me.nudColorTemp, "nudColorTemp")
        Me.nudColorTemp.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.nudColorTemp.Minimum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudColorTemp.Name = "nudColorTemp"
        Me.nudColorTemp.Value = New Decimal(New Integer() {10000, 0, 0, 0})
        '
        'nudWBPixels
        '
        Me.nudWBPixels.Increment = New Decimal(New Integer() {4, 0, 0, 0})
        resources.ApplyResources(Me.nudWBPixels, "nudWBPixels")
        Me.nudWBPixels.Maximum = New Decimal(New Integer() {25, 0, 0, 0})
        Me.nudWBPixels.Name = "nudWBPixels"
        Me.nudWBPixels.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'lblKelvin
        '
        resources.ApplyResources(Me.lblKelvin, "lblKelvin")
        Me.lblKelvin.Name = "lblKelvin"
        '
        'rbWBPixels
        '
        resources.ApplyResources(Me.rbWBPixels, "rbWBPixels")
        Me.rbWBPixels.Name = "rbWBPixels"
        Me.rbWBPixels.UseVisualStyleBackColor = True
        '
        'rbColorTemp
        '
        resources.ApplyResources(Me.rbColorTemp, "rbColorTemp")
        Me.rbColorTemp.Checked = True
        Me.rbColorTemp.Name = "rbColorTemp"
        Me.rbColorTemp.TabStop = True
        Me.rbColorTemp.UseVisualStyleBackColor = True
        '
        'lblCol
        '
        Me.lblCol.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCol, "lblCol")
        Me.lblCol.Name = "lblCol"
        '
        'lblPixAv
        '
        resources.ApplyResources(Me.lblPixAv, "lblPixAv")
        Me.lblPixAv.Name = "lblPixAv"
        '
        'gbProcLevel
        '
        Me.gbProcLevel.Controls.Add(Me.nudGrayGainCtrl)
        Me.gbProcLevel.Controls.Add(Me.lblGrayGainCtrl)
        Me.gbProcLevel.Controls.Add(Me.nudProcLevel)
        Me.gbProcLevel.Controls.Add(Me.lblProcLevel)
        Me.gbProcLevel.Controls.Add(Me.cbProcLevel)
        resources.ApplyResources(Me.gbProcLevel, "gbProcLevel")
        Me.gbProcLevel.Name = "gbProcLevel"
        Me.gbProcLevel.TabStop = False
        '
        'nudGrayGainCtrl
        '
        resources.ApplyResources(Me.nudGrayGainCtrl, "nudGrayGainCtrl")
        Me.nudGrayGainCtrl.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudGrayGainCtrl.Name = "nudGrayGainCtrl"
        Me.nudGrayGainCtrl.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblGrayGainCtrl
        '
        resources.ApplyResources(Me.lblGrayGainCtrl, "lblGrayGainCtrl")
        Me.lblGrayGainCtrl.Name = "lblGrayGainCtrl"
        '
        'nudProcLevel
        '
        resources.ApplyResources(Me.nudProcLevel, "nudProcLevel")
        Me.nudProcLevel.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudProcLevel.Name = "nudProcLevel"
        Me.nudProcLevel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblProcLevel
        '
        resources.ApplyResources(Me.lblProcLevel, "lblProcLevel")
        Me.lblProcLevel.Name = "lblProcLevel"
        '
        'cbProcLevel
        '
        resources.ApplyResources(Me.cbProcLevel, "cbProcLevel")
        Me.cbProcLevel.Checked = True
        Me.cbProcLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProcLevel.Name = "cbProcLevel"
        Me.cbProcLevel.UseVisualStyleBackColor = True
        '
        'gbEdgeLevel
        '
        Me.gbEdgeLevel.Controls.Add(Me.lblNoiseDel)
        Me.gbEdgeLevel.Controls.Add(Me.nudNoiseDel)
        Me.gbEdgeLevel.Controls.Add(Me.nudEdgeLevel)
        Me.gbEdgeLevel.Controls.Add(Me.lblEdgeLevel)
        Me.gbEdgeLevel.Controls.Add(Me.cbEdgeLevel)
        resources.ApplyResources(Me.gbEdgeLevel, "gbEdgeLevel")
        Me.gbEdgeLevel.Name = "gbEdgeLevel"
        Me.gbEdgeLevel.TabStop = False
        '
        'lblNoiseDel
        '
        resources.ApplyResources(Me.lblNoiseDel, "lblNoiseDel")
        Me.lblNoiseDel.Name = "lblNoiseDel"
        '
        'nudNoiseDel
        '
        resources.ApplyResources(Me.nudNoiseDel, "nudNoiseDel")
        Me.nudNoiseDel.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudNoiseDel.Name = "nudNoiseDel"
        '
        'nudEdgeLevel
        '
        resources.ApplyResources(Me.nudEdgeLevel, "nudEdgeLevel")
        Me.nudEdgeLevel.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudEdgeLevel.Name = "nudEdgeLevel"
        Me.nudEdgeLevel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblEdgeLevel
        '
        resources.ApplyResources(Me.lblEdgeLevel, "lblEdgeLevel")
        Me.lblEdgeLevel.Name = "lblEdgeLevel"
        '
        'cbEdgeLevel
        '
        resources.ApplyResources(Me.cbEdgeLevel, "cbEdgeLevel")
        Me.cbEdgeLevel.BackColor = System.Drawing.Color.Transparent
        Me.cbEdgeLevel.Checked = True
        Me.cbEdgeLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbEdgeLevel.Name = "cbEdgeLevel"
        Me.cbEdgeLevel.UseVisualStyleBackColor = False
        '
        'gbDropProc
        '
        Me.gbDropProc.Controls.Add(Me.nudImQuality)
        Me.gbDropProc.Controls.Add(Me.combDragDropOutFNExt)
        Me.gbDropProc.Controls.Add(Me.lblImFormat)
        Me.gbDropProc.Controls.Add(Me.lblImQuality)
        Me.gbDropProc.Controls.Add(Me.cbImOutSave)
        Me.gbDropProc.Controls.Add(Me.cbImOutDisp)
        Me.gbDropProc.Controls.Add(Me.cbImInDisp)
        resources.ApplyResources(Me.gbDropProc, "gbDropProc")
        Me.gbDropProc.Name = "gbDropProc"
        Me.gbDropProc.TabStop = False
        '
        'nudImQuality
        '
        resources.ApplyResources(Me.nudImQuality, "nudImQuality")
        Me.nudImQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudImQuality.Name = "nudImQuality"
        Me.nudImQuality.Value = New Decimal(New Integer() {98, 0, 0, 0})
        '
        'combDragDropOutFNExt
        '
        Me.combDragDropOutFNExt.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "encTypeText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.combDragDropOutFNExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combDragDropOutFNExt.FormattingEnabled = True
        Me.combDragDropOutFNExt.Items.AddRange(New Object() {resources.GetString("combDragDropOutFNExt.Items"), resources.GetString("combDragDropOutFNExt.Items1"), resources.GetString("combDragDropOutFNExt.Items2"), resources.GetString("combDragDropOutFNExt.Items3"), resources.GetString("combDragDropOutFNExt.Items4"), resources.GetString("combDragDropOutFNExt.Items5"), resources.GetString("combDragDropOutFNExt.Items6")})
        resources.ApplyResources(Me.combDragDropOutFNExt, "combDragDropOutFNExt")
        Me.combDragDropOutFNExt.Name = "combDragDropOutFNExt"
        '
        'lblImFormat
        '
        resources.ApplyResources(Me.lblImFormat, "lblImFormat")
        Me.lblImFormat.Name = "lblImFormat"
        '
        'lblImQuality
        '
        resources.ApplyResources(Me.lblImQuality, "lblImQuality")
        Me.lblImQuality.Name = "lblImQuality"
        '
        'cbImOutSave
        '
        resources.ApplyResources(Me.cbImOutSave, "cbImOutSave")
        Me.cbImOutSave.Checked = My.MySettings.Default.cbImOutSaveChecked
        Me.cbImOutSave.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbImOutSaveChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbImOutSave.Name = "cbImOutSave"
        Me.cbImOutSave.UseVisualStyleBackColor = True
        '
        'cbImOutDisp
        '
        resources.ApplyResources(Me.cbImOutDisp, "cbImOutDisp")
        Me.cbImOutDisp.Checked = My.MySettings.Default.cbImOutDispValue
        Me.cbImOutDisp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbImOutDisp.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbImOutDispValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbImOutDisp.Name = "cbImOutDisp"
        Me.cbImOutDisp.UseVisualStyleBackColor = True
        '
        'cbImInDisp
        '
        resources.ApplyResources(Me.cbImInDisp, "cbImInDisp")
        Me.cbImInDisp.Checked = My.MySettings.Default.cbImInDispChecked
        Me.cbImInDisp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbImInDisp.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbImInDispChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbImInDisp.Name = "cbImInDisp"
        Me.cbImInDisp.UseVisualStyleBackColor = True
        '
        'btnDefaultPar
        '
        resources.ApplyResources(Me.btnDefaultPar, "btnDefaultPar")
        Me.btnDefaultPar.Name = "btnDefaultPar"
        Me.btnDefaultPar.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'gbImOut
        '
        Me.gbImOut.Controls.Add(Me.nudSuffix)
        Me.gbImOut.Controls.Add(Me.tbSuffix)
        Me.gbImOut.Controls.Add(Me.tbImOutFN)
        Me.gbImOut.Controls.Add(Me.lblNoDir)
        Me.gbImOut.Controls.Add(Me.btnPrefix)
        Me.gbImOut.Controls.Add(Me.cbSuffix)
        Me.gbImOut.Controls.Add(Me.cbProcTag)
        Me.gbImOut.Controls.Add(Me.cbImInFn)
        Me.gbImOut.Controls.Add(Me.tbPrefix)
        Me.gbImOut.Controls.Add(Me.lblSuffix)
        resources.ApplyResources(Me.gbImOut, "gbImOut")
        Me.gbImOut.Name = "gbImOut"
        Me.gbImOut.TabStop = False
        '
        'nudSuffix
        '
        Me.nudSuffix.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "nudSuffixValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudSuffix.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.nudSuffix, "nudSuffix")
        Me.nudSuffix.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.nudSuffix.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSuffix.Name = "nudSuffix"
        Me.nudSuffix.Value = My.MySettings.Default.nudSuffixValue
        '
        'tbSuffix
        '
        Me.tbSuffix.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbSuffixText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbSuffix, "tbSuffix")
        Me.tbSuffix.Name = "tbSuffix"
        Me.tbSuffix.Text = My.MySettings.Default.tbSuffixText
        '
        'tbImOutFN
        '
        resources.ApplyResources(Me.tbImOutFN, "tbImOutFN")
        Me.tbImOutFN.Name = "tbImOutFN"
        '
        'lblNoDir
        '
        resources.ApplyResources(Me.lblNoDir, "lblNoDir")
        Me.lblNoDir.ForeColor = System.Drawing.Color.Red
        Me.lblNoDir.Name = "lblNoDir"
        '
        'btnPrefix
        '
        resources.ApplyResources(Me.btnPrefix, "btnPrefix")
        Me.btnPrefix.Name = "btnPrefix"
        Me.btnPrefix.UseVisualStyleBackColor = True
        '
        'cbSuffix
        '
        resources.ApplyResources(Me.cbSuffix, "cbSuffix")
        Me.cbSuffix.Checked = My.MySettings.Default.cbSuffixChecked
        Me.cbSuffix.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbSuffixChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbSuffix.Name = "cbSuffix"
        Me.cbSuffix.UseVisualStyleBackColor = True
        '
        'cbProcTag
        '
        resources.ApplyResources(Me.cbProcTag, "cbProcTag")
        Me.cbProcTag.Checked = My.MySettings.Default.cbProcLevelChecked
        Me.cbProcTag.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProcTag.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbProcLevelChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbProcTag.Name = "cbProcTag"
        Me.cbProcTag.UseVisualStyleBackColor = True
        '
        'cbImInFn
        '
        resources.ApplyResources(Me.cbImInFn, "cbImInFn")
        Me.cbImInFn.Checked = My.MySettings.Default.cbImInFNChecked
        Me.cbImInFn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbImInFn.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "cbImInFNChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbImInFn.Name = "cbImInFn"
        Me.cbImInFn.UseVisualStyleBackColor = True
        '
        'tbPrefix
        '
        Me.tbPrefix.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbPrefixText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbPrefix, "tbPrefix")
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Text = My.MySettings.Default.tbPrefixText
        '
        'lblSuffix
        '
        resources.ApplyResources(Me.lblSuffix, "lblSuffix")
        Me.lblSuffix.Name = "lblSuffix"
        '
        'gbCorrectionOrEffect
        '
        Me.gbCorrectionOrEffect.Controls.Add(Me.rbEffect)
        Me.gbCorrectionOrEffect.Controls.Add(Me.rbCorrection)
        resources.ApplyResources(Me.gbCorrectionOrEffect, "gbCorrectionOrEffect")
        Me.gbCorrectionOrEffect.Name = "gbCorrectionOrEffect"
        Me.gbCorrectionOrEffect.TabStop = False
        '
        'rbEffect
        '
        resources.ApplyResources(Me.rbEffect, "rbEffect")
        Me.rbEffect.Name = "rbEffect"
        Me.rbEffect.UseVisualStyleBackColor = True
        '
        'rbCorrection
        '
        resources.ApplyResources(Me.rbCorrection, "rbCorrection")
        Me.rbCorrection.Checked = True
        Me.rbCorrection.Name = "rbCorrection"
        Me.rbCorrection.TabStop = True
        Me.rbCorrection.UseVisualStyleBackColor = True
        '
        'btnStopDragDropProc
        '
        Me.btnStopDragDropProc.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.btnStopDragDropProc, "btnStopDragDropProc")
        Me.btnStopDragDropProc.Name = "btnStopDragDropProc"
        Me.btnStopDragDropProc.UseVisualStyleBackColor = True
        '
        'gbImSizeLimit
        '
        Me.gbImSizeLimit.Controls.Add(Me.rbSubsampling)
        Me.gbImSizeLimit.Controls.Add(Me.tbWOutLimit)
        Me.gbImSizeLimit.Controls.Add(Me.rbCenter)
        Me.gbImSizeLimit.Controls.Add(Me.rbReduce)
        Me.gbImSizeLimit.Controls.Add(Me.tbDpi)
        Me.gbImSizeLimit.Controls.Add(Me.lblDpi)
        Me.gbImSizeLimit.Controls.Add(Me.tbHOutLimit)
        Me.gbImSizeLimit.Controls.Add(Me.lblHOutLimit)
        Me.gbImSizeLimit.Controls.Add(Me.lblWOutLimit)
        Me.gbImSizeLimit.Controls.Add(Me.cbImSizeLimit)
        resources.ApplyResources(Me.gbImSizeLimit, "gbImSizeLimit")
        Me.gbImSizeLimit.Name = "gbImSizeLimit"
        Me.gbImSizeLimit.TabStop = False
        '
        'rbSubsampling
        '
        resources.ApplyResources(Me.rbSubsampling, "rbSubsampling")
        Me.rbSubsampling.Name = "rbSubsampling"
        Me.rbSubsampling.UseVisualStyleBackColor = True
        '
        'tbWOutLimit
        '
        Me.tbWOutLimit.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbWOutLimitText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbWOutLimit, "tbWOutLimit")
        Me.tbWOutLimit.Name = "tbWOutLimit"
        Me.tbWOutLimit.Text = My.MySettings.Default.tbWOutLimitText
        '
        'rbCenter
        '
        resources.ApplyResources(Me.rbCenter, "rbCenter")
        Me.rbCenter.Name = "rbCenter"
        Me.rbCenter.TabStop = True
        Me.rbCenter.UseVisualStyleBackColor = True
        '
        'rbReduce
        '
        resources.ApplyResources(Me.rbReduce, "rbReduce")
        Me.rbReduce.Checked = True
        Me.rbReduce.Name = "rbReduce"
        Me.rbReduce.TabStop = True
        Me.rbReduce.UseVisualStyleBackColor = True
        '
        'tbDpi
        '
        Me.tbDpi.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbDpiText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbDpi, "tbDpi")
        Me.tbDpi.Name = "tbDpi"
        Me.tbDpi.Text = My.MySettings.Default.tbDpiText
        '
        'lblDpi
        '
        resources.ApplyResources(Me.lblDpi, "lblDpi")
        Me.lblDpi.Name = "lblDpi"
        '
        'tbHOutLimit
        '
        Me.tbHOutLimit.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "tbHOutLimitText", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        resources.ApplyResources(Me.tbHOutLimit, "tbHOutLimit")
        Me.tbHOutLimit.Name = "tbHOutLimit"
        Me.tbHOutLimit.Text = My.MySettings.Default.tbHOutLimitText
        '
        'lblHOutLimit
        '
        resources.ApplyResources(Me.lblHOutLimit, "lblHOutLimit")
        Me.lblHOutLimit.Name = "lblHOutLimit"
        '
        'lblWOutLimit
        '
        resources.ApplyResources(Me.lblWOutLimit, "lblWOutLimit")
        Me.lblWOutLimit.Name = "lblWOutLimit"
        '
        'cbImSizeLimit
        '
        resources.ApplyResources(Me.cbImSizeLimit, "cbImSizeLimit")
        Me.cbImSizeLimit.BackColor = System.Drawing.Color.Transparent
        Me.cbImSizeLimit.Checked = My.MySettings.Default.chImSizeLimitChecked
        Me.cbImSizeLimit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbImSizeLimit.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "chImSizeLimitChecked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbImSizeLimit.Name = "cbImSizeLimit"
        Me.cbImSizeLimit.UseVisualStyleBackColor = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.imrFileFToolStripMenuItem, Me.imrImProcToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.imrImDelDToolStripMenuItem, Me.ヘルプHToolStripMenuItem})
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'imrFileFToolStripMenuItem
        '
        Me.imrFileFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImInSelToolStripMenuItem, Me.SaveImageToolStripMenuItem, Me.SaveImageROIToolStripMenuItem, Me.imrAppExitToolStripMenuItem})
        Me.imrFileFToolStripMenuItem.Name = "imrFileFToolStripMenuItem"
        resources.ApplyResources(Me.imrFileFToolStripMenuItem, "imrFileFToolStripMenuItem")
        '
        'ImInSelToolStripMenuItem
        '
        Me.ImInSelToolStripMenuItem.Name = "ImInSelToolStripMenuItem"
        resources.ApplyResources(Me.ImInSelToolStripMenuItem, "ImInSelToolStripMenuItem")
        '
        'SaveImageToolStripMenuItem
        '
        Me.SaveImageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JpegSaveToolStripMenuItem, Me.BmpSaveToolStripMenuItem, Me.GifSaveToolStripMenuItem, Me.IcoSaveToolStripMenuItem, Me.PngSaveToolStripMenuItem, Me.TifSaveToolStripMenuItem})
        Me.SaveImageToolStripMenuItem.Name = "SaveImageToolStripMenuItem"
        resources.ApplyResources(Me.SaveImageToolStripMenuItem, "SaveImageToolStripMenuItem")
        '
        'JpegSaveToolStripMenuItem
        '
        Me.JpegSaveToolStripMenuItem.Name = "JpegSaveToolStripMenuItem"
        resources.ApplyResources(Me.JpegSaveToolStripMenuItem, "JpegSaveToolStripMenuItem")
        '
        'BmpSaveToolStripMenuItem
        '
        Me.BmpSaveToolStripMenuItem.Name = "BmpSaveToolStripMenuItem"
        resources.ApplyResources(Me.BmpSaveToolStripMenuItem, "BmpSaveToolStripMenuItem")
        '
        'GifSaveToolStripMenuItem
        '
        Me.GifSaveToolStripMenuItem.Name = "GifSaveToolStripMenuItem"
        resources.ApplyResources(Me.GifSaveToolStripMenuItem, "GifSaveToolStripMenuItem")
        '
        'IcoSaveToolStripMenuItem
        '
        Me.IcoSaveToolStripMenuItem.Name = "IcoSaveToolStripMenuItem"
        resources.ApplyResources(Me.IcoSaveToolStripMenuItem, "IcoSaveToolStripMenuItem")
        '
        'PngSaveToolStripMenuItem
        '
        Me.PngSaveToolStripMenuItem.Name = "PngSaveToolStripMenuItem"
        resources.ApplyResources(Me.PngSaveToolStripMenuItem, "PngSaveToolStripMenuItem")
        '
        'TifSaveToolStripMenuItem
        '
        Me.TifSaveToolStripMenuItem.Name = "TifSaveToolStripMenuItem"
        resources.ApplyResources(Me.TifSaveToolStripMenuItem, "TifSaveToolStripMenuItem")
        '
        'SaveImageROIToolStripMenuItem
        '
        Me.SaveImageROIToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JpegFramingToolStripMenuItem, Me.BmpFramingToolStripMenuItem, Me.GifFramingToolStripMenuItem, Me.IcoFramingToolStripMenuItem, Me.PngFramingToolStripMenuItem, Me.TifFramingToolStripMenuItem})
        Me.SaveImageROIToolStripMenuItem.Name = "SaveImageROIToolStripMenuItem"
        resources.ApplyResources(Me.SaveImageROIToolStripMenuItem, "SaveImageROIToolStripMenuItem")
        '
        'JpegFramingToolStripMenuItem
        '
        Me.JpegFramingToolStripMenuItem.Name = "JpegFramingToolStripMenuItem"
        resources.ApplyResources(Me.JpegFramingToolStripMenuItem, "JpegFramingToolStripMenuItem")
        '
        'BmpFramingToolStripMenuItem
        '
        Me.BmpFramingToolStripMenuItem.Name = "BmpFramingToolStripMenuItem"
        resources.ApplyResources(Me.BmpFramingToolStripMenuItem, "BmpFramingToolStripMenuItem")
        '
        'GifFramingToolStripMenuItem
        '
        Me.GifFramingToolStripMenuItem.Name = "GifFramingToolStripMenuItem"
        resources.ApplyResources(Me.GifFramingToolStripMenuItem, "GifFramingToolStripMenuItem")
        '
        'IcoFramingToolStripMenuItem
        '
        Me.IcoFramingToolStripMenuItem.Name = "IcoFramingToolStripMenuItem"
        resources.ApplyResources(Me.IcoFramingToolStripMenuItem, "IcoFramingToolStripMenuItem")
        '
        'PngFramingToolStripMenuItem
        '
        Me.PngFramingToolStripMenuItem.Name = "PngFramingToolStripMenuItem"
        resources.ApplyResources(Me.PngFramingToolStripMenuItem, "PngFramingToolStripMenuItem")
        '
        'TifFramingToolStripMenuItem
        '
        Me.TifFramingToolStripMenuItem.Name = "TifFramingToolStripMenuItem"
        resources.ApplyResources(Me.TifFramingToolStripMenuItem, "TifFramingToolStripMenuItem")
        '
        'imrAppExitToolStripMenuItem
        '
        Me.imrAppExitToolStripMenuItem.Name = "imrAppExitToolStripMenuItem"
        resources.ApplyResources(Me.imrAppExitToolStripMenuItem, "imrAppExitToolStripMenuItem")
        '
        'imrImProcToolStripMenuItem
        '
        Me.imrImProcToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.imrColGainCToolStripMenuItem, Me.WhiteBalanceToolStripMenuItem, Me.imrOutLineLToolStripMenuItem, Me.FileCopyCToolStripMenuItem})
        Me.imrImProcToolStripMenuItem.Name = "imrImProcToolStripMenuItem"
        resources.ApplyResources(Me.imrImProcToolStripMenuItem, "imrImProcToolStripMenuItem")
        '
        'imrColGainCToolStripMenuItem
        '
        Me.imrColGainCToolStripMenuItem.Name = "imrColGainCToolStripMenuItem"
        resources.ApplyResources(Me.imrColGainCToolStripMenuItem, "imrColGainCToolStripMenuItem")
        '
        'WhiteBalanceToolStripMenuItem
        '
        Me.WhiteBalanceToolStripMenuItem.Name = "WhiteBalanceToolStripMenuItem"
        resources.ApplyResources(Me.WhiteBalanceToolStripMenuItem, "WhiteBalanceToolStripMenuItem")
        '
        'imrOutLineLToolStripMenuItem
        '
        Me.imrOutLineLToolStripMenuItem.Name = "imrOutLineLToolStripMenuItem"
        resources.ApplyResources(Me.imrOutLineLToolStripMenuItem, "imrOutLineLToolStripMenuItem")
        '
        'FileCopyCToolStripMenuItem
        '
        Me.FileCopyCToolStripMenuItem.Name = "FileCopyCToolStripMenuItem"
        resources.ApplyResources(Me.FileCopyCToolStripMenuItem, "FileCopyCToolStripMenuItem")
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScreenCaptureToolStripMenuItem, Me.NewImageToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        resources.ApplyResources(Me.ToolsToolStripMenuItem, "ToolsToolStripMenuItem")
        '
        'ScreenCaptureToolStripMenuItem
        '
        Me.ScreenCaptureToolStripMenuItem.Name = "ScreenCaptureToolStripMenuItem"
        resources.ApplyResources(Me.ScreenCaptureToolStripMenuItem, "ScreenCaptureToolStripMenuItem")
        '
        'NewImageToolStripMenuItem
        '
        Me.NewImageToolStripMenuItem.Name = "NewImageToolStripMenuItem"
        resources.ApplyResources(Me.NewImageToolStripMenuItem, "NewImageToolStripMenuItem")
        '
        'imrImDelDToolStripMenuItem
        '
        Me.imrImDelDToolStripMenuItem.Name = "imrImDelDToolStripMenuItem"
        resources.ApplyResources(Me.imrImDelDToolStripMenuItem, "imrImDelDToolStripMenuItem")
        '
        'ヘルプHToolStripMenuItem
        '
        Me.ヘルプHToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.openManualToolStripMenuItem, Me.AboutThisSoftwareToolStripMenuItem, Me.LanguagesToolStripMenuItem})
        Me.ヘルプHToolStripMenuItem.Name = "ヘルプHToolStripMenuItem"
        resources.ApplyResources(Me.ヘルプHToolStripMenuItem, "ヘルプHToolStripMenuItem")
        '
        'openManualToolStripMenuItem
        '
        Me.openManualToolStripMenuItem.Name = "openManualToolStripMenuItem"
        resources.ApplyResources(Me.openManualToolStripMenuItem, "openManualToolStripMenuItem")
        '
        'AboutThisSoftwareToolStripMenuItem
        '
        Me.AboutThisSoftwareToolStripMenuItem.Name = "AboutThisSoftwareToolStripMenuItem"
        resources.ApplyResources(Me.AboutThisSoftwareToolStripMenuItem, "AboutThisSoftwareToolStripMenuItem")
        '
        'LanguagesToolStripMenuItem
        '
        Me.LanguagesToolStripMenuItem.Name = "LanguagesToolStripMenuItem"
        resources.ApplyResources(Me.LanguagesToolStripMenuItem, "LanguagesToolStripMenuItem")
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 250
        '
        'gbPixelCol
        '
        Me.gbPixelCol.BackColor = System.Drawing.SystemColors.Control
        Me.gbPixelCol.Controls.Add(Me.lblpixcolcol)
        Me.gbPixelCol.Controls.Add(Me.lblpixcoordcol)
        resources.ApplyResources(Me.gbPixelCol, "gbPixelCol")
        Me.gbPixelCol.Name = "gbPixelCol"
        Me.gbPixelCol.TabStop = False
        '
        'lblpixcolcol
        '
        Me.lblpixcolcol.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblpixcolcol, "lblpixcolcol")
        Me.lblpixcolcol.Name = "lblpixcolcol"
        '
        'lblpixcoordcol
        '
        resources.ApplyResources(Me.lblpixcoordcol, "lblpixcoordcol")
        Me.lblpixcoordcol.Name = "lblpixcoordcol"
        '
        'frmImrMain
        '
        Me.AllowDrop = True
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbImSizeLimit)
        Me.Controls.Add(Me.gbPixelCol)
        Me.Controls.Add(Me.gbCorrectionOrEffect)
        Me.Controls.Add(Me.gbWhiteBalance)
        Me.Controls.Add(Me.gbProcLevel)
        Me.Controls.Add(Me.btnStopDragDropProc)
        Me.Controls.Add(Me.gbImOut)
        Me.Controls.Add(Me.gbDropProc)
        Me.Controls.Add(Me.btnDefaultPar)
        Me.Controls.Add(Me.gbImInSel)
        Me.Controls.Add(Me.btnExe)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.gbEdgeLevel)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "imrStartPos", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Location = My.MySettings.Default.imrStartPos
        Me.MaximizeBox = False
        Me.Name = "frmImrMain"
        Me.gbImInSel.ResumeLayout(False)
        Me.gbImInSel.PerformLayout()
        Me.gbWhiteBalance.ResumeLayout(False)
        Me.gbWhiteBalance.PerformLayout()
        CType(Me.nudColorTemp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWBPixels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbProcLevel.ResumeLayout(False)
        Me.gbProcLevel.PerformLayout()
        CType(Me.nudGrayGainCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudProcLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbEdgeLevel.ResumeLayout(False)
        Me.gbEdgeLevel.PerformLayout()
        CType(Me.nudNoiseDel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEdgeLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDropProc.ResumeLayout(False)
        Me.gbDropProc.PerformLayout()
        CType(Me.nudImQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbImOut.ResumeLayout(False)
        Me.gbImOut.PerformLayout()
        CType(Me.nudSuffix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCorrectionOrEffect.ResumeLayout(False)
        Me.gbCorrectionOrEffect.PerformLayout()
        Me.gbImSizeLimit.ResumeLayout(False)
        Me.gbImSizeLimit.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.gbPixelCol.ResumeLayout(False)
        Me.gbPixelCol.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
