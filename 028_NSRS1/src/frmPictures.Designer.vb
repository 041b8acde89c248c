Partial Class frmPictures
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents picReversingSignals As System.Windows.Forms.PictureBox
    Public WithEvents picNextPivotPoint As System.Windows.Forms.PictureBox
    Public WithEvents picTrendline As System.Windows.Forms.PictureBox
    Public WithEvents picFixedLossPivotPoint As System.Windows.Forms.PictureBox
    Public WithEvents picTrailingPivotPoint As System.Windows.Forms.PictureBox
    Public WithEvents picProfitPivotPoint As System.Windows.Forms.PictureBox
    Public WithEvents picInactivity As System.Windows.Forms.PictureBox
    Public WithEvents picTrailingProfit As System.Windows.Forms.PictureBox
    Public WithEvents picEights As System.Windows.Forms.PictureBox
    Public WithEvents picFixedProfit As System.Windows.Forms.PictureBox
    Public WithEvents picFixedLoss As System.Windows.Forms.PictureBox
    Public WithEvents picMovingAvg As System.Windows.Forms.PictureBox
    Public WithEvents picBreakEven As System.Windows.Forms.PictureBox
    Public WithEvents pic2MovingAvg As System.Windows.Forms.PictureBox
    Public WithEvents picNBar As System.Windows.Forms.PictureBox
    Public WithEvents picTimeBoundary As System.Windows.Forms.PictureBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPictures))
        Me.picReversingSignals = New System.Windows.Forms.PictureBox()
        Me.picNextPivotPoint = New System.Windows.Forms.PictureBox()
        Me.picTrendline = New System.Windows.Forms.PictureBox()
        Me.picFixedLossPivotPoint = New System.Windows.Forms.PictureBox()
        Me.picTrailingPivotPoint = New System.Windows.Forms.PictureBox()
        Me.picProfitPivotPoint = New System.Windows.Forms.PictureBox()
        Me.picInactivity = New System.Windows.Forms.PictureBox()
        Me.picTrailingProfit = New System.Windows.Forms.PictureBox()
        Me.picEights = New System.Windows.Forms.PictureBox()
        Me.picFixedProfit = New System.Windows.Forms.PictureBox()
        Me.picFixedLoss = New System.Windows.Forms.PictureBox()
        Me.picMovingAvg = New System.Windows.Forms.PictureBox()
        Me.picBreakEven = New System.Windows.Forms.PictureBox()
        Me.pic2MovingAvg = New System.Windows.Forms.PictureBox()
        Me.picNBar = New System.Windows.Forms.PictureBox()
        Me.picTimeBoundary = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'picReversingSignals
        '
        Me.picReversingSignals.BackColor = System.Drawing.SystemColors.Control
        Me.picReversingSignals.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picReversingSignals.Cursor = System.Windows.Forms.Cursors.Default
        Me.picReversingSignals.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picReversingSignals.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picReversingSignals.Image = CType(resources.GetObject("picReversingSignals.Image"), System.Drawing.Image)
        Me.picReversingSignals.Location = New System.Drawing.Point(224, 80)
        Me.picReversingSignals.Name = "picReversingSignals"
        Me.picReversingSignals.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picReversingSignals.Size = New System.Drawing.Size(68, 68)
        Me.picReversingSignals.TabIndex = 13
        Me.picReversingSignals.TabStop = False
        '
        'picNextPivotPoint
        '
        Me.picNextPivotPoint.BackColor = System.Drawing.SystemColors.Control
        Me.picNextPivotPoint.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picNextPivotPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.picNextPivotPoint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picNextPivotPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picNextPivotPoint.Image = CType(resources.GetObject("picNextPivotPoint.Image"), System.Drawing.Image)
        Me.picNextPivotPoint.Location = New System.Drawing.Point(152, 152)
        Me.picNextPivotPoint.Name = "picNextPivotPoint"
        Me.picNextPivotPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picNextPivotPoint.Size = New System.Drawing.Size(68, 68)
        Me.picNextPivotPoint.TabIndex = 12
        Me.picNextPivotPoint.TabStop = False
        '
        'picTrendline
        '
        Me.picTrendline.BackColor = System.Drawing.SystemColors.Control
        Me.picTrendline.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTrendline.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTrendline.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTrendline.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTrendline.Location = New System.Drawing.Point(296, 80)
        Me.picTrendline.Name = "picTrendline"
        Me.picTrendline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTrendline.Size = New System.Drawing.Size(68, 68)
        Me.picTrendline.TabIndex = 11
        Me.picTrendline.TabStop = False
        '
        'picFixedLossPivotPoint
        '
        Me.picFixedLossPivotPoint.BackColor = System.Drawing.SystemColors.Control
        Me.picFixedLossPivotPoint.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFixedLossPivotPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.picFixedLossPivotPoint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picFixedLossPivotPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picFixedLossPivotPoint.Image = CType(resources.GetObject("picFixedLossPivotPoint.Image"), System.Drawing.Image)
        Me.picFixedLossPivotPoint.Location = New System.Drawing.Point(8, 152)
        Me.picFixedLossPivotPoint.Name = "picFixedLossPivotPoint"
        Me.picFixedLossPivotPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picFixedLossPivotPoint.Size = New System.Drawing.Size(68, 68)
        Me.picFixedLossPivotPoint.TabIndex = 10
        Me.picFixedLossPivotPoint.TabStop = False
        '
        'picTrailingPivotPoint
        '
        Me.picTrailingPivotPoint.BackColor = System.Drawing.SystemColors.Control
        Me.picTrailingPivotPoint.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTrailingPivotPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTrailingPivotPoint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTrailingPivotPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTrailingPivotPoint.Image = CType(resources.GetObject("picTrailingPivotPoint.Image"), System.Drawing.Image)
        Me.picTrailingPivotPoint.Location = New System.Drawing.Point(80, 152)
        Me.picTrailingPivotPoint.Name = "picTrailingPivotPoint"
        Me.picTrailingPivotPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTrailingPivotPoint.Size = New System.Drawing.Size(68, 68)
        Me.picTrailingPivotPoint.TabIndex = 9
        Me.picTrailingPivotPoint.TabStop = False
        '
        'picProfitPivotPoint
        '
        Me.picProfitPivotPoint.BackColor = System.Drawing.SystemColors.Control
        Me.picProfitPivotPoint.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picProfitPivotPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.picProfitPivotPoint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picProfitPivotPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picProfitPivotPoint.Image = CType(resources.GetObject("picProfitPivotPoint.Image"), System.Drawing.Image)
        Me.picProfitPivotPoint.Location = New System.Drawing.Point(224, 152)
        Me.picProfitPivotPoint.Name = "picProfitPivotPoint"
        Me.picProfitPivotPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picProfitPivotPoint.Size = New System.Drawing.Size(68, 68)
        Me.picProfitPivotPoint.TabIndex = 8
        Me.picProfitPivotPoint.TabStop = False
        '
        'picInactivity
        '
        Me.picInactivity.BackColor = System.Drawing.SystemColors.Control
        Me.picInactivity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picInactivity.Cursor = System.Windows.Forms.Cursors.Default
        Me.picInactivity.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picInactivity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picInactivity.Image = CType(resources.GetObject("picInactivity.Image"), System.Drawing.Image)
        Me.picInactivity.Location = New System.Drawing.Point(8, 80)
        Me.picInactivity.Name = "picInactivity"
        Me.picInactivity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picInactivity.Size = New System.Drawing.Size(68, 68)
        Me.picInactivity.TabIndex = 7
        Me.picInactivity.TabStop = False
        '
        'picTrailingProfit
        '
        Me.picTrailingProfit.BackColor = System.Drawing.SystemColors.Control
        Me.picTrailingProfit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTrailingProfit.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTrailingProfit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTrailingProfit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTrailingProfit.Image = CType(resources.GetObject("picTrailingProfit.Image"), System.Drawing.Image)
        Me.picTrailingProfit.Location = New System.Drawing.Point(224, 8)
        Me.picTrailingProfit.Name = "picTrailingProfit"
        Me.picTrailingProfit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTrailingProfit.Size = New System.Drawing.Size(68, 68)
        Me.picTrailingProfit.TabIndex = 6
        Me.picTrailingProfit.TabStop = False
        '
        'picEights
        '
        Me.picEights.BackColor = System.Drawing.SystemColors.Control
        Me.picEights.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picEights.Cursor = System.Windows.Forms.Cursors.Default
        Me.picEights.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picEights.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picEights.Image = CType(resources.GetObject("picEights.Image"), System.Drawing.Image)
        Me.picEights.Location = New System.Drawing.Point(80, 8)
        Me.picEights.Name = "picEights"
        Me.picEights.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picEights.Size = New System.Drawing.Size(68, 68)
        Me.picEights.TabIndex = 5
        Me.picEights.TabStop = False
        '
        'picFixedProfit
        '
        Me.picFixedProfit.BackColor = System.Drawing.SystemColors.Control
        Me.picFixedProfit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFixedProfit.Cursor = System.Windows.Forms.Cursors.Default
        Me.picFixedProfit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picFixedProfit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picFixedProfit.Image = CType(resources.GetObject("picFixedProfit.Image"), System.Drawing.Image)
        Me.picFixedProfit.Location = New System.Drawing.Point(296, 8)
        Me.picFixedProfit.Name = "picFixedProfit"
        Me.picFixedProfit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picFixedProfit.Size = New System.Drawing.Size(68, 68)
        Me.picFixedProfit.TabIndex = 4
        Me.picFixedProfit.TabStop = False
        '
        'picFixedLoss
        '
        Me.picFixedLoss.BackColor = System.Drawing.SystemColors.Control
        Me.picFixedLoss.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFixedLoss.Cursor = System.Windows.Forms.Cursors.Default
        Me.picFixedLoss.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picFixedLoss.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picFixedLoss.Image = CType(resources.GetObject("picFixedLoss.Image"), System.Drawing.Image)
        Me.picFixedLoss.Location = New System.Drawing.Point(152, 8)
        Me.picFixedLoss.Name = "picFixedLoss"
        Me.picFixedLoss.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picFixedLoss.Size = New System.Drawing.Size(68, 68)
        Me.picFixedLoss.TabIndex = 3
        Me.picFixedLoss.TabStop = False
        '
        'picMovingAvg
        '
        Me.picMovingAvg.BackColor = System.Drawing.SystemColors.Control
        Me.picMovingAvg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picMovingAvg.Cursor = System.Windows.Forms.Cursors.Default
        Me.picMovingAvg.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picMovingAvg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picMovingAvg.Image = CType(resources.GetObject("picMovingAvg.Image"), System.Drawing.Image)
        Me.picMovingAvg.Location = New System.Drawing.Point(80, 80)
        Me.picMovingAvg.Name = "picMovingAvg"
        Me.picMovingAvg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picMovingAvg.Size = New System.Drawing.Size(68, 68)
        Me.picMovingAvg.TabIndex = 2
        Me.picMovingAvg.TabStop = False
        '
        'picBreakEven
        '
        Me.picBreakEven.BackColor = System.Drawing.SystemColors.Control
        Me.picBreakEven.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picBreakEven.Cursor = System.Windows.Forms.Cursors.Default
        Me.picBreakEven.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picBreakEven.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picBreakEven.Image = CType(resources.GetObject("picBreakEven.Image"), System.Drawing.Image)
        Me.picBreakEven.Location = New System.Drawing.Point(8, 8)
        Me.picBreakEven.Name = "picBreakEven"
        Me.picBreakEven.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picBreakEven.Size = New System.Drawing.Size(68, 68)
        Me.picBreakEven.TabIndex = 1
        Me.picBreakEven.TabStop = False
        '
        'pic2MovingAvg
        '
        Me.pic2MovingAvg.BackColor = System.Drawing.SystemColors.Control
        Me.pic2MovingAvg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pic2MovingAvg.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic2MovingAvg.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pic2MovingAvg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic2MovingAvg.Image = CType(resources.GetObject("pic2MovingAvg.Image"), System.Drawing.Image)
        Me.pic2MovingAvg.Location = New System.Drawing.Point(152, 80)
        Me.pic2MovingAvg.Name = "pic2MovingAvg"
        Me.pic2MovingAvg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic2MovingAvg.Size = New System.Drawing.Size(68, 68)
        Me.pic2MovingAvg.TabIndex = 0
        Me.pic2MovingAvg.TabStop = False
        '
        'picNBar
        '
        Me.picNBar.BackColor = System.Drawing.SystemColors.Control
        Me.picNBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picNBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.picNBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picNBar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picNBar.Image = CType(resources.GetObject("picNBar.Image"), System.Drawing.Image)
        Me.picNBar.Location = New System.Drawing.Point(296, 152)
        Me.picNBar.Name = "picNBar"
        Me.picNBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picNBar.Size = New System.Drawing.Size(68, 68)
        Me.picNBar.TabIndex = 14
        Me.picNBar.TabStop = False
        '
        'picTimeBoundary
        '
        Me.picTimeBoundary.BackColor = System.Drawing.SystemColors.Control
        Me.picTimeBoundary.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTimeBoundary.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTimeBoundary.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTimeBoundary.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTimeBoundary.Image = CType(resources.GetObject("picTimeBoundary.Image"), System.Drawing.Image)
        Me.picTimeBoundary.Location = New System.Drawing.Point(8, 224)
        Me.picTimeBoundary.Name = "picTimeBoundary"
        Me.picTimeBoundary.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTimeBoundary.Size = New System.Drawing.Size(68, 68)
        Me.picTimeBoundary.TabIndex = 15
        Me.picTimeBoundary.TabStop = False
        '
        'frmPictures
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(368, 365)
        Me.Controls.Add(Me.picTimeBoundary)
        Me.Controls.Add(Me.picNBar)
        Me.Controls.Add(Me.picReversingSignals)
        Me.Controls.Add(Me.picNextPivotPoint)
        Me.Controls.Add(Me.picTrendline)
        Me.Controls.Add(Me.picFixedLossPivotPoint)
        Me.Controls.Add(Me.picTrailingPivotPoint)
        Me.Controls.Add(Me.picProfitPivotPoint)
        Me.Controls.Add(Me.picInactivity)
        Me.Controls.Add(Me.picTrailingProfit)
        Me.Controls.Add(Me.picEights)
        Me.Controls.Add(Me.picFixedProfit)
        Me.Controls.Add(Me.picFixedLoss)
        Me.Controls.Add(Me.picMovingAvg)
        Me.Controls.Add(Me.picBreakEven)
        Me.Controls.Add(Me.pic2MovingAvg)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmPictures"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "frmPictures"
        Me.ResumeLayout(False)

    End Sub
End Class
