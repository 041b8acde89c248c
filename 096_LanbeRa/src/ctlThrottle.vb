''' <summary>
''' Draws a narrow vertical throttle meter: up to three colored bars, an outline box anchored at the
''' bottom, and an optional horizontal marker line. Every property setter stores its value and calls
''' Invalidate, so the Paint handler redraws later from the current fields instead of drawing right
''' away. Bar positions, heights and the marker position are raw pixel y coordinates, not values
''' scaled to the meter height. The second bar is always painted, and the third only when
''' Value3Visible is set.
''' </summary>
Public Class ctlThrottle
    ''' <summary>
    ''' The outline's top is this base minus MeterHeight, so MeterHeight 200 puts the top at y -25,
    ''' above the control.
    ''' </summary>
    Private Const MAINHEIGHT = 175
    Private mnMeterHeight As Integer = MAINHEIGHT
    ''' <summary>
    ''' Center row of the marker, which is three rows thick, so ExpectedValue 50 draws rows 49, 50
    ''' and 51.
    ''' </summary>
    Private mnLine As Integer
    Private mbLineVisible As Boolean
    Private moValue1Brush As New SolidBrush(Color.Green)
    ''' <summary>
    ''' Defaults give bars at 105-115, 125-135 and 145-155, leaving 10-pixel gaps.
    ''' </summary>
    Private mnValue1Top As Integer = 105
    Private mnValue1Height As Integer = 10
    Private moValue2Brush As New SolidBrush(Color.Red)
    Private mnValue2Top As Integer = 125
    Private mnValue2Height As Integer = 10
    Private mbValue3Visible As Boolean
    Private moValue3Brush As New SolidBrush(Color.Yellow)
    Private mnValue3Top As Integer = 145
    Private mnValue3Height As Integer = 10

    Private Sub ctlThrottle_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim oG As Graphics = e.Graphics
        ' Each bar is filled and then outlined in black. The outline box and the marker come later
        ' in this handler, so they are drawn on top of the bars.
        oG.FillRectangle(moValue1Brush, 0, mnValue1Top, 10, mnValue1Height)
        oG.DrawRectangle(Pens.Black, 0, mnValue1Top, 10, mnValue1Height)
        oG.FillRectangle(moValue2Brush, 0, mnValue2Top, 10, mnValue2Height)
        oG.DrawRectangle(Pens.Black, 0, mnValue2Top, 10, mnValue2Height)
        ' A hidden third bar keeps its top, height and color, so it reappears unchanged when shown
        ' again.
        If mbValue3Visible Then
            oG.FillRectangle(moValue3Brush, 0, mnValue3Top, 10, mnValue3Height)
            oG.DrawRectangle(Pens.Black, 0, mnValue3Top, 10, mnValue3Height)
        End If
        ' The outline ends at y 175 and is MeterHeight tall, so MeterHeight 150 gives a box
        ' from y 25 and the default 175 covers the whole meter area.
        oG.DrawRectangle(Pens.Black, 0, MAINHEIGHT - mnMeterHeight, 10, mnMeterHeight)
        If mbLineVisible Then
            oG.DrawLine(Pens.Black, 0, mnLine - 1, 10, mnLine - 1)
            oG.DrawLine(Pens.Black, 0, mnLine, 10, mnLine)
            oG.DrawLine(Pens.Black, 0, mnLine + 1, 10, mnLine + 1)
        End If
    End Sub

    Public Property MeterHeight As Integer
        Get
            Return mnMeterHeight
        End Get
        Set(value As Integer)
            ' Values are stored as given and only redrawn on the next paint.
            mnMeterHeight = value
            Me.Invalidate()
        End Set
    End Property

    Public Property ExpectedValue As Integer
        Get
            Return mnLine
        End Get
        Set(value As Integer)
            ' Taken as a pixel row, so 0 draws one of the three marker rows at y -1, above the
            ' control.
            mnLine = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Value1FillColor As Color
        Get
            Return moValue1Brush.Color
        End Get
        Set(value As Color)
            ' The existing brush is kept and only its color changes, so no new brush is created
            ' for each color change.
            moValue1Brush.Color = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Value1Height As Integer
        Get
            Return mnValue1Height
        End Get
        Set(value As Integer)
            mnValue1Height = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Value1Top As Integer
        Get
            Return mnValue1Top
        End Get
        Set(value As Integer)
            mnValue1Top = value
            Me.Invalidate()
        End Set
    End Property
    Public Function Value1Bottom() As Integer
        ' Row just below the first bar, 105 + 10 = 115 by default. A caller can use it to place
        ' another bar underneath.
        Return mnValue1Top + mnValue1Height
    End Function

    Public Property Value2FillColor As Color
        Get
            Return moValue2Brush.Color
        End Get
        Set(value As Color)
            moValue2Brush.Color = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Value2Height As Integer
        Get
            Return mnValue2Height
        End Get
        Set(value As Integer)
            mnValue2Height = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Value2Top As Integer
        Get
            Return mnValue2Top
        End Get
        Set(value As Integer)
            mnValue2Top = value
            Me.Invalidate()
        End Set
    End Property

    Public Property LineVisible As Boolean
        Get
            Return mbLineVisible
        End Get
        Set(value As Boolean)
            mbLineVisible = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Value3Visible As Boolean
        Get
            Return mbValue3Visible
        End Get
        Set(value As Boolean)
            ' Only affects painting. The third bar's other properties can still be set while it is
            ' hidden.
            mbValue3Visible = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Value3FillColor As Color
        Get
            Return moValue3Brush.Color
        End Get
        Set(value As Color)
            moValue3Brush.Color = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Value3Height As Integer
        Get
            Return mnValue3Height
        End Get
        Set(value As Integer)
            mnValue3Height = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Value3Top As Integer
        Get
            Return mnValue3Top
        End Get
        Set(value As Integer)
            mnValue3Top = value
            Me.Invalidate()
        End Set
    End Property

End Class
