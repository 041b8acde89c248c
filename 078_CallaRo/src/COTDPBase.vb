' Declares the abstract operations a concrete bar-series data provider must supply: adding bars,
' managing calculations, TBO and date lookups, copying, trimming, and deriving child or aligned
' series. It also exposes the inherited CNSDPBase data through IOTDP. Interface members are
' private or shadowing wrappers that forward to the inherited or abstract member of the same
' meaning, casting interface-typed calculations, commodity data and seasonality data to their
' concrete base types. Several abstract members are declared both Overrides and Implements, so one
' subclass method satisfies CNSDPBase and IOTDP at once.
Option Strict On
Option Explicit On 
Public MustInherit Class COTDPBase
    Inherits CNSDPBase
    Implements IOTDP

    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean) Implements IOTDP.AddBar
    Public MustOverride Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer Implements IOTDP.AddBarsToDP
    ''' <summary>
    ''' These calculation members are typed to CCalculationsBase; the IOTDP wrappers further down
    ''' cast INSCalculations and call them.
    ''' </summary>
    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean Implements IOTDP.CalculationExist
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTDP.ConvertDateToTBO
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTDP.ConvertTBOToDate
    Public MustOverride ReadOnly Property Dirty() As Boolean Implements IOTDP.Dirty
    ''' <summary>
    ''' Both Copy overloads return IOTDP and reach the interface through Copy2 and Copy1, because
    ''' IOTDP.Copy is itself overloaded.
    ''' </summary>
    Public MustOverride Function Copy() As IOTDP
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP
    ''' <summary>
    ''' MustOverride Overrides re-declares an inherited member as abstract, so every concrete
    ''' subclass has to implement it even though CNSDPBase already declares it.
    ''' </summary>
    Public MustOverride Overrides ReadOnly Property ArrTBO() As Integer() Implements IOTDP.ArrTBO
    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer Implements IOTDP.FindRecordByTBO
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    Public MustOverride Overrides Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    ''' <summary>
    ''' The last argument, bSetTradePeriodDP, is absent from the interface version; the IOTDP
    ''' Initialize wrapper always passes True for it.
    ''' </summary>
    Public MustOverride Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean) Implements IOTDP.RemoveCalculations
    Public MustOverride Overrides Property TBO(ByVal nRec As Integer) As Integer Implements IOTDP.TBO
    Public MustOverride Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC Implements IOTDP.TradePeriodPC
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer) Implements IOTDP.UpdateCalculations
    ''' <summary>
    ''' ByRef array parameters here and on SetPriceArr let an implementation reassign the caller's
    ''' array variable, not just change its elements.
    ''' </summary>
    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer) Implements IOTDP.SetArrTBO
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date) Implements IOTDP.SetDate
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) Implements IOTDP.SetPrice
    Public MustOverride Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) Implements IOTDP.SetPriceArr
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer) Implements IOTDP.SetNumRec
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Function SeasonalityData() As CSeasonalityBase
    Public MustOverride Overrides Function GetSymbolObject() As LandeBex Implements IOTDP.GetSymbolObject
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTDP.SetSymbol
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
    Public MustOverride Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer Implements IOTDP.GetPivotPointForDate
    Public MustOverride Function GetDPMgr() As IOTDPMgr
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
    Public MustOverride Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
    Public MustOverride Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
    ' Initial size of this DP
    Public MustOverride Property InitialSize() As Integer Implements IOTDP.InitialSize
    Public MustOverride Overrides ReadOnly Property LastUpdated() As Date Implements IOTDP.LastUpdated

