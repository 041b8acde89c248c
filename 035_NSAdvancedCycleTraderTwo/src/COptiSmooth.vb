' Exposes indOptiSmooth as a price overlay, applying its single Periods parameter to the close.
' Plot and GetEntryFilterData both go through PlotBOL, which computes the smoothed closes. PlotBOL
' draws them only when asked to and given a plot object, so the entry filter path, passing Nothing
' and False, only computes.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports System.Math
Public NotInheritable Class COptiSmooth
    Inherits CIndicatorBase

    Public Sub New()

        Dim LineNames() As String = {"OptiSmooth"}
        Dim Colors() As System.Drawing.Color = {System.Drawing.Color.Blue}
        ' A one-element array left at its default enuLineStyle value, passed with the line names
        ' and colors.
        Dim LineStyles(0) As enuLineStyle

        Dim asParamNames() As String = {"Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Integer}
        Dim afDefaultValues() As Single = {10}
        Dim afMinValues() As Single = {2}
        Dim afMaxValues() As Single = {100}
        Dim afStepValues() As Single = {1}
        Dim abOptimize(0) As Boolean
        Dim afDecimals() As Single = {2}
        Dim afScaleMax() As Single = {100}

        SeparateArrays = True

        InitializeIndicator(enuIndicatorType.BarOverlay)
        InitializeDescription("OptiSmooth Filter", "OSF", "OptiSmooth Filter")
        InitializeDisplaySettings(1, LineNames, Colors, LineStyles)
        InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afDefaultValues)
        InitializeParameterDisplaySettings(afDecimals, afScaleMax)
        InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bReturn As Boolean

        ' indOptiSmooth divides by Periods when building its coefficients, so this check keeps
        ' zero and negatives out.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        Else
            bReturn = True
        End If

        Return bReturn


    End Function
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afOptiSmooth() As Single

        ' afOptiSmooth is allocated inside indOptiSmooth through the ByRef chain, so it can be
        ' passed unallocated.
        PlotBOL(oDP, afOptiSmooth, oIndicators, oPlot, True)

    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
    ByRef bSeperateArrays As Boolean) As Boolean
        '
        '*** Set Seperate Array to False ****
        '
        bSeperateArrays = False
        '
        '*** Get Entry Filter Data for both Long and Short ****
        '
        If PlotBOL(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then Return False

        ' Arrays are reference types, so both outputs refer to the same smoothed array.
        afShortIndicator = afLongIndicator

        Return True

    End Function
    ''' <summary>
    ''' Returns False only when indOptiSmooth does, which happens when NumRec is not positive. The
    ''' Single parameter value is narrowed implicitly to the Integer period.
    ''' </summary>
    Private Function PlotBOL(ByVal oDP As CNSDPBase, ByRef afIndi() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim oData As New CACT2IndicatorLib

        Dim nPeriod As Integer

        With Me
            nPeriod = .mafParamValue(0)
        End With

        With oDP

            If oData.indOptiSmooth(0, .NumRec, nPeriod, oDP.ArrClose(), afIndi) = False Then Return False

        End With

        ' Drawing needs both the flag and a plot object; afIndi is filled and returned either way.
        If bShouldPlot And Not IsNothing(oPlot) Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndi, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If


        Return True

    End Function

End Class
