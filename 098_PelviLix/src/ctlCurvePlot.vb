Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' A plot of up to two curves for the longs and two for the shorts over a common X axis (the
''' training screens' fitness and score curves), beside ctlHistogramPlot. Written for this project
''' from its callers (100's score analysis; 026's, 043's and 065's run screens), in no folder.
''' Initialize takes the title, the Y and X captions, the Y scale's top (where bFixedScale; else the
''' curves' own range), the number of long and short points, the X values (Nothing: 1, 2, 3 ...),
''' and the curves (Nothing where unused); bMarkers draws each point as well.
''' </summary>
Public Class ctlCurvePlot
    Inherits ctlBase

    Private Const MARGIN_LEFT As Integer = 50
    Private Const MARGIN_RIGHT As Integer = 20
    Private Const MARGIN_TOP As Integer = 24
    Private Const MARGIN_BOTTOM As Integer = 30

    Private msTitle As String = String.Empty
    Private msYCaption As String = String.Empty
    Private msXCaption As String = String.Empty
    Private mfYMax As Single
    Private mbFixedScale As Boolean
    Private mbMarkers As Boolean
    Private mafX() As Single
    Private ReadOnly maoCurves(3)() As Single
    Private ReadOnly manCount(3) As Integer
    Private Shared ReadOnly maoColors() As Color = {Color.Green, Color.LightGreen, Color.Red, Color.LightCoral}

    Protected Overrides Sub TranslateForm()
    End Sub

    Public Sub New()
        MyBase.New()
        BackColor = Color.White
        DoubleBuffered = True
        Size = New Size(756, 332)
    End Sub

    Public Sub Initialize(ByVal sTitle As String, ByVal sYCaption As String, ByVal sXCaption As String, ByVal fYMax As Single, ByVal bFixedScale As Boolean,
                          ByVal nNumLong As Integer, ByVal afX() As Single, ByVal afLong1() As Single, ByVal afLong2() As Single,
                          ByVal nNumShort As Integer, ByVal afShort1() As Single, ByVal afShort2() As Single, ByVal bMarkers As Boolean)
        msTitle = If(sTitle, String.Empty)
        msYCaption = If(sYCaption, String.Empty)
        msXCaption = If(sXCaption, String.Empty)
        mfYMax = fYMax
        mbFixedScale = bFixedScale
        mbMarkers = bMarkers
        mafX = afX
        maoCurves(0) = afLong1 : maoCurves(1) = afLong2 : maoCurves(2) = afShort1 : maoCurves(3) = afShort2
        manCount(0) = nNumLong : manCount(1) = nNumLong : manCount(2) = nNumShort : manCount(3) = nNumShort
        Invalidate()
    End Sub

    ' The points of curve n: its count, bounded by its values (and the X values where given)
    Private Function NumPoints(ByVal n As Integer) As Integer
        If maoCurves(n) Is Nothing Then Return 0
        Dim nNum As Integer = Math.Min(manCount(n), maoCurves(n).Length)
        If mafX IsNot Nothing Then nNum = Math.Min(nNum, mafX.Length)
        Return Math.Max(nNum, 0)
    End Function

    Private Function XValue(ByVal i As Integer) As Single
        Return If(mafX Is Nothing, i + 1, mafX(i))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim oPlot As New Rectangle(MARGIN_LEFT, MARGIN_TOP, Width - MARGIN_LEFT - MARGIN_RIGHT, Height - MARGIN_TOP - MARGIN_BOTTOM)
        If oPlot.Width <= 0 OrElse oPlot.Height <= 0 Then Return
        g.DrawString(msTitle, Font, Brushes.Black, MARGIN_LEFT, 4)
        g.DrawString(msXCaption, Font, Brushes.Black, oPlot.Left + oPlot.Width \ 2, oPlot.Bottom + 12)
        g.DrawString(msYCaption, Font, Brushes.Black, 2, MARGIN_TOP - 14)
        g.DrawRectangle(Pens.Gray, oPlot)

        ' The scales: X over the points, Y from the curves (or 0 to the fixed top)
        Dim fXMin As Single = Single.MaxValue, fXMax As Single = Single.MinValue
        Dim fYMin As Single = Single.MaxValue, fYMax As Single = Single.MinValue
        For n As Integer = 0 To 3
            For i As Integer = 0 To NumPoints(n) - 1
                fXMin = Math.Min(fXMin, XValue(i)) : fXMax = Math.Max(fXMax, XValue(i))
                If Single.IsNaN(maoCurves(n)(i)) Then Continue For
                fYMin = Math.Min(fYMin, maoCurves(n)(i)) : fYMax = Math.Max(fYMax, maoCurves(n)(i))
            Next
        Next
        If fXMin > fXMax Then Return
        If mbFixedScale Then fYMin = 0 : fYMax = mfYMax
        If fYMin > fYMax Then fYMin = 0 : fYMax = 1
        If fXMax = fXMin Then fXMax = fXMin + 1
        If fYMax = fYMin Then fYMax = fYMin + 1
        g.DrawString(fYMax.ToString("0.##"), Font, Brushes.Black, 2, oPlot.Top)
        g.DrawString(fYMin.ToString("0.##"), Font, Brushes.Black, 2, oPlot.Bottom - 12)

        For n As Integer = 0 To 3
            Dim colPoints As New List(Of PointF)
            For i As Integer = 0 To NumPoints(n) - 1
                If Single.IsNaN(maoCurves(n)(i)) Then Continue For
                colPoints.Add(New PointF(oPlot.Left + (XValue(i) - fXMin) / (fXMax - fXMin) * oPlot.Width,
                                         oPlot.Bottom - (Math.Min(Math.Max(maoCurves(n)(i), fYMin), fYMax) - fYMin) / (fYMax - fYMin) * oPlot.Height))
            Next
            Using oPen As New Pen(maoColors(n), 2)
                If colPoints.Count > 1 Then g.DrawLines(oPen, colPoints.ToArray())
                If mbMarkers Then
                    For Each tPoint As PointF In colPoints
                        g.FillEllipse(New SolidBrush(maoColors(n)), tPoint.X - 2, tPoint.Y - 2, 4, 4)
                    Next
                End If
            End Using
        Next
    End Sub

End Class
