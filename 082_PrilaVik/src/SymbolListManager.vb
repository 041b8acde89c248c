' Two classes are involved here. CSymbolListManager builds a sorted set of timeframes from every
' criteria rule in its folders. It also has DAO helpers that check for tables, fields and indexes
' by name without regard to case and create fields and indexes, a step that moves old list backups
' into a new folder layout, and progress callbacks that do nothing when no form is given.
' CTechnicalScans keeps one reused data profile and a global history cache file; each Evaluate
' call lazily initializes them, refills the profile for one symbol through LoadDPData, then runs a
' compiled formula on it. Formula texts are stored as TXT files in per-list folders under the VBA
' script path, and the delete methods remove them by file pattern.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports CallaRo
Imports PelviLix
Imports PelviLix.modZLibCompression
Imports PelviLix.modLabUtils
Imports PelviLix.modFileUtils
Imports PelviLix.modDataUtils
Imports PelviLix.modCollectionUtils
Imports PelviLix.modADOUtils
Imports VeltaDor
Imports CALMEVIA
Imports NSIndicators
Imports System.IO

Partial Public Class CSymbolListManager

    'Supported Timeframes
    Private mcolTimeframes As SortedList(Of CPeriod, CPeriod)

#Region "Create / Destroy"
#End Region

#Region "Constants"

#End Region

#Region "Public Members"

#End Region

