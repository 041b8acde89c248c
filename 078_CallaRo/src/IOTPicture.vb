Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTPicture: An object description of a drawning surface which is portable and represents a mutation of the VB PictureBox Control .
''' </summary>
''' <remarks></remarks>
<Guid("FF919AA8-BCE1-4928-94C9-28DC8450C666")>
Public Interface IOTPicture
    ''' <summary>
    ''' Colors are Integer values throughout this interface, and nFlags is a Short.
    ''' </summary>
    Overloads Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lWidth As Integer, ByVal lColor As Integer)
    Overloads Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
    ''' <summary>
    ''' lNumPoints says how many entries of the two ByRef coordinate arrays to draw.
    ''' </summary>
    Overloads Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
    Overloads Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
    ''' <summary>
    ''' Color and Font are typed Object, as is the font in the Ex measuring functions.
    ''' </summary>
    Overloads Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat)
    Overloads Function TextWidth(ByVal sText As String) As Single
    Overloads Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single
    Overloads Function TextHeight(ByVal sText As String) As Single
    Overloads Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single
    Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single)
    Overloads Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object)

    'Grapic Transformation
    'Dev referes to the physical surface which is a picturebox in VB, user referes to the logical surface which is the domain
    'devices coordinates are always in pixels, while domain coordinates can be anything like date/price values.
    Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single
    ''' <summary>
    ''' nScale in these transforms is a scale handle, as returned by CreateScale or GetScale.
    ''' </summary>
    Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single
    Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single
    Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single
    ''' <summary>
    ''' The converted point comes back in the ByRef pair, with the Boolean as the call's result.
    ''' bPriceMagnet is a per-call choice, separate from the PriceMagnet property.
    ''' </summary>
    Overloads Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
    Overloads Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
    Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean 'It's our way to clip a line when using hardware antialisass which does not honor clip rectangle.

    Sub Refresh()

    'Graph zones Management, application dynamically add scales to the to perform coordinate transformation 
    'The scales are arranged as a stack, stack discipline is used to perform the scale operations:create, get, destroy
    'Zones contains multiple scale, application change to a scale each time a new transformation is required
    'A scale manipulation function changes the active scale.
    Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer
    Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean
    ''' <summary>
    ''' Takes a handle from CreateScale. Under the stack discipline above, scales are released in
    ''' reverse order of creation.
    ''' </summary>
    Sub DestroyScale(ByVal nScale As Integer)
    ''' <summary>
    ''' bUserScale chooses whether origin and size are reported in user or device terms.
    ''' </summary>
    Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single)
    Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer
    Sub GraphChange(ByRef oGraph As IOTGraph)   'Graph object use this method to signal to the picture that its status has changed since the last draw operation 
    Sub GraphSelChange(ByRef oGraph As IOTGraph)   'Graph object use this method to signal to the picture that its selection status has changed 
    Sub CancelGraph(ByVal oGraph As IOTGraph)    'Graph object use this method to ask to be deleted, the surface will call the graph's Terminate Method
    ''' <summary>
    ''' Settings are passed ByRef as Object and keyed by graph type.
    ''' </summary>
    Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
    Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean

    'Extended drawing capability
    Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    ''' <summary>
    ''' Ellipse, SineWave and Arc take the size of one pixel in user units for each axis. nCount is
    ''' ByRef, so the call can change it.
    ''' </summary>
    Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
    Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
    Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)

    ''' <summary>
    ''' A zone obtained here is handed back with ReleasePlotArea.
    ''' </summary>
    Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone
    Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone)

    ''' <summary>
    ''' anArrColors is ByRef and holds Integer colors alongside the points.
    ''' </summary>
    Overloads Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByRef anArrColors() As Integer)

    Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
    Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object)
    Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean

    Property PriceScalePosition As enuPriceScalePosition
    ''' <summary>
    ''' Because this is the Default property, picture(zone) reads or sets the caption of that zone.
    ''' </summary>
    Default Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String

    'Curet position: used by drawing graphs, Design includes Auto-advancing.
    Property CurrentX As Single
    Property CurrentY As Single

    Property DrawMode As enuPCDDrawMode
    Property LineStyle As enuLineStyle
    Property LineWidth As Short
    Property TextAlign As Integer
    Property FillColor As Integer
    Property FillStyle As enuFillStyle
    Property BackColor As Integer   'Plotting control background color(default)
    Property ForeColor As Integer   'Plotting control forground color(default)
    ''' <summary>
    ''' Handles are held as Integer, 32 bits wide.
    ''' </summary>
    Property hDC As Integer     'Device Context
    ReadOnly Property hWnd As Integer    'Window's handle
    Property DrawScale As Integer   'Specify the drawing scale
    Function GetGraphFont() As Object
    Sub SetGraphFont(ByVal oFont As Object)
    Property MousePointer As Integer
    ''' <summary>
    ''' Palette is indexed by enuPCDPalette.
    ''' </summary>
    Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer

    Property PriceMagnet() As Boolean
    Property UseClip As Boolean

    ReadOnly Property LeftTBO As Integer
    ReadOnly Property RightTBO As Integer

    'v3
    Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer
    Sub Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
    ''' <summary>
    ''' Returns a buffer handle that DestroyBuffer, EnableBuffer, ClearBuffer, DrawBuffer and
    ''' DrawBufferEx take back.
    ''' </summary>
    Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer
    Sub DestroyBuffer(ByVal lHandle As Integer)
    Sub EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer)
    Sub ClearBuffer(ByVal lHandle As Integer)
    Sub DrawBuffer(ByVal lHandle As Integer)
    ''' <summary>
    ''' Each primitive kind (vertices, lines and arcs) is chosen by a start index and a count.
    ''' </summary>
    Overloads Sub DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer)

    ''' <summary>
    ''' Maps a device rectangle to a user rectangle and returns an Integer scale handle. The Ex form
    ''' adds bLog.
    ''' </summary>
    Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
    Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
    Overloads Function Create3DIdentityScale() As Integer

    Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean

    ''' <summary>
    ''' UserScales is indexed by the same scale handle.
    ''' </summary>
    ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale

    ''' <summary>
    ''' bConvertToMonitorCoordinates picks the direction, and the result comes back in the ByRef
    ''' pair.
    ''' </summary>
    Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single)

    'Provide a way to set focus on the chart after a click on the tab in frmFocusList
    Sub AsyncSetFocus(ByVal lWndLostFocus As Integer)

    'Portfolio Simulations charts can change their cross hair bar
    Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer)

    'Provide a way to disable/reenable buffer use during long frame,
    '- To disable use buffer invalidation pattern (destroy allocate)
    '- This property is used when the property buffers are enabled
    '- Set on false, vertex processing is ouput directly to the screen
    '- Set on true, vertex processing is output to the current buffer
    '- To output content of a buffer to the screen use DrawBuffer 
    Property BufferDrawing As Boolean

    'provide an abstraction over the new two stage processing phase sensitivity, it''be also use to resolve cases where OTChild's mess with the chart recalculation process 
    Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx)
    ReadOnly Property API As Boolean
    ReadOnly Property OnePixelSizeX As Single
    ReadOnly Property OnePixelSizeY As Single

End Interface
