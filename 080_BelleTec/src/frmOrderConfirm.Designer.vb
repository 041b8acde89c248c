<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrderConfirm
#Region "VB Upgrade Designer Code"
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents lblFill As System.Windows.Forms.Label
    Friend WithEvents txtFillPrice As System.Windows.Forms.TextBox
	Friend WithEvents fraConfirmDetails As System.Windows.Forms.GroupBox
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdConfirm As System.Windows.Forms.Button
	Friend WithEvents lblConfirmSymbol As System.Windows.Forms.Label
	Friend WithEvents ttMain As System.Windows.Forms.ToolTip
	Friend WithEvents lblFillDate As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Me.lblFillDate = New System.Windows.Forms.Label
Me.txtDate = New System.Windows.Forms.TextBox
Me.lblSymbol = New System.Windows.Forms.Label
Me.lblFill = New System.Windows.Forms.Label
Me.txtFillPrice = New System.Windows.Forms.TextBox
Me.fraConfirmDetails = New System.Windows.Forms.GroupBox
Me.lblConfirmSymbol = New System.Windows.Forms.Label
Me.cmdCancel = New System.Windows.Forms.Button
Me.cmdConfirm = New System.Windows.Forms.Button
Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
Me.fraConfirmDetails.SuspendLayout()
Me.SuspendLayout()
'
'lblFillDate
'
Me.lblFillDate.Location = New System.Drawing.Point(4, 44)
Me.lblFillDate.Name = "lblFillDate"
Me.lblFillDate.Size = New System.Drawing.Size(52, 16)
Me.lblFillDate.TabIndex = 12
Me.lblFillDate.Text = "Fill Date:"
'
'txtDate
'
Me.txtDate.Location = New System.Drawing.Point(60, 40)
Me.txtDate.Name = "txtDate"
Me.txtDate.Size = New System.Drawing.Size(128, 20)
Me.txtDate.TabIndex = 0
Me.txtDate.Text = ""
'
'lblSymbol
'
Me.lblSymbol.Location = New System.Drawing.Point(4, 20)
Me.lblSymbol.Name = "lblSymbol"
Me.lblSymbol.Size = New System.Drawing.Size(52, 16)
Me.lblSymbol.TabIndex = 10
Me.lblSymbol.Text = "Symbol:"
'
'lblFill
'
Me.lblFill.Location = New System.Drawing.Point(4, 68)
Me.lblFill.Name = "lblFill"
Me.lblFill.Size = New System.Drawing.Size(52, 16)
Me.lblFill.TabIndex = 14
Me.lblFill.Text = "Fill Price:"
'
'txtFillPrice
'
Me.txtFillPrice.Location = New System.Drawing.Point(60, 64)
Me.txtFillPrice.MaxLength = 15
Me.txtFillPrice.Name = "txtFillPrice"
Me.txtFillPrice.Size = New System.Drawing.Size(64, 20)
Me.txtFillPrice.TabIndex = 1
Me.txtFillPrice.Text = ""
'
'fraConfirmDetails
'
Me.fraConfirmDetails.Controls.Add(Me.lblConfirmSymbol)
Me.fraConfirmDetails.Controls.Add(Me.lblFillDate)
Me.fraConfirmDetails.Controls.Add(Me.txtFillPrice)
Me.fraConfirmDetails.Controls.Add(Me.lblFill)
Me.fraConfirmDetails.Controls.Add(Me.lblSymbol)
Me.fraConfirmDetails.Controls.Add(Me.txtDate)
Me.fraConfirmDetails.Location = New System.Drawing.Point(4, 4)
Me.fraConfirmDetails.Name = "fraConfirmDetails"
Me.fraConfirmDetails.Size = New System.Drawing.Size(192, 88)
Me.fraConfirmDetails.TabIndex = 16
Me.fraConfirmDetails.TabStop = False
Me.fraConfirmDetails.Text = "Confirm Order Details"
'
'lblConfirmSymbol
'
Me.lblConfirmSymbol.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblConfirmSymbol.Location = New System.Drawing.Point(60, 20)
Me.lblConfirmSymbol.Name = "lblConfirmSymbol"
Me.lblConfirmSymbol.Size = New System.Drawing.Size(124, 16)
Me.lblConfirmSymbol.TabIndex = 16
'
'cmdCancel
'
Me.cmdCancel.Location = New System.Drawing.Point(61, 96)
Me.cmdCancel.Name = "cmdCancel"
Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
Me.cmdCancel.TabIndex = 2
Me.cmdCancel.Text = "Cancel"
'
'cmdConfirm
'
Me.cmdConfirm.Location = New System.Drawing.Point(131, 96)
Me.cmdConfirm.Name = "cmdConfirm"
Me.cmdConfirm.Size = New System.Drawing.Size(64, 24)
Me.cmdConfirm.TabIndex = 3
Me.cmdConfirm.Text = "Confirm"
'
'frmOrderConfirm
'
Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
Me.ClientSize = New System.Drawing.Size(199, 124)
Me.Controls.Add(Me.cmdConfirm)
Me.Controls.Add(Me.cmdCancel)
Me.Controls.Add(Me.fraConfirmDetails)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.MaximizeBox = False
Me.Name = "frmOrderConfirm"
Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
Me.Text = "Confirm Order"
Me.fraConfirmDetails.ResumeLayout(False)
Me.ResumeLayout(False)

	End Sub
End Class