#Region "Private Members"
    ''' <summary>
    ''' refreshes the SortedList of Timeframes supported by this instance of OmniScan
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateTimeframesCollection()
        ' The set is rebuilt from scratch on each call, so timeframes whose rules were removed
        ' drop out; ContainsKey keeps each timeframe once, however many rules share it.
        mcolTimeframes.Clear()
        For Each lFolder As CSymbolListFolder In Folders
            For Each lList As CSymbolList In lFolder.Lists
                For Each oRule As CCriteriaRule In lList.CriteriaRules
                    If Not mcolTimeframes.ContainsKey(oRule.Timeframe) Then
                        ' A fresh CPeriod built from Periodicity and Compression is stored as both
                        ' key and value, so the collection holds its own objects rather than the
                        ' rule's Timeframe instance.
                        Dim tmpCPeriod As New CPeriod(oRule.Timeframe.Periodicity, oRule.Timeframe.Compression)
                        mcolTimeframes.Add(tmpCPeriod, tmpCPeriod)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' adds a field to given table
    ''' </summary>
    ''' <param name="tbTable"></param>
    ''' <param name="sName"></param>
    ''' <param name="nType"></param>
    ''' <param name="nSize"></param>
    ''' <param name="bRequired"></param>
    ''' <remarks></remarks>
    Private Sub DAOCreateField(tbTable As dao.TableDef, sName As String, nType As dao.DataTypeEnum, nSize As Integer,
                               bRequired As Boolean, oDefaultValue As Object)
        Dim fdField As dao.Field
        ' Required, DefaultValue and Size are all set before Append, while the field is still
        ' detached from the table.
        fdField = tbTable.CreateField(sName, nType)
        fdField.Required = bRequired
        ' A string default for a date field is passed through modDBUtils.DateStringToUS first;
        ' every other default, including non-string date defaults, is assigned unchanged.
        If nType = dao.DataTypeEnum.dbDate And TypeOf (oDefaultValue) Is String Then : fdField.DefaultValue = modDBUtils.DateStringToUS(CStr(oDefaultValue))
        Else : fdField.DefaultValue = oDefaultValue : End If
        ' nSize is used only for text fields and ignored for all other types.
        If (nType = dao.DataTypeEnum.dbText) Then
            fdField.Size = nSize
        End If

        tbTable.Fields.Append(fdField)
    End Sub

    ''' <summary>
    ''' returns True if the given table exists in the given database
    ''' </summary>
    ''' <param name="oDatabase"></param>
    ''' <param name="sTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DAOTableExists(oDatabase As dao.Database, sTableName As String) As Boolean
        ' Linear scan with ignoreCase True, so "Lists" matches "LISTS"; a database with no tables
        ' returns False.
        For Each tdTable As dao.TableDef In oDatabase.TableDefs
            If String.Compare(tdTable.Name, sTableName, True) = 0 Then Return True
        Next

        Return False
    End Function

    <CLSCompliant(False)>
    Public Function DAOFieldExists(td As dao.TableDef, sField As String) As Boolean
        Dim sFieldUp As String
        Dim nField As Integer

        ' Both names are upper-cased so the match ignores case; a table with no fields falls
        ' through to False.
        sFieldUp = UCase(sField)
        For nField = 0 To td.Fields.Count - 1
            If UCase(td.Fields(nField).Name) = sFieldUp Then
                Return True
            End If
        Next

        Return False
    End Function
    <CLSCompliant(False)>
    Public Function DAOIndexExists(td As dao.TableDef, sIndex As String) As Boolean
        Dim sIndexUp As String
        Dim nIndex As Integer

        ' Same case-insensitive scan as DAOFieldExists, but over the table's indexes.
        sIndexUp = UCase(sIndex)
        For nIndex = 0 To td.Indexes.Count - 1
            If UCase(td.Indexes(nIndex).Name) = sIndexUp Then
                Return True
            End If
        Next

        Return False
    End Function

    'create index
    <CLSCompliant(False)>
    Public Sub DAOCreateIndex(db As dao.Database, sIndexName As String, sTableName As String, sFieldName As String,
                              bUnique As Boolean, bPrimary As Boolean, bDisallowNull As Boolean, bIgnoreNull As Boolean)
        Dim sCreate As String

        ' Builds a DDL statement; only the field name is bracketed. For example, index IX on table
        ' T, field F, with bUnique and bDisallowNull True and the rest False, gives "CREATE UNIQUE
        ' INDEX IX ON T ([F] ASC) WITH DISALLOW NULL ". WITH is added only when at least one of
        ' the three options is set.
        sCreate = "CREATE " & IIf(bUnique, "UNIQUE ", "").ToString & "INDEX " & sIndexName & " ON " & sTableName _
                & " ([" & sFieldName & "] ASC)" _
                & IIf(bPrimary Or bDisallowNull Or bIgnoreNull, " WITH ", "").ToString _
                & IIf(bPrimary, "PRIMARY ", "").ToString _
                & IIf(bDisallowNull, "DISALLOW NULL ", "").ToString _
                & IIf(bIgnoreNull, "IGNORE NULL ", "").ToString

        ' Any error raised by the database engine for this statement propagates to the caller.
        db.Execute(sCreate)
    End Sub

    'This function is for converting an OmniScan list backup made by any of the 3.0 and 3.5 builds 
    'to the current version used by 4.0 builds 
    Private Sub ConvertListsBackupV1ToV2()
        ' Order matters: the old folder is deleted only after CopyDirectory returns, so a copy
        ' that throws leaves the old data in place.
        Dim sOmniScanOSBPath As String
        Dim sOmniScanOSBAutoPath As String
        Dim sOmniScanOSBManualPath As String

        'copy all files including timstamp in .FieldInfo.Bin to new, V2, unversioned application data folder
        CopyDirectory(GetOmniScanApplicationDataPathV1, False, GetOmniScanApplicationDataPath, False, True, enuOverwriteMode.eReplace)

        'cleanup:
        'delete all files and subfolders
        'delete folder itself 
        Directory.Delete(GetOmniScanApplicationDataPathV1, True)

        'backup to V4 auto and manual file
        sOmniScanOSBPath = (GetOmniScanApplicationDataPath() & "OmniScanListBackup.osb")
        sOmniScanOSBAutoPath = (GetOmniScanApplicationDataPath() & "OmniScanListBackup_Auto.osb")
        sOmniScanOSBManualPath = (GetOmniScanApplicationDataPath() & "OmniScanListBackup_Manual.osb")

        ' The single old backup becomes the source for both the auto and manual files. Existing
        ' auto or manual files are never overwritten, but the old file is deleted either way.
        If File.Exists(sOmniScanOSBPath) Then
            If Not File.Exists(sOmniScanOSBAutoPath) Then
                File.Copy(sOmniScanOSBPath, sOmniScanOSBAutoPath)
            End If
            If Not File.Exists(sOmniScanOSBManualPath) Then
                File.Copy(sOmniScanOSBPath, sOmniScanOSBManualPath)
            End If
            File.Delete(sOmniScanOSBPath)
        End If
    End Sub

    'BatchDownload UI (backend)
    'NOTE: Callback function when using Callback mode
    Private Sub SetProgressOverall(progressForm As frmBatchDownload, nProgress As Integer)
        ' A Nothing form is allowed so the batch download can run without a window.
        If Not progressForm Is Nothing Then
            progressForm.SetProgressOverall(nProgress)
        End If
    End Sub

    'BatchDownload UI (backend)
    'NOTE: Callback function when using Callback mode
    Private Sub SetStatusMessage(progressForm As frmBatchDownload, sMessage As String)
        If Not progressForm Is Nothing Then
            progressForm.SetStatusMessage(sMessage)
        End If
    End Sub
