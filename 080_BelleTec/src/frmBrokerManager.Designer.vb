Partial Class frmBrokerManager
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal bDisposing As Boolean)
        If bDisposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(bDisposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

	Friend WithEvents ttControlTips As System.Windows.Forms.ToolTip
	Friend WithEvents tabBrokerAreas As System.Windows.Forms.TabControl
	Friend WithEvents tpAccountInfo As System.Windows.Forms.TabPage
	Friend WithEvents tpOpenOrderInfo As System.Windows.Forms.TabPage
	Friend WithEvents tpOpenPositionInfo As System.Windows.Forms.TabPage
	Friend WithEvents tpHistPositionInfo As System.Windows.Forms.TabPage
	Friend WithEvents lblctlOpenOrders As System.Windows.Forms.Label
	Friend WithEvents lblctlOpenPositions As System.Windows.Forms.Label
	Friend WithEvents lblctlHistPositions As System.Windows.Forms.Label
	Friend WithEvents lblctlAccounts As System.Windows.Forms.Label
	Friend WithEvents cmbAccount As System.Windows.Forms.ComboBox
    Friend WithEvents fraAccount As System.Windows.Forms.GroupBox
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents tpCashTransInfo As System.Windows.Forms.TabPage
    Friend WithEvents lblctlCashTransactions As System.Windows.Forms.Label
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents lblNumberValue As System.Windows.Forms.Label
    Friend WithEvents tpHistOrderInfo As System.Windows.Forms.TabPage
    Friend WithEvents lblctlHistOrders As System.Windows.Forms.Label
    Friend WithEvents tpEquityCurveInfo As System.Windows.Forms.TabPage
    Friend WithEvents lblctlEquityCurve As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tabBrokerAreas = New System.Windows.Forms.TabControl()
        Me.tpAccountInfo = New System.Windows.Forms.TabPage()
        Me.lblctlAccounts = New System.Windows.Forms.Label()
        Me.tpOpenOrderInfo = New System.Windows.Forms.TabPage()
        Me.lblctlOpenOrders = New System.Windows.Forms.Label()
        Me.tpHistOrderInfo = New System.Windows.Forms.TabPage()
        Me.lblctlHistOrders = New System.Windows.Forms.Label()
        Me.tpOpenPositionInfo = New System.Windows.Forms.TabPage()
        Me.lblctlOpenPositions = New System.Windows.Forms.Label()
        Me.tpHistPositionInfo = New System.Windows.Forms.TabPage()
        Me.lblctlHistPositions = New System.Windows.Forms.Label()
        Me.tpCashTransInfo = New System.Windows.Forms.TabPage()
        Me.lblctlCashTransactions = New System.Windows.Forms.Label()
        Me.tpEquityCurveInfo = New System.Windows.Forms.TabPage()
        Me.lblctlEquityCurve = New System.Windows.Forms.Label()
        Me.ttControlTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbAccount = New System.Windows.Forms.ComboBox()
        Me.fraAccount = New System.Windows.Forms.GroupBox()
        Me.lblNumberValue = New System.Windows.Forms.Label()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.tabBrokerAreas.SuspendLayout()
        Me.tpAccountInfo.SuspendLayout()
        Me.tpOpenOrderInfo.SuspendLayout()
        Me.tpHistOrderInfo.SuspendLayout()
        Me.tpOpenPositionInfo.SuspendLayout()
        Me.tpHistPositionInfo.SuspendLayout()
        Me.tpCashTransInfo.SuspendLayout()
        Me.tpEquityCurveInfo.SuspendLayout()
        Me.fraAccount.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabBrokerAreas
        '
        Me.tabBrokerAreas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.tabBrokerAreas.Controls.Add(Me.tpAccountInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpOpenOrderInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpHistOrderInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpOpenPositionInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpHistPositionInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpCashTransInfo)
        Me.tabBrokerAreas.Controls.Add(Me.tpEquityCurveInfo)
        Me.tabBrokerAreas.Location = New System.Drawing.Point(4, 52)
        Me.tabBrokerAreas.Name = "tabBrokerAreas"
        Me.tabBrokerAreas.Padding = New System.Drawing.Point(0, 0)
        Me.tabBrokerAreas.SelectedIndex = 0
        Me.tabBrokerAreas.Size = New System.Drawing.Size(720, 321)
        Me.tabBrokerAreas.TabIndex = 1
        '
        'tpAccountInfo
        '
        Me.tpAccountInfo.Controls.Add(Me.lblctlAccounts)
        Me.tpAccountInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpAccountInfo.Name = "tpAccountInfo"
        Me.tpAccountInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpAccountInfo.TabIndex = 3
        Me.tpAccountInfo.Text = "Accounts"
        '
        'lblctlAccounts
        '
        Me.lblctlAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlAccounts.Location = New System.Drawing.Point(0, 0)
        Me.lblctlAccounts.Name = "lblctlAccounts"
        Me.lblctlAccounts.Size = New System.Drawing.Size(712, 295)
        Me.lblctlAccounts.TabIndex = 0
        Me.lblctlAccounts.Text = "lblctlAccounts"
        Me.lblctlAccounts.Visible = False
        '
        'tpOpenOrderInfo
        '
        Me.tpOpenOrderInfo.Controls.Add(Me.lblctlOpenOrders)
        Me.tpOpenOrderInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpOpenOrderInfo.Name = "tpOpenOrderInfo"
        Me.tpOpenOrderInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpOpenOrderInfo.TabIndex = 1
        Me.tpOpenOrderInfo.Text = "Open Orders"
        '
        'lblctlOpenOrders
        '
        Me.lblctlOpenOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlOpenOrders.Location = New System.Drawing.Point(0, 0)
        Me.lblctlOpenOrders.Name = "lblctlOpenOrders"
        Me.lblctlOpenOrders.Size = New System.Drawing.Size(712, 295)
        Me.lblctlOpenOrders.TabIndex = 0
        Me.lblctlOpenOrders.Text = "lblctlOpenOrders"
        Me.lblctlOpenOrders.Visible = False
        '
        'tpHistOrderInfo
        '
        Me.tpHistOrderInfo.Controls.Add(Me.lblctlHistOrders)
        Me.tpHistOrderInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpHistOrderInfo.Name = "tpHistOrderInfo"
        Me.tpHistOrderInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpHistOrderInfo.TabIndex = 7
        Me.tpHistOrderInfo.Text = "Order History"
        '
        'lblctlHistOrders
        '
        Me.lblctlHistOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlHistOrders.Location = New System.Drawing.Point(0, 0)
        Me.lblctlHistOrders.Name = "lblctlHistOrders"
        Me.lblctlHistOrders.Size = New System.Drawing.Size(712, 295)
        Me.lblctlHistOrders.TabIndex = 1
        Me.lblctlHistOrders.Text = "lblctlHistOrders"
        Me.lblctlHistOrders.Visible = False
        '
        'tpOpenPositionInfo
        '
        Me.tpOpenPositionInfo.Controls.Add(Me.lblctlOpenPositions)
        Me.tpOpenPositionInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpOpenPositionInfo.Name = "tpOpenPositionInfo"
        Me.tpOpenPositionInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpOpenPositionInfo.TabIndex = 2
        Me.tpOpenPositionInfo.Text = "Open Positions"
        '
        'lblctlOpenPositions
        '
        Me.lblctlOpenPositions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlOpenPositions.Location = New System.Drawing.Point(0, 0)
        Me.lblctlOpenPositions.Name = "lblctlOpenPositions"
        Me.lblctlOpenPositions.Size = New System.Drawing.Size(712, 295)
        Me.lblctlOpenPositions.TabIndex = 0
        Me.lblctlOpenPositions.Text = "lblctlOpenPositions"
        Me.lblctlOpenPositions.Visible = False
        '
        'tpHistPositionInfo
        '
        Me.tpHistPositionInfo.Controls.Add(Me.lblctlHistPositions)
        Me.tpHistPositionInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpHistPositionInfo.Name = "tpHistPositionInfo"
        Me.tpHistPositionInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpHistPositionInfo.TabIndex = 5
        Me.tpHistPositionInfo.Text = "Position History"
        '
        'lblctlHistPositions
        '
        Me.lblctlHistPositions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlHistPositions.Location = New System.Drawing.Point(0, 0)
        Me.lblctlHistPositions.Name = "lblctlHistPositions"
        Me.lblctlHistPositions.Size = New System.Drawing.Size(712, 295)
        Me.lblctlHistPositions.TabIndex = 0
        Me.lblctlHistPositions.Text = "lblctlHistPositions"
        Me.lblctlHistPositions.Visible = False
        '
        'tpCashTransInfo
        '
        Me.tpCashTransInfo.Controls.Add(Me.lblctlCashTransactions)
        Me.tpCashTransInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpCashTransInfo.Name = "tpCashTransInfo"
        Me.tpCashTransInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpCashTransInfo.TabIndex = 6
        Me.tpCashTransInfo.Text = "Cash Transactions"
        '
        'lblctlCashTransactions
        '
        Me.lblctlCashTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlCashTransactions.Location = New System.Drawing.Point(0, 0)
        Me.lblctlCashTransactions.Name = "lblctlCashTransactions"
        Me.lblctlCashTransactions.Size = New System.Drawing.Size(712, 295)
        Me.lblctlCashTransactions.TabIndex = 1
        Me.lblctlCashTransactions.Text = "lblctlCashTransactions"
        Me.lblctlCashTransactions.Visible = False
        '
        'tpEquityCurveInfo
        '
        Me.tpEquityCurveInfo.Controls.Add(Me.lblctlEquityCurve)
        Me.tpEquityCurveInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpEquityCurveInfo.Name = "tpEquityCurveInfo"
        Me.tpEquityCurveInfo.Size = New System.Drawing.Size(712, 295)
        Me.tpEquityCurveInfo.TabIndex = 8
        Me.tpEquityCurveInfo.Text = "Equity Curve"
        Me.tpEquityCurveInfo.UseVisualStyleBackColor = True
        '
        'lblctlEquityCurve
        '
        Me.lblctlEquityCurve.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlEquityCurve.Location = New System.Drawing.Point(0, 0)
        Me.lblctlEquityCurve.Name = "lblctlEquityCurve"
        Me.lblctlEquityCurve.Size = New System.Drawing.Size(712, 295)
        Me.lblctlEquityCurve.TabIndex = 2
        Me.lblctlEquityCurve.Text = "lblctlEquityCurve"
        Me.lblctlEquityCurve.Visible = False
        '
        'cmbAccount
        '
        Me.cmbAccount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccount.Location = New System.Drawing.Point(80, 16)
        Me.cmbAccount.Name = "cmbAccount"
        Me.cmbAccount.Size = New System.Drawing.Size(184, 21)
        Me.cmbAccount.TabIndex = 1
        '
        'fraAccount
        '
        Me.fraAccount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAccount.Controls.Add(Me.lblNumberValue)
        Me.fraAccount.Controls.Add(Me.lblNumber)
        Me.fraAccount.Controls.Add(Me.lblAccount)
        Me.fraAccount.Controls.Add(Me.cmbAccount)
        Me.fraAccount.Location = New System.Drawing.Point(4, 4)
        Me.fraAccount.Name = "fraAccount"
        Me.fraAccount.Size = New System.Drawing.Size(720, 44)
        Me.fraAccount.TabIndex = 0
        Me.fraAccount.TabStop = False
        Me.fraAccount.Text = "Account"
        '
        'lblNumberValue
        '
        Me.lblNumberValue.Location = New System.Drawing.Point(392, 18)
        Me.lblNumberValue.Name = "lblNumberValue"
        Me.lblNumberValue.Size = New System.Drawing.Size(192, 16)
        Me.lblNumberValue.TabIndex = 3
        '
        'lblNumber
        '
        Me.lblNumber.Location = New System.Drawing.Point(324, 18)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(64, 16)
        Me.lblNumber.TabIndex = 2
        Me.lblNumber.Text = "Number:"
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(8, 18)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(68, 16)
        Me.lblAccount.TabIndex = 0
        Me.lblAccount.Text = "Name:"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(660, 378)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "&Close"
        '
        'frmBrokerManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(728, 405)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.fraAccount)
        Me.Controls.Add(Me.tabBrokerAreas)
        Me.MinimumSize = New System.Drawing.Size(720, 420)
        Me.Name = "frmBrokerManager"
        Me.Text = "Portfolio"
        Me.tabBrokerAreas.ResumeLayout(False)
        Me.tpAccountInfo.ResumeLayout(False)
        Me.tpOpenOrderInfo.ResumeLayout(False)
        Me.tpHistOrderInfo.ResumeLayout(False)
        Me.tpOpenPositionInfo.ResumeLayout(False)
        Me.tpHistPositionInfo.ResumeLayout(False)
        Me.tpCashTransInfo.ResumeLayout(False)
        Me.tpEquityCurveInfo.ResumeLayout(False)
        Me.fraAccount.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
