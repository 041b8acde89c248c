' An exit rule that closes a trade when the close crosses to the wrong side of a least squares
' moving average, taken from a linear regression curve of the closes. The constructor registers
' the single averaging length and its display and optimizer settings. CalculateExit builds the
' curve from bar 0 through the last scanned bar. It then takes the first bar after the entry where
' the close is at or below the curve for a long, or at or above it for a short.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCILSMA
    Inherits CStopBase
    Public Sub New()
        Dim strDescription As String = "Signals an exit when the Least Squares Moving Average moves against the direction of the trade."

        Dim strPlotNames(0) As String
        strPlotNames(0) = "Stop Level"

        Dim rgbPlotColors(0) As Color
        rgbPlotColors(0) = Color.Red

        Dim nLineStyle(0) As enuLineStyle
        Dim nLineWidth(0) As Short
        nLineWidth(0) = 1

        Dim strParamNames(0) As String
        strParamNames(0) = "LSMA Periods"

        Dim nParamTypes(0) As enuParamType
        ' The averaging length is registered with the CCIPeriod parameter type, although it is
        ' applied to the regression curve.
        nParamTypes(0) = enuParamType.CCIPeriod

        Dim fParamDefault(0) As Single
        fParamDefault(0) = 25

        Dim fNumericUpDownSteps(0) As Single
        fNumericUpDownSteps(0) = 1

        Dim fNumericUpDownMaximums(0) As Single
        fNumericUpDownMaximums(0) = 100

        Dim fOptimStarts(0) As Single
        fOptimStarts(0) = 2

        Dim fOptimSteps(0) As Single
        fOptimSteps(0) = 100

        Dim fOptimStops(0) As Single
        fOptimStops(0) = 5

        Dim bParamUseOptim(0) As Boolean
        Dim bUseRoundOff(0) As Boolean
        InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, 2, False)
        InitializeDescription("CCI LSMA Stop", "CCI LSMA Stop", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        InitializeParameters(1, strParamNames, nParamTypes, fParamDefault)
        InitializeParameterDisplaySettings(fNumericUpDownSteps, fNumericUpDownMaximums, bUseRoundOff)
        InitializeOptimization(fOptimStarts, fOptimSteps, fOptimStops, bParamUseOptim)
    End Sub


    ''' <summary>
    ''' tExitInfo.nExitBar is the last bar scanned. It is replaced by the first triggering bar, or
    ''' kept when none triggers.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim fLSMA() As Single
        Dim fClose() As Single = oDP.ArrClose
        Dim nAvgLen As Integer = Me.ParameterValue(0)
        Dim n As Integer
        ' The start is past the entry and past the first full averaging span. For example, entry
        ' 10 and length 25 give Max(11, 26) = 26.
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nAvgLen + 1)
        ' A length below 1 leaves the exit inactive. lStart above does not depend on this check.
        If nAvgLen < 1 Then Exit Sub
        tExitInfo.bActive = True
        ' The curve covers every bar from 0, so the count is nExitBar + 1 values.
        oIndicators.indLinearRegressionCurve(0, tExitInfo.nExitBar + 1, fClose, nAvgLen, fLSMA)
        If bLong Then
            For n = lStart To tExitInfo.nExitBar
                ' Long exit is on the first close at or below the curve. A close equal to the
                ' curve already counts.
                If fClose(n) <= fLSMA(n) Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined            'return the enum value that invokes this exit event in the connected code
                    Exit For
                End If
            Next n
        Else
            For n = lStart To tExitInfo.nExitBar
                ' Short exit is on the first close at or above the curve.
                If fClose(n) >= fLSMA(n) Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined            'return the enum value that invokes this exit event in the connected code
                    Exit For
                End If
            Next n
        End If
    End Sub

    ''' <summary>
    ''' The body is empty, so the Stop Level plot receives no values from this stop.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    ''' <summary>
    ''' Formats the averaging length with the unit label. Unlisted units return Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Summary As String
        Get
            Dim strSummary As String
            Dim f As Single = Me.ParameterValue(0)
            Select Case Me.Unit
                Case enuPriceUnit.Points
                    strSummary = "Sample stop with a stop of " & Format(f) & " points."
                Case enuPriceUnit.Percentage
                    strSummary = "Sample Stop with a stop of " & Format(f) & " percent."
                Case enuPriceUnit.ATR
                    strSummary = "Sample Stop with a stop of " & Format(f) & " ATR."
                Case enuPriceUnit.Pips
                    strSummary = "Sample Stop with a stop of " & Format(f) & " PIP."
            End Select
            Return strSummary      'a short summary of what the stop is to do for the optimizer status window... 
        End Get
    End Property

End Class
