' Computes the percentage volume oscillator from volume using a short and a long period. It draws
' the oscillator in its own pane with automatic scaling and returns the same series as
' entry-filter data. Throughout the class, slot 0 of mafParamValue is the short period and slot 1
' the long period. Plot and GetEntryFilterData both round these with CInt before the library call.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo


Public NotInheritable Class CPercVolOscillator
    Inherits CIndicatorBase

    Public Sub New()
        InitializeIndicator(enuIndicatorType.CAT_VOLUME_OSCL)

        InitializeDescription("Percentage Volume Oscillator", "PCTVOL", "")

        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Orange})

        ' The defaults are 14 and 21, and the display range allows 1 to 100 for each.
        InitializeParameters(2, _
			        New String() {"Short Periods", "Long Periods"}, _
			        New enuParamType() {enuParamType.PARAM_INTEGER, enuParamType.PARAM_INTEGER}, _
					        New Single() {14, 21})

        InitializeParameterDisplaySettings(New Single() {1, 1},
                                           New Single() {100, 100},
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           Nothing)

        ' The optimization arrays are per parameter: short runs from 6 to 22 and long from 13 to
        ' 29, with 4 in the third array for both.
        InitializeOptimization(New Single() {6, 13}, _
	        New Single() {22,29}, _
	        New Single(){4, 4}, _
	        New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotExBase,
                ByVal oSignals As CVoteLineBase)
        Dim afArray() As Single = Nothing

        ' Plot does no validation of its own and draws only if the library returns True.
        If(oIndicators.indPercentageVolumeOscillator(0, oDP.NumRec, oDP.ArrVolume,
                CInt(mafParamValue(0)), CInt(mafParamValue(1)), afArray))Then

            oPlot.PlotFullIndicator(0, 
    								  oDP.NumRec - 1, 
    								  afArray, 
    								  manLineColor(0),
    								  manLineStyle(0),
    								  manLineWidth(0),
    								  afArray, afArray)

            oPlot.PlotFullScaleAuto(afArray, afArray)
        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If(mafParamValue(0) < 1) Then
            sErrorDescription = "Short Periods cannot be less than one (1)."
            Return False
        ElseIf (mafParamValue(1) < 1) Then
            sErrorDescription = "Long Periods cannot be less than one (1)."
            Return False
        ElseIf (mafParamValue(0) >= mafParamValue(1)) Then
            sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
            Return False
        End If

        Return True
  
    End Function

    Public Overrides Function GetEntryFilterData(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByRef afLongIndicator() As Single,
                ByRef afShortIndicator() As Single,
                ByRef bSeperateArrays As Boolean) As Boolean

        Dim bRetVal As Boolean

        bRetVal = oIndicators.indPercentageVolumeOscillator(0, oDP.NumRec, oDP.ArrVolume,
                CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)

        ' On success, both sides refer to one array. On failure, afShortIndicator keeps what the
        ' caller passed.
        If bRetVal Then
            afShortIndicator = afLongIndicator
        End If

        bSeperateArrays = False

        Return bRetVal

    End Function
End Class
