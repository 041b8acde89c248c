Partial Class ctlPlottableSettings
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraParameters As System.Windows.Forms.GroupBox
    Friend WithEvents fraLineSettings As System.Windows.Forms.GroupBox
    Friend WithEvents alblParamName As System.Windows.Forms.Label
    Friend WithEvents atrkParamValue As System.Windows.Forms.TrackBar
    Friend WithEvents atxtParamValue As System.Windows.Forms.TextBox
    Friend WithEvents acbParamValue As System.Windows.Forms.ComboBox
    Friend WithEvents lblLineName As System.Windows.Forms.Label
    Friend WithEvents lblPickedColor As System.Windows.Forms.Label
    Friend WithEvents cmdChangeColor As System.Windows.Forms.Button
    Friend WithEvents lblLineColor As System.Windows.Forms.Label
    Friend WithEvents lblLineWidth As System.Windows.Forms.Label
    Friend WithEvents udLineWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblLineStyle As System.Windows.Forms.Label
    Friend WithEvents cmbLineStyle As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLineName As System.Windows.Forms.ComboBox
    Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
    Friend WithEvents fraSymbol As System.Windows.Forms.GroupBox
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents fraMessage As System.Windows.Forms.GroupBox
    Friend WithEvents aoptVaryParam As System.Windows.Forms.RadioButton
    Friend WithEvents fraHeatmap As System.Windows.Forms.GroupBox
    Friend WithEvents txtIncrement As System.Windows.Forms.TextBox
    Friend WithEvents lblInc As System.Windows.Forms.Label
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents fraHigherTimeframes As System.Windows.Forms.GroupBox
    Friend WithEvents optUsePreviousFullBar As System.Windows.Forms.RadioButton
    Friend WithEvents optAlignHigherTimeframes As System.Windows.Forms.RadioButton
    Friend WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeFrame As System.Windows.Forms.Label
    Friend WithEvents fraMTVision As System.Windows.Forms.GroupBox
    Friend WithEvents txtMTVBins As System.Windows.Forms.TextBox
    Friend WithEvents lblMTVBins As System.Windows.Forms.Label
    Friend WithEvents txtMTVHigh As System.Windows.Forms.TextBox
    Friend WithEvents lblMTVHigh As System.Windows.Forms.Label
    Friend WithEvents txtMTVLow As System.Windows.Forms.TextBox
    Friend WithEvents lblMTVLow As System.Windows.Forms.Label
    Friend WithEvents OptMTVCustomBoundaries As System.Windows.Forms.RadioButton
    Friend WithEvents optMTVEqualBinSize As System.Windows.Forms.RadioButton
    Friend WithEvents optMTVAutomatic As System.Windows.Forms.RadioButton
    Friend WithEvents txtMTVCustomBoundaries As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraParameters = New System.Windows.Forms.GroupBox()
        Me.aoptVaryParam = New System.Windows.Forms.RadioButton()
        Me.acbParamValue = New System.Windows.Forms.ComboBox()
        Me.atxtParamValue = New System.Windows.Forms.TextBox()
        Me.atrkParamValue = New System.Windows.Forms.TrackBar()
        Me.alblParamName = New System.Windows.Forms.Label()
        Me.fraLineSettings = New System.Windows.Forms.GroupBox()
        Me.cmbLineStyle = New System.Windows.Forms.ComboBox()
        Me.lblLineStyle = New System.Windows.Forms.Label()
        Me.udLineWidth = New System.Windows.Forms.NumericUpDown()
        Me.lblLineWidth = New System.Windows.Forms.Label()
        Me.cmdChangeColor = New System.Windows.Forms.Button()
        Me.lblPickedColor = New System.Windows.Forms.Label()
        Me.lblLineColor = New System.Windows.Forms.Label()
        Me.cmbLineName = New System.Windows.Forms.ComboBox()
        Me.lblLineName = New System.Windows.Forms.Label()
        Me.dlgColor = New System.Windows.Forms.ColorDialog()
        Me.fraSymbol = New System.Windows.Forms.GroupBox()
        Me.cmbTimeframe = New System.Windows.Forms.ComboBox()
        Me.lblTimeFrame = New System.Windows.Forms.Label()
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.fraHigherTimeframes = New System.Windows.Forms.GroupBox()
        Me.optUsePreviousFullBar = New System.Windows.Forms.RadioButton()
        Me.optAlignHigherTimeframes = New System.Windows.Forms.RadioButton()
        Me.fraMessage = New System.Windows.Forms.GroupBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.fraHeatmap = New System.Windows.Forms.GroupBox()
        Me.txtIncrement = New System.Windows.Forms.TextBox()
        Me.lblInc = New System.Windows.Forms.Label()
        Me.txtMax = New System.Windows.Forms.TextBox()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.txtMin = New System.Windows.Forms.TextBox()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.fraMTVision = New System.Windows.Forms.GroupBox()
        Me.lblMTVLow = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optMTVEqualBinSize = New System.Windows.Forms.RadioButton()
        Me.OptMTVCustomBoundaries = New System.Windows.Forms.RadioButton()
        Me.optMTVAutomatic = New System.Windows.Forms.RadioButton()
        Me.txtMTVCustomBoundaries = New System.Windows.Forms.TextBox()
        Me.txtMTVBins = New System.Windows.Forms.TextBox()
        Me.lblMTVBins = New System.Windows.Forms.Label()
        Me.txtMTVHigh = New System.Windows.Forms.TextBox()
        Me.lblMTVHigh = New System.Windows.Forms.Label()
        Me.txtMTVLow = New System.Windows.Forms.TextBox()
        Me.fraParameters.SuspendLayout()
        CType(Me.atrkParamValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraLineSettings.SuspendLayout()
        CType(Me.udLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSymbol.SuspendLayout()
        Me.fraHigherTimeframes.SuspendLayout()
        Me.fraMessage.SuspendLayout()
        Me.fraHeatmap.SuspendLayout()
        Me.fraMTVision.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraParameters
        '
        Me.fraParameters.Controls.Add(Me.aoptVaryParam)
        Me.fraParameters.Controls.Add(Me.acbParamValue)
        Me.fraParameters.Controls.Add(Me.atxtParamValue)
        Me.fraParameters.Controls.Add(Me.atrkParamValue)
        Me.fraParameters.Controls.Add(Me.alblParamName)
        Me.fraParameters.Location = New System.Drawing.Point(0, 4)
        Me.fraParameters.Name = "fraParameters"
        Me.fraParameters.Size = New System.Drawing.Size(348, 106)
        Me.fraParameters.TabIndex = 0
        Me.fraParameters.TabStop = False
        Me.fraParameters.Text = "Parameters"
        '
        'aoptVaryParam
        '
        Me.aoptVaryParam.AutoSize = True
        Me.aoptVaryParam.Location = New System.Drawing.Point(6, 32)
        Me.aoptVaryParam.Name = "aoptVaryParam"
        Me.aoptVaryParam.Size = New System.Drawing.Size(14, 13)
        Me.aoptVaryParam.TabIndex = 107
        Me.aoptVaryParam.TabStop = True
        Me.aoptVaryParam.UseVisualStyleBackColor = True
        Me.aoptVaryParam.Visible = False
        '
        'acbParamValue
        '
        Me.acbParamValue.Location = New System.Drawing.Point(128, 80)
        Me.acbParamValue.Name = "acbParamValue"
        Me.acbParamValue.Size = New System.Drawing.Size(112, 21)
        Me.acbParamValue.TabIndex = 3
        Me.acbParamValue.Text = "enuParam1"
        Me.acbParamValue.Visible = False
        '
        'atxtParamValue
        '
        Me.atxtParamValue.Location = New System.Drawing.Point(128, 48)
        Me.atxtParamValue.Name = "atxtParamValue"
        Me.atxtParamValue.Size = New System.Drawing.Size(112, 20)
        Me.atxtParamValue.TabIndex = 2
        Me.atxtParamValue.Text = "txtParam1"
        Me.atxtParamValue.Visible = False
        '
        'atrkParamValue
        '
        Me.atrkParamValue.AutoSize = False
        Me.atrkParamValue.Location = New System.Drawing.Point(128, 24)
        Me.atrkParamValue.Name = "atrkParamValue"
        Me.atrkParamValue.Size = New System.Drawing.Size(212, 40)
        Me.atrkParamValue.TabIndex = 1
        Me.atrkParamValue.TickStyle = System.Windows.Forms.TickStyle.None
        Me.atrkParamValue.Visible = False
        '
        'alblParamName
        '
        Me.alblParamName.Location = New System.Drawing.Point(23, 32)
        Me.alblParamName.Name = "alblParamName"
        Me.alblParamName.Size = New System.Drawing.Size(97, 16)
        Me.alblParamName.TabIndex = 0
        Me.alblParamName.Text = "Param Name 1"
        Me.alblParamName.Visible = False
        '
        'fraLineSettings
        '
        Me.fraLineSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraLineSettings.Controls.Add(Me.cmbLineStyle)
        Me.fraLineSettings.Controls.Add(Me.lblLineStyle)
        Me.fraLineSettings.Controls.Add(Me.udLineWidth)
        Me.fraLineSettings.Controls.Add(Me.lblLineWidth)
        Me.fraLineSettings.Controls.Add(Me.cmdChangeColor)
        Me.fraLineSettings.Controls.Add(Me.lblPickedColor)
        Me.fraLineSettings.Controls.Add(Me.lblLineColor)
        Me.fraLineSettings.Controls.Add(Me.cmbLineName)
        Me.fraLineSettings.Controls.Add(Me.lblLineName)
        Me.fraLineSettings.Location = New System.Drawing.Point(0, 206)
        Me.fraLineSettings.Name = "fraLineSettings"
        Me.fraLineSettings.Size = New System.Drawing.Size(348, 156)
        Me.fraLineSettings.TabIndex = 100
        Me.fraLineSettings.TabStop = False
        Me.fraLineSettings.Text = "Lines Settings"
        '
        'cmbLineStyle
        '
        Me.cmbLineStyle.Location = New System.Drawing.Point(84, 120)
        Me.cmbLineStyle.Name = "cmbLineStyle"
        Me.cmbLineStyle.Size = New System.Drawing.Size(152, 21)
        Me.cmbLineStyle.TabIndex = 109
        Me.cmbLineStyle.Text = "Line Style"
        '
        'lblLineStyle
        '
        Me.lblLineStyle.Location = New System.Drawing.Point(20, 124)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.Size = New System.Drawing.Size(56, 16)
        Me.lblLineStyle.TabIndex = 108
        Me.lblLineStyle.Text = "Style:"
        '
        'udLineWidth
        '
        Me.udLineWidth.Location = New System.Drawing.Point(84, 92)
        Me.udLineWidth.Name = "udLineWidth"
        Me.udLineWidth.ReadOnly = True
        Me.udLineWidth.Size = New System.Drawing.Size(48, 20)
        Me.udLineWidth.TabIndex = 107
        '
        'lblLineWidth
        '
        Me.lblLineWidth.Location = New System.Drawing.Point(20, 96)
        Me.lblLineWidth.Name = "lblLineWidth"
        Me.lblLineWidth.Size = New System.Drawing.Size(56, 16)
        Me.lblLineWidth.TabIndex = 106
        Me.lblLineWidth.Text = "Width:"
        '
        'cmdChangeColor
        '
        Me.cmdChangeColor.Location = New System.Drawing.Point(164, 60)
        Me.cmdChangeColor.Name = "cmdChangeColor"
        Me.cmdChangeColor.Size = New System.Drawing.Size(72, 24)
        Me.cmdChangeColor.TabIndex = 105
        Me.cmdChangeColor.Text = "&Change..."
        '
        'lblPickedColor
        '
        Me.lblPickedColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPickedColor.Location = New System.Drawing.Point(84, 60)
        Me.lblPickedColor.Name = "lblPickedColor"
        Me.lblPickedColor.Size = New System.Drawing.Size(80, 24)
        Me.lblPickedColor.TabIndex = 104
        '
        'lblLineColor
        '
        Me.lblLineColor.Location = New System.Drawing.Point(20, 68)
        Me.lblLineColor.Name = "lblLineColor"
        Me.lblLineColor.Size = New System.Drawing.Size(56, 16)
        Me.lblLineColor.TabIndex = 103
        Me.lblLineColor.Text = "Color:"
        '
        'cmbLineName
        '
        Me.cmbLineName.Location = New System.Drawing.Point(84, 27)
        Me.cmbLineName.Name = "cmbLineName"
        Me.cmbLineName.Size = New System.Drawing.Size(256, 21)
        Me.cmbLineName.TabIndex = 102
        Me.cmbLineName.Text = "Line Name"
        '
        'lblLineName
        '
        Me.lblLineName.Location = New System.Drawing.Point(20, 32)
        Me.lblLineName.Name = "lblLineName"
        Me.lblLineName.Size = New System.Drawing.Size(56, 16)
        Me.lblLineName.TabIndex = 101
        Me.lblLineName.Text = "Line:"
        '
        'fraSymbol
        '
        Me.fraSymbol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSymbol.Controls.Add(Me.cmbTimeframe)
        Me.fraSymbol.Controls.Add(Me.lblTimeFrame)
        Me.fraSymbol.Controls.Add(Me.txtSymbol)
        Me.fraSymbol.Controls.Add(Me.lblSymbol)
        Me.fraSymbol.Location = New System.Drawing.Point(0, 368)
        Me.fraSymbol.Name = "fraSymbol"
        Me.fraSymbol.Size = New System.Drawing.Size(348, 52)
        Me.fraSymbol.TabIndex = 101
        Me.fraSymbol.TabStop = False
        Me.fraSymbol.Text = "Symbol and Timeframe"
        '
        'cmbTimeframe
        '
        Me.cmbTimeframe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimeframe.ItemHeight = 13
        Me.cmbTimeframe.Location = New System.Drawing.Point(218, 23)
        Me.cmbTimeframe.Name = "cmbTimeframe"
        Me.cmbTimeframe.Size = New System.Drawing.Size(122, 21)
        Me.cmbTimeframe.TabIndex = 18
        '
        'lblTimeFrame
        '
        Me.lblTimeFrame.Location = New System.Drawing.Point(157, 27)
        Me.lblTimeFrame.Name = "lblTimeFrame"
        Me.lblTimeFrame.Size = New System.Drawing.Size(62, 16)
        Me.lblTimeFrame.TabIndex = 19
        Me.lblTimeFrame.Text = "Timeframe:"
        '
        'txtSymbol
        '
        Me.txtSymbol.Location = New System.Drawing.Point(80, 24)
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.Size = New System.Drawing.Size(71, 20)
        Me.txtSymbol.TabIndex = 1
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(16, 28)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(60, 20)
        Me.lblSymbol.TabIndex = 0
        Me.lblSymbol.Text = "Symbol:"
        '
        'fraHigherTimeframes
        '
        Me.fraHigherTimeframes.Controls.Add(Me.optUsePreviousFullBar)
        Me.fraHigherTimeframes.Controls.Add(Me.optAlignHigherTimeframes)
        Me.fraHigherTimeframes.Location = New System.Drawing.Point(0, 422)
        Me.fraHigherTimeframes.Name = "fraHigherTimeframes"
        Me.fraHigherTimeframes.Size = New System.Drawing.Size(348, 43)
        Me.fraHigherTimeframes.TabIndex = 104
        Me.fraHigherTimeframes.TabStop = False
        Me.fraHigherTimeframes.Text = "Higher Timeframes"
        '
        'optUsePreviousFullBar
        '
        Me.optUsePreviousFullBar.AutoSize = True
        Me.optUsePreviousFullBar.Location = New System.Drawing.Point(164, 18)
        Me.optUsePreviousFullBar.Name = "optUsePreviousFullBar"
        Me.optUsePreviousFullBar.Size = New System.Drawing.Size(85, 17)
        Me.optUsePreviousFullBar.TabIndex = 24
        Me.optUsePreviousFullBar.TabStop = True
        Me.optUsePreviousFullBar.Text = "Previous Bar"
        Me.optUsePreviousFullBar.UseVisualStyleBackColor = True
        '
        'optAlignHigherTimeframes
        '
        Me.optAlignHigherTimeframes.AutoSize = True
        Me.optAlignHigherTimeframes.Location = New System.Drawing.Point(66, 19)
        Me.optAlignHigherTimeframes.Name = "optAlignHigherTimeframes"
        Me.optAlignHigherTimeframes.Size = New System.Drawing.Size(66, 17)
        Me.optAlignHigherTimeframes.TabIndex = 23
        Me.optAlignHigherTimeframes.TabStop = True
        Me.optAlignHigherTimeframes.Text = "Dynamic"
        Me.optAlignHigherTimeframes.UseVisualStyleBackColor = True
        '
        'fraMessage
        '
        Me.fraMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMessage.Controls.Add(Me.lblMessage)
        Me.fraMessage.Location = New System.Drawing.Point(0, 467)
        Me.fraMessage.Name = "fraMessage"
        Me.fraMessage.Size = New System.Drawing.Size(348, 60)
        Me.fraMessage.TabIndex = 102
        Me.fraMessage.TabStop = False
        Me.fraMessage.Text = "Message"
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(8, 16)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(336, 36)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "NONE"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fraHeatmap
        '
        Me.fraHeatmap.Controls.Add(Me.txtIncrement)
        Me.fraHeatmap.Controls.Add(Me.lblInc)
        Me.fraHeatmap.Controls.Add(Me.txtMax)
        Me.fraHeatmap.Controls.Add(Me.lblMax)
        Me.fraHeatmap.Controls.Add(Me.txtMin)
        Me.fraHeatmap.Controls.Add(Me.lblMin)
        Me.fraHeatmap.Location = New System.Drawing.Point(0, 111)
        Me.fraHeatmap.Name = "fraHeatmap"
        Me.fraHeatmap.Size = New System.Drawing.Size(348, 92)
        Me.fraHeatmap.TabIndex = 103
        Me.fraHeatmap.TabStop = False
        Me.fraHeatmap.Text = "Heatmap Parameters"
        '
        'txtIncrement
        '
        Me.txtIncrement.Location = New System.Drawing.Point(128, 63)
        Me.txtIncrement.MaxLength = 6
        Me.txtIncrement.Name = "txtIncrement"
        Me.txtIncrement.Size = New System.Drawing.Size(49, 20)
        Me.txtIncrement.TabIndex = 8
        Me.txtIncrement.Text = "10"
        '
        'lblInc
        '
        Me.lblInc.Location = New System.Drawing.Point(23, 66)
        Me.lblInc.Name = "lblInc"
        Me.lblInc.Size = New System.Drawing.Size(97, 16)
        Me.lblInc.TabIndex = 7
        Me.lblInc.Text = "Increment:"
        '
        'txtMax
        '
        Me.txtMax.Location = New System.Drawing.Point(128, 37)
        Me.txtMax.MaxLength = 6
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(49, 20)
        Me.txtMax.TabIndex = 6
        Me.txtMax.Text = "100"
        '
        'lblMax
        '
        Me.lblMax.Location = New System.Drawing.Point(23, 40)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(97, 16)
        Me.lblMax.TabIndex = 5
        Me.lblMax.Text = "Maximum:"
        '
        'txtMin
        '
        Me.txtMin.Location = New System.Drawing.Point(128, 13)
        Me.txtMin.MaxLength = 6
        Me.txtMin.Name = "txtMin"
        Me.txtMin.Size = New System.Drawing.Size(49, 20)
        Me.txtMin.TabIndex = 4
        Me.txtMin.Text = "0"
        '
        'lblMin
        '
        Me.lblMin.Location = New System.Drawing.Point(23, 16)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.Size = New System.Drawing.Size(97, 16)
        Me.lblMin.TabIndex = 3
        Me.lblMin.Text = "Minimum:"
        '
        'fraMTVision
        '
        Me.fraMTVision.Controls.Add(Me.lblMTVLow)
        Me.fraMTVision.Controls.Add(Me.Panel1)
        Me.fraMTVision.Controls.Add(Me.txtMTVCustomBoundaries)
        Me.fraMTVision.Controls.Add(Me.txtMTVBins)
        Me.fraMTVision.Controls.Add(Me.lblMTVBins)
        Me.fraMTVision.Controls.Add(Me.txtMTVHigh)
        Me.fraMTVision.Controls.Add(Me.lblMTVHigh)
        Me.fraMTVision.Controls.Add(Me.txtMTVLow)
        Me.fraMTVision.Location = New System.Drawing.Point(1, 174)
        Me.fraMTVision.Name = "fraMTVision"
        Me.fraMTVision.Size = New System.Drawing.Size(347, 92)
        Me.fraMTVision.TabIndex = 108
        Me.fraMTVision.TabStop = False
        Me.fraMTVision.Text = "MTVision Parameters"
        '
        'lblMTVLow
        '
        Me.lblMTVLow.AutoSize = True
        Me.lblMTVLow.Location = New System.Drawing.Point(112, 41)
        Me.lblMTVLow.Name = "lblMTVLow"
        Me.lblMTVLow.Size = New System.Drawing.Size(30, 13)
        Me.lblMTVLow.TabIndex = 3
        Me.lblMTVLow.Text = "Low:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optMTVEqualBinSize)
        Me.Panel1.Controls.Add(Me.OptMTVCustomBoundaries)
        Me.Panel1.Controls.Add(Me.optMTVAutomatic)
        Me.Panel1.Location = New System.Drawing.Point(5, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(116, 70)
        Me.Panel1.TabIndex = 113
        '
        'optMTVEqualBinSize
        '
        Me.optMTVEqualBinSize.AutoSize = True
        Me.optMTVEqualBinSize.Location = New System.Drawing.Point(1, 23)
        Me.optMTVEqualBinSize.Name = "optMTVEqualBinSize"
        Me.optMTVEqualBinSize.Size = New System.Drawing.Size(93, 17)
        Me.optMTVEqualBinSize.TabIndex = 111
        Me.optMTVEqualBinSize.Text = "Equal Bin Size"
        Me.optMTVEqualBinSize.UseVisualStyleBackColor = True
        '
        'OptMTVCustomBoundaries
        '
        Me.OptMTVCustomBoundaries.AutoSize = True
        Me.OptMTVCustomBoundaries.Location = New System.Drawing.Point(1, 48)
        Me.OptMTVCustomBoundaries.Name = "OptMTVCustomBoundaries"
        Me.OptMTVCustomBoundaries.Size = New System.Drawing.Size(116, 17)
        Me.OptMTVCustomBoundaries.TabIndex = 112
        Me.OptMTVCustomBoundaries.Text = "Custom Boundaries"
        Me.OptMTVCustomBoundaries.UseVisualStyleBackColor = True
        '
        'optMTVAutomatic
        '
        Me.optMTVAutomatic.AutoSize = True
        Me.optMTVAutomatic.Checked = True
        Me.optMTVAutomatic.Location = New System.Drawing.Point(1, -1)
        Me.optMTVAutomatic.Name = "optMTVAutomatic"
        Me.optMTVAutomatic.Size = New System.Drawing.Size(72, 17)
        Me.optMTVAutomatic.TabIndex = 110
        Me.optMTVAutomatic.TabStop = True
        Me.optMTVAutomatic.Text = "Automatic"
        Me.optMTVAutomatic.UseVisualStyleBackColor = True
        '
        'txtMTVCustomBoundaries
        '
        Me.txtMTVCustomBoundaries.Location = New System.Drawing.Point(148, 63)
        Me.txtMTVCustomBoundaries.MaxLength = 50
        Me.txtMTVCustomBoundaries.Name = "txtMTVCustomBoundaries"
        Me.txtMTVCustomBoundaries.Size = New System.Drawing.Size(192, 20)
        Me.txtMTVCustomBoundaries.TabIndex = 9
        Me.txtMTVCustomBoundaries.Text = "0, 20, 80, 100"
        '
        'txtMTVBins
        '
        Me.txtMTVBins.Location = New System.Drawing.Point(299, 37)
        Me.txtMTVBins.MaxLength = 6
        Me.txtMTVBins.Name = "txtMTVBins"
        Me.txtMTVBins.Size = New System.Drawing.Size(40, 20)
        Me.txtMTVBins.TabIndex = 8
        Me.txtMTVBins.Text = "5"
        '
        'lblMTVBins
        '
        Me.lblMTVBins.AutoSize = True
        Me.lblMTVBins.Location = New System.Drawing.Point(268, 41)
        Me.lblMTVBins.Name = "lblMTVBins"
        Me.lblMTVBins.Size = New System.Drawing.Size(30, 13)
        Me.lblMTVBins.TabIndex = 7
        Me.lblMTVBins.Text = "Bins:"
        '
        'txtMTVHigh
        '
        Me.txtMTVHigh.Location = New System.Drawing.Point(225, 37)
        Me.txtMTVHigh.MaxLength = 6
        Me.txtMTVHigh.Name = "txtMTVHigh"
        Me.txtMTVHigh.Size = New System.Drawing.Size(40, 20)
        Me.txtMTVHigh.TabIndex = 6
        Me.txtMTVHigh.Text = "100"
        '
        'lblMTVHigh
        '
        Me.lblMTVHigh.AutoSize = True
        Me.lblMTVHigh.Location = New System.Drawing.Point(191, 41)
        Me.lblMTVHigh.Name = "lblMTVHigh"
        Me.lblMTVHigh.Size = New System.Drawing.Size(32, 13)
        Me.lblMTVHigh.TabIndex = 5
        Me.lblMTVHigh.Text = "High:"
        '
        'txtMTVLow
        '
        Me.txtMTVLow.Location = New System.Drawing.Point(148, 37)
        Me.txtMTVLow.MaxLength = 6
        Me.txtMTVLow.Name = "txtMTVLow"
        Me.txtMTVLow.Size = New System.Drawing.Size(40, 20)
        Me.txtMTVLow.TabIndex = 4
        Me.txtMTVLow.Text = "0"
        '
        'ctlPlottableSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.fraHigherTimeframes)
        Me.Controls.Add(Me.fraMTVision)
        Me.Controls.Add(Me.fraHeatmap)
        Me.Controls.Add(Me.fraMessage)
        Me.Controls.Add(Me.fraSymbol)
        Me.Controls.Add(Me.fraLineSettings)
        Me.Controls.Add(Me.fraParameters)
        Me.Name = "ctlPlottableSettings"
        Me.Size = New System.Drawing.Size(352, 543)
        Me.fraParameters.ResumeLayout(False)
        Me.fraParameters.PerformLayout()
        CType(Me.atrkParamValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraLineSettings.ResumeLayout(False)
        CType(Me.udLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSymbol.ResumeLayout(False)
        Me.fraSymbol.PerformLayout()
        Me.fraHigherTimeframes.ResumeLayout(False)
        Me.fraHigherTimeframes.PerformLayout()
        Me.fraMessage.ResumeLayout(False)
        Me.fraHeatmap.ResumeLayout(False)
        Me.fraHeatmap.PerformLayout()
        Me.fraMTVision.ResumeLayout(False)
        Me.fraMTVision.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
