<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewPosition
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            moOTUtility = Nothing
            mConnExchange.Close()
            mConnExchange = Nothing
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tdbHPTransactions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents fraPositionDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents lblMemo As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblSymbol As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewPosition))
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tdbHPTransactions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.fraPositionDetails = New System.Windows.Forms.GroupBox()
        Me.cmdSetSymbol = New System.Windows.Forms.Button()
        Me.cmbCountry = New System.Windows.Forms.ComboBox()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.txtMemo = New System.Windows.Forms.TextBox()
        Me.lblMemo = New System.Windows.Forms.Label()
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.tdbHPTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPositionDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(574, 208)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(504, 208)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'tdbHPTransactions
        '
        Me.tdbHPTransactions.AllowArrows = False
        Me.tdbHPTransactions.AllowColMove = False
        Me.tdbHPTransactions.AllowColSelect = False
        Me.tdbHPTransactions.AllowFilter = False
        Me.tdbHPTransactions.AllowRowSelect = False
        Me.tdbHPTransactions.AllowSort = False
        Me.tdbHPTransactions.AllowUpdate = False
        Me.tdbHPTransactions.AllowUpdateOnBlur = False
        Me.tdbHPTransactions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbHPTransactions.ExtendRightColumn = True
        Me.tdbHPTransactions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbHPTransactions.Images.Add(CType(resources.GetObject("tdbHPTransactions.Images"), System.Drawing.Image))
        Me.tdbHPTransactions.Location = New System.Drawing.Point(4, 44)
        Me.tdbHPTransactions.Name = "tdbHPTransactions"
        Me.tdbHPTransactions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbHPTransactions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbHPTransactions.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbHPTransactions.PrintInfo.PageSettings = CType(resources.GetObject("tdbHPTransactions.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbHPTransactions.RecordSelectors = False
        Me.tdbHPTransactions.Size = New System.Drawing.Size(555, 120)
        Me.tdbHPTransactions.TabIndex = 2
        Me.tdbHPTransactions.PropBag = resources.GetString("tdbHPTransactions.PropBag")
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(563, 52)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(64, 24)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = "&Add"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(563, 84)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(64, 24)
        Me.cmdEdit.TabIndex = 4
        Me.cmdEdit.Text = "&Edit"
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(563, 116)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "&Delete"
        '
        'fraPositionDetails
        '
        Me.fraPositionDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPositionDetails.Controls.Add(Me.cmdSetSymbol)
        Me.fraPositionDetails.Controls.Add(Me.cmbCountry)
        Me.fraPositionDetails.Controls.Add(Me.lblCountry)
        Me.fraPositionDetails.Controls.Add(Me.txtMemo)
        Me.fraPositionDetails.Controls.Add(Me.lblMemo)
        Me.fraPositionDetails.Controls.Add(Me.txtSymbol)
        Me.fraPositionDetails.Controls.Add(Me.lblSymbol)
        Me.fraPositionDetails.Controls.Add(Me.tdbHPTransactions)
        Me.fraPositionDetails.Controls.Add(Me.cmdEdit)
        Me.fraPositionDetails.Controls.Add(Me.cmdDelete)
        Me.fraPositionDetails.Controls.Add(Me.cmdAdd)
        Me.fraPositionDetails.Location = New System.Drawing.Point(4, 4)
        Me.fraPositionDetails.Name = "fraPositionDetails"
        Me.fraPositionDetails.Size = New System.Drawing.Size(635, 200)
        Me.fraPositionDetails.TabIndex = 0
        Me.fraPositionDetails.TabStop = False
        Me.fraPositionDetails.Text = "Position Details"
        '
        'cmdSetSymbol
        '
        Me.cmdSetSymbol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetSymbol.Location = New System.Drawing.Point(268, 14)
        Me.cmdSetSymbol.Name = "cmdSetSymbol"
        Me.cmdSetSymbol.Size = New System.Drawing.Size(76, 24)
        Me.cmdSetSymbol.TabIndex = 10
        Me.cmdSetSymbol.Text = "&Set Symbol"
        '
        'cmbCountry
        '
        Me.cmbCountry.FormattingEnabled = True
        Me.cmbCountry.Location = New System.Drawing.Point(200, 16)
        Me.cmbCountry.Name = "cmbCountry"
        Me.cmbCountry.Size = New System.Drawing.Size(54, 21)
        Me.cmbCountry.TabIndex = 9
        '
        'lblCountry
        '
        Me.lblCountry.Location = New System.Drawing.Point(144, 20)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(52, 16)
        Me.lblCountry.TabIndex = 8
        Me.lblCountry.Text = "Country:"
        '
        'txtMemo
        '
        Me.txtMemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtMemo.Location = New System.Drawing.Point(84, 172)
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.Size = New System.Drawing.Size(128, 20)
        Me.txtMemo.TabIndex = 7
        '
        'lblMemo
        '
        Me.lblMemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMemo.Location = New System.Drawing.Point(8, 176)
        Me.lblMemo.Name = "lblMemo"
        Me.lblMemo.Size = New System.Drawing.Size(64, 16)
        Me.lblMemo.TabIndex = 6
        Me.lblMemo.Text = "Memo:"
        '
        'txtSymbol
        '
        Me.txtSymbol.Location = New System.Drawing.Point(64, 16)
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.Size = New System.Drawing.Size(68, 20)
        Me.txtSymbol.TabIndex = 1
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(8, 20)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(52, 16)
        Me.lblSymbol.TabIndex = 0
        Me.lblSymbol.Text = "Symbol:"
        '
        'frmNewPosition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(638, 235)
        Me.Controls.Add(Me.fraPositionDetails)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.MinimumSize = New System.Drawing.Size(644, 248)
        Me.Name = "frmNewPosition"
        Me.Text = "Edit Position"
        CType(Me.tdbHPTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraPositionDetails.ResumeLayout(False)
        Me.fraPositionDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents cmbCountry As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSetSymbol As System.Windows.Forms.Button
End Class
