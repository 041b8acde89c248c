<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockConfirmation
    Inherits CallaRo.ctlBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents fraConfirmation As System.Windows.Forms.GroupBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents txtConfirmPct As System.Windows.Forms.TextBox
    Friend WithEvents optPercent As System.Windows.Forms.RadioButton
    Friend WithEvents optAll As System.Windows.Forms.RadioButton
    Friend WithEvents optAny As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblBarsBefore As System.Windows.Forms.Label
    Friend WithEvents txtToleranceBefore As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsAfter As System.Windows.Forms.Label
    Friend WithEvents txtToleranceAfter As System.Windows.Forms.TextBox
    Friend WithEvents lblVotingToleranceAfter As System.Windows.Forms.Label
    Friend WithEvents lblVotingToleranceBefore As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraTolerance = New System.Windows.Forms.GroupBox()
        Me.lblBarsAfter = New System.Windows.Forms.Label()
        Me.txtToleranceAfter = New System.Windows.Forms.TextBox()
        Me.lblVotingToleranceAfter = New System.Windows.Forms.Label()
        Me.lblBarsBefore = New System.Windows.Forms.Label()
        Me.txtToleranceBefore = New System.Windows.Forms.TextBox()
        Me.lblVotingToleranceBefore = New System.Windows.Forms.Label()
        Me.fraConfirmation = New System.Windows.Forms.GroupBox()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.txtConfirmPct = New System.Windows.Forms.TextBox()
        Me.optPercent = New System.Windows.Forms.RadioButton()
        Me.optAll = New System.Windows.Forms.RadioButton()
        Me.optAny = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraTolerance.SuspendLayout()
        Me.fraConfirmation.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTolerance
        '
        Me.fraTolerance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTolerance.Controls.Add(Me.lblBarsAfter)
        Me.fraTolerance.Controls.Add(Me.txtToleranceAfter)
        Me.fraTolerance.Controls.Add(Me.lblVotingToleranceAfter)
        Me.fraTolerance.Controls.Add(Me.lblBarsBefore)
        Me.fraTolerance.Controls.Add(Me.txtToleranceBefore)
        Me.fraTolerance.Controls.Add(Me.lblVotingToleranceBefore)
        Me.fraTolerance.Location = New System.Drawing.Point(4, 4)
        Me.fraTolerance.Name = "fraTolerance"
        Me.fraTolerance.Size = New System.Drawing.Size(312, 72)
        Me.fraTolerance.TabIndex = 2
        Me.fraTolerance.TabStop = False
        Me.fraTolerance.Text = "Confirmation Tolerance"
        '
        'lblBarsAfter
        '
        Me.lblBarsAfter.Location = New System.Drawing.Point(176, 48)
        Me.lblBarsAfter.Name = "lblBarsAfter"
        Me.lblBarsAfter.Size = New System.Drawing.Size(120, 16)
        Me.lblBarsAfter.TabIndex = 5
        Me.lblBarsAfter.Text = "bars"
        '
        'txtToleranceAfter
        '
        Me.txtToleranceAfter.Location = New System.Drawing.Point(128, 46)
        Me.txtToleranceAfter.MaxLength = 5
        Me.txtToleranceAfter.Name = "txtToleranceAfter"
        Me.txtToleranceAfter.Size = New System.Drawing.Size(40, 20)
        Me.txtToleranceAfter.TabIndex = 4
        Me.txtToleranceAfter.Text = "0"
        Me.txtToleranceAfter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblVotingToleranceAfter
        '
        Me.lblVotingToleranceAfter.Location = New System.Drawing.Point(8, 48)
        Me.lblVotingToleranceAfter.Name = "lblVotingToleranceAfter"
        Me.lblVotingToleranceAfter.Size = New System.Drawing.Size(112, 16)
        Me.lblVotingToleranceAfter.TabIndex = 3
        Me.lblVotingToleranceAfter.Text = "After signal:"
        '
        'lblBarsBefore
        '
        Me.lblBarsBefore.Location = New System.Drawing.Point(176, 24)
        Me.lblBarsBefore.Name = "lblBarsBefore"
        Me.lblBarsBefore.Size = New System.Drawing.Size(120, 16)
        Me.lblBarsBefore.TabIndex = 2
        Me.lblBarsBefore.Text = "bars"
        '
        'txtToleranceBefore
        '
        Me.txtToleranceBefore.Location = New System.Drawing.Point(128, 22)
        Me.txtToleranceBefore.MaxLength = 5
        Me.txtToleranceBefore.Name = "txtToleranceBefore"
        Me.txtToleranceBefore.Size = New System.Drawing.Size(40, 20)
        Me.txtToleranceBefore.TabIndex = 1
        Me.txtToleranceBefore.Text = "0"
        Me.txtToleranceBefore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblVotingToleranceBefore
        '
        Me.lblVotingToleranceBefore.Location = New System.Drawing.Point(8, 24)
        Me.lblVotingToleranceBefore.Name = "lblVotingToleranceBefore"
        Me.lblVotingToleranceBefore.Size = New System.Drawing.Size(112, 16)
        Me.lblVotingToleranceBefore.TabIndex = 0
        Me.lblVotingToleranceBefore.Text = "Before signal:"
        '
        'fraConfirmation
        '
        Me.fraConfirmation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConfirmation.Controls.Add(Me.lblPercent)
        Me.fraConfirmation.Controls.Add(Me.txtConfirmPct)
        Me.fraConfirmation.Controls.Add(Me.optPercent)
        Me.fraConfirmation.Controls.Add(Me.optAll)
        Me.fraConfirmation.Controls.Add(Me.optAny)
        Me.fraConfirmation.Location = New System.Drawing.Point(324, 4)
        Me.fraConfirmation.Name = "fraConfirmation"
        Me.fraConfirmation.Size = New System.Drawing.Size(356, 72)
        Me.fraConfirmation.TabIndex = 3
        Me.fraConfirmation.TabStop = False
        Me.fraConfirmation.Text = "Minimum number of Signals"
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(176, 48)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(120, 16)
        Me.lblPercent.TabIndex = 16
        Me.lblPercent.Text = "%"
        '
        'txtConfirmPct
        '
        Me.txtConfirmPct.Location = New System.Drawing.Point(128, 46)
        Me.txtConfirmPct.MaxLength = 5
        Me.txtConfirmPct.Name = "txtConfirmPct"
        Me.txtConfirmPct.Size = New System.Drawing.Size(40, 20)
        Me.txtConfirmPct.TabIndex = 3
        Me.txtConfirmPct.Text = "0"
        Me.txtConfirmPct.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'optPercent
        '
        Me.optPercent.AutoCheck = False
        Me.optPercent.Location = New System.Drawing.Point(8, 48)
        Me.optPercent.Name = "optPercent"
        Me.optPercent.Size = New System.Drawing.Size(112, 16)
        Me.optPercent.TabIndex = 2
        Me.optPercent.Text = "At &Least"
        '
        'optAll
        '
        Me.optAll.AutoCheck = False
        Me.optAll.Location = New System.Drawing.Point(8, 32)
        Me.optAll.Name = "optAll"
        Me.optAll.Size = New System.Drawing.Size(112, 16)
        Me.optAll.TabIndex = 1
        Me.optAll.Text = "&All"
        '
        'optAny
        '
        Me.optAny.AutoCheck = False
        Me.optAny.Location = New System.Drawing.Point(8, 16)
        Me.optAny.Name = "optAny"
        Me.optAny.Size = New System.Drawing.Size(112, 16)
        Me.optAny.TabIndex = 0
        Me.optAny.Text = "An&y"
        '
        'ctlBlockConfirmation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraTolerance)
        Me.Controls.Add(Me.fraConfirmation)
        Me.Name = "ctlBlockConfirmation"
        Me.Size = New System.Drawing.Size(684, 80)
        Me.fraTolerance.ResumeLayout(False)
        Me.fraTolerance.PerformLayout()
        Me.fraConfirmation.ResumeLayout(False)
        Me.fraConfirmation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
