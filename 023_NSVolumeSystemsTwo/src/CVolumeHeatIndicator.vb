Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Colours each volume bar by volume strength. Parameters 0 and 1 go to GetStrength. Parameter 2 is
''' the strength that maps to full colour. Parameter 3 is the grey level used at zero strength.
''' </summary>
Public Class CVolumeHeatIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' Four parameters as Plot and GetColor read them (GetStrength's Periods and Smoothing as its
    ''' sibling VFO has them, the strength that takes full colour, and the grey at zero strength,
    ''' 0 as the scripts pass it) and the one histogram it draws.
    ''' </summary>
    Public Sub New()
        Const sFAMILY As String = "Volume Heat Indicator"
        Dim sLineLabels() As String = {"Volume Heat"}
        Dim anLineColors() As Color = {Color.Green}
        Dim anLineStyles(0) As enuLineStyle
        Dim anLineWidths() As Short = {1}
        Dim sParamNames() As String = {"Periods", "Smoothing", "Bandwidth", "Grey Level"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Int, enuParamType.Int, enuParamType.enuParamTypeFloat, enuParamType.Int}
        Dim afDefaultParamValues() As Single = {20, 10, 2, 0}
        Dim afDisplayMin() As Single = {2, 0, 0.1, 0}
        Dim afDisplayMax() As Single = {100, 100, 10, 255}
        Dim afOptStep() As Single = {2, 1, 0.5, 16}
        Dim abOptimized(3) As Boolean

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)
        InitializeDescription(sFAMILY, "VHI", sFAMILY)
        InitializeDisplaySettings(sLineLabels.Length, sLineLabels, anLineColors, anLineStyles, anLineWidths)
        InitializeParameters(sParamNames.Length, sParamNames, aenuParamTypes, afDefaultParamValues)
        InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
        InitializeOptimization(afDisplayMin, afDisplayMax, afOptStep, abOptimized)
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
    ' 5/06/09    Created
    '**********************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)
        ' Integer elements start at 0, which as ARGB is fully transparent. Bars before
        ' ParameterValue(0) are never coloured and keep that value.
        Dim alHeatMap() As Integer      'Array of corresponding heat map colors
        Dim afValue() As Single         'Second output of the strength calculation
        Dim fTemp As Single             'Holds the normalized strength
        Dim afStrength() As Single      'Strength of the volume move
        Dim lRecNum As Integer          'General loop counter

        ' All arrays span the full data set because the histogram below is drawn from record 0.
        ReDim afStrength(oDP.NumRec - 1)
        ReDim afValue(oDP.NumRec - 1)
        ReDim alHeatMap(oDP.NumRec - 1)

        'Calculate the Strength of the volume move
        If Not GetStrength(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), afStrength, afValue) Then
            'Error getting data
            Exit Sub
        End If

        'Normalize the strengths
        For lRecNum = CInt(ParameterValue(0)) To oDP.NumRec - 1
            ' Scales strength by parameter 2. With parameter 2 at 300, a strength of 150 gives
            ' 0.5.
            fTemp = afStrength(lRecNum) / ParameterValue(2)

            ' Clamping to -1..1 keeps every colour component GetColor computes between 0 and 255
            ' when parameter 3 is in that range.
            If fTemp > 1 Then
                fTemp = 1
            ElseIf fTemp < -1 Then
                fTemp = -1
            End If

            ' The loop starts at ParameterValue(0), so the warmup records are skipped.
            alHeatMap(lRecNum) = GetColor(fTemp)
        Next

        'Plot the heat map as a histogram
        oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, oDP.ArrVolume(), _
                                          alHeatMap, Me.ArrLineStyle(0), Me.ArrLineWidth(0), _
                                          oDP.ArrVolume(), oDP.ArrVolume())


        'Set the scaling
        oPlot.PlotFullScaleAuto(oDP.ArrVolume(), oDP.ArrVolume())
    End Sub


    '***************************************************************************
    ' PURPOSE:  Calculates the values used for indicator buy/sell signals
    '    and validates the entry filter
    ' Even though this indicator doesn't generate signals, it is used by the Volume Heat Map
    '
    ' PARAMETERS: [in] oDP - price data
    '             [in] oIndicators - Library of technical indicators
    '             [out] afLongIndicator - values in the long entry direction
    '             [out] afShortIndicator - values in the short entry direction
    '             [out] bSeperateArrays - if TRut, can use the same return value for both long and short OS conditions
    '                                      if false, cannot
    '
    ' RETURNS:  true if values are valid, false if not
    '
    ' Comments: Like all other indicator calculations, the return values must use the full data set.  Any
    '           warmup values must be filles in with values or the size of the array must be truncated at on the
    '           left, never on the right.
    '***************************************************************************
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByRef afLongIndicator() As Single, _
                              ByRef afShortIndicator() As Single, _
                              ByRef bSeperateArrays As Boolean) As Boolean
        ' Same normalisation as Plot, but returns the clamped values instead of colours. Keep the
        ' two loops in step.
        Dim lRecNum As Integer          'General loop counter
        Dim afStrength() As Single      'Strength of the volume move
        Dim afValue() As Single         'Second output of the strength calculation


        ReDim afStrength(oDP.NumRec - 1)
        ReDim afValue(oDP.NumRec - 1)

        'Calculate the Strength of the volume move
        If Not GetStrength(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), afStrength, afValue) Then
            'Error getting data
            Return False
        End If

        'Normalize the strengths
        For lRecNum = CInt(ParameterValue(0)) To oDP.NumRec - 1
            ' Normalised in place. afStrength is local and is handed out below.
            afStrength(lRecNum) = afStrength(lRecNum) / ParameterValue(2)

            If afStrength(lRecNum) > 1 Then
                afStrength(lRecNum) = 1
            ElseIf afStrength(lRecNum) < -1 Then
                afStrength(lRecNum) = -1
            End If
        Next

        'Save the normalized strengths as the volume heats
        afLongIndicator = afStrength
        ' Both outputs refer to the same array object, so a change through one shows through the
        ' other.
        afShortIndicator = afStrength

        'This value is always the same
        bSeperateArrays = False

        ' Records before ParameterValue(0) are returned as left by GetStrength, without
        ' normalising or clamping.
        Return True

    End Function

    '***************************************************************************
    ' PURPOSE: Does the indicator support timeframes that are different from the database data?
    '
    ' PARAMETERS:  None.
    '
    ' RETURNS:   Boolean - True = supported; False = no support
    '
    ' Comments:
    '
    ' Modifications:
    ' 06/15/09   Created
    '***************************************************************************
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            ' Reports no support for timeframes other than the database data.
            Return False
        End Get
    End Property

    '****************************************************************************
    'Purpose: Calculates the color to represent the heat found in the volume
    '
    'Parameters: fStrength - the strength of the heat expressed as a percentage
    '
    'Returns: The color the represent the volume
    '
    'Comments:
    '
    'Revisions:
    '6/5/09 - Created
    '
    '*****************************************************************************
    Public Function GetColor(ByVal fStrength As Single) As Integer
        ' Example with parameter 3 at 100. Strength 0.5 gives (50, 178, 50), 1 gives pure green
        ' (0, 255, 0), and -1 gives pure blue (0, 0, 255).
        Dim clrColor As Color               'The color to return as an int

        ' Zero takes the Else branch and gives (p, p, p), the same grey the positive branch would
        ' give at zero, so the colour is continuous.
        If fStrength > 0 Then
            'Strength is positive - We want to fade to green
            clrColor = Color.FromArgb(255, CInt(ParameterValue(3) * (1 - fStrength)), CInt(fStrength * (255 - ParameterValue(3)) + ParameterValue(3)), CInt(ParameterValue(3) * (1 - fStrength)))
        Else
            'Strength is negative - we want to fade to blue
            clrColor = Color.FromArgb(255, CInt(ParameterValue(3) * (fStrength + 1)), CInt(ParameterValue(3) * (fStrength + 1)), CInt((ParameterValue(3) - 255) * fStrength + ParameterValue(3)))
        End If

        ' Alpha is always 255. The histogram call takes colours as ARGB integers.
        Return clrColor.ToArgb()

    End Function
End Class
