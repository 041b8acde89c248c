' Dialog that lets the user pick a name to save under, showing the names already in use and
' validating the typed name before reporting it. Initialize fills the list view and keeps the
' used-name list, which the Save click later searches to decide whether the name overwrites an
' existing one. Typing and list selection both feed txtSaveAs, whose length is capped at
' MaxNameLength by the TextChanged and KeyPress handlers together. On a valid save the form raises
' SaveButtonClick with the name and the overwrite flag, then sets DialogResult to OK.
Imports NSEditor
Imports CallaRo.modLocalize
Imports System.Text.RegularExpressions

Public Class frmSaveAs
    Inherits CallaRo.frmBase

    Private moNamedFormulaMgr As CNamedFormulaMgr ' The manager for the current code project.
    ''' <summary>
    ''' Upper bound on characters in txtSaveAs, enforced by both the KeyPress and TextChanged
    ''' handlers; it is 60 unless MaxNameLength changes it.
    ''' </summary>
    Private mnMaxNameLength As Integer = 60
    ''' <summary>
    ''' While this pattern is empty, IsValidName returns True at once and skips every check,
    ''' including the blank-name and keyword checks.
    ''' </summary>
    Private msValidationPattern As String = ""
    Private msValidationMessage As String = ""

    ''' <summary>
    ''' Set by Initialize and searched by cmdSave_Click, so Initialize must run before the user can
    ''' press Save.
    ''' </summary>
    Private masUsedNames As ArrayList ' List of active names within the current code project.


    ' Denotes that the current name is overwriting an existing user-defined name.
    Private mbIsOverriding As Boolean

    ' Initiates a save with 'sSelectName' when btnSave is pressed.

    Public Event SaveButtonClick( _
      ByVal sSelectedName As String, _
      ByVal bIsOverRiding As Boolean)

    Public Property MaxNameLength() As Integer
        Get
            Return mnMaxNameLength
        End Get
        Set(ByVal Value As Integer)
            mnMaxNameLength = Value
        End Set
    End Property

    Private Property ValidationPattern() As String
        Set(ByVal Value As String)
            msValidationPattern = Value
        End Set
        Get
            Return msValidationPattern
        End Get
    End Property

    Private Property ValidationMessage() As String
        Set(ByVal Value As String)
            msValidationMessage = Value
        End Set
        Get
            Return msValidationMessage
        End Get
    End Property

    Public ReadOnly Property SelectedName() As String
        Get
            Return txtSaveAs.Text
        End Get
    End Property

    Public Property IsOverriding() As Boolean
        Get
            Return mbIsOverriding
        End Get
        Set(ByVal Value As Boolean)
            mbIsOverriding = Value
        End Set
    End Property
