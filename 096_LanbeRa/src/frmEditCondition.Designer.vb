<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditCondition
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditCondition))
    Me.fraStopParameters = New System.Windows.Forms.GroupBox()
    Me.tdbEditStopParams = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
    Me.cmdClose = New System.Windows.Forms.Button()
    Me.cmdApplyVBA = New System.Windows.Forms.Button()
    Me.cmdFormulaBuilder = New System.Windows.Forms.Button()
    Me.lblVBAEditor = New System.Windows.Forms.Label()
    Me.fraVBAEditor = New System.Windows.Forms.GroupBox()
    Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
    Me.fraStopParameters.SuspendLayout()
    CType(Me.tdbEditStopParams, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.fraVBAEditor.SuspendLayout()
    Me.SuspendLayout()
    '
    'fraStopParameters
    '
    Me.fraStopParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraStopParameters.Controls.Add(Me.tdbEditStopParams)
    Me.fraStopParameters.Location = New System.Drawing.Point(4, 3)
    Me.fraStopParameters.Name = "fraStopParameters"
    Me.fraStopParameters.Size = New System.Drawing.Size(257, 236)
    Me.fraStopParameters.TabIndex = 1
    Me.fraStopParameters.TabStop = False
    Me.fraStopParameters.Text = "Stop Parameters"
    '
    'tdbEditStopParams
    '
    Me.tdbEditStopParams.AllowArrows = False
    Me.tdbEditStopParams.AllowColMove = False
    Me.tdbEditStopParams.AllowColSelect = False
    Me.tdbEditStopParams.AllowFilter = False
    Me.tdbEditStopParams.AllowRowSelect = False
    Me.tdbEditStopParams.AllowSort = False
    Me.tdbEditStopParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tdbEditStopParams.ExtendRightColumn = True
    Me.tdbEditStopParams.GroupByCaption = "Drag a column header here to group by that column"
    Me.tdbEditStopParams.Images.Add(CType(resources.GetObject("tdbEditStopParams.Images"), System.Drawing.Image))
    Me.tdbEditStopParams.Location = New System.Drawing.Point(4, 16)
    Me.tdbEditStopParams.Name = "tdbEditStopParams"
    Me.tdbEditStopParams.PreviewInfo.Location = New System.Drawing.Point(0, 0)
    Me.tdbEditStopParams.PreviewInfo.Size = New System.Drawing.Size(0, 0)
    Me.tdbEditStopParams.PreviewInfo.ZoomFactor = 75.0R
    Me.tdbEditStopParams.PrintInfo.PageSettings = CType(resources.GetObject("tdbEditStopParams.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
    Me.tdbEditStopParams.RecordSelectors = False
    Me.tdbEditStopParams.Size = New System.Drawing.Size(249, 215)
    Me.tdbEditStopParams.TabIndex = 4
    Me.tdbEditStopParams.PropBag = resources.GetString("tdbEditStopParams.PropBag")
    '
    'cmdClose
    '
    Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdClose.Location = New System.Drawing.Point(197, 242)
    Me.cmdClose.Name = "cmdClose"
    Me.cmdClose.Size = New System.Drawing.Size(64, 24)
    Me.cmdClose.TabIndex = 5
    Me.cmdClose.Text = "Close"
    '
    'cmdApplyVBA
    '
    Me.cmdApplyVBA.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdApplyVBA.Location = New System.Drawing.Point(188, 207)
    Me.cmdApplyVBA.Name = "cmdApplyVBA"
    Me.cmdApplyVBA.Size = New System.Drawing.Size(64, 24)
    Me.cmdApplyVBA.TabIndex = 12
    Me.cmdApplyVBA.Text = "Apply"
    '
    'cmdFormulaBuilder
    '
    Me.cmdFormulaBuilder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdFormulaBuilder.Location = New System.Drawing.Point(82, 207)
    Me.cmdFormulaBuilder.Name = "cmdFormulaBuilder"
    Me.cmdFormulaBuilder.Size = New System.Drawing.Size(100, 24)
    Me.cmdFormulaBuilder.TabIndex = 11
    Me.cmdFormulaBuilder.Text = "Formula Builder"
    '
    'lblVBAEditor
    '
    Me.lblVBAEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblVBAEditor.Location = New System.Drawing.Point(6, 19)
    Me.lblVBAEditor.Name = "lblVBAEditor"
    Me.lblVBAEditor.Size = New System.Drawing.Size(243, 183)
    Me.lblVBAEditor.TabIndex = 10
    '
    'fraVBAEditor
    '
    Me.fraVBAEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraVBAEditor.Controls.Add(Me.lblVBAEditor)
    Me.fraVBAEditor.Controls.Add(Me.cmdApplyVBA)
    Me.fraVBAEditor.Controls.Add(Me.cmdFormulaBuilder)
    Me.fraVBAEditor.Location = New System.Drawing.Point(4, 3)
    Me.fraVBAEditor.Name = "fraVBAEditor"
    Me.fraVBAEditor.Size = New System.Drawing.Size(257, 236)
    Me.fraVBAEditor.TabIndex = 13
    Me.fraVBAEditor.TabStop = False
    Me.fraVBAEditor.Text = "VBA Editor"
    '
    'frmEditCondition
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(265, 268)
    Me.Controls.Add(Me.fraStopParameters)
    Me.Controls.Add(Me.cmdClose)
    Me.Controls.Add(Me.fraVBAEditor)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.Name = "frmEditCondition"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "Edit Condition"
    Me.fraStopParameters.ResumeLayout(False)
    CType(Me.tdbEditStopParams, System.ComponentModel.ISupportInitialize).EndInit()
    Me.fraVBAEditor.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents fraStopParameters As System.Windows.Forms.GroupBox
  Friend WithEvents tdbEditStopParams As C1.Win.C1TrueDBGrid.C1TrueDBGrid
  Friend WithEvents cmdClose As System.Windows.Forms.Button
  Friend WithEvents cmdApplyVBA As System.Windows.Forms.Button
  Friend WithEvents cmdFormulaBuilder As System.Windows.Forms.Button
  Friend WithEvents lblVBAEditor As System.Windows.Forms.Label
  Friend WithEvents fraVBAEditor As System.Windows.Forms.GroupBox
  Friend WithEvents ttMain As System.Windows.Forms.ToolTip
End Class
