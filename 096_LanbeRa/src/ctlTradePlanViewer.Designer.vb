Partial Class ctlTradePlanViewer
    Inherits CallaRo.ctlBase

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlTradePlanViewer))
		Me.fraTradePlan = New System.Windows.Forms.GroupBox
		Me.tdbTradePlan = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
		Me.fraTradePlan.SuspendLayout()
		CType(Me.tdbTradePlan, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fraTradePlan
		'
		Me.fraTradePlan.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraTradePlan.Controls.Add(Me.tdbTradePlan)
		Me.fraTradePlan.Location = New System.Drawing.Point(0, 0)
		Me.fraTradePlan.Name = "fraTradePlan"
		Me.fraTradePlan.Size = New System.Drawing.Size(360, 220)
		Me.fraTradePlan.TabIndex = 20
		Me.fraTradePlan.TabStop = False
		Me.fraTradePlan.Text = "Trade Plan View"
		'
		'tdbTradePlan
		'
		Me.tdbTradePlan.AllowArrows = False
		Me.tdbTradePlan.AllowColMove = False
		Me.tdbTradePlan.AllowColSelect = False
		Me.tdbTradePlan.AllowFilter = False
		Me.tdbTradePlan.AllowRowSelect = False
		Me.tdbTradePlan.AllowSort = False
		Me.tdbTradePlan.AllowUpdate = False
		Me.tdbTradePlan.AllowUpdateOnBlur = False
		Me.tdbTradePlan.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tdbTradePlan.ExtendRightColumn = True
		Me.tdbTradePlan.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbTradePlan.Images.Add(CType(resources.GetObject("tdbTradePlan.Images"), System.Drawing.Image))
		Me.tdbTradePlan.Location = New System.Drawing.Point(4, 16)
		Me.tdbTradePlan.Name = "tdbTradePlan"
		Me.tdbTradePlan.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbTradePlan.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbTradePlan.PreviewInfo.ZoomFactor = 75
		Me.tdbTradePlan.PrintInfo.PageSettings = CType(resources.GetObject("tdbTradePlan.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbTradePlan.RecordSelectors = False
		Me.tdbTradePlan.Size = New System.Drawing.Size(352, 200)
		Me.tdbTradePlan.TabIndex = 21
		Me.tdbTradePlan.PropBag = resources.GetString("tdbTradePlan.PropBag")
		'
		'ctlTradePlanViewer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.fraTradePlan)
		Me.Name = "ctlTradePlanViewer"
		Me.Size = New System.Drawing.Size(360, 220)
		Me.fraTradePlan.ResumeLayout(False)
		CType(Me.tdbTradePlan, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents fraTradePlan As System.Windows.Forms.GroupBox
	Friend WithEvents ttMain As System.Windows.Forms.ToolTip
	Friend WithEvents tdbTradePlan As C1.Win.C1TrueDBGrid.C1TrueDBGrid

#End Region

End Class
