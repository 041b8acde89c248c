' Drawing modes numbered 1 to 16 by implicit increment, from Black at 1 to White at 16, plus
' eztAuxDraw at 17 and two aliases.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("A932A636-355D-4BB5-8A3F-3E9627412780")> _
Public Enum enuPCDDrawMode
    enuDrawBlack = 1
    enuDrawNotMergePen
    enuDrawMaskNotPen
    enuDrawNotCopyPen
    enuDrawMaskPenNot
    enuDrawNot
    enuDrawXorPen
    enuDrawNotMaskPen
    enuDrawMaskPen
    enuDrawNotXorPen
    ''' <summary>
    ''' The explicit 11 equals the value that would follow NotXorPen at 10, so the numbering stays
    ''' unbroken.
    ''' </summary>
    enuDrawNop = 11
    enuDrawMergeNotPen
    enuDrawCopyPen
    enuDrawMergePenNot
    enuDrawMergePen
    enuDrawWhite
    eztAuxDraw = 17
    enuCopyPen = enuDrawCopyPen
    enuNotXORPen = enuDrawNotXorPen
End Enum
