Partial Class ctlFulcrumSettings
    Inherits CallaRo.ctlBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraTradingSettings = New System.Windows.Forms.GroupBox()
        Me.lstTradeWhen = New System.Windows.Forms.ComboBox()
        Me.lstArmWhen = New System.Windows.Forms.ComboBox()
        Me.lblTradeWhen = New System.Windows.Forms.Label()
        Me.lblArmWhen = New System.Windows.Forms.Label()
        Me.fraCushionSettings = New System.Windows.Forms.GroupBox()
        Me.chkArmWithinZone = New System.Windows.Forms.CheckBox()
        Me.lblATRPeriods = New System.Windows.Forms.Label()
        Me.txtATRPeriods = New System.Windows.Forms.TextBox()
        Me.cmbFulcrumCushionUnits = New System.Windows.Forms.ComboBox()
        Me.txtFulcrumCushion = New System.Windows.Forms.TextBox()
        Me.txtTradingCushion = New System.Windows.Forms.TextBox()
        Me.chkFulcrumCushion = New System.Windows.Forms.CheckBox()
        Me.cmbTradingCushionUnits = New System.Windows.Forms.ComboBox()
        Me.lblFulcrumCushionPerSide = New System.Windows.Forms.Label()
        Me.chkTradingCushion = New System.Windows.Forms.CheckBox()
        Me.lblCushionPerSide = New System.Windows.Forms.Label()
        Me.fraLifeSettings = New System.Windows.Forms.GroupBox()
        Me.chkAdjust = New System.Windows.Forms.CheckBox()
        Me.lblTimesDesc = New System.Windows.Forms.Label()
        Me.txtReActivateCount = New System.Windows.Forms.TextBox()
        Me.lblReActivateCount = New System.Windows.Forms.Label()
        Me.optActiveIndefinite = New System.Windows.Forms.RadioButton()
        Me.lblActiveFor = New System.Windows.Forms.Label()
        Me.txtPeriodsActive = New System.Windows.Forms.TextBox()
        Me.lblBarsDesc = New System.Windows.Forms.Label()
        Me.optActiveLimit = New System.Windows.Forms.RadioButton()
        Me.fraTradingSettings.SuspendLayout()
        Me.fraCushionSettings.SuspendLayout()
        Me.fraLifeSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTradingSettings
        '
        Me.fraTradingSettings.Controls.Add(Me.lstTradeWhen)
        Me.fraTradingSettings.Controls.Add(Me.lstArmWhen)
        Me.fraTradingSettings.Controls.Add(Me.lblTradeWhen)
        Me.fraTradingSettings.Controls.Add(Me.lblArmWhen)
        Me.fraTradingSettings.Location = New System.Drawing.Point(0, 3)
        Me.fraTradingSettings.Name = "fraTradingSettings"
        Me.fraTradingSettings.Size = New System.Drawing.Size(276, 67)
        Me.fraTradingSettings.TabIndex = 99
        Me.fraTradingSettings.TabStop = False
        Me.fraTradingSettings.Text = "Fulcrum Trade Settings"
        '
        'lstTradeWhen
        '
        Me.lstTradeWhen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTradeWhen.FormattingEnabled = True
        Me.lstTradeWhen.Location = New System.Drawing.Point(80, 40)
        Me.lstTradeWhen.Name = "lstTradeWhen"
        Me.lstTradeWhen.Size = New System.Drawing.Size(190, 21)
        Me.lstTradeWhen.TabIndex = 1
        '
        'lstArmWhen
        '
        Me.lstArmWhen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstArmWhen.FormattingEnabled = True
        Me.lstArmWhen.Location = New System.Drawing.Point(80, 16)
        Me.lstArmWhen.Name = "lstArmWhen"
        Me.lstArmWhen.Size = New System.Drawing.Size(190, 21)
        Me.lstArmWhen.TabIndex = 0
        '
        'lblTradeWhen
        '
        Me.lblTradeWhen.Location = New System.Drawing.Point(8, 44)
        Me.lblTradeWhen.Name = "lblTradeWhen"
        Me.lblTradeWhen.Size = New System.Drawing.Size(67, 13)
        Me.lblTradeWhen.TabIndex = 10
        Me.lblTradeWhen.Text = "Trade when:"
        '
        'lblArmWhen
        '
        Me.lblArmWhen.Location = New System.Drawing.Point(8, 20)
        Me.lblArmWhen.Name = "lblArmWhen"
        Me.lblArmWhen.Size = New System.Drawing.Size(67, 13)
        Me.lblArmWhen.TabIndex = 10
        Me.lblArmWhen.Text = "Arm when:"
        '
        'fraCushionSettings
        '
        Me.fraCushionSettings.Controls.Add(Me.chkArmWithinZone)
        Me.fraCushionSettings.Controls.Add(Me.lblATRPeriods)
        Me.fraCushionSettings.Controls.Add(Me.txtATRPeriods)
        Me.fraCushionSettings.Controls.Add(Me.cmbFulcrumCushionUnits)
        Me.fraCushionSettings.Controls.Add(Me.txtFulcrumCushion)
        Me.fraCushionSettings.Controls.Add(Me.txtTradingCushion)
        Me.fraCushionSettings.Controls.Add(Me.chkFulcrumCushion)
        Me.fraCushionSettings.Controls.Add(Me.cmbTradingCushionUnits)
        Me.fraCushionSettings.Controls.Add(Me.lblFulcrumCushionPerSide)
        Me.fraCushionSettings.Controls.Add(Me.chkTradingCushion)
        Me.fraCushionSettings.Controls.Add(Me.lblCushionPerSide)
        Me.fraCushionSettings.Location = New System.Drawing.Point(280, 3)
        Me.fraCushionSettings.Name = "fraCushionSettings"
        Me.fraCushionSettings.Size = New System.Drawing.Size(304, 180)
        Me.fraCushionSettings.TabIndex = 98
        Me.fraCushionSettings.TabStop = False
        Me.fraCushionSettings.Text = "Fulcrum Cushion Settings"
        '
        'chkArmWithinZone
        '
        Me.chkArmWithinZone.AutoSize = True
        Me.chkArmWithinZone.Location = New System.Drawing.Point(6, 158)
        Me.chkArmWithinZone.Name = "chkArmWithinZone"
        Me.chkArmWithinZone.Size = New System.Drawing.Size(132, 17)
        Me.chkArmWithinZone.TabIndex = 92
        Me.chkArmWithinZone.Text = "Arm only when Close is within Fulcrum Zone"
        Me.chkArmWithinZone.UseVisualStyleBackColor = True
        '
        'lblATRPeriods
        '
        Me.lblATRPeriods.Location = New System.Drawing.Point(8, 133)
        Me.lblATRPeriods.Name = "lblATRPeriods"
        Me.lblATRPeriods.Size = New System.Drawing.Size(72, 16)
        Me.lblATRPeriods.TabIndex = 21
        Me.lblATRPeriods.Text = "ATR Periods:"
        '
        'txtATRPeriods
        '
        Me.txtATRPeriods.Location = New System.Drawing.Point(86, 129)
        Me.txtATRPeriods.MaxLength = 4
        Me.txtATRPeriods.Name = "txtATRPeriods"
        Me.txtATRPeriods.Size = New System.Drawing.Size(41, 20)
        Me.txtATRPeriods.TabIndex = 11
        Me.txtATRPeriods.Text = "12"
        '
        'cmbFulcrumCushionUnits
        '
        Me.cmbFulcrumCushionUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFulcrumCushionUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFulcrumCushionUnits.Location = New System.Drawing.Point(83, 96)
        Me.cmbFulcrumCushionUnits.Name = "cmbFulcrumCushionUnits"
        Me.cmbFulcrumCushionUnits.Size = New System.Drawing.Size(168, 21)
        Me.cmbFulcrumCushionUnits.TabIndex = 11
        '
        'txtFulcrumCushion
        '
        Me.txtFulcrumCushion.Location = New System.Drawing.Point(8, 96)
        Me.txtFulcrumCushion.MaxLength = 10
        Me.txtFulcrumCushion.Name = "txtFulcrumCushion"
        Me.txtFulcrumCushion.Size = New System.Drawing.Size(68, 20)
        Me.txtFulcrumCushion.TabIndex = 10
        Me.txtFulcrumCushion.Text = "0.5"
        '
        'txtTradingCushion
        '
        Me.txtTradingCushion.Location = New System.Drawing.Point(8, 44)
        Me.txtTradingCushion.MaxLength = 10
        Me.txtTradingCushion.Name = "txtTradingCushion"
        Me.txtTradingCushion.Size = New System.Drawing.Size(68, 20)
        Me.txtTradingCushion.TabIndex = 7
        Me.txtTradingCushion.Text = "0.5"
        '
        'chkFulcrumCushion
        '
        Me.chkFulcrumCushion.AutoSize = True
        Me.chkFulcrumCushion.Location = New System.Drawing.Point(8, 72)
        Me.chkFulcrumCushion.Name = "chkFulcrumCushion"
        Me.chkFulcrumCushion.Size = New System.Drawing.Size(113, 17)
        Me.chkFulcrumCushion.TabIndex = 9
        Me.chkFulcrumCushion.Text = "Use Fulcrum Zone"
        Me.chkFulcrumCushion.UseVisualStyleBackColor = True
        '
        'cmbTradingCushionUnits
        '
        Me.cmbTradingCushionUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTradingCushionUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTradingCushionUnits.Location = New System.Drawing.Point(83, 44)
        Me.cmbTradingCushionUnits.Name = "cmbTradingCushionUnits"
        Me.cmbTradingCushionUnits.Size = New System.Drawing.Size(168, 21)
        Me.cmbTradingCushionUnits.TabIndex = 8
        '
        'lblFulcrumCushionPerSide
        '
        Me.lblFulcrumCushionPerSide.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFulcrumCushionPerSide.AutoSize = True
        Me.lblFulcrumCushionPerSide.Location = New System.Drawing.Point(255, 100)
        Me.lblFulcrumCushionPerSide.Name = "lblFulcrumCushionPerSide"
        Me.lblFulcrumCushionPerSide.Size = New System.Drawing.Size(44, 13)
        Me.lblFulcrumCushionPerSide.TabIndex = 91
        Me.lblFulcrumCushionPerSide.Text = "per side"
        '
        'chkTradingCushion
        '
        Me.chkTradingCushion.AutoSize = True
        Me.chkTradingCushion.Location = New System.Drawing.Point(8, 20)
        Me.chkTradingCushion.Name = "chkTradingCushion"
        Me.chkTradingCushion.Size = New System.Drawing.Size(117, 17)
        Me.chkTradingCushion.TabIndex = 6
        Me.chkTradingCushion.Text = "Use Trade Cushion"
        Me.chkTradingCushion.UseVisualStyleBackColor = True
        '
        'lblCushionPerSide
        '
        Me.lblCushionPerSide.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCushionPerSide.AutoSize = True
        Me.lblCushionPerSide.Location = New System.Drawing.Point(255, 48)
        Me.lblCushionPerSide.Name = "lblCushionPerSide"
        Me.lblCushionPerSide.Size = New System.Drawing.Size(44, 13)
        Me.lblCushionPerSide.TabIndex = 87
        Me.lblCushionPerSide.Text = "per side"
        '
        'fraLifeSettings
        '
        Me.fraLifeSettings.Controls.Add(Me.chkAdjust)
        Me.fraLifeSettings.Controls.Add(Me.lblTimesDesc)
        Me.fraLifeSettings.Controls.Add(Me.txtReActivateCount)
        Me.fraLifeSettings.Controls.Add(Me.lblReActivateCount)
        Me.fraLifeSettings.Controls.Add(Me.optActiveIndefinite)
        Me.fraLifeSettings.Controls.Add(Me.lblActiveFor)
        Me.fraLifeSettings.Controls.Add(Me.txtPeriodsActive)
        Me.fraLifeSettings.Controls.Add(Me.lblBarsDesc)
        Me.fraLifeSettings.Controls.Add(Me.optActiveLimit)
        Me.fraLifeSettings.Location = New System.Drawing.Point(0, 72)
        Me.fraLifeSettings.Name = "fraLifeSettings"
        Me.fraLifeSettings.Size = New System.Drawing.Size(276, 111)
        Me.fraLifeSettings.TabIndex = 97
        Me.fraLifeSettings.TabStop = False
        Me.fraLifeSettings.Text = "Fulcrum Life Settings"
        '
        'chkAdjust
        '
        Me.chkAdjust.AutoSize = True
        Me.chkAdjust.Location = New System.Drawing.Point(80, 90)
        Me.chkAdjust.Name = "chkAdjust"
        Me.chkAdjust.Size = New System.Drawing.Size(135, 17)
        Me.chkAdjust.TabIndex = 24
        Me.chkAdjust.Text = "Adjust Fulcrum Position"
        Me.chkAdjust.UseVisualStyleBackColor = True
        '
        'lblTimesDesc
        '
        Me.lblTimesDesc.AutoSize = True
        Me.lblTimesDesc.Location = New System.Drawing.Point(124, 68)
        Me.lblTimesDesc.Name = "lblTimesDesc"
        Me.lblTimesDesc.Size = New System.Drawing.Size(31, 13)
        Me.lblTimesDesc.TabIndex = 23
        Me.lblTimesDesc.Text = "times"
        '
        'txtReActivateCount
        '
        Me.txtReActivateCount.Location = New System.Drawing.Point(80, 64)
        Me.txtReActivateCount.MaxLength = 4
        Me.txtReActivateCount.Name = "txtReActivateCount"
        Me.txtReActivateCount.Size = New System.Drawing.Size(41, 20)
        Me.txtReActivateCount.TabIndex = 5
        Me.txtReActivateCount.Text = "0"
        '
        'lblReActivateCount
        '
        Me.lblReActivateCount.Location = New System.Drawing.Point(8, 68)
        Me.lblReActivateCount.Name = "lblReActivateCount"
        Me.lblReActivateCount.Size = New System.Drawing.Size(68, 16)
        Me.lblReActivateCount.TabIndex = 21
        Me.lblReActivateCount.Text = "Re-enable:"
        '
        'optActiveIndefinite
        '
        Me.optActiveIndefinite.AutoSize = True
        Me.optActiveIndefinite.Location = New System.Drawing.Point(80, 40)
        Me.optActiveIndefinite.Name = "optActiveIndefinite"
        Me.optActiveIndefinite.Size = New System.Drawing.Size(68, 17)
        Me.optActiveIndefinite.TabIndex = 4
        Me.optActiveIndefinite.TabStop = True
        Me.optActiveIndefinite.Text = "Indefinite"
        Me.optActiveIndefinite.UseVisualStyleBackColor = True
        '
        'lblActiveFor
        '
        Me.lblActiveFor.Location = New System.Drawing.Point(8, 22)
        Me.lblActiveFor.Name = "lblActiveFor"
        Me.lblActiveFor.Size = New System.Drawing.Size(68, 14)
        Me.lblActiveFor.TabIndex = 11
        Me.lblActiveFor.Text = "Active for:"
        '
        'txtPeriodsActive
        '
        Me.txtPeriodsActive.Location = New System.Drawing.Point(100, 18)
        Me.txtPeriodsActive.MaxLength = 4
        Me.txtPeriodsActive.Name = "txtPeriodsActive"
        Me.txtPeriodsActive.Size = New System.Drawing.Size(41, 20)
        Me.txtPeriodsActive.TabIndex = 3
        Me.txtPeriodsActive.Text = "5"
        '
        'lblBarsDesc
        '
        Me.lblBarsDesc.AutoSize = True
        Me.lblBarsDesc.Location = New System.Drawing.Point(144, 22)
        Me.lblBarsDesc.Name = "lblBarsDesc"
        Me.lblBarsDesc.Size = New System.Drawing.Size(27, 13)
        Me.lblBarsDesc.TabIndex = 20
        Me.lblBarsDesc.Text = "bars"
        '
        'optActiveLimit
        '
        Me.optActiveLimit.AutoSize = True
        Me.optActiveLimit.Checked = True
        Me.optActiveLimit.Location = New System.Drawing.Point(80, 22)
        Me.optActiveLimit.Name = "optActiveLimit"
        Me.optActiveLimit.Size = New System.Drawing.Size(14, 13)
        Me.optActiveLimit.TabIndex = 2
        Me.optActiveLimit.TabStop = True
        Me.optActiveLimit.UseVisualStyleBackColor = True
        '
        'ctlFulcrumSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraTradingSettings)
        Me.Controls.Add(Me.fraCushionSettings)
        Me.Controls.Add(Me.fraLifeSettings)
        Me.Name = "ctlFulcrumSettings"
        Me.Size = New System.Drawing.Size(584, 184)
        Me.fraTradingSettings.ResumeLayout(False)
        Me.fraCushionSettings.ResumeLayout(False)
        Me.fraCushionSettings.PerformLayout()
        Me.fraLifeSettings.ResumeLayout(False)
        Me.fraLifeSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkAdjust As System.Windows.Forms.CheckBox

    Friend WithEvents fraTradingSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lstTradeWhen As System.Windows.Forms.ComboBox
    Friend WithEvents lstArmWhen As System.Windows.Forms.ComboBox
    Friend WithEvents lblTradeWhen As System.Windows.Forms.Label
    Friend WithEvents lblArmWhen As System.Windows.Forms.Label
    Friend WithEvents fraCushionSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkArmWithinZone As System.Windows.Forms.CheckBox
    Friend WithEvents lblATRPeriods As System.Windows.Forms.Label
    Friend WithEvents txtATRPeriods As System.Windows.Forms.TextBox
    Friend WithEvents cmbFulcrumCushionUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtFulcrumCushion As System.Windows.Forms.TextBox
    Friend WithEvents txtTradingCushion As System.Windows.Forms.TextBox
    Friend WithEvents chkFulcrumCushion As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTradingCushionUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblFulcrumCushionPerSide As System.Windows.Forms.Label
    Friend WithEvents chkTradingCushion As System.Windows.Forms.CheckBox
    Friend WithEvents lblCushionPerSide As System.Windows.Forms.Label
    Friend WithEvents fraLifeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblTimesDesc As System.Windows.Forms.Label
    Friend WithEvents txtReActivateCount As System.Windows.Forms.TextBox
    Friend WithEvents lblReActivateCount As System.Windows.Forms.Label
    Friend WithEvents optActiveIndefinite As System.Windows.Forms.RadioButton
    Friend WithEvents lblActiveFor As System.Windows.Forms.Label
    Friend WithEvents txtPeriodsActive As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsDesc As System.Windows.Forms.Label
    Friend WithEvents optActiveLimit As System.Windows.Forms.RadioButton
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
End Class
