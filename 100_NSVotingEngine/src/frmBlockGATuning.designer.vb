<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGATuning
    Inherits CallaRo.frmBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGATuning))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkTuneHits = New System.Windows.Forms.CheckBox()
        Me.chkTuneUniqueness = New System.Windows.Forms.CheckBox()
        Me.chkTuneAPR = New System.Windows.Forms.CheckBox()
        Me.chkTuneEC = New System.Windows.Forms.CheckBox()
        Me.chkTuneHR = New System.Windows.Forms.CheckBox()
        Me.chkTunePPT = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(165, 129)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 27)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(247, 129)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 27)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkTuneHits
        '
        Me.chkTuneHits.AutoSize = True
        Me.chkTuneHits.Location = New System.Drawing.Point(12, 100)
        Me.chkTuneHits.Name = "chkTuneHits"
        Me.chkTuneHits.Size = New System.Drawing.Size(72, 17)
        Me.chkTuneHits.TabIndex = 21
        Me.chkTuneHits.Text = "Tune Hits"
        Me.chkTuneHits.UseVisualStyleBackColor = True
        '
        'chkTuneUniqueness
        '
        Me.chkTuneUniqueness.AutoSize = True
        Me.chkTuneUniqueness.Location = New System.Drawing.Point(12, 81)
        Me.chkTuneUniqueness.Name = "chkTuneUniqueness"
        Me.chkTuneUniqueness.Size = New System.Drawing.Size(110, 17)
        Me.chkTuneUniqueness.TabIndex = 20
        Me.chkTuneUniqueness.Text = "Tune Uniqueness"
        Me.chkTuneUniqueness.UseVisualStyleBackColor = True
        '
        'chkTuneAPR
        '
        Me.chkTuneAPR.AutoSize = True
        Me.chkTuneAPR.Location = New System.Drawing.Point(12, 62)
        Me.chkTuneAPR.Name = "chkTuneAPR"
        Me.chkTuneAPR.Size = New System.Drawing.Size(76, 17)
        Me.chkTuneAPR.TabIndex = 19
        Me.chkTuneAPR.Text = "Tune APR"
        Me.chkTuneAPR.UseVisualStyleBackColor = True
        '
        'chkTuneEC
        '
        Me.chkTuneEC.AutoSize = True
        Me.chkTuneEC.Location = New System.Drawing.Point(12, 43)
        Me.chkTuneEC.Name = "chkTuneEC"
        Me.chkTuneEC.Size = New System.Drawing.Size(68, 17)
        Me.chkTuneEC.TabIndex = 18
        Me.chkTuneEC.Text = "Tune EC"
        Me.chkTuneEC.UseVisualStyleBackColor = True
        '
        'chkTuneHR
        '
        Me.chkTuneHR.AutoSize = True
        Me.chkTuneHR.Location = New System.Drawing.Point(12, 24)
        Me.chkTuneHR.Name = "chkTuneHR"
        Me.chkTuneHR.Size = New System.Drawing.Size(70, 17)
        Me.chkTuneHR.TabIndex = 17
        Me.chkTuneHR.Text = "Tune HR"
        Me.chkTuneHR.UseVisualStyleBackColor = True
        '
        'chkTunePPT
        '
        Me.chkTunePPT.AutoSize = True
        Me.chkTunePPT.Location = New System.Drawing.Point(12, 5)
        Me.chkTunePPT.Name = "chkTunePPT"
        Me.chkTunePPT.Size = New System.Drawing.Size(75, 17)
        Me.chkTunePPT.TabIndex = 16
        Me.chkTunePPT.Text = "Tune PPT"
        Me.chkTunePPT.UseVisualStyleBackColor = True
        '
        'frmBlockGATuning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(326, 158)
        Me.Controls.Add(Me.chkTuneHits)
        Me.Controls.Add(Me.chkTuneUniqueness)
        Me.Controls.Add(Me.chkTuneAPR)
        Me.Controls.Add(Me.chkTuneEC)
        Me.Controls.Add(Me.chkTuneHR)
        Me.Controls.Add(Me.chkTunePPT)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBlockGATuning"
        Me.Text = "ARM6 Tuning Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkTuneHits As System.Windows.Forms.CheckBox
    Friend WithEvents chkTuneUniqueness As System.Windows.Forms.CheckBox
    Friend WithEvents chkTuneAPR As System.Windows.Forms.CheckBox
    Friend WithEvents chkTuneEC As System.Windows.Forms.CheckBox
    Friend WithEvents chkTuneHR As System.Windows.Forms.CheckBox
    Friend WithEvents chkTunePPT As System.Windows.Forms.CheckBox
End Class
