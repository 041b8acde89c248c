''' <summary>
''' Defines two trading systems with the same shape: the constructor registers one "Range Size"
''' parameter with its default, display range and optimizer grid, and CreateSignals keeps candidate
''' buy or sell events only where two filter arrays from GetRTFilters agree with that parameter. The
''' breakaway system takes candidates from a CPatternSupportResistance scan and needs the previous
''' record's second filter below Range Size. The snapback system takes candidates from a CSystemRSIC
''' run and needs that filter above Range Size.
''' </summary>
Public Class CSystemRTBreakaway

    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        Const cszName As String = "RT Breakaway"
        Const cszDescription As String = "RT Breakaway"
        Const cszDescriptionShort As String = "RTB"

        Dim aszParameterNames(0) As String
        Dim anParamTypes(0) As CallaRo.enuParamType

        Const cszRange As String = "Range Size"

        aszParameterNames(0) = cszRange

        ' The optimizer grid runs from 1.0 to 3.0 in 0.25 steps, which gives nine Range Size
        ' values; the default 2.5 lies on that grid.
        Dim afMins() As Single = {1.0F}
        Dim afMaxs() As Single = {3.0F}
        Dim afSteps() As Single = {0.25F}
        Dim abInclude(0) As Boolean
        Dim afUIMin() As Single = {1.0F}
        Dim afUIMax() As Single = {3.0F}
        Dim afDefaults() As Single = {2.5F}

        Call Me.InitializeSystem(CallaRo.enuSystemClass.ReversalBreakaway)
        Call Me.InitializeDescription(cszName, cszDescriptionShort, cszDescription)
        Call Me.InitializeParameters(aszParameterNames.Length, aszParameterNames, anParamTypes, afDefaults)
        Call Me.InitializeParameterDisplaySettings(afUIMin, afUIMax)
        Call Me.InitializeOptimization(afMins, afMaxs, afSteps, abInclude)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup is a fixed 14 records and afMaxParm is ignored, so changing Range Size does
        ' not change how much history is needed.
        Return 14
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        Dim oPattern As New TypeCandlePatterns.CPatternSupportResistance
        ' These are fixed scan settings, written through the CPlottableBase view before
        ' FindPatterns runs; index 8 is not set here.
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(0) = 7
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(1) = 0
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(2) = 0.5
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(3) = 6
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(4) = 78
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(5) = 6
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(6) = -1
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(7) = 0
        CType(oPattern, CallaRo.CPlottableBase).ParameterValue(9) = -1

        Dim oPatterns() As CallaRo.CPatternBase.TypePatternResult
        ' oPatterns is still Nothing when it is passed in, and the returned array replaces it; a
        ' Nothing or empty result adds no signals.
        oPatterns = oPattern.FindPatterns(oDP, oIndicators, oPatterns, lStartRec, lEndRec)
        If oPatterns IsNot Nothing Then
            If oPatterns.Length > 0 Then
                Dim lPattern As Integer
                Dim lRec As Integer
                Dim afFilter1() As Single
                Dim afFilter2() As Single
                ' The filters are fetched once, and only when at least one pattern exists; a False
                ' return ends the method before any signal is added.
                If GetRTFilters(lEndRec, oDP, oIndicators, afFilter1, afFilter2) = False Then Return
                For lPattern = 0 To oPatterns.Length - 1
                    ' Each pattern is placed at its end date, and patterns whose end date maps to
                    ' a negative record are skipped.
                    lRec = oDP.FindRecordByDate(oPatterns(lPattern).dEndDate)
                    If lRec >= 0 Then
                        ' A pattern must span more than five records: a start at record 100 with
                        ' an end at 107 gives 7 and passes, while an end at 105 gives 5 and is
                        ' dropped.
                        If lRec - oDP.FindRecordByDate(oPatterns(lPattern).dStartDate) > 5 Then
                            ' The second filter is read one record before the signal record and
                            ' must be under Range Size, and the first filter at the record itself
                            ' must be exactly zero; with the default 2.5, a prior value of 2.4
                            ' passes and 2.5 does not.
                            If afFilter2(lRec - 1) < Me.ParameterValue(0) And afFilter1(lRec) = 0 Then
                                If oPatterns(lPattern).nDirection = CallaRo.CPatternBase.enuSignalSign.Bullish Then
                                    Call oSignals.AddSignal(CallaRo.enuSignals.sigBuy, lRec)
                                ElseIf oPatterns(lPattern).nDirection = CallaRo.CPatternBase.enuSignalSign.Bearish Then
                                    Call oSignals.AddSignal(CallaRo.enuSignals.sigSell, lRec)
                                End If
                            End If
                        End If
                    End If
                Next lPattern
            End If
        End If
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        If oPlot Is Nothing Then Return
        ' oPlot is only checked for Nothing; the plot is produced by rerunning CreateSignals over
        ' every record from 0 to NumRec - 1.
        Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
    End Sub
