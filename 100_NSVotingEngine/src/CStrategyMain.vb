' Runs a tree of strategy blocks (CVotingTree) as one strategy block: it loads, saves, edits,
' compiles, analyses, plots and routes chart clicks, mostly by recursing over moTree or by handing
' the call to every block from moTree.GetStrategies. Two results managers hold stored per-block,
' per-symbol results, and each block's result is fetched before that block analyses, plots or
' handles a click. Analysis passes a TypeAnalyzeParams value down through AnalyzeTree. A block
' with its own symbol or timeframe switches the data series, and ConvertData maps its signals back
' and restores the caller's parameters. A dynamic backtest repeats the tree analysis once per
' update date and merges the runs. LoadSettings must run before methods that use moTree or
' moResultsMgr, and SetTimeFrames must fill the timeframe lists before EnableTimeframe,
' GetTimeFrames or the aligned-confirmation code read them.
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports System.Data.OleDb
Imports dao


''' <summary>
''' Inherits CStrategyBlockBase, so the host can treat the whole tree as a single block. Most
''' overrides either fan out to the child blocks or report fixed values: Timeframe 0, no tracks, no
''' vote and no filters. Dispose releases the blocks that implement IDisposable and both results
''' managers.
''' </summary>
Public Class CStrategyMain
    Inherits CStrategyBlockBase
    Implements IDisposable
    'Note: ALL the timeframes that are part of the strategy!
    Private mcolAllTimeframes As SortedList
    'Note: ONLY the timeframes the optimization is run for!
    'This is a subset (maybe equal to) of colAllTimeframes
    Private mcolEnabledTimeframes As SortedList
    'True: Optimization is run for ALL TimeFrames
    'False: Optimization is run ONLY for the "enabled" timeframes
    Private mbAllTimeFrames As Boolean

    ''' <summary>
    ''' Root of the block tree: moTree.moBlock is the top block and maoTree holds its children. Most
    ''' recursive walks in this class stop at a node whose moBlock is Nothing. LoadSettings replaces
    ''' the whole tree, and so does SaveStrategy when the edit keeps the same file.
    ''' </summary>
    Private moTree As CVotingTree
    ''' <summary>
    ''' Taken from moTree.DetermineRank after every load and save. Analyze lets rank 0 or 1 run
    ''' unconditionally and checks goSecurity.AuthorizedRunAdvancedStrategies for any higher rank.
    ''' EditSettingsEx only shows a warning for an unauthorized higher rank.
    ''' </summary>
    Private mnRank As Integer
    ''' <summary>
    ''' Results store for this strategy, keyed by block UniqueID and symbol details. LoadSettings or
    ''' InitializeResultsDB creates it, and the analysis, plot and click paths read each block's
    ''' result from it.
    ''' </summary>
    Private moResultsMgr As PrilaVikStoreAPI.CResultsMgr
    ''' <summary>
    ''' Second results store. Every use in this class is guarded by a null check, and it is disposed
    ''' together with moResultsMgr.
    ''' </summary>
    Private moResultsMgrDSS As PrilaVikStoreAPI.CResultsMgr
    ''' <summary>
    ''' Path given to the last LoadSettings call, exposed through StrategyPath. SaveStrategy
    ''' receives its path as an argument instead.
    ''' </summary>
    Private msStrategyPath As String
    Private msProfilePath As String
    ''' <summary>
    ''' Stored as the Dyn Optimized INI item by SaveStrategyInfo. When the dialog changes it,
    ''' SaveStrategy treats the options as changed.
    ''' </summary>
    Private mbDynamicOptimization As Boolean
    ''' <summary>
    ''' Free-text notes, read from and written to the Notes item of the Global Strategy Info
    ''' section.
    ''' </summary>
    Private msNotes As String
    ''' <summary>
    ''' Section and items of the strategy INI that describe the strategy as a whole. GetStrategyInfo
    ''' reads the four flags back and uses False for any missing item.
    ''' </summary>
    Friend Shared INI_SECTION_STRATEGY_INFO As String = "Global Strategy Info"
    Private Shared INI_ITEM_MECHANICAL_EXITS As String = "Mechanical Exits"
    Private Shared INI_ITEM_NON_OPTIMIZED As String = "Non Optimized"
    Private Shared INI_ITEM_DYN_OPTIMIZED As String = "Dyn Optimized"
    Private Shared INI_ITEM_USES_OPTIONS As String = "Uses Options"
    Friend Shared INI_ITEM_NOTES As String = "Notes"


    ''' <summary>
    ''' Starts dirty because no settings are loaded yet; LoadSettings and SaveSettings clear the
    ''' flag.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deletes stored results for one symbol, first in the second manager and then in the primary
    ''' one, and then asks each block to do the same. The block loop sits inside the primary-manager
    ''' check, so with no primary manager the child blocks are not visited.
    ''' </summary>
    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer

        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
        End If

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)

            colStrategies = moTree.GetStrategies()
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                oStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
            Next n
        End If
    End Sub

    ''' <summary>
    ''' Uses the same fan-out order as DeleteSymbolResults. Both managers get an empty string as the
    ''' second argument, and child blocks are visited only when moResultsMgr is set.
    ''' </summary>
    Public Overrides Sub DeleteResultsNotInFL(ByVal sProfilePath As String)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer

        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.DeleteResultsNotInFL(sProfilePath, "")
        End If

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.DeleteResultsNotInFL(sProfilePath, "")

            colStrategies = moTree.GetStrategies()
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                oStrategy.DeleteResultsNotInFL(sProfilePath)
            Next n
        End If
    End Sub

    ''' <summary>
    ''' Filter-based cleanup in the same order: managers first, then every block from GetStrategies
    ''' with the same keep filter and static-list flag.
    ''' </summary>
    Public Overrides Sub DeleteResultsByFilter(sProfilePath As String, sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer

        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, "", sKeepFilter, bStaticList)
        End If

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, "", sKeepFilter, bStaticList)

            colStrategies = moTree.GetStrategies()
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                oStrategy.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
            Next n
        End If
    End Sub

    ''' <summary>
    ''' Disposes the managers but keeps the references, so later null checks still pass.
    ''' AcquireResultsDatabase then re-initializes these same objects instead of creating new ones.
    ''' </summary>
    Public Overrides Sub ReleaseResultsDatabase()
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer

        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
        End If

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
            colStrategies = moTree.GetStrategies()
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                oStrategy.ReleaseResultsDatabase()
            Next n
        End If
    End Sub

    Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer


        ' The second manager is re-initialized only when the shared modUtility.goDBResultsDSS
        ' connection exists. The primary one always gets modUtility.goDBResults.
        If moResultsMgrDSS IsNot Nothing AndAlso modUtility.goDBResultsDSS IsNot Nothing Then
            moResultsMgrDSS.Initialize(sResultsDB, msUniqueID, modUtility.goDBResultsDSS)
        End If

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Initialize(sResultsDB, msUniqueID, modUtility.goDBResults)
            colStrategies = moTree.GetStrategies()
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                oStrategy.AcquireResultsDatabase(sResultsDB)
            Next n
        End If
    End Sub

    ''' <summary>
    ''' Unlike the delete methods, this resets child blocks even when no results manager exists, so
    ''' moTree must already be loaded.
    ''' </summary>
    Public Overrides Sub ResetCache()
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer

        If moResultsMgr IsNot Nothing Then moResultsMgr.ResetCache()
        If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.ResetCache()

        colStrategies = moTree.GetStrategies()
        For n = 0 To colStrategies.Count - 1
            oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
            oStrategy.ResetCache()
        Next n
    End Sub

    ''' <summary>
    ''' Adds a period to the enabled list only if SetTimeFrames put it in the strategy's full list;
    ''' an unknown periodicity and compression pair is ignored. The CPeriod instance from
    ''' mcolAllTimeframes serves as both key and value. A repeated call for the same pair is caught
    ''' by the Contains check and adds nothing.
    ''' </summary>
    Friend Sub EnableTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        'Enable the given timeframe (need this for the PN Link)

        Dim oPeriod As CPeriod
        Dim oEnum As System.Collections.IEnumerator

        oEnum = mcolAllTimeframes.Values.GetEnumerator
        While oEnum.MoveNext
            oPeriod = CType(oEnum.Current, PelviLix.CPeriod)
            If oPeriod.Periodicity = nPeriodicity And oPeriod.Compression = nCompression Then
                If Not mcolEnabledTimeframes.Contains(oPeriod) Then mcolEnabledTimeframes.Add(oPeriod, oPeriod)
                Exit While
            End If
        End While
    End Sub

    Public ReadOnly Property StrategyPath() As String
        Get
            StrategyPath = msStrategyPath
        End Get
    End Property

    ''' <summary>
    ''' Index-based access to the enabled list. GetEnabledTimeframe expects an index from 0 to
    ''' NumEnabledTimeframes - 1, in the sort order of the SortedList.
    ''' </summary>
    Friend Function NumEnabledTimeframes() As Integer
        NumEnabledTimeframes = mcolEnabledTimeframes.Count
    End Function
    Friend Sub ClearEnabledTimeframes()
        mcolEnabledTimeframes.Clear()
    End Sub
    Friend Function GetEnabledTimeframe(ByVal nIndex As Integer) As CPeriod
        GetEnabledTimeframe = CType(mcolEnabledTimeframes.GetByIndex(nIndex), CPeriod)
    End Function

    Friend Property AllTimeframes() As Boolean
        Get
            AllTimeframes = mbAllTimeFrames
        End Get
        Set(ByVal value As Boolean)
            mbAllTimeFrames = value
        End Set
    End Property
    Friend Property DynamicOptimization() As Boolean
        Get
            DynamicOptimization = mbDynamicOptimization
        End Get
        Set(ByVal value As Boolean)
            mbDynamicOptimization = value
        End Set
    End Property
    Friend Property Notes() As String
        Get
            Notes = msNotes
        End Get
        Set(ByVal value As String)
            msNotes = value
        End Set
    End Property
    ''' <summary>
    ''' Setup and ChartTemplate are read straight from the tree, which stores them with the
    ''' _VotingTree data. SaveStrategy updates them from the dialog.
    ''' </summary>
    Public Overrides ReadOnly Property Setup() As String
        Get
            Setup = moTree.msSetup
        End Get
    End Property

    Public Overrides ReadOnly Property ChartTemplate() As String
        Get
            ChartTemplate = moTree.msTemplate
        End Get
    End Property

    ''' <summary>
    ''' Linear scan of the enabled list. When no pair matches, including when nothing has been
    ''' enabled, the function's default value False is returned.
    ''' </summary>
    Friend Function TimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim oPeriod As CPeriod
        Dim oEnum As System.Collections.IEnumerator

        oEnum = mcolEnabledTimeframes.Values.GetEnumerator
        While oEnum.MoveNext
            oPeriod = CType(oEnum.Current, CPeriod)
            If oPeriod.Periodicity = nPeriodicity And oPeriod.Compression = nCompression Then
                TimeframeEnabled = True
                Exit Function
            End If
        End While
    End Function

    ''' <summary>
    ''' Can save the scripts of the script-based blocks first, then compiles the strategy's script
    ''' project with the settings date rounded to seconds. sStrategy names the project and is also
    ''' passed to each SaveScripts call. A failure that survives the retries ends in an exception,
    ''' so the function returns only True. After that it compiles every CBlockNSPBase block in the
    ''' tree.
    ''' </summary>
    Public Function CompileStrategy(ByVal sStrategy As String, ByVal bSaveScripts As Boolean, ByVal bForce As Boolean) As Boolean
        Dim sError As String = Nothing
        Dim bCompiled As Boolean
        Dim bDeletedScript As Boolean
        Dim nTryCount As Integer
        ' The four block lists are gathered before anything is saved. The retry below checks the
        ' GA, scoring and consensus lists, but not the filter list.
        Dim colGA As List(Of CBlockGASignals) = GetGASignalsBlocks()
        Dim colConsensusBlocks As List(Of CBlockConsensus) = GetConsensusBlocks()
        Dim colScoringBlocks = GetScoringBlocks()
        Dim colFilterBlocks As List(Of CBlockFilter) = GetFilterBlocks()

        If bSaveScripts Then
            'First save all scripts
            For Each oBlock In colGA
                oBlock.SaveScripts(sStrategy)
            Next
            For Each oBlock In colScoringBlocks
                oBlock.SaveScripts(sStrategy)
            Next
            For Each oBlock In colConsensusBlocks
                oBlock.SaveScripts(sStrategy)
            Next
            For Each oBlock In colFilterBlocks
                oBlock.SaveScripts(sStrategy)
            Next
        End If

        'Now compile the project
        bCompiled = CALMEVIA.CIDE.GetInstance().Compile(enuVBACompileProject.Strategy, sStrategy, False, False, False, bForce, modDBUtils.RoundDateToSeconds(SettingsDate), sError)
        ' bForce applies only to the first compile above; the retries below always pass False.
        If Not bCompiled Then
            'See if one of the scripts failed to compile
            'If so, delete the script and perform a force compile,
            'so we're left with a failing strategy instead of not being able
            'to compile the whole profile
            If colGA.Count > 0 OrElse colScoringBlocks.Count > 0 OrElse colConsensusBlocks.Count > 0 Then
                ' Each pass deletes the pattern-system and consensus-vote scripts named in the
                ' last error message, then rebuilds. The loop ends on success, when neither delete
                ' removed anything, or after 10 passes. Example: one bad script deleted on the
                ' first pass followed by a clean rebuild leaves nTryCount at 1.
                Do
                    bDeletedScript = CALMEVIA.CIDE.DeleteFailedScripts(CALMEVIA.CIDE.GetFailedFileVBAErrorMsg(sError), enumVBAScriptType.PatternSystem, sStrategy)
                    bDeletedScript = bDeletedScript Or CALMEVIA.CIDE.DeleteFailedScripts(CALMEVIA.CIDE.GetFailedFileVBAErrorMsg(sError), enumVBAScriptType.ConsensusVote, sStrategy)
                    nTryCount += 1
                    bCompiled = CALMEVIA.CIDE.GetInstance().Compile(enuVBACompileProject.Strategy, sStrategy, False, False, False, False, modDBUtils.RoundDateToSeconds(SettingsDate), sError)
                Loop While Not bCompiled AndAlso bDeletedScript AndAlso nTryCount < 10
            End If

            ' Still failing after the retries, or there were no script blocks to prune. The
            ' exception carries the error text from the last compile.
            If Not bCompiled Then
                Throw New Exception(sStrategy & ": Compile error - " & sError)
            End If
        End If

        ' The result is set before the tree walk, so an exception from a block's compile still
        ' propagates instead of producing False.
        CompileStrategy = True

        CompileStrategyTree(moTree)
    End Function

    ''' <summary>
    ''' Pre-order walk that lets each CBlockNSPBase block compile itself; a node without a block
    ''' ends that branch.
    ''' </summary>
    Private Sub CompileStrategyTree(ByVal oTree As CVotingTree)
        Dim n As Integer

        If oTree.moBlock Is Nothing Then
            'Nothing to do
        Else
            If TypeOf oTree.moBlock Is CBlockNSPBase Then
                CType(oTree.moBlock, CBlockNSPBase).CompileStrategy()
            End If

            For n = 0 To oTree.maoTree.Length - 1
                CompileStrategyTree(oTree.maoTree(n))
            Next n
        End If
    End Sub


    ''' <summary>
    ''' True when the strategy INI contains the Global Strategy Info section. GetStrategyInfo uses
    ''' this to leave its ByRef flags untouched for strategies saved without that section.
    ''' </summary>
    Friend Shared Function HasStrategyInfo(ByVal oIni As CIni) As Boolean
        HasStrategyInfo = oIni.IsExistSection(INI_SECTION_STRATEGY_INFO)
    End Function

    Friend Shared Function GetStrategyInfo(ByVal oIni As CIni, ByRef bMechanicalExits As Boolean, ByRef bNonOptimized As Boolean, ByRef bDynOptimized As Boolean, ByRef bUsesOptions As Boolean) As Boolean
        If Not HasStrategyInfo(oIni) Then Return False

        bMechanicalExits = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_MECHANICAL_EXITS, False)
        bNonOptimized = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NON_OPTIMIZED, False)
        bDynOptimized = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_DYN_OPTIMIZED, False)
        bUsesOptions = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_USES_OPTIONS, False)

        Return True
    End Function

    Friend Function GetStopsBlock() As CBlockStops
        Return GetStopsBlock(moTree)
    End Function
    ''' <summary>
    ''' Checks the direct children of the given node from last to first, then the node itself; it
    ''' does not look any deeper. From the root, this finds a stops block attached directly under
    ''' the top block and prefers the right-most child.
    ''' </summary>
    Private Function GetStopsBlock(ByVal oTree As CVotingTree) As CBlockStops
        Dim n As Integer

        For n = oTree.maoTree.Length - 1 To 0 Step -1
            If TypeOf oTree.maoTree(n).moBlock Is CBlockStops Then
                GetStopsBlock = CType(oTree.maoTree(n).moBlock, CBlockStops)
                Exit Function
            End If
        Next n
        If TypeOf oTree.moBlock Is CBlockStops Then
            GetStopsBlock = CType(oTree.moBlock, CBlockStops)
        Else
            GetStopsBlock = Nothing
        End If
    End Function

    Public Function GetTradePlansBlock() As CBlockTradePlans
        Return GetTradePlansBlock(moTree)
    End Function
    ''' <summary>
    ''' Same shallow search as GetStopsBlock, returning a trade plans block.
    ''' </summary>
    Private Function GetTradePlansBlock(ByVal oTree As CVotingTree) As CBlockTradePlans
        Dim n As Integer

        For n = oTree.maoTree.Length - 1 To 0 Step -1
            If TypeOf oTree.maoTree(n).moBlock Is CBlockTradePlans Then
                GetTradePlansBlock = CType(oTree.maoTree(n).moBlock, CBlockTradePlans)
                Exit Function
            End If
        Next n
        If TypeOf oTree.moBlock Is CBlockTradePlans Then
            GetTradePlansBlock = CType(oTree.moBlock, CBlockTradePlans)
        Else
            GetTradePlansBlock = Nothing
        End If
    End Function

    ''' <summary>
    ''' Clears GA data on every block returned by the GA collector. GA blocks nested below another
    ''' GA block are not reached, because the collector does not search under a match.
    ''' </summary>
    Public Sub ResetGA()
        Dim colGA As List(Of CBlockGASignals) = Nothing

        If GetGASignalsBlocks(moTree, colGA) <= 0 Then Exit Sub

        For Each oGA As CBlockGASignals In colGA
            oGA.ResetGAData()
        Next
    End Sub

    ''' <summary>
    ''' Never returns Nothing; a tree without blocks yields a new empty list.
    ''' </summary>
    Public Function GetStrategyBlocks() As List(Of CStrategyBlockBase)
        Dim colList As List(Of CStrategyBlockBase) = Nothing

        If Me.GetStrategyBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CStrategyBlockBase)
        End If
    End Function
    ''' <summary>
    ''' Collects blocks in pre-order into oListBlocks and creates the list on first use. Descent
    ''' stops at any node whose block is Nothing. The explicit Return gives the list's total count
    ''' after the walk, not the sum built up in the loop.
    ''' </summary>
    Friend Shared Function GetStrategyBlocks(ByVal oTree As CVotingTree, ByRef oListBlocks As List(Of CStrategyBlockBase)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CStrategyBlockBase Then
            If oListBlocks Is Nothing Then oListBlocks = New List(Of CStrategyBlockBase)
            oListBlocks.Add(oTree.moBlock)
            For n = 0 To oTree.maoTree.Length - 1
                GetStrategyBlocks += GetStrategyBlocks(oTree.maoTree(n), oListBlocks)
            Next n
        End If

        If oListBlocks Is Nothing Then Return 0
        Return oListBlocks.Count
    End Function

    Public Function GetGASignalsBlocks() As List(Of CBlockGASignals)
        Dim colList As List(Of CBlockGASignals) = Nothing

        If Me.GetGASignalsBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CBlockGASignals)
        End If
    End Function
    ''' <summary>
    ''' A matching node is added, counts as 1, and its subtree is not searched; any other node sums
    ''' the counts of its children. Example: a consensus root whose children are a GA block and a
    ''' filter block with a GA child returns 2.
    ''' </summary>
    Friend Shared Function GetGASignalsBlocks(ByVal oTree As CVotingTree, ByRef oListGABlocks As List(Of CBlockGASignals)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockGASignals Then
            If oListGABlocks Is Nothing Then oListGABlocks = New List(Of CBlockGASignals)
            oListGABlocks.Add(CType(oTree.moBlock, CBlockGASignals))
            GetGASignalsBlocks = 1
        Else
            For n = 0 To oTree.maoTree.Length - 1
                GetGASignalsBlocks += GetGASignalsBlocks(oTree.maoTree(n), oListGABlocks)
            Next n
        End If
    End Function

    Public Function GetScoringBlocks() As List(Of CBlockScoring)
        Dim colList As List(Of CBlockScoring) = Nothing

        If GetScoringBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CBlockScoring)
        End If
    End Function
    ''' <summary>
    ''' Follows the same rule as the GA collector: a scoring block is taken without searching
    ''' beneath it. The filter, consensus and systems collectors work the same way for their own
    ''' types.
    ''' </summary>
    Friend Shared Function GetScoringBlocks(ByVal oTree As CVotingTree, ByRef oListGABlocks As List(Of CBlockScoring)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockScoring Then
            If oListGABlocks Is Nothing Then oListGABlocks = New List(Of CBlockScoring)
            oListGABlocks.Add(CType(oTree.moBlock, CBlockScoring))
            GetScoringBlocks = 1
        Else
            For n = 0 To oTree.maoTree.Length - 1
                GetScoringBlocks += GetScoringBlocks(oTree.maoTree(n), oListGABlocks)
            Next n
        End If
    End Function
    Public Function GetConsensusBlocks() As List(Of CBlockConsensus)
        Dim colList As List(Of CBlockConsensus) = Nothing

        If GetConsensusBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CBlockConsensus)
        End If
    End Function
    Friend Shared Function GetConsensusBlocks(ByVal oTree As CVotingTree, ByRef oListGABlocks As List(Of CBlockConsensus)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockConsensus Then
            If oListGABlocks Is Nothing Then oListGABlocks = New List(Of CBlockConsensus)
            oListGABlocks.Add(CType(oTree.moBlock, CBlockConsensus))
            GetConsensusBlocks = 1
        Else
            For n = 0 To oTree.maoTree.Length - 1
                GetConsensusBlocks += GetConsensusBlocks(oTree.maoTree(n), oListGABlocks)
            Next n
        End If
    End Function
    ''' <summary>
    ''' Depth-first search that returns the first consensus block, visiting children in index order.
    ''' The function value is never set when none exists, so the result is Nothing.
    ''' </summary>
    Friend Shared Function GetConsensusBlock(ByVal oTree As CVotingTree) As CBlockConsensus
        Dim oBlock As CBlockConsensus
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockConsensus Then
            GetConsensusBlock = CType(oTree.moBlock, CBlockConsensus)
        Else
            For n = 0 To oTree.maoTree.Length - 1
                oBlock = GetConsensusBlock(oTree.maoTree(n))
                If Not oBlock Is Nothing Then
                    GetConsensusBlock = oBlock
                    Exit Function
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Depth-first search for the first scoring block, built like GetConsensusBlock.
    ''' </summary>
    Friend Shared Function GetScoringBlock(ByVal oTree As CVotingTree) As CBlockScoring
        Dim oBlock As CBlockScoring
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockScoring Then
            GetScoringBlock = CType(oTree.moBlock, CBlockScoring)
        Else
            For n = 0 To oTree.maoTree.Length - 1
                oBlock = GetScoringBlock(oTree.maoTree(n))
                If Not oBlock Is Nothing Then
                    GetScoringBlock = oBlock
                    Exit Function
                End If
            Next
        End If
    End Function

    Public Function GetFilterBlocks() As List(Of CBlockFilter)
        Dim colList As List(Of CBlockFilter) = Nothing

        If GetFilterBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CBlockFilter)
        End If
    End Function
    Friend Shared Function GetFilterBlocks(ByVal oTree As CVotingTree, ByRef oListGABlocks As List(Of CBlockFilter)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockFilter Then
            If oListGABlocks Is Nothing Then oListGABlocks = New List(Of CBlockFilter)
            oListGABlocks.Add(CType(oTree.moBlock, CBlockFilter))
            GetFilterBlocks = 1
        Else
            For n = 0 To oTree.maoTree.Length - 1
                GetFilterBlocks += GetFilterBlocks(oTree.maoTree(n), oListGABlocks)
            Next n
        End If
    End Function

    Friend Function GetFulcrumBlock() As CBlockFulcrum
        Return GetFulcrumBlock(moTree)
    End Function
    ''' <summary>
    ''' Same shallow search as GetStopsBlock, returning a fulcrum block.
    ''' </summary>
    Private Function GetFulcrumBlock(ByVal oTree As CVotingTree) As CBlockFulcrum
        Dim n As Integer

        For n = oTree.maoTree.Length - 1 To 0 Step -1
            If TypeOf oTree.maoTree(n).moBlock Is CBlockFulcrum Then
                GetFulcrumBlock = CType(oTree.maoTree(n).moBlock, CBlockFulcrum)
                Exit Function
            End If
        Next n
        If TypeOf oTree.moBlock Is CBlockFulcrum Then
            GetFulcrumBlock = CType(oTree.moBlock, CBlockFulcrum)
        Else
            GetFulcrumBlock = Nothing
        End If
    End Function

    Public Function GetSystemsBlocks() As List(Of CBlockSystemTesting)
        Dim colList As List(Of CBlockSystemTesting) = Nothing

        If GetSystemsBlocks(moTree, colList) > 0 Then
            Return colList
        Else
            Return New List(Of CBlockSystemTesting)
        End If
    End Function
    Friend Shared Function GetSystemsBlocks(ByVal oTree As CVotingTree, ByRef oListSystemsBlocks As List(Of CBlockSystemTesting)) As Integer
        Dim n As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockSystemTesting Then
            If oListSystemsBlocks Is Nothing Then oListSystemsBlocks = New List(Of CBlockSystemTesting)
            oListSystemsBlocks.Add(CType(oTree.moBlock, CBlockSystemTesting))
            GetSystemsBlocks = 1
        Else
            For n = 0 To oTree.maoTree.Length - 1
                GetSystemsBlocks += GetSystemsBlocks(oTree.maoTree(n), oListSystemsBlocks)
            Next n
        End If
    End Function

    Friend Function GetClassicOTVotingBlock() As CBlockClassicOTVoting
        Return GetClassicOTVotingBlock(moTree)
    End Function
    ''' <summary>
    ''' Returns the node's own block when it is a CBlockClassicOTVoting. Unlike most walks here, it
    ''' checks maoTree for Nothing before looking at children.
    ''' </summary>
    Private Function GetClassicOTVotingBlock(ByVal oTree As CVotingTree) As CBlockClassicOTVoting
        Dim nIndex As Integer

        If Not oTree.moBlock Is Nothing Then
            If TypeOf oTree.moBlock Is CBlockClassicOTVoting Then Return CType(oTree.moBlock, CBlockClassicOTVoting)
        End If

        If Not oTree.maoTree Is Nothing Then
            For nIndex = oTree.maoTree.Length - 1 To 0 Step -1
                Return GetClassicOTVotingBlock(oTree.maoTree(nIndex))
            Next nIndex
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The runtime type name, which VBAScriptNotifyName also reports.
    ''' </summary>
    Public Overloads Overrides Function Name() As String
        Name = Me.GetType.ToString
    End Function

    Public Overloads Overrides Function Description() As String
        Description = "Strategy connecting other strategy blocks."
    End Function

    Public Overloads Overrides Function LongDescription() As String
        LongDescription = "Strategy connecting other strategy blocks, thereby generating more complex strategies."
    End Function

    ''' <summary>
    ''' First non-empty block symbol in the order of moTree.GetTreeCollection. Returns an empty
    ''' string when no block carries a symbol or no tree is loaded.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim collSortedList As SortedList
            Dim oTree As CVotingTree
            Dim n As Integer
            If moTree Is Nothing Then
                Symbol = ""
                Exit Property
            Else
                collSortedList = moTree.GetTreeCollection()
                For n = 0 To collSortedList.Count - 1
                    oTree = CType(collSortedList.GetByIndex(n), CVotingTree)
                    If Not oTree.moBlock Is Nothing Then
                        If Len(oTree.moBlock.Symbol) > 0 Then
                            Symbol = oTree.moBlock.Symbol
                            Exit Property
                        End If
                    End If
                Next n
                Symbol = ""
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Timeframe = 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            AcceptsMultipleConnections = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            HasTracks = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            HasVote = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            HasFilters = False
        End Get
    End Property

    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim collSortedList As SortedList
            Dim oTree As CVotingTree
            Dim n As Integer
            ' AISupported from any block returns at once. Otherwise the result is AIMechanical if
            ' any block reports it, else AINotSupported. Example: blocks reporting NotSupported,
            ' Mechanical and NotSupported give AIMechanical.
            Dim nRet As enuAITrain = enuAITrain.AINotSupported

            collSortedList = moTree.GetTreeCollection()
            For n = 0 To collSortedList.Count - 1
                oTree = CType(collSortedList.GetByIndex(n), CVotingTree)
                If oTree.moBlock.Trainable = enuAITrain.AISupported Then Return enuAITrain.AISupported
                If oTree.moBlock.Trainable = enuAITrain.AIMechanical Then nRet = enuAITrain.AIMechanical
            Next n
            Return nRet
        End Get
    End Property

    Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
        Get
            Dim collSortedList As SortedList
            Dim oTree As CVotingTree
            Dim n As Integer
            ' Only AISupported can be returned from inside the loop; every other combination ends
            ' as AINotSupported.
            Const nRet As enuAITrain = enuAITrain.AINotSupported

            collSortedList = moTree.GetTreeCollection()
            For n = 0 To collSortedList.Count - 1
                oTree = CType(collSortedList.GetByIndex(n), CVotingTree)
                If oTree.moBlock.GloballyOptimizable = enuAITrain.AISupported Then Return enuAITrain.AISupported
            Next n
            Return nRet
        End Get
    End Property

    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            ' Starts from the tree's own date and raises it to the latest date of any block
            ' reached by GetMaxSettingsDate. CompileStrategy passes this value, rounded to
            ' seconds, to the compiler.
            Return GetMaxSettingsDate(moTree, moTree.mdSettingsDate)
        End Get
    End Property

    ''' <summary>
    ''' Works out the same maximum without loading any block. The tree comes from the _VotingTree
    ''' table, and each block's date is read from that block's own INI table in oDB.
    ''' </summary>
    Friend Shared Function GetSettingsDateFromDB(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database) As Date
        Dim oTree As CVotingTree
        oTree = New CVotingTree
        oTree.Load(sStrategyPath, "_VotingTree", sStrategyPassWord, oDB)
        GetSettingsDateFromDB = GetMaxSettingsDateFromDB(oTree, sStrategyPath, sStrategyPassWord, oDB, oTree.mdSettingsDate)
    End Function

    ''' <summary>
    ''' Overload with no open database or connection.
    ''' </summary>
    Public Overloads Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Order matters here. The old managers are disposed before new ones are created, and the
    ''' results manager exists before the blocks load. The rank and dirty flag are set only after
    ''' every block has loaded. The shared goIndiLib is replaced on every load.
    ''' </summary>
    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
        Dim oIni As CIni

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
        End If
        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
        End If
        msStrategyPath = sStrategyPath
        msProfilePath = sProfilePath

        goProcess.ProcessMajor = TL("Initializing results DB for %1", msUniqueID)
        ' Created with Nothing as the database argument, whereas InitializeResultsDB passes the
        ' shared results connection.
        moResultsMgr = New PrilaVikStoreAPI.CResultsMgr(sResultsPath, msUniqueID, Nothing)
        goProcess.ProcessMajor = ""

        goIndiLib = New GartaRa.CIndicatorLib
        moTree = New CVotingTree
        ' The tree structure is read first; LoadSettingsTree then loads each block's settings
        ' using the same database and connection.
        moTree.Load(sStrategyPath, "_VotingTree", sStrategyPassWord, oDB)
        LoadSettingsTree(moTree, sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        mnRank = moTree.DetermineRank()
        mbDirty = False

        ' Notes are read with the strategy password, and a missing item gives an empty string.
        oIni = New CIni(msStrategyPath, "INI", sStrategyPassWord)
        msNotes = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NOTES, "")
        oIni.Dispose()

        If modUtility.goDBResultsDSS IsNot Nothing AndAlso moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.ResetCache()
        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Saves the tree structure first, then each block's settings, then the strategy flags, so the
    ''' flags are computed from the blocks just written.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim bMechanicalExits As Boolean = True
        Dim bNoOptimization As Boolean = True

        moTree.Save(sPath, "_VotingTree")
        SaveSettingsTree(moTree, sPath, bReSave)
        SaveStrategyInfo(sPath)

        mnRank = moTree.DetermineRank()
        mbDirty = False

        goProcess.ProcessMajor = ""
    End Sub

    ''' <summary>
    ''' Recomputes the flags from the live blocks instead of copying stored values. The
    ''' dynamic-optimization flag and notes come from fields that the dialog sets.
    ''' </summary>
    Private Sub SaveStrategyInfo(ByVal sStrategyPath As String)
        Dim oIni As CIni = New CIni(sStrategyPath, "INI")
        Dim bMechanicalExits As Boolean = True
        Dim bNonOptimized As Boolean = True
        Dim bUsesOptions As Boolean = True
        Dim sNotes As String = ""

        GetStrategyInfoFromTree(moTree, bMechanicalExits, bNonOptimized, bUsesOptions)
        oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_MECHANICAL_EXITS, bMechanicalExits)
        oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NON_OPTIMIZED, bNonOptimized)
        oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_DYN_OPTIMIZED, mbDynamicOptimization)
        oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_USES_OPTIONS, bUsesOptions)
        oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NOTES, msNotes)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Plain edit with no Strategy Finder parameter delegate.
    ''' </summary>
    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
    End Function

    ''' <summary>
    ''' Opens the strategy dialog on a clone of the tree. OK saves through SaveStrategy and returns
    ''' its options-changed result. Cancel reloads every block of moTree from the strategy file,
    ''' recompiles those still reported Dirty, and returns False.
    ''' </summary>
    Public Overrides Function EditSettingsEx(sProfileName As String, sStrategyPath As String, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim oFrm As frmStrategyMain
        Dim bUpdated As Boolean
        Dim oTreeOrig As CVotingTree
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim sMessage As String

        oFrm = New frmStrategyMain
        ' A rank above 1 without advanced authorization only triggers a warning; the dialog still
        ' opens.
        If moTree.DetermineRank() > 1 And (Not goSecurity.AuthorizedRunAdvancedStrategies) Then
            MsgBox(TL("This strategy uses features, which are part of the Strategy Builder. It seems you're not authorized for the Strategy Builder, and this strategy is therefore disabled!"), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Not Authorized")
        End If

        oTreeOrig = moTree.Clone()
        ' The status text reflects which delegate was supplied, and the parameter delegate takes
        ' precedence when both are set.
        If delAddParam Is Nothing AndAlso delAddBlock Is Nothing Then
            sMessage = TL("Editing: %1", msUniqueID)
        Else
            If delAddParam IsNot Nothing Then
                sMessage = TL("Adding Strategy Wizard Parameters: %1", msUniqueID)
            Else
                sMessage = TL("Adding Strategy Maker Blocks: %1", msUniqueID)
            End If
        End If
        ' The form receives both timeframe lists and the all-timeframes flag; SaveStrategy later
        ' reads its values back through the form's properties.
        oFrm.InitEditMode(Me, sStrategyPath, msProfilePath, moResultsMgr.ResultsPath, oTreeOrig, sProfileName, msUniqueID, mcolAllTimeframes, mcolEnabledTimeframes, mbAllTimeFrames, moTree.msSetup, moTree.msTemplate, mbDynamicOptimization, msNotes, sMessage, delAddParam, delAddBlock)
        bUpdated = False

        If oFrm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            goMouse.Busy()
            bUpdated = SaveStrategy(oFrm, sStrategyPath, sProfileName, Nothing)

        Else
            goMouse.Busy()
            colStrategies = moTree.GetStrategies()
            For Each oStrategy In colStrategies.Values
                oStrategy.LoadSettings(sStrategyPath, msProfilePath, moResultsMgr.ResultsPath, "")
                If oStrategy.Dirty Then
                    If TypeOf oStrategy Is CBlockFilter Then
                        CType(oStrategy, CBlockFilter).Compile(msUniqueID, True)
                    ElseIf TypeOf oStrategy Is CBlockGASignals Then
                        CType(oStrategy, CBlockGASignals).Compile(msUniqueID, True)
                    ElseIf TypeOf oStrategy Is CBlockScoring Then
                        CType(oStrategy, CBlockScoring).Compile(msUniqueID, True)
                    ElseIf TypeOf oStrategy Is CBlockConsensus Then
                        CType(oStrategy, CBlockConsensus).Compile(msUniqueID, True)
                    End If
                End If
            Next
        End If

        oFrm.Dispose()
        goProcess.ProcessMajor = ""
        goMouse.Done()
        EditSettingsEx = bUpdated
    End Function

    Friend Function SaveStrategy(ByVal oFrm As frmStrategyMain, ByVal sStrategyPath As String, ByVal sProfileName As String, ByRef oTreeNew As CVotingTree) As Boolean
        Dim bUpdated As Boolean = True
        Dim sPathNew As String
        Dim bTreeChanged, bTimeframesChanged, bOptionsChanged, bSettingsChanged As Boolean
        Dim oTreeOrig As CVotingTree = moTree.Clone()
        Dim eNewPeriodicity() As enuPeriodicity
        Dim nNewCompression() As Short
        Dim nNewNumPCs As Short
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim sNewStrategyID As String
        Dim bNewScriptsCompiled As Boolean

        ' The all-timeframes flag is copied without change tracking, while dynamic optimization
        ' and notes set bOptionsChanged when they differ.
        mbAllTimeFrames = oFrm.AllTimeframes
        If mbDynamicOptimization <> oFrm.DynamicOptimization Then
            mbDynamicOptimization = oFrm.DynamicOptimization
            bOptionsChanged = True
        End If
        Dim sOrigStrategyPath As String = sStrategyPath
        ' Returns the edited tree, the target path and a new strategy ID; sNewStrategyID is not
        ' used further in this method.
        oFrm.GetValues(oTreeNew, sPathNew, sNewStrategyID)

        If msNotes <> oFrm.Notes Then
            msNotes = oFrm.Notes
            bOptionsChanged = True
        End If



        ' A target path that differs, compared case-insensitively, is a Save As. The file is
        ' copied and all later writes go to the copy, and the original blocks are re-saved at the
        ' end.
        If StrComp(sPathNew, sStrategyPath, CompareMethod.Text) <> 0 Then
            'We got a new strategy - copy it
            FileSystem.FileCopy(sStrategyPath, sPathNew)
            sStrategyPath = sPathNew
            bSettingsChanged = True
        End If
        ' Every dirty block of the edited tree gets the current timeframe arrays before it saves.
        ' Script-based blocks save their scripts and report whether a rebuild is needed.
        GetTimeFrames(nNewNumPCs, eNewPeriodicity, nNewCompression)
        colStrategies = oTreeNew.GetStrategies
        bNewScriptsCompiled = False
        ' Only blocks reporting Dirty are written; unchanged blocks keep the settings already in
        ' the file.
        For Each oStrategy In colStrategies.Values
            If oStrategy.Dirty Then
                oStrategy.SetTimeFrames(nNewNumPCs, eNewPeriodicity, nNewCompression)
                oStrategy.SaveSettings(sStrategyPath, False)
                bOptionsChanged = bOptionsChanged Or bUpdated

                If TypeOf oStrategy Is CBlockFilter Then
                    bNewScriptsCompiled = bNewScriptsCompiled Or CType(oStrategy, CBlockFilter).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockGASignals Then
                    bNewScriptsCompiled = bNewScriptsCompiled Or CType(oStrategy, CBlockGASignals).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockScoring Then
                    bNewScriptsCompiled = bNewScriptsCompiled Or CType(oStrategy, CBlockScoring).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockConsensus Then
                    bNewScriptsCompiled = bNewScriptsCompiled Or CType(oStrategy, CBlockConsensus).SaveScripts(msUniqueID)
                End If
            End If
        Next

        ' Rebuilds under msUniqueID with force on, without saving scripts again because the loop
        ' above already saved them.
        If bNewScriptsCompiled Then
            CompileStrategy(msUniqueID, False, True)
        End If

        ' bTimeframesChanged is set when the setup or the chart template differs from the tree's
        ' stored value, compared case-insensitively.
        bTimeframesChanged = String.Compare(moTree.msSetup, oFrm.Setup, True) <> 0 OrElse String.Compare(moTree.msTemplate, oFrm.ChartTemplate, True) <> 0

        ' A structural change deletes the settings of removed blocks and stamps the tree with the
        ' current time, which is the date Analyze passes to NeedToOptimize. A change of setup or
        ' template alone keeps both the settings and that date.
        If oTreeNew.CompareTo(oTreeOrig) <> 0 OrElse bTimeframesChanged Then
            If Not bTimeframesChanged Then
                CleanupSettings(oTreeOrig, oTreeNew, sStrategyPath)
                oTreeNew.mdSettingsDate = Now
            End If
            oTreeNew.msSetup = oFrm.Setup
            oTreeNew.msTemplate = oFrm.ChartTemplate
            oTreeNew.Save(sStrategyPath, "_VotingTree")
            bOptionsChanged = bOptionsChanged Or bUpdated
        End If
        mnRank = oTreeNew.DetermineRank
        ' Cached results are cleared in both managers because the blocks or their settings may
        ' have changed.
        moResultsMgr.ResetCache()
        If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.ResetCache()

        ' After a Save As, moTree stays on the original strategy. Its blocks are reloaded from the
        ' original file, their scripts saved again, and the project compiled under the original
        ' file name. Otherwise the edited tree replaces moTree.
        If bSettingsChanged Then
            Dim sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sOrigStrategyPath)
            colStrategies = moTree.GetStrategies
            For Each oStrategy In colStrategies.Values
                oStrategy.LoadSettings(sOrigStrategyPath, msProfilePath, moResultsMgr.ResultsPath, "")
                If TypeOf oStrategy Is CBlockFilter Then
                    CType(oStrategy, CBlockFilter).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockGASignals Then
                    CType(oStrategy, CBlockGASignals).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockScoring Then
                    CType(oStrategy, CBlockScoring).SaveScripts(msUniqueID)
                ElseIf TypeOf oStrategy Is CBlockConsensus Then
                    CType(oStrategy, CBlockConsensus).SaveScripts(msUniqueID)
                End If
            Next
            CompileStrategy(sStrategyName, False, True)
        Else
            moTree = oTreeNew
        End If

        ' When options changed, the INI is rewritten and then every stored order for this strategy
        ' in the profile is deleted.
        If bOptionsChanged Then
            SaveStrategyInfo(sStrategyPath)
            DeleteAllOrdersInternal(sProfileName)
        End If

        SaveStrategy = bOptionsChanged
    End Function
    ''' <summary>
    ''' The orders object is disposed even when the delete throws.
    ''' </summary>
    Private Sub DeleteAllOrdersInternal(ByVal sProfileName As String)
        Dim oOrders As New EvmeRen.COrders(modUtility.goDBResults)

        Try
            oOrders.DeleteAllOrders(sProfileName, msUniqueID)
        Finally
            oOrders.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the strategy file at sPath through an OLE DB connection string and drops this block's
    ''' settings table and the _VotingTree table. Missing tables are skipped, so a repeated call
    ''' does nothing more.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oDB As CADOConnection
        oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oDB.Open()

        If oDB.TableExists(msUniqueID) Then
            oDB.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        End If

        If oDB.TableExists("_VotingTree") Then
            oDB.ExecuteNonQuery("DROP TABLE [_VotingTree]")
        End If

        oDB.Close()
        oDB.Dispose()
    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim nPC As Integer
        Dim oPeriod As CPeriod

        ' Both lists are rebuilt. The full list is keyed by the periods from CProfile.GetPeriod
        ' and sorted with CPeriod as comparer. The enabled list starts empty, so EnableTimeframe
        ' calls must come after this one. Both arrays need at least nNumPCs entries, and a
        ' repeated period makes SortedList.Add throw.
        mcolAllTimeframes = New SortedList(New CPeriod, nNumPCs)
        mcolEnabledTimeframes = New SortedList
        For nPC = 0 To nNumPCs - 1
            oPeriod = CProfile.GetPeriod(anPeriodicity(nPC), anCompression(nPC))
            mcolAllTimeframes.Add(oPeriod, oPeriod)
        Next

        SetTimeFramesTree(moTree, nNumPCs, anPeriodicity, anCompression)

    End Sub

    ''' <summary>
    ''' Builds one nested SortedList per block, keyed by the block's UniqueID. Two blocks with the
    ''' same ID, or a colParam that already holds one of the IDs, make SortedList.Add throw.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colParam As SortedList)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer
        Dim colStrategyParameters As SortedList

        colStrategies = moTree.GetStrategies()
        For n = 0 To colStrategies.Count - 1
            oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
            colStrategyParameters = New SortedList
            oStrategy.GetParameterList(colStrategyParameters)
            colParam.Add(oStrategy.UniqueID, colStrategyParameters)
        Next n

    End Sub

    ''' <summary>
    ''' Blocks whose UniqueID is missing from colParam keep their parameters. The inner lists have
    ''' the shape that GetParameterList produces.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colParam As SortedList, ByVal bResetTraining As Boolean)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer
        Dim sStrategyUniqueID As String

        colStrategies = moTree.GetStrategies()
        For n = 0 To colStrategies.Count - 1
            oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
            sStrategyUniqueID = oStrategy.UniqueID
            If colParam.Contains(sStrategyUniqueID) Then oStrategy.SetParameters(CType(colParam.Item(sStrategyUniqueID), SortedList), bResetTraining)
        Next n

    End Sub

    ''' <summary>
    ''' Only GA signals blocks are pruned; entries for other block types are ignored.
    ''' </summary>
    Public Overrides Sub PruneAI(ByVal colParam As SortedList)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n As Integer
        Dim sStrategyUniqueID As String

        colStrategies = moTree.GetStrategies()
        For n = 0 To colStrategies.Count - 1
            oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
            If TypeOf oStrategy Is CBlockGASignals Then
                sStrategyUniqueID = oStrategy.UniqueID
                If colParam.Contains(sStrategyUniqueID) Then oStrategy.PruneAI(CType(colParam.Item(sStrategyUniqueID), SortedList))
            End If
        Next n
    End Sub

    ''' <summary>
    ''' asBaseUniqueID is indexed with the same m as asStrategy, so it must be at least as long.
    ''' Each entry m goes to the first block whose UniqueID matches, together with its index. A
    ''' Nothing or empty base strategy returns before any block or compile is touched.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim colStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim n, m As Integer

        If sBaseStrategy Is Nothing Then Exit Sub
        If sBaseStrategy.Length = 0 Then Exit Sub

        colStrategies = moTree.GetStrategies()
        For m = 0 To asStrategy.Length - 1
            For n = 0 To colStrategies.Count - 1
                oStrategy = CType(colStrategies.GetByIndex(n), CStrategyBlockBase)
                If String.Compare(oStrategy.UniqueID, asBaseUniqueID(m)) = 0 Then
                    oStrategy.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, m, bSaveSettings)
                    Exit For
                End If
            Next n
        Next m

        ' Rebuilds the base strategy's project, saving scripts first and forcing the compile.
        CompileStrategy(sBaseStrategy, True, True)

    End Sub

    ''' <summary>
    ''' An empty ID plots every block, children before parents. Otherwise only the block with that
    ''' UniqueID is plotted, using its own result from the store. An ID not found in the tree plots
    ''' nothing.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As CallaRo.TypeAnalyzeSettings)
        Dim oTree As CVotingTree

        If sUniqueID.Length = 0 Then
            PlotTree(moTree, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        Else
            oTree = GetVotingTree(moTree, sUniqueID)
            If Not oTree Is Nothing Then
                oResult = moResultsMgr.GetResult(sUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                oTree.moBlock.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes like Plot, returning current stop levels instead of drawing.
    ''' </summary>
    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim oTree As CVotingTree

        If sUniqueId.Length = 0 Then
            CurrentStopsTree(moTree, oDP, oSignals, oResult, tSettings, oStopInfo)
        Else
            oTree = GetVotingTree(moTree, sUniqueId)
            If Not oTree Is Nothing Then
                oResult = moResultsMgr.GetResult(sUniqueId, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                oTree.moBlock.GetCurrentStops(sUniqueId, oDP, oSignals, oResult, tSettings, oStopInfo)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only button value 1 is handled. With shift 0 the click goes to the block named by sBlockID.
    ''' With shift 1 the same happens unless goSecurity.OTXPS is true, and an empty block ID opens
    ''' the vote-probe dialog on a clone of the tree. The SortedList indexer returns Nothing for an
    ''' unknown block ID, which ends the call.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim oStrategy As CStrategyBlockBase

        Dim oFrm As frmStrategyMain

        If nButton = 1 And nShift = 0 Then
            If sBlockID <> "" Then
                oStrategy = CType(moTree.GetStrategies()(sBlockID), CStrategyBlockBase)
                If oStrategy Is Nothing Then Exit Sub
                oResult = moResultsMgr.GetResult(oStrategy.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
            End If
        ElseIf nButton = 1 And nShift = 1 Then
            If Not goSecurity.OTXPS() Then
                If sBlockID <> "" Then
                    oStrategy = CType(moTree.GetStrategies()(sBlockID), CStrategyBlockBase)
                    If oStrategy Is Nothing Then Exit Sub
                    oResult = moResultsMgr.GetResult(oStrategy.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                    oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
                Else
                    Dim oTree As CVotingTree = moTree.Clone


                    oResult = moResultsMgr.GetResult(sStrategyID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                    oFrm = New frmStrategyMain
                    oFrm.InitVoteProbeMode(sStrategyPath, msProfilePath, moResultsMgr.ResultsPath, oTree, "", msUniqueID, mcolAllTimeframes, mcolEnabledTimeframes, mbAllTimeFrames, mbDynamicOptimization, TL("Vote Probe: %1", msUniqueID), oDP, oSignals, oSymbol, oResult, lRec, tSettings)
                    oFrm.ShowDialog()
                    oFrm.Dispose()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The result is looked up by the signals' own UniqueID and symbol, not by sUniqueID, and a
    ''' missing result drops the click. An empty ID does nothing.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim oTree As CVotingTree

        If sUniqueID.Length = 0 Then
        Else
            oTree = GetVotingTree(moTree, sUniqueID)
            If Not oTree Is Nothing Then
                oResult = moResultsMgr.GetResult(oSignals.UniqueID, oSignals.Symbol, oSignals.Country, oSignals.Exchange, oSignals.SymbolType)
                If oResult Is Nothing Then Exit Sub
                oTree.moBlock.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing with bValidParams False when the block or its result is missing. An empty ID
    ''' returns Nothing without setting bValidParams.
    ''' </summary>
    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Dim oTree As CVotingTree

        If sUniqueId.Length = 0 Then
        Else
            oTree = GetVotingTree(moTree, sUniqueId)
            If Not oTree Is Nothing Then
                oResult = moResultsMgr.GetResult(oSignals.UniqueID, oSignals.Symbol, oSignals.Country, oSignals.Exchange, oSignals.SymbolType)
                If oResult Is Nothing Then
                    bValidParams = False : Return Nothing
                End If
                Return oTree.moBlock.GetParametersOfRightClickedItem(sUniqueId, sName, nPeriodicity, nCompression, oResult, oSignals, bSystem, tSettings, bValidParams)
            Else
                bValidParams = False : Return Nothing
            End If
        End If

    End Function

    ''' <summary>
    ''' Entry point for analysing the whole strategy on one data series. NeedToOptimize may force
    ''' optimization based on the tree's settings date. The call's values are bundled into
    ''' TypeAnalyzeParams, and the tree is analysed either once or as a dynamic backtest. Settings
    ''' as changed by the blocks are copied back into tSettings.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CallaRo.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim tParams As TypeAnalyzeParams
        Dim tPrevParams As TypeAnalyzeParams
        Dim bMustOptimize As Boolean
        Dim bAuthorizedRunAdvancedStrategies As Boolean
        Dim anOrders() As COrderStrategy = Nothing
        Dim lNumOrders As Integer

        ' Only a TrainingAI pass with no data skips analysis; it gets N/A signals.
        If tSettings.nPass <> enuNeuralNetworkPass.TrainingAI OrElse oDP IsNot Nothing Then
            If CStrategyBlockUtils.NeedToOptimize(tSettings, moTree.mdSettingsDate, tSettings.bForceFullOptimization) Then
                bOptimize = True
            End If

            ' Rank 0 or 1 needs no advanced-strategy authorization.
            If mnRank <= 1 Then
                bAuthorizedRunAdvancedStrategies = True
            Else
                bAuthorizedRunAdvancedStrategies = goSecurity.AuthorizedRunAdvancedStrategies
            End If

            ' With no root block or no authorization, the result is N/A signals, and no block
            ' runs.
            If IsNothing(moTree.moBlock) Or Not bAuthorizedRunAdvancedStrategies Then
                oSignals = New CVotingSignals("N/A", False, False, False, 0)
            Else
                tParams = New TypeAnalyzeParams(oDP, oSymbol, oResult, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings)

                ' Both start out equal. Struct assignment copies the fields, while oDP, oSymbol
                ' and oResult stay shared references.
                tPrevParams = tParams
                ' A dynamic backtest requires all of these: the strategy needs optimization or has
                ' non-mechanical exits, the settings ask for both floating and dynamic
                ' backtesting, and the pass is AI training or broker-system optimization. A
                ' mechanical, non-optimized strategy always takes the single AnalyzeTree run.
                If Not NoOptimization() OrElse Not MechanicalExits() Then
                    bMustOptimize = tSettings.bFloatingBacktest AndAlso tSettings.bDynamicBacktest AndAlso (tSettings.nPass = enuNeuralNetworkPass.TrainingAI OrElse tSettings.nPass = enuNeuralNetworkPass.OptimizingBrokerSystem)
                Else
                    bMustOptimize = False
                End If
                If bMustOptimize Then
                    AnalyzeDynamicBacktest(moTree, tParams, tPrevParams, oSignals)
                Else
                    AnalyzeTree(moTree, tParams, tPrevParams, oSignals)
                End If
                ' Carries settings changed by the blocks, such as optimization flags, back to the
                ' caller.
                tSettings = tParams.tSettings
            End If

            ' Each call during AI training adds one tick for this timeframe.
            If tSettings.nPass = enuNeuralNetworkPass.TrainingAI Then
                oSignals.TickCount(nPeriodicity, nCompression) += 1
            End If

            ' Every order produced for this timeframe is tagged with this strategy's ID as its
            ' source.
            If Not oSignals Is Nothing Then lNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, anOrders)
            If lNumOrders > 0 Then
                For Each oOrder In anOrders
                    oOrder.sSource = msUniqueID
                Next
            End If

            goProcess.ProcessMajor = ""

        Else
            oSignals = New CVotingSignals("N/A", False, False, False, 0)
        End If
    End Sub

    ''' <summary>
    ''' ANDs every block's MechanicalExits. The literal True arguments only fill the other ByRef
    ''' slots, and their results are discarded. An unloaded tree counts as mechanical.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean
        Dim bMechanicalExits As Boolean = True

        If Not moTree Is Nothing Then
            GetStrategyInfoFromTree(moTree, bMechanicalExits, True, True)
        End If

        MechanicalExits = bMechanicalExits
    End Function

    ''' <summary>
    ''' Same AND over NoOptimization, and True when no tree is loaded.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim bNoOptimization As Boolean = True

        If Not moTree Is Nothing Then
            GetStrategyInfoFromTree(moTree, True, bNoOptimization, True)
        End If

        NoOptimization = bNoOptimization
    End Function

    ''' <summary>
    ''' ORs UsesOptions starting from False, so one block is enough; False when no tree is loaded.
    ''' </summary>
    Public Overrides Function UsesOptions() As Boolean
        Dim bUsesOptions As Boolean

        If Not moTree Is Nothing Then
            GetStrategyInfoFromTree(moTree, True, True, bUsesOptions)
        End If

        UsesOptions = bUsesOptions
    End Function

#Region "Notifications (related to VBA Scripts)"
    Public Overrides ReadOnly Property VBAScriptNotifyName As String
        Get
            Return Name()
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority As enumNotifyPriority
        Get
            Return enumNotifyPriority.Impact
        End Get
    End Property

    ''' <summary>
    ''' Script notifications are passed unchanged to every block.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(nType As enumVBAScriptType, sProgID As String)
        Dim colStrategies As SortedList

        colStrategies = moTree.GetStrategies()
        For Each oStrategy As CStrategyBlockBase In colStrategies.Values
            oStrategy.VBAScriptDeleted(nType, sProgID)
        Next
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim colStrategies As SortedList

        colStrategies = moTree.GetStrategies()
        For Each oStrategy As CStrategyBlockBase In colStrategies.Values
            oStrategy.VBAScriptChanged(anType, asProgID)
        Next
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim colStrategies As SortedList

        colStrategies = moTree.GetStrategies()
        For Each oStrategy As CStrategyBlockBase In colStrategies.Values
            oStrategy.VBAScriptChangedFinalCall()
        Next
    End Sub

#End Region

    Friend ReadOnly Property VotingTree() As CVotingTree
        Get
            Return moTree
        End Get
    End Property

    Public Sub ResetGAData()
        ResetGAData(moTree)
    End Sub
    ''' <summary>
    ''' Pre-order reset. The type check runs before the null check, which is harmless because TypeOf
    ''' on Nothing is False.
    ''' </summary>
    Private Sub ResetGAData(oTree As CVotingTree)
        If TypeOf oTree.moBlock Is CBlockGASignals Then CType(oTree.moBlock, CBlockGASignals).ResetGAData()
        If oTree.moBlock Is Nothing Then Return

        For n = 0 To oTree.maoTree.Length - 1
            ResetGAData(oTree.maoTree(n))
        Next
    End Sub

    Public Function GetBlockSymbols() As String()
        Dim asSymbols() As String = New String() {}
        Dim sSymbols As String
        Dim nIndex As Integer

        sSymbols = GetBlockSymbol(moTree)
        ' An empty string leaves the empty array created above, rather than an array holding one
        ' empty entry.
        If sSymbols.Length > 0 Then
            ' Collapses runs of separators left by blocks without a symbol. Example: a root with
            ' no symbol, child A, and a second child with no symbol whose own child is B give
            ' |A||B. That collapses to |A|B and, after the step below, splits into A and B.
            While sSymbols.IndexOf("||") >= 0
                sSymbols = sSymbols.Replace("||", "|")
            End While
            ' Drops the leading separator, present only when the root block has no symbol of its
            ' own; "|X|Y" then splits into X and Y.
            If sSymbols.StartsWith("|") Then sSymbols = sSymbols.Substring(1)
            asSymbols = sSymbols.Split("|"c)
        End If

        Return asSymbols
    End Function

    ''' <summary>
    ''' Pre-order concatenation that puts | between a block's symbol and each non-empty child
    ''' result. Blocks of the listed types contribute SymbolEx instead of Symbol.
    ''' </summary>
    Private Function GetBlockSymbol(ByVal oTree As CVotingTree) As String
        Dim sSymbol As String = ""
        Dim nIndex As Integer
        Dim sChildSymbol As String = ""

        If oTree.moBlock Is Nothing Then
            Return ""
        Else
            If TypeOf oTree.moBlock Is CBlockFilter Then
                sSymbol = CType(oTree.moBlock, CBlockFilter).SymbolEx
            ElseIf TypeOf oTree.moBlock Is CBlockClassicConfirmation Then
                sSymbol = CType(oTree.moBlock, CBlockClassicConfirmation).SymbolEx
            ElseIf TypeOf oTree.moBlock Is CBlockGASignals Then
                sSymbol = CType(oTree.moBlock, CBlockGASignals).SymbolEx
            ElseIf TypeOf oTree.moBlock Is CBlockScoring Then
                sSymbol = CType(oTree.moBlock, CBlockScoring).SymbolEx
            ElseIf TypeOf oTree.moBlock Is CBlockConsensus Then
                sSymbol = CType(oTree.moBlock, CBlockConsensus).SymbolEx
            ElseIf TypeOf oTree.moBlock Is CBlockTradeScope Then
                sSymbol = CType(oTree.moBlock, CBlockTradeScope).SymbolEx
            Else
                sSymbol = oTree.moBlock.Symbol
            End If

            For nIndex = 0 To oTree.maoTree.Length - 1
                sChildSymbol = GetBlockSymbol(oTree.maoTree(nIndex))
                If sChildSymbol.Length > 0 Then
                    sSymbol = sSymbol & "|" & sChildSymbol
                End If
            Next nIndex

            Return sSymbol
        End If
    End Function

    Public Function HasAnalysisAcrossMultipleTimeframes() As Boolean
        Return HasAnalysisAcrossMultipleTimeframes(moTree)
    End Function
    ''' <summary>
    ''' True as soon as any block reports a non-zero timeframe offset. Filter and classic
    ''' confirmation blocks are judged by TimeframeEx, all others by Timeframe.
    ''' </summary>
    Private Function HasAnalysisAcrossMultipleTimeframes(oTree As CVotingTree) As Boolean
        If oTree.moBlock Is Nothing Then
            Return False
        Else
            If TypeOf oTree.moBlock Is CBlockFilter Then
                If CType(oTree.moBlock, CBlockFilter).TimeframeEx <> 0 Then Return True
            ElseIf TypeOf oTree.moBlock Is CBlockClassicConfirmation Then
                If CType(oTree.moBlock, CBlockClassicConfirmation).TimeframeEx <> 0 Then Return True
            Else
                If oTree.moBlock.Timeframe <> 0 Then Return True
            End If

            For n = 0 To oTree.maoTree.Length - 1
                If HasAnalysisAcrossMultipleTimeframes(oTree.maoTree(n)) Then Return True
            Next

            Return False
        End If
    End Function



    Private Sub LoadSettingsTree(ByVal oTree As CVotingTree, ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettingsTree(oTree, sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Pre-order load of every block, all sharing the same open database and connection; a node
    ''' without a block ends that branch.
    ''' </summary>
    Private Sub LoadSettingsTree(ByVal oTree As CVotingTree, ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByRef oDB As DAO.Database, ByRef oADOConn As OleDbConnection)
        Dim n As Integer

        If oTree.moBlock Is Nothing Then Exit Sub
        oTree.moBlock.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        For n = 0 To oTree.maoTree.Length - 1
            LoadSettingsTree(oTree.maoTree(n), sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        Next n
    End Sub

    ''' <summary>
    ''' Pre-order save of the subtree to sPath.
    ''' </summary>
    Public Sub SaveSettingsTree(ByVal oTree As CVotingTree, ByVal sPath As String, ByVal bResave As Boolean)
        Dim n As Integer

        If oTree.moBlock Is Nothing Then Exit Sub
        oTree.moBlock.SaveSettings(sPath, bResave)
        For n = 0 To oTree.maoTree.Length - 1
            SaveSettingsTree(oTree.maoTree(n), sPath, bResave)
        Next n
    End Sub

    ''' <summary>
    ''' Unlike most walks here, nodes without a block are passed through and their children are
    ''' still visited. Mechanical exits and no-optimization are ANDed and options use is ORed, so
    ''' callers seed the first two with True.
    ''' </summary>
    Private Sub GetStrategyInfoFromTree(ByVal oTree As CVotingTree, ByRef bMechanicalExits As Boolean, ByRef bNoOptimization As Boolean, ByRef bUsesOptions As Boolean)
        Dim n As Integer

        If Not oTree.moBlock Is Nothing Then
            bMechanicalExits = bMechanicalExits And oTree.moBlock.MechanicalExits()
            bNoOptimization = bNoOptimization And oTree.moBlock.NoOptimization()
            bUsesOptions = bUsesOptions Or oTree.moBlock.UsesOptions()
        End If

        For n = 0 To oTree.maoTree.Length - 1
            GetStrategyInfoFromTree(oTree.maoTree(n), bMechanicalExits, bNoOptimization, bUsesOptions)
        Next n

    End Sub

    Private Sub SetTimeFramesTree(ByVal oTree As CVotingTree, ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim n As Integer

        If oTree Is Nothing Then Exit Sub
        If oTree.moBlock Is Nothing Then Exit Sub
        oTree.moBlock.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        For n = 0 To oTree.maoTree.Length - 1
            SetTimeFramesTree(oTree.maoTree(n), nNumPCs, anPeriodicity, anCompression)
        Next n
    End Sub

    ''' <summary>
    ''' Inverse of SetTimeFrames, returning the periods in sorted order. An empty list gives
    ''' zero-length arrays, because ReDim with upper bound -1 creates an empty array.
    ''' </summary>
    Friend Sub GetTimeFrames(ByRef nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim nPC As Short
        Dim oPeriod As CPeriod
        nNumPCs = CShort(mcolAllTimeframes.Count)
        ReDim anPeriodicity(nNumPCs - 1)
        ReDim anCompression(nNumPCs - 1)

        For nPC = 0 To nNumPCs - 1
            oPeriod = CType(mcolAllTimeframes.GetByIndex(nPC), CPeriod)
            anPeriodicity(nPC) = oPeriod.Periodicity
            anCompression(nPC) = oPeriod.Compression
        Next nPC
    End Sub

    ''' <summary>
    ''' Runs the tree once for each update date over the last part of the data and merges every run
    ''' into one signals object. Signals from an earlier call are reused unless a full optimization
    ''' is forced or their saved data snapshot is missing or empty. If the data changed since that
    ''' snapshot, the reused signals are first converted to the current series.
    ''' </summary>
    Private Sub AnalyzeDynamicBacktest(ByVal oTree As CVotingTree, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByRef oSignals As CVotingSignalsBase)
        Dim dLastEndRunDate As Date = Date.MinValue
        Dim dNextEndRunDate As Date
        Dim dLastTrainingDate As Date = Date.MinValue
        Dim oPrevSignals As CVotingSignalsBase = Nothing
        Dim tBackupParams As TypeAnalyzeParams = tParams
        Dim tBackupPrevParams As TypeAnalyzeParams = tPrevParams
        Dim oSourceDP As COTDPBase = CType(tParams.oDP, COTDPBase)
        Dim oDP As CDP
        Dim nStartRec As Integer, nEndRec As Integer
        Dim dBTStartDate As Date = Date.MinValue
        Dim dOrigBTEndDate As Date = tParams.tSettings.dBTEndDate
        Dim nLastConfirmRec As Integer = -1
        Dim anOffsets() As Integer = Nothing, anPers() As Integer = Nothing
        Dim nNumSignals As Integer
        Dim nSignalIndex As Integer
        Dim tTradePeriodFirst As INSTradePeriodPC

        If tParams.tSettings.bForceFullOptimization Then
            oSignals = Nothing
        Else
            ' A forced full optimization discarded the previous signals above, so every update
            ' date is run again.
            If Not oSignals Is Nothing Then
                dLastTrainingDate = CType(oSignals, CVotingSignals).LastBackTestDate
                oDP = CType(CType(oSignals, CVotingSignals).DPLastBackTest, CDP)

                ' Without a saved snapshot, or with no records on either side, nothing is reused.
                If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse oSourceDP.NumRec = 0 Then
                    oSignals = Nothing
                Else
                    ' The data counts as changed when the record count, the first date or the last
                    ' date differs from the snapshot taken after the last run.
                    If oSourceDP.NumRec <> oDP.NumRec OrElse oSourceDP.Date(0) <> oDP.Date(0) OrElse oSourceDP.Date(oSourceDP.NumRec - 1) <> oDP.Date(oDP.NumRec - 1) Then
                        oSignals.ConvertFilters(oSourceDP.Periodicity, oSourceDP.Compression, oDP, oSourceDP, False, False)
                        oSignals.ConvertTracks(oSourceDP.Periodicity, oSourceDP.Compression, oDP, oSourceDP, False, False, 0, 0)
                        oSignals.ConvertVoteLine(oSourceDP.Periodicity, oSourceDP.Compression, oDP, oSourceDP, tParams.oSymbol, tParams.tSettings.tCommissions, False, False, 0, 0)
                        'Find the last confirmed signal, so the merge does not overwrite it
                        nNumSignals = oSignals.VotedSignals(oSourceDP.Periodicity, oSourceDP.Compression, anOffsets, anPers, Nothing, Nothing, Nothing)
                        If nNumSignals > 0 Then
                            ' Scans the voted signals from newest to oldest. The first one with a
                            ' signal sign sets nLastConfirmRec to its record. Entries whose masked
                            ' flags equal one of the listed values are stepped over, and any other
                            ' value ends the scan with nLastConfirmRec still -1.
                            For nSignalIndex = nNumSignals - 1 To 0 Step -1
                                If PureSigSign(anOffsets(nSignalIndex)) <> enuSignalSigns.NoSignal Then
                                    nLastConfirmRec = anPers(nSignalIndex)
                                    Exit For
                                End If
                                Select Case anOffsets(nSignalIndex) And 496
                                    Case 0, 160, 176, 496
                                    Case Else
                                        Exit For
                                End Select
                            Next
                        End If
                    End If
                End If
            End If
        End If

        goProcess.ProcessIsDone = False
        Try
            ' Start of the walk-forward window. Example: 500 records with nLenFT 20 start at
            ' record 480. nLenFT 0 starts at 499, the last record, and nLenFT 600 gives -100,
            ' which is clamped to 0.
            nStartRec = oSourceDP.NumRec - tParams.tSettings.nLenFT
            If tParams.tSettings.nLenFT = 0 Then nStartRec -= 1
            If nStartRec < 0 Then nStartRec = 0

            ' Each bar in the window is a possible run end; the checks below reduce this to one
            ' run per distinct update date.
            For nEndRec = nStartRec To oSourceDP.NumRec - 1
                ' Cancelling discards all signals, and CreateEmptySignals after the loop then
                ' builds empty ones.
                If goProcess.ProcessIsCanceled Then
                    oSignals = Nothing
                    Exit For
                End If

                ' Bars dated before the caller's backtest end date never start a run.
                If oSourceDP.Date(nEndRec) < dOrigBTEndDate Then Continue For

                tTradePeriodFirst = oSourceDP.TradePeriod(goProfile.MinPeriodicity, goProfile.MinCompression)
                ' Maps the bar's date to the end date of its update period, using the profile's
                ' smallest timeframe and the update periodicity and compression from the settings.
                dNextEndRunDate = goProfile.CalculateBTEndDate(tTradePeriodFirst, oSourceDP.Date(nEndRec), tParams.tSettings.nUpdatePeriodicity, tParams.tSettings.nUpdateCompression, 0)

                ' Consecutive bars that map to the same date run once, and dates not after the
                ' first bar are ignored. The first qualifying date is kept in dBTStartDate and
                ' written back as the backtest end date after the loop.
                If dNextEndRunDate > oSourceDP.Date(0) AndAlso dNextEndRunDate <> dLastEndRunDate Then
                    If dBTStartDate = Date.MinValue Then
                        dBTStartDate = dNextEndRunDate
                    End If


                    ' Dates before the last training date are covered by the reused signals and
                    ' are not run again. Each run starts from the backed-up parameters, so nothing
                    ' changed by the previous run carries over.
                    If dNextEndRunDate >= dLastTrainingDate Then
                        tParams = tBackupParams
                        tPrevParams = tBackupPrevParams

                        tParams.tSettings.dBTEndDate = dNextEndRunDate
                        ' A run optimizes only when a full optimization is forced.
                        tParams.bOptimize = tBackupParams.tSettings.bForceFullOptimization

                        Dim tPeriod As CPeriod = CProfile.GetPeriod(tParams.nPeriodicity, tParams.nCompression)

                        If tParams.nPeriodicity <= enuPeriodicity.Block5min Then
                            goProcess.ProcessMajor = TL("%1: %2 - Running analysis at %3...", tParams.oDP.Symbol, tPeriod.ShortDescriptionTL, tParams.tSettings.dBTEndDate.ToString)
                        Else
                            goProcess.ProcessMajor = TL("%1: Running analysis at %2...", tParams.oDP.Symbol, tParams.tSettings.dBTEndDate.ToShortDateString)
                        End If
                        ' Each run's signals land in oPrevSignals, which the next run overwrites.
                        AnalyzeTree(moTree, tParams, tPrevParams, oPrevSignals)

                        ' Whatever the blocks leave in bForceFullOptimization is kept for the
                        ' remaining runs.
                        tBackupParams.tSettings.bForceFullOptimization = tParams.tSettings.bForceFullOptimization

                        ' The first run without reused signals adopts its result directly. Later
                        ' runs merge their result into that object, from the merge start record
                        ' through the last record.
                        If Not oSignals Is Nothing Then
                            'Do not overwrite new bars -> limit merge to datarecord before first confirmation
                            If nLastConfirmRec >= 0 AndAlso nLastConfirmRec < nEndRec Then
                                oSignals.Merge(oPrevSignals, nLastConfirmRec, oSourceDP.NumRec - 1, True)
                            Else
                                oSignals.Merge(oPrevSignals, nEndRec, oSourceDP.NumRec - 1, True)
                            End If

                            ' The confirmed-record limit applies only to the first merge after the
                            ' data changed.
                            nLastConfirmRec = -1
                        Else
                            oSignals = oPrevSignals
                        End If

                        ' Stores the run date and a snapshot of the source prices on the signals.
                        ' The next call uses them to detect changed data and to skip dates already
                        ' run.
                        CType(oSignals, CVotingSignals).LastBackTestDate = dNextEndRunDate
                        If CType(oSignals, CVotingSignals).DPLastBackTest Is Nothing Then
                            oDP = New CDP
                            oDP.Initialize(oSourceDP.Symbol, oSourceDP.Country, oSourceDP.Exchange, oSourceDP.SymbolType, oSourceDP.TickSize, oSourceDP.Period, oSourceDP.TradePeriodPC, Nothing, Nothing, Nothing, False)
                            CType(oSignals, CVotingSignals).DPLastBackTest = oDP
                        Else
                            oDP = CType(CType(oSignals, CVotingSignals).DPLastBackTest, CDP)
                        End If
                        ' Refreshes the snapshot with the full current price arrays, so the
                        ' comparison above always sees the data of the last run.
                        oDP.SetPriceArr(oSourceDP.NumRec, oSourceDP.ArrOpen, oSourceDP.ArrHigh, oSourceDP.ArrLow, oSourceDP.ArrClose, oSourceDP.ArrVolume, oSourceDP.ArrDate, oSourceDP.ArrOpenInt)

                    End If
                End If
                dLastEndRunDate = dNextEndRunDate
            Next

            ' The caller sees the first run date as the backtest end date, which marks where the
            ' walk-forward part begins.
            If dBTStartDate <> Date.MinValue Then tParams.tSettings.dBTEndDate = dBTStartDate
            If oSignals Is Nothing Then
                ' Guarantees a signals object with the tree's shape even when no date qualified or
                ' the run was cancelled.
                CreateEmptySignals(oTree, oSignals)
            End If
            goProcess.ProcessMajor = ""
        Finally
            ' The progress flags are reset even when a block throws, which also clears any cancel
            ' request.
            goProcess.ProcessIsDone = True
            goProcess.ProcessIsCanceled = False
        End Try

    End Sub

    ''' <summary>
    ''' Recursive core of the analysis. Optimization passes visit the blocks bottom-up and analyse
    ''' only those that are trainable or globally optimizable, without signals. Every other pass
    ''' builds a CVotingSignals per node and analyses the children first. The node's block then
    ''' analyses data that its own symbol or timeframe may have switched, and ConvertData maps the
    ''' signals back to the caller's series.
    ''' </summary>
    Private Sub AnalyzeTree(ByVal oTree As CVotingTree, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByRef oSignals As CVotingSignalsBase)
        Dim nIndex As Integer
        Dim oChildSignals As CVotingSignalsBase = Nothing
        Dim anNewScoreLong() As Short = Nothing, anNewScoreShort() As Short = Nothing

        goProcess.DoEvents(False)
        If oTree.moBlock Is Nothing Then Exit Sub
        ' These are the SP rating, global, PB value and channel length passes.
        If tParams.tSettings.nPass = enuNeuralNetworkPass.GettingSPRating Or tParams.tSettings.nPass = enuNeuralNetworkPass.OptimizingGlobally Or tParams.tSettings.nPass = enuNeuralNetworkPass.OptimizingPBValue Or tParams.tSettings.nPass = enuNeuralNetworkPass.ValuingChannelLength Then
            For nIndex = 0 To oTree.maoTree.Length - 1
                AnalyzeTree(oTree.maoTree(nIndex), tParams, tParams, oChildSignals)
            Next nIndex

            If oTree.moBlock.Trainable() <> enuAITrain.AINotSupported OrElse oTree.moBlock.GloballyOptimizable() <> enuAITrain.AINotSupported Then
                Dim oWalkForward As CallaRo.IOTWalkForward
                Dim oDPWF As CallaRo.CNSDPBase

                ' For SP rating with data present, the block gets the full walk-forward series
                ' from a late-bound object created with CreateObject.
                If tParams.tSettings.nPass = enuNeuralNetworkPass.GettingSPRating AndAlso tParams.oDP IsNot Nothing Then
                    oWalkForward = CreateObject("NS.CCtrlWalkforward", "")
                    oDPWF = oWalkForward.GetDP(tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
                    tParams.oDP = oDPWF
                    tParams.nNumRec = oDPWF.NumRec
                End If
                ' No result or signals are passed, so these passes only train or optimize the
                ' block.
                oTree.moBlock.Analyze(tParams.oDP, tParams.nPeriodicity, tParams.nCompression, tParams.nStartRec, tParams.nNumRec, tParams.bOptimize, tParams.tSettings, tParams.oSymbol, Nothing, Nothing, anNewScoreLong, anNewScoreShort)
            End If
        Else
            With oTree.moBlock
                ' One child slot per subtree, filled in index order below.
                oSignals = New CVotingSignals(.UniqueID, .HasVote, .HasTracks, .HasFilters, oTree.maoTree.Length)
            End With
            ' The first child's signals are copied into the node's own signals. For each later
            ' child, ConvertData converts its signals from the current tParams to tPrevParams and
            ' restores tParams from tPrevParams, and then bAnalyze is forced back on.
            For nIndex = 0 To oTree.maoTree.Length - 1
                AnalyzeTree(oTree.maoTree(nIndex), tParams, tPrevParams, oChildSignals)
                If nIndex > 0 Then
                    ConvertData(oChildSignals, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))
                    tParams.bAnalyze = True
                Else
                    'Cloning for the first child signals, merge in subsequent signals
                    oChildSignals.CopyTo(oSignals, True, True, True)
                End If
                oSignals.ChildSignals(nIndex) = oChildSignals
            Next nIndex

            ' Blocks with their own symbol or timeframe offset switch the data series before they
            ' analyse.
            If oTree.moBlock.Symbol.Trim.Length > 0 Or oTree.moBlock.Timeframe <> 0 Then

                ' Without advanced authorization, a symbol block returns here with its signals not
                ' analysed.
                If Not goSecurity.AuthorizedRunAdvancedStrategies Then
                    If oTree.moBlock.Symbol.Trim.Length > 0 Then
                        Exit Sub
                    ElseIf oTree.moBlock.Timeframe <> 0 Then
                        'Only prevent Timeframe Blocks above System Testing from being turned off
                        If Not TypeOf oTree.moBlock Is CBlockSystemTesting Then Exit Sub
                    End If
                End If
                ' The node's own signals, so far holding child results, are converted back first.
                ' ConvertData then resets tParams to tPrevParams, so the adjustments below start
                ' from the caller's series.
                ConvertData(oSignals, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))

                If oTree.moBlock.Symbol.Trim.Length > 0 Then
                    ' A symbol block switches symbol first and then applies its timeframe to the
                    ' new series. AndAlso skips the timeframe step when the symbol cannot be
                    ' loaded, and a False result leads to the neutral vote line below.
                    tParams.bAnalyze = AdjustSymbol(oTree, tPrevParams, tParams) AndAlso AdjustTimeframe(oTree, tParams, tParams)
                Else
                    tParams.bAnalyze = AdjustTimeframe(oTree, tPrevParams, tParams)
                End If
            End If

            If Not tParams.bAnalyze Then
                'create a dummy vote line with just a neutral score
                oSignals.SetVoteLine(tParams.nPeriodicity, tParams.nCompression, tParams.oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                ' The signals are labelled with the symbol of the series actually analysed, which
                ' may be the switched one.
                oSignals.SetSymbol(tParams.oDP.Symbol)
                oSignals.SetCountry(tParams.oDP.Country)
                oSignals.SetExchange(tParams.oDP.Exchange)
                oSignals.SetSymbolType(tParams.oDP.SymbolType)
                ' When AdjustSymbol switched symbols it already fetched the result for the new
                ' series, so it is not fetched again here.
                If Not tParams.bSymbolChanged Then
                    tParams.oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
                End If
                ' Aligned confirmations need the extra child series built before the block
                ' analyses.
                If TypeOf oTree.moBlock Is CBlockClassicConfirmation Then
                    If CType(oTree.moBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.AlignSignalTimestamps Then
                        PrepareAlignedDPs(oTree, tParams, CType(tParams.oDP, CDP), tParams.nPeriodicity, tParams.nCompression, oSignals)
                    End If
                End If
                ' The block receives the window from tParams, which AdjustTimeframe may have
                ' narrowed.
                oTree.moBlock.Analyze(tParams.oDP, tParams.nPeriodicity, tParams.nCompression, tParams.nStartRec, tParams.nNumRec, tParams.bOptimize, tParams.tSettings, tParams.oSymbol, tParams.oResult, oSignals, anNewScoreLong, anNewScoreShort)
                If Not tParams.bSymbolChanged Then 'Call is recursive - this frees memory
                    tParams.Dispose()
                End If
                ' Only the root block converts its signals here, after its own analysis.
                If oTree.moBlock.UniqueID = moTree.moBlock.UniqueID Then
                    ConvertData(oSignals, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the same shape of signals as AnalyzeTree without analysing anything: one object per
    ''' node, with the first child's content copied in and later children only linked.
    ''' </summary>
    Private Sub CreateEmptySignals(ByVal oTree As CVotingTree, ByRef oSignals As CVotingSignalsBase)
        Dim nIndex As Integer
        Dim oChildSignals As CVotingSignalsBase = Nothing

        If oTree.moBlock Is Nothing Then Exit Sub

        With oTree.moBlock
            oSignals = New CVotingSignals(.UniqueID, .HasVote, .HasTracks, .HasFilters, oTree.maoTree.Length)
        End With
        For nIndex = 0 To oTree.maoTree.Length - 1
            CreateEmptySignals(oTree.maoTree(nIndex), oChildSignals)
            If nIndex > 0 Then
            Else
                'Cloning for the first child signals, merge in subsequent signals
                oChildSignals.CopyTo(oSignals, True, True, True)
            End If
            oSignals.ChildSignals(nIndex) = oChildSignals
        Next nIndex


    End Sub

    ''' <summary>
    ''' Used when a confirmation block aligns signal timestamps. It finds the first child, from
    ''' index 1 on, whose subtree holds a positive timeframe that exists in the strategy's timeframe
    ''' list. It then builds an aligned series and child analysis at the date of each voted signal
    ''' that carries a sign.
    ''' </summary>
    Private Sub PrepareAlignedDPs(oTree As CVotingTree, tParams As TypeAnalyzeParams, oDP As CDP, nPeriodicity As enuPeriodicity, nCompression As Short,
                                  oSignals As CVotingSignalsBase)
        Dim anOffsets() As Integer = Nothing, nNumSignals As Integer, anPers() As Integer = Nothing
        Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tHigherTimeframe As CPeriod = Nothing
        Dim nIndex As Integer = -1

        'Only the first timeframe can be an aligned timeframe, get the right one
        If oTree.maoTree.Length < 2 Then Return
        For nIndex = 1 To oTree.maoTree.Length - 1
            ' ContainsHigherTimeFrameOnLeftSide resets tHigherTimeframe on every call. It is
            ' therefore set after the loop only when the loop stopped on a match, which keeps
            ' nIndex valid below.
            If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nIndex), mcolAllTimeframes, tPeriod, tHigherTimeframe) Then Exit For
        Next
        If tHigherTimeframe Is Nothing Then Return

        ' A node without voted signals in this timeframe needs no aligned series.
        nNumSignals = oSignals.VotedSignals(nPeriodicity, nCompression, anOffsets, anPers, Nothing, Nothing, Nothing)

        If nNumSignals = 0 Then Return
        For n = 0 To nNumSignals - 1
            ' Only signals with a sign get an aligned series, at the date of that signal's record.
            If SigSign(anOffsets(n)) <> enuSignalSigns.NoSignal Then
                CreateAlignedDPs(oTree.maoTree(nIndex), tParams, oDP, oSignals, oDP.Date(anPers(n)), tHigherTimeframe)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds an aligned series at the signal's date and analyses the child subtree on it. The
    ''' child signals are then converted back to the node's series, renamed with the aligned ID and
    ''' attached to oSignals. An offset that already holds aligned signals is skipped, so several
    ''' signals mapping to one aligned offset are analysed once.
    ''' </summary>
    Private Sub CreateAlignedDPs(oTree As CVotingTree, tParams As TypeAnalyzeParams, oDP As CDP, oSignals As CVotingSignalsBase, dAlignToDate As Date,
                                 oAlignPeriod As CPeriod)
        Dim oAlignedDP As CDP = Nothing
        Dim tChildSignals As CVotingSignalsBase = Nothing
        Dim tTempParams As TypeAnalyzeParams
        Dim sId As String = Nothing
        Dim nOffset As Integer, nSignalOffset As Integer

        ' sId and nSignalOffset come back from the offset calculation and identify this alignment
        ' in the signals.
        nOffset = CStrategyBlockUtils.CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nSignalOffset, sId)
        If CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nSignalOffset) Then Return

        ' Forces a fresh child series even when one exists for this offset.
        If CreateAlignedDP(oDP, nOffset, oAlignPeriod, False, True, oAlignedDP) = False Then Return

        tParams.oDP = oAlignedDP
        tParams.nStartRec = 0
        tParams.nNumRec = oAlignedDP.NumRec
        ' tTempParams keeps the aligned series as the previous params for AnalyzeTree. Afterwards
        ' it is pointed back at the original series, so ConvertData maps the aligned results onto
        ' it.
        tTempParams = tParams
        'A few blocks add a UniqueID to the child ID, the signals in a multi confirmation do the same
        'This is why we need this special hack:
        tParams.tSettings.nDynamicConfirmId = nOffset + 1 ' So that the allineid is always > 0
        ' Because nDynamicConfirmId is now non-zero, AdjustTimeframe leaves timeframe blocks
        ' inside this subtree on the aligned series instead of switching again.
        AnalyzeTree(oTree, tParams, tTempParams, tChildSignals)
        tTempParams.oDP = oDP
        tTempParams.nPeriodicity = oDP.Periodicity
        tTempParams.nCompression = oDP.Compression
        ' Aligned conversions always run with cheat-prevention.
        ConvertData(tChildSignals, tParams, tTempParams, True)
        CType(tChildSignals, CVotingSignals).SetUniqueId(sId)
        CType(tChildSignals, CVotingSignals).RenameTracks(oDP.Periodicity, oDP.Compression, sId)
        CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nSignalOffset, tChildSignals)
    End Sub

    ''' <summary>
    ''' Returns the child series of oDP for the period and offset and creates it when missing. With
    ''' bForceCreate an existing one is removed and rebuilt, and without it the existing one is
    ''' reused. Returns False for empty source data or when no series results.
    ''' </summary>
    Friend Shared Function CreateAlignedDP(oDP As CDP, nOffset As Integer, oAlignPeriod As CPeriod, bLabelUpperInterval As Boolean,
                                           bForceCreate As Boolean, ByRef oAlignedDP As CDP) As Boolean
        If oDP.NumRec = 0 Then Return False

        If oDP.TryGetChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, oAlignedDP) = False Then
            oAlignedDP = oDP.AddChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, bLabelUpperInterval)
        ElseIf bForceCreate Then
            oDP.RemoveChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset)
            oAlignedDP = oDP.AddChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, bLabelUpperInterval)
        End If

        If oAlignedDP Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Finds the first block with a positive timeframe offset, depth-first, and turns that offset
    ''' into a period by adding it to oPeriod's index in the sorted list of all timeframes. Example:
    ''' with three timeframes and oPeriod at index 0, offset 2 picks index 2. Offset 3 is out of
    ''' range, and that branch reports False.
    ''' </summary>
    Friend Shared Function ContainsHigherTimeFrameOnLeftSide(oTree As CVotingTree, colAllTimeframes As SortedList, oPeriod As CPeriod, ByRef oHigherTimeframe As CPeriod) As Boolean
        Dim nIdx As Integer

        oHigherTimeframe = Nothing
        If oTree Is Nothing Then Return False

        ' A block with a positive offset ends the search on this branch, whether or not the target
        ' index is in range.
        If oTree.moBlock.Timeframe > 0 Then
            nIdx = colAllTimeframes.IndexOfKey(oPeriod) + oTree.moBlock.Timeframe
            If nIdx < 0 Or nIdx >= colAllTimeframes.Count Then
                'timeframe not available in range -> will not create confirmations
                Return False
            End If
            oHigherTimeframe = CType(colAllTimeframes.GetByIndex(nIdx), CPeriod)
            Return True
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nIndex), colAllTimeframes, oPeriod, oHigherTimeframe) Then
                    Return True
                End If
            Next
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks only the subtree rooted at the block with the given UniqueID; an unknown ID gives
    ''' False.
    ''' </summary>
    Friend Shared Function ContainsHigherTimeFrameOnLeftSide(oTree As CVotingTree, sBlockUniqueId As String) As Boolean
        Dim oSubTree As CVotingTree = GetVotingTreeForBlock(oTree, sBlockUniqueId)

        If oSubTree Is Nothing Then Return False
        Return ContainsHigherTimeFrameOnLeftSide(oSubTree)
    End Function

    ''' <summary>
    ''' Checks offsets only: True for any positive Timeframe in the subtree, without consulting the
    ''' timeframe list.
    ''' </summary>
    Friend Shared Function ContainsHigherTimeFrameOnLeftSide(oTree As CVotingTree) As Boolean
        If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then Return False

        If oTree.moBlock.Timeframe > 0 Then
            Return True
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nIndex)) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Pre-order search that returns the first node whose block has the given UniqueID.
    ''' </summary>
    Friend Shared Function GetVotingTreeForBlock(oTree As CVotingTree, sBlockUniqueId As String) As CVotingTree
        Dim oResult As CVotingTree

        If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then Return Nothing

        If oTree.moBlock.UniqueID = sBlockUniqueId Then
            Return oTree
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                oResult = GetVotingTreeForBlock(oTree.maoTree(nIndex), sBlockUniqueId)
                If Not oResult Is Nothing Then Return oResult
            Next
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Maps signals analysed on tParams back onto tPrevParams and then returns control to the
    ''' caller's params. With a time-based periodicity and equal params, nothing is converted,
    ''' disposed or restored.
    ''' </summary>
    Private Sub ConvertData(ByVal oSignals As CVotingSignalsBase, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByVal bPreventCheating As Boolean)
        If CPeriod.IsTimeBased(tParams.nPeriodicity) AndAlso tParams.Equals(tPrevParams) Then Exit Sub

        If tParams.bAnalyze And tPrevParams.bAnalyze Then ConvertSignals(oSignals, tParams, tPrevParams, bPreventCheating)

        ' Run and backtest end dates are written to the symbol only when this level switched
        ' symbol, analysed and ended up optimized.
        If tParams.bAnalyze And tParams.bSymbolChanged And tParams.tSettings.bOptimized Then
            tParams.oSymbol.BeginUpdate()
            tParams.oSymbol.SetDate("BTRunDate", True, CDate(Now))
            tParams.oSymbol.SetDate("BTEnd", True, tParams.tSettings.dBTEndDate)
            tParams.oSymbol.EndUpdate()
        End If

        ' Disposing frees the result, and the switched symbol if there was one, before tParams
        ' becomes a copy of tPrevParams.
        tParams.Dispose()
        tParams = tPrevParams
    End Sub

    ''' <summary>
    ''' Converts the tracks, vote line and filters present on the signals from tFrom's series to
    ''' tTo's, then does the same for every child.
    ''' </summary>
    Private Sub ConvertSignals(ByVal oSignals As CVotingSignalsBase, ByVal tFrom As TypeAnalyzeParams, ByVal tTo As TypeAnalyzeParams, bPreventCheating As Boolean)
        Dim nChildIndex As Integer
        Dim bUpwards As Boolean

        If Not tFrom.bAnalyze Or Not tTo.bAnalyze Then Exit Sub

        ' Upwards when tTo has a larger periodicity value, or the same periodicity with a larger
        ' compression. Example: compression 1 to compression 5 at the same periodicity is upwards.
        ' Filters are always converted with upwards False.
        bUpwards = CInt(tTo.oDP.Periodicity) > CInt(tFrom.oDP.Periodicity) OrElse tTo.oDP.Periodicity = tFrom.oDP.Periodicity AndAlso tTo.oDP.Compression > tFrom.oDP.Compression
        If oSignals.HasTracks Then
            oSignals.ConvertTracks(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, bPreventCheating, bUpwards, 0, 0)
        End If
        If oSignals.HasVote Then
            oSignals.ConvertVoteLine(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, tTo.oSymbol, tTo.tSettings.tCommissions, bPreventCheating, bUpwards, 0, 0)
        End If
        If oSignals.HasFilters Then
            oSignals.ConvertFilters(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, bPreventCheating, False)
        End If

        For nChildIndex = 0 To oSignals.NumChildSignals - 1
            ConvertSignals(oSignals.ChildSignals(nChildIndex), tFrom, tTo, bPreventCheating)
        Next

    End Sub

    ''' <summary>
    ''' Returns True only for classic confirmation blocks that use either alignment method; every
    ''' other block converts without cheat-prevention.
    ''' </summary>
    Private Function MustPreventCheating(oBlock As CStrategyBlockBase) As Boolean
        If TypeOf oBlock Is CBlockClassicConfirmation Then
            If CType(oBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.AlignSignalTimestamps OrElse
                    CType(oBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.AlignTimeframeIntervals Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Switches tParams to the block's symbol when it differs from the symbol in tPrevParams. It
    ''' resolves the confirmation symbol, loads that symbol's series in the same timeframe and
    ''' replaces the result. Returns False when the symbol, the data or the result cannot be
    ''' obtained. The same symbol, or no symbol, returns True with tParams unchanged.
    ''' </summary>
    Private Function AdjustSymbol(ByVal oTree As CVotingTree, ByRef tPrevParams As TypeAnalyzeParams, ByRef tParams As TypeAnalyzeParams) As Boolean
        Dim tSymbDef As CallaRo.tSymbol

        If oTree.moBlock Is Nothing Then
            Return False
        Else
            If oTree.moBlock.Symbol.Trim.Length > 0 Then
                'New symbol is and old symbol are not the same -> try to get the new symbol
                If tPrevParams.oSymbol.Symbol.CompareTo(oTree.moBlock.Symbol) <> 0 Then
                    ' The current symbol's identity is passed along when asking for the
                    ' confirmation symbol.
                    tSymbDef.sSymbol = tPrevParams.oSymbol.Symbol
                    tSymbDef.sCountry = tPrevParams.oSymbol.Country
                    tSymbDef.sExchange = tPrevParams.oSymbol.Exchange
                    tSymbDef.nSymbolType = tPrevParams.oSymbol.SymbolType
                    tParams.oSymbol = tPrevParams.oSymbol.GetConfirmSymbol(oTree.moBlock.Symbol, "", "", CType(-1, enuSymbolType), tSymbDef, True, "CStrategyMain.AdjustSymbol")
                    If tParams.oSymbol Is Nothing Then
                        Return False
                    Else
                        tPrevParams.bOptimize = tPrevParams.bOptimize
                        ' The previous level inherits the optimized flag, and the new level starts
                        ' unoptimized. Optimization is requested only when the symbol's last
                        ' BTRunDate is before the backtest end date.
                        tPrevParams.tSettings.bOptimized = tParams.tSettings.bOptimized
                        tParams.tSettings.dLastOptimized = tParams.oSymbol.GetDate("BTRunDate", True)
                        tParams.bOptimize = tParams.tSettings.dLastOptimized < tParams.tSettings.dBTEndDate
                        tParams.tSettings.bOptimized = False

                        ' Same periodicity and compression as the current level, but the whole
                        ' series of the new symbol.
                        tParams.oDP = tParams.oDP.GetDPEx(tParams.oSymbol.Symbol, tParams.oSymbol.Country, tParams.oSymbol.Exchange, tParams.oSymbol.SymbolType, tParams.nPeriodicity, tParams.nCompression)
                        If tParams.oDP Is Nothing Then Return False
                        tParams.nStartRec = 0
                        tParams.nNumRec = tParams.oDP.NumRec

                        ' The old result belongs to the previous symbol and is disposed before the
                        ' new one is fetched.
                        If Not tParams.oResult Is Nothing Then tParams.oResult.Dispose()
                        tParams.oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
                        If tParams.oResult Is Nothing Then Return False

                        tParams.bSymbolChanged = True
                    End If
                End If
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Applies a block's timeframe offset by replacing tParams.oDP and converting the record window
    ''' to the new series. Example: start 100 with 50 records ends at 149. If those records map to
    ''' 20 and 29, the new window is start 20 with 10 records.
    ''' </summary>
    Private Function AdjustTimeframe(ByVal oTree As CVotingTree, ByVal tPrevParams As TypeAnalyzeParams, ByRef tParams As TypeAnalyzeParams) As Boolean
        Dim nStartRec As Integer, nEndRec As Integer
        Dim tTFDef As CPeriod

        If oTree.moBlock Is Nothing Then
            Return False
        Else
            ' Inside an aligned confirmation, where nDynamicConfirmId is non-zero, the series is
            ' left as it is.
            If oTree.moBlock.Timeframe <> 0 AndAlso tParams.tSettings.nDynamicConfirmId = 0 Then
                tTFDef = New CPeriod(tPrevParams.nPeriodicity, tPrevParams.nCompression)
                ' Returns False when no series exists for the requested offset, which turns
                ' analysis off for this node.
                If Not CStrategyBlockUtils.AdjustTimeFrame(tPrevParams.oDP, mcolAllTimeframes, oTree.moBlock.Timeframe, tTFDef, tParams.oDP) Then Return False
                nStartRec = CStrategyBlockUtils.ConvertRecord(tPrevParams.oDP, tParams.oDP, tParams.nStartRec, False, False)
                If nStartRec < 0 Then nStartRec = 0
                nEndRec = CStrategyBlockUtils.ConvertRecord(tPrevParams.oDP, tParams.oDP, tParams.nStartRec + tParams.nNumRec - 1, False, False)
                tParams.nStartRec = nStartRec
                tParams.nNumRec = nEndRec - nStartRec + 1
                ' A window that turns negative or runs past the end of the new series is cut to
                ' zero records.
                If tParams.nNumRec < 0 OrElse tParams.nStartRec + tParams.nNumRec > tParams.oDP.NumRec Then tParams.nNumRec = 0
                tParams.bTimeframeChanged = True
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Pre-order search like GetVotingTreeForBlock, except that a root without a block returns
    ''' Nothing.
    ''' </summary>
    Private Function GetVotingTree(ByVal oTree As CVotingTree, ByVal sUniqueId As String) As CVotingTree
        Dim nIndex As Integer
        Dim oVotingTree As CVotingTree = Nothing

        If oTree.moBlock Is Nothing Then
            Return Nothing
        ElseIf oTree.moBlock.UniqueID = sUniqueId Then
            Return oTree
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                oVotingTree = GetVotingTree(oTree.maoTree(nIndex), sUniqueId)
                If Not oVotingTree Is Nothing Then Exit For
            Next
            Return oVotingTree
        End If

    End Function

    Public Function GetVotingTree() As CVotingTree
        Return moTree
    End Function

    ''' <summary>
    ''' Children are plotted before their parent. Each block gets a result fetched for its own
    ''' UniqueID, disposed right after plotting.
    ''' </summary>
    Private Sub PlotTree(ByVal oTree As CVotingTree, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim n As Integer

        If oTree.moBlock Is Nothing Then Exit Sub

        For n = 0 To oTree.maoTree.Length - 1
            PlotTree(oTree.maoTree(n), sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        Next n

        oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        oTree.moBlock.Plot(oTree.moBlock.UniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        oResult.Dispose()
    End Sub

    ''' <summary>
    ''' Same post-order walk as PlotTree, collecting current stops from each block.
    ''' </summary>
    Private Sub CurrentStopsTree(ByVal oTree As CVotingTree, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim n As Integer

        If oTree.moBlock Is Nothing Then Exit Sub

        For n = 0 To oTree.maoTree.Length - 1
            CurrentStopsTree(oTree.maoTree(n), oDP, oSignals, oResult, tSettings, oStopInfo)
        Next n

        oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        oTree.moBlock.GetCurrentStops(oTree.moBlock.UniqueID, oDP, oSignals, oResult, tSettings, oStopInfo)
        oResult.Dispose()
    End Sub

    ''' <summary>
    ''' Running maximum over the subtree; a node without a block ends that branch.
    ''' </summary>
    Private Shared Function GetMaxSettingsDate(ByVal oTree As CVotingTree, ByVal dMaxDate As Date) As Date
        Dim n As Integer
        If oTree.moBlock Is Nothing Then Return dMaxDate

        If oTree.moBlock.SettingsDate > dMaxDate Then dMaxDate = oTree.moBlock.SettingsDate
        For n = 0 To oTree.maoTree.Length - 1
            dMaxDate = GetMaxSettingsDate(oTree.maoTree(n), dMaxDate)
        Next n
        Return dMaxDate
    End Function

    Private Shared Function GetMaxSettingsDateFromDB(ByVal oTree As CVotingTree, ByVal sStrategyPath As String, ByVal sPassword As String, ByVal oDB As DAO.Database, ByVal dMaxDate As Date) As Date
        Dim n As Integer
        Dim dBlockSettingsDate As Date

        If oTree.moBlock Is Nothing Then Return dMaxDate

        ' A block without a settings table counts with a fixed early default date, so it does not
        ' raise the maximum.
        If Not modDBUtils.DAOTableExists(oDB, oTree.moBlock.UniqueID) Then
            dBlockSettingsDate = #1/1/1970#
        Else
            Using oIni As New CIni(sStrategyPath, oTree.moBlock.UniqueID, sPassword, oDB)
                dBlockSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
            End Using
        End If
        If dBlockSettingsDate > dMaxDate Then dMaxDate = dBlockSettingsDate
        For n = 0 To oTree.maoTree.Length - 1
            dMaxDate = GetMaxSettingsDateFromDB(oTree.maoTree(n), sStrategyPath, sPassword, oDB, dMaxDate)
        Next n
        Return dMaxDate
    End Function

    ''' <summary>
    ''' Union of the user data filter names of all GA blocks, in the order first seen; duplicates
    ''' are removed by exact match.
    ''' </summary>
    Public Function GetGAUserFilterNames() As List(Of String)
        Dim colListGASignals As List(Of CBlockGASignals) = GetGASignalsBlocks()
        Dim listNames As New List(Of String)()

        For Each oBlock In colListGASignals
            For Each oFilterName In oBlock.UserDataFilters
                If Not listNames.Contains(oFilterName) Then
                    listNames.Add(oFilterName)
                End If
            Next
        Next

        Return listNames
    End Function

    ''' <summary>
    ''' Deletes the settings of blocks that are in the previous tree but not anywhere in the new
    ''' one, matched by UniqueID. Children are visited whether or not their parent survived.
    ''' </summary>
    Private Sub CleanupSettings(ByVal oPreviousTree As CVotingTree, ByVal oNewTree As CVotingTree, ByVal sPath As String)
        Dim n As Integer

        If oNewTree Is Nothing Then Exit Sub
        If oPreviousTree Is Nothing Then Exit Sub
        If oPreviousTree.moBlock Is Nothing Then Exit Sub
        If oNewTree.Exists(oPreviousTree.moBlock.UniqueID) Then
            For n = 0 To oPreviousTree.maoTree.Length - 1
                CleanupSettings(oPreviousTree.maoTree(n), oNewTree, sPath) 'Maybe a sub block has been put elsewhere
            Next
            Exit Sub
        End If

        oPreviousTree.moBlock.DeleteSettings(sPath) 'Remove the settings of the deleted block

        For n = 0 To oPreviousTree.maoTree.Length - 1
            CleanupSettings(oPreviousTree.maoTree(n), oNewTree, sPath)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the managers with one new primary manager on the shared results database and clears
    ''' its cache; the second manager is not created here.
    ''' </summary>
    Public Sub InitializeResultsDB(ByVal sResultsPath As String)
        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
        End If
        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
        End If
        If modUtility.goDBResults Is Nothing Then Return
        moResultsMgr = New PrilaVikStoreAPI.CResultsMgr(sResultsPath, msUniqueID, modUtility.goDBResults)
        moResultsMgr.ResetCache()

    End Sub
    ''' <summary>
    ''' Unlike Dispose, this also clears the references, so later null checks skip the managers.
    ''' </summary>
    Public Sub DisposeResultsDB()
        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
            moResultsMgr = Nothing
        End If
        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
            moResultsMgrDSS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Disposes the tree's blocks first, then both managers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeTree(moTree)
        If moResultsMgr IsNot Nothing Then moResultsMgr.Dispose()
        If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.Dispose()
    End Sub

    Private Sub DisposeTree(ByVal oTree As CVotingTree)
        Dim n As Integer

        If oTree Is Nothing Then Exit Sub
        If oTree.moBlock Is Nothing Then Exit Sub

        ' Blocks that do not implement IDisposable are skipped, but their children are still
        ' visited.
        If TypeOf oTree.moBlock Is IDisposable Then
            CType(oTree.moBlock, IDisposable).Dispose()
        End If

        For n = 0 To oTree.maoTree.Length - 1
            DisposeTree(oTree.maoTree(n))
        Next

    End Sub

    ''' <summary>
    ''' Turns every Market order into MarketOnOpen in the long and short plans of each trade plans
    ''' block, recursing through the whole tree. Other order types are left unchanged.
    ''' </summary>
    Friend Shared Sub ReplaceMarketOrdersWithMarketOnOpenOrders(oStrategyTree As CVotingTree)
        Dim tp As ITradePlanTemplate

        If TypeOf oStrategyTree.moBlock Is CBlockTradePlans Then
            tp = CType(oStrategyTree.moBlock, CBlockTradePlans).TradePlanTemplate
            For Each [step] As ITradeStep In tp.LongPlan.Steps
                For Each cond As ITradeCondition In [step].Conditions
                    For Each order In cond.Orders
                        If order.OrderType = IOrder.enuOrderType.Market Then
                            order.OrderType = IOrder.enuOrderType.MarketOnOpen
                        End If
                    Next
                Next
            Next
            For Each [step] As ITradeStep In tp.ShortPlan.Steps
                For Each cond As ITradeCondition In [step].Conditions
                    For Each order In cond.Orders
                        If order.OrderType = IOrder.enuOrderType.Market Then
                            order.OrderType = IOrder.enuOrderType.MarketOnOpen
                        End If
                    Next
                Next
            Next

            ' The base template gets the same rewrite as the active template, so both stay
            ' consistent.
            tp = CType(oStrategyTree.moBlock, CBlockTradePlans).BaseTemplate
            For Each [step] As ITradeStep In tp.LongPlan.Steps
                For Each cond As ITradeCondition In [step].Conditions
                    For Each order In cond.Orders
                        If order.OrderType = IOrder.enuOrderType.Market Then
                            order.OrderType = IOrder.enuOrderType.MarketOnOpen
                        End If
                    Next
                Next
            Next
            For Each [step] As ITradeStep In tp.ShortPlan.Steps
                For Each cond As ITradeCondition In [step].Conditions
                    For Each order In cond.Orders
                        If order.OrderType = IOrder.enuOrderType.Market Then
                            order.OrderType = IOrder.enuOrderType.MarketOnOpen
                        End If
                    Next
                Next
            Next
        End If

        For n = 0 To oStrategyTree.maoTree.Length - 1
            ReplaceMarketOrdersWithMarketOnOpenOrders(oStrategyTree.maoTree(n))
        Next
    End Sub

    ''' <summary>
    ''' Copies the strategy file into the UploadedStrategies folder under the user application path
    ''' as the strategy name with an .ots extension. Any earlier copy is replaced, and the new path
    ''' is returned.
    ''' </summary>
    Friend Shared Function PrepareStrategyForUpload(sOrigStrategyPath As String, sStrategyName As String) As String
        Dim sFolderPath As String = modAppUtils.UserAppPath & "\UploadedStrategies"
        Dim sUploadStrategyPath = sFolderPath & "\" & sStrategyName & ".ots"

        If Not System.IO.Directory.Exists(sFolderPath) Then System.IO.Directory.CreateDirectory(sFolderPath)
        If System.IO.File.Exists(sUploadStrategyPath) Then System.IO.File.Delete(sUploadStrategyPath)

        System.IO.File.Copy(sOrigStrategyPath, sUploadStrategyPath)

        Return sUploadStrategyPath
    End Function

    ''' <summary>
    ''' Writes a single StrategyInfo element with all values as attributes, and Boolean flags become
    ''' 1 or 0. Name, Profile and StrategyFile all receive strategyName, while OriginalName is
    ''' strategyPath's file name without extension.
    ''' </summary>
    Friend Shared Function BuildStrategyInfoXML(strategyPath As String, strategyName As String, bATM As Boolean, sSystemType As String, sSystemDirection As String, dStartDate As Date, sSymbolListName As String, sSymbolListId As String,
                                                sSymbolListScript As String, bOptimized As Boolean, bMechanicalExits As Boolean, sSymbolsUsedInStrategyBlocks As String, bOmniFundsVBAStrategy As Boolean, sNotes As String, bUserShared As Boolean, bInternalOnly As Boolean) As String
        Dim stream As New System.IO.MemoryStream()
        Dim reader As System.IO.StreamReader = Nothing
        Dim writer As New Xml.XmlTextWriter(stream, System.Text.Encoding.UTF8)
        Dim sXML As String = Nothing

        writer.WriteStartElement("StrategyInfo")
        writer.WriteAttributeString("Name", strategyName)
        writer.WriteAttributeString("OriginalName", System.IO.Path.GetFileNameWithoutExtension(strategyPath))
        writer.WriteAttributeString("Profile", strategyName)
        writer.WriteAttributeString("SymbolList", sSymbolListName)
        writer.WriteAttributeString("SymbolListId", sSymbolListId)
        writer.WriteAttributeString("SymbolListScript", sSymbolListScript)
        writer.WriteAttributeString("DataStartDate", DateFormatToUS(dStartDate))
        writer.WriteAttributeString("StrategyFile", strategyName)
        writer.WriteAttributeString("SymbolsUsedInStrategyBlocks", sSymbolsUsedInStrategyBlocks)
        ' HeikinAshi only when that is the main periodicity; every other setting is reported as
        ' Daily.
        writer.WriteAttributeString("Periodicity", If(goGlobals.MainPeriodicity = enuPeriodicity.HeikinAshi, "HeikinAshi", "Daily"))
        writer.WriteAttributeString("Direction", sSystemDirection)
        writer.WriteAttributeString("Type", sSystemType)
        writer.WriteAttributeString("MechanicalExits", TIIf(bMechanicalExits, "1", "0"))
        writer.WriteAttributeString("Optimized", TIIf(bOptimized, "1", "0"))
        writer.WriteAttributeString("OmniFundsVBA", TIIf(bOmniFundsVBAStrategy, "1", "0"))
        writer.WriteAttributeString("Notes", sNotes)
        writer.WriteAttributeString("UserShared", TIIf(bUserShared, "1", "0"))
        writer.WriteAttributeString("ATM", TIIf(bATM, "1", "0"))
        writer.WriteAttributeString("Internal", TIIf(bInternalOnly, "1", "0"))
        writer.WriteEndElement()

        ' The writer must be flushed and the stream rewound before reading. No XML declaration is
        ' written, because WriteStartDocument is never called.
        writer.Flush()

        reader = New System.IO.StreamReader(stream)
        stream.Seek(0, System.IO.SeekOrigin.Begin)
        sXML = reader.ReadToEnd()

        writer.Close()
        reader.Dispose()

        Return sXML
    End Function

    ''' <summary>
    ''' Saves the tree and its blocks to another strategy file after setting every block to a single
    ''' daily timeframe with compression 1.
    ''' </summary>
    Friend Shared Sub SaveStrategyAs(ByVal oTree As CVotingTree, ByVal sStrategyPath As String)
        Dim anPeriodicity() As enuPeriodicity = {enuPeriodicity.Day_1}
        Dim anCompression() As Short = {1}

        For Each oStrategy As CStrategyBlockBase In oTree.GetStrategies().Values
            oStrategy.SetTimeFrames(CShort(anPeriodicity.Length), anPeriodicity, anCompression)
            oStrategy.SaveSettings(sStrategyPath, False)
        Next

        oTree.Save(sStrategyPath, "_VotingTree")
    End Sub

    ''' <summary>
    ''' Scans this strategy's script files for VBA indicator names and follows each indicator found
    ''' into its own script, so indirect uses are included.
    ''' </summary>
    Friend Function GetVBAIndicatorsUsedInScripts() As HashSet(Of String)
        Dim colIndicators As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim anScriptFiles As String()

        anScriptFiles = CALMEVIA.CIDE.GetScriptFilesForProject(enuVBACompileProject.Strategy, msUniqueID)
        If anScriptFiles.Length = 0 Then Return colIndicators

        For Each sFile In anScriptFiles
            AddIndicatorDependencies(sFile, colIndicators)
        Next

        Return colIndicators
    End Function
    ''' <summary>
    ''' Names are matched case-insensitively as substrings of the script text. The set also records
    ''' what has been visited: a name already collected is neither added nor scanned again, which
    ''' stops the recursion when indicators reference each other. An indicator without a known
    ''' script path is recorded but not followed.
    ''' </summary>
    Friend Shared Sub AddIndicatorDependencies(ByVal sScriptFile As String, ByVal colIndicators As HashSet(Of String))
        Dim sIndicatorName As String
        Dim sScriptContent As String = System.IO.File.ReadAllText(sScriptFile)
        Dim sIndicatorFile As String

        For Each sFullIndiName As String In gcolAllIndicators.Values
            If Not sFullIndiName.StartsWith("VBAIndicator.") Then Continue For

            sIndicatorName = sFullIndiName.Substring("VBAIndicator.".Length)
            If Not sScriptContent.IndexOf(sIndicatorName, 0, sScriptContent.Length, StringComparison.OrdinalIgnoreCase) >= 0 Then Continue For

            If colIndicators.Contains(sIndicatorName) Then Continue For
            colIndicators.Add(sIndicatorName)

            If gcolAllIndicatorsPath.ContainsKey("VBAIndicator." & sIndicatorName) Then
                sIndicatorFile = CStr(gcolAllIndicatorsPath("VBAIndicator." & sIndicatorName))
                AddIndicatorDependencies(sIndicatorFile, colIndicators)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does for VBA systems what GetVBAIndicatorsUsedInScripts does for indicators.
    ''' </summary>
    Friend Function GetVBASystemsUsedInScripts() As HashSet(Of String)
        Dim colSystems As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim anScriptFiles As String()

        anScriptFiles = CALMEVIA.CIDE.GetScriptFilesForProject(enuVBACompileProject.Strategy, msUniqueID)
        If anScriptFiles.Length = 0 Then Return colSystems

        For Each sFile In anScriptFiles
            AddSystemDependencies(sFile, colSystems)
        Next

        Return colSystems
    End Function
    ''' <summary>
    ''' Same substring matching and visited-set rule as AddIndicatorDependencies, applied to VBA
    ''' systems.
    ''' </summary>
    Private Sub AddSystemDependencies(ByVal sScriptFile As String, ByVal colSystems As HashSet(Of String))
        Dim sSystemName As String
        Dim sScriptContent As String = System.IO.File.ReadAllText(sScriptFile)
        Dim sSystemFile As String

        For Each sFullSystemName As String In gcolAllSystems.Values
            If Not sFullSystemName.StartsWith("VBASystem.") Then Continue For

            sSystemName = sFullSystemName.Substring("VBASystem.".Length)
            If Not sScriptContent.IndexOf(sSystemName, 0, sScriptContent.Length, StringComparison.OrdinalIgnoreCase) >= 0 Then Continue For

            If colSystems.Contains(sSystemName) Then Continue For
            colSystems.Add(sSystemName)

            If gcolAllSystemsPath.ContainsKey("VBASystem." & sSystemName) Then
                sSystemFile = CStr(gcolAllSystemsPath("VBASystem." & sSystemName))
                AddSystemDependencies(sSystemFile, colSystems)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects names of VBA systems and stops used anywhere in the tree. It takes systems and
    ''' stops of system testing blocks, systems of a classic confirmation's systems block, stops of
    ''' trade plan blocks, and GA input systems that match a known VBA system. Both sets are filled
    ''' in place and must not be Nothing.
    ''' </summary>
    Friend Sub GetStrategyObjects(ByVal oStrategyTree As CVotingTree, ByRef colSystems As HashSet(Of String), ByRef colStops As HashSet(Of String))
        Dim sSystemName As String
        Dim oTestingBlock As CBlockSystemTesting
        Dim oClassicConfirmation As CBlockClassicConfirmation
        Dim oTPBlock As CBlockTradePlans
        Dim oGASignals As CBlockGASignals

        If TypeOf oStrategyTree.moBlock Is CBlockSystemTesting Then
            oTestingBlock = CType(oStrategyTree.moBlock, CBlockSystemTesting)
            For Each sys In oTestingBlock.Systems
                If TypeOf sys Is CVBASystem AndAlso Not colSystems.Contains(sys.Name) Then
                    colSystems.Add(sys.Name)
                End If
            Next

            For Each [stop] In oTestingBlock.Stops
                If TypeOf [stop] Is CVBAStop AndAlso Not colStops.Contains([stop].Name) Then
                    colStops.Add([stop].Name)
                End If
            Next

        End If

        If TypeOf oStrategyTree.moBlock Is CBlockClassicConfirmation Then
            oClassicConfirmation = CType(oStrategyTree.moBlock, CBlockClassicConfirmation)
            For Each sys In oClassicConfirmation.SystemsBlock.Systems
                If TypeOf sys Is CVBASystem AndAlso Not colSystems.Contains(sys.Name) Then
                    colSystems.Add(sys.Name)
                End If
            Next

        End If

        If TypeOf oStrategyTree.moBlock Is CBlockTradePlans Then
            oTPBlock = CType(oStrategyTree.moBlock, CBlockTradePlans)
            For Each [stop] In oTPBlock.Stops
                If TypeOf [stop] Is CVBAStop AndAlso Not colStops.Contains([stop].Name) Then
                    colStops.Add([stop].Name)
                End If
            Next
        End If

        If TypeOf oStrategyTree.moBlock Is CBlockGASignals Then
            oGASignals = CType(oStrategyTree.moBlock, CBlockGASignals)

            For Each systemName In oGASignals.GetSystemsUsedInInputs()
                For Each sFullSystemName As String In gcolAllSystems.Values
                    If Not sFullSystemName.StartsWith("VBASystem.") Then Continue For

                    sSystemName = sFullSystemName.Substring("VBASystem.".Length)
                    ' GA inputs are compared case-insensitively, and the name is added in the
                    ' spelling of the known-systems list.
                    If String.Compare(systemName, sSystemName, True) = 0 AndAlso Not colSystems.Contains(sSystemName) Then
                        colSystems.Add(sSystemName)
                    End If
                Next
            Next
        End If

        For n = 0 To oStrategyTree.maoTree.Length - 1
            GetStrategyObjects(oStrategyTree.maoTree(n), colSystems, colStops)
        Next

    End Sub

    ''' <summary>
    ''' Makes an upload copy of the profile. It removes stale .txt and .otp files named after the
    ''' strategy, copies the profile as .otp, strips and tags the copy, then compacts it.
    ''' sUploadProfilePath returns the .otp path.
    ''' </summary>
    Friend Shared Sub PrepareProfileForUpload(ByVal sProfilePath As String, ByVal sStrategyName As String, ByVal sMethodName As String, ByVal sListToKeep As String, ByVal bExportSymbols As Boolean, ByVal bDeleteData As Boolean, ByRef sUploadProfilePath As String)

        Dim sFolderPath As String = modAppUtils.UserAppPath & "\UploadedStrategies"

        If Not System.IO.Directory.Exists(sFolderPath) Then System.IO.Directory.CreateDirectory(sFolderPath)
        sUploadProfilePath = sFolderPath & "\" & sStrategyName & ".txt"
        If System.IO.File.Exists(sUploadProfilePath) Then System.IO.File.Delete(sUploadProfilePath)

        sUploadProfilePath = sFolderPath & "\" & sStrategyName & ".otp"
        If System.IO.File.Exists(sUploadProfilePath) Then System.IO.File.Delete(sUploadProfilePath)

        System.IO.File.Copy(sProfilePath, sUploadProfilePath)

        SetupProfileForUpload(sUploadProfilePath, sMethodName, sListToKeep, bExportSymbols, bDeleteData)

        modDBUtils.DBCompact(sUploadProfilePath)

    End Sub

    Private Shared Sub SetupProfileForUpload(ByVal profilePath As String, ByVal sMethodName As String, ByVal sListToKeep As String, ByVal bExportSymbols As Boolean, ByVal bDeleteTables As Boolean)
        Dim sTable As String
        Dim oConn As CADOConnection = Nothing
        Dim oTableInfo As DataTable
        Dim sSQL As String

        ' A connection is opened only when a method, table deletion or symbol export is requested.
        ' The INI block at the end runs in every case.
        If bDeleteTables OrElse bExportSymbols OrElse sMethodName <> String.Empty Then
            oConn = New CADOConnection
            oConn.Open(CADOConnection.FormatDSNJET(profilePath))
        End If

        Try
            'Remove existing methods and add the method of the ots file
            If sMethodName <> String.Empty Then
                ' The method list is replaced by one enabled entry with a NULL definition, and the
                ' name is escaped with SQLFixup.
                oConn.ExecuteNonQuery("DELETE FROM [Simulation_Methods]")
                sSQL = String.Format("INSERT INTO [Simulation_Methods] ([Name],[Enabled],[Definition]) VALUES('{0}',1,NULL)", modDBUtils.SQLFixup(sMethodName))
                oConn.ExecuteNonQuery(sSQL)
            End If

            If bDeleteTables Then
                'remove data not required
                oTableInfo = oConn.Connection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                ' Every user table except Ini, PeriodSettings, _StrategyManager and FocusList is
                ' dropped; FocusList is trimmed next instead.
                For Each oRow As DataRow In oTableInfo.Rows
                    sTable = CStr(oRow("TABLE_NAME"))
                    If String.Compare(sTable, "Ini", True) = 0 OrElse
                        String.Compare(sTable, "PeriodSettings", True) = 0 OrElse
                        String.Compare(sTable, "_StrategyManager", True) = 0 OrElse
                        String.Compare(sTable, "FocusList", True) = 0 Then
                        'delete later with conditions
                        Continue For
                    End If
                    oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
                Next

                'remove symbols not required
                sSQL = String.Format("DELETE * FROM [FocusList] WHERE [StaticLists] NOT LIKE '*|{0}|*'", modDBUtils.SQLFixup(sListToKeep))
                ' The LIKE pattern expects list membership as |id| tokens, matched with *
                ' wildcards. Example: a row holding |3|7| is kept for list 7 and deleted for list
                ' 5.
                oConn.ExecuteNonQuery(sSQL)
            End If

            If bExportSymbols Then
                ' An OmniMarket profile exports only symbols of the active OmniScans list, and
                ' other profiles export every FocusList symbol. The text file goes next to the
                ' profile with the same base name, one symbol per line, sorted by symbol.
                If modUtilityMain.goProfile.ProfileType = CallaRo.enuProfileType.OmniMarket Then
                    sSQL = String.Format("SELECT [Symbol] FROM [FocusList] WHERE [StaticLists] LIKE '*|{0}|*' ORDER BY [Symbol]", SQLFixup(goProfileIni.LoadData("OmniScans", "ActiveList", "0")))
                Else
                    sSQL = String.Format("SELECT [Symbol] FROM [FocusList] ORDER BY [Symbol]")
                End If

                Using oTable As DataTable = oConn.GetDataTable(sSQL, "FocusList")
                    Using oTextWriter As New System.IO.StreamWriter(System.IO.Path.GetDirectoryName(profilePath) & "\\" & System.IO.Path.GetFileNameWithoutExtension(profilePath) & ".txt", False)
                        For Each oRow As System.Data.DataRow In oTable.Rows
                            oTextWriter.WriteLine(CStr(oRow("Symbol")))
                        Next
                    End Using
                End Using
            End If

        Finally
            ' The connection is closed even when a statement fails.
            If oConn IsNot Nothing Then oConn.Close()
        End Try

        ' Writes the main periodicity and compression into the copy's Global section, and records
        ' the default method when one was given.
        Using oIni As New CIni(profilePath, "Ini")
            Dim oPeriod As CPeriod = CProfile.GetPeriod(modUtilityMain.goGlobals.MainPeriodicity, modUtilityMain.goGlobals.MainCompression)

            oIni.SaveData("Global", "Period", oPeriod.ShortDescription)
            oIni.SaveData("Global", "Periodicity", CInt(goGlobals.MainPeriodicity))
            oIni.SaveData("Global", "Compression", CInt(goGlobals.MainCompression))

            If sMethodName <> String.Empty Then
                oIni.SaveData("ITS", "DefaultMethod", sMethodName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' True only when the tree is not optimized, uses no options, has at least one trade plans
    ''' block, has no order types beyond Market and MarketOnOpen, uses no timeframe confirmation and
    ''' has no partial exits. Mechanical exits are reported but not checked. Only bNoTradePlanBlock
    ''' and bMechnicalExits are seeded here; the other ByRef flags are ORed into, so callers pass
    ''' them in False.
    ''' </summary>
    Friend Shared Function CheckServerStrategyRequirements(oStrategyTree As CVotingTree, sSymbolsUsedInStrategyBlocks As System.Text.StringBuilder, ByRef bOptimized As Boolean, ByRef bMechnicalExits As Boolean, ByRef bUsesOptions As Boolean, ByRef bNoTradePlanBlock As Boolean, ByRef bHasOrdersNotSupported As Boolean, ByRef bUsesTimeframesConfirmation As Boolean, ByRef bUsesPartialExits As Boolean) As Boolean

        bNoTradePlanBlock = True
        bMechnicalExits = True

        GetStrategyInfo(oStrategyTree, bOptimized, bMechnicalExits, bUsesOptions, bNoTradePlanBlock, bHasOrdersNotSupported, bUsesTimeframesConfirmation, bUsesPartialExits, sSymbolsUsedInStrategyBlocks)

        Return bOptimized = False AndAlso bUsesOptions = False AndAlso bNoTradePlanBlock = False AndAlso bHasOrdersNotSupported = False AndAlso bUsesTimeframesConfirmation = False AndAlso bUsesPartialExits = False
    End Function

    ''' <summary>
    ''' Pre-order accumulation into the caller's flags. When a builder is given, each block symbol
    ''' is appended followed by a |.
    ''' </summary>
    Private Shared Sub GetStrategyInfo(oStrategyTree As CVotingTree, ByRef bOptimized As Boolean, ByRef bMechnicalExits As Boolean, ByRef bUsesOptions As Boolean, ByRef bNoTradeBlock As Boolean, ByRef bHasOrdersNotSupported As Boolean, ByRef bUsesTimeframesConfirmation As Boolean, ByRef bUsesPartialExits As Boolean, ByRef sSymbolsUsedInStrategyBlocks As System.Text.StringBuilder)

        ' Any block that needs optimization marks the whole strategy optimized, and any non-zero
        ' Timeframe counts as a timeframe confirmation.
        bOptimized = bOptimized Or Not oStrategyTree.moBlock.NoOptimization
        bMechnicalExits = bMechnicalExits And oStrategyTree.moBlock.MechanicalExits
        bUsesOptions = bUsesOptions Or oStrategyTree.moBlock.UsesOptions
        bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or oStrategyTree.moBlock.Timeframe <> 0

        If TypeOf oStrategyTree.moBlock Is CBlockFilter Then
            ' Filter and classic confirmation blocks also count their TimeframeEx and add their
            ' SymbolEx, on top of the Timeframe and Symbol checked for every block.
            bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or CType(oStrategyTree.moBlock, CBlockFilter).TimeframeEx <> 0
            If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
                If CType(oStrategyTree.moBlock, CBlockFilter).SymbolEx <> String.Empty Then
                    sSymbolsUsedInStrategyBlocks.Append(CType(oStrategyTree.moBlock, CBlockFilter).SymbolEx)
                    sSymbolsUsedInStrategyBlocks.Append("|")
                End If
            End If
        End If

        If TypeOf oStrategyTree.moBlock Is CBlockClassicConfirmation Then
            bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or CType(oStrategyTree.moBlock, CBlockClassicConfirmation).TimeframeEx <> 0
            If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
                If CType(oStrategyTree.moBlock, CBlockClassicConfirmation).SymbolEx <> String.Empty Then
                    sSymbolsUsedInStrategyBlocks.Append(CType(oStrategyTree.moBlock, CBlockClassicConfirmation).SymbolEx)
                    sSymbolsUsedInStrategyBlocks.Append("|")
                End If
            End If
        End If

        If TypeOf oStrategyTree.moBlock Is CBlockTradePlans Then
            bNoTradeBlock = False
            ' Any trade plans block clears the no-trade-plan flag; its orders are then checked for
            ' server support and partial exits.
            bHasOrdersNotSupported = bHasOrdersNotSupported OrElse TradePlanHasOrdersNotSuportedOnServer(CType(oStrategyTree.moBlock, CBlockTradePlans))
            bUsesPartialExits = bUsesPartialExits OrElse TradePlanUsesPartialExits(CType(oStrategyTree.moBlock, CBlockTradePlans))
        End If

        If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
            If oStrategyTree.moBlock.Symbol <> String.Empty Then
                sSymbolsUsedInStrategyBlocks.Append(oStrategyTree.moBlock.Symbol)
                sSymbolsUsedInStrategyBlocks.Append("|")
            End If
        End If

        For n = 0 To oStrategyTree.maoTree.Length - 1
            GetStrategyInfo(oStrategyTree.maoTree(n), bOptimized, bMechnicalExits, bUsesOptions, bNoTradeBlock, bHasOrdersNotSupported, bUsesTimeframesConfirmation, bUsesPartialExits, sSymbolsUsedInStrategyBlocks)
        Next
    End Sub

    ''' <summary>
    ''' Checks only TradePlanTemplate, long plan first, and returns at the first order type other
    ''' than Market or MarketOnOpen.
    ''' </summary>
    Private Shared Function TradePlanHasOrdersNotSuportedOnServer(oTradePlan As CBlockTradePlans) As Boolean

        For Each [step] As ITradeStep In oTradePlan.TradePlanTemplate.LongPlan.Steps
            For Each cond As ITradeCondition In [step].Conditions
                For Each order In cond.Orders
                    If order.OrderType <> IOrder.enuOrderType.Market AndAlso order.OrderType <> IOrder.enuOrderType.MarketOnOpen Then
                        Return True
                    End If
                Next
            Next
        Next

        For Each [step] As ITradeStep In oTradePlan.TradePlanTemplate.ShortPlan.Steps
            For Each cond As ITradeCondition In [step].Conditions
                For Each order In cond.Orders
                    If order.OrderType <> IOrder.enuOrderType.Market AndAlso order.OrderType <> IOrder.enuOrderType.MarketOnOpen Then
                        Return True
                    End If
                Next
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Any order whose QuantityPercent is not 100, such as 50, counts as a partial exit; only
    ''' TradePlanTemplate is inspected.
    ''' </summary>
    Private Shared Function TradePlanUsesPartialExits(oTradePlan As CBlockTradePlans) As Boolean

        For Each [step] As ITradeStep In oTradePlan.TradePlanTemplate.LongPlan.Steps
            For Each cond As ITradeCondition In [step].Conditions
                For Each order In cond.Orders
                    If order.QuantityPercent <> 100 Then
                        Return True
                    End If
                Next
            Next
        Next

        For Each [step] As ITradeStep In oTradePlan.TradePlanTemplate.ShortPlan.Steps
            For Each cond As ITradeCondition In [step].Conditions
                For Each order In cond.Orders
                    If order.QuantityPercent <> 100 Then
                        Return True
                    End If
                Next
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Value type that bundles the data series, symbol, result and record window for one level of
    ''' the analysis. Assignment copies the fields, which lets AnalyzeTree keep the caller's level
    ''' in tPrevParams and restore it. oDP, oSymbol and oResult remain shared references, so
    ''' disposing either copy disposes the same objects.
    ''' </summary>
    Private Structure TypeAnalyzeParams
        Implements IDisposable

        Public oDP As CNSDPBase
        Public oSymbol As CallaRo.LandeBex
        Public oResult As CVotingResultBase
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        Public nStartRec As Integer
        Public nNumRec As Integer
        Public bOptimize As Boolean
        Public tSettings As CallaRo.TypeAnalyzeSettings
        ''' <summary>
        ''' False makes AnalyzeTree write a neutral vote line and makes ConvertSignals skip
        ''' conversion.
        ''' </summary>
        Public bAnalyze As Boolean
        Public bSymbolChanged As Boolean
        Public bTimeframeChanged As Boolean

        ''' <summary>
        ''' bAnalyze starts True; AdjustSymbol and AdjustTimeframe set the two changed flags later.
        ''' </summary>
        Public Sub New(ByVal oDP As CallaRo.CNSDPBase, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CVotingResultBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByVal tSettings As CallaRo.TypeAnalyzeSettings)
            Me.oDP = oDP
            Me.oSymbol = oSymbol
            Me.oResult = oResult
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nStartRec = nStartRec
            Me.nNumRec = nNumRec
            Me.bOptimize = bOptimize
            Me.tSettings = tSettings
            Me.bSymbolChanged = False
            Me.bTimeframeChanged = False
            Me.bAnalyze = True
        End Sub
        ''' <summary>
        ''' When either side is not analysing, the two are equal only if neither is analysing.
        ''' Otherwise the comparison covers the series identity (symbol, country, exchange, type,
        ''' periodicity and compression) plus the requested periodicity, compression and record
        ''' window. Results, settings and the symbol object are ignored.
        ''' </summary>
        Public Overloads Function Equals(ByVal tObj As Object) As Boolean
            If TypeOf tObj Is CStrategyMain.TypeAnalyzeParams Then
                With CType(tObj, CStrategyMain.TypeAnalyzeParams)
                    If Not (Me.bAnalyze And .bAnalyze) Then
                        Return Me.bAnalyze = .bAnalyze
                    Else
                        Return Me.oDP.Symbol = .oDP.Symbol And _
                        Me.oDP.Country = .oDP.Country And _
                        Me.oDP.Exchange = .oDP.Exchange And _
                        Me.oDP.SymbolType = .oDP.SymbolType And _
                        Me.oDP.Periodicity = .oDP.Periodicity And _
                        Me.oDP.Compression = .oDP.Compression And _
                        Me.nPeriodicity = .nPeriodicity And _
                        Me.nCompression = .nCompression And _
                        Me.nStartRec = .nStartRec And _
                        Me.nNumRec = .nNumRec
                    End If
                End With
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Frees the result, and frees the symbol only when AdjustSymbol loaded it for this level.
        ''' It then resets the flags so the value can serve as a fresh level.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Me.oResult Is Nothing Then
                Me.oResult.Dispose()
                Me.oResult = Nothing
            End If
            ' A symbol passed in by the caller is left alone, because bSymbolChanged is False for
            ' it.
            If Me.bSymbolChanged And Not Me.oSymbol Is Nothing Then
                Me.oSymbol.Dispose()
                Me.oSymbol = Nothing
            End If
            Me.bAnalyze = True
            Me.bSymbolChanged = False
        End Sub
    End Structure
End Class
