Option Strict On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Ichi Conversion Line
''' </summary>
''' <remarks>This indicator generates a long filter (Long Entry Code Compiled) as well as a short filter (Short Entry Code Compiled)</remarks>
Public Class CConversionLine
    Inherits CIndicatorBase
#Region "Constructor"
    ''' <summary>
    ''' Instantiates the class with the appropriate information
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Ichi Conversion Line"

        Dim asLineName() As String = _
            {"Conversion Line"}

        Dim acolLine() As Color = _
            {Color.Blue}

        Dim aenuLineStyle(0 To 0) As enuLineStyle  'All line styles default to 0 = Solid

        Dim anLineWidth() As Short = _
            {1}

        Dim asParamName() As String = _
            {"Periods"}

        Dim aenuParamType() As enuParamType = _
            {enuParamType.ntInt}

        Dim afParamDefault() As Single = _
            {9}

        ' Defaults to 9 periods. ValidParameters rejects values below 2; the maximum is only
        ' handed to the display settings.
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
        InitializeDescription("Ichi Conversion Line", "ICL", sDescription)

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
            ' On success sErrorDescription is left unchanged; it is written only when a parameter
            ' fails.
            sErrorDescription = "Invalid Periods."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the long array is plotted, since GetEntryFilterData makes the short array a copy of it.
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
    ''' Fills every record with the midpoint of the highest high and lowest low over the last
    ''' Periods bars. A failed library call returns False, leaving zero-filled arrays of length
    ''' NumRec.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nLongIndex As Integer
        ' CInt uses banker's rounding on the Single parameter, so 8.5 becomes 8 and 9.5 becomes
        ' 10.
        Dim nConversionPeriods As Integer = CInt(ParameterValue(0))
        Dim afHH() As Single
        Dim afLL() As Single

        ReDim afHH(0 To oDP.NumRec - 1)
        ReDim afLL(0 To oDP.NumRec - 1)
        ReDim afLongIndicator(0 To oDP.NumRec - 1)
        ' Because the short output is assigned last as a copy of the long one, passing one
        ' variable for both outputs still yields the midpoints.
        ReDim afShortIndicator(0 To oDP.NumRec - 1)

        'get the highest high over the past nConversionPeriods
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, nConversionPeriods, afHH) Then Return False

        'get the lowest low over the past nConversionPeriods
        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, nConversionPeriods, afLL) Then Return False

        'add the high and low values and divide by 2
        For nLongIndex = 0 To oDP.NumRec - 1
            ' For example, a highest high of 52 and a lowest low of 48 give 50.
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
