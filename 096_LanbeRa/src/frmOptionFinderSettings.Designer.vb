<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionFinderSettings
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.optSearchAll = New System.Windows.Forms.RadioButton()
        Me.lblSearchMethods = New System.Windows.Forms.Label()
        Me.optSearchAuto = New System.Windows.Forms.RadioButton()
        Me.optRiskPosition = New System.Windows.Forms.RadioButton()
        Me.lblLossBaseOn = New System.Windows.Forms.Label()
        Me.optRiskFixedLoss = New System.Windows.Forms.RadioButton()
        Me.tabSearchSettings = New System.Windows.Forms.TabControl()
        Me.tpSettings = New System.Windows.Forms.TabPage()
        Me.fraOptionCurves = New System.Windows.Forms.GroupBox()
        Me.optJustifyCenter = New System.Windows.Forms.RadioButton()
        Me.optJustifyLeft = New System.Windows.Forms.RadioButton()
        Me.optJustifyRight = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkCurveLabelsTotalGain = New System.Windows.Forms.CheckBox()
        Me.chkCurveLabelsPoints = New System.Windows.Forms.CheckBox()
        Me.chkCurveLabelsPercent = New System.Windows.Forms.CheckBox()
        Me.lblCurveLabels = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblMaxPriceAtExpiration2 = New System.Windows.Forms.Label()
        Me.txtMaxPriceAtExpiration = New System.Windows.Forms.TextBox()
        Me.lblMaxPriceAtExpiration = New System.Windows.Forms.Label()
        Me.fraSearchMethod = New System.Windows.Forms.GroupBox()
        Me.fraRisk = New System.Windows.Forms.GroupBox()
        Me.tpTargets = New System.Windows.Forms.TabPage()
        Me.fraTargets = New System.Windows.Forms.GroupBox()
        Me.pnlDoubleRange = New System.Windows.Forms.Panel()
        Me.cmdDblTime2 = New System.Windows.Forms.Button()
        Me.cmdDblTime1 = New System.Windows.Forms.Button()
        Me.cmdDblPrice4 = New System.Windows.Forms.Button()
        Me.cmdDblPrice3 = New System.Windows.Forms.Button()
        Me.cmdDblPrice2 = New System.Windows.Forms.Button()
        Me.cmdDblPrice1 = New System.Windows.Forms.Button()
        Me.txtDblPrice4 = New System.Windows.Forms.TextBox()
        Me.lblDblPrice4 = New System.Windows.Forms.Label()
        Me.txtDblPrice1 = New System.Windows.Forms.TextBox()
        Me.lblDblPrice1 = New System.Windows.Forms.Label()
        Me.lblDblPrice3 = New System.Windows.Forms.Label()
        Me.txtDblTime2 = New System.Windows.Forms.TextBox()
        Me.txtDblPrice3 = New System.Windows.Forms.TextBox()
        Me.lblDblTime2 = New System.Windows.Forms.Label()
        Me.lblDblPrice2 = New System.Windows.Forms.Label()
        Me.txtDblPrice2 = New System.Windows.Forms.TextBox()
        Me.lblDblTime1 = New System.Windows.Forms.Label()
        Me.txtDblTime1 = New System.Windows.Forms.TextBox()
        Me.pnlRange = New System.Windows.Forms.Panel()
        Me.cmdRangeLoss2 = New System.Windows.Forms.Button()
        Me.cmdRangeLoss1 = New System.Windows.Forms.Button()
        Me.cmdRangeTime2 = New System.Windows.Forms.Button()
        Me.cmdRangeTime1 = New System.Windows.Forms.Button()
        Me.cmdRangePrice2 = New System.Windows.Forms.Button()
        Me.cmdRangePrice1 = New System.Windows.Forms.Button()
        Me.txtRangePrice1 = New System.Windows.Forms.TextBox()
        Me.lblRangePrice1 = New System.Windows.Forms.Label()
        Me.txtRangeTime2 = New System.Windows.Forms.TextBox()
        Me.lblRangeTime2 = New System.Windows.Forms.Label()
        Me.lblRangePrice2 = New System.Windows.Forms.Label()
        Me.txtRangeLoss1 = New System.Windows.Forms.TextBox()
        Me.txtRangePrice2 = New System.Windows.Forms.TextBox()
        Me.lblRangeLoss1 = New System.Windows.Forms.Label()
        Me.lblRangeTime1 = New System.Windows.Forms.Label()
        Me.txtRangeTime1 = New System.Windows.Forms.TextBox()
        Me.txtRangeLoss2 = New System.Windows.Forms.TextBox()
        Me.lblRangeLoss2 = New System.Windows.Forms.Label()
        Me.pnlPoint = New System.Windows.Forms.Panel()
        Me.cmdPointLoss = New System.Windows.Forms.Button()
        Me.cmdPointTime = New System.Windows.Forms.Button()
        Me.cmdPointPrice = New System.Windows.Forms.Button()
        Me.txtPointPrice = New System.Windows.Forms.TextBox()
        Me.lblPointPrice = New System.Windows.Forms.Label()
        Me.lblPointTime = New System.Windows.Forms.Label()
        Me.txtPointTime = New System.Windows.Forms.TextBox()
        Me.lblPointLoss = New System.Windows.Forms.Label()
        Me.txtPointLoss = New System.Windows.Forms.TextBox()
        Me.pnlTargetType = New System.Windows.Forms.Panel()
        Me.optExpiration = New System.Windows.Forms.RadioButton()
        Me.optPoint = New System.Windows.Forms.RadioButton()
        Me.optDoubleRange = New System.Windows.Forms.RadioButton()
        Me.optRange = New System.Windows.Forms.RadioButton()
        Me.tabTargetType = New System.Windows.Forms.TabControl()
        Me.tpPoint = New System.Windows.Forms.TabPage()
        Me.tpRange = New System.Windows.Forms.TabPage()
        Me.tpDoubleRange = New System.Windows.Forms.TabPage()
        Me.tpFilters = New System.Windows.Forms.TabPage()
        Me.chkApplyFilters = New System.Windows.Forms.CheckBox()
        Me.fraFilters = New System.Windows.Forms.GroupBox()
        Me.txtGainTotalValueMax = New System.Windows.Forms.TextBox()
        Me.lblGainUnitMin = New System.Windows.Forms.Label()
        Me.txtGainUnitMin = New System.Windows.Forms.TextBox()
        Me.txtGainUnitMax = New System.Windows.Forms.TextBox()
        Me.lblGainUnitMax = New System.Windows.Forms.Label()
        Me.lblGainTotalValueMin = New System.Windows.Forms.Label()
        Me.lblGainTotalValueMax = New System.Windows.Forms.Label()
        Me.txtGainTotalValueMin = New System.Windows.Forms.TextBox()
        Me.lblGainUnit = New System.Windows.Forms.Label()
        Me.lblGainTotalValue = New System.Windows.Forms.Label()
        Me.txtIVMax = New System.Windows.Forms.TextBox()
        Me.lblMarginMax = New System.Windows.Forms.Label()
        Me.lblVolumeMax = New System.Windows.Forms.Label()
        Me.txtMarginMax = New System.Windows.Forms.TextBox()
        Me.txtVolumeMax = New System.Windows.Forms.TextBox()
        Me.lblMarginMin = New System.Windows.Forms.Label()
        Me.lblBASpreadMin = New System.Windows.Forms.Label()
        Me.txtMarginMin = New System.Windows.Forms.TextBox()
        Me.txtVolumeMin = New System.Windows.Forms.TextBox()
        Me.lblPriceMin = New System.Windows.Forms.Label()
        Me.txtBASpreadMin = New System.Windows.Forms.TextBox()
        Me.lblMargin = New System.Windows.Forms.Label()
        Me.lblVolumeMin = New System.Windows.Forms.Label()
        Me.lblPrice = New System.Windows.Forms.Label()
        Me.txtBASpreadMax = New System.Windows.Forms.TextBox()
        Me.txtPriceMin = New System.Windows.Forms.TextBox()
        Me.lblPriceMax = New System.Windows.Forms.Label()
        Me.lblBASpreadMax = New System.Windows.Forms.Label()
        Me.lblIVMin = New System.Windows.Forms.Label()
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.txtPriceMax = New System.Windows.Forms.TextBox()
        Me.lblIVMax = New System.Windows.Forms.Label()
        Me.txtIVMin = New System.Windows.Forms.TextBox()
        Me.lblBASpread = New System.Windows.Forms.Label()
        Me.lblIV = New System.Windows.Forms.Label()
        Me.lblBASpreadPercentMin = New System.Windows.Forms.Label()
        Me.txtBASpreadPercentMin = New System.Windows.Forms.TextBox()
        Me.txtBASpreadPercentMax = New System.Windows.Forms.TextBox()
        Me.lblBASpreadPercentMax = New System.Windows.Forms.Label()
        Me.lblBASpreadPercent = New System.Windows.Forms.Label()
        Me.tabSearchSettings.SuspendLayout()
        Me.tpSettings.SuspendLayout()
        Me.fraOptionCurves.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.fraSearchMethod.SuspendLayout()
        Me.fraRisk.SuspendLayout()
        Me.tpTargets.SuspendLayout()
        Me.fraTargets.SuspendLayout()
        Me.pnlDoubleRange.SuspendLayout()
        Me.pnlRange.SuspendLayout()
        Me.pnlPoint.SuspendLayout()
        Me.pnlTargetType.SuspendLayout()
        Me.tabTargetType.SuspendLayout()
        Me.tpFilters.SuspendLayout()
        Me.fraFilters.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(276, 268)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(346, 268)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 14
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'optSearchAll
        '
        Me.optSearchAll.Location = New System.Drawing.Point(170, 38)
        Me.optSearchAll.Name = "optSearchAll"
        Me.optSearchAll.Size = New System.Drawing.Size(208, 20)
        Me.optSearchAll.TabIndex = 7
        Me.optSearchAll.TabStop = True
        Me.optSearchAll.Text = "Always search all methods"
        Me.optSearchAll.UseVisualStyleBackColor = True
        '
        'lblSearchMethods
        '
        Me.lblSearchMethods.Location = New System.Drawing.Point(3, 16)
        Me.lblSearchMethods.Name = "lblSearchMethods"
        Me.lblSearchMethods.Size = New System.Drawing.Size(156, 20)
        Me.lblSearchMethods.TabIndex = 64
        Me.lblSearchMethods.Text = "When searching the methods:"
        Me.lblSearchMethods.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optSearchAuto
        '
        Me.optSearchAuto.Location = New System.Drawing.Point(170, 18)
        Me.optSearchAuto.Name = "optSearchAuto"
        Me.optSearchAuto.Size = New System.Drawing.Size(208, 20)
        Me.optSearchAuto.TabIndex = 6
        Me.optSearchAuto.TabStop = True
        Me.optSearchAuto.Text = "Auto select Bullish, Bearish, Neutral"
        Me.optSearchAuto.UseVisualStyleBackColor = True
        '
        'optRiskPosition
        '
        Me.optRiskPosition.Location = New System.Drawing.Point(170, 35)
        Me.optRiskPosition.Name = "optRiskPosition"
        Me.optRiskPosition.Size = New System.Drawing.Size(171, 20)
        Me.optRiskPosition.TabIndex = 12
        Me.optRiskPosition.TabStop = True
        Me.optRiskPosition.Text = "Position Fixed Loss Stop"
        Me.optRiskPosition.UseVisualStyleBackColor = True
        '
        'lblLossBaseOn
        '
        Me.lblLossBaseOn.Location = New System.Drawing.Point(7, 14)
        Me.lblLossBaseOn.Name = "lblLossBaseOn"
        Me.lblLossBaseOn.Size = New System.Drawing.Size(152, 20)
        Me.lblLossBaseOn.TabIndex = 70
        Me.lblLossBaseOn.Text = "Base Risk Calculation on:"
        Me.lblLossBaseOn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optRiskFixedLoss
        '
        Me.optRiskFixedLoss.Location = New System.Drawing.Point(170, 15)
        Me.optRiskFixedLoss.Name = "optRiskFixedLoss"
        Me.optRiskFixedLoss.Size = New System.Drawing.Size(177, 20)
        Me.optRiskFixedLoss.TabIndex = 11
        Me.optRiskFixedLoss.TabStop = True
        Me.optRiskFixedLoss.Text = "Fixed Loss Stop (underlying)"
        Me.optRiskFixedLoss.UseVisualStyleBackColor = True
        '
        'tabSearchSettings
        '
        Me.tabSearchSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSearchSettings.Controls.Add(Me.tpSettings)
        Me.tabSearchSettings.Controls.Add(Me.tpTargets)
        Me.tabSearchSettings.Controls.Add(Me.tpFilters)
        Me.tabSearchSettings.Location = New System.Drawing.Point(4, 4)
        Me.tabSearchSettings.Name = "tabSearchSettings"
        Me.tabSearchSettings.SelectedIndex = 0
        Me.tabSearchSettings.Size = New System.Drawing.Size(406, 262)
        Me.tabSearchSettings.TabIndex = 65
        '
        'tpSettings
        '
        Me.tpSettings.Controls.Add(Me.fraOptionCurves)
        Me.tpSettings.Controls.Add(Me.GroupBox1)
        Me.tpSettings.Controls.Add(Me.fraSearchMethod)
        Me.tpSettings.Controls.Add(Me.fraRisk)
        Me.tpSettings.Location = New System.Drawing.Point(4, 22)
        Me.tpSettings.Name = "tpSettings"
        Me.tpSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSettings.Size = New System.Drawing.Size(398, 236)
        Me.tpSettings.TabIndex = 1
        Me.tpSettings.Text = "Settings"
        Me.tpSettings.UseVisualStyleBackColor = True
        '
        'fraOptionCurves
        '
        Me.fraOptionCurves.Controls.Add(Me.optJustifyCenter)
        Me.fraOptionCurves.Controls.Add(Me.optJustifyLeft)
        Me.fraOptionCurves.Controls.Add(Me.optJustifyRight)
        Me.fraOptionCurves.Controls.Add(Me.Label1)
        Me.fraOptionCurves.Controls.Add(Me.chkCurveLabelsTotalGain)
        Me.fraOptionCurves.Controls.Add(Me.chkCurveLabelsPoints)
        Me.fraOptionCurves.Controls.Add(Me.chkCurveLabelsPercent)
        Me.fraOptionCurves.Controls.Add(Me.lblCurveLabels)
        Me.fraOptionCurves.Location = New System.Drawing.Point(2, 170)
        Me.fraOptionCurves.Name = "fraOptionCurves"
        Me.fraOptionCurves.Size = New System.Drawing.Size(395, 60)
        Me.fraOptionCurves.TabIndex = 85
        Me.fraOptionCurves.TabStop = False
        Me.fraOptionCurves.Text = "Option Curves"
        '
        'optJustifyCenter
        '
        Me.optJustifyCenter.AutoSize = True
        Me.optJustifyCenter.Location = New System.Drawing.Point(252, 37)
        Me.optJustifyCenter.Name = "optJustifyCenter"
        Me.optJustifyCenter.Size = New System.Drawing.Size(56, 17)
        Me.optJustifyCenter.TabIndex = 76
        Me.optJustifyCenter.Text = "Center"
        Me.optJustifyCenter.UseVisualStyleBackColor = True
        '
        'optJustifyLeft
        '
        Me.optJustifyLeft.AutoSize = True
        Me.optJustifyLeft.Checked = True
        Me.optJustifyLeft.Location = New System.Drawing.Point(170, 36)
        Me.optJustifyLeft.Name = "optJustifyLeft"
        Me.optJustifyLeft.Size = New System.Drawing.Size(43, 17)
        Me.optJustifyLeft.TabIndex = 66
        Me.optJustifyLeft.TabStop = True
        Me.optJustifyLeft.Text = "Left"
        Me.optJustifyLeft.UseVisualStyleBackColor = True
        '
        'optJustifyRight
        '
        Me.optJustifyRight.AutoSize = True
        Me.optJustifyRight.Location = New System.Drawing.Point(311, 36)
        Me.optJustifyRight.Name = "optJustifyRight"
        Me.optJustifyRight.Size = New System.Drawing.Size(50, 17)
        Me.optJustifyRight.TabIndex = 67
        Me.optJustifyRight.Text = "Right"
        Me.optJustifyRight.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = "Justify:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCurveLabelsTotalGain
        '
        Me.chkCurveLabelsTotalGain.AutoSize = True
        Me.chkCurveLabelsTotalGain.Location = New System.Drawing.Point(311, 17)
        Me.chkCurveLabelsTotalGain.Name = "chkCurveLabelsTotalGain"
        Me.chkCurveLabelsTotalGain.Size = New System.Drawing.Size(75, 17)
        Me.chkCurveLabelsTotalGain.TabIndex = 74
        Me.chkCurveLabelsTotalGain.Text = "Total Gain"
        Me.chkCurveLabelsTotalGain.UseVisualStyleBackColor = True
        '
        'chkCurveLabelsPoints
        '
        Me.chkCurveLabelsPoints.AutoSize = True
        Me.chkCurveLabelsPoints.Location = New System.Drawing.Point(252, 17)
        Me.chkCurveLabelsPoints.Name = "chkCurveLabelsPoints"
        Me.chkCurveLabelsPoints.Size = New System.Drawing.Size(55, 17)
        Me.chkCurveLabelsPoints.TabIndex = 73
        Me.chkCurveLabelsPoints.Text = "Points"
        Me.chkCurveLabelsPoints.UseVisualStyleBackColor = True
        '
        'chkCurveLabelsPercent
        '
        Me.chkCurveLabelsPercent.AutoSize = True
        Me.chkCurveLabelsPercent.Location = New System.Drawing.Point(170, 17)
        Me.chkCurveLabelsPercent.Name = "chkCurveLabelsPercent"
        Me.chkCurveLabelsPercent.Size = New System.Drawing.Size(80, 17)
        Me.chkCurveLabelsPercent.TabIndex = 72
        Me.chkCurveLabelsPercent.Text = "Percent (%)"
        Me.chkCurveLabelsPercent.UseVisualStyleBackColor = True
        '
        'lblCurveLabels
        '
        Me.lblCurveLabels.Location = New System.Drawing.Point(7, 14)
        Me.lblCurveLabels.Name = "lblCurveLabels"
        Me.lblCurveLabels.Size = New System.Drawing.Size(122, 20)
        Me.lblCurveLabels.TabIndex = 71
        Me.lblCurveLabels.Text = "Curve labels to show:"
        Me.lblCurveLabels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblMaxPriceAtExpiration2)
        Me.GroupBox1.Controls.Add(Me.txtMaxPriceAtExpiration)
        Me.GroupBox1.Controls.Add(Me.lblMaxPriceAtExpiration)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 62)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(395, 42)
        Me.GroupBox1.TabIndex = 84
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Expiration Calculations"
        '
        'lblMaxPriceAtExpiration2
        '
        Me.lblMaxPriceAtExpiration2.Location = New System.Drawing.Point(228, 14)
        Me.lblMaxPriceAtExpiration2.Name = "lblMaxPriceAtExpiration2"
        Me.lblMaxPriceAtExpiration2.Size = New System.Drawing.Size(147, 20)
        Me.lblMaxPriceAtExpiration2.TabIndex = 72
        Me.lblMaxPriceAtExpiration2.Text = "times current price."
        Me.lblMaxPriceAtExpiration2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxPriceAtExpiration
        '
        Me.txtMaxPriceAtExpiration.Location = New System.Drawing.Point(170, 15)
        Me.txtMaxPriceAtExpiration.Name = "txtMaxPriceAtExpiration"
        Me.txtMaxPriceAtExpiration.Size = New System.Drawing.Size(54, 20)
        Me.txtMaxPriceAtExpiration.TabIndex = 1
        '
        'lblMaxPriceAtExpiration
        '
        Me.lblMaxPriceAtExpiration.Location = New System.Drawing.Point(7, 14)
        Me.lblMaxPriceAtExpiration.Name = "lblMaxPriceAtExpiration"
        Me.lblMaxPriceAtExpiration.Size = New System.Drawing.Size(149, 20)
        Me.lblMaxPriceAtExpiration.TabIndex = 71
        Me.lblMaxPriceAtExpiration.Text = "Evaluate upper boundary at:"
        Me.lblMaxPriceAtExpiration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraSearchMethod
        '
        Me.fraSearchMethod.Controls.Add(Me.lblSearchMethods)
        Me.fraSearchMethod.Controls.Add(Me.optSearchAuto)
        Me.fraSearchMethod.Controls.Add(Me.optSearchAll)
        Me.fraSearchMethod.Location = New System.Drawing.Point(2, 106)
        Me.fraSearchMethod.Name = "fraSearchMethod"
        Me.fraSearchMethod.Size = New System.Drawing.Size(395, 62)
        Me.fraSearchMethod.TabIndex = 67
        Me.fraSearchMethod.TabStop = False
        Me.fraSearchMethod.Text = "Search Method"
        '
        'fraRisk
        '
        Me.fraRisk.Controls.Add(Me.optRiskPosition)
        Me.fraRisk.Controls.Add(Me.optRiskFixedLoss)
        Me.fraRisk.Controls.Add(Me.lblLossBaseOn)
        Me.fraRisk.Location = New System.Drawing.Point(2, 0)
        Me.fraRisk.Name = "fraRisk"
        Me.fraRisk.Size = New System.Drawing.Size(395, 60)
        Me.fraRisk.TabIndex = 83
        Me.fraRisk.TabStop = False
        Me.fraRisk.Text = "Risk"
        '
        'tpTargets
        '
        Me.tpTargets.Controls.Add(Me.fraTargets)
        Me.tpTargets.Location = New System.Drawing.Point(4, 22)
        Me.tpTargets.Name = "tpTargets"
        Me.tpTargets.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTargets.Size = New System.Drawing.Size(398, 236)
        Me.tpTargets.TabIndex = 0
        Me.tpTargets.Text = "Targets"
        Me.tpTargets.UseVisualStyleBackColor = True
        '
        'fraTargets
        '
        Me.fraTargets.Controls.Add(Me.pnlDoubleRange)
        Me.fraTargets.Controls.Add(Me.pnlRange)
        Me.fraTargets.Controls.Add(Me.pnlPoint)
        Me.fraTargets.Controls.Add(Me.pnlTargetType)
        Me.fraTargets.Controls.Add(Me.tabTargetType)
        Me.fraTargets.Location = New System.Drawing.Point(2, 0)
        Me.fraTargets.Name = "fraTargets"
        Me.fraTargets.Size = New System.Drawing.Size(395, 205)
        Me.fraTargets.TabIndex = 89
        Me.fraTargets.TabStop = False
        Me.fraTargets.Text = "Targets"
        '
        'pnlDoubleRange
        '
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblTime2)
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblTime1)
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblPrice4)
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblPrice3)
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblPrice2)
        Me.pnlDoubleRange.Controls.Add(Me.cmdDblPrice1)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblPrice4)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblPrice4)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblPrice1)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblPrice1)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblPrice3)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblTime2)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblPrice3)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblTime2)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblPrice2)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblPrice2)
        Me.pnlDoubleRange.Controls.Add(Me.lblDblTime1)
        Me.pnlDoubleRange.Controls.Add(Me.txtDblTime1)
        Me.pnlDoubleRange.Location = New System.Drawing.Point(3, 40)
        Me.pnlDoubleRange.Name = "pnlDoubleRange"
        Me.pnlDoubleRange.Size = New System.Drawing.Size(222, 161)
        Me.pnlDoubleRange.TabIndex = 84
        '
        'cmdDblTime2
        '
        Me.cmdDblTime2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblTime2.Location = New System.Drawing.Point(191, 134)
        Me.cmdDblTime2.Name = "cmdDblTime2"
        Me.cmdDblTime2.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblTime2.TabIndex = 92
        Me.cmdDblTime2.Text = "..."
        Me.cmdDblTime2.UseVisualStyleBackColor = True
        '
        'cmdDblTime1
        '
        Me.cmdDblTime1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblTime1.Location = New System.Drawing.Point(191, 107)
        Me.cmdDblTime1.Name = "cmdDblTime1"
        Me.cmdDblTime1.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblTime1.TabIndex = 91
        Me.cmdDblTime1.Text = "..."
        Me.cmdDblTime1.UseVisualStyleBackColor = True
        '
        'cmdDblPrice4
        '
        Me.cmdDblPrice4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblPrice4.Location = New System.Drawing.Point(191, 80)
        Me.cmdDblPrice4.Name = "cmdDblPrice4"
        Me.cmdDblPrice4.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblPrice4.TabIndex = 90
        Me.cmdDblPrice4.Text = "..."
        Me.cmdDblPrice4.UseVisualStyleBackColor = True
        '
        'cmdDblPrice3
        '
        Me.cmdDblPrice3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblPrice3.Location = New System.Drawing.Point(191, 53)
        Me.cmdDblPrice3.Name = "cmdDblPrice3"
        Me.cmdDblPrice3.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblPrice3.TabIndex = 89
        Me.cmdDblPrice3.Text = "..."
        Me.cmdDblPrice3.UseVisualStyleBackColor = True
        '
        'cmdDblPrice2
        '
        Me.cmdDblPrice2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblPrice2.Location = New System.Drawing.Point(191, 26)
        Me.cmdDblPrice2.Name = "cmdDblPrice2"
        Me.cmdDblPrice2.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblPrice2.TabIndex = 88
        Me.cmdDblPrice2.Text = "..."
        Me.cmdDblPrice2.UseVisualStyleBackColor = True
        '
        'cmdDblPrice1
        '
        Me.cmdDblPrice1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDblPrice1.Location = New System.Drawing.Point(191, 0)
        Me.cmdDblPrice1.Name = "cmdDblPrice1"
        Me.cmdDblPrice1.Size = New System.Drawing.Size(24, 24)
        Me.cmdDblPrice1.TabIndex = 87
        Me.cmdDblPrice1.Text = "..."
        Me.cmdDblPrice1.UseVisualStyleBackColor = True
        '
        'txtDblPrice4
        '
        Me.txtDblPrice4.Location = New System.Drawing.Point(62, 82)
        Me.txtDblPrice4.Name = "txtDblPrice4"
        Me.txtDblPrice4.Size = New System.Drawing.Size(106, 20)
        Me.txtDblPrice4.TabIndex = 82
        '
        'lblDblPrice4
        '
        Me.lblDblPrice4.Location = New System.Drawing.Point(6, 82)
        Me.lblDblPrice4.Name = "lblDblPrice4"
        Me.lblDblPrice4.Size = New System.Drawing.Size(50, 20)
        Me.lblDblPrice4.TabIndex = 83
        Me.lblDblPrice4.Text = "Price 4:"
        Me.lblDblPrice4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDblPrice1
        '
        Me.txtDblPrice1.Location = New System.Drawing.Point(62, 1)
        Me.txtDblPrice1.Name = "txtDblPrice1"
        Me.txtDblPrice1.Size = New System.Drawing.Size(106, 20)
        Me.txtDblPrice1.TabIndex = 68
        '
        'lblDblPrice1
        '
        Me.lblDblPrice1.Location = New System.Drawing.Point(6, 1)
        Me.lblDblPrice1.Name = "lblDblPrice1"
        Me.lblDblPrice1.Size = New System.Drawing.Size(50, 20)
        Me.lblDblPrice1.TabIndex = 69
        Me.lblDblPrice1.Text = "Price 1:"
        Me.lblDblPrice1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDblPrice3
        '
        Me.lblDblPrice3.Location = New System.Drawing.Point(6, 55)
        Me.lblDblPrice3.Name = "lblDblPrice3"
        Me.lblDblPrice3.Size = New System.Drawing.Size(50, 20)
        Me.lblDblPrice3.TabIndex = 81
        Me.lblDblPrice3.Text = "Price 3:"
        Me.lblDblPrice3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDblTime2
        '
        Me.txtDblTime2.Location = New System.Drawing.Point(62, 136)
        Me.txtDblTime2.Name = "txtDblTime2"
        Me.txtDblTime2.Size = New System.Drawing.Size(106, 20)
        Me.txtDblTime2.TabIndex = 70
        '
        'txtDblPrice3
        '
        Me.txtDblPrice3.Location = New System.Drawing.Point(62, 55)
        Me.txtDblPrice3.Name = "txtDblPrice3"
        Me.txtDblPrice3.Size = New System.Drawing.Size(106, 20)
        Me.txtDblPrice3.TabIndex = 80
        '
        'lblDblTime2
        '
        Me.lblDblTime2.Location = New System.Drawing.Point(6, 136)
        Me.lblDblTime2.Name = "lblDblTime2"
        Me.lblDblTime2.Size = New System.Drawing.Size(50, 20)
        Me.lblDblTime2.TabIndex = 71
        Me.lblDblTime2.Text = "Time 2:"
        Me.lblDblTime2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDblPrice2
        '
        Me.lblDblPrice2.Location = New System.Drawing.Point(6, 28)
        Me.lblDblPrice2.Name = "lblDblPrice2"
        Me.lblDblPrice2.Size = New System.Drawing.Size(50, 20)
        Me.lblDblPrice2.TabIndex = 79
        Me.lblDblPrice2.Text = "Price 2:"
        Me.lblDblPrice2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDblPrice2
        '
        Me.txtDblPrice2.Location = New System.Drawing.Point(62, 28)
        Me.txtDblPrice2.Name = "txtDblPrice2"
        Me.txtDblPrice2.Size = New System.Drawing.Size(106, 20)
        Me.txtDblPrice2.TabIndex = 78
        '
        'lblDblTime1
        '
        Me.lblDblTime1.Location = New System.Drawing.Point(6, 109)
        Me.lblDblTime1.Name = "lblDblTime1"
        Me.lblDblTime1.Size = New System.Drawing.Size(50, 20)
        Me.lblDblTime1.TabIndex = 77
        Me.lblDblTime1.Text = "Time 1:"
        Me.lblDblTime1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDblTime1
        '
        Me.txtDblTime1.Location = New System.Drawing.Point(62, 109)
        Me.txtDblTime1.Name = "txtDblTime1"
        Me.txtDblTime1.Size = New System.Drawing.Size(106, 20)
        Me.txtDblTime1.TabIndex = 76
        '
        'pnlRange
        '
        Me.pnlRange.Controls.Add(Me.cmdRangeLoss2)
        Me.pnlRange.Controls.Add(Me.cmdRangeLoss1)
        Me.pnlRange.Controls.Add(Me.cmdRangeTime2)
        Me.pnlRange.Controls.Add(Me.cmdRangeTime1)
        Me.pnlRange.Controls.Add(Me.cmdRangePrice2)
        Me.pnlRange.Controls.Add(Me.cmdRangePrice1)
        Me.pnlRange.Controls.Add(Me.txtRangePrice1)
        Me.pnlRange.Controls.Add(Me.lblRangePrice1)
        Me.pnlRange.Controls.Add(Me.txtRangeTime2)
        Me.pnlRange.Controls.Add(Me.lblRangeTime2)
        Me.pnlRange.Controls.Add(Me.lblRangePrice2)
        Me.pnlRange.Controls.Add(Me.txtRangeLoss1)
        Me.pnlRange.Controls.Add(Me.txtRangePrice2)
        Me.pnlRange.Controls.Add(Me.lblRangeLoss1)
        Me.pnlRange.Controls.Add(Me.lblRangeTime1)
        Me.pnlRange.Controls.Add(Me.txtRangeTime1)
        Me.pnlRange.Controls.Add(Me.txtRangeLoss2)
        Me.pnlRange.Controls.Add(Me.lblRangeLoss2)
        Me.pnlRange.Location = New System.Drawing.Point(3, 40)
        Me.pnlRange.Name = "pnlRange"
        Me.pnlRange.Size = New System.Drawing.Size(222, 160)
        Me.pnlRange.TabIndex = 85
        '
        'cmdRangeLoss2
        '
        Me.cmdRangeLoss2.Location = New System.Drawing.Point(191, 134)
        Me.cmdRangeLoss2.Name = "cmdRangeLoss2"
        Me.cmdRangeLoss2.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangeLoss2.TabIndex = 93
        Me.cmdRangeLoss2.Text = "..."
        Me.cmdRangeLoss2.UseVisualStyleBackColor = True
        '
        'cmdRangeLoss1
        '
        Me.cmdRangeLoss1.Location = New System.Drawing.Point(191, 109)
        Me.cmdRangeLoss1.Name = "cmdRangeLoss1"
        Me.cmdRangeLoss1.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangeLoss1.TabIndex = 96
        Me.cmdRangeLoss1.Text = "..."
        Me.cmdRangeLoss1.UseVisualStyleBackColor = True
        '
        'cmdRangeTime2
        '
        Me.cmdRangeTime2.Location = New System.Drawing.Point(191, 80)
        Me.cmdRangeTime2.Name = "cmdRangeTime2"
        Me.cmdRangeTime2.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangeTime2.TabIndex = 95
        Me.cmdRangeTime2.Text = "..."
        Me.cmdRangeTime2.UseVisualStyleBackColor = True
        '
        'cmdRangeTime1
        '
        Me.cmdRangeTime1.Location = New System.Drawing.Point(191, 53)
        Me.cmdRangeTime1.Name = "cmdRangeTime1"
        Me.cmdRangeTime1.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangeTime1.TabIndex = 94
        Me.cmdRangeTime1.Text = "..."
        Me.cmdRangeTime1.UseVisualStyleBackColor = True
        '
        'cmdRangePrice2
        '
        Me.cmdRangePrice2.Location = New System.Drawing.Point(191, 25)
        Me.cmdRangePrice2.Name = "cmdRangePrice2"
        Me.cmdRangePrice2.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangePrice2.TabIndex = 93
        Me.cmdRangePrice2.Text = "..."
        Me.cmdRangePrice2.UseVisualStyleBackColor = True
        '
        'cmdRangePrice1
        '
        Me.cmdRangePrice1.Location = New System.Drawing.Point(191, 0)
        Me.cmdRangePrice1.Name = "cmdRangePrice1"
        Me.cmdRangePrice1.Size = New System.Drawing.Size(24, 24)
        Me.cmdRangePrice1.TabIndex = 92
        Me.cmdRangePrice1.Text = "..."
        Me.cmdRangePrice1.UseVisualStyleBackColor = True
        '
        'txtRangePrice1
        '
        Me.txtRangePrice1.Location = New System.Drawing.Point(62, 1)
        Me.txtRangePrice1.Name = "txtRangePrice1"
        Me.txtRangePrice1.Size = New System.Drawing.Size(106, 20)
        Me.txtRangePrice1.TabIndex = 68
        '
        'lblRangePrice1
        '
        Me.lblRangePrice1.Location = New System.Drawing.Point(6, 1)
        Me.lblRangePrice1.Name = "lblRangePrice1"
        Me.lblRangePrice1.Size = New System.Drawing.Size(50, 20)
        Me.lblRangePrice1.TabIndex = 69
        Me.lblRangePrice1.Text = "Price 1:"
        Me.lblRangePrice1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRangeTime2
        '
        Me.txtRangeTime2.Location = New System.Drawing.Point(62, 82)
        Me.txtRangeTime2.Name = "txtRangeTime2"
        Me.txtRangeTime2.Size = New System.Drawing.Size(106, 20)
        Me.txtRangeTime2.TabIndex = 70
        '
        'lblRangeTime2
        '
        Me.lblRangeTime2.Location = New System.Drawing.Point(6, 83)
        Me.lblRangeTime2.Name = "lblRangeTime2"
        Me.lblRangeTime2.Size = New System.Drawing.Size(50, 20)
        Me.lblRangeTime2.TabIndex = 71
        Me.lblRangeTime2.Text = "Time 2:"
        Me.lblRangeTime2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRangePrice2
        '
        Me.lblRangePrice2.Location = New System.Drawing.Point(6, 28)
        Me.lblRangePrice2.Name = "lblRangePrice2"
        Me.lblRangePrice2.Size = New System.Drawing.Size(50, 20)
        Me.lblRangePrice2.TabIndex = 79
        Me.lblRangePrice2.Text = "Price 2:"
        Me.lblRangePrice2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRangeLoss1
        '
        Me.txtRangeLoss1.Location = New System.Drawing.Point(62, 109)
        Me.txtRangeLoss1.Name = "txtRangeLoss1"
        Me.txtRangeLoss1.Size = New System.Drawing.Size(106, 20)
        Me.txtRangeLoss1.TabIndex = 72
        '
        'txtRangePrice2
        '
        Me.txtRangePrice2.Location = New System.Drawing.Point(62, 28)
        Me.txtRangePrice2.Name = "txtRangePrice2"
        Me.txtRangePrice2.Size = New System.Drawing.Size(106, 20)
        Me.txtRangePrice2.TabIndex = 78
        '
        'lblRangeLoss1
        '
        Me.lblRangeLoss1.Location = New System.Drawing.Point(6, 110)
        Me.lblRangeLoss1.Name = "lblRangeLoss1"
        Me.lblRangeLoss1.Size = New System.Drawing.Size(50, 20)
        Me.lblRangeLoss1.TabIndex = 73
        Me.lblRangeLoss1.Text = "Loss 1:"
        Me.lblRangeLoss1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRangeTime1
        '
        Me.lblRangeTime1.Location = New System.Drawing.Point(6, 56)
        Me.lblRangeTime1.Name = "lblRangeTime1"
        Me.lblRangeTime1.Size = New System.Drawing.Size(50, 20)
        Me.lblRangeTime1.TabIndex = 77
        Me.lblRangeTime1.Text = "Time 1:"
        Me.lblRangeTime1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRangeTime1
        '
        Me.txtRangeTime1.Location = New System.Drawing.Point(62, 55)
        Me.txtRangeTime1.Name = "txtRangeTime1"
        Me.txtRangeTime1.Size = New System.Drawing.Size(106, 20)
        Me.txtRangeTime1.TabIndex = 76
        '
        'txtRangeLoss2
        '
        Me.txtRangeLoss2.Location = New System.Drawing.Point(62, 135)
        Me.txtRangeLoss2.Name = "txtRangeLoss2"
        Me.txtRangeLoss2.Size = New System.Drawing.Size(106, 20)
        Me.txtRangeLoss2.TabIndex = 72
        '
        'lblRangeLoss2
        '
        Me.lblRangeLoss2.Location = New System.Drawing.Point(6, 135)
        Me.lblRangeLoss2.Name = "lblRangeLoss2"
        Me.lblRangeLoss2.Size = New System.Drawing.Size(50, 20)
        Me.lblRangeLoss2.TabIndex = 73
        Me.lblRangeLoss2.Text = "Loss 2:"
        Me.lblRangeLoss2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlPoint
        '
        Me.pnlPoint.Controls.Add(Me.cmdPointLoss)
        Me.pnlPoint.Controls.Add(Me.cmdPointTime)
        Me.pnlPoint.Controls.Add(Me.cmdPointPrice)
        Me.pnlPoint.Controls.Add(Me.txtPointPrice)
        Me.pnlPoint.Controls.Add(Me.lblPointPrice)
        Me.pnlPoint.Controls.Add(Me.lblPointTime)
        Me.pnlPoint.Controls.Add(Me.txtPointTime)
        Me.pnlPoint.Controls.Add(Me.lblPointLoss)
        Me.pnlPoint.Controls.Add(Me.txtPointLoss)
        Me.pnlPoint.Location = New System.Drawing.Point(3, 40)
        Me.pnlPoint.Name = "pnlPoint"
        Me.pnlPoint.Size = New System.Drawing.Size(222, 84)
        Me.pnlPoint.TabIndex = 86
        '
        'cmdPointLoss
        '
        Me.cmdPointLoss.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPointLoss.Location = New System.Drawing.Point(191, 53)
        Me.cmdPointLoss.Name = "cmdPointLoss"
        Me.cmdPointLoss.Size = New System.Drawing.Size(24, 24)
        Me.cmdPointLoss.TabIndex = 97
        Me.cmdPointLoss.Text = "..."
        Me.cmdPointLoss.UseVisualStyleBackColor = True
        '
        'cmdPointTime
        '
        Me.cmdPointTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPointTime.Location = New System.Drawing.Point(191, 26)
        Me.cmdPointTime.Name = "cmdPointTime"
        Me.cmdPointTime.Size = New System.Drawing.Size(24, 24)
        Me.cmdPointTime.TabIndex = 96
        Me.cmdPointTime.Text = "..."
        Me.cmdPointTime.UseVisualStyleBackColor = True
        '
        'cmdPointPrice
        '
        Me.cmdPointPrice.AccessibleDescription = "Point Target Price"
        Me.cmdPointPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPointPrice.Location = New System.Drawing.Point(191, 0)
        Me.cmdPointPrice.Name = "cmdPointPrice"
        Me.cmdPointPrice.Size = New System.Drawing.Size(24, 24)
        Me.cmdPointPrice.TabIndex = 95
        Me.cmdPointPrice.Text = "..."
        Me.cmdPointPrice.UseVisualStyleBackColor = True
        '
        'txtPointPrice
        '
        Me.txtPointPrice.Location = New System.Drawing.Point(62, 1)
        Me.txtPointPrice.Name = "txtPointPrice"
        Me.txtPointPrice.Size = New System.Drawing.Size(106, 20)
        Me.txtPointPrice.TabIndex = 68
        '
        'lblPointPrice
        '
        Me.lblPointPrice.Location = New System.Drawing.Point(6, 1)
        Me.lblPointPrice.Name = "lblPointPrice"
        Me.lblPointPrice.Size = New System.Drawing.Size(50, 20)
        Me.lblPointPrice.TabIndex = 69
        Me.lblPointPrice.Text = "Price:"
        Me.lblPointPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPointTime
        '
        Me.lblPointTime.Location = New System.Drawing.Point(6, 28)
        Me.lblPointTime.Name = "lblPointTime"
        Me.lblPointTime.Size = New System.Drawing.Size(50, 20)
        Me.lblPointTime.TabIndex = 79
        Me.lblPointTime.Text = "Time:"
        Me.lblPointTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPointTime
        '
        Me.txtPointTime.Location = New System.Drawing.Point(62, 28)
        Me.txtPointTime.Name = "txtPointTime"
        Me.txtPointTime.Size = New System.Drawing.Size(106, 20)
        Me.txtPointTime.TabIndex = 78
        '
        'lblPointLoss
        '
        Me.lblPointLoss.Location = New System.Drawing.Point(6, 56)
        Me.lblPointLoss.Name = "lblPointLoss"
        Me.lblPointLoss.Size = New System.Drawing.Size(50, 20)
        Me.lblPointLoss.TabIndex = 77
        Me.lblPointLoss.Text = "Loss:"
        Me.lblPointLoss.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPointLoss
        '
        Me.txtPointLoss.Location = New System.Drawing.Point(62, 55)
        Me.txtPointLoss.Name = "txtPointLoss"
        Me.txtPointLoss.Size = New System.Drawing.Size(106, 20)
        Me.txtPointLoss.TabIndex = 76
        '
        'pnlTargetType
        '
        Me.pnlTargetType.Controls.Add(Me.optExpiration)
        Me.pnlTargetType.Controls.Add(Me.optPoint)
        Me.pnlTargetType.Controls.Add(Me.optDoubleRange)
        Me.pnlTargetType.Controls.Add(Me.optRange)
        Me.pnlTargetType.Location = New System.Drawing.Point(269, 14)
        Me.pnlTargetType.Name = "pnlTargetType"
        Me.pnlTargetType.Size = New System.Drawing.Size(108, 92)
        Me.pnlTargetType.TabIndex = 90
        '
        'optExpiration
        '
        Me.optExpiration.AutoSize = True
        Me.optExpiration.Location = New System.Drawing.Point(4, 64)
        Me.optExpiration.Name = "optExpiration"
        Me.optExpiration.Size = New System.Drawing.Size(71, 17)
        Me.optExpiration.TabIndex = 68
        Me.optExpiration.Text = "Expiration"
        Me.optExpiration.UseVisualStyleBackColor = True
        '
        'optPoint
        '
        Me.optPoint.AutoSize = True
        Me.optPoint.Checked = True
        Me.optPoint.Location = New System.Drawing.Point(4, 4)
        Me.optPoint.Name = "optPoint"
        Me.optPoint.Size = New System.Drawing.Size(49, 17)
        Me.optPoint.TabIndex = 65
        Me.optPoint.TabStop = True
        Me.optPoint.Text = "Point"
        Me.optPoint.UseVisualStyleBackColor = True
        '
        'optDoubleRange
        '
        Me.optDoubleRange.AutoSize = True
        Me.optDoubleRange.Location = New System.Drawing.Point(4, 44)
        Me.optDoubleRange.Name = "optDoubleRange"
        Me.optDoubleRange.Size = New System.Drawing.Size(94, 17)
        Me.optDoubleRange.TabIndex = 67
        Me.optDoubleRange.Text = "Double Range"
        Me.optDoubleRange.UseVisualStyleBackColor = True
        '
        'optRange
        '
        Me.optRange.AutoSize = True
        Me.optRange.Location = New System.Drawing.Point(4, 24)
        Me.optRange.Name = "optRange"
        Me.optRange.Size = New System.Drawing.Size(57, 17)
        Me.optRange.TabIndex = 66
        Me.optRange.Text = "Range"
        Me.optRange.UseVisualStyleBackColor = True
        '
        'tabTargetType
        '
        Me.tabTargetType.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabTargetType.Controls.Add(Me.tpPoint)
        Me.tabTargetType.Controls.Add(Me.tpRange)
        Me.tabTargetType.Controls.Add(Me.tpDoubleRange)
        Me.tabTargetType.Location = New System.Drawing.Point(6, 14)
        Me.tabTargetType.Multiline = True
        Me.tabTargetType.Name = "tabTargetType"
        Me.tabTargetType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tabTargetType.SelectedIndex = 0
        Me.tabTargetType.Size = New System.Drawing.Size(194, 20)
        Me.tabTargetType.TabIndex = 89
        '
        'tpPoint
        '
        Me.tpPoint.Location = New System.Drawing.Point(4, 25)
        Me.tpPoint.Name = "tpPoint"
        Me.tpPoint.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPoint.Size = New System.Drawing.Size(186, 0)
        Me.tpPoint.TabIndex = 0
        Me.tpPoint.Text = "Point"
        Me.tpPoint.UseVisualStyleBackColor = True
        '
        'tpRange
        '
        Me.tpRange.Location = New System.Drawing.Point(4, 25)
        Me.tpRange.Name = "tpRange"
        Me.tpRange.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRange.Size = New System.Drawing.Size(186, 0)
        Me.tpRange.TabIndex = 1
        Me.tpRange.Text = "Range"
        Me.tpRange.UseVisualStyleBackColor = True
        '
        'tpDoubleRange
        '
        Me.tpDoubleRange.Location = New System.Drawing.Point(4, 25)
        Me.tpDoubleRange.Name = "tpDoubleRange"
        Me.tpDoubleRange.Size = New System.Drawing.Size(186, 0)
        Me.tpDoubleRange.TabIndex = 2
        Me.tpDoubleRange.Text = "Double Range"
        Me.tpDoubleRange.UseVisualStyleBackColor = True
        '
        'tpFilters
        '
        Me.tpFilters.Controls.Add(Me.chkApplyFilters)
        Me.tpFilters.Controls.Add(Me.fraFilters)
        Me.tpFilters.Location = New System.Drawing.Point(4, 22)
        Me.tpFilters.Name = "tpFilters"
        Me.tpFilters.Size = New System.Drawing.Size(398, 236)
        Me.tpFilters.TabIndex = 2
        Me.tpFilters.Text = "Filters"
        Me.tpFilters.UseVisualStyleBackColor = True
        '
        'chkApplyFilters
        '
        Me.chkApplyFilters.AutoSize = True
        Me.chkApplyFilters.Location = New System.Drawing.Point(3, 216)
        Me.chkApplyFilters.Name = "chkApplyFilters"
        Me.chkApplyFilters.Size = New System.Drawing.Size(82, 17)
        Me.chkApplyFilters.TabIndex = 67
        Me.chkApplyFilters.Text = "Apply Filters"
        Me.chkApplyFilters.UseVisualStyleBackColor = True
        '
        'fraFilters
        '
        Me.fraFilters.Controls.Add(Me.lblBASpreadPercentMin)
        Me.fraFilters.Controls.Add(Me.txtBASpreadPercentMin)
        Me.fraFilters.Controls.Add(Me.txtBASpreadPercentMax)
        Me.fraFilters.Controls.Add(Me.lblBASpreadPercentMax)
        Me.fraFilters.Controls.Add(Me.lblBASpreadPercent)
        Me.fraFilters.Controls.Add(Me.txtGainTotalValueMax)
        Me.fraFilters.Controls.Add(Me.lblGainUnitMin)
        Me.fraFilters.Controls.Add(Me.txtGainUnitMin)
        Me.fraFilters.Controls.Add(Me.txtGainUnitMax)
        Me.fraFilters.Controls.Add(Me.lblGainUnitMax)
        Me.fraFilters.Controls.Add(Me.lblGainTotalValueMin)
        Me.fraFilters.Controls.Add(Me.lblGainTotalValueMax)
        Me.fraFilters.Controls.Add(Me.txtGainTotalValueMin)
        Me.fraFilters.Controls.Add(Me.lblGainUnit)
        Me.fraFilters.Controls.Add(Me.lblGainTotalValue)
        Me.fraFilters.Controls.Add(Me.txtIVMax)
        Me.fraFilters.Controls.Add(Me.lblMarginMax)
        Me.fraFilters.Controls.Add(Me.lblVolumeMax)
        Me.fraFilters.Controls.Add(Me.txtMarginMax)
        Me.fraFilters.Controls.Add(Me.txtVolumeMax)
        Me.fraFilters.Controls.Add(Me.lblMarginMin)
        Me.fraFilters.Controls.Add(Me.lblBASpreadMin)
        Me.fraFilters.Controls.Add(Me.txtMarginMin)
        Me.fraFilters.Controls.Add(Me.txtVolumeMin)
        Me.fraFilters.Controls.Add(Me.lblPriceMin)
        Me.fraFilters.Controls.Add(Me.txtBASpreadMin)
        Me.fraFilters.Controls.Add(Me.lblMargin)
        Me.fraFilters.Controls.Add(Me.lblVolumeMin)
        Me.fraFilters.Controls.Add(Me.lblPrice)
        Me.fraFilters.Controls.Add(Me.txtBASpreadMax)
        Me.fraFilters.Controls.Add(Me.txtPriceMin)
        Me.fraFilters.Controls.Add(Me.lblPriceMax)
        Me.fraFilters.Controls.Add(Me.lblBASpreadMax)
        Me.fraFilters.Controls.Add(Me.lblIVMin)
        Me.fraFilters.Controls.Add(Me.lblVolume)
        Me.fraFilters.Controls.Add(Me.txtPriceMax)
        Me.fraFilters.Controls.Add(Me.lblIVMax)
        Me.fraFilters.Controls.Add(Me.txtIVMin)
        Me.fraFilters.Controls.Add(Me.lblBASpread)
        Me.fraFilters.Controls.Add(Me.lblIV)
        Me.fraFilters.Location = New System.Drawing.Point(2, 0)
        Me.fraFilters.Name = "fraFilters"
        Me.fraFilters.Size = New System.Drawing.Size(395, 210)
        Me.fraFilters.TabIndex = 66
        Me.fraFilters.TabStop = False
        Me.fraFilters.Text = "Filters"
        '
        'txtGainTotalValueMax
        '
        Me.txtGainTotalValueMax.Location = New System.Drawing.Point(308, 185)
        Me.txtGainTotalValueMax.Name = "txtGainTotalValueMax"
        Me.txtGainTotalValueMax.Size = New System.Drawing.Size(82, 20)
        Me.txtGainTotalValueMax.TabIndex = 71
        '
        'lblGainUnitMin
        '
        Me.lblGainUnitMin.Location = New System.Drawing.Point(102, 161)
        Me.lblGainUnitMin.Name = "lblGainUnitMin"
        Me.lblGainUnitMin.Size = New System.Drawing.Size(54, 20)
        Me.lblGainUnitMin.TabIndex = 72
        Me.lblGainUnitMin.Text = "Minimum:"
        Me.lblGainUnitMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGainUnitMin
        '
        Me.txtGainUnitMin.Location = New System.Drawing.Point(162, 161)
        Me.txtGainUnitMin.Name = "txtGainUnitMin"
        Me.txtGainUnitMin.Size = New System.Drawing.Size(82, 20)
        Me.txtGainUnitMin.TabIndex = 68
        '
        'txtGainUnitMax
        '
        Me.txtGainUnitMax.Location = New System.Drawing.Point(308, 161)
        Me.txtGainUnitMax.Name = "txtGainUnitMax"
        Me.txtGainUnitMax.Size = New System.Drawing.Size(82, 20)
        Me.txtGainUnitMax.TabIndex = 69
        '
        'lblGainUnitMax
        '
        Me.lblGainUnitMax.Location = New System.Drawing.Point(248, 161)
        Me.lblGainUnitMax.Name = "lblGainUnitMax"
        Me.lblGainUnitMax.Size = New System.Drawing.Size(56, 20)
        Me.lblGainUnitMax.TabIndex = 75
        Me.lblGainUnitMax.Text = "Maximum:"
        Me.lblGainUnitMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblGainTotalValueMin
        '
        Me.lblGainTotalValueMin.Location = New System.Drawing.Point(102, 185)
        Me.lblGainTotalValueMin.Name = "lblGainTotalValueMin"
        Me.lblGainTotalValueMin.Size = New System.Drawing.Size(54, 20)
        Me.lblGainTotalValueMin.TabIndex = 73
        Me.lblGainTotalValueMin.Text = "Minimum:"
        Me.lblGainTotalValueMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblGainTotalValueMax
        '
        Me.lblGainTotalValueMax.Location = New System.Drawing.Point(248, 185)
        Me.lblGainTotalValueMax.Name = "lblGainTotalValueMax"
        Me.lblGainTotalValueMax.Size = New System.Drawing.Size(56, 20)
        Me.lblGainTotalValueMax.TabIndex = 74
        Me.lblGainTotalValueMax.Text = "Maximum:"
        Me.lblGainTotalValueMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGainTotalValueMin
        '
        Me.txtGainTotalValueMin.Location = New System.Drawing.Point(162, 185)
        Me.txtGainTotalValueMin.Name = "txtGainTotalValueMin"
        Me.txtGainTotalValueMin.Size = New System.Drawing.Size(82, 20)
        Me.txtGainTotalValueMin.TabIndex = 70
        '
        'lblGainUnit
        '
        Me.lblGainUnit.Location = New System.Drawing.Point(6, 161)
        Me.lblGainUnit.Name = "lblGainUnit"
        Me.lblGainUnit.Size = New System.Drawing.Size(92, 20)
        Me.lblGainUnit.TabIndex = 66
        Me.lblGainUnit.Text = "Gain Unit"
        Me.lblGainUnit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGainTotalValue
        '
        Me.lblGainTotalValue.Location = New System.Drawing.Point(6, 185)
        Me.lblGainTotalValue.Name = "lblGainTotalValue"
        Me.lblGainTotalValue.Size = New System.Drawing.Size(92, 20)
        Me.lblGainTotalValue.TabIndex = 67
        Me.lblGainTotalValue.Text = "Gain\Total Value"
        Me.lblGainTotalValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtIVMax
        '
        Me.txtIVMax.Location = New System.Drawing.Point(308, 138)
        Me.txtIVMax.Name = "txtIVMax"
        Me.txtIVMax.Size = New System.Drawing.Size(82, 20)
        Me.txtIVMax.TabIndex = 9
        '
        'lblMarginMax
        '
        Me.lblMarginMax.Location = New System.Drawing.Point(248, 15)
        Me.lblMarginMax.Name = "lblMarginMax"
        Me.lblMarginMax.Size = New System.Drawing.Size(56, 20)
        Me.lblMarginMax.TabIndex = 65
        Me.lblMarginMax.Text = "Maximum:"
        Me.lblMarginMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVolumeMax
        '
        Me.lblVolumeMax.Location = New System.Drawing.Point(248, 63)
        Me.lblVolumeMax.Name = "lblVolumeMax"
        Me.lblVolumeMax.Size = New System.Drawing.Size(56, 20)
        Me.lblVolumeMax.TabIndex = 15
        Me.lblVolumeMax.Text = "Maximum:"
        Me.lblVolumeMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMarginMax
        '
        Me.txtMarginMax.Location = New System.Drawing.Point(308, 15)
        Me.txtMarginMax.Name = "txtMarginMax"
        Me.txtMarginMax.Size = New System.Drawing.Size(82, 20)
        Me.txtMarginMax.TabIndex = 1
        '
        'txtVolumeMax
        '
        Me.txtVolumeMax.Location = New System.Drawing.Point(308, 63)
        Me.txtVolumeMax.Name = "txtVolumeMax"
        Me.txtVolumeMax.Size = New System.Drawing.Size(82, 20)
        Me.txtVolumeMax.TabIndex = 5
        '
        'lblMarginMin
        '
        Me.lblMarginMin.Location = New System.Drawing.Point(102, 15)
        Me.lblMarginMin.Name = "lblMarginMin"
        Me.lblMarginMin.Size = New System.Drawing.Size(54, 20)
        Me.lblMarginMin.TabIndex = 61
        Me.lblMarginMin.Text = "Minimum:"
        Me.lblMarginMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBASpreadMin
        '
        Me.lblBASpreadMin.Location = New System.Drawing.Point(102, 87)
        Me.lblBASpreadMin.Name = "lblBASpreadMin"
        Me.lblBASpreadMin.Size = New System.Drawing.Size(54, 20)
        Me.lblBASpreadMin.TabIndex = 16
        Me.lblBASpreadMin.Text = "Minimum:"
        Me.lblBASpreadMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMarginMin
        '
        Me.txtMarginMin.Location = New System.Drawing.Point(162, 15)
        Me.txtMarginMin.Name = "txtMarginMin"
        Me.txtMarginMin.Size = New System.Drawing.Size(82, 20)
        Me.txtMarginMin.TabIndex = 0
        '
        'txtVolumeMin
        '
        Me.txtVolumeMin.Location = New System.Drawing.Point(162, 63)
        Me.txtVolumeMin.Name = "txtVolumeMin"
        Me.txtVolumeMin.Size = New System.Drawing.Size(82, 20)
        Me.txtVolumeMin.TabIndex = 4
        '
        'lblPriceMin
        '
        Me.lblPriceMin.Location = New System.Drawing.Point(102, 39)
        Me.lblPriceMin.Name = "lblPriceMin"
        Me.lblPriceMin.Size = New System.Drawing.Size(54, 20)
        Me.lblPriceMin.TabIndex = 0
        Me.lblPriceMin.Text = "Minimum:"
        Me.lblPriceMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBASpreadMin
        '
        Me.txtBASpreadMin.Location = New System.Drawing.Point(162, 87)
        Me.txtBASpreadMin.Name = "txtBASpreadMin"
        Me.txtBASpreadMin.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadMin.TabIndex = 6
        '
        'lblMargin
        '
        Me.lblMargin.Location = New System.Drawing.Point(6, 15)
        Me.lblMargin.Name = "lblMargin"
        Me.lblMargin.Size = New System.Drawing.Size(92, 20)
        Me.lblMargin.TabIndex = 63
        Me.lblMargin.Text = "Margin"
        Me.lblMargin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVolumeMin
        '
        Me.lblVolumeMin.Location = New System.Drawing.Point(102, 63)
        Me.lblVolumeMin.Name = "lblVolumeMin"
        Me.lblVolumeMin.Size = New System.Drawing.Size(54, 20)
        Me.lblVolumeMin.TabIndex = 12
        Me.lblVolumeMin.Text = "Minimum:"
        Me.lblVolumeMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPrice
        '
        Me.lblPrice.Location = New System.Drawing.Point(6, 39)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(92, 20)
        Me.lblPrice.TabIndex = 1
        Me.lblPrice.Text = "Option Price"
        Me.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBASpreadMax
        '
        Me.txtBASpreadMax.Location = New System.Drawing.Point(308, 87)
        Me.txtBASpreadMax.Name = "txtBASpreadMax"
        Me.txtBASpreadMax.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadMax.TabIndex = 7
        '
        'txtPriceMin
        '
        Me.txtPriceMin.Location = New System.Drawing.Point(162, 39)
        Me.txtPriceMin.Name = "txtPriceMin"
        Me.txtPriceMin.Size = New System.Drawing.Size(82, 20)
        Me.txtPriceMin.TabIndex = 2
        '
        'lblPriceMax
        '
        Me.lblPriceMax.Location = New System.Drawing.Point(248, 39)
        Me.lblPriceMax.Name = "lblPriceMax"
        Me.lblPriceMax.Size = New System.Drawing.Size(56, 20)
        Me.lblPriceMax.TabIndex = 11
        Me.lblPriceMax.Text = "Maximum:"
        Me.lblPriceMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBASpreadMax
        '
        Me.lblBASpreadMax.Location = New System.Drawing.Point(248, 87)
        Me.lblBASpreadMax.Name = "lblBASpreadMax"
        Me.lblBASpreadMax.Size = New System.Drawing.Size(56, 20)
        Me.lblBASpreadMax.TabIndex = 29
        Me.lblBASpreadMax.Text = "Maximum:"
        Me.lblBASpreadMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblIVMin
        '
        Me.lblIVMin.Location = New System.Drawing.Point(102, 138)
        Me.lblIVMin.Name = "lblIVMin"
        Me.lblIVMin.Size = New System.Drawing.Size(54, 20)
        Me.lblIVMin.TabIndex = 20
        Me.lblIVMin.Text = "Minimum:"
        Me.lblIVMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVolume
        '
        Me.lblVolume.Location = New System.Drawing.Point(6, 63)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(92, 20)
        Me.lblVolume.TabIndex = 3
        Me.lblVolume.Text = "Daily Volume"
        Me.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPriceMax
        '
        Me.txtPriceMax.Location = New System.Drawing.Point(308, 39)
        Me.txtPriceMax.Name = "txtPriceMax"
        Me.txtPriceMax.Size = New System.Drawing.Size(82, 20)
        Me.txtPriceMax.TabIndex = 3
        '
        'lblIVMax
        '
        Me.lblIVMax.Location = New System.Drawing.Point(248, 138)
        Me.lblIVMax.Name = "lblIVMax"
        Me.lblIVMax.Size = New System.Drawing.Size(56, 20)
        Me.lblIVMax.TabIndex = 23
        Me.lblIVMax.Text = "Maximum:"
        Me.lblIVMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIVMin
        '
        Me.txtIVMin.Location = New System.Drawing.Point(162, 138)
        Me.txtIVMin.Name = "txtIVMin"
        Me.txtIVMin.Size = New System.Drawing.Size(82, 20)
        Me.txtIVMin.TabIndex = 8
        '
        'lblBASpread
        '
        Me.lblBASpread.Location = New System.Drawing.Point(6, 87)
        Me.lblBASpread.Name = "lblBASpread"
        Me.lblBASpread.Size = New System.Drawing.Size(92, 20)
        Me.lblBASpread.TabIndex = 4
        Me.lblBASpread.Text = "Bid\Ask Spread"
        Me.lblBASpread.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIV
        '
        Me.lblIV.Location = New System.Drawing.Point(6, 138)
        Me.lblIV.Name = "lblIV"
        Me.lblIV.Size = New System.Drawing.Size(92, 20)
        Me.lblIV.TabIndex = 5
        Me.lblIV.Text = "Implied Volatility"
        Me.lblIV.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBASpreadPercentMin
        '
        Me.lblBASpreadPercentMin.Location = New System.Drawing.Point(102, 112)
        Me.lblBASpreadPercentMin.Name = "lblBASpreadPercentMin"
        Me.lblBASpreadPercentMin.Size = New System.Drawing.Size(54, 20)
        Me.lblBASpreadPercentMin.TabIndex = 79
        Me.lblBASpreadPercentMin.Text = "Minimum:"
        Me.lblBASpreadPercentMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBASpreadPercentMin
        '
        Me.txtBASpreadPercentMin.Location = New System.Drawing.Point(162, 112)
        Me.txtBASpreadPercentMin.Name = "txtBASpreadPercentMin"
        Me.txtBASpreadPercentMin.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadPercentMin.TabIndex = 77
        '
        'txtBASpreadPercentMax
        '
        Me.txtBASpreadPercentMax.Location = New System.Drawing.Point(308, 112)
        Me.txtBASpreadPercentMax.Name = "txtBASpreadPercentMax"
        Me.txtBASpreadPercentMax.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadPercentMax.TabIndex = 78
        '
        'lblBASpreadPercentMax
        '
        Me.lblBASpreadPercentMax.Location = New System.Drawing.Point(248, 112)
        Me.lblBASpreadPercentMax.Name = "lblBASpreadPercentMax"
        Me.lblBASpreadPercentMax.Size = New System.Drawing.Size(56, 20)
        Me.lblBASpreadPercentMax.TabIndex = 80
        Me.lblBASpreadPercentMax.Text = "Maximum:"
        Me.lblBASpreadPercentMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBASpreadPercent
        '
        Me.lblBASpreadPercent.Location = New System.Drawing.Point(6, 112)
        Me.lblBASpreadPercent.Name = "lblBASpreadPercent"
        Me.lblBASpreadPercent.Size = New System.Drawing.Size(102, 20)
        Me.lblBASpreadPercent.TabIndex = 76
        Me.lblBASpreadPercent.Text = "Bid\Ask Spread %"
        Me.lblBASpreadPercent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmOptionFinderSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(414, 294)
        Me.Controls.Add(Me.tabSearchSettings)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmOptionFinderSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Option Search Settings"
        Me.tabSearchSettings.ResumeLayout(False)
        Me.tpSettings.ResumeLayout(False)
        Me.fraOptionCurves.ResumeLayout(False)
        Me.fraOptionCurves.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraSearchMethod.ResumeLayout(False)
        Me.fraRisk.ResumeLayout(False)
        Me.tpTargets.ResumeLayout(False)
        Me.fraTargets.ResumeLayout(False)
        Me.pnlDoubleRange.ResumeLayout(False)
        Me.pnlDoubleRange.PerformLayout()
        Me.pnlRange.ResumeLayout(False)
        Me.pnlRange.PerformLayout()
        Me.pnlPoint.ResumeLayout(False)
        Me.pnlPoint.PerformLayout()
        Me.pnlTargetType.ResumeLayout(False)
        Me.pnlTargetType.PerformLayout()
        Me.tabTargetType.ResumeLayout(False)
        Me.tpFilters.ResumeLayout(False)
        Me.tpFilters.PerformLayout()
        Me.fraFilters.ResumeLayout(False)
        Me.fraFilters.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdSave As Button
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents optSearchAll As RadioButton
    Friend WithEvents lblSearchMethods As Label
    Friend WithEvents optSearchAuto As RadioButton
    Friend WithEvents optRiskPosition As RadioButton
    Friend WithEvents lblLossBaseOn As Label
    Friend WithEvents optRiskFixedLoss As RadioButton
    Friend WithEvents tabSearchSettings As TabControl
    Friend WithEvents tpTargets As TabPage
    Friend WithEvents pnlPoint As Panel
    Friend WithEvents cmdPointLoss As Button
    Friend WithEvents cmdPointTime As Button
    Friend WithEvents cmdPointPrice As Button
    Friend WithEvents txtPointPrice As TextBox
    Friend WithEvents lblPointPrice As Label
    Friend WithEvents lblPointTime As Label
    Friend WithEvents txtPointTime As TextBox
    Friend WithEvents lblPointLoss As Label
    Friend WithEvents txtPointLoss As TextBox
    Friend WithEvents pnlRange As Panel
    Friend WithEvents cmdRangeLoss1 As Button
    Friend WithEvents cmdRangeTime2 As Button
    Friend WithEvents cmdRangeTime1 As Button
    Friend WithEvents cmdRangePrice2 As Button
    Friend WithEvents cmdRangePrice1 As Button
    Friend WithEvents txtRangePrice1 As TextBox
    Friend WithEvents lblRangePrice1 As Label
    Friend WithEvents txtRangeTime2 As TextBox
    Friend WithEvents lblRangeTime2 As Label
    Friend WithEvents lblRangePrice2 As Label
    Friend WithEvents txtRangeLoss1 As TextBox
    Friend WithEvents txtRangePrice2 As TextBox
    Friend WithEvents lblRangeLoss1 As Label
    Friend WithEvents lblRangeTime1 As Label
    Friend WithEvents txtRangeTime1 As TextBox
    Friend WithEvents pnlDoubleRange As Panel
    Friend WithEvents cmdRangeLoss2 As Button
    Friend WithEvents cmdDblTime2 As Button
    Friend WithEvents cmdDblTime1 As Button
    Friend WithEvents cmdDblPrice4 As Button
    Friend WithEvents cmdDblPrice3 As Button
    Friend WithEvents cmdDblPrice2 As Button
    Friend WithEvents cmdDblPrice1 As Button
    Friend WithEvents txtDblPrice4 As TextBox
    Friend WithEvents lblDblPrice4 As Label
    Friend WithEvents txtDblPrice1 As TextBox
    Friend WithEvents lblDblPrice1 As Label
    Friend WithEvents lblDblPrice3 As Label
    Friend WithEvents txtDblTime2 As TextBox
    Friend WithEvents txtDblPrice3 As TextBox
    Friend WithEvents lblDblTime2 As Label
    Friend WithEvents lblDblPrice2 As Label
    Friend WithEvents txtRangeLoss2 As TextBox
    Friend WithEvents txtDblPrice2 As TextBox
    Friend WithEvents lblRangeLoss2 As Label
    Friend WithEvents lblDblTime1 As Label
    Friend WithEvents txtDblTime1 As TextBox
    Friend WithEvents tpSettings As TabPage
    Friend WithEvents tpFilters As TabPage
    Friend WithEvents fraSearchMethod As GroupBox
    Friend WithEvents fraFilters As GroupBox
    Friend WithEvents txtIVMax As TextBox
    Friend WithEvents lblMarginMax As Label
    Friend WithEvents lblVolumeMax As Label
    Friend WithEvents txtMarginMax As TextBox
    Friend WithEvents txtVolumeMax As TextBox
    Friend WithEvents lblMarginMin As Label
    Friend WithEvents lblBASpreadMin As Label
    Friend WithEvents txtMarginMin As TextBox
    Friend WithEvents txtVolumeMin As TextBox
    Friend WithEvents lblPriceMin As Label
    Friend WithEvents txtBASpreadMin As TextBox
    Friend WithEvents lblMargin As Label
    Friend WithEvents lblVolumeMin As Label
    Friend WithEvents lblPrice As Label
    Friend WithEvents txtBASpreadMax As TextBox
    Friend WithEvents txtPriceMin As TextBox
    Friend WithEvents lblPriceMax As Label
    Friend WithEvents lblBASpreadMax As Label
    Friend WithEvents lblIVMin As Label
    Friend WithEvents lblVolume As Label
    Friend WithEvents txtPriceMax As TextBox
    Friend WithEvents lblIVMax As Label
    Friend WithEvents txtIVMin As TextBox
    Friend WithEvents lblBASpread As Label
    Friend WithEvents lblIV As Label
    Friend WithEvents fraTargets As GroupBox
    Friend WithEvents fraRisk As GroupBox
    Friend WithEvents tabTargetType As TabControl
    Friend WithEvents tpPoint As TabPage
    Friend WithEvents tpRange As TabPage
    Friend WithEvents tpDoubleRange As TabPage
    Friend WithEvents pnlTargetType As Panel
    Friend WithEvents optPoint As RadioButton
    Friend WithEvents optDoubleRange As RadioButton
    Friend WithEvents optRange As RadioButton
    Friend WithEvents optExpiration As RadioButton
    Friend WithEvents chkApplyFilters As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblMaxPriceAtExpiration2 As Label
    Friend WithEvents lblMaxPriceAtExpiration As Label
    Friend WithEvents txtMaxPriceAtExpiration As TextBox
    Friend WithEvents txtGainTotalValueMax As TextBox
    Friend WithEvents lblGainUnitMin As Label
    Friend WithEvents txtGainUnitMin As TextBox
    Friend WithEvents txtGainUnitMax As TextBox
    Friend WithEvents lblGainUnitMax As Label
    Friend WithEvents lblGainTotalValueMin As Label
    Friend WithEvents lblGainTotalValueMax As Label
    Friend WithEvents txtGainTotalValueMin As TextBox
    Friend WithEvents lblGainUnit As Label
    Friend WithEvents lblGainTotalValue As Label
    Friend WithEvents fraOptionCurves As GroupBox
    Friend WithEvents lblCurveLabels As Label
    Friend WithEvents chkCurveLabelsTotalGain As CheckBox
    Friend WithEvents chkCurveLabelsPoints As CheckBox
    Friend WithEvents chkCurveLabelsPercent As CheckBox
    Friend WithEvents optJustifyCenter As RadioButton
    Friend WithEvents optJustifyLeft As RadioButton
    Friend WithEvents optJustifyRight As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents lblBASpreadPercentMin As Label
    Friend WithEvents txtBASpreadPercentMin As TextBox
    Friend WithEvents txtBASpreadPercentMax As TextBox
    Friend WithEvents lblBASpreadPercentMax As Label
    Friend WithEvents lblBASpreadPercent As Label
End Class
