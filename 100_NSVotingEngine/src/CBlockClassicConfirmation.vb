' Combines a systems-testing block and a confirmation block into a single strategy block. Most
' interface members forward to both inner blocks, systems first, and merge their answers, and the
' UniqueID is pushed into both so they share one identity. Analyze is the core path. It may switch
' to another symbol's data and runs the systems block in the current, a replaced or a higher
' aligned timeframe. It then converts the resulting tracks back onto the caller's data and only
' then runs the confirmation block over the same signals collection. SetTimeFrames must run before
' Analyze, because the aligned-timeframe path looks periods up in the list it builds.
Option Strict Off
Option Explicit On 

Imports CallaRo
Imports PelviLix
Imports PelviLix.modAppUtils
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports dao
Imports System.Data.OleDb

''' <summary>
''' Serialized through ISerializable, which writes only the two inner blocks and the ID.
''' mbHigherTimeframesEnteringBlock is not written, so a deserialized instance has it False.
''' </summary>
<Serializable()> _
Public Class CBlockClassicConfirmation
    Inherits CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Inner block that holds and runs the systems. Its Timeframe, Symbol and
    ''' HigherTimeframesMethod drive the branches taken in Analyze and are copied into
    ''' moConfirmation.
    ''' </summary>
    Private moSystems As CBlockSystemTesting
    ''' <summary>
    ''' Inner block whose Analyze runs on the caller's original data, after the systems block has
    ''' written its tracks.
    ''' </summary>
    Private moConfirmation As CBlockConfirmation

    ''' <summary>
    ''' Only handed to the systems block's InitUI during editing; nothing else here reads it.
    ''' </summary>
    Private mbHigherTimeframesEnteringBlock As Boolean

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        moSystems = New CBlockSystemTesting(True)
        moConfirmation = New CBlockConfirmation
    End Sub
#End Region

#Region " Serialization routines "
    Protected Sub New(oData As Runtime.Serialization.SerializationInfo, oContext As Runtime.Serialization.StreamingContext)
        ' These keys must match the ones written in GetObjectData. The two inner blocks are read
        ' back, then the block's ID, which they share.
        moSystems = oData.GetValue("moSystems", GetType(CBlockSystemTesting))
        moConfirmation = oData.GetValue("moConfirmation", GetType(CBlockConfirmation))
        ' Must follow the two reads above. The UniqueID setter writes the ID into both inner
        ' blocks, which would still be Nothing otherwise.
        UniqueID = oData.GetString("msUniqueID")
    End Sub
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(oData As Runtime.Serialization.SerializationInfo, oContext As Runtime.Serialization.StreamingContext) Implements ISerializable.GetObjectData
        oData.AddValue("moSystems", moSystems, GetType(CBlockSystemTesting))
        oData.AddValue("moConfirmation", moConfirmation, GetType(CBlockConfirmation))
        ' Written from the field but read back through the property, so on load the ID also
        ' reaches both inner blocks.
        oData.AddValue("msUniqueID", msUniqueID)
    End Sub
#End Region

    ' Represents the inner block of systems
    Friend Function SystemsBlock() As CBlockSystemTesting
        Return moSystems
    End Function

