Imports CallaRo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlNNSettings
    Inherits CallaRo.ctlBase

    Friend WithEvents lblClusterNetworks As System.Windows.Forms.Label
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents panSeparator2 As System.Windows.Forms.Panel
    Friend WithEvents panSeparator1 As System.Windows.Forms.Panel
    Friend WithEvents lblPriorTo As System.Windows.Forms.Label
    Public WithEvents txtWarmup As System.Windows.Forms.TextBox
    Public WithEvents lblWarmup As System.Windows.Forms.Label
    Friend WithEvents chkDicretize As System.Windows.Forms.CheckBox
    Public WithEvents lblBins As System.Windows.Forms.Label
    Public WithEvents txtBins As System.Windows.Forms.TextBox
    Friend WithEvents chkDataMining As System.Windows.Forms.CheckBox
    Friend WithEvents cmbRescaleMethod As System.Windows.Forms.ComboBox
    Public WithEvents lblRescaleMethod As System.Windows.Forms.Label
    Public WithEvents lblValidation As System.Windows.Forms.Label
    Public WithEvents txtGeneralization As System.Windows.Forms.TextBox
    Public WithEvents txtValidation As System.Windows.Forms.TextBox
    Friend WithEvents chkGeneralization As System.Windows.Forms.CheckBox
    Public WithEvents lblGeneralization As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtMomentum As System.Windows.Forms.TextBox
    Public WithEvents lblMaxError As System.Windows.Forms.Label
    Public WithEvents txtMaxError As System.Windows.Forms.TextBox
    Public WithEvents lblOutlierStDev As System.Windows.Forms.Label
    Public WithEvents txtOutlierStDev As System.Windows.Forms.TextBox
    Friend WithEvents optConstant As System.Windows.Forms.RadioButton
    Friend WithEvents optAdaptive As System.Windows.Forms.RadioButton
    Friend WithEvents optClassic As System.Windows.Forms.RadioButton
    Friend WithEvents optCrossValidation As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents fraDataPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents lblBars As System.Windows.Forms.Label
    Public WithEvents txtLastDate As System.Windows.Forms.TextBox
    Public WithEvents txtBarsPriorTo As System.Windows.Forms.TextBox
    Friend WithEvents optCustomDate As System.Windows.Forms.RadioButton
    Friend WithEvents optBacktest As System.Windows.Forms.RadioButton
    Friend WithEvents fraTrainFor As System.Windows.Forms.GroupBox
    Friend WithEvents optBoth As System.Windows.Forms.RadioButton
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Friend WithEvents fraData As System.Windows.Forms.GroupBox
    Public WithEvents lblRescale As System.Windows.Forms.Label
    Public WithEvents txtSamplesOutOfRange As System.Windows.Forms.TextBox
    Friend WithEvents fraConvergenceSettings As System.Windows.Forms.GroupBox
    Public WithEvents lblIterations As System.Windows.Forms.Label
    Public WithEvents txtIterations As System.Windows.Forms.TextBox
    Friend WithEvents optMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optLow As System.Windows.Forms.RadioButton
    Friend WithEvents optHigh As System.Windows.Forms.RadioButton
    Friend WithEvents fraTrainNets As System.Windows.Forms.GroupBox
    Friend WithEvents panCluster As System.Windows.Forms.Panel
    Friend WithEvents optCluster As System.Windows.Forms.RadioButton
    Public WithEvents txtNumIndividuals As System.Windows.Forms.TextBox
    Friend WithEvents optIndividual As System.Windows.Forms.RadioButton
    Friend WithEvents panGlobal As System.Windows.Forms.Panel
    Friend WithEvents optAllSymbols As System.Windows.Forms.RadioButton
    Friend WithEvents optOneSymbol As System.Windows.Forms.RadioButton
    Friend WithEvents panDynamic As System.Windows.Forms.Panel
    Friend WithEvents optDynamic As System.Windows.Forms.RadioButton
    Friend WithEvents lstDynamicStep As System.Windows.Forms.ComboBox
    Friend WithEvents optStatic As System.Windows.Forms.RadioButton
    Public WithEvents fraNNSettings As System.Windows.Forms.GroupBox
    Public WithEvents txtLearningRate As System.Windows.Forms.TextBox
    Public WithEvents lstTransferFunction As System.Windows.Forms.ComboBox
    Public WithEvents lblTransferFunction As System.Windows.Forms.Label
    Public WithEvents lblInputs As System.Windows.Forms.Label
    Public WithEvents txtInputs As System.Windows.Forms.TextBox
    Public WithEvents lblShowSettings As System.Windows.Forms.Label
    Friend WithEvents lstShowSettings As System.Windows.Forms.ComboBox
    Public WithEvents txtHiddenNeuronsEL As System.Windows.Forms.TextBox
    Public WithEvents lstExtraLayer As System.Windows.Forms.ComboBox
    Public WithEvents txtHiddenNeurons As System.Windows.Forms.TextBox
    Public WithEvents lblHiddenNeuronsEL As System.Windows.Forms.Label
    Public WithEvents lblExtraLayer As System.Windows.Forms.Label
    Public WithEvents lblHiddenNeurons As System.Windows.Forms.Label
    Public WithEvents txtMaxSamples As System.Windows.Forms.TextBox
    Public WithEvents lblMaxSamples As System.Windows.Forms.Label
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraDataPeriod = New System.Windows.Forms.GroupBox()
        Me.lblPriorTo = New System.Windows.Forms.Label()
        Me.lblBars = New System.Windows.Forms.Label()
        Me.txtLastDate = New System.Windows.Forms.TextBox()
        Me.txtBarsPriorTo = New System.Windows.Forms.TextBox()
        Me.optCustomDate = New System.Windows.Forms.RadioButton()
        Me.optBacktest = New System.Windows.Forms.RadioButton()
        Me.fraTrainFor = New System.Windows.Forms.GroupBox()
        Me.optBoth = New System.Windows.Forms.RadioButton()
        Me.optShorts = New System.Windows.Forms.RadioButton()
        Me.optLongs = New System.Windows.Forms.RadioButton()
        Me.fraData = New System.Windows.Forms.GroupBox()
        Me.lblOutlierStDev = New System.Windows.Forms.Label()
        Me.txtOutlierStDev = New System.Windows.Forms.TextBox()
        Me.chkDataMining = New System.Windows.Forms.CheckBox()
        Me.lblBins = New System.Windows.Forms.Label()
        Me.txtBins = New System.Windows.Forms.TextBox()
        Me.lblWarmup = New System.Windows.Forms.Label()
        Me.txtWarmup = New System.Windows.Forms.TextBox()
        Me.lblRescale = New System.Windows.Forms.Label()
        Me.txtSamplesOutOfRange = New System.Windows.Forms.TextBox()
        Me.lblRescaleMethod = New System.Windows.Forms.Label()
        Me.cmbRescaleMethod = New System.Windows.Forms.ComboBox()
        Me.chkDicretize = New System.Windows.Forms.CheckBox()
        Me.fraConvergenceSettings = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optMedium = New System.Windows.Forms.RadioButton()
        Me.optLow = New System.Windows.Forms.RadioButton()
        Me.optHigh = New System.Windows.Forms.RadioButton()
        Me.optCrossValidation = New System.Windows.Forms.RadioButton()
        Me.optClassic = New System.Windows.Forms.RadioButton()
        Me.lblGeneralization = New System.Windows.Forms.Label()
        Me.lblValidation = New System.Windows.Forms.Label()
        Me.txtGeneralization = New System.Windows.Forms.TextBox()
        Me.txtValidation = New System.Windows.Forms.TextBox()
        Me.chkGeneralization = New System.Windows.Forms.CheckBox()
        Me.lblIterations = New System.Windows.Forms.Label()
        Me.txtIterations = New System.Windows.Forms.TextBox()
        Me.fraTrainNets = New System.Windows.Forms.GroupBox()
        Me.panSeparator2 = New System.Windows.Forms.Panel()
        Me.panSeparator1 = New System.Windows.Forms.Panel()
        Me.panCluster = New System.Windows.Forms.Panel()
        Me.lblClusterNetworks = New System.Windows.Forms.Label()
        Me.optCluster = New System.Windows.Forms.RadioButton()
        Me.txtNumIndividuals = New System.Windows.Forms.TextBox()
        Me.optIndividual = New System.Windows.Forms.RadioButton()
        Me.panGlobal = New System.Windows.Forms.Panel()
        Me.optAllSymbols = New System.Windows.Forms.RadioButton()
        Me.optOneSymbol = New System.Windows.Forms.RadioButton()
        Me.panDynamic = New System.Windows.Forms.Panel()
        Me.optDynamic = New System.Windows.Forms.RadioButton()
        Me.lstDynamicStep = New System.Windows.Forms.ComboBox()
        Me.optStatic = New System.Windows.Forms.RadioButton()
        Me.fraNNSettings = New System.Windows.Forms.GroupBox()
        Me.optConstant = New System.Windows.Forms.RadioButton()
        Me.optAdaptive = New System.Windows.Forms.RadioButton()
        Me.lblMaxError = New System.Windows.Forms.Label()
        Me.txtMaxError = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMomentum = New System.Windows.Forms.TextBox()
        Me.txtLearningRate = New System.Windows.Forms.TextBox()
        Me.lstTransferFunction = New System.Windows.Forms.ComboBox()
        Me.lblTransferFunction = New System.Windows.Forms.Label()
        Me.lblInputs = New System.Windows.Forms.Label()
        Me.txtInputs = New System.Windows.Forms.TextBox()
        Me.lblShowSettings = New System.Windows.Forms.Label()
        Me.lstShowSettings = New System.Windows.Forms.ComboBox()
        Me.txtHiddenNeuronsEL = New System.Windows.Forms.TextBox()
        Me.lstExtraLayer = New System.Windows.Forms.ComboBox()
        Me.txtHiddenNeurons = New System.Windows.Forms.TextBox()
        Me.lblHiddenNeuronsEL = New System.Windows.Forms.Label()
        Me.lblExtraLayer = New System.Windows.Forms.Label()
        Me.lblHiddenNeurons = New System.Windows.Forms.Label()
        Me.txtMaxSamples = New System.Windows.Forms.TextBox()
        Me.lblMaxSamples = New System.Windows.Forms.Label()
        Me.chkAutomatic = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraDataPeriod.SuspendLayout()
        Me.fraTrainFor.SuspendLayout()
        Me.fraData.SuspendLayout()
        Me.fraConvergenceSettings.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.fraTrainNets.SuspendLayout()
        Me.panCluster.SuspendLayout()
        Me.panGlobal.SuspendLayout()
        Me.panDynamic.SuspendLayout()
        Me.fraNNSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraDataPeriod
        '
        Me.fraDataPeriod.Controls.Add(Me.lblPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.lblBars)
        Me.fraDataPeriod.Controls.Add(Me.txtLastDate)
        Me.fraDataPeriod.Controls.Add(Me.txtBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.optCustomDate)
        Me.fraDataPeriod.Controls.Add(Me.optBacktest)
        Me.fraDataPeriod.Location = New System.Drawing.Point(3, 125)
        Me.fraDataPeriod.Name = "fraDataPeriod"
        Me.fraDataPeriod.Size = New System.Drawing.Size(397, 42)
        Me.fraDataPeriod.TabIndex = 2
        Me.fraDataPeriod.TabStop = False
        Me.fraDataPeriod.Text = "Data Collection Period"
        '
        'lblPriorTo
        '
        Me.lblPriorTo.Location = New System.Drawing.Point(254, 18)
        Me.lblPriorTo.Name = "lblPriorTo"
        Me.lblPriorTo.Size = New System.Drawing.Size(42, 16)
        Me.lblPriorTo.TabIndex = 5
        Me.lblPriorTo.Text = "prior to"
        '
        'lblBars
        '
        Me.lblBars.Location = New System.Drawing.Point(231, 18)
        Me.lblBars.Name = "lblBars"
        Me.lblBars.Size = New System.Drawing.Size(29, 16)
        Me.lblBars.TabIndex = 3
        Me.lblBars.Text = "bars"
        '
        'txtLastDate
        '
        Me.txtLastDate.AcceptsReturn = True
        Me.txtLastDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtLastDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLastDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLastDate.Location = New System.Drawing.Point(297, 16)
        Me.txtLastDate.MaxLength = 0
        Me.txtLastDate.Name = "txtLastDate"
        Me.txtLastDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLastDate.Size = New System.Drawing.Size(95, 20)
        Me.txtLastDate.TabIndex = 4
        '
        'txtBarsPriorTo
        '
        Me.txtBarsPriorTo.AcceptsReturn = True
        Me.txtBarsPriorTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtBarsPriorTo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBarsPriorTo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBarsPriorTo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBarsPriorTo.Location = New System.Drawing.Point(174, 16)
        Me.txtBarsPriorTo.MaxLength = 6
        Me.txtBarsPriorTo.Name = "txtBarsPriorTo"
        Me.txtBarsPriorTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBarsPriorTo.Size = New System.Drawing.Size(56, 20)
        Me.txtBarsPriorTo.TabIndex = 2
        '
        'optCustomDate
        '
        Me.optCustomDate.Location = New System.Drawing.Point(151, 16)
        Me.optCustomDate.Name = "optCustomDate"
        Me.optCustomDate.Size = New System.Drawing.Size(16, 20)
        Me.optCustomDate.TabIndex = 1
        '
        'optBacktest
        '
        Me.optBacktest.Location = New System.Drawing.Point(8, 17)
        Me.optBacktest.Name = "optBacktest"
        Me.optBacktest.Size = New System.Drawing.Size(132, 18)
        Me.optBacktest.TabIndex = 0
        Me.optBacktest.Text = "Use backtest period"
        '
        'fraTrainFor
        '
        Me.fraTrainFor.Controls.Add(Me.optBoth)
        Me.fraTrainFor.Controls.Add(Me.optShorts)
        Me.fraTrainFor.Controls.Add(Me.optLongs)
        Me.fraTrainFor.Location = New System.Drawing.Point(3, -1)
        Me.fraTrainFor.Name = "fraTrainFor"
        Me.fraTrainFor.Size = New System.Drawing.Size(397, 40)
        Me.fraTrainFor.TabIndex = 0
        Me.fraTrainFor.TabStop = False
        Me.fraTrainFor.Text = "Generate Networks for"
        '
        'optBoth
        '
        Me.optBoth.AccessibleName = ""
        Me.optBoth.Location = New System.Drawing.Point(336, 11)
        Me.optBoth.Name = "optBoth"
        Me.optBoth.Size = New System.Drawing.Size(48, 27)
        Me.optBoth.TabIndex = 2
        Me.optBoth.Text = "Both"
        '
        'optShorts
        '
        Me.optShorts.AccessibleName = ""
        Me.optShorts.Location = New System.Drawing.Point(172, 11)
        Me.optShorts.Name = "optShorts"
        Me.optShorts.Size = New System.Drawing.Size(64, 27)
        Me.optShorts.TabIndex = 1
        Me.optShorts.Text = "Shorts"
        '
        'optLongs
        '
        Me.optLongs.AccessibleName = ""
        Me.optLongs.Location = New System.Drawing.Point(8, 11)
        Me.optLongs.Name = "optLongs"
        Me.optLongs.Size = New System.Drawing.Size(64, 27)
        Me.optLongs.TabIndex = 0
        Me.optLongs.Text = "Longs"
        '
        'fraData
        '
        Me.fraData.Controls.Add(Me.lblOutlierStDev)
        Me.fraData.Controls.Add(Me.txtOutlierStDev)
        Me.fraData.Controls.Add(Me.chkDataMining)
        Me.fraData.Controls.Add(Me.lblBins)
        Me.fraData.Controls.Add(Me.txtBins)
        Me.fraData.Controls.Add(Me.lblWarmup)
        Me.fraData.Controls.Add(Me.txtWarmup)
        Me.fraData.Controls.Add(Me.lblRescale)
        Me.fraData.Controls.Add(Me.txtSamplesOutOfRange)
        Me.fraData.Location = New System.Drawing.Point(3, 168)
        Me.fraData.Name = "fraData"
        Me.fraData.Size = New System.Drawing.Size(397, 115)
        Me.fraData.TabIndex = 3
        Me.fraData.TabStop = False
        Me.fraData.Text = "Data Pre-Processing"
        '
        'lblOutlierStDev
        '
        Me.lblOutlierStDev.BackColor = System.Drawing.SystemColors.Control
        Me.lblOutlierStDev.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOutlierStDev.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutlierStDev.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOutlierStDev.Location = New System.Drawing.Point(10, 91)
        Me.lblOutlierStDev.Name = "lblOutlierStDev"
        Me.lblOutlierStDev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOutlierStDev.Size = New System.Drawing.Size(201, 20)
        Me.lblOutlierStDev.TabIndex = 21
        Me.lblOutlierStDev.Text = "Outlier Standard Deviations:"
        '
        'txtOutlierStDev
        '
        Me.txtOutlierStDev.AcceptsReturn = True
        Me.txtOutlierStDev.BackColor = System.Drawing.SystemColors.Window
        Me.txtOutlierStDev.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtOutlierStDev.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutlierStDev.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtOutlierStDev.Location = New System.Drawing.Point(335, 88)
        Me.txtOutlierStDev.MaxLength = 0
        Me.txtOutlierStDev.Name = "txtOutlierStDev"
        Me.txtOutlierStDev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtOutlierStDev.Size = New System.Drawing.Size(56, 20)
        Me.txtOutlierStDev.TabIndex = 22
        Me.txtOutlierStDev.Text = "3"
        '
        'chkDataMining
        '
        Me.chkDataMining.Location = New System.Drawing.Point(11, 38)
        Me.chkDataMining.Name = "chkDataMining"
        Me.chkDataMining.Size = New System.Drawing.Size(159, 19)
        Me.chkDataMining.TabIndex = 13
        Me.chkDataMining.Text = "Perform Data Mining Only"
        '
        'lblBins
        '
        Me.lblBins.BackColor = System.Drawing.SystemColors.Control
        Me.lblBins.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBins.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBins.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBins.Location = New System.Drawing.Point(244, 42)
        Me.lblBins.Name = "lblBins"
        Me.lblBins.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBins.Size = New System.Drawing.Size(86, 16)
        Me.lblBins.TabIndex = 11
        Me.lblBins.Text = "Number of Bins:"
        '
        'txtBins
        '
        Me.txtBins.AcceptsReturn = True
        Me.txtBins.BackColor = System.Drawing.SystemColors.Window
        Me.txtBins.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBins.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBins.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBins.Location = New System.Drawing.Point(336, 38)
        Me.txtBins.MaxLength = 0
        Me.txtBins.Name = "txtBins"
        Me.txtBins.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBins.Size = New System.Drawing.Size(56, 20)
        Me.txtBins.TabIndex = 12
        Me.txtBins.Text = "10"
        '
        'lblWarmup
        '
        Me.lblWarmup.BackColor = System.Drawing.SystemColors.Control
        Me.lblWarmup.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWarmup.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarmup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWarmup.Location = New System.Drawing.Point(8, 16)
        Me.lblWarmup.Name = "lblWarmup"
        Me.lblWarmup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWarmup.Size = New System.Drawing.Size(59, 16)
        Me.lblWarmup.TabIndex = 3
        Me.lblWarmup.Text = "Warmup:"
        '
        'txtWarmup
        '
        Me.txtWarmup.AcceptsReturn = True
        Me.txtWarmup.BackColor = System.Drawing.SystemColors.Window
        Me.txtWarmup.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWarmup.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWarmup.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWarmup.Location = New System.Drawing.Point(336, 13)
        Me.txtWarmup.MaxLength = 0
        Me.txtWarmup.Name = "txtWarmup"
        Me.txtWarmup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWarmup.Size = New System.Drawing.Size(56, 20)
        Me.txtWarmup.TabIndex = 2
        Me.txtWarmup.Text = "50"
        '
        'lblRescale
        '
        Me.lblRescale.BackColor = System.Drawing.SystemColors.Control
        Me.lblRescale.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRescale.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRescale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRescale.Location = New System.Drawing.Point(10, 66)
        Me.lblRescale.Name = "lblRescale"
        Me.lblRescale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRescale.Size = New System.Drawing.Size(220, 16)
        Me.lblRescale.TabIndex = 0
        Me.lblRescale.Text = "Percent Samples Outside Rescaling Range:"
        '
        'txtSamplesOutOfRange
        '
        Me.txtSamplesOutOfRange.AcceptsReturn = True
        Me.txtSamplesOutOfRange.BackColor = System.Drawing.SystemColors.Window
        Me.txtSamplesOutOfRange.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSamplesOutOfRange.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSamplesOutOfRange.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSamplesOutOfRange.Location = New System.Drawing.Point(335, 63)
        Me.txtSamplesOutOfRange.MaxLength = 0
        Me.txtSamplesOutOfRange.Name = "txtSamplesOutOfRange"
        Me.txtSamplesOutOfRange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSamplesOutOfRange.Size = New System.Drawing.Size(56, 20)
        Me.txtSamplesOutOfRange.TabIndex = 1
        Me.txtSamplesOutOfRange.Text = "10"
        '
        'lblRescaleMethod
        '
        Me.lblRescaleMethod.BackColor = System.Drawing.SystemColors.Control
        Me.lblRescaleMethod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRescaleMethod.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRescaleMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRescaleMethod.Location = New System.Drawing.Point(449, 217)
        Me.lblRescaleMethod.Name = "lblRescaleMethod"
        Me.lblRescaleMethod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRescaleMethod.Size = New System.Drawing.Size(93, 16)
        Me.lblRescaleMethod.TabIndex = 16
        Me.lblRescaleMethod.Text = "Rescale Method:"
        '
        'cmbRescaleMethod
        '
        Me.cmbRescaleMethod.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRescaleMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRescaleMethod.Location = New System.Drawing.Point(275, 236)
        Me.cmbRescaleMethod.Name = "cmbRescaleMethod"
        Me.cmbRescaleMethod.Size = New System.Drawing.Size(95, 21)
        Me.cmbRescaleMethod.TabIndex = 15
        '
        'chkDicretize
        '
        Me.chkDicretize.Location = New System.Drawing.Point(406, 198)
        Me.chkDicretize.Name = "chkDicretize"
        Me.chkDicretize.Size = New System.Drawing.Size(146, 16)
        Me.chkDicretize.TabIndex = 5
        Me.chkDicretize.Text = "Convert Inputs into Discretized Target"
        '
        'fraConvergenceSettings
        '
        Me.fraConvergenceSettings.Controls.Add(Me.Panel1)
        Me.fraConvergenceSettings.Controls.Add(Me.optCrossValidation)
        Me.fraConvergenceSettings.Controls.Add(Me.optClassic)
        Me.fraConvergenceSettings.Controls.Add(Me.lblGeneralization)
        Me.fraConvergenceSettings.Controls.Add(Me.lblValidation)
        Me.fraConvergenceSettings.Controls.Add(Me.txtGeneralization)
        Me.fraConvergenceSettings.Controls.Add(Me.txtValidation)
        Me.fraConvergenceSettings.Controls.Add(Me.chkGeneralization)
        Me.fraConvergenceSettings.Controls.Add(Me.lblIterations)
        Me.fraConvergenceSettings.Controls.Add(Me.txtIterations)
        Me.fraConvergenceSettings.Location = New System.Drawing.Point(4, 454)
        Me.fraConvergenceSettings.Name = "fraConvergenceSettings"
        Me.fraConvergenceSettings.Size = New System.Drawing.Size(397, 121)
        Me.fraConvergenceSettings.TabIndex = 5
        Me.fraConvergenceSettings.TabStop = False
        Me.fraConvergenceSettings.Text = "Convergence Settings"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optMedium)
        Me.Panel1.Controls.Add(Me.optLow)
        Me.Panel1.Controls.Add(Me.optHigh)
        Me.Panel1.Location = New System.Drawing.Point(161, 37)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(222, 35)
        Me.Panel1.TabIndex = 14
        '
        'optMedium
        '
        Me.optMedium.Checked = True
        Me.optMedium.Location = New System.Drawing.Point(59, 3)
        Me.optMedium.Name = "optMedium"
        Me.optMedium.Size = New System.Drawing.Size(64, 24)
        Me.optMedium.TabIndex = 4
        Me.optMedium.TabStop = True
        Me.optMedium.Text = "Medium"
        '
        'optLow
        '
        Me.optLow.Location = New System.Drawing.Point(11, 3)
        Me.optLow.Name = "optLow"
        Me.optLow.Size = New System.Drawing.Size(48, 24)
        Me.optLow.TabIndex = 3
        Me.optLow.Text = "Low"
        '
        'optHigh
        '
        Me.optHigh.Location = New System.Drawing.Point(123, 3)
        Me.optHigh.Name = "optHigh"
        Me.optHigh.Size = New System.Drawing.Size(104, 24)
        Me.optHigh.TabIndex = 5
        Me.optHigh.Text = "High Precision"
        '
        'optCrossValidation
        '
        Me.optCrossValidation.AutoSize = True
        Me.optCrossValidation.Checked = True
        Me.optCrossValidation.Location = New System.Drawing.Point(9, 73)
        Me.optCrossValidation.Name = "optCrossValidation"
        Me.optCrossValidation.Size = New System.Drawing.Size(65, 17)
        Me.optCrossValidation.TabIndex = 13
        Me.optCrossValidation.TabStop = True
        Me.optCrossValidation.Text = "Reserve"
        Me.optCrossValidation.UseVisualStyleBackColor = True
        '
        'optClassic
        '
        Me.optClassic.AutoSize = True
        Me.optClassic.Location = New System.Drawing.Point(9, 44)
        Me.optClassic.Name = "optClassic"
        Me.optClassic.Size = New System.Drawing.Size(150, 17)
        Me.optClassic.TabIndex = 12
        Me.optClassic.Text = "Use Training Samples with"
        Me.optClassic.UseVisualStyleBackColor = True
        '
        'lblGeneralization
        '
        Me.lblGeneralization.BackColor = System.Drawing.SystemColors.Control
        Me.lblGeneralization.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGeneralization.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGeneralization.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGeneralization.Location = New System.Drawing.Point(137, 97)
        Me.lblGeneralization.Name = "lblGeneralization"
        Me.lblGeneralization.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGeneralization.Size = New System.Drawing.Size(258, 16)
        Me.lblGeneralization.TabIndex = 11
        Me.lblGeneralization.Text = "% of Samples to Calculate Generalization Certainty"
        '
        'lblValidation
        '
        Me.lblValidation.BackColor = System.Drawing.SystemColors.Control
        Me.lblValidation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblValidation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValidation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblValidation.Location = New System.Drawing.Point(137, 73)
        Me.lblValidation.Name = "lblValidation"
        Me.lblValidation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblValidation.Size = New System.Drawing.Size(215, 16)
        Me.lblValidation.TabIndex = 10
        Me.lblValidation.Text = "% of Samples for Cross-Validation"
        '
        'txtGeneralization
        '
        Me.txtGeneralization.AcceptsReturn = True
        Me.txtGeneralization.BackColor = System.Drawing.SystemColors.Window
        Me.txtGeneralization.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtGeneralization.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGeneralization.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtGeneralization.Location = New System.Drawing.Point(77, 95)
        Me.txtGeneralization.MaxLength = 0
        Me.txtGeneralization.Name = "txtGeneralization"
        Me.txtGeneralization.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtGeneralization.Size = New System.Drawing.Size(56, 20)
        Me.txtGeneralization.TabIndex = 9
        Me.txtGeneralization.Text = "10"
        '
        'txtValidation
        '
        Me.txtValidation.AcceptsReturn = True
        Me.txtValidation.BackColor = System.Drawing.SystemColors.Window
        Me.txtValidation.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValidation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValidation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValidation.Location = New System.Drawing.Point(77, 71)
        Me.txtValidation.MaxLength = 0
        Me.txtValidation.Name = "txtValidation"
        Me.txtValidation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtValidation.Size = New System.Drawing.Size(56, 20)
        Me.txtValidation.TabIndex = 8
        Me.txtValidation.Text = "10"
        '
        'chkGeneralization
        '
        Me.chkGeneralization.Location = New System.Drawing.Point(9, 97)
        Me.chkGeneralization.Name = "chkGeneralization"
        Me.chkGeneralization.Size = New System.Drawing.Size(77, 16)
        Me.chkGeneralization.TabIndex = 7
        Me.chkGeneralization.Text = "Reserve"
        '
        'lblIterations
        '
        Me.lblIterations.BackColor = System.Drawing.SystemColors.Control
        Me.lblIterations.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIterations.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIterations.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIterations.Location = New System.Drawing.Point(8, 21)
        Me.lblIterations.Name = "lblIterations"
        Me.lblIterations.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIterations.Size = New System.Drawing.Size(78, 16)
        Me.lblIterations.TabIndex = 0
        Me.lblIterations.Text = "Max Iterations:"
        '
        'txtIterations
        '
        Me.txtIterations.AcceptsReturn = True
        Me.txtIterations.BackColor = System.Drawing.SystemColors.Window
        Me.txtIterations.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIterations.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIterations.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIterations.Location = New System.Drawing.Point(171, 17)
        Me.txtIterations.MaxLength = 0
        Me.txtIterations.Name = "txtIterations"
        Me.txtIterations.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIterations.Size = New System.Drawing.Size(56, 20)
        Me.txtIterations.TabIndex = 1
        Me.txtIterations.Text = "300"
        '
        'fraTrainNets
        '
        Me.fraTrainNets.Controls.Add(Me.panSeparator2)
        Me.fraTrainNets.Controls.Add(Me.panSeparator1)
        Me.fraTrainNets.Controls.Add(Me.panCluster)
        Me.fraTrainNets.Controls.Add(Me.panGlobal)
        Me.fraTrainNets.Controls.Add(Me.panDynamic)
        Me.fraTrainNets.Location = New System.Drawing.Point(3, 38)
        Me.fraTrainNets.Name = "fraTrainNets"
        Me.fraTrainNets.Size = New System.Drawing.Size(397, 86)
        Me.fraTrainNets.TabIndex = 1
        Me.fraTrainNets.TabStop = False
        Me.fraTrainNets.Text = "Train Networks"
        '
        'panSeparator2
        '
        Me.panSeparator2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.panSeparator2.Location = New System.Drawing.Point(5, 59)
        Me.panSeparator2.Name = "panSeparator2"
        Me.panSeparator2.Size = New System.Drawing.Size(385, 1)
        Me.panSeparator2.TabIndex = 3
        '
        'panSeparator1
        '
        Me.panSeparator1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.panSeparator1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panSeparator1.Location = New System.Drawing.Point(5, 34)
        Me.panSeparator1.Name = "panSeparator1"
        Me.panSeparator1.Size = New System.Drawing.Size(385, 1)
        Me.panSeparator1.TabIndex = 2
        '
        'panCluster
        '
        Me.panCluster.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panCluster.Controls.Add(Me.lblClusterNetworks)
        Me.panCluster.Controls.Add(Me.optCluster)
        Me.panCluster.Controls.Add(Me.txtNumIndividuals)
        Me.panCluster.Controls.Add(Me.optIndividual)
        Me.panCluster.Location = New System.Drawing.Point(5, 59)
        Me.panCluster.Name = "panCluster"
        Me.panCluster.Size = New System.Drawing.Size(390, 24)
        Me.panCluster.TabIndex = 2
        '
        'lblClusterNetworks
        '
        Me.lblClusterNetworks.Location = New System.Drawing.Point(331, 5)
        Me.lblClusterNetworks.Name = "lblClusterNetworks"
        Me.lblClusterNetworks.Size = New System.Drawing.Size(56, 16)
        Me.lblClusterNetworks.TabIndex = 5
        Me.lblClusterNetworks.Text = "Networks"
        '
        'optCluster
        '
        Me.optCluster.AutoSize = True
        Me.optCluster.Location = New System.Drawing.Point(167, 5)
        Me.optCluster.Name = "optCluster"
        Me.optCluster.Size = New System.Drawing.Size(60, 17)
        Me.optCluster.TabIndex = 2
        Me.optCluster.TabStop = True
        Me.optCluster.Text = "Cluster:"
        Me.optCluster.UseVisualStyleBackColor = True
        '
        'txtNumIndividuals
        '
        Me.txtNumIndividuals.AcceptsReturn = True
        Me.txtNumIndividuals.BackColor = System.Drawing.SystemColors.Window
        Me.txtNumIndividuals.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNumIndividuals.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumIndividuals.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNumIndividuals.Location = New System.Drawing.Point(267, 3)
        Me.txtNumIndividuals.MaxLength = 2
        Me.txtNumIndividuals.Name = "txtNumIndividuals"
        Me.txtNumIndividuals.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumIndividuals.Size = New System.Drawing.Size(56, 20)
        Me.txtNumIndividuals.TabIndex = 0
        Me.txtNumIndividuals.Text = "10"
        '
        'optIndividual
        '
        Me.optIndividual.AutoSize = True
        Me.optIndividual.Location = New System.Drawing.Point(3, 5)
        Me.optIndividual.Name = "optIndividual"
        Me.optIndividual.Size = New System.Drawing.Size(70, 17)
        Me.optIndividual.TabIndex = 1
        Me.optIndividual.TabStop = True
        Me.optIndividual.Text = "Individual"
        Me.optIndividual.UseVisualStyleBackColor = True
        '
        'panGlobal
        '
        Me.panGlobal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panGlobal.Controls.Add(Me.optAllSymbols)
        Me.panGlobal.Controls.Add(Me.optOneSymbol)
        Me.panGlobal.Location = New System.Drawing.Point(5, 14)
        Me.panGlobal.Name = "panGlobal"
        Me.panGlobal.Size = New System.Drawing.Size(387, 20)
        Me.panGlobal.TabIndex = 0
        '
        'optAllSymbols
        '
        Me.optAllSymbols.Location = New System.Drawing.Point(3, 0)
        Me.optAllSymbols.Name = "optAllSymbols"
        Me.optAllSymbols.Size = New System.Drawing.Size(162, 21)
        Me.optAllSymbols.TabIndex = 0
        Me.optAllSymbols.Text = "Global for all Symbols in list"
        '
        'optOneSymbol
        '
        Me.optOneSymbol.Location = New System.Drawing.Point(167, 0)
        Me.optOneSymbol.Name = "optOneSymbol"
        Me.optOneSymbol.Size = New System.Drawing.Size(163, 21)
        Me.optOneSymbol.TabIndex = 1
        Me.optOneSymbol.Text = "Individually for each Symbol"
        '
        'panDynamic
        '
        Me.panDynamic.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panDynamic.Controls.Add(Me.optDynamic)
        Me.panDynamic.Controls.Add(Me.lstDynamicStep)
        Me.panDynamic.Controls.Add(Me.optStatic)
        Me.panDynamic.Location = New System.Drawing.Point(5, 36)
        Me.panDynamic.Name = "panDynamic"
        Me.panDynamic.Size = New System.Drawing.Size(390, 24)
        Me.panDynamic.TabIndex = 1
        '
        'optDynamic
        '
        Me.optDynamic.Location = New System.Drawing.Point(167, 2)
        Me.optDynamic.Name = "optDynamic"
        Me.optDynamic.Size = New System.Drawing.Size(74, 19)
        Me.optDynamic.TabIndex = 1
        Me.optDynamic.Text = "Dynamic:"
        '
        'lstDynamicStep
        '
        Me.lstDynamicStep.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDynamicStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstDynamicStep.Location = New System.Drawing.Point(267, 0)
        Me.lstDynamicStep.Name = "lstDynamicStep"
        Me.lstDynamicStep.Size = New System.Drawing.Size(95, 21)
        Me.lstDynamicStep.TabIndex = 2
        '
        'optStatic
        '
        Me.optStatic.Location = New System.Drawing.Point(3, 2)
        Me.optStatic.Name = "optStatic"
        Me.optStatic.Size = New System.Drawing.Size(62, 19)
        Me.optStatic.TabIndex = 0
        Me.optStatic.Text = "Static"
        '
        'fraNNSettings
        '
        Me.fraNNSettings.BackColor = System.Drawing.SystemColors.Control
        Me.fraNNSettings.Controls.Add(Me.optConstant)
        Me.fraNNSettings.Controls.Add(Me.optAdaptive)
        Me.fraNNSettings.Controls.Add(Me.lblMaxError)
        Me.fraNNSettings.Controls.Add(Me.txtMaxError)
        Me.fraNNSettings.Controls.Add(Me.Label1)
        Me.fraNNSettings.Controls.Add(Me.txtMomentum)
        Me.fraNNSettings.Controls.Add(Me.txtLearningRate)
        Me.fraNNSettings.Controls.Add(Me.lstTransferFunction)
        Me.fraNNSettings.Controls.Add(Me.lblTransferFunction)
        Me.fraNNSettings.Controls.Add(Me.lblInputs)
        Me.fraNNSettings.Controls.Add(Me.txtInputs)
        Me.fraNNSettings.Controls.Add(Me.lblShowSettings)
        Me.fraNNSettings.Controls.Add(Me.lstShowSettings)
        Me.fraNNSettings.Controls.Add(Me.txtHiddenNeuronsEL)
        Me.fraNNSettings.Controls.Add(Me.lstExtraLayer)
        Me.fraNNSettings.Controls.Add(Me.txtHiddenNeurons)
        Me.fraNNSettings.Controls.Add(Me.lblHiddenNeuronsEL)
        Me.fraNNSettings.Controls.Add(Me.lblExtraLayer)
        Me.fraNNSettings.Controls.Add(Me.lblHiddenNeurons)
        Me.fraNNSettings.Controls.Add(Me.txtMaxSamples)
        Me.fraNNSettings.Controls.Add(Me.lblMaxSamples)
        Me.fraNNSettings.Controls.Add(Me.chkAutomatic)
        Me.fraNNSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraNNSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraNNSettings.Location = New System.Drawing.Point(3, 285)
        Me.fraNNSettings.Name = "fraNNSettings"
        Me.fraNNSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraNNSettings.Size = New System.Drawing.Size(397, 166)
        Me.fraNNSettings.TabIndex = 4
        Me.fraNNSettings.TabStop = False
        Me.fraNNSettings.Text = "Neural Network Settings"
        '
        'optConstant
        '
        Me.optConstant.AutoSize = True
        Me.optConstant.Location = New System.Drawing.Point(242, 141)
        Me.optConstant.Name = "optConstant"
        Me.optConstant.Size = New System.Drawing.Size(68, 18)
        Me.optConstant.TabIndex = 22
        Me.optConstant.Text = "Constant"
        Me.optConstant.UseVisualStyleBackColor = True
        '
        'optAdaptive
        '
        Me.optAdaptive.AutoSize = True
        Me.optAdaptive.Checked = True
        Me.optAdaptive.Location = New System.Drawing.Point(11, 141)
        Me.optAdaptive.Name = "optAdaptive"
        Me.optAdaptive.Size = New System.Drawing.Size(138, 18)
        Me.optAdaptive.TabIndex = 21
        Me.optAdaptive.TabStop = True
        Me.optAdaptive.Text = "Adaptive Learning Rate"
        Me.optAdaptive.UseVisualStyleBackColor = True
        '
        'lblMaxError
        '
        Me.lblMaxError.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxError.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxError.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxError.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxError.Location = New System.Drawing.Point(8, 119)
        Me.lblMaxError.Name = "lblMaxError"
        Me.lblMaxError.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxError.Size = New System.Drawing.Size(163, 16)
        Me.lblMaxError.TabIndex = 19
        Me.lblMaxError.Text = "Outlier Maximum Error (StDevs):"
        '
        'txtMaxError
        '
        Me.txtMaxError.AcceptsReturn = True
        Me.txtMaxError.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxError.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxError.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaxError.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxError.Location = New System.Drawing.Point(172, 116)
        Me.txtMaxError.MaxLength = 0
        Me.txtMaxError.Name = "txtMaxError"
        Me.txtMaxError.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxError.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxError.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(239, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(81, 16)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Momentum:"
        '
        'txtMomentum
        '
        Me.txtMomentum.AcceptsReturn = True
        Me.txtMomentum.BackColor = System.Drawing.SystemColors.Window
        Me.txtMomentum.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMomentum.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMomentum.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMomentum.Location = New System.Drawing.Point(334, 116)
        Me.txtMomentum.MaxLength = 0
        Me.txtMomentum.Name = "txtMomentum"
        Me.txtMomentum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMomentum.Size = New System.Drawing.Size(56, 20)
        Me.txtMomentum.TabIndex = 18
        Me.txtMomentum.Text = "0.75"
        '
        'txtLearningRate
        '
        Me.txtLearningRate.AcceptsReturn = True
        Me.txtLearningRate.BackColor = System.Drawing.SystemColors.Window
        Me.txtLearningRate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLearningRate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLearningRate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLearningRate.Location = New System.Drawing.Point(334, 140)
        Me.txtLearningRate.MaxLength = 0
        Me.txtLearningRate.Name = "txtLearningRate"
        Me.txtLearningRate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLearningRate.Size = New System.Drawing.Size(56, 20)
        Me.txtLearningRate.TabIndex = 6
        '
        'lstTransferFunction
        '
        Me.lstTransferFunction.BackColor = System.Drawing.SystemColors.Window
        Me.lstTransferFunction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstTransferFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTransferFunction.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTransferFunction.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstTransferFunction.Items.AddRange(New Object() {"Tanh", "Sigmoid"})
        Me.lstTransferFunction.Location = New System.Drawing.Point(334, 40)
        Me.lstTransferFunction.Name = "lstTransferFunction"
        Me.lstTransferFunction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstTransferFunction.Size = New System.Drawing.Size(56, 22)
        Me.lstTransferFunction.TabIndex = 8
        '
        'lblTransferFunction
        '
        Me.lblTransferFunction.BackColor = System.Drawing.SystemColors.Control
        Me.lblTransferFunction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTransferFunction.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransferFunction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTransferFunction.Location = New System.Drawing.Point(239, 43)
        Me.lblTransferFunction.Name = "lblTransferFunction"
        Me.lblTransferFunction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTransferFunction.Size = New System.Drawing.Size(96, 16)
        Me.lblTransferFunction.TabIndex = 7
        Me.lblTransferFunction.Text = "Transfer Function:"
        '
        'lblInputs
        '
        Me.lblInputs.BackColor = System.Drawing.SystemColors.Control
        Me.lblInputs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInputs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputs.Location = New System.Drawing.Point(239, 18)
        Me.lblInputs.Name = "lblInputs"
        Me.lblInputs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInputs.Size = New System.Drawing.Size(84, 16)
        Me.lblInputs.TabIndex = 2
        Me.lblInputs.Text = "Inputs:"
        '
        'txtInputs
        '
        Me.txtInputs.AcceptsReturn = True
        Me.txtInputs.BackColor = System.Drawing.SystemColors.Window
        Me.txtInputs.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInputs.Enabled = False
        Me.txtInputs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInputs.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInputs.Location = New System.Drawing.Point(334, 16)
        Me.txtInputs.MaxLength = 0
        Me.txtInputs.Name = "txtInputs"
        Me.txtInputs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInputs.Size = New System.Drawing.Size(56, 20)
        Me.txtInputs.TabIndex = 3
        '
        'lblShowSettings
        '
        Me.lblShowSettings.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowSettings.Location = New System.Drawing.Point(10, 18)
        Me.lblShowSettings.Name = "lblShowSettings"
        Me.lblShowSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowSettings.Size = New System.Drawing.Size(100, 16)
        Me.lblShowSettings.TabIndex = 0
        Me.lblShowSettings.Text = "Show Settings for:"
        '
        'lstShowSettings
        '
        Me.lstShowSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstShowSettings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstShowSettings.Items.AddRange(New Object() {"Long", "Short"})
        Me.lstShowSettings.Location = New System.Drawing.Point(172, 15)
        Me.lstShowSettings.Name = "lstShowSettings"
        Me.lstShowSettings.Size = New System.Drawing.Size(56, 22)
        Me.lstShowSettings.TabIndex = 1
        '
        'txtHiddenNeuronsEL
        '
        Me.txtHiddenNeuronsEL.AcceptsReturn = True
        Me.txtHiddenNeuronsEL.BackColor = System.Drawing.SystemColors.Window
        Me.txtHiddenNeuronsEL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHiddenNeuronsEL.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHiddenNeuronsEL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHiddenNeuronsEL.Location = New System.Drawing.Point(172, 91)
        Me.txtHiddenNeuronsEL.MaxLength = 0
        Me.txtHiddenNeuronsEL.Name = "txtHiddenNeuronsEL"
        Me.txtHiddenNeuronsEL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHiddenNeuronsEL.Size = New System.Drawing.Size(56, 20)
        Me.txtHiddenNeuronsEL.TabIndex = 14
        '
        'lstExtraLayer
        '
        Me.lstExtraLayer.BackColor = System.Drawing.SystemColors.Window
        Me.lstExtraLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstExtraLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstExtraLayer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstExtraLayer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstExtraLayer.Items.AddRange(New Object() {"Yes", "No"})
        Me.lstExtraLayer.Location = New System.Drawing.Point(334, 90)
        Me.lstExtraLayer.Name = "lstExtraLayer"
        Me.lstExtraLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstExtraLayer.Size = New System.Drawing.Size(56, 22)
        Me.lstExtraLayer.TabIndex = 16
        '
        'txtHiddenNeurons
        '
        Me.txtHiddenNeurons.AcceptsReturn = True
        Me.txtHiddenNeurons.BackColor = System.Drawing.SystemColors.Window
        Me.txtHiddenNeurons.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHiddenNeurons.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHiddenNeurons.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHiddenNeurons.Location = New System.Drawing.Point(172, 66)
        Me.txtHiddenNeurons.MaxLength = 0
        Me.txtHiddenNeurons.Name = "txtHiddenNeurons"
        Me.txtHiddenNeurons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHiddenNeurons.Size = New System.Drawing.Size(56, 20)
        Me.txtHiddenNeurons.TabIndex = 10
        '
        'lblHiddenNeuronsEL
        '
        Me.lblHiddenNeuronsEL.BackColor = System.Drawing.SystemColors.Control
        Me.lblHiddenNeuronsEL.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHiddenNeuronsEL.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHiddenNeuronsEL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHiddenNeuronsEL.Location = New System.Drawing.Point(8, 96)
        Me.lblHiddenNeuronsEL.Name = "lblHiddenNeuronsEL"
        Me.lblHiddenNeuronsEL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHiddenNeuronsEL.Size = New System.Drawing.Size(160, 17)
        Me.lblHiddenNeuronsEL.TabIndex = 13
        Me.lblHiddenNeuronsEL.Text = "Hidden Neurons in Extra Layer:"
        '
        'lblExtraLayer
        '
        Me.lblExtraLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblExtraLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExtraLayer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExtraLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExtraLayer.Location = New System.Drawing.Point(239, 96)
        Me.lblExtraLayer.Name = "lblExtraLayer"
        Me.lblExtraLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExtraLayer.Size = New System.Drawing.Size(76, 16)
        Me.lblExtraLayer.TabIndex = 15
        Me.lblExtraLayer.Text = "Extra Layer:"
        '
        'lblHiddenNeurons
        '
        Me.lblHiddenNeurons.BackColor = System.Drawing.SystemColors.Control
        Me.lblHiddenNeurons.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHiddenNeurons.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHiddenNeurons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHiddenNeurons.Location = New System.Drawing.Point(8, 69)
        Me.lblHiddenNeurons.Name = "lblHiddenNeurons"
        Me.lblHiddenNeurons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHiddenNeurons.Size = New System.Drawing.Size(156, 16)
        Me.lblHiddenNeurons.TabIndex = 9
        Me.lblHiddenNeurons.Text = "Hidden Neurons:"
        '
        'txtMaxSamples
        '
        Me.txtMaxSamples.AcceptsReturn = True
        Me.txtMaxSamples.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxSamples.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxSamples.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaxSamples.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxSamples.Location = New System.Drawing.Point(334, 66)
        Me.txtMaxSamples.MaxLength = 0
        Me.txtMaxSamples.Name = "txtMaxSamples"
        Me.txtMaxSamples.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxSamples.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxSamples.TabIndex = 12
        '
        'lblMaxSamples
        '
        Me.lblMaxSamples.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxSamples.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxSamples.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxSamples.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxSamples.Location = New System.Drawing.Point(239, 69)
        Me.lblMaxSamples.Name = "lblMaxSamples"
        Me.lblMaxSamples.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxSamples.Size = New System.Drawing.Size(92, 16)
        Me.lblMaxSamples.TabIndex = 11
        Me.lblMaxSamples.Text = "Max Samples: "
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Location = New System.Drawing.Point(12, 43)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(92, 16)
        Me.chkAutomatic.TabIndex = 4
        Me.chkAutomatic.Text = "Automatic"
        '
        'ctlNNSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraDataPeriod)
        Me.Controls.Add(Me.lblRescaleMethod)
        Me.Controls.Add(Me.fraTrainFor)
        Me.Controls.Add(Me.fraData)
        Me.Controls.Add(Me.cmbRescaleMethod)
        Me.Controls.Add(Me.chkDicretize)
        Me.Controls.Add(Me.fraConvergenceSettings)
        Me.Controls.Add(Me.fraTrainNets)
        Me.Controls.Add(Me.fraNNSettings)
        Me.Name = "ctlNNSettings"
        Me.Size = New System.Drawing.Size(404, 578)
        Me.fraDataPeriod.ResumeLayout(False)
        Me.fraDataPeriod.PerformLayout()
        Me.fraTrainFor.ResumeLayout(False)
        Me.fraData.ResumeLayout(False)
        Me.fraData.PerformLayout()
        Me.fraConvergenceSettings.ResumeLayout(False)
        Me.fraConvergenceSettings.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.fraTrainNets.ResumeLayout(False)
        Me.panCluster.ResumeLayout(False)
        Me.panCluster.PerformLayout()
        Me.panGlobal.ResumeLayout(False)
        Me.panDynamic.ResumeLayout(False)
        Me.fraNNSettings.ResumeLayout(False)
        Me.fraNNSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
