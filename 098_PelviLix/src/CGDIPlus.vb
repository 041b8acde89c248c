' Keeps a retained-mode GDI+ drawing surface for a set of graph objects: graphs add lines,
' polylines, text, textures, polygons and arcs to numbered buffers through the IOTPicture members,
' and RenderEx paints those buffers onto a Windows Forms control. A render clears the default
' buffer, asks every registered graph to Draw, then paints each buffer flagged by DrawBuffer or
' DrawBufferEx in z-order, converting coordinates through that buffer's scale. Initialize must run
' first, because it creates scale 0, the default buffer and the non-buffered buffer. Painting
' happens only while GraphicsObject holds a Graphics; otherwise the control is just invalidated.
' Mouse and key events are passed to the graphs, and a legend that reports itself dirty triggers a
' new render. Integer colours have their first and third bytes swapped by ReverseColor before they
' become GDI+ colours.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports CallaRo

#End Region

Partial Public Class CGDIPlus
    Implements IOTPicture
    Implements IOTGraphManager
    
#Region "Private Members"

    ' Texture handles are the index into matTextures plus this offset, so a handle is never 0.
    Private Const TEXTUREHANDLEOFFSET As Integer = 1

    ' One drawing buffer: the primitives a graph adds between ClearBuffer calls, and the part of
    ' them (the draw range) that the next render paints.
    Private Structure TypeBuffer
        ''' <summary>
        ''' sName and nZOrder come from CreateBuffer and bUsed marks an allocated slot. bDraw is set
        ''' by DrawBuffer or DrawBufferEx and cleared by DisableBuffers and ClearBuffer. nScale
        ''' indexes matScales and is used to convert every primitive in the buffer.
        ''' </summary>
        Dim sName As String, nZOrder As enuZOrder, bUsed As Boolean, bDraw As Boolean, nScale As Integer
        ''' <summary>
        ''' atLines has room for nMaxNumLines entries, of which nNumLines are filled.
        ''' DrawPrimitiveLines paints only the nDrawNumLines entries starting at nDrawStartLine, so
        ''' lines added after the last DrawBuffer call stay unpainted until the range is set again.
        ''' </summary>
        Dim atLines() As TypeLineBuffer, nNumLines, nMaxNumLines, nDrawStartLine, nDrawNumLines As Integer
        ''' <summary>
        ''' Polylines and coloured polylines grow by one element per call and have no draw range:
        ''' every stored entry is painted.
        ''' </summary>
        Dim atPolyLines(), atPolyLinesColors() As TypePolygonBuffer, nNumPolyLines, nNumPolyLinesColor As Integer
        ''' <summary>
        ''' atStrings works like atLines, with a capacity (nMaxNumStrings) and a draw range.
        ''' nNumText counts atClipText, which is painted in full. Each stored Font is a clone owned
        ''' by the buffer and disposed by ClearBuffer.
        ''' </summary>
        Dim atStrings(), atClipText() As TypeTextBuffer, nNumStrings, nMaxNumStrings, nDrawStartString, nDrawNumStrings, nNumText As Integer
        Dim atTextures() As TypeTextureBuffer, nNumTextures As Integer
        Dim atPolygons() As TypePolygonBuffer, nNumPolygons As Integer
        ''' <summary>
        ''' Among the shapes, only arcs carry a draw range (nDrawStartArc, nDrawNumArcs); ellipses
        ''' and sine waves are counted and stored without one.
        ''' </summary>
        Dim atEllipses(), atSineWaves(), atArcs() As TypeShapeBuffer, nNumEllipses, nNumSineWaves, nNumArcs, nDrawStartArc, nDrawNumArcs As Integer
    End Structure
    ''' <summary>
    ''' Holds one Line call: both end points in the buffer's user units, the colour already
    ''' converted, the dash style taken from the current LineStyle, and nFlags choosing line,
    ''' rectangle or filled rectangle. bXOR marks lines added in eztAuxDraw mode.
    ''' </summary>
    Private Structure TypeLineBuffer
        Dim fX1, fY1, fX2, fY2 As Single, oColor As Color, nLineStyle As DashStyle, nLineWidth As Integer, nFlags As Short, bXOR As Boolean
    End Structure
    ' Polygons and polylines; aoLineColor holds one colour per point for PolyLineWithColors.
    Private Structure TypePolygonBuffer
        Dim afX(), afY() As Single, nNumPoints As Integer, oLineColor, oFillColor As Color, aoLineColor() As Color, nLineStyle As DashStyle
    End Structure
    ' Text and clipped text (tClipRect).
    Private Structure TypeTextBuffer
        Dim sText As String, fX, fY, fWidth, fHeight As Single, nFormat As enuTextFormat, oColor As Color, oFont As Font, tClipRect As RectangleF
    End Structure
    ''' <summary>
    ''' nTextureID here is the zero-based index into matTextures, i.e. the handle minus
    ''' TEXTUREHANDLEOFFSET. The fTU and fTV values are cell coordinates, multiplied by the
    ''' texture's nBitmapPixelSize when drawn.
    ''' </summary>
    Private Structure TypeTextureBuffer
        Dim nTextureID As Integer, fTU1, fTV1, fTU2, fTV2, fOffsetX, fOffsetY, fX, fY As Single
    End Structure
    ' Ellipses, sine waves and arcs, each by its bounding rectangle.
    Private Structure TypeShapeBuffer
        Dim oLineColor, oFillColor As Color, nLineStyle As DashStyle, fLeft, fTop, fRight, fBottom, fAmplitude, fFrequency, fStartingAngle, fEndingAngle As Single
    End Structure
    ''' <summary>
    ''' One loaded image, found again by sPath in LoadTexture, together with the colour keyed out as
    ''' transparent and the pixel size of one cell.
    ''' </summary>
    Private Structure TypeTexture
        Dim sPath As String, oTransparentColor As Color, nBitmapPixelSize As Integer, oImage As Image
    End Structure

    ''' <summary>
    ''' The control being drawn on; set by Initialize and cleared by Terminate. It is used for
    ''' invalidation, temporary Graphics objects and conversion to screen coordinates.
    ''' </summary>
    Private moSurface As Control
    ''' <summary>
    ''' The Graphics supplied through GraphicsObject. When it is Nothing, RenderEx only invalidates
    ''' the surface, and a non-buffered Text call is stored without being painted.
    ''' </summary>
    Private moGraphics As Graphics
    ''' <summary>
    ''' The default font, cloned from the control in Initialize or from the argument of
    ''' SetGraphFont. Text and ClipText clone it when no font is given, and TextHeight and TextWidth
    ''' measure with it.
    ''' </summary>
    Private moFont As Font
    ''' <summary>
    ''' Registered graphs, each stored with itself as its key; event handling and rendering walk the
    ''' values in the list's sorted order.
    ''' </summary>
    Private mcolGraphs As SortedList
    ''' <summary>
    ''' Scale 0 is the device-sized identity scale maintained by Resize; later slots come from
    ''' CreateUserDevScaleEx. mnNumScales is the array length, not the number of scales in use;
    ''' bUsed marks the live slots.
    ''' </summary>
    Private matScales() As TypeUserScale, mnNumScales As Integer
    ''' <summary>
    ''' Buffer 0 receives primitives by default and is cleared on every render. Buffer
    ''' mnNonBufferedBuffer holds the single primitive of an immediate Line or Text call.
    ''' mnActiveBuffer is the target for buffered drawing, and mnNumBuffers is the array length.
    ''' </summary>
    Private matBuffers() As TypeBuffer, mnNumBuffers, mnActiveBuffer, mnNonBufferedBuffer As Integer
    ''' <summary>
    ''' Loaded textures, appended by LoadTexture and released only by Terminate.
    ''' </summary>
    Private matTextures() As TypeTexture, mnNumTextures As Integer
    ''' <summary>
    ''' mbBufferDrawing decides whether Line and Text queue into the active buffer or paint at once.
    ''' The crosshair visibility and position are re-sent through DrawCrosshairs after each render.
    ''' </summary>
    Private mbBufferDrawing, mbCrosshairsVisible, mbPrinting As Boolean, mnCrosshairsX As Integer
    ''' <summary>
    ''' Duration in milliseconds of the last render that reached painting; it is shown as debug text
    ''' on the next one.
    ''' </summary>
    Private mdRenderTime As Double
    ''' <summary>
    ''' Size of one device pixel, set to 1 in Initialize; DrawSignal scales it into user units to
    ''' size its markers.
    ''' </summary>
    Private mfOnePixelSizeX, mfOnePixelSizeY As Single
    Private mnGraphMode As enuPCDGraphMode
    ''' <summary>
    ''' Current draw mode; Line records eztAuxDraw as an XOR line.
    ''' </summary>
    Private mnDrawMode As enuPCDDrawMode
    ''' <summary>
    ''' Current line style, range-checked by the LineStyle setter and copied into each line,
    ''' polyline, coloured polyline and arc as it is added.
    ''' </summary>
    Private mnLineStyle As enuLineStyle

#End Region

