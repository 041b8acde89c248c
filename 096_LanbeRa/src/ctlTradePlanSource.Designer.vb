<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTradePlanSource
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraTPSource As System.Windows.Forms.GroupBox
    Protected WithEvents lblTemplateBase As System.Windows.Forms.Label
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents cmbTemplates As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraTPSource = New System.Windows.Forms.GroupBox()
        Me.cmbTemplates = New System.Windows.Forms.ComboBox()
        Me.lblTemplateBase = New System.Windows.Forms.Label()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraTPSource.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTPSource
        '
        Me.fraTPSource.Controls.Add(Me.cmbTemplates)
        Me.fraTPSource.Controls.Add(Me.lblTemplateBase)
        Me.fraTPSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraTPSource.Location = New System.Drawing.Point(0, 0)
        Me.fraTPSource.Name = "fraTPSource"
        Me.fraTPSource.Size = New System.Drawing.Size(478, 48)
        Me.fraTPSource.TabIndex = 3
        Me.fraTPSource.TabStop = False
        Me.fraTPSource.Text = "Trade Plan Source"
        '
        'cmbTemplates
        '
        Me.cmbTemplates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplates.Location = New System.Drawing.Point(68, 18)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.Size = New System.Drawing.Size(404, 21)
        Me.cmbTemplates.TabIndex = 26
        '
        'lblTemplateBase
        '
        Me.lblTemplateBase.Location = New System.Drawing.Point(6, 21)
        Me.lblTemplateBase.Name = "lblTemplateBase"
        Me.lblTemplateBase.Size = New System.Drawing.Size(56, 16)
        Me.lblTemplateBase.TabIndex = 18
        Me.lblTemplateBase.Text = "Based on:"
        '
        'ctlTradePlanSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraTPSource)
        Me.Name = "ctlTradePlanSource"
        Me.Size = New System.Drawing.Size(478, 48)
        Me.fraTPSource.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
