<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTemplateManager
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fraTemplates As System.Windows.Forms.GroupBox
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents tabTemplates As System.Windows.Forms.TabControl
    Friend WithEvents tpSymbolBased As System.Windows.Forms.TabPage
    Friend WithEvents tpOptionBased As System.Windows.Forms.TabPage
    Friend WithEvents tpSpreadBased As System.Windows.Forms.TabPage
    Friend WithEvents tdbSymbolBased As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbOptionBased As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbSpreadBased As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents chkTemplatesShow As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseSignalPlan As CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTemplateManager))
        Me.fraTemplates = New System.Windows.Forms.GroupBox()
        Me.chkTemplatesShow = New System.Windows.Forms.CheckBox()
        Me.tabTemplates = New System.Windows.Forms.TabControl()
        Me.tpSymbolBased = New System.Windows.Forms.TabPage()
        Me.tdbSymbolBased = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpOptionBased = New System.Windows.Forms.TabPage()
        Me.tdbOptionBased = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpSpreadBased = New System.Windows.Forms.TabPage()
        Me.tdbSpreadBased = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.chkUseSignalPlan = New System.Windows.Forms.CheckBox()
        Me.fraTemplates.SuspendLayout()
        Me.tabTemplates.SuspendLayout()
        Me.tpSymbolBased.SuspendLayout()
        CType(Me.tdbSymbolBased, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOptionBased.SuspendLayout()
        CType(Me.tdbOptionBased, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSpreadBased.SuspendLayout()
        CType(Me.tdbSpreadBased, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraTemplates
        '
        Me.fraTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTemplates.Controls.Add(Me.chkTemplatesShow)
        Me.fraTemplates.Controls.Add(Me.tabTemplates)
        Me.fraTemplates.Location = New System.Drawing.Point(4, 4)
        Me.fraTemplates.Name = "fraTemplates"
        Me.fraTemplates.Size = New System.Drawing.Size(411, 371)
        Me.fraTemplates.TabIndex = 0
        Me.fraTemplates.TabStop = False
        Me.fraTemplates.Text = "Trade Plan Template List"
        '
        'chkTemplatesShow
        '
        Me.chkTemplatesShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTemplatesShow.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTemplatesShow.Location = New System.Drawing.Point(314, 12)
        Me.chkTemplatesShow.Name = "chkTemplatesShow"
        Me.chkTemplatesShow.Size = New System.Drawing.Size(92, 20)
        Me.chkTemplatesShow.TabIndex = 3
        Me.chkTemplatesShow.Text = "Show Selected"
        Me.chkTemplatesShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabTemplates
        '
        Me.tabTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabTemplates.Controls.Add(Me.tpSymbolBased)
        Me.tabTemplates.Controls.Add(Me.tpOptionBased)
        Me.tabTemplates.Controls.Add(Me.tpSpreadBased)
        Me.tabTemplates.Location = New System.Drawing.Point(6, 16)
        Me.tabTemplates.Name = "tabTemplates"
        Me.tabTemplates.SelectedIndex = 0
        Me.tabTemplates.Size = New System.Drawing.Size(400, 349)
        Me.tabTemplates.TabIndex = 4
        '
        'tpSymbolBased
        '
        Me.tpSymbolBased.Controls.Add(Me.tdbSymbolBased)
        Me.tpSymbolBased.Location = New System.Drawing.Point(4, 22)
        Me.tpSymbolBased.Name = "tpSymbolBased"
        Me.tpSymbolBased.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSymbolBased.Size = New System.Drawing.Size(392, 323)
        Me.tpSymbolBased.TabIndex = 0
        Me.tpSymbolBased.Text = "Symbol Based"
        Me.tpSymbolBased.UseVisualStyleBackColor = True
        '
        'tdbSymbolBased
        '
        Me.tdbSymbolBased.AllowArrows = False
        Me.tdbSymbolBased.AllowColMove = False
        Me.tdbSymbolBased.AllowColSelect = False
        Me.tdbSymbolBased.AllowFilter = False
        Me.tdbSymbolBased.AllowRowSelect = False
        Me.tdbSymbolBased.AllowSort = False
        Me.tdbSymbolBased.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSymbolBased.ExtendRightColumn = True
        Me.tdbSymbolBased.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSymbolBased.Images.Add(CType(resources.GetObject("tdbSymbolBased.Images"), System.Drawing.Image))
        Me.tdbSymbolBased.Location = New System.Drawing.Point(3, 3)
        Me.tdbSymbolBased.Name = "tdbSymbolBased"
        Me.tdbSymbolBased.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSymbolBased.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSymbolBased.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSymbolBased.PrintInfo.PageSettings = CType(resources.GetObject("tdbSymbolBased.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSymbolBased.RecordSelectors = False
        Me.tdbSymbolBased.Size = New System.Drawing.Size(386, 317)
        Me.tdbSymbolBased.TabIndex = 2
        Me.tdbSymbolBased.PropBag = resources.GetString("tdbSymbolBased.PropBag")
        '
        'tpOptionBased
        '
        Me.tpOptionBased.Controls.Add(Me.tdbOptionBased)
        Me.tpOptionBased.Location = New System.Drawing.Point(4, 22)
        Me.tpOptionBased.Name = "tpOptionBased"
        Me.tpOptionBased.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOptionBased.Size = New System.Drawing.Size(392, 323)
        Me.tpOptionBased.TabIndex = 1
        Me.tpOptionBased.Text = "Option Based"
        Me.tpOptionBased.UseVisualStyleBackColor = True
        '
        'tdbOptionBased
        '
        Me.tdbOptionBased.AllowArrows = False
        Me.tdbOptionBased.AllowColSelect = False
        Me.tdbOptionBased.AllowFilter = False
        Me.tdbOptionBased.AllowRowSelect = False
        Me.tdbOptionBased.AllowSort = False
        Me.tdbOptionBased.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbOptionBased.ExtendRightColumn = True
        Me.tdbOptionBased.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbOptionBased.Images.Add(CType(resources.GetObject("tdbOptionBased.Images"), System.Drawing.Image))
        Me.tdbOptionBased.Location = New System.Drawing.Point(3, 3)
        Me.tdbOptionBased.Name = "tdbOptionBased"
        Me.tdbOptionBased.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbOptionBased.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbOptionBased.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbOptionBased.PrintInfo.PageSettings = CType(resources.GetObject("tdbOptionBased.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbOptionBased.RecordSelectors = False
        Me.tdbOptionBased.Size = New System.Drawing.Size(386, 317)
        Me.tdbOptionBased.TabIndex = 3
        Me.tdbOptionBased.Text = "tdbOptions"
        Me.tdbOptionBased.PropBag = resources.GetString("tdbOptionBased.PropBag")
        '
        'tpSpreadBased
        '
        Me.tpSpreadBased.Controls.Add(Me.tdbSpreadBased)
        Me.tpSpreadBased.Location = New System.Drawing.Point(4, 22)
        Me.tpSpreadBased.Name = "tpSpreadBased"
        Me.tpSpreadBased.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSpreadBased.Size = New System.Drawing.Size(392, 323)
        Me.tpSpreadBased.TabIndex = 2
        Me.tpSpreadBased.Text = "Spread Based"
        Me.tpSpreadBased.UseVisualStyleBackColor = True
        '
        'tdbSpreadBased
        '
        Me.tdbSpreadBased.AllowArrows = False
        Me.tdbSpreadBased.AllowColMove = False
        Me.tdbSpreadBased.AllowColSelect = False
        Me.tdbSpreadBased.AllowFilter = False
        Me.tdbSpreadBased.AllowRowSelect = False
        Me.tdbSpreadBased.AllowSort = False
        Me.tdbSpreadBased.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSpreadBased.ExtendRightColumn = True
        Me.tdbSpreadBased.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSpreadBased.Images.Add(CType(resources.GetObject("tdbSpreadBased.Images"), System.Drawing.Image))
        Me.tdbSpreadBased.Location = New System.Drawing.Point(3, 3)
        Me.tdbSpreadBased.Name = "tdbSpreadBased"
        Me.tdbSpreadBased.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSpreadBased.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSpreadBased.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSpreadBased.PrintInfo.PageSettings = CType(resources.GetObject("tdbSpreadBased.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSpreadBased.RecordSelectors = False
        Me.tdbSpreadBased.Size = New System.Drawing.Size(386, 317)
        Me.tdbSpreadBased.TabIndex = 3
        Me.tdbSpreadBased.PropBag = resources.GetString("tdbSpreadBased.PropBag")
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(144, 400)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(64, 24)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit"
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(4, 400)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 0
        Me.cmdDelete.Text = "Delete"
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdNew.Location = New System.Drawing.Point(74, 400)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(64, 24)
        Me.cmdNew.TabIndex = 1
        Me.cmdNew.Text = "New"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(350, 400)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        '
        'chkUseSignalPlan
        '
        Me.chkUseSignalPlan.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUseSignalPlan.Location = New System.Drawing.Point(4, 379)
        Me.chkUseSignalPlan.Name = "chkUseSignalPlan"
        Me.chkUseSignalPlan.Size = New System.Drawing.Size(410, 17)
        Me.chkUseSignalPlan.TabIndex = 4
        Me.chkUseSignalPlan.Text = "Always use trade plan from strategy if a signal is present."
        '
        'frmTemplateManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(418, 428)
        Me.Controls.Add(Me.chkUseSignalPlan)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.fraTemplates)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(426, 447)
        Me.Name = "frmTemplateManager"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trade Plan Template Manager"
        Me.fraTemplates.ResumeLayout(False)
        Me.tabTemplates.ResumeLayout(False)
        Me.tpSymbolBased.ResumeLayout(False)
        CType(Me.tdbSymbolBased, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOptionBased.ResumeLayout(False)
        CType(Me.tdbOptionBased, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSpreadBased.ResumeLayout(False)
        CType(Me.tdbSpreadBased, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
