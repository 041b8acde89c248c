<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlRangeFinder
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents imlSliderImages As System.Windows.Forms.ImageList
    Friend WithEvents picLowerSlider As System.Windows.Forms.PictureBox
    Friend WithEvents picUpperSlider As System.Windows.Forms.PictureBox
    Friend WithEvents grpSliderLine As System.Windows.Forms.GroupBox
    Friend WithEvents lblPercent90 As System.Windows.Forms.Label
    Friend WithEvents lblPercent75 As System.Windows.Forms.Label
    Friend WithEvents lblPercent50 As System.Windows.Forms.Label
    Friend WithEvents lblPercent25 As System.Windows.Forms.Label
    Friend WithEvents lblPercent10 As System.Windows.Forms.Label
    Friend WithEvents lblValue10 As System.Windows.Forms.Label
    Friend WithEvents lblValue25 As System.Windows.Forms.Label
    Friend WithEvents lblValue50 As System.Windows.Forms.Label
    Friend WithEvents lblValue75 As System.Windows.Forms.Label
    Friend WithEvents lblvalue90 As System.Windows.Forms.Label


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlRangeFinder))
        Me.grpSliderLine = New System.Windows.Forms.GroupBox
        Me.picUpperSlider = New System.Windows.Forms.PictureBox
        Me.imlSliderImages = New System.Windows.Forms.ImageList(Me.components)
        Me.picLowerSlider = New System.Windows.Forms.PictureBox
        Me.lblPercent90 = New System.Windows.Forms.Label
        Me.lblPercent75 = New System.Windows.Forms.Label
        Me.lblPercent50 = New System.Windows.Forms.Label
        Me.lblPercent25 = New System.Windows.Forms.Label
        Me.lblPercent10 = New System.Windows.Forms.Label
        Me.lblValue10 = New System.Windows.Forms.Label
        Me.lblValue25 = New System.Windows.Forms.Label
        Me.lblValue50 = New System.Windows.Forms.Label
        Me.lblValue75 = New System.Windows.Forms.Label
        Me.lblvalue90 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'grpSliderLine
        '
        Me.grpSliderLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpSliderLine.Location = New System.Drawing.Point(100, 5)
        Me.grpSliderLine.Name = "grpSliderLine"
        Me.grpSliderLine.Size = New System.Drawing.Size(3, 200)
        Me.grpSliderLine.TabIndex = 0
        Me.grpSliderLine.TabStop = False
        '
        'picUpperSlider
        '
        Me.picUpperSlider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picUpperSlider.Image = CType(resources.GetObject("picUpperSlider.Image"), System.Drawing.Image)
        Me.picUpperSlider.Location = New System.Drawing.Point(88, 36)
        Me.picUpperSlider.Name = "picUpperSlider"
        Me.picUpperSlider.Size = New System.Drawing.Size(28, 10)
        Me.picUpperSlider.TabIndex = 1
        Me.picUpperSlider.TabStop = False
        '
        'imlSliderImages
        '
        Me.imlSliderImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlSliderImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'picLowerSlider
        '
        Me.picLowerSlider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picLowerSlider.Image = CType(resources.GetObject("picLowerSlider.Image"), System.Drawing.Image)
        Me.picLowerSlider.Location = New System.Drawing.Point(88, 148)
        Me.picLowerSlider.Name = "picLowerSlider"
        Me.picLowerSlider.Size = New System.Drawing.Size(28, 10)
        Me.picLowerSlider.TabIndex = 2
        Me.picLowerSlider.TabStop = False
        '
        'lblPercent90
        '
        Me.lblPercent90.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent90.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent90.Location = New System.Drawing.Point(64, 25)
        Me.lblPercent90.Name = "lblPercent90"
        Me.lblPercent90.Size = New System.Drawing.Size(24, 12)
        Me.lblPercent90.TabIndex = 6
        Me.lblPercent90.Text = "90%"
        '
        'lblPercent75
        '
        Me.lblPercent75.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent75.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent75.Location = New System.Drawing.Point(64, 55)
        Me.lblPercent75.Name = "lblPercent75"
        Me.lblPercent75.Size = New System.Drawing.Size(24, 12)
        Me.lblPercent75.TabIndex = 7
        Me.lblPercent75.Text = "75%"
        '
        'lblPercent50
        '
        Me.lblPercent50.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent50.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent50.Location = New System.Drawing.Point(64, 96)
        Me.lblPercent50.Name = "lblPercent50"
        Me.lblPercent50.Size = New System.Drawing.Size(24, 12)
        Me.lblPercent50.TabIndex = 8
        Me.lblPercent50.Text = "50%"
        '
        'lblPercent25
        '
        Me.lblPercent25.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent25.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent25.Location = New System.Drawing.Point(64, 144)
        Me.lblPercent25.Name = "lblPercent25"
        Me.lblPercent25.Size = New System.Drawing.Size(24, 12)
        Me.lblPercent25.TabIndex = 9
        Me.lblPercent25.Text = "25%"
        '
        'lblPercent10
        '
        Me.lblPercent10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent10.Location = New System.Drawing.Point(64, 172)
        Me.lblPercent10.Name = "lblPercent10"
        Me.lblPercent10.Size = New System.Drawing.Size(24, 12)
        Me.lblPercent10.TabIndex = 10
        Me.lblPercent10.Text = "10%"
        '
        'lblValue10
        '
        Me.lblValue10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblValue10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue10.Location = New System.Drawing.Point(8, 172)
        Me.lblValue10.Name = "lblValue10"
        Me.lblValue10.Size = New System.Drawing.Size(52, 12)
        Me.lblValue10.TabIndex = 15
        Me.lblValue10.Text = "10"
        '
        'lblValue25
        '
        Me.lblValue25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblValue25.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue25.Location = New System.Drawing.Point(8, 144)
        Me.lblValue25.Name = "lblValue25"
        Me.lblValue25.Size = New System.Drawing.Size(52, 12)
        Me.lblValue25.TabIndex = 14
        Me.lblValue25.Text = "25"
        '
        'lblValue50
        '
        Me.lblValue50.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblValue50.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue50.Location = New System.Drawing.Point(8, 96)
        Me.lblValue50.Name = "lblValue50"
        Me.lblValue50.Size = New System.Drawing.Size(52, 12)
        Me.lblValue50.TabIndex = 13
        Me.lblValue50.Text = "50"
        '
        'lblValue75
        '
        Me.lblValue75.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblValue75.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue75.Location = New System.Drawing.Point(8, 55)
        Me.lblValue75.Name = "lblValue75"
        Me.lblValue75.Size = New System.Drawing.Size(52, 12)
        Me.lblValue75.TabIndex = 12
        Me.lblValue75.Text = "75"
        '
        'lblvalue90
        '
        Me.lblvalue90.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblvalue90.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblvalue90.Location = New System.Drawing.Point(8, 25)
        Me.lblvalue90.Name = "lblvalue90"
        Me.lblvalue90.Size = New System.Drawing.Size(52, 12)
        Me.lblvalue90.TabIndex = 11
        Me.lblvalue90.Text = "90"
        '
        'ctlRangeFinder
        '
        Me.Controls.Add(Me.lblValue10)
        Me.Controls.Add(Me.lblValue25)
        Me.Controls.Add(Me.lblValue50)
        Me.Controls.Add(Me.lblValue75)
        Me.Controls.Add(Me.lblvalue90)
        Me.Controls.Add(Me.lblPercent10)
        Me.Controls.Add(Me.lblPercent25)
        Me.Controls.Add(Me.lblPercent50)
        Me.Controls.Add(Me.lblPercent75)
        Me.Controls.Add(Me.picLowerSlider)
        Me.Controls.Add(Me.picUpperSlider)
        Me.Controls.Add(Me.grpSliderLine)
        Me.Controls.Add(Me.lblPercent90)
        Me.Name = "ctlRangeFinder"
        Me.Size = New System.Drawing.Size(116, 210)
        Me.ResumeLayout(False)

    End Sub


End Class
