<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEliteSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEliteSettings))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraAccounts = New System.Windows.Forms.GroupBox()
        Me.tdbSendTrades = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraAccounts.SuspendLayout()
        CType(Me.tdbSendTrades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(413, 191)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(68, 26)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(339, 191)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraAccounts
        '
        Me.fraAccounts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fraAccounts.Controls.Add(Me.tdbSendTrades)
        Me.fraAccounts.Location = New System.Drawing.Point(4, 4)
        Me.fraAccounts.Name = "fraAccounts"
        Me.fraAccounts.Size = New System.Drawing.Size(477, 181)
        Me.fraAccounts.TabIndex = 1
        Me.fraAccounts.TabStop = False
        Me.fraAccounts.Text = "Send Trades to Elite Trade Server"
        '
        'tdbSendTrades
        '
        Me.tdbSendTrades.AllowFilter = False
        Me.tdbSendTrades.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbSendTrades.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSendTrades.EditDropDown = False
        Me.tdbSendTrades.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSendTrades.Images.Add(CType(resources.GetObject("tdbSendTrades.Images"), System.Drawing.Image))
        Me.tdbSendTrades.Location = New System.Drawing.Point(6, 16)
        Me.tdbSendTrades.Name = "tdbSendTrades"
        Me.tdbSendTrades.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSendTrades.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSendTrades.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSendTrades.PrintInfo.PageSettings = CType(resources.GetObject("tdbSendTrades.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSendTrades.Size = New System.Drawing.Size(465, 159)
        Me.tdbSendTrades.TabIndex = 0
        Me.tdbSendTrades.Text = "C1TrueDBGrid1"
        Me.tdbSendTrades.PropBag = resources.GetString("tdbSendTrades.PropBag")
        '
        'frmEliteSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(485, 220)
        Me.Controls.Add(Me.fraAccounts)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.MinimumSize = New System.Drawing.Size(286, 224)
        Me.Name = "frmEliteSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Elite Trader Settings"
        Me.fraAccounts.ResumeLayout(False)
        CType(Me.tdbSendTrades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraAccounts As System.Windows.Forms.GroupBox
    Friend WithEvents tdbSendTrades As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
