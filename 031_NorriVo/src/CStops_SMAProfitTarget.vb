' Exits at the first bar, from entry through the current exit bar, where the close moves to the
' profit side of a simple moving average: above it for longs, below it for shorts. The single
' parameter is the period, checked by ValidParameters to be at least 2. GetMovingAvg fetches the
' average from the data provider's Average calculation, and CalculateExit compares closes against
' it bar by bar. No display lines are registered and Plot draws nothing.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.enuParamType
Public Class CStops_SMAProfitTarget
    Inherits CStopBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        ' Empty arrays rather than Nothing, so asLineNames.Length is 0 when passed to
        ' InitializeDisplaySettings.
        Dim asLineNames() As String = {}
        Dim agLineColor() As System.Drawing.Color = {}
        Dim anLineStyle() As enuLineStyle = {}
        Dim anLineWidth() As Short = {}
        Dim asParamNames() As String
        Dim anParamType() As enuParamType
        Dim afParamDefault() As Single
        Dim afParamMin() As Single
        Dim afParamMax() As Single
        Dim afParamStep() As Single
        Dim anParamOptSign() As Boolean
        Dim afParamValue() As Single
        Dim afParamMaxValue() As Single
        Dim abParamAdjustable() As Boolean


        sDescription = "Signals an exit based on a Simple Moving Average profit target"

        asParamNames = New String() {"Period"}
        anParamType = New enuParamType() {enuParamType.GreaterThanOne}
        afParamDefault = New Single() {5}
        afParamValue = New Single() {2}
        afParamMaxValue = New Single() {50}
        afParamMin = New Single() {2}
        afParamMax = New Single() {50}
        afParamStep = New Single() {4}
        anParamOptSign = New Boolean() {False}

        ' Sizes the flag array to the parameter count (one element), left False, so the period is
        ' not flagged adjustable.
        ReDim abParamAdjustable(UBound(asParamNames))

        MyBase.InitializeStop(False, True, _
            enuPriceUnit.ATR, _
            False, _
            False, _
            False, _
            enuEntryCalcOptions.Touch, _
            False)
        MyBase.InitializeDescription("SMA Profit Target Stop", "SMA PT Stop", sDescription, "SMA")
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, agLineColor, anLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, anParamType, afParamDefault)
        MyBase.InitializeParameterDisplaySettings(afParamValue, afParamMaxValue, abParamAdjustable)
        MyBase.InitializeOptimization(afParamMin, afParamMax, afParamStep, anParamOptSign)

    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase,
        ByVal lEntryRec As Integer, _
        ByVal fEntryPrice As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim nParam As Integer
        Dim afMovAvg() As Single
        Dim afClose() As Single
        Dim nRec As Integer

        ' The implicit Single-to-Integer conversion rounds to the nearest integer instead of
        ' truncating.
        nParam = MyBase.mafParamValue(0)

        ' The series needs more records than the period; the entry record must be 1 or later.
        If oDP.NumRec <= nParam Then Exit Sub
        If lEntryRec <= 0 Then Exit Sub

        afClose = oDP.ArrClose()

        ' get moving avg
        GetMovingAvg(oDP, nParam, afMovAvg)
        ' Without average data the stop stays inactive.
        If afMovAvg Is Nothing Then Exit Sub

        ' The scan never starts before record nParam; e.g. period 5 with entry at 3 starts at
        ' record 5.
        If lEntryRec < nParam Then
            lEntryRec = nParam
        End If

        tExitInfo.bActive = True

        If bLong Then
            ' The scan is bounded by the current exit bar; if that lies below the start, the loop
            ' runs zero times. A hit is tagged enuStopFixedProfit.
            For nRec = lEntryRec To tExitInfo.nExitBar
                If afClose(nRec) > afMovAvg(nRec) Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next nRec

        Else
            For nRec = lEntryRec To tExitInfo.nExitBar
                If afClose(nRec) < afMovAvg(nRec) Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit For
                End If
            Next nRec

        End If

    End Sub

    '       get the simple moving average for the given period
    Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, _
        ByVal nParam As Integer, _
        ByRef afMovAvg() As Single)
        Dim oOTDP As COTDPBase
        Dim oCalc As CCalculationsBase
        Dim afCalcParam(0 To 1) As Single

        oOTDP = oDP

        ' Slot 0 carries the period; slot 1 is passed as the fixed value 4. The term is always
        ' Medium, whatever the stop's own term.
        afCalcParam(0) = CSng(nParam)
        afCalcParam(1) = 4

        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.Average, enuTerm.Medium, afCalcParam)
        afMovAvg = oCalc.ArraySingleData(0)

    End Sub
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
        ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "SMA Profit Target"
        End Get
    End Property
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only the lower bound is checked here; the optimizer range stops at 50.
        If MyBase.mafParamValue(0) < 2 Then
            sErrorDescription = modLocalize.TL("Invalid Parameter")
            Return False
        End If

        Return True

    End Function

End Class
