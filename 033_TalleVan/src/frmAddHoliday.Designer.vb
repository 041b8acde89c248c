Partial Class frmAddHoliday
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents chkPartial As System.Windows.Forms.CheckBox
	Public WithEvents txtEndTime As System.Windows.Forms.TextBox
	Public WithEvents txtStartTime As System.Windows.Forms.TextBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdAddHoliday As System.Windows.Forms.Button
	Public WithEvents txtStartDate As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents lblStartSession As System.Windows.Forms.Label
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents lblStartDate As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAddHoliday))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.chkPartial = New System.Windows.Forms.CheckBox
		Me.txtEndTime = New System.Windows.Forms.TextBox
		Me.txtStartTime = New System.Windows.Forms.TextBox
		Me.txtStartDate = New System.Windows.Forms.TextBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdAddHoliday = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.lblStartSession = New System.Windows.Forms.Label
		Me.lblInfo = New System.Windows.Forms.Label
		Me.lblStartDate = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.chkPartial.BackColor = System.Drawing.SystemColors.Control
		Me.chkPartial.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkPartial.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPartial.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkPartial.Location = New System.Drawing.Point(8, 64)
		Me.chkPartial.Name = "chkPartial"
		Me.chkPartial.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkPartial.Size = New System.Drawing.Size(153, 25)
		Me.chkPartial.TabIndex = 6
		Me.chkPartial.Text = "Holiday is partial."
		Me.ToolTip1.SetToolTip(Me.chkPartial, "Check if Holiday is Partial")
		Me.txtEndTime.AcceptsReturn = True
		Me.txtEndTime.AutoSize = False
		Me.txtEndTime.BackColor = System.Drawing.SystemColors.Window
		Me.txtEndTime.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtEndTime.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtEndTime.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtEndTime.Location = New System.Drawing.Point(120, 166)
		Me.txtEndTime.MaxLength = 0
		Me.txtEndTime.Name = "txtEndTime"
		Me.txtEndTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtEndTime.Size = New System.Drawing.Size(104, 21)
		Me.txtEndTime.TabIndex = 5
		Me.txtEndTime.Text = ""
		Me.ToolTip1.SetToolTip(Me.txtEndTime, "Session End Time")
		Me.txtStartTime.AcceptsReturn = True
		Me.txtStartTime.AutoSize = False
		Me.txtStartTime.BackColor = System.Drawing.SystemColors.Window
		Me.txtStartTime.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtStartTime.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtStartTime.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtStartTime.Location = New System.Drawing.Point(120, 134)
		Me.txtStartTime.MaxLength = 0
		Me.txtStartTime.Name = "txtStartTime"
		Me.txtStartTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtStartTime.Size = New System.Drawing.Size(104, 21)
		Me.txtStartTime.TabIndex = 4
		Me.txtStartTime.Text = ""
		Me.ToolTip1.SetToolTip(Me.txtStartTime, "Session Start Time")
		Me.txtStartDate.AcceptsReturn = True
		Me.txtStartDate.AutoSize = False
		Me.txtStartDate.BackColor = System.Drawing.SystemColors.Window
		Me.txtStartDate.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtStartDate.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtStartDate.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtStartDate.Location = New System.Drawing.Point(120, 22)
		Me.txtStartDate.MaxLength = 0
		Me.txtStartDate.Name = "txtStartDate"
		Me.txtStartDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtStartDate.Size = New System.Drawing.Size(104, 21)
		Me.txtStartDate.TabIndex = 0
		Me.txtStartDate.Text = ""
		Me.ToolTip1.SetToolTip(Me.txtStartDate, "Holiday Base Date")
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(144, 208)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Close"
		Me.cmdAddHoliday.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddHoliday.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddHoliday.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddHoliday.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddHoliday.Location = New System.Drawing.Point(48, 208)
		Me.cmdAddHoliday.Name = "cmdAddHoliday"
		Me.cmdAddHoliday.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddHoliday.Size = New System.Drawing.Size(81, 25)
		Me.cmdAddHoliday.TabIndex = 1
		Me.cmdAddHoliday.Text = "&Add Holiday"
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(8, 168)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(104, 17)
		Me.Label1.TabIndex = 9
		Me.Label1.Text = "Session End Time:"
		Me.lblStartSession.BackColor = System.Drawing.SystemColors.Control
		Me.lblStartSession.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStartSession.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStartSession.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStartSession.Location = New System.Drawing.Point(8, 136)
		Me.lblStartSession.Name = "lblStartSession"
		Me.lblStartSession.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStartSession.Size = New System.Drawing.Size(104, 17)
		Me.lblStartSession.TabIndex = 8
		Me.lblStartSession.Text = "Session Start Time:"
		Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.Location = New System.Drawing.Point(8, 104)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(224, 17)
		Me.lblInfo.TabIndex = 7
		Me.lblInfo.Text = "Enter the start and end session times below:"
		Me.lblStartDate.BackColor = System.Drawing.SystemColors.Control
		Me.lblStartDate.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStartDate.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStartDate.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStartDate.Location = New System.Drawing.Point(8, 24)
		Me.lblStartDate.Name = "lblStartDate"
		Me.lblStartDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStartDate.Size = New System.Drawing.Size(81, 17)
		Me.lblStartDate.TabIndex = 3
		Me.lblStartDate.Text = "Holiday Date:"
		Me.AcceptButton = Me.cmdAddHoliday
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(234, 241)
		Me.Controls.Add(chkPartial)
		Me.Controls.Add(txtEndTime)
		Me.Controls.Add(txtStartTime)
		Me.Controls.Add(cmdCancel)
		Me.Controls.Add(cmdAddHoliday)
		Me.Controls.Add(txtStartDate)
		Me.Controls.Add(Label1)
		Me.Controls.Add(lblStartSession)
		Me.Controls.Add(lblInfo)
		Me.Controls.Add(lblStartDate)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmAddHoliday"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Add Holiday"
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class
