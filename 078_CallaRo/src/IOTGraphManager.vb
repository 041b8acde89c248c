' Contract for the owner of the graphs on one IOTPicture. Graphs join a chart zone through
' AddGraph and leave through DeleteGraph, and system plots are built from a data object, a
' periodicity and a compression. Mouse and key input arrives as plain surface points, without the
' rectangle that IOTGraph's handlers receive.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("C62B6834-7318-4009-8D21-022C1E263B62")>
Public Interface IOTGraphManager

    Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)
    ''' <summary>
    ''' oGraph is ByRef and typed Object, so the callee can change or clear the caller's variable.
    ''' </summary>
    Sub DeleteGraph(ByRef oGraph As Object)
    Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)

    ReadOnly Property SelectedGraph As IOTGraph
    ReadOnly Property OTPicture As IOTPicture

    Property GraphMode As enuPCDGraphMode

    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean

End Interface
