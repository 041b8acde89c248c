' Holds the per-symbol figures used to turn price moves into money: price factor, lot size,
' margin, exchange rate, spread, pip and leverage. A shared factory creates an instance and fills
' it from a symbol and its data series through SetProfitData, and can also store precomputed
' margin and exchange rate values. Forex pairs marked NotUSD need companion USD cross series for
' each side of the pair; these are found, and downloaded if needed, by GetForexExtraDP. The
' internal setters later read the close on the date that matches a record of the run series. The
' Margin and ExchangeRate properties prefer the current value when positive and otherwise fall
' back to the default.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports CallaRo

''' <summary>
''' Exposed to COM under the fixed identifiers below, and sortable through IComparable by the fields
''' compared in CompareTo.
''' </summary>
<Microsoft.VisualBasic.ComClass(CProfitData.ClassId, CProfitData.InterfaceId)> Public Class CProfitData
    Implements IComparable
    Implements IProfitData

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.

    Public Const ClassId As String = "8A10AB14-36FA-4993-92B7-42DE5BE83E3F"
    Public Const InterfaceId As String = "2D7D5FD5-8D4C-4CA3-A59A-D69A0CC6C192"

#End Region

    ''' <summary>
    ''' Series passed to SetProfitData. Its record dates map a record index onto the matching record
    ''' of the companion series.
    ''' </summary>
    Private moDPRun As CNSDPBase
    ''' <summary>
    ''' Companion series for the first three letters of the pair, used for margin. It is Nothing
    ''' unless the symbol is Forex with NotUSD and a commodity of six or more characters.
    ''' </summary>
    Private moDPMargin As CNSDPBase
    Private moDPExchangeRate As CNSDPBase
    ''' <summary>
    ''' Each flag marks that the companion lookup needs no further attempt, so the internal setters
    ''' try a lazy lookup at most once while it is False.
    ''' </summary>
    Private mbMarginDPUpdated As Boolean
    Private mbExchangeRateDPUpdated As Boolean
    Private msCommodity As String

    ''' <summary>
    ''' Price factor and lot size start at 1 and 1000 and keep those values whenever SetProfitData
    ''' exits early.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private mdPriceFactor As Double
    Private mdLotSize As Double

    ''' <summary>
    ''' The current value stays zero until set, and while it is zero the Margin property returns the
    ''' default.
    ''' </summary>
    Private mdDefaultMargin As Double
    Private mdCurrentMargin As Double

    Private mdDefaultExchangeRate As Double
    Private mdCurrentExchangeRate As Double
    ''' <summary>
    ''' True when the companion symbol found begins with "USD". This flips whether the internal
    ''' setters use the close or its reciprocal.
    ''' </summary>
    Private mbDPMarginUSDBase As Boolean
    Private mbDPExchangeRateUSDBase As Boolean
    Private mnCurrencyIndicator As enuGlobalCurrencyIndicator

    Private mdSpread As Double  'Spread in $, not pips.

    Private mdPip As Double     'Pips in dollars.
    Private mdLeverage As Double

    ''' <summary>
    ''' Power of ten applied to the price factor for futures whose typical price and last close
    ''' differ by more than one order of magnitude.
    ''' </summary>
    Private mfPriceAdjustment As Single
    Private mfTypicalPrice As Single

    ''' <summary>
    ''' Works on a new instance, so the current margin and exchange rate are zero and the defaults
    ''' apply until something sets them.
    ''' </summary>
    Public Shared Function GetProfitData(ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase) As CProfitData
        Dim oProfitData As New CProfitData

        oProfitData.SetProfitData(oSymbol, oDP)

        Return oProfitData
    End Function

    ''' <summary>
    ''' The stored values take precedence in Margin and ExchangeRate only when they are greater than
    ''' zero.
    ''' </summary>
    Public Shared Function GetProfitData(ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal dMargin As Double, ByVal dExchangeRate As Double) As CProfitData
        Dim oProfitData As CProfitData

        oProfitData = GetProfitData(oSymbol, oDP)
        oProfitData.SetCalculatedFields(dMargin, dExchangeRate)

        Return oProfitData
    End Function

    ''' <summary>
    ''' Only a Forex NotUSD instance can be invalid. With a default margin of 0 and no margin series
    ''' records, it returns False; the exchange rate is checked the same way.
    ''' </summary>
    Public Function IsValid() As Boolean Implements IProfitData.IsValid
        If mnSymbolType = enuSymbolType.Forex AndAlso mnCurrencyIndicator = enuGlobalCurrencyIndicator.NotUSD Then
            'If the Profit Data is not valid we don't want to process the order.  The use could do a FX download and then try again.
            If mdDefaultMargin = 0 And (moDPMargin Is Nothing OrElse moDPMargin.NumRec = 0) Then Return False
            If mdDefaultExchangeRate = 0 And (moDPExchangeRate Is Nothing OrElse moDPExchangeRate.NumRec = 0) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resets every default first, so each early exit below leaves a usable set of values. A null
    ''' symbol takes its type from oDP and stops after the defaults.
    ''' </summary>
    Public Sub SetProfitData(ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase)
        moDPRun = oDP
        moDPExchangeRate = Nothing
        moDPMargin = Nothing

        If oSymbol Is Nothing Then
            mnSymbolType = oDP.SymbolType
            msCommodity = String.Empty
        Else
            mnSymbolType = oSymbol.SymbolType
            msCommodity = oSymbol.Commodity
        End If

        mdPriceFactor = 1
        mdLotSize = 1000

        mdDefaultMargin = 0
        mdSpread = 0

        mdDefaultMargin = 1
        mdDefaultExchangeRate = 1
        mdPip = 0
        mnCurrencyIndicator = enuGlobalCurrencyIndicator.NotSet
        mdLeverage = 1

        mfPriceAdjustment = 0
        mfTypicalPrice = 0

        ' Symbol types other than Forex, Future and Stock keep the defaults, for example price
        ' factor 1, lot size 1000 and margin 1.
        If mnSymbolType <> enuSymbolType.Forex And _
                mnSymbolType <> enuSymbolType.Future And _
                mnSymbolType <> enuSymbolType.Stock Then Exit Sub
        If oSymbol Is Nothing Then Exit Sub

        mdDefaultMargin = oSymbol.Margin
        ' A future with zero margin stops here before price factor, lot size or typical price are
        ' read. Forex and Stock continue even with zero margin.
        If mnSymbolType <> enuSymbolType.Forex AndAlso mnSymbolType <> enuSymbolType.Stock AndAlso mdDefaultMargin = 0 Then Exit Sub

        mdPriceFactor = oSymbol.PriceFactor
        ' A zero price factor becomes 1 for non-stocks and ends setup, leaving lot size at 1000. A
        ' stock keeps a price factor of 0.
        If mdPriceFactor = 0 AndAlso mnSymbolType <> enuSymbolType.Stock Then
            mdPriceFactor = 1
            Exit Sub
        End If

        mdLotSize = oSymbol.LotSize
        mfTypicalPrice = oSymbol.TypicalPrice

        If mnSymbolType = enuSymbolType.Forex Then
            mnCurrencyIndicator = oSymbol.GlobalCurrencyIndicator
            mdSpread = oSymbol.Spread
            mdDefaultExchangeRate = oSymbol.CurrencyRate
            ' A zero currency rate falls back to 1, and a leverage of zero or less becomes 100, so
            ' later divisions by leverage stay finite.
            If mdDefaultExchangeRate = 0 Then mdDefaultExchangeRate = 1

            mdPip = oSymbol.Pip
            mdLeverage = oSymbol.Leverage
            If mdLeverage <= 0 Then mdLeverage = 100

            ' NotUSD pairs look up companions now. A commodity shorter than six characters cannot
            ' be split into two currencies, so both flags are set to True to stop later retries.
            If mnCurrencyIndicator = enuGlobalCurrencyIndicator.NotUSD Then
                If oSymbol.Commodity.Length >= 6 Then
                    moDPMargin = GetForexExtraDP(oSymbol.Commodity, True, oDP, mbDPMarginUSDBase, mbMarginDPUpdated)
                    moDPExchangeRate = GetForexExtraDP(oSymbol.Commodity, False, oDP, mbDPExchangeRateUSDBase, mbExchangeRateDPUpdated)
                Else
                    moDPMargin = Nothing
                    mbMarginDPUpdated = True
                    moDPExchangeRate = Nothing
                    mbExchangeRateDPUpdated = True
                End If
            Else
                moDPMargin = Nothing
                moDPExchangeRate = Nothing
            End If
        Else
            ' Non-forex symbols adjust the price factor from the last close, but
            ' CalculateAdjustments only acts on futures.
            If oDP.NumRec > 0 Then CalculateAdjustments(oDP.Close(oDP.NumRec - 1))
        End If
    End Sub

    Public Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double) Implements IProfitData.SetCalculatedFields
        mdCurrentMargin = dMargin
        mdCurrentExchangeRate = dExchangeRate
    End Sub

    ''' <summary>
    ''' Both record arguments are indexes into the run series, and each is converted through its
    ''' date.
    ''' </summary>
    Public Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double) Implements IProfitData.Calculate
        SetMargin(nMarginRecord, dMarginPrice)
        SetExchangeRate(nExchangeRateRecord, dExchangeRatePrice)
    End Sub

    ''' <summary>
    ''' Record overloads pass Nothing as the date, and date overloads pass -1 as the record, which
    ''' makes the internal setter search by date. The price argument is used directly only for the
    ''' USD (margin) or XXXUSD (exchange rate) indicators.
    ''' </summary>
    Public Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
        Return SetMarginInternal(nRecord, Nothing, dExchangeRate)
    End Function

    Public Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
        Return SetMarginInternal(-1, dDate, dExchangeRate)
    End Function

    Public Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
        Return SetExchangeRateInternal(nRecord, Nothing, dExchangeRate)
    End Function

    Public Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
        Return SetExchangeRateInternal(-1, dDate, dExchangeRate)
    End Function

    Public Function UseMargin() As Boolean Implements IProfitData.UseMargin
        If mnSymbolType = enuSymbolType.Forex OrElse mnSymbolType = enuSymbolType.Future OrElse mnSymbolType = enuSymbolType.Stock Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Multiplies the current price factor, so each qualifying call compounds the adjustment on top
    ''' of the previous one.
    ''' </summary>
    Public Sub CalculateAdjustments(ByVal fClose As Single) Implements IProfitData.CalculateAdjustments
        If mnSymbolType = enuSymbolType.Future AndAlso mfTypicalPrice > 0 AndAlso fClose > 0 Then
            mfPriceAdjustment = CalculatePriceAdjustment(mfTypicalPrice, fClose)
            mdPriceFactor *= mfPriceAdjustment
        End If
    End Sub

    ''' <summary>
    ''' Compares orders of magnitude with base-10 logs. For typical 5000 and close 25, the
    ''' difference is 3.699 - 1.398 = 2.301, floored to 2, giving 100. For typical 5 and close
    ''' 50000, the difference is -4, giving 0.0001.
    ''' </summary>
    Public Function CalculatePriceAdjustment(ByVal fTypicalPrice As Single, ByVal fClose As Single) As Single Implements IProfitData.CalculatePriceAdjustment
        Dim dDiff, dAdjustment As Double
        Dim dTypicalPriceLog, dClosePriceLog As Double

        If fTypicalPrice <= 0 OrElse fClose <= 0 Then Return 0

        dTypicalPriceLog = Math.Log10(fTypicalPrice)
        dClosePriceLog = Math.Log10(fClose)

        dDiff = dTypicalPriceLog - dClosePriceLog
        ' A difference of exactly 1 or -1 counts as the same magnitude. For example, typical 500
        ' and close 50 give an adjustment of 1.
        If dDiff > 1 Then
            dAdjustment = Math.Pow(10, Math.Floor(dDiff))
        ElseIf dDiff < -1 Then
            dAdjustment = Math.Pow(10, Math.Ceiling(dDiff))
        Else
            dAdjustment = 1
        End If

        ' Rounding to five places turns 10^-6 and smaller into 0, which happens when the close
        ' exceeds the typical price by six or more orders of magnitude.
        Return CSng(Math.Round(dAdjustment, 5))
    End Function

#Region "Property Forwarding"
    ''' <summary>
    ''' The setters in this region store values as given, without the zero and negative replacements
    ''' that SetProfitData applies.
    ''' </summary>
    Public Property CurrencyIndicator() As enuGlobalCurrencyIndicator Implements IProfitData.CurrencyIndicator
        Get
            Return mnCurrencyIndicator
        End Get
        Set(ByVal Value As enuGlobalCurrencyIndicator)
            mnCurrencyIndicator = Value
        End Set
    End Property

    Public Property DefaultMargin() As Double Implements IProfitData.DefaultMargin
        Get
            Return mdDefaultMargin
        End Get
        Set(ByVal Value As Double)
            mdDefaultMargin = Value
        End Set
    End Property

    Public Property DefaultExchangeRate() As Double Implements IProfitData.DefaultExchangeRate
        Get
            Return mdDefaultExchangeRate
        End Get
        Set(ByVal Value As Double)
            mdDefaultExchangeRate = Value
        End Set
    End Property

    Public Property PriceFactor() As Double Implements IProfitData.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property

    Public Property LotSize() As Double Implements IProfitData.LotSize
        Get
            Return mdLotSize
        End Get
        Set(ByVal Value As Double)
            mdLotSize = Value
        End Set
    End Property

    Public ReadOnly Property PriceAdjustment() As Single Implements IProfitData.PriceAdjustment
        Get
            Return mfPriceAdjustment
        End Get
    End Property

    Public Property Leverage() As Double Implements IProfitData.Leverage
        Get
            Return mdLeverage
        End Get
        Set(ByVal Value As Double)
            mdLeverage = Value
        End Set
    End Property

    Public Property Pip() As Double Implements IProfitData.Pip
        Get
            Return mdPip
        End Get
        Set(ByVal Value As Double)
            mdPip = Value
        End Set
    End Property

    Public Property Spread() As Double Implements IProfitData.Spread
        Get
            Return mdSpread
        End Get
        Set(ByVal Value As Double)
            mdSpread = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements IProfitData.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A positive value from SetCalculatedFields or SetMarginInternal wins. Otherwise the default
    ''' from the symbol is returned.
    ''' </summary>
    Public ReadOnly Property Margin() As Double Implements IProfitData.Margin
        Get
            If mdCurrentMargin > 0 Then Return mdCurrentMargin Else Return mdDefaultMargin
        End Get
    End Property

    ''' <summary>
    ''' Reflects only the current margin, so it is False until a setter or SetCalculatedFields
    ''' stores a positive value.
    ''' </summary>
    Public ReadOnly Property IsMarginValid() As Boolean Implements IProfitData.IsMarginValid
        Get
            Return mdCurrentMargin > 0
        End Get
    End Property

    Public ReadOnly Property ExchangeRate() As Double Implements IProfitData.ExchangeRate
        Get
            If mdCurrentExchangeRate > 0 Then Return mdCurrentExchangeRate Else Return mdDefaultExchangeRate
        End Get
    End Property

    Public ReadOnly Property ExchangeRateUSDBase() As Boolean Implements IProfitData.ExchangeRateUSDBase
        Get
            Return mbDPExchangeRateUSDBase
        End Get
    End Property

    ''' <summary>
    ''' Picks the base currency (characters 0 to 2) or the quote currency (characters 3 to 5) of the
    ''' pair and tries its USD cross. JPY is tried first as USDJPY and every other currency first as
    ''' XXXUSD. bDPUSDBase reports which orientation was used. bDPUpdated reports whether a later
    ''' lazy retry is needed.
    ''' </summary>
    Private Function GetForexExtraDP(ByVal sCommodity As String, ByVal bBaseCurrency As Boolean, ByVal oDP As CNSDPBase, ByRef bDPUSDBase As Boolean, ByRef bDPUpdated As Boolean) As CNSDPBase
        Dim sCurrency, sExtraSymbol As String
        Dim oIData As IOTRTData
        Dim dData As Date
        Dim oDPEx As CNSDPBase = Nothing
        Dim bDownload As Boolean

        sCurrency = TIIf(bBaseCurrency, sCommodity.Substring(0, 3).ToUpper, sCommodity.Substring(3, 3).ToUpper)
        If sCurrency = "JPY" Then
            sExtraSymbol = "USD" & sCurrency
        Else
            sExtraSymbol = sCurrency & "USD"
        End If
        bDPUSDBase = sExtraSymbol.StartsWith("USD")

        oIData = goIDataServer.GetDataReference(sExtraSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, Nothing)
        If Not oIData.InvalidSymbol Then
            ' A download is attempted only in RT mode, while connected, with the real-time feed
            ' on, and when data for the run's periodicity and compression has not been loaded.
            If goGlobals.Mode = enuMode.RT AndAlso goIDataServer.Connected AndAlso goGlobals.RealTimeDataFeed AndAlso Not oIData.DataLoadDonePC(oDP.Periodicity, oDP.Compression) Then
                bDPUpdated = True
                ' A failed symbol is remembered with its time and retried only after more than
                ' five minutes. A failure at 10:00 skips calls at 10:03, but a call at 10:06
                ' removes the entry and downloads again.
                If gcolDownloadFailures.TryGetValue(sExtraSymbol, dData) Then
                    bDownload = (DateTime.Now.Subtract(dData).TotalMinutes > 5)
                    If bDownload Then gcolDownloadFailures.Remove(sExtraSymbol)
                Else
                    bDownload = True
                End If
                If bDownload Then
                    goProcess.ProcessMajor = TL("Downloading data for %1...", sExtraSymbol)
                    Try
                        oIData.RequestAllMissingData(True, 30, True, True)
                        goProcess.ProcessMajor = TL("Download data for %1 completed.", sExtraSymbol)
                    Catch ex As Exception
                        ' Records the failure time so the throttle above applies. The error is
                        ' logged and shown to the user instead of being passed to the caller.
                        gcolDownloadFailures.Add(sExtraSymbol, DateTime.Now)
                        LogException(ex, False)
                        goProcess.ProcessMajor = TL("%1: Download data error.", sExtraSymbol)
                        MessageBox.Show(TL("Failed to download the data for %1%2%3", sExtraSymbol, _
                                           vbCrLf, ex.Message), TL("Data Download Failure"), _
                               MessageBoxButtons.OK)
                    End Try
                End If
            Else
                ' False only when RT mode with the real-time feed has unloaded data while
                ' disconnected, and no non-RT profile is active. That lets the lazy path in the
                ' internal setters try once more.
                bDPUpdated = Not (goGlobals.Mode = enuMode.RT AndAlso goGlobals.RealTimeDataFeed AndAlso Not oIData.DataLoadDonePC(oDP.Periodicity, oDP.Compression)) OrElse ((goProfile IsNot Nothing) AndAlso Not goProfile.IsRTProfile)
            End If
            ' Opens the companion series with the run series' country, exchange, type, periodicity
            ' and compression, so its dates line up with the run's records.
            If Not oIData.InvalidSymbol Then oDPEx = oDP.GetDPExEx(sExtraSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, True)
        End If

        ' Falls back to the reversed cross when the first symbol is invalid or its series is
        ' empty, for example GBPUSD then USDGBP, or USDJPY then JPYUSD.
        If oIData.InvalidSymbol OrElse (oDPEx IsNot Nothing AndAlso oDPEx.NumRec = 0) Then
            If sCurrency = "JPY" Then
                sExtraSymbol = sCurrency & "USD"
            Else
                sExtraSymbol = "USD" & sCurrency
            End If
            bDPUSDBase = sExtraSymbol.StartsWith("USD")

            oIData = goIDataServer.GetDataReference(sExtraSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, Nothing)
            If Not oIData.InvalidSymbol Then
                If goGlobals.Mode = enuMode.RT AndAlso goIDataServer.Connected AndAlso goGlobals.RealTimeDataFeed AndAlso Not oIData.DataLoadDonePC(oDP.Periodicity, oDP.Compression) Then
                    bDPUpdated = True
                    If gcolDownloadFailures.TryGetValue(sExtraSymbol, dData) Then
                        bDownload = (DateTime.Now.Subtract(dData).TotalMinutes > 5)
                        If bDownload Then gcolDownloadFailures.Remove(sExtraSymbol)
                    Else
                        bDownload = True
                    End If
                    If bDownload Then
                        goProcess.ProcessMajor = TL("Downloading data for %1...", sExtraSymbol)
                        Try
                            oIData.RequestAllMissingData(True, 30, True, True)
                            goProcess.ProcessMajor = TL("Download data for %1 completed.", sExtraSymbol)
                        Catch ex As Exception
                            gcolDownloadFailures.Add(sExtraSymbol, DateTime.Now)
                            LogException(ex, False)
                            goProcess.ProcessMajor = TL("%1: Download data error.", sExtraSymbol)
                            MessageBox.Show(TL("Failed to download the data for %1%2%3.", sExtraSymbol, _
                                               vbCrLf, ex.Message), TL("Data Download Failure"), _
                                   MessageBoxButtons.OK)
                        End Try
                    End If
                Else
                    bDPUpdated = Not (goGlobals.Mode = enuMode.RT AndAlso goGlobals.RealTimeDataFeed AndAlso Not oIData.DataLoadDonePC(oDP.Periodicity, oDP.Compression)) OrElse ((goProfile IsNot Nothing) AndAlso Not goProfile.IsRTProfile)
                End If
                If Not oIData.InvalidSymbol Then oDPEx = oDP.GetDPExEx(sExtraSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, True)
            Else
                ' Neither orientation exists, so the flag stops further lazy attempts.
                bDPUpdated = True
            End If
        End If

        Return oDPEx
    End Function

    ''' <summary>
    ''' Starts from the default so that non-forex symbols and failed lookups leave the default in
    ''' place. A forex result is the price of the base currency in USD, scaled by price factor over
    ''' leverage. For a companion close of 1.1, a price factor of 100000 and a leverage of 100, the
    ''' result is 1100.
    ''' </summary>
    Private Function SetMarginInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        Dim nMarginRecord As Integer
        Dim dMargin As Double

        mdCurrentMargin = mdDefaultMargin

        If mnSymbolType <> enuSymbolType.Forex Then Return True

        ' USD pairs use the supplied price. XXXUSD pairs need 1 because their base already has a
        ' USD value.
        If mnCurrencyIndicator = enuGlobalCurrencyIndicator.USD Then
            dMargin = dExchangeRate
        ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.XXXUSD Then
            dMargin = 1
        Else
            ' Lazy companion lookup for instances whose first attempt signaled a retry. The flag
            ' is set afterwards in every case, so this runs at most once.
            If Not mbMarginDPUpdated Then
                If msCommodity.Length >= 6 Then
                    moDPMargin = GetForexExtraDP(msCommodity, True, moDPRun, mbDPMarginUSDBase, mbMarginDPUpdated)
                Else
                    moDPMargin = Nothing
                    mbMarginDPUpdated = True
                End If
                mbMarginDPUpdated = True
            End If
            If moDPMargin Is Nothing Then Return False

            ' A record index needs the run series to get a date. No matching companion record
            ' returns False and keeps the default margin.
            If nRecord >= 0 Then
                If moDPRun Is Nothing Then Return False
                nMarginRecord = moDPMargin.FindRecordByDate(moDPRun.Date(nRecord))
            Else
                nMarginRecord = moDPMargin.FindRecordByDate(dDate)
            End If
            If nMarginRecord < 0 Then Return False
            ' A USD-based companion quotes USD per currency inversely. A close of 0.9 becomes
            ' 1/0.9, about 1.1111.
            If mbDPMarginUSDBase Then
                dMargin = 1 / moDPMargin.Close(nMarginRecord)
            Else
                dMargin = moDPMargin.Close(nMarginRecord)
            End If
        End If

        mdCurrentMargin = Math.Round(dMargin * mdPriceFactor / mdLeverage, 4)

        Return True
    End Function

    ''' <summary>
    ''' Mirrors SetMarginInternal for the quote currency, but with the orientation reversed. A
    ''' USD-based companion uses the close directly, for example USDJPY 150 gives 150. Otherwise the
    ''' reciprocal is used, for example GBPUSD 1.25 gives 0.8.
    ''' </summary>
    Private Function SetExchangeRateInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        Dim nExchangeRateRecord As Integer

        mdCurrentExchangeRate = mdDefaultExchangeRate

        If mnSymbolType <> enuSymbolType.Forex Then Return True

        ' USD pairs need a rate of 1, while XXXUSD pairs use the supplied price.
        If mnCurrencyIndicator = enuGlobalCurrencyIndicator.USD Then
            mdCurrentExchangeRate = 1
        ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.XXXUSD Then
            mdCurrentExchangeRate = dExchangeRate
        Else
            If Not mbExchangeRateDPUpdated Then
                If msCommodity.Length >= 6 Then
                    moDPExchangeRate = GetForexExtraDP(msCommodity, False, moDPRun, mbDPExchangeRateUSDBase, mbExchangeRateDPUpdated)
                Else
                    moDPExchangeRate = Nothing
                    mbExchangeRateDPUpdated = True
                End If
                mbExchangeRateDPUpdated = True
            End If
            If moDPExchangeRate Is Nothing Then Return False

            If nRecord >= 0 Then
                If moDPRun Is Nothing Then Return False
                nExchangeRateRecord = moDPExchangeRate.FindRecordByDate(moDPRun.Date(nRecord))
            Else
                nExchangeRateRecord = moDPExchangeRate.FindRecordByDate(dDate)
            End If
            If nExchangeRateRecord < 0 Then Return False
            If mbDPExchangeRateUSDBase Then
                mdCurrentExchangeRate = moDPExchangeRate.Close(nExchangeRateRecord)
            Else
                mdCurrentExchangeRate = 1 / moDPExchangeRate.Close(nExchangeRateRecord)
            End If
        End If

        ' Keeps the stored rate non-negative. A negative value would otherwise be replaced by the
        ' default in the ExchangeRate property.
        mdCurrentExchangeRate = Math.Abs(mdCurrentExchangeRate)

        Return True
    End Function

    ''' <summary>
    ''' obj must be a CProfitData. Fields are compared in a fixed order, and commodity, lot size and
    ''' leverage are not compared, so instances that differ only in those compare equal.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim nResult As Integer
        Dim oProfitData As CProfitData

        oProfitData = DirectCast(obj, CProfitData)

        nResult = mnSymbolType.CompareTo(oProfitData.mnSymbolType)
        If nResult <> 0 Then Return nResult

        nResult = mdPriceFactor.CompareTo(oProfitData.mdPriceFactor)
        If nResult <> 0 Then Return nResult

        nResult = mdDefaultMargin.CompareTo(oProfitData.mdDefaultMargin)
        If nResult <> 0 Then Return nResult
        nResult = mdCurrentMargin.CompareTo(oProfitData.mdCurrentMargin)
        If nResult <> 0 Then Return nResult

        nResult = mdDefaultExchangeRate.CompareTo(oProfitData.mdDefaultExchangeRate)
        If nResult <> 0 Then Return nResult
        nResult = mdCurrentExchangeRate.CompareTo(oProfitData.mdCurrentExchangeRate)
        If nResult <> 0 Then Return nResult

        nResult = mdSpread.CompareTo(oProfitData.mdSpread)
        If nResult <> 0 Then Return nResult

        nResult = mdPip.CompareTo(oProfitData.mdPip)
        If nResult <> 0 Then Return nResult

        Return 0
    End Function

End Class
