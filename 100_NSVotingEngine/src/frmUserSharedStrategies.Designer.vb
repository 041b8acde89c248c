<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserSharedStrategies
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserSharedStrategies))
        Me.tdbStrategies = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdDownload = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbStrategies
        '
        Me.tdbStrategies.AllowColMove = False
        Me.tdbStrategies.AllowColSelect = False
        Me.tdbStrategies.AllowRowSelect = False
        Me.tdbStrategies.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStrategies.AllowSort = False
        Me.tdbStrategies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStrategies.ExtendRightColumn = True
        Me.tdbStrategies.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStrategies.Images.Add(CType(resources.GetObject("tdbStrategies.Images"), System.Drawing.Image))
        Me.tdbStrategies.Location = New System.Drawing.Point(12, 12)
        Me.tdbStrategies.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbStrategies.Name = "tdbStrategies"
        Me.tdbStrategies.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStrategies.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStrategies.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStrategies.PrintInfo.PageSettings = CType(resources.GetObject("tdbStrategies.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStrategies.Size = New System.Drawing.Size(1227, 532)
        Me.tdbStrategies.TabIndex = 4
        Me.tdbStrategies.Text = "C1TrueDBGrid1"
        Me.tdbStrategies.PropBag = resources.GetString("tdbStrategies.PropBag")
        '
        'cmdDownload
        '
        Me.cmdDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDownload.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDownload.Location = New System.Drawing.Point(1065, 557)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(83, 23)
        Me.cmdDownload.TabIndex = 5
        Me.cmdDownload.Text = "Download..."
        Me.cmdDownload.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(1156, 557)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(83, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(965, 557)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(92, 23)
        Me.cmdDelete.TabIndex = 6
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'frmUserSharedStrategies
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1251, 587)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.tdbStrategies)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserSharedStrategies"
        Me.Text = "Shared Strategies"
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tdbStrategies As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
End Class
