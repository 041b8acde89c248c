Partial Friend Class ctlHistOrders
    Inherits CallaRo.ctlBase

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tdbHistOrders As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents mnuOrders As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuOrdersDelete As System.Windows.Forms.MenuItem
    Friend WithEvents cmdDeleteOrder As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tdbHistOrders = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.mnuOrders = New System.Windows.Forms.ContextMenu()
        Me.mnuOrdersDelete = New System.Windows.Forms.MenuItem()
        Me.cmdDeleteOrder = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.tdbHistOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbHistOrders
        '
        Me.tdbHistOrders.AllowColMove = False
        Me.tdbHistOrders.AllowColSelect = False
        Me.tdbHistOrders.AllowRowSelect = False
        Me.tdbHistOrders.AllowUpdate = False
        Me.tdbHistOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbHistOrders.ExtendRightColumn = True
        Me.tdbHistOrders.Location = New System.Drawing.Point(2, 4)
        Me.tdbHistOrders.Name = "tdbHistOrders"
        Me.tdbHistOrders.RecordSelectors = False
        Me.tdbHistOrders.Size = New System.Drawing.Size(572, 282)
        Me.tdbHistOrders.TabIndex = 2
        '
        'mnuOrders
        '
        Me.mnuOrders.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOrdersDelete})
        '
        'mnuOrdersDelete
        '
        Me.mnuOrdersDelete.Index = 0
        Me.mnuOrdersDelete.Text = "Delete Order"
        '
        'cmdDeleteOrder
        '
        Me.cmdDeleteOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteOrder.Location = New System.Drawing.Point(578, 4)
        Me.cmdDeleteOrder.Name = "cmdDeleteOrder"
        Me.cmdDeleteOrder.Size = New System.Drawing.Size(96, 24)
        Me.cmdDeleteOrder.TabIndex = 9
        Me.cmdDeleteOrder.Text = "&Delete Order"
        '
        'ctlHistOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.cmdDeleteOrder)
        Me.Controls.Add(Me.tdbHistOrders)
        Me.Name = "ctlHistOrders"
        Me.Size = New System.Drawing.Size(676, 288)
        CType(Me.tdbHistOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
