Partial Class frmGAReset
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkDeleteKBs As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteSamples As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkDeleteKBs = New System.Windows.Forms.CheckBox
        Me.chkDeleteSamples = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'chkDeleteKBs
        '
        Me.chkDeleteKBs.Location = New System.Drawing.Point(12, 12)
        Me.chkDeleteKBs.Name = "chkDeleteKBs"
        Me.chkDeleteKBs.Size = New System.Drawing.Size(260, 20)
        Me.chkDeleteKBs.TabIndex = 0
        Me.chkDeleteKBs.Text = "Delete the knowledge bases (rules)"
        '
        'chkDeleteSamples
        '
        Me.chkDeleteSamples.Location = New System.Drawing.Point(12, 38)
        Me.chkDeleteSamples.Name = "chkDeleteSamples"
        Me.chkDeleteSamples.Size = New System.Drawing.Size(260, 20)
        Me.chkDeleteSamples.TabIndex = 1
        Me.chkDeleteSamples.Text = "Delete the collected samples"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(116, 70)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(197, 70)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'frmGAReset
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(284, 105)
        Me.Controls.Add(Me.chkDeleteKBs)
        Me.Controls.Add(Me.chkDeleteSamples)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGAReset"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Reset"
        Me.ResumeLayout(False)
    End Sub

End Class
