' Builds a volume oscillator from the bar volume series using a short and a long period, both
' passed to the indicator library as rounded integers. Plot draws the result as one auto-scaled
' line, and GetEntryFilterData returns it as a single series shared by the long and short sides.
' ValidParameters requires both periods to be at least 1 and the short period to be strictly below
' the long one. The display and optimization ranges alone do not ensure that ordering.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolOsc
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iVolume)
        Call MyBase.InitializeDescription( _
            "Volume Oscillator", _
            "VOSC", _
            "")
        Call MyBase.InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.Green}, _
            New CallaRo.enuLineStyle(0) {}, _
            Nothing)
        ' Parameter order matters: index 0 is Short Periods, default 5, and index 1 is Long
        ' Periods, default 10.
        Call Me.InitializeParameters( _
            2, _
            New String() {"Short Periods", "Long Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric, CallaRo.enuParamType.FldNumeric}, _
            New Single() {5, 10})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {1, 1}, _
            New Single() {100, 100}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Short runs 3 to 7 in steps of 1 and Long 6 to 14 in steps of 2, so a pair such as Short
        ' 7 with Long 6 can be produced and is then refused by ValidParameters.
        Call MyBase.InitializeOptimization( _
            New Single() {3, 6}, _
            New Single() {7, 14}, _
            New Single() {1, 2}, _
            New Boolean() {True, True})
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
            If oIndicators.indVolOsc(0, .NumRec, .arrVolume, _
                CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim lC1 As Integer
        Dim lC2 As Integer
        ' The periods are rounded before comparison, so 0.6 rounds to 1 and passes the lower
        ' bound, and the checks see the same integers the library receives.
        lC1 = CInt(mafParamValue(0))
        lC2 = CInt(mafParamValue(1))
        If lC1 < 1 Then
            sErrorDescription = "Short Periods cannot be less than one (1)."
        Else
            If lC2 < 1 Then
                sErrorDescription = "Long Periods cannot be less than one (1)."
            Else
                ' Equal values are refused too: 10 and 10 fail, while 5 and 10 pass.
                If lC1 >= lC2 Then
                    sErrorDescription = "Short Periods cannont equal or be greater than Long Periods."
                Else
                    ValidParameters = True
                End If
            End If
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVolOsc(0, .NumRec, .arrVolume, _
                CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)
            If GetEntryFilterData = True Then
                ' Both outputs refer to one array; bSeperateArrays is set to False even when the
                ' calculation fails.
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function
End Class
