' Draws an option position's profit curves as a percent of margin across a range of underlying
' prices, one curve per valuation date. Initialize stores the inputs, then CalculateProfit fills
' six parallel 101-point arrays and the five dates, and DetermineScales maps price and percent
' onto pixels through the two scale records. Repainting runs DrawCurves, which draws the grid,
' axes and labels via DrawScales before the strike lines, level lines, date legend and curves. A
' size change reruns only DetermineScales, so the profit arrays are computed once per Initialize
' call.
Imports CallaRo
Imports PelviLix
Imports System.Math
Imports System.Drawing.Drawing2D
Friend Class ctlProfitCurves
    ''' <summary>
    ''' Pixel inset used for the device-scale X origin.
    ''' </summary>
    Const OFFSET As Integer = 5
    ''' <summary>
    ''' Pixels reserved left of the plot for dollar labels; DetermineScales sets it to 80 when
    ''' dollar gain is drawn.
    ''' </summary>
    Dim LEFTMARGIN As Integer = 0

    Dim moDP As COTDPBase
    Dim mnCurrentRec As Integer
    Dim mcolPositions As List(Of CPositionInfo)
    Dim mfCommissionsPerContract As Single
    Dim mfIVMultiplier As Single
    Dim mfProfitLevel As Single
    Dim mfLossLevel As Single
    Dim mbDrawDollarGain As Boolean
    ''' <summary>
    ''' Divisor for every profit percentage; CalculateProfit replaces zero with 1 so the divisions
    ''' cannot fail.
    ''' </summary>
    Dim mdMargin As Double  ' total margin

    ''' <summary>
    ''' Underlying prices for the 101 plot points; each profit array below shares its index, so
    ''' element i of every curve belongs to mafPrice(i).
    ''' </summary>
    Dim mafPrice() As Single
    Dim mafProfitAtExpiration() As Single
    Dim mafProfitAtCurrentBar() As Single
    Dim mafProfitAtDate1() As Single
    Dim mafProfitAtDate2() As Single
    Dim mafProfitAtDate3() As Single
    ''' <summary>
    ''' Pixel rectangle of the plot area, rebuilt from the control size in DetermineScales.
    ''' </summary>
    Dim mtDevScale As tScale
    ''' <summary>
    ''' Price and percent range of the plot; X spans the price array and Y is symmetric about zero
    ''' percent.
    ''' </summary>
    Dim mtUserScale As tScale

    Dim mdEntryDate As Date
    Dim mdDate1 As Date
    Dim mdDate2 As Date
    Dim mdDate3 As Date
    Dim mdExpDate As Date
    Dim mdMultiplierDate As Date

    ''' <summary>
    ''' Order matters: CalculateProfit must fill the arrays before DetermineScales reads them, and
    ''' Refresh then paints synchronously. The list is held by reference, so later edits to it show
    ''' up on repaint, while the profit arrays stay as computed here.
    ''' </summary>
    Friend Sub Initialize(ByVal oDP As COTDPBase, ByVal nCurrentRec As Integer, ByVal colPositions As List(Of CPositionInfo), ByVal bEditable As Boolean, ByVal fCommissionsPerContract As Single, ByVal fIVMultiplier As Single, ByVal fLossLevel As Single, ByVal fProfitLevel As Single, ByVal bDrawDollarGain As Boolean, ByVal dMultiplierDate As Date)
        moDP = oDP
        mcolPositions = colPositions

        mnCurrentRec = nCurrentRec
        mfCommissionsPerContract = fCommissionsPerContract
        mfIVMultiplier = fIVMultiplier
        mfProfitLevel = fProfitLevel
        mfLossLevel = fLossLevel
        mbDrawDollarGain = bDrawDollarGain
        mdMultiplierDate = dMultiplierDate

        ' Recomputes everything from the new inputs; earlier results are discarded.
        CalculateProfit()
        DetermineScales()
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds the price axis and the profit for each of the five valuation dates at every price
    ''' point.
    ''' </summary>
    Private Sub CalculateProfit()
        Dim dOutlayAtEntry As Double
        Dim dOutlay As Double
        Dim fPriceAtEntry As Single
        Dim nEntryRec As Integer
        Dim fATR As Single
        Dim fPriceMin As Single
        Dim fPriceMax As Single
        Dim i As Integer
        Dim bMargin As Boolean
        Dim bSimulation As Boolean

        bSimulation = (goGlobals.Mode <> enuMode.optimize)
        ' Arrays are allocated before the data guard, so drawing code always finds 101-element
        ' arrays even when there is no data.
        ReDim mafPrice(100)
        ReDim mafProfitAtExpiration(100)
        ReDim mafProfitAtCurrentBar(100)
        ReDim mafProfitAtDate1(100)
        ReDim mafProfitAtDate2(100)
        ReDim mafProfitAtDate3(100)
        If moDP Is Nothing OrElse moDP.NumRec <= 0 Then Exit Sub

        ' 1 Jan 1970 is a "not found" marker; the loop keeps the earliest option expiration.
        mdExpDate = New Date(1970, 1, 1)
        For i = 0 To mcolPositions.Count - 1
            With mcolPositions(i)
                If .SymbolType = enuSymbolType.Option Then
                    If .Contract.ExpirationDate < mdExpDate OrElse mdExpDate = New Date(1970, 1, 1) Then mdExpDate = .Contract.ExpirationDate

                    ' fPriceMax starts at 0 and fPriceMin uses 0 as "unset", so the range ends up
                    ' covering the lowest to highest option strike.
                    If .Contract.StrikePrice > fPriceMax Then fPriceMax = .Contract.StrikePrice
                    If .Contract.StrikePrice < fPriceMin Or fPriceMin = 0 Then fPriceMin = .Contract.StrikePrice
                End If
            End With
        Next

        ' With no option legs, the range collapses to the close at the current record and the
        ' expiration defaults to one month later.
        If fPriceMin = 0 Then fPriceMin = moDP.Close(mnCurrentRec)
        If fPriceMax = 0 Then fPriceMax = fPriceMin
        If mdExpDate = New Date(1970, 1, 1) Then mdExpDate = moDP.Date(mnCurrentRec).AddMonths(1)
        fATR = moDP.ATR(mnCurrentRec)
        ' Widens the range by 10 ATR each side, floored at 1 and rounded. Example: strikes 95 and
        ' 105 with an ATR of 2 give 75 to 125.
        fPriceMin -= 10 * fATR
        fPriceMax += 10 * fATR
        If fPriceMin < 1 Then fPriceMin = 1
        fPriceMin = Round(fPriceMin, 0)
        fPriceMax = Round(fPriceMax, 0)

        ' Value of the whole position at entry; each curve point is the change from this value.
        dOutlayAtEntry = CTradeStats.PositionValueAtEntry(mcolPositions)
        dOutlay = 0
        Dim fBidAskSpread As Single = CTradeStats.CalcOptionBidAskSpread(mcolPositions)

        ' The current record is treated as the entry, so nEntryRec below finds that same bar by
        ' date.
        mdEntryDate = moDP.Date(mnCurrentRec)

        mdMargin = CTradeStats.Margin(mcolPositions, 1)
        If mdMargin = 0 Then
            mdMargin = 1
        End If

        nEntryRec = moDP.FindRecordByDate(mdEntryDate)
        fPriceAtEntry = moDP.Close(nEntryRec)

        ' Intermediate dates fall at one quarter, one half and three quarters of the way to
        ' expiration. Example: 40 days to expiration gives entry +10, +20 and +30 days.
        mdDate1 = mdEntryDate.AddDays(mdExpDate.Subtract(mdEntryDate).TotalDays / 4)
        mdDate2 = mdEntryDate.AddDays(mdExpDate.Subtract(mdEntryDate).TotalDays / 2)
        mdDate3 = mdEntryDate.AddDays(mdExpDate.Subtract(mdEntryDate).TotalDays * 3 / 4)
        For i = 0 To 100
            ' Steps divide by 100 across the 101 points, so index 100 lands on fPriceMax; it is
            ' also set to fPriceMax explicitly. Example: 75 to 125 gives a step of 0.5, so index
            ' 99 lands at 124.5.
            mafPrice(i) = fPriceMin + (fPriceMax - fPriceMin) * (1.0# * i / 100)
            If i = 100 Then mafPrice(i) = fPriceMax

            ' Each call differs only in the valuation date: expiration, the entry date itself (the
            ' black current-bar curve), then the three intermediate dates. Profit is 100 × (value
            ' − entry value) / margin; e.g. a gain of 250 on a margin of 5000 gives 5%.
            dOutlay = CTradeStats.PositionValueWithIV(mcolPositions, nEntryRec, mfIVMultiplier, mdEntryDate, mdExpDate, mdMultiplierDate, fPriceAtEntry, mafPrice(i), mfCommissionsPerContract)
            mafProfitAtExpiration(i) = 100 * (dOutlay - dOutlayAtEntry) / mdMargin

            dOutlay = CTradeStats.PositionValueWithIV(mcolPositions, nEntryRec, mfIVMultiplier, mdEntryDate, mdEntryDate, mdMultiplierDate, fPriceAtEntry, mafPrice(i), mfCommissionsPerContract)
            mafProfitAtCurrentBar(i) = 100 * (dOutlay - dOutlayAtEntry) / mdMargin


            dOutlay = CTradeStats.PositionValueWithIV(mcolPositions, nEntryRec, mfIVMultiplier, mdEntryDate, mdDate1, mdMultiplierDate, fPriceAtEntry, mafPrice(i), mfCommissionsPerContract)
            mafProfitAtDate1(i) = 100 * (dOutlay - dOutlayAtEntry) / mdMargin

            dOutlay = CTradeStats.PositionValueWithIV(mcolPositions, nEntryRec, mfIVMultiplier, mdEntryDate, mdDate2, mdMultiplierDate, fPriceAtEntry, mafPrice(i), mfCommissionsPerContract)
            mafProfitAtDate2(i) = 100 * (dOutlay - dOutlayAtEntry) / mdMargin

            dOutlay = CTradeStats.PositionValueWithIV(mcolPositions, nEntryRec, mfIVMultiplier, mdEntryDate, mdDate3, mdMultiplierDate, fPriceAtEntry, mafPrice(i), mfCommissionsPerContract)
            mafProfitAtDate3(i) = 100 * (dOutlay - dOutlayAtEntry) / mdMargin

        Next
    End Sub

    ''' <summary>
    ''' Sets the device rectangle from the control size and a symmetric percent range from the
    ''' extremes of all five curves.
    ''' </summary>
    Private Sub DetermineScales()
        Dim fMin As Single
        Dim fMax As Single
        Dim i As Integer
        Dim nXMargin As Integer = 50
        Dim nYMargin As Integer = 5


        ' Exits if CalculateProfit has not run yet, e.g. when a resize comes before Initialize.
        If mafProfitAtExpiration Is Nothing Then Exit Sub

        If mbDrawDollarGain Then
            LEFTMARGIN = 80
        End If

        ' The device Y origin is OFFSET − nYMargin = 0. The 50-pixel X margin leaves room for the
        ' percent labels drawn right of the plot.
        With mtDevScale
            .fOriginX = OFFSET + LEFTMARGIN
            .fOriginY = OFFSET - nYMargin
            .fWidth = Me.Width - 10 - nXMargin - LEFTMARGIN
            .fHeight = Me.Height - 10 - 2 * nYMargin
        End With

        fMin = mafProfitAtExpiration(0)
        ' fMax starts at 0, so the top of the range is never below zero.
        fMax = 0

        For i = 0 To mafProfitAtExpiration.Length - 1
            If mafProfitAtExpiration(i) > fMax Then fMax = mafProfitAtExpiration(i)
            If mafProfitAtExpiration(i) < fMin Then fMin = mafProfitAtExpiration(i)

            If mafProfitAtCurrentBar(i) > fMax Then fMax = mafProfitAtCurrentBar(i)
            If mafProfitAtCurrentBar(i) < fMin Then fMin = mafProfitAtCurrentBar(i)

            If mafProfitAtDate1(i) > fMax Then fMax = mafProfitAtDate1(i)
            If mafProfitAtDate1(i) < fMin Then fMin = mafProfitAtDate1(i)

            If mafProfitAtDate2(i) > fMax Then fMax = mafProfitAtDate2(i)
            If mafProfitAtDate2(i) < fMin Then fMin = mafProfitAtDate2(i)

            If mafProfitAtDate3(i) > fMax Then fMax = mafProfitAtDate3(i)
            If mafProfitAtDate3(i) < fMin Then fMin = mafProfitAtDate3(i)

        Next

        ' Pads the extremes: an all-positive fMin becomes −10 so a loss band is always visible;
        ' below −50 it drops by 10, otherwise it grows by 20%. Example: fMin −60 becomes −70; fMax
        ' 30 becomes 36.
        If fMin > 0 Then
            fMin = -10
        ElseIf fMin < -50 Then
            fMin -= 10
        Else
            fMin *= 1.2!
        End If

        If fMax > 50 Then
            fMax *= 1.1!
        Else
            fMax *= 1.2!
        End If

        ' With M = Max(fMax, −fMin), Y runs from +M at the origin down to −M, which keeps zero
        ' percent vertically centered. Example: fMax 36 and fMin −70 give origin 70 and height
        ' −140.
        With mtUserScale
            .fOriginX = mafPrice(0)
            .fOriginY = Max(fMax, -fMin)
            .fWidth = mafPrice(mafPrice.Length - 1) - mafPrice(0)
            .fHeight = -2 * Max(fMax, -fMin)
        End With
    End Sub

    ''' <summary>
    ''' Paint routine; the guards skip drawing until Initialize has supplied a non-empty position
    ''' list.
    ''' </summary>
    Private Sub DrawCurves(ByVal oGraphics As Graphics)
        Dim nAdd As Integer
        Dim fXPos As Single
        Dim ptPoint() As PointF
        Dim penDash As Pen
        Dim i As Integer

        If mafProfitAtExpiration Is Nothing Then
            Exit Sub
        End If
        If mcolPositions Is Nothing Then
            Exit Sub
        End If

        If mcolPositions.Count = 0 Then
            Exit Sub
        End If

        ' Moves the date legend right of the dollar-label margin so the two do not overlap.
        If mbDrawDollarGain Then
            nAdd = LEFTMARGIN + 7
        End If

        ' Grid and axes go first so the lines and curves below are drawn over them.
        DrawScales(oGraphics)

        ' A vertical black line marks each option leg's strike price.
        For i = 0 To mcolPositions.Count - 1
            If mcolPositions(i).SymbolType = enuSymbolType.Option Then
                Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mcolPositions(i).Contract.StrikePrice, 0.0!, fXPos)
                oGraphics.DrawLine(Pens.Black, fXPos, mtDevScale.fOriginY, fXPos, mtDevScale.fOriginY + mtDevScale.fHeight)
            End If
        Next

        ' Loss and profit levels are drawn as dashed vertical lines only when positive; each pen
        ' is disposed right after use.
        If mfLossLevel > 0 Then
            penDash = New Pen(Color.Red)
            penDash.DashStyle = Drawing2D.DashStyle.Dash
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mfLossLevel, 0.0!, fXPos)
            oGraphics.DrawLine(penDash, fXPos, mtDevScale.fOriginY, fXPos, mtDevScale.fOriginY + mtDevScale.fHeight)
            penDash.Dispose()
            oGraphics.DrawString(Format(mfLossLevel, "currency"), Font, Brushes.Red, fXPos, mtDevScale.fOriginY)
        End If

        If mfProfitLevel > 0 Then
            penDash = New Pen(Color.DarkGreen)
            penDash.DashStyle = DashStyle.Dash
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mfProfitLevel, 0.0!, fXPos)
            oGraphics.DrawLine(penDash, fXPos, mtDevScale.fOriginY, fXPos, mtDevScale.fOriginY + mtDevScale.fHeight)
            penDash.Dispose()
            oGraphics.DrawString(Format(mfProfitLevel, "currency"), Font, Brushes.DarkGreen, fXPos, mtDevScale.fOriginY + 10)
        End If

        ' Date legend, one per line; each brush color matches the pen of the curve for that date
        ' below.
        oGraphics.DrawString(mdEntryDate.ToString("dd MMM yy"), Font, Brushes.Black, nAdd, 0)
        oGraphics.DrawString(mdDate1.ToString("dd MMM yy"), Font, Brushes.LimeGreen, nAdd, Font.Height)
        oGraphics.DrawString(mdDate2.ToString("dd MMM yy"), Font, Brushes.Orange, nAdd, Font.Height * 2)
        oGraphics.DrawString(mdDate3.ToString("dd MMM yy"), Font, Brushes.Magenta, nAdd, Font.Height * 3)
        oGraphics.DrawString(mdExpDate.ToString("dd MMM yy"), Font, Brushes.Blue, nAdd, Font.Height * 4)

        ' Each curve is converted point by point to device coordinates and drawn as one polyline;
        ' the expiration curve is drawn last so it lies on top.
        ReDim ptPoint(mafProfitAtCurrentBar.Length - 1)
        For i = 0 To mafProfitAtCurrentBar.Length - 1
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtCurrentBar(i), ptPoint(i).X, ptPoint(i).Y)
        Next
        oGraphics.DrawLines(Pens.Black, ptPoint)

        ReDim ptPoint(mafProfitAtDate1.Length - 1)
        For i = 0 To mafProfitAtDate1.Length - 1
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtDate1(i), ptPoint(i).X, ptPoint(i).Y)
        Next
        oGraphics.DrawLines(Pens.LimeGreen, ptPoint)

        ReDim ptPoint(mafProfitAtDate2.Length - 1)
        For i = 0 To mafProfitAtDate2.Length - 1
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtDate2(i), ptPoint(i).X, ptPoint(i).Y)
        Next
        oGraphics.DrawLines(Pens.Orange, ptPoint)

        ReDim ptPoint(mafProfitAtDate3.Length - 1)
        For i = 0 To mafProfitAtDate3.Length - 1
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtDate3(i), ptPoint(i).X, ptPoint(i).Y)
        Next
        oGraphics.DrawLines(Pens.Magenta, ptPoint)

        ReDim ptPoint(mafProfitAtExpiration.Length - 1)
        For i = 0 To mafProfitAtExpiration.Length - 1
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtExpiration(i), ptPoint(i).X, ptPoint(i).Y)
        Next
        oGraphics.DrawLines(Pens.Blue, ptPoint)
    End Sub

    'draws the grid, the axis and the percent and price scales
    Private Sub DrawScales(ByVal oGraphics As Graphics)
        Dim fPriceDiff As Single
        Dim fPercDiff As Single

        fPriceDiff = Abs(mtUserScale.fWidth / 20)
        Call DeterminePriceFormat(mtUserScale.fWidth, fPriceDiff)

        fPercDiff = Abs(mtUserScale.fHeight / 20)
        Call DeterminePriceFormat(mtUserScale.fHeight, fPercDiff)

        Call DrawGrid(oGraphics, fPriceDiff, fPercDiff)
        Call DrawAxis(oGraphics, fPriceDiff, fPercDiff)
        Call DrawPriceScale(oGraphics, mtUserScale.fOriginX, mtUserScale.fOriginX + mtUserScale.fWidth)
        Call DrawPercentScale(oGraphics, mtUserScale.fOriginY + mtUserScale.fHeight, mtUserScale.fOriginY)
    End Sub

    'draws the grid according to the scales
    Private Sub DrawGrid(ByVal oGraphics As Graphics, _
                                    ByVal fPriceTick As Single, _
                                    ByVal fPercTick As Single)
        ' Draws light gray vertical lines at price ticks and horizontal lines at percent ticks.
        Dim fPrice As Single
        Dim fPerc As Single
        Dim fX As Single
        Dim fY As Single

        fPrice = mafPrice(0)
        ' Fix truncates toward zero, so for a positive left edge the first line lies at or left of
        ' the plot edge; the Do loop always draws at least one line.
        fPrice = fPriceTick * Fix(fPrice / fPriceTick)

        Do
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, fPrice, 0.0!, fX, fY)

            oGraphics.DrawLine(Pens.LightGray, fX, mtDevScale.fOriginY, fX, mtDevScale.fOriginY + mtDevScale.fHeight)

            fPrice = fPrice + fPriceTick
        Loop While fPrice < mafPrice(mafPrice.Length - 1)

        ' Percentage
        fPerc = mtUserScale.fOriginY + mtUserScale.fHeight
        ' Starts from −M at the bottom of the range and steps up to just below +M.
        fPerc = fPercTick * Fix(fPerc / fPercTick)

        Do
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0.0!, fPerc, fX, fY)

            oGraphics.DrawLine(Pens.LightGray, mtDevScale.fOriginX, fY, mtDevScale.fOriginX + mtDevScale.fWidth, fY)

            fPerc = fPerc + fPercTick
        Loop While fPerc < mtUserScale.fOriginY

    End Sub


    'draws the axis lines and the tick marks according to the scales
    Private Sub DrawAxis(ByVal oGraphics As Graphics, _
                                    ByVal fPriceTick As Single, _
                                    ByVal fPercTick As Single)
        ' Draws the zero-percent line, the right axis, and short tick marks on both.
        Dim fPrice As Single
        Dim fPerc As Single
        Dim fX As Single
        Dim fY As Single

        ' now a line for the zero percent level
        Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(0), 0.0!, fX, fY)

        ' Y of zero percent comes from scaling price mafPrice(0), percent 0; with the symmetric Y
        ' range it sits mid-plot.
        oGraphics.DrawLine(Pens.Black, mtDevScale.fOriginX, fY, mtDevScale.fOriginX + mtDevScale.fWidth, fY)

        ' draw the right axis
        oGraphics.DrawLine(Pens.Black, _
                                mtDevScale.fOriginX + mtDevScale.fWidth, mtDevScale.fOriginY, _
                                mtDevScale.fOriginX + mtDevScale.fWidth, mtDevScale.fOriginY + mtDevScale.fHeight)

        fPrice = mafPrice(0)
        fPrice = fPriceTick * Fix(fPrice / fPriceTick)

        Do
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, fPrice, 0.0!, fX, fY)

            ' Price ticks are 2 pixels either side of the zero line, not at the bottom edge.
            oGraphics.DrawLine(Pens.Black, fX, fY - 2, fX, fY + 2)

            fPrice = fPrice + fPriceTick
        Loop While fPrice < mafPrice(mafPrice.Length - 1)

        fPerc = mtUserScale.fOriginY + mtUserScale.fHeight
        fPerc = fPercTick * Fix(fPerc / fPercTick)

        Do
            Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0.0!, fPerc, fX, fY)

            ' Percent ticks extend 2 pixels right of the right axis.
            oGraphics.DrawLine(Pens.Black, mtDevScale.fOriginX + mtDevScale.fWidth, fY, _
                                mtDevScale.fOriginX + mtDevScale.fWidth + 2, fY)

            fPerc = fPerc + fPercTick
        Loop While fPerc < mtUserScale.fOriginY

    End Sub


    'draw the price scale (x - axis)
    Private Sub DrawPriceScale(ByVal oGraphics As Graphics, _
                                    ByVal fMin As Single, _
                                    ByVal fMax As Single)
        ' Labels the price axis from the top of the range downward, spacing labels by the width of
        ' the widest currency string.
        Dim sf As New StringFormat
        Dim nMaxNumLabels As Integer
        Dim fPriceDiff As Single
        Dim fPrice As Single
        Dim fX As Single
        Dim fY As Single
        Dim fLabelWidth As Single
        Dim sFormat As String

        fLabelWidth = oGraphics.MeasureString(Format(fMax, "currency"), Font).Width
        ' Leaves 10% spacing between labels; the assignment to Integer rounds. Example: 400 pixels
        ' and a 50-pixel label give 7 labels.
        nMaxNumLabels = mtDevScale.fWidth / (fLabelWidth * 1.1)

        If nMaxNumLabels < 1 Then
            sf.Dispose()
            Exit Sub
        End If

        sf.Alignment = StringAlignment.Center

        ' Example: range 75 to 125 with 7 labels gives 7.14, rounded by DeterminePriceFormat to
        ' 10; labels are then 120, 110 and down to 80.
        fPriceDiff = (fMax - fMin) / nMaxNumLabels
        sFormat = DeterminePriceFormat(fMax, fPriceDiff)

        fPrice = fPriceDiff * Fix(fMax / fPriceDiff)
        ' The first test fails when the step is zero or not a number, so the loop cannot run
        ' forever on a degenerate step.
        If fPrice - fPriceDiff < fPrice AndAlso (fMax > fMin) Then
            ' Stops once the next label would be within a quarter step of the lower bound.
            Do While fPrice - fPriceDiff / 4 > fMin
                Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, fPrice, 0.0!, fX, fY)

                ' Skips labels whose right half would run past the right axis.
                If (fX + fLabelWidth / 2) < mtDevScale.fOriginX + mtDevScale.fWidth Then
                    oGraphics.DrawString(Format(fPrice, "currency"), Font, Brushes.Black, fX, fY + 4, sf)
                    oGraphics.DrawLine(Pens.Black, fX, fY - 4, fX, fY + 4)
                End If

                fPrice = fPrice - fPriceDiff
            Loop
        End If
        sf.Dispose()
    End Sub

    'draw the percent scale (y - axis)
    Private Sub DrawPercentScale(ByVal oGraphics As Graphics, _
                                    ByVal fMin As Single, _
                                    ByVal fMax As Single)
        ' Labels the percent axis to the right of the plot and, when dollar gain is on, the
        ' matching dollar amount to the left.
        Dim sf As New StringFormat
        Dim sf2 As New StringFormat
        Dim nMaxNumLabels As Integer
        Dim fPercDiff As Single
        Dim fPerc As Single
        Dim fX As Single
        Dim fY As Single
        Dim fLabelHeight As Single
        Dim sFormat As String

        fLabelHeight = oGraphics.MeasureString(Format(fMax / 100.0!, "0.0%"), Font).Height
        ' Allows two label heights per label. Example: 300 pixels with 15-pixel labels give 10
        ' labels; a range of −70 to 70 then gives a step of 14, rounded to 20, and labels 60 down
        ' to −60.
        nMaxNumLabels = mtDevScale.fHeight / (fLabelHeight * 2)

        If nMaxNumLabels < 1 Then
            sf.Dispose()
            sf2.Dispose()
            Exit Sub
        End If

        sf.LineAlignment = StringAlignment.Center
        sf2.LineAlignment = StringAlignment.Center
        sf2.Alignment = StringAlignment.Far

        fPercDiff = (fMax - fMin) / nMaxNumLabels
        sFormat = DeterminePriceFormat(Max(Abs(fMax), Abs(fMin)), fPercDiff)

        fPerc = fPercDiff * Fix(fMax / fPercDiff)
        ' Same guard as the price scale: a zero or invalid step skips the loop.
        If fPerc - fPercDiff < fPerc AndAlso (fMax > fMin) Then
            Do While fPerc - fPercDiff / 4 > fMin
                Call CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0.0!, fPerc, fX, fY)

                oGraphics.DrawString(Format(fPerc / 100.0!, "0.0%"), Font, _
                                    Brushes.Black, mtDevScale.fOriginX + mtDevScale.fWidth + 6, fY, sf)
                ' draw marking at right axis
                oGraphics.DrawLine(Pens.Black, _
                                     mtDevScale.fOriginX + mtDevScale.fWidth, fY, _
                                     mtDevScale.fOriginX + mtDevScale.fWidth + 4, fY)
                ' Converts the percent back to dollars through the same margin used in
                ' CalculateProfit; e.g. 20% of a 5000 margin is labeled 1000.
                If mbDrawDollarGain = True Then
                    ' draw dollar value at y - axis left
                    oGraphics.DrawString(Format(mdMargin * fPerc / 100.0#, "currency"), Font, _
                                                       Brushes.Black, mtDevScale.fOriginX - 2, fY, sf2)
                End If
                fPerc = fPerc - fPercDiff
            Loop
        End If
        sf.Dispose()
        sf2.Dispose()
    End Sub

    ''' <summary>
    ''' Rounds fPriceDiff in place to 2, 5 or 10 times a power of ten and returns a number format
    ''' with matching decimals. Example: 0.37 scales to 3.7 at power −1, becomes 0.5 with "0.0"; 37
    ''' becomes 50 with "0"; 7 becomes 10 with "0".
    ''' </summary>
    Private Function DeterminePriceFormat(ByVal fMax As Single, _
                                    ByRef fPriceDiff As Single) As String
        Dim sFormat As String
        Dim nPower As Integer

        ' Zero or negative steps are left unchanged.
        If fPriceDiff <= 0 Then
            Return "0"
        End If

        If fPriceDiff < 1.0# Or _
            fPriceDiff > 10.0# Then
            ' Values already between 1 and 10 skip scaling, leaving nPower at 0. Fix truncates
            ' toward zero, so the extra decrement is needed to bring fractions such as 0.37 (Log10
            ' −0.43) into the 1 to 10 band.
            nPower = Fix(Log10(fPriceDiff))
            If nPower <= 0 Then
                nPower -= 1
            End If
            fPriceDiff /= 10 ^ nPower
        End If

        sFormat = TIIf(nPower < 0, "0." & New String("0"c, Abs(nPower)), "0")

        If fPriceDiff < 2.0# Then
            fPriceDiff = 2 * 10 ^ nPower
        ElseIf fPriceDiff >= 2.0# And fPriceDiff < 5.0# Then
            fPriceDiff = 5 * 10 ^ nPower
        Else
            ' Rounding up to 10 moves to the next power, so the decimals are taken from nPower +
            ' 1.
            fPriceDiff = 10 * 10 ^ nPower
            sFormat = TIIf(nPower + 1 < 0, "0." & New String("0"c, Abs(nPower + 1)), "0")
        End If

        ' Values with more than five integer digits get a thousands-separator prefix.
        If Len(Format(Fix(fMax), "0")) > 5 Then
            sFormat = "#,###,###,###,##" & sFormat
        End If


        Return sFormat
    End Function

    ''' <summary>
    ''' The device rectangle depends on Width and Height, so the scales are rebuilt before
    ''' repainting; profit data is not recalculated.
    ''' </summary>
    Private Sub ctlProfitCurves_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Call DetermineScales()
        Me.Refresh()
    End Sub

    Private Sub ctlProfitCurves_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Call DrawCurves(e.Graphics)
    End Sub
End Class
