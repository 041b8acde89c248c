Option Strict On
Option Explicit On
Option Infer Off

Imports CallaRo
Imports System
Imports System.Drawing


''' <summary>
''' Divergence system that buys when the FVE slope turns up while the close slope is falling,
''' and sells in the opposite case.
''' </summary>
Public Class CFVEDSystem
	Inherits CSystemBase

' ************************************************************
' Desc:	    Class constructor
' Params:   NA
' Returns:  NA
' ************************************************************
	Public Sub New()
		' Set the Advisor parameters 

		Const sDESCRIPTION As String = "The FVED system generates trades when the Fve Oscillator diverges from price movement."

		' Provide default colors 
		Dim alDefaultIndicatorColor() As Color = New Color(){Color.Red, Color.Blue}

		' Initialize the line style and width for indicators 
		Dim aenuDefaultLineStyle(1) As enuLineStyle

		' Arrays to hold the system parameter and optimization information 
		Dim asModuleParamDescrip() As String = New String(){"Oscillator Period", "Reg. Line Period for Fve"}
		Dim aenuParamType() As enuParamType = New enuParamType(){enuParamType.Long, enuParamType.Long}
		' The defaults are an oscillator period of 22 and a regression period of 30 over the
		' oscillator values.
		Dim aflDefaultParamValue() As Single = New Single(){22, 30}
		Dim aflMinValue() As Single = New Single(){1, 1}
		Dim aflMaxValue() As Single = New Single(){50, 50}
		Dim aflStepValue() As Single = New Single(){5, 5}
		Dim abOptimized(1) As Boolean

		' Set up the system with initialization data 
		InitializeSystem( _
			enuSystemClass.Divergence)

		' Initialize the Advisors information 
		InitializeDescription("FVED divergence system", "FVED", sDESCRIPTION)

		' Initialize the inputs and settings 
		InitializeDisplaySettings(2, Nothing, alDefaultIndicatorColor, aenuDefaultLineStyle)

		' Initialize the parameters information 
		InitializeParameters(2, asModuleParamDescrip, aenuParamType, aflDefaultParamValue)

		' Initialize the optimization information 
		InitializeOptimization(aflMinValue, aflMaxValue, aflStepValue, abOptimized)

	End Sub
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "FVED system"
		End Get
	End Property

Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
			  ' The regression reads oscillator output that needs its own warmup, so the
			  ' periods add: 22 + 30 = 52.
			  WarmupPeriod = CInt(afMaxParm(0)) + CInt(afMaxParm(1))
		   End Function

' *********************************************************************
' Desc:     This method is used by the Portfolio Simulator.
'           Look for FVE divergences and create trade signals based on that.
' Params: 	lStartRec	        - The starting index
'		    lEndRec		        - The ending index
' 		    oDP			        - Reference to DataProvider object 
' 		    oSignals	        - Reference to Signals object
'           oIndicators         - Reference to the Indicator Library object
' Returns:  NA
' *********************************************************************
Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
			  ' Run the system to generate the signal 
			  RunSignals(lStartRec, lEndRec - lStartRec + 1, oDP, oSignals, Nothing, False)
		   End Sub

' *********************************************************************
' Desc:     CreatePlot saves indicator and system information for scrutiny
' Params:   oDP		    - NSDP object 
'           oSignals    - signals object 
'           oIndicators - The Indicator Library object 
'           oPlot       - Reference to the plot object
' Returns:  NA 
' *********************************************************************
Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
			  ' Run the system to generate the signal 
			  RunSignals(0, oDP.NumRec, oDP, oSignals, oPlot, True)
		   End Sub

