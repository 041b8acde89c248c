' Draws a bar chart of Single values on a white background, with a grid, X labels that are numeric
' or category names, and a Y scale. It can also show a second series on its own right-hand axis,
' as outlined bars or a curve, or a min/max band built from two arrays. A caller sets the shared
' state through one of the two Initialize overloads, and the Paint handler renders from that
' state. The Clear and CenterLabel properties switch painting to a blank area or a single message.
' CurvePlot gets the scale from DetermineScale, draws the frame with DrawGrid and the label
' helpers, then hands the series to DrawHistogram, DrawRange or DrawCurve. Index 0 of each value
' array is never plotted; bars cover indices 1 to mnNumX.
Option Explicit On

Imports System.Runtime.InteropServices
Imports CallaRo

<Guid("0EBE9996-34A7-4F4C-AD96-3DD21BFD34EF")> _
Partial Public Class ctlHistogramPlot
    Inherits ctlBase

#Region "Local Variables"

    ''' <summary>
    ''' Left margin; the drawing code mostly uses the literal 50 for the left edge instead of this
    ''' constant.
    ''' </summary>
    Private Const mnXLeft As Integer = 50
    Private Const mnXRight As Integer = 50
    ''' <summary>
    ''' Top and bottom margins of the plot area. mnYTop also serves as the bar-count threshold for
    ''' pen width, and mnYBottom as the label-count threshold in XAxisLabels.
    ''' </summary>
    Private Const mnYTop As Integer = 10
    Private Const mnYBottom As Integer = 30
    ''' <summary>
    ''' Number of horizontal grid lines, which is also the label count passed to YAxisLabels.
    ''' </summary>
    Private Const mnGridY As Integer = 5
    ''' <summary>
    ''' Rounding step used by DetermineScale: the scale rounds up to a multiple of 4, or of 0.04
    ''' below 1.
    ''' </summary>
    Private Const mnStep As Integer = 4
    ''' <summary>
    ''' Picks the primary series colour: green when set, red otherwise.
    ''' </summary>
    Private mbShowlong As Boolean
    Private msYAxisCaption As String
    Private msYAxisCaption2 As String
    Private mbTwoYAxes As Boolean
    Private msXAxisCaption As String
    Private mfMaxScale As Single
    Private mfMinScale As Single
    Private mfMaxScale2 As Single
    Private mfMinScale2 As Single
    ''' <summary>
    ''' Highest array index plotted, which equals the number of bars. The draw routines lower it
    ''' when an array is shorter.
    ''' </summary>
    Private mnNumX As Integer
    ''' <summary>
    ''' Primary series; element 0 is skipped by every plotting loop.
    ''' </summary>
    Private mafValues() As Single
    Private mafValues2() As Single
    ''' <summary>
    ''' While set, Paint draws nothing, so a repaint never sees half-assigned fields.
    ''' </summary>
    Private mbInitializing As Boolean
    Private mbBin As Boolean
    ''' <summary>
    ''' Selects the X label vocabulary: 1 gives False/True, 2 gives No Signal/Long/Short, and any
    ''' other value gives plain numbers.
    ''' </summary>
    Private mnType As Integer
    Private mbPerCent As Boolean
    Private mbPercent2 As Boolean
    Private mbRange As Boolean
    Private mbRegression As Boolean
    Private mbClear As Boolean
    Private mbCenterLabel As Boolean
    Private msLabelMessage As String
