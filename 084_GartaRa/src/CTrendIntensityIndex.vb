' Wraps the trend intensity index from the indicator library as an oscillator with two integer
' periods, defaulting to 60 and 30. Plot and GetEntryFilterData both call indTrendIntensityIndex
' over every record of the close series with the same converted parameters, so the drawn line and
' the filter data match for a given setting. ValidParameters keeps the major period at or above
' the minor period before either value is used.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports System.Math
Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CTrendIntensityIndex : Inherits CIndicatorBase

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Oscillator)
		InitializeDescription("Trend Intensity Index", "TRII", "")
		InitializeDisplaySettings(1, {"Indicator"}, {Color.Red})
		' Parameter 0 is Major and parameter 1 is Minor, and every later mafParamValue index
		' depends on this order.
		InitializeParameters(2, {"Major Periods", "Minor Periods"}, {enuParamType.Integer, enuParamType.Integer}, {60, 30})
		InitializeParameterDisplaySettings({2, 2}, {100, 100})
		InitializeOptimization({40, 10}, {80, 50}, {10, 10}, {True, True})
	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afTIIndicator() As Single
		Dim afTX() As Single
		Dim afTY() As Single

		Dim Y As Integer

		Dim asYAxisScale(0 To 1) As String
		Dim afYAxisScale(0 To 1) As Single

        ' The library fills afTIIndicator. When it returns False, nothing is drawn, not even the
        ' scale.
        If oIndicators.indTrendIntensityIndex(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afTIIndicator) Then
            ReDim afTX(0 To oDP.NumRec - 1)
            ReDim afTY(0 To oDP.NumRec - 1)

            ' afTX keeps the zeros from ReDim while afTY is filled with 100. Other wrappers here
            ' pass the indicator array itself in these two places, but this panel passes constant
            ' arrays instead.
            For Y = 0 To oDP.NumRec - 1
                afTY(Y) = 100
            Next Y

            '**********************************************************************************************
            ' PLOT THE TII
            '**********************************************************************************************
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTIIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afTX, afTY)

            '**********************************************************************************************
            ' PLOT SCALE
            '**********************************************************************************************
            afYAxisScale(0) = 80
            ' There are two reference levels, 80 and 20. Each label in asYAxisScale lines up by
            ' index with its value, and the count 2 passed below matches the array length.
            afYAxisScale(1) = 20

            asYAxisScale(0) = "80"
            asYAxisScale(1) = "20"

            oPlot.PlotFullScaleCustom(2, afYAxisScale, asYAxisScale, afTX, afTY, False, oPlot.Palette(enuPCDPalette.Description))
        End If
	End Sub

	''' <summary>
	''' Any failed check leaves the default False and stores the message of the first failing rule
	''' only. For example, Major 20 with Minor 30 passes both minimum checks but fails the ordering
	''' check. Equal periods are accepted.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' *************************************************************************************
		' TEST USER INPUTS
		' *************************************************************************************
		If mafParamValue(0) < 2 Then
			sErrorDescription = "Major Periods cannot be less than two (2)."
		ElseIf mafParamValue(1) < 2 Then
			sErrorDescription = "Minor Periods cannot be less than two (2)."
		ElseIf mafParamValue(0) < mafParamValue(1) Then
			sErrorDescription = "Major Periods cannot be less then Minor Periods."
		Else
			ValidParameters = True
		End If
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
			ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		'**********************************************************************************************
		' CALCULATE TREND INTENSITY INDEX
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indTrendIntensityIndex(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)

		If GetEntryFilterData Then
			' Both outputs refer to the same array, which is why bSeperateArrays is set to False.
			afShortIndicator = afLongIndicator
		End If

		bSeperateArrays = False
	End Function

#End Region

End Class
