' Dialog that creates a new TradeScope by copying an existing .otd file in the user's TradeScope
' folder under a new name. Initialize fills the template list from that folder and caps the name
' at 30 characters. Pressing OK, or Enter in the name box, runs CreateTradeScope. It rejects a
' name that is empty, changed by SafeTableName, already a file, or the reserved word, and it
' requires a template to be chosen. The form closes with DialogResult.OK only after the copy and
' the new CTradeScope's DeleteData call; any rejection leaves it open.
Imports System.IO
Imports CallaRo.modLocalize
Imports PelviLix
Friend Class frmTradeScopeNew
    Inherits CallaRo.frmBase


    Protected Overrides Sub TranslateForm()
        Text = TL("New TradeScope")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        lblBaseStrategy.Text = TL("Base the TradeScope on:")
        lblStrategyName.Text = TL("TradeScope Name:")
    End Sub

    Public Sub Initialize()
        txtTradeScopeName.MaxLength = 30
        InitializeComboBox()
    End Sub

    Public Sub GetValue(ByRef sName As String)
        sName = Trim(txtTradeScopeName.Text)
    End Sub
    Private Sub InitializeComboBox()
        Dim sTradeScopeFolder As String

        Dim aryFiles() As String
        Dim i As Integer

        cmbTradeScopeBase.Items.Clear()

        sTradeScopeFolder = modAppUtils.UserAppPath & "\TradeScope\"

        ' A missing folder leaves the list empty, so CreateTradeScope later stops for lack of a
        ' template.
        If System.IO.Directory.Exists(sTradeScopeFolder) = False Then
            Exit Sub
        End If

        aryFiles = System.IO.Directory.GetFiles(sTradeScopeFolder, "*.otd")

        For i = 0 To aryFiles.Length - 1
            cmbTradeScopeBase.Items.Add(System.IO.Path.GetFileNameWithoutExtension(aryFiles(i)))
        Next

        ' Selects the first file found, so a template is chosen by default.
        If (cmbTradeScopeBase.Items.Count > 0) And (cmbTradeScopeBase.SelectedIndex = -1) Then
            cmbTradeScopeBase.SelectedIndex = 0
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        CreateTradeScope()
    End Sub

    Private Sub txtTradeScopeName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTradeScopeName.KeyDown
        If e.KeyValue = System.Windows.Forms.Keys.Enter Then
            CreateTradeScope()
            ' Marks the key as handled so the Enter press is not also processed by the text box.
            e.Handled = True
        End If
    End Sub

    Private Sub CreateTradeScope()
        Dim sTradeScopeFileName As String
        Dim sNewTradeScope As String
        Dim sTemplateTradeScope As String

        sNewTradeScope = Trim(txtTradeScopeName.Text)

        If Len(sNewTradeScope) = 0 Then
            MsgBox("Enter a name for the new TradeScope.")
            Exit Sub
        End If

        sTradeScopeFileName = modDBUtils.SafeTableName(sNewTradeScope)

        ' SafeTableName acts as a validity test here: any change it makes to the name means the
        ' name held a disallowed character.
        If sTradeScopeFileName <> sNewTradeScope Then
            MsgBox(TL("'%1' is an invalid name! TradeScopes cannot include the characters '""[]|`.!;", sNewTradeScope), MsgBoxStyle.Exclamation, TL("Invalid filename"))

            Exit Sub
        End If

        sTradeScopeFileName = modAppUtils.UserAppPath & "\TradeScope\" & sTradeScopeFileName & ".otd"

        ' Check if the file already exists
        If modAppUtils.FileExists(sTradeScopeFileName) Then
            MsgBox(TL("The TradeScope '%1' already exists!", sNewTradeScope), MsgBoxStyle.Exclamation, TL("Duplicate TradeScope name"))
            Exit Sub
        End If

        ' The comparison ignores case, so 'none' and 'NONE' are rejected as well.
        If String.Compare(sNewTradeScope, "None", True) = 0 Then
            MsgBox(TL("'%1' is a reserved TradeScope name!", sNewTradeScope), MsgBoxStyle.Exclamation, TL("Invalid TradeScope name"))
            Exit Sub
        End If


        ' Copy the "template" TradeScope to the new file.
        If cmbTradeScopeBase.SelectedItem Is Nothing Then
            MsgBox(TL("Select a TradeScope to base the new TradeScope on."), MsgBoxStyle.Exclamation, TL("New TradeScope"))
            Exit Sub
        End If
        sTemplateTradeScope = modAppUtils.UserAppPath & "\TradeScope\" & cmbTradeScopeBase.SelectedItem.ToString & ".otd"
        ' The existence check above matters here, since File.Copy without the overwrite flag
        ' throws if the target already exists.
        System.IO.File.Copy(sTemplateTradeScope, sTradeScopeFileName)

        ' Add the new TradeScope to the system. 
        Dim oNewTradeScope As New CTradeScope(sNewTradeScope, "", False)
        oNewTradeScope.DeleteData()

        DialogResult = DialogResult.OK
        Me.Close()

    End Sub
End Class