#Region " IStrategyBlock Interface - General "
    Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
        Get
            ' Comes from the systems block alone; the confirmation block is not consulted.
            Return moSystems.GloballyOptimizable
        End Get
    End Property
    Public Overrides Function Name() As String
        Return "Confirm"
    End Function
    ''' <summary>
    ''' Setting the ID also sets it on both inner blocks, so all three report the same identity.
    ''' Analyze looks up the replacement result by moSystems.UniqueID.
    ''' </summary>
    Public Overrides Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
        Set(ByVal Value As String)
            msUniqueID = Value
            moSystems.UniqueID = Value
            moConfirmation.UniqueID = Value
        End Set
    End Property
    Public Overrides Function Description() As String
        ' The fixed translated text is used only when the systems block is absent.
        If moSystems IsNot Nothing Then
            Return moSystems.Description()
        Else
            Return TL("Confirms signals")
        End If
    End Function
    Public Overrides Function LongDescription() As String
        Return TL("Performs signal's confirmaton between different signals lines, that can be the same periodicity or different periodicities")
    End Function
    ''' <summary>
    ''' The outer block reports no symbol of its own. The systems block's symbol is exposed through
    ''' SymbolEx and is what Analyze uses to switch context.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property
    Friend ReadOnly Property SymbolEx() As String
        Get
            Return moSystems.Symbol
        End Get
    End Property
    ''' <summary>
    ''' The outer block always reports 0. The inner block's code from the list below is exposed
    ''' through TimeframeEx and drives Analyze.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            '-1. The system can specify aligning in lower periodicities -i.e. TestPeriodicity = Intraday -> lower timeframe = "Minutes",
            '    in that case define the startegy as a trend defined in the higher periodicity, which may change according to timeframe
            ' 0. no aligning, same periodicity
            ' 1. Filtering higher timeframe
            ' 2. Entering higher timeframes
            Return 0
        End Get
    End Property
    Friend ReadOnly Property TimeframeEx() As Integer
        Get
            Return moSystems.Timeframe
        End Get
    End Property
    ''' <summary>
    ''' Read from the confirmation block. Because of this, the IM_Ignore that Analyze forces into it
    ''' for timeframes of 0 or below changes what this property returns afterwards.
    ''' </summary>
    Public ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            Return moConfirmation.HigherTimeframesMethod
        End Get
    End Property
    Public Property HigherTimeframesEnteringBlock() As Boolean
        Get
            Return mbHigherTimeframesEnteringBlock
        End Get
        Set(ByVal value As Boolean)
            mbHigherTimeframesEnteringBlock = value
        End Set
    End Property
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return moConfirmation.AcceptsMultipleConnections
        End Get
    End Property
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            ' Or, not OrElse, so both inner properties are evaluated; true if either inner block
            ' has tracks. HasVote, HasFilters and Dirty below follow the same pattern.
            Return moSystems.HasTracks Or moConfirmation.HasTracks
        End Get
    End Property
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return moSystems.HasVote Or moConfirmation.HasVote
        End Get
    End Property
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return moSystems.HasFilters Or moConfirmation.HasFilters
        End Get
    End Property
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Return moSystems.Dirty Or moConfirmation.Dirty
        End Get
    End Property
    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            ' Compares the two dates as OLE Automation numbers and returns the later one. For
            ' example, if the confirmation settings were saved after the systems settings, the
            ' confirmation date is returned.
            Return Date.FromOADate(Math.Max(moSystems.SettingsDate.ToOADate(), moConfirmation.SettingsDate.ToOADate()))
        End Get
    End Property
#End Region

