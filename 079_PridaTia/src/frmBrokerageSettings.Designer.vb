<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrokerageSettings
    Inherits CallaRo.frmBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblBrokers = New System.Windows.Forms.Label()
        Me.lstBrokers = New System.Windows.Forms.ListBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.chkAutoEnter = New System.Windows.Forms.CheckBox()
        Me.chkAutoConnect = New System.Windows.Forms.CheckBox()
        Me.chkIgnorePaperWarnings = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblBrokers.Location = New System.Drawing.Point(12, 9)
        Me.lblBrokers.Size = New System.Drawing.Size(280, 16)
        Me.lblBrokers.Text = "Broker accounts:"
        Me.lstBrokers.Location = New System.Drawing.Point(12, 28)
        Me.lstBrokers.Size = New System.Drawing.Size(280, 134)
        Me.cmdAdd.Location = New System.Drawing.Point(304, 28)
        Me.cmdAdd.Size = New System.Drawing.Size(80, 24)
        Me.cmdAdd.Text = "&Add..."
        Me.cmdUpdate.Location = New System.Drawing.Point(304, 58)
        Me.cmdUpdate.Size = New System.Drawing.Size(80, 24)
        Me.cmdUpdate.Text = "&Update..."
        Me.cmdDelete.Location = New System.Drawing.Point(304, 88)
        Me.cmdDelete.Size = New System.Drawing.Size(80, 24)
        Me.cmdDelete.Text = "&Delete"
        Me.chkAutoEnter.Location = New System.Drawing.Point(12, 172)
        Me.chkAutoEnter.Size = New System.Drawing.Size(372, 20)
        Me.chkAutoEnter.Text = "Automatically enter trades"
        Me.chkAutoConnect.Location = New System.Drawing.Point(12, 194)
        Me.chkAutoConnect.Size = New System.Drawing.Size(372, 20)
        Me.chkAutoConnect.Text = "Connect to the default broker on startup"
        Me.chkIgnorePaperWarnings.Location = New System.Drawing.Point(12, 216)
        Me.chkIgnorePaperWarnings.Size = New System.Drawing.Size(372, 20)
        Me.chkIgnorePaperWarnings.Text = "Ignore paper broker warnings"
        Me.cmdOK.Location = New System.Drawing.Point(218, 246)
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(304, 246)
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.Text = "Cancel"
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(396, 282)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblBrokers, Me.lstBrokers, Me.cmdAdd, Me.cmdUpdate, Me.cmdDelete, Me.chkAutoEnter, Me.chkAutoConnect, Me.chkIgnorePaperWarnings, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBrokerageSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Brokerage Settings"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lblBrokers As System.Windows.Forms.Label
    Friend WithEvents lstBrokers As System.Windows.Forms.ListBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents chkAutoEnter As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoConnect As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnorePaperWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
