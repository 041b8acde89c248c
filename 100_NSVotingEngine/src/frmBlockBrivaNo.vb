Option Explicit On

Public Class frmBlockBrivaNo
  Public Sub Initialize(ByVal asProfiles As String(), sProfile As String, bTrain As Boolean)
    lstProfiles.Items.Clear()
    For i As Integer = 0 To asProfiles.Length - 1
      lstProfiles.Items.Add(asProfiles(i))
    Next
    ' A name missing from the list leaves no item selected.
    lstProfiles.SelectedItem = sProfile
    chkTrain.Checked = bTrain
  End Sub
  Public Sub GetValues(ByRef sProfile As String, ByRef bTrain As Boolean)
    ' With nothing selected, as when sProfile was not among asProfiles, the profile is empty.
    sProfile = lstProfiles.Text
    bTrain = chkTrain.Checked
  End Sub

  Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
    Me.DialogResult = DialogResult.OK
    Me.Close()
  End Sub
End Class
