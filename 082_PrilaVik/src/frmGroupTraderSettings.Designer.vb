Partial Class frmGroupTraderSettings
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents tabSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabGroups As System.Windows.Forms.TabPage
    Friend WithEvents tabETFs As System.Windows.Forms.TabPage
    Friend WithEvents lblctlGroupSettings As System.Windows.Forms.Label
    Friend WithEvents lblctlETFSettings As System.Windows.Forms.Label
    Friend WithEvents cmdExportETFs As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGroupTraderSettings))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tabSettings = New System.Windows.Forms.TabControl()
        Me.tabGroups = New System.Windows.Forms.TabPage()
        Me.lblctlGroupSettings = New System.Windows.Forms.Label()
        Me.tabETFs = New System.Windows.Forms.TabPage()
        Me.lblctlETFSettings = New System.Windows.Forms.Label()
        Me.cmdExportETFs = New System.Windows.Forms.Button()
        Me.tabSettings.SuspendLayout()
        Me.tabGroups.SuspendLayout()
        Me.tabETFs.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(231, 367)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 24)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(323, 367)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Cancel"
        '
        'tabSettings
        '
        Me.tabSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSettings.Controls.Add(Me.tabGroups)
        Me.tabSettings.Controls.Add(Me.tabETFs)
        Me.tabSettings.Location = New System.Drawing.Point(3, 3)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.SelectedIndex = 0
        Me.tabSettings.Size = New System.Drawing.Size(406, 360)
        Me.tabSettings.TabIndex = 14
        '
        'tabGroups
        '
        Me.tabGroups.Controls.Add(Me.lblctlGroupSettings)
        Me.tabGroups.Location = New System.Drawing.Point(4, 22)
        Me.tabGroups.Name = "tabGroups"
        Me.tabGroups.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGroups.Size = New System.Drawing.Size(398, 334)
        Me.tabGroups.TabIndex = 0
        Me.tabGroups.Text = "Groups"
        Me.tabGroups.UseVisualStyleBackColor = True
        '
        'lblctlGroupSettings
        '
        Me.lblctlGroupSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlGroupSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblctlGroupSettings.Name = "lblctlGroupSettings"
        Me.lblctlGroupSettings.Size = New System.Drawing.Size(392, 331)
        Me.lblctlGroupSettings.TabIndex = 6
        Me.lblctlGroupSettings.Text = "lblctlGroupSettings"
        Me.lblctlGroupSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlGroupSettings.Visible = False
        '
        'tabETFs
        '
        Me.tabETFs.Controls.Add(Me.lblctlETFSettings)
        Me.tabETFs.Location = New System.Drawing.Point(4, 22)
        Me.tabETFs.Name = "tabETFs"
        Me.tabETFs.Padding = New System.Windows.Forms.Padding(3)
        Me.tabETFs.Size = New System.Drawing.Size(398, 334)
        Me.tabETFs.TabIndex = 1
        Me.tabETFs.Text = "ETFs"
        Me.tabETFs.UseVisualStyleBackColor = True
        '
        'lblctlETFSettings
        '
        Me.lblctlETFSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlETFSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblctlETFSettings.Name = "lblctlETFSettings"
        Me.lblctlETFSettings.Size = New System.Drawing.Size(398, 334)
        Me.lblctlETFSettings.TabIndex = 7
        Me.lblctlETFSettings.Text = "lblctlETFSettings"
        Me.lblctlETFSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlETFSettings.Visible = False
        '
        'cmdExportETFs
        '
        Me.cmdExportETFs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdExportETFs.Location = New System.Drawing.Point(8, 367)
        Me.cmdExportETFs.Name = "cmdExportETFs"
        Me.cmdExportETFs.Size = New System.Drawing.Size(122, 24)
        Me.cmdExportETFs.TabIndex = 15
        Me.cmdExportETFs.Text = "Export Groups/ETFs"
        Me.cmdExportETFs.UseVisualStyleBackColor = True
        '
        'frmGroupTraderSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(410, 395)
        Me.Controls.Add(Me.cmdExportETFs)
        Me.Controls.Add(Me.tabSettings)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroupTraderSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Group Trader Settings"
        Me.tabSettings.ResumeLayout(False)
        Me.tabGroups.ResumeLayout(False)
        Me.tabETFs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
