' Places a protective stop a cushion beyond the last pivot formed before entry: below the pivot
' low for longs, above the pivot high for shorts, with the cushion in ATR, percent, pips or raw
' price. GetStop holds that arithmetic. CalculateExit uses it to scan bars for the first touch of
' the stop, and Plot uses it to draw a pivot-to-entry connector plus the stop line for each trade.
' CalculateParam works backwards, turning a chosen stop level into a cushion in parameter 0. All
' methods share the inherited mnUnit, mnTerm, mnEntryCalcOption and mafParamValue, so a unit
' switch made in CalculateParam carries into later calls.
Option Explicit On
Option Strict On

Public Class CStops_FixedLossPivotPoint
    Inherits CallaRo.CStopBase

#Region "Stop Constructor"
    ''' <summary>
    ''' The parameter arrays are parallel by index: 0 is the cushion, 1 the ATR period count, 2 the
    ''' time limit in bars. A time limit of 0, the default, means no limit in CalculateExit and
    ''' Plot. Only the first two are optimised and only the cushion is plotted.
    ''' </summary>
    Public Sub New()
        Const cstrFixedLossPPDescLong As String = "Signals an exit when prices moves to the loss side of the loss side pivot point, formed before entry, and a cushion."
        Dim astrParamName() As String = {"Cushion", "ATR Periods", "Time Limit"}
        Dim aenuParamType() As CallaRo.enuParamType = {CallaRo.enuParamType.Price, CallaRo.enuParamType.Integer, CallaRo.enuParamType.Integer}
        Dim afParamDefault() As Single = {2, 14, 0}
        Dim afParamOptMin() As Single = {1, 6, 0}
        Dim afParamOptMax() As Single = {3, 22, 10}
        Dim afParamOptStep() As Single = {0.5, 4, 1}
        Dim abOptimize() As Boolean = {True, True, False}
        Dim afParamPlotMin() As Single = {1, 6, 0}
        Dim afParamPlotMax() As Single = {3, 22, 10}
        Dim abPlot() As Boolean = {True, False, False}
        ' Two entries each, matching the two style indices, 0 and 1, that Plot passes to PlotLine.
        Dim aclrLineColors() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.DarkGray}
        Dim aenuLineStyles() As CallaRo.enuLineStyle = {CallaRo.enuLineStyle.SingleLine, CallaRo.enuLineStyle.Dashed}

        InitializeStop(False, True, CallaRo.enuPriceUnit.ATR, CallaRo.enuTerm.Medium, False, True, False, _
            CallaRo.INorriVo.enuEntryCalcOptions.ThruTick, False)
        InitializeDescription("Fixed Loss Pivot Point", "Fixed Loss Pivot Point", CallaRo.modLocalize.TL(cstrFixedLossPPDescLong), "FV")
        InitializeDisplaySettings(2, Nothing, aclrLineColors, aenuLineStyles, Nothing, gofrmPictures.picFixedLossPivotPoint.Image)
        InitializeParameters(3, astrParamName, aenuParamType, afParamDefault)
        InitializeParameterDisplaySettings(afParamPlotMin, afParamPlotMax, abPlot, Nothing, Nothing, Nothing)
        InitializeOptimization(afParamOptMin, afParamOptMax, afParamOptStep, abOptimize)
    End Sub
#End Region

#Region "Stop Overrides"
    ''' <summary>
    ''' The unit word follows mnUnit. An unknown term or unit still yields a summary, with "?" for
    ''' the term or no unit word.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strTerm As String
            Dim strSummary As String

            Select Case mnTerm
                Case CallaRo.enuTerm.Short : strTerm = "short Term"
                Case CallaRo.enuTerm.Medium : strTerm = "medium Term"
                Case CallaRo.enuTerm.Long : strTerm = "long Term"
                Case Else : strTerm = "? term"
            End Select

            Select Case mnUnit
                Case CallaRo.enuPriceUnit.Tick
                    strSummary = "Fixed Loss Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " points."
                Case CallaRo.enuPriceUnit.Percent
                    strSummary = "Fixed Loss Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " percent."
                Case CallaRo.enuPriceUnit.ATR
                    strSummary = "Fixed Loss Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " ATR."
                Case CallaRo.enuPriceUnit.PIP
                    strSummary = "Fixed Loss Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    strSummary = "Fixed Loss Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & "."
            End Select
            Return strSummary
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As CallaRo.INorriVo.TypeExitInfo)
        ' A non-positive entry record, or an ATR unit with no ATR periods, leaves tExitInfo
        ' untouched, so no stop is set.
        If lEntryRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = CallaRo.enuPriceUnit.ATR Then
            Exit Sub
        End If

        ' Reprices the entry from the bars when the option asks for it; ThruTick keeps the
        ' caller's value. The signal bar is the one before lEntryRec, and SignalDayExtreme takes
        ' its low for a long and its high for a short.
        Select Case mnEntryCalcOption
            Case CallaRo.INorriVo.enuEntryCalcOptions.ThruTick 'Nothing
            Case CallaRo.INorriVo.enuEntryCalcOptions.OpenNextDay : fEntryValue = oDP.Open(lEntryRec)
            Case CallaRo.INorriVo.enuEntryCalcOptions.CloseSignalDay : fEntryValue = oDP.Close(lEntryRec - 1)
            Case CallaRo.INorriVo.enuEntryCalcOptions.SignalDayExtreme
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        With tExitInfo
            .bActive = True
            Dim lPP As Integer
            Dim fPP As Single
            Dim bOK As Boolean
            ' The level is fixed for the whole trade, so the current and next loss levels are the
            ' same.
            .fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, lPP, fPP, bOK)
            .fNextLossLevel = .fCurrentLossLevel
            ' Without a pivot the levels are still written, but no scan runs, so nExitBar and
            ' nSigExit keep what the caller passed.
            If bOK = False Then
                Exit Sub
            End If

            Dim lTimeLimitRec As Integer
            ' The scan ends at entry plus the time limit if that is earlier than the incoming
            ' nExitBar, else at nExitBar. For example, entry 100 with limit 5 and nExitBar 120
            ' gives 105, while limit 30 gives 120.
            If mafParamValue(2) > 0 Then
                If (lEntryRec + mafParamValue(2)) < .nExitBar Then
                    lTimeLimitRec = lEntryRec + CInt(mafParamValue(2))
                Else
                    lTimeLimitRec = .nExitBar
                End If
            Else
                lTimeLimitRec = .nExitBar
            End If

            Dim aHigh() As Single
            Dim aLow() As Single
            ' With bCloseThruStop both arrays hold the closes, so only a close at or beyond the
            ' level counts as a hit, not an intraday touch.
            If bCloseThruStop = True Then
                aHigh = oDP.ArrClose
                aLow = oDP.ArrClose
            Else
                aHigh = oDP.ArrHigh
                aLow = oDP.ArrLow
            End If

            Dim lRec As Integer
            ' The first bar at or through the level, entry bar included, becomes the exit bar. If
            ' no bar reaches it, nExitBar is unchanged.
            If bLong = True Then
                For lRec = lEntryRec To lTimeLimitRec
                    If aLow(lRec) <= .fCurrentLossLevel Then
                        .nExitBar = lRec
                        .nSigExit = CallaRo.enuStops.FixedLossPivotPoint
                        Exit For
                    End If
                Next
            Else
                For lRec = lEntryRec To lTimeLimitRec
                    If aHigh(lRec) >= .fCurrentLossLevel Then
                        .nExitBar = lRec
                        .nSigExit = CallaRo.enuStops.FixedLossPivotPoint
                        Exit For
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Derives the cushion that would place the stop at fStopLevel, and may move fStopLevel itself.
    ''' Nothing changes for a non-positive level, a long stop above entry or a short stop below it.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean)
        Dim fPivotPointDistance As Single
        Dim fLevel As Single

        If fStopLevel <= 0 Then
            Exit Sub
        ElseIf bLong = True And fStopLevel > fEntryValue Then
            Exit Sub
        ElseIf bLong = False And fStopLevel < fEntryValue Then
            Exit Sub
        End If

#Region "Find Pivot Point"
        ' Walks back through the pivot chain: the first lookup is at the entry bar and each later
        ' one at the previous pivot's bar, using series 1 for longs and 0 for shorts. A negative
        ' index means no pivot and returns without touching the parameter.
        Dim lPP As Integer
        Dim afData(0) As Single
        Dim oPP As CallaRo.COTDPBase = CType(oDP, CallaRo.COTDPBase)
        Dim oCalcInfo As CallaRo.CCalculationsBase = oPP.GetDPCalculation(CallaRo.enuDPCalculationType.PivotPoints, mnTerm, afData)
        Dim bFoundPP As Boolean = False
        Dim lRec As Integer = lEntryRec
        Do Until bFoundPP = True
            lPP = oCalcInfo.IntegerData(CType(IIf(bLong = True, 1, 0), Short), lRec)
            If lPP < 0 Then
                Exit Sub
            ElseIf bLong = True Then
                fLevel = oDP.Low(lPP)
                fPivotPointDistance = fLevel - fStopLevel

                ' The pivot low lies below the chosen stop, so the stop is raised to the lower of
                ' entry and pivot low. The cushion becomes zero unless the pivot low is above
                ' entry. For example, entry 50, stop 45 and pivot low 44 give stop 44 and cushion
                ' 0.
                If fPivotPointDistance < 0 Then
                    fStopLevel = CType(IIf(bLong = True, Math.Min(fEntryValue, fLevel), Math.Max(fEntryValue, fLevel)), Single)
                    fPivotPointDistance = CType(IIf(fEntryValue < fLevel, fLevel - fEntryValue, 0), Single)
                    bFoundPP = True
                Else
                    ' Here fLevel - fPivotPointDistance equals fStopLevel, so the pivot is
                    ' accepted when the stop is below entry; the short branch mirrors this. For
                    ' example, entry 50, stop 45 and pivot low 47 give a distance of 2. A stop
                    ' equal to entry is not accepted, and the walk moves on from the pivot's own
                    ' bar.
                    bFoundPP = CType(IIf(bLong = True, CType(IIf(fLevel - fPivotPointDistance < fEntryValue, True, False), Boolean), CType(IIf(fLevel + fPivotPointDistance > fEntryValue, True, False), Boolean)), Boolean)
                End If
            Else
                fLevel = oDP.High(lPP)
                fPivotPointDistance = fStopLevel - fLevel

                ' The pivot high lies above the chosen stop, so the stop drops to the higher of
                ' entry and pivot high. The cushion becomes zero unless entry is above the pivot
                ' high.
                If fPivotPointDistance < 0 Then
                    fStopLevel = CType(IIf(bLong = True, Math.Min(fEntryValue, fLevel), Math.Max(fEntryValue, fLevel)), Single)
                    fPivotPointDistance = CType(IIf(fEntryValue > fLevel, fEntryValue - fLevel, 0), Single)
                    bFoundPP = True
                Else
                    bFoundPP = CType(IIf(bLong = True, CType(IIf(fLevel - fPivotPointDistance < fEntryValue, True, False), Boolean), CType(IIf(fLevel + fPivotPointDistance > fEntryValue, True, False), Boolean)), Boolean)
                End If
            End If

            lRec = lPP
        Loop
#End Region

        ' With too few bars before entry for the ATR period, the unit switches to Tick. This
        ' persists on the instance for later Summary, GetStop and CalculateParam calls.
        If lEntryRec - CInt(mafParamValue(1)) < 0 Then
            mnUnit = CallaRo.enuPriceUnit.Tick
        End If

        Dim fATR As Single
        ' The distance is converted into the current unit and rounded to two decimals. For
        ' example, distance 3 with an ATR of 1.5 at the bar before entry gives a cushion of 2. An
        ' ATR outside the accepted range leaves the cushion unchanged, and PIP on a non-currency
        ' symbol falls through to raw price.
        If mnUnit = CallaRo.enuPriceUnit.ATR And (lEntryRec - CInt(mafParamValue(1))) >= 0 Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(0) = CType(Math.Round(fPivotPointDistance / fATR, 2), Single)
            End If
        ElseIf mnUnit = CallaRo.enuPriceUnit.Percent Then
            mafParamValue(0) = CType(Math.Round(100 * fPivotPointDistance / fEntryValue, 2), Single)
        ElseIf mnUnit = CallaRo.enuPriceUnit.PIP AndAlso oDP.SymbolType = CallaRo.enuSymbolType.Currency Then
            mafParamValue(0) = CType(Math.Round(fPivotPointDistance / CType(oDP.ProfitData.Pip, Single), 2), Single)
        Else
            mafParamValue(0) = CType(Math.Round(fPivotPointDistance, 2), Single)
        End If
    End Sub

    ''' <summary>
    ''' Returns the stop level and, through nPP and fPP, the pivot's bar and price for plotting; bOK
    ''' reports whether a pivot was found. The level is rounded to the tick size.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                        ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
                        ByRef nPP As Integer, ByRef fPP As Single, ByRef bOK As Boolean) As Single
        Dim fPPDistance As Single
        Dim fATR As Single
        Dim fStop As Single

        Dim oCalcInfo As CallaRo.CCalculationsBase
        Dim oPP As CallaRo.COTDPBase
        Dim alngData(0) As Single

        bOK = False

