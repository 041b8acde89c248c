<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCash
    Inherits CallaRo.frmBase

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
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblAmount As System.Windows.Forms.Label
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents lblMemo As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents fraType As System.Windows.Forms.GroupBox
    Friend WithEvents optDeposit As System.Windows.Forms.RadioButton
    Friend WithEvents optWithdrawal As System.Windows.Forms.RadioButton
    Friend WithEvents optFee As System.Windows.Forms.RadioButton
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents fraDetails As System.Windows.Forms.GroupBox
    Private WithEvents txtAmount As System.Windows.Forms.TextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblAmount = New System.Windows.Forms.Label
        Me.fraDetails = New System.Windows.Forms.GroupBox
        Me.txtAmount = New System.Windows.Forms.TextBox
        Me.txtMemo = New System.Windows.Forms.TextBox
        Me.lblMemo = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.fraType = New System.Windows.Forms.GroupBox
        Me.optFee = New System.Windows.Forms.RadioButton
        Me.optWithdrawal = New System.Windows.Forms.RadioButton
        Me.optDeposit = New System.Windows.Forms.RadioButton
        Me.fraDetails.SuspendLayout()
        Me.fraType.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAmount
        '
        Me.lblAmount.Location = New System.Drawing.Point(8, 18)
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Size = New System.Drawing.Size(48, 16)
        Me.lblAmount.TabIndex = 0
        Me.lblAmount.Text = "Amount:"
        '
        'fraDetails
        '
        Me.fraDetails.Controls.Add(Me.txtAmount)
        Me.fraDetails.Controls.Add(Me.lblAmount)
        Me.fraDetails.Controls.Add(Me.txtMemo)
        Me.fraDetails.Controls.Add(Me.lblMemo)
        Me.fraDetails.Controls.Add(Me.lblDate)
        Me.fraDetails.Controls.Add(Me.txtDate)
        Me.fraDetails.Location = New System.Drawing.Point(4, 48)
        Me.fraDetails.Name = "fraDetails"
        Me.fraDetails.Size = New System.Drawing.Size(203, 100)
        Me.fraDetails.TabIndex = 1
        Me.fraDetails.TabStop = False
        Me.fraDetails.Text = "Transaction Details"
        '
        'txtAmount
        '
        Me.txtAmount.Location = New System.Drawing.Point(64, 16)
        Me.txtAmount.MaxLength = 15
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.Size = New System.Drawing.Size(132, 20)
        Me.txtAmount.TabIndex = 6
        Me.txtAmount.Text = ""
        '
        'txtMemo
        '
        Me.txtMemo.Location = New System.Drawing.Point(64, 72)
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.Size = New System.Drawing.Size(132, 20)
        Me.txtMemo.TabIndex = 5
        Me.txtMemo.Text = ""
        '
        'lblMemo
        '
        Me.lblMemo.Location = New System.Drawing.Point(8, 74)
        Me.lblMemo.Name = "lblMemo"
        Me.lblMemo.Size = New System.Drawing.Size(48, 16)
        Me.lblMemo.TabIndex = 4
        Me.lblMemo.Text = "Memo:"
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(8, 46)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(48, 16)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Date:"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(64, 44)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(132, 20)
        Me.txtDate.TabIndex = 3
        Me.txtDate.Text = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(70, 152)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(142, 152)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdOk.TabIndex = 3
        Me.cmdOk.Text = "&OK"
        '
        'fraType
        '
        Me.fraType.Controls.Add(Me.optFee)
        Me.fraType.Controls.Add(Me.optWithdrawal)
        Me.fraType.Controls.Add(Me.optDeposit)
        Me.fraType.Location = New System.Drawing.Point(4, 0)
        Me.fraType.Name = "fraType"
        Me.fraType.Size = New System.Drawing.Size(203, 44)
        Me.fraType.TabIndex = 0
        Me.fraType.TabStop = False
        Me.fraType.Text = "Transaction Type"
        '
        'optFee
        '
        Me.optFee.Location = New System.Drawing.Point(156, 20)
        Me.optFee.Name = "optFee"
        Me.optFee.Size = New System.Drawing.Size(44, 20)
        Me.optFee.TabIndex = 2
        Me.optFee.Text = "Fee"
        '
        'optWithdrawal
        '
        Me.optWithdrawal.Location = New System.Drawing.Point(76, 20)
        Me.optWithdrawal.Name = "optWithdrawal"
        Me.optWithdrawal.Size = New System.Drawing.Size(80, 20)
        Me.optWithdrawal.TabIndex = 1
        Me.optWithdrawal.Text = "Withdrawal"
        '
        'optDeposit
        '
        Me.optDeposit.Location = New System.Drawing.Point(8, 20)
        Me.optDeposit.Name = "optDeposit"
        Me.optDeposit.Size = New System.Drawing.Size(64, 20)
        Me.optDeposit.TabIndex = 0
        Me.optDeposit.Text = "Deposit"
        '
        'frmCash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(210, 179)
        Me.Controls.Add(Me.fraType)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmCash"
        Me.Text = "Cash Transaction"
        Me.fraDetails.ResumeLayout(False)
        Me.fraType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
