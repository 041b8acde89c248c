<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockExpectancy
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockExpectancy))
        Me.lblLookback = New System.Windows.Forms.Label()
        Me.numTradesAvgPPT = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numMinAvgPPT = New System.Windows.Forms.NumericUpDown()
        Me.numMinHitRate = New System.Windows.Forms.NumericUpDown()
        Me.lblPercMinAvgPPT = New System.Windows.Forms.Label()
        Me.lblPercMinHitRate = New System.Windows.Forms.Label()
        Me.chkMinAvgPPT = New System.Windows.Forms.CheckBox()
        Me.chkMinHitRate = New System.Windows.Forms.CheckBox()
        Me.lblPercMinAvgAPR = New System.Windows.Forms.Label()
        Me.numMinAvgAPR = New System.Windows.Forms.NumericUpDown()
        Me.chkMinAvgAPR = New System.Windows.Forms.CheckBox()
        Me.lblPercMinPPT = New System.Windows.Forms.Label()
        Me.numMinPPT = New System.Windows.Forms.NumericUpDown()
        Me.chkMinPPT = New System.Windows.Forms.CheckBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.numMaxBarsAvgPPT = New System.Windows.Forms.NumericUpDown()
        Me.lblHeaderLine = New System.Windows.Forms.Label()
        Me.numTradesHitRate = New System.Windows.Forms.NumericUpDown()
        Me.numMaxBarsHitRate = New System.Windows.Forms.NumericUpDown()
        Me.numTradesAvgAPR = New System.Windows.Forms.NumericUpDown()
        Me.numMaxBarsAvgAPR = New System.Windows.Forms.NumericUpDown()
        Me.numTradesPPT = New System.Windows.Forms.NumericUpDown()
        Me.numMaxBarsPPT = New System.Windows.Forms.NumericUpDown()
        CType(Me.numTradesAvgPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinAvgPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinHitRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinAvgAPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxBarsAvgPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTradesHitRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxBarsHitRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTradesAvgAPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxBarsAvgAPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTradesPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxBarsPPT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLookback
        '
        Me.lblLookback.AutoSize = True
        Me.lblLookback.Location = New System.Drawing.Point(355, 17)
        Me.lblLookback.Name = "lblLookback"
        Me.lblLookback.Size = New System.Drawing.Size(55, 13)
        Me.lblLookback.TabIndex = 0
        Me.lblLookback.Text = "Lookback"
        '
        'numTradesAvgPPT
        '
        Me.numTradesAvgPPT.Location = New System.Drawing.Point(255, 94)
        Me.numTradesAvgPPT.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numTradesAvgPPT.Name = "numTradesAvgPPT"
        Me.numTradesAvgPPT.Size = New System.Drawing.Size(62, 20)
        Me.numTradesAvgPPT.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(265, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Trades"
        '
        'numMinAvgPPT
        '
        Me.numMinAvgPPT.DecimalPlaces = 2
        Me.numMinAvgPPT.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numMinAvgPPT.Location = New System.Drawing.Point(169, 94)
        Me.numMinAvgPPT.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMinAvgPPT.Name = "numMinAvgPPT"
        Me.numMinAvgPPT.Size = New System.Drawing.Size(62, 20)
        Me.numMinAvgPPT.TabIndex = 10
        '
        'numMinHitRate
        '
        Me.numMinHitRate.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numMinHitRate.Location = New System.Drawing.Point(169, 41)
        Me.numMinHitRate.Name = "numMinHitRate"
        Me.numMinHitRate.Size = New System.Drawing.Size(62, 20)
        Me.numMinHitRate.TabIndex = 2
        '
        'lblPercMinAvgPPT
        '
        Me.lblPercMinAvgPPT.AutoSize = True
        Me.lblPercMinAvgPPT.Location = New System.Drawing.Point(234, 98)
        Me.lblPercMinAvgPPT.Name = "lblPercMinAvgPPT"
        Me.lblPercMinAvgPPT.Size = New System.Drawing.Size(15, 13)
        Me.lblPercMinAvgPPT.TabIndex = 0
        Me.lblPercMinAvgPPT.Text = "%"
        '
        'lblPercMinHitRate
        '
        Me.lblPercMinHitRate.AutoSize = True
        Me.lblPercMinHitRate.Location = New System.Drawing.Point(234, 43)
        Me.lblPercMinHitRate.Name = "lblPercMinHitRate"
        Me.lblPercMinHitRate.Size = New System.Drawing.Size(15, 13)
        Me.lblPercMinHitRate.TabIndex = 0
        Me.lblPercMinHitRate.Text = "%"
        '
        'chkMinAvgPPT
        '
        Me.chkMinAvgPPT.AutoSize = True
        Me.chkMinAvgPPT.Location = New System.Drawing.Point(12, 94)
        Me.chkMinAvgPPT.Name = "chkMinAvgPPT"
        Me.chkMinAvgPPT.Size = New System.Drawing.Size(137, 17)
        Me.chkMinAvgPPT.TabIndex = 9
        Me.chkMinAvgPPT.Text = "Minimum Average PPT:"
        Me.chkMinAvgPPT.UseVisualStyleBackColor = True
        '
        'chkMinHitRate
        '
        Me.chkMinHitRate.AutoSize = True
        Me.chkMinHitRate.Location = New System.Drawing.Point(12, 42)
        Me.chkMinHitRate.Name = "chkMinHitRate"
        Me.chkMinHitRate.Size = New System.Drawing.Size(112, 17)
        Me.chkMinHitRate.TabIndex = 1
        Me.chkMinHitRate.Text = "Minimum Hit Rate:"
        Me.chkMinHitRate.UseVisualStyleBackColor = True
        '
        'lblPercMinAvgAPR
        '
        Me.lblPercMinAvgAPR.AutoSize = True
        Me.lblPercMinAvgAPR.Location = New System.Drawing.Point(234, 66)
        Me.lblPercMinAvgAPR.Name = "lblPercMinAvgAPR"
        Me.lblPercMinAvgAPR.Size = New System.Drawing.Size(15, 13)
        Me.lblPercMinAvgAPR.TabIndex = 0
        Me.lblPercMinAvgAPR.Text = "%"
        '
        'numMinAvgAPR
        '
        Me.numMinAvgAPR.Location = New System.Drawing.Point(169, 67)
        Me.numMinAvgAPR.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMinAvgAPR.Name = "numMinAvgAPR"
        Me.numMinAvgAPR.Size = New System.Drawing.Size(62, 20)
        Me.numMinAvgAPR.TabIndex = 6
        '
        'chkMinAvgAPR
        '
        Me.chkMinAvgAPR.AutoSize = True
        Me.chkMinAvgAPR.Location = New System.Drawing.Point(12, 67)
        Me.chkMinAvgAPR.Name = "chkMinAvgAPR"
        Me.chkMinAvgAPR.Size = New System.Drawing.Size(138, 17)
        Me.chkMinAvgAPR.TabIndex = 5
        Me.chkMinAvgAPR.Text = "Minimum Average APR:"
        Me.chkMinAvgAPR.UseVisualStyleBackColor = True
        '
        'lblPercMinPPT
        '
        Me.lblPercMinPPT.AutoSize = True
        Me.lblPercMinPPT.Location = New System.Drawing.Point(234, 121)
        Me.lblPercMinPPT.Name = "lblPercMinPPT"
        Me.lblPercMinPPT.Size = New System.Drawing.Size(15, 13)
        Me.lblPercMinPPT.TabIndex = 0
        Me.lblPercMinPPT.Text = "%"
        '
        'numMinPPT
        '
        Me.numMinPPT.DecimalPlaces = 2
        Me.numMinPPT.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numMinPPT.Location = New System.Drawing.Point(169, 119)
        Me.numMinPPT.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numMinPPT.Name = "numMinPPT"
        Me.numMinPPT.Size = New System.Drawing.Size(62, 20)
        Me.numMinPPT.TabIndex = 14
        '
        'chkMinPPT
        '
        Me.chkMinPPT.AutoSize = True
        Me.chkMinPPT.Location = New System.Drawing.Point(12, 120)
        Me.chkMinPPT.Name = "chkMinPPT"
        Me.chkMinPPT.Size = New System.Drawing.Size(94, 17)
        Me.chkMinPPT.TabIndex = 13
        Me.chkMinPPT.Text = "Minimum PPT:"
        Me.chkMinPPT.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(345, 156)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(67, 26)
        Me.cmdOk.TabIndex = 18
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(272, 156)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 26)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(179, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Value"
        '
        'numMaxBarsAvgPPT
        '
        Me.numMaxBarsAvgPPT.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMaxBarsAvgPPT.Location = New System.Drawing.Point(350, 93)
        Me.numMaxBarsAvgPPT.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numMaxBarsAvgPPT.Name = "numMaxBarsAvgPPT"
        Me.numMaxBarsAvgPPT.Size = New System.Drawing.Size(62, 20)
        Me.numMaxBarsAvgPPT.TabIndex = 12
        '
        'lblHeaderLine
        '
        Me.lblHeaderLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHeaderLine.Location = New System.Drawing.Point(12, 34)
        Me.lblHeaderLine.Name = "lblHeaderLine"
        Me.lblHeaderLine.Size = New System.Drawing.Size(400, 1)
        Me.lblHeaderLine.TabIndex = 5
        '
        'numTradesHitRate
        '
        Me.numTradesHitRate.Location = New System.Drawing.Point(255, 41)
        Me.numTradesHitRate.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numTradesHitRate.Name = "numTradesHitRate"
        Me.numTradesHitRate.Size = New System.Drawing.Size(62, 20)
        Me.numTradesHitRate.TabIndex = 3
        '
        'numMaxBarsHitRate
        '
        Me.numMaxBarsHitRate.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMaxBarsHitRate.Location = New System.Drawing.Point(350, 41)
        Me.numMaxBarsHitRate.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numMaxBarsHitRate.Name = "numMaxBarsHitRate"
        Me.numMaxBarsHitRate.Size = New System.Drawing.Size(62, 20)
        Me.numMaxBarsHitRate.TabIndex = 4
        '
        'numTradesAvgAPR
        '
        Me.numTradesAvgAPR.Location = New System.Drawing.Point(255, 67)
        Me.numTradesAvgAPR.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numTradesAvgAPR.Name = "numTradesAvgAPR"
        Me.numTradesAvgAPR.Size = New System.Drawing.Size(62, 20)
        Me.numTradesAvgAPR.TabIndex = 7
        '
        'numMaxBarsAvgAPR
        '
        Me.numMaxBarsAvgAPR.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMaxBarsAvgAPR.Location = New System.Drawing.Point(350, 67)
        Me.numMaxBarsAvgAPR.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numMaxBarsAvgAPR.Name = "numMaxBarsAvgAPR"
        Me.numMaxBarsAvgAPR.Size = New System.Drawing.Size(62, 20)
        Me.numMaxBarsAvgAPR.TabIndex = 8
        '
        'numTradesPPT
        '
        Me.numTradesPPT.Location = New System.Drawing.Point(255, 119)
        Me.numTradesPPT.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numTradesPPT.Name = "numTradesPPT"
        Me.numTradesPPT.Size = New System.Drawing.Size(62, 20)
        Me.numTradesPPT.TabIndex = 15
        '
        'numMaxBarsPPT
        '
        Me.numMaxBarsPPT.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMaxBarsPPT.Location = New System.Drawing.Point(350, 119)
        Me.numMaxBarsPPT.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numMaxBarsPPT.Name = "numMaxBarsPPT"
        Me.numMaxBarsPPT.Size = New System.Drawing.Size(62, 20)
        Me.numMaxBarsPPT.TabIndex = 16
        '
        'frmBlockExpectancy
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(426, 195)
        Me.Controls.Add(Me.lblHeaderLine)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkMinPPT)
        Me.Controls.Add(Me.chkMinHitRate)
        Me.Controls.Add(Me.chkMinAvgAPR)
        Me.Controls.Add(Me.numMinPPT)
        Me.Controls.Add(Me.chkMinAvgPPT)
        Me.Controls.Add(Me.numMinHitRate)
        Me.Controls.Add(Me.numMinAvgAPR)
        Me.Controls.Add(Me.numMinAvgPPT)
        Me.Controls.Add(Me.numMaxBarsAvgAPR)
        Me.Controls.Add(Me.numMaxBarsPPT)
        Me.Controls.Add(Me.numMaxBarsHitRate)
        Me.Controls.Add(Me.numMaxBarsAvgPPT)
        Me.Controls.Add(Me.numTradesAvgAPR)
        Me.Controls.Add(Me.numTradesPPT)
        Me.Controls.Add(Me.numTradesHitRate)
        Me.Controls.Add(Me.numTradesAvgPPT)
        Me.Controls.Add(Me.lblPercMinPPT)
        Me.Controls.Add(Me.lblPercMinAvgAPR)
        Me.Controls.Add(Me.lblPercMinHitRate)
        Me.Controls.Add(Me.lblPercMinAvgPPT)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblLookback)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockExpectancy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Expectancy Settings"
        CType(Me.numTradesAvgPPT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinAvgPPT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinHitRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinAvgAPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinPPT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxBarsAvgPPT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTradesHitRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxBarsHitRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTradesAvgAPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxBarsAvgAPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTradesPPT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxBarsPPT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLookback As System.Windows.Forms.Label
    Friend WithEvents numTradesAvgPPT As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numMinAvgPPT As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMinHitRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPercMinAvgPPT As System.Windows.Forms.Label
    Friend WithEvents lblPercMinHitRate As System.Windows.Forms.Label
    Friend WithEvents chkMinAvgPPT As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinHitRate As System.Windows.Forms.CheckBox
    Friend WithEvents lblPercMinAvgAPR As System.Windows.Forms.Label
    Friend WithEvents numMinAvgAPR As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMinAvgAPR As System.Windows.Forms.CheckBox
    Friend WithEvents lblPercMinPPT As System.Windows.Forms.Label
    Friend WithEvents numMinPPT As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMinPPT As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents numMaxBarsAvgPPT As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblHeaderLine As System.Windows.Forms.Label
    Friend WithEvents numTradesHitRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMaxBarsHitRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTradesAvgAPR As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMaxBarsAvgAPR As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTradesPPT As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMaxBarsPPT As System.Windows.Forms.NumericUpDown
End Class
