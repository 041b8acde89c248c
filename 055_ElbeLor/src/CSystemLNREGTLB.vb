Option Strict On

Imports System.Drawing
Imports CallaRo
Imports GartaRa
Imports ElbeLor.modTLBSystemUtils

''' <summary>
''' Linear regression curve trendline-break system computed on closes only. Raw signals are
''' filtered by slope through FilterSignalsBySlope instead of by level.
''' </summary>
Public Class CSystemLNREGTLB
  Inherits CallaRo.CSystemBase

  ''' <summary>
  ''' Index of the first system parameter. CreateSignals and CreatePlot do not read this field;
  ''' they recompute the same index from moInd.NumParameters + moTrendlines.NumUserParms.
  ''' </summary>
  Private mnSystemParms As Integer
  Private mnSystemLines As Integer

  Private mnNumSystemParms As Integer       'number of parameters used by system
  Private mnNumSystemLines As Integer       'number of lines used by system

  '****************************************************
  '   Type your variable definitions inside this box
  '

  '  TLB SYSTEM DEFAULTS
  '  
  Private Const mfCENTER_VALUE As Single = 0.0#       'center value for parameter
  Private Const mfLOWEST_VALUE As Single = -5.0#     'lowest value a parameter can take on
  Private Const mfHIGHEST_VALUE As Single = 5.0#    'highest value a parameter can take on
  Private Const mfINCREMENT_VALUE As Single = 1.0#         'change in value of parameter as it
  'is incremented

  Private Const mfSHORT_ABOVE As Single = 0.0#         'short signals start above this reading
  Private Const mfLONG_BELOW As Single = 0.0#         'long signals start below this reading

  '
  '***************************************************

  'Indicator parameter array
  Private moInd As New CLinearRegressionCurve
  ''' <summary>
  ''' This one trendline object is shared by signal creation and plotting. Its user parameters are
  ''' counted into the system's parameter list.
  ''' </summary>
  Private moTrendlines As New CPatternTrendlines

  ''' <summary>
  ''' Builds one flat parameter list and one line list from the indicator, trendline and system
  ''' parts. PrepTLBParms comes first because the system counts it is given are used right after
  ''' to size the arrays.
  ''' </summary>
  Public Sub New()
    Dim udtParameters As structParms
    Dim udtLines As structLines

    Call PrepTLBParms(
      mfCENTER_VALUE,
      mfLOWEST_VALUE,
      mfHIGHEST_VALUE,
      mfINCREMENT_VALUE,
      mfSHORT_ABOVE,
      mfLONG_BELOW,
      mnNumSystemParms,
      mnNumSystemLines,
      udtParameters,
      udtLines)

    ' Runs before NumUserParms is read below, so the array sizes see the trendline parameters as
    ' they stand after this call.
    Call OverrideEditableParameters(moTrendlines)

    ' With 1 indicator, 4 trendline and 2 system parameters this gives 7 slots, indexed 0 to 6.
    Dim nTotalParms As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms   'total number of parameters used by system
    'initialize all arrays with number of parameters
    '
    Dim sParamLabels(0 To nTotalParms - 1) As String
    Dim udtParamTypes(0 To nTotalParms - 1) As enuParamType
    Dim fParamDefaults(0 To nTotalParms - 1) As Single
    Dim fParamIncrements(0 To nTotalParms - 1) As Single
    Dim fParamHighs(0 To nTotalParms - 1) As Single
    Dim bParamLogIncrement(0 To nTotalParms - 1) As Boolean
    Dim bParamDoOptimize(0 To nTotalParms - 1) As Boolean
    Dim fParamOptDefaults(0 To nTotalParms - 1) As Single
    Dim sParamOptionStrings(0 To nTotalParms - 1)() As String                'used to store option strings
    Dim nParamOptionValues(0 To nTotalParms - 1)() As Integer                'used to store option values
    Dim nParamOptionDefaults(0 To nTotalParms - 1) As Integer                'used to store index of default optioninitialize all arrays with number of lines
    '
    Dim nTotalLines As Integer = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines    'define total number of lines
    Dim sLineDescriptions(0 To nTotalLines - 1) As String                   'stores line descriptions
    Dim manLineColor(0 To nTotalLines - 1) As Color                         'stores color values for each line
    Dim manLineStyle(0 To nTotalLines - 1) As enuLineStyle                  'stores line styles

    ' The system parameters are the last mnNumSystemParms slots. Short-above is read at this
    ' index and long-below at the next.
    mnSystemParms = nTotalParms - mnNumSystemParms
    mnSystemLines = nTotalLines - mnNumSystemLines

    Call LoadParameters(
      moInd,
      moTrendlines,
      nTotalParms,
      sParamLabels,
      udtParamTypes,
      fParamDefaults,
      fParamIncrements,
      fParamHighs,
      bParamDoOptimize,
      bParamLogIncrement,
      fParamOptDefaults,
      sParamOptionStrings,
      nParamOptionValues,
      nParamOptionDefaults,
      udtParameters)

    ' Both loaders run before the slot 0 to 4 assignments that follow, so those assignments
    ' replace the loaded defaults, increments, highs, log flags and option defaults. If
    ' nTotalParms is below 5, they throw IndexOutOfRangeException.
    Call LoadLines(
      moInd,
      moTrendlines,
      nTotalLines,
      sLineDescriptions,
      manLineColor,
      manLineStyle,
      udtLines)

    'MEH VALUES
    'HIGH Value - START
    fParamIncrements(0) = 6 'user MUST be able to change HIGH Value
    fParamIncrements(1) = 1 'user MUST be able to change HIGH Value
    fParamIncrements(2) = 2 'user MUST be able to change HIGH Value
    fParamIncrements(3) = 0 'user MUST be able to change HIGH Value
    fParamIncrements(4) = -1 'user MUST be able to change HIGH Value

    'HIGH Value - STOP
    fParamHighs(0) = 38 'user MUST be able to change HIGH Value
    fParamHighs(1) = 7 'user MUST be able to change HIGH Value
    fParamHighs(2) = 4 'user MUST be able to change HIGH Value
    fParamHighs(3) = 1 'user MUST be able to change HIGH Value
    fParamHighs(4) = 0 'user MUST be able to change HIGH Value

    'LOW Value - START
    fParamDefaults(0) = 20
    ' Each default stays at or below its high: 20 <= 38, 7 <= 7, 2 <= 4, 0 <= 1 and 0 <= 0.
    fParamDefaults(1) = 7
    fParamDefaults(2) = 2
    fParamDefaults(3) = 0
    fParamDefaults(4) = 0

    bParamLogIncrement(0) = True
    bParamLogIncrement(1) = False
    bParamLogIncrement(2) = False
    bParamLogIncrement(3) = False
    bParamLogIncrement(4) = False

    'Number of decimal places
    fParamOptDefaults(0) = 4 'Number of Decimal Places
    fParamOptDefaults(1) = 1 'Number of Decimal Places
    fParamOptDefaults(2) = 1 'Number of Decimal Places
    fParamOptDefaults(3) = 0.05F
    fParamOptDefaults(4) = 0.05F


    '   define system description as follows:
    '       sSysCode - DO NOT INDICATE TRENDLINE PARAMETERS IN CODE
    '       sSysType - DO   INDICATE TRENDLINE PARAMETERS IN CODE
    '       sSysLongDesc -   INDICATE TRENDLINE PARAMETERS IN DESCRIPTION


    Call InitializeDescription(
      "LNREG-" & moTrendlines.Name,        'give it a system code
      "LNREG-TLB",                   'give it a system type
      "Linear Regression Curve - " & moTrendlines.Description)

    'currently just transferring the parameters from the old style to the new style.
    Call InitializeParameters(
      nTotalParms,
      sParamLabels,
      udtParamTypes,
      fParamDefaults)

    '   Initialize system display settings
    '   all lines must deal with data in the same units (ie all bounded or all prices, etc)
    Call InitializeDisplaySettings(
      nTotalLines,                   'declare number of lines to be used by system
      sLineDescriptions,             'declare line descriptions
      manLineColor,                   'declare default color for each line
      manLineStyle,                   'declare default line style
      Nothing)                  'declare draw order for each line

    ' This call and InitializeOptimization receive the same increment and high arrays, so the
    ' display steps and the optimization steps match.
    Call InitializeParameterDisplaySettings(
      fParamIncrements,            'declare the increments each parameter may take on
      fParamHighs,                  'declare highest value parameter should optimize to
      bParamDoOptimize,            'declare whether to optimize parameter in system
      nParamOptionDefaults,        'declare the default selection from the list of option strings
      nParamOptionValues,          'Make the array of option values visible externally
      sParamOptionStrings)          'specify the list if available options for each parameter

    Call InitializeOptimization(
      fParamIncrements,            'declare the amount to increment values during optimization
      fParamHighs,                  'declare the maximum value to increment a parameter to during optimization
      fParamOptDefaults,           'SSCORREL Decimal places  fParamOptDefaults is ParamOptionDefault
      bParamLogIncrement)          'declare the increment as logarithmic vs linear

  End Sub

  ''' <summary>
  ''' Signal pass. RunSignals gets Nothing and False, so nothing is drawn.
  ''' </summary>
  Public Overrides Sub CreateSignals(
    ByVal nStartRec As Integer,
    ByVal nEndRec As Integer,
    ByVal oDP As CNSDPBase,
    ByVal oSignals As CSignalsBase,
    ByVal oIndicators As CIndicatorLibBase)

    Dim afInd() As Single = Nothing
    Dim anBuySell() As CPatternBase.TypePatternResult = Nothing
    Dim fShortAbove As Single
    Dim fLongBelow As Single
    Dim nAverageParameter As Integer

    ' Runs before moInd.ParameterValue(0) is read below, so that read sees whatever this call
    ' writes to the indicator.
    Call WriteParametersBack(Me, moInd, moTrendlines)

    ' CInt rounds to the nearest integer with ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
    nAverageParameter = CInt(moInd.ParameterValue(0))

    ' This index equals mnSystemParms as long as the indicator and trendline counts have not
    ' changed since construction.
    fShortAbove = Me.ParameterValue((moInd.NumParameters + moTrendlines.NumUserParms) + 0)
    fLongBelow = Me.ParameterValue((moInd.NumParameters + moTrendlines.NumUserParms) + 1)

    'calculate raw indicator
    If oIndicators.indLinearRegressionCurve(0, oDP.NumRec, oDP.ArrClose, nAverageParameter, afInd) Then


      ' Reached only when indLinearRegressionCurve returns True. Otherwise no signals are
      ' recorded in this pass.
      anBuySell = RunSignals(
        nStartRec,
        nEndRec,
        oDP,
        oSignals,
        oIndicators,
        Nothing,
        False,
        moTrendlines,
        moInd,
        afInd)


      ' Unlike the level filter, this one also takes oIndicators. Its result replaces anBuySell,
      ' so RecordSignals only sees the filtered signals.
      anBuySell = FilterSignalsBySlope(
        nStartRec,
        nEndRec,
        fShortAbove,
        fLongBelow,
        fShortAbove,
        oIndicators,
        oDP,
        afInd,
        anBuySell)

      Call RecordSignals(
        anBuySell,
        oDP,
        oSignals,
        afInd)
    End If
  End Sub

  ''' <summary>
  ''' Plot pass over every record, 0 to NumRec - 1. It reruns the signal pipeline with a plot
  ''' target, then draws the indicator and the signals.
  ''' </summary>
  Public Overrides Sub CreatePlot(
    ByVal oDP As CNSDPBase,
    ByVal oSignals As CSignalsBase,
    ByVal oIndicators As CIndicatorLibBase,
    ByVal oPlot As CSystemPlotBase)

    Call WriteParametersBack(Me, moInd, moTrendlines)
    ' Lines are written back only in the plot pass; CreateSignals does not call this.
    Call WriteLinesBack(Me, moInd, moTrendlines)


    Dim fShortAbove As Single
    Dim fLongBelow As Single
    Dim nAverageParameter As Integer
    Dim pfInd() As Single = Nothing
    Dim pnBuySell() As CPatternBase.TypePatternResult

    nAverageParameter = CInt(moInd.ParameterValue(0))

    fShortAbove = Me.ParameterValue((moInd.NumParameters + moTrendlines.NumUserParms) + 0)
    fLongBelow = Me.ParameterValue((moInd.NumParameters + moTrendlines.NumUserParms) + 1)

    ' Exits without drawing unless the period lies between 1 and NumRec. With 50 records, a
    ' period of 60 draws nothing.
    If (moInd.ParameterValue(0) <= 0) Or (moInd.ParameterValue(0) > oDP.NumRec) Then
      Exit Sub
    End If

    If oDP.NumRec <= 0 Then Exit Sub

    If oIndicators.indLinearRegressionCurve(0, oDP.NumRec, oDP.ArrClose, nAverageParameter, pfInd) Then

      ' Same pipeline as CreateSignals, but RunSignals receives oPlot with True so it has a
      ' target to draw on.
      pnBuySell = RunSignals(
        0,
        oDP.NumRec - 1,
        oDP,
        oSignals,
        oIndicators,
        oPlot,
        True,
        moTrendlines,
        moInd,
        pfInd)

      pnBuySell = FilterSignalsBySlope(
        0,
        oDP.NumRec - 1,
        fShortAbove,
        fLongBelow,
        fShortAbove,
        oIndicators,
        oDP,
        pfInd,
        pnBuySell)

      ' Signals are recorded before either plot call, so the drawing shows the filtered set.
      ' DirectCast below throws InvalidCastException if oPlot is not a CSystemPlotExBase.
      Call RecordSignals(
        pnBuySell,
        oDP,
        oSignals,
        pfInd)

      'this plots the indicator itself
      Call moInd.Plot(oDP, oIndicators, DirectCast(oPlot, CSystemPlotExBase), Nothing)

      'this plots the trendline signals
      Call PlotSignals(
        pnBuySell,
        oDP,
        oSignals,
        oIndicators,
        oPlot,
        True,
        moTrendlines,
        moInd,
        pfInd,
        Nothing,
        Nothing,
        True)
    End If
  End Sub

End Class
