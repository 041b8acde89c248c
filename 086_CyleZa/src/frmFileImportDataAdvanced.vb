' Runs a modal dialog that gathers the advanced settings for importing a data file: time zone,
' decimal delimiter, digit grouping symbol, field separator, date format, bar timestamp position,
' a file header and date auto-detection. The caller first calls InitForm, which fills the controls
' from a settings structure, and then shows the form. OK sets a flag only once ValidateData
' passes, and Cancel clears it. After the form closes, GetValue copies the control values back
' into the caller's structure only when that flag is set.
#Region " Imports "
Imports CallaRo
#End Region

Public Class frmFileImportDataAdvanced
    Inherits CallaRo.frmBase

#Region " Variables "
    ''' <summary>
    ''' Set by InitForm, which must run before InitCmbTimeZone because that method asks this manager
    ''' for every display name.
    ''' </summary>
    Private moTimeZoneMgr As INSTimeZoneMgr
    ''' <summary>
    ''' Becomes True only when OK passes validation. While it is False, GetValue leaves the caller's
    ''' structure and save flag exactly as they were.
    ''' </summary>
    Private mbSaveSettings As Boolean
#End Region

#Region " Code Added by the Windows Form Designer "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' OK closes the form itself once the settings hold (cmdOK_Click). A DialogResult on the
        ' button would close the modal form whatever the check found.
        cmdOK.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub

#End Region

