Option Strict On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Ichi Base Line
''' </summary>
''' <remarks>This indicator generates a long filter (Long Entry Code Compiled) as well as a short filter (Short Entry Code Compiled)</remarks>
Public Class CBaseLine
    Inherits CIndicatorBase
#Region "Constructor"
    ''' <summary>
    ''' Instantiates the indicator class with the appropriate information
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Ichi Base Line"

        Dim asLineName() As String = _
            {"Base Line"}

        Dim acolLine() As Color = _
            {Color.DarkRed}

        Dim aenuLineStyle(0 To 0) As enuLineStyle  'All line styles default to 0 = Solid

        Dim anLineWidth() As Short = _
            {1}

        Dim asParamName() As String = _
            {"Periods"}

        Dim aenuParamType() As enuParamType = _
            {enuParamType.ntInt}

        Dim afParamDefault() As Single = _
            {26}

        ' Defaults to 26 periods. ValidParameters only enforces the lower bound of 2; the minimum
        ' and maximum here go to InitializeParameterDisplaySettings.
        Dim afParamMin() As Single = _
            {2}

        Dim afParamMax() As Single = _
            {100}

        Dim afParamIncrement() As Single = _
            {2}

        Dim afOptimizationMax() As Single = _
            {100}          'Optimizes from IndicatorMin to IndicatorMax

        Dim afOptimizationIncrement() As Single = _
            {1}

        Dim abOptimize() As Boolean = _
            {False}  'Enable/Disable optimization of the parameters

        'Set information about the indicator
        InitializeIndicator(enuIndicatorType.ntTrendOverlay)

        'Set information about the indicator/parameters
        InitializeDescription("Ichi Base Line", "IBL", sDescription)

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
        If ParameterValue(0) < 2 Then
            ' The description is set only on failure; on success sErrorDescription keeps whatever
            ' the caller passed in.
            sErrorDescription = "Invalid Periods."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the long array is drawn, because the short array holds the same values.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim fLongEntryFilter() As Single
        Dim fShortEntryFilter() As Single
        Dim bSeperateArrays As Boolean

        'instantiate the indicator values
        ReDim fLongEntryFilter(0 To oDP.NumRec - 1)
        ReDim fShortEntryFilter(0 To oDP.NumRec - 1)

        'get the indicator values
        If Not GetEntryFilterData(oDP, oIndicators, fLongEntryFilter, fShortEntryFilter, bSeperateArrays) Then Exit Sub

        'plot the indicator values
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, fLongEntryFilter, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

    ''' <summary>
    ''' Computes, for every record, the midpoint of the highest high and lowest low over the last
    ''' Periods bars. Returns False if either library call fails, and by then the output arrays have
    ''' been reallocated to NumRec zeros.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nLongIndex As Integer
        ' CInt rounds a fractional setting to the nearest integer, and halves go to the even
        ' value, so 2.5 becomes 2.
        Dim nBasePeriods As Integer = CInt(ParameterValue(0))
        Dim afHH() As Single
        Dim afLL() As Single

        ReDim afHH(0 To oDP.NumRec - 1)
        ReDim afLL(0 To oDP.NumRec - 1)
        ReDim afLongIndicator(0 To oDP.NumRec - 1)
        ' The short array is replaced last by a copy of the long values, so a caller may pass the
        ' same variable for both outputs and still get the midpoints.
        ReDim afShortIndicator(0 To oDP.NumRec - 1)

        'get the highest high over the past nBasePeriods
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, nBasePeriods, afHH) Then Return False

        'get the lowest low over the past nBasePeriods
        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, nBasePeriods, afLL) Then Return False

        'add the high and low values and divide by 2
        For nLongIndex = 0 To oDP.NumRec - 1
            ' For example, a highest high of 110 and a lowest low of 100 give 105.
            afLongIndicator(nLongIndex) = (afHH(nLongIndex) + afLL(nLongIndex)) / 2
        Next nLongIndex

        'copy all values to the short array
        afShortIndicator = CType(afLongIndicator.Clone, Single())

        'Turn off the seperate arrays flag
        bSeperateArrays = False

        'indicate success
        Return True
    End Function

#End Region

End Class
