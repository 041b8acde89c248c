<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFulcrumList
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

            If mdvActiveFulcrums IsNot Nothing Then
                mdvActiveFulcrums.Dispose()
                mdvActiveFulcrums = Nothing
            End If

            If mdvExpiredFulcrums IsNot Nothing Then
                mdvExpiredFulcrums.Dispose()
                mdvExpiredFulcrums = Nothing
            End If

            If mdtFulcrums IsNot Nothing Then
                mdtFulcrums.Dispose()
                mdtFulcrums = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFulcrumList))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.tabFulcrums = New System.Windows.Forms.TabControl()
        Me.tpActiveFulcrums = New System.Windows.Forms.TabPage()
        Me.tdbActiveFulcrums = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tpExpiredFulcrums = New System.Windows.Forms.TabPage()
        Me.tdbExpiredFulcrums = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.mnuActiveFulcrums = New System.Windows.Forms.ContextMenu()
        Me.mnuEditFulcrum = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteActiveFulcrum = New System.Windows.Forms.MenuItem()
        Me.mnuExpiredFulcrums = New System.Windows.Forms.ContextMenu()
        Me.mnuEditExpiredFulcrum = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteExipredFulcrum = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteAllExipredFulcrum = New System.Windows.Forms.MenuItem()
        Me.chkActivate = New System.Windows.Forms.CheckBox()
        Me.tabFulcrums.SuspendLayout()
        Me.tpActiveFulcrums.SuspendLayout()
        CType(Me.tdbActiveFulcrums, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpExpiredFulcrums.SuspendLayout()
        CType(Me.tdbExpiredFulcrums, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(824, 272)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'tabFulcrums
        '
        Me.tabFulcrums.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabFulcrums.Controls.Add(Me.tpActiveFulcrums)
        Me.tabFulcrums.Controls.Add(Me.tpExpiredFulcrums)
        Me.tabFulcrums.Location = New System.Drawing.Point(4, 4)
        Me.tabFulcrums.Name = "tabFulcrums"
        Me.tabFulcrums.SelectedIndex = 0
        Me.tabFulcrums.Size = New System.Drawing.Size(885, 264)
        Me.tabFulcrums.TabIndex = 24
        '
        'tpActiveFulcrums
        '
        Me.tpActiveFulcrums.Controls.Add(Me.tdbActiveFulcrums)
        Me.tpActiveFulcrums.Location = New System.Drawing.Point(4, 22)
        Me.tpActiveFulcrums.Name = "tpActiveFulcrums"
        Me.tpActiveFulcrums.Padding = New System.Windows.Forms.Padding(3)
        Me.tpActiveFulcrums.Size = New System.Drawing.Size(877, 238)
        Me.tpActiveFulcrums.TabIndex = 0
        Me.tpActiveFulcrums.Text = "Active Fulcrums"
        Me.tpActiveFulcrums.UseVisualStyleBackColor = True
        '
        'tdbActiveFulcrums
        '
        Me.tdbActiveFulcrums.AllowArrows = False
        Me.tdbActiveFulcrums.AllowColMove = False
        Me.tdbActiveFulcrums.AllowColSelect = False
        Me.tdbActiveFulcrums.AllowFilter = False
        Me.tdbActiveFulcrums.AllowRowSelect = False
        Me.tdbActiveFulcrums.AllowUpdate = False
        Me.tdbActiveFulcrums.AllowUpdateOnBlur = False
        Me.tdbActiveFulcrums.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbActiveFulcrums.ExtendRightColumn = True
        Me.tdbActiveFulcrums.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbActiveFulcrums.Images.Add(CType(resources.GetObject("tdbActiveFulcrums.Images"), System.Drawing.Image))
        Me.tdbActiveFulcrums.Location = New System.Drawing.Point(3, 3)
        Me.tdbActiveFulcrums.Name = "tdbActiveFulcrums"
        Me.tdbActiveFulcrums.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbActiveFulcrums.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbActiveFulcrums.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbActiveFulcrums.PrintInfo.PageSettings = CType(resources.GetObject("tdbActiveFulcrums.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbActiveFulcrums.RecordSelectors = False
        Me.tdbActiveFulcrums.Size = New System.Drawing.Size(871, 232)
        Me.tdbActiveFulcrums.TabIndex = 0
        Me.tdbActiveFulcrums.PropBag = resources.GetString("tdbActiveFulcrums.PropBag")
        '
        'tpExpiredFulcrums
        '
        Me.tpExpiredFulcrums.Controls.Add(Me.tdbExpiredFulcrums)
        Me.tpExpiredFulcrums.Location = New System.Drawing.Point(4, 22)
        Me.tpExpiredFulcrums.Name = "tpExpiredFulcrums"
        Me.tpExpiredFulcrums.Padding = New System.Windows.Forms.Padding(3)
        Me.tpExpiredFulcrums.Size = New System.Drawing.Size(877, 238)
        Me.tpExpiredFulcrums.TabIndex = 1
        Me.tpExpiredFulcrums.Text = "Expired Fulcrums"
        Me.tpExpiredFulcrums.UseVisualStyleBackColor = True
        '
        'tdbExpiredFulcrums
        '
        Me.tdbExpiredFulcrums.AllowArrows = False
        Me.tdbExpiredFulcrums.AllowColMove = False
        Me.tdbExpiredFulcrums.AllowColSelect = False
        Me.tdbExpiredFulcrums.AllowFilter = False
        Me.tdbExpiredFulcrums.AllowRowSelect = False
        Me.tdbExpiredFulcrums.AllowUpdate = False
        Me.tdbExpiredFulcrums.AllowUpdateOnBlur = False
        Me.tdbExpiredFulcrums.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbExpiredFulcrums.ExtendRightColumn = True
        Me.tdbExpiredFulcrums.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbExpiredFulcrums.Images.Add(CType(resources.GetObject("tdbExpiredFulcrums.Images"), System.Drawing.Image))
        Me.tdbExpiredFulcrums.Location = New System.Drawing.Point(3, 3)
        Me.tdbExpiredFulcrums.Name = "tdbExpiredFulcrums"
        Me.tdbExpiredFulcrums.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbExpiredFulcrums.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbExpiredFulcrums.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbExpiredFulcrums.PrintInfo.PageSettings = CType(resources.GetObject("tdbExpiredFulcrums.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbExpiredFulcrums.RecordSelectors = False
        Me.tdbExpiredFulcrums.Size = New System.Drawing.Size(871, 232)
        Me.tdbExpiredFulcrums.TabIndex = 1
        Me.tdbExpiredFulcrums.PropBag = resources.GetString("tdbExpiredFulcrums.PropBag")
        '
        'mnuActiveFulcrums
        '
        Me.mnuActiveFulcrums.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditFulcrum, Me.mnuDeleteActiveFulcrum})
        '
        'mnuEditFulcrum
        '
        Me.mnuEditFulcrum.Index = 0
        Me.mnuEditFulcrum.Text = "Edit Fulcrum"
        '
        'mnuDeleteActiveFulcrum
        '
        Me.mnuDeleteActiveFulcrum.Index = 1
        Me.mnuDeleteActiveFulcrum.Text = "Delete Fulcrum"
        '
        'mnuExpiredFulcrums
        '
        Me.mnuExpiredFulcrums.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditExpiredFulcrum, Me.mnuDeleteExipredFulcrum, Me.mnuDeleteAllExipredFulcrum})
        '
        'mnuEditExpiredFulcrum
        '
        Me.mnuEditExpiredFulcrum.Index = 0
        Me.mnuEditExpiredFulcrum.Text = "Edit Fulcrum"
        '
        'mnuDeleteExipredFulcrum
        '
        Me.mnuDeleteExipredFulcrum.Index = 1
        Me.mnuDeleteExipredFulcrum.Text = "Delete Fulcrum"
        '
        'mnuDeleteAllExipredFulcrum
        '
        Me.mnuDeleteAllExipredFulcrum.Index = 2
        Me.mnuDeleteAllExipredFulcrum.Text = "Delete All"
        '
        'chkActivate
        '
        Me.chkActivate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkActivate.AutoSize = True
        Me.chkActivate.Location = New System.Drawing.Point(8, 279)
        Me.chkActivate.Name = "chkActivate"
        Me.chkActivate.Size = New System.Drawing.Size(110, 17)
        Me.chkActivate.TabIndex = 25
        Me.chkActivate.Text = "Activate Fulcrums"
        Me.chkActivate.UseVisualStyleBackColor = True
        '
        'frmFulcrumList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(892, 300)
        Me.Controls.Add(Me.chkActivate)
        Me.Controls.Add(Me.tabFulcrums)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFulcrumList"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Fulcrum / Trendline Trading Manager"
        Me.tabFulcrums.ResumeLayout(False)
        Me.tpActiveFulcrums.ResumeLayout(False)
        CType(Me.tdbActiveFulcrums, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpExpiredFulcrums.ResumeLayout(False)
        CType(Me.tdbExpiredFulcrums, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents tabFulcrums As System.Windows.Forms.TabControl
    Friend WithEvents tpActiveFulcrums As System.Windows.Forms.TabPage
    Friend WithEvents tpExpiredFulcrums As System.Windows.Forms.TabPage
    Friend WithEvents tdbActiveFulcrums As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents mnuActiveFulcrums As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuEditFulcrum As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteActiveFulcrum As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExpiredFulcrums As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuDeleteExipredFulcrum As System.Windows.Forms.MenuItem
    Friend WithEvents tdbExpiredFulcrums As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents mnuEditExpiredFulcrum As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteAllExipredFulcrum As System.Windows.Forms.MenuItem
    Friend WithEvents chkActivate As System.Windows.Forms.CheckBox

End Class
