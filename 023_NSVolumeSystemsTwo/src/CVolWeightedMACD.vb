Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Short VWMA of the close minus long VWMA of the close. It is registered as an oscillator so it
''' gets its own pane.
''' </summary>
Public Class CVolWeightedMACD
    Inherits CIndicatorBase

    '******************************************************************************
    'Not normalized and not truncated - very similar to the remade MACD
    ' indicator as an oscillator except that this uses volume weighted MA instead of EMA
    '
    'Comments - This needs to be an oscillator.  If it is a study, than when indicators
    '           like this and the price are plotted on the PMS, then the indicator is
    '           very difficult to see.  Setting the indicator to be Ristricted makes the
    '           chart easier to view.
    '
    '******************************************************************************


    Public Sub New()
        ' Defaults are 14 short and 21 long periods.
        Const sFAMILY = "Volume Weighted MACD"
        Dim sLineLabels() As String = {sFAMILY}
        Dim anLineColors() As Color = {Color.Orange}
        ' One line, whose style is left at the enum's default value.
        Dim anLineStyles(0) As enuLineStyle
        Dim anLineWidths() As Short = {1}
        Dim sParamNames() As String = {"Short Periods", "Long Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Int, enuParamType.Int}
        Dim afDefaultParamValues() As Single = {14, 21}
        Dim afDefaultWFStart() As Single = {1, 2}
        Dim afDefaultWFEnd() As Single = {250, 250}
        Dim afDefaultWFInc() As Single = {1, 2}
        Dim afDefaultMCLowerValue() As Single = {250, 250}
        Dim afDefaultMCUpperValue() As Single = {10, 10}
        ' Dim (1) gives two elements. Both default to False, so Monte Carlo is off for both
        ' parameters.
        Dim abMCEnabled(1) As Boolean

        ' Use the same array for long and short entries
        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.Oscillator)

        ' Set the description of the indicator
        InitializeDescription(sFAMILY, "VWMACD", sFAMILY)

        ' Initialize the Display Settings
        InitializeDisplaySettings(sLineLabels.Length, sLineLabels, anLineColors, _
                                  anLineStyles, anLineWidths)

        ' Initialize parameter info
        InitializeParameters(sParamNames.Length, sParamNames, _
                             aenuParamTypes, afDefaultParamValues)

        ' Initialize Parameter's display settings
        InitializeParameterDisplaySettings(afDefaultWFStart, afDefaultWFEnd)

        ' Initialize optimization values
        InitializeOptimization(afDefaultWFInc, _
             afDefaultMCLowerValue, afDefaultMCUpperValue, abMCEnabled)
    End Sub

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
    ' 11/07/06    Created
    '**********************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Rules are that both periods are at least 1 and Short is strictly less than Long. The
        ' first failing rule sets the message.
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Short Periods must be a positive number."
            Return False

        ElseIf ParameterValue(1) < 1 Then
            sErrorDescription = "Long Periods must be a positive number."
            Return False

        ElseIf ParameterValue(0) >= ParameterValue(1) Then
            sErrorDescription = "Long Periods must be greater than Short Periods."
            Return False

        End If

        Return True
    End Function

    '***************************************************************************
    ' PURPOSE:  Generates values to plot the indicator and display them
    '           on the Power Manager chart
    '***************************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)

        Dim afVWMACD() As Single        ' values calculated
        Dim afShortVWMACD() As Single   ' values calculated for short entries
        Dim afPlusVWMACD() As Single          ' Up values  (VWMACD  > 0)
        Dim afMinusVWMACD() As Single         ' down values (VWMACD < 0)
        Dim bLngValid As Boolean         ' for use with GetEntryFilterData
        Dim lRecNum As Integer          ' loop counter

        ReDim afVWMACD(oDP.NumRec - 1)
        ReDim afShortVWMACD(oDP.NumRec - 1)
        ReDim afPlusVWMACD(oDP.NumRec - 1)
        ReDim afMinusVWMACD(oDP.NumRec - 1)

        ' The separate-arrays flag is not used. Only the first output is read below.
        If Not GetEntryFilterData(oDP, oIndicators, afVWMACD, afShortVWMACD, _
                                  bLngValid) Then
            Exit Sub
        End If

        For lRecNum = 0 To oDP.NumRec - 1
            ' Splits each value into a non-negative and a non-positive part used as scale bounds.
            ' A value of -3 gives plus 0 and minus -3, so the scale always includes 0.
            afPlusVWMACD(lRecNum) = Math.Max(0, afVWMACD(lRecNum))
            afMinusVWMACD(lRecNum) = Math.Min(0, afVWMACD(lRecNum))
        Next

        ' plot the line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afVWMACD, Me.ArrLineColor(0), _
                                Me.ArrLineStyle(0), Me.ArrLineWidth(0), _
                                afMinusVWMACD, afPlusVWMACD)

        ' set scale
        oPlot.PlotFullScaleAuto(afMinusVWMACD, afPlusVWMACD)

    End Sub


    '***************************************************************************
    ' PURPOSE:  Calculates the values used for indicator buy/sell signals
    '    and validates the entry filter
    '***************************************************************************
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByRef afLongIndicator() As Single, _
                              ByRef afShortIndicator() As Single, _
                              ByRef bSeperateArrays As Boolean) As Boolean
        Dim afEMAShort() As Single      ' Short EMA calculated
        Dim afEMALong() As Single       ' Long EMA calculated
        Dim lRecNum As Integer          ' Loop counter
        Dim oEMA As CIndicatorBase      ' Volume weighted MA for short or long calculation
        Dim bLngValid As Boolean        ' used for GetEntryFilterData

        ReDim afEMAShort(oDP.NumRec - 1)
        ReDim afEMALong(oDP.NumRec - 1)

        ' One VWMA object computes both averages. Only its Periods parameter changes between
        ' calls.
        oEMA = New CVolWeightedMA

        ' Short MA
        oEMA.ParameterValue(0) = ParameterValue(0)
        ' CVolWeightedMA ReDims the array it is given, so the short and long results never share
        ' storage even though the same object is reused.
        If Not oEMA.GetEntryFilterData(oDP, oIndicators, afEMAShort, afEMAShort, _
                bLngValid) Then
            Return False
        End If

        ' Long MA
        oEMA.ParameterValue(0) = ParameterValue(1)

        If Not oEMA.GetEntryFilterData(oDP, oIndicators, afEMALong, afEMALong, _
            bLngValid) Then
            Return False
        End If

        ' Fresh arrays are made here, so the two outputs are separate arrays holding equal values.
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)


        ' ---------------------------------------------
        ' calculate difference between short and long
        ' ----------------------------------------------
        For lRecNum = 0 To oDP.NumRec - 1
            ' A short VWMA of 105.2 and a long VWMA of 103.7 give 1.5. Positive means the short
            ' average is above the long.
            afLongIndicator(lRecNum) = afEMAShort(lRecNum) - afEMALong(lRecNum)
            afShortIndicator(lRecNum) = afLongIndicator(lRecNum)
        Next

        bSeperateArrays = False
        Return True
    End Function

End Class
