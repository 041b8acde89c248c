' Computes a trailing stop for long and short trades that starts Level ATRs from the entry bar's
' close and then moves toward price by Step Size times the prior bar's ATR on each bar. The
' constructor registers the three inputs and one red line with the base class. CalculateExit
' builds the level series bar by bar from the entry and ends the trade on the first bar that
' crosses the previous bar's level. Plot draws the same series for each trade through GetStop,
' which rebuilds it from the entry.
Option Strict On
Option Explicit On

Imports CallaRo
Imports System.Drawing

Public Class CRisingStop
    Inherits CStopBase

    Sub New()
        Dim sDescription As String = "This stop initially sets a stop value at a " & _
                    "predetermined (or highest high) over a set number of periods " & _
                    "level below current close. On each bar thereafter a fraction" & _
                    "of an ATR is added to the stop level on the previous bar."
        Dim anLineColor() As Color = New Color() {Color.Red}
        Dim anLineStyle() As enuLineStyle = New enuLineStyle(0) {}
        ' Inputs are read back by index: 0 is Level, 1 is Step Size and 2 is ATR Periods; the
        ' type, default, min, max, step and display arrays are parallel to these names.
        Dim asInputName() As String = New String() {"Level", "Step Size", "ATR Periods"}
        Dim anInputType() As enuParamType = New enuParamType() {enuParamType.Integer, enuParamType.Double, enuParamType.Integer}
        Dim afDefaultValue() As Single = New Single() {1, 0.25, 14}
        Dim afInputMin() As Single = {1, 0, 1}
        Dim afInputMax() As Single = {50, 1, 100}
        Dim afInputStep() As Single = {10, 0.25, 25}
        Dim abAllowOptimize() As Boolean = New Boolean() {False, False, False}
        Dim afDisplayMin() As Single = {1, 0, 1}
        Dim afDisplayMax() As Single = {50, 1, 100}
        Dim abDisplayMaxDefault() As Boolean = {False, False, False}
        MyBase.InitializeStop(True, True, enuPriceUnit.AbsoluteCurrencyValue, False, True, False, INorriVo.enuEntryCalcOptions.TradeEstimate, False)
        MyBase.InitializeDescription("RisingStop", "RisingStop", sDescription)

        MyBase.InitializeDisplaySettings(1, Nothing, anLineColor, anLineStyle, Nothing)

        MyBase.InitializeParameters(3, asInputName, anInputType, afDefaultValue)
        MyBase.InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afInputMin, afInputMax, afInputStep, abAllowOptimize)
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Rising Stop"
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        ' With an ATR period of zero or less and a Points unit, the stop does nothing and
        ' tExitInfo is returned untouched, not even marked active.
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.Points Then
            Exit Sub
        End If

        Dim lRec As Integer
        Dim nCurrentExit As Integer = tExitInfo.nExitBar
        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow

        Dim RisingStop() As Single

        ' The stop is marked active before the scan, so it stays active even when no bar hits it;
        ' nExitBar then keeps the value passed in.
        tExitInfo.bActive = True
        'Pick up the stop level from the last entry
        For lRec = Math.Max(lEntryRec, 1) To tExitInfo.nExitBar
            ' The array grows one slot per bar and is indexed by bar number, so slots before the
            ' entry stay zero. A zero or negative previous slot marks the first bar, or a long
            ' level that fell to zero or below, and the level is re-seeded from the close.
            ReDim Preserve RisingStop(lRec)
            If bLong And RisingStop(lRec - 1) <= 0 Then
                'this was an entry this bar
                RisingStop(lRec) = afClose(lRec) - ParameterValue(0) * oDP.ATREx(lRec, CType(ParameterValue(2), Integer))
            ElseIf Not bLong And RisingStop(lRec - 1) <= 0 Then
                RisingStop(lRec) = afClose(lRec) + ParameterValue(0) * oDP.ATREx(lRec, CType(ParameterValue(2), Integer))
            Else
                If bLong Then
                    ' Long levels rise by Step Size times the previous bar's ATR. For example,
                    ' close 100, ATR 2 and Level 1 give 98 on entry, then 98.5 on the next bar
                    ' with a step of 0.25.
                    RisingStop(lRec) = RisingStop(lRec - 1) + ParameterValue(1) * oDP.ATREx(lRec - 1, CType(ParameterValue(2), Integer))
                ElseIf Not bLong Then
                    RisingStop(lRec) = RisingStop(lRec - 1) - ParameterValue(1) * oDP.ATREx(lRec - 1, CType(ParameterValue(2), Integer))
                End If
            End If
            'Check if the stop was hit
            If bLong And afLow(lRec) < RisingStop(lRec - 1) And RisingStop(lRec - 1) > 0 And lEntryRec > 0 Then
                ' A long exits on the first bar whose low is below the previous bar's level, and a
                ' short when its high is above it. The entry bar never triggers because its
                ' previous slot is zero, and an entry on bar zero never exits here.
                tExitInfo.nExitBar = lRec
                tExitInfo.nSigExit = enuStops.enuStopUserDefined
                Exit For
            ElseIf Not bLong And afHigh(lRec) > RisingStop(lRec - 1) And RisingStop(lRec - 1) > 0 And lEntryRec > 0 Then
                tExitInfo.nExitBar = lRec
                tExitInfo.nSigExit = enuStops.enuStopUserDefined
                Exit For
            End If
        Next


    End Sub
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.Points Then
            Exit Sub
        End If

        Dim nEntryBar, nExitBar, nSigEntry, nSigExit, lRec As Integer
        Dim bAtEntry As Boolean

        Dim fEntry As Single

        Dim afPriceArray() As Single
        Dim alRecs() As Integer
        Dim fPriceTop As Single

        ' Trades are walked in order, and each later search starts from the nSigEntry value
        ' returned by the previous call.
        Dim bFound As Boolean = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nSigEntry, nSigExit, fEntry, bAtEntry)
        Do While bFound
            fPriceTop = GetStop(oDP, bAtEntry, nEntryBar, nEntryBar)

            Dim j As Integer = 0
            ' Each point is placed one bar to the right of the bar whose level it holds, because
            ' CalculateExit tests a bar against the previous bar's level.
            For lRec = Math.Max((nEntryBar + 1), 1) To nExitBar
                ReDim Preserve afPriceArray(j)
                ReDim Preserve alRecs(j)
                alRecs(j) = lRec + 1
                afPriceArray(j) = GetStop(oDP, bAtEntry, nEntryBar, lRec)
                j = j + 1
            Next
            oPlot.PlotPricePolyLine(alRecs, afPriceArray, nExitBar - nEntryBar - 1, manLineColor(0), manLineStyle(0), manLineWidth(0))

            bFound = oSignals.GetNextTrade(nSigEntry, nEntryBar, nExitBar, nSigEntry, nSigExit, fEntry, bAtEntry)
        Loop
    End Sub


    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        'Not used
    End Sub

    ''' <summary>
    ''' Uses the same recurrence as CalculateExit but without the hit test, rebuilding the series on
    ''' every call, and returns 0 when nRec is at or before the entry.
    ''' </summary>
    Private Function GetStop(ByVal oDP As INSDP, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal nRec As Integer) As Single
        Dim lRec As Integer
        Dim RisingStop() As Single

        If lEntryRec >= nRec Then
            Return 0
        End If
        Dim afClose() As Single = oDP.ArrClose
        'Pick up the stop level from the last entry
        For lRec = Math.Max(lEntryRec, 1) To nRec
            ReDim Preserve RisingStop(lRec)
            If bLong And RisingStop(lRec - 1) <= 0 Then
                'this was an entry this bar
                RisingStop(lRec) = afClose(lRec) - ParameterValue(0) * oDP.ATREx(lRec, CType(ParameterValue(2), Integer))
            ElseIf Not bLong And RisingStop(lRec - 1) <= 0 Then
                RisingStop(lRec) = afClose(lRec) + ParameterValue(0) * oDP.ATREx(lRec, CType(ParameterValue(2), Integer))
            Else
                If bLong Then
                    RisingStop(lRec) = RisingStop(lRec - 1) + ParameterValue(1) * oDP.ATREx(lRec - 1, CType(ParameterValue(2), Integer))
                ElseIf Not bLong Then
                    RisingStop(lRec) = RisingStop(lRec - 1) - ParameterValue(1) * oDP.ATREx(lRec - 1, CType(ParameterValue(2), Integer))
                End If
            End If
        Next

        ' After the loop lRec is nRec + 1, so this reads the level of bar nRec.
        Return RisingStop(lRec - 1)
    End Function
End Class
