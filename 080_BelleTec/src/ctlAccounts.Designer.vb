Partial Friend Class ctlAccounts
    Inherits CallaRo.ctlBase

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tdbAccount As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdAddAccount As System.Windows.Forms.Button
    Friend WithEvents cmdEditAccount As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAccount As System.Windows.Forms.Button
    Friend WithEvents cmdImportAccount As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tdbAccount = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdAddAccount = New System.Windows.Forms.Button()
        Me.cmdEditAccount = New System.Windows.Forms.Button()
        Me.cmdDeleteAccount = New System.Windows.Forms.Button()
        Me.cmdImportAccount = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.tdbAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbAccount
        '
        Me.tdbAccount.AllowColMove = False
        Me.tdbAccount.AllowColSelect = False
        Me.tdbAccount.AllowRowSelect = False
        Me.tdbAccount.AllowSort = False
        Me.tdbAccount.AllowUpdate = False
        Me.tdbAccount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbAccount.ExtendRightColumn = True
        Me.tdbAccount.Location = New System.Drawing.Point(2, 4)
        Me.tdbAccount.Name = "tdbAccount"
        Me.tdbAccount.RecordSelectors = False
        Me.tdbAccount.Size = New System.Drawing.Size(572, 282)
        Me.tdbAccount.TabIndex = 2
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddAccount.Location = New System.Drawing.Point(578, 4)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdAddAccount.TabIndex = 9
        Me.cmdAddAccount.Text = "&Add Account"
        '
        'cmdEditAccount
        '
        Me.cmdEditAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditAccount.Location = New System.Drawing.Point(578, 32)
        Me.cmdEditAccount.Name = "cmdEditAccount"
        Me.cmdEditAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdEditAccount.TabIndex = 10
        Me.cmdEditAccount.Text = "&Edit Account"
        '
        'cmdDeleteAccount
        '
        Me.cmdDeleteAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteAccount.Location = New System.Drawing.Point(578, 60)
        Me.cmdDeleteAccount.Name = "cmdDeleteAccount"
        Me.cmdDeleteAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdDeleteAccount.TabIndex = 11
        Me.cmdDeleteAccount.Text = "&Delete Account"
        '
        'cmdImportAccount
        '
        Me.cmdImportAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdImportAccount.Location = New System.Drawing.Point(578, 88)
        Me.cmdImportAccount.Name = "cmdImportAccount"
        Me.cmdImportAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdImportAccount.TabIndex = 12
        Me.cmdImportAccount.Text = "&Import"
        '
        'ctlAccounts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.cmdImportAccount)
        Me.Controls.Add(Me.cmdDeleteAccount)
        Me.Controls.Add(Me.cmdEditAccount)
        Me.Controls.Add(Me.cmdAddAccount)
        Me.Controls.Add(Me.tdbAccount)
        Me.Name = "ctlAccounts"
        Me.Size = New System.Drawing.Size(676, 288)
        CType(Me.tdbAccount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
