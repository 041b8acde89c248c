<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadInstallDataV2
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.fraYes = New System.Windows.Forms.GroupBox()
        Me.lblDownloadSize = New System.Windows.Forms.Label()
        Me.lblDownloadSizeCaption = New System.Windows.Forms.Label()
        Me.chkOptionsFull = New System.Windows.Forms.CheckBox()
        Me.chkMutualFundsFull = New System.Windows.Forms.CheckBox()
        Me.chkStocksIndexesFull = New System.Windows.Forms.CheckBox()
        Me.optDownloadDataFL = New System.Windows.Forms.RadioButton()
        Me.optYesFull = New System.Windows.Forms.RadioButton()
        Me.chkDontAskAgain = New System.Windows.Forms.CheckBox()
        Me.fraYes.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(231, 260)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(155, 260)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(15, 11)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(286, 53)
        Me.lblMessage.TabIndex = 3
        Me.lblMessage.Text = "We've detected that you don't have OmniData history installed. What would you lik" & _
    "e to do?"
        '
        'fraYes
        '
        Me.fraYes.Controls.Add(Me.lblDownloadSize)
        Me.fraYes.Controls.Add(Me.lblDownloadSizeCaption)
        Me.fraYes.Controls.Add(Me.chkOptionsFull)
        Me.fraYes.Controls.Add(Me.chkMutualFundsFull)
        Me.fraYes.Controls.Add(Me.chkStocksIndexesFull)
        Me.fraYes.Controls.Add(Me.optDownloadDataFL)
        Me.fraYes.Controls.Add(Me.optYesFull)
        Me.fraYes.Location = New System.Drawing.Point(15, 71)
        Me.fraYes.Name = "fraYes"
        Me.fraYes.Size = New System.Drawing.Size(286, 183)
        Me.fraYes.TabIndex = 4
        Me.fraYes.TabStop = False
        '
        'lblDownloadSize
        '
        Me.lblDownloadSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDownloadSize.Location = New System.Drawing.Point(198, 159)
        Me.lblDownloadSize.Name = "lblDownloadSize"
        Me.lblDownloadSize.Size = New System.Drawing.Size(82, 13)
        Me.lblDownloadSize.TabIndex = 10
        Me.lblDownloadSize.Text = "0 MB"
        Me.lblDownloadSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDownloadSizeCaption
        '
        Me.lblDownloadSizeCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDownloadSizeCaption.AutoSize = True
        Me.lblDownloadSizeCaption.Location = New System.Drawing.Point(94, 159)
        Me.lblDownloadSizeCaption.Name = "lblDownloadSizeCaption"
        Me.lblDownloadSizeCaption.Size = New System.Drawing.Size(108, 13)
        Me.lblDownloadSizeCaption.TabIndex = 9
        Me.lblDownloadSizeCaption.Text = "Total Download Size:"
        '
        'chkOptionsFull
        '
        Me.chkOptionsFull.AutoSize = True
        Me.chkOptionsFull.Location = New System.Drawing.Point(65, 121)
        Me.chkOptionsFull.Name = "chkOptionsFull"
        Me.chkOptionsFull.Size = New System.Drawing.Size(152, 17)
        Me.chkOptionsFull.TabIndex = 6
        Me.chkOptionsFull.Text = "US Options Modeling Data"
        Me.chkOptionsFull.UseVisualStyleBackColor = True
        '
        'chkMutualFundsFull
        '
        Me.chkMutualFundsFull.AutoSize = True
        Me.chkMutualFundsFull.Location = New System.Drawing.Point(65, 98)
        Me.chkMutualFundsFull.Name = "chkMutualFundsFull"
        Me.chkMutualFundsFull.Size = New System.Drawing.Size(108, 17)
        Me.chkMutualFundsFull.TabIndex = 6
        Me.chkMutualFundsFull.Text = "US Mutual Funds"
        Me.chkMutualFundsFull.UseVisualStyleBackColor = True
        '
        'chkStocksIndexesFull
        '
        Me.chkStocksIndexesFull.AutoSize = True
        Me.chkStocksIndexesFull.Location = New System.Drawing.Point(65, 75)
        Me.chkStocksIndexesFull.Name = "chkStocksIndexesFull"
        Me.chkStocksIndexesFull.Size = New System.Drawing.Size(126, 17)
        Me.chkStocksIndexesFull.TabIndex = 8
        Me.chkStocksIndexesFull.Text = "US Stocks && Indexes"
        Me.chkStocksIndexesFull.UseVisualStyleBackColor = True
        '
        'optDownloadDataFL
        '
        Me.optDownloadDataFL.AutoSize = True
        Me.optDownloadDataFL.Checked = True
        Me.optDownloadDataFL.Location = New System.Drawing.Point(15, 19)
        Me.optDownloadDataFL.Name = "optDownloadDataFL"
        Me.optDownloadDataFL.Size = New System.Drawing.Size(248, 17)
        Me.optDownloadDataFL.TabIndex = 4
        Me.optDownloadDataFL.TabStop = True
        Me.optDownloadDataFL.Text = "Download data for the symbols in my Focus List"
        Me.optDownloadDataFL.UseVisualStyleBackColor = True
        '
        'optYesFull
        '
        Me.optYesFull.AutoSize = True
        Me.optYesFull.Location = New System.Drawing.Point(15, 52)
        Me.optYesFull.Name = "optYesFull"
        Me.optYesFull.Size = New System.Drawing.Size(123, 17)
        Me.optYesFull.TabIndex = 3
        Me.optYesFull.Text = "lnstall Full History for:"
        Me.optYesFull.UseVisualStyleBackColor = True
        '
        'chkDontAskAgain
        '
        Me.chkDontAskAgain.AutoSize = True
        Me.chkDontAskAgain.Location = New System.Drawing.Point(18, 264)
        Me.chkDontAskAgain.Name = "chkDontAskAgain"
        Me.chkDontAskAgain.Size = New System.Drawing.Size(120, 17)
        Me.chkDontAskAgain.TabIndex = 10
        Me.chkDontAskAgain.Text = "Don't Ask Me Again"
        Me.chkDontAskAgain.UseVisualStyleBackColor = True
        '
        'frmDownloadInstallDataV2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(315, 289)
        Me.Controls.Add(Me.chkDontAskAgain)
        Me.Controls.Add(Me.fraYes)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownloadInstallDataV2"
        Me.Text = "OmniData History Not Installed"
        Me.fraYes.ResumeLayout(False)
        Me.fraYes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents lblMessage As Label
    Friend WithEvents fraYes As GroupBox
    Friend WithEvents chkMutualFundsFull As CheckBox
    Friend WithEvents chkStocksIndexesFull As CheckBox
    Friend WithEvents optDownloadDataFL As RadioButton
    Friend WithEvents optYesFull As RadioButton
    Friend WithEvents chkDontAskAgain As CheckBox
    Friend WithEvents chkOptionsFull As CheckBox
    Friend WithEvents lblDownloadSizeCaption As Label
    Friend WithEvents lblDownloadSize As Label

End Class
