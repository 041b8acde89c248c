' Exposes the provider's days-to-earnings fundamental field as a one-line indicator with no
' parameters. Plot and GetEntryFilterData read the same per-bar array straight from the data
' provider, with no calculation.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CDaysToEarnings
    Inherits CIndicatorBase
    Public Sub New()
        MyBase.New()

        Dim asDisplayLineNames() As String = New String() {"DaysToEarnings"}
        Dim aclrDisplayLineDefaultColors() As Color = New Color() {System.Drawing.Color.Green}

        InitializeIndicator(enuIndicatorType.FundamentalData)
        InitializeDescription("DaysToEarnings", _
                              "DaysToEarnings", _
                              "#Days To Earnings Report Date")

        InitializeDisplaySettings(1, _
                                  asDisplayLineNames, _
                                  aclrDisplayLineDefaultColors)
    End Sub
    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, _
                              oIndicators As CallaRo.CIndicatorLibBase, _
                              oPlot As CallaRo.CSystemPlotExBase, _
                              oSignals As CallaRo.CVoteLineBase)

        ' The field can be absent for a symbol, and then nothing is drawn. The array serves as its
        ' own min and max, and no scale call follows.
        Dim afIndicator() As Single = oDP.ArrFundamentalsSingle(enuFundamentalHistoricalField.FinancialDaystoEarnings)

        If afIndicator IsNot Nothing Then
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, _
                                    afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
        End If
    End Sub
    ''' <summary>
    ''' There are no parameters, so validation always passes.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        ' Long and short filters share one array, and a missing field makes the filter return
        ' False.
        afLongIndicator = oDP.ArrFundamentalsSingle(enuFundamentalHistoricalField.FinancialDaystoEarnings)
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return afLongIndicator IsNot Nothing

    End Function
End Class
