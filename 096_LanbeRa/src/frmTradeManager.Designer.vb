<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTradeManager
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
        Me.pnlTradePlan = New System.Windows.Forms.Panel()
        Me.ctlTradePlanEditor = New LanbeRa.ctlTradePlanEditor()
        Me.ctlTradePlanSource = New LanbeRa.ctlTradePlanSource()
        Me.ctlGlobalOrderInfo = New LanbeRa.ctlGlobalOrderInfo()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.optTradeManager = New System.Windows.Forms.RadioButton()
        Me.optOptionFinder = New System.Windows.Forms.RadioButton()
        Me.optTradeSummary = New System.Windows.Forms.RadioButton()
        Me.optTradePlan = New System.Windows.Forms.RadioButton()
        Me.ctlTrade = New LanbeRa.ctlTrade()
        Me.ctlOptionFinder = New LanbeRa.ctlOptionFinder()
        Me.ctlTradeSummary = New LanbeRa.ctlTradeSummary()
        Me.tmrUpdateChain = New System.Windows.Forms.Timer(Me.components)
        Me.pnlTradePlan.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTradePlan
        '
        Me.pnlTradePlan.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTradePlan.Controls.Add(Me.ctlTradePlanEditor)
        Me.pnlTradePlan.Controls.Add(Me.ctlTradePlanSource)
        Me.pnlTradePlan.Controls.Add(Me.ctlGlobalOrderInfo)
        Me.pnlTradePlan.Location = New System.Drawing.Point(3, 28)
        Me.pnlTradePlan.Name = "pnlTradePlan"
        Me.pnlTradePlan.Size = New System.Drawing.Size(619, 721)
        Me.pnlTradePlan.TabIndex = 5
        '
        'ctlTradePlanEditor
        '
        Me.ctlTradePlanEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTradePlanEditor.Location = New System.Drawing.Point(0, 142)
        Me.ctlTradePlanEditor.Name = "ctlTradePlanEditor"
        Me.ctlTradePlanEditor.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ctlTradePlanEditor.Size = New System.Drawing.Size(619, 579)
        Me.ctlTradePlanEditor.TabIndex = 2
        '
        'ctlTradePlanSource
        '
        Me.ctlTradePlanSource.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlTradePlanSource.Location = New System.Drawing.Point(0, 92)
        Me.ctlTradePlanSource.Name = "ctlTradePlanSource"
        Me.ctlTradePlanSource.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ctlTradePlanSource.Size = New System.Drawing.Size(619, 50)
        Me.ctlTradePlanSource.TabIndex = 1
        '
        'ctlGlobalOrderInfo
        '
        Me.ctlGlobalOrderInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlGlobalOrderInfo.Location = New System.Drawing.Point(0, 0)
        Me.ctlGlobalOrderInfo.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.ctlGlobalOrderInfo.Name = "ctlGlobalOrderInfo"
        Me.ctlGlobalOrderInfo.Size = New System.Drawing.Size(619, 92)
        Me.ctlGlobalOrderInfo.TabIndex = 0
        '
        'optTradeManager
        '
        Me.optTradeManager.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradeManager.Location = New System.Drawing.Point(3, 2)
        Me.optTradeManager.Name = "optTradeManager"
        Me.optTradeManager.Size = New System.Drawing.Size(94, 22)
        Me.optTradeManager.TabIndex = 0
        Me.optTradeManager.TabStop = True
        Me.optTradeManager.Text = "Trade Manager"
        Me.optTradeManager.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optTradeManager.UseVisualStyleBackColor = True
        '
        'optOptionFinder
        '
        Me.optOptionFinder.Appearance = System.Windows.Forms.Appearance.Button
        Me.optOptionFinder.Location = New System.Drawing.Point(303, 2)
        Me.optOptionFinder.Name = "optOptionFinder"
        Me.optOptionFinder.Size = New System.Drawing.Size(94, 22)
        Me.optOptionFinder.TabIndex = 3
        Me.optOptionFinder.TabStop = True
        Me.optOptionFinder.Text = "Option Finder"
        Me.optOptionFinder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optOptionFinder.UseVisualStyleBackColor = True
        '
        'optTradeSummary
        '
        Me.optTradeSummary.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradeSummary.Location = New System.Drawing.Point(203, 2)
        Me.optTradeSummary.Name = "optTradeSummary"
        Me.optTradeSummary.Size = New System.Drawing.Size(94, 22)
        Me.optTradeSummary.TabIndex = 2
        Me.optTradeSummary.TabStop = True
        Me.optTradeSummary.Text = "Trade Log"
        Me.optTradeSummary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optTradeSummary.UseVisualStyleBackColor = True
        '
        'optTradePlan
        '
        Me.optTradePlan.Appearance = System.Windows.Forms.Appearance.Button
        Me.optTradePlan.Location = New System.Drawing.Point(103, 2)
        Me.optTradePlan.Name = "optTradePlan"
        Me.optTradePlan.Size = New System.Drawing.Size(94, 22)
        Me.optTradePlan.TabIndex = 1
        Me.optTradePlan.TabStop = True
        Me.optTradePlan.Text = "Trade Plan"
        Me.optTradePlan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optTradePlan.UseVisualStyleBackColor = True
        '
        'ctlTrade
        '
        Me.ctlTrade.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlTrade.BackColor = System.Drawing.SystemColors.Control
        Me.ctlTrade.Location = New System.Drawing.Point(3, 28)
        Me.ctlTrade.Name = "ctlTrade"
        Me.ctlTrade.Size = New System.Drawing.Size(619, 721)
        Me.ctlTrade.TabIndex = 4
        '
        'ctlOptionFinder
        '
        Me.ctlOptionFinder.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlOptionFinder.Graph = Nothing
        Me.ctlOptionFinder.Location = New System.Drawing.Point(3, 28)
        Me.ctlOptionFinder.Name = "ctlOptionFinder"
        Me.ctlOptionFinder.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ctlOptionFinder.Size = New System.Drawing.Size(619, 721)
        Me.ctlOptionFinder.TabIndex = 7
        Me.ctlOptionFinder.UpdatingGraph = False
        Me.ctlOptionFinder.UpdatingLossLevel = False
        '
        'ctlTradeSummary
        '
        Me.ctlTradeSummary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlTradeSummary.Location = New System.Drawing.Point(3, 28)
        Me.ctlTradeSummary.Name = "ctlTradeSummary"
        Me.ctlTradeSummary.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ctlTradeSummary.Size = New System.Drawing.Size(619, 721)
        Me.ctlTradeSummary.TabIndex = 6
        '
        'tmrUpdateChain
        '
        '
        'frmTradeManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(624, 752)
        Me.Controls.Add(Me.optTradeManager)
        Me.Controls.Add(Me.optTradePlan)
        Me.Controls.Add(Me.optOptionFinder)
        Me.Controls.Add(Me.optTradeSummary)
        Me.Controls.Add(Me.ctlTrade)
        Me.Controls.Add(Me.pnlTradePlan)
        Me.Controls.Add(Me.ctlOptionFinder)
        Me.Controls.Add(Me.ctlTradeSummary)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmTradeManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trade Manager"
        Me.pnlTradePlan.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlTrade As LanbeRa.ctlTrade
    Friend WithEvents ctlTradeSummary As LanbeRa.ctlTradeSummary
    Friend WithEvents ctlGlobalOrderInfo As LanbeRa.ctlGlobalOrderInfo
    Friend WithEvents ctlTradePlanSource As LanbeRa.ctlTradePlanSource
    Friend WithEvents ctlTradePlanEditor As LanbeRa.ctlTradePlanEditor
    Friend WithEvents pnlTradePlan As System.Windows.Forms.Panel
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents ctlOptionFinder As LanbeRa.ctlOptionFinder
    Friend WithEvents optTradeManager As System.Windows.Forms.RadioButton
    Friend WithEvents optOptionFinder As System.Windows.Forms.RadioButton
    Friend WithEvents optTradeSummary As System.Windows.Forms.RadioButton
    Friend WithEvents optTradePlan As System.Windows.Forms.RadioButton
    Friend WithEvents tmrUpdateChain As System.Windows.Forms.Timer
End Class