#Region "Interface Properties"

    ''' <summary>
    ''' Each property in this region returns the inherited member of the same name with no
    ''' conversion, giving IOTDP callers the same data that CNSDPBase callers see.
    ''' </summary>
    Private ReadOnly Property IOTDP_ArrClose() As Single() Implements IOTDP.ArrClose
        Get
            Return Me.ArrClose
        End Get
    End Property
    ' Array of Date contained in this DP
    Private ReadOnly Property IOTDP_ArrDate() As Date() Implements IOTDP.ArrDate
        Get
            Return Me.ArrDate
        End Get
    End Property
    ' Array of High contained in this DP
    Private ReadOnly Property IOTDP_ArrHigh() As Single() Implements IOTDP.ArrHigh
        Get
            Return Me.ArrHigh
        End Get
    End Property
    ' Array of Low contained in this DP
    Private ReadOnly Property IOTDP_ArrLow() As Single() Implements IOTDP.ArrLow
        Get
            Return Me.ArrLow
        End Get
    End Property
    ' Array of Open contained in this DP
    Private ReadOnly Property IOTDP_ArrOpen() As Single() Implements IOTDP.ArrOpen
        Get
            Return Me.ArrOpen
        End Get
    End Property
    ' Array of Volume contained in this DP
    Private ReadOnly Property IOTDP_ArrVolume() As Single() Implements IOTDP.ArrVolume
        Get
            Return Me.ArrVolume
        End Get
    End Property
    ' Array of open interest contained in this DP
    Private ReadOnly Property IOTDP_ArrOpenInt() As Single() Implements IOTDP.ArrOpenInt
        Get
            Return Me.ArrOpenInt
        End Get
    End Property
    ' Profit Data getter
    Private Property IOTDP_ProfitData() As IProfitData Implements IOTDP.ProfitData
        Get
            Return Me.ProfitData
        End Get
        Set(value As IProfitData)
            Me.ProfitData = value
        End Set
    End Property

    ' closing of the bar passed as parameter
    Private ReadOnly Property IOTDP_Close(ByVal nRec As Integer) As Single Implements IOTDP.Close
        Get
            ' The record index is passed straight through; this wrapper does no range check of its
            ' own.
            Return Me.Close(nRec)
        End Get
    End Property
    ' Compression of this DP
    Private ReadOnly Property IOTDP_Compression() As Short Implements IOTDP.Compression
        Get
            Return Me.Compression
        End Get
    End Property
    ' Country related to this DP
    Private ReadOnly Property IOTDP_Country() As String Implements IOTDP.Country
        Get
            Return Me.Country
        End Get
    End Property

    ' Date of the bar passed as parameter
    Private ReadOnly Property IOTDP_Date(ByVal nRec As Integer) As Date Implements IOTDP.Date
        Get
            Return Me.Date(nRec)
        End Get
    End Property
    ' Exchange related to this DP
    Private ReadOnly Property IOTDP_Exchange() As String Implements IOTDP.Exchange
        Get
            Return Me.Exchange
        End Get
    End Property
    ' Tick size of this DP
    Private ReadOnly Property IOTDP_TickSize() As Double Implements IOTDP.TickSize
        Get
            Return Me.TickSize
        End Get
    End Property
    ' Return the record for the specified date
    Private Function IOTDP_FindRecordByDate(ByVal dDate As Date) As Integer Implements IOTDP.FindRecordByDate
        Return FindRecordByDate(dDate)
    End Function
    ' Returns a DP specified symbol, country, exchange, type, periodicity and compression.
    Private Function IOTDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDP
        ' The inherited result is cast to IOTDP; CType throws if the returned object does not
        ' implement IOTDP, and Nothing passes through.
        Return CType(Me.GetDP(nType, nPeriodicity, nCompression), IOTDP)
    End Function
    ' Returns a DP specified symbol, country, exchange, type, periodicity and compression.
    Private Function IOTDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDPEx
        Return CType(Me.GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression), IOTDP)
    End Function
    ' Returns a DP specified symbol, country, exchange, type, periodicity and compression.
    Private Function IOTDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDP.GetDPExEx
        ' bKeepReference is forwarded unchanged; this is the only GetDP variant that exposes it.
        Return CType(Me.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference), IOTDP)
    End Function
    ' High of the bar passed as parameter
    Private ReadOnly Property IOTDP_High(ByVal nRec As Integer) As Single Implements IOTDP.High
        Get
            Return Me.High(nRec)
        End Get
    End Property
    ' Low of the bar passed as parameter
    Private ReadOnly Property IOTDP_Low(ByVal nRec As Integer) As Single Implements IOTDP.Low
        Get
            Return Me.Low(nRec)
        End Get
    End Property
    ' Open of the bar passed as parameter
    Private ReadOnly Property IOTDP_Open(ByVal nRec As Integer) As Single Implements IOTDP.Open
        Get
            Return Me.Open(nRec)
        End Get
    End Property
    ' Periodicity of the DP
    Private ReadOnly Property IOTDP_Periodicity() As enuPeriodicity Implements IOTDP.Periodicity
        Get
            Return Me.Periodicity
        End Get
    End Property
    ' Symbol of this DP
    Private ReadOnly Property IOTDP_Symbol() As String Implements IOTDP.Symbol
        Get
            Return Me.Symbol
        End Get
    End Property
    ' Type of the Symbol of this DP
    Private ReadOnly Property IOTDP_SymbolType() As enuSymbolType Implements IOTDP.SymbolType
        Get
            Return Me.SymbolType
        End Get
    End Property
    ' Volume of the bar passed as parameter
    Private ReadOnly Property IOTDP_Volume(ByVal nRec As Integer) As Single Implements IOTDP.Volume
        Get
            Return Me.Volume(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_OpenInt(ByVal nRec As Integer) As Single Implements IOTDP.OpenInt
        Get
            Return Me.OpenInt(nRec)
        End Get
    End Property
    ' Number of records (bars) contained in this DP
    Private ReadOnly Property IOTDP_NumRec() As Integer Implements IOTDP.NumRec
        Get
            Return Me.NumRec
        End Get
    End Property


#End Region

#Region "Interface Methods"

    ' Adds a calculation to this DP
    Private Sub IOTDP_AddCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.AddCalculation
        ' CType throws InvalidCastException for an INSCalculations object that is not a
        ' CCalculationsBase.
        AddCalculation(CType(oCalculation, CCalculationsBase))
    End Sub
    ' Returns a calculation from this DP
    Private Function IOTDP_GetCalculation(ByVal sIdentifier As String) As INSCalculations Implements IOTDP.GetCalculation
        ' No cast is needed here. Under Option Strict the implicit widening from CCalculationsBase
        ' to INSCalculations compiles only because that class implements the interface.
        Return GetCalculation(sIdentifier)
    End Function

    ' Returns a DP calculation
    Private Function IOTDP_GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations Implements IOTDP.GetDPCalculation
        Return GetDPCalculation(nType, nTerm, afParam)
    End Function
    ' Initialization function for the DP
    Private Sub IOTDP_Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData) Implements IOTDP.Initialize
        ' Commodity and seasonality data are cast to CCOTCommodityDataBase and CSeasonalityBase,
        ' so other implementations of those interfaces make the call throw.
        Initialize(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, oTimeframe, oTradePeriod, oDPMgr, CType(oCOTCmdtyData, CCOTCommodityDataBase), CType(oSeasonalityData, CSeasonalityBase), True)
    End Sub
    ' Removes a calculation from this DP
    Private Sub IOTDP_RemoveCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.RemoveCalculation
        RemoveCalculation(CType(oCalculation, CCalculationsBase))
    End Sub
    ' Returns a copy of this DP
    Public Shadows Function Copy2() As IOTDP Implements IOTDP.Copy
        ' Renamed wrappers let each IOTDP.Copy overload map to a distinct method, while the
        ' abstract Copy overloads keep their names.
        Return Copy()
    End Function
    ' Returns a copy of this DP with the specified number of records
    Public Shadows Function Copy1(ByVal nNumRec As Integer) As IOTDP Implements IOTDP.Copy
        Return Copy(nNumRec)
    End Function

    ' Returns an array of float representing the selected financial data
    Public Shadows Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField) As Single() Implements IOTDP.ArrFundamentalsSingle
        ' Me is cast to CNSDPBase so the call reaches the inherited ArrFundamentalsSingle; calling
        ' it through Me would pick this shadowing method and recurse.
        Return CType(Me, CNSDPBase).ArrFundamentalsSingle(nFundamental)
    End Function

#End Region

End Class