#Region " Methods "

    Private Sub InitCmbTimeZone()
        Dim sTxt As String = String.Empty, iTz As enuNSTimeZone

        ' The list position serves as the time zone id: InitForm selects by nTimeZoneID and
        ' GetValue stores SelectedIndex. For that reason each name is inserted at position iTz,
        ' and ids with an empty display name are skipped.
        For iTz = 0 To 74
            sTxt = moTimeZoneMgr.GetTimeZoneDisplayName(iTz)
            If sTxt.Length > 0 Then
                cmbTimeZone.Items.Insert(iTz, sTxt)
                ' Makes GMT+1 the default choice, which later saved settings can override.
                If iTz = enuNSTimeZone.NS_TZ_CI_GMT_PLUS_1_00 Then
                    cmbTimeZone.SelectedIndex = iTz
                End If
            End If
        Next
    End Sub

    Friend Overloads Sub InitForm(ByVal oTimeZoneMgr As INSTimeZoneMgr, ByVal tSettings As modGeneral.FileImportAdvancedSettings)
        moTimeZoneMgr = oTimeZoneMgr
        InitCmbTimeZone()
        ' Every list starts on its first item, so validation passes even when there are no saved
        ' settings.
        cmbGroupSymbol.SelectedIndex = 0
        cmbDelimiter.SelectedIndex = 0
        cmbBarsAt.SelectedIndex = 0
        cmbSeparator.SelectedIndex = 0
        cmbDateFormat.SelectedIndex = 0
        txtFileHeader.Text = tSettings.sFileHeader
        chkAutoDetectDate.Checked = tSettings.bAutoDetectDate

        ' An nTimeZoneID of -1 or less means no saved settings, and the defaults above are kept.
        ' The header and auto-detect flag are applied in every case.
        If tSettings.nTimeZoneID > -1 Then
            cmbGroupSymbol.SelectedItem = tSettings.sGroupingSym
            cmbDelimiter.SelectedItem = tSettings.sDecimalDelimiter
            cmbTimeZone.SelectedIndex = tSettings.nTimeZoneID
            cmbSeparator.SelectedItem = tSettings.sSeparator
            cmbDateFormat.SelectedItem = tSettings.sDateFormat
            ' Index 0 is the "open" entry, which GetValue reads back by its text. If that item's
            ' text changed, the round trip would break.
            If tSettings.bBarTimeAtOpen Then
                cmbBarsAt.SelectedIndex = 0
            Else
                cmbBarsAt.SelectedIndex = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills both ByRef arguments, and only after a validated OK.
    ''' </summary>
    Friend Overloads Sub GetValue(ByRef oValue As modGeneral.FileImportAdvancedSettings, ByRef bSaveAdvancedSettings As Boolean)
        If mbSaveSettings Then
            bSaveAdvancedSettings = mbSaveSettings
            oValue.sFileHeader = txtFileHeader.Text
            ' StrComp in text mode ignores case, so "Open" gives True and any other entry gives
            ' False.
            oValue.bBarTimeAtOpen = StrComp(cmbBarsAt.Text, "open", CompareMethod.Text) = 0
            oValue.nTimeZoneID = cmbTimeZone.SelectedIndex
            oValue.sDecimalDelimiter = cmbDelimiter.SelectedItem
            oValue.sGroupingSym = cmbGroupSymbol.SelectedItem
            oValue.sSeparator = cmbSeparator.SelectedItem
            oValue.sDateFormat = cmbDateFormat.SelectedItem
            oValue.bAutoDetectDate = chkAutoDetectDate.Checked
        End If
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure, so the user sees one message
    ''' per click.
    ''' </summary>
    Private Function ValidateData() As Boolean
        If cmbTimeZone.SelectedIndex = -1 Then
            MsgBox(TL("Please select a time zone of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select Time Zone"))
            Return False
        ElseIf cmbDelimiter.SelectedIndex = -1 Then
            MsgBox(TL("Please select a decimal delimiter of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select Decimal Delimiter"))
            Return False
        ElseIf cmbGroupSymbol.SelectedIndex = -1 Then
            MsgBox(TL("Please select a digit grouping symbol of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select Grouping Symbol"))
            Return False
        ElseIf cmbGroupSymbol.Text.Trim = cmbDelimiter.Text.Trim Then
            MsgBox(TL("Please select different delimiter or grouping symbol of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select different delimiter or grouping symbol"))
            Return False
        ElseIf cmbBarsAt.SelectedIndex = -1 Then
            MsgBox(TL("Please select the timeStamp for the bar"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select TimeStamp for Bars"))
            Return False
        ElseIf cmbSeparator.SelectedIndex = -1 Then
            MsgBox(TL("Please select a file fields separator of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select File Fields Separator"))
            Return False
        ElseIf cmbDateFormat.SelectedIndex = -1 Then
            MsgBox(TL("Please select a date field format of the source data"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Select Date Field Format"))
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Advanced Settings for File Import Data")
        Me.lblBarsAt.Text = TL("Data Bars Timestamp At :")
        Me.lblDelimiter.Text = TL("Data Decimal Delimiter :")
        Me.lblGroupSymbol.Text = TL("Data Digit Group Symbol :")
        Me.lblTimeZone.Text = TL("Data TimeZone :")
        Me.lblSeparator.Text = TL("File Fields Separator :")
        Me.lblDateFormat.Text = TL("Date Field Format :")

        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdOK.Text = TL("&OK")
        Me.ToolTip1.SetToolTip(cmdOK, "OK")
        Me.ToolTip1.SetToolTip(cmdCancel, "Cancel")

    End Sub
#End Region

#Region " Handles "
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' With the flag cleared, any later GetValue call does nothing, so the caller keeps its
        ' previous settings.
        mbSaveSettings = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' The form stays open when validation fails, so the entered values can be corrected. The flag
    ''' is set and the form closed with OK only after validation passes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        mbSaveSettings = False
        If ValidateData() Then
            mbSaveSettings = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub chkAutoDetectDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoDetectDate.CheckedChanged
        ' The date format list is disabled while auto-detection is on, yet GetValue still saves
        ' its selection. InitForm setting Checked also raises this handler, so the enabled state
        ' matches the loaded setting.
        cmbDateFormat.Enabled = Not chkAutoDetectDate.Checked
    End Sub
#End Region
End Class
