' Supplies the exit rule for the RTM7 strategy: once a position is open, it moves the exit to the
' first bar where the close crosses back through a 5-period average. It exits above the average
' for longs and below it for shorts. The constructor registers the stop with the base class and
' declares no plot lines and no parameters. CalculateExit reads the closes from the data provider
' and gets the average series through GetMovingAvg. It then scans from the entry bar up to the
' exit bar already held in tExitInfo. Plot draws nothing.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports CallaRo

Public Class CStopRTM7

    Inherits CStopBase

#Region "Strategy Description"
    Sub New()
        Dim sSummary As String = "Signals an exit for the RTM7 strategy"
        ' An upper bound of -1 makes a zero-length array, so each Length passed to the base
        ' initializers below is 0.
        Dim asDisplay(-1) As String
        Dim acDisplay(-1) As Color
        Dim aeLines(-1) As enuLineStyle
        Dim anWidth(-1) As Short
        Dim asParamName(-1) As String
        Dim aeParamType(-1) As enuParamType
        Dim afDefault(-1) As Single
        Dim afMin(-1) As Single
        Dim afMax(-1) As Single
        Dim afStart(-1) As Single
        Dim afStop(-1) As Single
        Dim afStep(-1) As Single
        Dim abOptimize(-1) As Boolean
        Dim abHidden(-1) As Boolean

        Call MyBase.InitializeStop(False, True, enuPriceUnit.primePoint, False, False, False, INorriVo.enuEntryCalcOptions.ecoEntryBar, False)
        Call MyBase.InitializeDescription("RTM7 Stop", "RTM7 Stop", sSummary, "RTM7")
        Call MyBase.InitializeDisplaySettings(asDisplay.Length, asDisplay, acDisplay, aeLines, anWidth)
        Call MyBase.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
        Call MyBase.InitializeParameterDisplaySettings(afMin, afMax, abHidden)
        Call MyBase.InitializeOptimization(afStart, afStop, afStep, abOptimize)
    End Sub
#End Region

#Region "Subroutines to Calculate the Exit and Plot"

    ''' <summary>
    ''' tExitInfo arrives with nExitBar already set and acts as the upper end of the scan; nExitBar
    ''' is only ever lowered to a crossing bar, and bActive is set only after both early checks
    ''' pass.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryPrice As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As INorriVo.TypeExitInfo)
        ' The period is fixed at 5, so at least 6 records are needed before anything is computed.
        Dim lMovAvg As Integer = 5
        Dim lRec As Integer
        Dim afMovAvg() As Single
        Dim afClose() As Single

       'if not enough data, get out
       If oDP.NumRec <= lMovAvg Then GoTo CalculateExit

       'drop out if no entry
       If lEntryRec <= 0 Then GoTo CalculateExit

       'get the moving average
       afClose = oDP.ArrClose()
       ' afMovAvg is filled through the ByRef argument, indexed by the same record numbers as
       ' afClose.
       Call GetMovingAvg(oDP, lMovAvg, afMovAvg)

       'make sure there is data to evaluate
       If lEntryRec < lMovAvg Then lEntryRec = lMovAvg

       'set to active if we have sufficient bars
       tExitInfo.bActive = True

       'exit if close over/under the 5-day moving average
       If bLong Then
           ' Example: entry at bar 3 is raised to 5; with nExitBar 20 and the first close above
           ' the average at bar 8, nExitBar becomes 8. If no bar qualifies, or nExitBar is below
           ' the start, it stays as it was.
           For lRec = lEntryRec To tExitInfo.nExitBar
               ' Only a strictly greater close triggers the exit, so a close equal to the average
               ' does not.
               If afClose(lRec) > afMovAvg(lRec) Then
                   tExitInfo.nExitBar = lRec
                   tExitInfo.nSigExit = enuStops.enuStopUserDefined
                   Exit For
               End If
           Next lRec
       Else
           For lRec = lEntryRec To tExitInfo.nExitBar
               If afClose(lRec) < afMovAvg(lRec) Then
                   tExitInfo.nExitBar = lRec
                   tExitInfo.nSigExit = enuStops.enuStopUserDefined
                   Exit For
               End If
           Next lRec
       End If

' Leaving through this label leaves tExitInfo exactly as the caller passed it.
CalculateExit:
    End Sub

    ''' <summary>
    ''' Takes the first data array of the provider's calculation as the average; the result is
    ''' returned through afMovAvg.
    ''' </summary>
    Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, _
                             ByVal nParam As Integer, _
                             ByRef afMovAvg() As Single)
        Dim oCalc As CCalculationsBase
        ' CType raises InvalidCastException if oDP is not a COTDPBase. The Integer period widens
        ' to Single inside the parameter array.
        oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.tmaFactorVars, enuTerm.Daily, New Single() {nParam, 4})
        afMovAvg = oCalc.ArraySingleData(0)
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, _
                              ByVal anShortAdvisor() As Short)
    End Sub

#End Region

''' <summary>
''' Returns the short name given to InitializeDescription, not the longer sSummary text.
''' </summary>
Public Overrides ReadOnly Property Summary() As String
    Get
        Return "RTM7 Stop"
    End Get
End Property

End Class
