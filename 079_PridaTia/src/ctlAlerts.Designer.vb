<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlAlerts
    Inherits CallaRo.ctlBase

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tdbActiveAlerts As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbTrigAlerts As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlAlerts))
        Me.tdbActiveAlerts = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tdbTrigAlerts = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.mnuActiveAlerts = New System.Windows.Forms.ContextMenu()
        Me.mnuAddAlert = New System.Windows.Forms.MenuItem()
        Me.mnuEditAlert = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteActiveAlert = New System.Windows.Forms.MenuItem()
        Me.mnuTrigAlerts = New System.Windows.Forms.ContextMenu()
        Me.mnuDeleteTrigAlert = New System.Windows.Forms.MenuItem()
        CType(Me.tdbActiveAlerts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbTrigAlerts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbActiveAlerts
        '
        Me.tdbActiveAlerts.AllowColMove = False
        Me.tdbActiveAlerts.AllowColSelect = False
        Me.tdbActiveAlerts.AllowFilter = False
        Me.tdbActiveAlerts.AllowRowSelect = False
        Me.tdbActiveAlerts.AllowUpdate = False
        Me.tdbActiveAlerts.AllowUpdateOnBlur = False
        Me.tdbActiveAlerts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbActiveAlerts.ExtendRightColumn = True
        Me.tdbActiveAlerts.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbActiveAlerts.Images.Add(CType(resources.GetObject("tdbActiveAlerts.Images"), System.Drawing.Image))
        Me.tdbActiveAlerts.Location = New System.Drawing.Point(0, 0)
        Me.tdbActiveAlerts.Name = "tdbActiveAlerts"
        Me.tdbActiveAlerts.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbActiveAlerts.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbActiveAlerts.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbActiveAlerts.PrintInfo.PageSettings = CType(resources.GetObject("tdbActiveAlerts.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbActiveAlerts.RecordSelectors = False
        Me.tdbActiveAlerts.Size = New System.Drawing.Size(667, 132)
        Me.tdbActiveAlerts.TabIndex = 4
        Me.tdbActiveAlerts.Text = "Pending Alerts"
        Me.tdbActiveAlerts.PropBag = resources.GetString("tdbActiveAlerts.PropBag")
        '
        'tdbTrigAlerts
        '
        Me.tdbTrigAlerts.AllowColMove = False
        Me.tdbTrigAlerts.AllowColSelect = False
        Me.tdbTrigAlerts.AllowRowSelect = False
        Me.tdbTrigAlerts.AllowUpdate = False
        Me.tdbTrigAlerts.AllowUpdateOnBlur = False
        Me.tdbTrigAlerts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbTrigAlerts.ExtendRightColumn = True
        Me.tdbTrigAlerts.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbTrigAlerts.Images.Add(CType(resources.GetObject("tdbTrigAlerts.Images"), System.Drawing.Image))
        Me.tdbTrigAlerts.Location = New System.Drawing.Point(0, 140)
        Me.tdbTrigAlerts.Name = "tdbTrigAlerts"
        Me.tdbTrigAlerts.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbTrigAlerts.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbTrigAlerts.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbTrigAlerts.PrintInfo.PageSettings = CType(resources.GetObject("tdbTrigAlerts.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbTrigAlerts.RecordSelectors = False
        Me.tdbTrigAlerts.Size = New System.Drawing.Size(667, 140)
        Me.tdbTrigAlerts.TabIndex = 5
        Me.tdbTrigAlerts.Text = "Pending Alerts"
        Me.tdbTrigAlerts.PropBag = resources.GetString("tdbTrigAlerts.PropBag")
        '
        'mnuActiveAlerts
        '
        Me.mnuActiveAlerts.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddAlert, Me.mnuEditAlert, Me.mnuDeleteActiveAlert})
        '
        'mnuAddAlert
        '
        Me.mnuAddAlert.Index = 0
        Me.mnuAddAlert.Text = "Add Alert"
        '
        'mnuEditAlert
        '
        Me.mnuEditAlert.Index = 1
        Me.mnuEditAlert.Text = "Edit Alert"
        '
        'mnuDeleteActiveAlert
        '
        Me.mnuDeleteActiveAlert.Index = 2
        Me.mnuDeleteActiveAlert.Text = "Delete Alert"
        '
        'mnuTrigAlerts
        '
        Me.mnuTrigAlerts.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDeleteTrigAlert})
        '
        'mnuDeleteTrigAlert
        '
        Me.mnuDeleteTrigAlert.Index = 0
        Me.mnuDeleteTrigAlert.Text = "Delete Alert(s)"
        '
        'ctlAlerts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.tdbTrigAlerts)
        Me.Controls.Add(Me.tdbActiveAlerts)
        Me.Name = "ctlAlerts"
        Me.Size = New System.Drawing.Size(667, 280)
        CType(Me.tdbActiveAlerts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbTrigAlerts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents mnuActiveAlerts As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAddAlert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteActiveAlert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrigAlerts As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuDeleteTrigAlert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditAlert As System.Windows.Forms.MenuItem
End Class