#Region "Get Pivot Point"
        oPP = CType(oDP, CallaRo.COTDPBase)
        oCalcInfo = oPP.GetDPCalculation(CallaRo.enuDPCalculationType.PivotPoints, mnTerm, alngData)
        ' The lookup is at the bar before entry, so only a pivot known before the entry bar is
        ' used.
        nPP = oCalcInfo.IntegerData(CType(IIf(bLong = True, 1, 0), Short), lEntryRec - 1)
        If nPP < 0 Then
            Exit Function
        Else
            bOK = True
        End If
#End Region

#Region "Get Distance From Pivot"
        ' Turns the cushion into a price distance: ATR times the cushion, falling back to 1% of
        ' entry when the ATR is out of range; a percent of entry; the cushion times the pip size
        ' for currency symbols; otherwise the cushion as is, including PIP units on other symbols.
        If mnUnit = CallaRo.enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fPPDistance = mafParamValue(0) * fATR
            Else
                fPPDistance = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = CallaRo.enuPriceUnit.Percent Then
            fPPDistance = fEntryValue * mafParamValue(0) / 100
        ElseIf mnUnit = CallaRo.enuPriceUnit.PIP AndAlso oDP.SymbolType = CallaRo.enuSymbolType.Currency Then
            fPPDistance = mafParamValue(0) * CType(oDP.ProfitData.Pip, Single)
        Else
            fPPDistance = mafParamValue(0)
        End If
