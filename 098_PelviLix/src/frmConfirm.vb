Imports CallaRo

Public Class frmConfirm

#Region " Private variables "
    Private msTitle As String
    Private msMainAsk As String
    Private msShortAsk As String
    Private mbAsk As Boolean
#End Region

    ''' <summary>
    ''' Caption and questions are shown exactly as passed to Initialize; only the fixed texts pass
    ''' through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        chkDontAsk.Text = TL("Do not ask me any more")
        cmdYes.Text = TL("&Yes")
        cmdNo.Text = TL("&No")
        Me.Text = msTitle
        lblMainAsk.Text = msMainAsk
        lblShortAsk.Text = msShortAsk

    End Sub

    Public Sub Initialize(sTitle As String, _
                          sMainAsk As String, _
                          sShortAsk As String)

        msTitle = sTitle
        msMainAsk = sMainAsk
        msShortAsk = sShortAsk

        ' If Main question or short question are missing, hide corresponding label.
        If sMainAsk Is Nothing OrElse sMainAsk.Length = 0 Then
            ' Stored as empty so TranslateForm never assigns Nothing to the label.
            msMainAsk = ""
            lblMainAsk.Visible = False
        End If
        If sShortAsk Is Nothing OrElse sShortAsk.Length = 0 Then
            msShortAsk = ""
            lblShortAsk.Visible = False
        End If

    End Sub

    ''' <summary>Gets the value of the "Don't ask more" check box status.</summary>
    ''' <remarks>bAsk True(checkbox unchecked) /False (checkbox checked)</remarks>
    Public Sub GetValues(ByRef bAsk As Boolean)

        ' Inverted: a checked box returns False, meaning do not ask again.
        bAsk = Not chkDontAsk.Checked

    End Sub

End Class
