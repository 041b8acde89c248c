Option Strict On

Imports System.Drawing
Imports CallaRo
Imports GartaRa
Imports ElbeLor.modTLBSystemUtils

''' <summary>
''' Bear power trendline-break system. The indicator is computed from lows and closes, and
''' trendline breaks on it give raw signals. Those signals are filtered against the short-above
''' and long-below levels before being recorded.
''' </summary>
Public Class CSystemBEARTLB
  Inherits CallaRo.CSystemBase

  ''' <summary>
  ''' Index of the first system parameter. System parameters follow the indicator and trendline
  ''' parameters, so with 1 indicator, 4 trendline and 2 system parameters this is 7 - 2 = 5.
  ''' </summary>
  Private mnSystemParms As Integer
  ''' <summary>
  ''' Index of the first system line, derived the same way from the line totals.
  ''' </summary>
  Private mnSystemLines As Integer

  Private mnNumSystemParms As Integer       'number of parameters used by system
  Private mnNumSystemLines As Integer       'number of lines used by system

  '****************************************************
  '   Type your variable definitions inside this box
  '

  '  TLB SYSTEM DEFAULTS
  '  
  Private Const mfLOWEST_VALUE As Single = -2.0# 'lowest value a parameter can take on
  ''' <summary>
  ''' Passed to FilterSignals as the center level in both CreateSignals and CreatePlot, so both
  ''' passes filter against the same center.
  ''' </summary>
  Private Const mfCENTER_VALUE As Single = 0.0#       'center value for parameter
  Private Const mfHIGHEST_VALUE As Single = 2.0#    'highest value a parameter can take on
  Private Const mfINCREMENT_VALUE As Single = 1.0#         'change in value of parameter as it
  'is incremented

  Private Const mfSHORT_ABOVE As Single = 0.0#         'short signals start above this reading
  ''' <summary>
  ''' Both thresholds default to the center value of zero.
  ''' </summary>
  Private Const mfLONG_BELOW As Single = 0.0#         'long signals start below this reading

  '
  '***************************************************

  'Indicator parameter array
  Private moInd As New CBearPower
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

    ' Both loaders run before the slot 0 to 2 assignments that follow, so those assignments
    ' replace the loaded values. If nTotalParms is below 3, they throw IndexOutOfRangeException.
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
    fParamIncrements(0) = 1 'user MUST be able to change HIGH Value
    fParamIncrements(1) = 1 'user MUST be able to change HIGH Value
    fParamIncrements(2) = 1 'user MUST be able to change HIGH Value

    'HIGH Value - STOP
    fParamHighs(0) = 100 'user MUST be able to change HIGH Value
    fParamHighs(1) = 100 'user MUST be able to change HIGH Value
    fParamHighs(2) = 100 'user MUST be able to change HIGH Value

    'Number of decimal places
    fParamOptDefaults(0) = 4 'Number of Decimal Places
    fParamOptDefaults(1) = 4 'Number of Decimal Places
    fParamOptDefaults(2) = 4 'Number of Decimal Places


    '   define system description as follows:
    '       sSysCode - DO NOT INDICATE TRENDLINE PARAMETERS IN CODE
    '       sSysType - DO   INDICATE TRENDLINE PARAMETERS IN CODE
    '       sSysLongDesc -   INDICATE TRENDLINE PARAMETERS IN DESCRIPTION


    Call InitializeDescription(
      moInd.Name & "-" & moTrendlines.Name,        'give it a system code
      "BEAR-TLB",                   'give it a system type
      CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description)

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
  ''' Signal pass. The plot object is Nothing and bPlot is False, so RunSignals gets nothing to
  ''' draw on.
  ''' </summary>
  Public Overrides Sub CreateSignals(
    ByVal nStartRec As Integer,
    ByVal nEndRec As Integer,
    ByVal oDP As CNSDPBase,
    ByVal oSignals As CSignalsBase,
    ByVal oIndicators As CIndicatorLibBase)

    'THIS CODE WILL STAY LOCKED FOLKS
    Dim afInd() As Single = Nothing
    Dim anBuySell() As CPatternBase.TypePatternResult = Nothing
    Dim fShortAbove As Single
    Dim fLongBelow As Single
    Dim bOverboughtLimit As Boolean = True
    Dim nAverageParameter As Integer
    Dim moPlot As CSystemPlotBase = Nothing   'plot channel
    Dim bPlot As Boolean = False

    ' Runs before moInd.ParameterValue(0) is read below, so that read sees whatever this call
    ' writes to the indicator.
    Call WriteParametersBack(Me, moInd, moTrendlines)

    ' CInt rounds to the nearest integer with ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
    nAverageParameter = CInt(moInd.ParameterValue(0))

    fShortAbove = Me.ParameterValue(mnSystemParms + 0)
    fLongBelow = Me.ParameterValue(mnSystemParms + 1)

    'calculate raw indicator
    'THIS SHOULD ALREADY BE WORKING
    If oIndicators.indBearPower(0, oDP.NumRec, oDP.ArrLow, oDP.ArrClose, nAverageParameter, afInd) Then


      ' Reached only when indBearPower returns True. Otherwise no signals are recorded in this
      ' pass.
      anBuySell = RunSignals(
        nStartRec,
        nEndRec,
        oDP,
        oSignals,
        oIndicators,
        moPlot,
        bPlot,
        moTrendlines,
        moInd,
        afInd)

      ' Takes the raw trendline results and returns a filtered array that replaces anBuySell, so
      ' RecordSignals only sees the filtered signals.
      anBuySell = FilterSignals(
        nStartRec,
        nEndRec,
        fShortAbove,
        fLongBelow,
        mfCENTER_VALUE,
        bOverboughtLimit,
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

    Dim nStartRec As Integer = 0
    Dim nEndRec As Integer = oDP.NumRec - 1
    Dim bOverboughtLimit As Boolean = True
    Dim bPlot As Boolean = True

    Call WriteParametersBack(Me, moInd, moTrendlines)
    ' Lines are written back only in the plot pass; CreateSignals does not call this.
    Call WriteLinesBack(Me, moInd, moTrendlines)

    Dim fShortAbove As Single
    Dim fLongBelow As Single
    Dim pfInd() As Single = Nothing
    Dim pfSignalLine() As Single
    Dim pfSignalLine2() As Single
    Dim pnBuySell() As CPatternBase.TypePatternResult
    Dim nAverageParameter As Integer

    nAverageParameter = CInt(moInd.ParameterValue(0))

    fShortAbove = Me.ParameterValue(mnSystemParms + 0)
    fLongBelow = Me.ParameterValue(mnSystemParms + 1)

    ' Exits without drawing unless the period lies between 1 and NumRec. With 50 records, a
    ' period of 60 draws nothing.
    If (moInd.ParameterValue(0) <= 0) Or (moInd.ParameterValue(0) > oDP.NumRec) Then

      Exit Sub
    End If

    If oDP.NumRec <= 0 Then Exit Sub

    '
    'THIS IS WHAT WORKS AND SHOULD BE LEFT ALONE
    'BOTH bPLot and bPlotSignal lines are set to TRUE by default

    If oIndicators.indBearPower(0, oDP.NumRec, oDP.ArrLow, oDP.ArrClose, nAverageParameter, pfInd) Then

      ' Arrays are reference types, so pfSignalLine, pfSignalLine2 and pfInd all refer to the
      ' same array. No copy is made.
      pfSignalLine = pfInd
      pfSignalLine2 = pfInd

      ' Same pipeline as CreateSignals, but RunSignals receives oPlot with bPlot True.
      pnBuySell = RunSignals(
        nStartRec,
        nEndRec,
        oDP,
        oSignals,
        oIndicators,
        oPlot,
        bPlot,
        moTrendlines,
        moInd,
        pfInd)

      pnBuySell = FilterSignals(
        nStartRec,
        nEndRec,
        fShortAbove,
        fLongBelow,
        mfCENTER_VALUE,
        bOverboughtLimit,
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

      'this plots the Indicator itself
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
        pfSignalLine,
        pfSignalLine2,
        False)

    End If

  End Sub
End Class
