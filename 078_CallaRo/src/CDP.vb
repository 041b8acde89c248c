Option Strict Off
Option Explicit On

''' <summary>
''' The concrete data profile: the bars of one symbol in one periodicity, filled with
''' SetPriceArr/AddBar/AddBarsToDP, with their time-bar offsets (TBO), the calculations that
''' are kept on the data, and child profiles in higher periodicities built from these bars.
''' </summary>
Public Class CDP
    Inherits COTDPBase

    Private malTBO() As Integer = {}
    Private moTradePeriod As INSTradePeriodPC
    Private moCOTData As CCOTCommodityDataBase
    Private moSeasonality As CSeasonalityBase
    Private mnInitialSize As Integer
    Private mdLastUpdated As Date
    Private mbDirty As Boolean
    Private ReadOnly moCalculations As New List(Of CCalculationsBase)

    ' Day 0 of the time-bar offsets
    Private Shared ReadOnly mdBaseDate As Date = #1/1/1900#

#Region "Initialization"

    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        SetSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        mdTickSize = dTickSize
        moPeriod = oTimeframe
        moTradePeriod = oTradePeriod
        moDPMgr = oDPMgr
        moCOTData = oCOTCmdtyData
        moSeasonality = oSeasonalityData
        If bSetTradePeriodDP AndAlso oTradePeriod IsNot Nothing Then oTradePeriod.SetDP(Me)
    End Sub

    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
    End Sub

    Public Overrides Property InitialSize() As Integer
        Get
            Return mnInitialSize
        End Get
        Set(ByVal value As Integer)
            mnInitialSize = value
        End Set
    End Property

    Public Overrides ReadOnly Property LastUpdated() As Date
        Get
            Return mdLastUpdated
        End Get
    End Property

    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
        Get
            Return moTradePeriod
        End Get
    End Property

    Public Overrides Function GetDPMgr() As IOTDPMgr
        Return Manager()
    End Function

    Public Overrides Function GetSymbolObject() As LandeBex
        If Manager() Is Nothing Then Return Nothing
        Return Manager().GetSymbolObject(Me)
    End Function

    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Return moCOTData
    End Function

    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
        moCOTData = oCOTData
    End Sub

    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Return moSeasonality
    End Function

#End Region

#Region "Bars"

    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
        SetNumRec(lNumRec)
        For n As Integer = 0 To lNumRec - 1
            mafOpen(n) = afOpen(n)
            mafHigh(n) = afHigh(n)
            mafLow(n) = afLow(n)
            mafClose(n) = afClose(n)
            If afVolume IsNot Nothing Then mafVolume(n) = afVolume(n)
            madDate(n) = adDate(n)
            If afOpenInt IsNot Nothing AndAlso n < afOpenInt.Length Then mafOpenInt(n) = afOpenInt(n)
        Next
        ProcessDP(True, False, 0, False)
    End Sub

    ' Sets the number of bars, keeping the bars that stay
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        ReDim Preserve mafOpen(lNumRec - 1)
        ReDim Preserve mafHigh(lNumRec - 1)
        ReDim Preserve mafLow(lNumRec - 1)
        ReDim Preserve mafClose(lNumRec - 1)
        ReDim Preserve mafVolume(lNumRec - 1)
        ReDim Preserve mafOpenInt(lNumRec - 1)
        ReDim Preserve madDate(lNumRec - 1)
        ReDim Preserve malTBO(lNumRec - 1)
        mlNumRec = lNumRec
        mbDirty = True
        mdLastUpdated = Now
    End Sub

    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        mafOpen(nRec) = fOpen
        mafHigh(nRec) = fHigh
        mafLow(nRec) = fLow
        mafClose(nRec) = fClose
        mafVolume(nRec) = fVolume
        mafOpenInt(nRec) = fOpenInt
        mbDirty = True
    End Sub

    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        madDate(nRec) = dDate
        malTBO(nRec) = ConvertDateToTBO(dDate, Periodicity, Compression)
        mbDirty = True
    End Sub

    ' A new bar after the last one, or the last bar again when its date is the last bar's
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
        Dim nRec As Integer = mlNumRec
        If nRec > 0 AndAlso madDate(nRec - 1) = dDate Then
            nRec -= 1
        Else
            SetNumRec(mlNumRec + 1)
        End If
        madDate(nRec) = dDate
        malTBO(nRec) = lTBO
        SetPrice(nRec, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)
        If bLastBar Then UpdateCalculations(nRec)
    End Sub

    ' Adds the bars dated after the last bar; returns the number of bars now held
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
        Dim nFirstNew As Integer = mlNumRec
        For n As Integer = 0 To nNumBars - 1
            If mlNumRec = 0 OrElse adDate(n) > madDate(mlNumRec - 1) Then
                Dim fOpenInt As Single = 0
                If afOpenInt IsNot Nothing AndAlso n < afOpenInt.Length Then fOpenInt = afOpenInt(n)
                AddBar(adDate(n), ConvertDateToTBO(adDate(n), Periodicity, Compression), afOpen(n), afHigh(n), afLow(n), afClose(n), afVolume(n), fOpenInt, False)
            End If
        Next
        If mlNumRec > nFirstNew Then UpdateCalculations(nFirstNew)
        Return mlNumRec
    End Function

    ' Works out the time-bar offsets and brings the calculations up to date
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
        If bCalcTBO Then
            For n As Integer = lStartRec To mlNumRec - 1
                malTBO(n) = ConvertDateToTBO(madDate(n), Periodicity, Compression)
            Next
        End If
        If bTraceData Then modOTError.TraceInfo("DP {0}: {1} bars", msSymbol, mlNumRec)
        UpdateCalculations(lStartRec)
    End Sub

    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        For n As Integer = 0 To mlNumRec - 1
            mafOpen(n) *= fPriceModifier
            mafHigh(n) *= fPriceModifier
            mafLow(n) *= fPriceModifier
            mafClose(n) *= fPriceModifier
        Next
        UpdateCalculations(0)
    End Sub

    ' Drops the bars after dEndDate; True when any were dropped
    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
        Dim nLast As Integer = FindRecordByDate(dEndDate)
        If nLast = mlNumRec - 1 Then Return False
        SetNumRec(nLast + 1)
        Return True
    End Function

    ' Drops the bars before dStartDate; True when any were dropped
    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
        Dim nFirst As Integer = FindRecordByDate(dStartDate)
        If nFirst >= 0 AndAlso madDate(nFirst) < dStartDate Then nFirst += 1
        If nFirst <= 0 Then Return False
        Dim nKeep As Integer = mlNumRec - nFirst
        Array.Copy(mafOpen, nFirst, mafOpen, 0, nKeep)
        Array.Copy(mafHigh, nFirst, mafHigh, 0, nKeep)
        Array.Copy(mafLow, nFirst, mafLow, 0, nKeep)
        Array.Copy(mafClose, nFirst, mafClose, 0, nKeep)
        Array.Copy(mafVolume, nFirst, mafVolume, 0, nKeep)
        Array.Copy(mafOpenInt, nFirst, mafOpenInt, 0, nKeep)
        Array.Copy(madDate, nFirst, madDate, 0, nKeep)
        Array.Copy(malTBO, nFirst, malTBO, 0, nKeep)
        SetNumRec(nKeep)
        UpdateCalculations(0)
        Return True
    End Function

    Public Overrides Function Copy() As IOTDP
        Return Copy(mlNumRec)
    End Function

    ' A copy holding the first nNumRec bars
    Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
        Dim oDP As New CDP
        oDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, moPeriod, moTradePeriod, moDPMgr, moCOTData, moSeasonality, False)
        oDP.ProfitData = ProfitData
        oDP.OptionData = OptionData
        oDP.SetPriceArr(Math.Min(nNumRec, mlNumRec), mafOpen, mafHigh, mafLow, mafClose, mafVolume, madDate, mafOpenInt)
        Return oDP
    End Function

#End Region

#Region "Time-bar offsets"

    Public Overrides Property TBO(ByVal nRec As Integer) As Integer
        Get
            Return malTBO(nRec)
        End Get
        Set(ByVal value As Integer)
            malTBO(nRec) = value
        End Set
    End Property

    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            Return malTBO
        End Get
    End Property

    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        For n As Integer = 0 To Math.Min(mlNumRec, alTBO.Length) - 1
            malTBO(n) = alTBO(n)
        Next
    End Sub

    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Dim n As Integer = Array.BinarySearch(malTBO, 0, mlNumRec, lTBO)
        If n >= 0 Then Return n
        Return (Not n) - 1
    End Function

    ' The bar of the symbol's trade period in that periodicity (its own, or the one the data-profile
    ' manager hands out) that holds dDate; where there is none, the number of whole periods from
    ' 1/1/1900 to dDate (trading days for daily bars)
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim oTradePeriod As INSTradePeriodPC = OwnTradePeriod(nPeriodicity, nCompression)
        If oTradePeriod IsNot Nothing Then Return oTradePeriod.ConvertDateToTBO(dDate)
        If nCompression < 1 Then nCompression = 1
        Dim nDays As Integer = CInt((dDate.Date - mdBaseDate).TotalDays)
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodDaily
                Dim nWeekDays As Integer = (nDays \ 7) * 5 + Math.Min(nDays Mod 7, 5)
                Return nWeekDays \ nCompression
            Case enuPeriodicity.enuPeriodWeekly
                Return (nDays \ 7) \ nCompression
            Case enuPeriodicity.enuPeriodMonthly
                Return ((dDate.Year - 1900) * 12 + dDate.Month - 1) \ nCompression
            Case enuPeriodicity.enuPeriodQuarterly
                Return ((dDate.Year - 1900) * 4 + (dDate.Month - 1) \ 3) \ nCompression
            Case enuPeriodicity.enuPeriodYearly
                Return (dDate.Year - 1900) \ nCompression
            Case Else
                Return CInt((dDate - mdBaseDate).TotalMinutes) \ nCompression
        End Select
    End Function

    ' The first date of the period that lTBO counts (the inverse of ConvertDateToTBO)
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim oTradePeriod As INSTradePeriodPC = OwnTradePeriod(nPeriodicity, nCompression)
        If oTradePeriod IsNot Nothing Then Return oTradePeriod.ConvertTBOToDate(lTBO)
        If nCompression < 1 Then nCompression = 1
        Dim nCount As Integer = lTBO * nCompression
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodDaily
                Return mdBaseDate.AddDays((nCount \ 5) * 7 + nCount Mod 5)
            Case enuPeriodicity.enuPeriodWeekly
                Return mdBaseDate.AddDays(nCount * 7)
            Case enuPeriodicity.enuPeriodMonthly
                Return mdBaseDate.AddMonths(nCount)
            Case enuPeriodicity.enuPeriodQuarterly
                Return mdBaseDate.AddMonths(nCount * 3)
            Case enuPeriodicity.enuPeriodYearly
                Return mdBaseDate.AddYears(nCount)
            Case Else
                Return mdBaseDate.AddMinutes(nCount)
        End Select
    End Function

    Private Function OwnTradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        If moTradePeriod IsNot Nothing AndAlso nPeriodicity = Periodicity AndAlso nCompression = Compression Then Return moTradePeriod
        Return TradePeriod(nPeriodicity, nCompression)
    End Function

#End Region

#Region "Calculations"

    ' The classes of the calculations that GetDPCalculation makes, by enuDPCalculationType
    Private Shared ReadOnly masCalculationClasses() As String = {"", "GartaRa.CCalc_DPVolatility", "GartaRa.CCalc_DPTrendLines", "GartaRa.CCalc_DPZigZags", "GartaRa.CCalc_DPMedian", "GartaRa.CCalc_SimpleMovAvg", "GartaRa.CCalc_DPCOTData", "GartaRa.CCalc_PointAndFigure", "GartaRa.CCalc_DPSWLevels", "GartaRa.CCalc_EquityCurve", "GartaRa.CCalc_OptionP_LCurves", "GartaRa.CCalc_WildersPivots", "GartaRa.CCalc_DynamicTarget"}
    Private ReadOnly moNative As New List(Of CCalculationsBase)

    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        If Not CalculationExist(oCalculation.UniqueID) Then moCalculations.Add(oCalculation)
        oCalculation.Calculate(Me, 0)
    End Sub

    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Return GetCalculation(sIdentifier) IsNot Nothing
    End Function

    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
        Return moCalculations.Find(Function(oCalc) oCalc.UniqueID = sIdentifier)
    End Function

    Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
        moCalculations.RemoveAll(Function(oCalc) oCalc.UniqueID = oCalculation.UniqueID)
    End Sub

    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        moCalculations.RemoveAll(Function(oCalc) bIncludeNative OrElse Not moNative.Contains(oCalc))
        If bIncludeNative Then moNative.Clear()
    End Sub

    ' Recalculates from lStartRec on, in update order (some calculations read others)
    Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
        For Each oCalc As CCalculationsBase In moCalculations.OrderBy(Function(o) o.UpdateOrder).ToList()
            oCalc.Calculate(Me, lStartRec)
        Next
        mbDirty = False
    End Sub

    ' The calculation of the given type, term and parameters on these data, made once and kept
    Public Overrides Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
        Dim oType As Type = Nothing
        For Each oAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            oType = oAssembly.GetType(masCalculationClasses(nType))
            If oType IsNot Nothing Then Exit For
        Next
        If oType Is Nothing Then Return Nothing
        Dim oCalc As CCalculationsBase = CType(Activator.CreateInstance(oType), CCalculationsBase)
        oCalc.Term = nTerm
        If afParam IsNot Nothing Then
            For n As Integer = 0 To Math.Min(afParam.Length, oCalc.NumParameters) - 1
                oCalc.ParameterValue(n) = afParam(n)
            Next
        End If
        Dim oKept As CCalculationsBase = GetCalculation(oCalc.UniqueID)
        If oKept IsNot Nothing Then Return oKept
        moNative.Add(oCalc)
        AddCalculation(oCalc)
        Return oCalc
    End Function

    ' The bar of the last confirmed peak or valley (of the medium-term pivot points) as of
    ' dMarketDate; -1 when there is none
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Dim nRec As Integer = FindRecordByDate(dMarketDate)
        Dim oPivots As CCalculationsBase = GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, Nothing)
        If nRec < 0 OrElse oPivots Is Nothing Then Return -1
        Select Case nPivotPointType
            Case enuPivotPointType.enuPeak : Return oPivots.ArrayIntegerData(0)(nRec)
            Case enuPivotPointType.enuValley : Return oPivots.ArrayIntegerData(1)(nRec)
            Case Else : Return Math.Max(oPivots.ArrayIntegerData(0)(nRec), oPivots.ArrayIntegerData(1)(nRec))
        End Select
    End Function

#End Region

#Region "Child profiles"

    ' These bars gathered into bars of the upper periodicity
    Public Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
        Dim oChild As New CDP
        oChild.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, Nothing, Nothing, moDPMgr, moCOTData, moSeasonality, False)
        oChild.ProfitData = ProfitData
        Dim nLastKey As Integer = Integer.MinValue
        For n As Integer = 0 To mlNumRec - 1
            Dim nKey As Integer = ConvertDateToTBO(madDate(n), nUpperPeriodicity, nUpperCompression)
            Dim dDate As Date = madDate(n)
            If bDatesToUpperInterval Then dDate = ConvertTBOToDate(nKey, nUpperPeriodicity, nUpperCompression)
            If nKey <> nLastKey Then
                oChild.AddBar(dDate, nKey, mafOpen(n), mafHigh(n), mafLow(n), mafClose(n), mafVolume(n), mafOpenInt(n), False)
                nLastKey = nKey
            Else
                Dim nRec As Integer = oChild.NumRec - 1
                oChild.SetPrice(nRec, oChild.Open(nRec), Math.Max(oChild.High(nRec), mafHigh(n)), Math.Min(oChild.Low(nRec), mafLow(n)), mafClose(n), oChild.Volume(nRec) + mafVolume(n), mafOpenInt(n))
                If Not bDatesToUpperInterval Then oChild.SetDate(nRec, dDate) : oChild.TBO(nRec) = nKey
            End If
        Next
        Return oChild
    End Function

    ' One bar per bar of these data, holding the upper-periodicity bar as it stood at that bar
    ' (enuUsePreviousBar: the last completed upper bar)
    Public Overrides Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
        Dim oAligned As New CDP
        oAligned.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, moPeriod, moTradePeriod, moDPMgr, moCOTData, moSeasonality, False)
        oAligned.SetPriceArr(mlNumRec, mafOpen, mafHigh, mafLow, mafClose, mafVolume, madDate, mafOpenInt)
        Dim nStart As Integer = 0
        Dim afPrev() As Single = Nothing
        For n As Integer = 0 To mlNumRec - 1
            If n > 0 AndAlso ConvertDateToTBO(madDate(n), nUpperPeriodicity, nUpperCompression) <> ConvertDateToTBO(madDate(n - 1), nUpperPeriodicity, nUpperCompression) Then
                afPrev = New Single() {oAligned.Open(n - 1), oAligned.High(n - 1), oAligned.Low(n - 1), oAligned.Close(n - 1), oAligned.Volume(n - 1)}
                nStart = n
            End If
            If nTimeframeMode = enuHigherTimeframesMethod.enuUsePreviousBar AndAlso afPrev IsNot Nothing Then
                oAligned.SetPrice(n, afPrev(0), afPrev(1), afPrev(2), afPrev(3), afPrev(4), mafOpenInt(n))
            ElseIf n > nStart Then
                oAligned.SetPrice(n, oAligned.Open(n - 1), Math.Max(oAligned.High(n - 1), mafHigh(n)), Math.Min(oAligned.Low(n - 1), mafLow(n)), mafClose(n), oAligned.Volume(n - 1) + mafVolume(n), mafOpenInt(n))
            End If
        Next
        Return oAligned
    End Function

#End Region

End Class
