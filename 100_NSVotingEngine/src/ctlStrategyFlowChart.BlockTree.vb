Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix

' Written for this project: the members of the strategy flowchart that the strategy editor
' (frmStrategyMain) and this control call and that are in no file, from their callers: the
' editor's and the vote probe's set-up, the chart of the block tree (each block a label, the last
' block at the bottom and the blocks it connects above it, the links drawn between them), zooming,
' the probe's steps, the timeframes, setup, template and notes read back, the strategy's check, and
' the block tree's test routines (add, delete, move a block).
Partial Public Class ctlStrategyFlowChart

    Public ReadOnly Property Setup() As String
        Get
            Return cmbSetup.Text
        End Get
    End Property

    Public ReadOnly Property ChartTemplate() As String
        Get
            Return cmbChartTemplate.Text
        End Get
    End Property

    Public Sub InitEditMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal oTree As CVotingTree,
                            ByVal sProfileName As String, ByVal sStrategyName As String, ByVal colAllTimeFrames As SortedList,
                            ByVal colEnabledTimeFrames As SortedList, ByVal bAllTimeFrames As Boolean, ByVal sSetup As String,
                            ByVal sTemplate As String, ByVal bDynOptimized As Boolean, ByVal sNotes As String, ByVal sTitle As String,
                            ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock)
        mbEditMode = True
        lblAdvisorVoting.Visible = False
        mdelAddParam = delAddParam
        mdelAddBlock = delAddBlock
        SetStrategy(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, colAllTimeFrames, colEnabledTimeFrames, bAllTimeFrames, bDynOptimized)
        cmbSetup.Items.Clear() : cmbSetup.Items.Add(If(sSetup, "")) : cmbSetup.Text = If(sSetup, "")
        cmbChartTemplate.Items.Clear() : cmbChartTemplate.Items.Add(If(sTemplate, "")) : cmbChartTemplate.Text = If(sTemplate, "")
        txtNotes.Text = If(sNotes, "")
        ReInitialize("")
    End Sub

    Public Sub InitVoteProbeMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal oTree As CVotingTree,
                                 ByVal sProfileName As String, ByVal sStrategyName As String, ByVal colAllTimeFrames As SortedList,
                                 ByVal colEnabledTimeFrames As SortedList, ByVal bAllTimeFrames As Boolean, ByVal bDynOptimized As Boolean,
                                 ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oSymbol As LandeBex,
                                 ByVal oResult As CVotingResultBase, ByVal nRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oAdd As Object)
        mbEditMode = False
        SetStrategy(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, colAllTimeFrames, colEnabledTimeFrames, bAllTimeFrames, bDynOptimized)
        moDP = oDP
        moSignals = oSignals
        moSymbol = oSymbol
        moResult = oResult
        mnRec = nRec
        mtAnalyzeSettings = tSettings
        ReInitialize("")
    End Sub

    Private Sub SetStrategy(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal oTree As CVotingTree,
                            ByVal sProfileName As String, ByVal sStrategyName As String, ByVal colAllTimeFrames As SortedList,
                            ByVal colEnabledTimeFrames As SortedList, ByVal bAllTimeFrames As Boolean, ByVal bDynOptimized As Boolean)
        msStrategyPath = sStrategyPath
        msProfilePath = sProfilePath
        msResultsPath = sResultsPath
        moTree = oTree
        moTreeOriginal = oTree.Clone()
        msProfileName = sProfileName
        msStrategyName = sStrategyName
        mcolAllTimeFrames = colAllTimeFrames
        mcolEnabledTimeFrames = colEnabledTimeFrames
        mbAllTimeFrames = bAllTimeFrames
        mbDynamicOptimization = bDynOptimized
        chkDynamicOptimization.Checked = bDynOptimized
        optTimeframeAll.Checked = bAllTimeFrames
        optTimeFrameCustom.Checked = Not bAllTimeFrames

        ' The timeframes grid: each of the strategy's timeframes and whether it is enabled
        mdtTimeFrames = New DataTable("Timeframes")
        mdtTimeFrames.Columns.Add("Enabled", GetType(Boolean))
        mdtTimeFrames.Columns.Add("Timeframe", GetType(String))
        If mcolAllTimeFrames IsNot Nothing Then
            For Each oPeriod As CPeriod In mcolAllTimeFrames.Values
                mdtTimeFrames.Rows.Add(mcolEnabledTimeFrames IsNot Nothing AndAlso mcolEnabledTimeFrames.Contains(oPeriod), oPeriod.DescriptionTL)
            Next
        End If
        tdbTimeframes.DataSource = mdtTimeFrames
        mbInitialized = True
    End Sub

    ''' <summary>
    ''' Lays the block tree out again on the chart (sBlockID, when given, becomes the selected block)
    ''' and hides the palette's blocks of the disabled types.
    ''' </summary>
    Private Sub ReInitialize(ByVal sBlockID As String)
        Dim nColumn As Integer = 0
        Dim nDepth As Integer

        If sBlockID.Length > 0 Then msBlockID = sBlockID
        For Each oPair In moPalette
            oPair.Key.Visible = moDisabledBlockTypes Is Nothing OrElse Not moDisabledBlockTypes.Contains(oPair.Value.Name.Substring(3))
        Next
        pnlFlowChart.Controls.Clear()
        If moTree Is Nothing OrElse moTree.moBlock Is Nothing Then
            pnlFlowChart.Invalidate()
            Exit Sub
        End If
        nDepth = TreeDepth(moTree)
        PlaceBlock(moTree, 0, nDepth, nColumn)
        pnlFlowChart.Invalidate()
        RaiseEvent NumBlockChanged(moTree.GetStrategies().Count)
    End Sub

    Private Function TreeDepth(ByVal oTree As CVotingTree) As Integer
        TreeDepth = 1
        For Each oChild As CVotingTree In oTree.maoTree
            If oChild IsNot Nothing AndAlso oChild.moBlock IsNot Nothing Then TreeDepth = Math.Max(TreeDepth, TreeDepth(oChild) + 1)
        Next
    End Function

    ''' <summary>
    ''' Places a block below the blocks it connects (leaves take the next column from the left) and
    ''' returns its label's centre column.
    ''' </summary>
    Private Function PlaceBlock(ByVal oTree As CVotingTree, ByVal nLevel As Integer, ByVal nDepth As Integer, ByRef nColumn As Integer) As Single
        Dim afChildren As New List(Of Single)
        Dim fColumn As Single
        Dim oLabel As New ctlBlock

        For Each oChild As CVotingTree In oTree.maoTree
            If oChild IsNot Nothing AndAlso oChild.moBlock IsNot Nothing Then afChildren.Add(PlaceBlock(oChild, nLevel + 1, nDepth, nColumn))
        Next
        If afChildren.Count = 0 Then
            fColumn = nColumn
            nColumn += 1
        Else
            fColumn = afChildren.Average()
        End If
        oLabel.Initialize(oTree.moBlock.UniqueID, oTree.moBlock.Name(), Drawing.Point.Empty, nLevel, mbEditMode, False)
        oLabel.Tag = oTree
        oLabel.Font = New Drawing.Font(Me.Font.FontFamily, mfFontSize)
        oLabel.Size = New Drawing.Size(mnCurrentBlockWidth, mnCurrentBlockHeight)
        oLabel.Location = New Drawing.Point(CInt(mnSpacingX + fColumn * (mnCurrentBlockWidth + mnSpacingX)), mnVerticalLineOffSet + mnSpacingY + (nDepth - 1 - nLevel) * (mnCurrentBlockHeight + mnSpacingY))
        oLabel.BackColor = If(String.Compare(oTree.moBlock.UniqueID, msBlockID, True) = 0, Drawing.Color.LightSkyBlue, Drawing.Color.White)
        If Not mbEditMode AndAlso moSignals IsNot Nothing Then ToolTip1.SetToolTip(oLabel, BlockSignalText(oTree.moBlock.UniqueID))
        AddHandler oLabel.MouseDown, AddressOf Block_MouseDown
        AddHandler oLabel.MouseUp, AddressOf Block_MouseUp
        AddHandler oLabel.DoubleClick, AddressOf Block_DoubleClick
        AddHandler oLabel.DeleteBlock, Sub(oBlock As ctlBlock) TestDeletingBlock(oBlock.Name)
        pnlFlowChart.Controls.Add(oLabel)
        Return fColumn
    End Function

    Private Sub Block_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        msBlockID = CType(CType(sender, ctlBlock).Tag, CVotingTree).moBlock.UniqueID
        mbDragging = mbEditMode AndAlso e.Button = MouseButtons.Left
        For Each oLabel As Control In pnlFlowChart.Controls
            oLabel.BackColor = If(String.Compare(CType(oLabel.Tag, CVotingTree).moBlock.UniqueID, msBlockID, True) = 0, Drawing.Color.LightSkyBlue, Drawing.Color.White)
        Next
    End Sub

    ' A block dragged onto another block moves there: it then feeds that block
    Private Sub Block_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim oTarget As Control = pnlFlowChart.GetChildAtPoint(pnlFlowChart.PointToClient(Cursor.Position))
        If mbDragging AndAlso oTarget IsNot Nothing AndAlso oTarget IsNot sender Then
            TestMovingBlock(msBlockID, "", "", "", CType(oTarget.Tag, CVotingTree).moBlock.UniqueID)
        End If
        mbDragging = False
    End Sub

    ' A block's settings, edited on its own form (saved with the strategy when the editor's OK saves it)
    Private Sub Block_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If Not mbEditMode Then Exit Sub
        If CType(CType(sender, ctlBlock).Tag, CVotingTree).moBlock.EditSettings(msProfileName, msStrategyPath, mdelAddBlock) Then ReInitialize("")
    End Sub

    ''' <summary>The palette: each block type's label laid over its placeholder, and the ProgID it adds</summary>
    Private ReadOnly moPalette As New Dictionary(Of ctlBlockLabel, Label)
    Private ReadOnly moPaletteProgIDs As New Dictionary(Of ctlBlockLabel, String)

    Private Sub ctlStrategyFlowChart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim aoPalette(,) As Object = {{ctlBlockSystemTesting, lblctlBlockSystemTesting, "CBlockSystemTesting"}, {ctlBlockARM2R2, lblctlBlockARM2R2, "CBlockARM2R2"},
            {ctlBlockARM2R3, lblctlBlockARM2R3, "CBlockARM2R3"}, {ctlBlockConfirmation, lblctlBlockConfirmation, "CBlockConfirmation"},
            {ctlBlockVoting, lblctlBlockVoting, "CBlockClassicOTVoting"}, {ctlBlockFilters, lblctlBlockFilters, "CBlockFilter"},
            {ctlBlockSeasonality, lblctlBlockSeasonality, "CBlockSeasonality"}, {ctlBlockGASignals, lblctlBlockGASignals, "CBlockGASignals"},
            {ctlBlockPerformance, lblctlBlockPerformance, "CBlockSystemRanking"}, {ctlBlockOrders, lblctlBlockOrders, "CBlockStops"},
            {ctlBlockScoring, lblctlBlockScoring, "CBlockScoring"}, {ctlBlockTradePlans, lblctlBlockTradePlans, "CBlockTradePlans"},
            {ctlBlockFulcrum, lblctlBlockFulcrum, "CBlockFulcrum"}, {ctlBlockNSP31, lblctlBlockNSP31, "CBlockNSP"}, {ctlBlockNSP33, lblctlBlockNSP33, "CBlockNSP33"},
            {ctlBlockNSP35, lblctlBlockNSP35, "CBlockNSP35"}, {ctlBlockNSP41, lblctlBlockNSP41, "CBlockNSP41"}, {ctlBlockConsensus, lblctlBlockConsensus, "CBlockConsensus"},
            {ctlBlockRTTrading, lblctlBlockRTTrading, "CBlockRTTrading"}, {ctlBlockTradeScope, lblctlBlockTradeScope, "CBlockTradeScope"},
            {ctlBlockExpectancy, lblctlBlockExpectancy, "CBlockExpectancy"}, {ctlBlockBrivaNo, lblctlBlockBrivaNo, "CBlockBrivaNo"}}
        Dim oBlock As ctlBlockLabel

        moDragCursor = New Cursor(GetType(ctlStrategyFlowChart).Assembly.GetManifestResourceStream(DRAG_CURSOR_PATH))
        For n As Integer = 0 To aoPalette.GetLength(0) - 1
            oBlock = CType(aoPalette(n, 0), ctlBlockLabel)
            ctlBase.SetControlSize(oBlock, CType(aoPalette(n, 1), Label))
            oBlock.Text = CVotingEngineLib.CreateStrategyBlock("NSVotingEngine." & CStr(aoPalette(n, 2))).Name()
            moPalette(oBlock) = CType(aoPalette(n, 1), Label)
            moPaletteProgIDs(oBlock) = "NSVotingEngine." & CStr(aoPalette(n, 2))
            AddHandler oBlock.MouseDown, AddressOf Palette_MouseDown
            AddHandler oBlock.MouseUp, AddressOf Palette_MouseUp
        Next
        ReInitialize("")
    End Sub

    ' A palette block chosen: a click on the chart (or a drop there) adds it
    Private Sub Palette_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not mbEditMode Then Exit Sub
        msAddProgID = moPaletteProgIDs(CType(sender, ctlBlockLabel))
        pnlFlowChart.Cursor = moDragCursor
    End Sub

    Private Sub Palette_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If pnlFlowChart.ClientRectangle.Contains(pnlFlowChart.PointToClient(Cursor.Position)) Then pnlFlowChart_Click(pnlFlowChart, e)
    End Sub

    ' Adds the chosen palette block, connected to the selected block; else a click clears the selection
    Private Sub pnlFlowChart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlFlowChart.Click
        pnlFlowChart.Select()
        If msAddProgID.Length > 0 Then
            TestAddingBlock(msAddProgID)
            msAddProgID = ""
        ElseIf msBlockID.Length > 0 Then
            msBlockID = ""
            ReInitialize("")
        End If
        pnlFlowChart.Cursor = Cursors.Default
    End Sub

    Private Sub pnlFlowChart_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlFlowChart.MouseUp
        mbDragging = False
    End Sub

    ' Delete takes the selected block out, as the block's Delete menu does (for the same licence)
    Private Sub pnlFlowChart_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles pnlFlowChart.KeyDown
        If e.KeyCode = Keys.Delete AndAlso mbEditMode AndAlso msBlockID.Length > 0 AndAlso goSecurity.AuthorizedEditFlowchart() Then TestDeletingBlock(msBlockID)
    End Sub

    ' A click beside the palette's blocks drops the choice
    Private Sub pnlBlocks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlBlocks.Click
        msAddProgID = ""
        pnlFlowChart.Cursor = Cursors.Default
    End Sub

    Private Sub pnlBlocks_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles pnlBlocks.Resize
        For Each oPair In moPalette
            ctlBase.SetControlSize(oPair.Key, oPair.Value)
        Next
    End Sub

    ' All timeframes: the grid's choices are not used
    Private Sub optTimeframeAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTimeframeAll.CheckedChanged
        tdbTimeframes.Enabled = Not optTimeframeAll.Checked
    End Sub

    ' Only the Enabled column is edited
    Private Sub tdbTimeframes_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTimeframes.BeforeColUpdate
        e.Cancel = e.ColIndex <> 0
    End Sub

    ' The links: from each block's label to the label of the block it feeds
    Private Sub pnlFlowChart_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pnlFlowChart.Paint
        Dim colLabels As New Dictionary(Of CVotingTree, Control)
        For Each oLabel As Control In pnlFlowChart.Controls
            colLabels(CType(oLabel.Tag, CVotingTree)) = oLabel
        Next
        For Each oPair In colLabels
            For Each oChild As CVotingTree In oPair.Key.maoTree
                If oChild Is Nothing OrElse Not colLabels.ContainsKey(oChild) Then Continue For
                With colLabels(oChild)
                    e.Graphics.DrawLine(Drawing.Pens.Black, .Left + .Width \ 2, .Bottom, oPair.Value.Left + oPair.Value.Width \ 2, oPair.Value.Top)
                End With
            Next
        Next
    End Sub

    Public Sub ZoomIn(ByRef bZoomIn As Boolean, ByRef bZoomOut As Boolean)
        If mnZoomOutCount > 0 Then mnZoomOutCount -= 1 Else mnZoomInCount += 1
        Zoom(ZInFactor)
        bZoomIn = mnZoomInCount < MAX_ZOOM_INs
        bZoomOut = True
    End Sub

    Public Sub ZoomOut(ByRef bZoomIn As Boolean, ByRef bZoomOut As Boolean)
        If mnZoomInCount > 0 Then mnZoomInCount -= 1 Else mnZoomOutCount += 1
        Zoom(ZOutFactor)
        bZoomIn = True
        bZoomOut = mnZoomOutCount < MAX_ZOOM_OUTS
    End Sub

    Private Sub Zoom(ByVal fFactor As Single)
        mnCurrentBlockWidth = CInt(mnCurrentBlockWidth * fFactor)
        mnCurrentBlockHeight = CInt(mnCurrentBlockHeight * fFactor)
        mnSpacingX = CInt(mnSpacingX * fFactor)
        mnSpacingY = CInt(mnSpacingY * fFactor)
        mfFontSize = mfFontSize * fFactor
        ReInitialize("")
    End Sub

    ''' <summary>
    ''' The strategy's faults, one a line (empty when there is none): no block, or a last block that
    ''' may not be last.
    ''' </summary>
    Public Function ValidateStrategy() As String
        If moTree Is Nothing OrElse moTree.moBlock Is Nothing Then Return TL("The strategy has no blocks.")
        If Not moTree.moBlock.AllowedAsLastBlock Then Return TL("The block '%1' cannot be the last block of a strategy.", moTree.moBlock.Name())
        Return ""
    End Function

    ''' <summary>
    ''' The timeframes chosen on the control go to the strategy's lists (all of them, or the
    ''' enabled ones), with the dynamic optimization.
    ''' </summary>
    Public Sub SaveTimeframes()
        mbAllTimeFrames = optTimeframeAll.Checked
        mbDynamicOptimization = chkDynamicOptimization.Checked
        If mcolEnabledTimeFrames Is Nothing OrElse mcolAllTimeFrames Is Nothing OrElse mdtTimeFrames Is Nothing Then Exit Sub
        mcolEnabledTimeFrames.Clear()
        For nRow As Integer = 0 To Math.Min(mdtTimeFrames.Rows.Count, mcolAllTimeFrames.Count) - 1
            If mbAllTimeFrames OrElse CBool(mdtTimeFrames.Rows(nRow)("Enabled")) Then
                mcolEnabledTimeFrames.Add(mcolAllTimeFrames.GetByIndex(nRow), mcolAllTimeFrames.GetByIndex(nRow))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Before the editor saves: a faulty strategy is saved only when the user says so (Yes), No
    ''' leaves it unsaved and Cancel keeps the editor open; the timeframes are taken.
    ''' </summary>
    Public Function SaveChanges() As MsgBoxResult
        Dim sError As String = ValidateStrategy()
        If sError.Length > 0 Then
            SaveChanges = MsgBox(sError & vbCrLf & vbCrLf & TL("Would you like to save anyway?"), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, TL("Invalid Strategy"))
            If SaveChanges <> MsgBoxResult.Yes Then Exit Function
        End If
        SaveTimeframes()
        Return MsgBoxResult.Yes
    End Function

    Public Sub GetValues(ByRef oTree As CVotingTree, ByRef sNewStrategyPath As String, ByRef sNotes As String)
        oTree = moTree
        sNewStrategyPath = msStrategyPath
        sNotes = txtNotes.Text
    End Sub

    Public Sub Terminate(ByVal oIni As CIni)
        pnlFlowChart.Controls.Clear()
        If moDragCursor IsNot Nothing Then moDragCursor.Dispose()
        moDP = Nothing
        moSignals = Nothing
        moResult = Nothing
    End Sub

    ''' <summary>
    ''' The vote probe's next or previous bar: the blocks' signals there, the bar's date in the
    ''' editor's title.
    ''' </summary>
    Public Sub ProbeNext(ByVal sTitle As String)
        ProbeStep(1, sTitle)
    End Sub

    Public Sub ProbeBack(ByVal sTitle As String)
        ProbeStep(-1, sTitle)
    End Sub

    Private Sub ProbeStep(ByVal nStep As Integer, ByVal sTitle As String)
        If moDP Is Nothing Then Exit Sub
        mnRec = Math.Max(0, Math.Min(moDP.NumRec - 1, mnRec + nStep))
        If Me.ParentForm IsNot Nothing Then Me.ParentForm.Text = sTitle.Split(New String() {" - "}, StringSplitOptions.None)(0) & " - " & moDP.Date(mnRec).ToString("d")
        ReInitialize("")
    End Sub

    Private Function BlockSignalText(ByVal sUniqueID As String) As String
        Dim nFirst As enuSignals, nSecond As enuSignals
        Dim oSignals As CVotingSignalsBase = moSignals.GetSignals(sUniqueID)
        If oSignals Is Nothing Then Return ""
        GetBlockSignal(moDP, oSignals, mnRec, nFirst, nSecond)
        Return nFirst.ToString & If(nSecond <> enuSignals.enuSignalsNone, ", " & nSecond.ToString, "")
    End Function

    ''' <summary>
    ''' A block's voted signals at a bar: the first and, where the bar holds two, the second.
    ''' </summary>
    Public Shared Sub GetBlockSignal(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer,
                                     ByRef nFirstSig As enuSignals, ByRef nSecondSig As enuSignals)
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
        Dim atInfo() As TypePatternSystemInfo = Nothing
        Dim nFound As Integer = 0

        nFirstSig = enuSignals.enuSignalsNone
        nSecondSig = enuSignals.enuSignalsNone
        If oSignals Is Nothing OrElse oDP Is Nothing Then Exit Sub
        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSig, anRec, atInfo, Nothing, Nothing)
        If anSig Is Nothing OrElse anRec Is Nothing Then Exit Sub
        For n As Integer = 0 To Math.Min(anSig.Length, anRec.Length) - 1
            If anRec(n) <> nRec Then Continue For
            If nFound = 0 Then nFirstSig = CType(anSig(n), enuSignals) Else nSecondSig = CType(anSig(n), enuSignals) : Exit For
            nFound += 1
        Next
    End Sub

