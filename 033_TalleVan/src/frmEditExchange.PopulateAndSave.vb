Option Strict Off
Option Explicit On

' The members of frmEditExchange that its other half and its designer use and that no file held,
' written for this project from their use: the manager it edits for, the controls filled from the
' exchange (PopulateData), the time zone and weekend-bars choices, and Save, which writes the
' exchange to the database (the dialog then closes with OK).
Partial Friend Class frmEditExchange

    Private moTPMgr As CTradePeriodMgr

    Private Sub PopulateData()
        InitializeDataObjects()
        InitializeGrid(goIni)
        With moExchange
            txtName.Text = .Name
            For n As Integer = 0 To cmbCountry.Items.Count - 1
                If CStr(cmbCountry.Items(n)).StartsWith(.Country & " - ") Then cmbCountry.SelectedIndex = n
            Next
            txtDescription.Text = .Description
            txtType.Text = .ExchangeType
            txtItemsTraded.Text = .ItemsTraded
            txtSymbolSuffix.Text = .SymbolSuffix
            txtTickSize.Text = CStr(.TickSize)
            txtPriceModifier.Text = CStr(.PriceModifier)
            goTZManager.FillControl(cmbTimeZone, .TimeZoneId)
            cmbDailyBarsInWeekend.Items.AddRange(New Object() {"No", "Saturday", "Sunday", "Saturday and Sunday"})
            cmbDailyBarsInWeekend.SelectedIndex = .DailyBarsInWeekend
            lblNumSessions.Text = .SessionCount.ToString()
        End With
        LoadData()
        ' Mono's drop-down lists raise no TextChanged when their choice changes (WinForms' do), so
        ' the choice's own event reaches the same handlers
        AddHandler cmbCountry.SelectedIndexChanged, AddressOf cmbCountry_TextChanged
        AddHandler cmbDailyBarsInWeekend.SelectedIndexChanged, AddressOf cmbDailyBarsInWeekend_TextChanged
    End Sub

    Private Sub cmbTimeZone_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not mbInitialized OrElse cmbTimeZone.SelectedIndex < 0 Then Exit Sub
        moExchange.TimeZoneId = CType(cmbTimeZone.SelectedItem, PelviLix.modAppUtils.ListItem).oData
    End Sub

    Private Sub cmbDailyBarsInWeekend_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not mbInitialized Then Exit Sub
        moExchange.DailyBarsInWeekend = cmbDailyBarsInWeekend.SelectedIndex
    End Sub

    ' An exchange needs its name and country, the key of its rows
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If moExchange.Name = "" Or moExchange.Country = "" Then
            MsgBox("Please enter the exchange's name and country.", MsgBoxStyle.Exclamation, "Exchange Manager")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        moExchange.Save()
    End Sub

End Class
