' Keeps the registry of loaded local strategies, keyed by strategy file path, alongside a separate
' list of server strategy names, and exposes both through COM and the IStrategyManager interface.
' Enabled and analysis flags live in goProfileIni, while the settings date is written to the
' profile ini named by ProfilePath, so that property must be set before
' StrategyManagerSettingsDate is assigned (RemoveStrategy assigns it). Results come from two
' results managers, one for DSS and one not; ResetCache clears both and Reset disposes them.
' GetStrategiesInfo reads header info from every strategy file and caches it per path against the
' file's last write time.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports CallaRo
Imports NSEditor
Imports NSIndicators
Imports NSReporting
Imports PelviLix
Imports PrilaVikStoreAPI
Imports CALMEVIA

<ComClass("AA502EED-B4B1-4C2C-B78C-016B88E6FA47", "10D5E67E-6D81-466E-8980-10E935A9FDD3")> _
Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements PelviLix.IStrategyManager

#Region " Public Events "
    Public Event BestStrategyChanged As BestStrategyChangedEventHandler
    ''' <summary>
    ''' StrategyAdded is raised by AddStrategy only when the strategy is loaded, and by
    ''' AddServerStrategy with the name; StrategyRemoved carries the unique ID captured before the
    ''' strategy is disposed.
    ''' </summary>
    Public Event StrategyAdded As StrategyAddedEventHandler
    Public Event StrategyRemoved As StrategyRemovedEventHandler
#End Region

#Region "Private Variables"

#Region " Current Variables "
    ''' <summary>
    ''' Starts True in the constructor; in this class it is only stored and returned through
    ''' BoostPriority.
    ''' </summary>
    Private mbBoostPriority As Boolean

    ''' <summary>
    ''' Ini file that StrategyManagerSettingsDate writes its ConfigDate into; msProfileName is
    ''' derived from it by the ProfilePath setter.
    ''' </summary>
    Private msProfilePath As String

    Private msProfileName As String
#End Region

#Region " Result Variables "
    ''' <summary>
    ''' Serves GetResult when bDSS is True; the inherited moResultsMgr serves the other case.
    ''' </summary>
    Private moResultsMgrDSS As PrilaVikStoreAPI.CResultsMgr
#End Region

#Region " Strategy Collection Variables "
    'Strategies is a local variable for all the strategies 
    'Key: Path (typically with .ots extension), Item: CStrategy()
    Private mcolStrategies As SortedList
    ' All Server Strategies
    Private mcolServerStrategies As SortedList
    ''' <summary>
    ''' Per strategy file path, case-insensitive, holds the last parsed record and the file's last
    ''' write time so GetStrategiesInfo can skip unchanged files.
    ''' </summary>
    Private mcolStrategyInfoCache As Dictionary(Of String, CCachedStrategyInfo)
#End Region

    ''' <summary>
    ''' Sorted with a CPeriod instance acting as the comparer.
    ''' </summary>
    Private mcolPeriods As SortedList

#Region " Other Variables "
    Private mdChangedBackTest As Date

    ''' <summary>
    ''' Paired with mnNumSymbols as its count; Reset empties both together.
    ''' </summary>
    Private matSymbols() As tSymbol 'Collection of Symbols Used to Inmediately Trade Server Strategies
    Private mnNumSymbols As Integer

    'Constants

    ' neural network training settings
    Private Const INI_ITEM_DATE_TRAINING As String = "NeuralNetwork Training Date"

    Private Const INI_SECT_TODO As String = "To Do List" ' this part of the code is NOT being used anymore

    ' when testing period starts and ends, use this setting to know what's going on.
    Private Const INI_ITEM_DATE_TEST_PERIOD As String = "Test Period Date"

    Private mbLoadingStrategies As Boolean
    Private msBadSystemNames As String

    Private mbValidateStrategySystemsCalled As Boolean
    Private mbMarketState As Boolean
    Private msMarketStateSymbol As String
    Private moSWMarketState As CVBAFuncBool

#End Region

#End Region

