' Declares a COM-identified contract for a window's handle, outer position and size, inner scale
' area, state, id and lifecycle. Implementers report geometry as Integer values and take new
' bounds through MoveIt in a single call.
Option Strict Off
Option Explicit On

'==============================================================================
' File:   IWindowInfo.vb
' Module: WindowInfo
'
' Description: This interface provides some basic window information.
'==============================================================================
<System.Runtime.InteropServices.Guid("751DF231-348C-4091-9524-BF94B8CCE4FA")>
Public Interface IWindowInfo

Overloads ReadOnly Property Handle() As Integer
Overloads ReadOnly Property Left() As Integer
Overloads ReadOnly Property Top() As Integer
Overloads ReadOnly Property Width() As Integer
Overloads ReadOnly Property Height() As Integer

ReadOnly Property ScaleLeft() As Integer
ReadOnly Property ScaleTop() As Integer
ReadOnly Property ScaleWidth() As Integer
ReadOnly Property ScaleHeight() As Integer

''' <summary>
''' Takes all four bounds together, so a caller changing only one must pass the current Left, Top,
''' Width and Height for the other three.
''' </summary>
Sub MoveIt(ByVal nLeft As Integer, _
            ByVal nTop As Integer, _
            ByVal nWidth As Integer, _
            ByVal nHeight As Integer)

Sub Refresh()
Sub Close()

Property WindowState() As Short
Property WindowID() As Short
ReadOnly Property IsFormClosed() As Boolean
End Interface
