<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmITSAddMethod
    Inherits CallaRo.frmBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbAllocationMethods = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.optATMManual = New System.Windows.Forms.RadioButton()
        Me.optATMAutomatic = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlATM3 = New System.Windows.Forms.Panel()
        Me.pnlATM3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'cmbAllocationMethods
        '
        Me.cmbAllocationMethods.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAllocationMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAllocationMethods.FormattingEnabled = True
        Me.cmbAllocationMethods.Location = New System.Drawing.Point(113, 34)
        Me.cmbAllocationMethods.Name = "cmbAllocationMethods"
        Me.cmbAllocationMethods.Size = New System.Drawing.Size(167, 21)
        Me.cmbAllocationMethods.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Allocation Method:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(113, 6)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(167, 20)
        Me.txtName.TabIndex = 1
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(205, 117)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(124, 117)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.Location = New System.Drawing.Point(17, 99)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(268, 13)
        Me.lblWarning.TabIndex = 4
        Me.lblWarning.Text = "Warning"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'optATMManual
        '
        Me.optATMManual.AutoSize = True
        Me.optATMManual.Checked = True
        Me.optATMManual.Location = New System.Drawing.Point(102, 2)
        Me.optATMManual.Name = "optATMManual"
        Me.optATMManual.Size = New System.Drawing.Size(60, 17)
        Me.optATMManual.TabIndex = 67
        Me.optATMManual.TabStop = True
        Me.optATMManual.Text = "Manual"
        Me.optATMManual.UseVisualStyleBackColor = True
        '
        'optATMAutomatic
        '
        Me.optATMAutomatic.AutoSize = True
        Me.optATMAutomatic.Location = New System.Drawing.Point(170, 2)
        Me.optATMAutomatic.Name = "optATMAutomatic"
        Me.optATMAutomatic.Size = New System.Drawing.Size(72, 17)
        Me.optATMAutomatic.TabIndex = 68
        Me.optATMAutomatic.Text = "Automatic"
        Me.optATMAutomatic.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 69
        Me.Label3.Text = "ATM3:"
        '
        'pnlATM3
        '
        Me.pnlATM3.Controls.Add(Me.Label3)
        Me.pnlATM3.Controls.Add(Me.optATMAutomatic)
        Me.pnlATM3.Controls.Add(Me.optATMManual)
        Me.pnlATM3.Location = New System.Drawing.Point(10, 60)
        Me.pnlATM3.Name = "pnlATM3"
        Me.pnlATM3.Size = New System.Drawing.Size(275, 22)
        Me.pnlATM3.TabIndex = 70
        '
        'frmITSAddMethod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(292, 142)
        Me.Controls.Add(Me.pnlATM3)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbAllocationMethods)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(300, 135)
        Me.Name = "frmITSAddMethod"
        Me.Text = "Add Method"
        Me.pnlATM3.ResumeLayout(False)
        Me.pnlATM3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents cmbAllocationMethods As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents cmdSave As Button
    Friend WithEvents cmdClose As Button
    Friend WithEvents lblWarning As Label
    Friend WithEvents optATMManual As RadioButton
    Friend WithEvents optATMAutomatic As RadioButton
    Friend WithEvents Label3 As Label
    Friend WithEvents pnlATM3 As Panel
End Class
