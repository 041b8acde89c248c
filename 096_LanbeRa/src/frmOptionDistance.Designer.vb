<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionDistance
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
        components = New System.ComponentModel.Container()
        cmdCancel = New System.Windows.Forms.Button()
        cmdSave = New System.Windows.Forms.Button()
        ttMain = New System.Windows.Forms.ToolTip(components)
        txtMaxStrike = New System.Windows.Forms.TextBox()
        txtMinStrike = New System.Windows.Forms.TextBox()
        txtMinExpiration = New System.Windows.Forms.TextBox()
        txtMaxExpiration = New System.Windows.Forms.TextBox()
        lblLegSegment = New System.Windows.Forms.Label()
        lblMinStrike = New System.Windows.Forms.Label()
        lblMaxStrike = New System.Windows.Forms.Label()
        lblMinExpiration = New System.Windows.Forms.Label()
        lblMaxExpiration = New System.Windows.Forms.Label()
        cmbLeg = New System.Windows.Forms.ComboBox()
        SuspendLayout()
        ' 
        ' cmdCancel
        ' 
        cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        cmdCancel.Location = New System.Drawing.Point(72, 148)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New System.Drawing.Size(64, 24)
        cmdCancel.TabIndex = 13
        cmdCancel.Text = "&Cancel"
        cmdCancel.UseVisualStyleBackColor = True
        ' 
        ' cmdSave
        ' 
        cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        cmdSave.Location = New System.Drawing.Point(142, 148)
        cmdSave.Name = "cmdSave"
        cmdSave.Size = New System.Drawing.Size(64, 24)
        cmdSave.TabIndex = 14
        cmdSave.Text = "&Save"
        cmdSave.UseVisualStyleBackColor = True
        ' 
        ' txtMaxStrike
        ' 
        txtMaxStrike.Location = New System.Drawing.Point(146, 66)
        txtMaxStrike.MaxLength = 3
        txtMaxStrike.Name = "txtMaxStrike"
        txtMaxStrike.Size = New System.Drawing.Size(60, 20)
        txtMaxStrike.TabIndex = 34
        ' 
        ' txtMinStrike
        ' 
        txtMinStrike.Location = New System.Drawing.Point(146, 38)
        txtMinStrike.MaxLength = 3
        txtMinStrike.Name = "txtMinStrike"
        txtMinStrike.Size = New System.Drawing.Size(60, 20)
        txtMinStrike.TabIndex = 33
        ' 
        ' txtMinExpiration
        ' 
        txtMinExpiration.Location = New System.Drawing.Point(146, 94)
        txtMinExpiration.MaxLength = 3
        txtMinExpiration.Name = "txtMinExpiration"
        txtMinExpiration.Size = New System.Drawing.Size(60, 20)
        txtMinExpiration.TabIndex = 35
        ' 
        ' txtMaxExpiration
        ' 
        txtMaxExpiration.Location = New System.Drawing.Point(146, 122)
        txtMaxExpiration.MaxLength = 3
        txtMaxExpiration.Name = "txtMaxExpiration"
        txtMaxExpiration.Size = New System.Drawing.Size(60, 20)
        txtMaxExpiration.TabIndex = 36
        ' 
        ' lblLegSegment
        ' 
        lblLegSegment.Location = New System.Drawing.Point(6, 10)
        lblLegSegment.Name = "lblLegSegment"
        lblLegSegment.Size = New System.Drawing.Size(92, 20)
        lblLegSegment.TabIndex = 37
        lblLegSegment.Text = "Leg Segment:"
        lblLegSegment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' 
        ' lblMinStrike
        ' 
        lblMinStrike.Location = New System.Drawing.Point(6, 38)
        lblMinStrike.Name = "lblMinStrike"
        lblMinStrike.Size = New System.Drawing.Size(92, 20)
        lblMinStrike.TabIndex = 38
        lblMinStrike.Text = "Minimum Strike:"
        lblMinStrike.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' 
        ' lblMaxStrike
        ' 
        lblMaxStrike.Location = New System.Drawing.Point(6, 66)
        lblMaxStrike.Name = "lblMaxStrike"
        lblMaxStrike.Size = New System.Drawing.Size(92, 20)
        lblMaxStrike.TabIndex = 39
        lblMaxStrike.Text = "Maximum Strike:"
        lblMaxStrike.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' 
        ' lblMinExpiration
        ' 
        lblMinExpiration.Location = New System.Drawing.Point(6, 94)
        lblMinExpiration.Name = "lblMinExpiration"
        lblMinExpiration.Size = New System.Drawing.Size(116, 20)
        lblMinExpiration.TabIndex = 40
        lblMinExpiration.Text = "Minimum Expiration:"
        lblMinExpiration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' 
        ' lblMaxExpiration
        ' 
        lblMaxExpiration.Location = New System.Drawing.Point(6, 122)
        lblMaxExpiration.Name = "lblMaxExpiration"
        lblMaxExpiration.Size = New System.Drawing.Size(116, 20)
        lblMaxExpiration.TabIndex = 41
        lblMaxExpiration.Text = "Maximum Expiration:"
        lblMaxExpiration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' 
        ' cmbLeg
        ' 
        cmbLeg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cmbLeg.FormattingEnabled = True
        cmbLeg.Location = New System.Drawing.Point(146, 9)
        cmbLeg.MaxDropDownItems = 100
        cmbLeg.Name = "cmbLeg"
        cmbLeg.Size = New System.Drawing.Size(60, 21)
        cmbLeg.TabIndex = 42
        ' 
        ' frmOptionDistance
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(211, 179)
        Controls.Add(cmbLeg)
        Controls.Add(lblMaxExpiration)
        Controls.Add(lblMinExpiration)
        Controls.Add(lblMaxStrike)
        Controls.Add(lblMinStrike)
        Controls.Add(lblLegSegment)
        Controls.Add(txtMaxExpiration)
        Controls.Add(txtMinExpiration)
        Controls.Add(txtMaxStrike)
        Controls.Add(txtMinStrike)
        Controls.Add(cmdSave)
        Controls.Add(cmdCancel)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        MaximizeBox = False
        Name = "frmOptionDistance"
        SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Text = "Option Distance"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents txtMaxStrike As System.Windows.Forms.TextBox
    Friend WithEvents txtMinStrike As System.Windows.Forms.TextBox
    Friend WithEvents txtMinExpiration As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxExpiration As System.Windows.Forms.TextBox
    Friend WithEvents lblLegSegment As System.Windows.Forms.Label
    Friend WithEvents lblMinStrike As System.Windows.Forms.Label
    Friend WithEvents lblMaxStrike As System.Windows.Forms.Label
    Friend WithEvents lblMinExpiration As System.Windows.Forms.Label
    Friend WithEvents lblMaxExpiration As System.Windows.Forms.Label
    Friend WithEvents cmbLeg As System.Windows.Forms.ComboBox
End Class
