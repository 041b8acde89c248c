Imports NSVotingEngine
Namespace Global.NSVotingEngine
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUploadToOmniFundsStrategySettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUploadToOmniFundsStrategySettings))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblServerStrategyName = New System.Windows.Forms.Label()
        Me.txtServerStrategyName = New System.Windows.Forms.TextBox()
        Me.ctlOmniLanguageCode = New MelleNex.ctlSelectOmniLanguageCode()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(245, 460)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(71, 27)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(322, 460)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(71, 27)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblServerStrategyName
        '
        Me.lblServerStrategyName.AutoSize = True
        Me.lblServerStrategyName.Location = New System.Drawing.Point(12, 17)
        Me.lblServerStrategyName.Name = "lblServerStrategyName"
        Me.lblServerStrategyName.Size = New System.Drawing.Size(78, 13)
        Me.lblServerStrategyName.TabIndex = 1
        Me.lblServerStrategyName.Text = "Strategy name:"
        '
        'txtServerStrategyName
        '
        Me.txtServerStrategyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerStrategyName.Location = New System.Drawing.Point(115, 14)
        Me.txtServerStrategyName.Name = "txtServerStrategyName"
        Me.txtServerStrategyName.Size = New System.Drawing.Size(278, 20)
        Me.txtServerStrategyName.TabIndex = 8
        '
        'ctlOmniLanguageCode
        '
        Me.ctlOmniLanguageCode.Location = New System.Drawing.Point(3, 40)
        Me.ctlOmniLanguageCode.Name = "ctlOmniLanguageCode"
        Me.ctlOmniLanguageCode.Size = New System.Drawing.Size(399, 443)
        Me.ctlOmniLanguageCode.TabIndex = 9
        '
        'frmUploadToOmniFundsStrategySettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(406, 495)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.ctlOmniLanguageCode)
        Me.Controls.Add(Me.txtServerStrategyName)
        Me.Controls.Add(Me.lblServerStrategyName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUploadToOmniFundsStrategySettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "OmniFunds Strategy Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblServerStrategyName As System.Windows.Forms.Label
    Friend WithEvents txtServerStrategyName As System.Windows.Forms.TextBox
    Friend WithEvents ctlOmniLanguageCode As ctlSelectOmniLanguageCode
End Class
End Namespace
