Option Explicit On

''' <summary>
''' The training-curve plot of the solvers' run forms (043's frmNNRun, 065's frmMatrixRun, 026's
''' frmGARun) and of 100's score forms; it was in no folder and is written for this project from
''' those callers. Each side (long green, short red) has up to two curves: the first, captioned
''' sCaption1, on the left axis, and the second, captioned sCaption2, on the right axis (or on the
''' left axis too in range mode, as the lower edge of the first). Without x values a curve's points
''' are its epochs or iterations 1 to its count; with x values they are samples 0 to count - 1.
''' </summary>
Partial Public Class ctlCurvePlot
    Inherits CallaRo.ctlBase

#Region "Local Variables"

    Private Const mnXLeft As Integer = 50
    Private Const mnXRight As Integer = 50
    Private Const mnYTop As Integer = 20
    Private Const mnYBottom As Integer = 30
    Private Const mnGridY As Integer = 5
    Private Const mnStep As Integer = 4
    Private msCaption1 As String
    Private msCaption2 As String
    Private msXAxisCaption As String
    Private mfMaxScale As Single
    Private mbPerCent As Boolean
    Private mnNumLong As Integer
    Private mnNumShort As Integer
    Private mafX() As Single
    Private mafLong1() As Single
    Private mafLong2() As Single
    Private mafShort1() As Single
    Private mafShort2() As Single
    Private mbRange As Boolean
    Private mbInitializing As Boolean
    Private mbCenterLabel As Boolean
    Private msLabelMessage As String
