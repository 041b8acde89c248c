<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditAlert
    Inherits CallaRo.frmBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.lblField = New System.Windows.Forms.Label()
        Me.cmbField = New System.Windows.Forms.ComboBox()
        Me.optAbove = New System.Windows.Forms.RadioButton()
        Me.optBelow = New System.Windows.Forms.RadioButton()
        Me.lblLimit = New System.Windows.Forms.Label()
        Me.txtLimit = New System.Windows.Forms.TextBox()
        Me.lblPeriod = New System.Windows.Forms.Label()
        Me.cmbPeriod = New System.Windows.Forms.ComboBox()
        Me.chkGTC = New System.Windows.Forms.CheckBox()
        Me.chkSound = New System.Windows.Forms.CheckBox()
        Me.txtWAVPath = New System.Windows.Forms.TextBox()
        Me.chkDialog = New System.Windows.Forms.CheckBox()
        Me.chkViewer = New System.Windows.Forms.CheckBox()
        Me.chkShowChart = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblSymbol.Location = New System.Drawing.Point(12, 15)
        Me.lblSymbol.Size = New System.Drawing.Size(90, 16)
        Me.lblSymbol.Text = "Symbol:"
        Me.txtSymbol.Location = New System.Drawing.Point(108, 12)
        Me.txtSymbol.Size = New System.Drawing.Size(180, 20)
        Me.lblField.Location = New System.Drawing.Point(12, 43)
        Me.lblField.Size = New System.Drawing.Size(90, 16)
        Me.lblField.Text = "Alert on:"
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(108, 40)
        Me.cmbField.Size = New System.Drawing.Size(180, 21)
        Me.optAbove.Location = New System.Drawing.Point(108, 66)
        Me.optAbove.Size = New System.Drawing.Size(90, 20)
        Me.optAbove.Text = "At or above"
        Me.optAbove.Checked = True
        Me.optBelow.Location = New System.Drawing.Point(198, 66)
        Me.optBelow.Size = New System.Drawing.Size(90, 20)
        Me.optBelow.Text = "At or below"
        Me.lblLimit.Location = New System.Drawing.Point(12, 93)
        Me.lblLimit.Size = New System.Drawing.Size(90, 16)
        Me.lblLimit.Text = "Limit:"
        Me.txtLimit.Location = New System.Drawing.Point(108, 90)
        Me.txtLimit.Size = New System.Drawing.Size(180, 20)
        Me.lblPeriod.Location = New System.Drawing.Point(12, 121)
        Me.lblPeriod.Size = New System.Drawing.Size(90, 16)
        Me.lblPeriod.Text = "Periodicity:"
        Me.cmbPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriod.Location = New System.Drawing.Point(108, 118)
        Me.cmbPeriod.Size = New System.Drawing.Size(180, 21)
        Me.chkGTC.Location = New System.Drawing.Point(108, 146)
        Me.chkGTC.Size = New System.Drawing.Size(180, 20)
        Me.chkGTC.Text = "Good till cancelled"
        Me.chkSound.Location = New System.Drawing.Point(12, 172)
        Me.chkSound.Size = New System.Drawing.Size(90, 20)
        Me.chkSound.Text = "Play sound"
        Me.txtWAVPath.Location = New System.Drawing.Point(108, 172)
        Me.txtWAVPath.Size = New System.Drawing.Size(180, 20)
        Me.chkDialog.Location = New System.Drawing.Point(12, 196)
        Me.chkDialog.Size = New System.Drawing.Size(276, 20)
        Me.chkDialog.Text = "Show a message"
        Me.chkDialog.Checked = True
        Me.chkViewer.Location = New System.Drawing.Point(12, 218)
        Me.chkViewer.Size = New System.Drawing.Size(276, 20)
        Me.chkViewer.Text = "Show the alerts viewer"
        Me.chkShowChart.Location = New System.Drawing.Point(12, 240)
        Me.chkShowChart.Size = New System.Drawing.Size(276, 20)
        Me.chkShowChart.Text = "Show the chart"
        Me.cmdOK.Location = New System.Drawing.Point(122, 270)
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(208, 270)
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.Text = "Cancel"
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(300, 306)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSymbol, Me.txtSymbol, Me.lblField, Me.cmbField, Me.optAbove, Me.optBelow, Me.lblLimit, Me.txtLimit, Me.lblPeriod, Me.cmbPeriod, Me.chkGTC, Me.chkSound, Me.txtWAVPath, Me.chkDialog, Me.chkViewer, Me.chkShowChart, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alert"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents optAbove As System.Windows.Forms.RadioButton
    Friend WithEvents optBelow As System.Windows.Forms.RadioButton
    Friend WithEvents lblLimit As System.Windows.Forms.Label
    Friend WithEvents txtLimit As System.Windows.Forms.TextBox
    Friend WithEvents lblPeriod As System.Windows.Forms.Label
    Friend WithEvents cmbPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents chkGTC As System.Windows.Forms.CheckBox
    Friend WithEvents chkSound As System.Windows.Forms.CheckBox
    Friend WithEvents txtWAVPath As System.Windows.Forms.TextBox
    Friend WithEvents chkDialog As System.Windows.Forms.CheckBox
    Friend WithEvents chkViewer As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowChart As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
