<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClosePosition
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents lblMemo As System.Windows.Forms.Label
    Friend WithEvents txtExitPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblExitPrice As System.Windows.Forms.Label
    Friend WithEvents txtExitDate As System.Windows.Forms.TextBox
    Friend WithEvents lblExitDate As System.Windows.Forms.Label
    Friend WithEvents fraPositionDetails As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.txtMemo = New System.Windows.Forms.TextBox()
        Me.lblMemo = New System.Windows.Forms.Label()
        Me.txtExitPrice = New System.Windows.Forms.TextBox()
        Me.lblExitPrice = New System.Windows.Forms.Label()
        Me.txtExitDate = New System.Windows.Forms.TextBox()
        Me.lblExitDate = New System.Windows.Forms.Label()
        Me.fraPositionDetails = New System.Windows.Forms.GroupBox()
        Me.fraPositionDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(76, 103)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(146, 103)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "&OK"
        '
        'txtMemo
        '
        Me.txtMemo.Location = New System.Drawing.Point(76, 68)
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.Size = New System.Drawing.Size(128, 20)
        Me.txtMemo.TabIndex = 11
        Me.txtMemo.Text = ""
        '
        'lblMemo
        '
        Me.lblMemo.Location = New System.Drawing.Point(8, 70)
        Me.lblMemo.Name = "lblMemo"
        Me.lblMemo.Size = New System.Drawing.Size(64, 16)
        Me.lblMemo.TabIndex = 10
        Me.lblMemo.Text = "Memo:"
        '
        'txtExitPrice
        '
        Me.txtExitPrice.Location = New System.Drawing.Point(76, 44)
        Me.txtExitPrice.MaxLength = 15
        Me.txtExitPrice.Name = "txtExitPrice"
        Me.txtExitPrice.Size = New System.Drawing.Size(68, 20)
        Me.txtExitPrice.TabIndex = 7
        Me.txtExitPrice.Text = ""
        '
        'lblExitPrice
        '
        Me.lblExitPrice.Location = New System.Drawing.Point(8, 46)
        Me.lblExitPrice.Name = "lblExitPrice"
        Me.lblExitPrice.Size = New System.Drawing.Size(64, 16)
        Me.lblExitPrice.TabIndex = 6
        Me.lblExitPrice.Text = "Exit Price:"
        '
        'txtExitDate
        '
        Me.txtExitDate.Location = New System.Drawing.Point(76, 20)
        Me.txtExitDate.Name = "txtExitDate"
        Me.txtExitDate.Size = New System.Drawing.Size(128, 20)
        Me.txtExitDate.TabIndex = 5
        Me.txtExitDate.Text = ""
        '
        'lblExitDate
        '
        Me.lblExitDate.Location = New System.Drawing.Point(8, 22)
        Me.lblExitDate.Name = "lblExitDate"
        Me.lblExitDate.Size = New System.Drawing.Size(64, 16)
        Me.lblExitDate.TabIndex = 4
        Me.lblExitDate.Text = "Exit Date:"
        '
        'fraPositionDetails
        '
        Me.fraPositionDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPositionDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtMemo, Me.lblMemo, Me.txtExitPrice, Me.lblExitPrice, Me.txtExitDate, Me.lblExitDate})
        Me.fraPositionDetails.Location = New System.Drawing.Point(4, 4)
        Me.fraPositionDetails.Name = "fraPositionDetails"
        Me.fraPositionDetails.Size = New System.Drawing.Size(207, 96)
        Me.fraPositionDetails.TabIndex = 1
        Me.fraPositionDetails.TabStop = False
        Me.fraPositionDetails.Text = "Position Details"
        '
        'frmClosePosition
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(214, 131)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.fraPositionDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmClosePosition"
        Me.Text = "Close Position"
        Me.fraPositionDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
