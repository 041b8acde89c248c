' Plots roughly the last 90 days of weekly historical and implied volatility, with a triangular
' slider thumb on the right edge that the user drags to choose a hypothetical implied volatility.
' Initialize switches to a weekly series and picks the end record, CalculateIV fills both series,
' DetermineScales maps record index and volatility onto the pixel area, and the Paint handler
' draws everything. Mouse down hit-tests the thumb, and mouse move and up convert the pointer's
' pixel Y back to volatility and clamp it to the plotted range. Each change raises
' IVPercentChanged with the change relative to the latest implied volatility; bFinal is True only
' on mouse up and on reset.
Imports CallaRo
Imports PelviLix

Friend Class ctlVolatilitySlider
    Public Event IVPercentChanged(fIVPercent As Single, bFinal As Boolean)

    ''' <summary>
    ''' Pixel layout constants; SLIDERSIZEX and SLIDERSIZEY are the width and height of the
    ''' triangular thumb.
    ''' </summary>
    Private Const OFFSET As Integer = 5
    Private Const TEXTHEIGHT As Integer = 15
    Private Const SLIDERSIZEX As Integer = 10
    Private Const SLIDERSIZEY As Integer = 14
    Private moDP As COTDPBase
    Private moOTUtility As IOTUtility
    ''' <summary>
    ''' First and last plotted record; both arrays are indexed by absolute record number, so entries
    ''' below mnLeftRec are never plotted.
    ''' </summary>
    Private mnLeftRec As Integer
    Private mnRightRec As Integer
    Private mafIV() As Single
    Private mafHistIV() As Single
    ''' <summary>
    ''' mtDevScale is the pixel rectangle of the plot; mtUserScale spans record indices across and
    ''' volatility down from mfMax with a negative height, so higher volatility draws higher.
    ''' </summary>
    Private mtDevScale As tScale
    Private mtUserScale As tScale
    Private mfMin As Single
    Private mfMax As Single
    ''' <summary>
    ''' Set only when a mouse press lands on the thumb; the move and up handlers ignore the mouse
    ''' otherwise.
    ''' </summary>
    Private mbClicked As Boolean
    ''' <summary>
    ''' Pixel distance between the press point and the thumb centre, subtracted while dragging so
    ''' the thumb does not jump to the pointer.
    ''' </summary>
    Private mfMouseOffsetY As Single
    Private mfSlider As Single

    Friend Sub Initialize(ByVal oDP As COTDPBase, ByVal oUtility As IOTUtility)
        moDP = oDP
        moOTUtility = oUtility

        ToolTip1.SetToolTip(cmdReset, TL("Reset the slider back to the current volatility"))

        ' Any series that is not weekly with compression 1 is replaced by a weekly one.
        If moDP.Periodicity <> enuPeriodicity.Weekly OrElse moDP.Compression <> 1 Then
            moDP = moDP.GetDP(enuDPConfirmation.Close, enuPeriodicity.Weekly, 1)
        End If

        Dim nRec As Integer
        ' In real-time and replay modes the plot ends at the current bar; if no record matches,
        ' the control is disabled and index 0 is used so the arrays still get built.
        If goGlobals.Mode = enuMode.RealTime Or goGlobals.Mode = enuMode.Replay Then
            nRec = moDP.FindRecordByDate(goGlobals.OT_Now())
            Me.Enabled = (nRec >= 0)
            If nRec < 0 Then nRec = 0
        Else
            nRec = moDP.NumRec - 1
        End If

        CalculateIV(nRec)
        DetermineScales()
        Refresh()
    End Sub

    Private Sub CalculateIV(nRec As Integer)
        Dim InsiderLib As New GartaRa.CIndicatorLib
        Dim i As Integer
        Dim dtDate As Date

        If moDP Is Nothing OrElse moDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' The window starts at the record found for 90 days before the end date, or record 0 if
        ' none is found.
        dtDate = moDP.Date(nRec).AddDays(-90)
        mnLeftRec = moDP.FindRecordByDate(dtDate)
        If mnLeftRec < 0 Then mnLeftRec = 0
        mnRightRec = nRec

        ' Sized to nRec + 1 so they can be indexed directly by record number.
        ReDim mafIV(nRec)
        ReDim mafHistIV(nRec)

        InsiderLib.indHistoricalVolatility(mnLeftRec, moDP.NumRec - 1, moDP.ArrClose, mafHistIV)

        For i = mnLeftRec To mnRightRec
            mafIV(i) = moDP.OptionData.ImpliedVolatilityUnderlier(moDP.Date(i))
        Next i

        ' The slider starts at the end record's implied volatility, which is also the reference
        ' for every percentage raised.
        mfSlider = mafIV(mnRightRec)
    End Sub
    Private Sub DetermineScales()
        If mafIV Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' Leaves 20 px at the top for month labels, room below for the legend, and room on the
        ' right for the thumb and the min/max value labels.
        mtDevScale.fOriginX = OFFSET
        mtDevScale.fOriginY = OFFSET * 4
        mtDevScale.fWidth = Me.Width - SLIDERSIZEX - TEXTHEIGHT
        mtDevScale.fHeight = Me.Height - SLIDERSIZEX - (OFFSET * 9)

        mfMin = mafIV(mnLeftRec)
        mfMax = mafIV(mnLeftRec)

        Dim i As Integer
        For i = mnLeftRec To mnRightRec
            If mafIV(i) > mfMax Then
                mfMax = mafIV(i)
            End If
            If mafIV(i) < mfMin Then
                mfMin = mafIV(i)
            End If
            If mafHistIV(i) > mfMax Then
                mfMax = mafHistIV(i)
            End If
            If mafHistIV(i) < mfMin Then
                mfMin = mafHistIV(i)
            End If
        Next

        ' Pads the range by 10% on each side; the lower pad uses the already-raised max. Example:
        ' min 0.20, max 0.40 gives max 0.42, then min 0.20 − 0.022 = 0.178, clamped at 0.
        mfMax = mfMax + (mfMax - mfMin) * 0.1F
        mfMin = mfMin - (mfMax - mfMin) * 0.1F

        If mfMin < 0 Then
            mfMin = 0
        End If

        mtUserScale.fOriginX = mnLeftRec
        mtUserScale.fOriginY = mfMax
        mtUserScale.fWidth = mnRightRec - mnLeftRec
        mtUserScale.fHeight = mfMin - mfMax

    End Sub
    Private Sub DrawCurves(oGraphics As Graphics)
        Dim GPath As Drawing2D.GraphicsPath
        Dim apt() As PointF
        Dim nRec As Integer
        Dim dtDate As Date
        Dim sTemp As String
        Dim tSize As SizeF
        Dim sglFloatX As Single
        Dim sglFloatY As Single
        Dim sglSliderX As Single
        Dim sglSliderY As Single
        Dim oPen As Pen

        If mafIV Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' At least two records are needed, because DrawLines requires two or more points.
        If mnRightRec - mnLeftRec < 1 Then
            Exit Sub
        End If

        ReDim apt(mnRightRec - mnLeftRec)
        For nRec = mnLeftRec To mnRightRec
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, nRec, mafHistIV(nRec), apt(nRec - mnLeftRec).X, apt(nRec - mnLeftRec).Y)
        Next nRec

        ' Historical volatility is drawn with a thin pen, implied volatility with a 2 px pen.
        oGraphics.DrawLines(Pens.Blue, apt)

        sTemp = TL("Historical Vol.")
        oGraphics.DrawLine(Pens.Blue, mtDevScale.fOriginX, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT + 7, mtDevScale.fOriginX + 20, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT + 7)
        ' The width of the first legend label is kept to place the second legend entry to its
        ' right.
        tSize = oGraphics.MeasureString(sTemp, Me.Font)
        oGraphics.DrawString(sTemp, Me.Font, Brushes.Black, mtDevScale.fOriginX + 22, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT)

        oPen = New Pen(Color.Blue, 2)
        ReDim apt(mnRightRec - mnLeftRec)
        For nRec = mnLeftRec To mnRightRec
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, nRec, mafIV(nRec), apt(nRec - mnLeftRec).X, apt(nRec - mnLeftRec).Y)
        Next nRec

        oGraphics.DrawLines(oPen, apt)

        sTemp = TL("Implied Vol.")
        oGraphics.DrawLine(oPen, mtDevScale.fOriginX + 22 + tSize.Width + 5, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT + 7, mtDevScale.fOriginX + 22 + tSize.Width + 5 + 20, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT + 7)
        oGraphics.DrawString(sTemp, Me.Font, Brushes.Black, mtDevScale.fOriginX + 22 + tSize.Width + 5 + 22, mtDevScale.fOriginY + mtDevScale.fHeight + 2 + TEXTHEIGHT)

        oPen.Dispose()

        dtDate = moDP.Date(mnLeftRec)
        For nRec = mnLeftRec To mnRightRec
            ' A vertical gridline and a centred abbreviated month name are drawn at the first
            ' record of each new month.
            If moDP.Date(nRec).Month <> dtDate.Month Then
                dtDate = moDP.Date(nRec)

                sTemp = Format(moDP.Date(nRec), "MMM")
                CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, nRec, 0, sglFloatX, sglFloatY)
                tSize = oGraphics.MeasureString(sTemp, Me.Font)
                oGraphics.DrawString(sTemp, Me.Font, Brushes.Black, sglFloatX - tSize.Width / 2, 5)
                oGraphics.DrawLine(Pens.Black, sglFloatX, mtDevScale.fOriginY, sglFloatX, mtDevScale.fOriginY + mtDevScale.fHeight)
            End If
        Next nRec

        sTemp = Format(mfMax, "0.000")
        ' Only the pixel Y is used here, and it lands in sglFloatX.
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfMax, sglFloatY, sglFloatX)
        oGraphics.DrawString(sTemp, Me.Font, Brushes.Black, mtDevScale.fWidth - mtDevScale.fOriginX - 2, sglFloatX - Me.Font.GetHeight / 2)

        sTemp = Format(mfMin, "0.000")
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfMin, sglFloatY, sglFloatX)
        oGraphics.DrawString(sTemp, Me.Font, Brushes.Black, mtDevScale.fWidth - mtDevScale.fOriginX - 2, sglFloatX - Me.Font.GetHeight / 2)

        ' The thumb's Y is rounded to whole pixels, the same way MouseDown rounds it, so the drawn
        ' thumb and the hit test line up.
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfSlider, sglSliderY, sglFloatX)
        sglFloatX = CInt(sglFloatX)

        sglSliderX = mtDevScale.fOriginX + mtDevScale.fWidth + 4
        GPath = New Drawing2D.GraphicsPath
        ' The triangle's tip points left and sits 4 px right of the plot; its back edge is
        ' SLIDERSIZEX px further right.
        GPath.AddLine(sglSliderX, sglFloatX, sglSliderX + SLIDERSIZEX, sglFloatX + SLIDERSIZEY / 2.0F)
        GPath.AddLine(sglSliderX + SLIDERSIZEX, sglFloatX + SLIDERSIZEY / 2.0F, sglSliderX + SLIDERSIZEX, sglFloatX - SLIDERSIZEY / 2.0F)
        GPath.CloseFigure()
        oGraphics.FillPath(Brushes.Beige, GPath)
        oGraphics.DrawPath(Pens.Black, GPath)
        GPath.Dispose()

    End Sub
    Private Sub UpdateProfitCurves()
        Dim fIVPercent As Single
        Dim oPC1Calculations As CCalculationsBase

        fIVPercent = (mfSlider - mafIV(mnRightRec)) / mafIV(mnRightRec)

        oPC1Calculations = (moDP.GetDPCalculation(enuDPCalculationType.CALC_PC1, enuTerm.Null, Nothing))
        oPC1Calculations.ParameterValue(0) = fIVPercent

        moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
    End Sub

    ''' <summary>
    ''' The pixel rectangle depends on the control size, so scales are rebuilt before repainting.
    ''' </summary>
    Private Sub ctlVolatilitySlider_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        DetermineScales()
        Refresh()
    End Sub

    Private Sub ctlVolatilitySlider_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawCurves(e.Graphics)
    End Sub

    Private Sub ctlVolatilitySlider_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        Dim sgl As Single
        Dim sglY As Single

        mbClicked = False

        ' The hit test uses the thumb's bounding box, which is SLIDERSIZEX wide and SLIDERSIZEY
        ' tall, centred on its rounded Y.
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfSlider, 0, sglY)
        sglY = CInt(sglY)

        sgl = mtDevScale.fOriginX + mtDevScale.fWidth + 4
        If e.X < sgl OrElse e.X > sgl + SLIDERSIZEX Then
            Exit Sub
        End If

        If e.Y < sglY - SLIDERSIZEY / 2 OrElse e.Y > sglY + SLIDERSIZEY / 2 Then
            Exit Sub
        End If

        ' Recomputed without rounding so the grab offset is measured from the exact thumb
        ' position.
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfSlider, 0, sglY)
        mfMouseOffsetY = e.Y - sglY
        mbClicked = True
    End Sub

    Private Sub ctlVolatilitySlider_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        If Not mbClicked Then
            Exit Sub
        End If

        ' The inverse mapping turns pixel Y into volatility, which is then clamped between mfMax
        ' (the origin) and mfMin (origin plus the negative height).
        CUtility.ScaleCoordinates(mtDevScale, False, mtUserScale, False, e.X, e.Y - mfMouseOffsetY, 0, mfSlider)
        If mfSlider > mtUserScale.fOriginY Then
            mfSlider = mtUserScale.fOriginY
        End If
        If mfSlider < mtUserScale.fOriginY + mtUserScale.fHeight Then
            mfSlider = mtUserScale.fOriginY + mtUserScale.fHeight
        End If
        Refresh()

        Dim fIVPercent As Single
        ' Relative change from the latest implied volatility; for example latest 0.30 with slider
        ' 0.36 gives 0.2. bFinal is False while dragging.
        fIVPercent = (mfSlider - mafIV(mnRightRec)) / mafIV(mnRightRec)
        RaiseEvent IVPercentChanged(fIVPercent, False)
    End Sub

    Private Sub ctlVolatilitySlider_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        If Not mbClicked Then
            Exit Sub
        End If

        mbClicked = False

        CUtility.ScaleCoordinates(mtDevScale, False, mtUserScale, False, e.X, e.Y - mfMouseOffsetY, 0, mfSlider)
        If mfSlider > mtUserScale.fOriginY Then
            mfSlider = mtUserScale.fOriginY
        End If
        If mfSlider < mtUserScale.fOriginY + mtUserScale.fHeight Then
            mfSlider = mtUserScale.fOriginY + mtUserScale.fHeight
        End If
        Refresh()

        Dim fIVPercent As Single
        fIVPercent = (mfSlider - mafIV(mnRightRec)) / mafIV(mnRightRec)
        RaiseEvent IVPercentChanged(fIVPercent, True)
    End Sub

    ''' <summary>
    ''' The slider returns to the latest implied volatility, so a final change of 0 is raised.
    ''' </summary>
    Private Sub cmdReset_Click(sender As Object, e As EventArgs) Handles cmdReset.Click
        mfSlider = mafIV(mnRightRec)
        Refresh()

        Dim fIVPercent As Single
        fIVPercent = (mfSlider - mafIV(mnRightRec)) / mafIV(mnRightRec)
        RaiseEvent IVPercentChanged(fIVPercent, True)
    End Sub
End Class
