' Implements a stop fixed once at entry, one distance from the entry price on the loss side, and
' never moved. GetStop turns the first parameter into that price level, measured as a multiple of
' ATR, a percent of entry, pips or raw points. CalculateExitEx scans forward for the first bar
' that reaches the level, CalculateParamEx converts a given level back into the first parameter,
' and PlotEx draws one flat line per trade. The overridden exit, parameter and plotting members
' forward to these Ex methods.
Option Explicit On

Imports System
Imports System.Math
Imports System.Diagnostics
Imports System.Drawing

Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.HelperFuncs
Imports CallaRo.CNSDPBase
Imports CallaRo.CIndicatorLibBase
Imports CallaRo.CSignalsBase
Imports CallaRo.modNSGlobals

Public Class CStops_FixedLoss
	Inherits CStopBase

	''' <summary>
	''' The arrays are parallel and match the mafParamValue indices used below: 0 is the stop
	''' distance in the chosen unit, 1 the ATR periods, and 2 the time limit in bars, where 0 means
	''' no limit.
	''' </summary>
	Sub New()
		MyBase.New()

        Dim strStopDescription As String = TL("Signals an exit when price moves to the loss side of a fixed stop level.")

        Dim acolor() As Color = {Color.Red}
        Dim alinestyle() As enuLineStyle = {SOLID}
        Dim astrParamNames() As String = {"Stop Level", "ATR Periods", "Time Limit"}
        Dim aenuParamType() As enuParamType = {enuParamType.SingleType, enuParamType.IntegerType, enuParamType.IntegerType}
        Dim afParamValue() As Single = {1, 14, 0}
        Dim afParamLowLimit() As Single = {0.5, 6, 0}
        Dim afParamHiLimit() As Single = {1.5, 22, 10}
        Dim afParamIncrement() As Single = {0.25, 4, 1}
        Dim abParamOptimize() As Boolean = {True, True, False}
        Dim afParamDefaultLow() As Single = {0.5, 6, 0}
        Dim afParamDefaultHi() As Single = {1.5, 22, 10}
        Dim abParamHidden() As Boolean = {True, False, False}

        InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, INorriVo.enuEntryCalcOptions.EntryValue, False)
        InitializeDescription("Fixed Loss Stop", "Fixed Loss Stop", strStopDescription, "FL")
        InitializeDisplaySettings(1, Nothing, acolor, alinestyle, Nothing, gofrmPictures.picFixedLoss.Image)
        InitializeParameters(3, astrParamNames, aenuParamType, afParamValue)
        InitializeParameterDisplaySettings(afParamDefaultLow, afParamDefaultHi, abParamHidden, Nothing, Nothing, Nothing)
        InitializeOptimization(afParamLowLimit, afParamHiLimit, afParamIncrement, abParamOptimize)
    End Sub

    ''' <summary>
    ''' Reports the stop distance with its unit. An unknown unit asserts in debug builds and drops
    ''' the unit from the text.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strSummary As String
            Select Case Me.mnUnit
                Case enuPriceUnit.Points
                    strSummary = "Fixed Loss Stop with a stop of " + Me.mafParamValue(0).ToString + " points."
                Case enuPriceUnit.Percent
                    strSummary = "Fixed Loss Stop with a stop of " + Me.mafParamValue(0).ToString + " percent."
                Case enuPriceUnit.ATR
                    strSummary = "Fixed Loss Stop with a stop of " + Me.mafParamValue(0).ToString + " ATR."
                Case enuPriceUnit.PIPS
                    strSummary = "Fixed Loss Stop with a stop of " + Me.mafParamValue(0).ToString + " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    strSummary = "Fixed Loss Stop with a stop of " + Me.mafParamValue(0).ToString + "."
            End Select

            Return strSummary

        End Get
    End Property

    ''' <summary>
    ''' This override and CalculateParam forward their arguments unchanged to the public Ex methods
    ''' below.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Me.CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Me.CalculateParamEx(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub

    ''' <summary>
    ''' Returns the stop price, not the distance: the distance is subtracted from entry for a long
    ''' or added for a short, then rounded to the tick. Example: long entry 100 at 1.5 ATR with an
    ''' ATR of 2 gives distance 3 and stop 97. An ATR that is not finite and positive falls back to
    ''' a 1% distance. Pips apply only to forex symbols, and any other unit uses the parameter as
    ''' raw price.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fATR As Single
        Dim fLoss As Single

        If (Me.mnUnit = enuPriceUnit.ATR) Then
            fATR = oDP.ATREx(lEntryRec - 1, Me.mafParamValue(1))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fLoss = Me.mafParamValue(0) * fATR
            Else
                fLoss = fEntryValue * 0.01F
            End If
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            fLoss = fEntryValue * Me.mafParamValue(0) / 100
        ElseIf Me.mnUnit = enuPriceUnit.PIPS AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            fLoss = (Me.mafParamValue(0) * CSng(oDP.ProfitData.Pip))
        Else
            fLoss = Me.mafParamValue(0)
        End If

        Return RoundLevel(fEntryValue + CSng(IIf(bLong, -fLoss, fLoss)), oDP.TickSize)
    End Function

    ''' <summary>
    ''' Draws through PlotEx with both side flags off, so each trade's own direction decides where
    ''' its stop sits.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afX()() As Single = Nothing
        Dim afY()() As Single = Nothing
        Dim anStyleIndex() As Short = Nothing
        Dim anNumPoints() As Integer = Nothing

        PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, False, afX, afY, anStyleIndex, anNumPoints)
    End Sub

    ''' <summary>
    ''' Passes Nothing for the plot, so PlotEx only fills the arrays and returns its style count.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        Return PlotEx(oDP, oSignals, oIndicators, Nothing, anLongAdvisor, anShortAdvisor, False, False, afX, afY, anStyleIndex, anNumPoints)
    End Function

    ''' <summary>
    ''' Only the stop distance is reported as adjustable, the one parameter CalculateParamEx writes.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 0
        End Get
    End Property

    ''' <summary>
    ''' The stop is live from the entry bar itself, and the current and next loss levels hold the
    ''' same fixed price for the whole trade. The first bar in range whose low (long) or high
    ''' (short), or whose close when bCloseThruStop is set, reaches the stop overwrites nExitBar and
    ''' sets FixedLossExit. Otherwise nExitBar stays as passed in.
    ''' </summary>
    Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim faExitIntrabar() As Single
        Dim faEntryHighLow() As Single
        Dim lRec As Integer
        Dim lMaxExitRec As Integer

        ' Early exits leave tExitInfo unchanged. The entry bar must be positive because the entry
        ' adjustments and the ATR read the bar before it.
        If lEntryRec <= 0 Then Exit Sub
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Sub

        '	Adjust entry value for optimal entry
        Select Case Me.mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.EntryValue
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.LastExtreme
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '	Initialize exit info
        tExitInfo.bActive = True
        tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        '	Set up the time limit and end rec
        If Me.mafParamValue(2) > 0.0 Then
            ' A limit of 5 from entry bar 20 ends the scan at bar 25, unless the incoming exit bar
            ' is not later than 25, in which case that bar is used.
            If lEntryRec + Me.mafParamValue(2) < tExitInfo.nExitBar Then
                lMaxExitRec = lEntryRec + CInt(Me.mafParamValue(2))
            Else
                lMaxExitRec = tExitInfo.nExitBar
            End If
        Else
            lMaxExitRec = tExitInfo.nExitBar
        End If

        '   Exit on close thru the stop?...
        If bCloseThruStop Then
            faExitIntrabar = oDP.ArrClose()
            faEntryHighLow = oDP.ArrClose()
        Else
            faExitIntrabar = oDP.ArrHigh()
            faEntryHighLow = oDP.ArrLow()
        End If

        '	Execute code specific to the stop
        If bLong Then
            ' A price exactly at the stop counts as a hit on both sides, and the entry bar itself
            ' is tested.
            For lRec = lEntryRec To lMaxExitRec
                If faEntryHighLow(lRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = CallaRo.enuStops.FixedLossExit
                    Exit For
                End If
            Next lRec
        Else
            For lRec = lEntryRec To lMaxExitRec
                If faExitIntrabar(lRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = CallaRo.enuStops.FixedLossExit
                    Exit For
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' Inverts GetStop: it measures the distance from the adjusted entry to the caller's stop level
    ''' and writes it into parameter 0 in the current unit, leaving fStopLevel itself unchanged.
    ''' Example: long entry 100 and stop 97 give distance 3, which becomes 1.5 with an ATR of 2, or
    ''' 3 in percent mode. If the ATR is not finite and positive, parameter 0 keeps its old value.
    ''' </summary>
    Public Sub CalculateParamEx(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fLoss As Single
        Dim fATR As Single

        If lEntryRec <= 0 Then Exit Sub
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Sub

        '	Adjust entry value for optimal entry
        Select Case Me.mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.EntryValue
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.LastExtreme
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select
        fLoss = CSng(IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue))
        If Me.mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, Me.mafParamValue(1))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                Me.mafParamValue(0) = fLoss / fATR
            End If
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            Me.mafParamValue(0) = 100 * fLoss / fEntryValue
        ElseIf Me.mnUnit = enuPriceUnit.PIPS AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            Me.mafParamValue(0) = fLoss / CSng(oDP.ProfitData.Pip)
        Else
            Me.mafParamValue(0) = fLoss
        End If
    End Sub

    ''' <summary>
    ''' Walks the trades in oSignals from record 0, continuing from each returned lExitVal. Each
    ''' stop is drawn as one flat line from the entry bar to the exit bar, capped by the time limit.
    ''' bAlwaysAbove treats every trade as short, putting the stop above price, and bAlwaysBelow
    ''' treats every trade as long; with both set, long wins because it is applied second. The
    ''' forced side also drives the LastExtreme entry price and the stop's direction.
    ''' </summary>
    Public Function PlotEx(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, bAlwaysAbove As Boolean, bAlwaysBelow As Boolean, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lExitVal As Integer
        Dim lExitAdv As Integer
        Dim fEntryValue As Single
        Dim fLoss As Single
        Dim bLong As Boolean
        Dim bGotTrade As Boolean
        Dim nStyle As Integer

        If oDP.NumRec <= 0 Then Exit Function
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Function

        nStyle = 0

        bGotTrade = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lExitVal, lExitAdv, fEntryValue, bLong)
        ' The side is forced again after every GetNextTrade call, here and at the bottom of the
        ' loop, because each call overwrites bLong.
        If bAlwaysAbove Then
            bLong = False
        End If
        If bAlwaysBelow Then
            bLong = True
        End If
        ' An entry bar of 0 or less ends the loop, which also keeps the prior-bar reads below in
        ' range.
        Do While (bGotTrade And lEntryRec > 0)
            If Me.mafParamValue(2) > 0.0 AndAlso lExitRec > (lEntryRec + Me.mafParamValue(2)) Then lExitRec = lEntryRec + CInt(Me.mafParamValue(2))

            '	Adjust entry value for optimal entry
            Select Case Me.mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.EntryValue
                Case INorriVo.enuEntryCalcOptions.CurrentOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INorriVo.enuEntryCalcOptions.LastClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INorriVo.enuEntryCalcOptions.LastExtreme
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select
            '	Set new fixed loss level
            fLoss = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
            ' Plot next stop area
            PlotLine(lEntryRec, fLoss, lExitRec, fLoss, 0, afX, afY, anNumPoints, anStyleIndex, nStyle)

            bGotTrade = oSignals.GetNextTrade(lExitVal, lEntryRec, lExitRec, lExitVal, lExitAdv, fEntryValue, bLong)
            If bAlwaysAbove Then
                bLong = False
            End If
            If bAlwaysBelow Then
                bLong = True
            End If
        Loop

        ' The arrays are filled and nStyle is returned whether or not anything is drawn, so
        ' GetPlotInfo can reuse this method by passing Nothing.
        If Not oPlot Is Nothing Then
            PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nStyle, manLineColor, manLineStyle, manLineWidth)
        End If
        Return nStyle
    End Function

End Class
