Imports CallaRo

Partial Friend Class ctlThrottleOrders
    Inherits ctlBase

#Region "Windows Controls"
    Friend WithEvents tdbOrders As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdSubmitOrders As Button
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents lblBP As Label
    Friend WithEvents lblAccount As Label
    Friend WithEvents lblBPRequired As Label
    Friend WithEvents lblAccountSource As Label
#End Region

#Region "Component Designer Code"

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlThrottleOrders))
        Me.cmdSubmitOrders = New System.Windows.Forms.Button()
        Me.tdbOrders = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.lblBP = New System.Windows.Forms.Label()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.lblBPRequired = New System.Windows.Forms.Label()
        Me.lblAccountSource = New System.Windows.Forms.Label()
        CType(Me.tdbOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdSubmitOrders
        '
        Me.cmdSubmitOrders.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSubmitOrders.Location = New System.Drawing.Point(300, 293)
        Me.cmdSubmitOrders.Name = "cmdSubmitOrders"
        Me.cmdSubmitOrders.Size = New System.Drawing.Size(84, 24)
        Me.cmdSubmitOrders.TabIndex = 9
        Me.cmdSubmitOrders.Text = "&Submit Orders"
        '
        'tdbOrders
        '
        Me.tdbOrders.AllowArrows = False
        Me.tdbOrders.AllowColMove = False
        Me.tdbOrders.AllowColSelect = False
        Me.tdbOrders.AllowRowSelect = False
        Me.tdbOrders.AllowUpdateOnBlur = False
        Me.tdbOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbOrders.ExtendRightColumn = True
        Me.tdbOrders.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbOrders.Images.Add(CType(resources.GetObject("tdbOrders.Images"), System.Drawing.Image))
        Me.tdbOrders.Location = New System.Drawing.Point(2, 4)
        Me.tdbOrders.Name = "tdbOrders"
        Me.tdbOrders.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbOrders.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbOrders.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbOrders.PrintInfo.PageSettings = CType(resources.GetObject("tdbOrders.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbOrders.RecordSelectors = False
        Me.tdbOrders.Size = New System.Drawing.Size(382, 283)
        Me.tdbOrders.TabIndex = 2
        Me.tdbOrders.PropBag = resources.GetString("tdbOrders.PropBag")
        '
        'lblBP
        '
        Me.lblBP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBP.Location = New System.Drawing.Point(3, 289)
        Me.lblBP.Name = "lblBP"
        Me.lblBP.Size = New System.Drawing.Size(83, 16)
        Me.lblBP.TabIndex = 16
        Me.lblBP.Text = "Required BP:"
        '
        'lblAccount
        '
        Me.lblAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAccount.Location = New System.Drawing.Point(3, 305)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(83, 16)
        Me.lblAccount.TabIndex = 17
        Me.lblAccount.Text = "Account:"
        '
        'lblBPRequired
        '
        Me.lblBPRequired.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBPRequired.Location = New System.Drawing.Point(92, 289)
        Me.lblBPRequired.Name = "lblBPRequired"
        Me.lblBPRequired.Size = New System.Drawing.Size(202, 16)
        Me.lblBPRequired.TabIndex = 18
        '
        'lblAccountSource
        '
        Me.lblAccountSource.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAccountSource.Location = New System.Drawing.Point(92, 305)
        Me.lblAccountSource.Name = "lblAccountSource"
        Me.lblAccountSource.Size = New System.Drawing.Size(202, 16)
        Me.lblAccountSource.TabIndex = 19
        '
        'ctlThrottleOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.lblAccountSource)
        Me.Controls.Add(Me.lblBPRequired)
        Me.Controls.Add(Me.lblAccount)
        Me.Controls.Add(Me.lblBP)
        Me.Controls.Add(Me.cmdSubmitOrders)
        Me.Controls.Add(Me.tdbOrders)
        Me.Name = "ctlThrottleOrders"
        Me.Size = New System.Drawing.Size(387, 319)
        CType(Me.tdbOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
