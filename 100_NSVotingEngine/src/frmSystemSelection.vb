' Dialog that lets the user pick a system from the global system collection and give it a
' description. The description must not be empty and, when a table of existing entries is
' supplied, must not already be in that table. The caller calls Initialize before showing the
' form. Choosing a system copies its name into the description box, so the default description is
' the system name. OK closes with DialogResult.OK only after ValidateInput passes, and the caller
' then reads the choice through GetValues.
Imports CallaRo.modLocalize

Friend Class frmSystemSelection
    Inherits CallaRo.frmBase

#Region "Private Variables"
    ''' <summary>
    ''' Holds the names already in use; Nothing skips the duplicate check. Its Rows.Contains lookup
    ''' needs the table to have a primary key.
    ''' </summary>
    Private mdtExistingSystems As DataTable
#End Region

    Protected Overrides Sub TranslateForm()
        lblSystem.Text = TL("System:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))

        ToolTip1.SetToolTip(cmbSystems, TL("Select a system."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub


    Private Sub cmbSystems_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbSystems.SelectedValueChanged
        txtDescription.Text = cmbSystems.Text
    End Sub

    Public Sub Initialize(dtExistingSystems As DataTable, bIncludePriceSystems As Boolean, sTitle As String, sDescriptionCaption As String, sDescriptionToolTip As String)
        mdtExistingSystems = dtExistingSystems
        Me.Text = sTitle
        lblDescription.Text = sDescriptionCaption
        ToolTip1.SetToolTip(txtDescription, sDescriptionToolTip)

        InitializeSystems(bIncludePriceSystems)
    End Sub
    Private Sub InitializeSystems(bIncludePriceSystems As Boolean)
        Dim i As Integer

        ' Clearing first lets Initialize run again without duplicating entries. Setting index 0
        ' raises SelectedValueChanged, which fills the description box.
        cmbSystems.Items.Clear()

        For i = 0 To gcolAllSystems.Count - 1
            cmbSystems.Items.Add(gcolAllSystems.GetKey(i))
        Next
        If cmbSystems.Items.Count > 0 Then
            cmbSystems.SelectedIndex = 0
        End If
    End Sub

    Public Sub GetValues(ByRef sSystem As String, ByRef sDescription As String)
        sSystem = cmbSystems.Text
        sDescription = Trim(txtDescription.Text)
    End Sub
    Private Function ValidateInput() As Boolean
        Dim sDescription As String

        ' Validates the same trimmed text that GetValues later returns, so the stored description
        ' matches what was checked.
        sDescription = Trim(txtDescription.Text)

        If Len(Trim(sDescription)) = 0 Then
            MsgBox(TL("Enter a description for the selected system!"), MsgBoxStyle.Exclamation)

            Return False
        Else

            If Not mdtExistingSystems Is Nothing Then
                ' Looks up the description as a primary-key value, so an unedited system name that
                ' is already a key is rejected.
                If mdtExistingSystems.Rows.Contains(sDescription) Then
                    MsgBox(TL("The system name '%1' already exists. Enter a unique name!", sDescription), MsgBoxStyle.Exclamation)
                    Return False
                End If
            End If

            Return True
        End If
    End Function
End Class