End Class

Public Class CSystemRTSnapback
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        Const cszName As String = "RT Snapback"
        Const cszDescription As String = "RT Snapback"
        Const cszDescriptionShort As String = "RTS"

        Dim aszParameterNames(0) As String
        Dim anParamTypes(0) As CallaRo.enuParamType

        Const cszRange As String = "Range Size"

        aszParameterNames(0) = cszRange

        ' The grid runs from 3.0 to 7.0 in 0.5 steps, again nine values, with a default of 6.0.
        Dim afMins() As Single = {3.0F}
        Dim afMaxs() As Single = {7.0F}
        Dim afSteps() As Single = {0.5F}
        Dim abInclude(0) As Boolean
        Dim afUIMin() As Single = {3.0F}
        Dim afUIMax() As Single = {7.0F}
        Dim afDefaults() As Single = {6.0F}

        Call Me.InitializeSystem(CallaRo.enuSystemClass.ReversalBreakaway)
        Call Me.InitializeDescription(cszName, cszDescriptionShort, cszDescription)
        Call Me.InitializeParameters(aszParameterNames.Length, aszParameterNames, anParamTypes, afDefaults)
        Call Me.InitializeParameterDisplaySettings(afUIMin, afUIMax)
        Call Me.InitializeOptimization(afMins, afMaxs, afSteps, abInclude)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 14
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        ' The inner system writes its candidates into its own CSignals collection, kept apart from
        ' oSignals, so only filtered signals reach the caller.
        Dim oRSI As New BraveLor.CSystemRSIC
        Dim oRSI_Signals As CallaRo.CSignalsExBase = New PelviLix.CSignals
        ' These fixed settings of 9, 30 and 70 apply to the inner system and do not depend on this
        ' system's Range Size.
        CType(oRSI, CallaRo.CPlottableBase).ParameterValue(0) = 9
        CType(oRSI, CallaRo.CPlottableBase).ParameterValue(1) = 30
        CType(oRSI, CallaRo.CPlottableBase).ParameterValue(2) = 70
        Call oRSI.CreateSignals(lStartRec, lEndRec, oDP, oRSI_Signals, oIndicators)
        If oRSI_Signals.NumberOfSignals > 0 Then
            Dim nSignal As Integer
            Dim lRecordNumber As Integer
            Dim afFilter1() As Single
            Dim afFilter2() As Single
            If GetRTFilters(lEndRec, oDP, oIndicators, afFilter1, afFilter2) = False Then Return
            For nSignal = 0 To oRSI_Signals.NumberOfSignals - 1
                lRecordNumber = oRSI_Signals.ArrRecordNumbers(nSignal)
                If lRecordNumber >= 0 Then
                    ' This mirrors the breakaway test: the previous record's second filter must
                    ' exceed Range Size, and the first filter at the signal record must be zero;
                    ' with the default 6.0, a value of 6.1 passes and 6.0 fails.
                    If afFilter2(lRecordNumber - 1) > Me.ParameterValue(0) And afFilter1(lRecordNumber) = 0 Then
                        ' Buy and sell signals from the inner system are copied at the same record
                        ' number, and any other signal kind is dropped.
                        If oRSI_Signals.ArrSignals(nSignal) = CallaRo.enuSignals.sigBuy Then
                            Call oSignals.AddSignal(CallaRo.enuSignals.sigBuy, lRecordNumber)
                        ElseIf oRSI_Signals.ArrSignals(nSignal) = CallaRo.enuSignals.sigSell Then
                            Call oSignals.AddSignal(CallaRo.enuSignals.sigSell, lRecordNumber)
                        End If
                    End If
                End If
            Next nSignal
        End If
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        If oPlot Is Nothing Then Return
        Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
    End Sub
End Class
