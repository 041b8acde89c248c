' Hosts a strategy flow-chart control in one of two modes: edit mode, set up by InitEditMode, or
' vote-probe mode, set up by InitVoteProbeMode. Both set the profile path that Load, Closed and
' Reports later read. Most work passes straight through to CtlStrategyFlowChart, which holds the
' strategy, timeframes and block trees. The form itself manages button visibility, zoom-button
' state and window position in an ini file. In edit mode, closing uses DialogResult and a
' dirtiness check to decide whether to call SaveChanges, and that call's reply sets the final
' DialogResult.
#Region "Imports"
Imports CallaRo
Imports PelviLix.modUtilityMain
#End Region

Friend Class frmStrategyMain
	Inherits CallaRo.frmBase
#Region "Declaration Section"
       ''' <summary>
       ''' Passed to CStrategyManager.GetNewPath by Save As, together with the current strategy
       ''' name.
       ''' </summary>
       Friend Const ALLSTRATEGIES As String = "All Strategies"
       ''' <summary>
       ''' Set by both Init methods. Load opens the ini with it without checking, while Closed opens
       ''' the ini only when it is non-empty.
       ''' </summary>
       Private msProfilePath As String
       Private msResultsPath As String
       Private mbDynamicOptimizedOrig As Boolean
       ''' <summary>
       ''' True when InitEditMode got no add-parameter delegate. TranslateForm then captions the
       ''' main button OK instead of Close.
       ''' </summary>
       Private mbShowOK As Boolean
       Private moStrategyMain As CStrategyMain
#End Region

