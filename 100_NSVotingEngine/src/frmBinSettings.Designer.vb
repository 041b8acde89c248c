Partial Friend Class frmBinSettings
    Inherits CallaRo.frmBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtNumBinsSamples As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optEqualSize As System.Windows.Forms.RadioButton
    Friend WithEvents optEqualSamples As System.Windows.Forms.RadioButton
    Friend WithEvents txtCustomBoundaries As System.Windows.Forms.TextBox
    Friend WithEvents lblSegments As System.Windows.Forms.Label
    Friend WithEvents lblNoOfBins As System.Windows.Forms.Label
    Friend WithEvents txtNumBinsSize As System.Windows.Forms.TextBox
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents optCustomBoundaries As System.Windows.Forms.RadioButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtNumBinsSamples = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblNoOfBins = New System.Windows.Forms.Label()
        Me.txtNumBinsSize = New System.Windows.Forms.TextBox()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.txtMax = New System.Windows.Forms.TextBox()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.txtMin = New System.Windows.Forms.TextBox()
        Me.txtCustomBoundaries = New System.Windows.Forms.TextBox()
        Me.lblSegments = New System.Windows.Forms.Label()
        Me.optCustomBoundaries = New System.Windows.Forms.RadioButton()
        Me.optEqualSize = New System.Windows.Forms.RadioButton()
        Me.optEqualSamples = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(66, 238)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(138, 238)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        '
        'txtNumBinsSamples
        '
        Me.txtNumBinsSamples.AcceptsReturn = True
        Me.txtNumBinsSamples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtNumBinsSamples.BackColor = System.Drawing.SystemColors.Window
        Me.txtNumBinsSamples.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNumBinsSamples.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumBinsSamples.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNumBinsSamples.Location = New System.Drawing.Point(141, 42)
        Me.txtNumBinsSamples.MaxLength = 6
        Me.txtNumBinsSamples.Name = "txtNumBinsSamples"
        Me.txtNumBinsSamples.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumBinsSamples.Size = New System.Drawing.Size(50, 20)
        Me.txtNumBinsSamples.TabIndex = 62
        Me.txtNumBinsSamples.Text = "5"
        Me.txtNumBinsSamples.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblNoOfBins)
        Me.GroupBox1.Controls.Add(Me.txtNumBinsSize)
        Me.GroupBox1.Controls.Add(Me.lblMax)
        Me.GroupBox1.Controls.Add(Me.txtMax)
        Me.GroupBox1.Controls.Add(Me.lblMin)
        Me.GroupBox1.Controls.Add(Me.txtMin)
        Me.GroupBox1.Controls.Add(Me.txtCustomBoundaries)
        Me.GroupBox1.Controls.Add(Me.lblSegments)
        Me.GroupBox1.Controls.Add(Me.optCustomBoundaries)
        Me.GroupBox1.Controls.Add(Me.txtNumBinsSamples)
        Me.GroupBox1.Controls.Add(Me.optEqualSize)
        Me.GroupBox1.Controls.Add(Me.optEqualSamples)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(197, 230)
        Me.GroupBox1.TabIndex = 63
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'lblNoOfBins
        '
        Me.lblNoOfBins.BackColor = System.Drawing.SystemColors.Control
        Me.lblNoOfBins.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNoOfBins.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoOfBins.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNoOfBins.Location = New System.Drawing.Point(33, 149)
        Me.lblNoOfBins.Name = "lblNoOfBins"
        Me.lblNoOfBins.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNoOfBins.Size = New System.Drawing.Size(102, 18)
        Me.lblNoOfBins.TabIndex = 70
        Me.lblNoOfBins.Text = "No of Bins:"
        '
        'txtNumBinsSize
        '
        Me.txtNumBinsSize.AcceptsReturn = True
        Me.txtNumBinsSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtNumBinsSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtNumBinsSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNumBinsSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumBinsSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNumBinsSize.Location = New System.Drawing.Point(141, 146)
        Me.txtNumBinsSize.MaxLength = 6
        Me.txtNumBinsSize.Name = "txtNumBinsSize"
        Me.txtNumBinsSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumBinsSize.Size = New System.Drawing.Size(50, 20)
        Me.txtNumBinsSize.TabIndex = 69
        Me.txtNumBinsSize.Text = "5"
        Me.txtNumBinsSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMax
        '
        Me.lblMax.BackColor = System.Drawing.SystemColors.Control
        Me.lblMax.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMax.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMax.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMax.Location = New System.Drawing.Point(33, 123)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMax.Size = New System.Drawing.Size(68, 18)
        Me.lblMax.TabIndex = 68
        Me.lblMax.Text = "Max:"
        '
        'txtMax
        '
        Me.txtMax.AcceptsReturn = True
        Me.txtMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtMax.BackColor = System.Drawing.SystemColors.Window
        Me.txtMax.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMax.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMax.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMax.Location = New System.Drawing.Point(141, 120)
        Me.txtMax.MaxLength = 6
        Me.txtMax.Name = "txtMax"
        Me.txtMax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMax.Size = New System.Drawing.Size(50, 20)
        Me.txtMax.TabIndex = 67
        Me.txtMax.Text = "5"
        Me.txtMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMin
        '
        Me.lblMin.BackColor = System.Drawing.SystemColors.Control
        Me.lblMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMin.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMin.Location = New System.Drawing.Point(33, 97)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMin.Size = New System.Drawing.Size(44, 18)
        Me.lblMin.TabIndex = 66
        Me.lblMin.Text = "Min:"
        '
        'txtMin
        '
        Me.txtMin.AcceptsReturn = True
        Me.txtMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtMin.BackColor = System.Drawing.SystemColors.Window
        Me.txtMin.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMin.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMin.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMin.Location = New System.Drawing.Point(141, 94)
        Me.txtMin.MaxLength = 6
        Me.txtMin.Name = "txtMin"
        Me.txtMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMin.Size = New System.Drawing.Size(50, 20)
        Me.txtMin.TabIndex = 65
        Me.txtMin.Text = "5"
        Me.txtMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtCustomBoundaries
        '
        Me.txtCustomBoundaries.AcceptsReturn = True
        Me.txtCustomBoundaries.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtCustomBoundaries.BackColor = System.Drawing.SystemColors.Window
        Me.txtCustomBoundaries.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCustomBoundaries.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomBoundaries.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCustomBoundaries.Location = New System.Drawing.Point(25, 201)
        Me.txtCustomBoundaries.MaxLength = 120
        Me.txtCustomBoundaries.Name = "txtCustomBoundaries"
        Me.txtCustomBoundaries.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCustomBoundaries.Size = New System.Drawing.Size(166, 20)
        Me.txtCustomBoundaries.TabIndex = 64
        Me.txtCustomBoundaries.Text = "5"
        Me.txtCustomBoundaries.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblSegments
        '
        Me.lblSegments.BackColor = System.Drawing.SystemColors.Control
        Me.lblSegments.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSegments.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSegments.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSegments.Location = New System.Drawing.Point(33, 45)
        Me.lblSegments.Name = "lblSegments"
        Me.lblSegments.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSegments.Size = New System.Drawing.Size(92, 18)
        Me.lblSegments.TabIndex = 63
        Me.lblSegments.Text = "No of Bins:"
        '
        'optCustomBoundaries
        '
        Me.optCustomBoundaries.Location = New System.Drawing.Point(10, 175)
        Me.optCustomBoundaries.Name = "optCustomBoundaries"
        Me.optCustomBoundaries.Size = New System.Drawing.Size(122, 18)
        Me.optCustomBoundaries.TabIndex = 40
        Me.optCustomBoundaries.Text = "Custom Boundaries"
        '
        'optEqualSize
        '
        Me.optEqualSize.Checked = True
        Me.optEqualSize.Location = New System.Drawing.Point(10, 71)
        Me.optEqualSize.Name = "optEqualSize"
        Me.optEqualSize.Size = New System.Drawing.Size(80, 18)
        Me.optEqualSize.TabIndex = 38
        Me.optEqualSize.TabStop = True
        Me.optEqualSize.Text = "Equal Size"
        '
        'optEqualSamples
        '
        Me.optEqualSamples.Location = New System.Drawing.Point(10, 19)
        Me.optEqualSamples.Name = "optEqualSamples"
        Me.optEqualSamples.Size = New System.Drawing.Size(97, 18)
        Me.optEqualSamples.TabIndex = 39
        Me.optEqualSamples.Text = "Equal Samples"
        '
        'frmBinSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(207, 267)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.MaximumSize = New System.Drawing.Size(223, 305)
        Me.MinimumSize = New System.Drawing.Size(223, 305)
        Me.Name = "frmBinSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Bin Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
