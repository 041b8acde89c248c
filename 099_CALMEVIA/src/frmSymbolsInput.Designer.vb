<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSymbolsInput
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents optCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents optEnterSymbol As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cboSymbol As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSymbolsInput))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optCurrent = New System.Windows.Forms.RadioButton()
        Me.optEnterSymbol = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cboSymbol = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(108, 132)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(188, 132)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(260, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Enter the symbol you want to run on."
        '
        'optCurrent
        '
        Me.optCurrent.Checked = True
        Me.optCurrent.Location = New System.Drawing.Point(40, 72)
        Me.optCurrent.Name = "optCurrent"
        Me.optCurrent.TabIndex = 3
        Me.optCurrent.TabStop = True
        Me.optCurrent.Text = "Current"
        '
        'optEnterSymbol
        '
        Me.optEnterSymbol.Location = New System.Drawing.Point(40, 96)
        Me.optEnterSymbol.Name = "optEnterSymbol"
        Me.optEnterSymbol.Size = New System.Drawing.Size(64, 24)
        Me.optEnterSymbol.TabIndex = 4
        Me.optEnterSymbol.Text = "Specify:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(260, 28)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "You can also use the following reserved symbols: $INDEX, $SECTOR, $GROUP or $SUBG" & _
        "ROUP"
        '
        'cboSymbol
        '
        Me.cboSymbol.Items.AddRange(New Object() {"$INDEX", "$SECTOR", "$GROUP", "$SUBGROUP"})
        Me.cboSymbol.Location = New System.Drawing.Point(104, 96)
        Me.cboSymbol.Name = "cboSymbol"
        Me.cboSymbol.Size = New System.Drawing.Size(121, 21)
        Me.cboSymbol.TabIndex = 7
        Me.cboSymbol.Text = "$GROUP"
        '
        'frmSymbolsInput
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(268, 161)
        Me.Controls.Add(Me.cboSymbol)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.optEnterSymbol)
        Me.Controls.Add(Me.optCurrent)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSymbolsInput"
        Me.ShowInTaskbar = False
        Me.Text = "Symbol Input"
        Me.ResumeLayout(False)

    End Sub

End Class
