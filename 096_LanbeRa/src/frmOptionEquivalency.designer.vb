<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionEquivalency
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbOperator = New System.Windows.Forms.ComboBox()
        Me.cmbLegA = New System.Windows.Forms.ComboBox()
        Me.cmbLegB = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(54, 40)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(124, 40)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 14
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.FormattingEnabled = True
        Me.cmbOperator.Items.AddRange(New Object() {"<", "<=", "=", ">=", ">"})
        Me.cmbOperator.Location = New System.Drawing.Point(73, 12)
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(45, 21)
        Me.cmbOperator.TabIndex = 32
        '
        'cmbLegA
        '
        Me.cmbLegA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLegA.FormattingEnabled = True
        Me.cmbLegA.Location = New System.Drawing.Point(3, 12)
        Me.cmbLegA.MaxDropDownItems = 100
        Me.cmbLegA.Name = "cmbLegA"
        Me.cmbLegA.Size = New System.Drawing.Size(64, 21)
        Me.cmbLegA.TabIndex = 44
        '
        'cmbLegB
        '
        Me.cmbLegB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLegB.FormattingEnabled = True
        Me.cmbLegB.Location = New System.Drawing.Point(124, 12)
        Me.cmbLegB.MaxDropDownItems = 100
        Me.cmbLegB.Name = "cmbLegB"
        Me.cmbLegB.Size = New System.Drawing.Size(64, 21)
        Me.cmbLegB.TabIndex = 46
        '
        'frmOptionEquivalency
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(192, 68)
        Me.Controls.Add(Me.cmbLegB)
        Me.Controls.Add(Me.cmbLegA)
        Me.Controls.Add(Me.cmbOperator)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmOptionEquivalency"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Equivalency"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLegA As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLegB As System.Windows.Forms.ComboBox
End Class
