' Contract for one drawable chart object. Initialize binds it to an IOTPicture surface, an
' IOTGraphManager and an IOTDP data source, and Terminate releases it. Draw renders a record range
' into a rectangle given by origin and size. The mouse, double-click and delete handlers receive
' the same kind of rectangle, so a graph can hit-test against the geometry it drew. Each input
' handler answers with a Boolean. Settings, tag and property values travel as untyped Object.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("A1467161-B146-4EF2-9260-C639F1639D11")>
Public Interface IOTGraph
    Overloads Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)
    Sub Terminate()

    ''' <summary>
    ''' Ori_X, Ori_Y, Width and Height give the target rectangle on the picture, and nStartRec to
    ''' nEndRec bound the records of the data object that are drawn.
    ''' </summary>
    Overloads Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    ''' <summary>
    ''' The button and shift-key masks and the point fX, fY come with the same four rectangle values
    ''' Draw takes. MouseScroll below receives only the origin, not Width and Height.
    ''' </summary>
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    Function DoSettings(ByVal oParent As Object) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' Takes a data object, a date range dMinX to dMaxX and two points, and answers with a Boolean.
    ''' </summary>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    ReadOnly Property Type() As enuGraphType
    Property GraphScale As Integer
    ReadOnly Property Dirty() As Boolean
    Property Selected As Boolean
    Property HiddenEx As Boolean
    Property DataObject As IOTDP
    ReadOnly Property PictureObject() As IOTPicture

    Function GetSettings() As Object
    Sub SetSettings(ByVal oValue As Object)
    ReadOnly Property IsEmpty() As Boolean
    Function GetTag() As Object
    Sub SetTag(ByVal oValue As Object)
    ReadOnly Property Name As String

    Overloads Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface
