Option Strict Off
Option Explicit On

''' <summary>
''' Choice of one exchange of the exchange database (written for this project from its caller,
''' CTradePeriodMgr.DoExchangeSelect): the exchanges as "Country - Name", OK and Cancel. Country and
''' Exchange hold the chosen one once the dialog closes with OK.
''' </summary>
Friend Class frmExchangeSelect
    Inherits System.Windows.Forms.Form

    Private ReadOnly lstExchanges As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
    Private ReadOnly cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}

    Public Property Country As String = ""
    Public Property Exchange As String = ""

    Public Sub New()
        Text = "Select Exchange"
        ClientSize = New Size(260, 300)
        Controls.AddRange(New Control() {lstExchanges, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Dim oRS As OleDb.OleDbDataReader = gdbExchanges.GetDataReaderEx("SELECT [Country], [Name] FROM [ExchangeInfo] ORDER BY [Country], [Name]")
        While oRS.Read()
            lstExchanges.Items.Add(New PelviLix.modAppUtils.ListItem(New String() {oRS.GetString(0), oRS.GetString(1)}, oRS.GetString(0) & " - " & oRS.GetString(1)))
        End While
        oRS.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If lstExchanges.SelectedIndex < 0 Then Exit Sub
        Dim asItem() As String = CType(lstExchanges.SelectedItem, PelviLix.modAppUtils.ListItem).oData
        Country = asItem(0)
        Exchange = asItem(1)
    End Sub

End Class
