<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMatrixRun
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            sbMainStatus.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents cmdReset As System.Windows.Forms.Button
    Public WithEvents fraCertaintyResults As System.Windows.Forms.GroupBox
    Public WithEvents txtLongs As System.Windows.Forms.TextBox
    Public WithEvents txtShorts As System.Windows.Forms.TextBox
    Public WithEvents lblShorts As System.Windows.Forms.Label
    Public WithEvents lblLongs As System.Windows.Forms.Label
    Public WithEvents cmdStop As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblctlFitnessCurve1 As System.Windows.Forms.Label
    Friend WithEvents lblctlMatrixSettings1 As System.Windows.Forms.Label
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbMainStatus As System.Windows.Forms.StatusBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMatrixRun))
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.fraCertaintyResults = New System.Windows.Forms.GroupBox()
        Me.lblctlFitnessCurve1 = New System.Windows.Forms.Label()
        Me.txtLongs = New System.Windows.Forms.TextBox()
        Me.txtShorts = New System.Windows.Forms.TextBox()
        Me.lblShorts = New System.Windows.Forms.Label()
        Me.lblLongs = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.sbMainStatus = New System.Windows.Forms.StatusBar()
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel()
        Me.lblctlMatrixSettings1 = New System.Windows.Forms.Label()
        Me.fraCertaintyResults.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStop.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStop.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStop.Location = New System.Drawing.Point(264, 537)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStop.Size = New System.Drawing.Size(64, 24)
        Me.cmdStop.TabIndex = 0
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdReset.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReset.Location = New System.Drawing.Point(335, 537)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdReset.Size = New System.Drawing.Size(64, 24)
        Me.cmdReset.TabIndex = 9
        Me.cmdReset.Text = "&Reset"
        Me.cmdReset.UseVisualStyleBackColor = False
        '
        'fraCertaintyResults
        '
        Me.fraCertaintyResults.BackColor = System.Drawing.SystemColors.Control
        Me.fraCertaintyResults.Controls.Add(Me.lblctlFitnessCurve1)
        Me.fraCertaintyResults.Controls.Add(Me.txtLongs)
        Me.fraCertaintyResults.Controls.Add(Me.txtShorts)
        Me.fraCertaintyResults.Controls.Add(Me.lblShorts)
        Me.fraCertaintyResults.Controls.Add(Me.lblLongs)
        Me.fraCertaintyResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCertaintyResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCertaintyResults.Location = New System.Drawing.Point(2, 300)
        Me.fraCertaintyResults.Name = "fraCertaintyResults"
        Me.fraCertaintyResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCertaintyResults.Size = New System.Drawing.Size(398, 232)
        Me.fraCertaintyResults.TabIndex = 46
        Me.fraCertaintyResults.TabStop = False
        Me.fraCertaintyResults.Text = "Certainty Results"
        '
        'lblctlFitnessCurve1
        '
        Me.lblctlFitnessCurve1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblctlFitnessCurve1.Location = New System.Drawing.Point(8, 17)
        Me.lblctlFitnessCurve1.Name = "lblctlFitnessCurve1"
        Me.lblctlFitnessCurve1.Size = New System.Drawing.Size(383, 208)
        Me.lblctlFitnessCurve1.TabIndex = 26
        Me.lblctlFitnessCurve1.Text = "ctlFitnessCurve1"
        Me.lblctlFitnessCurve1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlFitnessCurve1.Visible = False
        '
        'txtLongs
        '
        Me.txtLongs.AcceptsReturn = True
        Me.txtLongs.BackColor = System.Drawing.SystemColors.Window
        Me.txtLongs.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLongs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLongs.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLongs.Location = New System.Drawing.Point(520, 56)
        Me.txtLongs.MaxLength = 0
        Me.txtLongs.Multiline = True
        Me.txtLongs.Name = "txtLongs"
        Me.txtLongs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLongs.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLongs.Size = New System.Drawing.Size(160, 65)
        Me.txtLongs.TabIndex = 9
        '
        'txtShorts
        '
        Me.txtShorts.AcceptsReturn = True
        Me.txtShorts.BackColor = System.Drawing.SystemColors.Window
        Me.txtShorts.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtShorts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShorts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtShorts.Location = New System.Drawing.Point(520, 144)
        Me.txtShorts.MaxLength = 0
        Me.txtShorts.Multiline = True
        Me.txtShorts.Name = "txtShorts"
        Me.txtShorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtShorts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtShorts.Size = New System.Drawing.Size(168, 65)
        Me.txtShorts.TabIndex = 10
        '
        'lblShorts
        '
        Me.lblShorts.BackColor = System.Drawing.SystemColors.Control
        Me.lblShorts.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShorts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShorts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShorts.Location = New System.Drawing.Point(520, 128)
        Me.lblShorts.Name = "lblShorts"
        Me.lblShorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShorts.Size = New System.Drawing.Size(73, 17)
        Me.lblShorts.TabIndex = 24
        Me.lblShorts.Text = "Shorts"
        '
        'lblLongs
        '
        Me.lblLongs.BackColor = System.Drawing.SystemColors.Control
        Me.lblLongs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLongs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLongs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLongs.Location = New System.Drawing.Point(520, 40)
        Me.lblLongs.Name = "lblLongs"
        Me.lblLongs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLongs.Size = New System.Drawing.Size(73, 17)
        Me.lblLongs.TabIndex = 23
        Me.lblLongs.Text = "Longs"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(335, 537)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        Me.cmdOk.Visible = False
        '
        'sbMainStatus
        '
        Me.sbMainStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbMainStatus.Location = New System.Drawing.Point(0, 564)
        Me.sbMainStatus.Name = "sbMainStatus"
        Me.sbMainStatus.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.sbMainStatus.ShowPanels = True
        Me.sbMainStatus.Size = New System.Drawing.Size(402, 22)
        Me.sbMainStatus.TabIndex = 55
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 285
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        Me.StatusBarPanel2.Width = 180
        '
        'lblctlMatrixSettings1
        '
        Me.lblctlMatrixSettings1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblctlMatrixSettings1.Location = New System.Drawing.Point(0, -1)
        Me.lblctlMatrixSettings1.Name = "lblctlMatrixSettings1"
        Me.lblctlMatrixSettings1.Size = New System.Drawing.Size(402, 300)
        Me.lblctlMatrixSettings1.TabIndex = 56
        Me.lblctlMatrixSettings1.Text = "ctMatrixSettings1"
        Me.lblctlMatrixSettings1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlMatrixSettings1.Visible = False
        '
        'frmMatrixRun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(402, 586)
        Me.Controls.Add(Me.lblctlMatrixSettings1)
        Me.Controls.Add(Me.sbMainStatus)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.fraCertaintyResults)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMatrixRun"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Train Matrix"
        Me.fraCertaintyResults.ResumeLayout(False)
        Me.fraCertaintyResults.PerformLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
