<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlTradeOrders
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraOrders = New System.Windows.Forms.GroupBox()
        Me.lblAddOrder = New System.Windows.Forms.LinkLabel()
        Me.tlpOrders = New LanbeRa.CTLPDoubleBuffered()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraOrders.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraOrders
        '
        Me.fraOrders.Controls.Add(Me.lblAddOrder)
        Me.fraOrders.Controls.Add(Me.tlpOrders)
        Me.fraOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraOrders.Location = New System.Drawing.Point(0, 0)
        Me.fraOrders.Name = "fraOrders"
        Me.fraOrders.Size = New System.Drawing.Size(302, 52)
        Me.fraOrders.TabIndex = 3
        Me.fraOrders.TabStop = False
        Me.fraOrders.Text = "Orders Being Submitted"
        '
        'lblAddOrder
        '
        Me.lblAddOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAddOrder.Location = New System.Drawing.Point(5, 32)
        Me.lblAddOrder.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.lblAddOrder.Name = "lblAddOrder"
        Me.lblAddOrder.Size = New System.Drawing.Size(61, 13)
        Me.lblAddOrder.TabIndex = 3
        Me.lblAddOrder.TabStop = True
        Me.lblAddOrder.Text = "Add Order"
        '
        'tlpOrders
        '
        Me.tlpOrders.AutoSize = True
        Me.tlpOrders.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpOrders.ColumnCount = 8
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOrders.Location = New System.Drawing.Point(3, 16)
        Me.tlpOrders.Name = "tlpOrders"
        Me.tlpOrders.RowCount = 1
        Me.tlpOrders.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpOrders.Size = New System.Drawing.Size(0, 0)
        Me.tlpOrders.TabIndex = 0
        '
        'ctlTradeOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.fraOrders)
        MyBase.Name = "ctlTradeOrders"
        Me.Size = New System.Drawing.Size(302, 52)
        Me.fraOrders.ResumeLayout(False)
        Me.fraOrders.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fraOrders As GroupBox
    Friend WithEvents tlpOrders As CTLPDoubleBuffered = New CTLPDoubleBuffered()
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents lblAddOrder As LinkLabel
End Class