#Region "Unit Testing Interface Routines"

    ''' <summary>
    ''' Adds a block of sProgID: the strategy's first block, else a block connected to the selected
    ''' block (the last block when none is selected).
    ''' </summary>
    Public Sub TestAddingBlock(ByVal sProgID As String)
        Dim oBlock As CStrategyBlockBase = CVotingEngineLib.CreateStrategyBlock(sProgID)
        Dim nNumber As Integer = 1
        Dim sUniqueID As String

        Do
            sUniqueID = oBlock.Name().Replace(" ", "") & nNumber
            nNumber += 1
        Loop While moTree.Exists(sUniqueID)
        ' A new block's settings: its defaults, and its tables in the strategy file, as a loaded block has them
        oBlock.UniqueID = sUniqueID
        oBlock.LoadSettings(msStrategyPath, msProfilePath, msResultsPath, "")
        If moTree.moBlock Is Nothing Then
            moTree.moBlock = oBlock
            oBlock.UniqueID = sUniqueID
        Else
            Dim oParent As CVotingTree = FindTree(moTree, msBlockID)
            If oParent Is Nothing Then oParent = moTree
            ReDim Preserve oParent.maoTree(oParent.maoTree.Length)
            oParent.maoTree(oParent.maoTree.Length - 1) = New CVotingTree(oBlock, sUniqueID, 0)
        End If
        ReInitialize(sUniqueID)
    End Sub

    ''' <summary>
    ''' Deletes a block: the blocks it connected take its place (the first of them becomes the last
    ''' block when it was the last).
    ''' </summary>
    Public Sub TestDeletingBlock(ByVal sBlockID As String)
        Dim oNode As CVotingTree = FindTree(moTree, sBlockID)
        If oNode Is Nothing Then Exit Sub
        Detach(oNode)
        ReInitialize("")
    End Sub

    ''' <summary>
    ''' Moves a block from its place to between sLastChild (a block it then connects; empty: none)
    ''' and sLastParent (the block it then feeds).
    ''' </summary>
    Public Sub TestMovingBlock(ByVal sBlockID As String, ByVal sStartChild As String, ByVal sStartParent As String, ByVal sLastChild As String, ByVal sLastParent As String)
        Dim oNode As CVotingTree = FindTree(moTree, sBlockID)
        Dim oParent As CVotingTree = FindTree(moTree, sLastParent)
        Dim oChild As CVotingTree = FindTree(moTree, sLastChild)
        If oNode Is Nothing OrElse oParent Is Nothing OrElse oNode Is oParent Then Exit Sub

        oNode = New CVotingTree With {.moBlock = oNode.moBlock}
        Detach(FindTree(moTree, sBlockID))
        If oChild IsNot Nothing Then
            Dim nIndex As Integer = Array.IndexOf(oParent.maoTree, oChild)
            oNode.maoTree = New CVotingTree() {oChild}
            If nIndex >= 0 Then oParent.maoTree(nIndex) = oNode : ReInitialize(sBlockID) : Exit Sub
        End If
        ReDim Preserve oParent.maoTree(oParent.maoTree.Length)
        oParent.maoTree(oParent.maoTree.Length - 1) = oNode
        ReInitialize(sBlockID)
    End Sub

    Private Sub Detach(ByVal oNode As CVotingTree)
        Dim aoInputs() As CVotingTree = oNode.maoTree.Where(Function(o) o IsNot Nothing AndAlso o.moBlock IsNot Nothing).ToArray()
        If oNode Is moTree Then
            If aoInputs.Length = 0 Then
                moTree.moBlock = Nothing
                moTree.maoTree = New CVotingTree() {}
            Else
                moTree.moBlock = aoInputs(0).moBlock
                moTree.maoTree = aoInputs(0).maoTree.Concat(aoInputs.Skip(1)).ToArray()
            End If
            Exit Sub
        End If
        Dim oParent As CVotingTree = FindParent(moTree, oNode)
        oParent.maoTree = oParent.maoTree.Where(Function(o) o IsNot oNode).Concat(aoInputs).ToArray()
    End Sub

    Private Function FindTree(ByVal oTree As CVotingTree, ByVal sUniqueID As String) As CVotingTree
        If oTree Is Nothing OrElse oTree.moBlock Is Nothing OrElse String.IsNullOrEmpty(sUniqueID) Then Return Nothing
        If String.Compare(oTree.moBlock.UniqueID, sUniqueID, True) = 0 Then Return oTree
        For Each oChild As CVotingTree In oTree.maoTree
            FindTree = FindTree(oChild, sUniqueID)
            If FindTree IsNot Nothing Then Exit Function
        Next
        Return Nothing
    End Function

    Private Function FindParent(ByVal oTree As CVotingTree, ByVal oNode As CVotingTree) As CVotingTree
        If oTree Is Nothing Then Return Nothing
        If oTree.maoTree.Contains(oNode) Then Return oTree
        For Each oChild As CVotingTree In oTree.maoTree
            FindParent = FindParent(oChild, oNode)
            If FindParent IsNot Nothing Then Exit Function
        Next
        Return Nothing
    End Function

#End Region

End Class
