<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTradePositions
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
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
        Me.tlpPositions = New LanbeRa.CTLPDoubleBuffered()
        Me.fraPositions = New System.Windows.Forms.GroupBox()
        Me.fraPositions.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpPositions
        '
        Me.tlpPositions.AutoSize = True
        Me.tlpPositions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpPositions.ColumnCount = 8
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPositions.Location = New System.Drawing.Point(3, 16)
        Me.tlpPositions.Name = "tlpPositions"
        Me.tlpPositions.RowCount = 1
        Me.tlpPositions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPositions.Size = New System.Drawing.Size(0, 0)
        Me.tlpPositions.TabIndex = 0
        '
        'fraPositions
        '
        Me.fraPositions.Controls.Add(Me.tlpPositions)
        Me.fraPositions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraPositions.Location = New System.Drawing.Point(0, 0)
        Me.fraPositions.Name = "fraPositions"
        Me.fraPositions.Size = New System.Drawing.Size(302, 19)
        Me.fraPositions.TabIndex = 1
        Me.fraPositions.TabStop = False
        Me.fraPositions.Text = "Current Positions"
        '
        'ctlTradePositions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        CType(Me, System.Windows.Forms.UserControl).AutoSize = True
        Me.Controls.Add(Me.fraPositions)
        Me.Margin = New System.Windows.Forms.Padding(0)
        CType(Me, System.Windows.Forms.Control).Name = "ctlTradePositions"
        Me.Size = New System.Drawing.Size(302, 19)
        Me.fraPositions.ResumeLayout(False)
        Me.fraPositions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraPositions As GroupBox
    Friend WithEvents tlpPositions As CTLPDoubleBuffered
End Class
