Option Strict On
Option Explicit On
Option Infer Off

Imports CallaRo
Imports System
Imports System.Drawing


''' <summary>
''' Crossover system that buys when the short FVE oscillator crosses above the long one and
''' sells when it crosses below.
''' </summary>
Public Class CFVECSystem
	Inherits CSystemBase

' ************************************************************
' Desc:	    Class constructor
' Params:   NA
' Returns:  NA
' ************************************************************
       Public Sub New()
           ' Set the Advisor parameters 
           Const sDESCRIPTION As String = "The FVEC crossover System generates trades when the short-term FVE oscillator crosses the long-term FVE oscillator."

           ' Provide default colors 
           Dim alDefaultIndicatorColor() As Color = New Color() {Color.Red, Color.Blue}

           ' Initialize the line style and width for indicators 
           Dim aenuDefaultLineStyle(1) As enuLineStyle

           ' Arrays to hold the system parameter and optimization information 
           Dim asModuleParamDescrip() As String = New String() {"FVE Short period", "FVE Long period"}
           Dim aenuParamType() As enuParamType = New enuParamType() {enuParamType.Long, enuParamType.Long}
           ' Index 0 is the short period and index 1 the long period, and every parameter array
           ' follows that order.
           Dim aflDefaultParamValue() As Single = New Single() {22, 35}
           Dim aflMinValue() As Single = New Single() {1, 10}
           Dim aflMaxValue() As Single = New Single() {50, 50}
           Dim aflStepValue() As Single = New Single() {5, 5}
           Dim abOptimized(1) As Boolean

           ' Set up the system with initialization data 
           InitializeSystem( _
               enuSystemClass.Crossover)

           ' Initialize the Advisors information 
           InitializeDescription("FVE Crossover system", "FVEC", sDESCRIPTION)

           ' Initialize the inputs and settings 
           InitializeDisplaySettings(2, Nothing, alDefaultIndicatorColor, aenuDefaultLineStyle, Nothing)

           ' Initialize the parameters information 
           InitializeParameters(2, asModuleParamDescrip, aenuParamType, aflDefaultParamValue)

           ' Initialize the optimization information 
           InitializeOptimization(aflMinValue, aflMaxValue, aflStepValue, abOptimized)
        End Sub

' ************************************************************
' Desc:     Returns the warmup period based on the parameters
' Params:   afMaxParm() - The array of maximum parameters array
' Returns:  The largest parameter as an integer
' ************************************************************
        Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
           ' The longer period sets the warmup, so the defaults 22 and 35 give 35.
           WarmupPeriod = Math.Max(CInt(afMaxParm(1)), CInt(afMaxParm(0)))
        End Function

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "FVEC system"
		End Get
	End Property

' *********************************************************************
' Desc:     This method is used by the Portfolio Simulator.
'           Look for FVE oscillator crossings and create trade signals based on those events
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
' Desc:     Compute the Fve Crossover signals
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
           Dim lIndex As Integer
           Dim lShortPeriod As Integer
           Dim lLongPeriod As Integer
           Dim lMaxPeriod As Integer
           Dim afFASTK() As Single
           Dim afSLOWD() As Single
           Dim afLevels() As Single
           Dim asLabels() As String

 
			' Parameters are Single and CInt rounds half to even, so 22.5 becomes 22.
			lShortPeriod=CInt(mafParamValue(0))
			lLongPeriod=CInt(mafParamValue(1))
			lMaxPeriod = Math.Max(lLongPeriod, lShortPeriod)

			' Stops with no signals when either period passes the last record index or is not
			' positive. indFVEOscillator applies the same check and would leave both arrays unassigned.
			If lLongPeriod > lStartRec + lNumRec - 1 Or lShortPeriod > lStartRec + lNumRec - 1 Or lLongPeriod <= 0 Or lShortPeriod <= 0 Then
				Return
			End If
 
			  ' Get an array containing the ShortFVE
			  CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, oDP, lShortPeriod, afFASTK)
 
			  ' Get an array containing the LongFVE
			  CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, oDP, lLongPeriod, afSLOWD)
 
			  ' Begins one bar past the longer period so lIndex - 1 never precedes the first
			  ' record. indFVEOscillator leaves earlier entries at zero.
			  For lIndex = lStartRec + lMaxPeriod + 1 To lStartRec + lNumRec - 1
				 ' A cross needs the previous bar at or below and the current bar strictly
				 ' above. For example, short -5 and long -3, then 2 and 1, gives one Buy.
				 ' Equal values on the current bar give no signal.
				 If afFASTK(lIndex - 1) <= afSLOWD(lIndex - 1) AndAlso afFASTK(lIndex) > afSLOWD(lIndex) Then
 ' Buy signal 
					oSignals.AddSignal(enuSignals.Buy, lIndex)
				 ElseIf afFASTK(lIndex - 1) >= afSLOWD(lIndex - 1) AndAlso afFASTK(lIndex) < afSLOWD(lIndex) Then
 ' Sell signal 
					oSignals.AddSignal(enuSignals.Sell, lIndex)
				 End If
			  Next lIndex
 
 ' FVE Crossover system 
			  If bPlot = True Then
				 ' Plotting starts at the same bar as the signal loop, so the zero warmup
				 ' values are not drawn.
				 oPlot.PlotFullIndicator(lStartRec + lMaxPeriod + 1, lStartRec + lNumRec - 1, afFASTK, manLineColor(0), _
					manLineStyle(0), manLineWidth(0), afFASTK, afFASTK)
				 oPlot.PlotFullIndicator(lStartRec + lMaxPeriod + 1, lStartRec + lNumRec - 1, afSLOWD, manLineColor(1), _
					manLineStyle(1), manLineWidth(1), afFASTK, afFASTK)
				 ' Guide lines at 50, 0 and -50 on the oscillator's percent scale. With
				 ' non-negative volume it stays within -100 to 100.
				 ReDim afLevels(2)
				 ReDim asLabels(2)
				 afLevels(0) = 50
				 afLevels(1) = 0
				 afLevels(2) = -50
				 asLabels(0) = "50"
				 asLabels(1) = "0"
				 asLabels(2) = "-50"
				 oPlot.PlotFullScaleCustom(3, afLevels, asLabels, afFASTK, afFASTK, False, oPlot.Palette(enuPCDPalette.UpDownStreams))
			  End If
		   End Sub


	End Class