#Region "Form Methods"
       Public Sub New()
           InitializeComponent()
       End Sub
       ''' <summary>
       ''' Only the main button's caption changes with mode, and it reflects mbShowOK as it stands
       ''' when this runs.
       ''' </summary>
       Protected Overrides Sub TranslateForm()
           If mbShowOK Then
               cmdOK.Text = TL("&OK")
           Else
               cmdOK.Text = TL("&Close")
           End If
           cmdSaveAs.Text = TL("&Save As")
           cmdCancel.Text = TL("&Cancel")
           cmdReports.Text = TL("&Reports")
           cmdZoomIn.Text = TL("Zoom I&n")
           cmdZoomOut.Text = TL("Zoom Ou&t")
           ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
           ToolTip1.SetToolTip(cmdSaveAs, TL("Save the strategy under a new name."))
           ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
           ToolTip1.SetToolTip(cmdZoomIn, TL("Zoom-in on the blocks."))
           ToolTip1.SetToolTip(cmdZoomOut, TL("Zoom-out on the blocks."))
           ToolTip1.SetToolTip(cmdReports, TL("Performance report for current strategy."))
       End Sub
       ''' <summary>
       ''' Share is enabled for club members or internal users, and upload is enabled only by
       ''' entitlement. The default size passed to RestoreFormPosition is capped by the screen
       ''' width.
       ''' </summary>
       Private Sub frmStrategyMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Dim oIni As PelviLix.CIni = New PelviLix.CIni(msProfilePath, "Ini")

           ' Zoom-in starts disabled; after that, the zoom handlers set both buttons from what the
           ' chart reports.
           cmdZoomIn.Enabled = False
           cmdShareStrategy.Enabled = goGlobals.DalrizaClubMember OrElse goGlobals.DalrizaInternal
           cmdUploadStrategyToOmniFunds.Enabled = goGlobals.EntitledForOmniFundsPro

           With Screen.GetBounds(Me)
               ' On an 800-wide screen this takes the else branch, giving a default size of 780 by
               ' 512; on screens wider than 940 it stays 940 by 512.
               If .Width > 940 Then
                   oIni.RestoreFormPosition(Me, Me.Location, New System.Drawing.Size(940, 512))
               Else
                   oIni.RestoreFormPosition(Me, Me.Location, New System.Drawing.Size(.Width - 20, 512))
               End If
           End With

           oIni.Dispose()
       End Sub
       ''' <summary>
       ''' Clicking the bare form clears the chart's selected block, repainting only if a block was
       ''' actually selected.
       ''' </summary>
       Private Sub frmStrategyMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
           If Len(CtlStrategyFlowChart.BlockID) > 0 Then
               CtlStrategyFlowChart.BlockID = ""
               CtlStrategyFlowChart.pnlFlowChart.Invalidate()
           End If
       End Sub
       ''' <summary>
       ''' Does nothing outside edit mode. Cancel asks about saving only when the strategy is dirty,
       ''' while OK saves without asking.
       ''' </summary>
       Private Sub frmStrategyMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
           Dim bSave, bDirty As Boolean
           Dim nDlgRes As MsgBoxResult

           If Not CtlStrategyFlowChart.EditMode Then Exit Sub

           If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
               bDirty = IsStrategyDirty()
               If bDirty Then
                   ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the YesNoCancel style. Cancel
                   ' keeps the form open, Yes leads to a save, and No closes without saving.
                   nDlgRes = MsgBox(TL("Would you like to save the changes?"), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, TL("Save Strategy Changes"))
                   If nDlgRes = MsgBoxResult.Cancel Then
                       e.Cancel = True
                       Exit Sub
                   ElseIf nDlgRes = MsgBoxResult.Yes Then
                       bSave = True
                   Else
                       'Nothing to do
                   End If
               End If

           ElseIf Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
               bSave = True
           Else
               'Nothing to do
           End If

           ' SaveChanges replies with a MsgBoxResult. Cancel stops the close, Yes makes the result
           ' OK, and any other reply makes it Cancel, so callers see OK only after a completed
           ' save.
           If bSave Then
               nDlgRes = CtlStrategyFlowChart.SaveChanges()
               If nDlgRes = MsgBoxResult.Cancel Then
                   e.Cancel = True
               ElseIf nDlgRes = MsgBoxResult.Yes Then
                   Me.DialogResult = System.Windows.Forms.DialogResult.OK
               Else
                   Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
               End If
           Else
               'No changes to save
           End If
       End Sub
       ''' <summary>
       ''' The chart's Terminate receives the ini, or Nothing when no profile path was set, before
       ''' the form's own position is written and the ini disposed.
       ''' </summary>
       Private Sub frmStrategyMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
           Dim oIni As PelviLix.CIni = Nothing
           If Len(msProfilePath) > 0 Then oIni = New PelviLix.CIni(msProfilePath, "Ini")
           CtlStrategyFlowChart.Terminate(oIni)
           If oIni IsNot Nothing Then
               oIni.SaveFormPosition(Me)
               oIni.Dispose()
           End If
       End Sub
#End Region

#Region "Control Event Handlers"
       ''' <summary>
       ''' DialogResult is set before Close so the Closing handler can choose between the save and
       ''' prompt paths.
       ''' </summary>
       Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
           Me.DialogResult = System.Windows.Forms.DialogResult.OK
           Me.Close()
       End Sub
       Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
           Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
           Me.Close()
       End Sub
       ''' <summary>
       ''' A validation error leads to a Yes/No/Cancel prompt (style 3), and only Yes continues.
       ''' GetNewPath fills sPath and sNewStrategy by reference. On success the chart takes the new
       ''' path and name, saves timeframes and closes with OK, so in edit mode Closing then runs
       ''' SaveChanges.
       ''' </summary>
       Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click
           Dim sError As String
           Dim sPath As String = Nothing
           Dim sNewStrategy As String = Nothing

           sError = CtlStrategyFlowChart.ValidateStrategy()
           If Len(sError) > 0 Then
               Dim nAns As MsgBoxResult = MsgBox(sError & vbCrLf & vbCrLf & TL("Would you like to save anyway?"), _
                                                 MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, _
                                                 TL("Invalid Strategy"))
               If nAns <> MsgBoxResult.Yes Then Exit Sub
           End If

           If CStrategyManager.GetNewPath(CtlStrategyFlowChart.StrategyName, ALLSTRATEGIES, sPath, sNewStrategy) Then
               CtlStrategyFlowChart.StrategyPath = sPath
               CtlStrategyFlowChart.StrategyName = sNewStrategy
               CtlStrategyFlowChart.SaveTimeframes()
               Me.DialogResult = System.Windows.Forms.DialogResult.OK
               Me.Close()
           End If
       End Sub
       ''' <summary>
       ''' Both buttons' current Enabled states go to the chart by reference, and the chart writes
       ''' back which zoom directions remain possible.
       ''' </summary>
       Private Sub cmdZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZoomIn.Click
           Dim bZIn, bZOut As Boolean
           bZIn = cmdZoomIn.Enabled
           bZOut = cmdZoomOut.Enabled
           CtlStrategyFlowChart.ZoomIn(bZIn, bZOut)
           cmdZoomIn.Enabled = bZIn
           cmdZoomOut.Enabled = bZOut
       End Sub
       Private Sub cmdZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZoomOut.Click
           Dim bZIn, bZOut As Boolean
           bZIn = cmdZoomIn.Enabled
           bZOut = cmdZoomOut.Enabled
           CtlStrategyFlowChart.ZoomOut(bZIn, bZOut)
           cmdZoomIn.Enabled = bZIn
           cmdZoomOut.Enabled = bZOut
       End Sub
       ''' <summary>
       ''' Opens the report setup modally for just the current strategy, with its timeframes and a
       ''' fresh TypeAnalyzeSettings, then disposes it.
       ''' </summary>
       Private Sub cmdReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReports.Click
           Dim oReports As EvmeRen.frmReportSetup = New EvmeRen.frmReportSetup
           oReports.Initialize(msProfilePath, CtlStrategyFlowChart.ProfileName, New String() {CtlStrategyFlowChart.StrategyName}, CtlStrategyFlowChart.TimeframesCollection, New TypeAnalyzeSettings)
           oReports.ShowDialog()
           oReports.Dispose()
       End Sub
       ''' <summary>
       ''' The probe buttons pass the form title to the chart along with the step request.
       ''' </summary>
       Private Sub cmdProbeNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProbeNext.Click
           CtlStrategyFlowChart.ProbeNext(Me.Text)
       End Sub
       Private Sub cmdProbeBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProbeBack.Click
           CtlStrategyFlowChart.ProbeBack(Me.Text)
       End Sub