#Region " IStrategyBlock Interface - Load & Save "
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
        ' Both inner blocks load from the same paths and connections. The sync below comes after
        ' both loads, so the copied values are the last ones written.
        moSystems.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        moConfirmation.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)

        ' The confirmation block follows the systems block's higher-timeframe method. With a
        ' negative systems timeframe, its ToleranceAfter is forced to 0.
        moConfirmation.HigherTimeframesMethod = moSystems.HigherTimeframesMethod
        If moSystems.Timeframe < 0 Then moConfirmation.ToleranceAfter = 0
    End Sub
    ''' <summary>
    ''' Both inner blocks write to the same path. SetBlocks deletes that file first and then calls
    ''' this with bReSave True.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, bReSave As Boolean)
        moSystems.SaveSettings(sPath, bReSave)
        moConfirmation.SaveSettings(sPath, bReSave)
    End Sub
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        moSystems.DeleteSettings((sPath))
        moConfirmation.DeleteSettings(sPath)
    End Sub
#End Region

#Region " IStrategyBlock Interface - Configuration "
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' delAddBlock is not used; editing proceeds with Nothing for both delegates.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim frmBlock As New frmBlockClassicConfirmation
        Dim bOK As Boolean

        ' Stored on the block. The local delegate below is created only when this is set;
        ' otherwise both inner UIs receive Nothing.
        mdelAddParam = delAddParam

        frmBlock.BlockReadOnly = BlockReadOnly

        Dim athParameters As DelegateAddStrategyFinderParameter
        If mdelAddParam IsNot Nothing Then athParameters = New DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters)

        ' The same variables are passed to the systems block's InitUI and later to its
        ' GetValuesFromUI, pairing the two calls.
        Dim dtHoursDef As DataTable, dtHoursOrig As DataTable, dsOptimExcludes As DataSet, oBlocksIni As CIni
        moSystems.InitUI(frmBlock.ctlBlockSystemTesting1, sPath, True, mbHigherTimeframesEnteringBlock, athParameters, dtHoursDef, dtHoursOrig, dsOptimExcludes, oBlocksIni)
        ' Set before the confirmation UI is built so that UI sees the systems block's timeframe.
        moConfirmation.SignalsTimeframe = moSystems.Timeframe
        moConfirmation.InitUI(frmBlock.ctlBlockConfirmation1, athParameters)

        bOK = (frmBlock.ShowDialog() = Windows.Forms.DialogResult.OK)

        If bOK Then
            moSystems.GetValuesFromUI(frmBlock.ctlBlockSystemTesting1, dtHoursDef, dtHoursOrig, dsOptimExcludes, oBlocksIni)
            moConfirmation.GetValuesFromUI(frmBlock.ctlBlockConfirmation1)
            ' Re-synced after the dialog because the systems settings may have been changed in it.
            moConfirmation.HigherTimeframesMethod = moSystems.HigherTimeframesMethod
            moConfirmation.SignalsTimeframe = moSystems.Timeframe
        End If

        ' The form is disposed whether or not the user confirmed.
        frmBlock.Dispose()
        Return (bOK)
    End Function
#End Region

#Region " IStrategyBlock Interface - Training "
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod, nIndex As Integer

        ' Sorted with a CPeriod as comparer, and PrepareAlignedSignals steps through this order by
        ' index to find a higher period. A repeated period makes SortedList.Add throw.
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For nIndex = 0 To nNumPCs - 1
            oPeriod = New CPeriod(anPeriodicity.GetValue(nIndex), anCompression.GetValue(nIndex))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next

        moSystems.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        moConfirmation.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)

    End Sub
#End Region

#Region " IStrategyBlock Interface - Analyze "
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        moSystems.GetParameterList(colList)
        moConfirmation.GetParameterList(colList)
    End Sub
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        moSystems.SetParameters(colList, bResetTraining)
        moConfirmation.SetParameters(colList, bResetTraining)
    End Sub
    Public Overrides Sub SetBlocks( _
            ByVal sBaseStrategy As String, _
            ByVal asBaseUniqueID() As String, _
            ByVal asStrategy() As String, _
            ByVal asUniqueID() As String, _
            ByVal nIndex As Integer, _
            bSaveSettings As Boolean)
        ' Inner blocks are told not to save; the outer block saves once below, after both have
        ' their new blocks.
        moSystems.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)
        moConfirmation.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)

        If bSaveSettings Then
            Dim sSettingsPath As String
            ' The file is the base strategy's name with .ots in the Strategies folder under
            ' UserAppPath. The old copy is deleted before the full re-save.
            sSettingsPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            DeleteSettings(sSettingsPath)
            SaveSettings(sSettingsPath, True)
        End If
    End Sub
    Public Overrides Sub Plot( _
            ByVal sUniqueID As String, _
            ByVal sName As String, _
            ByVal oDP As CNSDPBase, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oDisplaySettings As INSDisplaySettings, _
            ByRef tSettings As TypeAnalyzeSettings)
        moSystems.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        moConfirmation.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
    End Sub
    Public Overrides Sub ClickVote( _
            ByVal nButton As Short, _
            ByVal nShift As Short, _
            ByVal sStrategyID As String, _
            ByVal sBlockID As String, _
            ByVal oDP As CNSDPBase, _
            ByVal oResult As CVotingResultBase, _
            ByVal oSignals As CVotingSignalsBase, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As LandeBex, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal lRec As Integer, _
            ByVal sStrategyPath As String)
        ' Other button and shift combinations do nothing.
        If nButton = 1 And nShift = 0 Then
            ' Left mouse click -> Show Assistant Window
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            ' Left mouse click + control -> Show Vote Probe Window
            DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec)
        End If
    End Sub
    Public Overrides Sub ClickTrack( _
            ByVal nButton As Short, _
            ByVal nShift As Short, _
            ByVal sUniqueID As String, _
            ByVal oDP As CNSDPBase, _
            ByVal oResult As CVotingResultBase, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal sName As String, _
            ByVal nType As enuTrackType)
        ' Track clicks go to the systems block only.
        moSystems.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
    End Sub
    Public Overrides Sub Analyze( _
            ByVal oDP As CNSDPBase, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase, _
            ByRef oSignals As CVotingSignalsBase, _
            ByRef anScoreLong() As Short, _
            ByRef anScoreShort() As Short)
        ' The Ex copies start equal to the arguments and are replaced below by another symbol's or
        ' timeframe's context. The originals are kept for ConvertTracks and for the final
        ' confirmation pass.
        Dim oDPEx As CNSDPBase = oDP
        Dim oSymbolEx As LandeBex = oSymbol
        Dim oResultEx As CVotingResultBase = oResult
        Dim tSettingsEx As TypeAnalyzeSettings = tSettings
        Dim bOptimizeEx As Boolean = bOptimize
        Dim nStartRecEx As Integer = nStartRec
        Dim nNumRecEx As Integer = nNumRec
        Dim oPeriod As CPeriod
        Dim bSetResult As Boolean, bDPReplaced As Boolean
        Dim udtSymbol As tSymbol
        Dim anSigID() As Integer, anRecID() As Integer, atSigInfo() As TypePatternSystemInfo, anSigScore() As Short, anSigSign() As Short

        ' If symbol specified, change context to tracked symbol
        If moSystems.Symbol.Trim.Length > 0 AndAlso oSymbol.Symbol.CompareTo(moSystems.Symbol) <> 0 Then
            ' The context switches only when the systems block names a non-blank symbol that
            ' differs from the analyzed one. The caller's symbol is described in udtSymbol for
            ' GetConfirmSymbol.
            udtSymbol.sSymbol = oSymbol.Symbol
            udtSymbol.sCountry = oSymbol.Country
            udtSymbol.sExchange = oSymbol.Exchange
            udtSymbol.nSymbolType = oSymbol.SymbolType
            oSymbolEx = oSymbol.GetConfirmSymbol(moSystems.Symbol, "", "", enuSymbolType.NSUnknown, udtSymbol, True, "CBlockClassicConfirmation.Analyze")
            If oSymbolEx Is Nothing Then Return  ' If the symbol cannot be found, nothing to do

            ' Now ignore bOptimize flag if the inner symbol has already been optimized
            tSettingsEx.dLastOptimized = oSymbolEx.GetDate("BTRunDate", True)
            ' A last run earlier than the caller's backtest end date gives True, and one on or
            ' after it gives False, whatever bOptimize was.
            bOptimizeEx = tSettingsEx.dLastOptimized < tSettings.dBTEndDate
            tSettingsEx.bOptimized = False

            oDPEx = oDP.GetDPEx(oSymbolEx.Symbol, oSymbolEx.Country, oSymbolEx.Exchange, _
                oSymbolEx.SymbolType, nPeriodicity, nCompression)
            ' With no data provider, or no records while systems are enabled, the current tracks
            ' and vote line are emptied and the method returns, so the confirmation block does not
            ' run.
            If oDPEx Is Nothing OrElse (oDPEx.NumRec = 0 AndAlso moSystems.HasSystemsEnabled) Then
                ' If there is no DP in lower periodicity, the block cannot generate valid signals
                oSymbolEx.Dispose()
                oSignals.ClearTracks(nPeriodicity, nCompression)
                oSignals.SetVoteLine(nPeriodicity, nCompression, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)

                Return

            Else
                ' If data present, proceed changing DP, symbol and results and launch the inner systems block
                nStartRecEx = 0
                ' The replacement data is analyzed over its whole range, from record 0 to its
                ' record count.
                nNumRecEx = oDPEx.NumRec
                ' The result is looked up under the systems block's ID for the replacement symbol.
                ' If none exists, the method leaves without touching oSignals.
                oResultEx = oResult.GetResult(moSystems.UniqueID, oDPEx.Symbol, oDPEx.Country, oDPEx.Exchange, oDPEx.SymbolType)
                If oResultEx Is Nothing Then
                    oSymbolEx.Dispose()
                    Return
                Else
                    ' Marks that oSymbolEx and oResultEx were obtained in this call, so tracks are
                    ' converted back to oDP and both objects are disposed further down.
                    bSetResult = True
                End If
            End If
        End If

        ' A positive systems timeframe with the filtering method takes the aligned-signals path.
        ' Every other case runs the systems block directly, on replaced data when the timeframe is
        ' not 0. oDPEx is passed where a CDP is expected, a narrowing checked at run time under
        ' Option Strict Off.
        oPeriod = New CPeriod(nPeriodicity, nCompression)
        ' Classic filters are filtering higher timeframe, all other cases, if present, are filtering current one

        ' If inner block's timeframe is higher and signals are treated as filtering
        If moSystems.Timeframe > 0 AndAlso HigherTimeframesMethod = enuHigherTimeframesMethod.IM_Filtering Then
            ' Find aligned signals in the higher timeframe defined for this block
            If Not PrepareAlignedSignals(moSystems.Timeframe, oDPEx, nPeriodicity, nCompression, _
                    oSignals, bOptimizeEx, tSettingsEx, oSymbolEx, oResultEx) Then
                ' If no aligned signals could be prepared, the current tracks are cleared and the
                ' confirmation block is skipped.
                oSignals.ClearTracks(nPeriodicity, nCompression)
                Return
            Else
                tSettings.bOptimized = tSettingsEx.bOptimized
            End If

        Else
            ' If inner block's timeframe is the same or 1, DP must be changed to internal periodicity
            If moSystems.Timeframe <> 0 Then
                ' Change current DP to higher time period
                If Not CStrategyBlockUtils.AdjustTimeFrame(oDPEx, mcolTimeframes, moSystems.Timeframe, oPeriod, oDPEx) Then
                    ' AdjustTimeFrame receives oDPEx as both input and output. On failure, the
                    ' current tracks are cleared and the method returns.
                    oSignals.ClearTracks(nPeriodicity, nCompression)
                    Return
                End If

                ' AndAlso binds tighter than OrElse, so this is the same test as the one after
                ' GetDPEx above.
                If oDPEx Is Nothing OrElse oDPEx.NumRec = 0 AndAlso moSystems.HasSystemsEnabled Then
                    ' If there is no DP in lower periodicity, the block cannot generate valid signals
                    oSignals.ClearTracks(nPeriodicity, nCompression)
                    oSignals.SetVoteLine(nPeriodicity, nCompression, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)

                    Return

                Else
                    ' If data present, then change start and end record
                    nStartRecEx = 0
                    nNumRecEx = oDPEx.NumRec

                    ' Marks that oDPEx is no longer oDP, so tracks must be converted back below.
                    bDPReplaced = True
                End If
            End If

            ' The systems block runs with the possibly switched symbol, result, data and optimize
            ' flag, writing into the caller's oSignals. For a timeframe of 0 or below, the
            ' confirmation method is then set to IM_Ignore. That value persists on moConfirmation
            ' and, through HigherTimeframesMethod, turns off the filtering checks later in this
            ' call.
            moSystems.Analyze(oDPEx, nPeriodicity, nCompression, nStartRecEx, nNumRecEx, bOptimizeEx, _
                tSettingsEx, oSymbolEx, oResultEx, oSignals, Nothing, Nothing)

            ' Manually force HigherTimeframesMethod = IM_Ignore
            If moSystems.Timeframe <= 0 Then _
                moConfirmation.HigherTimeframesMethod = enuHigherTimeframesMethod.IM_Ignore
        End If

        ' Conversion is needed whenever tracks were computed on data other than oDP. The first
        ' flag is True for filtering or entering methods and the second for a negative timeframe;
        ' the confirmation tolerances are passed through.
        If bSetResult Or bDPReplaced Then
            tSettings.bOptimized = tSettingsEx.bOptimized

            ' Convert all tracks to main DP
            oSignals.ConvertTracks(nPeriodicity, nCompression, oDPEx, oDP, _
                HigherTimeframesMethod = enuHigherTimeframesMethod.IM_Filtering OrElse _
                HigherTimeframesMethod = enuHigherTimeframesMethod.IM_Entering, _
                moSystems.Timeframe < 0, moConfirmation.ToleranceBefore, moConfirmation.ToleranceAfter)
        End If

        If bSetResult Then
            If tSettingsEx.bOptimized Then
                ' Set optimization date only if there have been optimized parameters
                oSymbolEx.BeginUpdate()
                ' Written only when optimization happened. BTRunDate is what the symbol-switch
                ' branch reads on the next call to decide bOptimizeEx.
                oSymbolEx.SetDate("BTRunDate", True, Now)
                oSymbolEx.SetDate("BTEnd", True, tSettingsEx.dBTEndDate)
                oSymbolEx.EndUpdate()
            End If

            ' Dispose the objects created
            oSymbolEx.Dispose()
            ' The symbol and result were obtained in this call, so they are disposed here; the
            ' caller's objects are untouched.
            oResultEx.Dispose()
        End If

        ' The confirmation block gets the caller's original data, range, flags, symbol and result.
        ' With a filtering method and a non-zero timeframe, the current periodicity's tracks are
        ' cleared afterwards, leaving the aligned signals stored apart.
        moConfirmation.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, _
            tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)

        ' Set non-relevant signals out of the analysis interval
        If HigherTimeframesMethod = enuHigherTimeframesMethod.IM_Filtering AndAlso moSystems.Timeframe <> 0 Then
            ' When analyzing a higher timeframe, clear current signals
            oSignals.ClearTracks(nPeriodicity, nCompression)
        End If
    End Sub
    ''' <summary>
    ''' Finds the period nTimeframe steps above the current one in mcolTimeframes and builds aligned
    ''' signals there for each voted signal with a non-zero sign. Returns False when the list is
    ''' missing, the index falls outside it, the period is not time based or is calculated, or there
    ''' are no voted signals.
    ''' </summary>
    Private Function PrepareAlignedSignals( _
            ByVal nTimeframe As Integer, _
            ByVal oDP As CDP, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase _
            ) As Boolean
        Dim oAlignPeriod As CPeriod, oPeriod As CPeriod
        Dim nIndex As Integer
        Dim anSignalID() As Integer, anRecordID() As Integer, nNumSignals As Integer

        oPeriod = New CPeriod(nPeriodicity, nCompression)

        ' SetTimeFrames must have run first.
        If mcolTimeframes Is Nothing Then Return False

        ' Offsets by position in sorted order. With three periods at indexes 0, 1 and 2 and the
        ' current one at index 0, nTimeframe 1 selects index 1, while nTimeframe 3 gives index 3
        ' and returns False.
        nIndex = mcolTimeframes.IndexOfKey(oPeriod) + nTimeframe
        If nIndex < 0 Or nIndex >= mcolTimeframes.Count Then Return False

        oAlignPeriod = mcolTimeframes.GetByIndex(nIndex)

        ' Only time based periodicities can be calculated on the fly
        If Not oAlignPeriod.TimeBased OrElse oAlignPeriod.Calculated Then Return False

        ' Only signal IDs and record IDs are needed; the other outputs are skipped with Nothing.
        nNumSignals = oSignals.VotedSignals(nPeriodicity, nCompression, anSignalID, anRecordID, Nothing, Nothing, Nothing)
        If nNumSignals = 0 Then Return False

        ' Aligned signals from an earlier call are discarded before rebuilding. oSignals must be a
        ' CVotingSignals for this cast to succeed.
        CType(oSignals, CVotingSignals).ClearAlignedSignals()
        For nIndex = 0 To nNumSignals - 1
            ' Zero-sign signals are skipped, and True is still returned if every signal was
            ' skipped.
            If modSignals.SigSign(anSignalID(nIndex)) <> 0 Then
                CreateAlignedSignals(oDP, oSignals, oDP.Date(anRecordID(nIndex)), oAlignPeriod, bOptimize, tSettings, oSymbol, oResult)
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Builds aligned data for the higher period at dAlignToDate and runs the systems block on it
    ''' into a fresh signals object. It then maps the tracks back to oDP and stores them in oSignals
    ''' under the confirm ID.
    ''' </summary>
    Private Sub CreateAlignedSignals( _
            ByVal oDP As CDP, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal dAlignToDate As Date, _
            ByVal oAlignPeriod As CPeriod, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase _
            )
        Dim oAlignDP As CDP, oSignalsEx As CVotingSignalsBase, sUniqueID As String
        Dim nConfirmOffset As Integer, nConfirmId As Integer

        ' Offset, confirm ID and unique ID all come from the date and the aligned period. Signals
        ' already stored for that confirm ID are not rebuilt, so signals mapping to the same
        ' confirm ID are processed once.
        nConfirmOffset = CStrategyBlockUtils.CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nConfirmId, sUniqueID)
        If CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nConfirmId) Then Return

        ' If the aligned data cannot be created, this signal is skipped silently.
        If Not CStrategyMain.CreateAlignedDP(oDP, nConfirmOffset, oAlignPeriod, False, True, oAlignDP) Then Return

        ' tSettings is ByRef, so this value stays in the caller's settings after the call.
        tSettings.nDynamicConfirmId = nConfirmOffset + 1

        ' A separate collection keeps these tracks apart from the current ones until they are
        ' renamed and attached. The systems block runs over the aligned data's whole range,
        ' labelled with oDP's periodicity and compression.
        oSignalsEx = New CVotingSignals(msUniqueID, False, True, False, 0)
        moSystems.Analyze(oAlignDP, oDP.Periodicity, oDP.Compression, 0, oAlignDP.NumRec, bOptimize, _
                tSettings, oSymbol, oResult, oSignalsEx, Nothing, Nothing)

        ' Convert all tracks to main DP
        oSignalsEx.ConvertTracks(oDP.Periodicity, oDP.Compression, oAlignDP, oDP, True, False, 0, 0)

        ' Set the unique id just known and adjust all other items in calculation
        CType(oSignalsEx, CVotingSignals).SetUniqueId(sUniqueID)
        ' The unique ID from CalcAlignedDateOffset is applied to the tracks, giving each aligned
        ' set its own name once attached.
        CType(oSignalsEx, CVotingSignals).RenameTracks(oDP.Periodicity, oDP.Compression, sUniqueID)

        ' Stored with the same period and confirm-ID key that ContainsAlignedSignals checks above.
        CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nConfirmId, oSignalsEx)
    End Sub
