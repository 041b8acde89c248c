' For intraday data, ends a trade at the first bar at or after a cutoff set a number of minutes
' before the session close. Each bar's session close comes from the trade-period object for the
' series' periodicity and compression. CalculateExit walks bars from entry, computes the cutoff
' for each, and finds the record at that time. Plot reruns CalculateExit for every trade from the
' signals and draws a vertical segment at each exit bar. ValidParameters accepts only whole,
' non-negative minute counts.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.INSTradePeriods
Imports CallaRo.enuParamType
Imports CallaRo.enuDPCalculationType

Public Class CStops_TimeBoundary
    Inherits CStopBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        Dim agLineColor() As System.Drawing.Color
        Dim anLineStyle() As enuLineStyle
        Dim asParamNames() As String
        Dim anParamType() As enuParamType
        Dim afParamDefault() As Single
        Dim afParamMin() As Single
        Dim afParamMax() As Single
        Dim afParamStep() As Single
        Dim anParamOptSign() As Boolean
        Dim afParamValue() As Single
        Dim afParamMaxValue() As Single
        Dim picBmp As System.Drawing.Bitmap

        sDescription = TL("Signals an exit a certain number of minutes before trade session close.")

        agLineColor = New Color() {Color.Purple}
        ' One style element holding the enum's zero value.
        ReDim anLineStyle(0)

        asParamNames = New String() {"Minutes Before Close"}
        anParamType = New enuParamType() {enuParamType.NonNegativeInt}
        ' The single-element ReDims leave default, minimum, start value and optimization sign at 0
        ' or False, so by default the cutoff is the session close itself.
        ReDim afParamDefault(0)
        ReDim afParamMin(0)
        afParamMax = New Single() {1440}
        afParamStep = New Single() {5}
        ReDim anParamOptSign(0)

        ReDim afParamValue(0)
        afParamMaxValue = New Single() {1440}

        MyBase.InitializeStop(False, True, _
            enuPriceUnit.ATR, _
            False, _
            False, _
            False, _
            enuEntryCalcOptions.Touch, _
            False)
        MyBase.InitializeDescription("Trade Session Boundary Stop", "Trade Session Boundary Stop", sDescription, "TB")
        picBmp = modStops.gofrmPictures.picTimeBoundary.Image
        MyBase.InitializeDisplaySettings(1, Nothing, agLineColor, anLineStyle, Nothing, picBmp)
        MyBase.InitializeParameters(1, asParamNames, anParamType, afParamDefault)
        MyBase.InitializeParameterDisplaySettings(afParamValue, afParamMaxValue, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamMin, afParamMax, afParamStep, anParamOptSign)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Trade Session Boundary Stop, " & CStr(CSng(MyBase.mafParamValue(0))) & " minutes before session close."
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As TypeExitInfo)
        Dim nRec As Integer
        Dim oTradePeriod As INSTradePeriodPC
        Dim adDate() As Date
        Dim dClose As Date
        Dim dTLClose As Date
        Dim nTLRec As Integer
        Dim nLastRec As Integer

        ' Non-intraday or empty series leave tExitInfo untouched, including bActive.
        If oDP.Periodicity <> enuPeriodicity.Intraday Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        tExitInfo.bActive = True

        oTradePeriod = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
        adDate = oDP.ArrDate()

        ' A current exit before entry, such as the -1 that Plot passes, makes the scan run to the
        ' last record.
        nLastRec = tExitInfo.nExitBar
        If nLastRec < lEntryRec Then nLastRec = oDP.NumRec - 1
        For nRec = lEntryRec To nLastRec
            dClose = oTradePeriod.MakeCloseDate(adDate(nRec))
            ' Example: session close 16:00 with 15 minutes gives a cutoff of 15:45.
            If CSng(MyBase.mafParamValue(0)) <> 0 Then
                dTLClose = dClose.AddMinutes(CDbl(-MyBase.mafParamValue(0)))
            Else
                dTLClose = dClose
            End If
            dTLClose = oTradePeriod.MakeTradeDate(dTLClose)
            nTLRec = oDP.FindRecordByDate(dTLClose)

            ' A cutoff record beyond the scan range means no earlier exit, so nExitBar is kept.
            If nTLRec > nLastRec Then Exit Sub

            ' A cutoff at or before the current bar is ignored, and the scan moves on to later
            ' bars and their sessions.
            If nTLRec > 0 And nTLRec > nRec Then
                ' When the found record is earlier than the cutoff, the next record is taken so
                ' the exit is the first bar at or after it. Example: if the lookup returns a 15:40
                ' bar for a 15:45 cutoff, the 15:50 bar is used; past the last record no exit is
                ' set.
                If oDP.Date(nTLRec) < dTLClose Then
                    nTLRec = nTLRec + 1
                    If nTLRec >= oDP.NumRec Then Exit Sub
                    System.Diagnostics.Debug.Assert(oDP.Date(nTLRec) >= dTLClose)
                End If
                tExitInfo.nExitBar = nTLRec
                tExitInfo.nSigExit = enuStops.enuStopTimeBoundary
                Exit For
            End If
        Next nRec

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)
        Dim bFound As Boolean
        Dim nEntryRec As Integer
        Dim nExitRec As Integer
        Dim nSeriesID As Integer
        Dim nEntryType As Integer
        Dim fEntryPrice As Single
        Dim bLong As Boolean
        Dim nExitBar As Integer
        Dim tExitInfo As TypeExitInfo
        Dim afStart()(), afEnd()() As Single
        Dim anStartType() As Integer
        Dim anEndType() As Short
        Dim nBound As Integer
        Dim anLineStyle() As Short

        ReDim anLineStyle(0)
        anLineStyle(0) = CShort(MyBase.manLineStyle(0))

        ' The same intraday and empty-series guards as CalculateExit.
        If oDP.Periodicity <> enuPeriodicity.Intraday Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        bFound = oSignals.GetNextTrade(0, _
            nEntryRec, _
            nExitRec, _
            nSeriesID, _
            nEntryType, _
            fEntryPrice, _
            bLong)

        Do While bFound
            ' calculate the exit the first time thru
            nExitBar = -1
            ' Resetting to -1 for each trade makes CalculateExit search to the end of the data
            ' instead of stopping at a previous trade's exit.
            tExitInfo.nExitBar = nExitBar

            ' The entry price 0 and close-through False are passed because CalculateExit does not
            ' read them.
            CalculateExit(bLong, _
                oDP, _
                oIndicators, _
                nEntryRec, _
                0, _
                False, _
                anLongAdvisor, _
                anShortAdvisor, _
                tExitInfo)
            nExitBar = tExitInfo.nExitBar

            ' The vertical segment at the exit bar runs from the entry bar's close to the exit
            ' bar's close.
            If nExitBar > 0 Then
                modStops.PlotLine(nExitBar, oDP.Close(nEntryRec), nExitBar, oDP.Close(nExitBar), enuLineStyle.Solid, afStart, afEnd, anStartType, anEndType, nBound)
            End If

            ' The search for the next trade starts from the previous trade's exit record.
            bFound = oSignals.GetNextTrade(nExitRec, _
                nEntryRec, _
                nExitRec, _
                nSeriesID, _
                nEntryType, _
                fEntryPrice, _
                bLong)

        Loop

        ' draw lines
        modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afStart, afEnd, anStartType, anEndType, nBound, _
            MyBase.manLineColor, MyBase.manLineStyle, MyBase.manLineWidth)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bValid As Boolean
        Dim lParam As Integer

        bValid = True
        ' Each parameter must be non-negative, at most 2147483648 and whole; e.g. 7.5 differs from
        ' its rounded value by 0.5 and is rejected.
        For lParam = 0 To mafParamValue.Length - 1
            If (mafParamValue(lParam) < 0 Or _
                    mafParamValue(lParam) > 2147483648.0F Or _
                    Math.Abs(mafParamValue(lParam) - Math.Round(CDbl(mafParamValue(lParam)))) > 0) Then
                bValid = False
            End If
        Next lParam

        If Not bValid Then
            sErrorDescription = modLocalize.TL("Invalid Parameter")
        End If

        Return bValid
    End Function

End Class
