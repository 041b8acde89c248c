Partial Class frmProxySettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblProxyHost As System.Windows.Forms.Label
    Friend WithEvents lblProxyPassword As System.Windows.Forms.Label
    Friend WithEvents lblProxyPort As System.Windows.Forms.Label
    Friend WithEvents lblProxyType As System.Windows.Forms.Label
    Friend WithEvents lblProxyUserID As System.Windows.Forms.Label
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyHost As System.Windows.Forms.TextBox
    Friend WithEvents cmbProxyType As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmProxySettings))
        Me.lblProxyHost = New System.Windows.Forms.Label()
        Me.lblProxyPassword = New System.Windows.Forms.Label()
        Me.lblProxyPort = New System.Windows.Forms.Label()
        Me.lblProxyType = New System.Windows.Forms.Label()
        Me.lblProxyUserID = New System.Windows.Forms.Label()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.txtProxyPassword = New System.Windows.Forms.TextBox()
        Me.txtProxyUserID = New System.Windows.Forms.TextBox()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.txtProxyHost = New System.Windows.Forms.TextBox()
        Me.cmbProxyType = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblProxyHost
        '
        Me.lblProxyHost.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProxyHost.Location = New System.Drawing.Point(20, 32)
        Me.lblProxyHost.Name = "lblProxyHost"
        Me.lblProxyHost.Size = New System.Drawing.Size(140, 16)
        Me.lblProxyHost.TabIndex = 1
        Me.lblProxyHost.Text = "Proxy Host:"
        '
        'lblProxyPassword
        '
        Me.lblProxyPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProxyPassword.Location = New System.Drawing.Point(20, 128)
        Me.lblProxyPassword.Name = "lblProxyPassword"
        Me.lblProxyPassword.Size = New System.Drawing.Size(140, 16)
        Me.lblProxyPassword.TabIndex = 9
        Me.lblProxyPassword.Text = "Proxy Password:"
        '
        'lblProxyPort
        '
        Me.lblProxyPort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProxyPort.Location = New System.Drawing.Point(20, 56)
        Me.lblProxyPort.Name = "lblProxyPort"
        Me.lblProxyPort.Size = New System.Drawing.Size(140, 16)
        Me.lblProxyPort.TabIndex = 3
        Me.lblProxyPort.Text = "Proxy Port:"
        '
        'lblProxyType
        '
        Me.lblProxyType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProxyType.Location = New System.Drawing.Point(20, 80)
        Me.lblProxyType.Name = "lblProxyType"
        Me.lblProxyType.Size = New System.Drawing.Size(140, 16)
        Me.lblProxyType.TabIndex = 5
        Me.lblProxyType.Text = "Proxy Type:"
        '
        'lblProxyUserID
        '
        Me.lblProxyUserID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProxyUserID.Location = New System.Drawing.Point(20, 104)
        Me.lblProxyUserID.Name = "lblProxyUserID"
        Me.lblProxyUserID.Size = New System.Drawing.Size(140, 16)
        Me.lblProxyUserID.TabIndex = 7
        Me.lblProxyUserID.Text = "Proxy User ID:"
        '
        'chkEnabled
        '
        Me.chkEnabled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEnabled.Location = New System.Drawing.Point(4, 8)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(296, 16)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "&Enable Proxy"
        '
        'txtProxyPassword
        '
        Me.txtProxyPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyPassword.Enabled = False
        Me.txtProxyPassword.Location = New System.Drawing.Point(164, 124)
        Me.txtProxyPassword.MaxLength = 255
        Me.txtProxyPassword.Name = "txtProxyPassword"
        Me.txtProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPassword.Size = New System.Drawing.Size(136, 20)
        Me.txtProxyPassword.TabIndex = 10
        Me.txtProxyPassword.Text = ""
        '
        'txtProxyUserID
        '
        Me.txtProxyUserID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyUserID.Enabled = False
        Me.txtProxyUserID.Location = New System.Drawing.Point(164, 100)
        Me.txtProxyUserID.MaxLength = 255
        Me.txtProxyUserID.Name = "txtProxyUserID"
        Me.txtProxyUserID.Size = New System.Drawing.Size(136, 20)
        Me.txtProxyUserID.TabIndex = 8
        Me.txtProxyUserID.Text = ""
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyPort.Enabled = False
        Me.txtProxyPort.Location = New System.Drawing.Point(164, 52)
        Me.txtProxyPort.MaxLength = 6
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(136, 20)
        Me.txtProxyPort.TabIndex = 4
        Me.txtProxyPort.Text = ""
        '
        'txtProxyHost
        '
        Me.txtProxyHost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyHost.Enabled = False
        Me.txtProxyHost.Location = New System.Drawing.Point(164, 28)
        Me.txtProxyHost.MaxLength = 255
        Me.txtProxyHost.Name = "txtProxyHost"
        Me.txtProxyHost.Size = New System.Drawing.Size(136, 20)
        Me.txtProxyHost.TabIndex = 2
        Me.txtProxyHost.Text = ""
        '
        'cmbProxyType
        '
        Me.cmbProxyType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbProxyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProxyType.Enabled = False
        Me.cmbProxyType.Location = New System.Drawing.Point(164, 76)
        Me.cmbProxyType.Name = "cmbProxyType"
        Me.cmbProxyType.Size = New System.Drawing.Size(136, 21)
        Me.cmbProxyType.TabIndex = 6
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(164, 150)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(236, 150)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "&OK"
        '
        'frmProxySettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(304, 175)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmbProxyType)
        Me.Controls.Add(Me.txtProxyHost)
        Me.Controls.Add(Me.txtProxyPort)
        Me.Controls.Add(Me.txtProxyUserID)
        Me.Controls.Add(Me.txtProxyPassword)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.lblProxyUserID)
        Me.Controls.Add(Me.lblProxyType)
        Me.Controls.Add(Me.lblProxyPort)
        Me.Controls.Add(Me.lblProxyPassword)
        Me.Controls.Add(Me.lblProxyHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProxySettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Proxy Settings"
        Me.ResumeLayout(False)

    End Sub

End Class