#End Region

    ''' <summary>
    ''' Empty override of the ctlBase hook; it does no work for this control.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets up a single-axis plot. mnNumX becomes Length - 1 because plotting starts at index 1, so
    ''' an array of 11 values gives 10 bars.
    ''' </summary>
    Public Sub Initialize(ByVal sYCaption As String, ByVal sXCaption As String, _
       ByVal afValues() As Single, ByVal bLong As Boolean, ByVal bBin As Boolean, ByVal nType As Integer, _
       ByVal bPerCent As Boolean, ByVal fMaxScale As Single)

        mbInitializing = True

        ' Only the two-axis overload sets mfMinScale, mafValues2, mbRegression and
        ' mbPercent2. Here they keep whatever an earlier call left, and range mode is off.
        mbTwoYAxes = False
        mbRange = False

        msYAxisCaption = sYCaption

        msXAxisCaption = sXCaption

        mbShowlong = bLong
        mbBin = bBin
        mnType = nType
        mbPerCent = bPerCent
        mfMaxScale = fMaxScale

        If afValues Is Nothing Then

            ' An empty array with mnNumX 0 makes CurvePlot skip everything after clearing the
            ' background.
            ReDim mafValues(-1)

            mnNumX = 0

        Else

            mafValues = afValues

            mnNumX = afValues.Length - 1

        End If

        mbInitializing = False

    End Sub

    ''' <summary>
    ''' Sets up a plot with a second series. With bRange the two arrays are the min and max of each
    ''' bar. Otherwise the second array is drawn against the right axis scaled by
    ''' fMinScale2..fMaxScale2. mafValues2 is only replaced when afValues1 is given.
    ''' </summary>
    Public Sub Initialize(ByVal sYCaption1 As String, ByVal sYCaption2 As String,
    ByVal sXCaption As String, _
      ByVal afValues1() As Single, ByVal afValues2() As Single, ByVal bLong As Boolean,
      ByVal bBin As Boolean, ByVal nType As Integer, _
      ByVal bPerCent As Boolean, ByVal bPercent2 As Boolean, ByVal fMaxScale As Single, _
      ByVal fMaxScale2 As Single, ByVal fMinScale As Single, ByVal fMinScale2 As Single, _
      ByVal bRange As Boolean, ByVal bRegression As Boolean)
        '
        ' intialize object and indicate whether to plot 1 or 2 y axes
        '
        mbInitializing = True

        mbTwoYAxes = True

        msYAxisCaption = sYCaption1
        msYAxisCaption2 = sYCaption2

        msXAxisCaption = sXCaption

        mbShowlong = bLong
        mbBin = bBin
        mnType = nType
        mbPerCent = bPerCent
        mbPercent2 = bPercent2
        mfMaxScale = fMaxScale
        mfMinScale = fMinScale
        mfMaxScale2 = fMaxScale2
        mfMinScale2 = fMinScale2
        mbRange = bRange
        mbRegression = bRegression

        If afValues1 Is Nothing Then

            ReDim mafValues(-1)

            mnNumX = 0

        Else

            mafValues = afValues1
            mafValues2 = afValues2

            mnNumX = afValues1.Length - 1

        End If

        mbInitializing = False

    End Sub

    ''' <summary>
    ''' Either writes msLabelMessage in 16pt Arial at a quarter of the width and two fifths of the
    ''' height, instead of the chart, or runs the full chart drawing.
    ''' </summary>
    Private Sub ctlCurvePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If mbInitializing = False Then
            If mbCenterLabel = True Then

                Dim mBrush As SolidBrush
                Dim mFont As Font

                mBrush = New SolidBrush(Color.Black)
                mFont = New Font("Arial", 16)

                e.Graphics.DrawString(msLabelMessage, mFont, mBrush, Me.Width / 4, Me.Height * 2 / 5)

                mBrush.Dispose()
                mFont.Dispose()

            Else
                CurvePlot(e.Graphics)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws the whole chart. The background is cleared first, so Clear and a zero scale both leave
    ''' a white control. The frame, captions and legend dashes come next, then the primary series,
    ''' then the second series on top.
    ''' </summary>
    Private Sub CurvePlot(ByVal oGraphics As Graphics)

        Dim oPen As Pen
        Dim oBrush As Brush
        Dim oFont As Font
        Dim s As String
        Dim oFormat As StringFormat

        oPen = New Pen(Color.Black)

        oBrush = New SolidBrush(Color.Black)

        oFont = New Font("Arial", 8)

        oFormat = New StringFormat(StringFormatFlags.DirectionVertical)

        Dim oSizeF As New SizeF

        Dim nYOords As Integer = Me.Height - mnYBottom
        Dim nXOords As Integer = Me.Width - mnXRight

        Dim fMax, fMax2 As Single

        s = "-----       "

        oGraphics.Clear(Color.White)

        If mbClear = True Then oPen.Dispose() : oBrush.Dispose() : oFont.Dispose() : oFormat.Dispose() : Exit Sub ' clear

        ' fMax is the rounded top of the primary scale. In range mode it also covers the max
        ' array, so the band fits.
        fMax = DetermineScale(mafValues, False)
        If mbRange = True Then fMax = Math.Max(fMax, DetermineScale(mafValues2, False))

        ' A zero scale happens when the stored maximum is 0 and no plotted value is positive.
        ' Nothing is drawn beyond the white background.
        If fMax = 0 Then oPen.Dispose() : oBrush.Dispose() : oFont.Dispose() : oFormat.Dispose() : Exit Sub

        If mbTwoYAxes = True Then

            fMax2 = DetermineScale(mafValues2, True)

        End If

        If mnNumX > 0 And fMax <> 0 Then

            DrawGrid(oGraphics, oPen, New Point(50, mnYTop), _
               New Point(nXOords, mnYTop), New Point(50, nYOords))

            ' X labels run 0..mnNumX with one label per bar, shifted 8 pixels left. This uses
            ' mnNumX before DrawHistogram or DrawRange may lower it.
            XAxisLabels(oGraphics, New Point(50 - 8, nYOords), New Point(nXOords - 8, nYOords), 0, mnNumX, mnNumX + 1)

            ' The maximum is passed first so labels descend from the top. The labels use the
            ' stored scale, or fMax when the stored maximum is 0.
            YAxisLabels(oGraphics, New Point(18, 4), New Point(18, nYOords - 6),
               If(mfMaxScale = 0, fMax, mfMaxScale), mfMinScale, mnGridY, False)

            If mbTwoYAxes = True And Not mbRange Then

                YAxisLabels(oGraphics, New Point(nXOords + 2, 4), New Point(nXOords + 2, nYOords - 6),
                mfMaxScale2, mfMinScale2, mnGridY, True)

            End If


            oSizeF = oGraphics.MeasureString(msXAxisCaption, oFont)

            oGraphics.DrawString(msXAxisCaption, oFont, oBrush,
                (((mnXLeft + nXOords) / 2) - (oSizeF.Width / 2)), (Me.Height - (oSizeF.Height * 1.2)))

            ' The Y caption is drawn vertically at x=4, centred around y=100 rather than the
            ' middle of the plot.
            oSizeF = oGraphics.MeasureString(msYAxisCaption, oFont)

            oGraphics.DrawString(msYAxisCaption, oFont, oBrush, 4,
               (100 - (oSizeF.Width / 2)), oFormat)

            If mbTwoYAxes = True And Not mbRange Then

                oSizeF = oGraphics.MeasureString(msYAxisCaption2, oFont)

                oGraphics.DrawString(msYAxisCaption2, oFont, oBrush, nXOords + 35,
                   (100 - (oSizeF.Width / 2)), oFormat)

                ' The legend dashes use a 12pt font. The right dash is drawn with the still-black
                ' brush to match the second series. The left dash uses the primary colour.
                oFont.Dispose()
                oFont = New Font("Arial", 12)
                oSizeF = oGraphics.MeasureString(s + msYAxisCaption, oFont)

                oGraphics.DrawString(s, oFont, oBrush, nXOords + 34,
                    (100 - (oSizeF.Width / 2)), oFormat)


                oBrush.Dispose()
                oBrush = New SolidBrush(IIf(mbShowlong, Color.Green, Color.Red))

                oSizeF = oGraphics.MeasureString(s + msYAxisCaption, oFont)

                oGraphics.DrawString(s, oFont, oBrush, 3, (100 - (oSizeF.Width / 2)), oFormat)

            End If

            ' Primary series first, so the outlines or curve of the second series land on top of
            ' the filled bars.
            If mbRange = True Then

                DrawRange(oGraphics, mafValues, mafValues2, fMax)

            Else

                DrawHistogram(oGraphics, mafValues, False)

            End If

            If mbTwoYAxes = True Then

                If mbRegression = True Then
                    ' Passes mfMaxScale/mfMinScale, but DrawCurve scales with the second-axis
                    ' limits instead.
                    DrawCurve(oGraphics, Color.Black, 2, mafValues2, mnNumX, mfMaxScale, mfMinScale)
                Else
                    If mbRange = False Then
                        DrawHistogram(oGraphics, mafValues2, True)
                    End If
                End If

            End If

        End If

        oPen.Dispose()
        oBrush.Dispose()
        oFont.Dispose()
        oFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Draws one bar per index 1..mnNumX, centred in equal slots across Width - 100 pixels. Primary
    ''' bars are filled in the series colour; second-axis bars are 1-pixel-wide black outlines.
    ''' </summary>
    Private Sub DrawHistogram(ByVal oGraphics As Graphics, ByVal afData() As Single,
       ByVal bSecondAxis As Boolean)

        Dim oPen As Pen
        Dim oBrush As SolidBrush
        Dim dUnitWidthX, dUnitHeightY As Double
        Dim i As Integer
        Dim oRect() As RectangleF
        Dim oColor As Color
        Dim fHistWidth As Single
        Dim fMinValue As Single
        Dim fMaxValue As Single

        If afData Is Nothing Then Exit Sub

        ' This lowers the shared mnNumX, and the new value persists for later drawing until the
        ' next Initialize.
        If afData.Length <= mnNumX Then mnNumX = afData.Length - 1 ' for smooth, we return 1 fewer points

        If mnNumX < 1 Then Exit Sub

        ' initialize data

        If bSecondAxis Then

            fMinValue = mfMinScale2

            fMaxValue = mfMaxScale2

        Else

            fMinValue = mfMinScale
            fMaxValue = mfMaxScale

            ' With no stored maximum, the primary axis uses the rounded data maximum as its top.
            If mfMaxScale = 0 Then fMaxValue = DetermineScale(afData, False)

        End If

        ' Example: Width 500 and 8 bars give 400 / 8 = 50 pixels per slot and bars 16.67 wide. Bar
        ' 1 starts at CInt(25 + 50 - 8.33) = 67.
        dUnitWidthX = CDbl(Me.Width - 50 - 50) / CDbl(mnNumX - 0)

        ' A zero or negative span falls back to 1 pixel per unit to avoid dividing by zero.
        dUnitHeightY = If(fMaxValue - fMinValue > 0, (Me.Height - mnYBottom - mnYTop) / (fMaxValue - fMinValue), 1)

        fHistWidth = dUnitWidthX / 3

        If bSecondAxis Then fHistWidth = 1 ' 1.5

        ReDim oRect(mnNumX - 1)

        For i = 1 To mnNumX

            oRect(i - 1).X = CInt(((i - 0.5) * dUnitWidthX) + 50 - (fHistWidth / 2))
            ' Bars grow up from the baseline at Height - mnYBottom. A value equal to the minimum
            ' gives a zero-height bar.
            oRect(i - 1).Y = CInt(Me.Height - mnYBottom - ((afData(i) - fMinValue) * dUnitHeightY))
            oRect(i - 1).Width = fHistWidth
            oRect(i - 1).Height = CInt(Me.Height - mnYBottom - oRect(i - 1).Y)

        Next i

        If bSecondAxis Then

            oColor = Color.Black

        Else

            oColor = IIf(mbShowlong, Color.Green, Color.Red)

        End If

        ' Outline width is 1 pixel when there are more than 10 bars, otherwise 2.
        oPen = New Pen(oColor, IIf(mnNumX > mnYTop, 1, 2))

        oGraphics.DrawRectangles(oPen, oRect)
        oPen.Dispose()

        If bSecondAxis Then Exit Sub
        ' draw second histogram on top of first one using different color

        oBrush = New SolidBrush(oColor)

        oGraphics.FillRectangles(oBrush, oRect)
        oBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Joins the bar centres of afData with straight segments (tension 0) against the second axis.
    ''' It needs at least two samples.
    ''' </summary>
    Private Sub DrawCurve(ByVal oGraphics As Graphics, ByVal oColor As Color, _
       ByVal nPenWidth As Integer, ByVal afData() As Single, ByVal nNumSamples As Integer, _
       ByVal fMax As Single, ByVal fMin As Single)

        Dim oPen As Pen
        Dim aoPoints() As Point
        Dim fValue As Single
        Dim dUnitWidthX, dUnitHeightY As Double
        Dim i As Integer
        Dim fAbsMax As Single

        If afData Is Nothing Then
            Exit Sub
        End If

        If afData.Length <= nNumSamples Then
            nNumSamples = afData.Length - 1
        End If

        If nNumSamples <= 1 Then
            Exit Sub
        End If

        ' The passed fMin is overwritten, and fMax is not read. The curve always uses
        ' mfMinScale2..mfMaxScale2, matching the right-hand labels.
        fMin = mfMinScale2 ' must set minimum scale linear

        fAbsMax = mfMaxScale2

        ' initialize data
        dUnitWidthX = CDbl(Me.Width - 50 - 50) / CDbl(mnNumX - 0)
        dUnitHeightY = (Me.Height - mnYBottom - mnYTop) / (fAbsMax - fMin)

        ReDim aoPoints(nNumSamples - 1)

        ' The loop runs to nNumSamples, which is limited to the indices present in afData.
        For i = 1 To nNumSamples

            fValue = afData(i)

            aoPoints(i - 1).X = CInt(((i - 0.5) * dUnitWidthX) + 50)
            aoPoints(i - 1).Y = CInt(Me.Height - mnYBottom - ((fValue - fMin) * dUnitHeightY))

        Next i

        oPen = New Pen(oColor, nPenWidth)

        oGraphics.DrawCurve(oPen, aoPoints, 0)

        oPen.Dispose()

    End Sub

    ''' <summary>
    ''' Draws each bar from afDataMax(i) down to afDataMin(i), with zero at the baseline and fScale
    ''' at the top. Bars are filled in the primary colour.
    ''' </summary>
    Private Sub DrawRange(ByVal oGraphics As Graphics, ByVal afDataMin() As Single, ByVal afDataMax() As Single, ByVal fScale As Single)

        Dim oPen As Pen
        Dim oBrush As SolidBrush
        Dim dUnitWidthX, dUnitHeightY As Double
        Dim i As Integer
        Dim oRect() As RectangleF
        Dim oColor As Color
        Dim fHistWidth As Single

        If afDataMin Is Nothing Then Exit Sub

        If afDataMax Is Nothing Then Exit Sub

        ' mnNumX is cut to the shorter of the two arrays so both can be indexed up to it.
        If afDataMin.Length <= mnNumX Then mnNumX = afDataMin.Length - 1 ' for smooth, we return 1 fewer points

        If afDataMax.Length <= mnNumX Then mnNumX = afDataMax.Length - 1 ' for smooth, we return 1 fewer points

        If mnNumX < 1 Then Exit Sub

        dUnitWidthX = CDbl(Me.Width - 50 - 50) / CDbl(mnNumX - 0)

        ' The scale runs from zero at the baseline, with fScale taken from DetermineScale over the
        ' min and max arrays. Each bar spans from its max value down to its min value.
        dUnitHeightY = (Me.Height - mnYBottom - mnYTop) / (fScale - 0)

        fHistWidth = dUnitWidthX / 3

        ReDim oRect(mnNumX - 1)

        For i = 1 To mnNumX

            oRect(i - 1).X = CInt(((i - 0.5) * dUnitWidthX) + 50 - (fHistWidth / 2))
            oRect(i - 1).Y = CInt(Me.Height - mnYBottom - ((afDataMax(i) - 0) * dUnitHeightY))
            oRect(i - 1).Width = fHistWidth
            oRect(i - 1).Height = CInt((afDataMax(i) - afDataMin(i)) * dUnitHeightY)

        Next i

        oColor = IIf(mbShowlong, Color.Green, Color.Red)

        oPen = New Pen(oColor, IIf(mnNumX > mnYTop, 1, 2))

        oGraphics.DrawRectangles(oPen, oRect)
        oPen.Dispose()

        ' draw second histogram on top of first one using different color

        oBrush = New SolidBrush(oColor)

        oGraphics.FillRectangles(oBrush, oRect)
        oBrush.Dispose()

    End Sub
    ''' <summary>
    ''' Returns a rounded axis top. The second axis uses its stored span, at least 1. The primary
    ''' axis uses the larger of mfMaxScale and the values at indices 1 and up.
    ''' </summary>
    Private Function DetermineScale(ByVal afValues() As Single, ByVal bSecondAxis As Boolean) As Single

        Dim i As Integer
        Dim fMax As Single

        fMax = Single.NegativeInfinity

        If bSecondAxis Then

            ' Example: limits 0..0.5 give Max(1, 0.5) = 1, which rounds to 4.
            fMax = Math.Max(1, mfMaxScale2 - mfMinScale2)

        Else

            fMax = mfMaxScale

            If Not afValues Is Nothing Then

                For i = 1 To UBound(afValues)

                    If afValues(i) > fMax Then
                        fMax = afValues(i)
                    End If

                Next i

            End If

        End If

        ' Values below 1 round up to a multiple of 0.04. For example, 0.37 gives Ceiling(9.25) * 4
        ' / 100 = 0.4, and 13.2 gives Ceiling(3.3) * 4 = 16.
        If fMax < 1 Then

            Return System.Math.Ceiling(fMax * 100 / mnStep) * mnStep / 100

        Else

            Return System.Math.Ceiling(fMax / mnStep) * mnStep

        End If

    End Function

    ''' <summary>
    ''' Writes nLabels - 1 evenly spaced labels from oP1 toward oP2, starting with fValue0; the
    ''' value at oP2 gets no label. CurvePlot passes the maximum as fValue0.
    ''' </summary>
    Private Sub YAxisLabels(ByVal oGraphics As Graphics, ByVal oP1 As Point,
       ByVal oP2 As Point, ByVal fValue0 As Single, ByVal fValue1 As Single, ByVal nLabels As Integer,
       ByVal bSecondAxis As Boolean)

        Dim oBrush As SolidBrush
        Dim oFont As Font
        Dim i As Integer
        Dim nPos As Integer = 0
        Dim fValue As Single
        Dim oPoint As Point
        Dim fRange As Single
        Dim nPointRange As Integer

        oBrush = New SolidBrush(Color.Black)

        oFont = New Font("Arial", 8)

        oPoint = oP1

        fValue = 0

        fRange = fValue1 - fValue0

        nPointRange = oP2.Y - oP1.Y

        Dim i2 As Integer
        Dim s1 As String = ""
        ' Finds the decimal places: the first power of ten at which |range| scaled rounds above 1,
        ' plus one more if that result is under 100. A range of 16 gives 1 decimal, 0.4 gives 2,
        ' and 200 gives 0.
        For i2 = 0 To 4
            i = Math.Abs(fRange) * (10 ^ (i2))
            If i > 1 Then
                Exit For
            End If
        Next
        If i < 100 Then i2 = i2 + 1
        ' The percent suffix follows the flag of the axis being labelled.
        If IIf(bSecondAxis = True, mbPercent2, mbPerCent) Then s1 = " %"

        oGraphics.DrawString(CSng(Math.Round(fValue0, i2)).ToString & s1, oFont, oBrush, _
           oP1.X, oP1.Y)

        For i = 1 To nLabels - 2

            ' Example: oP1.Y 4, oP2.Y 194 and 5 labels give steps of 47.5 pixels, matching the
            ' grid spacing.
            nPos = CInt((i * nPointRange) / (nLabels - 1))

            oPoint.Y = oP1.Y + nPos

            fValue = Math.Round(fValue0 + ((fRange * i) / (nLabels - 1)), i2)

            oGraphics.DrawString(fValue.ToString & s1, oFont, oBrush, _
               oPoint.X, oPoint.Y)

        Next i

        oBrush.Dispose()
        oFont.Dispose()

    End Sub

    ''' <summary>
    ''' Labels each bar at the centre of its slot. The offset is i slots minus half a slot, so label
    ''' i sits under bar i when fValue0..fValue1 is 0..mnNumX.
    ''' </summary>
    Private Sub XAxisLabels(ByVal oGraphics As Graphics, ByVal oP1 As Point,
       ByVal oP2 As Point, ByVal fValue0 As Single, ByVal fValue1 As Single, ByVal nLabels As Integer)

        Dim oBrush As SolidBrush
        Dim oFont As Font
        Dim i As Integer
        Dim nPos As Integer = 0
        Dim fValue As Single
        Dim oPoint As Point
        Dim fRange As Single
        Dim nPointRange As Integer
        Dim nUnitWidth As Integer

        oBrush = New SolidBrush(Color.Black)

        oFont = New Font("Arial", 8)

        oPoint = oP1

        fValue = 0

        fRange = fValue1 - fValue0

        nPointRange = oP2.X - oP1.X

        nUnitWidth = CInt(nPointRange / (nLabels - 1) / 2)

        For i = 1 To nLabels - 1

            nPos = CInt((i * nPointRange) / (nLabels - 1)) - nUnitWidth

            oPoint.X = oP1.X + nPos

            fValue = fValue0 + ((fRange * i) / (nLabels - 1))

            If mbBin Then

                ' In bin mode values shift down by 2, so bar 1 becomes -1 and shows as "DC", and
                ' bar 2 becomes 0.
                fValue = fValue - 2

            End If

            Dim sTemp As String = IIf(fValue = -1, "DC", fValue.ToString)

            If mnType = 1 Then

                ' Bin mode matches the shifted text, and otherwise the bar position. Either way
                ' the first categories get their names.
                If IIf(mbBin, sTemp = "0", i = 1) Then
                    sTemp = "False"
                End If

                If IIf(mbBin, sTemp = "1", i = 2) Then
                    sTemp = "True"
                End If

                oGraphics.DrawString(sTemp, oFont, oBrush, CInt(oPoint.X - (nUnitWidth / 10)), oPoint.Y)

            ElseIf mnType = 2 Then

                If IIf(mbBin, sTemp = "0", i = 1) Then
                    sTemp = "No Signal"
                End If

                If IIf(mbBin, sTemp = "1", i = 2) Then
                    sTemp = "Long"
                End If

                If IIf(mbBin, sTemp = "2", i = 3) Then
                    sTemp = "Short"
                End If

                oGraphics.DrawString(sTemp, oFont, oBrush, CInt(oPoint.X - (nUnitWidth / 5)), oPoint.Y)

            Else

                ' Under 30 labels all are drawn. From 30 up, only multiples of 5 are drawn, where
                ' IEEERemainder(i, 5) is 0.
                If nLabels < mnYBottom OrElse CInt(Math.IEEERemainder(i, 5)) = 0 Then

                    oGraphics.DrawString(sTemp, oFont, oBrush, oPoint.X, oPoint.Y)

                End If

            End If

        Next i

        oBrush.Dispose()
        oFont.Dispose()

    End Sub

    ''' <summary>
    ''' oP1, oP2 and oP3 are the top-left, top-right and bottom-left corners. It draws mnGridY
    ''' evenly spaced lines parallel to oP1-oP2 down to oP3, then the left edge and the same edge
    ''' shifted to the right.
    ''' </summary>
    Private Sub DrawGrid(ByVal oGraphics As Graphics, ByVal oPen As Pen, _
       ByVal oP1 As Point, ByVal oP2 As Point, ByVal oP3 As Point)

        Dim i, nYStep, nXStep As Integer
        Dim oPoint1, oPoint2 As Point

        nYStep = 0
        nXStep = 0

        oPoint1 = oP1
        oPoint2 = oP2

        nXStep = oP3.X - oP1.X
        nYStep = oP3.Y - oP1.Y

        oGraphics.DrawLine(oPen, oPoint1, oPoint2)

        For i = 1 To mnGridY - 1

            nXStep = CInt((i * (oP3.X - oP1.X)) / (mnGridY - 1))
            nYStep = CInt((i * (oP3.Y - oP1.Y)) / (mnGridY - 1))

            oPoint1.X = oP1.X + nXStep
            oPoint1.Y = oP1.Y + nYStep

            oPoint2.X = oP2.X + nXStep
            oPoint2.Y = oP2.Y + nYStep

            oGraphics.DrawLine(oPen, oPoint1, oPoint2)

        Next i

        oPoint1 = oP1
        oPoint2 = oP3

        ' The horizontal width of the frame, reused to move the left edge onto the right side.
        nYStep = CInt((oP2.X - oP1.X))

        oGraphics.DrawLine(oPen, oPoint1, oPoint2)

        oPoint1.X = oPoint1.X + nYStep
        oPoint2.X = oPoint2.X + nYStep

        oGraphics.DrawLine(oPen, oPoint1, oPoint2)

    End Sub

#Region "Properties"

    ''' <summary>
    ''' When true, the next paint leaves the control plain white.
    ''' </summary>
    Public Property Clear() As Boolean
        Get
            Clear = mbClear
        End Get
        Set(ByVal Value As Boolean)
            mbClear = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, paint shows LabelMessage instead of the chart.
    ''' </summary>
    Public Property CenterLabel() As Boolean
        Get
            CenterLabel = mbCenterLabel
        End Get
        Set(ByVal Value As Boolean)
            mbCenterLabel = Value
        End Set
    End Property

    Public Property LabelMessage() As String
        Get
            LabelMessage = msLabelMessage
        End Get
        Set(ByVal Value As String)
            msLabelMessage = Value
        End Set
    End Property

#End Region

End Class