#End Region

#Region " IStrategyBlock Interface - FindStops "
    Public Overrides Function NoOptimization() As Boolean
        ' Only the systems block decides.
        Return moSystems.NoOptimization()
    End Function
#End Region

#Region " IStrategyBlock Interface - Declare "
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Notifications use the same text as Name, which is Confirm.
            Return Name()
        End Get
    End Property
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return enumNotifyPriority.SysGenReporting
        End Get
    End Property
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        ' Script deletions and changes are passed to both inner blocks, systems first.
        moSystems.VBAScriptDeleted(nType, sProgID)
        moConfirmation.VBAScriptDeleted(nType, sProgID)
    End Sub
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        moSystems.VBAScriptChanged(anType, asProgID)
        moConfirmation.VBAScriptChanged(anType, asProgID)
    End Sub
    Public Overrides Sub VBAScriptChangedFinalCall()
        moSystems.VBAScriptChangedFinalCall()
        moConfirmation.VBAScriptChangedFinalCall()
    End Sub
#End Region

#Region " Assistant "
    Private Sub DoAssistant()
    End Sub
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
        ' Records outside 0 to NumRec - 1 are ignored. The probe is shown only if nRec is at or
        ' after nStartRec as left by SetupVoteProbe, and the form is disposed in every case.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Return

        Dim oCtl As ctlBlockConfirmationProbe
        Dim frmProbe As New frmBlockClassicConfirmationProbe(oCtl)
        Dim nStartRec As Integer, nNumRec As Integer

        moConfirmation.SetupVoteProbe(oCtl, oSignals, dBTEndDate, oDP, nRec, nStartRec, nNumRec)

        If nRec >= nStartRec Then frmProbe.ShowDialog()
        frmProbe.Dispose()

    End Sub
#End Region

End Class
