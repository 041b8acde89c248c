' Defines a standard deviation of closing prices as a floating indicator with a scale line and a
' single Periods parameter. The constructor registers its settings with the base class. Plot and
' GetEntryFilterData both compute the series through indStdDev using the stored period rounded by
' CInt. ValidParameters requires at least two periods.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CStandardDev
    Inherits CIndicatorBase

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
        InitializeIndicator(enuIndicatorType.itFloatingIndicatorWithScaleLine)

        ' setup description
        InitializeDescription("Standard Deviation", "STD")

        ' setup the display settings
        asLineName(0) = "Indicator"
        alLineColor(0) = Color.Red
        InitializeDisplaySettings(1, asLineName, alLineColor)

        ' setup the parameter
        ' -------------------------------
        ' Periods
        sParamName(mnPARAM_PERIODS) = "Periods"
        anParamType(mnPARAM_PERIODS) = enuParamType.AnyValueNotZero
        afDefaultValue(mnPARAM_PERIODS) = 5
        InitializeParameters(1, sParamName, anParamType, afDefaultValue)

        ' setup parameter display settings
        afDisplayDefault(mnPARAM_PERIODS) = 2
        afDisplayMax(mnPARAM_PERIODS) = 100
        InitializeParameterDisplaySettings(afDisplayDefault, afDisplayMax)

        ' setup the optimization start, stop, step, and defaults
        afStart(mnPARAM_PERIODS) = 3
        afStop(mnPARAM_PERIODS) = 7
        afStep(mnPARAM_PERIODS) = 1
        abShouldOptimize(mnPARAM_PERIODS) = True
        InitializeOptimization(afStart, afStop, afStep, abShouldOptimize)

    End Sub


    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)

        Const sFUNCTION_NAME As String = "Plot"
        Dim afData() As Single = Nothing

        ' The series is drawn only on success. The same array is passed for all three data
        ' arguments of PlotFullIndicator and for both arguments of PlotFullScaleAuto, so no
        ' separate arrays are supplied for those roles.
        If oIndicators.indStdDev(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(mnPARAM_PERIODS)), afData) = True Then
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afData, manLineColor(0), manLineStyle(0), manLineWidth(0), afData, afData)
            oPlot.PlotFullScaleAuto(afData, afData)
        End If

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sFUNCTION_NAME As String = "ValidParameters"

        ' The minimum here is 2, not 1, so a Periods of 1 fails and 2 passes. The failing branch
        ' exits without a Return, so the result is False.
        If mafParamValue(mnPARAM_PERIODS) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            Return (True)
        End If

    End Function


    Public Overloads Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sFUNCTION_NAME As String = "GetEntryFilterData"

        GetEntryFilterData = oIndicators.indStdDev(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(mnPARAM_PERIODS)), afLongIndicator)
        ' afShortIndicator is set only on success; on failure it keeps whatever the caller passed
        ' in, while bSeperateArrays is still set to False. On success both outputs reference one
        ' array.
        If GetEntryFilterData = True Then
            afShortIndicator = afLongIndicator
        End If
        bSeperateArrays = False

    End Function


#Region "Private Constants"
    ' ********************************************************************************
    ' Parameter Constants
    ' ********************************************************************************
    Private Const mnPARAM_PERIODS As Integer = 0

#End Region

End Class
