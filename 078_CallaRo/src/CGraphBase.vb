''' <summary>
''' Base IOTGraph implementation for objects drawn on a picture. It holds the data object, the scale
''' and a hidden flag, and gives default False or no-op handlers for input events, which subclasses
''' override. Private interface members forward to the public overridable or abstract members of the
''' same meaning, casting interface types such as IOTDP to concrete base types. DrawTrendLine is the
''' shared geometry helper: it works out the end points for segment, fulcrum, line, ray and support
''' types and draws them with a temporary line style. Subclasses must supply Initialize, Draw, mouse
''' down and up, settings, tag and property access.
''' </summary>
Public MustInherit Class CGraphBase
    Implements IOTGraph

    'Variables
    Protected moDP As COTDPBase
    ''' <summary>
    ''' Scale passed to every user/device coordinate conversion in DrawTrendLine; it is set through
    ''' GraphScale.
    ''' </summary>
    Protected mlScale As Integer
    ''' <summary>
    ''' Backing field for HiddenEx; nothing else in this class reads it.
    ''' </summary>
    Protected mbHidden As Boolean

    ' Properties
    Public Property DataObject() As COTDPBase
        Get
            Return moDP
        End Get
        Set(ByVal oValue As COTDPBase)
            moDP = oValue
        End Set
    End Property
    ' Responds to a double click on the owner object
    Public Overridable Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.DblClick
        ' To be overriden in inherited classes
        DblClick = False
    End Function
    ' Responds to a delete request on the owner object
    Public Overridable Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.Delete
        ' To be overriden in inherited classes
        Delete = False
    End Function
    ' Edits the settings of this graph object
    Public Overridable Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        ' To be overriden in inherited classes
        DoSettings = False
    End Function
    Public Overridable Property GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mlScale
        End Get
        Set(lValue As Integer)
            mlScale = lValue
        End Set
    End Property
    ' Returns whether this graph object is outdated
    Public Overridable Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean
        ' To be overriden in inherited classes
        IsOutdated = False
    End Function
    ' Responds to a key down on the owner object
    Public Overridable Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        ' To be overriden in inherited classes
        KeyDown = False
    End Function
    ' Responds to a mouse move on the owner object
    Public Overridable Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseMove
        ' To be overriden in inherited classes
        MouseMove = False
    End Function
    ' Responds to a mouse Scroll on the owner object
    Public Overridable Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        ' To be overriden in inherited classes
        MouseScroll = False
    End Function

    ' Refresh the content of the picture owner object
    Public Overridable Sub Refresh() Implements IOTGraph.Refresh
        ' To be overriden in inherited classes
    End Sub
    ' Returns the optional picture object associated to this plottable object
    Public Overridable ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return Nothing
        End Get
    End Property
    ' Terminate all references
    Public Overridable Sub Terminate() Implements IOTGraph.Terminate
        ' To be overriden in inherited classes
    End Sub

#Region "Interface Properties"

    Private Property IOTGraph_DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return Me.DataObject
        End Get
        Set(value As IOTDP)
            ' CType throws InvalidCastException when the interface object is not a COTDPBase;
            ' Nothing passes through as Nothing.
            Me.DataObject = CType(value, COTDPBase)
        End Set
    End Property

#End Region

#Region "Interface Methods"

    Private Sub IOTGraph_Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        ' The data object is cast to COTDPBase before the abstract Initialize runs, so the same
        ' cast rule as DataObject applies.
        Initialize(oPicture, oGraphManager, CType(oDP, COTDPBase))
    End Sub
    ' Returns whether this graph object is outdated
    Private Function IOTGraph_IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean Implements IOTGraph.IsOutdated
        Return IsOutdated(CType(oDP, COTDPBase), dMinX, dMaxX, fX1, fY1, fX2, fY2)
    End Function
    ' Returns the optional set of settings as a byte array (used for dynamically store preferences)
    Private Function IOTGraph_GetSettings() As Object Implements IOTGraph.GetSettings
        ' The subclass's Byte() is returned boxed as Object because the interface exposes settings
        ' untyped.
        Return GetSettings()
    End Function
    ' Set optional set of settings as a byte array (used for dynamically store preferences)
    Private Sub IOTGraph_SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        ' The value must be a Byte array or Nothing; any other type makes the cast throw before
        ' SetSettings runs.
        SetSettings(CType(oValue, Byte()))
    End Sub