#Region " Constructors & Destructors "
    ''' <summary>
    ''' Configures the inherited voting block as a signals source and the ranking block with no
    ''' default rate, filter or limit, both under the manager's own unique ID.
    ''' </summary>
    Public Sub New()
        msUniqueID = "_StrategyManager"
        moVote = New CBlockVoting
        moVote.SignalsSources = True
        moVote.UniqueID = msUniqueID
        moRanking = New CBlockSystemRanking
        moRanking.UniqueID = msUniqueID
        moRanking.DefaultRateBy = CBlockSystemRanking.enuSystemRate.enuNone
        moRanking.DefaultFilterBy = CBlockSystemRanking.enuSystemFilter.enuNone
        moRanking.DefaultLimitSystems = False


        ' Case-insensitive keys mean two paths differing only in letter case count as the same
        ' strategy, so the second AddStrategy throws as a duplicate.
        mcolStrategies = New SortedList(New CaseInsensitiveComparer, 10)
        mcolServerStrategies = New SortedList(New CaseInsensitiveComparer, 10)
        mcolStrategyInfoCache = New Dictionary(Of String, CCachedStrategyInfo)(StringComparer.OrdinalIgnoreCase)
        ' MinValue is the same value Reset restores; it stays in memory only until the setter is
        ' used.
        mdSettingsDate = DateTime.MinValue
        mcolPeriods = New SortedList(New CPeriod)

        mbBoostPriority = True
        mbValidateStrategySystemsCalled = False

        msBadSystemNames = ""

        ' Each new manager removes any bad-input log left in the user Logs folder.
        If File.Exists(UserAppPath() & "\Logs\badinput.log") Then
            File.Delete(UserAppPath() & "\Logs\badinput.log")
        End If
    End Sub
#End Region

#Region " Public Functions & Subroutines"

    ''' <summary>
    ''' Write-only; also keeps the file name without folder or extension, e.g.
    ''' "C:\Profiles\Default.ini" gives "Default".
    ''' </summary>
    Public WriteOnly Property ProfilePath() As String
        Set(ByVal Value As String)
            msProfilePath = Value
            msProfileName = Path.GetFileNameWithoutExtension(Value)
        End Set
    End Property

    ''' <summary>
    ''' Cascades to every loaded local strategy, then to whichever results managers exist; server
    ''' strategies hold no cache and are skipped.
    ''' </summary>
    Public Overrides Sub ResetCache()
        For Each oStrategy As CStrategyMain In mcolStrategies.Values
            oStrategy.ResetCache()
        Next

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.ResetCache()
        End If
        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.ResetCache()
        End If
    End Sub

    ''' <summary>
    ''' Disposes every local strategy and both results managers, so GetResult returns Nothing until
    ''' a manager is created again. The info cache and periods list are not cleared here.
    ''' </summary>
    Public Sub Reset() Implements PelviLix.IStrategyManager.Reset, _CStrategyManager.Reset
        For Each oStrategy As CStrategyMain In mcolStrategies.Values
            DirectCast(oStrategy, IDisposable).Dispose()
        Next

        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
            moResultsMgr = Nothing
        End If
        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
            moResultsMgrDSS = Nothing
        End If

        mcolStrategies.Clear()
        mcolServerStrategies.Clear()

        mdSettingsDate = DateTime.MinValue
        matSymbols = New tSymbol() {}
        mnNumSymbols = 0
    End Sub

