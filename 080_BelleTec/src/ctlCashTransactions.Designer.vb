Partial Friend Class ctlCashTransactions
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

    Friend WithEvents tdbCashTransactions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdAddTransaction As System.Windows.Forms.Button
    Friend WithEvents cmdEditTransaction As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteTransaction As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tdbCashTransactions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdAddTransaction = New System.Windows.Forms.Button()
        Me.cmdEditTransaction = New System.Windows.Forms.Button()
        Me.cmdDeleteTransaction = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.tdbCashTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbCashTransactions
        '
        Me.tdbCashTransactions.AllowColMove = False
        Me.tdbCashTransactions.AllowColSelect = False
        Me.tdbCashTransactions.AllowRowSelect = False
        Me.tdbCashTransactions.AllowUpdate = False
        Me.tdbCashTransactions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbCashTransactions.ExtendRightColumn = True
        Me.tdbCashTransactions.Location = New System.Drawing.Point(2, 4)
        Me.tdbCashTransactions.Name = "tdbCashTransactions"
        Me.tdbCashTransactions.RecordSelectors = False
        Me.tdbCashTransactions.Size = New System.Drawing.Size(572, 282)
        Me.tdbCashTransactions.TabIndex = 2
        '
        'cmdAddTransaction
        '
        Me.cmdAddTransaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddTransaction.Location = New System.Drawing.Point(578, 4)
        Me.cmdAddTransaction.Name = "cmdAddTransaction"
        Me.cmdAddTransaction.Size = New System.Drawing.Size(96, 24)
        Me.cmdAddTransaction.TabIndex = 9
        Me.cmdAddTransaction.Text = "&Add"
        '
        'cmdEditTransaction
        '
        Me.cmdEditTransaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditTransaction.Location = New System.Drawing.Point(578, 32)
        Me.cmdEditTransaction.Name = "cmdEditTransaction"
        Me.cmdEditTransaction.Size = New System.Drawing.Size(96, 24)
        Me.cmdEditTransaction.TabIndex = 10
        Me.cmdEditTransaction.Text = "&Edit"
        '
        'cmdDeleteTransaction
        '
        Me.cmdDeleteTransaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteTransaction.Location = New System.Drawing.Point(578, 60)
        Me.cmdDeleteTransaction.Name = "cmdDeleteTransaction"
        Me.cmdDeleteTransaction.Size = New System.Drawing.Size(96, 24)
        Me.cmdDeleteTransaction.TabIndex = 11
        Me.cmdDeleteTransaction.Text = "&Delete"
        '
        'ctlCashTransactions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.cmdDeleteTransaction)
        Me.Controls.Add(Me.cmdEditTransaction)
        Me.Controls.Add(Me.cmdAddTransaction)
        Me.Controls.Add(Me.tdbCashTransactions)
        Me.Name = "ctlCashTransactions"
        Me.Size = New System.Drawing.Size(676, 288)
        CType(Me.tdbCashTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
