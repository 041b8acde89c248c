<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVirtualConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVirtualConfig))
        Me.tdbVirtuals = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkVirtualsShow = New System.Windows.Forms.CheckBox()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblAbout = New System.Windows.Forms.Label()
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbVirtuals
        '
        Me.tdbVirtuals.AllowArrows = False
        Me.tdbVirtuals.AllowColMove = False
        Me.tdbVirtuals.AllowColSelect = False
        Me.tdbVirtuals.AllowFilter = False
        Me.tdbVirtuals.AllowRowSelect = False
        Me.tdbVirtuals.AllowSort = False
        Me.tdbVirtuals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbVirtuals.ExtendRightColumn = True
        Me.tdbVirtuals.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbVirtuals.Images.Add(CType(resources.GetObject("tdbVirtuals.Images"), System.Drawing.Image))
        Me.tdbVirtuals.Location = New System.Drawing.Point(4, 57)
        Me.tdbVirtuals.Name = "tdbVirtuals"
        Me.tdbVirtuals.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbVirtuals.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbVirtuals.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbVirtuals.PrintInfo.PageSettings = CType(resources.GetObject("tdbVirtuals.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbVirtuals.RecordSelectors = False
        Me.tdbVirtuals.Size = New System.Drawing.Size(277, 336)
        Me.tdbVirtuals.TabIndex = 1
        Me.tdbVirtuals.PropBag = resources.GetString("tdbVirtuals.PropBag")
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(217, 396)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.Text = "Save"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(147, 396)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        '
        'chkVirtualsShow
        '
        Me.chkVirtualsShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVirtualsShow.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkVirtualsShow.Location = New System.Drawing.Point(189, 34)
        Me.chkVirtualsShow.Margin = New System.Windows.Forms.Padding(2)
        Me.chkVirtualsShow.Name = "chkVirtualsShow"
        Me.chkVirtualsShow.Size = New System.Drawing.Size(92, 20)
        Me.chkVirtualsShow.TabIndex = 0
        Me.chkVirtualsShow.Text = "Show Selected"
        Me.chkVirtualsShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAbout
        '
        Me.lblAbout.Location = New System.Drawing.Point(4, 3)
        Me.lblAbout.Name = "lblAbout"
        Me.lblAbout.Size = New System.Drawing.Size(277, 31)
        Me.lblAbout.TabIndex = 4
        Me.lblAbout.Text = "Configure the virtual stops to be shown in the various trade editors throughout t" &
    "he software."
        '
        'frmVirtualConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(284, 422)
        Me.Controls.Add(Me.lblAbout)
        Me.Controls.Add(Me.chkVirtualsShow)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tdbVirtuals)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmVirtualConfig"
        Me.Text = "Configure Virtuals"
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tdbVirtuals As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdSave As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents chkVirtualsShow As CheckBox
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents lblAbout As Label
End Class
