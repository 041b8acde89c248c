''' <summary>
''' A vertical percentage gauge with a draggable triangular thumb. Initialize sizes the control from
''' the font, sets a percent-per-pixel scale and places the thumb at the starting allocation. A
''' left-button drag that begins on the thumb moves it, converts its height to a percentage, raises
''' OnAllocationChanged and repaints. OnPaint stacks a red band for the already allocated amount, a
''' green fill below the thumb, the thumb, labels and a border. Initialize must run before any paint
''' or mouse event, because it creates the thumb's point array.
''' </summary>
Friend Class ctlAllocationAdjuster

#Region "PRIVATE_STRUCTURES"
    ''' <summary>
    ''' Point 0 is the left-pointing tip; points 1 and 2 are the right-edge corners above and below
    ''' it.
    ''' </summary>
    Private Structure TypeThumb
        Friend aoPoints() As PointF
    End Structure
#End Region

#Region "EVENTS"
    Friend Event OnAllocationChanged(ByVal fCurrentAllocation As Single)
#End Region

#Region "PRIVATE_MEMBERS"
    ''' <summary>
    ''' Half the thumb's height in pixels.
    ''' </summary>
    Private Const Y_OFFSET As Single = 10.0F
    Private mtThumb As TypeThumb
    Private masLabels() As String = {"100", "90", "80", "70", "60", "50", "40", "30", "20", "10", "5"}
    ''' <summary>
    ''' True only while a left-button drag that started inside the thumb is in progress.
    ''' </summary>
    Private mbAdjust As Boolean
    Private mfFontHeight As Single
    Private mfCurrentAllocation As Single
    Private mfAllocatedY As Single
    Private mfFontPadding As Single
    ''' <summary>
    ''' Set to 100 / Height; a 200-pixel-high control gives 0.5 percent per pixel.
    ''' </summary>
    Private mfPercentOffset As Single
#End Region

#Region "CONSTRUCTORS/DESCTRUCTORS"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "PRIVATE EVENT HANDLERS"
    Private Sub ctlAllocationAdjuster_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If Not e.Button = Windows.Forms.MouseButtons.Left Then Exit Sub
        If e.Y > Me.Height Or e.Y < 0 Then Exit Sub
        ' Hit test against the thumb's bounding box: from the tip's X to the right edge, and from
        ' the top corner to the bottom corner.
        mbAdjust = (e.X >= mtThumb.aoPoints(0).X And e.X <= mtThumb.aoPoints(1).X And e.Y >= mtThumb.aoPoints(1).Y And e.Y <= mtThumb.aoPoints(2).Y)
    End Sub

    Private Sub ctlAllocationAdjuster_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mbAdjust = False
    End Sub

    Private Sub ctlAllocationAdjuster_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not e.Button = Windows.Forms.MouseButtons.Left Then Exit Sub
        If e.Y > Me.Height Or e.Y < 0 Then Exit Sub
        If mbAdjust Then
            mtThumb.aoPoints(0).Y = e.Y
            mtThumb.aoPoints(1).Y = mtThumb.aoPoints(0).Y - Y_OFFSET
            mtThumb.aoPoints(2).Y = mtThumb.aoPoints(0).Y + Y_OFFSET
            ' Height is measured from the bottom: with Height 200 and Y 50, (200 - 50) * 0.5 = 75.
            mfCurrentAllocation = (Me.Height - mtThumb.aoPoints(0).Y) * mfPercentOffset
            RaiseEvent OnAllocationChanged(mfCurrentAllocation)
            Me.Invalidate()
        End If
    End Sub
#End Region

#Region "OVERRIDDEN METHODS"
    ''' <summary>
    ''' One pen and one brush are shared, and each helper recolours the brush. The drawing order
    ''' puts the thumb over the fills, the labels over both and the border last.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim oPen As Pen = New Pen(Color.Black)
        Dim oFillBrush As SolidBrush = New SolidBrush(Color.White)

        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.Clear(Color.White)
        Call DrawAllocation(e.Graphics, oPen, oFillBrush)
        Call DrawThumb(e.Graphics, oPen, oFillBrush)
        Call DrawLabels(e.Graphics, oFillBrush)
        oPen.Color = Color.Black
        e.Graphics.DrawRectangle(oPen, New Rectangle(0, 0, ((Me.Width) - 1), ((Me.Height) - 1)))

        oPen.Dispose()
        oFillBrush.Dispose()
    End Sub

    Protected Overrides Sub TranslateForm()

    End Sub
#End Region

