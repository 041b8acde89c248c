' Serves a read-only set of US symbols, symbol lists and bar history through the ICyleZa
' interface, taking its data from global stores and databases. Each public entry point first calls
' InitializeInternal, which sets up globals once and reads a cache-testing flag that LoadData
' later uses to choose between goOneHistoryFile and LoadHistory. Symbol listings go through
' GetSymbols, which turns a list name into a symbol type and sends futures to GetFutureSymbols and
' all other types to GetRegularSymbols. Both fill the same caption, field-type and value grid for
' the caller. GetSymbolInfo copies one symbol's history summary into the interface record and pads
' its sector and group ids. The save and delete members raise errors or do nothing.
Option Strict Off
Option Explicit On

Imports CallaRo.Common
Imports CallaRo.Solutionbase
Imports CallaRo.Environment
Imports CallaRo
Imports PrilaVik.modPrilaVikMain
Imports PelviLix.modUtilityMain
Imports DorteZo

<ComClass("6DCA0BDF-0F49-4774-987E-0BCEA8092EEC", "47CF65BB-B06C-464F-9E4E-E32E77C8E254")>
Partial Public Class CLSNSData
    Implements CallaRo.ICyleZa

    ''' <summary>
    ''' Used as the source text of every Err.Raise in the class.
    ''' </summary>
    Const CLASS_NAME As String = "CLSNSData"

    ''' <summary>
    ''' Returns a fixed vendor string. SymbolVendorName returns this same value as the interface's
    ''' FullPath.
    ''' </summary>
    Public ReadOnly Property VendorName() As String Implements ICyleZa.VendorName
        Get
            VendorName = "OmniData"
        End Get
    End Property


    ''' <summary>
    ''' There is no alternate format, so callers always get Nothing.
    ''' </summary>
    Private Function GetOtherFormat(ByVal sFormat As String) As CallaRo.ICyleZa Implements CallaRo.ICyleZa.GetOtherFormat
        Return Nothing
    End Function

    ''' <summary>
    ''' Holds three sorted lists that are created with each instance. Each property returns the same
    ''' list object every time, so callers that change a returned list change the cached one.
    ''' </summary>
    Private Class CCachedData

        Private moListQuoteFiles As New SortedList
        Public ReadOnly Property QuoteFiles() As SortedList
            Get
                QuoteFiles = moListQuoteFiles
            End Get
        End Property

        Private moListCorrectionFiles As New SortedList
        Public ReadOnly Property CorrectionFiles() As SortedList
            Get
                CorrectionFiles = moListCorrectionFiles
            End Get
        End Property

        Private moListSplitFiles As New SortedList
        Public ReadOnly Property SplitFiles() As SortedList
            Get
                SplitFiles = moListSplitFiles
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Guards InitializeInternal so its setup runs only once. TerminateInternal clears it, so the
    ''' next entry point runs the setup again.
    ''' </summary>
    Dim mbInitialized As Boolean
    ''' <summary>
    ''' Read from the INI file during initialization. When it is True, LoadData reads bars through
    ''' goOneHistoryFile instead of LoadHistory.
    ''' </summary>
    Dim mbCacheTesting As Boolean


    ''' <summary>
    ''' Always True, which matches SaveData and DeleteSymbol raising errors instead of writing.
    ''' </summary>
    Private ReadOnly Property [ReadOnly]() As Boolean Implements ICyleZa.[ReadOnly]
        Get
            [ReadOnly] = True
        End Get
    End Property


    ''' <summary>
    ''' Always False. ValidPath raises on any call, so callers are not expected to work with paths
    ''' for this source.
    ''' </summary>
    Private ReadOnly Property DirectoryBased() As Boolean Implements ICyleZa.DirectoryBased
        Get
            DirectoryBased = False
        End Get
    End Property

    '*************************************************************************************
    ' Interface supported by asset management class that makes it use common user interface
    ' when a user wants to download data.
    '*************************************************************************************
    Private ReadOnly Property SupportGUI(ByVal nSymbolType As enuSymbolType, ByVal bFuzzeAnswer As Boolean) As Boolean Implements ICyleZa.IsInstalled
        Get
            ' The installed check always uses the "US" market and the given symbol type, and
            ' bFuzzeAnswer is ignored.
            Return CBatchDownload.IsFullHistoryInstalled("US", nSymbolType)
        End Get
    End Property

    Private Function ValidPath(ByVal sPath As String) As Boolean Implements ICyleZa.ValidPath
        ' Raises an error on every call, so nothing is ever returned.
        Err.Raise(-2147467263, CLASS_NAME & ".ValidPath", "ValidPath() should not be called")
    End Function

    Private Sub GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements ICyleZa.GetCountries
        ' Only the US is offered, so the count returned below is always 1.
        Dim sCountries() As String = {"US"}

        InitializeInternal()

        ' Give the asset management class a freebie about the data file.
        asCountries = sCountries
        nNumCountries = 1 'Leave the US alone.
    End Sub


    ''' <summary>
    ''' Chooses the list names offered for a symbol type. An "ETFs" entry is added last when
    ''' goSecurity.AuthorizedGroupTrader3 is True, so cALLTYPES gives 5 names for an authorized user
    ''' and 4 otherwise. For an unknown type nNumLists is 0 and asLists is left as the caller passed
    ''' it.
    ''' </summary>
    Private Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef nNumLists As Integer, ByRef asLists() As String) Implements ICyleZa.GetLists
        Dim sLists() As String = Nothing

        InitializeInternal()

        Select Case nSymbolType
            Case CallaRo.enuSymbolType.cALLTYPES
                nNumLists = 4
                If goSecurity.AuthorizedGroupTrader3 = True Then
                    nNumLists = nNumLists + 1

                    ReDim sLists(nNumLists - 1)
                    sLists(0) = "Stocks"
                    sLists(1) = "Indexes"
                    sLists(2) = "Funds"
                    sLists(3) = "Industry Groups"
                    If goSecurity.AuthorizedGroupTrader3 = True Then
                        sLists(4) = "ETFs"
                    End If
                Else
                    ReDim sLists(nNumLists - 1)
                    sLists(0) = "Stocks"
                    sLists(1) = "Indexes"
                    sLists(2) = "Funds"
                    sLists(3) = "Industry Groups"
                End If

            Case CallaRo.enuSymbolType.cASSETTYPES
                nNumLists = 3
                If goSecurity.AuthorizedGroupTrader3 = True Then
                    nNumLists = nNumLists + 1

                    ReDim sLists(nNumLists - 1)
                    sLists(0) = "Stocks"
                    sLists(1) = "Indexes"
                    sLists(2) = "Industry Groups"
                    If goSecurity.AuthorizedGroupTrader3 = True Then
                        sLists(3) = "ETFs"
                    End If
                Else
                    ReDim sLists(nNumLists - 1)
                    sLists(0) = "Stocks"
                    sLists(1) = "Indexes"
                    sLists(2) = "Industry Groups"
                End If

            ' These names begin with "ALL ". GetSymbols strips that prefix without regard to case,
            ' so "ALL Funds" and "All Indexes" resolve as "Funds" and "Indexes".
            Case CallaRo.enuSymbolType.giFUND
                nNumLists = 1
                ReDim sLists(nNumLists - 1)
                sLists(0) = "ALL Funds"

            Case CallaRo.enuSymbolType.giINDEX
                nNumLists = 1
                ReDim sLists(nNumLists - 1)
                sLists(0) = "All Indexes"

            ' GetSymbols treats a list name whose upper-cased form starts with "CONTINUOUS" as
            ' continuous contracts. "Contracts" therefore lists individual contracts and
            ' "Continuous Contracts" lists the continuous series.
            Case CallaRo.enuSymbolType.giFUTURE
                nNumLists = 2
                ReDim sLists(nNumLists - 1)
                sLists(0) = "Contracts"
                sLists(1) = "Continuous Contracts"

            Case Else
                nNumLists = 0

        End Select

        ' Only return this data if we have some to return.
        If nNumLists > 0 Then
            ' Give the asset management class a freebie about the data file.
            asLists = sLists
        End If
    End Sub

    ''' <summary>
    ''' The interface form passes no ETF filter and a family and category id of 0 to the full
    ''' overload.
    ''' </summary>
    Private Sub GetSymbols(ByVal sList As String, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object) Implements ICyleZa.GetSymbols

        Call GetSymbols(sList, False, 0, 0, nNumSymbols, nNumFields, asCaption, anType, avInfo)

    End Sub

    ''' <summary>
    ''' Fills tInfo from the US history summary of one symbol. It returns False and leaves tInfo
    ''' untouched when the lookup fails. goGlobals.DownloadFLSymbolsOnly decides whether
    ''' GetSymbolInfoDirect or modDataGlobal.GetSymbolInfo does the lookup.
    ''' </summary>
    Private Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tInfo As CallaRo.TypeSymbolInfo) As Boolean Implements ICyleZa.GetSymbolInfo

        Dim tHistoryInfo As TypeHistoryInfo

        InitializeInternal()

        If goGlobals.DownloadFLSymbolsOnly Then
            If Not GetSymbolInfoDirect("US", sSymbol, tHistoryInfo) Then
                Return False
            End If
        Else
            If Not modDataGlobal.GetSymbolInfo("US", sSymbol, tHistoryInfo) Then
                Return False
            End If
        End If


        tInfo.sName = tHistoryInfo.tSymbol.sName
        tInfo.sCountry = tHistoryInfo.tSymbol.sCountry
        tInfo.sExchange = tHistoryInfo.tSymbol.sExchange
        tInfo.nSymbolType = tHistoryInfo.tSymbol.nType

        ' Map the sector and group names into their new ids.
        tInfo.sSector = SymbolInfoSector(tHistoryInfo)
        tInfo.sGroup = SymbolInfoGroup(tHistoryInfo)
        tInfo.sSubGroup = SymbolInfoSubGroup(tHistoryInfo)

        ' Map the sector and group names into their new ids (Zacks Data).
        tInfo.sZSector = SymbolInfoZacksSector(tHistoryInfo)
        tInfo.sZGroup = SymbolInfoZacksGroup(tHistoryInfo)
        tInfo.sZSubGroup = SymbolInfoZacksSubGroup(tHistoryInfo)

        ' Map the sector and group names into their new ids (Morningstar Data).
        tInfo.sMSector = tHistoryInfo.sMSector
        tInfo.sMGroup = tHistoryInfo.sMGroup
        tInfo.sMSubGroup = tHistoryInfo.sMSubGroup

        tInfo.dStartDate = tHistoryInfo.dStartDate
        tInfo.dEndDate = tHistoryInfo.dEndDate

        ' The previous close comes from the summary, while open, high, low, close and volume come
        ' from its last bar.
        tInfo.fPrevClose = tHistoryInfo.fPrevClose
        tInfo.fOpen = tHistoryInfo.tLastBar.fOpen
        tInfo.fhigh = tHistoryInfo.tLastBar.fHigh
        tInfo.fLow = tHistoryInfo.tLastBar.fLow
        tInfo.fClose = tHistoryInfo.tLastBar.fClose
        tInfo.fVOlume = tHistoryInfo.tLastBar.fVolume

        Return True

    End Function


    ''' <summary>
    ''' Initializes first, so the translation in modGeneral.VendorSymbol runs against set-up
    ''' globals.
    ''' </summary>
    Private Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements ICyleZa.VendorSymbol

        InitializeInternal()

        VendorSymbol = modGeneral.VendorSymbol(sOTSymbol, sCountry, sOTExchange, nSymbolType)
    End Function

    ''' <summary>
    ''' Ignores all of its arguments and returns the vendor name as the full path.
    ''' </summary>
    Private ReadOnly Property SymbolVendorName(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements ICyleZa.FullPath
        Get
            Return VendorName
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 for one-minute periodicity without touching the arrays, 0 when LoadHistory fails,
    ''' and otherwise the number of bars placed in the output arrays. The symbol is translated by
    ''' VendorSymbol before the TypeSymbol is built, and only the date part of dMarketDate is used.
    ''' </summary>
    Private Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastSaved As Date, ByRef dNotUsed As Date) As Integer Implements ICyleZa.LoadData

        Dim tSymbol As TypeSymbol
        Dim anMinTarget() As TypeBar
        Dim nNumTargetBars As Integer


        ' Don't try to load this.
        If nPeriodicity = enuPeriodicity.ONE_MIN Then
            Return -1
        End If


        InitializeInternal()

        sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)

        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)

        ' In cache-testing mode the history file is initialized on first use. It is asked for
        ' Integer.MaxValue bars, so nMaxNumRec has no effect here, and the count returned is
        ' whatever the call leaves in nNumTargetBars.
        If mbCacheTesting Then
            If Not goOneHistoryFile.Initialized Then
                goOneHistoryFile.Initialize(True)
            End If

            goOneHistoryFile.LoadHistory(tSymbol, dMarketDate.Date, Integer.MaxValue, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumTargetBars)
        Else

            ' The normal path loads an array of TypeBar records. ConvertBarsToArrays then splits
            ' it into the parallel date and price arrays that the interface returns.
            If Not LoadHistory(tSymbol, dMarketDate.Date, nMaxNumRec, anMinTarget, nNumTargetBars) Then
                Return 0
            Else
                ConvertBarsToArrays(anMinTarget, nNumTargetBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
                ' CheckFixSymbolData is called only when gbOmniScanEntitled is set and the history
                ' file object exists and reports itself loaded. It receives the converted arrays
                ' together with the bar count.
                If gbOmniScanEntitled _
                    AndAlso Not goOneHistoryFile Is Nothing _
                    AndAlso goOneHistoryFile.Loaded Then
                    goOneHistoryFile.CheckFixSymbolData(tSymbol, nNumTargetBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
                End If
            End If
        End If

        LoadData = nNumTargetBars
    End Function


    ''' <summary>
    ''' Raises on every call. No data is written.
    ''' </summary>
    Private Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsToSave As Integer, ByVal dNotUsed As Date) As Integer Implements ICyleZa.SaveData
        Err.Raise(-2147467263, CLASS_NAME & ".SaveData", "Can't save data")
    End Function


    Private Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements ICyleZa.DeleteSymbol
        ' Raises on every call with the same message that SaveData uses.
        Err.Raise(-2147467263, CLASS_NAME & ".DeleteSymbol", "Can't save data")
    End Sub

    ''' <summary>
    ''' Does nothing for any profile mode.
    ''' </summary>
    Private Sub DeleteAllData(ByVal nProfileMode As enuProfileMode) Implements ICyleZa.DeleteAllData

    End Sub

    ''' <summary>
    ''' Rebuilds the cache for the given type. The second argument to RefreshCache is always True.
    ''' </summary>
    Public Sub Refresh(ByVal nSymbolType As enuSymbolType) Implements ICyleZa.Refresh

        InitializeInternal()
        RefreshCache(nSymbolType, True)

    End Sub

    Public Sub Initialize() Implements ICyleZa.Initialize

        InitializeInternal()

    End Sub

    ''' <summary>
    ''' Only clears the initialized flag, so the next entry point runs the setup again.
    ''' </summary>
    Public Sub Terminate() Implements ICyleZa.Terminate

        TerminateInternal()

    End Sub

    ''' <summary>
    ''' Lists non-future symbols from goDBCD's filtered symbol list as a grid with nine columns.
    ''' </summary>
    Private Sub GetRegularSymbols(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFundsGroups As enuFundsGroups, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

        Dim tInfo() As TypeHistoryInfo
        Dim nIndex As Integer


        ' The funds group is set on the shared goDBCD object before the filtered query, so the
        ' query that follows sees it.
        goDBCD.FundsGroups = nFundsGroups
        goDBCD.GetFilteredSymbolList(sCountry, nSymbolType, bETFFilter, nFamilyID, nCategoryID, tInfo, nNumSymbols)
        ' With no symbols, nNumFields, asCaption, anType and avInfo are left as the caller passed
        ' them.
        If nNumSymbols = 0 Then
            Exit Sub
        End If

        ' Setup all the information required by the CMainUI to provide the user interface.

        nNumFields = 9
        ' Caption and type index i describe column i of avInfo. The two arrays and the loop below
        ' must stay in the same order.
        ReDim asCaption(nNumFields - 1)
        ReDim anType(nNumFields - 1)
        asCaption(0) = "Symbol"
        anType(0) = enuFieldType.Str
        asCaption(1) = "Name"
        anType(1) = enuFieldType.Str
        asCaption(2) = "Start Date"
        anType(2) = enuFieldType.LongDate
        asCaption(3) = "End Date"
        anType(3) = enuFieldType.LongDate
        asCaption(4) = "Last Price"
        anType(4) = enuFieldType.Float
        asCaption(5) = "Volume"
        anType(5) = enuFieldType.Float
        asCaption(6) = "Beta"
        anType(6) = enuFieldType.Float
        asCaption(7) = "Optionable"
        anType(7) = enuFieldType.Bool
        asCaption(8) = "Inverse Symbol"
        anType(8) = enuFieldType.Str

        ' The grid has one row per symbol returned by the filter, with columns in the caption
        ' order.
        ReDim avInfo(nNumSymbols - 1, nNumFields - 1)

        For nIndex = 0 To nNumSymbols - 1
            ' GetCachedInfo is called on each entry before any of its fields are read into the
            ' grid.
            GetCachedInfo(tInfo(nIndex))
            ' The symbol is converted with SymbolPrimateToDalriza before display, so the list
            ' shows that form and not the stored one.
            avInfo(nIndex, 0) = SymbolPrimateToDalriza(tInfo(nIndex).tSymbol.sSymbol, tInfo(nIndex).tSymbol.nType)
            avInfo(nIndex, 1) = tInfo(nIndex).tSymbol.sName
            avInfo(nIndex, 2) = tInfo(nIndex).dStartDate
            avInfo(nIndex, 3) = tInfo(nIndex).dEndDate
            avInfo(nIndex, 4) = tInfo(nIndex).tLastBar.fClose
            avInfo(nIndex, 5) = tInfo(nIndex).tLastBar.fVolume
            avInfo(nIndex, 6) = tInfo(nIndex).fBeta
            avInfo(nIndex, 7) = tInfo(nIndex).tSymbol.bOptionable
            avInfo(nIndex, 8) = tInfo(nIndex).sInverseSymbol
        Next nIndex

    End Sub

    Public Sub GetETFSymbolList(ByVal sList As String, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

        GetSymbols(sList, True, nFamilyID, nCategoryID, nNumSymbols, nNumFields, asCaption, anType, avInfo)
    End Sub

    ''' <summary>
    ''' Lists futures contracts from the client symbols database, keeping either the continuous
    ''' series (exchange "CC") or only the ordinary contracts. nNumSymbols counts the rows written.
    ''' avInfo is sized for every contract read, so rows at and beyond nNumSymbols stay empty.
    ''' </summary>
    Private Sub GetFutureSymbols(ByVal sCountry As String, ByVal bContinuousContracts As Boolean, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

        Dim tInfo() As TypeHistoryInfo
        Dim nNumContracts As Integer

        Dim nIndex As Integer
        Dim nInnerIndex As Integer
        Dim sSymbolCode, sSymbolYearMonth, sSymbolMonthYear As String
        'Declare VARIABLES

        Dim sSymbolCodeInner As String
        Dim sSymbolYearMonthInner As String
        Dim sSymbolMonthYearInner As String

        Dim bHasData() As Boolean 'Shows whether or not any data was found for the symbol (Used for Zacks case where some of the contracts are missing).

        Dim poClientDB As CClientDatabase

        nNumSymbols = 0

        ' When no futures database is returned, the method ends with nNumSymbols still 0 and the
        ' other outputs untouched.
        poClientDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.giFUTURE)
        If Not poClientDB Is Nothing Then
            sSymbolCodeInner = "" 'init var

            Dim sSQL As String
            Dim oReader As System.Data.OleDb.OleDbDataReader
            ' The LEFT JOIN makes MajorCommodity non-null only when the contract's commodity also
            ' appears in Commodities, and that becomes the "Major" column. Sorting by commodity
            ' and then symbol keeps contracts of one commodity next to each other, which the
            ' continuous-date loop below relies on.
            sSQL = "SELECT [Symbols].[Symbol] As [Symbol], " & _
                "[Symbols].[Name] As [Name], " & _
                "[Symbols].[Exchange] As [Exchange]," & _
                "[Symbols].[StartDate] As [StartDate], " & _
                "[Symbols].[EndDate] As [EndDate], " & _
                "[Symbols].[Commodity] As Commodity, " & _
                "[Commodities].[Commodity] As [MajorCommodity]" & _
                "FROM [Symbols] LEFT JOIN [Commodities] ON [Symbols].[Commodity] = [Commodities].[Commodity] " & _
                "WHERE [Symbols].[Commodity] IS NOT NULL " & _
                "ORDER BY [Symbols].[Commodity] ASC, [Symbols].[Symbol] ASC"

            oReader = poClientDB.GetDataReaderEx(sSQL)

            Try
                Dim nSymbolIndex As Integer = oReader.GetOrdinal("Symbol")
                Dim nExchangeIndex As Integer = oReader.GetOrdinal("Exchange")
                Dim nNameIndex As Integer = oReader.GetOrdinal("Name")
                Dim nStartDateIndex As Integer = oReader.GetOrdinal("StartDate")
                Dim nEndDateIndex As Integer = oReader.GetOrdinal("EndDate")
                Dim nMajorCommodityIndex As Integer = oReader.GetOrdinal("MajorCommodity")
                ' Both arrays start with one slot and grow by 1000 when the count reaches Length -
                ' 1. On the first row the count is 0 and the length is 1, so they grow to 1001
                ' slots, and the next growth happens at a count of 1000.
                ReDim tInfo(0)
                ReDim bHasData(0)
                Do While oReader.Read
                    If nNumContracts >= tInfo.Length - 1 Then
                        'Allocate more room if necessary
                        ReDim Preserve tInfo(nNumContracts + 1000)
                        ReDim Preserve bHasData(nNumContracts + 1000)
                    End If

                    tInfo(nNumContracts).tSymbol = New TypeSymbol(oReader.GetString(nSymbolIndex), sCountry, oReader.GetString(nExchangeIndex), enuSymbolType.giFUTURE)
                    tInfo(nNumContracts).tSymbol.sName = oReader.GetString(nNameIndex)
                    tInfo(nNumContracts).dStartDate = oReader.GetDateTime(nStartDateIndex)
                    tInfo(nNumContracts).dEndDate = oReader.GetDateTime(nEndDateIndex)
                    bHasData(nNumContracts) = Not oReader.IsDBNull(nMajorCommodityIndex)
                    ' Bump for next time through the loop.
                    nNumContracts = nNumContracts + 1
                Loop
            Finally
                ' The reader is closed even when an ordinal lookup or a read throws.
                oReader.Close()
            End Try

            ' With no contracts read, the method ends with nNumSymbols 0.
            If nNumContracts = 0 Then
                Exit Sub
            End If

            ' Setup all the information required by the CMainUI to provide the user interface.
            ' Field 1 - Symbol
            ' Field 2 - Name
            ' Field 3 - StartDate
            ' Field 4 - EndDate
            ' Field 5 - Major
            ' Field 6 - Current

            nNumFields = 6
            ReDim asCaption(nNumFields - 1)
            ReDim anType(nNumFields - 1)
            asCaption(0) = "Symbol"
            anType(0) = enuFieldType.Str
            asCaption(1) = "Name"
            anType(1) = enuFieldType.Str
            asCaption(2) = "Start Date"
            anType(2) = enuFieldType.LongDate
            asCaption(3) = "End Date"
            anType(3) = enuFieldType.LongDate
            asCaption(4) = "Major"
            anType(4) = enuFieldType.Bool
            asCaption(5) = "Current" ''''ADDED THE "current" colomn to get the current month tickers'''''''
            anType(5) = enuFieldType.Bool
            ReDim avInfo(nNumContracts - 1, nNumFields - 1)

            ' The "Current" column is True when a contract's end date is on or after this date.
            ' For example, an end date equal to it gives a CompareTo result of 0, which is True.
            Dim dLastCompleteDate As Date = poClientDB.LastCompleteDate.Date
            Dim bCorrectContinuity As Boolean
            Dim bContractContinuous As Boolean
            For nIndex = 0 To nNumContracts - 1
                ' A contract is continuous when its exchange is "CC", compared without regard to
                ' case. Only rows that match the requested kind are written.
                If bContinuousContracts Then
                    bCorrectContinuity = tInfo(nIndex).tSymbol.sExchange.ToUpper = "CC"
                Else
                    bCorrectContinuity = tInfo(nIndex).tSymbol.sExchange.ToUpper <> "CC"
                End If

                If bCorrectContinuity Then
                    avInfo(nNumSymbols, 0) = SymbolPrimateToDalriza(tInfo(nIndex).tSymbol.sSymbol, tInfo(nIndex).tSymbol.nType)
                    avInfo(nNumSymbols, 1) = tInfo(nIndex).tSymbol.sName
                    GetCachedInfo(tInfo(nIndex))

                    ' For a continuous row that is not the last one read, the dates are replaced
                    ' by the span of the rows after it that share its parsed code. The span starts
                    ' at MaxValue and MinValue so that the first matching row sets both ends. The
                    ' last row keeps its own cached dates.
                    If bContinuousContracts And nIndex < nNumContracts - 1 Then

                        tInfo(nIndex).dStartDate = Date.MaxValue
                        tInfo(nIndex).dEndDate = Date.MinValue
                        ParseFutureContract(tInfo(nIndex).tSymbol.sSymbol, sSymbolCode, sSymbolYearMonth, sSymbolMonthYear)

                        bContractContinuous = False 'init var
                        For nInnerIndex = nIndex + 1 To nNumContracts - 1
                            GetCachedInfo(tInfo(nInnerIndex))
                            sSymbolMonthYearInner = Nothing
                            sSymbolYearMonthInner = Nothing
                            ParseFutureContract(tInfo(nInnerIndex).tSymbol.sSymbol, sSymbolCodeInner, sSymbolMonthYearInner, sSymbolYearMonthInner)

                            ' The scan stops at the first row whose code differs, compared without
                            ' regard to case. This depends on rows with the same code being
                            ' adjacent in the query order.
                            If String.Compare(sSymbolCode, sSymbolCodeInner, True) <> 0 Then
                                Exit For
                            End If

                            If tInfo(nInnerIndex).dStartDate < tInfo(nIndex).dStartDate Then
                                tInfo(nIndex).dStartDate = tInfo(nInnerIndex).dStartDate
                            End If
                            If tInfo(nInnerIndex).dEndDate > tInfo(nIndex).dEndDate Then
                                tInfo(nIndex).dEndDate = tInfo(nInnerIndex).dEndDate
                            End If
                            bContractContinuous = True
                        Next nInnerIndex

                        ' When no following row shares the code, both dates are set to 1 Jan 1900.
                        If Not bContractContinuous Then
                            tInfo(nIndex).dStartDate = New Date(1900, 1, 1)
                            tInfo(nIndex).dEndDate = New Date(1900, 1, 1)
                        End If
                    End If
                    avInfo(nNumSymbols, 2) = tInfo(nIndex).dStartDate
                    avInfo(nNumSymbols, 3) = tInfo(nIndex).dEndDate
                    avInfo(nNumSymbols, 4) = bHasData(nIndex)
                    avInfo(nNumSymbols, 5) = tInfo(nIndex).dEndDate.Date.CompareTo(dLastCompleteDate) >= 0
                    nNumSymbols = nNumSymbols + 1
                End If
            Next nIndex
        End If
    End Sub


    ''' <summary>
    ''' Runs only while mbInitialized is False. CacheTesting is read from the "Internal" section of
    ''' gsDalrizaINI with a default of 0, and any nonzero value turns cache testing on.
    ''' </summary>
    Private Sub InitializeInternal()

        If mbInitialized Then Return

        modGeneral.InitializeGlobals(True, False, False)

        mbCacheTesting = modGeneral.LoadIntFromIni(gsDalrizaINI, "Internal", "CacheTesting", 0&) <> 0

        mbInitialized = True
    End Sub

    ''' <summary>
    ''' Only the flag is reset. Nothing set up by InitializeGlobals is released here.
    ''' </summary>
    Private Sub TerminateInternal()
        If mbInitialized Then
            mbInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' Compares the date part of each bar with the bar before it and logs both bars whenever they
    ''' match. Placeholder 12 in the message is the symbol. No bar is changed, and nNumBars must not
    ''' exceed the length of any array passed in.
    ''' </summary>
    Private Function CheckDataIntegrity(ByVal tSymbol As TypeSymbol, ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal nNumBars As Integer) As Boolean

        Dim nIndex As Integer

        ' Make sure that the dates are different.
        For nIndex = 1 To nNumBars - 1
            If adDate(nIndex).Date = adDate(nIndex - 1).Date Then
                Log("{12} - Found duplicate bar: {0},{1},{2},{3},{4},{5} = {6},{7},{8},{9},{10},{11}", New Object() {adDate(nIndex - 1), afOpen(nIndex - 1), afHigh(nIndex - 1), afLow(nIndex - 1), afClose(nIndex - 1), afVolume(nIndex - 1), adDate(nIndex), afOpen(nIndex), afHigh(nIndex), afLow(nIndex), afClose(nIndex), afVolume(nIndex), tSymbol.sSymbol})
            End If
        Next nIndex

    End Function

    ''' <summary>
    ''' Resolves a list name to a symbol type and fills the grid from the matching source.
    ''' nNumSymbols is 0 unless that source finds rows.
    ''' </summary>
    Public Sub GetSymbols(ByVal sList As String, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

        InitializeInternal()

        ' Set the default return to be zero.
        nNumSymbols = 0

        ' Get everything BUT an ALL in front of the name (if present).
        If Len(sList) > 4 Then
            If UCase(Left(sList, 4)) = "ALL " Then sList = Mid(sList, 5)
        End If

        Dim nSymbolType As enuSymbolType = SymbolListToTypeEx(sList)
        Select Case nSymbolType
            Case enuSymbolType.giFUTURE

                GetFutureSymbols("US", sList.ToUpper().StartsWith("CONTINUOUS"), nNumSymbols, nNumFields, asCaption, anType, avInfo)

            Case enuSymbolType.giFUND
                Dim eFundGroups As enuFundsGroups
                ' IndexOf must be greater than 0, so the text must follow at least one character.
                ' For example, in "Funds A-L" it is found at index 6, giving AL, but a name that
                ' begins with "A-L" falls through to All.
                If sList.IndexOf("A-L", StringComparison.CurrentCultureIgnoreCase) > 0 Then
                    eFundGroups = enuFundsGroups.AL
                ElseIf sList.IndexOf("M-Z", StringComparison.CurrentCultureIgnoreCase) > 0 Then
                    eFundGroups = enuFundsGroups.MZ
                Else
                    eFundGroups = enuFundsGroups.All
                End If
                GetRegularSymbols("US", nSymbolType, eFundGroups, bETFFilter, nFamilyID, nCategoryID, nNumSymbols, nNumFields, asCaption, anType, avInfo)

            Case Else
                ' Types other than funds pass 0 as the funds group.
                GetRegularSymbols("US", nSymbolType, 0, bETFFilter, nFamilyID, nCategoryID, nNumSymbols, nNumFields, asCaption, anType, avInfo)

        End Select
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoSector(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' The prefix test ignores case, but the padded result always starts with upper-case "ZG".
        ' For example, "ZG5" becomes "ZG005" and "ZG12" becomes "ZG012". Any other length or
        ' prefix is returned unchanged.
        If UCase$(Left$(tSymbolInfo.sSector, 2)) = "ZG" Then
            If Len(tSymbolInfo.sSector) = 4 Then
                SymbolInfoSector = "ZG0" & Right(tSymbolInfo.sSector, 2)
            ElseIf Len(tSymbolInfo.sSector) = 3 Then
                SymbolInfoSector = "ZG00" & Right(tSymbolInfo.sSector, 1)
            Else
                SymbolInfoSector = tSymbolInfo.sSector
            End If

        Else
            SymbolInfoSector = tSymbolInfo.sSector
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' A "ZG" group keeps only its digits, padded to three, after the padded sector. For
        ' example, sector "ZG5" with group "ZG12" gives "ZG005" & "0" & "12" = "ZG005012". The
        ' sector is prepended even when it is not in "ZG" form.
        If UCase$(Left$(tSymbolInfo.sGroup, 2)) = "ZG" Then
            If Len(tSymbolInfo.sGroup) = 5 Then
                SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & Right$(tSymbolInfo.sGroup, 3)
            ElseIf Len(tSymbolInfo.sGroup) = 4 Then
                SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & "0" & Right$(tSymbolInfo.sGroup, 2)
            ElseIf Len(tSymbolInfo.sGroup) = 3 Then
                SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & "00" & Right$(tSymbolInfo.sGroup, 1)
            Else
                SymbolInfoGroup = tSymbolInfo.sGroup
            End If

        Else
            SymbolInfoGroup = tSymbolInfo.sGroup
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoSubGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' A "ZG" subgroup's digits, padded to three, follow the composed group. For example, with
        ' the sector and group above, subgroup "ZG7" gives "ZG005012" & "00" & "7" =
        ' "ZG005012007".
        If UCase$(Left$(tSymbolInfo.sSubGroup, 2)) = "ZG" Then
            If Len(tSymbolInfo.sSubGroup) = 5 Then
                SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & Right$(tSymbolInfo.sSubGroup, 3)
            ElseIf Len(tSymbolInfo.sSubGroup) = 4 Then
                SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & "0" & Right$(tSymbolInfo.sSubGroup, 2)
            ElseIf Len(tSymbolInfo.sSubGroup) = 3 Then
                SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & "00" & Right$(tSymbolInfo.sSubGroup, 1)
            Else
                SymbolInfoSubGroup = tSymbolInfo.sSubGroup
            End If

        Else
            SymbolInfoSubGroup = tSymbolInfo.sSubGroup
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoZacksSector(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' Applies the same padding rule as SymbolInfoSector to the second sector field, so "ZG12"
        ' becomes "ZG012".
        If UCase$(Left$(tSymbolInfo.sZSector, 2)) = "ZG" Then
            If Len(tSymbolInfo.sZSector) = 4 Then
                SymbolInfoZacksSector = "ZG0" & Right(tSymbolInfo.sZSector, 2)
            ElseIf Len(tSymbolInfo.sZSector) = 3 Then
                SymbolInfoZacksSector = "ZG00" & Right(tSymbolInfo.sZSector, 1)
            Else
                SymbolInfoZacksSector = tSymbolInfo.sZSector
            End If

        Else
            SymbolInfoZacksSector = tSymbolInfo.sZSector
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoZacksGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' Builds the second group id on the padded second sector, the same way SymbolInfoGroup
        ' does. For example, "ZG5" and "ZG123" give "ZG005123".
        If UCase$(Left$(tSymbolInfo.sZGroup, 2)) = "ZG" Then
            If Len(tSymbolInfo.sZGroup) = 5 Then
                SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & Right$(tSymbolInfo.sZGroup, 3)
            ElseIf Len(tSymbolInfo.sZGroup) = 4 Then
                SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & "0" & Right$(tSymbolInfo.sZGroup, 2)
            ElseIf Len(tSymbolInfo.sZGroup) = 3 Then
                SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & "00" & Right$(tSymbolInfo.sZGroup, 1)
            Else
                SymbolInfoZacksGroup = tSymbolInfo.sZGroup
            End If

        Else
            SymbolInfoZacksGroup = tSymbolInfo.sZGroup
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Zacks subgroup identifier updates constantly. We need to fixup the id so
    ''' that it begins with ZG0 or ZG00 if there are less than 8 characters.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function SymbolInfoZacksSubGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

        ' Builds the second subgroup id on the composed second group. A subgroup that does not
        ' start with "ZG", or is not 3 to 5 characters long, is returned unchanged.
        If UCase$(Left$(tSymbolInfo.sZSubGroup, 2)) = "ZG" Then
            If Len(tSymbolInfo.sZSubGroup) = 5 Then
                SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & Right$(tSymbolInfo.sZSubGroup, 3)
            ElseIf Len(tSymbolInfo.sZSubGroup) = 4 Then
                SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & "0" & Right$(tSymbolInfo.sZSubGroup, 2)
            ElseIf Len(tSymbolInfo.sZSubGroup) = 3 Then
                SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & "00" & Right$(tSymbolInfo.sZSubGroup, 1)
            Else
                SymbolInfoZacksSubGroup = tSymbolInfo.sZSubGroup
            End If

        Else
            SymbolInfoZacksSubGroup = tSymbolInfo.sZSubGroup
        End If

    End Function

End Class
