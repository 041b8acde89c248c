' Provides a dialog for creating or editing a signal rank, which holds a long and a short VBA
' formula, each with an ascending or descending sort order. When the caller sets SignalRankEdit
' before loading, the form fills itself from that rank and hides the name box; otherwise the user
' types a new name. OK and Save As copy the editor text into a CDSSSignalRank, call SaveScripts on
' it and compile the DSS studies project. A failed compile on OK sets mbErrors, which makes
' FormClosing keep the form open. Save As raises SignalRankSaveAs with the old and new names, then
' expects the manager to hold a rank under the new name.
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports Editor

Public Class frmDSSSignalRank

    Public Event SignalRankSaveAs(ByVal sOldName As String, ByVal sNewName As String)

    ''' <summary>
    ''' Both editors are created in code by AddEditorControls, so they exist only after the
    ''' constructor has run.
    ''' </summary>
    Dim WithEvents txtVBALongsFormula As TextEditorControl
    Dim WithEvents txtVBAShortsFormula As TextEditorControl

    ''' <summary>
    ''' Set when the last OK produced a compile error; Cancel and a successful Save As clear it
    ''' again.
    ''' </summary>
    Dim mbErrors As Boolean

    ''' <summary>
    ''' Must be set before Load; Nothing means a new rank, which decides both the layout in Load and
    ''' the control that gets focus in Activated.
    ''' </summary>
    Public SignalRankEdit As CDSSSignalRank

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the host panels already exist and have their designer
        ' sizes.
        AddEditorControls()
    End Sub

    Private Sub frmDSSSignalRank_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close attempt is refused while the last compile failed, so the user stays on the
        ' form to fix the formula.
        e.Cancel = mbErrors
    End Sub

    Private Sub frmDSSSignalRank_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not SignalRankEdit Is Nothing Then
            Text = TL("Edit " & SignalRankEdit.Name)
            FillUIFromSignalRank(SignalRankEdit)
            grpName.Visible = False
            btnSaveAs.Visible = True
            ' The longs group moves up into the hidden name group's place, and both formula groups
            ' share its height using integer division. For a name height of 41, each group grows
            ' by 20, and the shorts group moves up 20 so it stays directly below the grown longs
            ' group.
            grpLongsFormula.Top = grpName.Top
            grpLongsFormula.Height += grpName.Height \ 2
            grpShortsFormula.Top -= grpName.Height \ 2
            grpShortsFormula.Height += grpName.Height \ 2
        Else
            grpName.Visible = True
            btnSaveAs.Visible = False
        End If
    End Sub

    Private Sub frmDSSSignalRank_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If SignalRankEdit Is Nothing Then
            txtName.Focus()
        Else
            txtVBALongsFormula.Focus()
        End If
    End Sub

    Public Function GetSignalRankFromUI() As CDSSSignalRank
        ' In edit mode txtName holds the existing name, loaded by FillUIFromSignalRank.
        Dim oSignalRank As New CDSSSignalRank(txtName.Text)
        FillSignalRankFromUI(oSignalRank)
        Return oSignalRank
    End Function

    Public Sub FillSignalRankFromUI(ByVal oSignalRank As CDSSSignalRank)
        ' Reset is called before the four values are written, so an existing instance can be
        ' passed in.
        oSignalRank.Reset()
        oSignalRank.LongsFormula = txtVBALongsFormula.Text
        oSignalRank.SortingOrderLongsAscending = optSortLongsAscending.Checked
        oSignalRank.ShortsFormula = txtVBAShortsFormula.Text
        oSignalRank.SortingOrderShortsAscending = optSortShortsAscending.Checked
    End Sub

    Private Sub FillUIFromSignalRank(ByVal oSignalRank As CDSSSignalRank)
        txtName.Text = oSignalRank.Name
        txtVBALongsFormula.Text = oSignalRank.LongsFormula
        optSortLongsAscending.Checked = oSignalRank.SortingOrderLongsAscending
        ' Both buttons of each pair are set explicitly, so exactly one of them is checked whatever
        ' their grouping.
        optSortLongsDescending.Checked = Not oSignalRank.SortingOrderLongsAscending
        txtVBAShortsFormula.Text = oSignalRank.ShortsFormula
        optSortShortsAscending.Checked = oSignalRank.SortingOrderShortsAscending
        optSortShortsDescending.Checked = Not oSignalRank.SortingOrderShortsAscending
    End Sub

    Private Sub AddEditorControls()
        'long filter
        txtVBALongsFormula = New TextEditorControl(True, AppPath, msLanguageDll, True, True)
        pnlVBALongsFormula.Controls.Add(txtVBALongsFormula)
        InitializeEditorControl(txtVBALongsFormula, pnlVBALongsFormula.Size)

        'short filter
        txtVBAShortsFormula = New TextEditorControl(False, AppPath, msLanguageDll, False, False)
        pnlVBAShortsFormula.Controls.Add(txtVBAShortsFormula)
        InitializeEditorControl(txtVBAShortsFormula, pnlVBAShortsFormula.Size)
    End Sub

    ''' <summary>
    ''' Sizes the editor to its panel and anchors it on all four sides, so it resizes with the
    ''' panel. The auto-scroll margin is half the control's size; a 400x200 editor gets a margin of
    ''' 200x100.
    ''' </summary>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, ByVal size As Size)
        With txtIDEControl
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
            .AllowDrop = True
            .IsIconBarVisible = False
            txtIDEControl.Size = size
            txtIDEControl.BorderStyle = BorderStyle.Fixed3D
            .TabStop = False
            .ShowHRuler = False
            .ShowVRuler = False
            Call .Intellisense()
            .ShowLineNumbers = False
            .AutoScrollMargin = New Size(0, 0)
            Call .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))
        End With
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Records only whether the compile failed; FormClosing reads this flag to decide whether
        ' the close goes ahead.
        mbErrors = Not ValidateUserInput()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If mbErrors Then
            'if cancel is clicked before user has corrected the mistakes in the formula user must be prompted to save
            'to avoid loosing changes. But once they have corrected the erros, cancel means revert to save version of studies
            mbErrors = False
            CDSSSignalRankManager.Instance.Compile()
        End If
    End Sub

    Private Function ValidateUserInput() As Boolean
        Dim sErrors As String
        Dim scripts As New HashSet(Of String)
        ' A temporary rank built from the current editor text is used, so the compile checks the
        ' formulas as typed rather than the stored ones; sErrors receives the compiler messages.
        GetSignalRankFromUI.SaveScripts(scripts)
        If Not CIDE.GetInstance.Compile(enuVBACompileProject.enuVBACompileProject_DSSStudies, "", False, False, False, False, Date.Now, sErrors) Then
            MsgBox("Compile error: " & vbCrLf & sErrors, MsgBoxStyle.Exclamation, "Signal Ranks Compile Errors")
            Return False
        End If

        Return True
    End Function

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Dim sOldName As String
        Dim sName As String
        Dim sErrors As String
        ' The old name is captured first because the lookup further down replaces SignalRankEdit
        ' with the new rank.
        sOldName = SignalRankEdit.Name

        Dim scripts As New HashSet(Of String)
        GetSignalRankFromUI.SaveScripts(scripts)
        If Not CIDE.GetInstance.Compile(enuVBACompileProject.enuVBACompileProject_DSSStudies, "", False, False, False, False, Date.Now, sErrors) Then
            MsgBox("Compile error: " & vbCrLf & sErrors, MsgBoxStyle.Exclamation, "Signal Ranks Compile Errors")
            Return
        End If

        sName = InputBox(TL("Enter the name for the signal rank:"), "Save Signal Rank As")
        ' An empty answer, which is also what InputBox returns when the user cancels it, abandons
        ' the save.
        If sName = "" Then
            Return
        End If

        If CDSSSignalRankManager.Instance.ContainsSignalRank(sName) Then
            MsgBox(TL("Signal rank %1 already exists.", sName), MsgBoxStyle.Exclamation, TL("Existing Signal Rank"))
            Return
        End If

        If Not IsValidSignalRankName(sName) Then
            Return
        End If

        ' Handlers are expected to create the new rank in the manager; the lookup below throws if
        ' no rank exists under the new name.
        RaiseEvent SignalRankSaveAs(SignalRankEdit.Name, sName)

        ' When it succeeds, SignalRankEdit now refers to the newly named rank.
        If Not CDSSSignalRankManager.Instance.TryGetSignalRank(sName, SignalRankEdit) Then
            Throw New ApplicationException(TL("Failed to save signal rank %1 as %2", sOldName, sName))
        End If

        mbErrors = False
        ' mbErrors is cleared before this, so FormClosing does not block the close.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Runs the checks in order: the name must not already exist, must be a valid file name, must
    ''' be a valid .NET name once spaces are removed, and must not be an editor keyword. It shows a
    ''' message and returns False at the first failure. For example, "My Rank" passes the name check
    ''' as "MyRank".
    ''' </summary>
    Friend Shared Function IsValidSignalRankName(ByVal sName As String) As Boolean
        If CDSSSignalRankManager.Instance.ContainsSignalRank(sName) Then
            MsgBox(TL("Setup %1 already exists.", sName), MsgBoxStyle.Exclamation, TL("Existing Signal Rank"))
            Return False
        End If

        If Not ValidFileName(sName, "", Nothing) Then
            MsgBox(TL("Invalid signal rank name.%1Signal rank names cannot contain the following characters: \/:?*""<>|", vbCrLf), MsgBoxStyle.Exclamation, TL("Invalid Signal Rank Name"))
            Return False
        End If

        If Not CIDE.IsValidNETName(sName.Replace(" ", "")) Then
            MsgBox(TL("Invalid signal rank name."), MsgBoxStyle.Information, TL("Invalid Signal Rank Name"))
            Return False
        End If

        If TextEditorControl.IsValidKeyWord(sName) Then
            MsgBox(TL("This name is a reserved keyword."), MsgBoxStyle.Information, TL("Reserved Name"))
            Return False
        End If

        Return True
    End Function

    Private Sub btnEditFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditTrueRankingFormula.Click, btnEditFalseRankingFormula.Click
        Dim oFrm As frmFormulaBuilder = New frmFormulaBuilder
        ' One handler serves both buttons; comparing the sender with the long button picks which
        ' formula is edited.
        InitializeFormulaBuilder(oFrm, sender Is btnEditTrueRankingFormula)
        oFrm.ShowDialog()
        ' ShowDialog returns once the dialog closes, whether TerminateFormulaBuilder closed it or
        ' the user did, and the dialog is then disposed.
        oFrm.Dispose()
        oFrm = Nothing
    End Sub

    Private Sub InitializeFormulaBuilder(ByVal oFrm As frmFormulaBuilder, ByVal bLong As Boolean)
        oFrm.Initialize(TL("Edit Market Balance Formula"), Editor.Enums.UserType.DSS)
        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowApplyButton = False
        oFrm.ShowSymbolButton = False
        oFrm.StartPosition = FormStartPosition.CenterParent
        ' LongCondition tags the dialog, so the OK handler knows which editor should receive the
        ' edited formula.
        If bLong Then
            oFrm.FormulaText = txtVBALongsFormula.Text
            oFrm.LongCondition = True
        Else
            oFrm.FormulaText = txtVBAShortsFormula.Text
            oFrm.LongCondition = False
        End If
        AddHandler oFrm.ApplyButtonClick, AddressOf frmFormulaBuilder_ApplyButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        AddHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked
    End Sub

    ''' <summary>
    ''' Detaches the three handlers attached in InitializeFormulaBuilder, then closes the dialog,
    ''' which ends its ShowDialog call.
    ''' </summary>
    Private Sub TerminateFormulaBuilder(ByVal oFrm As frmFormulaBuilder)
        RemoveHandler oFrm.ApplyButtonClick, AddressOf frmFormulaBuilder_ApplyButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        RemoveHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked
        oFrm.Close()
    End Sub

    Public Sub frmFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)

    End Sub

    Public Sub frmFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
        TerminateFormulaBuilder(sender)
    End Sub

    Public Sub frmFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
        ' Routes the edited text using the LongCondition flag that InitializeFormulaBuilder set on
        ' this dialog.
        If CType(sender, frmFormulaBuilder).LongCondition Then
            txtVBALongsFormula.Text = e.FormulaText
        Else
            txtVBAShortsFormula.Text = e.FormulaText
        End If

        TerminateFormulaBuilder(sender)
    End Sub

End Class