' *********************************************************************
' Desc:     Compute the FVE divergence signals
' Params: 	lStartRec	            - First record to start computing signals for.
'		    lNumRec		            - Number of records to calculate
' 		    oDP			            - reference to DataProvider object 
'           oSignals                - The signals interface
'           oPlot                   - The plot interface
'           bPlot                   - True if the function was called by CreatePlot
' Returns:  NA 
'   08/20/07  Modified so that RunSignals can be used to create an indicator plot
' *********************************************************************
Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
           Dim afFVE() As Single
           Dim lIndex As Integer
           Dim afCloseSlope() As Single
           Dim lStart As Integer
           Dim lEnd As Integer
           Dim afFVESlope() As Single
           Dim afIndLevels() As Single
           Dim asIndLabels() As String


			' The first bar examined is one oscillator period past the start record.
			lStart = lStartRec + CInt(mafParamValue(0))
			lEnd = lStartRec + lNumRec - 1
 
			  ' Without an oscillator (a period of 0 or past the data) there are no signals.
			  If Not CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, oDP, CInt(mafParamValue(0)), afFVE) Then Return
 
 ' Get the slope of the FVE oscillator 
			  RegLine(0, lEnd, afFVE, CInt(mafParamValue(1)), afFVESlope)
			  ' Get the slope of the price/close 
			  RegLine(0, lEnd, oDP.ArrClose, CInt(mafParamValue(1)), afCloseSlope)
 
			  ' Now loop through looking for divergences 
			  For lIndex = lStart To lEnd
				 ' The FVE slope must change sign strictly from negative to positive on this
				 ' bar while the close slope is below zero. A slope of exactly zero satisfies
				 ' neither side.
				 If afFVESlope(lIndex - 1) < 0 AndAlso afFVESlope(lIndex) > 0 AndAlso afCloseSlope(lIndex) < 0 Then
					' Positive divergence 
					oSignals.AddSignal(enuSignals.Buy, lIndex)
				 ElseIf afFVESlope(lIndex - 1) > 0 AndAlso afFVESlope(lIndex) < 0 AndAlso afCloseSlope(lIndex) > 0 Then
					' Negative divergence 
					oSignals.AddSignal(enuSignals.Sell, lIndex)
				 End If
			  Next lIndex
 
			  ' The FVE Divergence System 
			  If bPlot = True Then
				 ' This plots the two slopes, not the oscillator itself.
				 oPlot.PlotFullIndicator(lStart, lEnd, afFVESlope, manLineColor(0), manLineStyle(0), manLineWidth(0), afFVESlope, afFVESlope)
				 oPlot.PlotFullIndicator(lStart, lEnd, afCloseSlope, manLineColor(1), manLineStyle(1), manLineWidth(1), afFVESlope, afFVESlope)
				 ' Guide lines at 1, 0 and -1 suit the slope scale, where the sign change
				 ' matters.
				 ReDim afIndLevels(2)
				 ReDim asIndLabels(2)
				 afIndLevels(0) = 1
				 afIndLevels(1) = 0
				 afIndLevels(2) = -1
				 asIndLabels(0) = "1"
				 asIndLabels(1) = "0"
				 asIndLabels(2) = "-1"
				 oPlot.PlotFullScaleCustom(3, afIndLevels, asIndLabels, afFVESlope, afFVESlope, False, oPlot.Palette(enuPCDPalette.UpDownStreams))
			  End If
		   End Sub


' *********************************************************************
' Desc:     Compute the slope of a regression line
' Params: 	lStart	    - The starting index
'		    lEnd		- The ending index 
' 		    values	    - the source values 
' 		    lPeriod     -  Period
'           afSlope     -  The slope array to be returned
' Returns:  None 
' *********************************************************************
Private Shared Sub RegLine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afValues() As Single, ByVal lPeriod As Integer, ByRef afSlope() As Single)
           ' Least-squares slope of the last lPeriod values, using the record index as x. For 1,
           ' 3, 5 at x 8, 9, 10: (3*85 - 27*9) / (3*245 - 27*27) = 12 / 6 = 2.
           Dim lIndex As Integer
           Dim lCount As Integer
           Dim fSumX As Double
           Dim fSumY As Double
           Dim fSumXY As Double
           Dim fSumXX As Double
           Dim bFirstPass As Boolean

			  ' Sized to lEnd + 1 so callers index by record. Entries through lStart + lPeriod
			  ' remain zero.
			  ReDim afSlope(lEnd)
			  For lIndex = lStart To lEnd
				 ' The first slope is at lStart + lPeriod + 1, over indices lIndex - lPeriod +
				 ' 1 through lIndex.
				 If lIndex > lStart + lPeriod Then
					If Not (bFirstPass) Then
 ' First pass 
						bFirstPass = True
						For lCount = 0 To lPeriod - 1
						   fSumX = fSumX + (lIndex - lCount)
						   fSumY = fSumY + afValues(lIndex - lCount)
						   fSumXY = fSumXY + (lIndex - lCount) * afValues(lIndex - lCount)
						   fSumXX = fSumXX + CDbl(lIndex - lCount) * (lIndex - lCount)
						Next lCount
					Else
  ' Use incrementals 
					   fSumX = fSumX - (lIndex - lPeriod) + lIndex
					   ' Slides the window one bar by dropping the value lPeriod back and
					   ' adding the current one.
					   fSumY = fSumY - afValues(lIndex - lPeriod) + afValues(lIndex)
					   fSumXY = fSumXY - (lIndex - lPeriod) * afValues(lIndex - lPeriod) + lIndex * afValues(lIndex)
					   fSumXX = fSumXX - CDbl(lIndex - lPeriod) * (lIndex - lPeriod) + CDbl(lIndex) * lIndex
					End If
  ' The slope 
					afSlope(lIndex) = CSng((lPeriod * fSumXY - fSumX * fSumY) / (lPeriod * fSumXX - fSumX * fSumX))
				 End If
			  Next lIndex
		   End Sub

	End Class
