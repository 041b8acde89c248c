' Exposes the library's focused CCI as a chart indicator with two integer parameters, Min Periods
' and Max Periods. The constructor registers names, defaults, optimization ranges and one line.
' Plot draws the series against reference lines at +100, 0 and -100, and GetEntryFilterData hands
' the same series back for both long and short filtering. The Single parameter values are
' converted implicitly to the library's Integer arguments, which Option Strict Off permits.
Option Strict Off
Option Explicit On

Imports CallaRo
Public NotInheritable Class CFocusedCCI
    Inherits CIndicatorBase


#Region " Class Data "


#End Region
#Region "Construction/Destruction"
    ''' <summary>
    ''' Defaults are 6 and 50. Optimization ranges are 2 to 22 in steps of 4 and 6 to 100 in steps
    ''' of 8, with optimization off for both.
    ''' </summary>
    Public Sub New()
        Dim asParamNames() As String = {"Min Periods", "Max Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Integer, enuParamType.Integer}
        Dim afDefaultValues() As Single = {6, 50}
        Dim afMinValues() As Single = {2, 6}
        Dim afMaxValues() As Single = {22, 100}
        Dim afStepValues() As Single = {4, 8}
        Dim abOptimize() As Boolean = {False, False}
        Dim afDecimals() As Single = {2, 3}
        Dim afScaleMax() As Single = {100, 100}
        Dim LineNames() As String = {"Focused CCI"}
        Dim Colors() As System.Drawing.Color = {System.Drawing.Color.Green}
        InitializeIndicator(enuIndicatorType.Indicator)
        InitializeDescription("Focused CCI", "FCCI", "Focused CCI")
        InitializeDisplaySettings(1, LineNames, Colors)

        InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afDefaultValues)
        InitializeParameterDisplaySettings(afDecimals, afScaleMax)
        InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

    End Sub
#End Region
#Region " Public Methods "
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim afCCI() As Single
        Dim afScale(2) As Single
        Dim asScaleStrings(2) As String
        Dim oData As New CACT2IndicatorLib
        With oDP
            ' Computes from record 0 over all records. If the library returns False, for example
            ' with fewer than seven records, nothing is drawn.
            If oData.indFocusedCCI(0, .NumRec, mafParamValue(0), mafParamValue(1), .ArrHigh, .ArrLow, .ArrClose, afCCI) Then
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)
                afScale(0) = 100
                afScale(1) = 0
                afScale(2) = -100

                asScaleStrings(0) = "100"
                asScaleStrings(1) = "0"
                asScaleStrings(2) = "-100"
                oPlot.PlotFullScaleCustom(3, afScale, asScaleStrings, afCCI, afCCI, False, oPlot.Palette(enuPCDPalette.RSI))
            End If
        End With

        oData = Nothing

    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bReturn As Boolean

        ' Repeats the library's limits (minimum 2, maximum 3) and also requires Max above Min.
        ' bReturn stays False, and sErrorDescription describes the first rule broken.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
        Else
            bReturn = True
        End If

        Return bReturn

    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim oData As New CACT2IndicatorLib
        Dim bReturn As Boolean

        With oDP
            ' Only a positive Min Periods leads to computation. Otherwise False is returned and
            ' the ByRef outputs, bSeperateArrays included, are left unchanged.
            If mafParamValue(0) > 0 Then

                bReturn = oData.indFocusedCCI(0, .NumRec, mafParamValue(0), mafParamValue(1), .ArrHigh, .ArrLow, .ArrClose, afLongIndicator)

                If bReturn Then
                    ' Arrays are reference types, so the long and short outputs refer to one
                    ' array, matching bSeperateArrays = False.
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False

            End If

        End With

        oData = Nothing

        Return bReturn

    End Function

#End Region

End Class
