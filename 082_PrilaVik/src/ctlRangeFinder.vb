''' <summary>
''' A vertical band picker over a field's percentiles. Pixel positions map linearly to whole
''' percentiles 0 to 100, and each percentile is looked up in a 101-entry table of data values.
''' </summary>
Public Class ctlRangeFinder
    Inherits System.Windows.Forms.UserControl

#Region " Private Class Members "

    'values
    Private mdMinValue As Decimal = 1
    Private mdMaxValue As Decimal = 100

    'appearance
    Private mbShowUpperSlider As Boolean
    Private mbShowLowerSlider As Boolean

    'state
    Private mbMoveLowerSlider As Boolean
    Private mbMoveUpperSlider As Boolean
    Private mptLowerStartPoint As Point
    Private mptUpperStartPoint As Point
    Private mbUpperSliderMoved As Boolean               'keeps track if the slider has been moved
    Private mbLowerSliderMoved As Boolean               'keeps track if the slider has been moved
    Private mbIsUsingPercentages As Boolean
    Private mbRangeBarMoved As Boolean

    'constants
    Private mclrRangeColor As Color = Color.LightSteelBlue
    Private mclrUpperBarColor As Color = Color.DarkSlateBlue
    Private mclrLowerBarColor As Color = Color.DarkSlateBlue
    Private mnOpacityValue As Int32 = 255
    Private mnPrecision As Integer
    Private mnMultiplier As Integer
    Private mnRangeType As enuRangeType = enuRangeType.enuBothUpperandLower
    Private mrecRefreshRectangle As Rectangle
    Private mclrTransparent As Color = Color.FromArgb(0, Color.Empty)

    ' Data Points
    Private madDataPoints(0 To 100) As Double

#End Region

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This must follow InitializeComponent, because the slider pictures and labels only exist
        ' after it.
        Me.AddEventHandlers()

        ' Double buffering keeps the repeated repaints during a drag from flickering.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)

        ' MakeTransparent is a Bitmap member, so other image types keep their red pixels.
        If TypeOf Me.picUpperSlider.Image Is Bitmap Then
            CType(Me.picUpperSlider.Image, Bitmap).MakeTransparent(Color.Red)
        End If

        If TypeOf Me.picLowerSlider.Image Is Bitmap Then
            CType(Me.picLowerSlider.Image, Bitmap).MakeTransparent(Color.Red)
        End If

    End Sub

#Region " Public Class Properties "

