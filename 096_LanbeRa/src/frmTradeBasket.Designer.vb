<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTradeBasket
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
        Me.optShort = New System.Windows.Forms.RadioButton()
        Me.optLong = New System.Windows.Forms.RadioButton()
        Me.txtPercentPerBasket = New System.Windows.Forms.TextBox()
        Me.optPercentPerBasket = New System.Windows.Forms.RadioButton()
        Me.optDollarPerBasket = New System.Windows.Forms.RadioButton()
        Me.optDollarPerSymbol = New System.Windows.Forms.RadioButton()
        Me.txtDollarPerBasket = New System.Windows.Forms.TextBox()
        Me.txtDollarPerSymbol = New System.Windows.Forms.TextBox()
        Me.chkRoundTo = New System.Windows.Forms.CheckBox()
        Me.txtRoundTo = New System.Windows.Forms.TextBox()
        Me.fraAllocationMethod = New System.Windows.Forms.GroupBox()
        Me.optPercentPerSymbol = New System.Windows.Forms.RadioButton()
        Me.txtPercentPerSymbol = New System.Windows.Forms.TextBox()
        Me.lblTradeplan = New System.Windows.Forms.Label()
        Me.cmbTradeplan = New System.Windows.Forms.ComboBox()
        Me.pnlctlBasketOrders = New System.Windows.Forms.Panel()
        Me.chkCompact = New System.Windows.Forms.CheckBox()
        Me.chkStayOnTop = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraAllocationMethod.SuspendLayout()
        Me.pnlctlBasketOrders.SuspendLayout()
        Me.SuspendLayout()
        '
        'optShort
        '
        Me.optShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optShort.Appearance = System.Windows.Forms.Appearance.Button
        Me.optShort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optShort.Location = New System.Drawing.Point(347, 5)
        Me.optShort.Name = "optShort"
        Me.optShort.Size = New System.Drawing.Size(90, 24)
        Me.optShort.TabIndex = 1
        Me.optShort.Text = "SHORT"
        Me.optShort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optShort.UseVisualStyleBackColor = True
        '
        'optLong
        '
        Me.optLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optLong.Appearance = System.Windows.Forms.Appearance.Button
        Me.optLong.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLong.Location = New System.Drawing.Point(442, 5)
        Me.optLong.Name = "optLong"
        Me.optLong.Size = New System.Drawing.Size(90, 24)
        Me.optLong.TabIndex = 2
        Me.optLong.Text = "LONG"
        Me.optLong.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optLong.UseVisualStyleBackColor = True
        '
        'txtPercentPerBasket
        '
        Me.txtPercentPerBasket.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPercentPerBasket.Location = New System.Drawing.Point(454, 15)
        Me.txtPercentPerBasket.MaxLength = 6
        Me.txtPercentPerBasket.Name = "txtPercentPerBasket"
        Me.txtPercentPerBasket.Size = New System.Drawing.Size(64, 20)
        Me.txtPercentPerBasket.TabIndex = 1
        Me.txtPercentPerBasket.Text = "0"
        '
        'optPercentPerBasket
        '
        Me.optPercentPerBasket.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optPercentPerBasket.AutoSize = True
        Me.optPercentPerBasket.Location = New System.Drawing.Point(260, 16)
        Me.optPercentPerBasket.Name = "optPercentPerBasket"
        Me.optPercentPerBasket.Size = New System.Drawing.Size(170, 17)
        Me.optPercentPerBasket.TabIndex = 0
        Me.optPercentPerBasket.Text = "% of Buying Power per Basket:"
        Me.optPercentPerBasket.UseVisualStyleBackColor = True
        '
        'optDollarPerBasket
        '
        Me.optDollarPerBasket.AutoSize = True
        Me.optDollarPerBasket.Checked = True
        Me.optDollarPerBasket.Location = New System.Drawing.Point(8, 16)
        Me.optDollarPerBasket.Name = "optDollarPerBasket"
        Me.optDollarPerBasket.Size = New System.Drawing.Size(148, 17)
        Me.optDollarPerBasket.TabIndex = 2
        Me.optDollarPerBasket.TabStop = True
        Me.optDollarPerBasket.Text = "Dollar Amount per Basket:"
        Me.optDollarPerBasket.UseVisualStyleBackColor = True
        '
        'optDollarPerSymbol
        '
        Me.optDollarPerSymbol.AutoSize = True
        Me.optDollarPerSymbol.Location = New System.Drawing.Point(8, 38)
        Me.optDollarPerSymbol.Name = "optDollarPerSymbol"
        Me.optDollarPerSymbol.Size = New System.Drawing.Size(149, 17)
        Me.optDollarPerSymbol.TabIndex = 4
        Me.optDollarPerSymbol.Text = "Dollar Amount per Symbol:"
        Me.optDollarPerSymbol.UseVisualStyleBackColor = True
        '
        'txtDollarPerBasket
        '
        Me.txtDollarPerBasket.Location = New System.Drawing.Point(168, 15)
        Me.txtDollarPerBasket.MaxLength = 6
        Me.txtDollarPerBasket.Name = "txtDollarPerBasket"
        Me.txtDollarPerBasket.Size = New System.Drawing.Size(64, 20)
        Me.txtDollarPerBasket.TabIndex = 3
        Me.txtDollarPerBasket.Text = "0"
        '
        'txtDollarPerSymbol
        '
        Me.txtDollarPerSymbol.Location = New System.Drawing.Point(168, 39)
        Me.txtDollarPerSymbol.MaxLength = 6
        Me.txtDollarPerSymbol.Name = "txtDollarPerSymbol"
        Me.txtDollarPerSymbol.Size = New System.Drawing.Size(64, 20)
        Me.txtDollarPerSymbol.TabIndex = 5
        Me.txtDollarPerSymbol.Text = "0"
        '
        'chkRoundTo
        '
        Me.chkRoundTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRoundTo.AutoSize = True
        Me.chkRoundTo.Checked = True
        Me.chkRoundTo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRoundTo.Location = New System.Drawing.Point(261, 65)
        Me.chkRoundTo.Name = "chkRoundTo"
        Me.chkRoundTo.Size = New System.Drawing.Size(135, 17)
        Me.chkRoundTo.TabIndex = 6
        Me.chkRoundTo.Text = "Trade in Increments of:"
        Me.chkRoundTo.UseVisualStyleBackColor = True
        '
        'txtRoundTo
        '
        Me.txtRoundTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRoundTo.Location = New System.Drawing.Point(454, 62)
        Me.txtRoundTo.MaxLength = 6
        Me.txtRoundTo.Name = "txtRoundTo"
        Me.txtRoundTo.Size = New System.Drawing.Size(64, 20)
        Me.txtRoundTo.TabIndex = 7
        Me.txtRoundTo.Text = "100"
        '
        'fraAllocationMethod
        '
        Me.fraAllocationMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAllocationMethod.Controls.Add(Me.optPercentPerSymbol)
        Me.fraAllocationMethod.Controls.Add(Me.txtPercentPerSymbol)
        Me.fraAllocationMethod.Controls.Add(Me.optDollarPerBasket)
        Me.fraAllocationMethod.Controls.Add(Me.txtRoundTo)
        Me.fraAllocationMethod.Controls.Add(Me.optPercentPerBasket)
        Me.fraAllocationMethod.Controls.Add(Me.chkRoundTo)
        Me.fraAllocationMethod.Controls.Add(Me.optDollarPerSymbol)
        Me.fraAllocationMethod.Controls.Add(Me.txtDollarPerSymbol)
        Me.fraAllocationMethod.Controls.Add(Me.txtDollarPerBasket)
        Me.fraAllocationMethod.Controls.Add(Me.txtPercentPerBasket)
        Me.fraAllocationMethod.Location = New System.Drawing.Point(4, 30)
        Me.fraAllocationMethod.Name = "fraAllocationMethod"
        Me.fraAllocationMethod.Size = New System.Drawing.Size(528, 89)
        Me.fraAllocationMethod.TabIndex = 0
        Me.fraAllocationMethod.TabStop = False
        Me.fraAllocationMethod.Text = "Allocation Method"
        '
        'optPercentPerSymbol
        '
        Me.optPercentPerSymbol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optPercentPerSymbol.AutoSize = True
        Me.optPercentPerSymbol.Location = New System.Drawing.Point(260, 38)
        Me.optPercentPerSymbol.Name = "optPercentPerSymbol"
        Me.optPercentPerSymbol.Size = New System.Drawing.Size(171, 17)
        Me.optPercentPerSymbol.TabIndex = 8
        Me.optPercentPerSymbol.Text = "% of Buying Power per Symbol:"
        Me.optPercentPerSymbol.UseVisualStyleBackColor = True
        '
        'txtPercentPerSymbol
        '
        Me.txtPercentPerSymbol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPercentPerSymbol.Location = New System.Drawing.Point(454, 39)
        Me.txtPercentPerSymbol.MaxLength = 6
        Me.txtPercentPerSymbol.Name = "txtPercentPerSymbol"
        Me.txtPercentPerSymbol.Size = New System.Drawing.Size(64, 20)
        Me.txtPercentPerSymbol.TabIndex = 9
        Me.txtPercentPerSymbol.Text = "0"
        '
        'lblTradeplan
        '
        Me.lblTradeplan.AutoSize = True
        Me.lblTradeplan.Location = New System.Drawing.Point(7, 9)
        Me.lblTradeplan.Name = "lblTradeplan"
        Me.lblTradeplan.Size = New System.Drawing.Size(58, 13)
        Me.lblTradeplan.TabIndex = 6
        Me.lblTradeplan.Text = "Tradeplan:"
        '
        'cmbTradeplan
        '
        Me.cmbTradeplan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTradeplan.FormattingEnabled = True
        Me.cmbTradeplan.Location = New System.Drawing.Point(66, 6)
        Me.cmbTradeplan.Name = "cmbTradeplan"
        Me.cmbTradeplan.Size = New System.Drawing.Size(226, 21)
        Me.cmbTradeplan.TabIndex = 5
        '
        'pnlctlBasketOrders
        '
        Me.pnlctlBasketOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlctlBasketOrders.Controls.Add(Me.chkCompact)
        Me.pnlctlBasketOrders.Controls.Add(Me.chkStayOnTop)
        Me.pnlctlBasketOrders.Controls.Add(Me.cmdCancel)
        Me.pnlctlBasketOrders.Location = New System.Drawing.Point(8, 125)
        Me.pnlctlBasketOrders.Name = "pnlctlBasketOrders"
        Me.pnlctlBasketOrders.Size = New System.Drawing.Size(524, 148)
        Me.pnlctlBasketOrders.TabIndex = 80
        '
        'chkCompact
        '
        Me.chkCompact.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCompact.AutoSize = True
        Me.chkCompact.Location = New System.Drawing.Point(200, 130)
        Me.chkCompact.Name = "chkCompact"
        Me.chkCompact.Size = New System.Drawing.Size(68, 17)
        Me.chkCompact.TabIndex = 81
        Me.chkCompact.Text = "Compact"
        Me.chkCompact.UseVisualStyleBackColor = True
        '
        'chkStayOnTop
        '
        Me.chkStayOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkStayOnTop.AutoSize = True
        Me.chkStayOnTop.Location = New System.Drawing.Point(269, 130)
        Me.chkStayOnTop.Name = "chkStayOnTop"
        Me.chkStayOnTop.Size = New System.Drawing.Size(84, 17)
        Me.chkStayOnTop.TabIndex = 82
        Me.chkStayOnTop.Text = "Stay on Top"
        Me.chkStayOnTop.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(353, 122)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdCancel.TabIndex = 80
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmTradeBasket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(537, 280)
        Me.Controls.Add(Me.pnlctlBasketOrders)
        Me.Controls.Add(Me.lblTradeplan)
        Me.Controls.Add(Me.fraAllocationMethod)
        Me.Controls.Add(Me.cmbTradeplan)
        Me.Controls.Add(Me.optLong)
        Me.Controls.Add(Me.optShort)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 250)
        Me.Name = "frmTradeBasket"
        Me.Text = "Trade Basket"
        Me.fraAllocationMethod.ResumeLayout(False)
        Me.fraAllocationMethod.PerformLayout()
        Me.pnlctlBasketOrders.ResumeLayout(False)
        Me.pnlctlBasketOrders.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optShort As RadioButton
    Friend WithEvents optLong As RadioButton
    Friend WithEvents txtPercentPerBasket As TextBox
    Friend WithEvents optPercentPerBasket As RadioButton
    Friend WithEvents optDollarPerBasket As RadioButton
    Friend WithEvents optDollarPerSymbol As RadioButton
    Friend WithEvents txtDollarPerBasket As TextBox
    Friend WithEvents txtDollarPerSymbol As TextBox
    Friend WithEvents chkRoundTo As CheckBox
    Friend WithEvents txtRoundTo As TextBox
    Friend WithEvents fraAllocationMethod As GroupBox
    Friend WithEvents cmbTradeplan As ComboBox
    Friend WithEvents lblTradeplan As Label
    Friend WithEvents optPercentPerSymbol As RadioButton
    Friend WithEvents txtPercentPerSymbol As TextBox
    Friend WithEvents pnlctlBasketOrders As Panel
    Friend WithEvents chkCompact As CheckBox
    Friend WithEvents chkStayOnTop As CheckBox
    Friend WithEvents cmdCancel As Button
End Class
