' Lets the user create a market filter or edit an existing one, then validates the input and
' test-compiles the formula before the dialog may close. The caller sets MarketFilterEdit before
' showing the form: Nothing means a new filter with default fields, otherwise the fields are
' filled from that filter and Save As is offered. OK stores its validation result in mbErrors, and
' FormClosing reads that flag to keep the dialog open after a failed check. Save As compiles, asks
' for a new name, raises MarketBalanceSaveAs, then replaces MarketFilterEdit with the filter
' stored under the new name. The formula editor is created in code, and the formula builder dialog
' can overwrite its text.
Imports CALMEVIA.CIDE
Imports CALMEVIA.Helpers
Imports System.Runtime.InteropServices
Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix.modAppUtils
Imports NSVotingEngineResource
Imports Editor

Public Class frmDSSMarketFilter

    ''' <summary>
    ''' When True, FormClosing cancels the close; btnOK sets it from validation, and Save As and
    ''' Cancel clear it.
    ''' </summary>
    Private mbErrors As Boolean

    ''' <summary>
    ''' Set by the caller before the form loads; Nothing selects new-filter mode, and after a
    ''' successful Save As it holds the filter stored under the new name.
    ''' </summary>
    Public MarketFilterEdit As CDSSMarketFilter
    ''' <summary>
    ''' After raising this, btnSaveAs requires the manager to hold a filter under sNewName and
    ''' throws if it does not, so the handler must have stored the copy by the time it returns.
    ''' </summary>
    Public Event MarketBalanceSaveAs(ByVal sOldName As String, ByVal sNewName As String) 'the form terminates after calling the Close method

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, because the editor is added to pnlVBAFormula and sized
        ' from it.
        AddEditorControl()
    End Sub

    ''' <summary>
    ''' Created in AddEditorControl rather than by the designer.
    ''' </summary>
    Private WithEvents txtVBAFormula As TextEditorControl

    Private Sub frmDSSSignalRank_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Blocks the close that OK triggers whenever its validation failed.
        e.Cancel = mbErrors
    End Sub

#Region "Form"
    Private Sub frmDSSMarketFilter_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        FillTimeframeCombo()

        If MarketFilterEdit IsNot Nothing Then
            Me.Text = TL("Edit " & MarketFilterEdit.Name)
            FillUIFromMarketFilter(MarketFilterEdit)

            'name not editable when editing
            grpName.Visible = False
            btnSaveAs.Visible = True

            'move bottom group up to name group's position
            grpVBAFormula.Top = grpName.Top
            grpVBAFormula.Height += grpName.Height
        Else
            grpName.Visible = True
            btnSaveAs.Visible = False

            ' The UI shows percentages from 0 to 100, while the filter stores fractions;
            ' FillUIFromMarketFilter multiplies by 100.
            txtMinLongPerc.Text = "0"
            txtMaxLongPerc.Text = "100"
        End If

    End Sub

    Private Sub frmDSSMarketFilter_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        If MarketFilterEdit IsNot Nothing Then
            ' Runs on every activation, not just the first, so focus returns to the editor (edit)
            ' or the name box (new).
            txtVBAFormula.Focus()
        Else
            txtName.Focus()
        End If
    End Sub

    Private Sub frmDSSMarketFilter_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' SelectNextControl is called with tabStopOnly True, so the editor, whose TabStop is
        ' False, is skipped; Tab inside the editor is left to the editor.
        If e.KeyData = Keys.Tab And Not Me.ActiveControl Is txtVBAFormula Then
            Me.SelectNextControl(Me.ActiveControl, True, True, False, True)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The Click handler runs before the modal dialog closes, so the result is known when
        ' FormClosing checks mbErrors. The flag stays True until a later OK passes, or Save As or
        ' Cancel clears it.
        mbErrors = Not ValidateUserInput()
    End Sub

    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        ' Kept before MarketFilterEdit is overwritten, so the error message can name the original
        ' filter.
        Dim sFilterName As String = MarketFilterEdit.Name
        Dim sCompileErrors As String = Nothing
        Dim setCompiled As New Generic.HashSet(Of String)
        ' In edit mode txtName still holds the existing name from FillUIFromMarketFilter, so the
        ' current UI script is saved under that name before the whole market-filter project is
        ' compiled.
        GetMarketFilterFromUI.SaveScript(setCompiled)
        ' On a compile error the form stays open and no new name is requested.
        If Not CALMEVIA.CIDE.GetInstance.Compile(enuVBACompileProject.ProjectMarketFilters, "", False, False, False, False, Now, sCompileErrors) Then
            MsgBox("Compile error: " & vbNewLine & sCompileErrors, MsgBoxStyle.Exclamation, "Market Filter Compile Errors")
            Exit Sub
        End If

        Dim sNewMarketFilter As String = InputBox(TL("Enter the name for the market balance:"), "Save Market Balance As")
        ' An empty entry, which is also what InputBox returns on Cancel, aborts without changes.
        If sNewMarketFilter = "" Then Exit Sub

        If CDSSMarketFilterManager.Instance.ContainsMarketFilter(sNewMarketFilter) Then
            MsgBox(TL("Market balance %1 already exists.", sNewMarketFilter), MsgBoxStyle.Exclamation, TL("Existing Market Balance"))
            Exit Sub
        End If
        ' Applies the remaining name rules: file-name characters, .NET identifier form and
        ' reserved keywords.
        If Not IsValidMarketFilterName(sNewMarketFilter) Then Exit Sub

        RaiseEvent MarketBalanceSaveAs(MarketFilterEdit.Name, sNewMarketFilter)

        ' TryGetMarketFilter writes the found filter straight into MarketFilterEdit.
        If Not CDSSMarketFilterManager.Instance.TryGetMarketFilter(sNewMarketFilter, MarketFilterEdit) Then Throw New ApplicationException(TL("Failed to save market balance %1 as %2", sFilterName, sNewMarketFilter))

        ' Clearing the flag lets FormClosing allow this close; the result is Cancel, so the caller
        ' learns of the copy through MarketFilterEdit rather than an OK result.
        mbErrors = False
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' A failed OK may have left an invalid script in the project from ValidateUserInput, so
        ' the manager recompiles; clearing the flag lets the dialog close.
        If mbErrors Then
            'restore the market filters to a valid state
            mbErrors = False
            CDSSMarketFilterManager.Instance.Compile()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which shows its own message. For example,
    ''' "My Filter" passes the identifier check as "MyFilter", since spaces are stripped only for
    ''' that test, while the keyword check uses the name with its spaces.
    ''' </summary>
    Friend Shared Function IsValidMarketFilterName(ByVal sName As String) As Boolean
        If CDSSMarketFilterManager.Instance.ContainsMarketFilter(sName) Then
            MsgBox(TL("Market balance %1 already exists.", sName), MsgBoxStyle.Exclamation, TL("Existing Market Balance"))
            Return False
        ElseIf Not PelviLix.modAppUtils.ValidFileName(sName, "", Nothing) Then
            MsgBox(TL("Invalid market balance name.%Market balance names cannot contain the following characters: \/:?*""<>|", vbNewLine), MsgBoxStyle.Exclamation, TL("Invalid Market Filter Name"))
            Return False
        ElseIf Not CALMEVIA.CIDE.IsValidNETName(sName.Replace(" ", "")) Then
            MsgBox(TL("Invalid market balance name."), MsgBoxStyle.Information, TL("Invalid Market Balance Name"))
            Return False
        ElseIf TextEditorControl.IsValidKeyWord(sName) Then
            MsgBox(TL("This name is a reserved keyword."), MsgBoxStyle.Information, TL("Reserved Name"))
            Return False
        Else
            Return True
        End If
    End Function

