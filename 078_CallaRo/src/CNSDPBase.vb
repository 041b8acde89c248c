Option Strict Off
Option Explicit On

''' <summary>
''' The bar data that every system, indicator and stop receives: the price arrays of one symbol
''' in one periodicity, with the symbol's description, its profit data and the way to reach the
''' bars of other symbols and periods through the data-profile manager (IOTDPMgr).
''' Record 0 is the oldest bar; NumRec bars are valid.
''' </summary>
Public MustInherit Class CNSDPBase
    Implements INSDP

    Protected mafOpen() As Single = {}
    Protected mafHigh() As Single = {}
    Protected mafLow() As Single = {}
    Protected mafClose() As Single = {}
    Protected mafVolume() As Single = {}
    Protected mafOpenInt() As Single = {}
    Protected madDate() As Date = {}
    Protected mlNumRec As Integer

    Protected msSymbol As String = ""
    Protected msCountry As String = ""
    Protected msExchange As String = ""
    Protected mnSymbolType As enuSymbolType
    Protected mdTickSize As Double
    Protected moPeriod As IPeriod
    Protected moDPMgr As IOTDPMgr
    Protected moPairDP1 As CNSDPBase
    Protected moPairDP2 As CNSDPBase
    Protected mnSpreadOperation As enuSpreadOperation
    Protected mafPairWeight1() As Single
    Protected mafPairWeight2() As Single

    Private moProfitData As IProfitData
    Private moOptionData As IOptionable
    Private mbSupportsOptions As Boolean
    Private ReadOnly moChildDPs As New Dictionary(Of String, CNSDPBase)

    ' Number of bars used by ATR
    Private Const ATR_PERIODS As Integer = 14

#Region "Members that the concrete profile supplies"

    Public MustOverride Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Public MustOverride Property TBO(ByVal nRec As Integer) As Integer
    Public MustOverride ReadOnly Property ArrTBO() As Integer()
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    Public MustOverride ReadOnly Property LastUpdated() As Date
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    Public MustOverride Function GetSymbolObject() As LandeBex
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
    Public MustOverride Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase

#End Region

