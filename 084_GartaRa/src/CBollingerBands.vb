''' <summary>
''' Bollinger Bands on closes: three lines drawn with the price. The upper and lower bands also
''' serve as separate long and short entry-filter series.
''' </summary>
Public NotInheritable Class CBollingerBands
    Inherits CallaRo.CIndicatorBase
    Const mnPARAM_PERIODS As Integer = 0
    Const mnPARAM_DEVIATIONS As Integer = 1

    ' -- Performs one time initialization --
    Sub New()
        ' Defaults are 13 periods and 2 deviations. Optimization sweeps periods 6 to 22 by 4, and
        ' deviations 1 to 3 by 0.5 (1, 1.5, 2, 2.5, 3).
        MyBase.New()

        ' Declares that this indicator supplies distinct long and short arrays, which matches
        ' bSeperateArrays = True in GetEntryFilterData.
        MyBase.SeparateArrays = True

        InitializeIndicator(CallaRo.enuIndicatorType.TREND_SUPPPORT_RESISTANCE)

        '   Description
        '       - Basic Information: (Name, Brief Name, Date Written)
        '       - Detailed Explanation
        '       - Hot Keys (Optional)
        Me.InitializeDescription("Bollinger Bands", "BOL", "")

        '   Display Settings
        '       - Number of Lines
        '       - Indicator and Line Names ()
        '       - Default Colors (Optional)
        Me.InitializeDisplaySettings(3, New String() {"Upper", "Middle", "Lower"}, New Color() {Color.Black, Color.Gray, Color.Black},
                                     New CallaRo.enuLineStyle(2) {})

        '   Parameters
        '       - Number of parameters
        '       - Parameter Names
        '       - Parameter Value Types
        '       - Parameter Default Values
        Me.InitializeParameters(2, New String() {"Periods", "Deviations"},
                                New CallaRo.enuParamType() {CallaRo.enuParamType.INTEGER, CallaRo.enuParamType.SINGLE},
                                New Single() {13.0F, 2.0F})

        '   Parameter Settings for Display in Interface 
        '       - Parameter Increments
        '       - Parameter Default Values
        Me.InitializeParameterDisplaySettings(New Single() {5.0F, 1.0F}, New Single() {21.0F, 3.0F})


        '   Optimization Settings
        '       - Optimizable Flags
        '       - Optimization Starting Values
        '       - Optimization Ending Values
        '       - Optimization Step Values
        Me.InitializeOptimization(New Single() {6.0F, 1.0F},
                                  New Single() {22.0F, 3.0F},
                                  New Single() {4.0F, 0.5F},
                                  New Boolean() {True, True})
    End Sub

    ''' <summary>
    ''' A period below 2 is rejected here, before PlotBOL rounds the value with CInt.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '   Check to see if the parameters are within the proper range. The errordescription will be displayed below the
        '   indicator settings if the ValidParameters returns false, which helps the user change the parameters
        '   properly.
        If ((MyBase.mafParamValue(CBollingerBands.mnPARAM_PERIODS)) < 2) Then
            sErrorDescription = "Periods cannot be less than two (2)."
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afLBOL() As Single
        Dim afMBOL() As Single
        PlotBOL(oDP, afLBOL, afMBOL, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = True
        ' The first output, drawn as Upper, becomes the long series. The last output, drawn as
        ' Lower, becomes the short series.
        Return PlotBOL(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)
    End Function

    Private Function PlotBOL(ByVal oDP As CallaRo.CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single,
                             ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim afOtherIndicator() As Single
        Dim afMidIndicator() As Single
        Dim bRet As Boolean

        With oDP
            bRet = oIndicators.indBollingerBands(0, .NumRec, .ArrClose,
                                                 CInt(Me.mafParamValue(CBollingerBands.mnPARAM_PERIODS)), Me.mafParamValue(CBollingerBands.mnPARAM_DEVIATIONS),
                                                 afLongIndicator, afOtherIndicator, afMidIndicator, afShortIndicator)
            ' oPlot is Nothing on the entry-filter path, so this path computes the bands without
            ' drawing them.
            If bRet And bShouldPlot And Not IsNothing(oPlot) Then
                ' Uses PlotPriceIndicator across every bar, because band values are in the same
                ' units as the price.
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afLongIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afMidIndicator, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afShortIndicator, Me.manLineColor(2), Me.manLineStyle(2), Me.manLineWidth(2))

            End If
        End With
        Return bRet

    End Function

End Class
