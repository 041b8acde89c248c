' Stores and reports license checks for CSecurity. Each Initialize routine fills a 128-byte random
' key and wraps it in a CSecurityDescriptor. It then raises an event so a handler can judge the
' key, and stores the descriptor's Authorized result in a member flag or in the per-library array
' mabSystemAuthorized. SystemsAuthorization is the entry point for one library: it moves onto the
' UI thread, raises a progress event and runs InitializeSystem, which for four library IDs also
' runs the matching NSP initializer. The many Authorized functions only read the stored results,
' and a few combine them by symbol type, profile mode or library ID, while CustomerNumber,
' UserName and Company read the INI file at msPath instead.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports PelviLix
Imports PelviLix.modUtilityMain
Imports PelviLix.CIni
Imports PelviLix.modUtilityEnumerations
Imports CallaRo
Imports CallaRo.modBaseEnumerations
Imports CallaRo.CSystems
Imports CallaRo.CTaskList
Imports PrilaVik.modPrilaVikMain


Partial Public Class CSecurity

    ''' <summary>
    ''' Builds a fresh key with 128 elements (indexes 0 to 127) and hands it, with a descriptor
    ''' built from it, to any AuthorizeNSP31 handler. It then keeps whatever the descriptor reports
    ''' as Authorized once the handlers have returned. Only InitializeSystem calls it, for library
    ''' ID 215, so this flag is set just after that library's own array entry.
    ''' </summary>
    Private Sub InitializeNSP31()
        Dim abykey(127) As Byte, i As Integer
        For i = 0 To abykey.Length - 1
            ' Rnd yields a value in [0, 1), so the product lies in [0, 255) and CByte rounds it
            ' into 0..255 without overflow; for example 0.5 * 255 = 127.5, which banker's rounding
            ' turns into 128.
            abykey(i) = CByte(Rnd() * 255)
        Next i
        ' RaiseEvent runs every handler synchronously, so when the next statement reads
        ' oSD.Authorized all handlers have finished with the descriptor.
        Dim oSD As New CSecurityDescriptor(abykey)

        'Call the encryption checking routine inside the DLL by passing the authorization variable.
        RaiseEvent AuthorizeNSP31(abykey, oSD)
        'Store the result from authorization and decoding for access
        'at runtime.
        mbAuthorizedNSP31 = oSD.Authorized
    End Sub
    ''' <summary>
    ''' Same steps as InitializeNSP31, but raises AuthorizeNSP33 and fills mbAuthorizedNSP33;
    ''' InitializeSystem runs it for library ID 220.
    ''' </summary>
    Private Sub InitializeNSP33()
        Dim abykey(127) As Byte, i As Integer
        For i = 0 To abykey.Length - 1
            abykey(i) = CByte(Rnd() * 255)
        Next i
        Dim oSD As New CSecurityDescriptor(abykey)

        'Call the encryption checking routine inside the DLL by passing the authorization variable.
        RaiseEvent AuthorizeNSP33(abykey, oSD)
        'Store the result from authorization and decoding for access
        'at runtime.
        mbAuthorizedNSP33 = oSD.Authorized
    End Sub
    ''' <summary>
    ''' Same steps as InitializeNSP31, but raises AuthorizeNSP35 and fills mbAuthorizedNSP35;
    ''' InitializeSystem runs it for library ID 225.
    ''' </summary>
    Private Sub InitializeNSP35()
        Dim abykey(127) As Byte, i As Integer
        For i = 0 To abykey.Length - 1
            abykey(i) = CByte(Rnd() * 255)
        Next i
        Dim oSD As New CSecurityDescriptor(abykey)

        'Call the encryption checking routine inside the DLL by passing the authorization variable.
        RaiseEvent AuthorizeNSP35(abykey, oSD)
        'Store the result from authorization and decoding for access
        'at runtime.
        mbAuthorizedNSP35 = oSD.Authorized
    End Sub
    ''' <summary>
    ''' Same steps as InitializeNSP31, but raises AuthorizeNSP41 and fills mbAuthorizedNSP41;
    ''' InitializeSystem runs it for library ID 230.
    ''' </summary>
    Private Sub InitializeNSP41()
        Dim abykey(127) As Byte, i As Integer
        For i = 0 To abykey.Length - 1
            abykey(i) = CByte(Rnd() * 255)
        Next i
        Dim oSD As New CSecurityDescriptor(abykey)

        'Call the encryption checking routine inside the DLL by passing the authorization variable.
        RaiseEvent AuthorizeNSP41(abykey, oSD)
        'Store the result from authorization and decoding for access
        'at runtime.
        mbAuthorizedNSP41 = oSD.Authorized
    End Sub

    ''' <summary>
    ''' Authorizes one library and may be called from any thread. sSysFile and the library name only
    ''' feed the UpdateSystemsAuthorization event, while the stored result depends on nLibraryID
    ''' alone.
    ''' </summary>
    Friend Sub SystemsAuthorization(ByVal oLibrary As CallaRo.CLibraryBase, ByVal nLibraryID As Integer, ByVal sSysFile As String)

        Dim sLibraryName As String

        ' Invoke re-enters this same method on the thread that owns gfrmThreadSynch and blocks the
        ' caller until it returns. So whichever thread called, the result for nLibraryID is stored
        ' by the time SystemsAuthorization returns.
        If gfrmThreadSynch.InvokeRequired Then
            'Marshal execution onto UI thread
            gfrmThreadSynch.Invoke(New DelegateSystemsAuthorization(AddressOf SystemsAuthorization), oLibrary, nLibraryID, sSysFile)
        Else
            'Run on UI thread

            If oLibrary Is Nothing Then sLibraryName = "Unknown" Else sLibraryName = oLibrary.Name

            ' The update event fires before the check runs, so its handlers see which library is
            ' being processed but not its result.
            RaiseEvent UpdateSystemsAuthorization(nLibraryID, sSysFile, sLibraryName)
            InitializeSystem(nLibraryID)
        End If
    End Sub

    ''' <summary>
    ''' Authorizes one library ID and stores the result at that index of mabSystemAuthorized,
    ''' growing the array first when needed; IDs must be zero or more for the store to succeed.
    ''' </summary>
    Private Sub InitializeSystem(ByVal nLibraryID As Integer)

        Dim abykey(127) As Byte, i As Integer
        Dim oSD As CSecurityDescriptor

        ' ReDim Preserve to nLibraryID makes the upper bound equal to the ID and keeps earlier
        ' results. For example, an array of 100 entries (0 to 99) grows to 216 entries for ID 215;
        ' an ID already inside the bounds leaves the array untouched.
        If nLibraryID >= mabSystemAuthorized.Length Then
            ReDim Preserve mabSystemAuthorized(nLibraryID)
        End If
        For i = 0 To abykey.Length - 1
            abykey(i) = CByte(Rnd() * 255)
        Next i
        oSD = New CSecurityDescriptor(abykey)

        'Call the encryption checking routine inside the DLL by passing the authorization variable.
        RaiseEvent AuthorizeSystem(abykey, nLibraryID, oSD)
        'Store the result from authorization and decoding for access
        'at runtime.
        mabSystemAuthorized(nLibraryID) = oSD.Authorized
        ' After the generic entry is stored, IDs 215, 220, 225 and 230 also run their own
        ' initializer. For these four IDs AuthorizedSystem reads the dedicated flags, not the
        ' array entry.
        If nLibraryID = 215 Then InitializeNSP31()
        If nLibraryID = 220 Then InitializeNSP33()
        If nLibraryID = 225 Then InitializeNSP35()
        If nLibraryID = 230 Then InitializeNSP41()
    End Sub

    ''' <summary>
    ''' Reads the INI file on every access, so a changed file is seen on the next read.
    ''' </summary>
    Friend ReadOnly Property CustomerNumber() As Integer
        Get
            Dim sKeys_lng As String

            sKeys_lng = LoadStringFromIni(msPath, "KEYS_LNG", "1", "0")
            ' Text that IsNumeric rejects, such as letters, gives 0. Numeric text goes through
            ' CInt, which rounds halves to even, so "12.5" gives 12; text beyond the Integer range
            ' throws OverflowException instead of falling back to 0.
            If IsNumeric(sKeys_lng) Then
                CustomerNumber = CInt(sKeys_lng)
            Else
                CustomerNumber = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like CustomerNumber, read from the INI file on every access; the same KEYS_STR section
    ''' supplies Company under key "1".
    ''' </summary>
    Friend ReadOnly Property UserName() As String
        Get
            UserName = LoadStringFromIni(msPath, "KEYS_STR", "2", "")
        End Get
    End Property

    Friend ReadOnly Property Company() As String
        Get
            Company = LoadStringFromIni(msPath, "KEYS_STR", "1", "")
        End Get
    End Property

    ''' <summary>
    ''' Uses the same flag that is one of the seven accepted by AuthorizedRunAdvancedStrategies, so
    ''' whoever may edit flowcharts may also run advanced strategies.
    ''' </summary>
    Friend Function AuthorizedEditFlowchart() As Boolean
        AuthorizedEditFlowchart = mbAuthorizedStrategyBuilder
    End Function

    ''' <summary>
    ''' True when any one of seven flags is set: the strategy builder flag or any of the six ARM3
    ''' and ARM4 stock, futures and fund flags. Example: only mbAuthorizedARM4Funds set still gives
    ''' True.
    ''' </summary>
    Friend Function AuthorizedRunAdvancedStrategies() As Boolean
        AuthorizedRunAdvancedStrategies = mbAuthorizedStrategyBuilder Or _
            mbAuthorizedARM3Stocks Or _
            mbAuthorizedARM3Futures Or _
            mbAuthorizedARM3Funds Or _
            mbAuthorizedARM4Stocks Or _
            mbAuthorizedARM4Futures Or _
            mbAuthorizedARM4Funds
    End Function

    Friend Function AuthorizedPatterns() As Boolean
        AuthorizedPatterns = mbAuthorizedPatterns
    End Function

    Friend Function AuthorizedCPRM3() As Boolean
        AuthorizedCPRM3 = mbAuthorizedCPRM3
    End Function

    Friend Function AuthorizedCPRM4() As Boolean
        AuthorizedCPRM4 = mbAuthorizedCPRM4
    End Function

    Friend Function AuthorizedCPRM5() As Boolean
        AuthorizedCPRM5 = mbAuthorizedCPRM5
    End Function

    Friend Function AuthorizedAdvancedCycleTrader() As Boolean
        AuthorizedAdvancedCycleTrader = mbAuthorizedAdvancedCycleTrader
    End Function

    Friend Function AuthorizedARM2Stocks() As Boolean
        AuthorizedARM2Stocks = mbAuthorizedARM2Stocks
    End Function

    Friend Function AuthorizedARM2Futures() As Boolean
        AuthorizedARM2Futures = mbAuthorizedARM2Futures
    End Function

    Friend Function AuthorizedARM2Funds() As Boolean
        AuthorizedARM2Funds = mbAuthorizedARM2Funds
    End Function

    Friend Function AuthorizedARM3Stocks() As Boolean
        AuthorizedARM3Stocks = mbAuthorizedARM3Stocks
    End Function

    Friend Function AuthorizedARM3Futures() As Boolean
        AuthorizedARM3Futures = mbAuthorizedARM3Futures
    End Function

    Friend Function AuthorizedARM3Funds() As Boolean
        AuthorizedARM3Funds = mbAuthorizedARM3Funds
    End Function

    Friend Function AuthorizedARM4Stocks() As Boolean
        AuthorizedARM4Stocks = mbAuthorizedARM4Stocks
    End Function

    Friend Function AuthorizedARM4Futures() As Boolean
        AuthorizedARM4Futures = mbAuthorizedARM4Futures
    End Function

    Friend Function AuthorizedARM4Funds() As Boolean
        AuthorizedARM4Funds = mbAuthorizedARM4Funds
    End Function

    ''' <summary>
    ''' Chooses which of the three ARM2 market flags applies to a symbol type. The flags are read
    ''' through goSecurity, the shared instance, not through the current object.
    ''' </summary>
    Friend Function AuthorizedARM2(ByVal nSymbolType As enuSymbolType) As Boolean

        Select Case nSymbolType

            Case enuSymbolType.Stock
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.ExternalStock
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.FTImportStock
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            ' Only MutualFund maps to the funds flag; MutualFundStock further down is checked
            ' against the stocks flag.
            Case enuSymbolType.MutualFund
                AuthorizedARM2 = goSecurity.AuthorizedARM2Funds()
            ' Futures, ContinuationContract and CashFuture all map to the futures flag, and every
            ' other named type uses the stocks flag.
            Case enuSymbolType.Futures
                AuthorizedARM2 = goSecurity.AuthorizedARM2Futures()
            Case enuSymbolType.ContinuationContract
                AuthorizedARM2 = goSecurity.AuthorizedARM2Futures()
            Case enuSymbolType.CashFuture
                AuthorizedARM2 = goSecurity.AuthorizedARM2Futures()
            Case enuSymbolType.Index
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.ETF
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.CalculatedSeries
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.MutualFundStock
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.CalculatedIndex
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            Case enuSymbolType.SpreadStock
                AuthorizedARM2 = goSecurity.AuthorizedARM2Stocks()
            ' Any enuSymbolType value not named above denies access, whatever flags are set.
            Case Else
                AuthorizedARM2 = False
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as AuthorizedARM2, applied to the ARM3 flags. When a symbol type is added, the
    ''' three Select blocks need the same case to stay in step.
    ''' </summary>
    Friend Function AuthorizedARM3(ByVal nSymbolType As enuSymbolType) As Boolean

        Select Case nSymbolType

            Case enuSymbolType.Stock
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.ExternalStock
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.FTImportStock
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.MutualFund
                AuthorizedARM3 = goSecurity.AuthorizedARM3Funds()
            Case enuSymbolType.Futures
                AuthorizedARM3 = goSecurity.AuthorizedARM3Futures()
            Case enuSymbolType.ContinuationContract
                AuthorizedARM3 = goSecurity.AuthorizedARM3Futures()
            Case enuSymbolType.CashFuture
                AuthorizedARM3 = goSecurity.AuthorizedARM3Futures()
            Case enuSymbolType.Index
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.ETF
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.CalculatedSeries
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.MutualFundStock
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.CalculatedIndex
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case enuSymbolType.SpreadStock
                AuthorizedARM3 = goSecurity.AuthorizedARM3Stocks()
            Case Else
                AuthorizedARM3 = False
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as AuthorizedARM2, applied to the ARM4 flags and again read through goSecurity.
    ''' </summary>
    Friend Function AuthorizedARM4(ByVal nSymbolType As enuSymbolType) As Boolean

        Select Case nSymbolType

            Case enuSymbolType.Stock
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.ExternalStock
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.FTImportStock
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.MutualFund
                AuthorizedARM4 = goSecurity.AuthorizedARM4Funds()
            Case enuSymbolType.Futures
                AuthorizedARM4 = goSecurity.AuthorizedARM4Futures()
            Case enuSymbolType.ContinuationContract
                AuthorizedARM4 = goSecurity.AuthorizedARM4Futures()
            Case enuSymbolType.CashFuture
                AuthorizedARM4 = goSecurity.AuthorizedARM4Futures()
            Case enuSymbolType.Index
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.ETF
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.CalculatedSeries
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.MutualFundStock
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.CalculatedIndex
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case enuSymbolType.SpreadStock
                AuthorizedARM4 = goSecurity.AuthorizedARM4Stocks()
            Case Else
                AuthorizedARM4 = False
        End Select

    End Function

    ''' <summary>
    ''' Checks a profile against two independent gates, and every gate that applies must pass: a
    ''' Futures profile needs AuthorizedFutures, and either real-time mode needs AuthorizedRT. For
    ''' example, a Futures profile in RealTimeAuto mode fails if either flag is off, while a
    ''' non-futures EndOfDay profile always passes.
    ''' </summary>
    Friend Function AuthorizedProfile(ByVal nProfileType As enuProfileType, ByVal nProfileMode As enuProfileMode) As Boolean
        If nProfileType = enuProfileType.Futures Then
            If Not AuthorizedFutures() Then
                Return False
            End If
        End If
        ' EndOfDay has an empty case and any unnamed mode falls through the Select, so neither
        ' adds a requirement.
        Select Case nProfileMode
            Case enuProfileMode.EndOfDay
            Case enuProfileMode.RealTimeAuto
                If Not AuthorizedRT() Then
                    Return False
                End If
            Case enuProfileMode.RealTimeVisibleChartsOnly
                If Not AuthorizedRT() Then
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' AuthorizedProfile consults this for every Futures profile before looking at the mode.
    ''' </summary>
    Friend Function AuthorizedFutures() As Boolean
        AuthorizedFutures = mbAuthorizedFutures
    End Function

    ''' <summary>
    ''' AuthorizedProfile consults this for both real-time profile modes.
    ''' </summary>
    Friend Function AuthorizedRT() As Boolean
        AuthorizedRT = mbAuthorizedRT
    End Function

    Friend Function AuthorizedPRO() As Boolean
        AuthorizedPRO = mbAuthorizedPRO
    End Function

    Friend Function AuthorizedGXTrader() As Boolean
        AuthorizedGXTrader = mbAuthorizedGXTrader
    End Function

    Friend Function AuthorizedTradeKing() As Boolean
        AuthorizedTradeKing = mbAuthorizedTradeKing
    End Function

    Friend Function AuthorizedGroupTrader() As Boolean
        AuthorizedGroupTrader = mbAuthorizedGroupTrader
    End Function

    Friend Function AuthorizedGroupTrader3() As Boolean
        AuthorizedGroupTrader3 = mbAuthorizedGroupTrader3
    End Function

    Friend Function AuthorizedGroupTrader4() As Boolean
        AuthorizedGroupTrader4 = mbAuthorizedGroupTrader4
    End Function

    Friend Function AuthorizedBrokerage() As Boolean
        AuthorizedBrokerage = mbAuthorizedBrokerage
    End Function

    Friend Function AuthorizedFuturesTradeCalculator() As Boolean
        AuthorizedFuturesTradeCalculator = mbAuthorizedFuturesTradeCalculator
    End Function

    Friend Function AuthorizedMVX15() As Boolean
        AuthorizedMVX15 = mbAuthorizedMVX15
    End Function

    Friend Function AuthorizedTradeScope() As Boolean
        AuthorizedTradeScope = mbAuthorizedTradeScope
    End Function

    Friend Function AuthorizedTradeScope2() As Boolean
        AuthorizedTradeScope2 = mbAuthorizedTradeScope2
    End Function

    Friend Function AuthorizedTradeOnAdvancedChartTypes() As Boolean
        AuthorizedTradeOnAdvancedChartTypes = mbAuthorizedTradeOnAdvancedChartTypes
    End Function

    Friend Function AuthorizedTradeProcessorClient() As Boolean
        AuthorizedTradeProcessorClient = mbAuthorizedTradeProcessorClient
    End Function

    Friend Function AuthorizedTradeProcessorServer() As Boolean
        AuthorizedTradeProcessorServer = mbAuthorizedTradeProcessorServer
    End Function

    Friend Function AuthorizedEliteTrader() As Boolean
        AuthorizedEliteTrader = mbAuthorizedEliteTrader
    End Function

    ''' <summary>
    ''' Reads the field mbAuthorizedETFrader, whose name differs from the function's.
    ''' </summary>
    Friend Function AuthorizedETFTrader() As Boolean
        AuthorizedETFTrader = mbAuthorizedETFrader
    End Function

    Friend Function AuthorizedFOLIOfn() As Boolean
        AuthorizedFOLIOfn = mbAuthorizedFOLIOfn
    End Function

    Friend Function AuthorizedFulcrum() As Boolean
        AuthorizedFulcrum = mbAuthorizedFulcrum
    End Function

    Friend Function AuthorizedFulcrumBlock() As Boolean
        AuthorizedFulcrumBlock = mbAuthorizedFulcrumBlock
    End Function

    Friend Function AuthorizedITS() As Boolean
        AuthorizedITS = mbAuthorizedITS
    End Function

    Friend Function AuthorizedATM3() As Boolean
        AuthorizedATM3 = mbAuthorizedATM3
    End Function

    ''' <summary>
    ''' Set only by InitializeNSP31 while library 215 is initialized; AuthorizedSystem(215) returns
    ''' this value.
    ''' </summary>
    Friend Function AuthorizedNSP31() As Boolean
        AuthorizedNSP31 = mbAuthorizedNSP31
    End Function

    Friend Function AuthorizedNSP33() As Boolean
        AuthorizedNSP33 = mbAuthorizedNSP33
    End Function

    Friend Function AuthorizedNSP35() As Boolean
        AuthorizedNSP35 = mbAuthorizedNSP35
    End Function

    Friend Function AuthorizedNSP41() As Boolean
        AuthorizedNSP41 = mbAuthorizedNSP41
    End Function

    Friend Function AuthorizedHotStrategyFinder() As Boolean
        AuthorizedHotStrategyFinder = mbAuthorizedHotStrategyFinder
    End Function

    Friend Function AuthorizedSeasonality() As Boolean
        AuthorizedSeasonality = mbAuthorizedSeasonality
    End Function

    Friend Function AuthorizedSeasonality2() As Boolean
        AuthorizedSeasonality2 = mbAuthorizedSeasonality2
    End Function

    Friend Function AuthorizedRTM7() As Boolean
        AuthorizedRTM7 = mbAuthorizedRTM7
    End Function

    Friend Function AuthorizedRTX3() As Boolean
        AuthorizedRTX3 = mbAuthorizedRTX3
    End Function

    ''' <summary>
    ''' Shares mbXPS with OTXPS, so the two functions always return the same value.
    ''' </summary>
    Friend Function AuthorizedXPS() As Boolean
        AuthorizedXPS = mbXPS
    End Function

    Friend Function AuthorizedXLS19() As Boolean
        AuthorizedXLS19 = mbAuthorizedXLS19
    End Function

    Friend Function AuthorizedConnorsRSI() As Boolean
        AuthorizedConnorsRSI = mbAuthorizedConnorsRSI
    End Function

    Friend Function AuthorizedMarketVision() As Boolean
        AuthorizedMarketVision = mbAuthorizedMarketVision
    End Function

    Friend Function AuthorizedAllIndicators() As Boolean
        AuthorizedAllIndicators = mbAuthorizedAllIndicators
    End Function

    Friend Function AuthorizedStrategyWizard5() As Boolean
        AuthorizedStrategyWizard5 = mbAuthorizedStrategyWizard5
    End Function
    Friend Function AuthorizedStrategyWizard4() As Boolean
        AuthorizedStrategyWizard4 = mbAuthorizedStrategyWizard4
    End Function
    Friend Function AuthorizedStrategyWizard3() As Boolean
        AuthorizedStrategyWizard3 = mbAuthorizedStrategyWizard3
    End Function

    Friend Function AuthorizedMoneyZone() As Boolean
        AuthorizedMoneyZone = mbAuthorizedMoneyZone
    End Function

    Friend Function AuthorizedMoneyZone2() As Boolean
        AuthorizedMoneyZone2 = mbAuthorizedMoneyZone2
    End Function

    Friend Function AuthorizedOmniFunds() As Boolean
        AuthorizedOmniFunds = mbAuthorizedOmniFunds
    End Function

    Friend Function AuthorizedTradeEqualizer() As Boolean
        AuthorizedTradeEqualizer = mbAuthorizedTradeEqualizer
    End Function

    Friend Function AuthorizedOptionsModule() As Boolean
        AuthorizedOptionsModule = mbAuthorizedOptionsModule
    End Function

    Friend Function AuthorizedOptionsModule2() As Boolean
        AuthorizedOptionsModule2 = mbAuthorizedOptionsModule2
    End Function

    Friend Function AuthorizedOptionsModule3() As Boolean
        AuthorizedOptionsModule3 = mbAuthorizedOptionsModule3
    End Function

    Friend Function AuthorizedOptionsModule4() As Boolean
        AuthorizedOptionsModule4 = mbAuthorizedOptionsModule4
    End Function

    Friend Function AuthorizedOptionsModule5() As Boolean
        AuthorizedOptionsModule5 = mbAuthorizedOptionsModule5
    End Function

    Friend Function AuthorizedDalrizaInternal() As Boolean
        AuthorizedDalrizaInternal = mbAuthorizedDalrizaInternal
    End Function

    Friend Function AuthorizedDynamicTarget() As Boolean
        AuthorizedDynamicTarget = mbAuthorizedDynamicTarget
    End Function

    Friend Function AuthorizedPairTrader() As Boolean
        AuthorizedPairTrader = mbAuthorizedPairTrader
    End Function

    Friend Function AuthorizedProfitView() As Boolean
        AuthorizedProfitView = mbAuthorizedProfitView
    End Function

    Friend Function AuthorizedRecurring() As Boolean
        AuthorizedRecurring = mbAuthorizedRecurring
    End Function

    Friend Function OTXpress() As Boolean
        OTXpress = mbOTXpress
    End Function
    Friend Function OTXPS() As Boolean
        OTXPS = mbXPS
    End Function

    ''' <summary>
    ''' IDs 277, 278 and 279 have no branch of their own in AuthorizedSystem. These three functions
    ''' therefore read mabSystemAuthorized directly and need InitializeSystem to have run for each
    ''' ID.
    ''' </summary>
    Friend Function AuthorizedARM5StocksLiquid() As Boolean
        AuthorizedARM5StocksLiquid = AuthorizedSystem(277)
    End Function

    Friend Function AuthorizedARM5StocksRTM() As Boolean
        AuthorizedARM5StocksRTM = AuthorizedSystem(278)
    End Function

    Friend Function AuthorizedVBX3CB() As Boolean
        AuthorizedVBX3CB = AuthorizedSystem(279)
    End Function

    'This function will determine if the security descriptor will let us use this sytem.
    Friend Function AuthorizedSystem(ByVal nLibraryID As Integer) As Boolean
        ' Library ID 199 ignores its array entry and is granted by any ARM2 market flag. ID 208 is
        ' granted by its own entry or by any ARM3 or ARM4 market flag, so holding only the ARM4
        ' futures flag is enough for 208.
        If nLibraryID = 199 Then
            AuthorizedSystem = AuthorizedARM2Stocks() Or AuthorizedARM2Futures() Or AuthorizedARM2Funds()
        ElseIf nLibraryID = 208 Then
            'MAP to the new license
            AuthorizedSystem = mabSystemAuthorized(nLibraryID) Or AuthorizedARM3Stocks() Or AuthorizedARM3Futures() Or AuthorizedARM3Funds() Or AuthorizedARM4Stocks() Or AuthorizedARM4Futures() Or AuthorizedARM4Funds()
        ElseIf nLibraryID = 215 Then
            ' IDs 215, 220, 225 and 230 read the dedicated flags that InitializeSystem fills
            ' through the NSP initializers.
            AuthorizedSystem = AuthorizedNSP31()
        ElseIf nLibraryID = 220 Then
            AuthorizedSystem = AuthorizedNSP33()
        ElseIf nLibraryID = 225 Then
            AuthorizedSystem = AuthorizedNSP35()
        ElseIf nLibraryID = 230 Then
            AuthorizedSystem = AuthorizedNSP41()
        Else
            ' Any other ID indexes the array directly, so the ID must lie within its bounds. That
            ' holds once InitializeSystem has run for that ID or a higher one; otherwise an
            ' IndexOutOfRangeException is thrown.
            AuthorizedSystem = mabSystemAuthorized(nLibraryID)
        End If
    End Function

End Class