#Region "Bars"

    Public ReadOnly Property NumRec() As Integer Implements INSDP.NumRec
        Get
            Return mlNumRec
        End Get
    End Property

    ''' <summary>
    ''' The bar arrays are functions of the profile (C# plug-ins call oDP.ArrClose()); INSDP reads
    ''' them as properties through the private members after ArrDate.
    ''' </summary>
    Public Function ArrOpen() As Single()
        Return mafOpen
    End Function

    Public Function ArrHigh() As Single()
        Return mafHigh
    End Function

    Public Function ArrLow() As Single()
        Return mafLow
    End Function

    Public Function ArrClose() As Single()
        Return mafClose
    End Function

    Public Function ArrVolume() As Single()
        Return mafVolume
    End Function

    Public ReadOnly Property ArrOpenInt() As Single() Implements INSDP.ArrOpenInt
        Get
            Return mafOpenInt
        End Get
    End Property

    Public ReadOnly Property ArrDate() As Date() Implements INSDP.ArrDate
        Get
            Return madDate
        End Get
    End Property

    Private ReadOnly Property INSDP_ArrOpen() As Single() Implements INSDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property

    Private ReadOnly Property INSDP_ArrHigh() As Single() Implements INSDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property

    Private ReadOnly Property INSDP_ArrLow() As Single() Implements INSDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property

    Private ReadOnly Property INSDP_ArrClose() As Single() Implements INSDP.ArrClose
        Get
            Return ArrClose()
        End Get
    End Property

    Private ReadOnly Property INSDP_ArrVolume() As Single() Implements INSDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property

    Public ReadOnly Property Open(ByVal lRec As Integer) As Single Implements INSDP.Open
        Get
            Return mafOpen(lRec)
        End Get
    End Property

    Public ReadOnly Property High(ByVal lRec As Integer) As Single Implements INSDP.High
        Get
            Return mafHigh(lRec)
        End Get
    End Property

    Public ReadOnly Property Low(ByVal lRec As Integer) As Single Implements INSDP.Low
        Get
            Return mafLow(lRec)
        End Get
    End Property

    Public ReadOnly Property Close(ByVal lRec As Integer) As Single Implements INSDP.Close
        Get
            Return mafClose(lRec)
        End Get
    End Property

    Public ReadOnly Property Volume(ByVal lRec As Integer) As Single Implements INSDP.Volume
        Get
            Return mafVolume(lRec)
        End Get
    End Property

    Public ReadOnly Property OpenInt(ByVal lRec As Integer) As Single Implements INSDP.OpenInt
        Get
            Return mafOpenInt(lRec)
        End Get
    End Property

    Public ReadOnly Property [Date](ByVal lRec As Integer) As Date Implements INSDP.Date
        Get
            Return madDate(lRec)
        End Get
    End Property

    ' The time at which the bar closes (the bar's date for daily and longer bars)
    Public ReadOnly Property CloseDate(ByVal lRec As Integer) As Date Implements INSDP.CloseDate
        Get
            If TradePeriodPC Is Nothing Then Return madDate(lRec)
            Return TradePeriodPC.MakeBarCloseDate(madDate(lRec))
        End Get
    End Property

    ' Average true range over ATR_PERIODS bars ending at lRec
    Public ReadOnly Property ATR(ByVal lRec As Integer) As Single Implements INSDP.ATR
        Get
            Return ATREx(lRec, ATR_PERIODS)
        End Get
    End Property

    ' Average true range over lPeriods bars ending at lRec (fewer at the start of the data)
    Public ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single Implements INSDP.ATREx
        Get
            If lRec >= mlNumRec Then lRec = mlNumRec - 1
            If lRec < 0 OrElse lPeriods < 1 Then Return 0
            Dim dSum As Double = 0
            Dim nCount As Integer = 0
            For n As Integer = lRec To Math.Max(0, lRec - lPeriods + 1) Step -1
                Dim fHigh As Single = mafHigh(n)
                Dim fLow As Single = mafLow(n)
                If n > 0 Then
                    fHigh = Math.Max(fHigh, mafClose(n - 1))
                    fLow = Math.Min(fLow, mafClose(n - 1))
                End If
                dSum += fHigh - fLow
                nCount += 1
            Next
            Return CSng(dSum / nCount)
        End Get
    End Property

    ' The last record whose date is at or before dDate; -1 when dDate is before the first bar. On
    ' intraday bars a day's trade date (its session's open), where the session opens before the
    ' day's first bar, finds that first bar
    Public Function FindRecordByDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByDate
        Dim nRec As Integer = FindRecord(madDate, dDate)
        Dim oDaily As INSTradePeriodPC = If(nRec + 1 < mlNumRec AndAlso (nRec < 0 OrElse madDate(nRec) <> dDate) AndAlso Periodicity < enuPeriodicity.enuPeriodDaily, TradePeriod(enuPeriodicity.enuPeriodDaily, 1), Nothing)
        If oDaily IsNot Nothing AndAlso oDaily.MakeTradeDate(dDate) = dDate AndAlso oDaily.MakeTradeDate(madDate(nRec + 1)) = dDate Then nRec += 1
        Return nRec
    End Function

    Public Function FindRecordByCloseDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByCloseDate
        If TradePeriodPC Is Nothing Then Return FindRecordByDate(dDate)
        Dim adClose(mlNumRec - 1) As Date
        For n As Integer = 0 To mlNumRec - 1
            adClose(n) = CloseDate(n)
        Next
        Return FindRecord(adClose, dDate)
    End Function

    Private Function FindRecord(ByVal adDates() As Date, ByVal dDate As Date) As Integer
        Dim nLow As Integer = 0
        Dim nHigh As Integer = mlNumRec - 1
        Dim nFound As Integer = -1
        While nLow <= nHigh
            Dim nMid As Integer = (nLow + nHigh) \ 2
            If adDates(nMid) <= dDate Then
                nFound = nMid
                nLow = nMid + 1
            Else
                nHigh = nMid - 1
            End If
        End While
        Return nFound
    End Function

    Public Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField) As Single()
        If Manager() Is Nothing Then Return Nothing
        Return Manager().GetFundamentalsSingle(msSymbol, msCountry, msExchange, mnSymbolType, nFundamental, madDate, mlNumRec)
    End Function