#End Region

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' fMaxScale is the least top of the y scale (99 gives 100 for certainties in per cent); the
    ''' scale grows to the data. afLong2/afShort2 are the second curves, afLong1/afShort1 the first.
    ''' </summary>
    Public Sub Initialize(ByVal sCaption1 As String, ByVal sCaption2 As String, ByVal sXCaption As String, _
       ByVal fMaxScale As Single, ByVal bPerCent As Boolean, _
       ByVal nNumLong As Integer, ByVal afX() As Single, ByVal afLong2() As Single, ByVal afLong1() As Single, _
       ByVal nNumShort As Integer, ByVal afShort2() As Single, ByVal afShort1() As Single, ByVal bRange As Boolean)

        mbInitializing = True

        msCaption1 = sCaption1
        msCaption2 = sCaption2
        msXAxisCaption = sXCaption
        mfMaxScale = fMaxScale
        mbPerCent = bPerCent
        mnNumLong = nNumLong
        mnNumShort = nNumShort
        mafX = afX
        mafLong1 = afLong1
        mafLong2 = afLong2
        mafShort1 = afShort1
        mafShort2 = afShort2
        mbRange = bRange

        mbInitializing = False

    End Sub

    Private Sub ctlCurvePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If mbInitializing Then Exit Sub

        e.Graphics.Clear(Color.White)
        If mbCenterLabel Then
            Using oBrush As New SolidBrush(Color.Black), oFont As New Font("Arial", 16)
                e.Graphics.DrawString(msLabelMessage, oFont, oBrush, Me.Width / 4, Me.Height * 2 / 5)
            End Using
        Else
            CurvePlot(e.Graphics)
        End If
    End Sub

    Private Sub CurvePlot(ByVal oGraphics As Graphics)
        Dim bSecondAxis As Boolean = Not mbRange AndAlso Not String.IsNullOrEmpty(msCaption2)
        Dim fMin, fMax, fMin2, fMax2, fXMin, fXMax As Single
        Dim nXRight As Integer = Me.Width - mnXRight
        Dim nYBottom As Integer = Me.Height - mnYBottom

        If Math.Max(mnNumLong, mnNumShort) < 1 Then Exit Sub

        ' The first scale holds the first curves (and the second ones in range mode)
        DetermineScale(fMin, fMax, mafLong1, mafShort1, If(mbRange, mafLong2, Nothing), If(mbRange, mafShort2, Nothing))
        If bSecondAxis Then DetermineScale(fMin2, fMax2, mafLong2, mafShort2, Nothing, Nothing)
        XRange(fXMin, fXMax)

        Using oPen As New Pen(Color.Black), oBrush As New SolidBrush(Color.Black), oFont As New Font("Arial", 8)

            ' Grid: mnGridY lines from the top to the bottom, and the left and right borders
            For i As Integer = 0 To mnGridY - 1
                Dim nY As Integer = mnYTop + CInt(i * (nYBottom - mnYTop) / (mnGridY - 1))
                oGraphics.DrawLine(oPen, mnXLeft, nY, nXRight, nY)
                oGraphics.DrawString(AxisLabel(fMax - i * (fMax - fMin) / (mnGridY - 1)), oFont, oBrush, 4, nY - 6)
                If bSecondAxis Then oGraphics.DrawString(AxisLabel(fMax2 - i * (fMax2 - fMin2) / (mnGridY - 1)), oFont, oBrush, nXRight + 2, nY - 6)
            Next i
            oGraphics.DrawLine(oPen, mnXLeft, mnYTop, mnXLeft, nYBottom)
            oGraphics.DrawLine(oPen, nXRight, mnYTop, nXRight, nYBottom)

            ' X labels at the ends and the middle, the caption below them
            For i As Integer = 0 To 2
                Dim s As String = CSng(Math.Round(fXMin + i * (fXMax - fXMin) / 2, IIf(mafX Is Nothing, 0, 2))).ToString
                oGraphics.DrawString(s, oFont, oBrush, mnXLeft - 8 + i * (nXRight - mnXLeft) \ 2, nYBottom + 2)
            Next i
            Dim oSizeF As SizeF = oGraphics.MeasureString(msXAxisCaption, oFont)
            oGraphics.DrawString(msXAxisCaption, oFont, oBrush, (mnXLeft + nXRight - oSizeF.Width) / 2, Me.Height - oSizeF.Height * 1.2)

            ' The captions above the plot, each after a sample of its line: the first at the left, the
            ' second (dashed) at the right
            oGraphics.DrawLine(New Pen(Color.Black, 2), mnXLeft, 8, mnXLeft + 20, 8)
            oGraphics.DrawString(msCaption1, oFont, oBrush, mnXLeft + 24, 1)
            If Not String.IsNullOrEmpty(msCaption2) AndAlso Not mbRange Then
                oSizeF = oGraphics.MeasureString(msCaption2, oFont)
                oGraphics.DrawString(msCaption2, oFont, oBrush, nXRight - oSizeF.Width, 1)
                oGraphics.DrawLine(New Pen(Color.Black) With {.DashStyle = Drawing2D.DashStyle.Dash}, nXRight - oSizeF.Width - 24, 8, nXRight - oSizeF.Width - 4, 8)
            End If
        End Using

        ' The second curves (where they have a caption, or in range mode) are thin and dashed, the first ones
        ' drawn over them
        If bSecondAxis OrElse mbRange Then
            DrawCurve(oGraphics, Color.Green, 1, True, mafLong2, mnNumLong, If(bSecondAxis, fMin2, fMin), If(bSecondAxis, fMax2, fMax), fXMin, fXMax)
            DrawCurve(oGraphics, Color.Red, 1, True, mafShort2, mnNumShort, If(bSecondAxis, fMin2, fMin), If(bSecondAxis, fMax2, fMax), fXMin, fXMax)
        End If
        DrawCurve(oGraphics, Color.Green, 2, False, mafLong1, mnNumLong, fMin, fMax, fXMin, fXMax)
        DrawCurve(oGraphics, Color.Red, 2, False, mafShort1, mnNumShort, fMin, fMax, fXMin, fXMax)

    End Sub

    ''' <summary>The first and last point index of a curve of nCount points in afData</summary>
    Private Sub PointRange(ByVal afData() As Single, ByVal nCount As Integer, ByRef nFirst As Integer, ByRef nLast As Integer)
        nFirst = IIf(mafX Is Nothing, 1, 0)
        nLast = nFirst + nCount - 1
        If afData IsNot Nothing Then nLast = Math.Min(nLast, afData.Length - 1)
        If mafX IsNot Nothing Then nLast = Math.Min(nLast, mafX.Length - 1)
    End Sub

    ''' <summary>
    ''' From 0 (or the least value below it where the scale is not in per cent) to the greatest
    ''' value or mfMaxScale, rounded up to a multiple of mnStep: 99 gives 100, 13.2 gives 16.
    ''' </summary>
    Private Sub DetermineScale(ByRef fMin As Single, ByRef fMax As Single, ByVal ParamArray aafCurves()() As Single)
        Dim nFirst, nLast As Integer

        fMin = 0
        fMax = mfMaxScale
        For n As Integer = 0 To aafCurves.Length - 1
            If aafCurves(n) Is Nothing Then Continue For
            PointRange(aafCurves(n), IIf(n Mod 2 = 0, mnNumLong, mnNumShort), nFirst, nLast)
            For i As Integer = nFirst To nLast
                If Single.IsNaN(aafCurves(n)(i)) Then Continue For
                fMax = Math.Max(fMax, aafCurves(n)(i))
                If Not mbPerCent Then fMin = Math.Min(fMin, aafCurves(n)(i))
            Next i
        Next n
        fMax = CSng(Math.Ceiling(fMax / mnStep) * mnStep)
        fMin = CSng(Math.Floor(fMin / mnStep) * mnStep)
        If fMax <= fMin Then fMax = fMin + mnStep
    End Sub

    Private Sub XRange(ByRef fXMin As Single, ByRef fXMax As Single)
        Dim nFirst, nLast As Integer

        If mafX Is Nothing Then
            fXMin = 0
            fXMax = Math.Max(mnNumLong, mnNumShort)
        Else
            PointRange(Nothing, Math.Max(mnNumLong, mnNumShort), nFirst, nLast)
            fXMin = Single.PositiveInfinity
            fXMax = Single.NegativeInfinity
            For i As Integer = nFirst To nLast
                fXMin = Math.Min(fXMin, mafX(i))
                fXMax = Math.Max(fXMax, mafX(i))
            Next i
            If nLast < nFirst Then fXMin = 0 : fXMax = 1
        End If
        If fXMax <= fXMin Then fXMax = fXMin + 1
    End Sub

    Private Sub DrawCurve(ByVal oGraphics As Graphics, ByVal oColor As Color, ByVal nPenWidth As Integer, ByVal bDashed As Boolean, _
       ByVal afData() As Single, ByVal nCount As Integer, ByVal fMin As Single, ByVal fMax As Single, ByVal fXMin As Single, ByVal fXMax As Single)
        Dim nFirst, nLast As Integer
        Dim aoPoints As New List(Of PointF)

        If afData Is Nothing OrElse nCount < 1 Then Exit Sub
        PointRange(afData, nCount, nFirst, nLast)

        For i As Integer = nFirst To nLast
            If Single.IsNaN(afData(i)) Then Continue For
            Dim fX As Single = If(mafX Is Nothing, CSng(i), mafX(i))
            ' Values off the scale (a negative certainty in per cent) are drawn at its edge
            Dim fY As Single = Math.Min(Math.Max(afData(i), fMin), fMax)
            aoPoints.Add(New PointF(mnXLeft + (fX - fXMin) * (Me.Width - mnXLeft - mnXRight) / (fXMax - fXMin), _
                                    Me.Height - mnYBottom - (fY - fMin) * (Me.Height - mnYBottom - mnYTop) / (fMax - fMin)))
        Next i
        If aoPoints.Count < 2 Then Exit Sub

        Using oPen As New Pen(oColor, nPenWidth)
            If bDashed Then oPen.DashStyle = Drawing2D.DashStyle.Dash
            oGraphics.DrawLines(oPen, aoPoints.ToArray())
        End Using
    End Sub

    Private Function AxisLabel(ByVal fValue As Single) As String
        Return CSng(Math.Round(fValue, 2)).ToString & IIf(mbPerCent, " %", "")
    End Function

#Region "Properties"

    ''' <summary>True draws LabelMessage in place of the curves</summary>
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
