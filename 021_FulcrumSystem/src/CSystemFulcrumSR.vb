' Turns price bars into fulcrum signals by tracking a zigzag of alternating swing highs and lows,
' where a swing is confirmed only once the close moves an ATR-scaled distance back from the
' running extreme. CSystemFulcrumSR seeds the pivot arrays and state through
' CPivots.bInitializePivots. For each bar it then calls bCalculatePivots to update them, and
' nFindPivots searches the stored swings, newest first, for one near the current close. A match
' inside the requested range adds a Fulcrum signal and, when plotting, a line at that swing's
' price.
Option Explicit On 
Imports CallaRo
Public Class CSystemFulcrumSR
    Inherits CSystemBase

    Public Sub New()


        Dim sDesc As String = "This system generates support and resistance signals designed to engage a fulcrum."
        Dim sPlotNames() As String = {"Level"}
        Dim aclrLineColor() As System.Drawing.Color = {Drawing.Color.Black}
        Dim anLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1S}
        ' Parameter roles: 0 scales the ATR reversal distance, 1 scales the ATR match band and
        ' sets the first bar, 2 limits how old a searched pivot may be, 3 is the ATR period.
        Dim sParamNames() As String = {"Pivot Sense", "Cushion", "Lookback", "ATR Periods"}
        Dim aenuParams() As enuParamType = {enuParamType.Unused, enuParamType.Unused, enuParamType.Int, enuParamType.Int}
        Dim afDefault() As Single = {2, 1, 100, 14}
        Dim afMin() As Single = {0.05, 0.05, 2, 2}
        Dim afMax() As Single = {5, 5, 500, 100}
        Dim afOptMin() As Single = {0.05, 0.05, 2, 2}
        Dim afOptMax() As Single = {5, 5, 500, 100}
        Dim afInc() As Single = {0.05, 0.05, 1, 1}
        Dim abUseOpt(3) As Boolean

        MyBase.InitializeSystem(enuSystemClass.SR)
        MyBase.InitializeDescription("Fulcrum System", "FUL-SR", sDesc)
        MyBase.InitializeDisplaySettings(1, sPlotNames, aclrLineColor, anLineStyle, anLineWidth)
        MyBase.InitializeParameters(4, sParamNames, aenuParams, afDefault)
        MyBase.InitializeParameterDisplaySettings(afMin, afMax)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afInc, abUseOpt)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Me.CalculatePivots(oDP, oIndicators, oPlot, True, oSignals, 0, oDP.NumRec - 1)

    End Sub

    ''' <summary>
    ''' The whole series is still processed from the start, so pivot state matches the plot;
    ''' nStartRec and nEndRec only gate which bars emit signals.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)


        Me.CalculatePivots(oDP, oIndicators, Nothing, False, oSignals, nStartRec, nEndRec)

    End Sub
    ''' <summary>
    ''' Uses the largest allowed Lookback (parameter 2), matching the nRec &gt; nLookback gate on
    ''' signals.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return CInt(afMaxParam(2))

    End Function

    ''' <summary>
    ''' Keeps pivot state in locals that are passed ByRef to CPivots, so each bar sees the swings
    ''' confirmed so far. Exits early when there are too few records or the ATR call fails.
    ''' </summary>
    Private Function CalculatePivots(ByRef oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByRef oSignals As CSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean


        Dim fLastPivot As Single
        Dim nPivotBar, nPivotType As Integer
        Dim fNewPivot As Single
        Dim nRec As Integer
        Dim bPivotSignalOK As Boolean
        Dim nRangePeriod As Integer
        Dim fPivot As Single
        Dim nCount As Integer = oDP.NumRec
        Dim fPivotSense As Single = ParameterValue(0)
        ' An upper bound of nCount gives nCount + 1 slots. Slot 0 always holds the newest
        ' confirmed swing.
        Dim abLowBar(nCount) As Integer
        Dim abHighBar(nCount) As Integer
        Dim afHigh(), afLow(), afClose() As Single
        Dim fATR(oDP.NumRec - 1) As Single
        Dim afLowPivot(nCount) As Single
        Dim afHighPivot(nCount) As Single
        Dim nLookback As Integer
        Dim fCushion As Single = ParameterValue(1)
        Dim nPivotDistanceATR As Integer

        ' The first bar comes from parameter 1: the default of 1 gives 2 * 1 + 1 = 3.
        ' bInitializePivots also reads bar nRangePeriod - 1.
        nRangePeriod = 2 * CInt(ParameterValue(1)) + 1
        If nRangePeriod > oDP.NumRec - 1 Then Exit Function

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        nLookback = ParameterValue(2)

        ' ATR must exist before any pivots are built, because both the reversal distance and the
        ' match band scale with fATR(nRec).
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, ParameterValue(3), fATR) Then Exit Function

        Call CPivots.bInitializePivots(afHigh, afLow, afClose, nPivotType, fLastPivot, nPivotBar, abLowBar, afLowPivot, abHighBar, afHighPivot, bPivotSignalOK, nCount, nRangePeriod)

        For nRec = nRangePeriod To oDP.NumRec - 1
            ' This bar updates the swings before the search runs, so a pivot confirmed here is
            ' already in slot 0. The returned Boolean is ignored.
            Call CPivots.bCalculatePivots(afHigh(nRec), afLow(nRec), afClose(nRec), afClose, nRec, nPivotType, fLastPivot, nPivotBar, abLowBar, afLowPivot, abHighBar, afHighPivot, fPivotSense, bPivotSignalOK, fATR)


            ' fNewPivot is reused as the band half-width. With Cushion 1 and ATR 2.5, a pivot
            ' matches only if it lies strictly within 2.5 of the close.
            fNewPivot = fCushion * fATR(nRec)
            nPivotDistanceATR = CPivots.nFindPivots(nRec, afClose(nRec), afLowPivot, afHighPivot, abLowBar, abHighBar, fNewPivot, nLookback, nCount, fPivot)

            ' A value of -1 means no pivot matched.
            If nPivotDistanceATR >= 0 And nRec >= nStartRec And nRec <= nEndRec And nRec > nLookback Then
                Call oSignals.AddSignal(enuSignals.Fulcrum, nRec)
                ' Draws from the matched pivot's bar to the current bar at the pivot price.
                If bPlot Then Call oPlot.PlotPriceLine(nPivotDistanceATR, fPivot, nRec, fPivot, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0))
            End If

        Next

    End Function

