' Wraps a family of price and volume indicators as pairs of overloads so that scripts can call
' them either on the current symbol's data or on arrays they supply. The overload that takes only
' settings reads the needed series from SymbolData and forwards them to the array overload. The
' array overload runs the matching routine on the shared moIndicators object over the whole
' series, starting at index 0. It then passes the output it keeps through CleanData, and calls
' _SetVBAFailure(True) when either step returns False. When the routine itself fails, a
' zero-filled array as long as the input is returned instead, so callers get an array in every
' case.
Option Strict Off

Imports NSIndi.CIndicatorLib
Imports Editor

Partial Public Module _modIndicators

    '	CDonchianChannels|DC | *

    <COTLanguageFunctions, CProperty("DCD", "NSIndi.CDonchianChannelDirection", "Indicator", "", "", "C,H,L", CProperty.enuLongsShorts.Both)> Public Function DonchianChannelDirection(ByVal nPeriods As Integer, _
                                                                                                ByVal nOffset As Integer) As Single()
        ' Reads close, high and low in that order, matching the C,H,L list in the attribute, so
        ' that this path and the array path share one failure policy.
        Return DonchianChannelDirection(SymbolData.ArrClose(), SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
    End Function

    ''' <summary>
    ''' afDir starts as Nothing and gets its contents only through the library call's argument, so
    ''' on success the returned array is whatever indDonchianChannelDirection produced.
    ''' </summary>
    <COTLanguageFunctions, CProperty("DCD", "NSIndi.CDonchianChannelDirection", "Indicator", "", "", "C,H,L", CProperty.enuLongsShorts.Both)> Public Function DonchianChannelDirection(ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afDir() As Single

        ' The range end is afHigh.Length, so 100 highs give nStart 0 and nStop 100; afClose and
        ' afLow are expected to be at least that long, while the fallback below sizes from
        ' afClose.
        nStart = 0 : nStop = afHigh.Length
        ' If the routine returns True but CleanData returns False, only the failure flag is raised
        ' and afDir is still returned as produced. If the routine returns False, afDir is rebuilt
        ' as zeros of afClose.Length.
        If (moIndicators.indDonchianChannelDirection(nStart, nStop, afClose, afHigh, afLow, nPeriods, nOffset, afDir)) Then
            If (Not CleanData(afDir)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afDir(afClose.Length - 1)
        End If
        ' With empty input the fallback ReDim to -1 gives an empty array rather than Nothing, so
        ' callers never receive Nothing from the failure branch.
        Return afDir
    End Function


    ''' <summary>
    ''' Reads only high and low; close is not needed for the channel bands, which matches the H,L
    ''' list. The attribute tags this band with Longs.
    ''' </summary>
    <COTLanguageFunctions, CProperty("DC_UPPER", "NSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Longs)> Public Function DonchianChannelUpper(ByVal nPeriods As Integer, _
                                                                                                ByVal nOffset As Integer) As Single()
        ' Delegates so that the band choice and the failure handling live in one place.
        Return DonchianChannelUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
    End Function

    ''' <summary>
    ''' indDonchianChannels fills both bands on every call; this overload keeps afUpper and lets
    ''' afLower go, so a script that wants both bands runs the routine twice.
    ''' </summary>
    <COTLanguageFunctions, CProperty("DC_UPPER", "NSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Longs)> Public Function DonchianChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afUpper() As Single
        Dim afLower() As Single

        nStart = 0 : nStop = afHigh.Length
        ' Both output arrays are handed to the routine even though only the upper one is cleaned
        ' and returned. On failure, the zero fallback is sized from afHigh.
        If (moIndicators.indDonchianChannels(nStart, nStop, afHigh, afLow, nPeriods, nOffset, afUpper, afLower)) Then
            If (Not CleanData(afUpper)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afUpper(afHigh.Length - 1)
        End If
        ' On success the upper band has the routine's length; on failure it has afHigh.Length
        ' zeros.
        Return afUpper
    End Function

    ''' <summary>
    ''' Shares the routine with DonchianChannelUpper; the attribute tags this band with Shorts
    ''' instead of Longs.
    ''' </summary>
    <COTLanguageFunctions, CProperty("DC_LOWER", "NSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Shorts)> Public Function DonchianChannelLower(ByVal nPeriods As Integer, _
                                                                                                ByVal nOffset As Integer) As Single()
        Return DonchianChannelLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
    End Function

    ''' <summary>
    ''' Identical to the upper-band overload except that afLower is the array that is cleaned, sized
    ''' on failure and returned.
    ''' </summary>
    <COTLanguageFunctions, CProperty("DC_LOWER", "NSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Shorts)> Public Function DonchianChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afUpper() As Single
        Dim afLower() As Single

        nStart = 0 : nStop = afHigh.Length
        ' The argument order matches the upper-band call exactly, so both wrappers read the same
        ' two output positions and differ only in which one they keep.
        If (moIndicators.indDonchianChannels(nStart, nStop, afHigh, afLow, nPeriods, nOffset, afUpper, afLower)) Then
            If (Not CleanData(afLower)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afLower(afHigh.Length - 1)
        End If
        Return afLower
    End Function


    ' EMV | *
    <COTLanguageFunctions, CProperty("EOM", "NSIndi.CEaseofMovement", "Indicator", "", "", "H,L,V", CProperty.enuLongsShorts.Both)> Public Function EaseOfMovement(ByVal nPeriods As Integer) As Single()
        ' Pulls volume as well as high and low, matching the H,L,V list, because the routine takes
        ' a volume series.
        Return EaseOfMovement(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrVolume(), nPeriods)
    End Function

    ''' <summary>
    ''' Sizes the run and the fallback from afHigh, so afLow and afVolume should cover at least
    ''' afHigh.Length bars.
    ''' </summary>
    <COTLanguageFunctions, CProperty("EOM", "NSIndi.CEaseofMovement", "Indicator", "", "", "H,L,V", CProperty.enuLongsShorts.Both)> Public Function EaseOfMovement(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afEOM() As Single

        nStart = 0 : nStop = afHigh.Length
        ' One output, afEOM, is both cleaned and returned, so nothing computed by the routine is
        ' discarded.
        If (moIndicators.indEaseOfMovement(nStart, nStop, afHigh, afLow, afVolume, nPeriods, afEOM)) Then
            If (Not CleanData(afEOM)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afEOM(afHigh.Length - 1)
        End If
        Return afEOM
    End Function

    ' FI | *
    <COTLanguageFunctions, CProperty("FORCE", "NSIndi.CForceIndex", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> Public Function ForceIndex() As Single()
        ' Takes no period argument and only pulls close and volume for the current symbol.
        Return ForceIndex(SymbolData.ArrClose(), SymbolData.ArrVolume())
    End Function

    ''' <summary>
    ''' The range and the fallback size both come from afClose. For example, 250 closes give nStop
    ''' 250 and, if the routine fails, 250 zeros.
    ''' </summary>
    <COTLanguageFunctions, CProperty("FORCE", "NSIndi.CForceIndex", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> Public Function ForceIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afForce() As Single

        nStart = 0 : nStop = afClose.Length
        ' afForce is filled through the argument on success; CleanData then decides only whether
        ' the failure flag is set.
        If (moIndicators.indForceIndex(nStart, nStop, afClose, afVolume, afForce)) Then
            If (Not CleanData(afForce)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afForce(afClose.Length - 1)
        End If
        Return afForce
    End Function

    ''' <summary>
    ''' nPeriods1 and nPeriods2 are passed through unchanged; only closes are read, per the C list.
    ''' </summary>
    <COTLanguageFunctions, CProperty("FOSC", "NSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Return ForecastOscillator(SymbolData.ArrClose(), nPeriods1, nPeriods2)
    End Function

    ''' <summary>
    ''' Uses afData as the single input; the period arguments come before the data in the routine's
    ''' parameter list, unlike most wrappers here.
    ''' </summary>
    <COTLanguageFunctions, CProperty("FOSC", "NSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afFOsc() As Single
        Dim afTrigger() As Single

        ' nStop here is the last index, not the length, so 100 closes give nStop 99; the Klinger
        ' wrappers follow the same convention, while the rest of the file passes the length.
        nStart = 0 : nStop = afData.Length - 1
        ' The routine fills both the oscillator and its trigger line; this overload keeps afFOsc,
        ' and ForecastOscillatorTrigger makes the same call to keep afTrigger.
        If (moIndicators.indForecastOscillator(nStart, nStop, nPeriods1, nPeriods2, afData, afFOsc, afTrigger)) Then
            If (Not CleanData(afFOsc)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afFOsc(afData.Length - 1)
        End If
        ' The fallback is sized from afData.Length, so a failed run still returns one zero per
        ' input bar even though the range end was Length - 1.
        Return afFOsc
    End Function

    ''' <summary>
    ''' The trigger is registered with None for the longs/shorts setting, unlike the oscillator,
    ''' which is tagged Both.
    ''' </summary>
    <COTLanguageFunctions, CProperty("FOSC_TRIGGER", "NSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> Public Function ForecastOscillatorTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Return ForecastOscillatorTrigger(SymbolData.ArrClose(), nPeriods1, nPeriods2)
    End Function

    ''' <summary>
    ''' Same inputs and range as ForecastOscillator; only the kept output differs.
    ''' </summary>
    <COTLanguageFunctions, CProperty("FOSC_TRIGGER", "NSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.None)> Public Function ForecastOscillatorTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afFOsc() As Single
        Dim afTrigger() As Single

        nStart = 0 : nStop = afData.Length - 1
        ' The call is identical to the oscillator wrapper's, so the trigger's values depend on the
        ' same two periods.
        If (moIndicators.indForecastOscillator(nStart, nStop, nPeriods1, nPeriods2, afData, afFOsc, afTrigger)) Then
            If (Not CleanData(afTrigger)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afTrigger(afData.Length - 1)
        End If
        ' Returns the second output of indForecastOscillator, either as produced or as zeros of
        ' afData.Length.
        Return afTrigger
    End Function


    '	CGapCounter|GAP | *

    <COTLanguageFunctions, CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounter(ByVal nPeriods As Integer, _
                     ByVal fValue As Single, _
                     ByVal enuUnits As CallaRo.enuPriceUnit, _
                     ByVal nATRPeriods As Integer) As Single()
        ' The four defaults in the attribute, 50,2,3,14, line up by position with nPeriods,
        ' fValue, enuUnits and nATRPeriods. The open, high, low and close arrays are passed as
        ' properties without parentheses, which VB accepts.
        Return GapCounter(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
    End Function

    ''' <summary>
    ''' Needs all four price series; afOpen sets both the range length and the fallback size.
    ''' </summary>
    <COTLanguageFunctions, CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounter(ByVal afOpen() As Single, _
                                ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal nPeriods As Integer, _
                                ByVal fValue As Single, _
                                ByVal enuUnits As CallaRo.enuPriceUnit, _
                                ByVal nATRPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afGap() As Single
        Dim bUp As Boolean
        Dim bDown As Boolean

        nStart = 0 : nStop = afOpen.Length
        ' Setting both direction flags counts gaps either way; GapCounterDown and GapCounterUp
        ' differ from this wrapper only in these two flags.
        bUp = True : bDown = True
        ' The flags and the ATR settings go straight to indGapCounter, so how fValue and enuUnits
        ' size a gap is decided there.
        If (moIndicators.indGapCounter(nStart, nStop, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bUp, bDown, afGap)) Then
            If (Not CleanData(afGap)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afGap(afOpen.Length - 1)
        End If
        ' Returns the combined count, or zeros of afOpen.Length when the routine fails.
        Return afGap
    End Function


    '	CGapCounter|GAP_DOWN | *

    <COTLanguageFunctions, CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounterDown(ByVal nPeriods As Integer, _
                     ByVal fValue As Single, _
                     ByVal enuUnits As CallaRo.enuPriceUnit, _
                     ByVal nATRPeriods As Integer) As Single()
        ' Forwards the same four series and settings as GapCounter; only the array overload
        ' changes the direction flags.
        Return GapCounterDown(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
    End Function

    ''' <summary>
    ''' Shares attribute defaults and inputs with GapCounter, so a script can switch to down gaps
    ''' without changing its arguments.
    ''' </summary>
    <COTLanguageFunctions, CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounterDown(ByVal afOpen() As Single, _
                                ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal nPeriods As Integer, _
                                ByVal fValue As Single, _
                                ByVal enuUnits As CallaRo.enuPriceUnit, _
                                ByVal nATRPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afGap() As Single
        Dim bUp As Boolean
        Dim bDown As Boolean

        nStart = 0 : nStop = afOpen.Length
        ' Only bDown is True, so upward gaps are excluded from the count.
        bUp = False : bDown = True
        ' Apart from the flags, the arguments match GapCounter's call exactly.
        If (moIndicators.indGapCounter(nStart, nStop, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bUp, bDown, afGap)) Then
            If (Not CleanData(afGap)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afGap(afOpen.Length - 1)
        End If
        Return afGap
    End Function


    '	CGapCounter|GAP_UP | *

    <COTLanguageFunctions, CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounterUp(ByVal nPeriods As Integer, _
                     ByVal fValue As Single, _
                     ByVal enuUnits As CallaRo.enuPriceUnit, _
                     ByVal nATRPeriods As Integer) As Single()
        ' Mirrors GapCounterDown, forwarding the unchanged settings to the up-gap array overload.
        Return GapCounterUp(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
    End Function

    ''' <summary>
    ''' Same inputs and defaults as the other gap wrappers; only the flags differ.
    ''' </summary>
    <COTLanguageFunctions, CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function GapCounterUp(ByVal afOpen() As Single, _
                                ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal nPeriods As Integer, _
                                ByVal fValue As Single, _
                                ByVal enuUnits As CallaRo.enuPriceUnit, _
                                ByVal nATRPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afGap() As Single
        Dim bUp As Boolean
        Dim bDown As Boolean

        nStart = 0 : nStop = afOpen.Length
        ' Only bUp is True, so downward gaps are left out.
        bUp = True : bDown = False
        ' The literals 0 and afOpen.Length equal nStart and nStop as set above, so the range is
        ' the same as in the other gap wrappers.
        If (moIndicators.indGapCounter(0, afOpen.Length, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bUp, bDown, afGap)) Then
            If (Not CleanData(afGap)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afGap(afOpen.Length - 1)
        End If
        Return afGap
    End Function


    ' HHV | *
    <COTLanguageFunctions, CProperty("HHV", "NSIndi.CHighestHigh", "Indicator", "", "", "H", CProperty.enuLongsShorts.Both)> Public Function HighestHigh(ByVal nPeriods As Integer) As Single()
        ' Reads only highs, so the result tracks the high series over nPeriods.
        Return HighestHigh(SymbolData.ArrHigh(), nPeriods)
    End Function

    ''' <summary>
    ''' Works on any series passed as afData, not only highs, since the array overload does no check
    ''' on which series it gets.
    ''' </summary>
    <COTLanguageFunctions, CProperty("HHV", "NSIndi.CHighestHigh", "Indicator", "", "", "H", CProperty.enuLongsShorts.Both)> Public Function HighestHigh(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afDataHigh() As Single

        nStart = 0 : nStop = afData.Length
        ' The length of afData sets both the range end and the size of the zero fallback.
        If (moIndicators.indHighestHigh(nStart, nStop, afData, nPeriods, afDataHigh)) Then
            If (Not CleanData(afDataHigh)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afDataHigh(afData.Length - 1)
        End If
        Return afDataHigh
    End Function

    <COTLanguageFunctions, CProperty("INERTIA", "NSIndi.CInertia", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)> Public Function Inertia(ByVal nRVIPeriods As Integer, _
                                                                            ByVal nStdDevs As Integer, _
                                                                            ByVal nMovAvgPeriods As Integer) As Single()
        ' Reads high and low and passes the three period and deviation settings through in order.
        Return Inertia(SymbolData.ArrHigh(), SymbolData.ArrLow(), nRVIPeriods, nStdDevs, nMovAvgPeriods)
    End Function


    ''' <summary>
    ''' nStdDevs is an Integer, so callers cannot ask for fractional deviations through this
    ''' wrapper.
    ''' </summary>
    <COTLanguageFunctions, CProperty("INERTIA", "NSIndi.CInertia", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)> Public Function Inertia(ByVal afHigh() As Single, _
                                                                           ByVal afLow() As Single, _
                                                                           ByVal nRVIPeriods As Integer, _
                                                                           ByVal nStdDevs As Integer, _
                                                                           ByVal nMovAvgPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afInertia() As Single

        nStart = 0 : nStop = afHigh.Length
        ' All three settings go to indInertia unchanged; afHigh sets the range and the fallback
        ' size.
        If (moIndicators.indInertia(nStart, nStop, afHigh, afLow, nRVIPeriods, nStdDevs, nMovAvgPeriods, afInertia)) Then
            If (Not CleanData(afInertia)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afInertia(afHigh.Length - 1)
        End If
        Return afInertia
    End Function

    '	CKeltnerChannel|KLT | *

    <COTLanguageFunctions, CProperty("KLT_LOWER", "NSIndi.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Shorts)> Public Function KeltnerChannelLower(ByVal nPeriods As Integer) As Single()
        ' Reads high, low and close for the current symbol, matching the H,L,C list.
        Return KeltnerChannelLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    ''' <summary>
    ''' indKeltnerChannel takes two outputs after nPeriods; this overload puts afMid in the first
    ''' position and afLower in the second, and returns the second.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KLT_LOWER", "NSIndi.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Shorts)> Public Function KeltnerChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afLower() As Single
        Dim afMid() As Single

        nStart = 0 : nStop = afHigh.Length
        ' If the routine fails, afLower becomes zeros of afHigh.Length, and afMid is left as the
        ' routine set it.
        If (moIndicators.indKeltnerChannel(nStart, nStop, afHigh, afLow, afClose, nPeriods, afMid, afLower)) Then
            If (Not CleanData(afLower)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afLower(afHigh.Length - 1)
        End If
        ' Returns the array the routine filled in its second output position.
        Return afLower
    End Function

    <COTLanguageFunctions, CProperty("KLT_UPPER", "NSIndi.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Longs)> Public Function KeltnerChannelUpper(ByVal nPeriods As Integer) As Single()
        ' Delegates with the same three series as the lower band, so both bands see identical
        ' inputs.
        Return KeltnerChannelUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
    End Function
    ''' <summary>
    ''' This overload puts afUpper in the first output position and afMid in the second, and returns
    ''' the first.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KLT_UPPER", "NSIndi.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Longs)> Public Function KeltnerChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afUpper() As Single
        Dim afMid() As Single

        nStart = 0 : nStop = afHigh.Length
        ' The argument order is the same as in KeltnerChannelLower, so the two wrappers return
        ' different positions of one call.
        If (moIndicators.indKeltnerChannel(nStart, nStop, afHigh, afLow, afClose, nPeriods, afUpper, afMid)) Then
            If (Not CleanData(afUpper)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afUpper(afHigh.Length - 1)
        End If
        ' Returns the array the routine filled in its first output position, or zeros of
        ' afHigh.Length on failure.
        Return afUpper
    End Function


    '	CKeltnerChannelClassic|KLTC | *

    <COTLanguageFunctions, CProperty("KLTC_LOWER", "NSIndi.CKeltnerChannelClassic", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Shorts)> _
Public Function KeltnerChannelClassicLower(ByVal nPeriods As Integer, _
                                           ByVal nATRPeriods As Integer, _
                                           ByVal fWidth As Single) As Single()
        ' Passes nATRPeriods and fWidth as well as nPeriods, unlike the plain Keltner wrappers,
        ' which take only a period.
        Return KeltnerChannelClassicLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods, nATRPeriods, fWidth)
    End Function
    ''' <summary>
    ''' indKeltnerChannelClassic gets afMid first and afLower second among its outputs; the second
    ''' one is returned.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KLTC_LOWER", "NSIndi.CKeltnerChannelClassic", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Shorts)> _
    Public Function KeltnerChannelClassicLower(ByVal afHigh() As Single, _
                                                ByVal afLow() As Single, _
                                                ByVal afClose() As Single, _
                                                ByVal nPeriods As Integer, _
                                                ByVal nATRPeriods As Integer, _
                                                ByVal fWidth As Single) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afLower() As Single
        Dim afMid() As Single

        nStart = 0 : nStop = afHigh.Length
        ' fWidth is a Single, so fractional widths reach the routine unchanged.
        If (moIndicators.indKeltnerChannelClassic(nStart, nStop, afHigh, afLow, afClose, nPeriods, nATRPeriods, fWidth, afMid, afLower)) Then
            If (Not CleanData(afLower)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afLower(afHigh.Length - 1)
        End If
        Return afLower
    End Function

    <COTLanguageFunctions, CProperty("KLTC_UPPER", "NSIndi.CKeltnerChannelClassic", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelClassicUpper(ByVal nPeriods As Integer, _
                                               ByVal nATRPeriods As Integer, _
                                               ByVal fWidth As Single) As Single()
        ' Delegates with the same series and settings as the classic lower band.
        Return KeltnerChannelClassicUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods, nATRPeriods, fWidth)
    End Function

    ''' <summary>
    ''' afUpper fills the first output position and afMid the second; the first is returned.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KLTC_UPPER", "NSIndi.CKeltnerChannelClassic", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelClassicUpper(ByVal afHigh() As Single, _
                                               ByVal afLow() As Single, _
                                               ByVal afClose() As Single, _
                                               ByVal nPeriods As Integer, _
                                               ByVal nATRPeriods As Integer, _
                                               ByVal fWidth As Single) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afUpper() As Single
        Dim afMid() As Single

        nStart = 0 : nStop = afHigh.Length
        ' The argument order matches the classic lower wrapper, so the upper and lower results
        ' come from different output positions of one call.
        If (moIndicators.indKeltnerChannelClassic(nStart, nStop, afHigh, afLow, afClose, nPeriods, nATRPeriods, fWidth, afUpper, afMid)) Then
            If (Not CleanData(afUpper)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afUpper(afHigh.Length - 1)
        End If
        Return afUpper
    End Function

    '	CKlingerOscillator|KVO | *

    <COTLanguageFunctions, CProperty("KVO", "NSIndi.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Both)> Public Function KlingerOscillator(ByVal nPeriods As Integer) As Single()
        ' Pulls high, low, close and volume, the widest input set among these wrappers.
        Return KlingerOscillator(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
    End Function

    ''' <summary>
    ''' The range and the fallback are sized from afClose, so the other three series must be at
    ''' least as long.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KVO", "NSIndi.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Both)> Public Function KlingerOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afKVO() As Single
        Dim afSignal() As Single

        ' As in the forecast oscillator, nStop is the last index: 100 closes give nStop 99.
        nStart = 0 : nStop = afClose.Length - 1
        ' nPeriods comes before the input arrays in this routine's parameter list; both the
        ' oscillator and its signal line are filled.
        If (moIndicators.indKlingerOscillator(nStart, nStop, nPeriods, afHigh, afLow, afClose, afVolume, afKVO, afSignal)) Then
            If (Not CleanData(afKVO)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afKVO(afClose.Length - 1)
        End If
        ' Returns the oscillator line, or zeros of afClose.Length on failure.
        Return afKVO
    End Function

    ''' <summary>
    ''' Registered with None for the longs/shorts setting, like the forecast oscillator's trigger.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KVO_TRIGGER", "NSIndi.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.None)> Public Function KlingerOscillatorTrigger(ByVal nPeriods As Integer) As Single()
        Return KlingerOscillatorTrigger(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
    End Function

    ''' <summary>
    ''' Makes the same call as KlingerOscillator but keeps afSignal instead.
    ''' </summary>
    <COTLanguageFunctions, CProperty("KVO_TRIGGER", "NSIndi.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.None)> Public Function KlingerOscillatorTrigger(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afKVO() As Single
        Dim afSignal() As Single

        nStart = 0 : nStop = afClose.Length - 1
        ' CleanData runs only on afSignal, so the oscillator line computed alongside it is not
        ' checked here.
        If (moIndicators.indKlingerOscillator(nStart, nStop, nPeriods, afHigh, afLow, afClose, afVolume, afKVO, afSignal)) Then
            If (Not CleanData(afSignal)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afSignal(afClose.Length - 1)
        End If
        ' Returns the signal line, or zeros of afClose.Length on failure.
        Return afSignal
    End Function


    '	CLinearRegressionCurve|LNREG | *

    <COTLanguageFunctions, CProperty("LNREG", "NSIndi.CLinearRegressionCurve", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionCurve(ByVal nPeriods As Integer) As Single()
        ' Reads closes only, matching the C list.
        Return LinearRegressionCurve(SymbolData.ArrClose(), nPeriods)
    End Function

    ''' <summary>
    ''' The range runs from 0 to afData.Length, and the single output is cleaned and returned.
    ''' </summary>
    <COTLanguageFunctions, CProperty("LNREG", "NSIndi.CLinearRegressionCurve", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionCurve(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afLnReg() As Single

        nStart = 0 : nStop = afData.Length
        ' nPeriods goes to the routine unchanged.
        If (moIndicators.indLinearRegressionCurve(nStart, nStop, afData, nPeriods, afLnReg)) Then
            If (Not CleanData(afLnReg)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afLnReg(afData.Length - 1)
        End If
        Return afLnReg
    End Function


    '	CLinearRegressionLine|LNREG_LINE | *

    <COTLanguageFunctions, CProperty("LNREG_LINE", "NSIndi.CLinearRegressionLine", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionLine(ByVal nPeriods As Integer) As Single()
        ' Same input as the regression curve; only the library routine differs.
        Return LinearRegressionLine(SymbolData.ArrClose(), nPeriods)
    End Function

    ''' <summary>
    ''' Structured like LinearRegressionCurve, with indLinearRegressionLine computing the result.
    ''' </summary>
    <COTLanguageFunctions, CProperty("LNREG_LINE", "NSIndi.CLinearRegressionLine", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionLine(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afLnReg() As Single

        nStart = 0 : nStop = afData.Length
        ' One output, so the returned array is the whole result of the routine.
        If (moIndicators.indLinearRegressionLine(nStart, nStop, afData, nPeriods, afLnReg)) Then
            If (Not CleanData(afLnReg)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afLnReg(afData.Length - 1)
        End If
        Return afLnReg
    End Function


    '	CLinearRegressionSlope|LNREG_SLOPE | *

    <COTLanguageFunctions, CProperty("LNREG_SLOPE", "NSIndi.CLinearRegressionSlope", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionSlope(ByVal nPeriods As Integer) As Single()
        ' Reads closes and passes the single period through.
        Return LinearRegressionSlope(SymbolData.ArrClose(), nPeriods)
    End Function

    ''' <summary>
    ''' The routine takes nPeriods before the data and fills two outputs; afSlope is kept and afNu
    ''' is not returned.
    ''' </summary>
    <COTLanguageFunctions, CProperty("LNREG_SLOPE", "NSIndi.CLinearRegressionSlope", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionSlope(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afSlope() As Single
        Dim afNu() As Single

        nStart = 0 : nStop = afData.Length
        ' Only afSlope goes through CleanData; afNu is never checked.
        If (moIndicators.indLinearRegressionSlope(nStart, nStop, nPeriods, afData, afSlope, afNu)) Then
            If (Not CleanData(afSlope)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afSlope(afData.Length - 1)
        End If
        Return afSlope
    End Function


    '	CLinearRegressionSlopeHist|LNREG_HIST | *

    <COTLanguageFunctions, CProperty("LNREG_HIST", "NSIndi.CLinearRegressionSlopeHist", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionSlopeHistogram(ByVal nPeriods As Integer, _
                                                                                                                 ByVal nMAPeriods1 As Integer, _
                                                                                                                 ByVal nMAPeriods2 As Integer) As Single()
        ' Passes one regression period and two moving-average periods in that order.
        Return LinearRegressionSlopeHistogram(SymbolData.ArrClose(), nPeriods, nMAPeriods1, nMAPeriods2)
    End Function

    ''' <summary>
    ''' All three periods go to indLinearRegressionSlopeHistogram unchanged, with a single histogram
    ''' output.
    ''' </summary>
    <COTLanguageFunctions, CProperty("LNREG_HIST", "NSIndi.CLinearRegressionSlopeHist", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function LinearRegressionSlopeHistogram(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afHist() As Single

        nStart = 0 : nStop = afData.Length
        ' On failure the histogram becomes zeros of afData.Length.
        If (moIndicators.indLinearRegressionSlopeHistogram(nStart, nStop, afData, nPeriods, nMAPeriods1, nMAPeriods2, afHist)) Then
            If (Not CleanData(afHist)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afHist(afData.Length - 1)
        End If
        Return afHist
    End Function


    ' LLV | *
    <COTLanguageFunctions, CProperty("LLV", "NSIndi.CLowestLow", "Indicator", "", "", "L", CProperty.enuLongsShorts.Both)> Public Function LowestLow(ByVal nPeriods As Integer) As Single()
        ' Reads lows only, as the L list in the attribute shows.
        Return LowestLow(SymbolData.ArrLow(), nPeriods)
    End Function

    ''' <summary>
    ''' Mirror of HighestHigh using indLowestLow, and likewise accepts any series passed as afData.
    ''' </summary>
    <COTLanguageFunctions, CProperty("LLV", "NSIndi.CLowestLow", "Indicator", "", "", "L", CProperty.enuLongsShorts.Both)> Public Function LowestLow(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afDataLow() As Single

        nStart = 0 : nStop = afData.Length
        ' The length of afData sets both the range end and the fallback size.
        If (moIndicators.indLowestLow(nStart, nStop, afData, nPeriods, afDataLow)) Then
            If (Not CleanData(afDataLow)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afDataLow(afData.Length - 1)
        End If
        Return afDataLow
    End Function

    '	CMACD|MACD | *

    <COTLanguageFunctions, CProperty("MACD", "NSIndi.CMACD", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function MovingAverageConvergenceDivergence(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        ' Reads closes and passes the two periods through in order.
        Return MovingAverageConvergenceDivergence(SymbolData.ArrClose(), nPeriods1, nPeriods2)
    End Function

    ''' <summary>
    ''' indMACD here fills a single output, so no separate signal line is computed by this wrapper.
    ''' </summary>
    <COTLanguageFunctions, CProperty("MACD", "NSIndi.CMACD", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function MovingAverageConvergenceDivergence(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nStart As Integer
        Dim nStop As Integer
        Dim afMACD() As Single

        nStart = 0 : nStop = afData.Length
        ' afMACD is cleaned and returned; on failure it becomes zeros of afData.Length.
        If (moIndicators.indMACD(nStart, nStop, afData, nPeriods1, nPeriods2, afMACD)) Then
            If (Not CleanData(afMACD)) Then Call _SetVBAFailure(True)
        Else : Call _SetVBAFailure(True) : ReDim afMACD(afData.Length - 1)
        End If
        Return afMACD
    End Function


    '	CMACD|MACD_Trigger | *

    <COTLanguageFunctions, CProperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C", CProperty.enuLongsShorts.Both)> _
    Public Function MovingAverageConvergenceDivergenceTrigger(ByVal nPeriods1 As Integer, _
                                     ByVal nPeriods2 As Integer, _
                                     ByVal nPeriods3 As Integer) As Single()
        ' Forwards closes and all three periods, whose attribute defaults are 12, 26 and 9 in that
        ' order, to the four-argument overload.
        Return MovingAverageConvergenceDivergenceTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)
    End Function

End Module
