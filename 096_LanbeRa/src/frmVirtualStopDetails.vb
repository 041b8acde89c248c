' Shows a non-modal window with the current and next bar levels of one named stop, filled in by
' ShowStopDetails, which also displays the form.
Imports CallaRo.modLocalize

Friend Class frmVirtualStopDetails

    Protected Overrides Sub TranslateForm()
        Text = TL("Stop Details")
        lblCurrent.Text = TL("Current Bar's Level:")
        lblNext.Text = TL("Next Bar's Level:")
        cmdClose.Text = TL("&Close")
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Friend Sub ShowStopDetails(ByVal sStopName As String, ByVal dCurrentLevel As Double, ByVal dNextLevel As Double, ByVal fThreshold As Single)

        ' Update the text for the form
        fraStopDetails.Text = TL("Stop Details For: %1", sStopName)

        ' Set the data for the stop
        With Me
            ' Levels are rounded to six decimals before display, so 1.23456789 becomes 1.234568.
            .lblCurrentLevel.Text = Math.Round(dCurrentLevel, 6).ToString
            .lblNextLevel.Text = Math.Round(dNextLevel, 6).ToString
        End With

        ' Show the form
        Show()

    End Sub
End Class
