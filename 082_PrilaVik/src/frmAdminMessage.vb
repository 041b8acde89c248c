' Shows a rich-text message in a modal dialog that closes itself after 30 seconds, counting down
' the seconds left in a label kept at the bottom-right corner.
Option Strict Off
Option Explicit On

Public Class frmAdminMessage
	
    Private mnTimeoutNumSec As Short '// end the form after this time
    Private mfTimer As Double       '// time that form was loaded

	
	Public Sub DisplayMessage(ByVal sCaption As String, ByVal sMsg As String)

		Text = sCaption
		txtMessage.Rtf = sMsg
		ShowDialog()
		
	End Sub
	
	

    Private Sub frmAdminMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        '// timeout after a number of seconds
        mnTimeoutNumSec = 30
		' DateAndTime.Timer gives seconds since midnight.
		mfTimer = DateAndTime.Timer
        tmrElapsed.Enabled = True
        
    End Sub
	
	Private Sub frmAdminMessage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		Dim s As SizeF
		
		Using g As Graphics = CreateGraphics()
			s = g.MeasureString("000", Font)
		End Using
		lblElapsed.Left = CInt(ClientRectangle.Width - s.Width)
		lblElapsed.Top = CInt(ClientRectangle.Height - s.Height)
	End Sub
	
	
	Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
		Dim fElapsed As Double

        fElapsed = DateAndTime.Timer - mfTimer
        ' Handles midnight: started at 86390 and ticking at 5, the difference -86385 plus 86400
        ' gives 15.
        If fElapsed < 0 Then fElapsed = fElapsed + 86400
		If fElapsed > mnTimeoutNumSec Then
			Me.Close()
		Else
			' At 12.7 seconds elapsed the label shows 30 minus 12, which is 18.
			lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fElapsed))
		End If
	End Sub
End Class
