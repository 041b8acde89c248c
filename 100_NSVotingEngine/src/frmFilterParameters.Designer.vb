Partial Class frmFilterParameters
    Inherits CallaRo.frmBase
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents txtName As System.Windows.Forms.TextBox
	Friend WithEvents lblMinValue As System.Windows.Forms.Label
	Friend WithEvents txtMinValue As System.Windows.Forms.TextBox
	Friend WithEvents lblMaxValue As System.Windows.Forms.Label
	Friend WithEvents txtMaxValue As System.Windows.Forms.TextBox
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblIncrement As System.Windows.Forms.Label
    Friend WithEvents txtIncrement As System.Windows.Forms.TextBox
    Friend WithEvents lblDefault As System.Windows.Forms.Label
    Friend WithEvents txtDefault As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblMinValue = New System.Windows.Forms.Label()
        Me.txtMinValue = New System.Windows.Forms.TextBox()
        Me.lblIncrement = New System.Windows.Forms.Label()
        Me.txtIncrement = New System.Windows.Forms.TextBox()
        Me.lblMaxValue = New System.Windows.Forms.Label()
        Me.txtMaxValue = New System.Windows.Forms.TextBox()
        Me.lblDefault = New System.Windows.Forms.Label()
        Me.txtDefault = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(72, 153)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(54, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(133, 153)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(54, 23)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "&OK"
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(7, 14)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(60, 15)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Parameter"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(73, 14)
        Me.txtName.MaxLength = 30
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(114, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "Period"
        Me.txtName.WordWrap = False
        '
        'lblMinValue
        '
        Me.lblMinValue.Location = New System.Drawing.Point(7, 42)
        Me.lblMinValue.Name = "lblMinValue"
        Me.lblMinValue.Size = New System.Drawing.Size(60, 15)
        Me.lblMinValue.TabIndex = 2
        Me.lblMinValue.Text = "Min Value"
        '
        'txtMinValue
        '
        Me.txtMinValue.Location = New System.Drawing.Point(73, 42)
        Me.txtMinValue.Name = "txtMinValue"
        Me.txtMinValue.Size = New System.Drawing.Size(54, 20)
        Me.txtMinValue.TabIndex = 3
        Me.txtMinValue.Text = "6"
        '
        'lblIncrement
        '
        Me.lblIncrement.Location = New System.Drawing.Point(7, 97)
        Me.lblIncrement.Name = "lblIncrement"
        Me.lblIncrement.Size = New System.Drawing.Size(60, 16)
        Me.lblIncrement.TabIndex = 6
        Me.lblIncrement.Text = "Increment"
        '
        'txtIncrement
        '
        Me.txtIncrement.Location = New System.Drawing.Point(73, 97)
        Me.txtIncrement.Name = "txtIncrement"
        Me.txtIncrement.Size = New System.Drawing.Size(54, 20)
        Me.txtIncrement.TabIndex = 7
        Me.txtIncrement.Text = "4"
        '
        'lblMaxValue
        '
        Me.lblMaxValue.Location = New System.Drawing.Point(7, 69)
        Me.lblMaxValue.Name = "lblMaxValue"
        Me.lblMaxValue.Size = New System.Drawing.Size(60, 16)
        Me.lblMaxValue.TabIndex = 4
        Me.lblMaxValue.Text = "Max Value"
        '
        'txtMaxValue
        '
        Me.txtMaxValue.Location = New System.Drawing.Point(73, 69)
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.txtMaxValue.Size = New System.Drawing.Size(54, 20)
        Me.txtMaxValue.TabIndex = 5
        Me.txtMaxValue.Text = "22"
        '
        'lblDefault
        '
        Me.lblDefault.Location = New System.Drawing.Point(7, 125)
        Me.lblDefault.Name = "lblDefault"
        Me.lblDefault.Size = New System.Drawing.Size(60, 15)
        Me.lblDefault.TabIndex = 8
        Me.lblDefault.Text = "Default"
        '
        'txtDefault
        '
        Me.txtDefault.Location = New System.Drawing.Point(73, 125)
        Me.txtDefault.Name = "txtDefault"
        Me.txtDefault.Size = New System.Drawing.Size(54, 20)
        Me.txtDefault.TabIndex = 9
        Me.txtDefault.Text = "14"
        '
        'frmFilterParameters
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(193, 180)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtMinValue)
        Me.Controls.Add(Me.txtIncrement)
        Me.Controls.Add(Me.txtMaxValue)
        Me.Controls.Add(Me.txtDefault)
        Me.Controls.Add(Me.lblMinValue)
        Me.Controls.Add(Me.lblIncrement)
        Me.Controls.Add(Me.lblMaxValue)
        Me.Controls.Add(Me.lblDefault)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(400, 400)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilterParameters"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Filter Parameters"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