#End Region

#Region "Symbol and period"

    Public ReadOnly Property Symbol() As String Implements INSDP.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String Implements INSDP.Country
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String Implements INSDP.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType Implements INSDP.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double Implements INSDP.TickSize
        Get
            Return mdTickSize
        End Get
    End Property

    Public ReadOnly Property Period() As IPeriod Implements INSDP.Period
        Get
            Return moPeriod
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements INSDP.Periodicity
        Get
            If moPeriod Is Nothing Then Return enuPeriodicity.enuPeriodDaily
            Return moPeriod.Periodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short Implements INSDP.Compression
        Get
            If moPeriod Is Nothing Then Return 1
            Return moPeriod.Compression
        End Get
    End Property

    Public Property ProfitData() As IProfitData Implements INSDP.ProfitData
        Get
            Return moProfitData
        End Get
        Set(ByVal value As IProfitData)
            moProfitData = value
        End Set
    End Property

    Public Property OptionData() As IOptionable Implements INSDP.OptionData
        Get
            Return moOptionData
        End Get
        Set(ByVal value As IOptionable)
            moOptionData = value
        End Set
    End Property

    Public Property SupportsOptions() As Boolean
        Get
            Return mbSupportsOptions
        End Get
        Set(ByVal value As Boolean)
            mbSupportsOptions = value
        End Set
    End Property

    Private ReadOnly Property INSDP_SupportsOptions() As Boolean Implements INSDP.SupportsOptions
        Get
            Return mbSupportsOptions
        End Get
    End Property

    ' The trading calendar of this symbol in another periodicity
    Public ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements INSDP.TradePeriod
        Get
            If Manager() Is Nothing Then Return Nothing
            Return Manager().GetTradePeriod(msSymbol, msCountry, msExchange, nPeriodicity, nCompression)
        End Get
    End Property

#End Region

#Region "Other data profiles"

    Protected Function Manager() As IOTDPMgr
        If moDPMgr Is Nothing Then Return modMain.goIOTDPMgr
        Return moDPMgr
    End Function

    ' This symbol's daily data (itself when it is daily)
    Public Function GetDP() As CNSDPBase
        If Periodicity = enuPeriodicity.enuPeriodDaily AndAlso Compression = 1 Then Return Me
        Return GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
    End Function

    ' This symbol's index, sector, group ... (nType) or this symbol itself in another periodicity
    Public Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        If Manager() Is Nothing Then Return Nothing
        Dim sSymbol As String = msSymbol, sCountry As String = msCountry, sExchange As String = msExchange
        Dim nSymbolType As enuSymbolType = mnSymbolType
        Manager().GetConfirmingSymbolOT(nType, msSymbol, msCountry, msExchange, mnSymbolType, sSymbol, sCountry, sExchange, nSymbolType)
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)
    End Function

    Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        If Manager() Is Nothing Then Return Nothing
        Dim tDPSymbol As tSymbol
        Return CType(Manager().GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, True, bKeepReference), CNSDPBase)
    End Function

    Private Function INSDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDP
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function

    Private Function INSDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDPEx
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Private Function INSDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP Implements INSDP.GetDPExEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function

    ' Child profiles: this data in a higher periodicity, kept per periodicity, compression and offset
    Private Shared Function ChildKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String
        Return nPeriodicity & "|" & nCompression & "|" & nOffset
    End Function

    Public Function AddChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
        Dim oDP As CNSDPBase = CreateChildDP(nPeriodicity, nCompression, nPeriodicity, nCompression, nOffset, bDatesToUpperInterval)
        moChildDPs(ChildKey(nPeriodicity, nCompression, nOffset)) = oDP
        Return oDP
    End Function

    Public Function TryGetChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByRef oDP As CNSDPBase) As Boolean
        Return moChildDPs.TryGetValue(ChildKey(nPeriodicity, nCompression, nOffset), oDP)
    End Function

    Public Sub RemoveChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer)
        moChildDPs.Remove(ChildKey(nPeriodicity, nCompression, nOffset))
    End Sub

