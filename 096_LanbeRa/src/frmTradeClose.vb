' Asks the user to confirm closing all positions, either overall or for one symbol, and lets them
' turn off future confirmations. The caller runs Initialize before showing the form, because Load
' parents the window to the chart handle that Initialize stores. Submit and Cancel set
' DialogResult and close the form, and the caller then reads the checkbox through GetValues. On
' load the form position is restored, and on closing it is saved, each through a short-lived CIni
' on the brokerage database.
Imports CallaRo.modLocalize
Imports BelleTec
Imports PelviLix

Imports QuariRex.CFormUtils
Imports QuariRex.CDBUtils

Public Class frmTradeClose
    ''' <summary>
    ''' Chart window handle stored by Initialize; it stays zero if Initialize has not run before
    ''' Load.
    ''' </summary>
    Private mnActiveChartHandle As Integer

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Close Positions?")
        chkDoNotShow.Text = TL("Do not show trade confirmation again.")
        cmdCancel.Text = TL("Cancel")
        cmdSubmit.Text = TL("Submit")
    End Sub

#End Region

    Private Sub frmTradeClose_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim oIni As New CIni(BrokerageDBPath(), INITableName())

        SetParentWindow(mnActiveChartHandle, Handle.ToInt32)
        oIni.RestoreFormPosition(Me, Location, Size)

        oIni.Dispose()
    End Sub

    Private Sub frmTradeClose_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim oIni As New CIni(BrokerageDBPath(), INITableName())

        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Sub Initialize(sSymbol As String, nActiveChartHandle As Integer)
        Dim sMessage As String = TL("Are you sure you want to close all positions")

        ' An empty symbol keeps the generic wording. A symbol such as "ES" appends the translated
        ' " for %1" text with ES in place of %1, before the final "?".
        If sSymbol.Length > 0 Then sMessage &= TL(" for %1", sSymbol)
        sMessage &= "?"

        lblOverview.Text = sMessage
        mnActiveChartHandle = nActiveChartHandle
    End Sub

    ''' <summary>
    ''' ByRef output so the caller can read the opt-out choice after the dialog has closed.
    ''' </summary>
    Public Sub GetValues(ByRef bNoTradeConfirmation As Boolean)
        bNoTradeConfirmation = chkDoNotShow.Checked
    End Sub
End Class
