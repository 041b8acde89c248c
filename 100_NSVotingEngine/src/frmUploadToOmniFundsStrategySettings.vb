' Initialize fills the server strategy name box and has ctlOmniLanguageCode list the given
' indicators, systems and stops. The Load handler then copies that name into
' msPrevServerSystemName, so Initialize must run before the form is first shown for the saved name
' to match the one passed in.
Imports NSVotingEngine
Namespace Global.NSVotingEngine
Public Class frmUploadToOmniFundsStrategySettings

    Private msPrevServerSystemName As String

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub frmShareStrategySettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim dtYesterday As Date = Date.Now().AddYears(-1)
        ' Load fires once, on first show, so this keeps the name as it stood then, before any user
        ' edit.
        msPrevServerSystemName = txtServerStrategyName.Text

    End Sub

    Public Sub Initialize(sSystemName As String, _
                          colIndicatorsUsed As HashSet(Of String), _
                          colSystemsUsed As HashSet(Of String), _
                          colStopsUsed As HashSet(Of String), _
                          bShowUsedCodeOnly As Boolean)

        txtServerStrategyName.Text = sSystemName
        ' The fourth set is always a new empty one, so callers cannot supply entries for it.
        ctlOmniLanguageCode.PopulateVBACodeLists(colIndicatorsUsed, colSystemsUsed, colStopsUsed, New HashSet(Of String), bShowUsedCodeOnly)

    End Sub
End Class
End Namespace