#Region "Public Members"

    ''' <summary>
    ''' Raised when rendering is complete
    ''' </summary>
    Public Event RenderComplete()
    ''' <summary>
    ''' Requests a crosshairs be painted on the chart, raised whenever the owner draws
    ''' </summary>
    Public Event DrawCrosshairs(ByVal bVisible As Boolean, ByVal nX As Integer, ByRef bHandled As Boolean)
    ''' <summary>
    ''' Graph Manager Constructor
    ''' </summary>
    Public Sub Initialize(ByVal oPicture As Windows.Forms.Control)
        ' Scale 0 is the only scale at start; Resize, called at the end, fills it from the
        ' control's size.
        mnNumScales = 1
        ReDim Preserve matScales(0)
        ' Creates two fixed buffers: 0 is the default target and 1 is the non-buffered one.
        ' CreateBuffer starts searching at 1, and buffer 1 is marked used, so graph buffers get
        ' handles from 2 up while it stays in use.
        mnNumBuffers = 2
        ReDim matBuffers(mnNumBuffers - 1)

        matBuffers(0).sName = "Default buffer"
        ' A buffer's z-order value decides in which pass of RenderEx's z-order loop the buffer is
        ' painted.
        matBuffers(0).nZOrder = CType(1, enuZOrder)
        matBuffers(0).bUsed = True

        mnNonBufferedBuffer = 1
        matBuffers(mnNonBufferedBuffer).sName = "Non-buffer drawing"
        matBuffers(mnNonBufferedBuffer).nZOrder = CType(2, enuZOrder)
        matBuffers(mnNonBufferedBuffer).bUsed = True
        matBuffers(mnNonBufferedBuffer).nScale = 0

        ' The graph list is created here. AddGraph adds to it directly, so Initialize has to come
        ' before any graph is added.
        mcolGraphs = New SortedList

        ' The control is refreshed before its font is cloned. The clone is owned by this class and
        ' disposed by Terminate or SetGraphFont.
        oPicture.Refresh()
        moFont = oPicture.Font.Clone
        moSurface = oPicture

        mfOnePixelSizeX = 1
        mfOnePixelSizeY = 1
        mnGraphMode = enuPCDGraphMode.eztOneScreen
        ' Resize needs moSurface, so it runs last.
        Resize()
    End Sub
    ''' <summary>
    ''' Graph Manager Destructor
    ''' </summary>
    Public Sub Terminate()
        ' Disposes every loaded texture image and the default font, then drops the surface and
        ' replaces the graph list with an empty one. The graphs are not sent Terminate here;
        ' DeleteGraph(Nothing) does that.
        Dim nId As Integer
        For nId = 0 To mnNumTextures - 1
            matTextures(nId).oImage.Dispose()
        Next nId
        mnNumTextures = 0
        If moFont IsNot Nothing Then
            moFont.Dispose()
        End If
        moFont = Nothing
        moSurface = Nothing
        mcolGraphs = New SortedList
    End Sub
    ''' <summary>
    ''' Graphics object gets set when called back from paint event
    ''' </summary>
    Public Property GraphicsObject() As Graphics
        Get
            Return moGraphics
        End Get
        Set(ByVal oGraphics As Graphics)
            ' The caller sets this before Render or RenderEx can paint. The Graphics is not
            ' disposed by this class, so its lifetime stays with whoever supplied it.
            moGraphics = oGraphics
        End Set
    End Property
    ''' <summary>
    ''' Resize modifies the scales matching the monitor.
    ''' </summary>
    Public Sub Resize()
        ' Before Initialize there is no surface and nothing to size.
        If moSurface Is Nothing Then
            Exit Sub
        End If
        ' Device and user extents are made equal with zero origins, so scale 0 maps one unit to
        ' one pixel. For a 400×300 control both become (0, 0, 400, 300), and NeedToScale returns
        ' False for this scale unless it is marked logarithmic. RenderEx passes this device extent
        ' to every graph's Draw, so Resize has to run after the control changes size.
        With matScales(0)
            ' Changing monitor
            .tDevScale.fOriginX = 0
            .tDevScale.fOriginY = 0
            .tDevScale.fWidth = moSurface.Width
            .tDevScale.fHeight = moSurface.Height

            ' User scale by default to same as device.
            .tUserScale.fOriginX = 0
            .tUserScale.fOriginY = 0
            .tUserScale.fWidth = .tDevScale.fWidth
            .tUserScale.fHeight = .tDevScale.fHeight
            .bUsed = True
        End With

    End Sub
    ''' <summary>
    ''' The keydown event.
    ''' </summary>
    Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
        Dim oGraph As IOTGraph
        Dim bRefresh As Boolean
        ' Returns False when there is no graph list.
        If mcolGraphs Is Nothing Then
            Exit Function
        End If
        ' Every graph sees the key, even after another has handled it; the result is True if any
        ' graph did.
        For Each oGraph In mcolGraphs.Values
            If oGraph.KeyDown(nKeyCode, nShift) Then
                KeyDown = True
                ' Only a legend that handled the key and reports Dirty asks for a repaint. The
                ' repaint happens once after the loop, however many legends ask.
                If oGraph.Type = enuGraphType.eztgtLegend Then
                    bRefresh = bRefresh Or oGraph.Dirty
                End If
            End If
        Next
        If bRefresh Then
            Render()
        End If
    End Function
    ''' <summary>
    ''' The double click event.
    ''' </summary>
    Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Dim oGraph As IOTGraph
        If mcolGraphs Is Nothing Then
            Exit Function
        End If
        ' Unlike the other handlers, this stops at the first graph that accepts the double click,
        ' and it never starts a render itself.
        For Each oGraph In mcolGraphs.Values
            If oGraph.DblClick(fX, fY, 0, 0, 0, 0) Then
                DoubleClick = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' The mouse down event.
    ''' </summary>
    Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Dim oGraph As IOTGraph
        Dim bRefresh As Boolean
        If mcolGraphs Is Nothing Then
            Exit Function
        End If
        ' Same scheme as KeyDown: every graph receives the press, the return value says whether
        ' any handled it, and a render follows only if a handling legend is dirty.
        For Each oGraph In mcolGraphs.Values
            If oGraph.MouseDown(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                MouseDown = True
                If oGraph.Type = enuGraphType.eztgtLegend Then
                    bRefresh = bRefresh Or oGraph.Dirty
                End If
            End If
        Next
        If bRefresh Then
            Render()
        End If
    End Function
    ''' <summary>
    ''' The mouse move event.
    ''' </summary>
    Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Dim oGraph As IOTGraph
        Dim bRefresh As Boolean
        If mcolGraphs Is Nothing Then
            Exit Function
        End If
        ' Moves are sent to every graph, so a graph that reacts to hovering still gets the event
        ' after another graph has handled it.
        For Each oGraph In mcolGraphs.Values
            If oGraph.MouseMove(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                MouseMove = True
                If oGraph.Type = enuGraphType.eztgtLegend Then
                    bRefresh = bRefresh Or oGraph.Dirty
                End If
            End If
        Next
        If bRefresh Then
            Render()
        End If
    End Function
    ''' <summary>
    ''' The mouse up event.
    ''' </summary>
    Public Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Dim oGraph As IOTGraph
        Dim bRefresh As Boolean
        If mcolGraphs Is Nothing Then
            Exit Function
        End If
        ' Ends the mouse sequence with the same fan-out and the same dirty-legend repaint rule as
        ' MouseDown.
        For Each oGraph In mcolGraphs.Values
            If oGraph.MouseUp(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                MouseUp = True
                If oGraph.Type = enuGraphType.eztgtLegend Then
                    bRefresh = bRefresh Or oGraph.Dirty
                End If
            End If
        Next
        If bRefresh Then
            Render()
        End If
    End Function
    ''' <summary>
    ''' Render everything by calling RenderEx.
    ''' </summary>
    Public Sub Render()
        ' Full render that also paints; RenderEx(False) lets graphs refill their buffers without
        ' drawing anything.
        RenderEx(True)
    End Sub
    ''' <summary>
    ''' Render everything.
    ''' </summary>
    Public Sub RenderEx(ByVal bDraw As Boolean)
        Dim oGraph As IOTGraph
        Dim nBuf As Integer
        Dim nZOrd As enuZOrder
        ' Start time for mdRenderTime; the duration is recorded only when the render reaches
        ' painting.
        Dim stm As DateTime = Now
        ' Static local kept per instance across calls: a render started while another is running,
        ' for example a graph calling back into Refresh during Draw, returns at once.
        Static bRecurse As Boolean

        ' Nothing can be painted before Initialize has created the buffers.
        If mnNumBuffers = 0 Then
            Exit Sub
        End If

        ' Without a Graphics from GraphicsObject, the render is deferred: invalidating the control
        ' makes Windows Forms raise its Paint event later. RenderComplete is not raised on this
        ' path.
        If moGraphics Is Nothing Then
            moSurface.Invalidate()
            Exit Sub
        End If

        If bRecurse Then
            Exit Sub
        End If
        bRecurse = True
        Try
            ' Every buffer loses its draw flag. Only buffer 0 and the buffers a graph flags again
            ' through DrawBuffer or DrawBufferEx during this pass are painted below. Buffers other
            ' than 0 keep their contents across renders.
            DisableBuffers()

            ' Buffer 0 is emptied and made active, so primitives a graph adds without enabling its
            ' own buffer start afresh there.
            ClearBuffer(0)
            mnActiveBuffer = 0

            ' When gbDebug is set, the previous render time is shown in seconds, so 1234 ms
            ' appears as "1.23". It is drawn twice, one pixel apart and in two colours, so the
            ' second copy sits over an offset first one. With BufferDrawing off, Text paints each
            ' copy immediately through the non-buffered buffer.
            If gbDebug Then
                Text("Render Time: " & Format(mdRenderTime / 1000, "0.00"), 101, 101, 0, 0, 0, Nothing, 0)
                Text("Render Time: " & Format(mdRenderTime / 1000, "0.00"), 100, 100, 0, 0, 16777215, Nothing, 0)
            End If

            ' Each graph receives scale 0's device rectangle and fills buffers through the
            ' IOTPicture calls; the two -1 arguments are passed as they stand.
            For Each oGraph In mcolGraphs.Values
                oGraph.Draw(matScales(0).tDevScale.fOriginX, matScales(0).tDevScale.fOriginY, matScales(0).tDevScale.fWidth, matScales(0).tDevScale.fHeight, -1, -1)
            Next

            ' With bDraw False the buffers are refilled but nothing is painted and no time is
            ' recorded. RenderComplete is also skipped, because Exit Sub leaves right after the
            ' Finally block runs.
            If Not bDraw Then
                bRecurse = False
                Exit Sub
            End If

            ' Buffer 0 is flagged with its full contents on every render that paints.
            DrawBuffer(0)

            ' The outer loop runs over z-order values and the inner loop over buffers, so lower
            ' z-order buffers are painted first and covered by later ones. Buffers with equal
            ' z-order paint in handle order.
            For nZOrd = enuZOrder.eztDeviceBottom To enuZOrder.eztClientAndFullOverlay
                For nBuf = 0 To mnNumBuffers - 1
                    If (matBuffers(nBuf).nZOrder = nZOrd) And (matBuffers(nBuf).bDraw) Then
                        RenderBuffer(nBuf)
                    End If
                Next
            Next nZOrd
            ' Crosshairs are requested last, using the state stored by SetCrossHairs, so a handler
            ' can draw them over the finished frame.
            RaiseEvent DrawCrosshairs(mbCrosshairsVisible, mnCrosshairsX, False)
            mdRenderTime = Now.Subtract(stm).TotalMilliseconds
        Finally
            ' Reset here so that an exception in a graph's Draw does not block every later render.
            bRecurse = False
        End Try

        ' Raised only after a render that reached the paint stage; the early exits above skip it.
        RaiseEvent RenderComplete()
    End Sub
    ''' <summary>
    ''' Render a specific buffer.
    ''' </summary>
    Public Sub RenderBuffer(ByVal nBuffer As Integer)
        ' Primitive kinds are painted in this fixed order, so within one buffer polygons cover
        ' lines and text, and clipped text ends on top, whatever order the calls were made in. It
        ' paints with moGraphics, so a Graphics must have been set.
        DrawPrimitiveLines(nBuffer, moGraphics)
        DrawPrimitivePolyLines(nBuffer, moGraphics)
        DrawPrimitivePolyLineWithColors(nBuffer, moGraphics)
        DrawPrimitiveText(nBuffer, moGraphics)
        DrawPrimitiveTextures(nBuffer, moGraphics)
        DrawPrimitivePolygons(nBuffer, moGraphics)
        DrawPrimitiveEllipses(nBuffer, moGraphics)
        DrawPrimitiveArcs(nBuffer, moGraphics)
        DrawClippedText(nBuffer, moGraphics)
    End Sub
    ''' <summary>
    ''' Determine if we need to adjust the user scale to device coordinates
    ''' </summary>
    Private Function NeedToScale(ByRef tFromScale As tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As tScale, ByVal bToScaleIsLog As Boolean) As Boolean
        ' Returns True unless both rectangles match field by field and neither side is
        ' logarithmic; when it returns False, callers copy points unchanged instead of converting
        ' them. Scale 0 right after Resize matches in all four fields, so the result is False. A
        ' scale made by CreateUserDevScaleEx stores a negated device height, so with positive user
        ' and device heights its rectangles always differ.
        Return (tFromScale.fOriginX <> tToScale.fOriginX) Or _
            (tFromScale.fOriginY <> tToScale.fOriginY) Or _
            (tFromScale.fHeight <> tToScale.fHeight) Or _
            (tFromScale.fWidth <> tToScale.fWidth) Or _
            bFromScaleIsLog Or _
            bToScaleIsLog
    End Function
    ''' <summary>
    ''' Draws the lines in the specified buffer, to the specifed Surface.
    ''' </summary>
    Private Sub DrawPrimitiveLines(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim oPen As System.Drawing.Pen
        Dim oBrush As Brush
        Dim oColor As Color
        Dim tVirtualUserScale As tScale
        Dim tVirtualDevScale As tScale
        Dim fXA As Single
        Dim fYA As Single
        Dim fXB As Single
        Dim fYB As Single
        Dim tLine As TypeLineBuffer

        ' Only the range set by DrawBuffer, DrawBufferEx or an immediate Line is drawn; an empty
        ' range returns before any pen is created.
        If matBuffers(nBuffer).nDrawNumLines <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            ' The pen and brush start from the first line in the range and are replaced only when
            ' a line's colour, style or width differs, so runs of identical lines share one pen.
            ' For example, three identical lines followed by a line of another colour create just
            ' two pens.
            oPen = New System.Drawing.Pen(.atLines(.nDrawStartLine).oColor)
            oPen.DashStyle = .atLines(.nDrawStartLine).nLineStyle
            oPen.Width = .atLines(.nDrawStartLine).nLineWidth
            oBrush = New SolidBrush(.atLines(.nDrawStartLine).oColor)
            oColor = .atLines(.nDrawStartLine).oColor
            tVirtualUserScale = matScales(.nScale).tUserScale
            tVirtualDevScale = matScales(.nScale).tDevScale
            For nId = .nDrawStartLine To .nDrawStartLine + .nDrawNumLines - 1
                tLine = .atLines(nId)
                ' Both end points go through the buffer's scale before the flags are examined.
                CScaling.ConvertCoordinates(matScales(.nScale), True, tLine.fX1, tLine.fY1, fXA, fYA)
                CScaling.ConvertCoordinates(matScales(.nScale), True, tLine.fX2, tLine.fY2, fXB, fYB)
                ' Filled rectangles use the cached brush and everything else uses the cached pen;
                ' each is compared only against its own last settings.
                If tLine.nFlags <> enuLineFlags.eztlfFilledRectangle Then
                    If Not tLine.oColor.Equals(oPen.Color) Or tLine.nLineStyle <> oPen.DashStyle Or tLine.nLineWidth <> oPen.Width Then
                        oPen.Dispose()
                        oPen = New System.Drawing.Pen(tLine.oColor)
                        oPen.DashStyle = tLine.nLineStyle
                        oPen.Width = tLine.nLineWidth
                    End If
                Else
                    If Not tLine.oColor.Equals(oColor) Then
                        oBrush.Dispose()
                        oBrush = New SolidBrush(tLine.oColor)
                        oColor = tLine.oColor
                    End If
                End If
                'Do the drawing
                If (tLine.nFlags = enuLineFlags.eztlfRectangle) Then
                    'NOTE: GDI+ works a degree or so off (see rectangle sample).  Shouldn't we do it in just true to device coordinates
                    'and not worry about doing the screen rounded coordinates?
                    If (fYB - fYA) < 0 Then
                        ' When the converted second corner lies above the first, the rectangle
                        ' starts at fYB so that the height passed stays non-negative.
                        oGraphics.DrawRectangle(oPen, fXA, fYB, fXB - fXA, fYA - fYB + TIIf(fYA - fYB = 0, 0.01F, 0))
                    Else
                        oGraphics.DrawRectangle(oPen, fXA, fYA, fXB - fXA, fYB - fYA + TIIf(fYB - fYA = 0, 0.01F, 0))
                    End If
                    oGraphics.DrawRectangle(oPen, fXA, fYA, fXB - fXA, fYB - fYA)
                ElseIf tLine.nFlags = enuLineFlags.eztlfFilledRectangle Then
                    If (fYB - fYA) < 0 Then
                        ' Filled rectangles get the same vertical normalisation as the outline
                        ' case.
                        oGraphics.FillRectangle(oBrush, fXA, fYB, fXB - fXA, fYA - fYB + TIIf(fYA - fYB = 0, 0.01F, 0))
                    Else
                        oGraphics.FillRectangle(oBrush, fXA, fYA, fXB - fXA, fYB - fYA + TIIf(fYB - fYA = 0, 0.01F, 0))
                    End If
                Else
                    ' XOR lines bypass oGraphics. ControlPaint.DrawReversibleLine paints in screen
                    ' coordinates, so the points are converted with PointToScreen, and drawing the
                    ' same line again reverses it. The Single coordinates become Integer Point
                    ' fields, so they are rounded to whole pixels.
                    If tLine.bXOR Then
                        ControlPaint.DrawReversibleLine(moSurface.PointToScreen(New Point(fXA, fYA)), moSurface.PointToScreen(New Point(fXB, fYB)), Color.White)
                    Else
                        oGraphics.DrawLine(oPen, fXA, fYA, fXB, fYB)
                    End If
                End If
            Next nId
            ' Both cached objects are disposed once the whole range is done.
            oPen.Dispose()
            oBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Draws every stored polyline in the buffer with its own pen. Entries with fewer than two
    ''' points are skipped, since DrawLines needs at least two.
    ''' </summary>
    Private Sub DrawPrimitivePolyLines(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim nPoint As Integer
        Dim aptPoints() As PointF
        Dim oPen As System.Drawing.Pen
        Dim tVirtualUserScale As tScale
        Dim tVirtualDevScale As tScale
        Dim bScaleIsLog As Boolean
        Dim fX As Single
        Dim fY As Single

        If matBuffers(nBuffer).nNumPolyLines <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            For nId = 0 To .nNumPolyLines - 1
                If .atPolyLines(nId).nNumPoints > 1 Then
                    ReDim aptPoints(.atPolyLines(nId).nNumPoints - 1)
                    tVirtualUserScale = matScales(.nScale).tUserScale
                    tVirtualDevScale = matScales(.nScale).tDevScale
                    bScaleIsLog = matScales(.nScale).bLogScale

                    ' Points are converted one by one only when the scale is not an identity
                    ' mapping; otherwise the stored user values are used directly as device
                    ' coordinates.
                    If NeedToScale(tVirtualUserScale, False, tVirtualDevScale, bScaleIsLog) Then
                        For nPoint = 0 To .atPolyLines(nId).nNumPoints - 1
                            CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLines(nId).afX(nPoint), .atPolyLines(nId).afY(nPoint), fX, fY)
                            aptPoints(nPoint).X = fX
                            aptPoints(nPoint).Y = fY
                        Next nPoint
                    Else
                        For nPoint = 0 To .atPolyLines(nId).nNumPoints - 1
                            aptPoints(nPoint).X = .atPolyLines(nId).afX(nPoint)
                            aptPoints(nPoint).Y = .atPolyLines(nId).afY(nPoint)
                        Next nPoint
                    End If
                    ' Each polyline gets a new pen carrying its colour and dash style; the width
                    ' stays at the Pen default of 1.
                    oPen = New System.Drawing.Pen(.atPolyLines(nId).oLineColor)
                    oPen.DashStyle = .atPolyLines(nId).nLineStyle

                    oGraphics.DrawLines(oPen, aptPoints)

                    oPen.Dispose()
                End If
            Next nId
        End With
    End Sub

    ''' <summary>
    ''' Draws each coloured polyline so that a point's colour covers the half-segments on both sides
    ''' of it. For points P0, P1 and P2 with colours C0, C1 and C2, this gives P0 to M01 in C0, M01
    ''' to P1 to M12 in C1, and M12 to P2 in C2, where M01 is the midpoint of P0 and P1.
    ''' </summary>
    Private Sub DrawPrimitivePolyLineWithColors(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim nPoint As Integer
        Dim tVirtualUserScale As tScale
        Dim tVirtualDevScale As tScale
        Dim bScaleIsLog As Boolean
        Dim oPoint As PointF
        Dim oNextPoint As PointF
        Dim oMidPoint As PointF
        Dim fMidX As Single
        Dim fMidY As Single
        Dim oPen As Pen
        Dim bLastPoint As Boolean

        If matBuffers(nBuffer).nNumPolyLinesColor <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            For nId = 0 To .nNumPolyLinesColor - 1
                If .atPolyLinesColors(nId).nNumPoints > 1 Then
                    tVirtualUserScale = matScales(.nScale).tUserScale
                    tVirtualDevScale = matScales(.nScale).tDevScale
                    bScaleIsLog = matScales(.nScale).bLogScale

                    If NeedToScale(tVirtualUserScale, False, tVirtualDevScale, bScaleIsLog) Then
                        ' The first point seeds oPoint, the start of the first half-segment.
                        CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nId).afX(0), .atPolyLinesColors(nId).afY(0), oPoint.X, oPoint.Y)
                    Else
                        oPoint = New PointF(.atPolyLinesColors(nId).afX(0), .atPolyLinesColors(nId).afY(0))
                    End If

                    For nPoint = 0 To .atPolyLinesColors(nId).nNumPoints - 1
                        bLastPoint = nPoint = .atPolyLinesColors(nId).nNumPoints - 1
                        If Not bLastPoint Then
                            ' Midpoints are averaged in the stored user units and converted
                            ' afterwards; the last point has no following midpoint.
                            fMidX = (.atPolyLinesColors(nId).afX(nPoint) + .atPolyLinesColors(nId).afX(nPoint + 1)) / 2
                            fMidY = (.atPolyLinesColors(nId).afY(nPoint) + .atPolyLinesColors(nId).afY(nPoint + 1)) / 2
                        End If

                        If NeedToScale(tVirtualUserScale, False, tVirtualDevScale, bScaleIsLog) Then
                            CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nId).afX(nPoint), .atPolyLinesColors(nId).afY(nPoint), oNextPoint.X, oNextPoint.Y)
                            CScaling.ConvertCoordinates(matScales(.nScale), True, fMidX, fMidY, oMidPoint.X, oMidPoint.Y)
                        Else
                            oNextPoint = New PointF(.atPolyLinesColors(nId).afX(nPoint), .atPolyLinesColors(nId).afY(nPoint))
                            oMidPoint = New PointF(fMidX, fMidY)
                        End If
                        oPen = New Pen(.atPolyLinesColors(nId).aoLineColor(nPoint))
                        oPen.DashStyle = .atPolyLinesColors(nId).nLineStyle

                        oGraphics.DrawLine(oPen, oPoint, oNextPoint)
                        ' The last point only closes the segment coming from the previous
                        ' midpoint.
                        If Not bLastPoint Then
                            oGraphics.DrawLine(oPen, oNextPoint, oMidPoint)
                        End If
                        ' The midpoint becomes the starting point for the next point's colour.
                        oPoint = oMidPoint
                        oPen.Dispose()
                    Next nPoint
                End If
            Next nId
        End With
    End Sub
    ''' <summary>
    ''' Draws all texts in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawPrimitiveText(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim oBrush As Brush
        Dim oDrawFormat As New System.Drawing.StringFormat
        Dim oTitleFont As Font
        Dim fX As Single
        Dim fY As Single
        Dim oRectF As New RectangleF(0, 0, 0, 0)
        Dim oPrintFont As Font = Nothing
        Dim oColor As Color
        ' Draws the range set by DrawBuffer or by an immediate Text call.
        If matBuffers(nBuffer).nDrawNumStrings <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            oColor = .atStrings(.nDrawStartString).oColor
            oBrush = New SolidBrush(.atStrings(nId).oColor)
            For nId = .nDrawStartString To .nDrawStartString + .nDrawNumStrings - 1
                oTitleFont = .atStrings(nId).oFont
                ' A brush is reused while consecutive strings share a colour and replaced when the
                ' colour changes.
                If Not oColor.Equals(.atStrings(nId).oColor) Then
                    oBrush.Dispose()
                    oBrush = New SolidBrush(.atStrings(nId).oColor)
                    oColor = .atStrings(nId).oColor
                End If
                ' The shared StringFormat is reset and flagged again for each string from that
                ' string's own nFormat.
                SetStringFormatFlags(oDrawFormat, .atStrings(nId).nFormat)
                If mbPrinting Then
                End If
                ' Only the anchor point goes through the scale; the stored width and height are
                ' used as given.
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atStrings(nId).fX, .atStrings(nId).fY, fX, fY)
                ' A zero width or height draws at a point with no layout box. Otherwise the text
                ' is laid out in a rectangle of the stored size starting at the converted point,
                ' which gives trimming a box to work in.
                If (.atStrings(nId).fWidth = 0 Or .atStrings(nId).fHeight = 0) Then
                    oGraphics.DrawString(.atStrings(nId).sText, oTitleFont, oBrush, fX, fY, oDrawFormat)
                Else
                    oRectF.X = fX
                    oRectF.Y = fY
                    oRectF.Width = .atStrings(nId).fWidth
                    oRectF.Height = .atStrings(nId).fHeight
                    oGraphics.DrawString(.atStrings(nId).sText, oTitleFont, oBrush, oRectF, oDrawFormat)
                End If

                If Not oPrintFont Is Nothing Then
                    oPrintFont.Dispose()
                End If
            Next nId
            oBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Draws all clipped texts in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawClippedText(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim oBrush As Brush
        Dim oDrawFormat As New System.Drawing.StringFormat
        Dim oTitleFont As Font
        Dim fX As Single
        Dim fY As Single
        Dim oRegion As Region
        Dim oPrintFont As Font = Nothing
        Dim oColor As Color

        ' Clipped texts have no draw range; all nNumText entries are painted.
        If matBuffers(nBuffer).nNumText <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            oColor = .atClipText(.nDrawStartString).oColor
            oBrush = New SolidBrush(.atClipText(nId).oColor)
            For nId = 0 To .nNumText - 1
                oTitleFont = .atClipText(nId).oFont
                If Not oColor.Equals(.atClipText(nId).oColor) Then
                    oBrush.Dispose()
                    oBrush = New SolidBrush(.atClipText(nId).oColor)
                    oColor = .atClipText(nId).oColor
                End If
                ' Every clipped text uses the default alignment; there is no per-entry format.
                SetStringFormatFlags(oDrawFormat, enuTextFormat.eztAlignDefault)
                If mbPrinting Then
                End If
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atClipText(nId).fX, .atClipText(nId).fY, fX, fY)
                ' The clip rectangle is applied as stored, in the coordinates given to ClipText,
                ' while the text anchor goes through the buffer's scale.
                oRegion = New Region(.atClipText(nId).tClipRect)
                oGraphics.Clip = oRegion
                oGraphics.DrawString(.atClipText(nId).sText, oTitleFont, oBrush, fX, fY, oDrawFormat)
                ' ResetClip removes all clipping from the Graphics, including any clip the caller
                ' had set before rendering.
                oGraphics.ResetClip()

                oRegion.Dispose()
                If Not oPrintFont Is Nothing Then
                    oPrintFont.Dispose()
                End If
            Next nId
            oBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Resets every field first because one StringFormat is reused across strings; otherwise flags
    ''' from the previous string would carry over.
    ''' </summary>
    Private Sub SetStringFormatFlags(ByVal oDrawFormat As System.Drawing.StringFormat, ByVal nFormat As enuTextFormat)
        oDrawFormat.FormatFlags = StringFormatFlags.NoWrap
        oDrawFormat.Trimming = StringTrimming.Character
        oDrawFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
        oDrawFormat.LineAlignment = StringAlignment.Near
        oDrawFormat.Alignment = StringAlignment.Near
        ' Each test is a bitwise And on the enum, so later tests override earlier ones when
        ' several bits are set. eztAlignBottom plus eztAlignMiddle ends up Center, eztAlignCenter
        ' plus eztAlignRight ends up Far, and eztTrimEllipsisChar overrides the other two trimming
        ' bits.
        If nFormat And enuTextFormat.eztAlignBottom Then oDrawFormat.LineAlignment = StringAlignment.Far
        If nFormat And enuTextFormat.eztAlignMiddle Then oDrawFormat.LineAlignment = StringAlignment.Center
        If nFormat And enuTextFormat.eztAlignCenter Then oDrawFormat.Alignment = StringAlignment.Center
        If nFormat And enuTextFormat.eztAlignRight Then oDrawFormat.Alignment = StringAlignment.Far
        If nFormat And enuTextFormat.eztTrimEllipsisPath Then oDrawFormat.Trimming = StringTrimming.EllipsisPath
        If nFormat And enuTextFormat.eztTrimEllipsisWord Then oDrawFormat.Trimming = StringTrimming.EllipsisWord
        If nFormat And enuTextFormat.eztTrimEllipsisChar Then oDrawFormat.Trimming = StringTrimming.EllipsisCharacter
        ' NoClip is added on top of NoWrap, so the text may paint beyond its layout rectangle.
        If nFormat And enuTextFormat.eztUseNonClientArea Then oDrawFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        If nFormat And enuTextFormat.eztDoNoPrefix Then oDrawFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
    End Sub

    ''' <summary>
    ''' Draws all textures in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawPrimitiveTextures(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nId As Integer
        Dim nTextureId As Integer
        Dim oImage As Image
        Dim oImAttributes As New Imaging.ImageAttributes
        Dim nBitMapSize As Integer
        Dim oTransColor As Color
        Dim oRectSource As Rectangle
        Dim tTexture As TypeTextureBuffer

        ' Each texture entry is drawn from the image stored at its index in matTextures.
        If matBuffers(nBuffer).nNumTextures <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            For nId = 0 To .nNumTextures - 1
                tTexture = .atTextures(nId)
                nTextureId = tTexture.nTextureID
                oImage = matTextures(nTextureId).oImage
                nBitMapSize = matTextures(nTextureId).nBitmapPixelSize
                oTransColor = matTextures(nTextureId).oTransparentColor
                ' Setting the low and high key to the same colour makes just that colour
                ' transparent. The attributes object is shared and re-keyed for each entry.
                oImAttributes.SetColorKey(oTransColor, oTransColor)
                ' The destination starts at (fX, fY) and is sized by the texture-coordinate span
                ' times the cell size; the source starts at (fTU1 + fOffsetX, fTV1 + fOffsetY)
                ' cells. With nBitmapPixelSize 16, fTU1 2, fTU2 3 and fOffsetX 0, the destination
                ' is 16 pixels wide and the source x is 32. The position does not pass through any
                ' scale.
                oRectSource = New Rectangle(tTexture.fX, tTexture.fY, (tTexture.fTU2 - tTexture.fTU1) * nBitMapSize, (tTexture.fTV2 - tTexture.fTV1) * nBitMapSize)
                oGraphics.DrawImage(oImage, oRectSource, CInt((tTexture.fTU1 + tTexture.fOffsetX) * nBitMapSize), CInt((tTexture.fTV1 + tTexture.fOffsetY) * nBitMapSize), oRectSource.Width, oRectSource.Height, GraphicsUnit.Pixel, oImAttributes)
            Next nId
        End With
        oImAttributes.Dispose()
    End Sub
    ''' <summary>
    ''' Draws all polygons in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawPrimitivePolygons(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nScale As Integer
        Dim nId As Integer
        Dim nPoint As Integer
        Dim aptPoints() As PointF
        Dim oPen As Pen
        Dim oBrush As System.Drawing.Brush
        Dim fX As Single
        Dim fY As Single
        Dim tPolygon As TypePolygonBuffer
        If matBuffers(nBuffer).nNumPolygons <= 0 Then Exit Sub
        With matBuffers(nBuffer)
            ' All points of each polygon go through the buffer's scale into a fresh PointF array.
            nScale = .nScale
            For nId = 0 To .nNumPolygons - 1
                tPolygon = .atPolygons(nId)
                ReDim aptPoints(tPolygon.nNumPoints - 1)
                For nPoint = 0 To tPolygon.nNumPoints - 1
                    CScaling.ConvertCoordinates(matScales(nScale), True, tPolygon.afX(nPoint), tPolygon.afY(nPoint), fX, fY)
                    aptPoints(nPoint).X = fX
                    aptPoints(nPoint).Y = fY
                Next nPoint
                ' Fill first, outline second, so the border stays visible on top of the fill.
                oBrush = New SolidBrush(tPolygon.oFillColor)
                oGraphics.FillPolygon(oBrush, aptPoints)
                oBrush.Dispose()
                oPen = New System.Drawing.Pen(tPolygon.oLineColor)
                oGraphics.DrawPolygon(oPen, aptPoints)
                oPen.Dispose()
            Next nId
        End With
    End Sub
    ''' <summary>
    ''' Draws all ellipses (not implemented) in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawPrimitiveEllipses(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
    End Sub
    ''' <summary>
    ''' Draws all arcs in the specified buffer to the specified Surface.
    ''' </summary>
    Private Sub DrawPrimitiveArcs(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
        Dim nScale As Integer
        Dim nId As Integer
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fTemp As Single

        If matBuffers(nBuffer).nNumArcs <= 0 Then Exit Sub

        With matBuffers(nBuffer)
            nScale = .nScale
            ' Only the range set by DrawBuffer or DrawBufferEx is drawn.
            For nId = .nDrawStartArc To .nDrawStartArc + .nDrawNumArcs - 1
                With .atArcs(nId)
                    'convert to device coordinates
                    CScaling.ConvertCoordinates(matScales(nScale), True, .fLeft, .fTop, fX1, fY1)
                    CScaling.ConvertCoordinates(matScales(nScale), True, .fRight, .fBottom, fX2, fY2)
                    ' After conversion the corners can come out reversed, for example with a scale
                    ' whose device height is negated. Sorting them gives DrawArc a non-negative
                    ' width and height.
                    If fX1 > fX2 Then
                        fTemp = fX2
                        fX2 = fX1
                        fX1 = fTemp
                    End If
                    If fY2 < fY1 Then
                        fTemp = fY2
                        fY2 = fY1
                        fY1 = fTemp
                    End If
                    Using oPen As New System.Drawing.Pen(.oLineColor)
                        ' The stored ending angle is passed to DrawArc as its sweep angle. GDI+
                        ' takes the start angle clockwise from the x axis and the sweep from
                        ' there, both in degrees.
                        oGraphics.DrawArc(oPen, fX1, fY1, fX2 - fX1, fY2 - fY1, .fStartingAngle, .fEndingAngle)
                    End Using
                End With
            Next nId
        End With
    End Sub

    Private Sub DrawEllipseSegment(ByVal hdc As Long, ByVal fOriginX As Single, ByVal fOriginY As Single, _
                            ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, _
                            ByVal fY2 As Single, ByVal hPenOutline As Long, ByVal hPenFill As Long)
    End Sub
    ''' <summary>
    ''' Disables all drawing buffers.
    ''' </summary>
    Private Sub DisableBuffers()
        ' Clears only the draw flags; buffer contents and ranges stay until the next ClearBuffer.
        Dim nBuffer As Integer
        For nBuffer = 0 To mnNumBuffers - 1
            matBuffers(nBuffer).bDraw = False
        Next nBuffer
    End Sub
    ''' <summary>
    ''' Returns the reversed color. VBasic and most ActiveX control defines the colors
    ''' differently than the API that we are using.
    ''' </summary>
    Public Shared Function ReverseColor(ByVal nColor As Integer) As Integer
        Dim nReverse As Integer
        Dim nTransparent As Integer
        Dim nRed As Integer
        Dim nGreen As Integer
        Dim nBlue As Integer

        ' The top byte is set aside and put back unchanged, while the low three bytes have their
        ' first and third bytes swapped.
        nTransparent = nColor And &HFF000000
        nColor = nColor And &HFFFFFF

        nRed = (nColor \ &H10000) Mod &H100
        nGreen = (nColor \ &H100) Mod &H100
        nBlue = (nColor \ &H1) Mod &H100

        ' Example: &H00112233 splits into &H11, &H22 and &H33 and returns &H00332211. The function
        ' is its own inverse, so applying it twice restores the input.
        nReverse = nBlue * &H10000 + nGreen * &H100 + nRed

        Return nReverse Or nTransparent
    End Function
    ''' <summary>
    ''' Specifies if the scale is log or linear.
    ''' </summary>
    Public Sub SetLogScale(ByVal nScale As Integer, ByVal bLogScale As Boolean)
        ' There is no range check, so nScale must be an existing slot. The flag feeds NeedToScale
        ' in the polyline paths and reaches CScaling as part of the scale.
        matScales(nScale).bLogScale = bLogScale
    End Sub
    Private Sub AddGraph(ByVal oGraph As CallaRo.IOTGraph, _
                        ByVal nChartZone As CallaRo.enuPCDChartZone) Implements IOTGraphManager.AddGraph
        ' The graph is its own key, so adding the same graph twice makes SortedList.Add throw for
        ' the duplicate key. Initialize is called only after the graph is in the list.
        Call mcolGraphs.Add(oGraph, oGraph)
        oGraph.Initialize(Me, Me, Nothing)
    End Sub
    ''' <summary>
    ''' Deletes one or all the graphs (when it is nothing).
    ''' </summary>
    Private Sub DeleteGraph(ByRef vGraph As Object) Implements IOTGraphManager.DeleteGraph
        Dim oGraph As CallaRo.IOTGraph
        Dim nIndex As Integer
        If mcolGraphs Is Nothing Then
            Exit Sub
        End If
        ' Passing Nothing deletes every graph: each one is sent Terminate, then the list is
        ' replaced.
        If vGraph Is Nothing Then
            For Each oGraph In mcolGraphs.Values
                TerminateGraphObj(oGraph)
            Next oGraph
            mcolGraphs = New SortedList
        Else    'We are deleting a single graph.
            ' A numeric argument is converted to Integer and used as the list key for lookup and
            ' removal; anything else is treated as the graph object itself.
            If IsNumeric(vGraph) Then
                nIndex = CInt(vGraph)
                oGraph = CType(mcolGraphs.Item(nIndex), CallaRo.IOTGraph)
                TerminateGraphObj(oGraph)
                mcolGraphs.Remove(nIndex)
            Else
                oGraph = CType(vGraph, CallaRo.IOTGraph)
                TerminateGraphObj(oGraph)
                mcolGraphs.Remove(oGraph)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends terminate message to the graph object.
    ''' </summary>
    Private Sub TerminateGraphObj(ByVal oGraph As CallaRo.IOTGraph)
        ' The single place where graphs are told to terminate; both branches of DeleteGraph use
        ' it.
        oGraph.Terminate()
    End Sub


#End Region

#Region "Implements IOTGraphManager"

    Private ReadOnly Property OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            ' The manager is also the picture, so graphs reach the drawing calls through the same
            ' object.
            Return Me
        End Get
    End Property

    Private Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Return mnGraphMode
        End Get
        Set(ByVal Value As enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

    Private Function CreateSystemPlot(ByVal oDP As CallaRo.IOTDP, _
               ByVal nPeriodicity As enuPeriodicity, _
               ByVal nCompression As Short, _
               ByVal sCaption As String, _
               ByVal sName As String, _
               ByVal nPlotType As enuPlotType, _
               ByVal sProgID As String, _
               ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        ' These IOTGraphManager members raise a not-implemented automation error through
        ' Err.Raise, whereas the IOTPicture stubs below throw NotImplementedException.
        Err.Raise(&H80004001, "CGDI.IOTGraphManager_CreateSystemPlot", "Automation error: not implemented.")
    End Function

    Private Sub DeleteSystemPlot(ByVal oSystemPlot As CallaRo.IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Err.Raise(&H80004001, "CGDI.IOTGraphManager_DeleteSystemPlot", "Automation error: not implemented.")
    End Sub

    Private ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Err.Raise(&H80004001, "CGDI.IOTGraphManager_SelectedGraph (Get)", "Automation error: not implemented.")
        End Get
    End Property

#End Region

#Region "Implements IOTPicture"

    Private ReadOnly Property API() As Boolean Implements IOTPicture.API
        Get
            Return True
        End Get
    End Property

    Private Sub RedrawPicture() Implements CallaRo.IOTPicture.Refresh
        ' IOTPicture.Refresh is a full render with painting, subject to RenderEx's early exits.
        Render()
    End Sub

    Private Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements CallaRo.IOTPicture.CreateUserDevScale
        ' The plain form always creates a linear scale.
        Return CreateUserDevScaleEx(False, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    Private Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements CallaRo.IOTPicture.CreateUserDevScaleEx
        Dim nScale As Integer
        Dim nId As Integer
        ' Slot 0 is never handed out: the search starts at 1, and a result of 0 means no free slot
        ' was found.
        For nId = 1 To mnNumScales - 1
            If Not matScales(nId).bUsed Then
                nScale = nId
                Exit For
            End If
        Next nId
        ' The array grows from mnNumScales to mnNumScales*2+10, and the new scale takes the first
        ' added slot. From 1 slot the array grows to 12 and the scale gets index 1; slots 2 to 11
        ' are left free for later calls.
        If nScale = 0 Then
            nScale = mnNumScales
            mnNumScales = mnNumScales * 2 + 10
            ReDim Preserve matScales(mnNumScales - 1)
        End If
        With matScales(nScale)
            ' Zero extents become 1, so later divisions by a width or height, as in DrawSignal,
            ' never divide by zero.
            If fDevWidth = 0 Then fDevWidth = 1
            If fDevHeight = 0 Then fDevHeight = 1
            If fUserWidth = 0 Then fUserWidth = 1
            If fUserHeight = 0 Then fUserHeight = 1
            .bUsed = True
            .bLogScale = bLog

            .tDevScale.fOriginX = fDevX
            ' The device rectangle is stored with its origin at the bottom edge and a negated
            ' height: device (0, 0, 200, 100) becomes origin (0, 100) with height -100.
            .tDevScale.fOriginY = fDevY + fDevHeight
            .tDevScale.fWidth = fDevWidth
            .tDevScale.fHeight = -fDevHeight
            .tUserScale.fOriginX = fUserX
            .tUserScale.fOriginY = fUserY
            .tUserScale.fWidth = fUserWidth
            .tUserScale.fHeight = fUserHeight
        End With

        Return nScale
    End Function

    Private Sub DestroyScale(ByVal nScale As Integer) Implements CallaRo.IOTPicture.DestroyScale
        ' Scale 0 and out-of-range values are ignored; a freed slot is reused by the next
        ' CreateUserDevScaleEx.
        If (nScale > 0) And (nScale < mnNumScales) Then
            matScales(nScale).bUsed = False
        End If
    End Sub

    Private Function CreateBuffer(ByVal oGraph As CallaRo.IOTGraph, ByVal nZOrder As CallaRo.enuZOrder, ByVal sDescription As String) As Integer Implements CallaRo.IOTPicture.CreateBuffer
        Dim nHandle As Integer
        Dim nId As Integer

        ' The search starts at 1; buffer 1 is marked used by Initialize, so it is skipped while it
        ' stays in use.
        For nId = 1 To mnNumBuffers - 1
            If Not matBuffers(nId).bUsed Then
                nHandle = nId
                Exit For
            End If
        Next nId

        ' Same growth rule as the scales: with the initial 2 slots the array grows to 14 and the
        ' handle is 2.
        If nHandle = 0 Then
            nHandle = mnNumBuffers
            mnNumBuffers = mnNumBuffers * 2 + 10
            ReDim Preserve matBuffers(mnNumBuffers - 1)
        End If

        matBuffers(nHandle).sName = sDescription
        matBuffers(nHandle).nZOrder = nZOrder
        matBuffers(nHandle).bUsed = True
        ' New buffers start on scale 0 until EnableBuffer assigns one. ClearBuffer then allocates
        ' the primitive arrays and leaves bDraw False.
        matBuffers(nHandle).nScale = 0

        ClearBuffer(nHandle)

        Return nHandle
    End Function

    Private Sub DestroyBuffer(ByVal nHandle As Integer) Implements CallaRo.IOTPicture.DestroyBuffer
        ' Handle 0, the default buffer, cannot be destroyed. Freeing a slot also disposes its
        ' fonts through ClearBuffer.
        If nHandle > 0 Then
            ClearBuffer(nHandle)
            matBuffers(nHandle).bUsed = False
            matBuffers(nHandle).sName = ""
        End If
    End Sub

    Private Sub ClearBuffer(ByVal nHandle As Integer) Implements CallaRo.IOTPicture.ClearBuffer
        Dim nId As Integer
        With matBuffers(nHandle)
            ' Every primitive array is reset to a single empty element and every count and range
            ' to 0, so the next Line or Text starts growing capacity from 0 again.
            .nNumLines = 0
            .nDrawNumLines = 0
            .nDrawStartLine = 0
            .nMaxNumLines = 0
            ReDim .atLines(0)

            .nNumPolyLines = 0
            .nNumPolyLinesColor = 0
            ReDim .atPolyLines(0)
            ReDim .atPolyLinesColors(0)

            ' The Font clones taken by Text and ClipText are disposed before their arrays are
            ' dropped. nNumStrings and nNumText bound the loops, so empty capacity slots are not
            ' touched.
            For nId = 0 To .nNumStrings - 1
                .atStrings(nId).oFont.Dispose()
            Next nId
            .nNumStrings = 0
            .nDrawNumStrings = 0
            .nDrawStartString = 0
            .nMaxNumStrings = 0
            ReDim .atStrings(0)

            .nNumTextures = 0
            ReDim .atTextures(0)

            .nNumPolygons = 0
            ReDim .atPolygons(0)

            .nNumEllipses = 0
            ReDim .atEllipses(0)

            .nNumArcs = 0
            .nDrawStartArc = 0
            .nDrawNumArcs = 0
            ReDim .atArcs(0)

            For nId = 0 To .nNumText - 1
                .atClipText(nId).oFont.Dispose()
            Next nId
            .nNumText = 0
            ReDim .atClipText(0)

            ' A cleared buffer is not painted until DrawBuffer or DrawBufferEx flags it again.
            .bDraw = False
        End With
    End Sub

    Private Sub EnableBuffer(ByVal nHandle As Integer, ByVal bEnable As Boolean, ByVal nScale As Integer) Implements CallaRo.IOTPicture.EnableBuffer
        ' Enabling makes the handle the target for Texture, Polygon, PolyLine, ClipText, the
        ' shapes and buffered Line or Text calls, and sets the buffer's scale; buffer 0 keeps
        ' scale 0. Disabling returns the target to buffer 0, whatever handle is passed.
        If bEnable Then
            mnActiveBuffer = nHandle
            If nHandle > 0 Then
                matBuffers(nHandle).nScale = nScale
            End If
        Else
            mnActiveBuffer = 0
        End If
    End Sub

    Private Sub DrawBuffer(ByVal nHandle As Integer) Implements CallaRo.IOTPicture.DrawBuffer
        ' Marks the whole buffer for painting: lines, strings and arcs get full ranges, and the
        ' kinds without ranges are drawn in full anyway.
        With matBuffers(nHandle)
            .bDraw = True
            .nDrawStartLine = 0
            .nDrawNumLines = .nNumLines
            .nDrawStartString = 0
            .nDrawNumStrings = .nNumStrings
            .nDrawStartArc = 0
            .nDrawNumArcs = .nNumArcs
        End With
    End Sub

    Private Sub DrawBufferEx(ByVal nHandle As Integer, ByVal nDrawStartVertex As Integer, ByVal nDrawNumVertices As Integer, ByVal nDrawStartLine As Integer, ByVal nDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer) Implements CallaRo.IOTPicture.DrawBufferEx
        ' Sets explicit ranges for lines and arcs; strings keep whatever range they already had.
        With matBuffers(nHandle)
            .bDraw = True
            .nDrawStartLine = nDrawStartLine
            .nDrawNumLines = nDrawNumLines
            .nDrawStartArc = nDrawStartArc
            .nDrawNumArcs = nDrawNumArcs

            'Error checking
            If nDrawStartLine < 0 Or nDrawNumLines < 0 Or nDrawStartLine + nDrawNumLines - 1 > .nNumLines - 1 Then
                ' A line range that is negative or runs past nNumLines is replaced by an empty one
                ' rather than trimmed. With 10 lines, start 8 and count 3 end at index 10, which
                ' is past 9, so no lines are drawn.
                .nDrawStartLine = 0
                .nDrawNumLines = 0
            End If
        End With
    End Sub

    Private Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal nX As Integer) Implements CallaRo.IOTPicture.SetCrossHairs
        ' The state is stored for RenderEx to re-send after each render, and the event is also
        ' raised immediately.
        mbCrosshairsVisible = bVisible
        mnCrosshairsX = nX
        RaiseEvent DrawCrosshairs(bVisible, nX, False)
    End Sub

    Private Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nWidth As Integer, ByVal nColor As Integer) Implements CallaRo.IOTPicture.Line
        Dim nBuffer As Integer

        ' Buffered: the line is appended to the active buffer. Immediate: the non-buffered buffer
        ' is emptied first, so it holds only this line, which is painted at the end of the call.
        If mbBufferDrawing Then
            nBuffer = mnActiveBuffer
        Else
            nBuffer = mnNonBufferedBuffer
            ClearBuffer(nBuffer)
        End If

        ' The integer colour has its bytes swapped and its top byte forced to FF, so the colour is
        ' fully opaque whatever alpha the caller passed.
        nColor = ReverseColor(nColor) Or &HFF000000
        Dim oColor As Color = System.Drawing.Color.FromArgb(nColor)

        With matBuffers(nBuffer)
            ' Capacity grows to twice the old size plus 100 (0, 100, 300, 700 and so on), so most
            ' calls append without reallocating.
            If (.nNumLines >= .nMaxNumLines) Then
                .nMaxNumLines = .nMaxNumLines * 2 + 100
                ReDim Preserve .atLines(.nMaxNumLines - 1)
            End If

            .nNumLines += 1
            With .atLines(.nNumLines - 1)
                .fX1 = fX1
                .fY1 = fY1
                .fX2 = fX2
                .fY2 = fY2
                .oColor = oColor
                .nLineStyle = mnLineStyle
                .nLineWidth = nWidth
                .nFlags = nFlags
                ' Lines added in eztAuxDraw mode are later drawn as reversible lines.
                .bXOR = CBool(mnDrawMode = enuPCDDrawMode.eztAuxDraw)
            End With
        End With

        If Not (mbBufferDrawing) Then
            matBuffers(nBuffer).bDraw = True
            ' The immediate line uses the active buffer's scale, so EnableBuffer decides how its
            ' coordinates are converted.
            matBuffers(nBuffer).nScale = matBuffers(mnActiveBuffer).nScale
            matBuffers(nBuffer).nDrawStartLine = 0
            matBuffers(nBuffer).nDrawNumLines = matBuffers(nBuffer).nNumLines
            ' Without a stored Graphics, a temporary one is created from the control and disposed
            ' by Using.
            If moGraphics Is Nothing Then
                Using oGraphics As Graphics = moSurface.CreateGraphics()
                    DrawPrimitiveLines(nBuffer, oGraphics)
                End Using
            Else
                DrawPrimitiveLines(nBuffer, moGraphics)
            End If
        End If
    End Sub

    Private Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nColor As Integer) Implements CallaRo.IOTPicture.LineIntoMargin
        ' Same as Line with a width of 0.
        Line(nFlags, fX1, fY1, fX2, fY2, 0, nColor)
    End Sub

    Private Sub PolyLineWithColors(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByRef anColors() As Integer) Implements CallaRo.IOTPicture.PolyLineWithColors
        Dim nId As Integer
        Dim nPoint As Integer
        ' One point or none is ignored. The entry goes to the active buffer whatever BufferDrawing
        ' says, so it is painted only by a render.
        If nNumPoints <= 1 Then Exit Sub
        matBuffers(mnActiveBuffer).nNumPolyLinesColor += 1
        ReDim Preserve matBuffers(mnActiveBuffer).atPolyLinesColors(matBuffers(mnActiveBuffer).nNumPolyLinesColor - 1)
        nId = matBuffers(mnActiveBuffer).nNumPolyLinesColor - 1
        ReDim matBuffers(mnActiveBuffer).atPolyLinesColors(nId).afX(nNumPoints - 1)
        ReDim matBuffers(mnActiveBuffer).atPolyLinesColors(nId).afY(nNumPoints - 1)
        ReDim matBuffers(mnActiveBuffer).atPolyLinesColors(nId).aoLineColor(nNumPoints - 1)
        matBuffers(mnActiveBuffer).atPolyLinesColors(nId).nNumPoints = nNumPoints
        matBuffers(mnActiveBuffer).atPolyLinesColors(nId).nLineStyle = mnLineStyle
        With matBuffers(mnActiveBuffer).atPolyLinesColors(nId)
            ' Coordinates are copied and each integer colour is converted the same way as in Line;
            ' anColors must have nNumPoints entries.
            For nPoint = 0 To nNumPoints - 1
                .afX(nPoint) = afCoorX(nPoint)
                .afY(nPoint) = afCoorY(nPoint)
                .aoLineColor(nPoint) = System.Drawing.Color.FromArgb(ReverseColor(anColors(nPoint)) Or &HFF000000)
            Next nPoint
        End With
    End Sub

    ''' <summary>
    ''' Serves both IOTPicture.PolyLine and PolyLineIntoMargin. Like PolyLineWithColors, it ignores
    ''' fewer than two points, writes to the active buffer regardless of BufferDrawing, grows the
    ''' array by one per call and copies the points.
    ''' </summary>
    Private Sub PolyLine(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements CallaRo.IOTPicture.PolyLine, CallaRo.IOTPicture.PolyLineIntoMargin
        Dim nId As Integer
        Dim nPoint As Integer
        If nNumPoints <= 1 Then Exit Sub
        matBuffers(mnActiveBuffer).nNumPolyLines += 1
        ReDim Preserve matBuffers(mnActiveBuffer).atPolyLines(matBuffers(mnActiveBuffer).nNumPolyLines - 1)
        nId = matBuffers(mnActiveBuffer).nNumPolyLines - 1
        ReDim matBuffers(mnActiveBuffer).atPolyLines(nId).afX(nNumPoints - 1)
        ReDim matBuffers(mnActiveBuffer).atPolyLines(nId).afY(nNumPoints - 1)
        matBuffers(mnActiveBuffer).atPolyLines(nId).nNumPoints = nNumPoints
        matBuffers(mnActiveBuffer).atPolyLines(nId).oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
        matBuffers(mnActiveBuffer).atPolyLines(nId).nLineStyle = mnLineStyle
        With matBuffers(mnActiveBuffer).atPolyLines(nId)
            For nPoint = 0 To nNumPoints - 1
                .afX(nPoint) = afCoorX(nPoint)
                .afY(nPoint) = afCoorY(nPoint)
            Next nPoint
        End With
    End Sub

    Private Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByVal oFont As Object, ByVal nFormat As enuTextFormat) Implements CallaRo.IOTPicture.Text
        Dim nBuffer As Integer
        ' BufferDrawing chooses the target exactly as in Line; in the immediate case the buffer
        ' keeps only this string.
        If mbBufferDrawing Then
            nBuffer = mnActiveBuffer
        Else
            nBuffer = mnNonBufferedBuffer
            ClearBuffer(nBuffer)
        End If

        With matBuffers(nBuffer)
            ' Capacity grows 0, 5, 15, 35 as the count reaches each limit.
            If .nNumStrings >= .nMaxNumStrings Then
                .nMaxNumStrings = .nMaxNumStrings * 2 + 5
                ReDim Preserve .atStrings(.nMaxNumStrings - 1)
            End If

            .nNumStrings += 1
            With .atStrings(.nNumStrings - 1)
                .sText = sText
                .fX = fX
                .fY = fY
                .fWidth = fWidth
                .fHeight = fHeight
                .nFormat = nFormat
                ' The colour may be Nothing (black), a number (byte-swapped and made opaque like
                ' other integer colours), or a Color used unchanged.
                If oColor Is Nothing Then
                    .oColor = Color.Black
                Else
                    If IsNumeric(oColor) Then
                        .oColor = Color.FromArgb(ReverseColor(CInt(oColor)) Or &HFF000000)
                    Else
                        .oColor = CType(oColor, Color)
                    End If
                End If

                ' The font is cloned so that the buffer owns its copy; ClearBuffer disposes it.
                If oFont Is Nothing Then
                    .oFont = moFont.Clone
                Else
                    .oFont = CType(oFont, Font).Clone()
                End If
            End With

            If Not mbBufferDrawing Then
                ' An immediate string with no Graphics set stays unpainted in the non-buffered
                ' buffer, and the next immediate Line or Text call clears it.
                If moGraphics Is Nothing Then
                    Exit Sub
                End If
                matBuffers(nBuffer).bDraw = True
                matBuffers(nBuffer).nScale = matBuffers(mnActiveBuffer).nScale
                ' The start index is still 0 from ClearBuffer, so the range covers the single
                ' string.
                matBuffers(nBuffer).nDrawNumStrings = matBuffers(nBuffer).nNumStrings
                DrawPrimitiveText(nBuffer, moGraphics)
            End If
        End With
    End Sub

    Private Function TextHeight(ByVal sText As String) As Single Implements CallaRo.IOTPicture.TextHeight
        Return TextHeightEx(sText, moFont)
    End Function

    Private Function TextHeightEx(ByVal sText As String, ByVal vFont As Object) As Single Implements CallaRo.IOTPicture.TextHeightEx
        Dim sf As StringFormat = StringFormat.GenericDefault
        Dim g As Graphics
        Dim f As Font
        Dim fht As Single
        ' Measures on the stored Graphics when one is set; otherwise it uses a temporary Graphics
        ' from the control and disposes it afterwards, leaving the stored one alone.
        If Me.moGraphics IsNot Nothing Then
            g = moGraphics
        Else
            g = moSurface.CreateGraphics()
        End If

        ' Only a Font is accepted; anything else throws ArgumentException.
        If TypeOf (vFont) Is Font Then
            f = CType(vFont, Font)
            ' Returns the height of the string laid out from (0, 0) with the generic default
            ' format, in the Graphics' units.
            fht = g.MeasureString(sText, f, New System.Drawing.PointF(0, 0), sf).Height
        Else
            Throw New ArgumentException("Invalid font type")
        End If

        sf.Dispose()
        If Me.moGraphics IsNot g Then
            g.Dispose()
        End If
        g = Nothing

        Return fht
    End Function

    Private Function TextWidth(ByVal sText As String) As Single Implements CallaRo.IOTPicture.TextWidth
        ' Measures with the default font from Initialize or SetGraphFont.
        Return TextWidthEx(sText, moFont)
    End Function

    Private Function TextWidthEx(ByVal sText As String, ByVal vFont As Object) As Single Implements CallaRo.IOTPicture.TextWidthEx
        Dim sf As StringFormat = StringFormat.GenericDefault
        Dim g As Graphics
        Dim f As Font
        Dim fht As Single
        If Me.moGraphics IsNot Nothing Then
            g = moGraphics
        Else
            g = moSurface.CreateGraphics()
        End If

        If TypeOf (vFont) Is Font Then
            f = CType(vFont, Font)
            ' Same measurement as TextHeightEx, returning the width instead.
            fht = g.MeasureString(sText, f, New System.Drawing.PointF(0, 0), sf).Width
        Else
            Throw New ArgumentException("Invalid font type")
        End If

        sf.Dispose()
        If Me.moGraphics IsNot g Then
            g.Dispose()
        End If
        g = Nothing

        Return fht
    End Function

    Private Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements CallaRo.IOTPicture.ScaleScreenCoordinates
        ' Identity mapping: the inputs come back unchanged in both directions.
        fXAdjusted = fX
        fYAdjusted = fY
    End Sub

    Private Sub SetGraphFont(ByVal oFont As Object) Implements CallaRo.IOTPicture.SetGraphFont
        ' The previous font is disposed before the type check, so a non-Font argument leaves
        ' moFont as Nothing and then throws ArgumentException.
        If moFont IsNot Nothing Then
            moFont.Dispose()
        End If
        If TypeOf oFont Is Drawing.Font Then
            moFont = CType(oFont, Drawing.Font).Clone()
        Else
            moFont = Nothing
            Throw New ArgumentException("Invalid font type")
        End If
    End Sub

    Private Function GetGraphFont() As Object Implements CallaRo.IOTPicture.GetGraphFont
        GetGraphFont = Nothing
    End Function

    Private ReadOnly Property hWnd() As Integer Implements CallaRo.IOTPicture.hWnd
        Get
            ' Reads the control's handle, so it needs a surface set by Initialize.
            Return moSurface.Handle.ToInt32()
        End Get
    End Property

    Public ReadOnly Property Surface() As Windows.Forms.Control
        Get
            Return moSurface
        End Get
    End Property

    Private Property hDC() As Integer Implements CallaRo.IOTPicture.hDC
        Get
            ' No GDI device context is exposed; both accessors throw.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Get)")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Set)")
        End Set
    End Property

    Private Property BufferDrawing() As Boolean Implements CallaRo.IOTPicture.BufferDrawing
        Get
            Return mbBufferDrawing
        End Get
        Set(ByVal bBuffered As Boolean)
            ' Affects only Line and Text; every other primitive is appended to the active buffer.
            mbBufferDrawing = bBuffered
        End Set
    End Property

    Private Property DrawMode() As enuPCDDrawMode Implements CallaRo.IOTPicture.DrawMode
        Get
            Return mnDrawMode
        End Get
        Set(ByVal nMode As enuPCDDrawMode)
            ' Line reads this when a line is added, so a change affects only lines added
            ' afterwards.
            mnDrawMode = nMode
        End Set
    End Property

    Private Property LineStyle() As enuLineStyle Implements CallaRo.IOTPicture.LineStyle
        Get
            Return mnLineStyle
        End Get
        Set(ByVal nStyle As enuLineStyle)
            ' Values outside the range eztLSSolid to eztLSInvisible fall back to solid.
            If nStyle < enuLineStyle.eztLSSolid OrElse nStyle > enuLineStyle.eztLSInvisible Then
                nStyle = enuLineStyle.eztLSSolid
            End If
            mnLineStyle = nStyle
        End Set
    End Property

    Private Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal nTransparentColor As Integer) As Integer Implements CallaRo.IOTPicture.LoadTexture
        Dim nId As Integer
        ' A path that is already loaded, compared case-insensitively, returns its existing handle
        ' without reading the file again.
        For nId = 0 To mnNumTextures - 1
            If StrComp(matTextures(nId).sPath, sPath, vbTextCompare) = 0 Then
                Return nId + TEXTUREHANDLEOFFSET
            End If
        Next nId
        ' The array grows by one before the image loads. If Image.FromFile throws, mnNumTextures
        ' is unchanged and the next load overwrites the slot.
        ReDim Preserve matTextures(mnNumTextures)
        matTextures(mnNumTextures).sPath = sPath
        ' The transparent colour is byte-swapped and its top byte cleared; DrawPrimitiveTextures
        ' uses it as the colour key.
        matTextures(mnNumTextures).oTransparentColor = Color.FromArgb(ReverseColor(nTransparentColor) And &HFFFFFF)
        matTextures(mnNumTextures).nBitmapPixelSize = nBitmapPixelSize
        matTextures(mnNumTextures).oImage = Image.FromFile(sPath)
        mnNumTextures += 1
        ' The first texture gets index 0 and handle 1.
        LoadTexture = mnNumTextures - 1 + TEXTUREHANDLEOFFSET
    End Function

    Private Sub Texture(ByVal nTextureID As Integer, ByVal nColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements CallaRo.IOTPicture.Texture
        With matBuffers(mnActiveBuffer)
            .nNumTextures += 1
            ReDim Preserve .atTextures(.nNumTextures - 1)
            With .atTextures(.nNumTextures - 1)
                ' Handles are turned back into indexes when stored. The texture must already be
                ' loaded, because drawing indexes matTextures directly.
                .nTextureID = nTextureID - TEXTUREHANDLEOFFSET
                .fTU1 = fTU1
                .fTV1 = fTV1
                .fTU2 = fTU2
                .fTV2 = fTV2
                .fOffsetX = fOffsetX
                .fOffsetY = fOffsetY
                .fX = fX
                .fY = fY
            End With
        End With
    End Sub

    Private Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements CallaRo.IOTPicture.Triangle
        ' Fresh three-element arrays are built for each call because Polygon keeps the arrays it
        ' is given.
        Dim afXCoord(2) As Single
        Dim afYCoord(2) As Single
        afXCoord(0) = fX1
        afYCoord(0) = fY1
        afXCoord(1) = fX2
        afYCoord(1) = fY2
        afXCoord(2) = fX3
        afYCoord(2) = fY3
        Polygon(afXCoord, afYCoord, 3, nLineColor, nFillColor)
    End Sub

    Private Sub Polygon(ByRef afXCoord() As Single, ByRef afYCoord() As Single, ByVal nNumPoints As Integer, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements CallaRo.IOTPicture.Polygon
        With matBuffers(mnActiveBuffer)
            .nNumPolygons += 1
            ReDim Preserve .atPolygons(.nNumPolygons - 1)
            With .atPolygons(.nNumPolygons - 1)
                .oLineColor = Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                ' Both colours are converted the same way as in Line and made opaque.
                .oFillColor = Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
                .nNumPoints = nNumPoints
                ' The caller's arrays are kept by reference, not copied, so they must not be
                ' changed before the buffer is painted.
                .afX = afXCoord
                .afY = afYCoord
            End With
        End With
    End Sub

    Private Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOptions As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal nColor As Integer, ByRef oFont As Object) Implements CallaRo.IOTPicture.ClipText
        With matBuffers(mnActiveBuffer)
            .nNumText += 1
            ReDim Preserve .atClipText(.nNumText - 1)
            With .atClipText(.nNumText - 1)
                .fX = fX
                .fY = fY
                .sText = sText
                ' The clip rectangle is built from its edges: left 10, right 50, top 5 and bottom
                ' 25 give (10, 5, 40, 20). These edges are not passed through any scale when
                ' drawn.
                .tClipRect = New RectangleF(fLeft, fTop, fRight - fLeft, fBottom - fTop)
                .oColor = Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
                ' Font handling matches Text: the buffer keeps a clone of the given font or of the
                ' default one.
                If oFont Is Nothing Then
                    .oFont = moFont.Clone
                Else
                    .oFont = CType(oFont, System.Drawing.Font).Clone()
                End If
            End With
        End With

    End Sub

    Private Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer, ByVal fXPixelInUserScale As Single, ByVal fYPixelInUserScale As Single, ByRef nCount As Integer) Implements CallaRo.IOTPicture.Ellipse
        With matBuffers(mnActiveBuffer)
            ' nCount reports one primitive added; the ellipse is stored by its bounding edges.
            nCount = 1
            .nNumEllipses += 1
            ReDim Preserve .atEllipses(.nNumEllipses - 1)
            With .atEllipses(.nNumEllipses - 1)
                .oLineColor = Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .oFillColor = Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
            End With
        End With
    End Sub

    Private Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal nLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements CallaRo.IOTPicture.SineWave
        With matBuffers(mnActiveBuffer)
            ' The wave takes its line style from the argument, whereas Line and Arc use the
            ' current LineStyle.
            nCount = 1
            .nNumSineWaves += 1
            ReDim Preserve .atSineWaves(.nNumSineWaves - 1)
            With .atSineWaves(.nNumSineWaves - 1)
                .oLineColor = Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .nLineStyle = lLyneStyle
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
                .fAmplitude = fAmplitude
                .fFrequency = fFrequency
            End With
        End With
    End Sub

    Private Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fEndingAngle As Single, ByVal nLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements CallaRo.IOTPicture.Arc
        With matBuffers(mnActiveBuffer)
            ' Arcs are painted only within the draw range, so the buffer needs DrawBuffer or
            ' DrawBufferEx after arcs are added.
            nCount = 1
            .nNumArcs += 1
            ReDim Preserve .atArcs(.nNumArcs - 1)
            With .atArcs(.nNumArcs - 1)
                .oLineColor = Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .nLineStyle = mnLineStyle
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
                .fStartingAngle = fStartAngle
                .fEndingAngle = fEndingAngle
            End With
        End With
    End Sub

    Private Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements CallaRo.IOTPicture.DrawSignal
        Dim nScale As Integer
        Dim fDx As Single
        Dim fDy As Single

        ' The marker size comes from the active buffer's scale.
        nScale = matBuffers(mnActiveBuffer).nScale
        If matScales(nScale).bUsed Then
            ' Converts four pixels to user units: with user width 50 and device width 200, fDx = 4
            ' × 1 × 50 / 200 = 1. For a scale from CreateUserDevScaleEx the device height is
            ' negative, so fDy comes out negative too.
            fDx = 4 * mfOnePixelSizeX * matScales(nScale).tUserScale.fWidth / matScales(nScale).tDevScale.fWidth
            fDy = 4 * mfOnePixelSizeY * matScales(nScale).tUserScale.fHeight / matScales(nScale).tDevScale.fHeight
        Else
            ' A scale slot that is not in use leaves the size at four raw units.
            fDx = 4 * mfOnePixelSizeX
            fDy = 4 * mfOnePixelSizeY
        End If

        Select Case nSignal
            Case enuSignals.eztSigNone
            Case enuSignals.eztSigBuyClose
                ' Triangles go through Polygon into the active buffer, and Polygon converts the
                ' literal colours like any integer colour.
                Triangle(fX - fDx, fY + fDy, fX, fY - fDy, fX + fDx, fY + fDy, &HFF000000, &HFF00C000)
            Case enuSignals.eztSigSellShort
                Triangle(fX - fDx, fY - fDy, fX + fDx, fY - fDy, fX, fY + fDy, &HFF000000, &HFF0000FF)
            Case enuSignals.eztSigBuyClose_WHT
                Triangle(fX - fDx, fY + fDy, fX, fY - fDy, fX + fDx, fY + fDy, &HFF00C000, &HFFFFFFFF)
            Case enuSignals.eztSigSellShort_WHT
                Triangle(fX - fDx, fY - fDy, fX + fDx, fY - fDy, fX, fY + fDy, &HFF0000FF, &HFFFFFFFF)
            Case enuSignals.eztSigArrowDot
                ' The dot marker is three quarters of the normal size, drawn as a filled rectangle
                ' and then an outline. Both go through Line, so with BufferDrawing off they paint
                ' immediately.
                fDx = fDx * 3 / 4
                fDy = fDy * 3 / 4
                Line(enuLineFlags.eztlfFilledRectangle, fX - fDx, fY - fDy, fX + fDx, fY + fDy, 0, &HFF808000)
                Line(enuLineFlags.eztlfRectangle, fX - fDx, fY - fDy, fX + fDx, fY + fDy, 0, &HFF000000)
            Case enuSignals.eztSigArrowUp
                ' Draws a stem 2·fDy long through (fX, fY), plus two strokes that start at fX ±
                ' two thirds of fDx on the fY level and meet the stem at fY - fDy.
                Line(enuLineFlags.eztlfClientLine, fX, fY - fDy, fX, fY + fDy, 0, &HFF00C000)
                Line(enuLineFlags.eztlfClientLine, fX - fDx * 2 / 3, fY, fX, fY - fDy, 0, &HFF00C000)
                Line(enuLineFlags.eztlfClientLine, fX + fDx * 2 / 3, fY, fX, fY - fDy, 0, &HFF00C000)
            Case enuSignals.eztSigArrowDown
                ' Mirror of the up arrow: the two strokes meet the stem at fY + fDy.
                Line(enuLineFlags.eztlfClientLine, fX, fY - fDy, fX, fY + fDy, 0, &HFF0000FF)
                Line(enuLineFlags.eztlfClientLine, fX - fDx * 2 / 3, fY, fX, fY + fDy, 0, &HFF0000FF)
                Line(enuLineFlags.eztlfClientLine, fX + fDx * 2 / 3, fY, fX, fY + fDy, 0, &HFF0000FF)
        End Select
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We are not automatically setting the focus but I'm leaving the API for future porting</remarks>
    Private Sub AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements CallaRo.IOTPicture.AsyncSetFocus
        ' Throws on any call; the IOTPicture members that follow throw in the same way, so callers
        ' must not use them with this surface.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.AsyncSetFocus")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We are not automatically setting the backcolor but I'm leaving the API for future porting</remarks>
    Private Property BackColor() As Integer Implements CallaRo.IOTPicture.BackColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Sub CancelGraph(ByVal oGraph As CallaRo.IOTGraph) Implements CallaRo.IOTPicture.CancelGraph
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CancelGraph")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>3D zones are not supported, only DX supports this.</remarks>
    Private Function Create3DIdentityScale() As Integer Implements CallaRo.IOTPicture.Create3DIdentityScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Create3DIdentityScale")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Public Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
        ' Public as well as an interface member, yet it throws like the other members in this
        ' group.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.SetChartAreaUserScaleFrom")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Private Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements CallaRo.IOTPicture.CreateScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CreateScale")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property CurrentX() As Single Implements CallaRo.IOTPicture.CurrentX
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX")
        End Get
        Set(ByVal Value As Single)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property CurrentY() As Single Implements CallaRo.IOTPicture.CurrentY
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY")
        End Get
        Set(ByVal Value As Single)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements CallaRo.IOTPicture.DrawBitmap
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawBitmap")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property DrawScale() As Integer Implements CallaRo.IOTPicture.DrawScale
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property FillColor() As Integer Implements CallaRo.IOTPicture.FillColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property FillStyle() As enuFillStyle Implements CallaRo.IOTPicture.FillStyle
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle")
        End Get
        Set(ByVal Value As enuFillStyle)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property ForeColor() As Integer Implements CallaRo.IOTPicture.ForeColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements CallaRo.IOTPicture.GetDefaultSettings
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetDefaultSettings")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Private Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone Implements CallaRo.IOTPicture.GetPlotArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetPlotArea")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Private Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer Implements CallaRo.IOTPicture.GetScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetScale")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements CallaRo.IOTPicture.GetScaleInfo
        ' Scale data cannot be read back through the interface; matScales is used only by the
        ' drawing code in this class.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetScaleInfo")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale Implements CallaRo.IOTPicture.UserScales
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UserScales")
        End Get
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements CallaRo.IOTPicture.WithinArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.WithinArea")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>MDI feature.  I'm leaving the API for future porting</remarks>
    Private Sub GraphChange(ByRef oGraph As CallaRo.IOTGraph) Implements CallaRo.IOTPicture.GraphChange
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GraphChange")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>MDI feature.  I'm leaving the API for future porting</remarks>
    Private Sub GraphSelChange(ByRef oGraph As CallaRo.IOTGraph) Implements CallaRo.IOTPicture.GraphSelChange
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GraphSelChange")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scades per chart area and I'm leaving the API for future porting</remarks>
    Private ReadOnly Property LeftTBO() As Integer Implements CallaRo.IOTPicture.LeftTBO
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LeftTBO")
        End Get
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property LineWidth() As Short Implements CallaRo.IOTPicture.LineWidth
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth")
        End Get
        Set(ByVal Value As Short)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property MousePointer() As Integer Implements CallaRo.IOTPicture.MousePointer
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements CallaRo.IOTPicture.Palette
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Palette")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Palette")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String Implements CallaRo.IOTPicture.PlotCaption
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption")
        End Get
        Set(ByVal Value As String)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements CallaRo.IOTPicture.PointDevToUser
        ' Conversion between device and user points is not offered here; coordinates are converted
        ' only inside the drawing methods through CScaling.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointDevToUser")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements CallaRo.IOTPicture.PointUserToDev
        ' Throws in the same way as PointDevToUser.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointUserToDev")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean Implements CallaRo.IOTPicture.PointVisible
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointVisible")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property PriceMagnet() As Boolean Implements CallaRo.IOTPicture.PriceMagnet
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet")
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property PriceScalePosition() As enuPriceScalePosition Implements CallaRo.IOTPicture.PriceScalePosition
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition")
        End Get
        Set(ByVal Value As enuPriceScalePosition)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scades per chart area and I'm leaving the API for future porting</remarks>
    Private Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As CallaRo.IOTSystemPlotEx) Implements CallaRo.IOTPicture.RecalcChart
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.RecalcChart")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scades per chart area and I'm leaving the API for future porting</remarks>
    Private Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone) Implements CallaRo.IOTPicture.ReleasePlotArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ReleasePlotArea")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scades per chart area and I'm leaving the API for future porting</remarks>
    Private ReadOnly Property RightTBO() As Integer Implements CallaRo.IOTPicture.RightTBO
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.RightTBO")
        End Get
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Private Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements CallaRo.IOTPicture.SetDefaultSettings
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.SetDefaultSettings")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Property TextAlign() As Integer Implements CallaRo.IOTPicture.TextAlign
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>We have to scales per chart area and I'm leaving the API for future porting</remarks>
    Private Property UseClip() As Boolean Implements CallaRo.IOTPicture.UseClip
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip")
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip")
        End Set
    End Property
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements CallaRo.IOTPicture.VerticalMarker
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.VerticalMarker")
    End Sub
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single Implements CallaRo.IOTPicture.XDevToUser
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.XDevToUser")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single Implements CallaRo.IOTPicture.XUserToDev
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.XUserToDev")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single Implements CallaRo.IOTPicture.YDevToUser
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.YDevToUser")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single Implements CallaRo.IOTPicture.YUserToDev
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.YUserToDev")
    End Function
    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Public Function Clip(ByVal nChartZone As CallaRo.enuPCDChartZone, _
                         ByVal fUserX As Single, ByVal fUserY As Single, _
                         ByVal fDevWidth As Single, ByVal fDevHeight As Single, _
                         ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
        ' Throws, so clipping is available only per string through ClipText.
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Clip")
    End Function

    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private ReadOnly Property OnePixelSizeX() As Single Implements CallaRo.IOTPicture.OnePixelSizeX
        Get
            ' Throws even though mfOnePixelSizeX is kept internally for DrawSignal.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeX")
        End Get
    End Property

    ''' <summary>
    ''' NOT IMPLEMENTED
    ''' </summary>
    ''' <remarks>I'm leaving the API for future porting</remarks>
    Private ReadOnly Property OnePixelSizeY() As Single Implements CallaRo.IOTPicture.OnePixelSizeY
        Get
            ' Throws in the same way as OnePixelSizeX, although mfOnePixelSizeY is likewise kept
            ' for DrawSignal.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeY")
        End Get
    End Property
    

#End Region

End Class
