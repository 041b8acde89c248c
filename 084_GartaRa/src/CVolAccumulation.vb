' Defines a volume-type indicator with one numeric Periods parameter that the indicator library
' turns into a single series from each bar's open, high, low, close and volume. The constructor
' sets the description, one green line, the parameter and its ranges. Plot and GetEntryFilterData
' both read Periods from mafParamValue(0) and pass the same inputs, so they yield the same series
' for the same data. Plot draws it with an automatic scale, and the entry filter returns it as one
' series shared by the long and short sides.
Option Strict On
Option Explicit On

Imports CallaRo

Public NotInheritable Class CVolAccumulation
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iVolume)
        Call MyBase.InitializeDescription(
            "Volume Accumulation",
            "VACC",
            "")
        Call InitializeDisplaySettings(
            1,
            New [String]() {"Indicator"},
            New Color() {Color.Green},
            New CallaRo.enuLineStyle(0) {},
            Nothing)
        ' Periods defaults to 12 and may be set between 2 and 100 in the display settings below.
        Call MyBase.InitializeParameters(
            1,
            New [String]() {"Periods"},
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric},
            New [Single]() {12})
        Call MyBase.InitializeParameterDisplaySettings(
            New [Single]() {2},
            New [Single]() {100},
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization steps Periods through 4, 8, 12, 16 and 20.
        Call MyBase.InitializeOptimization(
            New [Single]() {4},
            New [Single]() {20},
            New [Single]() {4},
            New [Boolean]() {True})
    End Sub
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
            ' A False return means the series could not be built, and nothing is plotted; the
            ' constant 0 argument is passed unchanged here and in the filter call.
            If oIndicators.indVolAccumulation(0, .NumRec, .ArrOpen(), .ArrHigh(), .ArrLow(), .ArrClose(),
                .arrVolume, CInt(mafParamValue(0)), 0, afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND,
                    manLineColor(0), manLineStyle(0), manLineWidth(0),
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' A Periods value under 2 sets the message and leaves the result at its default of False.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            ValidParameters = True
        End If
    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVolAccumulation(0, .NumRec, .ArrOpen, .ArrHigh(), .ArrLow(), .ArrClose(), .arrVolume, CInt(mafParamValue(0)), 0, afLongIndicator)
            If GetEntryFilterData = True Then
                ' The short and long sides share the one array, which bSeperateArrays = False then
                ' reports.
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function

End Class
