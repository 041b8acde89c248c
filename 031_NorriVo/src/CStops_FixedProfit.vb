' Sets a profit target a fixed distance beyond the entry price, above it for longs and below it
' for shorts, with the distance in ATR, percent, pips or raw price. GetStop computes the target.
' CalculateExit scans for the first bar that reaches it, and GetPlotInfo builds one flat line per
' trade, which Plot draws. CalculateParam reverses the calculation, turning a chosen target level
' into parameter 0, the only adjustable parameter. Every method reads the inherited mnUnit,
' mnEntryCalcOption and mafParamValue.
Option Explicit On
Option Strict On

Public Class CStops_FixedProfit
    Inherits CallaRo.CStopBase

#Region "Stop Constructor"
    ''' <summary>
    ''' Parameters by index: 0 is the profit distance, 1 the ATR period count, 2 the time limit in
    ''' bars, where 0 means no limit. Only the first two are optimised and only the profit level is
    ''' plotted.
    ''' </summary>
    Public Sub New()
        Const cstrFixedProfitDescLong As String = "Signals an exit when price moves to the gain side of the target profit level."
        Dim astrParamName() As String = {"Profit Level", "ATR Periods", "Time Limit"}
        Dim aenuParamType() As CallaRo.enuParamType = {CallaRo.enuParamType.Price, CallaRo.enuParamType.Integer, CallaRo.enuParamType.Integer}
        Dim afParamDefault() As Single = {1, 14, 0}
        Dim afParamOptMin() As Single = {0.5, 6, 0}
        Dim afParamOptMax() As Single = {1.5, 22, 10}
        Dim afParamOptStep() As Single = {0.25, 4, 1}
        Dim abOptimize() As Boolean = {True, True, False}
        Dim afParamPlotMin() As Single = {0.5, 6, 0}
        Dim afParamPlotMax() As Single = {1.5, 22, 10}
        Dim abPlot() As Boolean = {True, False, False}
        Dim aclrLine() As System.Drawing.Color = {System.Drawing.Color.Green}
        ' One green line; its style is left at the enum's default value.
        Dim aenuLineStyle(0) As CallaRo.enuLineStyle

        InitializeStop(False, False, CallaRo.enuPriceUnit.ATR, False, True, False, _
            CallaRo.INorriVo.enuEntryCalcOptions.ThruTick, False)
        InitializeDescription("Fixed Profit Stop", "Fixed Profit Stop", CallaRo.modLocalize.TL(cstrFixedProfitDescLong), "FP")
        InitializeDisplaySettings(1, Nothing, aclrLine, aenuLineStyle, Nothing, gofrmPictures.picFixedProfit.Image)
        InitializeParameters(3, astrParamName, aenuParamType, afParamDefault)
        InitializeParameterDisplaySettings(afParamPlotMin, afParamPlotMax, abPlot, Nothing, Nothing, Nothing)
        InitializeOptimization(afParamOptMin, afParamOptMax, afParamOptStep, abOptimize)
    End Sub
#End Region

#Region "Stop Overrides"
    ''' <summary>
    ''' The unit word follows mnUnit; any other unit still gives a summary, just without a unit
    ''' word.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strSummary As String

            Select Case mnUnit
                Case CallaRo.enuPriceUnit.Tick
                    strSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " points."
                Case CallaRo.enuPriceUnit.Percent
                    strSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " percent."
                Case CallaRo.enuPriceUnit.ATR
                    strSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " ATR."
                Case CallaRo.enuPriceUnit.PIP
                    strSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    strSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & "."
            End Select
            Return strSummary
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As CallaRo.INorriVo.TypeExitInfo)
        ' No entry record, or an ATR unit with zero ATR periods, leaves tExitInfo as passed in.
        If lEntryRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = CallaRo.enuPriceUnit.ATR Then
            Exit Sub
        End If

        ' SignalDayExtreme takes the signal bar's extreme on the target's side: its high for a
        ' long, its low for a short.
        Select Case mnEntryCalcOption
            Case CallaRo.INorriVo.enuEntryCalcOptions.ThruTick 'Nothing
            Case CallaRo.INorriVo.enuEntryCalcOptions.OpenNextDay : fEntryValue = oDP.Open(lEntryRec)
            Case CallaRo.INorriVo.enuEntryCalcOptions.CloseSignalDay : fEntryValue = oDP.Close(lEntryRec - 1)
            Case CallaRo.INorriVo.enuEntryCalcOptions.SignalDayExtreme
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        With tExitInfo
            .bActive = True    '//Always active
            .fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
            .fNextProfitLevel = .fCurrentProfitLevel   '//Only one update

            Dim lTimeLimitRec As Integer
            ' The scan ends at entry plus the time limit when that comes before the incoming
            ' nExitBar, otherwise at nExitBar. For example, entry 40, limit 10 and nExitBar 45
            ' keep 45.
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
            ' With closes in both arrays, only a close at or beyond the target fills it.
            If bCloseThruStop = True Then
                aHigh = oDP.ArrClose
                aLow = oDP.ArrClose
            Else
                aHigh = oDP.ArrHigh
                aLow = oDP.ArrLow
            End If

            Dim lRec As Integer
            ' A long exits on the first bar, from the entry bar on, whose high reaches the target;
            ' a short exits on the first low at or below it. If no bar reaches it, nExitBar is
            ' unchanged.
            If bLong = True Then
                For lRec = lEntryRec To lTimeLimitRec
                    If aHigh(lRec) >= .fCurrentProfitLevel Then
                        .nExitBar = lRec
                        .nSigExit = CallaRo.enuStops.FixedProfit
                        Exit For
                    End If
                Next
            Else
                For lRec = lEntryRec To lTimeLimitRec
                    If aLow(lRec) <= .fCurrentProfitLevel Then
                        .nExitBar = lRec
                        .nSigExit = CallaRo.enuStops.FixedProfit
                        Exit For
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Converts a chosen target level back into the profit parameter. It reprices the entry the
    ''' same way CalculateExit does, so the distance is measured from the same price. The result is
    ''' not rounded and fStopLevel is not changed.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean)
        If lEntryRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = CallaRo.enuPriceUnit.ATR Then
            Exit Sub
        End If

        Select Case mnEntryCalcOption
            Case CallaRo.INorriVo.enuEntryCalcOptions.ThruTick 'Nothing
            Case CallaRo.INorriVo.enuEntryCalcOptions.OpenNextDay : fEntryValue = oDP.Open(lEntryRec)
            Case CallaRo.INorriVo.enuEntryCalcOptions.CloseSignalDay : fEntryValue = oDP.Close(lEntryRec - 1)
            Case CallaRo.INorriVo.enuEntryCalcOptions.SignalDayExtreme
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Signed, so a target on the profit side gives a positive distance and one on the wrong
        ' side gives a negative parameter. For example, a long entry at 100 with a target of 103
        ' and an ATR of 2 gives 1.5.
        Dim fDistFromEntry As Single = CType(IIf(bLong = True, fStopLevel - fEntryValue, fEntryValue - fStopLevel), Single)
        Dim fATR As Single

        If mnUnit = CallaRo.enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            ' An ATR outside the accepted range leaves parameter 0 unchanged.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(0) = fDistFromEntry / fATR
            End If
        ElseIf mnUnit = CallaRo.enuPriceUnit.Percent Then
            mafParamValue(0) = 100 * fDistFromEntry / fEntryValue
        ElseIf mnUnit = CallaRo.enuPriceUnit.PIP AndAlso oDP.SymbolType = CallaRo.enuSymbolType.Currency Then
            mafParamValue(0) = fDistFromEntry / CType(oDP.ProfitData.Pip, Single)
        Else
            mafParamValue(0) = fDistFromEntry
        End If
    End Sub

    ''' <summary>
    ''' Converts parameter 0 to a price distance: ATR times the parameter with a 1%-of-entry
    ''' fallback, a percent of entry, pips for currency symbols, otherwise the raw value. The result
    ''' is offset from entry and rounded to tick size. For example, entry 100 at 1 ATR with an ATR
    ''' of 2 gives 102 long and 98 short.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                        ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fProfit As Single
        Dim fATR As Single

        If mnUnit = CallaRo.enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fProfit = mafParamValue(0) * fATR
            Else
                fProfit = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = CallaRo.enuPriceUnit.Percent Then
            fProfit = fEntryValue * mafParamValue(0) / 100
        ElseIf mnUnit = CallaRo.enuPriceUnit.PIP AndAlso oDP.SymbolType = CallaRo.enuSymbolType.Currency Then
            fProfit = mafParamValue(0) * CType(oDP.ProfitData.Pip, Single)
        Else
            fProfit = mafParamValue(0)
        End If
        Return RoundLevel(fEntryValue + CSng(IIf(bLong = True, fProfit, -fProfit)), oDP.TickSize)   '//Profit Taking
    End Function

    ''' <summary>
    ''' Lets GetPlotInfo fill the segment arrays and line count, then draws them across the whole
    ''' record range.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                              ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim nNumLines As Integer
        Dim afX()() As Single
        Dim afY()() As Single
        Dim anStyleIndex() As Short
        Dim anNumPoints() As Integer

        nNumLines = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, _
                                afX, afY, anStyleIndex, anNumPoints)

        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumLines, _
                           manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Returns the number of lines, which is zero when there are no records or the ATR unit has no
    ''' periods. Trades come from oSignals, each search starting from the previous trade's lEndRec.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                               ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, _
                               ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        If oDP.NumRec <= 0 Then
            Return 0
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = CallaRo.enuPriceUnit.ATR Then
            Return 0
        End If

        Dim nEntryRec As Integer
        Dim nStartRecord As Integer
        Dim lEndRec As Integer
        Dim nSignal As Integer
        Dim bLong As Boolean

        Dim bOK As Boolean
        Dim fEntryValue As Single
        Dim fLevel As Single
        Dim nNumPlotLines As Integer
        Dim aHigh() As Single
        Dim aLow() As Single

        If mbUseClosePrice = True Then
            aHigh = oDP.ArrClose
            aLow = oDP.ArrClose
        Else
            aHigh = oDP.ArrHigh
            aLow = oDP.ArrLow
        End If

        bOK = oSignals.GetNextTrade(0, nEntryRec, nStartRecord, lEndRec, nSignal, fEntryValue, bLong)

#Region "Loop through thru trade and plot stops"
        Do While bOK = True And nEntryRec > 0
#Region "Get Entry Value"
            ' With a time limit, the line ends no later than entry plus the limit.
            If mafParamValue(2) > 0 Then
                If nStartRecord > (nEntryRec + mafParamValue(2)) Then
                    nStartRecord = nEntryRec + CInt(mafParamValue(2))
                End If
            End If
            Select Case mnEntryCalcOption
                Case CallaRo.INorriVo.enuEntryCalcOptions.ThruTick 'Nothing
                Case CallaRo.INorriVo.enuEntryCalcOptions.OpenNextDay : fEntryValue = oDP.Open(nEntryRec)
                Case CallaRo.INorriVo.enuEntryCalcOptions.CloseSignalDay : fEntryValue = oDP.Close(nEntryRec - 1)
                Case CallaRo.INorriVo.enuEntryCalcOptions.SignalDayExtreme
                    If bLong = True Then
                        fEntryValue = oDP.High(nEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(nEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select
#End Region

            ' One style-0 segment per trade, flat at the target from the entry bar to
            ' nStartRecord.
            fLevel = GetStop(oDP, oIndicators, bLong, nEntryRec, fEntryValue)
            PlotLine(nEntryRec, fLevel, nStartRecord, fLevel, 0, _
                     afX, afY, anNumPoints, anStyleIndex, nNumPlotLines)
            bOK = oSignals.GetNextTrade(lEndRec, nEntryRec, nStartRecord, lEndRec, nSignal, fEntryValue, bLong)

        Loop
#End Region

        Return nNumPlotLines
    End Function
#End Region

#Region "Stop Parameter Info"
    ''' <summary>
    ''' Only the profit level is adjustable, since CalculateParam writes parameter 0 alone.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return (nParamIndex = 0)
        End Get
    End Property
#End Region
End Class
