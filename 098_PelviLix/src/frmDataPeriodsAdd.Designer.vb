<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataPeriodsAdd
    Inherits CallaRo.frmBase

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
        Me.txtNumBars = New System.Windows.Forms.TextBox
        Me.lblNumBars = New System.Windows.Forms.Label
        Me.chkVote = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.optPriceBreak = New System.Windows.Forms.RadioButton
        Me.lblBasedOn = New System.Windows.Forms.Label
        Me.cmbBasedOnTimeframe = New System.Windows.Forms.ComboBox
        Me.optTicks = New System.Windows.Forms.RadioButton
        Me.txtNumTicks = New System.Windows.Forms.TextBox
        Me.lblNumTicks = New System.Windows.Forms.Label
        Me.optRangeBar = New System.Windows.Forms.RadioButton
        Me.txtParamRange = New System.Windows.Forms.TextBox
        Me.optVolumeBased = New System.Windows.Forms.RadioButton
        Me.txtParamVolumeBased = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.optHeikinAshi = New System.Windows.Forms.RadioButton
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.optUpdateOnFullBars = New System.Windows.Forms.RadioButton
        Me.optUpdateOnTicks = New System.Windows.Forms.RadioButton
        Me.lblUpdateOn = New System.Windows.Forms.Label
        Me.cmbPointAndFigureParamType = New System.Windows.Forms.ComboBox
        Me.cmbRangeParamType = New System.Windows.Forms.ComboBox
        Me.cmbVolumeBasedParamType = New System.Windows.Forms.ComboBox
        Me.cmbRenkoParamType = New System.Windows.Forms.ComboBox
        Me.lblWeeks = New System.Windows.Forms.Label
        Me.lblDays = New System.Windows.Forms.Label
        Me.txtWeekCompression = New System.Windows.Forms.TextBox
        Me.txtDayCompression = New System.Windows.Forms.TextBox
        Me.optMonthly = New System.Windows.Forms.RadioButton
        Me.lblMinutes = New System.Windows.Forms.Label
        Me.txtMinCompression = New System.Windows.Forms.TextBox
        Me.optMinute = New System.Windows.Forms.RadioButton
        Me.optWeekly = New System.Windows.Forms.RadioButton
        Me.optDaily = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblPointAndFigurePeriods = New System.Windows.Forms.Label
        Me.lblVolumeBasedPeriods = New System.Windows.Forms.Label
        Me.lblRangePeriods = New System.Windows.Forms.Label
        Me.lblRenkoPeriods = New System.Windows.Forms.Label
        Me.txtReversalBoxes = New System.Windows.Forms.TextBox
        Me.txtPointAndFigureATRPeriods = New System.Windows.Forms.TextBox
        Me.txtVolumeBasedPeriods = New System.Windows.Forms.TextBox
        Me.txtRangeATRPeriods = New System.Windows.Forms.TextBox
        Me.txtRenkoATRPeriods = New System.Windows.Forms.TextBox
        Me.txtParamRenko = New System.Windows.Forms.TextBox
        Me.optRenko = New System.Windows.Forms.RadioButton
        Me.txtParamPointAndFigure = New System.Windows.Forms.TextBox
        Me.optPointAndFigure = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtNumBars
        '
        Me.txtNumBars.Location = New System.Drawing.Point(177, 387)
        Me.txtNumBars.MaxLength = 6
        Me.txtNumBars.Name = "txtNumBars"
        Me.txtNumBars.Size = New System.Drawing.Size(77, 20)
        Me.txtNumBars.TabIndex = 26
        '
        'lblNumBars
        '
        Me.lblNumBars.AutoSize = True
        Me.lblNumBars.Location = New System.Drawing.Point(15, 390)
        Me.lblNumBars.Name = "lblNumBars"
        Me.lblNumBars.Size = New System.Drawing.Size(162, 13)
        Me.lblNumBars.TabIndex = 12
        Me.lblNumBars.Text = "Maximum number of bars to load:"
        '
        'chkVote
        '
        Me.chkVote.AutoSize = True
        Me.chkVote.Location = New System.Drawing.Point(18, 415)
        Me.chkVote.Name = "chkVote"
        Me.chkVote.Size = New System.Drawing.Size(84, 17)
        Me.chkVote.TabIndex = 27
        Me.chkVote.Text = "To be voted"
        Me.chkVote.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(265, 438)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(68, 25)
        Me.cmdOK.TabIndex = 29
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(190, 438)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 28
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'optPriceBreak
        '
        Me.optPriceBreak.AutoSize = True
        Me.optPriceBreak.Location = New System.Drawing.Point(15, 164)
        Me.optPriceBreak.Name = "optPriceBreak"
        Me.optPriceBreak.Size = New System.Drawing.Size(85, 17)
        Me.optPriceBreak.TabIndex = 24
        Me.optPriceBreak.Text = "3-Line Break"
        Me.optPriceBreak.UseVisualStyleBackColor = True
        '
        'lblBasedOn
        '
        Me.lblBasedOn.AutoSize = True
        Me.lblBasedOn.Location = New System.Drawing.Point(48, 312)
        Me.lblBasedOn.Name = "lblBasedOn"
        Me.lblBasedOn.Size = New System.Drawing.Size(57, 13)
        Me.lblBasedOn.TabIndex = 10
        Me.lblBasedOn.Text = "Based On:"
        '
        'cmbBasedOnTimeframe
        '
        Me.cmbBasedOnTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBasedOnTimeframe.FormattingEnabled = True
        Me.cmbBasedOnTimeframe.ItemHeight = 13
        Me.cmbBasedOnTimeframe.Location = New System.Drawing.Point(115, 309)
        Me.cmbBasedOnTimeframe.Name = "cmbBasedOnTimeframe"
        Me.cmbBasedOnTimeframe.Size = New System.Drawing.Size(131, 21)
        Me.cmbBasedOnTimeframe.TabIndex = 16
        '
        'optTicks
        '
        Me.optTicks.AutoSize = True
        Me.optTicks.Location = New System.Drawing.Point(15, 112)
        Me.optTicks.Name = "optTicks"
        Me.optTicks.Size = New System.Drawing.Size(51, 17)
        Me.optTicks.TabIndex = 8
        Me.optTicks.Text = "Ticks"
        Me.optTicks.UseVisualStyleBackColor = True
        '
        'txtNumTicks
        '
        Me.txtNumTicks.Location = New System.Drawing.Point(119, 112)
        Me.txtNumTicks.MaxLength = 5
        Me.txtNumTicks.Name = "txtNumTicks"
        Me.txtNumTicks.Size = New System.Drawing.Size(61, 20)
        Me.txtNumTicks.TabIndex = 9
        Me.txtNumTicks.Text = "100"
        '
        'lblNumTicks
        '
        Me.lblNumTicks.AutoSize = True
        Me.lblNumTicks.Location = New System.Drawing.Point(180, 115)
        Me.lblNumTicks.Name = "lblNumTicks"
        Me.lblNumTicks.Size = New System.Drawing.Size(33, 13)
        Me.lblNumTicks.TabIndex = 10
        Me.lblNumTicks.Text = "Ticks"
        '
        'optRangeBar
        '
        Me.optRangeBar.AutoSize = True
        Me.optRangeBar.Location = New System.Drawing.Point(15, 186)
        Me.optRangeBar.Name = "optRangeBar"
        Me.optRangeBar.Size = New System.Drawing.Size(75, 17)
        Me.optRangeBar.TabIndex = 14
        Me.optRangeBar.Text = "Range bar"
        Me.optRangeBar.UseVisualStyleBackColor = True
        '
        'txtParamRange
        '
        Me.txtParamRange.Location = New System.Drawing.Point(119, 185)
        Me.txtParamRange.MaxLength = 5
        Me.txtParamRange.Name = "txtParamRange"
        Me.txtParamRange.Size = New System.Drawing.Size(61, 20)
        Me.txtParamRange.TabIndex = 15
        Me.txtParamRange.Text = "1"
        '
        'optVolumeBased
        '
        Me.optVolumeBased.AutoSize = True
        Me.optVolumeBased.Location = New System.Drawing.Point(15, 231)
        Me.optVolumeBased.Name = "optVolumeBased"
        Me.optVolumeBased.Size = New System.Drawing.Size(60, 17)
        Me.optVolumeBased.TabIndex = 22
        Me.optVolumeBased.Text = "Volume"
        Me.optVolumeBased.UseVisualStyleBackColor = True
        '
        'txtParamVolumeBased
        '
        Me.txtParamVolumeBased.Location = New System.Drawing.Point(119, 231)
        Me.txtParamVolumeBased.MaxLength = 20
        Me.txtParamVolumeBased.Name = "txtParamVolumeBased"
        Me.txtParamVolumeBased.Size = New System.Drawing.Size(61, 20)
        Me.txtParamVolumeBased.TabIndex = 23
        Me.txtParamVolumeBased.Text = "5"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optHeikinAshi)
        Me.GroupBox2.Controls.Add(Me.Panel2)
        Me.GroupBox2.Controls.Add(Me.cmbPointAndFigureParamType)
        Me.GroupBox2.Controls.Add(Me.cmbRangeParamType)
        Me.GroupBox2.Controls.Add(Me.cmbVolumeBasedParamType)
        Me.GroupBox2.Controls.Add(Me.cmbRenkoParamType)
        Me.GroupBox2.Controls.Add(Me.lblWeeks)
        Me.GroupBox2.Controls.Add(Me.lblDays)
        Me.GroupBox2.Controls.Add(Me.txtWeekCompression)
        Me.GroupBox2.Controls.Add(Me.txtDayCompression)
        Me.GroupBox2.Controls.Add(Me.optMonthly)
        Me.GroupBox2.Controls.Add(Me.lblMinutes)
        Me.GroupBox2.Controls.Add(Me.txtMinCompression)
        Me.GroupBox2.Controls.Add(Me.optMinute)
        Me.GroupBox2.Controls.Add(Me.optWeekly)
        Me.GroupBox2.Controls.Add(Me.optDaily)
        Me.GroupBox2.Controls.Add(Me.cmbBasedOnTimeframe)
        Me.GroupBox2.Controls.Add(Me.lblBasedOn)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.lblPointAndFigurePeriods)
        Me.GroupBox2.Controls.Add(Me.lblVolumeBasedPeriods)
        Me.GroupBox2.Controls.Add(Me.lblRangePeriods)
        Me.GroupBox2.Controls.Add(Me.lblRenkoPeriods)
        Me.GroupBox2.Controls.Add(Me.lblNumTicks)
        Me.GroupBox2.Controls.Add(Me.txtReversalBoxes)
        Me.GroupBox2.Controls.Add(Me.txtPointAndFigureATRPeriods)
        Me.GroupBox2.Controls.Add(Me.txtVolumeBasedPeriods)
        Me.GroupBox2.Controls.Add(Me.txtRangeATRPeriods)
        Me.GroupBox2.Controls.Add(Me.txtRenkoATRPeriods)
        Me.GroupBox2.Controls.Add(Me.txtParamRenko)
        Me.GroupBox2.Controls.Add(Me.optRenko)
        Me.GroupBox2.Controls.Add(Me.optPriceBreak)
        Me.GroupBox2.Controls.Add(Me.txtParamVolumeBased)
        Me.GroupBox2.Controls.Add(Me.optVolumeBased)
        Me.GroupBox2.Controls.Add(Me.txtParamPointAndFigure)
        Me.GroupBox2.Controls.Add(Me.txtParamRange)
        Me.GroupBox2.Controls.Add(Me.optPointAndFigure)
        Me.GroupBox2.Controls.Add(Me.optRangeBar)
        Me.GroupBox2.Controls.Add(Me.txtNumTicks)
        Me.GroupBox2.Controls.Add(Me.optTicks)
        Me.GroupBox2.Controls.Add(Me.Panel1)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(319, 369)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select Type"
        '
        'optHeikinAshi
        '
        Me.optHeikinAshi.AutoSize = True
        Me.optHeikinAshi.Location = New System.Drawing.Point(15, 142)
        Me.optHeikinAshi.Name = "optHeikinAshi"
        Me.optHeikinAshi.Size = New System.Drawing.Size(78, 17)
        Me.optHeikinAshi.TabIndex = 29
        Me.optHeikinAshi.Text = "Heikin-Ashi"
        Me.optHeikinAshi.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optUpdateOnFullBars)
        Me.Panel2.Controls.Add(Me.optUpdateOnTicks)
        Me.Panel2.Controls.Add(Me.lblUpdateOn)
        Me.Panel2.Location = New System.Drawing.Point(40, 333)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(259, 30)
        Me.Panel2.TabIndex = 28
        '
        'optUpdateOnFullBars
        '
        Me.optUpdateOnFullBars.AutoSize = True
        Me.optUpdateOnFullBars.Location = New System.Drawing.Point(141, 7)
        Me.optUpdateOnFullBars.Name = "optUpdateOnFullBars"
        Me.optUpdateOnFullBars.Size = New System.Drawing.Size(65, 17)
        Me.optUpdateOnFullBars.TabIndex = 29
        Me.optUpdateOnFullBars.TabStop = True
        Me.optUpdateOnFullBars.Text = "Full Bars"
        Me.optUpdateOnFullBars.UseVisualStyleBackColor = True
        '
        'optUpdateOnTicks
        '
        Me.optUpdateOnTicks.AutoSize = True
        Me.optUpdateOnTicks.Checked = True
        Me.optUpdateOnTicks.Location = New System.Drawing.Point(79, 7)
        Me.optUpdateOnTicks.Name = "optUpdateOnTicks"
        Me.optUpdateOnTicks.Size = New System.Drawing.Size(51, 17)
        Me.optUpdateOnTicks.TabIndex = 30
        Me.optUpdateOnTicks.TabStop = True
        Me.optUpdateOnTicks.Text = "Ticks"
        Me.optUpdateOnTicks.UseVisualStyleBackColor = True
        '
        'lblUpdateOn
        '
        Me.lblUpdateOn.AutoSize = True
        Me.lblUpdateOn.Location = New System.Drawing.Point(8, 9)
        Me.lblUpdateOn.Name = "lblUpdateOn"
        Me.lblUpdateOn.Size = New System.Drawing.Size(62, 13)
        Me.lblUpdateOn.TabIndex = 28
        Me.lblUpdateOn.Text = "Update On:"
        '
        'cmbPointAndFigureParamType
        '
        Me.cmbPointAndFigureParamType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPointAndFigureParamType.FormattingEnabled = True
        Me.cmbPointAndFigureParamType.Location = New System.Drawing.Point(181, 254)
        Me.cmbPointAndFigureParamType.Name = "cmbPointAndFigureParamType"
        Me.cmbPointAndFigureParamType.Size = New System.Drawing.Size(65, 21)
        Me.cmbPointAndFigureParamType.TabIndex = 12
        '
        'cmbRangeParamType
        '
        Me.cmbRangeParamType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRangeParamType.FormattingEnabled = True
        Me.cmbRangeParamType.Location = New System.Drawing.Point(181, 185)
        Me.cmbRangeParamType.Name = "cmbRangeParamType"
        Me.cmbRangeParamType.Size = New System.Drawing.Size(65, 21)
        Me.cmbRangeParamType.TabIndex = 16
        '
        'cmbVolumeBasedParamType
        '
        Me.cmbVolumeBasedParamType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVolumeBasedParamType.FormattingEnabled = True
        Me.cmbVolumeBasedParamType.Location = New System.Drawing.Point(181, 231)
        Me.cmbVolumeBasedParamType.Name = "cmbVolumeBasedParamType"
        Me.cmbVolumeBasedParamType.Size = New System.Drawing.Size(65, 21)
        Me.cmbVolumeBasedParamType.TabIndex = 20
        '
        'cmbRenkoParamType
        '
        Me.cmbRenkoParamType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRenkoParamType.FormattingEnabled = True
        Me.cmbRenkoParamType.Location = New System.Drawing.Point(181, 208)
        Me.cmbRenkoParamType.Name = "cmbRenkoParamType"
        Me.cmbRenkoParamType.Size = New System.Drawing.Size(65, 21)
        Me.cmbRenkoParamType.TabIndex = 20
        '
        'lblWeeks
        '
        Me.lblWeeks.AutoSize = True
        Me.lblWeeks.Location = New System.Drawing.Point(182, 46)
        Me.lblWeeks.Name = "lblWeeks"
        Me.lblWeeks.Size = New System.Drawing.Size(41, 13)
        Me.lblWeeks.TabIndex = 20
        Me.lblWeeks.Text = "Weeks"
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.Location = New System.Drawing.Point(182, 69)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(31, 13)
        Me.lblDays.TabIndex = 23
        Me.lblDays.Text = "Days"
        '
        'txtWeekCompression
        '
        Me.txtWeekCompression.Location = New System.Drawing.Point(119, 43)
        Me.txtWeekCompression.MaxLength = 2
        Me.txtWeekCompression.Name = "txtWeekCompression"
        Me.txtWeekCompression.Size = New System.Drawing.Size(61, 20)
        Me.txtWeekCompression.TabIndex = 3
        Me.txtWeekCompression.Text = "1"
        '
        'txtDayCompression
        '
        Me.txtDayCompression.Location = New System.Drawing.Point(119, 66)
        Me.txtDayCompression.MaxLength = 3
        Me.txtDayCompression.Name = "txtDayCompression"
        Me.txtDayCompression.Size = New System.Drawing.Size(60, 20)
        Me.txtDayCompression.TabIndex = 5
        Me.txtDayCompression.Text = "1"
        '
        'optMonthly
        '
        Me.optMonthly.AutoSize = True
        Me.optMonthly.Location = New System.Drawing.Point(14, 21)
        Me.optMonthly.Name = "optMonthly"
        Me.optMonthly.Size = New System.Drawing.Size(62, 17)
        Me.optMonthly.TabIndex = 1
        Me.optMonthly.Text = "Monthly"
        Me.optMonthly.UseVisualStyleBackColor = True
        '
        'lblMinutes
        '
        Me.lblMinutes.AutoSize = True
        Me.lblMinutes.Location = New System.Drawing.Point(182, 92)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Size = New System.Drawing.Size(44, 13)
        Me.lblMinutes.TabIndex = 26
        Me.lblMinutes.Text = "Minutes"
        '
        'txtMinCompression
        '
        Me.txtMinCompression.Location = New System.Drawing.Point(119, 89)
        Me.txtMinCompression.MaxLength = 4
        Me.txtMinCompression.Name = "txtMinCompression"
        Me.txtMinCompression.Size = New System.Drawing.Size(60, 20)
        Me.txtMinCompression.TabIndex = 7
        Me.txtMinCompression.Text = "15"
        '
        'optMinute
        '
        Me.optMinute.AutoSize = True
        Me.optMinute.Checked = True
        Me.optMinute.Location = New System.Drawing.Point(14, 90)
        Me.optMinute.Name = "optMinute"
        Me.optMinute.Size = New System.Drawing.Size(57, 17)
        Me.optMinute.TabIndex = 6
        Me.optMinute.TabStop = True
        Me.optMinute.Text = "Minute"
        Me.optMinute.UseVisualStyleBackColor = True
        '
        'optWeekly
        '
        Me.optWeekly.AutoSize = True
        Me.optWeekly.Location = New System.Drawing.Point(14, 44)
        Me.optWeekly.Name = "optWeekly"
        Me.optWeekly.Size = New System.Drawing.Size(61, 17)
        Me.optWeekly.TabIndex = 2
        Me.optWeekly.Text = "Weekly"
        Me.optWeekly.UseVisualStyleBackColor = True
        '
        'optDaily
        '
        Me.optDaily.AutoSize = True
        Me.optDaily.Location = New System.Drawing.Point(14, 67)
        Me.optDaily.Name = "optDaily"
        Me.optDaily.Size = New System.Drawing.Size(48, 17)
        Me.optDaily.TabIndex = 4
        Me.optDaily.Text = "Daily"
        Me.optDaily.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(272, 277)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Boxes"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(194, 278)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Reversal:"
        '
        'lblPointAndFigurePeriods
        '
        Me.lblPointAndFigurePeriods.AutoSize = True
        Me.lblPointAndFigurePeriods.Location = New System.Drawing.Point(272, 256)
        Me.lblPointAndFigurePeriods.Name = "lblPointAndFigurePeriods"
        Me.lblPointAndFigurePeriods.Size = New System.Drawing.Size(42, 13)
        Me.lblPointAndFigurePeriods.TabIndex = 10
        Me.lblPointAndFigurePeriods.Text = "Periods"
        '
        'lblVolumeBasedPeriods
        '
        Me.lblVolumeBasedPeriods.AutoSize = True
        Me.lblVolumeBasedPeriods.Location = New System.Drawing.Point(272, 234)
        Me.lblVolumeBasedPeriods.Name = "lblVolumeBasedPeriods"
        Me.lblVolumeBasedPeriods.Size = New System.Drawing.Size(42, 13)
        Me.lblVolumeBasedPeriods.TabIndex = 10
        Me.lblVolumeBasedPeriods.Text = "Periods"
        '
        'lblRangePeriods
        '
        Me.lblRangePeriods.AutoSize = True
        Me.lblRangePeriods.Location = New System.Drawing.Point(272, 187)
        Me.lblRangePeriods.Name = "lblRangePeriods"
        Me.lblRangePeriods.Size = New System.Drawing.Size(42, 13)
        Me.lblRangePeriods.TabIndex = 10
        Me.lblRangePeriods.Text = "Periods"
        '
        'lblRenkoPeriods
        '
        Me.lblRenkoPeriods.AutoSize = True
        Me.lblRenkoPeriods.Location = New System.Drawing.Point(272, 211)
        Me.lblRenkoPeriods.Name = "lblRenkoPeriods"
        Me.lblRenkoPeriods.Size = New System.Drawing.Size(42, 13)
        Me.lblRenkoPeriods.TabIndex = 10
        Me.lblRenkoPeriods.Text = "Periods"
        '
        'txtReversalBoxes
        '
        Me.txtReversalBoxes.Location = New System.Drawing.Point(248, 274)
        Me.txtReversalBoxes.MaxLength = 4
        Me.txtReversalBoxes.Name = "txtReversalBoxes"
        Me.txtReversalBoxes.Size = New System.Drawing.Size(24, 20)
        Me.txtReversalBoxes.TabIndex = 13
        Me.txtReversalBoxes.Text = "2"
        '
        'txtPointAndFigureATRPeriods
        '
        Me.txtPointAndFigureATRPeriods.Location = New System.Drawing.Point(248, 254)
        Me.txtPointAndFigureATRPeriods.MaxLength = 4
        Me.txtPointAndFigureATRPeriods.Name = "txtPointAndFigureATRPeriods"
        Me.txtPointAndFigureATRPeriods.Size = New System.Drawing.Size(24, 20)
        Me.txtPointAndFigureATRPeriods.TabIndex = 13
        Me.txtPointAndFigureATRPeriods.Text = "50"
        '
        'txtVolumeBasedPeriods
        '
        Me.txtVolumeBasedPeriods.Location = New System.Drawing.Point(248, 231)
        Me.txtVolumeBasedPeriods.MaxLength = 4
        Me.txtVolumeBasedPeriods.Name = "txtVolumeBasedPeriods"
        Me.txtVolumeBasedPeriods.Size = New System.Drawing.Size(24, 20)
        Me.txtVolumeBasedPeriods.TabIndex = 21
        Me.txtVolumeBasedPeriods.Text = "50"
        '
        'txtRangeATRPeriods
        '
        Me.txtRangeATRPeriods.Location = New System.Drawing.Point(248, 185)
        Me.txtRangeATRPeriods.MaxLength = 4
        Me.txtRangeATRPeriods.Name = "txtRangeATRPeriods"
        Me.txtRangeATRPeriods.Size = New System.Drawing.Size(24, 20)
        Me.txtRangeATRPeriods.TabIndex = 17
        Me.txtRangeATRPeriods.Text = "14"
        '
        'txtRenkoATRPeriods
        '
        Me.txtRenkoATRPeriods.Location = New System.Drawing.Point(248, 208)
        Me.txtRenkoATRPeriods.MaxLength = 4
        Me.txtRenkoATRPeriods.Name = "txtRenkoATRPeriods"
        Me.txtRenkoATRPeriods.Size = New System.Drawing.Size(24, 20)
        Me.txtRenkoATRPeriods.TabIndex = 21
        Me.txtRenkoATRPeriods.Text = "14"
        '
        'txtParamRenko
        '
        Me.txtParamRenko.Location = New System.Drawing.Point(119, 208)
        Me.txtParamRenko.MaxLength = 4
        Me.txtParamRenko.Name = "txtParamRenko"
        Me.txtParamRenko.Size = New System.Drawing.Size(60, 20)
        Me.txtParamRenko.TabIndex = 19
        Me.txtParamRenko.Text = "1"
        '
        'optRenko
        '
        Me.optRenko.AutoSize = True
        Me.optRenko.Location = New System.Drawing.Point(15, 209)
        Me.optRenko.Name = "optRenko"
        Me.optRenko.Size = New System.Drawing.Size(57, 17)
        Me.optRenko.TabIndex = 18
        Me.optRenko.Text = "Renko"
        Me.optRenko.UseVisualStyleBackColor = True
        '
        'txtParamPointAndFigure
        '
        Me.txtParamPointAndFigure.Location = New System.Drawing.Point(119, 254)
        Me.txtParamPointAndFigure.MaxLength = 5
        Me.txtParamPointAndFigure.Name = "txtParamPointAndFigure"
        Me.txtParamPointAndFigure.Size = New System.Drawing.Size(61, 20)
        Me.txtParamPointAndFigure.TabIndex = 11
        Me.txtParamPointAndFigure.Text = "1"
        '
        'optPointAndFigure
        '
        Me.optPointAndFigure.AutoSize = True
        Me.optPointAndFigure.Location = New System.Drawing.Point(15, 255)
        Me.optPointAndFigure.Name = "optPointAndFigure"
        Me.optPointAndFigure.Size = New System.Drawing.Size(90, 17)
        Me.optPointAndFigure.TabIndex = 10
        Me.optPointAndFigure.Text = "Point && Figure"
        Me.optPointAndFigure.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(6, 138)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(307, 1)
        Me.Panel1.TabIndex = 20
        '
        'frmDataPeriodsAdd
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(341, 471)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkVote)
        Me.Controls.Add(Me.lblNumBars)
        Me.Controls.Add(Me.txtNumBars)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataPeriodsAdd"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Add Periods"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNumBars As System.Windows.Forms.TextBox
    Friend WithEvents lblNumBars As System.Windows.Forms.Label
    Friend WithEvents chkVote As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents optPriceBreak As System.Windows.Forms.RadioButton
    Friend WithEvents lblBasedOn As System.Windows.Forms.Label
    Friend WithEvents cmbBasedOnTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents optTicks As System.Windows.Forms.RadioButton
    Friend WithEvents txtNumTicks As System.Windows.Forms.TextBox
    Friend WithEvents lblNumTicks As System.Windows.Forms.Label
    Friend WithEvents optRangeBar As System.Windows.Forms.RadioButton
    Friend WithEvents txtParamRange As System.Windows.Forms.TextBox
    Friend WithEvents optVolumeBased As System.Windows.Forms.RadioButton
    Friend WithEvents txtParamVolumeBased As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblWeeks As System.Windows.Forms.Label
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents txtWeekCompression As System.Windows.Forms.TextBox
    Friend WithEvents txtDayCompression As System.Windows.Forms.TextBox
    Friend WithEvents optMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    Friend WithEvents txtMinCompression As System.Windows.Forms.TextBox
    Friend WithEvents optMinute As System.Windows.Forms.RadioButton
    Friend WithEvents optWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents optDaily As System.Windows.Forms.RadioButton
    Friend WithEvents txtParamRenko As System.Windows.Forms.TextBox
    Friend WithEvents optRenko As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmbRenkoParamType As System.Windows.Forms.ComboBox
    Friend WithEvents lblRenkoPeriods As System.Windows.Forms.Label
    Friend WithEvents txtRenkoATRPeriods As System.Windows.Forms.TextBox
    Friend WithEvents cmbRangeParamType As System.Windows.Forms.ComboBox
    Friend WithEvents lblRangePeriods As System.Windows.Forms.Label
    Friend WithEvents txtRangeATRPeriods As System.Windows.Forms.TextBox
    Friend WithEvents cmbPointAndFigureParamType As System.Windows.Forms.ComboBox
    Friend WithEvents lblPointAndFigurePeriods As System.Windows.Forms.Label
    Friend WithEvents txtPointAndFigureATRPeriods As System.Windows.Forms.TextBox
    Friend WithEvents txtParamPointAndFigure As System.Windows.Forms.TextBox
    Friend WithEvents optPointAndFigure As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtReversalBoxes As System.Windows.Forms.TextBox
    Friend WithEvents cmbVolumeBasedParamType As System.Windows.Forms.ComboBox
    Friend WithEvents lblVolumeBasedPeriods As System.Windows.Forms.Label
    Friend WithEvents txtVolumeBasedPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optUpdateOnFullBars As System.Windows.Forms.RadioButton
    Friend WithEvents optUpdateOnTicks As System.Windows.Forms.RadioButton
    Friend WithEvents lblUpdateOn As System.Windows.Forms.Label
    Friend WithEvents optHeikinAshi As System.Windows.Forms.RadioButton
End Class
