' A dialog that creates a new ITS method. On load it fills the combo box with the manager's
' allocation methods. On save it checks the name and the selection, then builds the method with
' one "Default" market state that uses the chosen allocation method's Clone(True). It saves the
' method and registers it with the manager before returning OK.
Imports CallaRo

Public Class frmITSAddMethod
    Private Sub frmITSAddMethod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.lblWarning.Visible = False
        Me.cmbAllocationMethods.DisplayMember = "Name"

        ' Items are added as objects, so the combo shows each one's Name while SelectedItem still
        ' returns the object for the save handler.
        For Each simulationMethodBase As CallaRo.CSimulationMethodBase In CITSManager.Instance.AllocationMethods
            Me.cmbAllocationMethods.Items.Add(simulationMethodBase)
        Next


    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()

    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim method As CITSMethod = Nothing

        If Me.txtName.Text.Trim.Length = 0 Then
            Me.lblWarning.Text = "Please enter a name."
            Me.lblWarning.Visible = True
            Exit Sub
        End If

        ' The name is checked after trimming, which stops "Foo " duplicating an existing "Foo".
        ' The method that is found is ignored.
        If CITSManager.Instance.TryGetMethod(Me.txtName.Text.Trim, method) Then
            Me.lblWarning.Text = "Please select a unique name. Method already exists."
            Me.lblWarning.Visible = True
            Exit Sub
        End If

        If Me.cmbAllocationMethods.SelectedItem Is Nothing Then
            Me.lblWarning.Text = "Please select an allocation method."
            Me.lblWarning.Visible = True
            Exit Sub
        End If

        Me.lblWarning.Visible = False

        Dim marketState As CITSMarketState
        method = New CITSMethod(Me.txtName.Text.Trim, CITSMethod.enuITSMethodType.enuITS)
        marketState = New CITSMarketState("Default", method, DirectCast(Me.cmbAllocationMethods.SelectedItem, CallaRo.CSimulationMethodBase).Clone(True))
        method.AddMarketState(marketState)
        method.Save(String.Empty, True, True, False)

        CITSManager.Instance.AddMethod(method)

        ' Setting DialogResult closes a modally shown form and tells the caller that a method was
        ' added. cmdClose leaves it unset.
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.cmdClose.Text = TL("&Cancel")
        Me.cmdSave.Text = TL("&Save")
    End Sub

End Class