#End Region

        ' Example: a long with pivot low 100 and a cushion of 2 ATR, where the ATR is 1.5, gives
        ' 97 before tick rounding. A short at pivot high 100 gives 103.
        If bLong = True Then
            fPP = oDP.Low(nPP)
            fStop = RoundLevel(fPP - fPPDistance, oDP.TickSize)
        Else
            fPP = oDP.High(nPP)
            fStop = RoundLevel(fPP + fPPDistance, oDP.TickSize)
        End If

        Return fStop
    End Function

    ''' <summary>
    ''' Trades come from oSignals one at a time, each search starting from the previous trade's
    ''' lEndRec, until none is left or the entry record is not positive. All segments accumulate in
    ''' the arrays and are drawn in one call at the end.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        If oDP.NumRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = CallaRo.enuPriceUnit.ATR Then
            Exit Sub
        End If

        Dim nEntryRec As Integer
        Dim nStartRecord As Integer
        Dim lEndRec As Integer
        Dim nSignal As Integer
        Dim bLong As Boolean
        Dim fLevel As Single
        Dim fEntryValue As Single
        Dim bOK As Boolean = oSignals.GetNextTrade(0, nEntryRec, nStartRecord, lEndRec, nSignal, fEntryValue, bLong)

        Dim bLocalOK As Boolean
        Dim nLocalPP As Integer
        Dim fLocalPP As Single
        Dim afX()() As Single
        Dim afY()() As Single
        Dim anNumPoints() As Integer
        Dim anStyleIndex() As Short
        Dim nNumPlotLines As Integer

        Do While bOK = True And nEntryRec > 0
