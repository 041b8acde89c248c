<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlGlobalOrderInfo
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents lstAccounts As System.Windows.Forms.ComboBox
    Friend WithEvents fraGlobalOrderInfo As System.Windows.Forms.GroupBox
    Friend WithEvents optTradeTypeLong As System.Windows.Forms.RadioButton
    Friend WithEvents optTradeTypeShort As System.Windows.Forms.RadioButton
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents cmdTradeCalculator As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSubmit As System.Windows.Forms.Button
    Friend WithEvents lblInitialQuantity As System.Windows.Forms.Label
    Friend WithEvents chkDefaultQuantity As System.Windows.Forms.CheckBox
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents optTradeTypeEither As System.Windows.Forms.RadioButton
    Friend WithEvents txtInitialQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblPosLabel As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraGlobalOrderInfo = New System.Windows.Forms.GroupBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.lblPosLabel = New System.Windows.Forms.Label()
        Me.txtInitialQuantity = New System.Windows.Forms.TextBox()
        Me.optTradeTypeEither = New System.Windows.Forms.RadioButton()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.optTradeTypeShort = New System.Windows.Forms.RadioButton()
        Me.optTradeTypeLong = New System.Windows.Forms.RadioButton()
        Me.cmdTradeCalculator = New System.Windows.Forms.Button()
        Me.lblInitialQuantity = New System.Windows.Forms.Label()
        Me.lstAccounts = New System.Windows.Forms.ComboBox()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.chkDefaultQuantity = New System.Windows.Forms.CheckBox()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraGlobalOrderInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraGlobalOrderInfo
        '
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblWarning)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblUnit)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblPosLabel)
        Me.fraGlobalOrderInfo.Controls.Add(Me.txtInitialQuantity)
        Me.fraGlobalOrderInfo.Controls.Add(Me.optTradeTypeEither)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblPosition)
        Me.fraGlobalOrderInfo.Controls.Add(Me.cmdSubmit)
        Me.fraGlobalOrderInfo.Controls.Add(Me.cmdCancel)
        Me.fraGlobalOrderInfo.Controls.Add(Me.optTradeTypeShort)
        Me.fraGlobalOrderInfo.Controls.Add(Me.optTradeTypeLong)
        Me.fraGlobalOrderInfo.Controls.Add(Me.cmdTradeCalculator)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblInitialQuantity)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lstAccounts)
        Me.fraGlobalOrderInfo.Controls.Add(Me.lblAccount)
        Me.fraGlobalOrderInfo.Controls.Add(Me.chkDefaultQuantity)
        Me.fraGlobalOrderInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraGlobalOrderInfo.Location = New System.Drawing.Point(0, 0)
        Me.fraGlobalOrderInfo.Name = "fraGlobalOrderInfo"
        Me.fraGlobalOrderInfo.Size = New System.Drawing.Size(588, 92)
        Me.fraGlobalOrderInfo.TabIndex = 0
        Me.fraGlobalOrderInfo.TabStop = False
        Me.fraGlobalOrderInfo.Text = "Global Order Information"
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(382, 43)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(200, 16)
        Me.lblWarning.TabIndex = 47
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUnit
        '
        Me.lblUnit.Location = New System.Drawing.Point(188, 44)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(56, 16)
        Me.lblUnit.TabIndex = 46
        Me.lblUnit.Text = "Shares"
        '
        'lblPosLabel
        '
        Me.lblPosLabel.Location = New System.Drawing.Point(8, 68)
        Me.lblPosLabel.Name = "lblPosLabel"
        Me.lblPosLabel.Size = New System.Drawing.Size(80, 16)
        Me.lblPosLabel.TabIndex = 45
        Me.lblPosLabel.Text = "Position:"
        '
        'txtInitialQuantity
        '
        Me.txtInitialQuantity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInitialQuantity.Location = New System.Drawing.Point(92, 40)
        Me.txtInitialQuantity.Name = "txtInitialQuantity"
        Me.txtInitialQuantity.Size = New System.Drawing.Size(92, 20)
        Me.txtInitialQuantity.TabIndex = 1
        Me.txtInitialQuantity.Text = "0"
        '
        'optTradeTypeEither
        '
        Me.optTradeTypeEither.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTradeTypeEither.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradeTypeEither.Location = New System.Drawing.Point(382, 14)
        Me.optTradeTypeEither.Name = "optTradeTypeEither"
        Me.optTradeTypeEither.Size = New System.Drawing.Size(64, 24)
        Me.optTradeTypeEither.TabIndex = 3
        Me.optTradeTypeEither.Text = "Either"
        Me.optTradeTypeEither.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPosition
        '
        Me.lblPosition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPosition.BackColor = System.Drawing.SystemColors.Control
        Me.lblPosition.Location = New System.Drawing.Point(92, 68)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(352, 16)
        Me.lblPosition.TabIndex = 44
        Me.lblPosition.Text = "MB Trading: 100 shares long IBM"
        '
        'cmdSubmit
        '
        Me.cmdSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSubmit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSubmit.Location = New System.Drawing.Point(518, 62)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.Size = New System.Drawing.Size(64, 24)
        Me.cmdSubmit.TabIndex = 7
        Me.cmdSubmit.Text = "&Submit"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(450, 62)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        '
        'optTradeTypeShort
        '
        Me.optTradeTypeShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTradeTypeShort.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradeTypeShort.Location = New System.Drawing.Point(518, 14)
        Me.optTradeTypeShort.Name = "optTradeTypeShort"
        Me.optTradeTypeShort.Size = New System.Drawing.Size(64, 24)
        Me.optTradeTypeShort.TabIndex = 5
        Me.optTradeTypeShort.Text = "Short"
        Me.optTradeTypeShort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'optTradeTypeLong
        '
        Me.optTradeTypeLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTradeTypeLong.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradeTypeLong.Location = New System.Drawing.Point(450, 14)
        Me.optTradeTypeLong.Name = "optTradeTypeLong"
        Me.optTradeTypeLong.Size = New System.Drawing.Size(64, 24)
        Me.optTradeTypeLong.TabIndex = 4
        Me.optTradeTypeLong.Text = "Long"
        Me.optTradeTypeLong.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdTradeCalculator
        '
        Me.cmdTradeCalculator.Location = New System.Drawing.Point(248, 40)
        Me.cmdTradeCalculator.Name = "cmdTradeCalculator"
        Me.cmdTradeCalculator.Size = New System.Drawing.Size(104, 20)
        Me.cmdTradeCalculator.TabIndex = 2
        Me.cmdTradeCalculator.Text = "Trade Calculator"
        '
        'lblInitialQuantity
        '
        Me.lblInitialQuantity.Location = New System.Drawing.Point(8, 44)
        Me.lblInitialQuantity.Name = "lblInitialQuantity"
        Me.lblInitialQuantity.Size = New System.Drawing.Size(80, 16)
        Me.lblInitialQuantity.TabIndex = 35
        Me.lblInitialQuantity.Text = "Initial Quantity:"
        '
        'lstAccounts
        '
        Me.lstAccounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstAccounts.Location = New System.Drawing.Point(92, 16)
        Me.lstAccounts.Name = "lstAccounts"
        Me.lstAccounts.Size = New System.Drawing.Size(260, 21)
        Me.lstAccounts.TabIndex = 0
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(8, 20)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(80, 16)
        Me.lblAccount.TabIndex = 33
        Me.lblAccount.Text = "Account:"
        '
        'chkDefaultQuantity
        '
        Me.chkDefaultQuantity.Location = New System.Drawing.Point(248, 44)
        Me.chkDefaultQuantity.Name = "chkDefaultQuantity"
        Me.chkDefaultQuantity.Size = New System.Drawing.Size(104, 16)
        Me.chkDefaultQuantity.TabIndex = 43
        Me.chkDefaultQuantity.Text = "Set as default"
        '
        'ctlGlobalOrderInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraGlobalOrderInfo)
        Me.Name = "ctlGlobalOrderInfo"
        Me.Size = New System.Drawing.Size(588, 92)
        Me.fraGlobalOrderInfo.ResumeLayout(False)
        Me.fraGlobalOrderInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
