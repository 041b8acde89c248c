' Provides script-callable functions that each return one Single per bar of SymbolData. The time
' functions build their series directly from bar dates and the intraday trade period; flags use -1
' for bars that pass and 0 otherwise. Plugin-backed functions resolve a display name to a prog ID
' in CLanguageLib.mcolIndicators, create a fresh indicator through gdelCreatePlottable, load
' parameters, and return its long or short series. Pattern and system functions resolve a short
' name through CLanguageLib.mcolSystemsByShortName and pass a flat Single parameter array to
' SystemData. Failed lookups set _SetVBAFailure(True) and return NumRec zeros, so callers still
' get an array aligned with the bars.
Option Strict Off
Option Explicit On
Imports CallaRo
Imports GartaRa
Imports Editor
Imports Editor.CProperty
Partial Module _modIndicators
#Region " Plugin Indicators "
    ''' <summary>
    ''' Passes nPeriod as the only parameter of the registered plugin and always asks for the long
    ''' series. The Integer widens to Single in the array literal.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("RhinoHullMA", "NSRhinoSuite.CRhinoHMA", "Plugins", , , , enuLongsShorts.Long)> _
    Public Function RhinoHullMA(ByVal nPeriod As Integer) As Single()
        Return PluginData("Rhino HullMA", True, _
            New Single() {nPeriod})
    End Function
    ''' <summary>
    ''' Resolves a display name to a prog ID and hands off to IndicatorData. An unregistered name
    ''' raises no exception: it sets the failure flag and returns a zero-filled array of NumRec
    ''' length. Passing Nothing for afParam keeps every parameter of the created indicator at its
    ''' own default.
    ''' </summary>
    Private Function PluginData(ByVal sIndicatorName As String, ByVal bLong As Boolean, _
            Optional ByVal afParam As Single() = Nothing) As Single()
        ' The collection is keyed by display name, and its value is the prog ID used to create the
        ' indicator.
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            Dim sProgID As String = CLanguageLib.mcolIndicators(sIndicatorName)
            Return IndicatorData(sProgID, bLong, afParam)
        Else
            _SetVBAFailure(True)
            Return New Single(SymbolData.NumRec - 1) {}
        End If
    End Function
    ''' <summary>
    ''' Creates one new indicator instance per call, so no state carries over between script calls.
    ''' It loads parameters by position, asks the instance for both its long and short series, and
    ''' returns only the side picked by bLong.
    ''' </summary>
    Private Function IndicatorData(ByVal sProgID As String, ByVal bLong As Boolean, _
        ByVal afParam As Single()) As Single()
        Dim del As DelegateCreatePlottable
        Dim indiPlottable As CIndicatorBase
        Dim afLong As Single(), afShort As Single()
        Dim i As Integer
        Dim bError As Boolean
        del = gdelCreatePlottable
        indiPlottable = del.Invoke(sProgID)
        If Not (afParam Is Nothing) Then
            ' Values are copied by position only when the caller supplied at least as many as the
            ' indicator declares; any extra values are ignored. For example, 1 declared and 3
            ' given copies afParam(0) only, while 3 declared and 1 given falls to the Else branch.
            If indiPlottable.NumParameters <= afParam.Length Then
                For i = 0 To indiPlottable.NumParameters - 1
                    indiPlottable.ParameterValue(i) = afParam(i)
                Next
            Else
                ' With fewer values than declared, only a prog ID containing this substring
                ' receives them. Every other indicator keeps all of its defaults, and the short
                ' array is ignored.
                If sProgID.IndexOf("NSMoneyZoneTwo") >= 0 Then
                    ' All but the last supplied value fill the leading slots, and the last value
                    ' goes to the indicator's final slot. For example, with 5 declared and 3
                    ' given, slots 0 and 1 get afParam(0) and afParam(1), slot 4 gets afParam(2),
                    ' and slots 2 and 3 keep their defaults.
                    For i = 0 To afParam.Length - 2
                        indiPlottable.ParameterValue(i) = afParam(i)
                    Next
                    indiPlottable.ParameterValue(indiPlottable.NumParameters - 1) = _
                        afParam(afParam.Length - 1)
                End If
            End If
        End If
        ' Both arrays are filled by reference, and the Boolean result alone decides success. A new
        ' CIndicatorLib is passed on each call.
        If indiPlottable.GetEntryFilterData(SymbolData, New CIndicatorLib(), _
                afLong, afShort, bError) Then
            ' Only the chosen side goes through CIndicatorLib.CleanData before it is returned; the
            ' other array is dropped.
            If bLong Then
                CIndicatorLib.CleanData(afLong)
                Return afLong
            Else
                CIndicatorLib.CleanData(afShort)
                Return afShort
            End If
        Else
            ' This is the same failure contract as an unknown name: the flag is set and NumRec
            ' zeros are returned.
            _SetVBAFailure(True)
            Return New Single(SymbolData.NumRec - 1) {}
        End If
    End Function
    ''' <summary>
    ''' Public counterpart of PluginData for callers holding typed ParameterInfo entries instead of
    ''' bare Singles. Every parameter the indicator declares is loaded, so atParam must have at
    ''' least NumParameters entries, in the indicator's order. String and enumerated slots take
    ''' sValue, and every other type takes nValue.
    ''' </summary>
    Public Function SDKData(ByVal sIndicatorName As String, ByVal bLong As Boolean, _
                      ByVal atParam As ParameterInfo()) As Single()
        Dim del As DelegateCreatePlottable
        Dim indiPlottable As CIndicatorBase, sProgID As String, afLong As Single()
        Dim afShort As Single(), i As Integer, bError As Boolean
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sProgID = CLanguageLib.mcolIndicators(sIndicatorName)
            del = gdelCreatePlottable
            indiPlottable = del.Invoke(sProgID)
            ' Dispatch uses the indicator's declared ParameterType, not ParameterInfo.nType, so a
            ' mismatched entry still goes into the slot the indicator expects.
            For i = 0 To indiPlottable.NumParameters - 1
                If indiPlottable.ParameterType(i) = enuParamType.tString Then
                    indiPlottable.ParameterValueString(i) = atParam(i).sValue
                ElseIf indiPlottable.ParameterType(i) = enuParamType.tEnumerated Then
                    indiPlottable.ParameterValueEnum(i) = atParam(i).sValue
                Else
                    indiPlottable.ParameterValue(i) = atParam(i).nValue
                End If
            Next
            If indiPlottable.GetEntryFilterData(SymbolData, New CIndicatorLib(), _
                    afLong, afShort, bError) Then
                If bLong Then
                    CIndicatorLib.CleanData(afLong)
                    Return afLong
                Else
                    CIndicatorLib.CleanData(afShort)
                    Return afShort
                End If
            End If
        End If
        ' Reached both for an unregistered name and when GetEntryFilterData returns False, so both
        ' paths produce the same zero array.
        _SetVBAFailure(True)
        Return New Single(SymbolData.NumRec - 1) {}
    End Function
    ''' <summary>
    ''' Builds a new array of new ParameterInfo entries from sName and nType, then carries over
    ''' nValue and sValue. A zero-length input gives a zero-length result, because ReDim to -1
    ''' creates an empty array.
    ''' </summary>
    Private Function CopyParamInfo(ByVal atParams As ParameterInfo()) As ParameterInfo()
        Dim atNewParams As ParameterInfo()
        Dim i As Integer
        ReDim atNewParams(atParams.Length - 1)
        For i = 0 To atParams.Length - 1
            atNewParams(i) = New ParameterInfo(atParams(i).sName, atParams(i).nType)
            atNewParams(i).nValue = atParams(i).nValue
            atNewParams(i).sValue = atParams(i).sValue
        Next
        Return atNewParams
    End Function
#End Region
#Region " New Time I "
    ''' <summary>
    ''' Compares only the time of day, so the calendar date of each bar is ignored. With the default
    ''' 9, 30, a bar stamped 09:30 or later gets -1, and a bar at 09:29 stays 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AfterTime", , "Time", "9, 30", , , enuLongsShorts.Long)> _
    Public Function AfterTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        ' If bar time is AT or AFTER then LONG
        Dim tOpen As TimeSpan, afData() As Single, i As Integer, adTime() As Date
        ' TimeSpan accepts minutes above 59 and rolls them into hours, so (9, 90) means 10:30.
        tOpen = New TimeSpan(nHour, nMinutes, 0)
        ReDim afData(SymbolData.NumRec - 1)
        adTime = SymbolData.ArrDate()
        For i = 0 To SymbolData.NumRec - 1
            If adTime(i).TimeOfDay >= tOpen Then afData(i) = -1
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Uses a strict less-than test, making it the exact complement of AfterTime for the same
    ''' arguments. With 9, 30, a bar at 09:30 is 0 here and -1 there.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BeforeTime", , "Time", "9, 30", , , enuLongsShorts.Long)> _
    Public Function BeforeTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        ' If bar time is BEFORE then LONG
        Dim tOpen As TimeSpan, afData() As Single, i As Integer, adTime() As Date
        tOpen = New TimeSpan(nHour, nMinutes, 0)
        ReDim afData(SymbolData.NumRec - 1)
        adTime = SymbolData.ArrDate()
        For i = 0 To SymbolData.NumRec - 1
            If adTime(i).TimeOfDay < tOpen Then afData(i) = -1
        Next
        Return afData
    End Function
    ''' <summary>
    ''' For each bar, the window starts at the session open returned by MakeTradeDate plus the
    ''' offset, and ends at MakeCloseDate; both ends are inclusive. For example, if the session
    ''' opens at 09:30 and closes at 16:00, the default 0, 30 flags bars from 10:00 through 16:00.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AfterSessionOpen", , "Time", "0, 30", , , enuLongsShorts.Long)> _
    Public Function AfterSessionOpen(ByVal nHourAfter As Integer, _
            ByVal nMinutesAfter As Integer) As Single()
        ' If bar time is AT or AFTER then LONG
        Dim tp As INSTradePeriodPC, tsAmt As TimeSpan, afData() As Single
        Dim adSessOpen As Date, adSessClose As Date, i As Integer, adTime() As Date
        ' Session bounds always come from the 1-unit intraday trade period, whatever periodicity
        ' the chart uses.
        tp = SymbolData.TradePeriod(enuPeriodicity.Intraday, 1)
        tsAmt = New TimeSpan(nHourAfter, nMinutesAfter, 0)
        ReDim afData(SymbolData.NumRec - 1)
        adTime = SymbolData.ArrDate()
        For i = 0 To SymbolData.NumRec - 1
            ' Open and close are recomputed from each bar's own timestamp, so every bar is
            ' measured against its own session.
            adSessOpen = tp.MakeTradeDate(adTime(i)).Add(tsAmt)
            adSessClose = tp.MakeCloseDate(adTime(i))
            If adTime(i) >= adSessOpen AndAlso adTime(i) <= adSessClose Then afData(i) = -1
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Mirror of AfterSessionOpen: the window runs from the session open to the close minus the
    ''' offset, both inclusive. With a 16:00 close and the default 0, 30, bars up to and including
    ''' 15:30 get -1.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BeforeSessionClose", , "Time", "0, 30", , , enuLongsShorts.Long)> _
    Public Function BeforeSessionClose(ByVal nHourPrior As Integer, _
            ByVal nMinutePrior As Integer) As Single()
        Dim tp As INSTradePeriodPC, tsAmt As TimeSpan, afData() As Single
        Dim adSessOpen As Date, adSessClose As Date, i As Integer, adTime() As Date
        tp = SymbolData.TradePeriod(enuPeriodicity.Intraday, 1)
        tsAmt = New TimeSpan(nHourPrior, nMinutePrior, 0)
        ReDim afData(SymbolData.NumRec - 1)
        adTime = SymbolData.ArrDate()
        For i = 0 To SymbolData.NumRec - 1
            adSessOpen = tp.MakeTradeDate(adTime(i))
            adSessClose = tp.MakeCloseDate(adTime(i)).Subtract(tsAmt)
            If adTime(i) >= adSessOpen AndAlso adTime(i) <= adSessClose Then afData(i) = -1
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Like each Bar* function below, returns a calendar field of each bar's date stored as Single,
    ''' one value per record, for example 2024.0 for a bar dated in 2024.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarYear", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarYear() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).Year
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Values run 1 to 12.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarMonth", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarMonth() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).Month
        Next
        Return afData
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BarDayOfMonth", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarDayOfMonth() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).Day
        Next
        Return afData
    End Function
    ''' <summary>
    ''' The DayOfWeek enum is stored as its number, so Sunday is 0 and Saturday is 6.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarDayOfWeek", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarDayOfWeek() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).DayOfWeek
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Values run 1 to 365, or 366 in a leap year.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarDayOfYear", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarDayOfYear() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).DayOfYear
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Uses the 24-hour clock, 0 to 23.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarHour", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarHour() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).Hour
        Next
        Return afData
    End Function
    <COTLanguageFunctions()> _
    <CProperty("BarMinute", , "Time", , , , enuLongsShorts.Long)> _
    Public Function BarMinute() As Single()
        Dim afData() As Single, i As Integer, adDate() As Date
        adDate = SymbolData.ArrDate()
        ReDim afData(SymbolData.NumRec - 1)
        For i = 0 To SymbolData.NumRec - 1
            afData(i) = adDate(i).Minute
        Next
        Return afData
    End Function
    ''' <summary>
    ''' Counts how far each bar lies from the start of its session. The session start comes from the
    ''' 1-unit intraday period, but the fallback distance is measured with the chart's own
    ''' periodicity and compression.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("NumBarsSinceOpen", , "Time", , , , enuLongsShorts.Long)> _
    Public Function NumBarsSinceOpen() As Single()
        Dim sd As CNSDPBase
        Dim tp As INSTradePeriodPC
        Dim tpSD As INSTradePeriodPC
        Dim adDate() As Date
        Dim i As Integer, adSessDate As Date
        Dim afData() As Single
        Dim nEntryTSt As Integer
        sd = SymbolData
        ' tp follows the chart's periodicity and is used only for the fallback; tpSD gives the
        ' session start.
        tp = sd.TradePeriod(sd.Periodicity, sd.Compression)
        tpSD = sd.TradePeriod(enuPeriodicity.Intraday, 1)
        adDate = sd.ArrDate()
        ReDim afData(sd.NumRec - 1)
        For i = 0 To sd.NumRec - 1
            adSessDate = tpSD.MakeTradeDate(adDate(i))
            ' A non-negative result means a record sits exactly at the session start, so the count
            ' is a plain index difference. For example, an opening record at index 120 gives bar
            ' 125 a value of 5, and the opening bar itself gets 0.
            nEntryTSt = sd.FindRecordByDate(adSessDate)
            If nEntryTSt >= 0 Then
                afData(i) = i - nEntryTSt
            Else
                ' With no record exactly at the session start, the count becomes the bar's TBO
                ' minus the session start converted to TBO in the chart's period.
                afData(i) = sd.TBO(i) - tp.ConvertDateToTBO(adSessDate)
            End If
        Next
        Return afData
    End Function