#Region "Validation"
    ''' <summary>
    ''' Stops at the first failing field and shows its message. The max counts only need IsNumeric,
    ''' so "2.5" passes, while each percentage must parse as a Single within 0 to 100: "50" passes,
    ''' and "150" or "abc" fail.
    ''' </summary>
    Private Function ValidateUserInput() As Boolean
        Dim sCompileErrors As String = Nothing
        Dim setCompiled As New Generic.HashSet(Of String)

        'check form input for errors
        If txtName.Text.Trim.Length = 0 Then
            MsgBox(TL("Please enter a market filter name"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")
            Return False
        End If
        If txtSymbol.Text.Trim.Length = 0 Then
            MsgBox(TL("Please enter a symbol"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")

            Return False
        End If
        If Not IsNumeric(txtMaxLongs.Text) Then
            MsgBox(TL("Please enter a valid number for maximumum number of longs"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")
            Return False
        End If
        If Not IsNumeric(txtMaxShorts.Text) Then
            MsgBox(TL("Please enter a valid number for maximumum number of shorts"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")
            Return False
        End If
        Dim fTemp As Single
        If Not Single.TryParse(txtMinLongPerc.Text, fTemp) _
            OrElse Not (fTemp >= 0 And fTemp <= 100) Then
            MsgBox(TL("Please enter a valid number between 0 and 100 for minimum long percentage"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")
            Return False
        End If
        If Not Single.TryParse(txtMaxLongPerc.Text, fTemp) _
            OrElse Not (fTemp >= 0 And fTemp <= 100) Then
            MsgBox(TL("Please enter a valid number between 0 and 100 for maximum long percentage"), MsgBoxStyle.Exclamation, "Market Filter Input Errors")
            Return False
        End If

        'try compiling formula if valid filter
        Dim oTestMarketFilter As CDSSMarketFilter = GetMarketFilterFromUI()
        oTestMarketFilter.SaveScript(setCompiled)
        If Not CALMEVIA.CIDE.GetInstance.Compile(enuVBACompileProject.ProjectMarketFilters, "", False, False, False, False, Now, sCompileErrors) Then
            MsgBox("Compile error: " & vbNewLine & sCompileErrors, MsgBoxStyle.Exclamation, "Market Filter Compile Errors")
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Editor Control"
    Private Sub AddEditorControl()

        txtVBAFormula = New TextEditorControl(True, AppPath, msLanguageDll, True, True)

        pnlVBAFormula.Controls.Add(txtVBAFormula)
        ' Sized to the panel it was just added to.
        InitializeEditorControl(txtVBAFormula, pnlVBAFormula.Size)
    End Sub

    Private Sub FillTimeframeCombo()
        cmbTimeframe.Items.Clear()

        ' Offsets are listed from +5 down to -5, so the list index is 5 minus the offset.
        cmbTimeframe.Items.Add(New ListItem(5, "Current+5"))
        cmbTimeframe.Items.Add(New ListItem(4, "Current+4"))
        cmbTimeframe.Items.Add(New ListItem(3, "Current+3"))
        cmbTimeframe.Items.Add(New ListItem(2, "Current+2"))
        cmbTimeframe.Items.Add(New ListItem(1, "Current+1"))
        cmbTimeframe.Items.Add(New ListItem(0, "Current"))
        cmbTimeframe.Items.Add(New ListItem(-1, "Current-1"))
        cmbTimeframe.Items.Add(New ListItem(-2, "Current-2"))
        cmbTimeframe.Items.Add(New ListItem(-3, "Current-3"))
        cmbTimeframe.Items.Add(New ListItem(-4, "Current-4"))
        cmbTimeframe.Items.Add(New ListItem(-5, "Current-5"))

        cmbTimeframe.SelectedIndex = 5 '0 Current
    End Sub

    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, ByVal size As System.Drawing.Size)
        With txtIDEControl
            .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            .AllowDrop = True
            .IsIconBarVisible = False
            .Size = size
            .BorderStyle = BorderStyle.FixedSingle
            .TabStop = False 'needed to as button click event fails to kick off even though tabstop=false set in designer
            .ShowHRuler = False
            .ShowVRuler = False
            .Intellisense()
            .ShowLineNumbers = False
            .AutoScrollMargin = New Size(0, 0)
            ' The Double halves are converted implicitly with banker's rounding: a width of 401
            ' gives 200.5, which becomes 200.
            .SetAutoScrollMargin((.Width) / 2, (.Height) / 2)
        End With
    End Sub

    ''' <summary>
    ''' Places the editor exactly over the label's bounds.
    ''' </summary>
    Private Sub ResizeEditorControl(ByRef txtIDEControl As TextEditorControl, ByRef lblSizeGuide As Label)
        With txtIDEControl
            .Location = lblSizeGuide.Location
            .Size = lblSizeGuide.Size
        End With
    End Sub
