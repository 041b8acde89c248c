' Drives the option finder's prices grid and a 3D implied-volatility surface viewer. Grid events
' highlight the new-position rows, limit key input, format price and greek columns, and send a
' clicked expiration and strike to the option chain tab. The viewer first caches one modeled
' option-parameter record per bar of moDP. A selected bar index (mnVolatilityBar) and its date are
' then set by the scrollbar, the date picker or the animation timer. Every such change goes
' through UpdateFormFields, which rebuilds the surface. InitVolatilityViewer must run before
' BuildDataset, because BuildDataset reads the cached records by bar index.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Chart3D
Imports CallaRo
Imports CallaRo.NSConstants
Imports CallaRo.mod2
Imports CallaRo.modLocalize
Imports QuariRex.Base
Imports QuariRex.Utility
Imports PelviLix
Imports NSIndicators.mod2

Partial Public Class ctlOptionFinder
    Inherits CallaRo.ctlBase

    Public Delegate Sub OnCancelEventHandler()
    Public Delegate Sub OnTradeEventHandler(ByVal oTradePlan As ITradePlan, ByVal bCopyLong As Boolean)
    Public Delegate Sub OnTradePlanEventHandler(ByVal oTradePlan As ITradePlan, ByVal bCopyLong As Boolean)

    ''' <summary>
    ''' The mnNewPositions rows just above the final row are shaded yellow, and the final row has
    ''' its Position and Trade cells blanked. For example, with RowCount 10 and mnNewPositions 2,
    ''' rows 7 and 8 are shaded and row 9 is cleared.
    ''' </summary>
    Private Sub tdbPrices_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbPrices.FetchRowStyle
        If ((e.Row >= tdbPrices.RowCount - 1 - mnNewPositions) AndAlso (e.Row < tdbPrices.RowCount - 1)) Then
            e.CellStyle.BackColor = Color.LightYellow
        ElseIf (e.Row = tdbPrices.RowCount - 1) Then
            tdbPrices(e.Row, "Position") = ""
            tdbPrices(e.Row, "Trade") = ""
        End If
    End Sub

    Private Sub tdbPrices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbPrices.Click
        Dim sSymbol As String
        Dim dDate As Date
        Dim fStrike As Single


        ' Clicks on no row, on the final row or on a row without an expiration are ignored, so
        ' only real option rows reach the chain.
        If tdbPrices.SelectedRows.Count = 0 Then Exit Sub

        If tdbPrices.SelectedRows(0) = tdbPrices.RowCount - 1 Then Exit Sub
        If IsDBNull(tdbPrices(tdbPrices.SelectedRows(0), "Expiration")) Then Exit Sub
        sSymbol = moDP.Symbol
        dDate = CType(tdbPrices(tdbPrices.SelectedRows(0), "Expiration"), Date)
        fStrike = CType(tdbPrices(tdbPrices.SelectedRows(0), "Strike"), Single)

        ' Authorized users are sent to the second-to-last tab.
        If goSecurity.AuthorizedOptionsModule3 Then
            tabOptionAreas.SelectedIndex = tabOptionAreas.TabPages.Count - 2
        Else
            'Just add selection to the last tab, if security does not allow tab selection
            tabOptionAreas.SelectedIndex = tabOptionAreas.TabPages.Count - 1
        End If

        ctlOptionChain.SelectOption(dDate, fStrike)

    End Sub

    Private Sub tdbPrices_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tdbPrices.KeyPress

        ' Only the digits 0-9 (codes 48-57), the minus sign (45) and backspace (8) get through;
        ' every other key is marked handled and dropped.
        If ((Asc(e.KeyChar) < 48) Or (Asc(e.KeyChar) > 57)) AndAlso (Asc(e.KeyChar) <> 45) Then
            If (Asc(e.KeyChar) <> 8) Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub tdbPrices_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbPrices.FormatText
        Dim bString As Boolean

        ' Empty cells are left untouched.
        If (e.Value = "") Or (e.Value Is Nothing) Then Exit Sub

        bString = True
        ' bString is always True, so each test simply asks whether the column's DataField matches
        ' one of the names, ignoring case.
        If (bString = ((StrComp(e.Column.DataField, "Bid", CompareMethod.Text) = 0) Or (StrComp(e.Column.DataField, "Ask", CompareMethod.Text) = 0) Or (StrComp(e.Column.DataField, "Last", CompareMethod.Text) = 0) Or (StrComp(e.Column.DataField, "Theo Last", CompareMethod.Text) = 0))) Then
            ' Nonzero numeric prices show as the culture's currency symbol plus two decimals, for
            ' example 1.5 becomes "$1.50" under a US culture; zero or non-numeric prices show
            ' blank.
            If (IsNumeric(e.Value) AndAlso CType(e.Value, Single) <> 0) Then
                e.Value = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & Format(CType(e.Value, Single), "0.00")
            Else
                e.Value = ""
            End If
        ElseIf (bString = ((StrComp(e.Column.DataField, "Delta", CompareMethod.Text) = 0) OrElse (StrComp(e.Column.DataField, "Theta", CompareMethod.Text) = 0) OrElse (StrComp(e.Column.DataField, "Gamma", CompareMethod.Text) = 0) OrElse (StrComp(e.Column.DataField, "Vega", CompareMethod.Text) = 0) OrElse (StrComp(e.Column.DataField, "IV", CompareMethod.Text) = 0))) Then
            If (IsNumeric(e.Value)) Then
                e.Value = Format(CType(e.Value, Single), "0.000")
            End If
        Else
        End If
    End Sub

    Private Sub mnuConfigureGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfigurePosition.Click
    End Sub

    Private Sub mnuConfigurePrices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfigurePrices.Click
    End Sub

    Private Sub InitVolatilityViewer()
        Dim i As Integer

        If Not moDP.SupportsOptions Then Exit Sub

        ' The records line up index for index with moDP.ArrDate, so any bar number also indexes
        ' maoArrOptionParams.
        Dim aoArrOptionParams(moDP.NumRec - 1) As TypeOptionableHistoryRecord
        For i = 0 To moDP.NumRec - 1
            moDP.OptionData.GetModeledDataRecord(moDP.ArrDate(i), aoArrOptionParams(i))
        Next i
        maoArrOptionParams = aoArrOptionParams

        sbVolatilityScrollbar.Minimum = 0
        ' Scrollbar positions past the last bar are clamped in sbVolatilityScrollbarValueChanged.
        sbVolatilityScrollbar.Maximum = 10 + (moDP.NumRec - 1)
        ' The viewer opens on the most recent bar.
        mnVolatilityBar = moDP.NumRec - 1
        sbVolatilityScrollbar.Value = mnVolatilityBar
        mdVolatilityDate = moDP.ArrDate(mnVolatilityBar)

        ' A speed of 1 to 10 frames per second, turned into a timer interval by
        ' FramesPerSec_Scroll.
        sbAnimationSpeed.Minimum = 1
        sbAnimationSpeed.Maximum = 10
        sbAnimationSpeed.LargeChange = 1
        sbAnimationSpeed.SmallChange = 1

        Initialize3dChart()
        UpdateFormFields()
    End Sub

    ''' <summary>
    ''' Keeps the date picker and the chart on the same bar; every bar change ends here.
    ''' </summary>
    Private Sub UpdateFormFields()
        dtVolatilityDate.Value = mdVolatilityDate
        BuildDataset()
    End Sub

    Private Sub sbVolatilityScrollbarValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ignores scroll events fired while the control is still initializing.
        If mbInit Then Exit Sub
        If moDP Is Nothing Then Exit Sub

        mnVolatilityBar = sbVolatilityScrollbar.Value
        If mnVolatilityBar > moDP.NumRec - 1 Then mnVolatilityBar = moDP.NumRec - 1
        mdVolatilityDate = moDP.ArrDate(mnVolatilityBar)
        UpdateFormFields()
    End Sub

    Private Sub dtVolatilityDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nBar As Integer

        ' Needs an exact date match in ArrDate; a date with no bar gives -1, shows a message and
        ' leaves the current bar unchanged.
        nBar = Array.IndexOf(moDP.ArrDate, dtVolatilityDate.Value)
        If (nBar < 0) Then
            MsgBox("There is no data available for the selected date", MsgBoxStyle.OkOnly, "Options Data")
        Else
            mnVolatilityBar = nBar
            mdVolatilityDate = moDP.ArrDate(mnVolatilityBar)
            UpdateFormFields()
        End If
    End Sub

    Private Sub Initialize3dChart()
        c1cVolatility3D.ChartGroups(0).ChartType = CType(2, Chart3DTypeEnum)
        c1cVolatility3D.ChartArea.AxisX.Title = "Strike Price"
        c1cVolatility3D.ChartArea.AxisY.Title = "Time to Expiration"
        c1cVolatility3D.ChartArea.AxisZ.Title = "IV"
        ' The Z range 0 to 1 matches the cap of 1 that BuildDataset applies to each IV value.
        c1cVolatility3D.ChartArea.AxisZ.Min = 0
        c1cVolatility3D.ChartArea.AxisZ.Max = 1
    End Sub

    Private Sub BuildDataset()
        Dim nNumXElements As Integer
        Dim nStartY As Integer
        Dim fYIncr As Single
        Dim fCurrentPrice As Single
        Dim fchkPrice As Single
        Dim fBaseStrike As Single = 0
        Dim fStrikeIncr As Single = 0
        Dim fStartX As Single
        Dim fValue(,) As Single
        Dim nXIndex As Integer
        Dim nYIndex As Integer
        Dim fBaseYExp As Single
        Dim fYExp As Single
        Dim tParams As TypeIVParams
        Dim oDS As Chart3DDataSetGrid
        Dim oException As Exception

        ' The underlying price for moneyness is the close of the selected bar.
        fCurrentPrice = moDP.Close(mnVolatilityBar)

        If Not ValidateVolatilityViewer() Then Exit Sub

        Try
            ' Each input falls back to 1 if it cannot be parsed, although ValidateVolatilityViewer
            ' has already checked them.
            nNumXElements = Math.Max(CType(txtMoneynessSegs.Text, Integer), 1)
        Catch oException
            nNumXElements = 1
        End Try

        Try
            nStartY = Math.Max(1, CType(txtMinDays.Text, Integer))
        Catch oException
            nStartY = 1
        End Try

        Try
            ' The day step is (Max - Min) / DaySeg, at least 1; for example, Min 30, Max 180 and
            ' DaySeg 5 give 30 days per step.
            fYIncr = Math.Max(1, (CType(txtMaxDays.Text, Integer) - CType(txtMinDays.Text, Integer)) / CType(txtDaySeg.Text, Integer))
        Catch oException
            fYIncr = 1
        End Try

        ' Set 3D options
        c1cVolatility3D.ChartArea.View.TextRotation = CType(2, TextRotationEnum)

        'Configure C1 Chart Options
        c1cVolatility3D.ChartArea.AxisZ.Min = 0
        c1cVolatility3D.ChartArea.AxisZ.Max = 1
        c1cVolatility3D.ChartGroups(0).Contour.IsZoned = True
        c1cVolatility3D.ChartGroups(0).Contour.IsContoured = True
        c1cVolatility3D.ChartGroups(0).Contour.NumLevels = 40

        ' The base strike and strike step are taken from the current price and the call/put
        ' choice.
        CalculateBaseStrikeAndIncrement(fCurrentPrice, optCall.Checked, True, fBaseStrike, fStrikeIncr)
        fStartX = fBaseStrike - nNumXElements * fStrikeIncr

        ' The grid has 2n+2 strikes and DaySeg+1 expirations. For example, with n 2, base 100 and
        ' step 5, the strikes run 90, 95, 100, 105, 110, 115, starting at fStartX.
        ReDim fValue(2 * nNumXElements + 1, CType(txtDaySeg.Text, Integer))

        If optCall.Checked Then
            tParams = maoArrOptionParams(mnVolatilityBar).tParamsCalls
        Else
            tParams = maoArrOptionParams(mnVolatilityBar).tParamsPuts
        End If

        'Assemble array of IV values
        For nXIndex = 0 To 2 * nNumXElements + 1
            fchkPrice = fBaseStrike + (nXIndex - nNumXElements) * fStrikeIncr
            For nYIndex = 0 To CType(txtDaySeg.Text, Integer)
                ' Moneyness is ln(S/K) / sqrt(T), with T = days/360. For example, S 100, K 95 and
                ' 90 days give T 0.25 and ln(1.0526)/0.5 ≈ 0.103.
                fBaseYExp = System.Math.Log(fCurrentPrice / fchkPrice)
                fYExp = nStartY + nYIndex * fYIncr
                fYExp /= 360
                fBaseYExp /= System.Math.Sqrt(fYExp)
                ' IV is modeled as A·m² + B·m + C + D·T + E·m·T from the bar's fitted call or put
                ' parameters, then capped at 1.
                fValue(nXIndex, nYIndex) = tParams.IVA * fBaseYExp * fBaseYExp + tParams.IVB * fBaseYExp + tParams.IVC + tParams.IVD * fYExp + tParams.IVE * fBaseYExp * fYExp
                fValue(nXIndex, nYIndex) = System.Math.Min(fValue(nXIndex, nYIndex), 1)
                ' Strikes at or below zero get the sentinel -123456, which is set as the dataset's
                ' Hole value below so the chart leaves those points out.
                If fchkPrice <= 0 Then fValue(nXIndex, nYIndex) = -123456
            Next nYIndex
        Next nXIndex

        'Set up 3D grid and send to dataset
        oDS = New Chart3DDataSetGrid(fStartX, nStartY, fStrikeIncr, fYIncr, fValue)
        oDS.Hole = -123456
        c1cVolatility3D.ChartGroups(0).ChartData.SetGrid = oDS

        'Cosmetic configurations of chart
        c1cVolatility3D.ChartArea.AxisZ.Max = 1

    End Sub

    Private Sub cmdAnimateVolatility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Input is validated only when starting; stopping is always allowed.
        If Not mbAnimationPlaying AndAlso Not ValidateVolatilityViewer() Then Exit Sub
        If mbAnimationPlaying Then
            cmdAnimateVolatility.Text = "Animate"
            mbAnimationPlaying = False
            Timer1.Stop()
        Else
            cmdAnimateVolatility.Text = "Stop"
            Timer1.Start()
            mbAnimationPlaying = True
        End If
    End Sub

    ''' <summary>
    ''' Each tick moves one bar forward. At the last bar it stays there and clicks the Animate
    ''' button, which stops the timer and resets the caption.
    ''' </summary>
    Private Sub ProcessTimer()
        If mbAnimationPlaying Then
            mnVolatilityBar += 1
            If mnVolatilityBar > moDP.NumRec - 1 Then
                mnVolatilityBar = moDP.NumRec - 1
                Call cmdAnimateVolatility.PerformClick()
            End If
            mdVolatilityDate = moDP.ArrDate(mnVolatilityBar)
            UpdateFormFields()
        End If
    End Sub

    Private Sub FramesPerSec_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        ' Frames per second become milliseconds; for example, 4 gives a 250 ms interval.
        Timer1.Interval = CInt(1000 / e.NewValue)
    End Sub


    Private Sub optCallPut_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (mbInit = True) Then Exit Sub
        If moDP Is Nothing Then Exit Sub
        UpdateFormFields()
    End Sub

    Private Sub c1cVolatility3D_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The press point and the starting rotations are saved so a drag rotates relative to them
        ' instead of adding up.
        mn3dChartMouseDownX = e.X
        mn3dChartMouseDownY = e.Y
        mn3dChartRotZ = c1cVolatility3D.ChartArea.View.RotationZ
        mn3dChartRotXY = c1cVolatility3D.ChartArea.View.RotationX
        mb3dChartButtonDepressed = True
    End Sub

    Private Sub c1cVolatility3D_MouseDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (mb3dChartButtonDepressed) Then
            AdjustChart(e.X - mn3dChartMouseDownX, e.Y - mn3dChartMouseDownY)
        End If
    End Sub

    Private Sub AdjustChart(ByVal RotationTicks As Integer, ByVal ZTicks As Integer)
        ' Each pixel of drag turns the view half a unit from the saved angles; for example,
        ' dragging 40 pixels right lowers RotationZ by 20.
        c1cVolatility3D.ChartArea.View.RotationZ = mn3dChartRotZ - (RotationTicks / 2)
        c1cVolatility3D.ChartArea.View.RotationX = mn3dChartRotXY - (ZTicks / 2)
    End Sub

    ''' <summary>
    ''' Ends the drag so mouse moves stop rotating the chart.
    ''' </summary>
    Private Sub c1cVolatility3D_MouseUp()
        mb3dChartButtonDepressed = False
    End Sub

    Private Sub c1cVolatility3D_MouseLeft()
        mb3dChartButtonDepressed = False
    End Sub

    Private Function ValidateVolatilityViewer() As Boolean

        ' Returns True only when all four fields are integers of at least 1; otherwise it shows
        ' the first failing message and returns False. Whether Min Days is below Max Days is not
        ' checked here.
        If Not IsNumeric(Trim(txtMoneynessSegs.Text)) OrElse CType(txtMoneynessSegs.Text, Integer) < 1 Then
            MsgBox(TL("Moneyness Segments value must be a positive numeric value!"), MsgBoxStyle.Exclamation, "Volatility Viewer")
        ElseIf Not IsNumeric(Trim(txtMinDays.Text)) OrElse CType(txtMinDays.Text, Integer) < 1 Then
            MsgBox(TL("Min Days value must be a positive numeric value!"), MsgBoxStyle.Exclamation, "Volatility Viewer")
        ElseIf Not IsNumeric(Trim(txtMaxDays.Text)) OrElse CType(txtMaxDays.Text, Integer) < 1 Then
            MsgBox(TL("Max Days value must be a positive numeric value!"), MsgBoxStyle.Exclamation, "Volatility Viewer")
        ElseIf Not IsNumeric(Trim(txtDaySeg.Text)) OrElse CType(txtDaySeg.Text, Integer) < 1 Then
            MsgBox(TL("Day Segments value must be a positive numeric value!"), MsgBoxStyle.Exclamation, "Volatility Viewer")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Leaving a settings box rebuilds the surface with the edited values.
    ''' </summary>
    Private Sub txtVolatilityLeave_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If mbInit = True Then Exit Sub
        If moDP Is Nothing Then Exit Sub

        UpdateFormFields()
    End Sub
End Class
