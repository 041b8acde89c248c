Imports NSVotingEngine
Namespace Global.NSVotingEngine
Partial Class frmBlockStopsProbe
    Inherits CallaRo.frmBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fraExits As System.Windows.Forms.GroupBox
    Friend WithEvents fraReentry As System.Windows.Forms.GroupBox
    Friend WithEvents fraEntries As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraEntryExecution As System.Windows.Forms.GroupBox
    Friend WithEvents fraEnterTrades As System.Windows.Forms.GroupBox
    Friend WithEvents fraExitExecution As System.Windows.Forms.GroupBox
    Friend WithEvents fraReEntryExecution As System.Windows.Forms.GroupBox
    Friend WithEvents fraReEntryParameters As System.Windows.Forms.GroupBox
    Friend WithEvents fraEntryParameters As System.Windows.Forms.GroupBox
    Friend WithEvents tdbEntryParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblEnterTrades As System.Windows.Forms.Label
    Friend WithEvents lblEntryExecution As System.Windows.Forms.Label
    Friend WithEvents lblExitExecution As System.Windows.Forms.Label
    Friend WithEvents tdbStops As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblReEntryExecution As System.Windows.Forms.Label
    Friend WithEvents lblExitResult As System.Windows.Forms.Label
    Friend WithEvents lblEntryResult As System.Windows.Forms.Label
    Friend WithEvents lblEntryCurrentSig As System.Windows.Forms.Label
    Friend WithEvents picCurrentSig As System.Windows.Forms.PictureBox
    Friend WithEvents picEntryResult As System.Windows.Forms.PictureBox
    Friend WithEvents lblResultReason As System.Windows.Forms.Label
    Friend WithEvents lblExitCurrent As System.Windows.Forms.Label
    Friend WithEvents picExitCurrentTrade As System.Windows.Forms.PictureBox
    Friend WithEvents picExitResult As System.Windows.Forms.PictureBox
    Friend WithEvents tdbReEntryParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblReEntryOrigSig As System.Windows.Forms.Label
    Friend WithEvents lblReEntryNumber As System.Windows.Forms.Label
    Friend WithEvents lblReEntryLoss As System.Windows.Forms.Label
    Friend WithEvents picReEntryOrigSig As System.Windows.Forms.PictureBox
    Friend WithEvents picReEntryNumber As System.Windows.Forms.PictureBox
    Friend WithEvents picReEntryLoss As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockStopsProbe))
        Me.fraExits = New System.Windows.Forms.GroupBox()
        Me.picExitResult = New System.Windows.Forms.PictureBox()
        Me.picExitCurrentTrade = New System.Windows.Forms.PictureBox()
        Me.lblExitResult = New System.Windows.Forms.Label()
        Me.lblExitCurrent = New System.Windows.Forms.Label()
        Me.tdbStops = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraExitExecution = New System.Windows.Forms.GroupBox()
        Me.lblExitExecution = New System.Windows.Forms.Label()
        Me.fraReentry = New System.Windows.Forms.GroupBox()
        Me.fraReEntryParameters = New System.Windows.Forms.GroupBox()
        Me.tdbReEntryParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraReEntryExecution = New System.Windows.Forms.GroupBox()
        Me.picReEntryLoss = New System.Windows.Forms.PictureBox()
        Me.picReEntryNumber = New System.Windows.Forms.PictureBox()
        Me.picReEntryOrigSig = New System.Windows.Forms.PictureBox()
        Me.lblReEntryLoss = New System.Windows.Forms.Label()
        Me.lblReEntryNumber = New System.Windows.Forms.Label()
        Me.lblReEntryOrigSig = New System.Windows.Forms.Label()
        Me.lblReEntryExecution = New System.Windows.Forms.Label()
        Me.fraEntries = New System.Windows.Forms.GroupBox()
        Me.lblResultReason = New System.Windows.Forms.Label()
        Me.picEntryResult = New System.Windows.Forms.PictureBox()
        Me.picCurrentSig = New System.Windows.Forms.PictureBox()
        Me.lblEntryResult = New System.Windows.Forms.Label()
        Me.lblEntryCurrentSig = New System.Windows.Forms.Label()
        Me.fraEntryParameters = New System.Windows.Forms.GroupBox()
        Me.tdbEntryParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraEnterTrades = New System.Windows.Forms.GroupBox()
        Me.lblEnterTrades = New System.Windows.Forms.Label()
        Me.fraEntryExecution = New System.Windows.Forms.GroupBox()
        Me.lblEntryExecution = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fraExits.SuspendLayout()
        CType(Me.picExitResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picExitCurrentTrade, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraExitExecution.SuspendLayout()
        Me.fraReentry.SuspendLayout()
        Me.fraReEntryParameters.SuspendLayout()
        CType(Me.tdbReEntryParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraReEntryExecution.SuspendLayout()
        CType(Me.picReEntryLoss, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picReEntryNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picReEntryOrigSig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraEntries.SuspendLayout()
        CType(Me.picEntryResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCurrentSig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraEntryParameters.SuspendLayout()
        CType(Me.tdbEntryParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraEnterTrades.SuspendLayout()
        Me.fraEntryExecution.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraExits
        '
        Me.fraExits.Controls.Add(Me.picExitResult)
        Me.fraExits.Controls.Add(Me.picExitCurrentTrade)
        Me.fraExits.Controls.Add(Me.lblExitResult)
        Me.fraExits.Controls.Add(Me.lblExitCurrent)
        Me.fraExits.Controls.Add(Me.tdbStops)
        Me.fraExits.Controls.Add(Me.fraExitExecution)
        Me.fraExits.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraExits.Location = New System.Drawing.Point(0, 152)
        Me.fraExits.Name = "fraExits"
        Me.fraExits.Size = New System.Drawing.Size(620, 116)
        Me.fraExits.TabIndex = 0
        Me.fraExits.TabStop = False
        Me.fraExits.Text = "Exits"
        '
        'picExitResult
        '
        Me.picExitResult.Location = New System.Drawing.Point(192, 96)
        Me.picExitResult.Name = "picExitResult"
        Me.picExitResult.Size = New System.Drawing.Size(16, 16)
        Me.picExitResult.TabIndex = 25
        Me.picExitResult.TabStop = False
        '
        'picExitCurrentTrade
        '
        Me.picExitCurrentTrade.Location = New System.Drawing.Point(92, 96)
        Me.picExitCurrentTrade.Name = "picExitCurrentTrade"
        Me.picExitCurrentTrade.Size = New System.Drawing.Size(16, 16)
        Me.picExitCurrentTrade.TabIndex = 24
        Me.picExitCurrentTrade.TabStop = False
        '
        'lblExitResult
        '
        Me.lblExitResult.Location = New System.Drawing.Point(152, 92)
        Me.lblExitResult.Name = "lblExitResult"
        Me.lblExitResult.Size = New System.Drawing.Size(40, 16)
        Me.lblExitResult.TabIndex = 20
        Me.lblExitResult.Text = "Result:"
        '
        'lblExitCurrent
        '
        Me.lblExitCurrent.Location = New System.Drawing.Point(12, 92)
        Me.lblExitCurrent.Name = "lblExitCurrent"
        Me.lblExitCurrent.Size = New System.Drawing.Size(80, 16)
        Me.lblExitCurrent.TabIndex = 19
        Me.lblExitCurrent.Text = "Current Trade:"
        '
        'tdbStops
        '
        Me.tdbStops.AllowColMove = False
        Me.tdbStops.AllowColSelect = False
        Me.tdbStops.AllowRowSelect = False
        Me.tdbStops.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.NoneRowSizeMode
        Me.tdbStops.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStops.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStops.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbStops.ExtendRightColumn = True
        Me.tdbStops.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbStops.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStops.Images.Add(CType(resources.GetObject("tdbStops.Images"), System.Drawing.Image))
        Me.tdbStops.Location = New System.Drawing.Point(232, 16)
        Me.tdbStops.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStops.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbStops.Name = "tdbStops"
        Me.tdbStops.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStops.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStops.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStops.PrintInfo.PageSettings = CType(resources.GetObject("tdbStops.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStops.RecordSelectors = False
        Me.tdbStops.Size = New System.Drawing.Size(380, 92)
        Me.tdbStops.TabIndex = 18
        Me.tdbStops.Text = "C1TrueDBGrid1"
        Me.tdbStops.WrapCellPointer = True
        Me.tdbStops.PropBag = resources.GetString("tdbStops.PropBag")
        '
        'fraExitExecution
        '
        Me.fraExitExecution.Controls.Add(Me.lblExitExecution)
        Me.fraExitExecution.Location = New System.Drawing.Point(8, 16)
        Me.fraExitExecution.Name = "fraExitExecution"
        Me.fraExitExecution.Size = New System.Drawing.Size(216, 72)
        Me.fraExitExecution.TabIndex = 17
        Me.fraExitExecution.TabStop = False
        Me.fraExitExecution.Text = "Execution"
        '
        'lblExitExecution
        '
        Me.lblExitExecution.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExitExecution.Location = New System.Drawing.Point(3, 16)
        Me.lblExitExecution.Name = "lblExitExecution"
        Me.lblExitExecution.Size = New System.Drawing.Size(210, 53)
        Me.lblExitExecution.TabIndex = 0
        Me.lblExitExecution.Text = "Execution type goes here"
        '
        'fraReentry
        '
        Me.fraReentry.Controls.Add(Me.fraReEntryParameters)
        Me.fraReentry.Controls.Add(Me.fraReEntryExecution)
        Me.fraReentry.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraReentry.Location = New System.Drawing.Point(0, 268)
        Me.fraReentry.Name = "fraReentry"
        Me.fraReentry.Size = New System.Drawing.Size(620, 128)
        Me.fraReentry.TabIndex = 1
        Me.fraReentry.TabStop = False
        Me.fraReentry.Text = "Re-Entry"
        '
        'fraReEntryParameters
        '
        Me.fraReEntryParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraReEntryParameters.Controls.Add(Me.tdbReEntryParameters)
        Me.fraReEntryParameters.Location = New System.Drawing.Point(228, 16)
        Me.fraReEntryParameters.Name = "fraReEntryParameters"
        Me.fraReEntryParameters.Size = New System.Drawing.Size(384, 108)
        Me.fraReEntryParameters.TabIndex = 19
        Me.fraReEntryParameters.TabStop = False
        Me.fraReEntryParameters.Text = "Parameters"
        '
        'tdbReEntryParameters
        '
        Me.tdbReEntryParameters.AllowRowSelect = False
        Me.tdbReEntryParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.NoneRowSizeMode
        Me.tdbReEntryParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbReEntryParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbReEntryParameters.ExtendRightColumn = True
        Me.tdbReEntryParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbReEntryParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbReEntryParameters.Images.Add(CType(resources.GetObject("tdbReEntryParameters.Images"), System.Drawing.Image))
        Me.tdbReEntryParameters.Location = New System.Drawing.Point(3, 16)
        Me.tdbReEntryParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbReEntryParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbReEntryParameters.Name = "tdbReEntryParameters"
        Me.tdbReEntryParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbReEntryParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbReEntryParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbReEntryParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbReEntryParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbReEntryParameters.RecordSelectors = False
        Me.tdbReEntryParameters.Size = New System.Drawing.Size(378, 89)
        Me.tdbReEntryParameters.TabIndex = 1
        Me.tdbReEntryParameters.PropBag = resources.GetString("tdbReEntryParameters.PropBag")
        '
        'fraReEntryExecution
        '
        Me.fraReEntryExecution.Controls.Add(Me.picReEntryLoss)
        Me.fraReEntryExecution.Controls.Add(Me.picReEntryNumber)
        Me.fraReEntryExecution.Controls.Add(Me.picReEntryOrigSig)
        Me.fraReEntryExecution.Controls.Add(Me.lblReEntryLoss)
        Me.fraReEntryExecution.Controls.Add(Me.lblReEntryNumber)
        Me.fraReEntryExecution.Controls.Add(Me.lblReEntryOrigSig)
        Me.fraReEntryExecution.Controls.Add(Me.lblReEntryExecution)
        Me.fraReEntryExecution.Location = New System.Drawing.Point(8, 16)
        Me.fraReEntryExecution.Name = "fraReEntryExecution"
        Me.fraReEntryExecution.Size = New System.Drawing.Size(216, 108)
        Me.fraReEntryExecution.TabIndex = 18
        Me.fraReEntryExecution.TabStop = False
        Me.fraReEntryExecution.Text = "Execution"
        '
        'picReEntryLoss
        '
        Me.picReEntryLoss.Location = New System.Drawing.Point(180, 76)
        Me.picReEntryLoss.Name = "picReEntryLoss"
        Me.picReEntryLoss.Size = New System.Drawing.Size(16, 16)
        Me.picReEntryLoss.TabIndex = 28
        Me.picReEntryLoss.TabStop = False
        '
        'picReEntryNumber
        '
        Me.picReEntryNumber.Location = New System.Drawing.Point(180, 56)
        Me.picReEntryNumber.Name = "picReEntryNumber"
        Me.picReEntryNumber.Size = New System.Drawing.Size(16, 16)
        Me.picReEntryNumber.TabIndex = 27
        Me.picReEntryNumber.TabStop = False
        '
        'picReEntryOrigSig
        '
        Me.picReEntryOrigSig.Location = New System.Drawing.Point(180, 36)
        Me.picReEntryOrigSig.Name = "picReEntryOrigSig"
        Me.picReEntryOrigSig.Size = New System.Drawing.Size(16, 16)
        Me.picReEntryOrigSig.TabIndex = 26
        Me.picReEntryOrigSig.TabStop = False
        '
        'lblReEntryLoss
        '
        Me.lblReEntryLoss.Location = New System.Drawing.Point(3, 76)
        Me.lblReEntryLoss.Name = "lblReEntryLoss"
        Me.lblReEntryLoss.Size = New System.Drawing.Size(173, 20)
        Me.lblReEntryLoss.TabIndex = 3
        Me.lblReEntryLoss.Text = "Maximum Loss:"
        '
        'lblReEntryNumber
        '
        Me.lblReEntryNumber.Location = New System.Drawing.Point(3, 56)
        Me.lblReEntryNumber.Name = "lblReEntryNumber"
        Me.lblReEntryNumber.Size = New System.Drawing.Size(173, 20)
        Me.lblReEntryNumber.TabIndex = 2
        Me.lblReEntryNumber.Text = "Number of Re-Entries:"
        '
        'lblReEntryOrigSig
        '
        Me.lblReEntryOrigSig.Location = New System.Drawing.Point(4, 36)
        Me.lblReEntryOrigSig.Name = "lblReEntryOrigSig"
        Me.lblReEntryOrigSig.Size = New System.Drawing.Size(172, 20)
        Me.lblReEntryOrigSig.TabIndex = 1
        Me.lblReEntryOrigSig.Text = "Original trade bars ago:"
        '
        'lblReEntryExecution
        '
        Me.lblReEntryExecution.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblReEntryExecution.Location = New System.Drawing.Point(3, 16)
        Me.lblReEntryExecution.Name = "lblReEntryExecution"
        Me.lblReEntryExecution.Size = New System.Drawing.Size(210, 20)
        Me.lblReEntryExecution.TabIndex = 0
        Me.lblReEntryExecution.Text = "Execution type goes here"
        '
        'fraEntries
        '
        Me.fraEntries.Controls.Add(Me.lblResultReason)
        Me.fraEntries.Controls.Add(Me.picEntryResult)
        Me.fraEntries.Controls.Add(Me.picCurrentSig)
        Me.fraEntries.Controls.Add(Me.lblEntryResult)
        Me.fraEntries.Controls.Add(Me.lblEntryCurrentSig)
        Me.fraEntries.Controls.Add(Me.fraEntryParameters)
        Me.fraEntries.Controls.Add(Me.fraEnterTrades)
        Me.fraEntries.Controls.Add(Me.fraEntryExecution)
        Me.fraEntries.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraEntries.Location = New System.Drawing.Point(0, 0)
        Me.fraEntries.Name = "fraEntries"
        Me.fraEntries.Size = New System.Drawing.Size(620, 152)
        Me.fraEntries.TabIndex = 1
        Me.fraEntries.TabStop = False
        Me.fraEntries.Text = "Entries"
        '
        'lblResultReason
        '
        Me.lblResultReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblResultReason.Location = New System.Drawing.Point(236, 128)
        Me.lblResultReason.Name = "lblResultReason"
        Me.lblResultReason.Size = New System.Drawing.Size(376, 20)
        Me.lblResultReason.TabIndex = 25
        Me.lblResultReason.Text = "The reason for the result"
        '
        'picEntryResult
        '
        Me.picEntryResult.Location = New System.Drawing.Point(196, 132)
        Me.picEntryResult.Name = "picEntryResult"
        Me.picEntryResult.Size = New System.Drawing.Size(16, 16)
        Me.picEntryResult.TabIndex = 24
        Me.picEntryResult.TabStop = False
        '
        'picCurrentSig
        '
        Me.picCurrentSig.Location = New System.Drawing.Point(88, 132)
        Me.picCurrentSig.Name = "picCurrentSig"
        Me.picCurrentSig.Size = New System.Drawing.Size(16, 16)
        Me.picCurrentSig.TabIndex = 23
        Me.picCurrentSig.TabStop = False
        '
        'lblEntryResult
        '
        Me.lblEntryResult.Location = New System.Drawing.Point(152, 128)
        Me.lblEntryResult.Name = "lblEntryResult"
        Me.lblEntryResult.Size = New System.Drawing.Size(44, 16)
        Me.lblEntryResult.TabIndex = 22
        Me.lblEntryResult.Text = "Result:"
        '
        'lblEntryCurrentSig
        '
        Me.lblEntryCurrentSig.Location = New System.Drawing.Point(8, 128)
        Me.lblEntryCurrentSig.Name = "lblEntryCurrentSig"
        Me.lblEntryCurrentSig.Size = New System.Drawing.Size(80, 16)
        Me.lblEntryCurrentSig.TabIndex = 21
        Me.lblEntryCurrentSig.Text = "Current Signal:"
        '
        'fraEntryParameters
        '
        Me.fraEntryParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraEntryParameters.Controls.Add(Me.tdbEntryParameters)
        Me.fraEntryParameters.Location = New System.Drawing.Point(232, 16)
        Me.fraEntryParameters.Name = "fraEntryParameters"
        Me.fraEntryParameters.Size = New System.Drawing.Size(384, 108)
        Me.fraEntryParameters.TabIndex = 18
        Me.fraEntryParameters.TabStop = False
        Me.fraEntryParameters.Text = "Parameters"
        '
        'tdbEntryParameters
        '
        Me.tdbEntryParameters.AllowRowSelect = False
        Me.tdbEntryParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.NoneRowSizeMode
        Me.tdbEntryParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbEntryParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbEntryParameters.ExtendRightColumn = True
        Me.tdbEntryParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbEntryParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbEntryParameters.Images.Add(CType(resources.GetObject("tdbEntryParameters.Images"), System.Drawing.Image))
        Me.tdbEntryParameters.Location = New System.Drawing.Point(3, 16)
        Me.tdbEntryParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbEntryParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbEntryParameters.Name = "tdbEntryParameters"
        Me.tdbEntryParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbEntryParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbEntryParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbEntryParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbEntryParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbEntryParameters.RecordSelectors = False
        Me.tdbEntryParameters.Size = New System.Drawing.Size(378, 89)
        Me.tdbEntryParameters.TabIndex = 0
        Me.tdbEntryParameters.PropBag = resources.GetString("tdbEntryParameters.PropBag")
        '
        'fraEnterTrades
        '
        Me.fraEnterTrades.Controls.Add(Me.lblEnterTrades)
        Me.fraEnterTrades.Location = New System.Drawing.Point(4, 16)
        Me.fraEnterTrades.Name = "fraEnterTrades"
        Me.fraEnterTrades.Size = New System.Drawing.Size(220, 52)
        Me.fraEnterTrades.TabIndex = 17
        Me.fraEnterTrades.TabStop = False
        Me.fraEnterTrades.Text = "Type of Trades to enter"
        '
        'lblEnterTrades
        '
        Me.lblEnterTrades.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEnterTrades.Location = New System.Drawing.Point(3, 16)
        Me.lblEnterTrades.Name = "lblEnterTrades"
        Me.lblEnterTrades.Size = New System.Drawing.Size(214, 33)
        Me.lblEnterTrades.TabIndex = 0
        Me.lblEnterTrades.Text = "Type of Trades to enter"
        '
        'fraEntryExecution
        '
        Me.fraEntryExecution.Controls.Add(Me.lblEntryExecution)
        Me.fraEntryExecution.Location = New System.Drawing.Point(4, 72)
        Me.fraEntryExecution.Name = "fraEntryExecution"
        Me.fraEntryExecution.Size = New System.Drawing.Size(220, 52)
        Me.fraEntryExecution.TabIndex = 16
        Me.fraEntryExecution.TabStop = False
        Me.fraEntryExecution.Text = "Execution"
        '
        'lblEntryExecution
        '
        Me.lblEntryExecution.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEntryExecution.Location = New System.Drawing.Point(3, 16)
        Me.lblEntryExecution.Name = "lblEntryExecution"
        Me.lblEntryExecution.Size = New System.Drawing.Size(214, 33)
        Me.lblEntryExecution.TabIndex = 0
        Me.lblEntryExecution.Text = "Type of signals to execute"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(548, 404)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'frmBlockStopsProbe
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(620, 434)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraReentry)
        Me.Controls.Add(Me.fraExits)
        Me.Controls.Add(Me.fraEntries)
        Me.MinimumSize = New System.Drawing.Size(628, 468)
        Me.Name = "frmBlockStopsProbe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Orders Vote Probe"
        Me.fraExits.ResumeLayout(False)
        CType(Me.picExitResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picExitCurrentTrade, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraExitExecution.ResumeLayout(False)
        Me.fraReentry.ResumeLayout(False)
        Me.fraReEntryParameters.ResumeLayout(False)
        CType(Me.tdbReEntryParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraReEntryExecution.ResumeLayout(False)
        CType(Me.picReEntryLoss, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picReEntryNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picReEntryOrigSig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraEntries.ResumeLayout(False)
        CType(Me.picEntryResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCurrentSig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraEntryParameters.ResumeLayout(False)
        CType(Me.tdbEntryParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraEnterTrades.ResumeLayout(False)
        Me.fraEntryExecution.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