#End Region

#Region "Market Filter"
    ''' <summary>
    ''' The name comes from txtName; FillMarketFilterFromUI copies the other fields into the new
    ''' object.
    ''' </summary>
    Public Function GetMarketFilterFromUI() As CDSSMarketFilter
        Dim oFilter As New CDSSMarketFilter(txtName.Text)

        FillMarketFilterFromUI(oFilter)

        Return oFilter
    End Function

    'Copy Market Filter to UI
    Private Sub FillUIFromMarketFilter(ByVal oMarketFilter As CDSSMarketFilter)
        txtName.Text = oMarketFilter.Name
        txtSymbol.Text = oMarketFilter.Symbol
        txtVBAFormula.Text = oMarketFilter.Formula
        SelectTimframeItem(cmbTimeframe, oMarketFilter.Timeframe)
        txtMaxLongs.Text = oMarketFilter.MaxLongs.ToString
        txtMaxShorts.Text = oMarketFilter.MaxShorts.ToString
        ' Stored fractions are shown as percentages, so 0.25 appears as "25".
        txtMaxLongPerc.Text = (oMarketFilter.MaxLongsPerc * 100).ToString
        txtMinLongPerc.Text = (oMarketFilter.MinLongsPerc * 100).ToString
    End Sub

#End Region

