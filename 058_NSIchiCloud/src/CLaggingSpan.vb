Option Strict On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Ichi Lagging Span
''' </summary>
''' <remarks>This indicator generates a long filter (Long Entry Code Compiled) as well as a short filter (Short Entry Code Compiled)</remarks>
Public Class CLaggingSpan
    Inherits CIndicatorBase
#Region "Constructor"
    ''' <summary>
    ''' Instantiates the class with the appropriate information
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Ichi Lagging Span"

        Dim asLineName() As String = _
            {"Lagging Span"}

        Dim acolLine() As Color = _
            {Color.Black}

        Dim aenuLineStyle(0 To 0) As enuLineStyle  'All line styles default to 0 = Solid

        Dim anLineWidth() As Short = _
            {1}

        Dim asParamName() As String = _
            {"Lag"}

        Dim aenuParamType() As enuParamType = _
            {enuParamType.ntInt}

        Dim afParamDefault() As Single = _
            {26}

        ' A lag of 0 is accepted and makes the line identical to the close series.
        Dim afParamMin() As Single = _
            {0}

        Dim afParamMax() As Single = _
            {100}

        Dim afParamIncrement() As Single = _
            {0}

        Dim afOptimizationMax() As Single = _
            {100}          'Optimizes from IndicatorMin to IndicatorMax

        Dim afOptimizationIncrement() As Single = _
            {1}

        Dim abOptimize() As Boolean = _
            {False}  'Enable/Disable optimization of the parameters

        'Set information about the indicator
        InitializeIndicator(enuIndicatorType.ntTrendOverlay)

        'Set information about the indicator/parameters
        InitializeDescription("Ichi Lagging Span", "ILS", sDescription)

        'Set the display settings for the indicator
        InitializeDisplaySettings(1, asLineName, acolLine, aenuLineStyle, anLineWidth)

        'Set the parameters for the indicator
        InitializeParameters(1, asParamName, aenuParamType, afParamDefault)

        'Set the display settings for the parameters
        InitializeParameterDisplaySettings(afParamMin, afParamMax)

        'Set the optimization values
        InitializeOptimization(afParamIncrement, afOptimizationMax, afOptimizationIncrement, abOptimize)
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Checks for valid parameter values
    ''' </summary>
    ''' <returns>Returns true if all parameters are valid, false otherwise</returns>
    ''' <remarks>Implements IPlottable.ValidParameters</remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Check for invalid parameter values
        If ParameterValue(0) < 0 Then
            sErrorDescription = "Invalid Lag."
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' The plot ends nLag bars before the last record, so the trailing entries that
        ' GetEntryFilterData leaves at 0 are not drawn.
        Dim nLag As Integer = CInt(ParameterValue(0))
        Dim fLongEntryFilter() As Single
        Dim fShortEntryFilter() As Single
        Dim bSeperateArrays As Boolean

        'instantiate the indicator values
        ReDim fLongEntryFilter(0 To oDP.NumRec - 1)
        ReDim fShortEntryFilter(0 To oDP.NumRec - 1)

        'get the indicator values
        If Not GetEntryFilterData(oDP, oIndicators, fLongEntryFilter, fShortEntryFilter, bSeperateArrays) Then Exit Sub

        'plot the indicator values
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1 - nLag, fLongEntryFilter, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

    ''' <summary>
    ''' Each entry holds the close from nLag bars later, so the close series is moved nLag bars
    ''' back. With nLag 26, index 0 holds the close of bar 26. No library call is made, so this
    ''' always returns True.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nLocalIndex As Integer
        Dim afClose() As Single
        Dim nLag As Integer = CInt(ParameterValue(0))

        ReDim afLongIndicator(0 To oDP.NumRec - 1)
        ' The short array is later replaced by a copy of the long one, and the separate arrays
        ' flag is left False.
        ReDim afShortIndicator(0 To oDP.NumRec - 1)

        afClose = oDP.ArrClose

        ' Stopping at NumRec - 1 - nLag keeps nLocalIndex + nLag within the close array. When nLag
        ' is NumRec or more, the loop does not run and every entry stays 0.
        For nLocalIndex = 0 To oDP.NumRec - 1 - nLag
            afLongIndicator(nLocalIndex) = afClose(nLocalIndex + nLag)
        Next nLocalIndex

        'copy all values to the short array
        afShortIndicator = CType(afLongIndicator.Clone, Single())

        'Turn off the seperate arrays flag
        bSeperateArrays = False

        'indicate success
        Return True
    End Function

#End Region

End Class