#Region " Strategy Collection Methods "
    ''' <summary>
    ''' Convenience overload that loads without a DAO database or OLE DB connection.
    ''' </summary>
    Public Function AddStrategy(ByVal sPath As String, ByVal bLoad As Boolean) As CStrategyMain
        Return AddStrategy(sPath, Nothing, Nothing, bLoad)
    End Function

    ''' <summary>
    ''' The entry is stored in the collection before InitStrategy runs. With bLoad False the
    ''' strategy is registered uninitialised and no StrategyAdded event is raised.
    ''' </summary>
    Public Function AddStrategy(ByVal sPath As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection, ByVal bLoad As Boolean) As CStrategyMain
        Dim oStrategy As New CStrategyMain

        If mcolStrategies.Contains(sPath) Then
            Throw New Exception("AddStrategy: duplicate strategy - " & sPath)
        End If

        mcolStrategies.Add(sPath, oStrategy)

        If bLoad Then
            InitStrategy(oStrategy, sPath, oDB, oADOConn)
            RaiseEvent StrategyAdded(oStrategy.UniqueID)
        End If

        Return oStrategy
    End Function

    ''' <summary>
    ''' Name is used as both key and value, so ServerStrategy(index) returns the name itself.
    ''' </summary>
    Private Sub AddServerStrategy(ByVal sStrategyName As String)
        If mcolServerStrategies.Contains(sStrategyName) Then
            Throw New Exception("AddServerStrategy: duplicate strategy - " & sStrategyName)
        End If

        mcolServerStrategies.Add(sStrategyName, sStrategyName)
        RaiseEvent StrategyAdded(sStrategyName)
    End Sub

    ''' <summary>
    ''' Order matters: the unique ID is read before Dispose because it is needed afterwards for
    ''' deleting the VBA scripts and for the event. Disabling uses the file name without extension
    ''' as the key, and setting the settings date writes it to the profile ini.
    ''' </summary>
    Public Sub RemoveStrategy(ByVal sPath As String)
        If Not mcolStrategies.Contains(sPath) Then
            Throw New Exception("RemoveStrategy called with invalid strategy: " & sPath)
        End If

        Dim oStrategy As CStrategyMain = mcolStrategies(sPath)
        Dim sUniqueID As String = oStrategy.UniqueID
        DirectCast(oStrategy, IDisposable).Dispose()
        mcolStrategies.Remove(sPath)
        CIDE.DeleteProjectScripts(enuVBACompileProject.enuStrategyVBA, sUniqueID, Nothing)
        DisableStrategy(Path.GetFileNameWithoutExtension(sPath))

        StrategyManagerSettingsDate = Now
        RaiseEvent StrategyRemoved(sUniqueID)
    End Sub

    ''' <summary>
    ''' Works whether or not the strategy is loaded: unloads it if present, then removes its
    ''' timeframe section, the .ots file if Dir finds it, and its VBA project.
    ''' </summary>
    Public Sub DeleteStrategy(ByVal sStrategy As String)
        Dim sPath As String

        sPath = UserAppPath() & "\Strategies\" & sStrategy & ".ots"

        If StrategyLoaded(sStrategy) Then
            RemoveStrategy(sPath)
        End If

        goProfileIni.DeleteSection("TimeFrameEnabled_" & sStrategy)
        If Len(Dir(sPath, FileAttribute.Normal)) <> 0 Then
            Kill(sPath)
        End If

        CIDE.DeleteProject(enuVBACompileProject.enuStrategyVBA, sStrategy)
    End Sub

    ''' <summary>
    ''' Counts only local strategies, the same figure as NumLocalStrategies; server strategies are
    ''' not included.
    ''' </summary>
    Public Function NumStrategies() As Integer Implements PelviLix.IStrategyManager.NumStrategies, _
                                                            _CStrategyManager.NumStrategies
        Return mcolStrategies.Count
    End Function

    Public Function NumLocalStrategies() As Integer Implements PelviLix.IStrategyManager.NumLocalStrategies, _
                                                                    _CStrategyManager.NumLocalStrategies
        Return mcolStrategies.Count
    End Function

    Public Function NumServerStrategies() As Integer Implements PelviLix.IStrategyManager.NumServerStrategies, _
                                                                    _CStrategyManager.NumServerStrategies
        Return mcolServerStrategies.Count
    End Function

    ''' <summary>
    ''' Index is the position in path order, compared case-insensitively; an out-of-range index
    ''' throws from SortedList.
    ''' </summary>
    Public Function LocalStrategy(ByVal nIndex As Integer) As String Implements PelviLix.IStrategyManager.LocalStrategy, _
                                                                                _CStrategyManager.LocalStrategy
        Return DirectCast(mcolStrategies.GetByIndex(nIndex), CStrategyMain).UniqueID
    End Function

    Public Function ServerStrategy(ByVal nIndex As Integer) As String Implements PelviLix.IStrategyManager.ServerStrategy, _
                                                                                _CStrategyManager.ServerStrategy
        ' Returns names in case-insensitive name order.
        Return mcolServerStrategies.GetByIndex(nIndex)
    End Function

    Public Function Strategy(ByVal nIndex As Integer) As String Implements PelviLix.IStrategyManager.Strategy, _
                                                                            _CStrategyManager.Strategy
        Return DirectCast(mcolStrategies.GetByIndex(nIndex), CStrategyMain).UniqueID
    End Function

    ''' <summary>
    ''' Builds the standard Strategies folder path from the name, so it only finds strategies added
    ''' under exactly that path form; throws when not loaded.
    ''' </summary>
    Public Function Strategy(ByVal sStrategyName As String) As CStrategyMain
        Dim sStrategyPath As String

        sStrategyPath = UserAppPath() & "\Strategies\" & sStrategyName & ".ots"

        If Not mcolStrategies.Contains(sStrategyPath) Then
            Throw New Exception("Strategy called with invalid strategy: " & sStrategyPath)
        End If

        Return DirectCast(mcolStrategies(sStrategyPath), CStrategyMain)
    End Function

    ''' <summary>
    ''' Reads the flags from the strategy file; if that fails, GetStrategiesInfo refreshes the info
    ''' for all strategy files, then the file is read again and the mechanical flag is returned
    ''' whatever the second read reports.
    ''' </summary>
    Public Function IsMechanicalStrategy(ByVal sStrategyPath As String) As Boolean
        Dim oStrategiesIni As New CIni(sStrategyPath, "Ini")
        Dim atStrategyInfo() As TypeStrategyRecord = Nothing
        Dim bMechanical, bMultiSymbol, bPortfolioTest As Boolean

        If Not CStrategyMain.GetStrategyInfo(oStrategiesIni, bMechanical, bMultiSymbol, bPortfolioTest, False) Then
            Call GetStrategiesInfo(atStrategyInfo, False)
        End If
        oStrategiesIni.Dispose()

        oStrategiesIni = New CIni(sStrategyPath, "Ini")
        If Not CStrategyMain.GetStrategyInfo(oStrategiesIni, bMechanical, bMultiSymbol, bPortfolioTest, False) Then
        End If
        oStrategiesIni.Dispose()

        Return bMechanical
    End Function

    ''' <summary>
    ''' Same two-pass read as IsMechanicalStrategy, but the second read receives into bNonOptimized
    ''' the flag that the first read places in bMultiSymbol, and that value is returned.
    ''' </summary>
    Public Function IsNonOptimizedStrategy(ByVal sStrategyPath As String) As Boolean
        Dim oStrategiesIni As New CIni(sStrategyPath, "Ini")
        Dim atStrategyInfo() As TypeStrategyRecord = Nothing
        Dim bMechanical, bMultiSymbol, bPortfolioTest, bNonOptimized As Boolean

        If Not CStrategyMain.GetStrategyInfo(oStrategiesIni, bMechanical, bMultiSymbol, bPortfolioTest, False) Then
            Call GetStrategiesInfo(atStrategyInfo, False)
        End If
        oStrategiesIni.Dispose()

        oStrategiesIni = New CIni(sStrategyPath, "Ini")
        If Not CStrategyMain.GetStrategyInfo(oStrategiesIni, bMechanical, bNonOptimized, bPortfolioTest, False) Then
        End If
        oStrategiesIni.Dispose()

        Return bNonOptimized
    End Function

    ''' <summary>
    ''' Returns False for every name, regardless of what mcolServerStrategies holds.
    ''' </summary>
    Public Function IsServerStrategy(ByVal sStrategy As String) As Boolean Implements PelviLix.IStrategyManager.IsServerStrategy, _
                                                                                        _CStrategyManager.IsServerStrategy
        Return False
    End Function

    ''' <summary>
    ''' Looks up the strategy name in the profile's Strategies section; a missing entry counts as
    ''' disabled.
    ''' </summary>
    Public Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean Implements PelviLix.IStrategyManager.IsStrategyEnabled, _
                                                                                            _CStrategyManager.IsStrategyEnabled
        Return goProfileIni.LoadData("Strategies", sStrategy, False)
    End Function

    Public Sub EnableStrategy(ByVal sStrategy As String) Implements PelviLix.IStrategyManager.EnableStrategy, _
                                                                    _CStrategyManager.EnableStrategy
        goProfileIni.SaveData("Strategies", sStrategy, True)
    End Sub

    Public Sub DisableStrategy(ByVal sStrategy As String) Implements PelviLix.IStrategyManager.DisableStrategy, _
                                                                        _CStrategyManager.DisableStrategy
        goProfileIni.SaveData("Strategies", sStrategy, False)
    End Sub

    ''' <summary>
    ''' Local strategies are keyed by UniqueID and server strategies by name, both in the same
    ''' Strategies section that IsStrategyEnabled reads.
    ''' </summary>
    Public Sub DisableAllStrategies()
        Dim oStrategy As CStrategyMain
        Dim sSystem As String

        For Each oStrategy In mcolStrategies.Values
            goProfileIni.SaveData("Strategies", oStrategy.UniqueID, False)
        Next

        For Each sSystem In mcolServerStrategies.Values
            goProfileIni.SaveData("Strategies", sSystem, False)
        Next
    End Sub

    Public Sub EnableAnalysis(ByVal bEnable As Boolean)
        goProfileIni.SaveData("Analysis", "Enabled", bEnable)
    End Sub

    ''' <summary>
    ''' Analysis counts as enabled until a False value has been saved.
    ''' </summary>
    Public Function IsAnalysisEnabled() As Boolean
        Return goProfileIni.LoadData("Analysis", "Enabled", True)
    End Function

    Public Function StrategyLoaded(ByVal sStrategy As String) As Boolean Implements PelviLix.IStrategyManager.StrategyLoaded, _
                                                                                            _CStrategyManager.StrategyLoaded
        ' Same key construction as Strategy(name) and DeleteStrategy, so it matches only
        ' strategies added under the standard Strategies folder path.
        Return mcolStrategies.ContainsKey(UserAppPath() & "\Strategies\" & sStrategy & ".ots")
    End Function

    ''' <summary>
    ''' Throws on an unknown path rather than returning Nothing; the result is typed as the base
    ''' block.
    ''' </summary>
    Public Function GetStrategy(ByVal sPath As String) As CStrategyBlockBase
        Dim oStrategy As CStrategyMain

        If Not mcolStrategies.Contains(sPath) Then
            Throw New Exception("GetStrategy called with invalid strategy: " & sPath)
        End If
        oStrategy = mcolStrategies(sPath)
        Return oStrategy
    End Function

    ''' <summary>
    ''' Linear scan by unique ID using String.CompareTo, unlike the case-insensitive path lookups;
    ''' skips Nothing entries and returns Nothing when there is no match.
    ''' </summary>
    Public Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase Implements PelviLix.IStrategyManager.GetStrategyByUniqueId, _
                                                                                                        _CStrategyManager.GetStrategyByUniqueId
        For Each oStrategy As CStrategyMain In mcolStrategies.Values
            If oStrategy IsNot Nothing Then
                If oStrategy.UniqueID.CompareTo(sUniqueId) = 0 Then
                    Return oStrategy
                End If
            End If
        Next

        Return Nothing
    End Function
#End Region

#Region " Accessor Methods (VB6 Properties)"
    Public Property BoostPriority() As Boolean
        Get
            BoostPriority = mbBoostPriority
        End Get

        Set(ByVal bBoostPriority As Boolean)
            mbBoostPriority = bBoostPriority
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Asks each non-Nothing local strategy to reset its GA data.
    ''' </summary>
    Public Sub ResetGAData()
        For Each oStrategy As CStrategyMain In mcolStrategies.Values
            If oStrategy IsNot Nothing Then
                oStrategy.ResetGAData()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The getter returns only the in-memory value; the setter also persists it under
    ''' General/ConfigDate in the profile ini, which needs msProfilePath set.
    ''' </summary>
    Public Property StrategyManagerSettingsDate() As Date
        Get
            Return mdSettingsDate
        End Get
        Set(ByVal dSettingsDate As Date)
            Dim oIni As New CIni(msProfilePath, msUniqueID)

            mdSettingsDate = dSettingsDate
            oIni.SaveData("General", "ConfigDate", mdSettingsDate)

            oIni.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' Clears previous choices first, so the result is exactly the given pairs; both arrays need at
    ''' least nNumPCs elements, e.g. nNumPCs = 2 enables (anPeriodicity(0), anCompression(0)) and
    ''' (anPeriodicity(1), anCompression(1)).
    ''' </summary>
    Private Sub EnableStrategyTimeframes(ByVal oStrategy As CStrategyMain, ByVal bAll As Boolean, ByVal nNumPCs As Integer, _
                                            ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim i As Integer

        oStrategy.ClearEnabledTimeframes()
        oStrategy.AllTimeframes = bAll

        For i = 0 To nNumPCs - 1
            oStrategy.EnableTimeframe(anPeriodicity(i), anCompression(i))
        Next
    End Sub

    ''' <summary>
    ''' Removes the symbol's results from every local strategy and from whichever results managers
    ''' exist.
    ''' </summary>
    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        For Each oStrategy As CStrategyMain In mcolStrategies.Values
            oStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
        Next
        If moResultsMgr IsNot Nothing Then moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
        If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' Results are looked up under the manager's own unique ID, "_StrategyManager"; Nothing means
    ''' the chosen results manager has not been created.
    ''' </summary>
    Public Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bDSS As Boolean) As CVotingResultBase Implements PelviLix.IStrategyManager.GetResult, _
                                                                                                                                                                _CStrategyManager.GetResult
        If bDSS Then
            If moResultsMgrDSS Is Nothing Then Return Nothing
            Return moResultsMgrDSS.GetResult(msUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
        Else
            If moResultsMgr Is Nothing Then Return Nothing
            Return moResultsMgr.GetResult(msUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
        End If
    End Function

    ''' <summary>
    ''' Builds a fresh CVotingSignals from the reader on each call; no manager state is used.
    ''' </summary>
    Public Function GetSignals(ByVal oBinReader As BinaryReader, ByVal adActualDPDates() As Date, oConditionsMgr As CConditionManager) As CVotingSignalsBase Implements IStrategyManager.GetSignals, _CStrategyManager.GetSignals
        Return New CVotingSignals(oBinReader, adActualDPDates, oConditionsMgr)
    End Function


    ''' <summary>
    ''' Server count is fixed at 0, so the array holds local strategies only. Each file's last write
    ''' time (UTC) is compared with its cache entry: a match copies the cached record, otherwise the
    ''' file is re-read and the cache updated. E.g. with three files where only the second changed,
    ''' entries 0 and 2 come from the cache and entry 1 is re-read. With no files the array becomes
    ''' empty and 0 is returned.
    ''' </summary>
    Public Function GetStrategiesInfo(ByRef atStrategyInfo() As TypeStrategyRecord, ByVal bIncludeServerStrategies As Boolean) As Integer
        Dim nStrategy As Integer
        Dim nStrategies, nServerStrategies As Integer
        Dim asStrategyFilePaths() As String = Nothing
        Dim oCachedInfo As CCachedStrategyInfo = Nothing
        Dim dFileDate As Date

        nServerStrategies = 0

        Try
            'Local Strategies Info
            nStrategies = GetAllStrategyFilePaths(asStrategyFilePaths)
            ReDim atStrategyInfo(nStrategies + nServerStrategies - 1)

            For nStrategy = 0 To nStrategies - 1
                dFileDate = File.GetLastWriteTimeUtc(asStrategyFilePaths(nStrategy))
                If mcolStrategyInfoCache.TryGetValue(asStrategyFilePaths(nStrategy), oCachedInfo) Then
                    If oCachedInfo.StrategyFileDate = dFileDate Then
                        atStrategyInfo(nStrategy) = oCachedInfo.StrategyRecord()
                        Continue For
                    End If
                Else
                    ' A new cache entry is registered before the file is read, then filled in
                    ' after GetStrategyInfo returns.
                    oCachedInfo = New CCachedStrategyInfo
                    mcolStrategyInfoCache.Add(asStrategyFilePaths(nStrategy), oCachedInfo)
                End If

                Call GetStrategyInfo(asStrategyFilePaths(nStrategy), atStrategyInfo(nStrategy))

                oCachedInfo.StrategyRecord() = atStrategyInfo(nStrategy)
                oCachedInfo.StrategyFileDate = dFileDate
            Next

            Return nStrategies + nServerStrategies
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Checks the global goVote's enabled flag first, so a disabled strategy is never AI even when
    ''' loaded.
    ''' </summary>
    Public Function IsAIStrategy(sStrategyName As String) As Boolean Implements IStrategyManager.IsAIStrategy, _CStrategyManager.IsAIStrategy
        Dim oStrategyMain As CStrategyMain
        Dim sFile As String

        If (Not goVote.IsStrategyEnabled(sStrategyName)) Then
            Return False
        End If

        sFile = UserAppPath() & "\Strategies\" & sStrategyName & ".ots"

        ' GetStrategy throws rather than returning Nothing when the strategy is not loaded, so an
        ' enabled but unloaded strategy is reported as not AI before it is called.
        If Not mcolStrategies.Contains(sFile) Then
            Return False
        End If
        oStrategyMain = GetStrategy(sFile)
        If oStrategyMain Is Nothing Then
            Return False
        End If

        ' The voting tree counts as AI if it has a scoring block, any GA signals block, or a
        ' consensus block, tested in that order with the first hit returning True.
        If CStrategyMain.GetScoringBlock(oStrategyMain.VotingTree()) IsNot Nothing Then Return True
        If CStrategyMain.GetGASignalsBlocks(oStrategyMain.VotingTree(), Nothing) > 0 Then Return True
        If CStrategyMain.GetConsensusBlock(oStrategyMain.VotingTree()) IsNot Nothing Then Return True

        Return False
    End Function

#End Region

End Class
