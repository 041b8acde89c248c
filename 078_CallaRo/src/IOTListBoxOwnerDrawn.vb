' Contract for an owner-drawn list box. Clear empties it, and BeginUpdate and EndUpdate bracket a
' batch of Add calls. The Add overloads take a row kind, or one or two texts with an optional font
' style, size, font or color. Margins and indexed column widths are read and set as Integers.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6E03F3B9-8647-4B9D-990C-F297AEBD8985")>
Public Interface IOTListBoxOwnerDrawn
    ''' <summary>
    ''' CutLine, HeaderLine and UnderLine all equal enuLine (1), and Data equals enuText (0).
    ''' Add(UnderLine) therefore passes exactly the same value as Add(enuLine).
    ''' </summary>
    <Guid("BA34E14E-619D-4EBE-91CD-416E2A337057")>
    Enum enuOwnerDrawn
        enuText
        enuLine
        enuEmpty
        enuEmptyHalf
        CutLine = enuLine
        Data = enuText
        HeaderLine = enuLine
        UnderLine = enuLine
    End Enum

    Sub Clear()
    Sub BeginUpdate()
    Sub EndUpdate()

    Sub Add(ByVal nType As enuOwnerDrawn)
    Sub Add(ByVal sText As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As Drawing.Font, ByVal oColor As Drawing.Color)
    Property LeftMargin() As Integer
    Property RightMargin() As Integer
    Default Property ColumnWidth(ByVal nColumn As Integer) As Integer
End Interface
