' Marks single bars with a long wick as buy or short signals, judging each bar only by its own
' open, high, low and close. The instance methods read the two parameters and pass them into a
' shared RunSignals, because a shared method cannot read ParameterValue itself. RunSignals scans
' the record range and, when plotting, draws only the signals.
Imports CallaRo

Public Class CSystemWIKS : Inherits CSystemBase

    Public Sub New()
        Const sDescription As String = "This system fires on wick bars."

        Const nNumParams As Integer = 2
        Dim arrParamNames As String() = {"Wick Multiplier", "Body Percentage"}
        ' Left unfilled, so both parameters get the enum's default type. The constructor registers
        ' no display lines, and the plot shows signals only.
        Dim arrParamTypes(nNumParams - 1) As enuParamType
        Dim arrDefaultParamValues As Single() = {2.5, 0.25}
        Dim arrOptMinsValues As Single() = {0.5, 0.1}
        Dim arrOptMaxesValues As Single() = {20, 1}
        Dim arrOptMinsValuesALL As Single() = {0.5, 0.1}
        Dim arrOptMaxesValuesALL As Single() = {20, 1}
        Dim arrOptMinsValuesDEVIATION As Single() = {0.1, 0.1}
        Dim arrOptAllowOptimization(nNumParams - 1) As Boolean

        Call InitializeSystem(enuSystemClass.PriceAndVolume)
        Call InitializeDescription("Wick System", "WIKS", sDescription)

        Call InitializeParameters(nNumParams, arrParamNames, arrParamTypes, arrDefaultParamValues)
        Call InitializeParameterDisplaySettings(arrOptMinsValues, arrOptMaxesValues)
        Call InitializeOptimization(arrOptMinsValuesALL, arrOptMaxesValuesALL, arrOptMinsValuesDEVIATION, arrOptAllowOptimization)

        Return

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxparm() As Single) As Integer

        ' No history is needed because each bar is tested on its own values.
        Return 0

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, ParameterValue(0), ParameterValue(1))

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oSignals, oDP, oIndicators, oPlot, True, ParameterValue(0), ParameterValue(1))

    End Sub

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fWick As Single, ByVal fbody As Single)

        ' A negative or reversed range returns without adding any signal.
        If nStartRec < 0 Or nEndRec < 0 Then Exit Sub
        If nEndRec < nStartRec Then Exit Sub

        Dim lCtr As Integer
        Dim arrClose As Single() = oDP.ArrClose
        Dim arrOpen As Single() = oDP.ArrOpen
        Dim arrHigh As Single() = oDP.ArrHigh
        Dim arrLow As Single() = oDP.ArrLow

        For lCtr = nStartRec To nEndRec
            ' Buy needs a long lower wick and a close near the high. The lower wick is open minus
            ' low for an up bar and close minus low for a down bar, and it must be at least fWick
            ' times the body; a doji instead compares it with the upper wick. In all three cases
            ' high minus close must be at most fbody times the range. Example: open 10, close
            ' 10.5, low 8, high 10.6 gives 2 against 1.25 and 0.1 against 0.65, so BUY.
            If (arrClose(lCtr) > arrOpen(lCtr) And arrOpen(lCtr) - arrLow(lCtr) >= ((arrClose(lCtr) - arrOpen(lCtr)) * fWick) And arrHigh(lCtr) - arrClose(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Or _
                (arrClose(lCtr) < arrOpen(lCtr) And arrClose(lCtr) - arrLow(lCtr) >= ((arrOpen(lCtr) - arrClose(lCtr)) * fWick) And arrHigh(lCtr) - arrClose(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Or _
                (arrClose(lCtr) = arrOpen(lCtr) And arrClose(lCtr) <> arrHigh(lCtr) And arrClose(lCtr) - arrLow(lCtr) >= ((arrHigh(lCtr) - arrClose(lCtr)) * fWick) And arrHigh(lCtr) - arrClose(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Then
                Call oSignals.AddSignal(enuSignals.BUY, lCtr)
            ElseIf (arrClose(lCtr) < arrOpen(lCtr) And arrHigh(lCtr) - arrOpen(lCtr) >= ((arrOpen(lCtr) - arrClose(lCtr)) * fWick) And arrClose(lCtr) - arrLow(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Or _
                (arrClose(lCtr) > arrOpen(lCtr) And arrHigh(lCtr) - arrClose(lCtr) >= ((arrClose(lCtr) - arrOpen(lCtr)) * fWick) And arrClose(lCtr) - arrLow(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Or _
                (arrClose(lCtr) = arrOpen(lCtr) And arrClose(lCtr) <> arrLow(lCtr) And arrHigh(lCtr) - arrClose(lCtr) >= ((arrClose(lCtr) - arrLow(lCtr)) * fWick) And arrClose(lCtr) - arrLow(lCtr) <= ((arrHigh(lCtr) - arrLow(lCtr)) * fbody)) Then
                ' The mirror test holds here: a long upper wick and a close near the low. A bar
                ' that matches both tests is signalled BUY, because that branch is checked first.
                ' A flat bar with all prices equal matches neither test, because the buy doji case
                ' needs close to differ from high and the short doji case needs it to differ from
                ' low.
                Call oSignals.AddSignal(enuSignals.SHORT, lCtr)
            End If
        Next lCtr

        If bPlot = True Then
            Call oPlot.PlotFullSignals(oSignals, Nothing, Nothing)
        End If

    End Sub
End Class
