<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShareStrategySettings
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShareStrategySettings))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblServerStrategyName = New System.Windows.Forms.Label()
        Me.txtServerStrategyName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbSystemType = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbSystemDirection = New System.Windows.Forms.ComboBox()
        Me.fraNotes = New System.Windows.Forms.GroupBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.cmbSymbolList = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkInternalOnly = New System.Windows.Forms.CheckBox()
        Me.ctlOmniLanguageCode = New NSVotingEngine.ctlSelectOmniLanguageCode()
        Me.fraNotes.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(248, 555)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(68, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(319, 555)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblServerStrategyName
        '
        Me.lblServerStrategyName.AutoSize = True
        Me.lblServerStrategyName.Location = New System.Drawing.Point(11, 17)
        Me.lblServerStrategyName.Name = "lblServerStrategyName"
        Me.lblServerStrategyName.Size = New System.Drawing.Size(78, 13)
        Me.lblServerStrategyName.TabIndex = 1
        Me.lblServerStrategyName.Text = "Strategy name:"
        '
        'txtServerStrategyName
        '
        Me.txtServerStrategyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerStrategyName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtServerStrategyName.Location = New System.Drawing.Point(154, 17)
        Me.txtServerStrategyName.Name = "txtServerStrategyName"
        Me.txtServerStrategyName.ReadOnly = True
        Me.txtServerStrategyName.Size = New System.Drawing.Size(233, 13)
        Me.txtServerStrategyName.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Strategy type:"
        '
        'cmbSystemType
        '
        Me.cmbSystemType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSystemType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSystemType.FormattingEnabled = True
        Me.cmbSystemType.Items.AddRange(New Object() {"Custom", "Breakout", "RTM", "Swing", "Trending"})
        Me.cmbSystemType.Location = New System.Drawing.Point(154, 40)
        Me.cmbSystemType.Name = "cmbSystemType"
        Me.cmbSystemType.Size = New System.Drawing.Size(232, 21)
        Me.cmbSystemType.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Strategy direction:"
        '
        'cmbSystemDirection
        '
        Me.cmbSystemDirection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSystemDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSystemDirection.FormattingEnabled = True
        Me.cmbSystemDirection.Items.AddRange(New Object() {"Both", "Long", "Short"})
        Me.cmbSystemDirection.Location = New System.Drawing.Point(154, 67)
        Me.cmbSystemDirection.Name = "cmbSystemDirection"
        Me.cmbSystemDirection.Size = New System.Drawing.Size(233, 21)
        Me.cmbSystemDirection.TabIndex = 5
        '
        'fraNotes
        '
        Me.fraNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraNotes.Controls.Add(Me.txtNotes)
        Me.fraNotes.Location = New System.Drawing.Point(14, 122)
        Me.fraNotes.Name = "fraNotes"
        Me.fraNotes.Size = New System.Drawing.Size(372, 68)
        Me.fraNotes.TabIndex = 8
        Me.fraNotes.TabStop = False
        Me.fraNotes.Text = "Notes"
        '
        'txtNotes
        '
        Me.txtNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(6, 16)
        Me.txtNotes.MaxLength = 200
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(360, 43)
        Me.txtNotes.TabIndex = 0
        '
        'cmbSymbolList
        '
        Me.cmbSymbolList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSymbolList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSymbolList.FormattingEnabled = True
        Me.cmbSymbolList.Items.AddRange(New Object() {"Custom List", "SP100", "SP500", "SP400", "SP600", "All Optionable US Stocks", "US Stocks With Weekly Options", "NASDAQ 100", "Russell 1000", "Russell 2000", "Russell 3000", "Dow 30", "Futures", "Forex", "Non-US"})
        Me.cmbSymbolList.Location = New System.Drawing.Point(154, 95)
        Me.cmbSymbolList.Name = "cmbSymbolList"
        Me.cmbSymbolList.Size = New System.Drawing.Size(233, 21)
        Me.cmbSymbolList.TabIndex = 9
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 98)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Symbol list:"
        '
        'chkInternalOnly
        '
        Me.chkInternalOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkInternalOnly.AutoSize = True
        Me.chkInternalOnly.Location = New System.Drawing.Point(235, 559)
        Me.chkInternalOnly.Name = "chkInternalOnly"
        Me.chkInternalOnly.Size = New System.Drawing.Size(85, 17)
        Me.chkInternalOnly.TabIndex = 11
        Me.chkInternalOnly.Text = "Internal Only"
        Me.chkInternalOnly.UseVisualStyleBackColor = True
        '
        'ctlOmniLanguageCode
        '
        Me.ctlOmniLanguageCode.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlOmniLanguageCode.Location = New System.Drawing.Point(12, 196)
        Me.ctlOmniLanguageCode.Name = "ctlOmniLanguageCode"
        Me.ctlOmniLanguageCode.Size = New System.Drawing.Size(379, 379)
        Me.ctlOmniLanguageCode.TabIndex = 12
        '
        'frmShareStrategySettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(400, 584)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkInternalOnly)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ctlOmniLanguageCode)
        Me.Controls.Add(Me.cmbSymbolList)
        Me.Controls.Add(Me.fraNotes)
        Me.Controls.Add(Me.cmbSystemDirection)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbSystemType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtServerStrategyName)
        Me.Controls.Add(Me.lblServerStrategyName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareStrategySettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Shared Strategy Settings"
        Me.fraNotes.ResumeLayout(False)
        Me.fraNotes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblServerStrategyName As System.Windows.Forms.Label
    Friend WithEvents txtServerStrategyName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbSystemType As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbSystemDirection As System.Windows.Forms.ComboBox
    Friend WithEvents fraNotes As System.Windows.Forms.GroupBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents cmbSymbolList As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkInternalOnly As System.Windows.Forms.CheckBox
    Friend WithEvents ctlOmniLanguageCode As NSVotingEngine.ctlSelectOmniLanguageCode
End Class
