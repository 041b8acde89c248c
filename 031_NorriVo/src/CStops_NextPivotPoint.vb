' Produces an exit at the first zigzag pivot that forms after the entry bar, and draws the price
' zigzag for the stop's term. The constructor registers the description, one purple area-border
' line and the picture with the base class. CalculateExit asks the data provider for its
' ZigZagBars calculation and reads two integer arrays that give a high-pivot and a low-pivot
' record index for each record. It then moves tExitInfo.nExitBar earlier when such a pivot lies
' after entry and before the current exit. Plot draws the whole zigzag with the first line's
' color, style and width.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.enuDPCalculationType
Imports CallaRo.enuLineStyle
Imports CallaRo.enuParamType

Public Class CStops_NextPivotPoint
    Inherits CStopBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        Dim asLineNames() As String = Nothing
        Dim agLineColor() As System.Drawing.Color
        Dim anLineStyle() As enuLineStyle
        Dim anLineWidth() As Short
        Dim picBmp As System.Drawing.Bitmap

        sDescription = TL("Signals an exit at the next gain-side pivot point, formed after entry.")

        agLineColor = New Color() {Color.Purple}
        anLineStyle = New enuLineStyle() {enuLineStyle.AreaBorder}
        anLineWidth = New Short() {1}

        MyBase.InitializeStop(False, True, _
            enuPriceUnit.ATR, _
            enuTerm.Medium, _
            False, _
            True, _
            False, _
            enuEntryCalcOptions.Touch, _
            False)

        MyBase.InitializeDescription("Next Pivot Point", "Next Pivot Point", sDescription, "NP")

        picBmp = modStops.gofrmPictures.picNextPivotPoint.Image
        ' One display line; asLineNames is still Nothing here, so no line names are supplied.
        MyBase.InitializeDisplaySettings(1, asLineNames, agLineColor, anLineStyle, anLineWidth, picBmp)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String
            Dim sTerm As String

            ' Any term value outside Short, Medium and Long falls through to the "? Term" text
            ' rather than failing.
            Select Case MyBase.mnTerm
                Case enuTerm.Short
                    sTerm = "short Term"
                Case enuTerm.Medium
                    sTerm = "medium Term"
                Case enuTerm.Long
                    sTerm = "long Term"
                Case Else
                    sTerm = "? Term"
            End Select

            ' Every branch builds the same text, so the unit never changes the summary; a unit
            ' other than Points, Percent or ATR also trips Debug.Assert in debug builds.
            Select Case MyBase.mnUnit
                Case enuPriceUnit.Points
                    sSummary = "Next Pivot Point exit (" & sTerm & ")."
                Case enuPriceUnit.Percent
                    sSummary = "Next Pivot Point exit (" & sTerm & ")."
                Case enuPriceUnit.ATR
                    sSummary = "Next Pivot Point exit (" & sTerm & ")."
                Case Else
                    Debug.Assert(False)
                    sSummary = "Next Pivot Point exit (" & sTerm & ")."
            End Select

            Return sSummary
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As TypeExitInfo)
        Dim oZZ As CCalculationsBase
        Dim oOTDP As COTDPBase
        Dim anHigh() As Integer
        Dim anLow() As Integer
        Dim afCalcParam() As Single = {1}
        Dim nRec As Integer
        Dim nHigh As Integer
        Dim nLow As Integer

        ' Under Option Strict Off this is an implicit cast, so the object passed as CNSDPBase must
        ' really be a COTDPBase or the assignment throws InvalidCastException.
        oOTDP = oDP
        ' The calculation is keyed by type, the stop's term and afCalcParam, so Plot's zigzag and
        ' this exit use the same term setting.
        oZZ = oOTDP.GetDPCalculation(enuDPCalculationType.ZigZagBars, MyBase.mnTerm, afCalcParam)

        anHigh = oZZ.ArrayIntegerData(0)
        anLow = oZZ.ArrayIntegerData(1)

        If anHigh Is Nothing Or anLow Is Nothing Then Exit Sub          ' can happen when series is heavily zoomed-in

        ' The stop is marked active only once both pivot arrays exist; the early exit above leaves
        ' tExitInfo untouched.
        tExitInfo.bActive = True

        ' The scan starts at the entry record itself and can run to the last record, but the Exit
        ' For below means only the first record with a pivot after entry decides the result.
        For nRec = lEntryRec To oDP.NumRec - 1
            nHigh = anHigh(nRec)
            nLow = anLow(nRec)

            ' Example: with nExitBar 50, a record whose high and low pivots are both at 50 or
            ' later cannot move the exit earlier, so the scan stops.
            If (nHigh >= tExitInfo.nExitBar And nLow >= tExitInfo.nExitBar) Then Exit For       ' replacement signal already found, no need to look for it again

            ' When both pivots lie after entry, the second test compares against the
            ' already-lowered nExitBar, so the earlier pivot wins. Example: entry 10, nExitBar 40,
            ' nHigh 14, nLow 13 gives 14 first, then 13.
            If (nHigh > lEntryRec Or nLow > lEntryRec) Then
                If (nHigh > lEntryRec And nHigh < tExitInfo.nExitBar) Then
                    tExitInfo.nExitBar = nHigh
                    tExitInfo.nSigExit = enuStops.enuStopNextPivot
                End If

                If (nLow > lEntryRec And nLow < tExitInfo.nExitBar) Then
                    tExitInfo.nExitBar = nLow
                    tExitInfo.nSigExit = enuStops.enuStopNextPivot
                End If

                Exit For                ' trade ends with the first of the two
            End If
        Next nRec

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)

        ' With no records there is nothing to draw.
        If oDP.NumRec <= 0 Then Exit Sub

        PlotPriceZigZag(oDP, oIndicators, oPlot, MyBase.mnTerm, 1, 0, oDP.NumRec - 1, MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))

    End Sub

End Class
