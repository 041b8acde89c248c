<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmITSEditor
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmITSEditor))
		Me.cmdEditMethod = New System.Windows.Forms.Button()
		Me.cmdDeleteMethod = New System.Windows.Forms.Button()
		Me.cmdNewMethod = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.tdbMethodsITS = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
		Me.chkSetPortSimTradesinFL = New System.Windows.Forms.CheckBox()
		CType(Me.tdbMethodsITS, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdEditMethod
		'
		Me.cmdEditMethod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdEditMethod.Location = New System.Drawing.Point(85, 437)
		Me.cmdEditMethod.Name = "cmdEditMethod"
		Me.cmdEditMethod.Size = New System.Drawing.Size(73, 22)
		Me.cmdEditMethod.TabIndex = 4
		Me.cmdEditMethod.Text = "Edit"
		Me.cmdEditMethod.UseVisualStyleBackColor = True
		'
		'cmdDeleteMethod
		'
		Me.cmdDeleteMethod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdDeleteMethod.Location = New System.Drawing.Point(164, 437)
		Me.cmdDeleteMethod.Name = "cmdDeleteMethod"
		Me.cmdDeleteMethod.Size = New System.Drawing.Size(73, 22)
		Me.cmdDeleteMethod.TabIndex = 6
		Me.cmdDeleteMethod.Text = "Delete"
		Me.cmdDeleteMethod.UseVisualStyleBackColor = True
		'
		'cmdNewMethod
		'
		Me.cmdNewMethod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdNewMethod.Location = New System.Drawing.Point(6, 437)
		Me.cmdNewMethod.Name = "cmdNewMethod"
		Me.cmdNewMethod.Size = New System.Drawing.Size(73, 22)
		Me.cmdNewMethod.TabIndex = 5
		Me.cmdNewMethod.Text = "New"
		Me.cmdNewMethod.UseVisualStyleBackColor = True
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Location = New System.Drawing.Point(274, 437)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(73, 22)
		Me.cmdClose.TabIndex = 4
		Me.cmdClose.Text = "Close"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'tdbMethodsITS
		'
		Me.tdbMethodsITS.AllowRowSelect = False
		Me.tdbMethodsITS.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
		Me.tdbMethodsITS.AllowSort = False
		Me.tdbMethodsITS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tdbMethodsITS.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbMethodsITS.ExtendRightColumn = True
		Me.tdbMethodsITS.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
		Me.tdbMethodsITS.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbMethodsITS.Images.Add(CType(resources.GetObject("tdbMethodsITS.Images"), System.Drawing.Image))
		Me.tdbMethodsITS.Location = New System.Drawing.Point(8, 12)
		Me.tdbMethodsITS.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
		Me.tdbMethodsITS.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbMethodsITS.Name = "tdbMethodsITS"
		Me.tdbMethodsITS.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbMethodsITS.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbMethodsITS.PreviewInfo.ZoomFactor = 75.0R
		Me.tdbMethodsITS.PrintInfo.PageSettings = CType(resources.GetObject("tdbMethodsITS.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbMethodsITS.RecordSelectors = False
		Me.tdbMethodsITS.Size = New System.Drawing.Size(336, 400)
		Me.tdbMethodsITS.TabIndex = 4
		Me.tdbMethodsITS.PropBag = resources.GetString("tdbMethodsITS.PropBag")
		'
		'chkSetPortSimTradesinFL
		'
		Me.chkSetPortSimTradesinFL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkSetPortSimTradesinFL.AutoSize = True
		Me.chkSetPortSimTradesinFL.Location = New System.Drawing.Point(8, 416)
		Me.chkSetPortSimTradesinFL.Name = "chkSetPortSimTradesinFL"
		Me.chkSetPortSimTradesinFL.Size = New System.Drawing.Size(289, 17)
		Me.chkSetPortSimTradesinFL.TabIndex = 7
		Me.chkSetPortSimTradesinFL.Text = "Set Portfolio Simulation Trades in FocusList AT Columns"
		Me.chkSetPortSimTradesinFL.UseVisualStyleBackColor = True
		'
		'frmITSEditor
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(357, 463)
		Me.Controls.Add(Me.chkSetPortSimTradesinFL)
		Me.Controls.Add(Me.tdbMethodsITS)
		Me.Controls.Add(Me.cmdNewMethod)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdEditMethod)
		Me.Controls.Add(Me.cmdDeleteMethod)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(365, 400)
		Me.Name = "frmITSEditor"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "ITS Methods"
		CType(Me.tdbMethodsITS, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdEditMethod As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteMethod As System.Windows.Forms.Button
    Friend WithEvents cmdNewMethod As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tdbMethodsITS As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkSetPortSimTradesinFL As CheckBox
End Class
