Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Plots a raw volume strength line, its smoothed line and a zero line. Periods and Smoothing are
''' passed straight to GetStrength.
''' </summary>
Public Class CVolumeFlowOscillator
    Inherits CIndicatorBase

    '*************************************************************************
    ' PURPOSE:  Sets up the description, display settings and parameters
    '           of the indicator
    '
    ' PARAMETERS:  nothing
    '
    ' RETURNS:  nothing
    '
    ' Modification history:
    '
    ' 03/01/2011    Created
    '*************************************************************************
    Public Sub New()
        Const sFAMILY As String = "Volume Flow Oscillator"
        Dim sLineLabels() As String = {sFAMILY, "Smoothed", "Bands"}
        Dim anLineColors() As Color = {Color.Blue, Color.Aqua, Color.Chocolate}
        Dim anLineStyles() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Dash}
        Dim anLineWidths() As Short = {1, 1, 1}
        Dim sParamNames() As String = {"Periods", "Smoothing"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Int, enuParamType.Int}  ' types of parameters required
        ' Defaults are 20 periods and 10 smoothing.
        Dim afDefaultParamValues() As Single = {20, 10}
        Dim afDefaultWFStart() As Single = {2, 0}
        Dim afDefaultWFEnd() As Single = {100, 100}
        Dim afDefaultWFInc() As Single = {2, 0}
        Dim afDefaultMCLowerValue() As Single = {100, 100}
        Dim afDefaultMCUpperValue() As Single = {1, 1}
        ' Dim (1) gives two elements, one per parameter. Both default to False, so Monte Carlo and
        ' walk forward are off for both.
        Dim abMCEnabled(1) As Boolean                     'no monte carlo on this parameter
        Dim abWFEnabled(1) As Boolean                     'no walk forward on this parameter

        'The indicator type
        InitializeIndicator(enuIndicatorType.Oscillator)

        'Set the description of the indicator
        InitializeDescription(sFAMILY, "VFO", sFAMILY)

        'Initialize the Display Settings
        InitializeDisplaySettings(sLineLabels.Length, sLineLabels, anLineColors, _
                                  anLineStyles, anLineWidths)

        ' Initialize parameters
        InitializeParameters(sParamNames.Length, sParamNames, aenuParamTypes, _
                             afDefaultParamValues)

        ' Initilize the parameter's Display Settings
        InitializeParameterDisplaySettings(afDefaultWFStart, afDefaultWFEnd, abWFEnabled)

        ' Initialize optimization values
        InitializeOptimization(afDefaultWFInc, _
                               afDefaultMCLowerValue, afDefaultMCUpperValue, abMCEnabled)

    End Sub
    '**********************************************************************
    ' Purpose: Enables other objects to get the warmup period
    '          for this indicator.
    ' Parameters:
    ' Returns:  0 - if there are no parameters or if there is no warmup
    '               period required.
    '           ## - for the longest waiting period.
    '
    ' Comments:
    '
    ' Modification history:
    '
    ' 11/07/06    Created
    '**********************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' No warmup of its own beyond what the base class reports.
        Return MyBase.WarmupPeriod(afMaxParam)
    End Function

    '**********************************************************************
    ' Purpose: Determines if the parameters stored in the object
    '          are valid.
    ' Parameters:
    '  sErrorDescription - (write-only) string containing error descriptions,
    '                      if any are detected in this function or subs and
    '                      functions called from here.
    ' Returns:
    '   True - if the parameters in the array are set to values that will
    '          work with this function.
    '   False - if the parameters will not work with this function.
    '
    ' Comments:  This assumes that the annotation data has been correctly
    '            entered.
    '
    ' Modification history:
    '
    ' 04/23/04    Created
    '**********************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    '**********************************************************************
    ' Purpose: Generates the data used to display the plot.
    ' Parameters: oDP - price data
    '             oIndicators - Library of technical indicators.
    '             oPlot - (write-only) system plot object that has
    '               the collection of values to be plotted.
    '             oSignals - entry and exit buy/sell signals.
    '
    ' Returns:   Nothing.  The plot values are returned in oPlot.
    ' Comments:
    '
    ' Modification history:
    '
    ' 3/01/11    Created
    '**********************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)
        Dim afStrength() As Single          'Strength of volume move
        Dim afSmoothed() As Single          'Smoothed strengh
        ReDim afStrength(oDP.NumRec - 1)
        ReDim afSmoothed(oDP.NumRec - 1)

        ' Argument order matters. The first output array is the smoothed line here and is also the
        ' array the heat indicator normalises. The second is the raw line.
        If Not GetStrength(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), _
                           afSmoothed, afStrength) Then
            'Error getting data
            Exit Sub
        End If

        ' The raw line also supplies both scale bounds.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afStrength, Me.ArrLineColor(0), _
                                Me.ArrLineStyle(0), Me.ArrLineWidth(0), _
                                afStrength, afStrength)

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afSmoothed, Me.ArrLineColor(1), _
                                Me.ArrLineStyle(1), Me.ArrLineWidth(1), _
                                afStrength, afStrength)

        ' Horizontal line at value 0 from the first to the last record, drawn with the Bands
        ' colour and width.
        oPlot.PlotFullLine(0, 0, oDP.NumRec - 1, 0, Me.ArrLineColor(2), _
                            0, Me.ArrLineWidth(2), afStrength, afStrength)

        ' The scale follows the raw series only.
        oPlot.PlotFullScaleAuto(afStrength, afStrength)
    End Sub

    ''' <summary>
    ''' Returns only the smoothed series, for both directions. VolumeFlowSystem crosses two of these
    ''' built with different smoothing.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                     ByVal oIndicators As CIndicatorLibBase, _
                                     ByRef afLongIndicator() As Single, _
                                     ByRef afShortIndicator() As Single, _
                                     ByRef bSeperateArrays As Boolean) As Boolean
        Dim afStrength() As Single          'Strength of volume move
        Dim afSmoothed() As Single          'Smoothed strengh
        ReDim afStrength(oDP.NumRec - 1)
        ReDim afSmoothed(oDP.NumRec - 1)

        If Not GetStrength(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), _
                           afSmoothed, afStrength) Then
            'Error getting data
            Return False
        End If

        ' Both outputs refer to the same array object.
        afLongIndicator = afSmoothed
        afShortIndicator = afSmoothed
        bSeperateArrays = False

        Return True

    End Function
End Class
