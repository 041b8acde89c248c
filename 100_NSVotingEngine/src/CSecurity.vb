Option Strict On
Option Explicit On

''' <summary>
''' The strategy engine's licence check (goSecurity), in no folder of this part: written for this
''' project from its callers, in the form of 084's and 082's CSecurity. The program that hosts the
''' engine creates it before the engine starts; Initialize asks the platform's licence service for
''' each feature through an Authorize event that carries a fresh key and a CSecurityDescriptor, and
''' each Authorized* answers what the service granted. That service is not part of this program:
''' no handler answers, so every Authorized* answers False (refused).
''' </summary>
<ComClass(CSecurityClassId, CSecurityInterfaceId, CSecurityEventID)>
Public Class CSecurity

    Private msPath As String
    Private mabSystemAuthorized() As Boolean = {True}
    Private mbXPS, mbPRO, mbStrategyBuilder, mbITS, mbATM3, mbMoneyZone2, mbDalrizaInternal As Boolean
    Private mbARM2Stocks, mbARM2Futures, mbARM2Funds, mbARM3Stocks, mbARM3Futures, mbARM3Funds As Boolean
    Private mbARM4Stocks, mbARM4Futures, mbARM4Funds As Boolean
    Private mbNSP31, mbNSP33, mbNSP35, mbNSP41, mbRTX3, mbFulcrumBlock As Boolean
    Private mbStrategyWizard3, mbTradeScope2, mbOptionsModule5 As Boolean

    Public Event UpdateSystemsAuthorization As GartaRa.UpdateSystemsAuthorizationEventHandler
    Public Event AuthorizeSystem As GartaRa.AuthorizeSystemEventHandler
    Public Event AuthorizeXPS As GartaRa.AuthorizeXPSEventHandler
    Public Event AuthorizePRO As GartaRa.AuthorizePROEventHandler
    Public Event AuthorizeStrategyBuilder As GartaRa.AuthorizeStrategyBuilderEventHandler
    Public Event AuthorizeITS As GartaRa.AuthorizeITSEventHandler
    Public Event AuthorizeATM3 As GartaRa.AuthorizeATM3EventHandler
    Public Event AuthorizeMoneyZone2 As GartaRa.AuthorizeMoneyZone2EventHandler
    Public Event AuthorizeDalrizaInternal As GartaRa.AuthorizeDalrizaInternalEventHandler
    Public Event AuthorizeARM2Stocks As GartaRa.AuthorizeARM2StocksEventHandler
    Public Event AuthorizeARM2Futures As GartaRa.AuthorizeARM2FuturesEventHandler
    Public Event AuthorizeARM2Funds As GartaRa.AuthorizeARM2FundsEventHandler
    Public Event AuthorizeARM3Stocks As GartaRa.AuthorizeARM3StocksEventHandler
    Public Event AuthorizeARM3Futures As GartaRa.AuthorizeARM3FuturesEventHandler
    Public Event AuthorizeARM3Funds As GartaRa.AuthorizeARM3FundsEventHandler
    Public Event AuthorizeARM4Stocks As GartaRa.AuthorizeARM4StocksEventHandler
    Public Event AuthorizeARM4Futures As GartaRa.AuthorizeARM4FuturesEventHandler
    Public Event AuthorizeARM4Funds As GartaRa.AuthorizeARM4FundsEventHandler
    Public Event AuthorizeNSP31 As GartaRa.AuthorizeNSP31EventHandler
    Public Event AuthorizeNSP33 As GartaRa.AuthorizeNSP33EventHandler
    Public Event AuthorizeNSP35 As GartaRa.AuthorizeNSP35EventHandler
    Public Event AuthorizeNSP41 As GartaRa.AuthorizeNSP41EventHandler
    Public Event AuthorizeRTX3 As GartaRa.AuthorizeRTX3EventHandler
    Public Event AuthorizeFulcrumBlock As GartaRa.AuthorizeFulcrumBlockEventHandler
    Public Event AuthorizeStrategyWizard3 As GartaRa.AuthorizeStrategyWizard3EventHandler
    Public Event AuthorizeTradeScope2 As GartaRa.AuthorizeTradeScope2EventHandler
    Public Event AuthorizeOptionsModule5 As GartaRa.AuthorizeOptionsModule5EventHandler

    Public Sub New()
        MyBase.New()
        ' The last instance made is the engine's licence check
        goSecurity = Me
        Randomize()
        msPath = PelviLix.CUtility.GetDirectoryCommonApplicationData() & "\NS.lfi"
    End Sub

    ' Asks the licence service through one Authorize event: a fresh key, and the descriptor that
    ' the handler answers through
    Private Function Ask(ByVal delRaise As Action(Of Byte(), PelviLix.CSecurityDescriptor)) As Boolean
        Dim abKey(127) As Byte
        For i As Integer = 0 To abKey.Length - 1
            abKey(i) = CByte(Rnd() * 255)
        Next
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        delRaise(abKey, oSD)
        Return oSD.Authorized
    End Function

    Friend Sub Initialize()
        ReDim mabSystemAuthorized(0)
        mabSystemAuthorized(0) = True
        mbXPS = Ask(Sub(ab, oSD) RaiseEvent AuthorizeXPS(ab, oSD))
        mbPRO = Ask(Sub(ab, oSD) RaiseEvent AuthorizePRO(ab, oSD))
        mbStrategyBuilder = Ask(Sub(ab, oSD) RaiseEvent AuthorizeStrategyBuilder(ab, oSD))
        mbITS = Ask(Sub(ab, oSD) RaiseEvent AuthorizeITS(ab, oSD))
        mbATM3 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeATM3(ab, oSD))
        mbMoneyZone2 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeMoneyZone2(ab, oSD))
        mbDalrizaInternal = Ask(Sub(ab, oSD) RaiseEvent AuthorizeDalrizaInternal(ab, oSD))
        mbARM2Stocks = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM2Stocks(ab, oSD))
        mbARM2Futures = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM2Futures(ab, oSD))
        mbARM2Funds = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM2Funds(ab, oSD))
        mbARM3Stocks = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM3Stocks(ab, oSD))
        mbARM3Futures = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM3Futures(ab, oSD))
        mbARM3Funds = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM3Funds(ab, oSD))
        mbARM4Stocks = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM4Stocks(ab, oSD))
        mbARM4Futures = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM4Futures(ab, oSD))
        mbARM4Funds = Ask(Sub(ab, oSD) RaiseEvent AuthorizeARM4Funds(ab, oSD))
        mbNSP31 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeNSP31(ab, oSD))
        mbNSP33 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeNSP33(ab, oSD))
        mbNSP35 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeNSP35(ab, oSD))
        mbNSP41 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeNSP41(ab, oSD))
        mbRTX3 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeRTX3(ab, oSD))
        mbFulcrumBlock = Ask(Sub(ab, oSD) RaiseEvent AuthorizeFulcrumBlock(ab, oSD))
        mbStrategyWizard3 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeStrategyWizard3(ab, oSD))
        mbTradeScope2 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeTradeScope2(ab, oSD))
        mbOptionsModule5 = Ask(Sub(ab, oSD) RaiseEvent AuthorizeOptionsModule5(ab, oSD))
    End Sub

    ''' <summary>Asks the licence service for a plug-in library's ID; AuthorizedSystem reads the answer</summary>
    Friend Sub SystemsAuthorization(ByVal oLibrary As CLibraryBase, ByVal nLibraryID As Integer, ByVal sSysFile As String)
        RaiseEvent UpdateSystemsAuthorization(nLibraryID, sSysFile, If(oLibrary Is Nothing, "Unknown", oLibrary.Name))
        If nLibraryID >= mabSystemAuthorized.Length Then ReDim Preserve mabSystemAuthorized(nLibraryID)
        mabSystemAuthorized(nLibraryID) = Ask(Sub(ab, oSD) RaiseEvent AuthorizeSystem(ab, nLibraryID, oSD))
    End Sub

    ''' <summary>The customer number of the registration file (0 where there is none)</summary>
    Friend ReadOnly Property CustomerNumber() As Integer
        Get
            Dim sKeys As String = PelviLix.CIni.LoadStringFromIni(msPath, "KEYS_LNG", "1", "0")
            Return If(IsNumeric(sKeys), CInt(sKeys), 0)
        End Get
    End Property

    ''' <summary>The library IDs with a licence of their own answer that licence; an ID never asked for answers False</summary>
    Friend Function AuthorizedSystem(ByVal nLibraryID As Integer) As Boolean
        Select Case nLibraryID
            Case 199 : Return AuthorizedARM2Stocks() Or AuthorizedARM2Futures() Or AuthorizedARM2Funds()
            Case 215 : Return mbNSP31
            Case 220 : Return mbNSP33
            Case 225 : Return mbNSP35
            Case 230 : Return mbNSP41
        End Select
        Dim bAuthorized As Boolean = nLibraryID >= 0 AndAlso nLibraryID < mabSystemAuthorized.Length AndAlso mabSystemAuthorized(nLibraryID)
        If nLibraryID = 208 Then bAuthorized = bAuthorized Or mbARM3Stocks Or mbARM3Futures Or mbARM3Funds Or mbARM4Stocks Or mbARM4Futures Or mbARM4Funds
        Return bAuthorized
    End Function

    Friend Function OTXPS() As Boolean
        Return mbXPS
    End Function
    Friend Function AuthorizedPRO() As Boolean
        Return mbPRO
    End Function
    Friend Function AuthorizedEditFlowchart() As Boolean
        Return mbStrategyBuilder
    End Function
    Friend Function AuthorizedRunAdvancedStrategies() As Boolean
        Return mbStrategyBuilder Or mbARM3Stocks Or mbARM3Futures Or mbARM3Funds Or mbARM4Stocks Or mbARM4Futures Or mbARM4Funds
    End Function
    Friend Function AuthorizedITS() As Boolean
        Return mbITS
    End Function
    Friend Function AuthorizedATM3() As Boolean
        Return mbATM3
    End Function
    Friend Function AuthorizedMoneyZone2() As Boolean
        Return mbMoneyZone2
    End Function
    Friend Function AuthorizedDalrizaInternal() As Boolean
        Return mbDalrizaInternal
    End Function
    Friend Function AuthorizedARM2Stocks() As Boolean
        Return mbARM2Stocks
    End Function
    Friend Function AuthorizedARM2Futures() As Boolean
        Return mbARM2Futures
    End Function
    Friend Function AuthorizedARM2Funds() As Boolean
        Return mbARM2Funds
    End Function
    Friend Function AuthorizedARM3Stocks() As Boolean
        Return mbARM3Stocks
    End Function
    Friend Function AuthorizedARM3Futures() As Boolean
        Return mbARM3Futures
    End Function
    Friend Function AuthorizedARM3Funds() As Boolean
        Return mbARM3Funds
    End Function
    Friend Function AuthorizedARM4Stocks() As Boolean
        Return mbARM4Stocks
    End Function
    Friend Function AuthorizedARM4Futures() As Boolean
        Return mbARM4Futures
    End Function
    Friend Function AuthorizedARM4Funds() As Boolean
        Return mbARM4Funds
    End Function
    Friend Function AuthorizedNSP31() As Boolean
        Return mbNSP31
    End Function
    Friend Function AuthorizedNSP33() As Boolean
        Return mbNSP33
    End Function
    Friend Function AuthorizedNSP35() As Boolean
        Return mbNSP35
    End Function
    Friend Function AuthorizedNSP41() As Boolean
        Return mbNSP41
    End Function
    Friend Function AuthorizedRTX3() As Boolean
        Return mbRTX3
    End Function
    Friend Function AuthorizedFulcrumBlock() As Boolean
        Return mbFulcrumBlock
    End Function
    Friend Function AuthorizedStrategyWizard3() As Boolean
        Return mbStrategyWizard3
    End Function
    Friend Function AuthorizedTradeScope2() As Boolean
        Return mbTradeScope2
    End Function
    Friend Function AuthorizedOptionsModule5() As Boolean
        Return mbOptionsModule5
    End Function
    Friend Function AuthorizedARM5StocksLiquid() As Boolean
        Return AuthorizedSystem(277)
    End Function
    Friend Function AuthorizedARM5StocksRTM() As Boolean
        Return AuthorizedSystem(278)
    End Function
    Friend Function AuthorizedVBX3CB() As Boolean
        Return AuthorizedSystem(279)
    End Function

    ''' <summary>The ARM licence of the symbol's market: funds, futures, or stocks for the other stock-like types</summary>
    Friend Function AuthorizedARM2(ByVal nSymbolType As enuSymbolType) As Boolean
        Return ByMarket(nSymbolType, mbARM2Stocks, mbARM2Futures, mbARM2Funds)
    End Function
    Friend Function AuthorizedARM3(ByVal nSymbolType As enuSymbolType) As Boolean
        Return ByMarket(nSymbolType, mbARM3Stocks, mbARM3Futures, mbARM3Funds)
    End Function
    Friend Function AuthorizedARM4(ByVal nSymbolType As enuSymbolType) As Boolean
        Return ByMarket(nSymbolType, mbARM4Stocks, mbARM4Futures, mbARM4Funds)
    End Function

    Private Shared Function ByMarket(ByVal nSymbolType As enuSymbolType, ByVal bStocks As Boolean, ByVal bFutures As Boolean, ByVal bFunds As Boolean) As Boolean
        Select Case nSymbolType
            Case enuSymbolType.MutualFund
                Return bFunds
            Case enuSymbolType.Futures, enuSymbolType.ContinuationContract, enuSymbolType.CashFuture
                Return bFutures
            Case enuSymbolType.Stock, enuSymbolType.ExternalStock, enuSymbolType.FTImportStock, enuSymbolType.Index, enuSymbolType.ETF,
                 enuSymbolType.CalculatedSeries, enuSymbolType.MutualFundStock, enuSymbolType.CalculatedIndex, enuSymbolType.SpreadStock
                Return bStocks
            Case Else
                Return False
        End Select
    End Function

End Class
