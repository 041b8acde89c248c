' Emits advisor signals at a demand-zone level taken from CIndDemand's first output array.
' RunSignals serves both CreateSignals over a given range and CreatePlot over the whole series. It
' configures a fresh indicator, fetches the levels and tests each bar past the warmup, drawing the
' zone lines last when plotting.
Imports CallaRo
Imports System.Linq
Imports System.Runtime.CompilerServices

Public Class CSystemDemandBottom
    Inherits CSystemBase

''' <summary>
''' The zone indicator's five parameters (copied into it by RunSignals), then the signal period:
''' the bars over which the zone line must stay unchanged.
''' </summary>
Public Sub New()
    Dim asParamName() As String = {"Sensitivity", "ATR Periods", "Pivot Tolerance", "Projection", "Excursion Tolerance", "Signal Period"}
    Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
    Dim afParamValue() As Single = {1.5F, 14, 3, 20, 2, 1}

    Call MyBase.InitializeSystem(enuSystemClass.NONE)
    Call MyBase.InitializeDescription("iZones Demand Bottom", "SD-DB", "Enters at the bottom of a demand zone")
    Call MyBase.InitializeDisplaySettings(1, New String() {"Demand Zone"})
    Call MyBase.InitializeParameters(6, asParamName, anParamType, afParamValue)
End Sub

Public Overrides ReadOnly Property AdvisorText As String
    Get
        Return "a SD-DB"
    End Get
End Property

''' <summary>
''' Returns the largest of the six parameters as whole numbers, so the defaults 1.5, 14, 3, 20, 2, 1
''' give 20.
''' </summary>
Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer
    Dim iLookBack As Integer
    Dim lNewHigh As Integer
    Dim iATR As Integer
    Dim iPivotTolerance As Integer
    Dim lConfirm As Integer
    Dim iRecentAge As Integer
    Dim iRetPer As Integer
    Dim R As Integer

    iLookBack = afMaxParm(0)
    lNewHigh = afMaxParm(1)
    iATR = afMaxParm(2)
    iPivotTolerance = afMaxParm(3)
    lConfirm = afMaxParm(4)
    iRecentAge = afMaxParm(5)
    iRetPer = iRecentAge

    R = Math.Max(Math.Max(iLookBack, Math.Max(Math.Max(lNewHigh, iATR), Math.Max(iPivotTolerance, lConfirm))), iRetPer)

    Return R

End Function

Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
    RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
End Sub

Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
End Sub

Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

Dim iWarmup As Integer
Dim lNumRec As Integer
Dim oInd As CIndicatorBase
Dim H As Integer

Dim abLong As Single()
Dim abShort As Single()

Dim bSeperateArrays As Boolean

Dim abClose As Single()
Dim abLow As Single()
Dim abHigh As Single()

Dim iSignalPeriod As Integer

iWarmup = WarmupPeriod(mafParamValue)
lNumRec = lEndRec - lStartRec + 1
' Nothing is produced unless the range holds more bars than the warmup, the warmup is at least
' one, and the range is non-negative and ordered.
If (lNumRec <= 0 Or lNumRec <= iWarmup) Then
    Return
End If

If (lNumRec <= 0 Or iWarmup < 1) Then
    Return
End If
If (lEndRec < 0) Then
    Return
End If

If (lStartRec < 0) Then
    Return
End If

If (lStartRec > lEndRec) Then
    Return
End If

iSignalPeriod = mafParamValue(5)

oInd = New CIndDemand

' Every parameter except the last, the signal period, is passed to the indicator.
For H = 0 To Me.NumParameters - 2
    oInd.ParameterValue(H) = mafParamValue(H)
Next H
For H = 0 To Me.NumLines - 1
    oInd.LineColor(H) = Me.LineColor(H)
    oInd.LineWidth(H) = Me.LineWidth(H)
    oInd.LineStyle(H) = Me.LineStyle(H)
Next H

' abLong receives the indicator's first level array, the one its Plot draws as fLo. A failed
' calculation ends the run with no signals.
If (Not oInd.GetEntryFilterData(oDP, oIndicators, abLong, abShort, bSeperateArrays)) Then
    Return
End If

abClose = oDP.ArrClose
abLow = oDP.ArrLow
abHigh = oDP.ArrHigh

' Starting at lStartRec + iWarmup keeps H - 1 and H - iSignalPeriod at or above lStartRec, because
' the warmup is at least one and at least the signal period.
For H = lStartRec + iWarmup To lEndRec
    If (abLong(H) = abLong(H - iSignalPeriod)) Then
        ' Take the level at 10 on both compared bars. A prior low of 9.8 and a close of 10.4 give
        ' a buy marked at this bar's low. A prior high of 10.2 and a close of 9.6 give a sell
        ' marked at its high.
        If (abClose(H) > abLong(H) And abLow(H - 1) <= abLong(H)) Then
            Call oSignals.AddSignalToPlot(enuSignals.AdvisorBuy, H, abLow(H), enuPCDChartZone.enuPCDZ_DEFAULT)
        ElseIf (abClose(H) < abLong(H) And abHigh(H - 1) >= abLong(H)) Then
            Call oSignals.AddSignalToPlot(enuSignals.AdvisorSell, H, abHigh(H), enuPCDChartZone.enuPCDZ_DEFAULT)
        End If
    End If
Next H
If (bPlot) Then
    Call oInd.Plot(oDP, oIndicators, oPlot, Nothing)
End If

End Sub

End Class
