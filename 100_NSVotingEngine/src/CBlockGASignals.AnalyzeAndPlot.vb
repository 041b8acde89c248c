' Runs a genetic-algorithm signal block: it loads and prunes its gene inputs, rebuilds and
' compiles the VBA input scripts, and answers each analysis pass. Analyze dispatches on the pass.
' The collection-start pass resets the sample state. Collect-data passes feed bars to
' moGeneticAlgorithm and widen the training date range. The optimize pass runs the GA window and
' reloads inputs. The signals pass turns generated rule values into long and short scores. When no
' signals object is given, those values are cached per symbol and timeframe key and reused while
' the last bar's date is unchanged. SetBlocks and ReloadSettings share one order: open the
' strategy database, load inputs, apply INI settings, save and compile scripts, then call
' GetRules.
Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports DaldeVex

Namespace Global.NSVotingEngine

    Partial Public Class CBlockGASignals
        Inherits CStrategyBlockBase
        Implements System.Runtime.Serialization.ISerializable, System.IDisposable

        ''' <summary>
        ''' Keeps only the genes named "Gene n" in colList, where n is the gene's 1-based position
        ''' in mcolGenes. Each kept gene's long and short disabled flags are set to the opposite of
        ''' its list value. For example, with three genes and colList holding "Gene 1"=True and
        ''' "Gene 3"=False, the new collection holds genes 1 and 3, gene 3 is disabled both ways,
        ''' and GetRules receives {1, 3}. If no key matches, mcolGenes and the rules stay as they
        ''' were. mdSettingsDate is updated in either case.
        ''' </summary>
        Public Overrides Sub PruneAI(ByVal colList As SortedList)
            Dim ctr As Integer
            Dim bExists As Boolean
            Dim anBadGenes() As Integer = Nothing
            Dim gene As TypeInput
            Dim nBadCount As Integer
            Dim colGenes As Collection = Nothing
            Dim lCount As Integer

            ' The count is taken once before the loop, and the loop runs 1-based because mcolGenes
            ' is a VB Collection.
            lCount = mcolGenes.Count
            For ctr = 1 To lCount
                If colList.Contains("Gene " & ctr) Then
                    ' Created only on the first match, so a Nothing value at the end means no gene
                    ' was named in colList.
                    If colGenes Is Nothing Then colGenes = New Collection
                    bExists = CBool(colList("Gene " & ctr))
                    gene = CType(mcolGenes(ctr), TypeInput)
                    gene.bDisabledLong = Not bExists
                    gene.bDisabledShort = Not bExists

                    ' Grows the array by one slot per kept gene. nBadCount is both the next free
                    ' index and, after the loop, the number kept.
                    ReDim Preserve anBadGenes(nBadCount)
                    anBadGenes(nBadCount) = ctr
                    colGenes.Add(gene)
                    nBadCount += 1
                End If
            Next ctr

            ' Replaces the gene collection and rebuilds the rules only when at least one gene
            ' survived. The kept positions are the original indexes, not the new ones.
            If colGenes IsNot Nothing Then
                mcolGenes = colGenes
                GetRules(anBadGenes)
            End If

            mdSettingsDate = Now
        End Sub

        'Load Blocks:
        Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
            'sBaseStrategy: Name of the base strategy
            'asStrategy: Array of each strategy name in sBaseStrategy
            'asUniqueID: Array of each strategy's unique ID
            'nIndex:     Which index the current instance is
            Dim oData As CADOConnection
            ' Points this instance at another strategy and unique ID just long enough to load its
            ' inputs, scripts and rules. It then restores its own identity and, when bSaveSettings
            ' is True, writes the result into the base strategy file.
            Dim sStrategy As String
            Dim sUniqueID As String
            Dim sStrategyPath As String
            Dim sOldUniqueID As String
            Dim sOldStrategyPath As String
            Dim oIni As CIni
            Dim bLong, bShort, bLongDir As Boolean
            ' Gathers the script names produced by both SaveInputScripts calls, so
            ' DeleteScriptsOfThisBlock can tell which scripts under the root name to keep.
            Dim colChildBlocks As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            'Get the Strategy and UniqueID:
            If asStrategy Is Nothing Then
                ' With no strategy array, the base strategy is used together with its unique ID at
                ' nIndex.
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            'Implement all non-system specific changes:
            sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
            ' Keeps the current ID and path so they can be put back after loading. The genetic
            ' algorithm's Name and Path are switched together with them.
            sOldUniqueID = msUniqueID
            sOldStrategyPath = msStrategyPath
            msUniqueID = sUniqueID
            msStrategyPath = sStrategyPath
            msStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            moGeneticAlgorithm.Name = sUniqueID
            moGeneticAlgorithm.Path = sStrategyPath

            ' Opens the target strategy's .ots file as a Jet database to read the gene and filter
            ' inputs.
            oData = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, "")
            oData.Open()

            LoadInputs(oData)

            oData.Close()
            oData.Dispose()

            ' INI settings come from the same strategy file under the target unique ID. Misc and
            ' GA settings are loaded, but stops are not re-initialised (third argument False).
            oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)
            ApplySettings(oIni, True, False)
            oIni.Dispose()
            'VBA Scripts:
            SaveInputScripts(mdtGAGenes, Nothing, Nothing, msVBARootName, msVBARootName & "Gene", sBaseStrategy,
                             enuAIType.aitGAInput, True, False, colChildBlocks)
            SaveInputScripts(mdtFilters, Nothing, Nothing, msVBARootName, msVBARootName & "Filter", sBaseStrategy,
                             enuAIType.aitGAInput, True, False, colChildBlocks)
            ' Removes this block's scripts that were not just written, which depends on
            ' colChildBlocks being filled by both calls above.
            CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, msVBARootName, colChildBlocks)

            'Now compile all the inputs
            CompileInputScripts(sStrategy, True)

            ' Rebuilds the rules from the inputs loaded above, with no gene subset.
            GetRules(Nothing)

            If bSaveSettings = True Then
                'Get the Training Datasets\Settings:
                oData = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                oData.Open()
                ' CheckKBs sets the three flags. The rule, info, grid, stats, disabled-gene,
                ' symbol and group tables are fetched only when a long or short knowledge base
                ' exists.
                moGeneticAlgorithm.CheckKBs(bLong, bShort, bLongDir)
                If (bLong = True Or bShort = True) Then moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups)

                oData.Close()
                oData.Dispose()
            End If

            'Now Reset the values:
            msUniqueID = sOldUniqueID
            ' Puts back the identity saved at the start. Everything after this point works on this
            ' instance's own strategy.
            msStrategyPath = sOldStrategyPath

            msStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            moGeneticAlgorithm.Name = msUniqueID
            moGeneticAlgorithm.Path = msStrategyPath

            ' Existing settings in the base strategy file are deleted before the freshly loaded
            ' ones are saved there.
            If bSaveSettings = True Then
                sStrategyPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sStrategyPath)
                SaveSettings(sStrategyPath, True)
            End If
        End Sub

        ''' <summary>
        ''' Has no body, so this block draws nothing during plotting.
        ''' </summary>
        Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

        End Sub

        Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
            ' A left click with no shift opens the assistant. A left click with shift value 1 runs
            ' the vote probe for the clicked record. Any other combination is ignored.
            If nButton = 1 And nShift = 0 Then
                DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oDP, oSignals, lRec, nPeriodicity, nCompression, oSymbol)
            End If
        End Sub

        ''' <summary>
        ''' Has no body, so track clicks have no effect on this block.
        ''' </summary>
        Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

        End Sub

        ''' <summary>
        ''' Releases the gene and filter tables and their datasets when present. Fields are not set
        ''' to Nothing, and moGeneticAlgorithm is not touched here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            'Class Tables:
            If mdtGAGenes IsNot Nothing Then mdtGAGenes.Dispose()
            If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()

            'Collection Tables:
            If mdsData IsNot Nothing Then mdsData.Dispose()

            'Class Tables:
            If mdtFilters IsNot Nothing Then mdtFilters.Dispose()
            If mdtFiltersParams IsNot Nothing Then mdtFiltersParams.Dispose()

            'Collection Tables:
            If mdsFiltersData IsNot Nothing Then mdsFiltersData.Dispose()
        End Sub

        '-------------------------------------------------------------------------------------

        Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
            ' Handles one pass of the analysis cycle. Passes arrive in sequence: a collection
            ' start, one collect-data pass per symbol, a collection end, then optimize or signals.
            ' Training state lives in member fields and the strategy INI, so each pass continues
            ' from what the earlier ones stored.
            Dim frmGA As frmGARun
            Dim nPass As enuNeuralNetworkPass
            Dim ctr As Integer
            Dim lCollectedRecs As Integer
            Dim lMaxTrainBarsCount As Integer

            ' Works on a local copy of the pass so it can be remapped without changing tSettings.
            nPass = tSettings.nPass

            ' When the GA is neither set to rerun nor dynamic, a collect-data pass is treated as a
            ' signals pass, and every pass other than signals is then skipped. Training passes
            ' only take effect when ReRun or Dynamic is set.
            If moGeneticAlgorithm.ReRun = False AndAlso moGeneticAlgorithm.Dynamic = False AndAlso nPass = enuNeuralNetworkPass.nnPass_CollectData Then nPass = enuNeuralNetworkPass.nnPass_Signals
            If (moGeneticAlgorithm.ReRun = False AndAlso moGeneticAlgorithm.Dynamic = False) And nPass <> enuNeuralNetworkPass.nnPass_Signals Then
                Exit Sub
            End If

            Dim bHasLong As Boolean
            Dim bHasShort As Boolean
            Dim bHasData As Boolean

            ' The three flags report whether long and short knowledge bases and a data table
            ' exist. They decide table creation, completion marking and whether Run starts from an
            ' existing base.
            moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasData)

            Select Case nPass
                Case enuNeuralNetworkPass.nnPass_DataCollection
                    If moGeneticAlgorithm.AutoInputs Then
                        DoAutoInputs()
                    End If

                    ' The main timeframe is recorded as the training timeframe and saved.
                    ' Collect-data passes on any other periodicity or compression are then
                    ' rejected, and InitMiscSettings reloads it later.
                    mnTrainPeriodicity = goGlobals.MainPeriodicity
                    mnTrainCompression = goGlobals.MainCompression
                    Using oIni As New CIni(msStrategyPath, msUniqueID)
                        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
                        oIni.SaveData("Train", "Periodicity", CInt(mnTrainPeriodicity))
                        oIni.SaveData("Train", "Compression", CInt(mnTrainCompression))
                    End Using

                    'Dataset Collection and Optimization:
                    If Me.Trainable = enuAITrain.aitLearn Then
                        ' Start time for the elapsed-seconds log written when collection ends.
                        mdtStartTime = Now
                        'Clear the Dataset:
                        moGeneticAlgorithm.DeleteSamples()
                        'Prepare the Data Columns:
                        moGeneticAlgorithm.DeleteGridTable(True)
                        ' Clears the grid tables for both sides, then recreates the sample table
                        ' with one column set per gene.
                        moGeneticAlgorithm.DeleteGridTable(False)
                        moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)
                        'Reset the collection state:
                        mbDataCollectionComplete = False
                        ' The start date is set to today and the end date to the earliest value,
                        ' so the first collected symbol's dates always replace them in the min/max
                        ' updates below.
                        mnTrainBarsCount = 0
                        mdTrainDateStart = Today
                        mdTrainDateEnd = #1/1/1970#
                        mnLongSamples = 0
                        mnShortSamples = 0
                    End If 'Trainable = enuAITrainType.aitLearn

                Case enuNeuralNetworkPass.nnPass_CollectData
                    ' Skips symbols whose type is not authorized, symbols rejected by the block's
                    ' symbol filter, and data whose timeframe differs from the recorded training
                    ' timeframe.
                    If AnalysisAuthorized(oDP.SymbolType) = False Then Exit Sub
                    'Filter symbol
                    If SymbolFilter(oSymbol, oDP, mtSymbolFilter) = False Then Exit Sub
                    If oDP.Periodicity <> mnTrainPeriodicity OrElse oDP.Compression <> mnTrainCompression Then Exit Sub
                    If Me.Trainable = enuAITrain.aitLearn Then
                        If lNumRec <= 0 Then Exit Sub

                        ' Recreates the sample table if a previous pass left none. The column
                        ' count must match the current gene count.
                        If bHasData = False Then moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)
                        CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oResult)

                        ' GetTrainingPeriod's result is added to the running bar count.
                        ' lCollectedRecs and lMaxTrainBarsCount, both declared zero, are read
                        ' after it to place the training window.
                        mnTrainBarsCount += GetTrainingPeriod(moGeneticAlgorithm.LastDate, moGeneticAlgorithm.BarsPriorTo,
                                            Not moGeneticAlgorithm.DataPeriod, oDP, lStartRec, lNumRec, tSettings, 0, lCollectedRecs, lMaxTrainBarsCount)
                        If moGeneticAlgorithm.Dynamic Then
                            ' In dynamic mode the end date only moves forward, to the last bar's
                            ' date when that is later.
                            If lNumRec > 0 AndAlso oDP.Date(lNumRec - 1) > mdTrainDateEnd Then
                                mdTrainDateEnd = oDP.Date(lNumRec - 1)
                            End If
                        Else
                            ' In static mode the window starts at bar lCollectedRecs and ends
                            ' lMaxTrainBarsCount bars later. For example, with lCollectedRecs 100
                            ' and lMaxTrainBarsCount 250, the start date can drop to bar 100's
                            ' date and the end can rise to bar 350's date.
                            If lCollectedRecs < oDP.NumRec AndAlso oDP.Date(lCollectedRecs) < mdTrainDateStart Then mdTrainDateStart = oDP.Date(lCollectedRecs)
                            If lMaxTrainBarsCount > 0 AndAlso oDP.Date(lCollectedRecs + lMaxTrainBarsCount) > mdTrainDateEnd Then mdTrainDateEnd = oDP.Date(lCollectedRecs + lMaxTrainBarsCount)
                        End If
                        Call InitializeDynamicBoundaries(oDP)
                        Dim lSamples As Long
                        ' Sample counts are re-queried from the data set after each symbol and
                        ' replace the stored totals rather than adding to them. The Long results
                        ' are narrowed to Integer.
                        lSamples = moGeneticAlgorithm.GetDataSetSize(CGeneticAlgorithm.enuRunFor.RunLong, #12:00:00 AM#, #12:00:00 AM#, True)
                        mnLongSamples = CInt(lSamples)
                        Dim lSamplesS As Long
                        lSamplesS = moGeneticAlgorithm.GetDataSetSize(CGeneticAlgorithm.enuRunFor.RunShort, #12:00:00 AM#, #12:00:00 AM#, True)
                        mnShortSamples = CInt(lSamplesS)
                    End If 'If Trainable = enuAITrainType.aitLearn
                Case enuNeuralNetworkPass.nnPass_DataCollectionEnd
                    If oDP IsNot Nothing Then
                        ' oDP can be Nothing on this pass, so the dynamic boundaries are refreshed
                        ' only when data is supplied.
                        Call InitializeDynamicBoundaries(oDP)
                    End If

                    If Me.Trainable = enuAITrain.aitLearn Then
                        ' Collection is marked complete, and the mark persisted, only when a data
                        ' table exists. The elapsed time is logged either way.
                        If bHasData = True Then
                            mbDataCollectionComplete = True
                            Using oIni As New CIni(msStrategyPath, msUniqueID)
                                oIni.SaveData("Samples", "Collected", True)
                            End Using
                        End If

                        Log(TL("Data collection complete: %1 sec.", CInt(Now.Subtract(mdtStartTime).TotalSeconds)))
                    End If 'Trainable = enuAITrainType.aitLearn

                Case enuNeuralNetworkPass.nnPass_CreateKB

                Case enuNeuralNetworkPass.nnPass_Optimize
                    ' Optimization needs an ARM3 authorization for stocks, funds or futures, or
                    ' stock analysis authorization. Otherwise the pass does nothing.
                    If Not (goSecurity.AuthorizedARM3Stocks() Or goSecurity.AuthorizedARM3Funds() Or goSecurity.AuthorizedARM3Futures() Or AnalysisAuthorized(enuSymbolType.eSymStock)) Then Exit Sub
                    goProcess.ProcessMajor = TL("Training %1 - %2 - GA#%3...", If(goProfile Is Nothing, "N/A", goProfile.Name), msStrategyName, GetGABlockId())

                    SaveUserDataFilters(tSettings)

                    SetGeneTypes()
                    moGeneticAlgorithm.LoadSymbolAndGroupIDs()

                    ' Without a parent window the run form is shown as its own window. With one,
                    ' it is shrunk by the settings, constraints and convergence frames, made
                    ' non-top-level and borderless, docked to fill the parent, and its fitness
                    ' frame, curve plot and status bar are laid out to fit.
                    frmGA = New frmGARun(moGeneticAlgorithm)
                    'Load window as child of analyze pane
                    If tSettings.oParentWindow IsNot Nothing Then
                        Dim parent As Control
                        parent = CType(tSettings.oParentWindow, Control)

                        frmGA.fraFitnessResults.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
                        frmGA.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
                        frmGA.MinimumSize = New Size(200, 200)
                        frmGA.Height = frmGA.Height - (frmGA.fraGASettings.Height + frmGA.fraConstraints.Height + frmGA.fraConvergence.Height)

                        frmGA.TopLevel = False
                        frmGA.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                        frmGA.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
                        frmGA.Location = New Point(0, 0)
                        frmGA.Size = New Size(450, 390)
                        frmGA.Dock = DockStyle.Fill

                        frmGA.fraFitnessResults.Location = New Point(0, 0)
                        frmGA.fraFitnessResults.Size = New Size(450, 340)
                        frmGA.lblctlCurvePlot1.Location = New Point(10, 15)
                        frmGA.lblctlCurvePlot1.Size = New Size(frmGA.fraFitnessResults.Size.Width - 20, frmGA.fraFitnessResults.Size.Height - 25)
                        frmGA.sbMainStatus.Size = New Size(450, frmGA.sbMainStatus.Size.Height)
                        frmGA.Parent = parent
                        parent.Refresh()
                    End If
                    frmGA.Show()
                    ' Run is told whether a knowledge base already exists and gets the iteration
                    ' limit from tSettings. The form is disposed once Run returns.
                    frmGA.Run(moGeneticAlgorithm, matGA, mcolGenes, (bHasLong Or bHasShort), tSettings.GAMaxTotalIterations, msStrategyName)
                    frmGA.Dispose()
                    ' Re-checks the knowledge bases after the run. Settings, sample counts and
                    ' rules are saved and reloaded only if a long or short base now exists.
                    moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasData)
                    If bHasLong Or bHasShort Then
                        ' ReRun stays on only for auto-input mode, so later collect-data passes
                        ' run again in that mode.
                        If moGeneticAlgorithm.AutoInputs = True Then moGeneticAlgorithm.ReRun = True Else moGeneticAlgorithm.ReRun = False
                        Using oIni As New CIni(msStrategyPath, msUniqueID)
                            'Save INI Settings
                            SaveINISettings(oIni)
                            oIni.SaveData("Samples", "NumLong", mnLongSamples)
                            oIni.SaveData("Samples", "NumShort", mnShortSamples)
                        End Using

                        Dim sFilePath As String
                        ' Rules are rebuilt first, then inputs are reloaded from the database at
                        ' the GA's path and the gene and filter tables are re-initialised from
                        ' them.
                        GetRules(Nothing)
                        sFilePath = moGeneticAlgorithm.Path
                        Using oData As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sFilePath)
                            oData.Open()
                            LoadInputs(oData)
                            oData.Close()

                            InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.aitGAInput, False, mcolGenes)
                            InitInputs(mdtFilters, mdtFiltersParams, enuAIType.aitGAInput, True, mcolDataFilters)

                            RemoveEmptyTables(oData)
                        End Using

                        ' In auto-input mode the collected samples are deleted once the knowledge
                        ' base is saved. The database is compacted after its connection is
                        ' released.
                        If moGeneticAlgorithm.AutoInputs = True Then moGeneticAlgorithm.DeleteSamples()

                        DBCompact(msStrategyPath)
                    End If


                Case enuNeuralNetworkPass.nnPass_AutoInputs
                    If Not (goSecurity.AuthorizedARM3Stocks() Or goSecurity.AuthorizedARM3Funds() Or goSecurity.AuthorizedARM3Futures() Or AnalysisAuthorized(enuSymbolType.eSymStock)) Then Exit Sub
                    DoAutoInputs()

                Case enuNeuralNetworkPass.nnPass_Signals

                    'Signals:
                    If lNumRec <= 0 Then Exit Sub

                    'Calculate signals
                    Dim sDP As String = oDP.Symbol & ";" & CInt(nPeriodicity) & ";" & nCompression.ToString() & ";" & mnStatistic.ToString() & ";" & mnCalculation.ToString()
                    ' The cache key joins symbol, periodicity, compression, statistic and
                    ' calculation with semicolons, so the same symbol in another timeframe or mode
                    ' gets its own entry.
                    Dim bHasValues As Boolean
                    Dim anValuesLong() As Integer = Nothing
                    Dim anValuesShort() As Integer = Nothing
                    Dim sComgroup As String = ""
                    ' Without a signals object, cached arrays are reused only if all three
                    ' dictionaries hold the key, the cached last date equals bar lNumRec-1's date,
                    ' and both arrays have lStartRec+lNumRec entries. For example, with lStartRec
                    ' 0 and lNumRec 500, the arrays must have 500 entries and the date must match
                    ' bar 499.
                    If oSignals Is Nothing Then
                        'Read signals from collection:
                        bHasValues = (mcolLongGARulesValues.ContainsKey(sDP) AndAlso mcolShortGARulesValues.ContainsKey(sDP) AndAlso mcolGARulesLastDate.ContainsKey(sDP) AndAlso mcolGARulesLastDate(sDP) = oDP.Date(lNumRec - 1))
                        If bHasValues Then
                            anValuesLong = mcolLongGARulesValues(sDP)
                            anValuesShort = mcolShortGARulesValues(sDP)
                            bHasValues = (anValuesLong.Length = lStartRec + lNumRec AndAlso anValuesShort.Length = lStartRec + lNumRec)
                        End If
                    Else
                        ' With a signals object, an unauthorized or filtered symbol gets an empty
                        ' vote line across all its records instead of generated signals.
                        If AnalysisAuthorized(oDP.SymbolType) = False OrElse SymbolFilter(oSymbol, oDP, mtSymbolFilter) = False Then
                            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Exit Sub
                        End If
                    End If
                    If bHasValues = False Then
                        ' Futures and forex symbols pass their trimmed commodity group to
                        ' GenerateSignals. Other types pass an empty group.
                        If oDP.SymbolType = enuSymbolType.eSymFutures Or oDP.SymbolType = enuSymbolType.eSymForex Then
                            'Need to check for Commodity group signals here
                            If oSymbol IsNot Nothing Then sComgroup = oSymbol.GetString("comgroup").Trim()
                        End If
                        Call GenerateSignals(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, nCompression, sComgroup, moGAProbe, anValuesLong, anValuesShort)

                        ' Only the no-signals-object path is cached. Each old entry is removed
                        ' before the new one is added, so a key never holds stale data.
                        If oSignals Is Nothing Then
                            If mcolLongGARulesValues.ContainsKey(sDP) Then mcolLongGARulesValues.Remove(sDP)
                            mcolLongGARulesValues.Add(sDP, anValuesLong)
                            If mcolShortGARulesValues.ContainsKey(sDP) Then mcolShortGARulesValues.Remove(sDP)
                            mcolShortGARulesValues.Add(sDP, anValuesShort)
                            If mcolGARulesLastDate.ContainsKey(sDP) Then mcolGARulesLastDate.Remove(sDP)
                            mcolGARulesLastDate.Add(sDP, oDP.Date(lNumRec - 1))
                        End If
                    End If

                    If oSignals Is Nothing Then
                        ' Scores cover every record up to lStartRec+lNumRec-1. Values above
                        ' Short.MaxValue are capped, so 40000 becomes 32767. A Nothing array
                        ' leaves its scores at zero.
                        ReDim anScoreLong(lStartRec + lNumRec - 1)
                        ReDim anScoreShort(lStartRec + lNumRec - 1)
                        For ctr = 0 To lStartRec + lNumRec - 1
                            If anValuesLong IsNot Nothing Then anScoreLong(ctr) = CShort(Math.Min(anValuesLong(ctr), Short.MaxValue))
                            If anValuesShort IsNot Nothing Then anScoreShort(ctr) = CShort(Math.Min(anValuesShort(ctr), Short.MaxValue))
                        Next
                    End If
            End Select 'nPass

        End Sub

        Private Sub DoAutoInputs()

            ' CompileNewInputs is passed as the callback that regenerates scripts for the newly
            ' chosen inputs. Settings, including INI values, are then reloaded to pick up the
            ' result.
            moGeneticAlgorithm.DoAutoInputs(mcolGenes, AddressOf CompileNewInputs)
            ReloadSettings(True)

        End Sub

        ''' <summary>
        ''' Reloads this block from its own strategy in a fixed order. INI settings are applied with
        ''' stops re-initialised, then inputs are loaded from the GA's database, the gene and filter
        ''' tables re-initialised, and the rules rebuilt. Scripts are regenerated and compiled at
        ''' the end. bLoadIniSettings decides whether GA and misc settings are read again.
        ''' </summary>
        Public Sub ReloadSettings(ByVal bLoadIniSettings As Boolean)
            Dim sName As String

            Dim colChildBlocks As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Using oData As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGeneticAlgorithm.Path)
                oData.Open()

                Using oIni As New CIni(msStrategyPath, msUniqueID)
                    ApplySettings(oIni, bLoadIniSettings, True)
                End Using

                LoadInputs(oData)

                InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.aitGAInput, False, mcolGenes)
                InitInputs(mdtFilters, mdtFiltersParams, enuAIType.aitGAInput, True, mcolDataFilters)

                GetRules(Nothing)

                oData.Close()
            End Using

            ' The script root name is built from the strategy file name and unique ID and passed
            ' through ScriptNameFix before any script is saved under it.
            sName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            'Re-compile VBA Input Scripts
            msVBARootName = CALMEVIA.CIDE.ScriptNameFix(sName & "_" & msUniqueID & "_")

            ' Gene scripts carry the long and short VBA targets loaded from the INI. Filter
            ' scripts get empty targets. Both add to colChildBlocks, which the delete call uses to
            ' keep them.
            SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, msVBARootName, msVBARootName & "Gene", sName, enuAIType.aitGAInput, True, False, colChildBlocks)
            SaveInputScripts(mdtFilters, "", "", msVBARootName, msVBARootName & "Filter", sName, enuAIType.aitGAInput, True, False, colChildBlocks)
            CStrategyManager.DeleteScriptsOfThisBlock(sName, msVBARootName, colChildBlocks)

            'Now compile all the inputs
            CompileInputScripts(sName, True)

        End Sub

        ''' <summary>
        ''' Callback for auto inputs. Each tracked input becomes a Measurement/Type row, in the
        ''' sorted list's key order, of a temporary table. Gene scripts are written under the root
        ''' name from sStrategy and sUniqueID, this block's other scripts under that root are
        ''' removed, and the strategy's input scripts are recompiled. Because it is Shared, it works
        ''' only from its arguments.
        ''' </summary>
        Private Shared Sub CompileNewInputs(ByVal sStrategy As String, ByVal sUniqueID As String, ByVal colInputs As SortedList(Of String, CInputTracking))
            Dim bDeleteScripts As Boolean
            Dim sNewName As String
            Dim colChildBlocks As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Using tblDefines As New DataTable
                tblDefines.Columns.Add("Measurement", GetType(String))
                tblDefines.Columns.Add("Type", GetType(Integer))

                For Each NewInput As CInputTracking In colInputs.Values
                    tblDefines.Rows.Add(NewInput.msInput, NewInput.mnInputType)
                Next

                'Delete/Add VBA Input Scripts for NewInputs()
                sNewName = CALMEVIA.CIDE.ScriptNameFix(sStrategy & "_" & sUniqueID & "_")
                bDeleteScripts = SaveInputScripts(tblDefines, Nothing, Nothing, sNewName, sNewName & "Gene", sStrategy, enuAIType.aitGAInput, True, False, colChildBlocks)
                CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, sNewName, colChildBlocks)

                'Now Compile & Readd the input scripts:
                CompileInputScripts(sStrategy, True)
            End Using

        End Sub

        'Some Script Notification updates:
        Public Overrides ReadOnly Property VBAScriptNotifyName As String
            Get
                ' The block's name identifies it in script notifications.
                Return Name()
            End Get
        End Property

        Public Overrides ReadOnly Property VBAScriptNotifyPriority As CallaRo.enumNotifyPriority
            Get
                ' Asks to be notified as soon as possible.
                Return enumNotifyPriority.notifyASAP
            End Get
        End Property

        ''' <summary>
        ''' Script deletions and changes are ignored, so no rules or scripts are reloaded when a VBA
        ''' script is edited elsewhere.
        ''' </summary>
        Public Overrides Sub VBAScriptDeleted(ByVal nType As CallaRo.enumVBAScriptType, ByVal sProgID As String)
            'Don't care if a script is deleted
        End Sub

        Public Overrides Sub VBAScriptChanged(ByRef anType() As CallaRo.enumVBAScriptType, ByRef asProgID() As String)
            'Don't care if a script is changed
        End Sub

        Public Overrides Sub VBAScriptChangedFinalCall()
            'Do nothing
        End Sub
        '--------------------------------------------------------

        Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitIni As Boolean, ByVal bInitStops As Boolean)


            ' Stops are set up first, with re-initialisation controlled by bInitStops, then the
            ' gene and filter tables. GA and misc settings load only when bInitIni is True. The
            ' symbol filter is always reloaded.
            Call InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)
            Call InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.aitGAInput, False, mcolGenes)
            Call InitInputs(mdtFilters, mdtFiltersParams, enuAIType.aitGAInput, True, mcolDataFilters)
            If bInitIni = True Then Call InitGA(oIni, moGeneticAlgorithm)

            mtSymbolFilter.Load(oIni, "SymbolFilter")
            If bInitIni = True Then Call InitMiscSettings(oIni)
        End Sub

        Private Sub InitMiscSettings(ByVal oIni As CIni)
            ' Each value falls back to its default when the key is missing. Rerun defaults to
            ' True, so a new strategy takes part in training passes. The start and end date
            ' defaults match the reset done when data collection starts.
            moGeneticAlgorithm.ReRun = oIni.LoadData("Rerun", "Value", True)
            mbDataCollectionComplete = oIni.LoadData("Samples", "Collected", False)
            mnTrainBarsCount = oIni.LoadData("TrainBarsCount", "Value", 0)
            mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today)
            mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

            moGeneticAlgorithm.FitnessType = CType(oIni.LoadData("FitnessType", "Value", 0), CGeneticAlgorithm.enuFitnessType)

            moGeneticAlgorithm.RecencyWeighting = oIni.LoadData("GASettings", "RecencyWeighting", False)
            ' Weighting coefficient defaults to 0.5 and penalty multiplier to 10. Their on/off
            ' switches default to False.
            moGeneticAlgorithm.WeightingCoefficient = oIni.LoadData("GASettings", "WeightingCoefficient", 0.5!)
            moGeneticAlgorithm.PenaltyFunction = oIni.LoadData("GASettings", "PenaltyFunction", False)
            moGeneticAlgorithm.PenaltyMultiplier = oIni.LoadData("GASettings", "PenaltyMultiplier", 10.0!)

            msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
            msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

            msDataFilterLong = oIni.LoadData("Settings", "DataFilterLong", "")
            msDataFilterShort = oIni.LoadData("Settings", "DataFilterShort", "")
            msDataFilterLongSymbol = oIni.LoadData("Settings", "DataFilterLongSymbol", "")
            msDataFilterShortSymbol = oIni.LoadData("Settings", "DataFilterShortSymbol", "")
            mnDataFilterLongTimeframe = oIni.LoadData("Settings", "DataFilterLongTimeframe", 0)
            mnDataFilterShortTimeframe = oIni.LoadData("Settings", "DataFilterShortTimeframe", 0)
            mbDataFilterLongTFDynamic = oIni.LoadData("Settings", "DataFilterLongTFDynamic", True)
            mbDataFilterShortTFDynamic = oIni.LoadData("Settings", "DataFilterShortTFDynamic", True)

            moGeneticAlgorithm.ORFilters = oIni.LoadData("GASettings", "ORFilters", False)

            ' The saved training timeframe is what collect-data passes compare against, so a
            ' missing key falls back to the default shown.
            mnTrainPeriodicity = CType(oIni.LoadData("Train", "Periodicity", -100), enuPeriodicity)
            mnTrainCompression = CShort(oIni.LoadData("Train", "Compression", 0))

        End Sub

    End Class

End Namespace
