' Exposes technical indicators to scripts as functions that return one Single value per bar. Each
' one is a thin wrapper over a shared CIndicatorLibBase instance, and _Initialize must install
' that instance before any indicator runs. Every indicator comes as a pair: one overload pulls the
' current symbol's series from SymbolData, and the other runs the library routine over explicit
' arrays starting at index 0. A successful library result passes through CIndicatorLib.CleanData.
' When the library call fails or the clean reports False, _SetVBAFailure is called, and a failed
' library call yields a zero-filled array as long as the first input, so the caller always
' receives an array. ParamsInfo keeps a per-key table of parameter descriptions in which the first
' value stored for a key is kept.
Imports CallaRo
Imports GartaRa
Imports Editor

<CLSCompliant(False)> _
Partial Public Module _modIndicators
    ''' <summary>
    ''' Negative of Single.MaxValue, which is the lowest finite Single value.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38F

    ''' <summary>
    ''' Library that computes every indicator below. It stays Nothing until _Initialize runs, and
    ''' every wrapper dereferences it without a check, so calling an indicator before initialisation
    ''' raises a NullReferenceException.
    ''' </summary>
    Private moIndicators As CIndicatorLibBase
    Private moSeasonality As New CSeasonalityIndicator
    Private moNetLongs As New CCOTNetLongs
    Private moCOTIndex As New CCOTIndex
    ''' <summary>
    ''' Maps a string key to a ParameterInfo array. Because this is a non-generic SortedList, values
    ''' come back as Object, which is why the getter needs a DirectCast.
    ''' </summary>
    Private moParamsList As New SortedList

    Private mdLastCompileErrorMsg As Date


    <CLSCompliant(False)> _
    Public Sub _Initialize(ByVal oIndicators As CIndicatorLibBase)
        ' Replaces the library reference outright, so a later call switches every wrapper in this
        ' module to the new instance.
        moIndicators = oIndicators
    End Sub

    ''' <summary>
    ''' The getter returns Nothing for an unknown key instead of throwing. The setter stores the
    ''' result of CopyParamInfo only when the key is absent, so a second assignment to the same key
    ''' is ignored and the first description stays.
    ''' </summary>
    Public Property ParamsInfo(ByVal sKey As String) As ParameterInfo()
        Get
            If moParamsList.ContainsKey(sKey) Then
                Return DirectCast(moParamsList(sKey), ParameterInfo())
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As ParameterInfo())
            ' Checking ContainsKey first keeps SortedList.Add from throwing on a duplicate key,
            ' but it also means a stored entry can never be changed through this setter.
            If Not moParamsList.ContainsKey(sKey) Then moParamsList.Add(sKey, CopyParamInfo(Value))
        End Set
    End Property

    <CLSCompliant(False)> _
    Public ReadOnly Property _IndicatorLibBase() As CIndicatorLibBase
        Get
            ' Returns Nothing if _Initialize has not yet run.
            Return moIndicators
        End Get
    End Property