#End Region

#Region "Class Methods"
       ''' <summary>
       ''' The chart gets Nothing as its final argument. The form width mirrors the chart's left
       ''' margin on the right side: a chart at Left 8 with Width 900 gives a form 916 wide.
       ''' </summary>
       Public Overloads Sub InitVoteProbeMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, _
                                              ByVal oTree As CVotingTree, ByVal sProfileName As String, ByVal sStrategyName As String, _
                                              ByVal colAllTimeFrames As SortedList, ByVal colEnabledTimeframes As SortedList, _
                                              ByVal bAllTimeframes As Boolean, ByVal bDynOptimized As Boolean, _
                                              ByVal sTitle As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, _
                                              ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal nRec As Integer, _
                                              ByVal tSettings As TypeAnalyzeSettings)
           Me.Text = sTitle
           CtlStrategyFlowChart.InitVoteProbeMode(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, colAllTimeFrames, colEnabledTimeframes, _
                                                  bAllTimeframes, bDynOptimized, oDP, oSignals, oSymbol, oResult, nRec, tSettings, Nothing)

           msProfilePath = sProfilePath

           Me.Width = CtlStrategyFlowChart.Width + CtlStrategyFlowChart.Left * 2
           HideControls(True)
       End Sub
       ''' <summary>
       ''' Keeps the flow-chart setup, the original dynamic-optimization flag and both paths. The
       ''' minimum size leaves 65 pixels below the chart's height for the buttons.
       ''' </summary>
       Public Overloads Sub InitEditMode(ByVal oStrategyMain As CStrategyMain, _
                                         ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, _
                                         ByVal oTree As CVotingTree, ByVal sProfileName As String, ByVal sStrategyName As String, _
                                         ByVal colAllTimeFrames As SortedList, ByVal colEnabledTimeFrames As SortedList, _
                                         ByVal bAllTimeFrames As Boolean, ByVal sSetup As String, ByVal sTemplate As String, _
                                         ByVal bDynOptimized As Boolean, ByVal sNotes As String, ByVal sTitle As String, _
                                         ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                         ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock)
           moStrategyMain = oStrategyMain
           CtlStrategyFlowChart.InitEditMode(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, colAllTimeFrames, colEnabledTimeFrames, _
                                             bAllTimeFrames, sSetup, sTemplate, bDynOptimized, sNotes, sTitle, delAddParam, delAddBlock)
           mbDynamicOptimizedOrig = bDynOptimized
           Me.Text = sTitle
           msProfilePath = sProfilePath
           msResultsPath = sResultsPath
           If delAddParam Is Nothing Then
               mbShowOK = True
           Else
               mbShowOK = False
           End If
           Me.MinimumSize = New System.Drawing.Size(CtlStrategyFlowChart.Width, CtlStrategyFlowChart.Height + 65)
           ' HideControls(False) runs only when at least one delegate was given; otherwise every
           ' button keeps its designer visibility.
           If (Not delAddParam Is Nothing) Or (Not delAddBlock Is Nothing) Then
               HideControls(False)
           End If
       End Sub
       ''' <summary>
       ''' Being Shared, this cannot reach the form's control instance, so the call resolves through
       ''' the name as a shared member. Both signals come back by reference.
       ''' </summary>
       Public Shared Sub GetBlockSignal(ByVal oDP As CNSDPBase, _
                                        ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, _
                                        ByRef nFirstSig As enuSignals, ByRef nSecondSig As enuSignals)
           ctlStrategyFlowChart.GetBlockSignal(oDP, oSignals, nRec, nFirstSig, nSecondSig)
       End Sub
