Imports System.Drawing
Imports CallaRo

#Region "Description"
' Name: Donchian Channels
'
' Inputs: Periods, Offset
'
' Calculation: UPPER = Highest High of N periods
'              LOWER = Lowest Low of N periods
'
' Description: Donchian Channels are similar to other channel-
' style studies, but the channel is seen as a breakout entry
' and an opposing trailing stop or exit.  Under this strategy,
' as long as the trend is considered strong, each incoming
' high during an uptrend becomes the trailing stop.  If the data
' remains higher than the Donchian Channels throughout the
' trend, then the trend is considered intact.  When the data heads
' lower, it breaks out of the Donchian Channels and both the
' entry and trailing stop for the next downtrend are marked by
' the opposite band.
#End Region

''' <summary>
''' Upper and lower bands built from the highest high and lowest low over Periods, shifted by
''' Offset. The long filter gets the upper band and the short filter the lower band.
''' </summary>
Public NotInheritable Class CDonchianChannels
	Inherits CIndicatorBase

	''' <summary>
	''' Indexes into mafParamValue; they must follow the order of saParamList.
	''' </summary>
	Private Const mnPARAM_PERIODS As Integer = 0
    Private Const mnPARAM_OFFSET As Integer = 1

    Public Sub New()

        Dim saPlotName() As String = New String() {"Upper", "Lower"}

        Dim alPlotColor() As Color = New Color() {Color.Orange, Color.Orange}

        Dim anLineStyle() As enuLineStyle = New enuLineStyle(1) {} 'Defaults to solid

        Dim saParamList() As String = New String() {"Periods", "Offset"}

        Dim anParamType() As enuParamType = New enuParamType() {enuParamType.Periods, enuParamType.Periods}

        Dim afParamDefault() As Single = New Single() {20, 0}

        Dim afOptStart() As Single = New Single() {1, 0}

        Dim afOptEnd() As Single = New Single() {100, 100}

        ' A step of 20 tries offsets 0, 20, 40, 60, 80 and 100.
        Dim afOptStep() As Single = New Single() {20, 20}

        Dim anOptShouldOptimize() As Boolean = New Boolean() {True, True}

        Dim afPlotStart() As Single = New Single() {1, 0}
        Dim afPlotEnd() As Single = New Single() {100, 100}

        ' The two bands are distinct, so filters must treat the long and short arrays separately.
        Me.SeparateArrays = True

        InitializeIndicator(enuIndicatorType.Indicator)

        '-----INDICATOR DESCRIPTION-----
        InitializeDescription("Donchian Channels", "DC", "")

        '-----CHART SETTINGS------
        InitializeDisplaySettings(2, saPlotName, alPlotColor, anLineStyle)

        '-----PARAMETER SETTINGS-----
		InitializeParameters(2, saParamList, anParamType, afParamDefault)

        '-----PLOT SETTINGS-----
        InitializeParameterDisplaySettings(afPlotStart, afPlotEnd)

        '-----OPTIMIZATION SETTINGS-----
        InitializeOptimization(afOptStart, afOptEnd, afOptStep, _
                            anOptShouldOptimize)
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		' Reads mafParamValue directly, by the index constant for Periods.
		If mafParamValue(mnPARAM_PERIODS) < 2 Then
			sErrorDescription = "Periods Must be greater than one (1)"
			Return False
		End If

		Return True
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		' The Nothing arrays are passed ByRef and filled by the library call. They are discarded
		' after plotting.
		PlotIndicator(oDP, Nothing, Nothing, oIndicators, oPlot, True)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		' Set before the calculation, so it stays True even when the data is rejected.
		bSeperateArrays = True

		Return PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

	End Function

	''' <summary>
	''' Shared by Plot and GetEntryFilterData. oPlot is used only when bShouldPlot is True, so the
	''' filter path may pass Nothing.
	''' </summary>
	Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afHighIndicator() As Single, ByRef afLowIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

		' Returns False with no bars, fewer bars than Periods, or Periods below 1. Or evaluates
		' all three tests.
		If oDP.NumRec <= 0 Or oDP.NumRec < mafParamValue(mnPARAM_PERIODS) Or mafParamValue(mnPARAM_PERIODS) < 1 Then Return False

		Dim bRetVal As Boolean = oIndicators.indDonchianChannels(0, oDP.NumRec, oDP.ArrHigh(), _
															  oDP.ArrLow(), CInt(mafParamValue(mnPARAM_PERIODS)), _
															  CInt(mafParamValue(mnPARAM_OFFSET)), afHighIndicator, _
															  afLowIndicator)

		If bRetVal = False Then Return False

		If bShouldPlot Then
			' Both bands are drawn on the price chart from bar 0, including the first Periods
			' bars.
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afHighIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLowIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))
		End If

		Return True
	End Function
End Class
