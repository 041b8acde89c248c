<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockSystemTesting
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fraParameters As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
    Friend WithEvents tdbParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraConfirmation As System.Windows.Forms.GroupBox
    Friend WithEvents lblTimeFrame As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdDuplicate As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents chkOptimize As System.Windows.Forms.CheckBox
    Friend WithEvents chkForce As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtTimeFrame As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
    Friend WithEvents lblctlOptimization As System.Windows.Forms.Label
    Friend WithEvents fraEnterTrades As System.Windows.Forms.GroupBox
    Friend WithEvents optEnterBoth As System.Windows.Forms.RadioButton
    Friend WithEvents optEnterShorts As System.Windows.Forms.RadioButton
    Friend WithEvents fraHigherTimeframes As System.Windows.Forms.GroupBox
    Friend WithEvents optUsePreviousFullBar As System.Windows.Forms.RadioButton
    Friend WithEvents optAlignHigherTimeframes As System.Windows.Forms.RadioButton
    Friend WithEvents optFormingBar As System.Windows.Forms.RadioButton
    Friend WithEvents optEnterLongs As System.Windows.Forms.RadioButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockSystemTesting))
        Me.fraParameters = New System.Windows.Forms.GroupBox()
        Me.cmdDefault = New System.Windows.Forms.Button()
        Me.tdbParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraConfirmation = New System.Windows.Forms.GroupBox()
        Me.fraHigherTimeframes = New System.Windows.Forms.GroupBox()
        Me.optFormingBar = New System.Windows.Forms.RadioButton()
        Me.optUsePreviousFullBar = New System.Windows.Forms.RadioButton()
        Me.optAlignHigherTimeframes = New System.Windows.Forms.RadioButton()
        Me.cmdAdvanced = New System.Windows.Forms.Button()
        Me.txtTimeFrame = New System.Windows.Forms.TextBox()
        Me.lblTimeFrame = New System.Windows.Forms.Label()
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.tdbSystems = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdDuplicate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.chkOptimize = New System.Windows.Forms.CheckBox()
        Me.chkForce = New System.Windows.Forms.CheckBox()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblctlOptimization = New System.Windows.Forms.Label()
        Me.fraEnterTrades = New System.Windows.Forms.GroupBox()
        Me.optEnterBoth = New System.Windows.Forms.RadioButton()
        Me.optEnterShorts = New System.Windows.Forms.RadioButton()
        Me.optEnterLongs = New System.Windows.Forms.RadioButton()
        Me.fraParameters.SuspendLayout()
        CType(Me.tdbParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraConfirmation.SuspendLayout()
        Me.fraHigherTimeframes.SuspendLayout()
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraEnterTrades.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraParameters
        '
        Me.fraParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParameters.Controls.Add(Me.cmdDefault)
        Me.fraParameters.Controls.Add(Me.tdbParameters)
        Me.fraParameters.Location = New System.Drawing.Point(392, -1)
        Me.fraParameters.Name = "fraParameters"
        Me.fraParameters.Size = New System.Drawing.Size(356, 154)
        Me.fraParameters.TabIndex = 6
        Me.fraParameters.TabStop = False
        Me.fraParameters.Text = "Parameters"
        '
        'cmdDefault
        '
        Me.cmdDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefault.Location = New System.Drawing.Point(284, 126)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(64, 24)
        Me.cmdDefault.TabIndex = 1
        Me.cmdDefault.Text = "&Defaults"
        '
        'tdbParameters
        '
        Me.tdbParameters.AllowRowSelect = False
        Me.tdbParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbParameters.ExtendRightColumn = True
        Me.tdbParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbParameters.Images.Add(CType(resources.GetObject("tdbParameters.Images"), System.Drawing.Image))
        Me.tdbParameters.Location = New System.Drawing.Point(8, 16)
        Me.tdbParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbParameters.Name = "tdbParameters"
        Me.tdbParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbParameters.Size = New System.Drawing.Size(340, 106)
        Me.tdbParameters.TabIndex = 0
        Me.tdbParameters.PropBag = resources.GetString("tdbParameters.PropBag")
        '
        'fraConfirmation
        '
        Me.fraConfirmation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConfirmation.Controls.Add(Me.fraHigherTimeframes)
        Me.fraConfirmation.Controls.Add(Me.cmdAdvanced)
        Me.fraConfirmation.Controls.Add(Me.txtTimeFrame)
        Me.fraConfirmation.Controls.Add(Me.lblTimeFrame)
        Me.fraConfirmation.Controls.Add(Me.txtSymbol)
        Me.fraConfirmation.Controls.Add(Me.lblSymbol)
        Me.fraConfirmation.Location = New System.Drawing.Point(392, 155)
        Me.fraConfirmation.Name = "fraConfirmation"
        Me.fraConfirmation.Size = New System.Drawing.Size(356, 84)
        Me.fraConfirmation.TabIndex = 7
        Me.fraConfirmation.TabStop = False
        Me.fraConfirmation.Text = "Symbol && Timeframe"
        '
        'fraHigherTimeframes
        '
        Me.fraHigherTimeframes.Controls.Add(Me.optFormingBar)
        Me.fraHigherTimeframes.Controls.Add(Me.optUsePreviousFullBar)
        Me.fraHigherTimeframes.Controls.Add(Me.optAlignHigherTimeframes)
        Me.fraHigherTimeframes.Location = New System.Drawing.Point(6, 41)
        Me.fraHigherTimeframes.Name = "fraHigherTimeframes"
        Me.fraHigherTimeframes.Size = New System.Drawing.Size(344, 39)
        Me.fraHigherTimeframes.TabIndex = 23
        Me.fraHigherTimeframes.TabStop = False
        Me.fraHigherTimeframes.Text = "Higher Timeframes"
        '
        'optFormingBar
        '
        Me.optFormingBar.AutoSize = True
        Me.optFormingBar.Location = New System.Drawing.Point(219, 15)
        Me.optFormingBar.Name = "optFormingBar"
        Me.optFormingBar.Size = New System.Drawing.Size(81, 17)
        Me.optFormingBar.TabIndex = 24
        Me.optFormingBar.TabStop = True
        Me.optFormingBar.Text = "Forming Bar"
        Me.optFormingBar.UseVisualStyleBackColor = True
        '
        'optUsePreviousFullBar
        '
        Me.optUsePreviousFullBar.AutoSize = True
        Me.optUsePreviousFullBar.Location = New System.Drawing.Point(113, 15)
        Me.optUsePreviousFullBar.Name = "optUsePreviousFullBar"
        Me.optUsePreviousFullBar.Size = New System.Drawing.Size(85, 17)
        Me.optUsePreviousFullBar.TabIndex = 24
        Me.optUsePreviousFullBar.TabStop = True
        Me.optUsePreviousFullBar.Text = "Previous Bar"
        Me.optUsePreviousFullBar.UseVisualStyleBackColor = True
        '
        'optAlignHigherTimeframes
        '
        Me.optAlignHigherTimeframes.AutoSize = True
        Me.optAlignHigherTimeframes.Location = New System.Drawing.Point(24, 15)
        Me.optAlignHigherTimeframes.Name = "optAlignHigherTimeframes"
        Me.optAlignHigherTimeframes.Size = New System.Drawing.Size(66, 17)
        Me.optAlignHigherTimeframes.TabIndex = 23
        Me.optAlignHigherTimeframes.TabStop = True
        Me.optAlignHigherTimeframes.Text = "Dynamic"
        Me.optAlignHigherTimeframes.UseVisualStyleBackColor = True
        '
        'cmdAdvanced
        '
        Me.cmdAdvanced.Location = New System.Drawing.Point(324, 16)
        Me.cmdAdvanced.Name = "cmdAdvanced"
        Me.cmdAdvanced.Size = New System.Drawing.Size(24, 24)
        Me.cmdAdvanced.TabIndex = 19
        Me.cmdAdvanced.Text = "..."
        '
        'txtTimeFrame
        '
        Me.txtTimeFrame.Enabled = False
        Me.txtTimeFrame.Location = New System.Drawing.Point(230, 18)
        Me.txtTimeFrame.MaxLength = 250
        Me.txtTimeFrame.Name = "txtTimeFrame"
        Me.txtTimeFrame.Size = New System.Drawing.Size(90, 20)
        Me.txtTimeFrame.TabIndex = 3
        Me.txtTimeFrame.Text = "Current +1"
        '
        'lblTimeFrame
        '
        Me.lblTimeFrame.Location = New System.Drawing.Point(163, 22)
        Me.lblTimeFrame.Name = "lblTimeFrame"
        Me.lblTimeFrame.Size = New System.Drawing.Size(72, 16)
        Me.lblTimeFrame.TabIndex = 2
        Me.lblTimeFrame.Text = "Timeframe:"
        '
        'txtSymbol
        '
        Me.txtSymbol.Enabled = False
        Me.txtSymbol.Location = New System.Drawing.Point(63, 18)
        Me.txtSymbol.MaxLength = 250
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.Size = New System.Drawing.Size(88, 20)
        Me.txtSymbol.TabIndex = 1
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(8, 21)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(60, 16)
        Me.lblSymbol.TabIndex = 0
        Me.lblSymbol.Text = "Symbol:"
        '
        'tdbSystems
        '
        Me.tdbSystems.AllowColMove = False
        Me.tdbSystems.AllowColSelect = False
        Me.tdbSystems.AllowRowSelect = False
        Me.tdbSystems.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbSystems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSystems.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSystems.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbSystems.ExtendRightColumn = True
        Me.tdbSystems.FilterBar = True
        Me.tdbSystems.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbSystems.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images"), System.Drawing.Image))
        Me.tdbSystems.Location = New System.Drawing.Point(4, 4)
        Me.tdbSystems.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbSystems.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbSystems.Name = "tdbSystems"
        Me.tdbSystems.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSystems.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSystems.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSystems.PrintInfo.PageSettings = CType(resources.GetObject("tdbSystems.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSystems.Size = New System.Drawing.Size(380, 376)
        Me.tdbSystems.TabIndex = 0
        Me.tdbSystems.Text = "C1TrueDBGrid1"
        Me.tdbSystems.WrapCellPointer = True
        Me.tdbSystems.PropBag = resources.GetString("tdbSystems.PropBag")
        '
        'cmdDuplicate
        '
        Me.cmdDuplicate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDuplicate.Location = New System.Drawing.Point(320, 388)
        Me.cmdDuplicate.Name = "cmdDuplicate"
        Me.cmdDuplicate.Size = New System.Drawing.Size(64, 24)
        Me.cmdDuplicate.TabIndex = 5
        Me.cmdDuplicate.Text = "D&uplicate"
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(248, 388)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 4
        Me.cmdDelete.Text = "De&lete"
        '
        'chkOptimize
        '
        Me.chkOptimize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkOptimize.Location = New System.Drawing.Point(164, 392)
        Me.chkOptimize.Name = "chkOptimize"
        Me.chkOptimize.Size = New System.Drawing.Size(72, 16)
        Me.chkOptimize.TabIndex = 3
        Me.chkOptimize.Text = "O&ptimize"
        '
        'chkForce
        '
        Me.chkForce.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkForce.Location = New System.Drawing.Point(84, 392)
        Me.chkForce.Name = "chkForce"
        Me.chkForce.Size = New System.Drawing.Size(72, 16)
        Me.chkForce.TabIndex = 2
        Me.chkForce.Text = "&Force"
        '
        'chkEnable
        '
        Me.chkEnable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkEnable.Location = New System.Drawing.Point(4, 392)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(72, 16)
        Me.chkEnable.TabIndex = 1
        Me.chkEnable.Text = "&Enable"
        '
        'lblctlOptimization
        '
        Me.lblctlOptimization.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlOptimization.Location = New System.Drawing.Point(392, 242)
        Me.lblctlOptimization.Name = "lblctlOptimization"
        Me.lblctlOptimization.Size = New System.Drawing.Size(354, 96)
        Me.lblctlOptimization.TabIndex = 9
        Me.lblctlOptimization.Text = "ctlOptimization"
        Me.lblctlOptimization.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlOptimization.Visible = False
        '
        'fraEnterTrades
        '
        Me.fraEnterTrades.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraEnterTrades.Controls.Add(Me.optEnterBoth)
        Me.fraEnterTrades.Controls.Add(Me.optEnterShorts)
        Me.fraEnterTrades.Controls.Add(Me.optEnterLongs)
        Me.fraEnterTrades.Location = New System.Drawing.Point(393, 340)
        Me.fraEnterTrades.Name = "fraEnterTrades"
        Me.fraEnterTrades.Size = New System.Drawing.Size(356, 40)
        Me.fraEnterTrades.TabIndex = 10
        Me.fraEnterTrades.TabStop = False
        Me.fraEnterTrades.Text = "Type of signals to generate"
        '
        'optEnterBoth
        '
        Me.optEnterBoth.AutoCheck = False
        Me.optEnterBoth.Location = New System.Drawing.Point(156, 16)
        Me.optEnterBoth.Name = "optEnterBoth"
        Me.optEnterBoth.Size = New System.Drawing.Size(68, 16)
        Me.optEnterBoth.TabIndex = 2
        Me.optEnterBoth.Text = "&Both"
        '
        'optEnterShorts
        '
        Me.optEnterShorts.AutoCheck = False
        Me.optEnterShorts.Location = New System.Drawing.Point(84, 16)
        Me.optEnterShorts.Name = "optEnterShorts"
        Me.optEnterShorts.Size = New System.Drawing.Size(68, 16)
        Me.optEnterShorts.TabIndex = 1
        Me.optEnterShorts.Text = "S&horts"
        '
        'optEnterLongs
        '
        Me.optEnterLongs.AutoCheck = False
        Me.optEnterLongs.Location = New System.Drawing.Point(12, 16)
        Me.optEnterLongs.Name = "optEnterLongs"
        Me.optEnterLongs.Size = New System.Drawing.Size(68, 16)
        Me.optEnterLongs.TabIndex = 0
        Me.optEnterLongs.Text = "L&ongs"
        '
        'ctlBlockSystemTesting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraEnterTrades)
        Me.Controls.Add(Me.lblctlOptimization)
        Me.Controls.Add(Me.cmdDuplicate)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.chkOptimize)
        Me.Controls.Add(Me.chkForce)
        Me.Controls.Add(Me.chkEnable)
        Me.Controls.Add(Me.fraParameters)
        Me.Controls.Add(Me.fraConfirmation)
        Me.Controls.Add(Me.tdbSystems)
        Me.Name = "ctlBlockSystemTesting"
        Me.Size = New System.Drawing.Size(752, 420)
        Me.fraParameters.ResumeLayout(False)
        CType(Me.tdbParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraConfirmation.ResumeLayout(False)
        Me.fraConfirmation.PerformLayout()
        Me.fraHigherTimeframes.ResumeLayout(False)
        Me.fraHigherTimeframes.PerformLayout()
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraEnterTrades.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
