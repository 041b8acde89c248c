Option Strict On
Option Explicit On
Option Infer Off

Imports CallaRo

''' <summary>
''' FVE oscillator: signed volume over total volume across lPeriods bars, times 100.
''' </summary>
Public Class CFVEOscillator
	Inherits CIndicatorBase

' *************************************************************
' Desc:	    Class constructor
' Params:   NA
' Returns:  NA
' ************************************************************
       Public Sub New()
           Const sDESCRIPTION As String = ""
           Dim asModuleParamDescrip() As String = New String() {"Periods"}
           Dim aenuParamType() As enuParamType = New enuParamType() {enuParamType.Long}
           Dim aflDefaultParamValue() As Single = New Single() {22}
           Dim aflMinValue() As Single = New Single() {1}
           Dim aflMaxValue() As Single = New Single() {50}
           Dim aflStepValue() As Single = New Single() {5}
           Dim abOptimized(0) As Boolean
           Dim aflLevelValue() As Single = New Single() {1}
           Dim aflColorLevelValue() As Single = New Single() {50}

           ' Set the type for this indicator 
           InitializeIndicator(enuIndicatorType.Oscillator)

           ' Indicator description 
           InitializeDescription("FVE Oscillator", "FVEO", sDESCRIPTION)

           ' Display settings and defaults 
           InitializeDisplaySettings(1)

           ' Parameter information 
           InitializeParameters(1, asModuleParamDescrip, aenuParamType, aflDefaultParamValue)

           ' Color and level info 
           InitializeParameterDisplaySettings(aflLevelValue, aflColorLevelValue, Nothing, Nothing, Nothing, Nothing)

           ' Optimization 
           InitializeOptimization(aflMinValue, aflMaxValue, aflStepValue, abOptimized)

       End Sub

       ' *************************************************************
       ' Desc:	      Returns True if the parameters are valid
       ' Params:     sErrorDescription   - Error string
       ' Returns:    True if the parameters are valid
       ' *************************************************************
       Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
           ' Only periods below one are rejected. A fractional period such as 1.5 passes and is
           ' rounded by CInt later.
           If mafParamValue(0) < 1 Then
               ValidParameters = False
               sErrorDescription = "Periods cannot be less than one."
               Return ValidParameters
           Else

               ValidParameters = True

           End If
       End Function

       ' *************************************************************
       ' Desc:	    Plots the FVE oscillator  
       ' Params:   oDP             - reference to the NSDP object 
       '           oIndicators     - Reference to Indicator Library 
       '           oPlot           - Reference to the Plot object
       '           oSignals        - reference to an array
       '               containing buy and sell trade signals 
       ' Returns:  NA
       ' *************************************************************
Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
           Dim afFVE() As Single
           Dim llevels(2) As Single
           Dim stLabels(2) As String
 
		With oDP
		   ' Nothing is plotted when the computation fails.
		   If indFVEOscillator(0, .NumRec, oDP, CInt(mafParamValue(0)), afFVE) = True Then
			  oPlot.PlotFullIndicator(0, .NumRec - 1, afFVE, manLineColor(0), manLineStyle(0), manLineWidth(0), _
				 afFVE, afFVE)
 
			  ' Now plot a line at 50, 0 and -50 
			  llevels(0) = 50
			  llevels(1) = 0
			  llevels(2) = -50
			  stLabels(0) = "50"
			  stLabels(1) = "0"
			  stLabels(2) = "-50"
			  oPlot.PlotFullScaleCustom(3, llevels, stLabels, afFVE, afFVE, _
				 False, oPlot.Palette(enuPCDPalette.UpDownStreams))
		   End If
		End With
		End Sub

' *************************************************************
' Desc:	    Fills array with FVE oscillator values 
' Params: 	oDP     - reference to the NSDP object
'           oIndicators - Reference to Indicator Library 
' Returns: True if the values were computed 
' *************************************************************
Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
     
		' On failure the function falls through and returns the default False, and the output
		' arrays stay as passed.
		If indFVEOscillator(0, oDP.NumRec, oDP, CInt(mafParamValue(0)), afLongIndicator) = True Then
			 ' The long and short outputs share one array, and bSeperateArrays = False tells
			 ' the caller so.
			 afShortIndicator = afLongIndicator
			 bSeperateArrays = False
 
			 Return True
		Else
		End If
	End Function

' *********************************************************************
' Desc:     This function computes the FVE oscillator
' Params: 	lStartRec	    - First record to start computing signals for.
'		    lNumRec		    - Number of records to calculate
' 		    oDP			
'           lPeriods
'           afFVEOsc
' Returns:  True if the values were computed 
' *********************************************************************
Public Shared Function indFVEOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef oDP As CNSDPBase, ByVal lPeriods As Integer, ByRef afFVEOsc() As Single) As Boolean
           Dim lIndex As Integer
           Dim lCount As Integer
           Dim fsumFVE As Single
           Dim fsumVol As Single
           Dim fPreAge As Single
           Dim fCurAge As Single
           Dim fFVE As Single
           Dim fVol As Single
           Dim bFirstPass As Boolean
           Dim afHigh() As Single
           Dim afLow() As Single
           Dim afClose() As Single
           Dim afVolume() As Single

		If lStartRec < 0 Or lNumRec <= 0 Then
			' Return Nothing in a Boolean function yields False.
			Return Nothing
		End If
  ' Verify that we have enough recs for this 
		If lStartRec + lNumRec - 1 < 0 Then
			Return Nothing
		ElseIf lStartRec + lNumRec - 1 > UBound(oDP.ArrClose) Then
			Return Nothing
		End If
 
		' The period must be positive and no larger than the last record index.
		If lPeriods > (lStartRec + lNumRec - 1) Or lPeriods <= 0 Then
			Return Nothing
		End If
 
		' Arrays are sized by absolute record index. Entries before lStartRec and through the
		' warmup stay zero.
		ReDim afFVEOsc(lStartRec + lNumRec - 1)
		Dim afADOsc(lStartRec + lNumRec - 1) As Single
 
		' Get pointers to some arrays 
		afHigh = oDP.ArrHigh
		afLow = oDP.ArrLow
		afClose = oDP.ArrClose
		afVolume = oDP.ArrVolume
 
		' The first record's typical price seeds the previous value, so lStartRec itself gets
		' no oscillator value.
		fPreAge = (afHigh(lStartRec) + afLow(lStartRec) + afClose(lStartRec)) / 3
 
  ' Loop to create the FVE oscillator 
		For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
		   fCurAge = (afHigh(lIndex) + afLow(lIndex) + afClose(lIndex)) / 3
		   ' Close minus the bar midpoint plus the change in typical price. With H 12, L 8, C
		   ' 11 and a previous typical price of 10, this is 11 - 10 + 0.33 = 1.33.
		   fFVE = afClose(lIndex) - (afHigh(lIndex) + afLow(lIndex)) / 2 + fCurAge - fPreAge
		   ' Moves within 0.3% of the close count as zero volume. For a close of 11 the band
		   ' is ±0.033, so 1.33 counts as positive volume.
		   If fFVE > afClose(lIndex) * 0.003F Then
			  fVol = afVolume(lIndex)
		   ElseIf fFVE < afClose(lIndex) * -0.003F Then
			  fVol = -afVolume(lIndex)
		   Else
			  fVol = 0
		   End If
		   afADOsc(lIndex) = fVol
		   ' The test is relative to lStartRec, so the first value appears at index lStartRec +
		   ' lPeriods + 1.
		   If lIndex > lStartRec + lPeriods Then
			  If Not (bFirstPass) Then
 ' Get first values 
				 bFirstPass = True
				 ' The first pass sums the full window of lPeriods bars ending at lIndex.
				 For lCount = 0 To lPeriods - 1
					fsumFVE = fsumFVE + afADOsc(lIndex - lCount)
					fsumVol = fsumVol + afVolume(lIndex - lCount)
				 Next lCount
			  Else
 ' Use incrementals 
				 fsumFVE = fsumFVE - afADOsc(lIndex - lPeriods) + afADOsc(lIndex)
				 fsumVol = fsumVol - afVolume(lIndex - lPeriods) + afVolume(lIndex)
			  End If
			  ' Zero total volume yields 0 instead of dividing by zero.
			  If fsumVol = 0 Then
				 afFVEOsc(lIndex) = 0
			  Else
				 ' For example, a signed sum of 3000 over a total volume of 10000 gives 30.
				 afFVEOsc(lIndex) = (fsumFVE / fsumVol) * 100
			  End If
		   End If
		   ' Carries this bar's typical price forward as the previous value.
		   fPreAge = fCurAge
		Next lIndex
		Return True
	End Function

	End Class
