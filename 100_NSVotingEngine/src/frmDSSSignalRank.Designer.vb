<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDSSSignalRank
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpLongsFormula = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.optSortLongsDescending = New System.Windows.Forms.RadioButton()
        Me.optSortLongsAscending = New System.Windows.Forms.RadioButton()
        Me.pnlVBALongsFormula = New System.Windows.Forms.Panel()
        Me.btnEditTrueRankingFormula = New System.Windows.Forms.Button()
        Me.grpShortsFormula = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.optSortShortsDescending = New System.Windows.Forms.RadioButton()
        Me.optSortShortsAscending = New System.Windows.Forms.RadioButton()
        Me.pnlVBAShortsFormula = New System.Windows.Forms.Panel()
        Me.btnEditFalseRankingFormula = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpName = New System.Windows.Forms.GroupBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.grpLongsFormula.SuspendLayout()
        Me.grpShortsFormula.SuspendLayout()
        Me.grpName.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLongsFormula
        '
        Me.grpLongsFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLongsFormula.Controls.Add(Me.Label7)
        Me.grpLongsFormula.Controls.Add(Me.optSortLongsDescending)
        Me.grpLongsFormula.Controls.Add(Me.optSortLongsAscending)
        Me.grpLongsFormula.Controls.Add(Me.pnlVBALongsFormula)
        Me.grpLongsFormula.Controls.Add(Me.btnEditTrueRankingFormula)
        Me.grpLongsFormula.Location = New System.Drawing.Point(13, 58)
        Me.grpLongsFormula.Name = "grpLongsFormula"
        Me.grpLongsFormula.Size = New System.Drawing.Size(340, 114)
        Me.grpLongsFormula.TabIndex = 1
        Me.grpLongsFormula.TabStop = False
        Me.grpLongsFormula.Text = "Ranking Formula For Longs"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 94)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Sort:"
        '
        'optSortLongsDescending
        '
        Me.optSortLongsDescending.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSortLongsDescending.AutoSize = True
        Me.optSortLongsDescending.Location = New System.Drawing.Point(139, 92)
        Me.optSortLongsDescending.Name = "optSortLongsDescending"
        Me.optSortLongsDescending.Size = New System.Drawing.Size(82, 17)
        Me.optSortLongsDescending.TabIndex = 7
        Me.optSortLongsDescending.Text = "Descending"
        Me.optSortLongsDescending.UseVisualStyleBackColor = True
        '
        'optSortLongsAscending
        '
        Me.optSortLongsAscending.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSortLongsAscending.AutoSize = True
        Me.optSortLongsAscending.Checked = True
        Me.optSortLongsAscending.Location = New System.Drawing.Point(58, 92)
        Me.optSortLongsAscending.Name = "optSortLongsAscending"
        Me.optSortLongsAscending.Size = New System.Drawing.Size(75, 17)
        Me.optSortLongsAscending.TabIndex = 6
        Me.optSortLongsAscending.TabStop = True
        Me.optSortLongsAscending.Text = "Ascending"
        Me.optSortLongsAscending.UseVisualStyleBackColor = True
        '
        'pnlVBALongsFormula
        '
        Me.pnlVBALongsFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlVBALongsFormula.Location = New System.Drawing.Point(7, 18)
        Me.pnlVBALongsFormula.Name = "pnlVBALongsFormula"
        Me.pnlVBALongsFormula.Size = New System.Drawing.Size(326, 65)
        Me.pnlVBALongsFormula.TabIndex = 2
        '
        'btnEditTrueRankingFormula
        '
        Me.btnEditTrueRankingFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditTrueRankingFormula.Location = New System.Drawing.Point(271, 88)
        Me.btnEditTrueRankingFormula.Name = "btnEditTrueRankingFormula"
        Me.btnEditTrueRankingFormula.Size = New System.Drawing.Size(63, 21)
        Me.btnEditTrueRankingFormula.TabIndex = 1
        Me.btnEditTrueRankingFormula.Text = "Edit..."
        Me.btnEditTrueRankingFormula.UseVisualStyleBackColor = True
        '
        'grpShortsFormula
        '
        Me.grpShortsFormula.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpShortsFormula.Controls.Add(Me.Label8)
        Me.grpShortsFormula.Controls.Add(Me.optSortShortsDescending)
        Me.grpShortsFormula.Controls.Add(Me.optSortShortsAscending)
        Me.grpShortsFormula.Controls.Add(Me.pnlVBAShortsFormula)
        Me.grpShortsFormula.Controls.Add(Me.btnEditFalseRankingFormula)
        Me.grpShortsFormula.Location = New System.Drawing.Point(13, 180)
        Me.grpShortsFormula.Name = "grpShortsFormula"
        Me.grpShortsFormula.Size = New System.Drawing.Size(340, 115)
        Me.grpShortsFormula.TabIndex = 2
        Me.grpShortsFormula.TabStop = False
        Me.grpShortsFormula.Text = "Ranking Formula For Shorts"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 92)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Sort:"
        '
        'optSortShortsDescending
        '
        Me.optSortShortsDescending.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSortShortsDescending.AutoSize = True
        Me.optSortShortsDescending.Location = New System.Drawing.Point(139, 91)
        Me.optSortShortsDescending.Name = "optSortShortsDescending"
        Me.optSortShortsDescending.Size = New System.Drawing.Size(82, 17)
        Me.optSortShortsDescending.TabIndex = 5
        Me.optSortShortsDescending.Text = "Descending"
        Me.optSortShortsDescending.UseVisualStyleBackColor = True
        '
        'optSortShortsAscending
        '
        Me.optSortShortsAscending.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSortShortsAscending.AutoSize = True
        Me.optSortShortsAscending.Checked = True
        Me.optSortShortsAscending.Location = New System.Drawing.Point(58, 90)
        Me.optSortShortsAscending.Name = "optSortShortsAscending"
        Me.optSortShortsAscending.Size = New System.Drawing.Size(75, 17)
        Me.optSortShortsAscending.TabIndex = 4
        Me.optSortShortsAscending.TabStop = True
        Me.optSortShortsAscending.Text = "Ascending"
        Me.optSortShortsAscending.UseVisualStyleBackColor = True
        '
        'pnlVBAShortsFormula
        '
        Me.pnlVBAShortsFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlVBAShortsFormula.Location = New System.Drawing.Point(7, 22)
        Me.pnlVBAShortsFormula.Name = "pnlVBAShortsFormula"
        Me.pnlVBAShortsFormula.Size = New System.Drawing.Size(326, 64)
        Me.pnlVBAShortsFormula.TabIndex = 3
        '
        'btnEditFalseRankingFormula
        '
        Me.btnEditFalseRankingFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditFalseRankingFormula.Location = New System.Drawing.Point(269, 90)
        Me.btnEditFalseRankingFormula.Name = "btnEditFalseRankingFormula"
        Me.btnEditFalseRankingFormula.Size = New System.Drawing.Size(63, 21)
        Me.btnEditFalseRankingFormula.TabIndex = 1
        Me.btnEditFalseRankingFormula.Text = "Edit..."
        Me.btnEditFalseRankingFormula.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(271, 303)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(82, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Save"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(95, 303)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'grpName
        '
        Me.grpName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpName.Controls.Add(Me.txtName)
        Me.grpName.Location = New System.Drawing.Point(12, 8)
        Me.grpName.Name = "grpName"
        Me.grpName.Size = New System.Drawing.Size(341, 44)
        Me.grpName.TabIndex = 4
        Me.grpName.TabStop = False
        Me.grpName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(9, 17)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(322, 20)
        Me.txtName.TabIndex = 0
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Location = New System.Drawing.Point(183, 303)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(82, 23)
        Me.btnSaveAs.TabIndex = 3
        Me.btnSaveAs.Text = "Save As,,,"
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'frmDSSSignalRank
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 334)
        Me.Controls.Add(Me.grpName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpShortsFormula)
        Me.Controls.Add(Me.grpLongsFormula)
        Me.Name = "frmDSSSignalRank"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Signal Rank"
        Me.grpLongsFormula.ResumeLayout(False)
        Me.grpLongsFormula.PerformLayout()
        Me.grpShortsFormula.ResumeLayout(False)
        Me.grpShortsFormula.PerformLayout()
        Me.grpName.ResumeLayout(False)
        Me.grpName.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpLongsFormula As System.Windows.Forms.GroupBox
    Friend WithEvents btnEditTrueRankingFormula As System.Windows.Forms.Button
    Friend WithEvents grpShortsFormula As System.Windows.Forms.GroupBox
    Friend WithEvents btnEditFalseRankingFormula As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grpName As System.Windows.Forms.GroupBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents pnlVBALongsFormula As System.Windows.Forms.Panel
    Friend WithEvents pnlVBAShortsFormula As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents optSortLongsDescending As System.Windows.Forms.RadioButton
    Friend WithEvents optSortLongsAscending As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents optSortShortsDescending As System.Windows.Forms.RadioButton
    Friend WithEvents optSortShortsAscending As System.Windows.Forms.RadioButton
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
End Class