#End Region

#Region "Public Functions"
#End Region

#Region "Private Functions"
#End Region

End Class

'#######################################################################################

Public Class CTechnicalScans
    ''' <summary>
    ''' mbInitialized becomes True only once a profile has been created; mbCacheFileInitialized
    ''' separately tracks whether the history cache file was set up.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbCacheFileInitialized As Boolean
    Private mnSymbolType As CallaRo.enuSymbolType
    Private msVBAPath As String
    ''' <summary>
    ''' moDP is a single profile reused for every symbol: each LoadDPData call clears and refills
    ''' it, so a profile handed out earlier shows the latest symbol's bars.
    ''' </summary>
    Private moDP As COTDPBase

#Region "Create / Destroy"
    Public Sub New(nSymbolType As CallaRo.enuSymbolType)
        Dim nNumBarsCached As Integer

        mnSymbolType = nSymbolType
        ' The bar count comes from the ini file, defaulting to 500. Each construction replaces the
        ' global goOneHistoryFile unless server scans are active.
        nNumBarsCached = LoadIntFromIni(gsDalrizaINI, "OmniScan", "NumBarsCached", 500)
        If Not gbServerScans Then
            goOneHistoryFile = New COneHistoryFile(gsRootPath, "US", mnSymbolType, nNumBarsCached)
        End If
        ' The technical script folder is created here, so SaveFormulaToVBAPath only needs to
        ' create the per-list subfolder.
        msVBAPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.enuTechnicalScripts, "")
        If Not Directory.Exists(msVBAPath) Then
            Directory.CreateDirectory(msVBAPath)
        End If
    End Sub
#End Region

#Region "Constants"
    ''' <summary>
    ''' enuBoolean is an alias of enuTechnicalFormula (both 1), so code that checks one also matches
    ''' the other.
    ''' </summary>
    Public Enum enuScanFormulaType
        enuInvalid = 0
        enuTechnicalFormula = 1
        enuFloatArray = 2
        enuBoolArray = 3
        enuNone = 4
        enuBoolean = enuTechnicalFormula
        enuBooleanDynamic = 5
    End Enum
#End Region

#Region "Public Members"
#End Region

#Region "Private Members"
    Private Sub InitializeCacheFile()
        ' Terminating first releases any earlier cache file. The file is then created when
        ' missing, or loaded when present but not loaded, but only for a full OmniScan; the flag
        ' is set either way.
        TerminateCacheFile()
        goOneHistoryFile.Initialize(True)
        If IsFullOmniScan() Then
            If Not goOneHistoryFile.Exists Then
                goOneHistoryFile.Create()
            ElseIf Not goOneHistoryFile.Loaded Then
                goOneHistoryFile.Load()
            End If
        End If
        mbCacheFileInitialized = True
    End Sub

    ''' <summary>
    ''' The global cache file is only touched outside server scans, matching the constructor, which
    ''' only creates it there.
    ''' </summary>
    Private Sub TerminateCacheFile()
        If mbCacheFileInitialized Then
            If Not gbServerScans Then
                goOneHistoryFile.Terminate()
            End If
            mbCacheFileInitialized = False
        End If
    End Sub
#End Region

#Region "Public Members"
    Public Sub Initialize(bLoadCacheFile As Boolean)
        Dim oDPInfo As IOTDP

        ' Terminate clears both flags before anything is set up again, so a failed rebuild leaves
        ' the instance marked uninitialized.
        Terminate()
        If Not gbServerScans Then
            If bLoadCacheFile Then InitializeCacheFile()
        End If
        ' Without goDPMgr, mbInitialized stays False, so each Evaluate call runs Initialize
        ' again and fails, for LoadDPData has no profile to load into.
        If Not goDPMgr Is Nothing Then
            ' The profile is created with a fixed symbol and a one-day period only to have a
            ' container; LoadDPData resets its symbol and bars for each scanned symbol.
            oDPInfo = goDPMgr.CreateDP("DELL", "US", "NASDAQ",
                                           enuSymbolType.Stock, New CPeriod(enuPeriodicity.Days, 1))
            moDP = CType(oDPInfo, COTDPBase)
            mbInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' moDP is kept after Terminate and reused when Initialize runs again.
    ''' </summary>
    Public Sub Terminate()
        If mbInitialized Then
            TerminateCacheFile()
            mbInitialized = False
        End If
    End Sub

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return mbInitialized
        End Get
    End Property

    Public Function Evaluate(tSymbol As TypeSymbol, oFormula As CVBATechnicalFormula) As Boolean
        Dim bResult As Boolean
        Dim oDP As COTDPBase

        ' Lazy setup: the first Evaluate builds the profile and loads the cache file, and later
        ' calls skip both.
        If Not mbInitialized Then Initialize(True)
        If Not mbCacheFileInitialized Then InitializeCacheFile()
        If Not IsFullOmniScan() Then
            goProcess.ProcessMajor = TL(tSymbol.sSymbol & ": Evaluating technical criterias...")
        End If
        ' The bar count always comes from the cache file's MaxNumBars, and the formula then runs
        ' over the whole loaded range, bars 0 to NumRec - 1.
        If Not LoadDPData(tSymbol, goOneHistoryFile.MaxNumBars, False, oDP) Then
            Evaluate = False
        Else
            bResult = oFormula.Evaluate(oDP, 0, oDP.NumRec - 1, goIndiLib, False)
            Evaluate = bResult
        End If
    End Function

    Public Function Evaluate(tSymbol As TypeSymbol, oFormula As CVBAFuncFloat, ByRef fValue As Single) As Boolean

        'Loads the weekly DP data for the given symbol and evaluates the given float array evaluator.
        'Returns true if successful.
        'Assumes initialize has been called.

        Dim afData() As Single
        Dim oDP As COTDPBase

        If Not mbInitialized Then
            Initialize(True)
        End If

        If Not mbCacheFileInitialized Then
            InitializeCacheFile()
        End If

        If Not IsFullOmniScan() Then
            goProcess.ProcessMajor = TL(tSymbol.sSymbol & ": Calculating sort value...")
        End If

        ' Each failure case (load failed, GetFloatData returned False, or no or empty data)
        ' returns False and leaves fValue unchanged.
        If Not LoadDPData(tSymbol, goOneHistoryFile.MaxNumBars, False, oDP) Then
            Evaluate = False

        ElseIf Not oFormula.GetFloatData(oDP, goIndiLib, afData) Then
            Evaluate = False

        ElseIf afData Is Nothing Then
            Evaluate = False

        ElseIf afData.Length = 0 Then
            Evaluate = False

        Else
            ' The last array element is taken as the sort value; with 250 values that is
            ' afData(249).
            fValue = afData(afData.Length - 1)
            Evaluate = True
        End If
    End Function

    Public Sub Compile(sListName As String, ByRef sCompileErrors As String)
        ' Initialize(False) skips the cache file, since compiling needs no price data; without
        ' goIDE nothing is compiled and sCompileErrors is left as passed in.
        If Not mbInitialized Then Initialize(False)
        If Not goIDE Is Nothing Then goIDE.Compile(enuVBACompileProject.enuOmniVestScans, sListName, False, False, True, False, Nothing, sCompileErrors)
    End Sub

    Public Function SaveFormulaToVBAPath(sListName As String, nFormulaType As enuScanFormulaType, sFormulaName As String, sFormulaText As String) As Boolean
        Dim sScanPath As String, sCode As String
        Dim oFile As StreamWriter

        If Not mbInitialized Then Initialize(False)
        ' Each list gets its own subfolder, and each formula file is named after the formula,
        ' overwriting any earlier file of that name.
        sScanPath = msVBAPath & "\" & sListName
        If Not Directory.Exists(sScanPath) Then
            Directory.CreateDirectory(sScanPath)
        End If
        oFile = New StreamWriter(sScanPath & "\" & sFormulaName & ".TXT", False)
        ' The header line marks the formula type, and line breaks become spaces so the whole
        ' formula is a single Return line. For example, a float formula "A >" + CRLF + "B" becomes
        ' "#Float", a line break, then "Return A > B". enuNone, enuInvalid and enuBooleanDynamic
        ' get no header.
        If nFormulaType = enuScanFormulaType.enuTechnicalFormula Then
            sCode = "#TechnicalFormula" & vbCrLf & "Return " & sFormulaText.Replace(vbCrLf, " ")
        ElseIf nFormulaType = enuScanFormulaType.enuFloatArray Then
            sCode = "#Float" & vbCrLf & "Return " & sFormulaText.Replace(vbCrLf, " ")
        ElseIf nFormulaType = enuScanFormulaType.enuBoolArray Then
            sCode = "#Boolean" & vbCrLf & "Return " & sFormulaText.Replace(vbCrLf, " ")
        Else
            sCode = "Return " & sFormulaText.Replace(vbCrLf, " ")
        End If
        ' Finally closes the writer even if Write throws; in that case the exception propagates,
        ' so True is returned only after a completed write.
        Try
            oFile.Write(sCode)
        Finally
            oFile.Close()
        End Try
        Return True
    End Function

    Public Sub DeleteList(oList As CSymbolList)
        Dim di As DirectoryInfo
        Dim fQueue() As FileInfo
        Dim nPos As Integer

        ' Only files matching "<ListFileName>_*.TXT" in this folder are removed; the folder itself
        ' and any other files stay.
        di = New DirectoryInfo(msVBAPath & oList.ListFileName & "\")
        If di.Exists Then
            fQueue = di.GetFiles(oList.ListFileName & "_*.TXT")
            For nPos = 0 To fQueue.Length - 1
                File.Delete(fQueue(nPos).FullName)
            Next nPos
        End If
    End Sub

    Public Sub DeleteAllTechnicalFormulaLists()
        Dim di As DirectoryInfo
        Dim fQueue() As FileInfo
        Dim nPos As Integer

        di = New DirectoryInfo(msVBAPath)
        If di.Exists Then
            ' GetFiles reads the top folder and all list subfolders, so every saved TXT file
            ' is included.
            fQueue = di.GetFiles("*.TXT", SearchOption.AllDirectories)
            ' A file denied by UnauthorizedAccessException is skipped so the remaining files are
            ' still deleted; other exceptions stop the loop and propagate, and folders are never
            ' removed.
            For nPos = 0 To fQueue.Length - 1
                Try
                    File.Delete(fQueue(nPos).FullName)
                Catch ex As UnauthorizedAccessException

                End Try
            Next nPos
        End If
    End Sub

    Public Function LoadDPData(tSymbol As TypeSymbol, nNumBarsToLoad As Integer, bForceLoadRegular As Boolean, ByRef oDP As COTDPBase) As Boolean
        'This function loads the given number of weekly bars into the given DP and returns true if successful.  It
        'uses the old OT code that takes the NT back end symbol definition information.

        Dim adDates() As Date
        Dim adOpens() As Single
        Dim adHighs() As Single
        Dim adLows() As Single
        Dim adCloses() As Single
        Dim adVolumes() As Single
        Dim adOpenInts() As Single
        Dim nNumBarsLoaded As Integer
        Dim atBars() As TypeBar
        Dim dtRunDate As DateTime

        ' Initialize makes no profile without goDPMgr, so there is none to load into.
        If moDP Is Nothing Then Return False

        ' A fixed market date or lab mode pins the run date to OT_Now; otherwise the system clock
        ' is used.
        If (Not (goProfile Is Nothing) AndAlso goProfile.FixedMarketDate) Or goGlobals.LabModeBegin Then
            dtRunDate = goGlobals.OT_Now
        Else
            dtRunDate = Date.Now
        End If

        'load history
        If IsFullOmniScan() And Not bForceLoadRegular Then
            ' The full-scan path reads from the cache file and always asks for MaxNumBars,
            ' ignoring nNumBarsToLoad.
            If Not goOneHistoryFile.Loaded Then goOneHistoryFile.Load()
            If Not goOneHistoryFile.LoadHistory(tSymbol, dtRunDate, goOneHistoryFile.MaxNumBars, adDates, adOpens, adHighs, adLows, adCloses, adVolumes, adOpenInts, nNumBarsLoaded) Then
                Return False
            End If

            ' A negative filter disables the check. The gap is in calendar days between the base
            ' date and the last loaded bar. For example, a base date of the 10th and a last bar on
            ' the 5th gives 5, so the symbol is rejected when the filter is 3.
            If goGlobals.OmniScanFilterTradingDays >= 0 Then
                Dim dtBaseRunDate As Date
                If (Not (goProfile Is Nothing) AndAlso goProfile.FixedMarketDate) Or goGlobals.LabModeBegin Then
                    dtBaseRunDate = dtRunDate.Date
                Else
                    ' Outside fixed-date and lab modes, the gap is measured from the last complete
                    ' stocks date instead of today.
                    dtBaseRunDate = gdStocksLastCompleteDate.Date
                End If

                If dtBaseRunDate.Subtract(adDates(nNumBarsLoaded - 1).Date).TotalDays > goGlobals.OmniScanFilterTradingDays Then
                    Return False
                End If
            End If

            moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
            moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)

            ' Calculations are removed and the record count reset before adding bars, so nothing
            ' from the previous symbol remains in the shared profile.
            moDP.RemoveCalculations(True)
            moDP.SetNumRec(0)

            'Add the bars
            moDP.AddBarsToDP(nNumBarsLoaded, adOpens, adHighs, adLows, adCloses, adVolumes, adDates, adOpenInts, True, False)

            oDP = moDP

            'if we are doing an online scan
        Else
            ' The online path uses OT_Now rather than dtRunDate. It takes bars from the data feed
            ' when one is selected and a database is present, and otherwise from the OT callback,
            ' which fills no open-interest array.
            If goGlobals.OmniDataFeedSelected AndAlso goDBCD IsNot Nothing Then
                If Not LoadHistory(tSymbol, goGlobals.OT_Now, nNumBarsToLoad, atBars, nNumBarsLoaded) Then
                    Return False
                End If

                ConvertBarsToArrays(atBars, nNumBarsLoaded, adDates, adOpens, adHighs, adLows, adCloses, adVolumes, adOpenInts)
            Else
                'load DP from OT
                If Not goOTProcessCallback.LoadOTDataArrays(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.nType, goGlobals.OT_Now, nNumBarsToLoad, nNumBarsLoaded, adDates, adOpens, adHighs, adLows, adCloses, adVolumes) Then
                    Return False
                End If
            End If

            moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
            moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)

            moDP.RemoveCalculations(True)
            moDP.SetNumRec(0)

            'Add the bars
            moDP.AddBarsToDP(nNumBarsLoaded, adOpens, adHighs, adLows, adCloses, adVolumes, adDates, adOpenInts, True, False)

            oDP = moDP

        End If

        ' An empty profile counts as failure, so a symbol with zero loaded bars is never
        ' evaluated.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
#End Region

#Region "Private Members"
#End Region

End Class
