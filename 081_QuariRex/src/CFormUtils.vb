' Win32 and Windows Forms helpers for window ordering and ownership, a message box forced above
' other windows, pixel measurement of drawn text, and making a button or radio button background
' colour transparent. Each member is shared and independent of the others.
Imports System.Windows.Forms
Imports System.Drawing.Point
Imports System.Drawing

Public Class CFormUtils

    Private Const GWW_HWNDPARENT As Integer = -8

    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Long

    Public Shared Sub BringToFront(ByVal nHandle As IntPtr)
        SetForegroundWindow(nHandle)
    End Sub

    Public Shared Function SetParentWindow(ByVal nParentHandle As Integer, ByVal nChildHandle As Integer) As Integer
        ' Index -8 on SetWindowLong changes the child window's owner rather than its Win32 parent.
        ' The return value is the previous owner handle, and 0 can mean failure.
        SetParentWindow = SetWindowLong(nChildHandle, GWW_HWNDPARENT, nParentHandle)
    End Function

    Public Shared Function TopMostMessageBox(ByVal sMessage As String, ByVal sTitle As String, ByVal nButtons As MessageBoxButtons) As DialogResult
        Dim oMsgBox As Form
        Dim oScreenSize As Rectangle

        oScreenSize = New Rectangle()
        oScreenSize = SystemInformation.VirtualScreen

        ' A 1x1 form with no taskbar entry is shown and made TopMost, then used as the message box
        ' owner so the box opens above other windows. It is disposed once the user answers.
        oMsgBox = New Form()
        oMsgBox.Size = New Size(1, 1)
        oMsgBox.StartPosition = FormStartPosition.Manual
        oMsgBox.Location = New Point(oScreenSize.Bottom + 10, oScreenSize.Right + 10)
        oMsgBox.ShowInTaskbar = False
        oMsgBox.Show()
        oMsgBox.Focus()
        oMsgBox.BringToFront()
        oMsgBox.TopMost = True

        TopMostMessageBox = MessageBox.Show(oMsgBox, sMessage, sTitle, nButtons)
        oMsgBox.Dispose()
    End Function

    Public Shared Function StringWidth(ByVal oGraphics As Graphics, ByVal oFont As Font, ByVal sText As String) As Integer
        Dim oBitmap As Bitmap
        Dim sizeF As SizeF
        Dim oWorkGraphics As Graphics
        Dim nStartWidth As Integer

        oBitmap = New Bitmap(32, 1, oGraphics)

        ' MeasureString includes padding, so the width is refined by drawing. The text plus a "|"
        ' marker is drawn on a 32x1 white bitmap, starting at 32 minus the measured width and
        ' raised half the font height so that row 0 crosses the glyphs.
        sizeF = oGraphics.MeasureString(sText, oFont)

        oWorkGraphics = Graphics.FromImage(oBitmap)
        nStartWidth = CInt(Math.Truncate(sizeF.Width))

        If oWorkGraphics IsNot Nothing Then
            oWorkGraphics.Clear(Color.White)
            oWorkGraphics.DrawString(sText & "|", oFont, Brushes.Black, 32 - nStartWidth, -oFont.Height / 2)

            ' Scanning from the rightmost column leftwards subtracts one per column, up to and
            ' including the first non-white one. Example: a measured width of 50 with the first
            ' dark pixel at x 28 checks 31, 30, 29 and 28 and returns 46; a fully white row
            ' subtracts 32.
            For nLbl As Integer = 31 To 0 Step -1
                nStartWidth -= 1
                If oBitmap.GetPixel(nLbl, 0).R <> 255 Then Exit For
            Next nLbl
        End If

        oBitmap.Dispose()
        oWorkGraphics.Dispose()

        Return nStartWidth
    End Function

    Public Shared Sub MakeTransparent(ByVal oButton As Button, ByVal oTransparency As Color)
        Dim oBitMap As Bitmap

        ' The image is copied into a new Bitmap before the colour is made transparent, and the
        ' copy replaces the control's BackgroundImage.
        oBitMap = New Bitmap(oButton.BackgroundImage)
        oBitMap.MakeTransparent(oTransparency)
        oButton.BackgroundImage = oBitMap
    End Sub

    Public Shared Sub MakeTransparent(ByVal oRadio As RadioButton, ByVal oTransparency As Color)
        Dim oBitMap As Bitmap

        oBitMap = New Bitmap(oRadio.BackgroundImage)
        oBitMap.MakeTransparent(oTransparency)
        oRadio.BackgroundImage = oBitMap
    End Sub

End Class