#End Region

#Region "Interface Sub"

    Public ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            ' Always False in this class, and the property is not Overridable.
            Return False
        End Get
    End Property
    Public Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        ' To be overriden in inherited classes
    End Sub

#End Region

#Region "Graph functions"

    ''' <summary>
    ''' Draws one line between two anchors given in user units (mfX1, mfY1, mfX2, mfY2), extended or
    ''' clipped to the visible rectangle described by fOri_X, fOri_Y, fWidth and fHeight in device
    ''' units. nGraphType decides which ends reach the edge of the rectangle.
    ''' </summary>
    Protected Sub DrawTrendLine(ByVal nGraphType As enuGraphType, ByVal oPCD As IOTPicture, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal mfX1 As Single, ByVal mfY1 As Single, ByVal mfX2 As Single, ByVal mfY2 As Single, ByVal nStyle As enuLineStyle, ByVal nColor As Integer)

        Dim lDevX1 As Single, lDevX2 As Single, dX1 As Single, dX2 As Single, fY1 As Single, fY2 As Single
        Dim lUserX1 As Single, lUserY1 As Single, lUserX2 As Single, lUserY2 As Single
        Dim lMaxDevY As Single, lMinDevY As Single, lMaxDevX As Single, lMinDevX As Single
        Dim nOldLineStyle As enuLineStyle

        ' Get the first and second point coordinates
        With oPCD
            ' Horizontal case, with the Ys differing by less than 0.0001: there is no slope to
            ' extrapolate. The X extents come straight from the left and right edges converted to
            ' user units, and they are swapped when point 2 lies left of point 1. In this branch
            ' lMinDevX and lMaxDevX hold user-space values.
            If Math.Abs(mfY2 - mfY1) < 0.0001 Then
                If mfX2 > mfX1 Then
                    lMinDevX = .XDevToUser(fOri_X, mlScale)
                    lMaxDevX = .XDevToUser(fOri_X + fWidth, mlScale)
                Else
                    lMinDevX = .XDevToUser(fOri_X + fWidth, mlScale)
                    lMaxDevX = .XDevToUser(fOri_X, mlScale)
                End If
                ' Segment keeps both anchors; fulcrum, ray and support start at point 1 and run to
                ' the edge in the direction of point 2; line spans the full width. Any other graph
                ' type leaves dX1 and dX2 at zero.
                Select Case nGraphType
                    Case enuGraphType.enuGraphTypeSegment
                        dX1 = mfX1
                        dX2 = mfX2
                    Case enuGraphType.enuGraphTypeFulcrum
                        dX1 = mfX1
                        dX2 = lMaxDevX
                    Case enuGraphType.enuGraphTypeLine
                        dX1 = lMinDevX
                        dX2 = lMaxDevX
                    Case enuGraphType.enuGraphTypeRay
                        dX1 = mfX1
                        dX2 = lMaxDevX
                    Case enuGraphType.enuGraphTypeSupport
                        dX1 = mfX1
                        dX2 = lMaxDevX
                End Select
                fY1 = mfY1
                fY2 = mfY2
            Else
                ' Sloped case works in device space, so that the points where the line crosses the
                ' top and bottom edges can be found by straight-line interpolation.
                lUserX1 = .XUserToDev(mfX1, mlScale)
                lUserX2 = .XUserToDev(mfX2, mlScale)
                lUserY1 = .YUserToDev(mfY1, mlScale)
                lUserY2 = .YUserToDev(mfY2, mlScale)
                ' The device edge paired with each end follows the sign of the user Y change:
                ' lMaxDevY is the edge reached by extending back past point 1, and lMinDevY is the
                ' edge reached by extending forward past point 2.
                If mfY2 > mfY1 Then
                    lMaxDevY = fOri_Y + fHeight
                    lMinDevY = fOri_Y
                Else
                    lMaxDevY = fOri_Y
                    lMinDevY = fOri_Y + fHeight
                End If
                ' Each line computes the X where the line through both anchors meets an edge: x =
                ' x1 + (edgeY - y1)·(x2 - x1)/(y2 - y1). For anchors (0,0) and (10,20) and an edge
                ' at y=40, this gives x = 0 + 40·10/20 = 20. The horizontal branch keeps
                ' near-equal user Ys out of this division.
                lDevX1 = lUserX1 + (lMaxDevY - lUserY1) * (lUserX2 - lUserX1) / (lUserY2 - lUserY1)
                lDevX2 = lUserX1 + (lMinDevY - lUserY1) * (lUserX2 - lUserX1) / (lUserY2 - lUserY1)
                ' Edge crossings are replaced by anchors per type. Segment uses both anchors.
                ' Fulcrum and ray start at point 1 and keep the far crossing. Line keeps both
                ' crossings. Support starts at point 1 and keeps the far crossing's X, but takes
                ' point 2's device Y.
                Select Case nGraphType
                    Case enuGraphType.enuGraphTypeSegment
                        lDevX1 = lUserX1
                        lMaxDevY = lUserY1
                        lDevX2 = lUserX2
                        lMinDevY = lUserY2
                    Case enuGraphType.enuGraphTypeFulcrum
                        lDevX1 = lUserX1
                        lMaxDevY = lUserY1
                    Case enuGraphType.enuGraphTypeLine
                    Case enuGraphType.enuGraphTypeRay
                        lDevX1 = lUserX1
                        lMaxDevY = lUserY1
                    Case enuGraphType.enuGraphTypeSupport
                        lDevX1 = lUserX1
                        lMaxDevY = lUserY1
                        lMinDevY = lUserY2
                End Select
                ' The chosen device points are converted back to user units, because Line receives
                ' user coordinates in both branches.
                dX1 = .XDevToUser(lDevX1, mlScale)
                dX2 = .XDevToUser(lDevX2, mlScale)
                fY1 = .YDevToUser(lMaxDevY, mlScale)
                fY2 = .YDevToUser(lMinDevY, mlScale)
            End If

            ' Saves and restores the picture's line style, so the caller's style is unchanged
            ' after this single line is drawn.
            nOldLineStyle = .LineStyle
            .LineStyle = nStyle
            .Line(0, dX1, fY1, dX2, fY2, 0, nColor)
            .LineStyle = nOldLineStyle
        End With

    End Sub


#End Region

  
    Public MustOverride ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty

    Public MustOverride Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseDown
    Public MustOverride Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseUp
    Public MustOverride ReadOnly Property Name() As String Implements IOTGraph.Name
    Public MustOverride Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
    Public MustOverride Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    Public MustOverride Property Selected() As Boolean Implements IOTGraph.Selected
    ''' <summary>
    ''' These are typed Byte(); the interface reaches them only through the Object-typed private
    ''' wrappers above.
    ''' </summary>
    Public MustOverride Function GetSettings() As Byte()
    Public MustOverride Sub SetSettings(ByVal oValue As Byte())
    Public MustOverride Function GetTag() As Object Implements IOTGraph.GetTag
    Public MustOverride Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
    Public MustOverride ReadOnly Property Type() As enuGraphType Implements IOTGraph.Type
    Public MustOverride Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
    Public MustOverride Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw


    ''' <summary>
    ''' Only stores and returns mbHidden; this class does not consult it when drawing or handling
    ''' input.
    ''' </summary>
    Public Overridable Property HiddenEx() As Boolean Implements IOTGraph.HiddenEx
        Get
            Return mbHidden
        End Get
        Set(bValue As Boolean)
            mbHidden = bValue
        End Set
    End Property

End Class
