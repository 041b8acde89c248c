' A user control wraps an owner-drawn list box whose items are private row objects, each holding a
' kind, text columns, a font and a color. The public Add overloads build these rows, and each one
' gets a font that was cloned or newly created, so the row owns the font it later disposes. The
' list box's MeasureItem and DrawItem events look up the row at the event index and pass it the
' control's margins, the list box width and the shared column widths, so each row sets its own
' height and does its own painting. Clear disposes the rows, and ToString joins their text.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

<Guid("0C84C11C-E6AB-4F00-B733-EA145D84E141")> _
Partial Public Class ctlListBoxOwnerDrawn
    Implements CallaRo.IOTListBoxOwnerDrawn

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Rows are removed from index 0 until the list is empty, and each one is disposed after
    ''' removal so its font is released. Items.Clear would drop the rows without disposing them. The
    ''' Begin/EndUpdate pair stops the list from repainting after every removal.
    ''' </summary>
    Public Sub Clear() Implements CallaRo.IOTListBoxOwnerDrawn.Clear
        Dim pListBoxOwnerDrawn As CListBoxOwnerDrawn

        Me.lstOwnerDrawn.BeginUpdate()
        While Me.lstOwnerDrawn.Items.Count > 0
            pListBoxOwnerDrawn = CType(Me.lstOwnerDrawn.Items.Item(0), CListBoxOwnerDrawn)
            Me.lstOwnerDrawn.Items.RemoveAt(0)
            pListBoxOwnerDrawn.Dispose()
        End While
        Me.lstOwnerDrawn.EndUpdate()
    End Sub
    ''' <summary>
    ''' Callers that add many rows can bracket the Add calls with BeginUpdate and EndUpdate.
    ''' </summary>
    Public Sub BeginUpdate() Implements CallaRo.IOTListBoxOwnerDrawn.BeginUpdate
        lstOwnerDrawn.BeginUpdate()
    End Sub
    Public Sub EndUpdate() Implements CallaRo.IOTListBoxOwnerDrawn.EndUpdate
        lstOwnerDrawn.EndUpdate()
    End Sub
    ''' <summary>
    ''' This creates a separator row with no text. Its constructor accepts only HeaderLine, CutLine
    ''' and UnderLine and throws ArgumentException for any other kind, including Data. Its color
    ''' stays at the default black.
    ''' </summary>
    Public Overloads Sub Add(ByVal nType As CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(nType, CType(Me.Font.Clone, Font)))
    End Sub
    ''' <summary>
    ''' This creates a single-column Data row that uses a clone of the control font and the
    ''' control's fore color.
    ''' </summary>
    Overloads Sub Add(ByVal sText As String) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data, CType(Me.Font.Clone, Font), Me.ForeColor, New String() {sText}))
    End Sub
    Overloads Sub Add(ByVal sText1 As String, ByVal sText2 As String) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data, CType(Me.Font.Clone, Font), Me.ForeColor, New String() {sText1, sText2}))
    End Sub
    ''' <summary>
    ''' New Font(Me.Font, style) keeps the family and size of the control font and changes only the
    ''' style.
    ''' </summary>
    Overloads Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As System.Drawing.Color) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data, New Font(Me.Font, nFontStyle), oColor, New String() {sText1, sText2}))
    End Sub
    ''' <summary>
    ''' The font family comes from the control, while the size and style come from the caller.
    ''' </summary>
    Overloads Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As System.Drawing.Color) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data, New Font(Me.Font.FontFamily, fFontSize, nFontStyle), oColor, New String() {sText1, sText2}))
    End Sub
    ''' <summary>
    ''' The caller's font is cloned, so the caller keeps ownership of its own instance.
    ''' </summary>
    Overloads Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As System.Drawing.Font, ByVal oColor As System.Drawing.Color) Implements CallaRo.IOTListBoxOwnerDrawn.Add
        Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data, CType(oFont.Clone, Font), oColor, New String() {sText1, sText2}))
    End Sub

    Private Class CListBoxOwnerDrawn
        Implements IDisposable

        Private mnType As CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn
        Private masText() As String
        Private moFont As Font
        ''' <summary>
        ''' Black is the color used when the type-only constructor is called, which means underline
        ''' rows are always drawn in black.
        ''' </summary>
        Private moColor As Color = Color.Black

        ''' <summary>
        ''' Setting moFont to Nothing makes a second Dispose call do nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not moFont Is Nothing Then
                moFont.Dispose()
            End If
            moFont = Nothing
        End Sub
        Public Sub New(ByVal nType As CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn, ByVal oFont As Font)
            Select Case nType
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.HeaderLine, CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.CutLine, CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.UnderLine
                Case Else
                    Throw New ArgumentException("Constructor not supported for type (" & nType & ")!")
            End Select

            moFont = oFont

            mnType = nType
        End Sub
        ''' <summary>
        ''' There is no type check here. A Data row needs a non-null masText, because Draw and
        ''' ToString both index into it.
        ''' </summary>
        Public Sub New(ByVal nType As CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn, ByVal oFont As Font, ByVal oColor As Color, ByVal asText() As String)
            mnType = nType
            moFont = oFont
            moColor = oColor
            masText = asText
        End Sub
        Public Sub Draw(ByVal e As System.Windows.Forms.DrawItemEventArgs, ByVal nLeftMargin As Integer, ByVal nRightMargin As Integer, ByVal nControlWidth As Integer, ByVal anColumnWidth() As Integer)
            Dim oBrush As Brush
            Dim oPen As Pen
            Dim oLocation As RectangleF

            Select Case mnType
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data
                    oBrush = New SolidBrush(moColor)

                    Dim nColumn As Integer
                    Dim nColumns As Integer
                    ' Without column widths, one column is drawn that fills the row between the
                    ' margins. With widths, one column is drawn per width entry, so a row needs at
                    ' least that many texts or masText(nColumn) throws. Texts beyond the width
                    ' count are not drawn.
                    If anColumnWidth Is Nothing OrElse anColumnWidth.Length <= 0 Then
                        nColumns = 1
                    Else
                        nColumns = anColumnWidth.Length
                    End If
                    ' Columns are laid out left to right. For example, with a left margin of 6,
                    ' bounds X of 0 and widths {100, 50}, the first text starts at x=6 with width
                    ' 100 and the second at x=106 with width 50.
                    oLocation.Location = New PointF(e.Bounds.X + nLeftMargin, e.Bounds.Top)
                    For nColumn = 0 To nColumns - 1
                        If anColumnWidth Is Nothing OrElse anColumnWidth.Length <= 0 Then
                            oLocation.Size = New SizeF(e.Bounds.Width - nLeftMargin - nRightMargin, e.Bounds.Height)
                        Else
                            oLocation.Size = New SizeF(anColumnWidth(nColumn), e.Bounds.Height)
                        End If
                        e.Graphics.DrawString(masText(nColumn), moFont, oBrush, oLocation)
                        oLocation.Location = New PointF(oLocation.Location.X + oLocation.Size.Width, oLocation.Location.Y)
                    Next nColumn
                    oBrush.Dispose()
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.UnderLine
                    oPen = New Pen(moColor)
                    ' The line is drawn along the top edge of the item. It ends at the list box
                    ' width minus the right margin, not at the item bounds.
                    e.Graphics.DrawLine(oPen, nLeftMargin + e.Bounds.Left, e.Bounds.Top, nControlWidth - nRightMargin, e.Bounds.Top)
                    oPen.Dispose()
                ' CutLine and HeaderLine paint nothing and only take up the height that
                ' MeasureItem gives them.
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.CutLine
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.HeaderLine
            End Select
        End Sub
        ''' <summary>
        ''' Heights are based on the measured height of a sample string that includes a descender.
        ''' For a measured height of 16, Data and CutLine rows are 16 high, HeaderLine rows 8 and
        ''' UnderLine rows 4.
        ''' </summary>
        Public Sub MeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
            Select Case mnType
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data
                    e.ItemHeight = CInt(e.Graphics.MeasureString("Testq", moFont).Height)
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.UnderLine
                    e.ItemHeight = CInt(e.Graphics.MeasureString("Testq", moFont).Height / 4)
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.CutLine
                    e.ItemHeight = CInt(e.Graphics.MeasureString("Testq", moFont).Height)
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.HeaderLine
                    e.ItemHeight = CInt(e.Graphics.MeasureString("Testq", moFont).Height / 2)
            End Select
        End Sub
        ''' <summary>
        ''' For Data rows, the columns are joined with the delimiter placed between them only, so
        ''' "A" and "B" with ", " give "A, B". The fallback return covers enum values that none of
        ''' the cases handle.
        ''' </summary>
        Public Overloads Function ToString(ByVal sDelimiter As String) As String
            Dim sString As String = ""
            Select Case mnType
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.Data
                    Dim nColumn As Integer
                    For nColumn = 0 To masText.Length - 1
                        sString &= masText(nColumn)
                        If nColumn < masText.Length - 1 Then
                            sString &= sDelimiter
                        End If
                    Next nColumn
                    Return sString
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.UnderLine
                    Return "_______________"
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.CutLine
                    Return ""
                Case CallaRo.IOTListBoxOwnerDrawn.enuOwnerDrawn.HeaderLine
                    Return ""
            End Select
            Return "Unknown type(" & mnType & ")"
        End Function
    End Class

    ''' <summary>
    ''' The margins are in pixels and default to 6. The setters only store the value, which takes
    ''' effect the next time items are drawn.
    ''' </summary>
    Private mnLeftMargin As Integer = 6
    Public Property LeftMargin() As Integer Implements CallaRo.IOTListBoxOwnerDrawn.LeftMargin
        Get
            Return mnLeftMargin
        End Get
        Set(ByVal Value As Integer)
            mnLeftMargin = Value
        End Set
    End Property
    Private mnRightmargin As Integer = 6
    Public Property RightMargin() As Integer Implements CallaRo.IOTListBoxOwnerDrawn.RightMargin
        Get
            Return mnRightmargin
        End Get
        Set(ByVal Value As Integer)
            mnRightmargin = Value
        End Set
    End Property
    ''' <summary>
    ''' One width array is shared by all rows and stays Nothing until a width is set. Setting index
    ''' 2 first grows the array to length 3, leaving indexes 0 and 1 at zero width. Reading an index
    ''' that was never set throws.
    ''' </summary>
    Private manColumnWidth() As Integer
    Default Public Property ColumnWidth(ByVal nColumn As Integer) As Integer Implements CallaRo.IOTListBoxOwnerDrawn.ColumnWidth
        Get
            Return manColumnWidth(nColumn)
        End Get
        Set(ByVal Value As Integer)
            If manColumnWidth Is Nothing OrElse manColumnWidth.Length <= nColumn Then
                ReDim Preserve manColumnWidth(nColumn)
            End If
            manColumnWidth(nColumn) = Value
        End Set
    End Property

    ''' <summary>
    ''' The override is an intentional no-op because the control has nothing to translate.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
    End Sub

    ''' <summary>
    ''' The default delimiter between columns is ", ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ToString(", ")
    End Function
    ''' <summary>
    ''' Each row's text is followed by vbCrLf, including the last row. An empty list returns "".
    ''' </summary>
    Public Overloads Function ToString(ByVal sDelimiter As String) As String
        Dim oOWD As CListBoxOwnerDrawn
        Dim sString As String = ""

        For Each oOWD In lstOwnerDrawn.Items
            sString &= oOWD.ToString(sDelimiter) & vbCrLf
        Next

        Return sString
    End Function

    ''' <summary>
    ''' DrawItem can report an index outside the items, such as -1, so those events are ignored.
    ''' </summary>
    Private Sub lstOwnerDrawn_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstOwnerDrawn.DrawItem
        If e.Index < 0 OrElse e.Index >= lstOwnerDrawn.Items.Count Then
            Exit Sub
        End If
        Dim pListBoxOwnerDrawn As CListBoxOwnerDrawn
        pListBoxOwnerDrawn = CType(lstOwnerDrawn.Items.Item(e.Index), CListBoxOwnerDrawn)
        pListBoxOwnerDrawn.Draw(e, mnLeftMargin, mnRightmargin, lstOwnerDrawn.Width, manColumnWidth)
    End Sub
    ''' <summary>
    ''' Each row sets its own height here, which works because the list box asks for every item's
    ''' height separately.
    ''' </summary>
    Private Sub lstOwnerDrawn_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles lstOwnerDrawn.MeasureItem
        If e.Index < 0 OrElse e.Index >= lstOwnerDrawn.Items.Count Then
            Exit Sub
        End If
        Dim pListBoxOwnerDrawn As CListBoxOwnerDrawn
        pListBoxOwnerDrawn = CType(lstOwnerDrawn.Items.Item(e.Index), CListBoxOwnerDrawn)
        pListBoxOwnerDrawn.MeasureItem(e)
    End Sub
End Class