#End Region

#Region "Pairs"

    ' A pair (spread) profile is made of two legs
    Public ReadOnly Property IsPairTrader() As Boolean
        Get
            Return moPairDP1 IsNot Nothing AndAlso moPairDP2 IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property PairDP1() As CNSDPBase
        Get
            Return moPairDP1
        End Get
    End Property

    Public ReadOnly Property PairDP2() As CNSDPBase
        Get
            Return moPairDP2
        End Get
    End Property

    Public ReadOnly Property SpreadOperation() As enuSpreadOperation
        Get
            Return mnSpreadOperation
        End Get
    End Property

    Public ReadOnly Property PairPrice1(ByVal nPrice As enuPrice, ByVal dDate As Date) As Single
        Get
            Return LegPrice(moPairDP1, nPrice, dDate)
        End Get
    End Property

    Public ReadOnly Property PairPrice2(ByVal nPrice As enuPrice, ByVal dDate As Date) As Single
        Get
            Return LegPrice(moPairDP2, nPrice, dDate)
        End Get
    End Property

    Public ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            If mafPairWeight1 Is Nothing Then Return 1
            Return mafPairWeight1(nRec)
        End Get
    End Property

    Public ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            If mafPairWeight2 Is Nothing Then Return 1
            Return mafPairWeight2(nRec)
        End Get
    End Property

    ''' <summary>Makes this profile the pair of two legs (the data manager's, as it loads the pair)</summary>
    Public Sub SetPairDP(ByVal oPairDP1 As CNSDPBase, ByVal oPairDP2 As CNSDPBase)
        moPairDP1 = oPairDP1
        moPairDP2 = oPairDP2
    End Sub

    ''' <summary>
    ''' The pair's price ratio at each of its bars: leg 1's close over leg 2's close at the bar's
    ''' date (0 where leg 2 has none); Nothing for a profile that is no pair
    ''' </summary>
    Public Function ArrPairRatio() As Single()
        If Not IsPairTrader Then Return Nothing
        Dim afRatio(mlNumRec - 1) As Single
        For n As Integer = 0 To mlNumRec - 1
            Dim fPrice2 As Single = PairPrice2(enuPrice.enuClose, madDate(n))
            If fPrice2 <> 0 Then afRatio(n) = PairPrice1(enuPrice.enuClose, madDate(n)) / fPrice2
        Next
        Return afRatio
    End Function

    Private Shared Function LegPrice(ByVal oLeg As CNSDPBase, ByVal nPrice As enuPrice, ByVal dDate As Date) As Single
        If oLeg Is Nothing Then Return 0
        Dim nRec As Integer = oLeg.FindRecordByDate(dDate)
        If nRec < 0 Then Return 0
        Select Case nPrice
            Case enuPrice.enuOpen : Return oLeg.Open(nRec)
            Case enuPrice.enuHigh : Return oLeg.High(nRec)
            Case enuPrice.enuLow : Return oLeg.Low(nRec)
            Case enuPrice.enuVolume : Return oLeg.Volume(nRec)
            Case enuPrice.enuOpenInterest : Return oLeg.OpenInt(nRec)
            Case Else : Return oLeg.Close(nRec)
        End Select
    End Function

#End Region

End Class