#Region "Accumulation Distribution"

    <COTLanguageFunctions()> _
    <CProperty("AD", "NSIndi.CAccumDist", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function AccumulationDistribution() As Single()
        ' Parameterless overload that reads high, low, close and volume of the current symbol, the
        ' same fields named in the attribute, and delegates to the array overload.
        Return AccumulationDistribution(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume())
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AD", "NSIndi.CAccumDist", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function AccumulationDistribution(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        ' The range covers the whole input: for 250 bars the library receives 0 and 250, which
        ' spans indices 0 to 249.
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afAD() As Single
        ' afAD is declared without a size and receives its contents only through the last argument
        ' of this call, which returns True on success.
        If moIndicators.indAccumDist(lStartIndex, lEndIndex, _
                                     afHigh, afLow, afClose, afVolume, afAD) Then
            ' A False from CleanData raises the failure flag but does not discard the result, so
            ' the cleaned array is still returned.
            If Not CIndicatorLib.CleanData(afAD) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' On library failure the result is a fresh zero-filled array of the input length. For
            ' example, 250 bars give 250 zeros with upper bound 249, and an empty input gives an
            ' empty array.
            ReDim afAD(afHigh.Length - 1)
        End If
        Return afAD
    End Function

#End Region
#Region "Accumulation Swing Index"

    <COTLanguageFunctions()> _
    <CProperty("ASWING", "NSIndi.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function AccumulationSwingIndex(ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()
        ' Forwards open, high, low and close of the current symbol together with the unchanged
        ' period count and limit move.
        Return AccumulationSwingIndex(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods, fLimitMove)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("ASWING", "NSIndi.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function AccumulationSwingIndex(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()
        Dim lStartIndex As Integer = 0
        ' The length is taken from the open series, so the high, low and close arrays are expected
        ' to be at least this long.
        Dim lEndIndex As Integer = afOpen.Length ' End Index is at the beginning of the next data piece

        Dim afASI() As Single
        ' The argument order is range, the four price arrays, nPeriods, fLimitMove and then the
        ' output.
        If moIndicators.indAccumulationSwingIndex(lStartIndex, lEndIndex, _
                                                  afOpen, afHigh, afLow, afClose, _
                                                  nPeriods, fLimitMove, afASI) Then
            If Not CIndicatorLib.CleanData(afASI) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' The zero-filled fallback is sized from the open series, matching the range handed to
            ' the library.
            ReDim afASI(afOpen.Length - 1)
        End If
        Return afASI
    End Function

#End Region

#Region "Average Directional Movement Index"


    <COTLanguageFunctions()> _
    <CProperty("ADX", "NSIndi.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function AverageDirectionalMovementIndex(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low and close with the period count.
        Return AverageDirectionalMovementIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("ADX", "NSIndi.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function AverageDirectionalMovementIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afADX() As Single, afADXR() As Single, afDMIPos() As Single, afDMINeg() As Single
        ' indADX produces four series at once: ADX, ADX rating, and positive and negative
        ' directional movement. This wrapper keeps only afADX and drops the other three.
        If moIndicators.indADX(lStartIndex, lEndIndex, _
                               afHigh, afLow, afClose, nPeriods, _
                               afADX, afADXR, afDMIPos, afDMINeg) Then
            If Not CIndicatorLib.CleanData(afADX) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' The fallback size comes from the high series, the same array that set the end index.
            ReDim afADX(afHigh.Length - 1)
        End If
        Return afADX
    End Function
    <COTLanguageFunctions()> _
    <CProperty("ADX_R", "NSIndi.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Medium)> _
    Public Function AverageDirectionalMovementRating(ByVal nPeriods As Integer) As Single()
        ' Takes the same inputs as AverageDirectionalMovementIndex, so a script that uses both
        ' runs indADX twice over identical data.
        Return AverageDirectionalMovementRating(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("ADX_R", "NSIndi.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Medium)> _
    Public Function AverageDirectionalMovementRating(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afADX() As Single, afADXR() As Single, afDMIPos() As Single, afDMINeg() As Single
        ' This call is identical to the ADX wrapper's. The only difference is that this wrapper
        ' selects afADXR, the second output argument, for cleaning and return.
        If moIndicators.indADX(lStartIndex, lEndIndex, _
                               afHigh, afLow, afClose, nPeriods, _
                               afADX, afADXR, afDMIPos, afDMINeg) Then
            If Not CIndicatorLib.CleanData(afADXR) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Only the returned rating series is resized on failure.
            ReDim afADXR(afHigh.Length - 1)
        End If
        Return afADXR
    End Function

#End Region

#Region "Aroon"

    <COTLanguageFunctions()> _
    <CProperty("AR_DOWN", "NSIndi.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)> _
    Public Function AroonDown(ByVal nPeriods As Integer) As Single()
        ' Aroon runs on closes only, which matches the single C field in the attribute.
        Return AroonDown(SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AR_DOWN", "NSIndi.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)> _
    Public Function AroonDown(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afDown() As Single, afUp() As Single, afOscillator() As Single
        ' indAroonOscillator fills three outputs in the order up, down, oscillator, which differs
        ' from the local declaration order. Here the second output, afDown, is the one kept.
        If moIndicators.indAroonOscillator(lStartIndex, lEndIndex, _
                                           afData, nPeriods, _
                                           afUp, afDown, afOscillator) Then
            ' Only the down series is cleaned and returned; the up and oscillator series computed
            ' alongside it are dropped.
            If Not CIndicatorLib.CleanData(afDown) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afDown(afData.Length - 1)
        End If
        Return afDown
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AR_UP", "NSIndi.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> _
    Public Function AroonUp(ByVal nPeriods As Integer) As Single()
        ' Forwards the current symbol's closes.
        Return AroonUp(SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AR_UP", "NSIndi.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> _
    Public Function AroonUp(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afDown() As Single, afUp() As Single, afOscillator() As Single
        ' Same routine and arguments as AroonDown; this wrapper keeps afUp, the first output
        ' argument.
        If moIndicators.indAroonOscillator(lStartIndex, lEndIndex, _
                                           afData, nPeriods, _
                                           afUp, afDown, afOscillator) Then
            If Not CIndicatorLib.CleanData(afUp) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Zero-filled fallback of the close count.
            ReDim afUp(afData.Length - 1)
        End If
        Return afUp
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AROSC", "NSIndi.CAroonOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function AroonOscillator(ByVal nPeriods As Integer) As Single()
        ' Forwards the current symbol's closes.
        Return AroonOscillator(SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("AROSC", "NSIndi.CAroonOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function AroonOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afDown() As Single, afUp() As Single, afOscillator() As Single
        ' The third output argument is the oscillator. AroonUp, AroonDown and this wrapper share
        ' one routine, and each call recomputes all three series.
        If moIndicators.indAroonOscillator(lStartIndex, lEndIndex, _
                                           afData, nPeriods, _
                                           afUp, afDown, afOscillator) Then
            If Not CIndicatorLib.CleanData(afOscillator) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afOscillator(afData.Length - 1)
        End If
        Return afOscillator
    End Function

#End Region

#Region "Balance Of Power"

    <COTLanguageFunctions()> _
    <CProperty("BOP", "NSIndi.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function BalanceOfPower(ByVal nPeriods As Integer) As Single()
        ' Forwards all four price series, with nPeriods after them.
        Return BalanceOfPower(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOP", "NSIndi.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function BalanceOfPower(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afOpen.Length ' End Index is at the beginning of the next data piece

        Dim afBOP() As Single
        ' The argument order is range, open, high, low, close, nPeriods and then the output.
        If moIndicators.indBalanceOfPower(lStartIndex, lEndIndex, _
                                          afOpen, afHigh, afLow, afClose, _
                                          nPeriods, afBOP) Then
            If Not CIndicatorLib.CleanData(afBOP) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Fallback sized from the open series.
            ReDim afBOP(afOpen.Length - 1)
        End If
        Return afBOP
    End Function

#End Region

#Region "Bear Power"

    <COTLanguageFunctions()> _
    <CProperty("BEAR", "NSIndi.CBearPower", "Indicator", "", "", "L,C", CProperty.enuLongsShorts.Short)> _
    Public Function BearPower(ByVal nPeriods As Integer) As Single()
        ' Bear power uses only lows and closes.
        Return BearPower(SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BEAR", "NSIndi.CBearPower", "Indicator", "", "", "L,C", CProperty.enuLongsShorts.Short)> _
    Public Function BearPower(ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afLow.Length ' End Index is at the beginning of the next data piece

        Dim afBearPower() As Single
        ' The period count sits between the price arrays and the output.
        If moIndicators.indBearPower(lStartIndex, lEndIndex, _
                                     afLow, afClose, nPeriods, _
                                     afBearPower) Then
            If Not CIndicatorLib.CleanData(afBearPower) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Fallback sized from the low series, which set the end index.
            ReDim afBearPower(afLow.Length - 1)
        End If
        Return afBearPower
    End Function

#End Region

#Region "Beta"

    <COTLanguageFunctions()> _
    <CProperty("BETA", "NSIndi.CBeta", "Indicator", "", "", "", CProperty.enuLongsShorts.Short)> _
    Public Function Beta(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Uses the current symbol's closes as the series under test and passes the reference
        ' symbol's name through unchanged.
        Return Beta(SymbolData.ArrClose(), nPeriods, sRefSymbol)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BETA", "NSIndi.CBeta", "Indicator", "", "", "", CProperty.enuLongsShorts.Short)> _
    Public Function Beta(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afBeta() As Single
        ' Unlike most calls here, nPeriods comes before the data arrays. afData is the series
        ' under test, and GetClose(sRefSymbol) supplies the reference closes.
        If moIndicators.indBeta(lStartIndex, lEndIndex, nPeriods, afData, _
                                GetClose(sRefSymbol), _
                                afBeta) Then
            If Not CIndicatorLib.CleanData(afBeta) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' The fallback length follows afData, not the reference series.
            ReDim afBeta(afData.Length - 1)
        End If
        Return afBeta
    End Function

#End Region

#Region "Bollinger Bands"

    <COTLanguageFunctions()> _
    <CProperty("BOL_LOWER", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)> _
    Public Function BollingerBandLower(ByVal nPeriods As Integer, _
                                       ByVal fDeviations As Single) As Single()
        ' Forwards closes together with the period count and deviation multiplier.
        Return BollingerBandLower(SymbolData.ArrClose(), nPeriods, fDeviations)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOL_LOWER", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)> _
    Public Function BollingerBandLower(ByVal afData() As Single, _
                                       ByVal nPeriods As Integer, _
                                       ByVal fDeviations As Single) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afUpper() As Single, afBandWidth() As Single, afMiddle() As Single, afLower() As Single
        ' indBollingerBands fills upper, band width, middle and lower in that order. This wrapper
        ' keeps the fourth output, afLower.
        If moIndicators.indBollingerBands(lStartIndex, lEndIndex, afData, _
                                          nPeriods, fDeviations, _
                                          afUpper, afBandWidth, afMiddle, afLower) Then
            If Not CIndicatorLib.CleanData(afLower) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Zero-filled fallback sized from afData.
            ReDim afLower(afData.Length - 1)
        End If
        Return afLower
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOL_MIDDLE", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.Medium)> _
    Public Function BollingerBandMiddle(ByVal nPeriods As Integer, _
                                        ByVal fDeviations As Single) As Single()
        ' Forwards closes together with the period count and deviation multiplier.
        Return BollingerBandMiddle(SymbolData.ArrClose(), nPeriods, fDeviations)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOL_MIDDLE", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.Medium)> _
    Public Function BollingerBandMiddle(ByVal afData() As Single, _
                                        ByVal nPeriods As Integer, _
                                        ByVal fDeviations As Single) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afUpper() As Single, afBandWidth() As Single, afMiddle() As Single, afLower() As Single
        ' Same call as the lower band; this wrapper selects the third output, afMiddle.
        If moIndicators.indBollingerBands(lStartIndex, lEndIndex, afData, _
                                          nPeriods, fDeviations, _
                                          afUpper, afBandWidth, afMiddle, afLower) Then
            If Not CIndicatorLib.CleanData(afMiddle) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Zero-filled fallback sized from afData.
            ReDim afMiddle(afData.Length - 1)
        End If
        Return afMiddle
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOL_UPPER", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> _
    Public Function BollingerBandUpper(ByVal nPeriods As Integer, _
                                       ByVal fDeviations As Single) As Single()
        ' Forwards closes together with the period count and deviation multiplier.
        Return BollingerBandUpper(SymbolData.ArrClose(), nPeriods, fDeviations)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BOL_UPPER", "NSIndi.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> _
    Public Function BollingerBandUpper(ByVal afData() As Single, _
                                       ByVal nPeriods As Integer, _
                                       ByVal fDeviations As Single) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afUpper() As Single, afBandWidth() As Single, afMiddle() As Single, afLower() As Single
        ' Same call again; this wrapper keeps the first output, afUpper. Each of the three band
        ' wrappers recomputes all four outputs.
        If moIndicators.indBollingerBands(lStartIndex, lEndIndex, afData, _
                                          nPeriods, fDeviations, _
                                          afUpper, afBandWidth, afMiddle, afLower) Then
            If Not CIndicatorLib.CleanData(afUpper) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Zero-filled fallback sized from afData.
            ReDim afUpper(afData.Length - 1)
        End If
        Return afUpper
    End Function

#End Region

#Region "Bull Power"

    <COTLanguageFunctions()> _
    <CProperty("BULL", "NSIndi.CBullPower", "Indicator", "", "", "H,C", CProperty.enuLongsShorts.Short)> _
    Public Function BullPower(ByVal nPeriods As Integer) As Single()
        ' Bull power uses only highs and closes.
        Return BullPower(SymbolData.ArrHigh(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BULL", "NSIndi.CBullPower", "Indicator", "", "", "H,C", CProperty.enuLongsShorts.Short)> _
    Public Function BullPower(ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afBullPower() As Single
        ' The period count sits between the price arrays and the output.
        If moIndicators.indBullPower(lStartIndex, lEndIndex, _
                                     afHigh, afClose, nPeriods, _
                                     afBullPower) Then
            If Not CIndicatorLib.CleanData(afBullPower) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Fallback sized from the high series.
            ReDim afBullPower(afHigh.Length - 1)
        End If
        Return afBullPower
    End Function

#End Region

#Region "Chaikin Money Flow"

    <COTLanguageFunctions()> _
    <CProperty("CHMF", "NSIndi.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinMoneyFlow(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low, close and volume with the period count.
        Return ChaikinMoneyFlow(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CHMF", "NSIndi.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinMoneyFlow(ByVal afHigh() As Single, ByVal afLow() As Single, _
                                     ByVal afClose() As Single, ByVal afVolume() As Single, _
                                     ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afCMF() As Single
        ' In this call nPeriods comes before the four price arrays rather than after them.
        If moIndicators.indChaikinMoneyFlow(lStartIndex, lEndIndex, nPeriods, _
                                            afHigh, afLow, afClose, afVolume, _
                                            afCMF) Then
            If Not CIndicatorLib.CleanData(afCMF) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Fallback sized from the high series.
            ReDim afCMF(afHigh.Length - 1)
        End If
        Return afCMF
    End Function

#End Region

#Region "Chaikin Oscillator"

    <COTLanguageFunctions()> _
    <CProperty("CHOSC", "NSIndi.CChaikinOsc", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinOscillator() As Single()
        ' The Chaikin Oscillator has no period parameter, so only the four series are forwarded.
        Return ChaikinOscillator(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume())
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CHOSC", "NSIndi.CChaikinOsc", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, _
                                      ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afChaikinOsc() As Single
        ' The library receives just the range, the four series and the output.
        If moIndicators.indChaikinOsc(lStartIndex, lEndIndex, _
                                      afHigh, afLow, afClose, afVolume, _
                                      afChaikinOsc) Then
            If Not CIndicatorLib.CleanData(afChaikinOsc) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afChaikinOsc(afHigh.Length - 1)
        End If
        Return afChaikinOsc
    End Function

#End Region

#Region "Chaikin Volatility"

    <COTLanguageFunctions()> _
    <CProperty("CHVTY", "NSIndi.CChaikinVolatility", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinVolatility(ByVal nPeriods As Integer) As Single()
        ' Chaikin Volatility uses highs and lows only.
        Return ChaikinVolatility(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CHVTY", "NSIndi.CChaikinVolatility", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Short)> _
    Public Function ChaikinVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afCV() As Single
        ' The period count sits between the price arrays and the output.
        If moIndicators.indChaikinVolatility(lStartIndex, lEndIndex, _
                                             afHigh, afLow, nPeriods, _
                                             afCV) Then
            If Not CIndicatorLib.CleanData(afCV) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afCV(afHigh.Length - 1)
        End If
        Return afCV
    End Function

#End Region

#Region "Chande Momentum Oscillator"

    <COTLanguageFunctions()> _
    <CProperty("CMO", "NSIndi.CChandeMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function ChandeMomentumOscillator(ByVal nPeriods As Integer) As Single()
        ' Forwards the current symbol's closes.
        Return ChandeMomentumOscillator(SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CMO", "NSIndi.CChandeMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function ChandeMomentumOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        ' The end index here is Length - 1, one lower than the Length used by most wrappers in
        ' this module. For 100 closes the library receives 0 and 99.
        Dim lEndIndex As Integer = afData.Length - 1

        Dim afCMO() As Single
        ' nPeriods comes before the data array in this call.
        If moIndicators.indChandeMomentumOscillator(lStartIndex, lEndIndex, _
                                                    nPeriods, afData, _
                                                    afCMO) Then
            If Not CIndicatorLib.CleanData(afCMO) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' The fallback is still sized to the full input, so 100 closes give 100 zeros.
            ReDim afCMO(afData.Length - 1)
        End If
        Return afCMO
    End Function

#End Region

#Region "Chop"

    <COTLanguageFunctions()> _
    <CProperty("CHP", "NSIndi.CChoppiness", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function Choppiness(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low and close with the period count.
        Return Choppiness(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CHP", "NSIndi.CChoppiness", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function Choppiness(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afChop() As Single
        ' The period count follows the three price arrays.
        If moIndicators.indChoppiness(lStartIndex, lEndIndex, _
                                      afHigh, afLow, afClose, nPeriods, _
                                      afChop) Then
            If Not CIndicatorLib.CleanData(afChop) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afChop(afHigh.Length - 1)
        End If
        Return afChop
    End Function

#End Region

#Region "Commodity Channel Index (CCI)"

    <COTLanguageFunctions()> _
    <CProperty("CCI", "NSIndi.CCCI", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function CommodityChannelIndex(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low and close with the period count.
        Return CommodityChannelIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CCI", "NSIndi.CCCI", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function CommodityChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afCCI() As Single
        ' The period count follows the three price arrays.
        If moIndicators.indCCI(lStartIndex, lEndIndex, _
                               afHigh, afLow, afClose, _
                               nPeriods, afCCI) Then
            If Not CIndicatorLib.CleanData(afCCI) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ReDim afCCI(afHigh.Length - 1)
        End If
        Return afCCI
    End Function

#End Region

#Region "Commodity Selection Index"

    <COTLanguageFunctions()> _
    <CProperty("CSI", "NSIndi.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function CommoditySelectionIndex(ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        ' The commission is a script parameter. Margin and price factor are not parameters; the
        ' array overload reads them from the current symbol object.
        Return CommoditySelectionIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods, fCommission)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CSI", "NSIndi.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function CommoditySelectionIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afHigh.Length ' End Index is at the beginning of the next data piece

        Dim afCSI() As Single

        ' The symbol object is fetched before the type check so it can supply margin and price
        ' factor. It is disposed after both branches.
        Dim oFuture As LandeBex = DirectCast(SymbolData, IOTDP).GetSymbolObject
        ' AndAlso short-circuits, so for a symbol that is not a future the library is never
        ' called. Control falls to the failure branch and the result is all zeros.
        If SymbolData.SymbolType = enuSymbolType.Future AndAlso _
            moIndicators.indCommoditySelectionIndex(lStartIndex, lEndIndex, _
                                                    afHigh, afLow, afClose, _
                                                    oFuture.Margin, oFuture.PriceFactor, nPeriods, fCommission, _
                                                    afCSI) Then
            If Not CIndicatorLib.CleanData(afCSI) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Reached both when the symbol is not a future and when the library call fails.
            ReDim afCSI(afHigh.Length - 1)
        End If
        ' Disposal runs on the success path and the failure path alike.
        oFuture.Dispose()
        Return afCSI
    End Function

#End Region

#Region "Detrended Price Oscillator"

    <COTLanguageFunctions()> _
    <CProperty("DPO", "NSIndi.CDetrendedPriceOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function DetrendedPriceOscillator(ByVal nPeriods As Integer) As Single()
        ' Forwards the current symbol's closes.
        Return DetrendedPriceOscillator(SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("DPO", "NSIndi.CDetrendedPriceOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)> _
    Public Function DetrendedPriceOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        Dim lEndIndex As Integer = afData.Length ' End Index is at the beginning of the next data piece

        Dim afDPO() As Single
        ' The period count follows the data array.
        If moIndicators.indDetrendedPriceOscillator(lStartIndex, lEndIndex, _
                                                    afData, nPeriods, _
                                                    afDPO) Then
            If Not CIndicatorLib.CleanData(afDPO) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Fallback sized from afData.
            ReDim afDPO(afData.Length - 1)
        End If
        Return afDPO
    End Function

#End Region

#Region "Directional Index"

    <COTLanguageFunctions()> _
    <CProperty("DI_MINUS", "NSIndi.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function DirectionalIndexMinus(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low and close with the period count.
        Return DirectionalIndexMinus(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("DI_MINUS", "NSIndi.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function DirectionalIndexMinus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        ' The end index is Length - 1, as in ChandeMomentumOscillator and DirectionalIndexPlus.
        ' For 100 bars the library receives 0 and 99.
        Dim lEndIndex As Integer = afHigh.Length - 1

        Dim afDIMinus() As Single
        ' nPeriods comes before the high array, and the output is the last argument.
        If moIndicators.indDirectionalIndexMinus(lStartIndex, lEndIndex, _
                                                 nPeriods, afHigh, _
                                                 afLow, afClose, afDIMinus) Then
            If Not CIndicatorLib.CleanData(afDIMinus) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' The fallback uses the full length, 100 zeros for 100 bars, even though the end index
            ' passed was one lower.
            ReDim afDIMinus(afHigh.Length - 1)
        End If
        Return afDIMinus
    End Function

    <COTLanguageFunctions()> _
    <CProperty("DI_PLUS", "NSIndi.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function DirectionalIndexPlus(ByVal nPeriods As Integer) As Single()
        ' Forwards high, low and close with the period count.
        Return DirectionalIndexPlus(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("DI_PLUS", "NSIndi.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Short)> _
    Public Function DirectionalIndexPlus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim lStartIndex As Integer = 0
        ' Same Length - 1 end index as DirectionalIndexMinus.
        Dim lEndIndex As Integer = afHigh.Length - 1

        Dim afDIPlus() As Single
        ' The argument order mirrors DirectionalIndexMinus, with nPeriods before the price arrays.
        If moIndicators.indDirectionalIndexPlus(lStartIndex, lEndIndex, _
                                                nPeriods, afHigh, _
                                                afLow, afClose, afDIPlus) Then
            If Not CIndicatorLib.CleanData(afDIPlus) Then
                _SetVBAFailure(True)
            End If
        Else
            _SetVBAFailure(True)
            ' Zero-filled fallback of the full high-series length.
            ReDim afDIPlus(afHigh.Length - 1)
        End If
        Return afDIPlus
    End Function

#End Region

End Module
