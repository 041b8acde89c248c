''' <summary>
''' An order's advanced settings (ctlOrder's Advanced button): its route among those the broker
''' supports, all or none where the broker offers it, and a time to trigger it at. The form was in
''' no folder; it is written for this project from ctlOrder's call.
''' </summary>
Friend Class frmOrderAdvanced
    Inherits CallaRo.frmBase

    Friend WithEvents lblRoute As Label
    Friend WithEvents cmbRoute As ComboBox
    Friend WithEvents chkAllOrNone As CheckBox
    Friend WithEvents chkTimeTrigger As CheckBox
    Friend WithEvents dtTriggerTime As DateTimePicker
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Public Sub New()
        lblRoute = New Label With {.Location = New Point(8, 12), .AutoSize = True}
        cmbRoute = New ComboBox With {.Location = New Point(100, 8), .Width = 160, .DropDownStyle = ComboBoxStyle.DropDownList}
        chkAllOrNone = New CheckBox With {.Location = New Point(8, 40), .AutoSize = True}
        chkTimeTrigger = New CheckBox With {.Location = New Point(8, 68), .AutoSize = True}
        dtTriggerTime = New DateTimePicker With {.Location = New Point(100, 66), .Width = 160, .Format = DateTimePickerFormat.Custom, .CustomFormat = "g"}
        cmdOK = New Button With {.Location = New Point(100, 100), .Size = New Size(75, 24), .DialogResult = DialogResult.OK}
        cmdCancel = New Button With {.Location = New Point(185, 100), .Size = New Size(75, 24), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblRoute, cmbRoute, chkAllOrNone, chkTimeTrigger, dtTriggerTime, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ClientSize = New Size(272, 132)
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        If lblRoute Is Nothing Then Exit Sub
        Text = TL("Advanced Order Settings")
        lblRoute.Text = TL("Route:")
        chkAllOrNone.Text = TL("All or none")
        chkTimeTrigger.Text = TL("Trigger at:")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    Friend Sub Initialize(ByVal asRoutes() As String, ByVal bAllOrNoneSupported As Boolean, ByVal bExtendedHours As Boolean, ByVal sRoute As String, ByVal bAllOrNone As Boolean, ByVal bTimeTrigger As Boolean, ByVal dTriggerTime As Date)
        cmbRoute.Items.Clear()
        If asRoutes IsNot Nothing Then cmbRoute.Items.AddRange(asRoutes)
        If Not String.IsNullOrEmpty(sRoute) AndAlso Not cmbRoute.Items.Contains(sRoute) Then cmbRoute.Items.Add(sRoute)
        cmbRoute.SelectedItem = sRoute
        chkAllOrNone.Enabled = bAllOrNoneSupported
        chkAllOrNone.Checked = bAllOrNone AndAlso bAllOrNoneSupported
        chkTimeTrigger.Checked = bTimeTrigger
        dtTriggerTime.Value = If(dTriggerTime < dtTriggerTime.MinDate, Date.Now, dTriggerTime)
    End Sub

    Friend Sub GetValues(ByRef sRoute As String, ByRef bAllOrNone As Boolean, ByRef bTimeTrigger As Boolean, ByRef dTriggerTime As Date)
        If cmbRoute.SelectedItem IsNot Nothing Then sRoute = CStr(cmbRoute.SelectedItem)
        bAllOrNone = chkAllOrNone.Checked
        bTimeTrigger = chkTimeTrigger.Checked
        dTriggerTime = dtTriggerTime.Value
    End Sub

End Class