#Region "Plot This Trade"
            ' A trade that lasts past the time limit has its line cut at the limit.
            If mafParamValue(2) > 0 Then
                If nStartRecord > (nEntryRec + mafParamValue(2)) Then
                    nStartRecord = nEntryRec + CInt(mafParamValue(2))
                End If
            End If

            Select Case mnEntryCalcOption
                Case CallaRo.INorriVo.enuEntryCalcOptions.ThruTick 'nothing
                Case CallaRo.INorriVo.enuEntryCalcOptions.OpenNextDay : fEntryValue = oDP.Open(nEntryRec)
                Case CallaRo.INorriVo.enuEntryCalcOptions.CloseSignalDay : fEntryValue = oDP.Close(nEntryRec - 1)
                Case CallaRo.INorriVo.enuEntryCalcOptions.SignalDayExtreme
                    If bLong = True Then
                        fEntryValue = oDP.Low(nEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(nEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

#Region "Get Pivot Point"
            fLevel = GetStop(oDP, oIndicators, bLong, nEntryRec, fEntryValue, _
                            nLocalPP, fLocalPP, bLocalOK)
            If bLocalOK = True Then
                ' A trade with a pivot gets two segments: style 1 runs from the pivot bar and
                ' price to the stop at the entry bar, then style 0 runs flat at the stop from
                ' entry to nStartRecord. Trades without a pivot get none.
                PlotLine(nLocalPP, fLocalPP, nEntryRec, fLevel, 1, _
                         afX, afY, anNumPoints, anStyleIndex, nNumPlotLines)
                PlotLine(nEntryRec, fLevel, nStartRecord, fLevel, 0, _
                         afX, afY, anNumPoints, anStyleIndex, nNumPlotLines)
            End If
#End Region

            bOK = oSignals.GetNextTrade(lEndRec, nEntryRec, nStartRecord, lEndRec, nSignal, fEntryValue, bLong)
#End Region
        Loop

        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumPlotLines, _
                           manLineColor, manLineStyle, manLineWidth)
    End Sub
#End Region

#Region "Stop Parameter Info"
    ''' <summary>
    ''' Only the cushion is adjustable, matching CalculateParam, which writes parameter 0 alone.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return (nParamIndex = 0)
        End Get
    End Property
#End Region
End Class
