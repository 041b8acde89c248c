<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlOrder
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblLimitOrder = New System.Windows.Forms.Label()
        Me.lblStopOrder = New System.Windows.Forms.Label()
        Me.lblOrderTIF = New System.Windows.Forms.Label()
        Me.cmbOrderTIFs = New System.Windows.Forms.ComboBox()
        Me.lblOrderType = New System.Windows.Forms.Label()
        Me.cmbOrderTypes = New System.Windows.Forms.ComboBox()
        Me.lblLimitOffset = New System.Windows.Forms.Label()
        Me.cmbLimitOffsets = New System.Windows.Forms.ComboBox()
        Me.cmbLimitUnits = New System.Windows.Forms.ComboBox()
        Me.txtLimitLevel = New System.Windows.Forms.TextBox()
        Me.lblLimitUnits = New System.Windows.Forms.Label()
        Me.lblLimitLevel = New System.Windows.Forms.Label()
        Me.lblStopOffset = New System.Windows.Forms.Label()
        Me.cmbStopOffsets = New System.Windows.Forms.ComboBox()
        Me.cmbStopUnits = New System.Windows.Forms.ComboBox()
        Me.txtStopLevel = New System.Windows.Forms.TextBox()
        Me.lblStopUnits = New System.Windows.Forms.Label()
        Me.lblStopLevel = New System.Windows.Forms.Label()
        Me.cmbOrderClasses = New System.Windows.Forms.ComboBox()
        Me.lblSecurityType = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.lblOrderAction = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.cmbOrderActions = New System.Windows.Forms.ComboBox()
        Me.lblPutCall = New System.Windows.Forms.Label()
        Me.cmbOptionOffset = New System.Windows.Forms.ComboBox()
        Me.cmbOptionExpiration = New System.Windows.Forms.ComboBox()
        Me.lblOptionExpiration = New System.Windows.Forms.Label()
        Me.lblOptionITM = New System.Windows.Forms.Label()
        Me.txtOptionRoll = New System.Windows.Forms.TextBox()
        Me.lblOptionRoll = New System.Windows.Forms.Label()
        Me.cmbOptionITM = New System.Windows.Forms.ComboBox()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdvanced = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblLegID = New System.Windows.Forms.Label()
        Me.lblLeg = New System.Windows.Forms.Label()
        Me.txtStopATRPeriods = New System.Windows.Forms.TextBox()
        Me.lblStopATRPeriods = New System.Windows.Forms.Label()
        Me.txtStopTimeLimit = New System.Windows.Forms.TextBox()
        Me.lblStopTimeLimit = New System.Windows.Forms.Label()
        Me.txtLimitTimeLimit = New System.Windows.Forms.TextBox()
        Me.lblLimitTimeLimit = New System.Windows.Forms.Label()
        Me.lblLimitATRPeriods = New System.Windows.Forms.Label()
        Me.txtLimitATRPeriods = New System.Windows.Forms.TextBox()
        Me.chkUseWeeklyOptions = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblLimitOrder
        '
        Me.lblLimitOrder.Location = New System.Drawing.Point(2, 170)
        Me.lblLimitOrder.Name = "lblLimitOrder"
        Me.lblLimitOrder.Size = New System.Drawing.Size(110, 16)
        Me.lblLimitOrder.TabIndex = 126
        Me.lblLimitOrder.Text = "Limit Order:"
        Me.lblLimitOrder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStopOrder
        '
        Me.lblStopOrder.Location = New System.Drawing.Point(2, 122)
        Me.lblStopOrder.Name = "lblStopOrder"
        Me.lblStopOrder.Size = New System.Drawing.Size(110, 16)
        Me.lblStopOrder.TabIndex = 125
        Me.lblStopOrder.Text = "Stop Order:"
        Me.lblStopOrder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblOrderTIF
        '
        Me.lblOrderTIF.Location = New System.Drawing.Point(347, 4)
        Me.lblOrderTIF.Name = "lblOrderTIF"
        Me.lblOrderTIF.Size = New System.Drawing.Size(99, 16)
        Me.lblOrderTIF.TabIndex = 122
        Me.lblOrderTIF.Text = "Time in Force:"
        '
        'cmbOrderTIFs
        '
        Me.cmbOrderTIFs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrderTIFs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTIFs.Location = New System.Drawing.Point(349, 24)
        Me.cmbOrderTIFs.Name = "cmbOrderTIFs"
        Me.cmbOrderTIFs.Size = New System.Drawing.Size(97, 21)
        Me.cmbOrderTIFs.TabIndex = 4
        '
        'lblOrderType
        '
        Me.lblOrderType.Location = New System.Drawing.Point(233, 4)
        Me.lblOrderType.Name = "lblOrderType"
        Me.lblOrderType.Size = New System.Drawing.Size(113, 16)
        Me.lblOrderType.TabIndex = 120
        Me.lblOrderType.Text = "Order Type:"
        '
        'cmbOrderTypes
        '
        Me.cmbOrderTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTypes.Location = New System.Drawing.Point(235, 24)
        Me.cmbOrderTypes.Name = "cmbOrderTypes"
        Me.cmbOrderTypes.Size = New System.Drawing.Size(110, 21)
        Me.cmbOrderTypes.TabIndex = 3
        '
        'lblLimitOffset
        '
        Me.lblLimitOffset.Location = New System.Drawing.Point(296, 148)
        Me.lblLimitOffset.Name = "lblLimitOffset"
        Me.lblLimitOffset.Size = New System.Drawing.Size(126, 16)
        Me.lblLimitOffset.TabIndex = 118
        Me.lblLimitOffset.Text = "Limit Offset:"
        '
        'cmbLimitOffsets
        '
        Me.cmbLimitOffsets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLimitOffsets.Location = New System.Drawing.Point(298, 168)
        Me.cmbLimitOffsets.Name = "cmbLimitOffsets"
        Me.cmbLimitOffsets.Size = New System.Drawing.Size(126, 21)
        Me.cmbLimitOffsets.TabIndex = 19
        '
        'cmbLimitUnits
        '
        Me.cmbLimitUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLimitUnits.Location = New System.Drawing.Point(169, 168)
        Me.cmbLimitUnits.Name = "cmbLimitUnits"
        Me.cmbLimitUnits.Size = New System.Drawing.Size(125, 21)
        Me.cmbLimitUnits.TabIndex = 18
        '
        'txtLimitLevel
        '
        Me.txtLimitLevel.Location = New System.Drawing.Point(112, 168)
        Me.txtLimitLevel.Name = "txtLimitLevel"
        Me.txtLimitLevel.Size = New System.Drawing.Size(53, 20)
        Me.txtLimitLevel.TabIndex = 17
        '
        'lblLimitUnits
        '
        Me.lblLimitUnits.Location = New System.Drawing.Point(167, 148)
        Me.lblLimitUnits.Name = "lblLimitUnits"
        Me.lblLimitUnits.Size = New System.Drawing.Size(126, 16)
        Me.lblLimitUnits.TabIndex = 114
        Me.lblLimitUnits.Text = "Limit Units:"
        '
        'lblLimitLevel
        '
        Me.lblLimitLevel.Location = New System.Drawing.Point(111, 148)
        Me.lblLimitLevel.Name = "lblLimitLevel"
        Me.lblLimitLevel.Size = New System.Drawing.Size(52, 16)
        Me.lblLimitLevel.TabIndex = 113
        Me.lblLimitLevel.Text = "Level:"
        '
        'lblStopOffset
        '
        Me.lblStopOffset.Location = New System.Drawing.Point(296, 100)
        Me.lblStopOffset.Name = "lblStopOffset"
        Me.lblStopOffset.Size = New System.Drawing.Size(128, 16)
        Me.lblStopOffset.TabIndex = 112
        Me.lblStopOffset.Text = "Stop Offset:"
        '
        'cmbStopOffsets
        '
        Me.cmbStopOffsets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStopOffsets.Location = New System.Drawing.Point(298, 120)
        Me.cmbStopOffsets.Name = "cmbStopOffsets"
        Me.cmbStopOffsets.Size = New System.Drawing.Size(126, 21)
        Me.cmbStopOffsets.TabIndex = 16
        '
        'cmbStopUnits
        '
        Me.cmbStopUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStopUnits.Location = New System.Drawing.Point(169, 120)
        Me.cmbStopUnits.Name = "cmbStopUnits"
        Me.cmbStopUnits.Size = New System.Drawing.Size(125, 21)
        Me.cmbStopUnits.TabIndex = 15
        '
        'txtStopLevel
        '
        Me.txtStopLevel.Location = New System.Drawing.Point(112, 120)
        Me.txtStopLevel.Name = "txtStopLevel"
        Me.txtStopLevel.Size = New System.Drawing.Size(53, 20)
        Me.txtStopLevel.TabIndex = 14
        '
        'lblStopUnits
        '
        Me.lblStopUnits.Location = New System.Drawing.Point(167, 100)
        Me.lblStopUnits.Name = "lblStopUnits"
        Me.lblStopUnits.Size = New System.Drawing.Size(126, 16)
        Me.lblStopUnits.TabIndex = 108
        Me.lblStopUnits.Text = "Stop Units:"
        '
        'lblStopLevel
        '
        Me.lblStopLevel.Location = New System.Drawing.Point(111, 100)
        Me.lblStopLevel.Name = "lblStopLevel"
        Me.lblStopLevel.Size = New System.Drawing.Size(52, 16)
        Me.lblStopLevel.TabIndex = 107
        Me.lblStopLevel.Text = "Level:"
        '
        'cmbOrderClasses
        '
        Me.cmbOrderClasses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderClasses.Location = New System.Drawing.Point(157, 24)
        Me.cmbOrderClasses.Name = "cmbOrderClasses"
        Me.cmbOrderClasses.Size = New System.Drawing.Size(74, 21)
        Me.cmbOrderClasses.TabIndex = 2
        '
        'lblSecurityType
        '
        Me.lblSecurityType.Location = New System.Drawing.Point(155, 4)
        Me.lblSecurityType.Name = "lblSecurityType"
        Me.lblSecurityType.Size = New System.Drawing.Size(64, 16)
        Me.lblSecurityType.TabIndex = 105
        Me.lblSecurityType.Text = "Security:"
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(112, 24)
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(41, 20)
        Me.txtQuantity.TabIndex = 1
        '
        'lblOrderAction
        '
        Me.lblOrderAction.Location = New System.Drawing.Point(32, 4)
        Me.lblOrderAction.Name = "lblOrderAction"
        Me.lblOrderAction.Size = New System.Drawing.Size(78, 16)
        Me.lblOrderAction.TabIndex = 103
        Me.lblOrderAction.Text = "Order Action:"
        '
        'lblQuantity
        '
        Me.lblQuantity.Location = New System.Drawing.Point(111, 4)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(49, 16)
        Me.lblQuantity.TabIndex = 102
        Me.lblQuantity.Text = "Amt (%):"
        '
        'cmbOrderActions
        '
        Me.cmbOrderActions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderActions.Location = New System.Drawing.Point(34, 24)
        Me.cmbOrderActions.Name = "cmbOrderActions"
        Me.cmbOrderActions.Size = New System.Drawing.Size(74, 21)
        Me.cmbOrderActions.TabIndex = 0
        '
        'lblPutCall
        '
        Me.lblPutCall.Location = New System.Drawing.Point(2, 74)
        Me.lblPutCall.Name = "lblPutCall"
        Me.lblPutCall.Size = New System.Drawing.Size(110, 16)
        Me.lblPutCall.TabIndex = 127
        Me.lblPutCall.Text = "Call:"
        Me.lblPutCall.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbOptionOffset
        '
        Me.cmbOptionOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptionOffset.Location = New System.Drawing.Point(269, 72)
        Me.cmbOptionOffset.Name = "cmbOptionOffset"
        Me.cmbOptionOffset.Size = New System.Drawing.Size(44, 21)
        Me.cmbOptionOffset.TabIndex = 12
        '
        'cmbOptionExpiration
        '
        Me.cmbOptionExpiration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptionExpiration.Location = New System.Drawing.Point(157, 72)
        Me.cmbOptionExpiration.Name = "cmbOptionExpiration"
        Me.cmbOptionExpiration.Size = New System.Drawing.Size(52, 21)
        Me.cmbOptionExpiration.TabIndex = 10
        '
        'lblOptionExpiration
        '
        Me.lblOptionExpiration.Location = New System.Drawing.Point(155, 52)
        Me.lblOptionExpiration.Name = "lblOptionExpiration"
        Me.lblOptionExpiration.Size = New System.Drawing.Size(52, 16)
        Me.lblOptionExpiration.TabIndex = 132
        Me.lblOptionExpiration.Text = "Exp:"
        '
        'lblOptionITM
        '
        Me.lblOptionITM.Location = New System.Drawing.Point(212, 52)
        Me.lblOptionITM.Name = "lblOptionITM"
        Me.lblOptionITM.Size = New System.Drawing.Size(100, 16)
        Me.lblOptionITM.TabIndex = 131
        Me.lblOptionITM.Text = "ITM\OTM:"
        '
        'txtOptionRoll
        '
        Me.txtOptionRoll.Location = New System.Drawing.Point(112, 72)
        Me.txtOptionRoll.Name = "txtOptionRoll"
        Me.txtOptionRoll.Size = New System.Drawing.Size(41, 20)
        Me.txtOptionRoll.TabIndex = 9
        '
        'lblOptionRoll
        '
        Me.lblOptionRoll.Location = New System.Drawing.Point(111, 52)
        Me.lblOptionRoll.Name = "lblOptionRoll"
        Me.lblOptionRoll.Size = New System.Drawing.Size(32, 16)
        Me.lblOptionRoll.TabIndex = 129
        Me.lblOptionRoll.Text = "Roll:"
        '
        'cmbOptionITM
        '
        Me.cmbOptionITM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptionITM.Location = New System.Drawing.Point(213, 72)
        Me.cmbOptionITM.Name = "cmbOptionITM"
        Me.cmbOptionITM.Size = New System.Drawing.Size(52, 21)
        Me.cmbOptionITM.TabIndex = 11
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(522, 22)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 8
        Me.cmdDelete.Text = "Delete"
        '
        'cmdAdvanced
        '
        Me.cmdAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdvanced.Location = New System.Drawing.Point(452, 22)
        Me.cmdAdvanced.Name = "cmdAdvanced"
        Me.cmdAdvanced.Size = New System.Drawing.Size(64, 24)
        Me.cmdAdvanced.TabIndex = 7
        Me.cmdAdvanced.Text = "Advanced"
        '
        'lblLegID
        '
        Me.lblLegID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLegID.Location = New System.Drawing.Point(4, 26)
        Me.lblLegID.Name = "lblLegID"
        Me.lblLegID.Size = New System.Drawing.Size(28, 16)
        Me.lblLegID.TabIndex = 137
        Me.lblLegID.Text = "A)"
        '
        'lblLeg
        '
        Me.lblLeg.Location = New System.Drawing.Point(2, 4)
        Me.lblLeg.Name = "lblLeg"
        Me.lblLeg.Size = New System.Drawing.Size(30, 16)
        Me.lblLeg.TabIndex = 138
        Me.lblLeg.Text = "Leg:"
        '
        'txtStopATRPeriods
        '
        Me.txtStopATRPeriods.Location = New System.Drawing.Point(428, 120)
        Me.txtStopATRPeriods.MaxLength = 6
        Me.txtStopATRPeriods.Name = "txtStopATRPeriods"
        Me.txtStopATRPeriods.Size = New System.Drawing.Size(67, 20)
        Me.txtStopATRPeriods.TabIndex = 5
        Me.txtStopATRPeriods.Text = "0"
        '
        'lblStopATRPeriods
        '
        Me.lblStopATRPeriods.Location = New System.Drawing.Point(426, 100)
        Me.lblStopATRPeriods.Name = "lblStopATRPeriods"
        Me.lblStopATRPeriods.Size = New System.Drawing.Size(71, 16)
        Me.lblStopATRPeriods.TabIndex = 140
        Me.lblStopATRPeriods.Text = "ATR Periods:"
        '
        'txtStopTimeLimit
        '
        Me.txtStopTimeLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStopTimeLimit.Location = New System.Drawing.Point(500, 120)
        Me.txtStopTimeLimit.MaxLength = 6
        Me.txtStopTimeLimit.Name = "txtStopTimeLimit"
        Me.txtStopTimeLimit.Size = New System.Drawing.Size(87, 20)
        Me.txtStopTimeLimit.TabIndex = 6
        Me.txtStopTimeLimit.Text = "0"
        '
        'lblStopTimeLimit
        '
        Me.lblStopTimeLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStopTimeLimit.Location = New System.Drawing.Point(498, 100)
        Me.lblStopTimeLimit.Name = "lblStopTimeLimit"
        Me.lblStopTimeLimit.Size = New System.Drawing.Size(90, 16)
        Me.lblStopTimeLimit.TabIndex = 144
        Me.lblStopTimeLimit.Text = "Periods in Force:"
        '
        'txtLimitTimeLimit
        '
        Me.txtLimitTimeLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLimitTimeLimit.Location = New System.Drawing.Point(500, 168)
        Me.txtLimitTimeLimit.MaxLength = 6
        Me.txtLimitTimeLimit.Name = "txtLimitTimeLimit"
        Me.txtLimitTimeLimit.Size = New System.Drawing.Size(87, 20)
        Me.txtLimitTimeLimit.TabIndex = 146
        Me.txtLimitTimeLimit.Text = "0"
        '
        'lblLimitTimeLimit
        '
        Me.lblLimitTimeLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLimitTimeLimit.Location = New System.Drawing.Point(498, 148)
        Me.lblLimitTimeLimit.Name = "lblLimitTimeLimit"
        Me.lblLimitTimeLimit.Size = New System.Drawing.Size(90, 16)
        Me.lblLimitTimeLimit.TabIndex = 148
        Me.lblLimitTimeLimit.Text = "Periods in Force:"
        '
        'lblLimitATRPeriods
        '
        Me.lblLimitATRPeriods.Location = New System.Drawing.Point(426, 148)
        Me.lblLimitATRPeriods.Name = "lblLimitATRPeriods"
        Me.lblLimitATRPeriods.Size = New System.Drawing.Size(71, 16)
        Me.lblLimitATRPeriods.TabIndex = 147
        Me.lblLimitATRPeriods.Text = "ATR Periods:"
        '
        'txtLimitATRPeriods
        '
        Me.txtLimitATRPeriods.Location = New System.Drawing.Point(428, 168)
        Me.txtLimitATRPeriods.MaxLength = 6
        Me.txtLimitATRPeriods.Name = "txtLimitATRPeriods"
        Me.txtLimitATRPeriods.Size = New System.Drawing.Size(67, 20)
        Me.txtLimitATRPeriods.TabIndex = 145
        Me.txtLimitATRPeriods.Text = "0"
        '
        'chkUseWeeklyOptions
        '
        Me.chkUseWeeklyOptions.AutoSize = True
        Me.chkUseWeeklyOptions.Location = New System.Drawing.Point(319, 75)
        Me.chkUseWeeklyOptions.Name = "chkUseWeeklyOptions"
        Me.chkUseWeeklyOptions.Size = New System.Drawing.Size(163, 17)
        Me.chkUseWeeklyOptions.TabIndex = 149
        Me.chkUseWeeklyOptions.Text = "Allow Use of Weekly Options"
        Me.chkUseWeeklyOptions.UseVisualStyleBackColor = True
        '
        'ctlOrder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.chkUseWeeklyOptions)
        Me.Controls.Add(Me.txtLimitTimeLimit)
        Me.Controls.Add(Me.lblLimitTimeLimit)
        Me.Controls.Add(Me.lblLimitATRPeriods)
        Me.Controls.Add(Me.txtLimitATRPeriods)
        Me.Controls.Add(Me.txtStopTimeLimit)
        Me.Controls.Add(Me.lblStopTimeLimit)
        Me.Controls.Add(Me.lblStopATRPeriods)
        Me.Controls.Add(Me.txtStopATRPeriods)
        Me.Controls.Add(Me.lblLeg)
        Me.Controls.Add(Me.lblLegID)
        Me.Controls.Add(Me.cmdAdvanced)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmbOptionOffset)
        Me.Controls.Add(Me.cmbOptionExpiration)
        Me.Controls.Add(Me.lblOptionExpiration)
        Me.Controls.Add(Me.lblOptionITM)
        Me.Controls.Add(Me.txtOptionRoll)
        Me.Controls.Add(Me.lblOptionRoll)
        Me.Controls.Add(Me.cmbOptionITM)
        Me.Controls.Add(Me.lblPutCall)
        Me.Controls.Add(Me.lblLimitOrder)
        Me.Controls.Add(Me.lblStopOrder)
        Me.Controls.Add(Me.lblOrderTIF)
        Me.Controls.Add(Me.cmbOrderTIFs)
        Me.Controls.Add(Me.lblOrderType)
        Me.Controls.Add(Me.cmbOrderTypes)
        Me.Controls.Add(Me.lblLimitOffset)
        Me.Controls.Add(Me.cmbLimitOffsets)
        Me.Controls.Add(Me.cmbLimitUnits)
        Me.Controls.Add(Me.txtLimitLevel)
        Me.Controls.Add(Me.lblLimitUnits)
        Me.Controls.Add(Me.lblLimitLevel)
        Me.Controls.Add(Me.lblStopOffset)
        Me.Controls.Add(Me.cmbStopOffsets)
        Me.Controls.Add(Me.cmbStopUnits)
        Me.Controls.Add(Me.txtStopLevel)
        Me.Controls.Add(Me.lblStopUnits)
        Me.Controls.Add(Me.lblStopLevel)
        Me.Controls.Add(Me.cmbOrderClasses)
        Me.Controls.Add(Me.lblSecurityType)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.lblOrderAction)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.cmbOrderActions)
        Me.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.Name = "ctlOrder"
        Me.Size = New System.Drawing.Size(590, 192)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLimitOrder As System.Windows.Forms.Label
    Friend WithEvents lblStopOrder As System.Windows.Forms.Label
    Friend WithEvents lblOrderTIF As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTIFs As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrderType As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lblLimitOffset As System.Windows.Forms.Label
    Friend WithEvents cmbLimitOffsets As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLimitUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtLimitLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitUnits As System.Windows.Forms.Label
    Friend WithEvents lblLimitLevel As System.Windows.Forms.Label
    Friend WithEvents lblStopOffset As System.Windows.Forms.Label
    Friend WithEvents cmbStopOffsets As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStopUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtStopLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblStopUnits As System.Windows.Forms.Label
    Friend WithEvents lblStopLevel As System.Windows.Forms.Label
    Friend WithEvents cmbOrderClasses As System.Windows.Forms.ComboBox
    Friend WithEvents lblSecurityType As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblOrderAction As System.Windows.Forms.Label
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents cmbOrderActions As System.Windows.Forms.ComboBox
    Friend WithEvents lblPutCall As System.Windows.Forms.Label
    Friend WithEvents cmbOptionOffset As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOptionExpiration As System.Windows.Forms.ComboBox
    Friend WithEvents lblOptionExpiration As System.Windows.Forms.Label
    Friend WithEvents lblOptionITM As System.Windows.Forms.Label
    Friend WithEvents txtOptionRoll As System.Windows.Forms.TextBox
    Friend WithEvents lblOptionRoll As System.Windows.Forms.Label
    Friend WithEvents cmbOptionITM As System.Windows.Forms.ComboBox
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents lblLegID As System.Windows.Forms.Label
    Friend WithEvents lblLeg As System.Windows.Forms.Label
    Friend WithEvents txtStopATRPeriods As TextBox
    Friend WithEvents lblStopATRPeriods As Label
    Friend WithEvents txtStopTimeLimit As TextBox
    Friend WithEvents lblStopTimeLimit As Label
    Friend WithEvents txtLimitTimeLimit As TextBox
    Friend WithEvents lblLimitTimeLimit As Label
    Friend WithEvents lblLimitATRPeriods As Label
    Friend WithEvents txtLimitATRPeriods As TextBox
    Friend WithEvents chkUseWeeklyOptions As CheckBox
End Class