#Region " Designer Exposed Properties "

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines whether the Upper Range, Lower Range, or Both are visible")> _
    Public Property RangeType() As enuRangeType
        Get
            Return Me.mnRangeType
        End Get
        Set(ByVal value As enuRangeType)
            Me.mnRangeType = value
            Select Case Me.mnRangeType
                Case enuRangeType.enuBothUpperandLower
                    Me.picUpperSlider.Visible = True
                    Me.picLowerSlider.Visible = True
                    Me.mbShowLowerSlider = True
                    Me.mbShowUpperSlider = True
                Case enuRangeType.enuUpperRangeOnly
                    Me.picLowerSlider.Visible = False
                    Me.picUpperSlider.Visible = True
                    Me.mbShowLowerSlider = False
                    Me.mbShowUpperSlider = True
                Case enuRangeType.enuLowerRangeOnly
                    Me.picLowerSlider.Visible = True
                    Me.picUpperSlider.Visible = False
                    Me.mbShowLowerSlider = True
                    Me.mbShowUpperSlider = False
            End Select
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the color of the selected range.")> _
    Public Property RangeColor() As Color
        Get
            Return Me.mclrRangeColor
        End Get
        Set(ByVal Value As Color)
            Me.mclrRangeColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the color of the Upper Range Bar.")> _
    Public Property RangeUpperBarColor() As Color
        Get
            Return Me.mclrUpperBarColor
        End Get
        Set(ByVal Value As Color)
            Me.mclrUpperBarColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the color of the Lower Range Bar.")> _
    Public Property RangeLowerBarColor() As Color
        Get
            Return Me.mclrLowerBarColor
        End Get
        Set(ByVal Value As Color)
            Me.mclrLowerBarColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the amount of decimals to round the values to.")> _
    Public Property Precision() As Integer
        Get
            Return Me.mnPrecision
        End Get
        Set(ByVal Value As Integer)
            Me.mnPrecision = Value
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the amount of decimals to round the values to.")> _
    Public Property Multiplier() As Integer
        Get
            ' A zero multiplier is treated as 1 and stored back, so the label division in
            ' SetValueLabelProperties never divides by zero.
            If Me.mnMultiplier = 0 Then Me.mnMultiplier = 1
            Return Me.mnMultiplier
        End Get
        Set(ByVal Value As Integer)
            Me.mnMultiplier = Value
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("The value for which the Upper Range Bar is currently set.")> _
    Public Property ValueUpperSlider() As Decimal
        Get
            ' The value is read back from the slider position, so it is always a whole-percentile
            ' table entry rounded to Precision, never the exact number that was set.
            Return Me.GetValueFromPosition(Me.UpperPosition)
        End Get
        Set(ByVal Value As Decimal)
            ' This snaps to the first percentile whose data value is at least Value, and moves
            ' only this slider.
            Me.SetPositionFromValue(CDbl(Value), True)
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("The value for which the Lower Range Bar is currently set.")> _
    Public Property ValueLowerSlider() As Decimal
        Get
            Return Me.GetValueFromPosition(Me.LowerPosition)
        End Get
        Set(ByVal Value As Decimal)
            Me.SetPositionFromValue(CDbl(Value), False)
        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("Determines the opacity of the color of the range graphics. [0-255]")> _
    Public Property GraphicOpacity() As Int32
        Get
            Return Me.mnOpacityValue
        End Get
        Set(ByVal value As Int32)

            ' Clamped because Color.FromArgb in OnPaint only accepts alpha 0 to 255.
            Select Case value
                Case Is > 255
                    Me.mnOpacityValue = 255
                Case Is < 0
                    Me.mnOpacityValue = 0
                Case Else
                    Me.mnOpacityValue = value
            End Select

        End Set
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("The maximum value of the selected Field.")> _
    Public ReadOnly Property MaxValue() As Double
        Get
            ' In percentage mode this is simply 100, and MinValue is 0.
            Return CDbl(Me.DataPoint(100))
        End Get
    End Property

    <System.ComponentModel.Category("_Custom")> _
    <System.ComponentModel.Description("The minimum value of the selected Field.")> _
    Public ReadOnly Property MinValue() As Double
        Get
            Return CDbl(Me.DataPoint(0))
        End Get
    End Property

    ' Input Type
    Public Property IsUsingPercentages() As Boolean
        Get
            Return Me.mbIsUsingPercentages
        End Get
        Set(ByVal Value As Boolean)
            Me.mbIsUsingPercentages = Value
        End Set
    End Property

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' The track begins one upper-slider height below the control top. The result is the upper
    ''' slider's Top, measured on that track. Example: Top 36 gives 36.
    ''' </summary>
    Private ReadOnly Property UpperPosition() As Integer
        Get
            Return Me.picUpperSlider.Top + Me.picUpperSlider.Height - UpperPositionGap
        End Get
    End Property

    Private ReadOnly Property LowerPosition() As Integer
        Get
            ' This is the lower slider's Top, shifted onto the same track. Example: Top 148 with
            ' an upper height of 10 gives 138.
            Return Me.picLowerSlider.Top - UpperPositionGap
        End Get
    End Property

    Private ReadOnly Property TotalPositionGap() As Integer
        Get
            ' This is the height of the control that no percentile position can use. Example: two
            ' 10-pixel sliders in a 210-pixel control leave a track of 190.
            Return UpperPositionGap + LowerPositionGap
        End Get
    End Property

    Private ReadOnly Property UpperPositionGap() As Integer
        Get
            Return Me.picUpperSlider.Height
        End Get
    End Property

    Private ReadOnly Property LowerPositionGap() As Integer
        Get
            Return Me.picLowerSlider.Height
        End Get
    End Property

    Private ReadOnly Property RefreshRectangle() As Rectangle
        Get

            ' When Initialize has not run, this falls back to the whole control. Once set, it
            ' keeps its size through later resizes.
            If Me.mrecRefreshRectangle.IsEmpty Then
                Me.mrecRefreshRectangle = New Rectangle( _
                                                0, _
                                                0, _
                                                Me.Width, _
                                                Me.Height)
            End If

            Return Me.mrecRefreshRectangle

        End Get
    End Property

    Private ReadOnly Property DataPoint(ByVal index As Int32) As Decimal
        Get

            ' Input Type
            If Me.IsUsingPercentages Then

                ' In percentage mode the index itself is the value, so the searches below work
                ' unchanged.
                Return New Decimal(index)

            Else

                ' An index past the end of the table is pulled back before the read.
                If index >= Me.madDataPoints.GetLength(0) Then

                    index = Me.madDataPoints.GetLength(0) - 1
                    index = 99

                End If

                Return New Decimal(Me.madDataPoints(index))

            End If

        End Get
    End Property