#End Region
#Region " Fundamental Historical Data "
    ''' <summary>
    ''' Each fundamental function calls the same "Fundamental" plugin with a single numeric selector
    ''' as its first parameter. By IndicatorData's copy rule, the selector is loaded only if the
    ''' plugin declares at most one parameter. The selectors do not follow the order of the
    ''' declarations; OperatingProfit uses 8, for example.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("EPS", "NSIndi.CFundamental", "Fundamentals", , "Basic EPS", , enuLongsShorts.Long)> _
    Public Function BasicEPS() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {1})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("NETINC", "NSIndi.CFundamental", "Fundamentals", , "Net Income", , enuLongsShorts.Long)> _
    Public Function NetIncome() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {2})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("OPINC", "NSIndi.CFundamental", "Fundamentals", , "Operating Income", , enuLongsShorts.Long)> _
    Public Function OperatingIncome() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {3})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CASHEQ", "NSIndi.CFundamental", "Fundamentals", , "Cash And Equivalents", , enuLongsShorts.Long)> _
    Public Function CashAndEquivalents() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {4})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CASHFLW", "NSIndi.CFundamental", "Fundamentals", , "Free Cash Flow", , enuLongsShorts.Long)> _
    Public Function FreeCashFlow() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {5})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("CASHOP", "NSIndi.CFundamental", "Fundamentals", , "Net Cash From Operating Activities", , enuLongsShorts.Long)> _
    Public Function NetCashFromOperatingActivities() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {6})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("DEBTEQ", "NSIndi.CFundamental", "Fundamentals", , "Total Debt Equity Ratio", , enuLongsShorts.Long)> _
    Public Function TotalDebtEquityRatio() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {7})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("OPINCBD", "NSIndi.CFundamental", "Fundamentals", , "Operating Income Before Depreciation", , enuLongsShorts.Long)> _
    Public Function OperatingIncomeBeforeDepreciation() As Single()
        ' Selector 9 is used here and 10 by the next function, while 8 belongs to OperatingProfit
        ' further down.
        Return PluginData("Fundamental", True, _
            New Single() {9})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("GRMRG", "NSIndi.CFundamental", "Fundamentals", , "Gross Margin", , enuLongsShorts.Long)> _
    Public Function GrossMargin() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {10})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PRMRG", "NSIndi.CFundamental", "Fundamentals", , "Profit Margin", , enuLongsShorts.Long)> _
    Public Function ProfitMargin() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {11})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("OPERPR", "NSIndi.CFundamental", "Fundamentals", , "Operating Profit", , enuLongsShorts.Long)> _
    Public Function OperatingProfit() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {8})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("EPSEST", "NSIndi.CFundamental", "Fundamentals", , "Earnings Estimate", , enuLongsShorts.Long)> _
    Public Function EarningsEstimate() As Single()
        Return PluginData("Fundamental", True, _
            New Single() {13})
    End Function
#End Region
#Region " Fundamental Tools "
    <COTLanguageFunctions()> _
    <CProperty("DTOE", "NSIndi.CDaysToEarnings", "Fundamentals", , "Days to Earnings Report Date", , enuLongsShorts.Long)> _
    Public Function DaysToEarnings() As Single()
        Return PluginData("DaysToEarnings", True, Nothing)
    End Function
#End Region
#Region " Zacks "
    <COTLanguageFunctions()> _
    <CProperty("ZRANK", "NSIndi.CZacksRank", "Fundamentals", , "Zacks Rank Value", , enuLongsShorts.Long)> _
    Public Function ZacksRank() As Single()
        Return PluginData("ZacksRank", True, Nothing)
    End Function
    <COTLanguageFunctions()> _
    <CProperty("ZINDRANK", "NSIndi.CZacksIndustryRank", "Fundamentals", , "Zacks Industry Rank Value", , enuLongsShorts.Long)> _
    Public Function ZacksIndustryRank() As Single()
        Return PluginData("ZacksIndustryRank", True, Nothing)
    End Function
#End Region
#Region " System As Indicator I "
    <COTLanguageFunctions()> _
    <CProperty("SYSIND", "NSIndi.CSystemIndicator", "Indicator", , "System As Indicator", , enuLongsShorts.Long)> _
    Public Function SystemAsIndicator(ByVal sSystem As String, _
            ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, _
            ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single, _
            ByVal fParam7 As Single, ByVal fParam8 As Single, ByVal fParam9 As Single, _
            ByVal fParam10 As Single) As Single()
        Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3, fParam4, _
            fParam5, fParam6, fParam7, fParam8, fParam9, fParam10})
    End Function
#End Region
#Region " Pattern Recognition "
    <COTLanguageFunctions()> _
    <CProperty("PATCAN", "SeldaTiaystemsSeven.CSystemPATCAN7", "Patterns", , "Candle Patterns", , enuLongsShorts.Long)> _
    Public Function PatternCandle(ByVal nType As Integer, ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-CAN", _
            New Single() {nType, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATCH", "SeldaTiaystemsSeven.CSystemPATCUP7", "Patterns", , "Cup and Handle Pattern", , enuLongsShorts.Long)> _
    Public Function PatternCupAndHandle(ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
            ByVal nMaxLength As Integer, ByVal fMinHandleSize As Single, ByVal fMaxHandleSize As Single, _
            ByVal nConfirmBars As Integer, ByVal nStrength As Integer) As Single()
        ' The seven values go in the same order as the parameters, with widths as Singles and
        ' lengths and counts widened from Integer.
        Return SystemAsIndicatorData("PAT7-CH", _
            New Single() {fMaxWidth, nMinLength, nMaxLength, fMinHandleSize, fMaxHandleSize, _
                          nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATCHN", "SeldaTiaystemsSeven.CSystemPATCHN7", "Patterns", , "Channel Pattern", , enuLongsShorts.Long)> _
    Public Function PatternChannel(ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
            ByVal nMaxLength As Integer, ByVal nConfirmBars As Integer, ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-CHN", _
            New Single() {fMaxWidth, nMinLength, nMaxLength, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATCNS", "SeldaTiaystemsSeven.CSystemPATCON7", "Patterns", , "Consolidation Pattern", , enuLongsShorts.Long)> _
    Public Function PatternConsolidation(ByVal nType As Integer, ByVal nMode As Integer, _
                ByVal fMinWidth As Single, ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
                ByVal nMaxLength As Integer, ByVal fAnchorDistance As Single, _
                ByVal fMinAspectRatio As Single, ByVal fMaxAspectRatio As Single, _
                ByVal nConfirmBars As Integer, ByVal nStrength As Integer) As Single()
        ' Eleven values are passed; the mode and type selectors are integers carried as Singles.
        Return SystemAsIndicatorData("PAT7-CNS", _
            New Single() {nType, nMode, fMinWidth, fMaxWidth, nMinLength, nMaxLength, _
                 fAnchorDistance, fMinAspectRatio, fMaxAspectRatio, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATDBM", "SeldaTiaystemsSeven.CSystemPATDM7", "Patterns", , "Double Top and Bottom Pattern", , enuLongsShorts.Long)> _
    Public Function PatternDoubleTopAndBottom(ByVal nPivotTerm As Integer, _
                ByVal fShapeSensitivity As Single, ByVal fCenterSymmetry As Single, _
                ByVal fAnchor As Single, ByVal fPivotWidth As Single, ByVal nATRPeriods As Integer, _
                ByVal fCrossCenter As Single, ByVal nConfirmBars As Integer) As Single()
        ' Eight values are passed here; this function takes no strength argument, unlike most
        ' others in the region.
        Return SystemAsIndicatorData("PAT7-DBM", _
            New Single() {nPivotTerm, fShapeSensitivity, fCenterSymmetry, fAnchor, fPivotWidth, _
                 nATRPeriods, fCrossCenter, nConfirmBars})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATFIB", "SeldaTiaystemsSeven.CSystemPATFIB7", "Patterns", , "Fibonacci Retracement Pattern", , enuLongsShorts.Long)> _
    Public Function PatternFibonacciRetracement(ByVal nType As Integer, _
            ByVal nMinLength As Integer, ByVal nMaxLength As Integer, _
            ByVal fShortTermMaxWidth As Single, ByVal fMediumTermMaxWidth As Single, _
            ByVal fLongTermMaxWidth As Single, ByVal nConfirmBars As Integer, _
            ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-FIB", _
            New Single() {nType, nMinLength, nMaxLength, fShortTermMaxWidth, fMediumTermMaxWidth, _
                fLongTermMaxWidth, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATGAP", "SeldaTiaystemsSeven.CSystemPATGAP7", "Patterns", , "Gap Pattern", , enuLongsShorts.Long)> _
    Public Function PatternGap(ByVal nType As Integer, ByVal nMACDPeriod1 As Integer, _
            ByVal nMACDPeriod2 As Integer, ByVal nMACDPeriod3 As Integer, _
            ByVal nBreakAwayBars As Integer, ByVal nMeasuredBars As Integer, _
            ByVal nExhaustionBars As Integer, ByVal nConfirmBars As Integer, _
            ByVal fMinGapSizeFactor As Single, ByVal fMaxGapSizeFactor As Single, _
            ByVal nGapMAPeriod As Integer, ByVal fMinRelativeGapSize As Single, _
            ByVal fMaxRelativeGapSize As Single, ByVal nStrength As Integer) As Single()
        ' Fourteen values are passed; the three MACD periods stay adjacent in the same slots that
        ' PatternVolume uses.
        Return SystemAsIndicatorData("PAT7-GAP", _
            New Single() {nType, nMACDPeriod1, nMACDPeriod2, nMACDPeriod3, nBreakAwayBars, _
                nMeasuredBars, nExhaustionBars, nConfirmBars, fMinGapSizeFactor, fMaxGapSizeFactor, _
                nGapMAPeriod, fMinRelativeGapSize, fMaxRelativeGapSize, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATHNS", "SeldaTiaystemsSeven.CSystemPATHNS7", "Patterns", , "Head and Shoulders Pattern", , enuLongsShorts.Long)> _
    Public Function PatternHeadAndShoulders(ByVal nPivotTerm As Integer, _
      ByVal fShapeSensitivity As Single, _
      ByVal fMaxSlope As Single, ByVal fAnchor As Single, ByVal fPivotWidth As Single, _
      ByVal nATRPeriods As Integer, ByVal nTrendline As Integer, _
      ByVal nConfirmBars As Integer) As Single()
        ' The trend-line selector is passed in slot 6 as a Single.
        Return SystemAsIndicatorData("PAT7-HNS", _
            New Single() {nPivotTerm, fShapeSensitivity, fMaxSlope, fAnchor, fPivotWidth, _
                nATRPeriods, nTrendline, nConfirmBars})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATRNG", "SeldaTiaystemsSeven.CSystemPATRNG7", "Patterns", , "Range Pattern", , enuLongsShorts.Long)> _
    Public Function PatternRange(ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
            ByVal nMaxLength As Integer, ByVal nConfirmBars As Integer, _
            ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-RNG", _
            New Single() {fMaxWidth, nMinLength, nMaxLength, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATSAU", "SeldaTiaystemsSeven.CSystemPATSAU7", "Patterns", , "Saucer Pattern", , enuLongsShorts.Long)> _
    Public Function PatternSaucer(ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
            ByVal nMaxLength As Integer, ByVal fAnchorDistance As Single, _
            ByVal nConfirmBars As Integer, ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-SAU", _
            New Single() {fMaxWidth, nMinLength, nMaxLength, fAnchorDistance, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATSCL", "SeldaTiaystemsSeven.CSystemPATSCL7", "Patterns", , "Scallop Pattern", , enuLongsShorts.Long)> _
    Public Function PatternScallop(ByVal fMaxWidth As Single, ByVal nMinLength As Integer, _
            ByVal nMaxLength As Integer, ByVal fAnchorDistance As Single, _
            ByVal nConfirmBars As Integer, ByVal nStrength As Integer) As Single()
        Return SystemAsIndicatorData("PAT7-SCL", _
            New Single() {fMaxWidth, nMinLength, nMaxLength, fAnchorDistance, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATSR", "SeldaTiaystemsSeven.CSystemPATSAR7", "Patterns", , "Support and Resistance Pattern", , enuLongsShorts.Long)> _
    Public Function PatternSupportAndResistance(ByVal nPivotPeriods As Integer, _
    ByVal nBreakType As Integer, ByVal fCorrelationCoefficient As Single, _
    ByVal nMinLen As Integer, ByVal nMaxLen As Integer, ByVal nHighLowNPeriods As Integer, _
    ByVal bAllowOnePivotBreaks As Boolean, ByVal bDrawATRBand As Boolean, _
    ByVal fATRMultiplier As Single, ByVal nConfirmBars As Integer, _
    ByVal nStrength As Integer) As Single()
        ' The array holds only Singles, so each Boolean is encoded as 1 for True and 0 for False
        ' in slots 6 and 7.
        Return SystemAsIndicatorData("PAT7-SR", _
            New Single() {nPivotPeriods, nBreakType, fCorrelationCoefficient, _
                nMinLen, nMaxLen, nHighLowNPeriods, If(bAllowOnePivotBreaks, 1, 0), _
                If(bDrawATRBand, 1, 0), fATRMultiplier, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATTLN", "SeldaTiaystemsSeven.CSystemPATTDL7", "Patterns", , "Trend Line Patterns", , enuLongsShorts.Long)> _
    Public Function PatternTrendLine(ByVal nPivotPeriods As Integer, _
            ByVal nBreakType As Integer, ByVal nMinPivots As Integer, _
            ByVal nMinLen As Integer, ByVal nMaxLen As Integer, _
            ByVal fMinDist As Single, ByVal fMaxDist As Single, _
            ByVal fMinSlope As Single, ByVal fMaxSlope As Single, _
            ByVal bDisplay As Boolean, ByVal fATRMultiplier As Single, _
            ByVal fDistLimit As Single, ByVal fCorrCoef As Single, ByVal nConfirmBars As Integer, _
            ByVal nStrength As Integer) As Single()
        ' bDisplay becomes 1 or 0 in slot 9 of the fifteen values.
        Return SystemAsIndicatorData("PAT7-TLN", _
            New Single() {nPivotPeriods, nBreakType, nMinPivots, nMinLen, nMaxLen, _
                fMinDist, fMaxDist, fMinSlope, fMaxSlope, If(bDisplay, 1, 0), fATRMultiplier, _
                fDistLimit, fCorrCoef, nConfirmBars, nStrength})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATTBM", "SeldaTiaystemsSeven.CSystemPATTBM7", "Patterns", , "Triple Top and Bottom Pattern", , enuLongsShorts.Long)> _
    Public Function PatternTripleTopAndBottom(ByVal nPivotTerm As Integer, _
        ByVal fShapeSensitivity As Single, ByVal fCenterSymmetry As Single, ByVal fAnchor As Single, _
        ByVal fPivotWidth As Single, ByVal nATRPeriods As Integer, ByVal fCrossPeakr As Single, _
        ByVal nConfirmBars As Integer) As Single()
        ' Same layout as PatternDoubleTopAndBottom: eight values, with no strength argument.
        Return SystemAsIndicatorData("PAT7-TBM", _
            New Single() {nPivotTerm, fShapeSensitivity, fCenterSymmetry, fAnchor, fPivotWidth, _
                nATRPeriods, fCrossPeakr, nConfirmBars})
    End Function
    <COTLanguageFunctions()> _
    <CProperty("PATVOL", "SeldaTiaystemsSeven.CSystemPATVOL7", "Patterns", , "Volume Pattern", , enuLongsShorts.Long)> _
    Public Function PatternVolume(ByVal nType As Integer, ByVal nMACDPeriod1 As Integer, _
            ByVal nMACDPeriod2 As Integer, ByVal nMACDPeriod3 As Integer, _
            ByVal nClimaxBars As Integer, ByVal nTrendBars As Integer, _
            ByVal nConfirmBars As Integer, ByVal nVolMAPeriod As Integer, _
            ByVal fMinVolumeSpikeFactor As Single, ByVal fMaxVolumeSpikeFactor As Single, _
            ByVal nStrength As Integer) As Single()
        ' Eleven values are passed, with the two spike factors kept as Singles in slots 8 and 9.
        Return SystemAsIndicatorData("PAT7-VOL", _
            New Single() {nType, nMACDPeriod1, nMACDPeriod2, nMACDPeriod3, nClimaxBars, _
                nTrendBars, nConfirmBars, nVolMAPeriod, fMinVolumeSpikeFactor, fMaxVolumeSpikeFactor, _
                nStrength})
    End Function
#End Region
    ''' <summary>
    ''' Resolves a system short name to its ID and hands the parameter array to SystemData
    ''' unchanged. An unknown short name sets the failure flag and returns NumRec zeros, the same
    ''' contract as PluginData.
    ''' </summary>
    Private Function SystemAsIndicatorData(ByVal sSystemName As String, _
            ByVal afParam As Single()) As Single()
        If CLanguageLib.mcolSystemsByShortName.Contains(sSystemName) Then
            Dim sSystemID As String = CLanguageLib.mcolSystemsByShortName(sSystemName)
            Return SystemData(sSystemID, afParam)
        Else
            _SetVBAFailure(True)
            Return New Single(SymbolData.NumRec - 1) {}
        End If
    End Function
End Module