End Class
''' <summary>
''' Static helpers that share state only through ByRef arguments. bInitializePivots must be called
''' once before bCalculatePivots runs on consecutive bars, and nFindPivots reads the arrays they
''' maintain.
''' </summary>
Public Class CPivots

    ''' <summary>
    ''' Every slot except 0 is seeded with the close and bar of nStart, so the search can match that
    ''' level until real swings displace it. A high above the prior bar's high starts by tracking a
    ''' top, with nStart's low stored as the first low pivot.
    ''' </summary>
    Friend Shared Function bInitializePivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean

        Dim nCount As Integer

        For nCount = 1 To PivotCount - 1
            afHighPivot(nCount) = afClose(nStart)
            afLowPivot(nCount) = afClose(nStart)
            anLowBar(nCount) = nStart
            anHighBar(nCount) = nStart
        Next nCount

        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = enuPivotType.Top
            anLowBar(0) = nStart
            afLowPivot(0) = afLow(nStart)
            fNewPivot = afHigh(nStart)
            nNewPivotBar = nStart
        Else
            nPivotType = enuPivotType.Bottom
            anHighBar(0) = nStart
            afHighPivot(0) = afHigh(nStart)
            fNewPivot = afLow(nStart)
            nNewPivotBar = nStart
        End If
        bSignalOK = False

    End Function
    Friend Shared Function bCalculatePivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean


        Dim nMaxPivots As Integer = afLowPivot.Length
        Dim nCount As Integer
        Dim bNewPivot As Boolean = False

        ' A positive type follows a rising leg. A higher high only moves the running extreme;
        ' otherwise a close far enough below the close at the extreme's bar confirms a high pivot.
        If (nPivotType > 0) Then
            If fHigh > fNewPivot Then
                fNewPivot = fHigh
                nNewPivotBar = nRec
            Else
                ' Example: if the extreme's bar closed at 100, with Pivot Sense 2 and ATR 1.5 the
                ' threshold is 97, so a close of 96.9 confirms the top.
                If afMeasure(nRec) < (afMeasure(nNewPivotBar) - (fPivotSense * afATR(nRec))) Then
                    ' Each stored high moves one slot older and the oldest is dropped.
                    For nCount = nMaxPivots - 1 To 1 Step -1
                        afHighPivot(nCount) = afHighPivot(nCount - 1)
                        anHighBar(nCount) = anHighBar(nCount - 1)
                    Next
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    nPivotType = enuPivotType.Bottom
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        ElseIf nPivotType < 0 Then
            If fLow < fNewPivot Then
                fNewPivot = fLow
                nNewPivotBar = nRec
            Else
                If afMeasure(nRec) > afMeasure(nNewPivotBar) + (fPivotSense * afATR(nRec)) Then
                    For nCount = nMaxPivots - 1 To 1 Step -1
                        afLowPivot(nCount) = afLowPivot(nCount - 1)
                        anLowBar(nCount) = anLowBar(nCount - 1)
                    Next
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    nPivotType = enuPivotType.Top
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        End If
        ' True only once the last two slots of both bar arrays differ, which cannot happen while
        ' the seeded values remain there.
        If Not (anLowBar(nMaxPivots - 1) = anLowBar(nMaxPivots - 2)) And Not (anHighBar(nMaxPivots - 1) = anHighBar(nMaxPivots - 2)) Then bNewPivot = True
        Return bNewPivot
    End Function
    ''' <summary>
    ''' Returns the bar of the first pivot lying strictly inside fLevel ± fCushion, checking the
    ''' high before the low at each slot, or -1 if none matches. fFoundPivot is written only on a
    ''' match.
    ''' </summary>
    Friend Shared Function nFindPivots(ByVal nRec As Integer, ByVal fLevel As Single, ByRef afLowPivot() As Single, ByRef afHighPivot() As Single, ByRef anLowBar() As Integer, ByRef anHighBar() As Integer, ByVal fCushion As Single, ByVal nLookback As Integer, ByVal nPivotCount As Integer, ByRef fFoundPivot As Single) As Integer


        Dim nPivot As Integer = 0
        Dim bFound As Boolean = False
        Dim nFoundBar As Integer = -1

        Do While nPivot < nPivotCount - 1 And Not bFound
            If afHighPivot(nPivot) < fLevel + fCushion And afHighPivot(nPivot) > fLevel - fCushion Then
                nFoundBar = anHighBar(nPivot)
                fFoundPivot = afHighPivot(nPivot)
                bFound = True
            ElseIf afLowPivot(nPivot) < fLevel + fCushion And afLowPivot(nPivot) > fLevel - fCushion Then
                nFoundBar = anLowBar(nPivot)
                fFoundPivot = afLowPivot(nPivot)
                bFound = True
            ElseIf anLowBar(nPivot) < (nRec - nLookback) And anHighBar(nPivot) < (nRec - nLookback) Then
                bFound = True
            End If
            nPivot += 1
        Loop
        Return nFoundBar
    End Function

End Class
Public Class CSystemsLib
    Inherits CLibraryBase
    ''' <summary>
    ''' The fixed ID reported through LibraryID.
    ''' </summary>
    Public Const gnLibraryID As Integer = 224

    Public Sub New()
        MyBase.New()

    End Sub
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Passes the path and log file on to modOTError.
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return gnLibraryID
        End Get

    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return "Fulcrum System"
        End Get
    End Property

End Class
