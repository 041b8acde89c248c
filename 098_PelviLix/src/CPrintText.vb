Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Printing

Public Class CPrintText

    'Font name used for the whole form
    Const FONTNAME As String = "Courier New"
    'Font size used for the whole form
    Const FONTSIZE As Single = 9

    'Name to be displayed as part of the footer
    Protected msProductName As String = String.Empty
    'String to be printed as left part of the header
    Protected msTitleLeft As String
    'String to be printed as right part of the header
    Protected msTitleRight As String
    'Text to be printed as the date in the footer
    Protected mdDate As DateTime
    'Array containing the text pages
    Protected masLines() As String
    'Last line of text printed
    Protected mnLine As Integer
    'Printed page number
    Protected mnPageNumber As Integer

    Public Sub Print(ByVal sTitleLeft As String, ByVal sTitleRight As String, ByVal sText As String)
        Dim oPS As New Printing.PageSettings

        'Set the default page margin to 75 (about 2 cm) to prevent certain printer type from clipping in the margins
        With oPS.Margins
            .Left = 75
            .Right = 75
            .Top = 75
            .Bottom = 75
        End With
        Print(sTitleLeft, sTitleRight, sText, oPS)
    End Sub

    Public Sub Print(ByVal sTitleLeft As String, ByVal sTitleRight As String, ByVal sText As String, ByVal oPageSettings As PageSettings)

        Dim oDlg As PrintDialog = New PrintDialog
        Dim oPrintDoc As New Printing.PrintDocument
        Dim sDocName As String

        msTitleLeft = sTitleLeft.Trim
        msTitleRight = sTitleRight.Trim

        sDocName = sTitleLeft
        oPrintDoc.DocumentName = sDocName

        'Keep reference to the current page settings
        oPrintDoc.DefaultPageSettings = oPageSettings

        oDlg.Document = oPrintDoc 'Print Dialog print it's own control

        Try
        If oDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            masLines = Split(sText, ControlChars.CrLf)
            mnPageNumber = 1
            mnLine = 0
            mdDate = Now()
            AddHandler oPrintDoc.PrintPage, New PrintPageEventHandler(AddressOf PrintPageHandler)
            Try
                oPrintDoc.Print()
            Finally
                RemoveHandler oPrintDoc.PrintPage, New PrintPageEventHandler(AddressOf PrintPageHandler)
            End Try
        End If
        Finally
            oDlg.Dispose()
            oPrintDoc.Dispose()
        End Try
    End Sub

    Private Sub PrintPageHandler(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim fX, fY As Single
        'Initialize coordinates
        fX = e.MarginBounds.Left
        fY = e.MarginBounds.Top

        PrintHeader(fX, fY, e)
        PrintBody(fX, fY, e)
        PrintFooter(fX, fY, e)
    End Sub

    Public Property ProductName() As String
        Get
            If msProductName.Length = 0 Then msProductName = System.Windows.Forms.Application.ProductName
            Return msProductName
        End Get
        Set(ByVal Value As String)
            msProductName = Value
        End Set
    End Property

    Protected Overridable Sub PrintHeader(ByVal fX As Single, ByRef fY As Single, ByVal e As Printing.PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim oFont As New Font(FONTNAME, FONTSIZE, FontStyle.Bold)
        Dim fScope As Single

        'Print the title
        g.DrawString(msTitleLeft, oFont, Brushes.Black, fX, fY)
        If msTitleRight.Length > 0 Then
            fScope = e.MarginBounds.Right - g.MeasureString(msTitleRight, oFont).Width
            g.DrawString(msTitleRight, oFont, Brushes.Black, fScope, fY)
        End If
        fY += g.MeasureString(msTitleLeft, oFont).Height

        'Print a line
        g.DrawLine(Pens.Black, e.MarginBounds.Left, fY, e.MarginBounds.Right, fY)
        fY += g.MeasureString(msTitleLeft, oFont).Height
        oFont.Dispose()
    End Sub

    Protected Overridable Sub PrintBody(ByVal fX As Single, ByRef fY As Single, ByVal e As Printing.PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim oFont As New Font(FONTNAME, FONTSIZE)

        Dim oSize As SizeF = New SizeF(e.MarginBounds.Width, e.MarginBounds.Height)
        Dim oRect As New RectangleF

        Dim fSizeOfALine As Single = g.MeasureString("Dummy_pPqQW", oFont).Height 'Get standard height
        Dim fHeight As Single
        Dim fTop As Single = fY

        'Print the body
        While mnLine < masLines.Length AndAlso fY + fSizeOfALine < e.MarginBounds.Bottom - (fSizeOfALine * 2)
            'Get the line height (the font might change)
            fHeight = g.MeasureString(masLines(mnLine), oFont, oSize).Height
            'Is the line going to fit in the available height?
            If fY + fHeight <= e.MarginBounds.Bottom - (fSizeOfALine * 2) OrElse fY = fTop Then
                oRect.X = fX
                oRect.Y = fY
                oRect.Width = e.MarginBounds.Width
                oRect.Height = e.MarginBounds.Bottom - ((fSizeOfALine * 2)) - fY
                g.DrawString(masLines(mnLine), oFont, Brushes.Black, oRect)
                'Next line
                mnLine += 1
            End If

            If fHeight > 0 Then
                fY += fHeight
            Else
                fY += fSizeOfALine
            End If
        End While

        e.HasMorePages = mnLine < masLines.Length
        oFont.Dispose()
    End Sub

    Protected Overridable Sub PrintFooter(ByVal fX As Single, ByRef fY As Single, ByVal e As Printing.PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim oFont As New Font(FONTNAME, FONTSIZE, FontStyle.Bold)
        Dim fScope As Single
        Dim fSizeOfALine As Single = g.MeasureString("Page " & mnPageNumber, oFont).Height 'Get standard height
        Dim sStr As String

        'Set new Y coordinate
        fY = e.MarginBounds.Bottom - (fSizeOfALine * 1.1F)
        'Print a line
        g.DrawLine(Pens.Black, e.MarginBounds.Left, fY, e.MarginBounds.Right, fY)
        'Set new Y coordinate
        fY = e.MarginBounds.Bottom - fSizeOfALine

        'Left text
        g.DrawString("Page " & (mnPageNumber), oFont, Brushes.Black, fX, fY)

        'Center text
        fScope = e.MarginBounds.Left + (e.MarginBounds.Width - g.MeasureString(ProductName, oFont).Width) / 2
        g.DrawString(ProductName, oFont, Brushes.Black, fScope, fY)

        'Right text
        sStr = mdDate.ToString
        fScope = e.MarginBounds.Right - g.MeasureString(sStr, oFont).Width
        g.DrawString(sStr, oFont, Brushes.Black, fScope, fY)

        mnPageNumber += 1
        oFont.Dispose()

    End Sub


End Class
