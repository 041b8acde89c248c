' A stop that closes a trade on a 2-period RSI of closing prices: a long exits once RSI rises
' above 70, a short once it falls below 30. The constructor registers the stop with empty display,
' parameter and optimization arrays, so the RSI length and level stay fixed inside CalculateExit.
' CalculateExit scans from the entry bar up to the exit bar already held in tExitInfo and pulls
' the exit earlier to the first bar that qualifies. A bar dated today only counts outside 8:30 to
' 15:20 on the local clock.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

#Region "Stop Class"
Public Class CStopCTX1
    Inherits CStopBase

    Public Sub New()

        Dim sSummary As String
        ' Each array has upper bound -1, so it holds no elements, and every Initialize call below
        ' registers zero plot lines and zero parameters.
        Dim asDescription(-1) As String
        Dim alColor(-1) As Color
        Dim aLineStyles(-1) As enuLineStyle
        Dim anLineSizes(-1) As Short
        Dim asParamNames(-1) As String
        Dim aeParamTypes(-1) As enuParamType
        Dim afDefaultValues(-1) As Single
        Dim afMaxValues(-1) As Single
        Dim afMinValues(-1) As Single
        Dim afOptMaxValues(-1) As Single
        Dim afOptMinValues(-1) As Single
        Dim afIncrements(-1) As Single
        Dim abIncludeInOpt(-1) As Boolean
        Dim abReadOnly(-1) As Boolean

        sSummary = "Signals an exit for the CTX-1 strategy"

        Call InitializeStop( _
             False, _
             True, _
             enuPriceUnit.Percent, _
             False, _
             False, _
             False, _
             INorriVo.enuEntryCalcOptions.NextBar, _
             False _
             )

        Call InitializeDescription( _
              "CTX-1 Stop", _
              "CTX-1 Stop", _
              sSummary, _
              "CTX-1" _
              )

        Call InitializeDisplaySettings( _
             asDescription.Length, _
             asDescription, _
             alColor, _
             aLineStyles, _
             anLineSizes _
             )

        Call InitializeParameters( _
             asParamNames.Length, _
             asParamNames, _
             aeParamTypes, _
             afDefaultValues _
             )

        Call InitializeParameterDisplaySettings( _
             afMaxValues, _
             afMinValues, _
             abReadOnly _
             )

        Call InitializeOptimization( _
             afOptMaxValues, _
             afOptMinValues, _
             afIncrements, _
             abIncludeInOpt _
             )

    End Sub

    Public Overrides Sub CalculateExit(bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, lEntryRec As Integer, fEntryPrice As Single, bCloseThruStop As Boolean, anLongAdvisor() As Short, anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        ' Declaring parameter
        Dim nRSIlength As Integer = 2
        Dim fRSIlevel As Single = 30

        ' Declaring Indicator buffer
        Dim afRSI() As Single = Nothing

        ' Needs more records than the RSI length and an entry bar after the first record;
        ' otherwise tExitInfo is left untouched.
        If oDP.NumRec <= nRSIlength Then Exit Sub
        If lEntryRec <= 0 Then Exit Sub
        If nRSIlength < 1 Then Exit Sub

        Dim afClose() As Single = oDP.ArrClose
        Dim lNumRec As Integer = oDP.NumRec
        ' RSI is computed only through the current exit bar. For example, with 100 records and
        ' nExitBar 49, 50 values are built, at indices 0 to 49.
        If tExitInfo.nExitBar + 1 < lNumRec Then lNumRec = tExitInfo.nExitBar + 1

        If Not (oIndicators.indRelStrengthIndex(0, lNumRec, afClose, nRSIlength, afRSI)) Then Exit Sub

        ' Skips the first RSI bars. With a length of 2 and an entry at bar 1, the scan starts at
        ' bar 2.
        If lEntryRec < nRSIlength Then lEntryRec = nRSIlength

        ' The stop is marked active even when no bar triggers; in that case nExitBar keeps its
        ' incoming value.
        tExitInfo.bActive = True

        If bLong Then
            For i = lEntryRec To tExitInfo.nExitBar
                If afRSI(i) > 100 - fRSIlevel Then
                    ' A bar from an earlier day always exits. A bar dated today exits only before
                    ' 8:30 or after 15:20 by the machine clock, so results depend on when the
                    ' method runs.
                    If oDP.ArrDate(i).Date <> Now.Date Or _
                        Now.TimeOfDay > New TimeSpan(15, 20, 0) Or _
                        Now.TimeOfDay < New TimeSpan(8, 30, 0) Then

                        tExitInfo.nExitBar = i
                        tExitInfo.nSigExit = enuStops.CTX1   ' for tracking bar by bar performance
                        Exit For
                    End If
                End If
            Next

        Else
            For i = lEntryRec To tExitInfo.nExitBar
                ' Mirror of the long case: with fRSIlevel 30, a short exits on the first bar whose
                ' RSI is below 30.
                If afRSI(i) < fRSIlevel Then
                    If oDP.ArrDate(i).Date <> Now.Date Or _
                        Now.TimeOfDay > New TimeSpan(15, 20, 0) Or _
                        Now.TimeOfDay < New TimeSpan(8, 30, 0) Then

                        tExitInfo.nExitBar = i
                        tExitInfo.nSigExit = enuStops.CTX1   ' for tracking bar by bar performance
                        Exit For
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Draws nothing for this stop.
    ''' </summary>
    Public Overrides Sub Plot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, anLongAdvisor() As Short, anShortAdvisor() As Short)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "CTX1 Stop"
        End Get
    End Property

End Class
#End Region
