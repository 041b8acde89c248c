' Builds the RTX-3A signal set by running two BraveLor.CSystemRSIP instances with different
' parameter sets over the same record range, both appending BUY/SELL signals to one shared
' oSignals collection. CreateSignals and CreatePlot both call RunSignals. CreateSignals passes the
' caller's range with plotting off. CreatePlot covers every record from 0 to NumRec - 1 with
' plotting on. In plot mode, every signal then held in the collection is marked on the price chart
' at its record's close. The constructor registers the system as SWING and sets its names and
' description through the base class.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modOTMath
Imports CallaRo.modOTDateTime
Imports CallaRo.GardaRixHandler

''' <summary>
''' RTX-3 system.
''' </summary>
Public Class CSystemRTX3A
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        Const cDescription As String = "RTX-3A system."
        Dim aclrPlots() As Color = {Color.DarkGray}
        Dim aenuPlotLineStyles(0) As enuLineStyle

        ' Registers the system as SWING; the next call gives the same "RTX-3A" string for both
        ' name arguments and cDescription as the description.
        InitializeSystem(enuSystemClass.SWING)
        InitializeDescription("RTX-3A", "RTX-3A", cDescription)
    End Sub


    '------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' ---------------------------------------------------------------------------------------------------
        'Highest lookback for indicators plus one extra (us1 of a vector is 1, not 0!)
        ' ---------------------------------------------------------------------------------------------------

        WarmupPeriod = 6
    End Function
#Region "Signal Creation"


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals
    ' ---------------------------------------------------------------------------------------------------
    Public Overrides Sub CreateSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase)
        '------------------------------------------------------------------------------------------------------------
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals and plots them
    ' ---------------------------------------------------------------------------------------------------
    Public Overrides Sub CreatePlot( _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase)
        '------------------------------------------------------------------------------------------------------------

        ' The call does ALL for this system
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals
    ' ---------------------------------------------------------------------------------------------------
    Private Sub RunSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase, _
        ByVal bPlot As Boolean)
        '------------------------------------------------------------------------------------------------------------
        Dim oSignalsEx As CallaRo.CSignalsExBase
        ' Two separate instances of the same RSIP system, so each keeps its own parameter set
        ' while both write into the caller's oSignals.
        Dim oRSI As BraveLor.CSystemRSIP
        Dim oRSIP As BraveLor.CSystemRSIP

        Dim l As Integer
        Dim lRec As Integer
        Dim f As Single

        ' Parameter values for the second instance only; the first instance uses the literal
        ' values 6, 20 and 80.
        Const cRSIV As Single = 5
        Const cRSID As Integer = 4
        Const cRSIE As Integer = 95

        ' Bail on bad range
        If lEndRec < lStartRec Then Exit Sub

        ' Initialize the buy system
        oRSI = New BraveLor.CSystemRSIP
        oRSIP = New BraveLor.CSystemRSIP

        ' First instance: slot 0 = 6, slot 1 = 20, slot 2 = 80.
        oRSI.ParameterValue(0) = 6
        oRSI.ParameterValue(1) = 20
        oRSI.ParameterValue(2) = 80

        ' Second instance: slot 0 takes cRSID (4), slot 1 cRSIV (5) and slot 2 cRSIE (95), so the
        ' slot order differs from the order the constants are declared in.
        oRSIP.ParameterValue(0) = cRSID
        oRSIP.ParameterValue(1) = cRSIV
        oRSIP.ParameterValue(2) = cRSIE

        ' Create the signals
        oRSI.CreateSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators)
        ' Runs after the first instance, so its signals are appended behind the first instance's
        ' signals in the same collection; this method does not filter or merge records that both
        ' instances flag.
        oRSIP.CreateSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators)

        ' Plot time
        If bPlot Then

            ' oSignals must really be a CSignalsExBase, or this implicit narrowing assignment
            ' fails at run time; the extended type exposes the signal count and the parallel
            ' record and signal arrays read below.
            oSignalsEx = oSignals
            ' Walks every signal in the collection, including any already there before this call,
            ' not only those produced for this range.
            For l = 0 To oSignalsEx.NumberOfSignals - 1
                lRec = oSignalsEx.ArrRecordNumbers(l)
                ' The marker's height is the close of the signal's record, so a BUY on a record
                ' closing at 42.5 is drawn at 42.5 in the price zone.
                f = oDP.Close(lRec)
                oSignalsEx.AddSignalToPlot(oSignalsEx.ArrSignals(l), lRec, f, enuPCDChartZone.Price)
            Next

        End If
    End Sub

#End Region

End Class