#End Region

#Region "Properties to Access Flow Chart"
       ''' <summary>
       ''' Each of these read-only properties returns the chart's current value at the time it is
       ''' read.
       ''' </summary>
       Friend ReadOnly Property AllTimeframes() As Boolean
           Get
               AllTimeframes = CtlStrategyFlowChart.AllTimeframes
           End Get
       End Property
       Friend ReadOnly Property DynamicOptimization() As Boolean
           Get
               DynamicOptimization = CtlStrategyFlowChart.DynamicOptimization
           End Get
       End Property
       Friend ReadOnly Property Notes() As String
           Get
               Notes = CtlStrategyFlowChart.Notes
           End Get
       End Property
       Friend ReadOnly Property Setup() As String
           Get
               Setup = CtlStrategyFlowChart.Setup
           End Get
       End Property
       Friend ReadOnly Property ChartTemplate() As String
           Get
               ChartTemplate = CtlStrategyFlowChart.ChartTemplate
           End Get
       End Property
       ''' <summary>
       ''' Fills all three arguments by reference from the chart's current state.
       ''' </summary>
       Public Sub GetValues(ByRef oTree As CVotingTree, ByRef sNewStrategyPath As String, ByRef sNotes As String)
           CtlStrategyFlowChart.GetValues(oTree, sNewStrategyPath, sNotes)
       End Sub
#End Region

       ''' <summary>
       ''' Save As, Cancel and Reports are always hidden. The probe buttons show only in probe mode,
       ''' and the upload and share buttons show only outside it.
       ''' </summary>
       Public Sub HideControls(ByVal bVoteProbe As Boolean)
           cmdSaveAs.Visible = False
           cmdCancel.Visible = False
           cmdReports.Visible = False
           cmdProbeNext.Visible = bVoteProbe
           cmdProbeBack.Visible = bVoteProbe
           cmdUploadStrategyToOmniFunds.Visible = Not bVoteProbe
           cmdUploadStrategy.Visible = Not bVoteProbe
           cmdShareStrategy.Visible = Not bVoteProbe
       End Sub

#Region "Helper Methods"
       ''' <summary>
       ''' The function name acts as the result and starts False. It is ORed with each block's Dirty
       ''' flag and then with any nonzero CompareTo between the current and original trees. An empty
       ''' strategy list leaves only the tree comparison.
       ''' </summary>
       Private Function IsStrategyDirty() As Boolean
           Dim colStrategy As SortedList
           Dim oBlock As CStrategyBlockBase

           colStrategy = CtlStrategyFlowChart.BlockTree.GetStrategies()
           For Each oBlock In colStrategy.Values
               IsStrategyDirty = IsStrategyDirty Or oBlock.Dirty
           Next
           IsStrategyDirty = IsStrategyDirty Or (CtlStrategyFlowChart.BlockTree.CompareTo(CtlStrategyFlowChart.OriBlockTree) <> 0)
       End Function
#End Region

#Region "Unit Testing Interface Routines"
       ''' <summary>
       ''' These test routines forward block add, delete and move actions straight to the chart
       ''' without touching form state.
       ''' </summary>
       Public Sub TestAddingBlock(ByVal sProgID As String)
           CtlStrategyFlowChart.TestAddingBlock(sProgID)
       End Sub
       Public Sub TestDeletingBlock(ByVal sBlockID As String)
           CtlStrategyFlowChart.TestDeletingBlock(sBlockID)
       End Sub
       Public Sub TestMovingBlock(ByVal sBlockID As String, ByVal sStartChild As String, ByVal sStartParent As String, ByVal sLastChild As String, ByVal sLastParent As String)
           CtlStrategyFlowChart.TestMovingBlock(sBlockID, sStartChild, sStartParent, sLastChild, sLastParent)
       End Sub
#End Region
   End Class
