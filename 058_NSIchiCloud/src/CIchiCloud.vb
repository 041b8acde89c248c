' Computes the two leading spans of an Ichimoku-style cloud from the high and low arrays and plots
' them shifted forward. GetEntryFilterData creates its own CConversionLine and CBaseLine, sets
' their periods from this indicator's parameters, and averages their midpoint outputs into span A.
' It then reruns the same CBaseLine with the span B period to get span B. Both spans are written
' Lead Shift slots later than the bar they come from. Plot calls GetEntryFilterData and draws both
' arrays over that shifted range.
Option Strict On

Imports System.Math
Imports CallaRo

''' <remarks>This indicator generates a long filter (Long Entry Code Compiled) as well as a short filter (Short Entry Code Compiled)</remarks>
Public Class CIchiCloud
    Inherits CIndicatorBase

    ''' <summary>
    ''' The cloud's two leading spans, named and with the four parameters that ValidParameters and
    ''' the language's LeadingSpanA/LeadingSpanB ("Ichi Cloud") give it.
    ''' </summary>
    Public Sub New()
        ' Parameter order matters: ParameterValue(0) to (3) are read by index below as conversion
        ' periods, base periods, span B periods and lead shift.
        Dim asLineName() As String = {"Span A", "Span B"}
        Dim acolLine() As Color = {Color.Green, Color.Red}
        Dim aenuLineStyle(0 To 1) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1}
        Dim asParamName() As String = {"Conversion Periods", "Base Periods", "Span B Periods", "Lead Shift"}
        Dim aenuParamType() As enuParamType = {enuParamType.ntInt, enuParamType.ntInt, enuParamType.ntInt, enuParamType.ntInt}
        Dim afParamDefault() As Single = {9, 26, 52, 26}
        Dim afParamMin() As Single = {1, 2, 2, 0}
        Dim afParamMax() As Single = {100, 100, 200, 100}
        Dim afParamIncrement() As Single = {1, 1, 1, 1}
        Dim afOptimizationMax() As Single = {100, 100, 200, 100}
        Dim afOptimizationIncrement() As Single = {1, 1, 1, 1}
        Dim abOptimize(0 To 3) As Boolean

        InitializeIndicator(enuIndicatorType.ntTrendOverlay)
        InitializeDescription("Ichi Cloud", "IC", "Ichi Cloud")
        InitializeDisplaySettings(2, asLineName, acolLine, aenuLineStyle, anLineWidth)
        InitializeParameters(4, asParamName, aenuParamType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax)
        InitializeOptimization(afParamIncrement, afOptimizationMax, afOptimizationIncrement, abOptimize)
    End Sub

    ''' <summary>
    ''' Checks run in parameter order and stop at the first failure, so only one error description
    ''' is returned. The conversion periods may be 1, while the other period counts need at least 2
    ''' and the shift may be 0.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Check for invalid parameter values
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Invalid Conversion Periods."
            Return False
        ElseIf ParameterValue(1) < 2 Then
            sErrorDescription = "Invalid Base Periods."
            Return False
        ElseIf ParameterValue(2) < 2 Then
            sErrorDescription = "Invalid Span B Periods."
            Return False
        ElseIf ParameterValue(3) < 0 Then
            sErrorDescription = "Invalid Lead Shift."
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim nLeadPeriods As Integer = CInt(ParameterValue(3))
        Dim fLongEntryFilter() As Single
        Dim fShortEntryFilter() As Single
        Dim bSeperateArrays As Boolean

        'instantiate the indicator values
        ReDim fLongEntryFilter(0 To oDP.NumRec - 1)
        ReDim fShortEntryFilter(0 To oDP.NumRec - 1)

        'get the indicator values
        If Not GetEntryFilterData(oDP, oIndicators, fLongEntryFilter, fShortEntryFilter, bSeperateArrays) Then Exit Sub

        'plot the indicator values
        oPlot.PlotPriceIndicator(nLeadPeriods, oDP.NumRec - 1 + nLeadPeriods, fLongEntryFilter, manLineColor(0), manLineStyle(0), manLineWidth(0))
        ' Both spans use the same start and end indices, offset by the lead shift, which matches
        ' the longer arrays that GetEntryFilterData returns.
        oPlot.PlotPriceIndicator(nLeadPeriods, oDP.NumRec - 1 + nLeadPeriods, fShortEntryFilter, manLineColor(1), manLineStyle(1), manLineWidth(1))
    End Sub

    ''' <summary>
    ''' Returns false as soon as any nested highest-high or lowest-low call fails. On success the
    ''' long array holds span A and the short array holds span B, and bSeperateArrays is true
    ''' because the two arrays differ.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nLocalIndex As Integer
        Dim oConversionLine As New CConversionLine
        Dim oBaseLine As New CBaseLine
        Dim nLeadPeriods As Integer = CInt(ParameterValue(3))
        Dim fConversionLine() As Single
        Dim fBaseLine() As Single

        ' CInt rounds the Single parameter values before they become the nested indicators' period
        ' counts.
        oConversionLine.ParameterValue(0) = CInt(ParameterValue(0))
        oBaseLine.ParameterValue(0) = CInt(ParameterValue(1))

        ReDim fConversionLine(0 To oDP.NumRec - 1)
        ReDim fBaseLine(0 To oDP.NumRec - 1)
        ' With NumRec = 100 and a lead shift of 26, both arrays run from 0 to 125. Slots 0 to 25
        ' are left at zero, slot 26 holds bar 0's value, and slot 125 holds bar 99's value.
        ReDim afLongIndicator(0 To oDP.NumRec - 1 + nLeadPeriods)
        ReDim afShortIndicator(0 To oDP.NumRec - 1 + nLeadPeriods)

        'get the conversion line values
        If Not oConversionLine.GetEntryFilterData(oDP, oIndicators, fConversionLine, fConversionLine, bSeperateArrays) Then Return False

        'get the base line values
        If Not oBaseLine.GetEntryFilterData(oDP, oIndicators, fBaseLine, fBaseLine, bSeperateArrays) Then Return False

        'get the average of the conversion and base
        For nLocalIndex = nLeadPeriods To oDP.NumRec - 1 + nLeadPeriods
            ' The same array is passed as both outputs of each nested call, and both hold
            ' identical values afterwards, so either can be read here.
            afLongIndicator(nLocalIndex) = (fConversionLine(nLocalIndex - nLeadPeriods) + fBaseLine(nLocalIndex - nLeadPeriods)) / 2
        Next nLocalIndex

        'get spanB values
        oBaseLine.ParameterValue(0) = CInt(ParameterValue(2))
        ' This call overwrites fBaseLine in place, so the span A loop above has to finish first.
        If Not oBaseLine.GetEntryFilterData(oDP, oIndicators, fBaseLine, fBaseLine, bSeperateArrays) Then Return False

        'shift the span B values forward into the short array
        For nLocalIndex = nLeadPeriods To oDP.NumRec - 1 + nLeadPeriods
            ' Span B is the high-low midpoint over the span B period, shifted by the same lead as
            ' span A.
            afShortIndicator(nLocalIndex) = fBaseLine(nLocalIndex - nLeadPeriods)
        Next nLocalIndex

        'Turn on the seperate arrays flag
        bSeperateArrays = True

        'indicate success
        Return True
    End Function

End Class