#Region "PRIVATE METHODS"
    Friend Sub Initialize(ByVal fCurrentAllocation As Single, ByVal fAllocated As Single)
        Dim fY As Single
        Dim oGraphics As Graphics

        ' At this scale height the font shrinks to 92% before any measuring, so sizing uses the
        ' smaller font.
        If MyBase.AutoScaleDimensions.Height = 120.0F Then
            'try adjusting the font sizes a little bit
            Dim oFontAdjusted As Font = New Drawing.Font(Me.Font.FontFamily, (Me.Font.Size * 0.92F), Me.Font.Style)
            Me.Font = oFontAdjusted
        End If

        oGraphics = Me.CreateGraphics
        mfFontHeight = oGraphics.MeasureString("100", Me.Font).Height
        ' The width is 1.5 times the "100" label, so the thumb tip at two thirds of the width sits
        ' just right of the label column.
        Me.Width = CInt(oGraphics.MeasureString("100", Me.Font).Width * 1.5)
        oGraphics.Dispose()

        ' The leftover height is shared equally among the labels: height 220 with 15-pixel text
        ' and 11 labels gives (220 - 165) / 11 = 5.
        mfFontPadding = (Me.Height - mfFontHeight * masLabels.Length) / masLabels.Length
        mfPercentOffset = CSng(100 / Me.Height)

        mfCurrentAllocation = fCurrentAllocation
        ' A zero height would give a zero scale. fY then stays 0, so the thumb sits at the top.
        If mfPercentOffset > 0 Then
            ' This is the inverse of the MouseMove formula, less one pixel: height 200 and
            ' allocation 75 give 200 - (150 + 1) = 49.
            fY = Me.Height - (mfCurrentAllocation / mfPercentOffset + 1)
            ' The allocated band is measured down from the top, unlike the current allocation.
            mfAllocatedY = fAllocated / mfPercentOffset
        End If
        ReDim mtThumb.aoPoints(2)
        mtThumb.aoPoints(0) = New PointF(CSng(Me.Width / 1.5), fY)
        mtThumb.aoPoints(1) = New PointF(Me.Width, fY - Y_OFFSET)
        mtThumb.aoPoints(2) = New PointF(Me.Width, fY + Y_OFFSET)

        ' Double buffering keeps the repaints triggered on every drag move from flickering.
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        MyBase.UpdateStyles()

    End Sub

    Private Sub DrawAllocation(ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal oFillBrush As SolidBrush)
        If mfAllocatedY > 0 Then
            oFillBrush.Color = Color.Tomato
            oGraphics.FillRectangle(oFillBrush, New RectangleF(0, 0, Me.Width, mfAllocatedY))
            oGraphics.DrawLine(oPen, 0, mfAllocatedY, Me.Width, mfAllocatedY)
        End If
        oFillBrush.Color = Color.LimeGreen
        oGraphics.FillRectangle(oFillBrush, New RectangleF(0, mtThumb.aoPoints(0).Y, Me.Width, ((Me.Height) - mtThumb.aoPoints(0).Y)))
    End Sub

    Private Sub DrawThumb(ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal oFillBrush As SolidBrush)
        Dim aoPoints2(2) As PointF

        ' The fill's tip is shifted one pixel right of the outlined tip.
        aoPoints2(0) = New PointF(mtThumb.aoPoints(0).X + 1, mtThumb.aoPoints(0).Y)
        aoPoints2(1) = mtThumb.aoPoints(1)
        aoPoints2(2) = mtThumb.aoPoints(2)
        oFillBrush.Color = Color.Yellow
        oGraphics.DrawPolygon(oPen, mtThumb.aoPoints)
        oGraphics.FillPolygon(oFillBrush, aoPoints2)
        oGraphics.DrawLine(oPen, 0, mtThumb.aoPoints(0).Y, mtThumb.aoPoints(0).X, mtThumb.aoPoints(0).Y)
    End Sub

    Private Sub DrawLabels(ByVal oGraphics As Graphics, ByVal oFillBrush As SolidBrush)
        Dim i As Integer

        oFillBrush.Color = Color.Black
        For i = 0 To masLabels.Length - 1
            ' Each label's top is i * (font height + padding), so labels are evenly spaced
            ' whatever their value.
            oGraphics.DrawString(masLabels(i), Me.Font, oFillBrush, 0, (mfFontHeight * i) + (mfFontPadding * i))
        Next
    End Sub
#End Region

#Region "PROPERTIES"
    Friend ReadOnly Property CurrentAllocation() As Single
        Get
            Return mfCurrentAllocation
        End Get
    End Property

#End Region

End Class
