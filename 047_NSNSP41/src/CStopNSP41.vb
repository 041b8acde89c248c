''' <summary>
''' Exits an open trade when the close crosses a 5-bar moving average of closes. For a long trade
''' this is the first bar from entry whose close is above the average, and for a short trade the
''' first bar whose close is below it. The scan runs only up to the exit bar already held in
''' tExitInfo, so it can only move the exit earlier. Nothing is set when there are 5 or fewer
''' records or the entry record is not positive, and entries before bar 5 are moved to bar 5. The
''' average comes from the data provider's moving-average calculation with parameters {5, 4}. Plot
''' draws nothing, and Summary is a fixed label.
''' </summary>
Public Class CStopNSP41
    Inherits CallaRo.CStopBase

    Public Sub New()
        InitializeStop(False, True, CallaRo.enuPriceUnit.Percent, False, False, False, CallaRo.INorriVo.enuEntryCalcOptions.EntryBarClose, False)
        InitializeDescription("NSP-41 Stop", "NSP-41 Stop", "Signals an exit for the NSP-41 strategy", "NSP41")
        InitializeDisplaySettings(0, {}, {}, {}, {})
        InitializeParameters(0, {}, {}, {})
        InitializeParameterDisplaySettings({}, {}, {})
        InitializeOptimization({}, {}, {}, {})
    End Sub

    Public Overrides Sub CalculateExit(bLong As Boolean, _
                                       oDP As CallaRo.CNSDPBase, _
                                       oIndicators As CallaRo.CIndicatorLibBase, _
                                       lEntryRec As Integer, _
                                       fEntryPrice As Single, _
                                       bCloseThruStop As Boolean, _
                                       anLongAdvisor() As Short, _
                                       anShortAdvisor() As Short, _
                                       ByRef tExitInfo As CallaRo.INorriVo.TypeExitInfo)
        Const Avglen = 5
        Dim afMovAvg() As Single

        If oDP.NumRec <= Avglen Then Exit Sub
        If lEntryRec <= 0 Then Exit Sub
        Dim afClose() As Single = oDP.ArrClose()
        GetMovingAvg(oDP, Avglen, afMovAvg)
        If lEntryRec < Avglen Then lEntryRec = Avglen

        With tExitInfo

            .bActive = True

            If bLong Then

                For i = lEntryRec To .nExitBar
                    If afClose(i) > afMovAvg(i) Then
                        .nExitBar = i
                        .nSigExit = CallaRo.enuStops.S_PCT_EX_L
                        Exit Sub
                    End If
                Next

            Else

                For i = lEntryRec To tExitInfo.nExitBar
                    If afClose(i) < afMovAvg(i) Then
                        .nExitBar = i
                        .nSigExit = CallaRo.enuStops.S_PCT_EX_L
                        Exit For
                    End If
                Next

            End If

        End With


    End Sub



    Private Shared Sub GetMovingAvg(oDP As CallaRo.CNSDPBase, _
                            nParam As Integer, _
    ByRef afMovAvg() As Single)

        Dim oCalc As CallaRo.CCalculationsBase
        Dim afCalcParam() As Single = {nParam, 4}
        oCalc = CType(oDP, CallaRo.COTDPBase).GetDPCalculation(CallaRo.enuDPCalculationType.dpclMovingAvg, _
                                                              CallaRo.enuTerm.Close, _
                                                              afCalcParam)
        afMovAvg = oCalc.ArraySingleData(0)

    End Sub

    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, _
                             oSignals As CallaRo.CSignalsBase, _
                             oIndicators As CallaRo.CIndicatorLibBase, _
                             oPlot As CallaRo.CSystemPlotBase, _
                             anLongAdvisor() As Short, _
                             anShortAdvisor() As Short)


    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "NSP-41 Stop"
        End Get
    End Property


End Class
