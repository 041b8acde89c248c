' Computes the library's momentum of closing prices over a Periods lookback and plots it in its
' own panel with one labeled reference level at 100. Plot draws only when the library call
' succeeds. GetEntryFilterData makes the same call without drawing and returns its result.
' ValidParameters holds the only period check, which requires at least 2.
Imports CallaRo

Public NotInheritable Class CMomentum
    Inherits CIndicatorBase

    Public Sub New()

        Dim anLineColor() As System.Drawing.Color = _
            New System.Drawing.Color() {System.Drawing.Color.DarkGray}
        Dim anLineStyle(0) As enuLineStyle   '//Initialize all to 0 - enuLineStyle.Dot

        '//Initialize the Indicator
        Dim sParamName() As String = {"Periods"}
        Dim anParamType() As enuParamType = {enuParamType.ptLookbackPeriods}
        ' Periods defaults to 14, with display limits of 2 to 100.
        Dim anParamDefault() As Single = {14}

        ' Optimization steps through 6, 10, 14, 18 and 22; the stop is reached exactly by steps of
        ' 4 from 6.
        Dim anParamOptStart() As Single = {6}
        Dim anParamOptStop() As Single = {22}
        Dim anParamOptStep() As Single = {4}
        Dim abParamOptimize() As Boolean = {True}
        Dim anParamDisplayMin() As Single = {2}
        Dim anParamDisplayMax() As Single = {100}

        Dim sLineDesc() As String = {"Indicator"}

        Me.InitializeIndicator(enuIndicatorType.momentum)
        Me.InitializeDescription("Momentum", "MOM", "")
        Me.InitializeDisplaySettings(1, _
                                     sLineDesc, _
                                     anLineColor, _
                                     anLineStyle, _
                                     Nothing)
        Me.InitializeParameters(sParamName.Length, _
                                 sParamName, _
                                 anParamType, _
                                 anParamDefault)
        Me.InitializeParameterDisplaySettings(anParamDisplayMin, anParamDisplayMax, Nothing, Nothing, Nothing, Nothing)
        Me.InitializeOptimization(anParamOptStart, anParamOptStop, anParamOptStep, abParamOptimize)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CallaRo.CSystemPlotExBase, _
                                ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afMomentum() As Single
        ' One-element arrays: index 0 holds the single scale level and its label, matching the
        ' count 1 passed to PlotFullScaleCustom.
        Dim afMaxScale(0) As Single
        Dim asMaxScale(0) As String

        With oDP

            ' The period is mafParamValue(0) rounded by CInt. Plot itself does not check it
            ' against the minimum of 2.
            If oIndicators.indMomentum(0, _
                                                 .NumRec, _
                                                 .ArrClose(), _
                                                 CInt(mafParamValue(0)), _
                                                 afMomentum) Then
                ' The momentum series is passed as its own minimum and maximum bounds.
                oPlot.PlotFullIndicator(0, _
                                                    .NumRec - 1, _
                                                    afMomentum, _
                                                    manLineColor(0), _
                                                    manLineStyle(0), _
                                                    manLineWidth(0), _
                                                    afMomentum, _
                                                    afMomentum)

                '   Plot secondary panel
                afMaxScale(0) = 100
                asMaxScale(0) = "100"

                ' Draws the reference at 100, labeled from asMaxScale, over bounds taken from the
                ' series itself.
                oPlot.PlotFullScaleCustom(1, _
                                          afMaxScale, _
                                          asMaxScale, _
                                          afMomentum, _
                                          afMomentum, _
                                          True, _
                                          oPlot.Palette(enuPCDPalette.Default))
            End If
        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The check runs on the raw value, so 1.9 fails even though CInt would round it to 2
        ' later.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                   ByVal oIndicators As CIndicatorLibBase, _
                                                   ByRef afLongIndicator() As Single, _
                                                   ByRef afShortIndicator() As Single, _
                                                   ByRef bSeperateArrays As Boolean) As Boolean
        Dim bReturnCode As Boolean

        With oDP

            ' On failure the short output is left unassigned. On success both outputs share one
            ' array, and bSeperateArrays is set False either way.
            bReturnCode = oIndicators.indMomentum(0, _
                                                                .NumRec, _
                                                                .ArrClose(), _
                                                                CInt(mafParamValue(0)), _
                                                                afLongIndicator)
            If bReturnCode Then
                afShortIndicator = afLongIndicator
            End If

            bSeperateArrays = False

            Return bReturnCode

        End With

    End Function

End Class
