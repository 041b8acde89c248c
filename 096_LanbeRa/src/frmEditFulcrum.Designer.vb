<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditFulcrum
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblctlTradePlanSource = New System.Windows.Forms.Label()
        Me.lblctlGlobalOrderInfo = New System.Windows.Forms.Label()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkSetAsDefault = New System.Windows.Forms.CheckBox()
        Me.lblctlFulcrumSettings = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblctlTradePlanSource
        '
        Me.lblctlTradePlanSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlTradePlanSource.Location = New System.Drawing.Point(4, 100)
        Me.lblctlTradePlanSource.Name = "lblctlTradePlanSource"
        Me.lblctlTradePlanSource.Size = New System.Drawing.Size(583, 44)
        Me.lblctlTradePlanSource.TabIndex = 25
        Me.lblctlTradePlanSource.Text = "lblctlTradePlanSource"
        Me.lblctlTradePlanSource.Visible = False
        '
        'lblctlGlobalOrderInfo
        '
        Me.lblctlGlobalOrderInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlGlobalOrderInfo.Location = New System.Drawing.Point(4, 4)
        Me.lblctlGlobalOrderInfo.Name = "lblctlGlobalOrderInfo"
        Me.lblctlGlobalOrderInfo.Size = New System.Drawing.Size(583, 92)
        Me.lblctlGlobalOrderInfo.TabIndex = 24
        Me.lblctlGlobalOrderInfo.Text = "lblctlGlobalOrderInfo"
        Me.lblctlGlobalOrderInfo.Visible = False
        '
        'chkSetAsDefault
        '
        Me.chkSetAsDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSetAsDefault.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetAsDefault.Location = New System.Drawing.Point(4, 336)
        Me.chkSetAsDefault.Name = "chkSetAsDefault"
        Me.chkSetAsDefault.Size = New System.Drawing.Size(84, 24)
        Me.chkSetAsDefault.TabIndex = 12
        Me.chkSetAsDefault.Text = "Set as Default"
        Me.chkSetAsDefault.UseVisualStyleBackColor = True
        '
        'lblctlFulcrumSettings
        '
        Me.lblctlFulcrumSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlFulcrumSettings.Location = New System.Drawing.Point(4, 148)
        Me.lblctlFulcrumSettings.Name = "lblctlFulcrumSettings"
        Me.lblctlFulcrumSettings.Size = New System.Drawing.Size(583, 184)
        Me.lblctlFulcrumSettings.TabIndex = 100
        Me.lblctlFulcrumSettings.Text = "lblctlFulcrumSettings"
        Me.lblctlFulcrumSettings.Visible = False
        '
        'frmEditFulcrum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 363)
        Me.Controls.Add(Me.lblctlFulcrumSettings)
        Me.Controls.Add(Me.chkSetAsDefault)
        Me.Controls.Add(Me.lblctlTradePlanSource)
        Me.Controls.Add(Me.lblctlGlobalOrderInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmEditFulcrum"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fulcrum Editor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblctlTradePlanSource As System.Windows.Forms.Label
    Friend WithEvents lblctlGlobalOrderInfo As System.Windows.Forms.Label
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents chkSetAsDefault As System.Windows.Forms.CheckBox
    Friend WithEvents lblctlFulcrumSettings As System.Windows.Forms.Label
End Class