#Region "Initialization Codes"

    ''' <summary>
    ''' Call this before the dialog is used: it fills the list view and stores a reference to the
    ''' same list for the overwrite lookup in cmdSave_Click.
    ''' </summary>
    Public Sub Initialize(ByVal sDefaultName As String,
                          ByVal asUsedNames As ArrayList)

        LoadUsedNames(asUsedNames)
        masUsedNames = asUsedNames
        txtSaveAs.Text = sDefaultName
    End Sub

    ''' <summary>
    ''' Until this is called the pattern stays empty, so any name is accepted.
    ''' </summary>
    Public Sub AddValidationSettings(ByVal sValidationPattern As String,
                                     ByVal sValidationMessage As String)

        ValidationPattern = sValidationPattern
        ValidationMessage = sValidationMessage
    End Sub

    Private Sub frmSaveToLibrary_Activated(ByVal sender As Object,
                                           ByVal e As EventArgs) Handles Me.Activated

        ' Selecting the whole name on activation lets the user type straight over the default
        ' name.
        txtSaveAs.SelectionStart = 0
        txtSaveAs.SelectionLength = txtSaveAs.Text.Length
        txtSaveAs.Focus()
    End Sub

    Private Sub LoadUsedNames(ByVal colUsedNames As ArrayList)

        For Each sName As String In colUsedNames
            Dim lvi As ListViewItem = lvCurrentNames.Items.Add(sName)
        Next
    End Sub
#End Region

#Region "Private Name Validation"


    ''' <summary>
    ''' Checks run in order: blank, reserved keyword, then pattern match. The first failure sets
    ''' sErrorMsg and returns False.
    ''' </summary>
    Private Function IsValidName(ByVal sNewName As String,
                                 ByRef sErrorMsg As String) As Boolean

        If ValidationPattern.Length = 0 Then Return True

        ' Is this an empty name?
        If sNewName.Trim.Length = 0 Then
            sErrorMsg = "The new name must contain one or more alphanumeric characters."
            Return False
        End If

        ' Is this name an Dalriza keyword?
        If CIDE.IsDalrizaKeyword(sNewName) Then
            sErrorMsg = "This name is a reserved keyword in OmniLanguage"
            Return False
        End If

        ' Does the name contain any illegal characters?
        Dim bRetVal As Boolean = Regex.IsMatch(sNewName, ValidationPattern, RegexOptions.IgnoreCase)

        If Not bRetVal Then
            sErrorMsg = ValidationMessage
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Private ValidationProcedure"

    Private Function PassesValidation() As Boolean

        ' Does the current name pass validation? (Same as below)
        Dim sErrorMsg As String

        ' On failure the text is re-selected so the user can retype it at once; the dialog stays
        ' open because cmdSave_Click sets DialogResult only when this returns True.
        If Not IsValidName(txtSaveAs.Text, sErrorMsg) Then
            'Msgbox then return to form to make correction
            txtSaveAs.Select(0, txtSaveAs.Text.Length)
            MessageBox.Show(sErrorMsg, _
              "Error Validating Name", _
              MessageBoxButtons.OK, _
              MessageBoxIcon.Exclamation)

            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "TextBox And ListView Controls"

    Private Sub lvCurrentNames_SelectedIndexChanged(ByVal sender As Object,
                                                    ByVal e As EventArgs) Handles lvCurrentNames.SelectedIndexChanged

        ' Clearing first means that no selection or a multiple selection leaves the box empty,
        ' which in turn disables Save through txtSaveAs_TextChanged.
        txtSaveAs.Text = ""

        If lvCurrentNames.SelectedIndices.Count = 1 Then
            txtSaveAs.Text = lvCurrentNames.SelectedItems(0).Text
        End If
    End Sub

#End Region

#Region "Button Controls"

    Private Sub cmdSave_Click(ByVal sender As Object,
                              ByVal e As EventArgs) Handles cmdSave.Click

        ' BinarySearch gives a reliable result only if masUsedNames is sorted under the same
        ' case-insensitive comparison. A non-negative index means the name already exists, so
        ' "Total" matches "TOTAL" and is flagged as overwriting.
        If PassesValidation() Then

            ' Determine whether or not user is overriding an existing name
            IsOverriding = (masUsedNames.BinarySearch(txtSaveAs.Text, New System.Collections.CaseInsensitiveComparer()) >= 0)
            ' The event is raised before DialogResult is set, so its handlers run while the dialog
            ' is still open.
            RaiseEvent SaveButtonClick(SelectedName, _
                                   IsOverriding)

            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object,
                                ByVal e As EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub lvCurrentNames_Resize(ByVal sender As Object,
                                      ByVal e As EventArgs) Handles lvCurrentNames.Resize

        ' Keeps the single column as wide as the list so that names are not cut off.
        lvCurrentNames.Columns(0).Width = lvCurrentNames.Width
    End Sub

    Private Sub txtSaveAs_TextChanged(ByVal sender As Object,
                                      ByVal e As EventArgs) Handles txtSaveAs.TextChanged

        ' Set limit for max. name length.
        If txtSaveAs.Text.Length > mnMaxNameLength Then
            ' Truncation covers text that bypasses KeyPress, such as a paste: with the limit at
            ' 60, a pasted 75-character name becomes its first 60 characters. Assigning Text here
            ' raises TextChanged again, but the second pass finds the length within the limit and
            ' stops.
            txtSaveAs.Text = txtSaveAs.Text.Substring(0, mnMaxNameLength)
        End If

        ' Save is enabled only for a name with at least one non-space character.
        cmdSave.Enabled = txtSaveAs.Text.Trim.Length > 0
    End Sub

    Private Sub txtSaveAs_KeyPress(ByVal sender As Object,
                                   ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSaveAs.KeyPress

        'This catches the input when the limit is reached.
        ' Cannot use Handled = True in TextChange Event because 'TextChanged' 
        ' is raised after Control is updated.

        If txtSaveAs.Text.Length >= mnMaxNameLength AndAlso Not Char.IsControl(e.KeyChar) Then
            ' Control characters such as Backspace still get through, so a full box can still be
            ' edited down.
            e.Handled = True
            Beep()
        End If
    End Sub
#End Region

    Protected Overrides Sub TranslateForm()

        ' Every caption goes through TL so the form follows the active localization.
        Me.Text = TL("Save To Criteria Library")

        cmdSave.Text = TL("&Save")
        cmdCancel.Text = TL("&Cancel")


        lblSaveAs.Text = TL("Save As")

    End Sub

End Class
