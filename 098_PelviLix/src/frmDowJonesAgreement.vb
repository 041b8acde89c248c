''' <summary>
''' Shows an agreement prompt whose sign button opens a web page, passing an INI file path, the
''' "URLs" section, a key and a built-in address to CUtility.JumpToWebEx. When Initialize gets bRT
''' as True, the sign button moves into the re-check button's slot and re-check is hidden. Re-check
''' only raises OnReCheck, so the owner must handle the re-check. On close, the checkbox state is
''' saved under DontAskAgain.
''' </summary>
Public Class frmDowJonesAgreement

    Public Event OnReCheck()

    Public Sub Initialize(bRT As Boolean, dCutoffDate As Date)

        If bRT = True Then

            cmdSignNow.Left = cmdReCheck.Left
            cmdReCheck.Visible = False

        End If

    End Sub

    Private Sub cmdSignNow_Click(sender As Object, e As EventArgs) Handles cmdSignNow.Click

        CUtility.JumpToWebEx("", modAppUtils.UserAppPath & "\Database\OTWeb.INI", "URLs", "DJIndexesAgreement", "https://www.vendor.example/marketing/checkout/signeodagreements.aspx")

    End Sub

    Private Sub cmdReCheck_Click(sender As Object, e As EventArgs) Handles cmdReCheck.Click

        RaiseEvent OnReCheck()

    End Sub

    Private Sub frmDowJonesAgreement_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        goGlobals.goIni.SaveData("DJIndexesAgreement", "DontAskAgain", chkDownAskAgain.Checked)

    End Sub

End Class