#Region "Formula Builder"

    Private Sub btnEditFormula_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditFormula.Click

        'edit formula
        Dim oFrm As New CALMEVIA.frmFormulaBuilder
        InitializeFormulaBuilder(oFrm, True)
        ' Modal; the OK handler copies the builder's formula into the editor before this returns,
        ' and the form is disposed afterwards.
        oFrm.ShowDialog()
        oFrm.Dispose()
        oFrm = Nothing

    End Sub

    Private Sub InitializeFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder, ByVal bLong As Boolean)
        ' Only OK and Cancel stay available, so the Apply handler needs no logic.
        oFrm.Initialize(TL("Edit Market Balance Formula"), Editor.Enums.UserType.DSSMarketFilter)

        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowApplyButton = False
        oFrm.ShowSymbolButton = False

        oFrm.FormulaText = txtVBAFormula.Text

        oFrm.StartPosition = FormStartPosition.CenterParent

        ' Added each time a builder opens and removed in TerminateFormulaBuilder, so no builder
        ' keeps references to this form after it closes.
        AddHandler oFrm.ApplyButtonClick, AddressOf Me.frmFormulaBuilder_ApplyButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf Me.frmFormulaBuilder_CancelButtonClicked
        AddHandler oFrm.OKButtonClick, AddressOf Me.frmFormulaBuilder_OKButtonClicked

    End Sub

    Private Sub TerminateFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)
        RemoveHandler oFrm.ApplyButtonClick, AddressOf Me.frmFormulaBuilder_ApplyButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf Me.frmFormulaBuilder_CancelButtonClicked
        RemoveHandler oFrm.OKButtonClick, AddressOf Me.frmFormulaBuilder_OKButtonClicked

        ' Closing the builder ends its ShowDialog in btnEditFormula_Click.
        oFrm.Close()
    End Sub

    Public Sub frmFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
    End Sub

    Public Sub frmFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        ' The sender is the builder itself, passed as Object and converted implicitly.
        TerminateFormulaBuilder(sender)
    End Sub

    Public Sub frmFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        ' Copied before the builder closes, so the text is still available from the event.
        txtVBAFormula.Text = e.FormulaText
        TerminateFormulaBuilder(sender)
    End Sub


#End Region


End Class
