' Defines a simple moving average of closing prices as a price-scale indicator with a single
' Periods parameter. The constructor registers the type, names, line, parameter and optimization
' settings with the base class. Plot and GetEntryFilterData both read Periods from mafParamValue
' and pass it through CInt to indSimpleMovAvg over the full close series.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CSimpleMovAvg
    Inherits CIndicatorBase

    ''' <summary>
    ''' Each settings array has upper bound 0, which gives one slot indexed by mnPARAM_PERIODS, and
    ''' the Initialize calls receive counts of 1 to match.
    ''' </summary>
    Public Sub New()

        Const sFUNCTION_NAME As String = "New"
        Dim sParamName(0) As String
        Dim anParamType(0) As enuParamType
        Dim afDefaultValue(0) As Single
        Dim afStart(0) As Single
        Dim afStop(0) As Single
        Dim afStep(0) As Single
        Dim abShouldOptimize(0) As Boolean
        Dim afDisplayDefault(0) As Single
        Dim afDisplayMax(0) As Single
        Dim asLineName(0) As String
        Dim alLineColor(0) As Color

        ' setup the indicator type
        InitializeIndicator(enuIndicatorType.itPriceIndicatorWithPriceScale)

        ' setup the description
        InitializeDescription("Moving Average (Simple)", "SMA")

        ' setup the display settings
        asLineName(0) = "Indicator"
        alLineColor(0) = Color.Red
        InitializeDisplaySettings(1, asLineName, alLineColor)

        ' setup the parameters
        ' -------------------------------
        ' Periods
        sParamName(mnPARAM_PERIODS) = "Periods"
        anParamType(mnPARAM_PERIODS) = enuParamType.AnyValueNotZero
        afDefaultValue(mnPARAM_PERIODS) = 14
        InitializeParameters(1, sParamName, anParamType, afDefaultValue)

        ' setup parameter display settings
        afDisplayDefault(mnPARAM_PERIODS) = 1
        afDisplayMax(mnPARAM_PERIODS) = 300
        InitializeParameterDisplaySettings(afDisplayDefault, afDisplayMax)

        ' setup the optimization start, stop, step, and defaults
        afStart(mnPARAM_PERIODS) = 6
        ' Optimization steps by 4 from 6 and lands exactly on the stop value 22, passing through
        ' 10, 14 and 18, so the default of 14 is one of the tested points.
        afStop(mnPARAM_PERIODS) = 22
        afStep(mnPARAM_PERIODS) = 4
        abShouldOptimize(mnPARAM_PERIODS) = True
        InitializeOptimization(afStart, afStop, afStep, abShouldOptimize)

    End Sub


    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)

        Const sFUNCTION_NAME As String = "Plot"
        Dim afSMA() As Single = Nothing

        ' CInt rounds the stored period, so 13.6 becomes 14. The line is drawn only when the
        ' library call returns True, across bars 0 to NumRec - 1.
        If oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(mnPARAM_PERIODS)), afSMA) = True Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afSMA, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If

    End Sub


    ''' <summary>
    ''' A value below 1 sets the message and leaves the function without a Return, so the result is
    ''' the Boolean default False. For example, 0.5 fails and 1 passes.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sFUNCTION_NAME As String = "ValidParameters"

        If mafParamValue(CSimpleMovAvg.mnPARAM_PERIODS) < 1 Then
            sErrorDescription = "Periods cannot be less than one (1)."
        Else
            Return (True)
        End If

    End Function


    Public Overloads Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sFUNCTION_NAME As String = "GetEntryFilterData"

        GetEntryFilterData = oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(CSimpleMovAvg.mnPARAM_PERIODS)), afLongIndicator)
        ' Arrays are reference types, so both outputs point at the same SMA array, and False
        ' reports that one series serves both long and short. This assignment runs even when the
        ' library call returned False.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

    End Function


#Region "Private Constants"
    ' ********************************************************************************
    ' Parameter Constants
    ' ********************************************************************************
    Private Const mnPARAM_PERIODS As Integer = 0

#End Region

End Class
