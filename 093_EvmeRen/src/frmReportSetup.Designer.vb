Partial Class frmReportSetup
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

    Friend WithEvents lblTimeframe As System.Windows.Forms.Label
    Friend WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents lblReport As System.Windows.Forms.Label
    Friend WithEvents cmbReport As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTimeframe = New System.Windows.Forms.Label
        Me.cmbTimeframe = New System.Windows.Forms.ComboBox
        Me.lblReport = New System.Windows.Forms.Label
        Me.cmbReport = New System.Windows.Forms.ComboBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblTimeframe
        '
        Me.lblTimeframe.Location = New System.Drawing.Point(12, 15)
        Me.lblTimeframe.Name = "lblTimeframe"
        Me.lblTimeframe.Size = New System.Drawing.Size(80, 16)
        Me.lblTimeframe.Text = "Timeframe:"
        '
        'cmbTimeframe
        '
        Me.cmbTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimeframe.Location = New System.Drawing.Point(96, 12)
        Me.cmbTimeframe.Name = "cmbTimeframe"
        Me.cmbTimeframe.Size = New System.Drawing.Size(200, 21)
        Me.cmbTimeframe.TabIndex = 0
        '
        'lblReport
        '
        Me.lblReport.Location = New System.Drawing.Point(12, 45)
        Me.lblReport.Name = "lblReport"
        Me.lblReport.Size = New System.Drawing.Size(80, 16)
        Me.lblReport.Text = "Report:"
        '
        'cmbReport
        '
        Me.cmbReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReport.Items.AddRange(New Object() {"Strategy Performance Summary", "Symbol Performance Summary"})
        Me.cmbReport.Location = New System.Drawing.Point(96, 42)
        Me.cmbReport.Name = "cmbReport"
        Me.cmbReport.Size = New System.Drawing.Size(200, 21)
        Me.cmbReport.TabIndex = 1
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(140, 78)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(221, 78)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'frmReportSetup
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(308, 113)
        Me.Controls.Add(Me.lblTimeframe)
        Me.Controls.Add(Me.cmbTimeframe)
        Me.Controls.Add(Me.lblReport)
        Me.Controls.Add(Me.cmbReport)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Reports"
        Me.ResumeLayout(False)
    End Sub

End Class
