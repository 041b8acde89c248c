' A dialog that stores a copy of a criteria rule in the criteria rule library under a name the
' user picks. The caller passes the rule to Initialize, which lists the library's existing names
' and proposes a name. The Save handler checks the trimmed name and asks before replacing an
' editable rule. It refuses a protected rule, and otherwise adds the rule as a new entry.
' DialogResult becomes OK only when the library accepts the rule. Name length is capped by both
' the TextChanged and KeyPress handlers.
Option Strict On
Option Explicit On 

Imports CallaRo.modLocalize

Public Class frmSaveToLibrary
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Cached library reference, filled on first use through CriteriaLibrary rather than at
    ''' construction.
    ''' </summary>
    Private moCriteriaLibrary As CCriteriaRuleLibrary
    Private moCurrentCriteriaRule As CCriteriaRule

    ''' <summary>
    ''' Name length cap: longer text is truncated in TextChanged, and KeyPress rejects further
    ''' typing.
    ''' </summary>
    Private Const RULENAME_MAXLENGTH As Integer = 60


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Public Property CurrentCriteriaRule() As CCriteriaRule
        Get
            Return moCurrentCriteriaRule
        End Get
        Set(ByVal Value As CCriteriaRule)
            moCurrentCriteriaRule = Value
        End Set
    End Property


    Private ReadOnly Property CriteriaLibrary() As CCriteriaRuleLibrary
        Get
            ' The first access calls GetInstance, and later accesses reuse the stored reference.
            If moCriteriaLibrary Is Nothing Then
                moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance()
            End If

            Return moCriteriaLibrary
        End Get
    End Property


    ''' <summary>
    ''' Must run with a rule before Save is clicked, since the Save handler calls CopyTo on the
    ''' stored rule. An unnamed rule gets a library-generated name based on "New Criteria". A named
    ''' rule keeps its own name, so Save then defaults to replacing it.
    ''' </summary>
    Public Sub Initialize(ByRef oCriteriaRule As CCriteriaRule)

        Dim sName As String

        moCurrentCriteriaRule = oCriteriaRule

        LoadCurrentRuleNames()

        If Not oCriteriaRule.IsNamed Then
            sName = CriteriaLibrary.FindNewRuleName("New Criteria", False)
        Else
            sName = oCriteriaRule.Name
        End If

        txtSaveAs.Text = sName

    End Sub


    Private Sub frmSaveToLibrary_Activated(ByVal sender As Object, ByVal e As EventArgs) _
    Handles MyBase.Activated

        ' Selecting the whole name on each activation lets the first keystroke overwrite the
        ' proposal.
        txtSaveAs.SelectionStart = 0
        txtSaveAs.SelectionLength = txtSaveAs.Text.Length
        txtSaveAs.Focus()
    End Sub


    Private Sub LoadCurrentRuleNames()

        Dim oCriteriaRule As CCriteriaRule

        For Each oCriteriaRule In CriteriaLibrary
            ' One list item per library rule, in the library's enumeration order.
            lvCurrentNames.Items.Add(oCriteriaRule.Name)
        Next
    End Sub


    Private Sub lvCurrentNames_SelectedIndexChanged(ByVal sender As Object, _
    ByVal e As EventArgs) Handles lvCurrentNames.SelectedIndexChanged

        ' Clearing first means deselecting leaves the box empty. An empty box disables Save
        ' through TextChanged.
        txtSaveAs.Text = ""

        If lvCurrentNames.SelectedIndices.Count = 1 Then
            txtSaveAs.Text = lvCurrentNames.SelectedItems(0).Text
        End If
    End Sub


    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdSave.Click

        Dim sName As String
        Dim oNewCriteriaRule As CCriteriaRule


        sName = txtSaveAs.Text.Trim()
        ' The library receives a separate CCriteriaRule filled by CopyTo, not the caller's object.
        oNewCriteriaRule = New CCriteriaRule("")
        moCurrentCriteriaRule.CopyTo(oNewCriteriaRule, True)

        'Validate there's a name on the goods
        If sName.Length = 0 Then
            ' Trimming sends a name made only of spaces here.
            MessageBox.Show(TL("The Criteria Rule name must contain one or more alphanumeric characters."), _
                TL("OmniScan Criteria Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' For an existing name, an editable rule is replaced only after Yes, and a protected rule
        ' is refused. In both cases the add path below is skipped.
        If CriteriaLibrary.RuleNameExists(sName) Then

            If CriteriaLibrary.GetRuleByName(sName).IsEditable Then
                If MessageBox.Show(TL(String.Format("The Criteria Rule '{0}' already exists.", sName)) _
                & vbNewLine & TL("Do you want to replace the existing Criteria?"), TL("OmniScan Criteria Library"), _
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning) _
                = DialogResult.No Then

                    Exit Sub
                End If

                ' The caller's rule and the stored copy both take the chosen name.
                moCurrentCriteriaRule.Name = sName
                oNewCriteriaRule.Name = sName
                CriteriaLibrary.UpdateRule(sName, oNewCriteriaRule)
                Me.DialogResult = DialogResult.OK
                Exit Sub
            Else
                MessageBox.Show(TL(String.Format("The Criteria Rule '{0}' already exists.", sName)) _
                & vbNewLine & TL("The existing Criteria Rule is protected and cannot be replaced."), TL("OmniScan Criteria Library"), _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' If AddSavedRule returns False, the dialog stays open with a warning and DialogResult
        ' unchanged.
        If CriteriaLibrary.AddSavedRule(sName, oNewCriteriaRule) Then
            moCurrentCriteriaRule.Name = sName
        Else
            ' Unable to save the current rule.
            MessageBox.Show(TL(String.Format("The Criteria Rule '{0}' could not be saved.", sName)), _
                TL("OmniScan Criteria Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK

    End Sub


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdCancel.Click

        Me.DialogResult = DialogResult.Cancel
    End Sub


    Private Sub lvCurrentNames_Resize(ByVal sender As Object, ByVal e As EventArgs) _
    Handles lvCurrentNames.Resize

        ' Keeps the single column as wide as the list view.
        lvCurrentNames.Columns.Item(0).Width = lvCurrentNames.Width
    End Sub


    Private Sub txtSaveAs_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles txtSaveAs.TextChanged

        If txtSaveAs.Text.Length > RULENAME_MAXLENGTH Then
            ' Handles pasted or assigned text, e.g. a 75-character paste is cut to its first 60
            ' characters.
            txtSaveAs.Text = txtSaveAs.Text.Substring(0, RULENAME_MAXLENGTH)
        End If

        ' Save is enabled only when the name holds at least one non-space character.
        cmdSave.Enabled = (txtSaveAs.Text.Trim.Length > 0)

    End Sub


    Private Sub txtSaveAs_KeyPress(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSaveAs.KeyPress

        ' Once the box holds 60 characters, every typed character except Backspace is rejected
        ' with a beep, even over a selection.
        If txtSaveAs.Text.Length >= RULENAME_MAXLENGTH AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
            Beep()
            Exit Sub
        End If
    End Sub


    Protected Overrides Sub TranslateForm()
        ' Applies localized captions through TL.
        Me.Text = TL("Save To Criteria Library")
        cmdSave.Text = TL("Save")
        cmdCancel.Text = TL("Cancel")
        lblSaveAs.Text = TL("Save As")
    End Sub

End Class
