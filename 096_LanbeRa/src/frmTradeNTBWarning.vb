' Shows a warning about how stops behave in non-time-based charts, in either a paper-trading or a
' live variant. Initialize should run before the form is shown. It stores the mode and the chart
' handle that the Load handler uses to parent the window, and it sets the label text and which
' controls are visible. Load restores the window position through CIni on the brokerage database,
' and Closing saves it. OK and Cancel set DialogResult, and GetValues reports the opt-out
' checkbox.
Imports System.ComponentModel
Imports CallaRo.modLocalize
Imports QuariRex
Imports PelviLix

Public Class frmTradeNTBWarning
    Inherits CallaRo.frmBase
    Private mbPaper As Boolean
    Private mnActiveChartHandle As Int32

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Non-Time Based Chart Warning")
        chkDoNotShow.Text = TL("Do not show this warning again.")
        cmdCancel.Text = TL("Cancel")
        cmdOK.Text = TL("OK")
    End Sub

    Private Sub frmTradeClose_Load(sender As Object, e As EventArgs) _
    Handles MyBase.Load
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

        ' Relies on Initialize having already stored the chart handle, because Load uses it to
        ' attach this dialog to the active chart window.
        CFormUtils.SetParentWindow(mnActiveChartHandle, Handle.ToInt32)
        oIni.RestoreFormPosition(Me, Location, Size)
        oIni.Dispose()
    End Sub

    Private Sub frmTradeClose_Closing _
    (sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

        ' Runs on every close, including those from the OK and Cancel buttons, because Me.Close
        ' raises Closing.
        oIni.SaveFormPosition(Me)
        oIni.Dispose()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The URL key in the "URLS" section of the web INI file depends on the mode: "NTBTrading" in
    ''' paper mode and "NTBKey" otherwise.
    ''' </summary>
    Private Sub lnkLearnMore_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLearnMore.LinkClicked

        'Open the web page for trading or for obtaining a key
        CUtility.JumpToWeb("", modAppUtils.UserAppPath & CDBUtils.WebINIPath(), "URLS", modUtility.TIIf(mbPaper, "NTBTrading", "NTBKey"), "")

    End Sub

    Public Sub Initialize _
    (bPaper As Boolean, nActiveChartHandle As Int32)

        ' These fields must be set before Load, which reads the chart handle, and before the link
        ' is clicked, which reads the mode.
        mbPaper = bPaper
        mnActiveChartHandle = nActiveChartHandle

        'Change Warning Message based on paper or live trading
        If mbPaper Then
            lblOverview.Text = TL("WARNING: Stops in Non-Time Based Charts do not behave like Stops in bar or candle charts.  Since bars form after a specified amount of price action or volume movement, Stops may not be executed until price is well past the level of the Stop, which can lead to unexpected losses or reduced profits.")
            lblLearnMore.Text = TL("to learn more about trading Non-Time Based Charts.")
        Else
            lblOverview.Text = TL("WARNING: Stops in Non-Time Based Charts do not behave like Stops in bar or candle charts.  Since bars form after a specified amount of price action or volume movement has occurred, Stops may not be executed until price is well past the level of the Stop, which can lead to unexpected losses or reduced profits.")
            lblLearnMore.Text = TL("to obtain a Key to enable trading in Non-Time Based Charts.")
        End If
        ' In live mode both the checkbox and Cancel are hidden, so OK is the only way out and the
        ' user cannot change the opt-out there.
        chkDoNotShow.Visible = mbPaper
        cmdCancel.Visible = mbPaper

    End Sub

    Public Sub GetValues(ByRef bNoNTBWarning As Boolean)

        ' True means the user asked not to see the warning again, which is the opposite sense from
        ' frmDataNotCurrent.GetValue.
        bNoNTBWarning = chkDoNotShow.Checked

    End Sub

End Class