#End Region

#End Region

#Region " Public events "

    Public Event LowerValueChanged(ByVal sender As Object, ByVal dNewValue As Decimal)
    Public Event UpperValueChanged(ByVal sender As Object, ByVal dNewValue As Decimal)
    Public Event RangeUpdated(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "Private Overriden Events"

    ''' <summary>
    ''' The fill covers from one pixel above the upper slider's bottom edge to one pixel below the
    ''' lower slider's top. Its width runs from the left edge to 2 pixels short of the sliders.
    ''' Example: upper bottom 46 and lower top 148 give y 45 with height 104. The bars are 2-pixel
    ''' strips over those two edges.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim ggGraphics As System.Drawing.Graphics = e.Graphics

        'Simulate the Enable property by changing the 
        ' range color to the default disabled color.

        Dim shBrushUpper As New SolidBrush(IIf(Me.Enabled, Me.RangeUpperBarColor, _
                   Color.FromKnownColor(KnownColor.ControlDark)))

        ' When disabled, the bars use ControlDark and the range uses Control, so the band looks
        ' greyed out.
        Dim shBrushLower As New SolidBrush(IIf(Me.Enabled, Me.RangeLowerBarColor, _
                   Color.FromKnownColor(KnownColor.ControlDark)))

        Dim shBrushRange As New SolidBrush(IIf(Me.Enabled, _
                                Color.FromArgb(Me.mnOpacityValue, Me.RangeColor), _
                                Color.FromKnownColor(KnownColor.Control)))

        e.Graphics.SmoothingMode = Drawing.Drawing2D.SmoothingMode.None

        Select Case Me.RangeType
            Case enuRangeType.enuBothUpperandLower

                'Fill the range.
                ggGraphics.FillRectangle(shBrushRange, _
                                        0, _
                                        Me.picUpperSlider.Top + Me.picUpperSlider.Height - 1, _
                                        Me.picUpperSlider.Left - 2, _
                                        Me.picLowerSlider.Top - Me.picUpperSlider.Top - Me.picUpperSlider.Height + 2)

                'Draw upper range bar.
                ggGraphics.FillRectangle(shBrushUpper, _
                                            0, _
                                            Me.picUpperSlider.Top + Me.picUpperSlider.Height - 1, _
                                            Me.picUpperSlider.Left - 2, _
                                            2)

                'Draw lower range bar.
                ggGraphics.FillRectangle(shBrushLower, _
                                            0, _
                                            Me.picLowerSlider.Top - 1, _
                                            Me.picLowerSlider.Left - 2, _
                                            2)
            ' A hidden slider still bounds the fill, so its position matters even when it is not
            ' shown.
            Case enuRangeType.enuUpperRangeOnly

                'Fill the range.
                ggGraphics.FillRectangle(shBrushRange, _
                                        0, _
                                        Me.picUpperSlider.Top + Me.picUpperSlider.Height - 1, _
                                        Me.picUpperSlider.Left - 2, _
                                        Me.picLowerSlider.Top - Me.picUpperSlider.Top - Me.picUpperSlider.Height + 2)

                'Draw upper range bar.
                ggGraphics.FillRectangle(shBrushUpper, _
                                            0, _
                                            Me.picUpperSlider.Top + Me.picUpperSlider.Height - 1, _
                                            Me.picUpperSlider.Left - 2, _
                                            2)

                Exit Select
            Case enuRangeType.enuLowerRangeOnly

                'Fill the range.
                ggGraphics.FillRectangle(shBrushRange, _
                                        0, _
                                        Me.picUpperSlider.Top + Me.picUpperSlider.Height - 1, _
                                        Me.picUpperSlider.Left - 2, _
                                        Me.picLowerSlider.Top - Me.picUpperSlider.Top - Me.picUpperSlider.Height + 2)

                'Draw lower range bar.
                ggGraphics.FillRectangle(shBrushLower, _
                                            0, _
                                            Me.picLowerSlider.Top - 1, _
                                            Me.picLowerSlider.Left - 2, _
                                            2)
                Exit Select
            Case Else
                Exit Select
        End Select
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : LowerSliderMouseDown
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mouse down handler for lower slider
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub LowerSliderMouseDown(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.MouseEventArgs)

        'Set flags and local members to indicate that
        ' the slider may be moved and record the current 
        ' start point.
        Me.mbMoveLowerSlider = True
        ' This is cleared on every press, so a press and release without dragging raises no
        ' RangeUpdated.
        Me.mbLowerSliderMoved = False
        Me.mptLowerStartPoint = New Point(e.X, e.Y)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : LowerSliderMouseUp
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mouse up handler for lower slider.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub LowerSliderMouseUp(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs)

        ' This ends the drag. From here, moves over the picture are ignored until the next mouse
        ' down.
        Me.mbMoveLowerSlider = False

        'If the slider has been moved, raise the update event
        If Me.mbLowerSliderMoved Then
            RaiseEvent RangeUpdated(Me, New System.EventArgs)
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : LowerSliderMouseMove
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Does the actual process of moving the slider. 
    ''' Moves the slider that is currently selected 
    ''' by the user to a new position based on mouse 
    ''' move.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub LowerSliderMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'If the Lower Bar has been selected by mouse down event, refresh control
        If Me.mbMoveLowerSlider Then

            'Calculate the shift
            Dim nShift As Int32 = e.Y - Me.mptLowerStartPoint.Y

            'If the shift is not 0 move the slider and update the 
            'values being displayed on the labels
            If nShift <> 0 Then
                ' The start point is not updated, because e.Y is relative to the slider picture,
                ' which moves with the cursor. The shift stays the offset from the grab point.
                Me.MoveLowerSlider(nShift, True)
                ' This fires on every drag step. RangeUpdated waits for mouse up.
                RaiseEvent LowerValueChanged(Me, Me.ValueLowerSlider)
                Me.mbLowerSliderMoved = True
            End If
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : UpperSliderMouseDown
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mouse down event handler for Upper Slider.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpperSliderMouseDown(ByVal sender As Object, _
                        ByVal e As System.Windows.Forms.MouseEventArgs)

        'Set flags and local members to indicate that
        ' the slider may be moved and record the current 
        ' start point.
        Me.mbMoveUpperSlider = True
        ' This is cleared on every press, so a press and release without dragging raises no
        ' RangeUpdated.
        Me.mbUpperSliderMoved = False
        Me.mptUpperStartPoint = New Point(e.X, e.Y)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : UpperSliderMouseUp
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mouse up handler for upper slider.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpperSliderMouseUp(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs)

        Me.mbMoveUpperSlider = False

        'If the slider has been moved, raise the update event
        If Me.mbUpperSliderMoved Then
            RaiseEvent RangeUpdated(Me, New System.EventArgs)
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Run-Time Slider
    ''' Class	 : UpperSliderMouseMove
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handler for the MouseMove event of the Upper 
    ''' Slider. Computes the change in location and
    ''' sets the new position of the slider when motion
    ''' is induced by the Mouse.
    ''' </summary>
    ''' <param name="sender">The image which is currently being moved</param>
    ''' <param name="e">Mouse Event Arguments</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpperSliderMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'If the Upper Bar has been selected by mouse down event, refresh control
        If Me.mbMoveUpperSlider Then

            'Calculate the shift
            Dim nShift As Int32 = e.Y - Me.mptUpperStartPoint.Y

            'If the shift is not 0 move the slider and update the 
            'values being displayed on the labels
            If nShift <> 0 Then
                ' Same grab-point rule as the lower slider: the shift is measured in slider
                ' coordinates.
                Me.MoveUpperSlider(nShift, True)
                RaiseEvent UpperValueChanged(Me, Me.ValueUpperSlider)
                Me.mbUpperSliderMoved = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clicks on the vertical line act like clicks on the control itself. ControlMouseDown adds the
    ''' box's Top offset.
    ''' </summary>
    Private Sub grpSliderLine_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grpSliderLine.MouseDown

        Me.ControlMouseDown(sender, e)

    End Sub

    ''' <summary>
    ''' A click outside the slider pictures jumps the nearer bound to the clicked percentile. It
    ''' does not start a drag.
    ''' </summary>
    Private Sub ControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Determine which slider should be moved by default.
        ' If they click in the top 1/2 of the control, select
        ' the upper range  bar. If they click in the bottom 1/2,
        ' select the lower range bar.

        Dim bMoveTopSlider As Boolean

        Dim nPosition As Int32 = e.Y

        'If the sender is a label, offset accordingly.
        If TypeOf sender Is Label Then
            ' e.Y is relative to the sender, so the sender's Top converts it to control
            ' coordinates.
            nPosition = e.Y + CType(sender, Label).Top
        End If

        'If the sender is a group box, offset accordingly.
        If TypeOf sender Is GroupBox Then
            nPosition = e.Y + CType(sender, GroupBox).Top
        End If

        Select Case Me.RangeType
            Case enuRangeType.enuBothUpperandLower

                ' This is the midpoint of the gap between the sliders. Example: upper bottom 46
                ' and lower top 148 give 148 - CInt(102 / 2) = 97. A click at y 96 moves the upper
                ' bound and a click at y 97 the lower.
                Dim nBarMidway As Int32 = Me.picLowerSlider.Top - CInt((Me.picLowerSlider.Top - (Me.picUpperSlider.Top + Me.picUpperSlider.Height)) / 2)
                bMoveTopSlider = (nPosition < nBarMidway)

            Case enuRangeType.enuUpperRangeOnly
                bMoveTopSlider = True
            Case enuRangeType.enuLowerRangeOnly
                bMoveTopSlider = False
        End Select

        If bMoveTopSlider Then

            Me.mbMoveLowerSlider = False
            Me.mbMoveUpperSlider = True

            ' The gap is subtracted to put the click on the track scale. The value then goes back
            ' through the setter, so the slider snaps to a whole percentile.
            Me.ValueUpperSlider = Me.GetValueFromPosition(nPosition - Me.UpperPositionGap)
            Me.mptUpperStartPoint = New Point(e.X, nPosition)

            RaiseEvent UpperValueChanged(Me, Me.ValueUpperSlider)

        Else

            Me.mbMoveUpperSlider = False
            Me.mbMoveLowerSlider = True

            Me.ValueLowerSlider = Me.GetValueFromPosition(nPosition - Me.UpperPositionGap)
            Me.mptLowerStartPoint = New Point(e.X, nPosition)

            RaiseEvent LowerValueChanged(Me, Me.ValueLowerSlider)

        End If

        ' Both flags end False, so later mouse moves do not drag after a click.
        Me.mbMoveLowerSlider = False
        Me.mbMoveUpperSlider = False
        Me.Refresh()

        ' This is raised on every click here, even when the snapped position equals the old one.
        RaiseEvent RangeUpdated(Me, New System.EventArgs)

    End Sub


#End Region

    Private Sub ctlRangeFinder_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Label and slider positions come from the current Height, so call this once the control has
    ''' its final size.
    ''' </summary>
    Public Sub Initialize()
        'Position the labels appropriately.
        Me.PositionPercentLabels()
        Me.PositionValueLabels()

        'Set labels' properties.
        Me.SetPercentLabelProperties()
        Me.SetValueLabelProperties()

        'Set the Display to be BothUpperandLower.
        Me.RangeType = enuRangeType.enuBothUpperandLower

        'Reset the default values - 25 and 75 percentile.
        Me.ResetDefaultValues()

        ' This is narrowed to the strip left of the upper slider, where OnPaint draws, so slider
        ' moves repaint only that strip.
        Me.mrecRefreshRectangle = New Rectangle( _
                                        0, _
                                        0, _
                                        Me.picUpperSlider.Left, _
                                        Me.Height)
    End Sub

    ''' <summary>
    ''' The array is kept by reference, not copied, so later changes by the caller show through.
    ''' Labels read indexes up to 90 and the slider code reads up to 100, so 101 entries are
    ''' expected.
    ''' </summary>
    Public Sub SetDataPoints(ByVal adDataPoints() As Double)
        Me.madDataPoints = adDataPoints

        If Me.madDataPoints Is Nothing Then
            ' With no data, each percentile's value is the percentile itself.
            ReDim Me.madDataPoints(0 To 100)

            For i As Int32 = 0 To 100
                Me.madDataPoints(i) = i
            Next
        End If

        Me.SetValueLabelProperties()
    End Sub

    ''' <summary>
    ''' The upper slider moves first. Each move is clamped against the other slider's current
    ''' position, so the order decides where a crossing stops.
    ''' </summary>
    Public Sub ResetDefaultValues()

        'Set the default.
        Me.SetPositionFromPercentage(75, True)
        Me.SetPositionFromPercentage(25, False)

        'Make the values appear on the label.
        RaiseEvent UpperValueChanged(Me, Me.ValueUpperSlider)
        RaiseEvent LowerValueChanged(Me, Me.ValueLowerSlider)

    End Sub

    'Adds the event handlers.
    Private Sub AddEventHandlers()

        AddHandler Me.picLowerSlider.MouseDown, AddressOf LowerSliderMouseDown
        AddHandler Me.picLowerSlider.MouseUp, AddressOf LowerSliderMouseUp
        AddHandler Me.picLowerSlider.MouseMove, AddressOf LowerSliderMouseMove
        AddHandler Me.picUpperSlider.MouseDown, AddressOf UpperSliderMouseDown
        AddHandler Me.picUpperSlider.MouseUp, AddressOf UpperSliderMouseUp
        AddHandler Me.picUpperSlider.MouseMove, AddressOf UpperSliderMouseMove

        AddHandler Me.MouseDown, AddressOf Me.ControlMouseDown

        'Labels are being handled here since they will be having design time properties
        AddHandler Me.lblPercent10.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblPercent25.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblPercent50.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblPercent75.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblPercent90.MouseDown, AddressOf Me.ControlMouseDown

        AddHandler Me.lblValue10.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblValue25.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblValue50.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblValue75.MouseDown, AddressOf Me.ControlMouseDown
        AddHandler Me.lblvalue90.MouseDown, AddressOf Me.ControlMouseDown

    End Sub

    Private Function GetValueFromPosition(ByVal nPosition As Int32) As Decimal

        ' Higher percentiles sit higher on screen. Example: track 190 and position 48 give
        ' CInt(100 - 25.26) = 75. Position 142 gives 25. CInt rounds halves to even.
        Dim nPercentage As Int32 = _
            CInt(100 - nPosition / (Me.Height - Me.TotalPositionGap) * 100)

        nPercentage = Math.Min(100, nPercentage)
        nPercentage = Math.Max(0, nPercentage)

        ' A table shorter than 101 entries is read at its last element.
        If nPercentage >= Me.madDataPoints.GetLength(0) Then

            nPercentage = Me.madDataPoints.GetLength(0) - 1

        End If

        ' Input Type
        If Me.IsUsingPercentages Then
            Return Math.Round(New Decimal(nPercentage), Me.mnPrecision)
        Else
            Return Math.Round(New Decimal(Me.madDataPoints(nPercentage)), Me.mnPrecision)
        End If

    End Function

    Private Sub SetPositionFromPercentage(ByVal dPercentage As Double, ByVal bForUpper As Boolean)


        ' The result is the y of the slider edge that bounds the band. Example: 75% on a 190 track
        ' gives CInt(0.25 * 190 + 10) = CInt(57.5) = 58. 25% gives CInt(152.5) = 152, because
        ' halves round to even.
        Dim nPosition As Int32 = CInt((1 - dPercentage / 100) * (Me.Height - Me.TotalPositionGap) + Me.picUpperSlider.Height)

        If bForUpper Then
            Me.MoveUpperSlider(nPosition - (Me.picUpperSlider.Top + Me.picUpperSlider.Height), True)
        Else
            Me.MoveLowerSlider(nPosition - Me.picLowerSlider.Top, True)
        End If
    End Sub

    ''' <summary>
    ''' The caller picks the order. Each slider is clamped against the other's current position, so
    ''' when moving the band down, the lower slider usually has to go first.
    ''' </summary>
    Public Sub SetPositionsFromValues(ByVal decLower As Double, ByVal decUpper As Double, ByVal bMoveUpperFirst As Boolean)

        'Move the Upper Slider according to the Decimal value entered by the user.
        Dim nPointer As Int32 = 0
        Dim nPointer2 As Int32 = 0
        Dim dPercentageU As Double
        Dim dPercentageL As Double
        Dim nPositionU As Int32
        Dim nPositionL As Int32

        ' Input Type
        If Me.IsUsingPercentages Then

            'Find out where the upper pointer is being pointed at.
            If decUpper < 0 Then
                nPointer = 0
            ElseIf decUpper > 100 Then
                nPointer = 100
            Else
                nPointer = CInt(decUpper)
            End If

        Else

            'Convert to percentages if we are working with values
            While CDbl(Me.DataPoint(nPointer)) < decUpper And nPointer <> 100
                nPointer = nPointer + 1
            End While

        End If

        dPercentageU = nPointer / 100
        nPositionU = CInt((1 - dPercentageU) * (Me.Height - Me.TotalPositionGap) + Me.picUpperSlider.Height)

        'Move the Lower Slider according to the decimal value entered by the user.
        If Me.IsUsingPercentages Then

            'Find out where the lower pointer is being pointed at.
            If decLower < 0 Then
                nPointer2 = 0
            ElseIf decLower > 100 Then
                nPointer2 = 100
            Else
                nPointer2 = CInt(decLower)
            End If

        Else

            'Convert to percentages if we are working with values
            While CDbl(Me.DataPoint(nPointer2)) < decLower And nPointer2 <> nPointer
                ' The lower search stops at the upper percentile, so in value mode the lower bound
                ' never resolves above the upper.
                nPointer2 = nPointer2 + 1
            End While

        End If

        dPercentageL = nPointer2 / 100
        nPositionL = CInt((1 - dPercentageL) * (Me.Height - Me.TotalPositionGap) + Me.picLowerSlider.Height)

        If bMoveUpperFirst Then
            ' bUpdate is False for both moves, so a single Invalidate repaints once after both.
            Me.MoveUpperSlider(nPositionU - (Me.picUpperSlider.Top + Me.picUpperSlider.Height), False)
            Me.MoveLowerSlider(nPositionL - Me.picLowerSlider.Top, False)
        Else
            Me.MoveLowerSlider(nPositionL - Me.picLowerSlider.Top, False)
            Me.MoveUpperSlider(nPositionU - (Me.picUpperSlider.Top + Me.picUpperSlider.Height), False)
        End If

        'Refresh the control to show the changes.
        Me.Invalidate(Me.RefreshRectangle)

    End Sub

    Private Sub SetPositionFromValue(ByVal decValue As Double, ByVal bForUpper As Boolean)
        Dim nPointer As Int32 = 0
        Dim dPercentage As Double

        If Me.IsUsingPercentages Then

            If decValue < 0 Then
                nPointer = 0
            ElseIf decValue > 100 Then
                nPointer = 100
            Else
                ' CInt rounds halves to even: 49.5 gives 50 and 50.5 also gives 50.
                nPointer = CInt(decValue)
            End If

        Else

            ' This gives the same first-percentile-at-or-above match as in SetPositionsFromValues.
            While CDbl(Me.DataPoint(nPointer)) < decValue And nPointer <> 100
                nPointer = nPointer + 1
            End While

        End If

        dPercentage = nPointer / 100

        Dim nPosition As Int32 = CInt((1 - dPercentage) * (Me.Height - Me.TotalPositionGap) + Me.picUpperSlider.Height)

        If bForUpper Then
            Me.MoveUpperSlider(nPosition - (Me.picUpperSlider.Top + Me.picUpperSlider.Height), True)
        Else
            Me.MoveLowerSlider(nPosition - Me.picLowerSlider.Top, True)
        End If
    End Sub

    'Moves the Lower Slider by the given nShift.
    Private Sub MoveLowerSlider(ByVal nDelta As Int32, ByVal bUpdate As Boolean)

        'Check if delta can possibly move the slider within the allowed range for 
        ' the lower slider.
        If (Me.picLowerSlider.Top + Me.picLowerSlider.Height + nDelta) <= Me.Height And _
           (Me.picLowerSlider.Top + nDelta) >= (Me.picUpperSlider.Top + Me.picUpperSlider.Height) Then

            'L.out of the bounds. Delta is within range. Translate.
            Me.picLowerSlider.Top += nDelta

        ElseIf (Me.picLowerSlider.Top + Me.picLowerSlider.Height + nDelta) <= Me.Height Then

            'delta causes the slider to go out of its allowed range.
            'Set the slider to the max allowed position.
            Me.picLowerSlider.Top = Me.picUpperSlider.Top + Me.picUpperSlider.Height

        ElseIf (Me.picLowerSlider.Top + nDelta) >= (Me.picUpperSlider.Top + Me.picUpperSlider.Height) Then

            'Move it to the minimum allowed position.
            Me.picLowerSlider.Top = Me.Height - Me.picLowerSlider.Height

        Else

            'Do nothing.
        End If

        ' Refresh repaints synchronously, so the band follows the drag before the next mouse
        ' event.
        If bUpdate Then
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' The rules are that the upper top stays at or below 0, and the upper bottom stays at or above
    ''' the lower top. An overshoot snaps to 0 or to touch the lower slider.
    ''' </summary>
    Private Sub MoveUpperSlider(ByVal nDelta As Int32, ByVal bUpdate As Boolean)

        'Check if delta can possibly move the slider within the allowed range for
        'the Upper Slider.
        If Me.picUpperSlider.Top + nDelta >= 0 And _
        (Me.picUpperSlider.Top + Me.picUpperSlider.Height + nDelta) <= _
        Me.picLowerSlider.Top Then

            'Delta is within range. Translate.
            Me.picUpperSlider.Top += nDelta

        ElseIf Me.picUpperSlider.Top + nDelta >= 0 Then

            'Delta causes the slider to go out of its allowed range.
            'Set the slider to the max allowed position.
            Me.picUpperSlider.Top = Me.picLowerSlider.Top - Me.picUpperSlider.Height

        ElseIf (Me.picUpperSlider.Top + Me.picUpperSlider.Height + nDelta) <= Me.picLowerSlider.Top Then

            'Move it to the minimum allowed position
            Me.picUpperSlider.Top = 0

        Else

            ' Do nothing.
        End If

        If bUpdate Then
            Me.Invalidate(Me.RefreshRectangle)
        End If

    End Sub

    ''' <summary>
    ''' Set the properties like BackColor of the Label to be transparent at run-time.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetPercentLabelProperties()

        Me.lblPercent10.BackColor = Me.mclrTransparent
        Me.lblPercent25.BackColor = Me.mclrTransparent
        Me.lblPercent50.BackColor = Me.mclrTransparent
        Me.lblPercent75.BackColor = Me.mclrTransparent
        Me.lblPercent90.BackColor = Me.mclrTransparent

    End Sub

    ''' <summary>
    ''' Set the properties like BackColor of the Label to be transparent at run-time.
    ''' Also set Text according to the Precision property.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetValueLabelProperties()

        Me.lblValue10.BackColor = Me.mclrTransparent
        Me.lblValue25.BackColor = Me.mclrTransparent
        Me.lblValue50.BackColor = Me.mclrTransparent
        Me.lblValue75.BackColor = Me.mclrTransparent
        Me.lblvalue90.BackColor = Me.mclrTransparent

        ' For example, the 10th-percentile value 2500 with Multiplier 1000 and Precision 2 shows
        ' as "2.50". Precision 0 shows whole numbers.
        Me.lblValue10.Text = String.Format("{0:n" & Me.Precision & "}", Me.madDataPoints(10) / Me.Multiplier)
        Me.lblValue25.Text = String.Format("{0:n" & Me.Precision & "}", Me.madDataPoints(25) / Me.Multiplier)
        Me.lblValue50.Text = String.Format("{0:n" & Me.Precision & "}", Me.madDataPoints(50) / Me.Multiplier)
        Me.lblValue75.Text = String.Format("{0:n" & Me.Precision & "}", Me.madDataPoints(75) / Me.Multiplier)
        Me.lblvalue90.Text = String.Format("{0:n" & Me.Precision & "}", Me.madDataPoints(90) / Me.Multiplier)

    End Sub

    Private Sub PositionPercentLabels()

        ' Labels are spaced over the track and centred by half a label height. All labels share
        ' lblPercent90's height. Example: Height 210 with 10-pixel sliders and 12-pixel labels
        ' gives dL = 194. The 90% label lands at CInt(19.4) + 10 - 6 = 23 and the 10% label at 175
        ' + 10 - 6 = 179.
        Dim dL As Double = Me.Height - Me.TotalPositionGap + Me.picUpperSlider.Height - Me.lblPercent50.Height / 2

        Me.lblPercent90.Top = CInt(0.1 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblPercent75.Top = CInt(0.25 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblPercent50.Top = CInt(0.5 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblPercent25.Top = CInt(0.75 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblPercent10.Top = CInt(0.9 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)

    End Sub

    Private Sub PositionValueLabels()

        ' These use the same spacing as the percent labels, so each value sits beside its
        ' percentage.
        Dim dL As Double = Me.Height - Me.TotalPositionGap + Me.picUpperSlider.Height - Me.lblValue50.Height / 2

        Me.lblvalue90.Top = CInt(0.1 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblValue75.Top = CInt(0.25 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblValue50.Top = CInt(0.5 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblValue25.Top = CInt(0.75 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)
        Me.lblValue10.Top = CInt(0.9 * dL) + Me.UpperPositionGap - CInt(Me.lblPercent90.Height / 2)

    End Sub

End Class
