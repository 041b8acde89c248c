<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTradeSummary
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlTradeSummary))
        Me.tabTradeSummary = New System.Windows.Forms.TabControl()
        Me.tpPendingOrders = New System.Windows.Forms.TabPage()
        Me.tdbSummaryPendingOrders = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpOpenOrders = New System.Windows.Forms.TabPage()
        Me.tdbSummaryOpenOrders = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpExecutedOrders = New System.Windows.Forms.TabPage()
        Me.tdbSummaryExecutedOrders = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpOpenPositions = New System.Windows.Forms.TabPage()
        Me.tdbSummaryOpenPositions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpClosedPositions = New System.Windows.Forms.TabPage()
        Me.tdbSummaryClosedPositions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tabTradeSummary.SuspendLayout()
        Me.tpPendingOrders.SuspendLayout()
        CType(Me.tdbSummaryPendingOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOpenOrders.SuspendLayout()
        CType(Me.tdbSummaryOpenOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpExecutedOrders.SuspendLayout()
        CType(Me.tdbSummaryExecutedOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOpenPositions.SuspendLayout()
        CType(Me.tdbSummaryOpenPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpClosedPositions.SuspendLayout()
        CType(Me.tdbSummaryClosedPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabTradeSummary
        '
        Me.tabTradeSummary.Controls.Add(Me.tpPendingOrders)
        Me.tabTradeSummary.Controls.Add(Me.tpOpenOrders)
        Me.tabTradeSummary.Controls.Add(Me.tpExecutedOrders)
        Me.tabTradeSummary.Controls.Add(Me.tpOpenPositions)
        Me.tabTradeSummary.Controls.Add(Me.tpClosedPositions)
        Me.tabTradeSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabTradeSummary.Location = New System.Drawing.Point(0, 0)
        Me.tabTradeSummary.Name = "tabTradeSummary"
        Me.tabTradeSummary.SelectedIndex = 0
        Me.tabTradeSummary.Size = New System.Drawing.Size(555, 257)
        Me.tabTradeSummary.TabIndex = 0
        '
        'tpPendingOrders
        '
        Me.tpPendingOrders.Controls.Add(Me.tdbSummaryPendingOrders)
        Me.tpPendingOrders.Location = New System.Drawing.Point(4, 22)
        Me.tpPendingOrders.Name = "tpPendingOrders"
        Me.tpPendingOrders.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPendingOrders.Size = New System.Drawing.Size(547, 231)
        Me.tpPendingOrders.TabIndex = 0
        Me.tpPendingOrders.Text = "Pending Orders"
        Me.tpPendingOrders.UseVisualStyleBackColor = True
        '
        'tdbSummaryPendingOrders
        '
        Me.tdbSummaryPendingOrders.AllowArrows = False
        Me.tdbSummaryPendingOrders.AllowColMove = False
        Me.tdbSummaryPendingOrders.AllowColSelect = False
        Me.tdbSummaryPendingOrders.AllowRowSelect = False
        Me.tdbSummaryPendingOrders.AllowUpdate = False
        Me.tdbSummaryPendingOrders.AllowUpdateOnBlur = False
        Me.tdbSummaryPendingOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSummaryPendingOrders.ExtendRightColumn = True
        Me.tdbSummaryPendingOrders.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSummaryPendingOrders.Images.Add(CType(resources.GetObject("tdbSummaryPendingOrders.Images"), System.Drawing.Image))
        Me.tdbSummaryPendingOrders.Location = New System.Drawing.Point(3, 3)
        Me.tdbSummaryPendingOrders.Name = "tdbSummaryPendingOrders"
        Me.tdbSummaryPendingOrders.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryPendingOrders.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSummaryPendingOrders.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSummaryPendingOrders.PrintInfo.PageSettings = CType(resources.GetObject("tdbSummaryPendingOrders.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSummaryPendingOrders.RecordSelectors = False
        Me.tdbSummaryPendingOrders.Size = New System.Drawing.Size(541, 225)
        Me.tdbSummaryPendingOrders.TabIndex = 3
        Me.tdbSummaryPendingOrders.Text = "Pending Alerts"
        Me.tdbSummaryPendingOrders.PropBag = resources.GetString("tdbSummaryPendingOrders.PropBag")
        '
        'tpOpenOrders
        '
        Me.tpOpenOrders.Controls.Add(Me.tdbSummaryOpenOrders)
        Me.tpOpenOrders.Location = New System.Drawing.Point(4, 22)
        Me.tpOpenOrders.Name = "tpOpenOrders"
        Me.tpOpenOrders.Size = New System.Drawing.Size(547, 231)
        Me.tpOpenOrders.TabIndex = 5
        Me.tpOpenOrders.Text = "Open Orders"
        Me.tpOpenOrders.UseVisualStyleBackColor = True
        '
        'tdbSummaryOpenOrders
        '
        Me.tdbSummaryOpenOrders.AllowArrows = False
        Me.tdbSummaryOpenOrders.AllowColMove = False
        Me.tdbSummaryOpenOrders.AllowColSelect = False
        Me.tdbSummaryOpenOrders.AllowRowSelect = False
        Me.tdbSummaryOpenOrders.AllowUpdate = False
        Me.tdbSummaryOpenOrders.AllowUpdateOnBlur = False
        Me.tdbSummaryOpenOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSummaryOpenOrders.ExtendRightColumn = True
        Me.tdbSummaryOpenOrders.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSummaryOpenOrders.Images.Add(CType(resources.GetObject("tdbSummaryOpenOrders.Images"), System.Drawing.Image))
        Me.tdbSummaryOpenOrders.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryOpenOrders.Name = "tdbSummaryOpenOrders"
        Me.tdbSummaryOpenOrders.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryOpenOrders.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSummaryOpenOrders.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSummaryOpenOrders.PrintInfo.PageSettings = CType(resources.GetObject("tdbSummaryOpenOrders.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSummaryOpenOrders.RecordSelectors = False
        Me.tdbSummaryOpenOrders.Size = New System.Drawing.Size(547, 231)
        Me.tdbSummaryOpenOrders.TabIndex = 4
        Me.tdbSummaryOpenOrders.Text = "Pending Alerts"
        Me.tdbSummaryOpenOrders.PropBag = resources.GetString("tdbSummaryOpenOrders.PropBag")
        '
        'tpExecutedOrders
        '
        Me.tpExecutedOrders.Controls.Add(Me.tdbSummaryExecutedOrders)
        Me.tpExecutedOrders.Location = New System.Drawing.Point(4, 22)
        Me.tpExecutedOrders.Name = "tpExecutedOrders"
        Me.tpExecutedOrders.Padding = New System.Windows.Forms.Padding(3)
        Me.tpExecutedOrders.Size = New System.Drawing.Size(547, 231)
        Me.tpExecutedOrders.TabIndex = 1
        Me.tpExecutedOrders.Text = "Executed Orders"
        Me.tpExecutedOrders.UseVisualStyleBackColor = True
        '
        'tdbSummaryExecutedOrders
        '
        Me.tdbSummaryExecutedOrders.AllowArrows = False
        Me.tdbSummaryExecutedOrders.AllowColMove = False
        Me.tdbSummaryExecutedOrders.AllowColSelect = False
        Me.tdbSummaryExecutedOrders.AllowRowSelect = False
        Me.tdbSummaryExecutedOrders.AllowUpdate = False
        Me.tdbSummaryExecutedOrders.AllowUpdateOnBlur = False
        Me.tdbSummaryExecutedOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSummaryExecutedOrders.ExtendRightColumn = True
        Me.tdbSummaryExecutedOrders.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSummaryExecutedOrders.Images.Add(CType(resources.GetObject("tdbSummaryExecutedOrders.Images"), System.Drawing.Image))
        Me.tdbSummaryExecutedOrders.Location = New System.Drawing.Point(4, 4)
        Me.tdbSummaryExecutedOrders.Name = "tdbSummaryExecutedOrders"
        Me.tdbSummaryExecutedOrders.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryExecutedOrders.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSummaryExecutedOrders.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSummaryExecutedOrders.PrintInfo.PageSettings = CType(resources.GetObject("tdbSummaryExecutedOrders.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSummaryExecutedOrders.RecordSelectors = False
        Me.tdbSummaryExecutedOrders.Size = New System.Drawing.Size(540, 224)
        Me.tdbSummaryExecutedOrders.TabIndex = 4
        Me.tdbSummaryExecutedOrders.Text = "Executed Orders"
        Me.tdbSummaryExecutedOrders.PropBag = resources.GetString("tdbSummaryExecutedOrders.PropBag")
        '
        'tpOpenPositions
        '
        Me.tpOpenPositions.Controls.Add(Me.tdbSummaryOpenPositions)
        Me.tpOpenPositions.Location = New System.Drawing.Point(4, 22)
        Me.tpOpenPositions.Name = "tpOpenPositions"
        Me.tpOpenPositions.Size = New System.Drawing.Size(547, 231)
        Me.tpOpenPositions.TabIndex = 2
        Me.tpOpenPositions.Text = "Open Positions"
        Me.tpOpenPositions.UseVisualStyleBackColor = True
        '
        'tdbSummaryOpenPositions
        '
        Me.tdbSummaryOpenPositions.AllowColMove = False
        Me.tdbSummaryOpenPositions.AllowColSelect = False
        Me.tdbSummaryOpenPositions.AllowFilter = False
        Me.tdbSummaryOpenPositions.AllowRowSelect = False
        Me.tdbSummaryOpenPositions.AllowUpdate = False
        Me.tdbSummaryOpenPositions.AllowUpdateOnBlur = False
        Me.tdbSummaryOpenPositions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSummaryOpenPositions.ExtendRightColumn = True
        Me.tdbSummaryOpenPositions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSummaryOpenPositions.Images.Add(CType(resources.GetObject("tdbSummaryOpenPositions.Images"), System.Drawing.Image))
        Me.tdbSummaryOpenPositions.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryOpenPositions.Name = "tdbSummaryOpenPositions"
        Me.tdbSummaryOpenPositions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryOpenPositions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSummaryOpenPositions.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSummaryOpenPositions.PrintInfo.PageSettings = CType(resources.GetObject("tdbSummaryOpenPositions.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSummaryOpenPositions.RecordSelectors = False
        Me.tdbSummaryOpenPositions.Size = New System.Drawing.Size(547, 231)
        Me.tdbSummaryOpenPositions.TabIndex = 4
        Me.tdbSummaryOpenPositions.Text = "Pending Alerts"
        Me.tdbSummaryOpenPositions.PropBag = resources.GetString("tdbSummaryOpenPositions.PropBag")
        '
        'tpClosedPositions
        '
        Me.tpClosedPositions.Controls.Add(Me.tdbSummaryClosedPositions)
        Me.tpClosedPositions.Location = New System.Drawing.Point(4, 22)
        Me.tpClosedPositions.Name = "tpClosedPositions"
        Me.tpClosedPositions.Size = New System.Drawing.Size(547, 231)
        Me.tpClosedPositions.TabIndex = 3
        Me.tpClosedPositions.Text = "Closed Positions"
        Me.tpClosedPositions.UseVisualStyleBackColor = True
        '
        'tdbSummaryClosedPositions
        '
        Me.tdbSummaryClosedPositions.AllowColSelect = False
        Me.tdbSummaryClosedPositions.AllowFilter = False
        Me.tdbSummaryClosedPositions.AllowRowSelect = False
        Me.tdbSummaryClosedPositions.AllowUpdate = False
        Me.tdbSummaryClosedPositions.AllowUpdateOnBlur = False
        Me.tdbSummaryClosedPositions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSummaryClosedPositions.ExtendRightColumn = True
        Me.tdbSummaryClosedPositions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSummaryClosedPositions.Images.Add(CType(resources.GetObject("tdbSummaryClosedPositions.Images"), System.Drawing.Image))
        Me.tdbSummaryClosedPositions.Location = New System.Drawing.Point(4, 4)
        Me.tdbSummaryClosedPositions.Name = "tdbSummaryClosedPositions"
        Me.tdbSummaryClosedPositions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSummaryClosedPositions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSummaryClosedPositions.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSummaryClosedPositions.PrintInfo.PageSettings = CType(resources.GetObject("tdbSummaryClosedPositions.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSummaryClosedPositions.RecordSelectors = False
        Me.tdbSummaryClosedPositions.Size = New System.Drawing.Size(540, 224)
        Me.tdbSummaryClosedPositions.TabIndex = 5
        Me.tdbSummaryClosedPositions.Text = "Pending Alerts"
        Me.tdbSummaryClosedPositions.PropBag = resources.GetString("tdbSummaryClosedPositions.PropBag")
        '
        'ctlTradeSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.tabTradeSummary)
        Me.Name = "ctlTradeSummary"
        Me.Size = New System.Drawing.Size(555, 257)
        Me.tabTradeSummary.ResumeLayout(False)
        Me.tpPendingOrders.ResumeLayout(False)
        CType(Me.tdbSummaryPendingOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOpenOrders.ResumeLayout(False)
        CType(Me.tdbSummaryOpenOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpExecutedOrders.ResumeLayout(False)
        CType(Me.tdbSummaryExecutedOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOpenPositions.ResumeLayout(False)
        CType(Me.tdbSummaryOpenPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpClosedPositions.ResumeLayout(False)
        CType(Me.tdbSummaryClosedPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabTradeSummary As System.Windows.Forms.TabControl
    Friend WithEvents tpPendingOrders As System.Windows.Forms.TabPage
    Friend WithEvents tpExecutedOrders As System.Windows.Forms.TabPage
    Friend WithEvents tpOpenPositions As System.Windows.Forms.TabPage
    Friend WithEvents tpClosedPositions As System.Windows.Forms.TabPage
    Friend WithEvents tdbSummaryPendingOrders As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbSummaryExecutedOrders As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tpOpenOrders As TabPage
    Friend WithEvents tdbSummaryOpenOrders As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbSummaryOpenPositions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbSummaryClosedPositions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
End Class
