<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBatchDownload
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatusCaption As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblOverallProgress As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbProgressFile As System.Windows.Forms.ProgressBar
    Friend WithEvents pbProgressOverall As System.Windows.Forms.ProgressBar

    Public WithEvents lblElapsed As System.Windows.Forms.Label
    Public WithEvents tmrElapsed As System.Windows.Forms.Timer
    Friend WithEvents lblStatusMinor As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBatchDownload))
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.lblStatusCaption = New System.Windows.Forms.Label()
    Me.lblStatus = New System.Windows.Forms.Label()
    Me.pbProgressFile = New System.Windows.Forms.ProgressBar()
    Me.pbProgressOverall = New System.Windows.Forms.ProgressBar()
    Me.lblOverallProgress = New System.Windows.Forms.Label()
    Me.lblFile = New System.Windows.Forms.Label()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.lblStatusMinor = New System.Windows.Forms.Label()
    Me.lblElapsed = New System.Windows.Forms.Label()
    Me.tmrElapsed = New System.Windows.Forms.Timer(Me.components)
    Me.SuspendLayout
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Location = New System.Drawing.Point(190, 98)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(80, 22)
    Me.cmdCancel.TabIndex = 0
    Me.cmdCancel.Text = "&Cancel"
    '
    'lblStatusCaption
    '
    Me.lblStatusCaption.Location = New System.Drawing.Point(4, 8)
    Me.lblStatusCaption.Name = "lblStatusCaption"
    Me.lblStatusCaption.Size = New System.Drawing.Size(64, 16)
    Me.lblStatusCaption.TabIndex = 1
    Me.lblStatusCaption.Text = "Status:"
    '
    'lblStatus
    '
    Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblStatus.Location = New System.Drawing.Point(105, 9)
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(350, 13)
    Me.lblStatus.TabIndex = 2
    Me.lblStatus.Text = "Status Message"
    '
    'pbProgressFile
    '
    Me.pbProgressFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.pbProgressFile.Location = New System.Drawing.Point(109, 49)
    Me.pbProgressFile.Name = "pbProgressFile"
    Me.pbProgressFile.Size = New System.Drawing.Size(346, 16)
    Me.pbProgressFile.TabIndex = 3
    '
    'pbProgressOverall
    '
    Me.pbProgressOverall.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.pbProgressOverall.Location = New System.Drawing.Point(109, 28)
    Me.pbProgressOverall.Name = "pbProgressOverall"
    Me.pbProgressOverall.Size = New System.Drawing.Size(346, 16)
    Me.pbProgressOverall.TabIndex = 4
    '
    'lblOverallProgress
    '
    Me.lblOverallProgress.Location = New System.Drawing.Point(4, 28)
    Me.lblOverallProgress.Name = "lblOverallProgress"
    Me.lblOverallProgress.Size = New System.Drawing.Size(96, 16)
    Me.lblOverallProgress.TabIndex = 5
    Me.lblOverallProgress.Text = "Overall progress:"
    '
    'lblFile
    '
    Me.lblFile.Location = New System.Drawing.Point(4, 48)
    Me.lblFile.Name = "lblFile"
    Me.lblFile.Size = New System.Drawing.Size(64, 16)
    Me.lblFile.TabIndex = 6
    Me.lblFile.Text = "Progress:"
    '
    'lblStatusMinor
    '
    Me.lblStatusMinor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblStatusMinor.Location = New System.Drawing.Point(105, 69)
    Me.lblStatusMinor.Name = "lblStatusMinor"
    Me.lblStatusMinor.Size = New System.Drawing.Size(351, 16)
    Me.lblStatusMinor.TabIndex = 7
    Me.lblStatusMinor.Text = "Minor Status Message"
    '
    'lblElapsed
    '
    Me.lblElapsed.BackColor = System.Drawing.SystemColors.Control
    Me.lblElapsed.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblElapsed.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.lblElapsed.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblElapsed.Location = New System.Drawing.Point(439, 104)
    Me.lblElapsed.Name = "lblElapsed"
    Me.lblElapsed.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblElapsed.Size = New System.Drawing.Size(17, 17)
    Me.lblElapsed.TabIndex = 8
    Me.lblElapsed.Text = "0"
    '
    'frmBatchDownload
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(461, 128)
    Me.Controls.Add(Me.lblElapsed)
    Me.Controls.Add(Me.lblStatusMinor)
    Me.Controls.Add(Me.lblFile)
    Me.Controls.Add(Me.lblOverallProgress)
    Me.Controls.Add(Me.pbProgressOverall)
    Me.Controls.Add(Me.pbProgressFile)
    Me.Controls.Add(Me.lblStatus)
    Me.Controls.Add(Me.lblStatusCaption)
    Me.Controls.Add(Me.cmdCancel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
    Me.MaximizeBox = false
    Me.MinimizeBox = false
    Me.Name = "frmBatchDownload"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.Text = "frmBatchDownload"
    Me.ResumeLayout(false)

End Sub
End Class
