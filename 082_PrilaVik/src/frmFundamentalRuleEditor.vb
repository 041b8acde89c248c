' A modal editor for a single range criterion on a fundamental field. It keeps a working copy of
' the rule that the user edits and a last-applied copy, and it reports changes to its owner
' through events. Initialize must run first: it reads the stored settings, copies the passed rule
' into both copies and loads the range control. Edits from the range control or the description
' box mark the form dirty. When instant update is on, they are pushed at once through UpdateRule
' and RaiseUpdateEvent; otherwise Apply or OK pushes them. Cancel, or declining to save on close,
' re-raises the applied copy once earlier updates were raised, and both save buttons lead to a
' name dialog whose handler writes to the criteria library and closes the form.
Imports System.ComponentModel
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports VeltaDor

Public Class frmFundamentalRuleEditor
    Inherits frmBase

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Declared WithEvents so SaveToLibrarySuccess can handle its SaveButtonClick. Each save
    ''' creates a fresh instance, and it is disposed and set to Nothing once ShowDialog returns.
    ''' </summary>
    Private WithEvents mfrmSaveAsDlg As New frmSaveAs

#End Region

#Region " Constants "

    ''' <summary>
    ''' Section and key names in the per-user settings file. Initialize reads these same names and
    ''' the Closing handler writes them, so changing one side alone loses the stored value.
    ''' </summary>
    Private Const INI_FUNDRULE_SECTION As String = "FundamentalRuleEditor"
    Private Const INI_INSTANTUPDATE As String = "InstantUpdate"
    Private Const INI_USINGPERCENT As String = "UsingPercent"

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Backing flag shared by IsDirty and RequiresFullUpdate; its value also decides whether Apply
    ''' is enabled.
    ''' </summary>
    Private mbRuleDirty As Boolean
    ''' <summary>
    ''' Working copy that edits and UpdateRule act on; it is the rule raised by Apply, OK and
    ''' instant updates.
    ''' </summary>
    Private moCurrentCriteriaRule As CCriteriaRule
    ''' <summary>
    ''' Snapshot taken at Initialize, Apply and a library save. Cancel and the "No" answer on close
    ''' raise it again to undo updates the owner has already received.
    ''' </summary>
    Private moAppliedCriteriaRule As CCriteriaRule
    Private mbSuspendUpdateEvent As Boolean
    ''' <summary>
    ''' Records that a RaiseUpdateEvent was swallowed while events were suspended, so that resuming
    ''' can raise it once.
    ''' </summary>
    Private mbUpdateEventNeeded As Boolean
    ''' <summary>
    ''' True only during Initialize, so that assigning txtDescription.Text there does not mark the
    ''' rule dirty or raise UpdateDescription.
    ''' </summary>
    Private mbLoadingCriteriaRule As Boolean
    Private mbIsDirty As Boolean
    ''' <summary>
    ''' Set once UpdateCriteriaRule has actually been raised. Only then is there anything to revert
    ''' on Cancel or on a "No" when closing.
    ''' </summary>
    Private mbEverUpdated As Boolean
    ''' <summary>
    ''' When True, the Closing handler skips its save prompt. OK, Cancel and a successful library
    ''' save set it, and Initialize sets it for the add/edit named rule mode.
    ''' </summary>
    Private mbClosingOnPurpose As Boolean

#End Region


#Region " Events "

    ''' <summary>
    ''' All events pass the rule ByRef. UpdateCriteriaRule carries either the working copy or, when
    ''' reverting, the applied snapshot.
    ''' </summary>
    Public Event UpdateCriteriaRule(ByRef oCriteriaRule As CCriteriaRule)
    Public Event UpdateDescription(ByRef oCriteriaRule As CCriteriaRule)
    Public Event SaveToLibraryClick(ByRef oCriteriaRule As CCriteriaRule)
    Public Event SavedRuleUpdated(ByRef oCriteriaRule As CCriteriaRule)
    Public Event NewRuleSaved(ByRef oCriteriaRule As CCriteriaRule)

#End Region


#Region " Public Properties "

    Public Property CurrentCriteriaRule() As CCriteriaRule
        Get
            Return moCurrentCriteriaRule
        End Get
        Set(ByVal value As CCriteriaRule)
            moCurrentCriteriaRule = value
        End Set
    End Property

#End Region


#Region " Properties "

    Private Property AppliedCriteriaRule() As CCriteriaRule
        Get
            Return moAppliedCriteriaRule
        End Get
        Set(ByVal value As CCriteriaRule)
            moAppliedCriteriaRule = value
        End Set
    End Property

    ''' <summary>
    ''' The setter enables Apply in step with the flag, so Apply is available only while changes are
    ''' unapplied.
    ''' </summary>
    Private Property IsDirty() As Boolean
        Get
            Return mbRuleDirty
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Enabled = bValue
            mbRuleDirty = bValue
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same flag as IsDirty, so setting either one also changes the other.
    ''' </summary>
    Private Property RequiresFullUpdate() As Boolean
        Get
            Return mbRuleDirty
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Enabled = bValue
            mbRuleDirty = bValue
        End Set
    End Property

    ''' <summary>
    ''' Turning suspension off flushes a deferred update. If three edits arrive while suspended,
    ''' each raise only sets mbUpdateEventNeeded, and resuming rebuilds the rule and raises one
    ''' event.
    ''' </summary>
    Public Property SuspendUpdateEvent() As Boolean
        Get
            Return mbSuspendUpdateEvent
        End Get
        Set(ByVal bValue As Boolean)
            mbSuspendUpdateEvent = bValue
            If Not mbSuspendUpdateEvent AndAlso mbUpdateEventNeeded Then
                UpdateRule(CurrentCriteriaRule)
                RaiseUpdateEvent(CurrentCriteriaRule)
            End If
        End Set
    End Property

    Public Property ShowSaveToLibraryButton() As Boolean
        Get
            Return Me.cmdAddToLibrary.Visible
        End Get
        Set(ByVal bValue As Boolean)
            cmdAddToLibrary.Visible = bValue
        End Set
    End Property

    Public Property ShowApplyButton() As Boolean
        Get
            Return cmdApply.Visible
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Visible = bValue
        End Set
    End Property

#End Region

    '**************************************************************************************************
    '* Procedure: Initialize
    '* Args(s):  CCriteriaRule,  Boolean
    '*
    '* Comments: Do Not Show SaveAs Dialog
    '**************************************************************************************************
    Public Sub Initialize(ByRef oCriteriaRule As CCriteriaRule, ByVal bAddEditNamedRule As Boolean)
        Dim oIniFile As CIni
        Dim bUsingPercent As Boolean

        ' Settings come from a file under the user's application path. LoadData is given True as
        ' the default for both keys.
        oIniFile = New CIni(modAppUtils.UserAppPath + "\OT.otd", "INI")

        ' Set before the description is assigned so that its TextChanged handler returns early.
        mbLoadingCriteriaRule = True
        mbClosingOnPurpose = False
        ' Starting dirty enables Apply right away, and it means OK pushes the rule even when
        ' nothing was edited.
        IsDirty = True

        Me.ctlFundamentalRange.IsInstantRuleUpdateOn = oIniFile.LoadData(INI_FUNDRULE_SECTION, INI_INSTANTUPDATE, True)
        bUsingPercent = oIniFile.LoadData(INI_FUNDRULE_SECTION, INI_USINGPERCENT, True)

        oIniFile.RestoreFormPosition(Me, MyBase.Name, Me.Location, Me.Size)

        oIniFile.Dispose()

        txtDescription.Text = oCriteriaRule.Description

        ' The form edits two instances of its own rather than the passed object, and CopyTo fills
        ' both from it. The caller's rule therefore changes only through what its event handlers
        ' do.
        CurrentCriteriaRule = New CCriteriaRule("")
        AppliedCriteriaRule = New CCriteriaRule("")

        oCriteriaRule.CopyTo(CurrentCriteriaRule, True)
        oCriteriaRule.CopyTo(AppliedCriteriaRule, True)

        ' Must follow the copy, because SetFormTitle reads the name and IsNamed from the working
        ' copy.
        SetFormTitle()

        ' The control is initialized before the rule is loaded into it, and the percentage choice
        ' stored in the settings file is passed along.
        Me.ctlFundamentalRange.Initialize()

        Me.ctlFundamentalRange.LoadCriteriaRule(CurrentCriteriaRule, bUsingPercent)
        ' In named-rule mode, closing counts as intentional, so the Closing handler never prompts.
        ' An unnamed rule gets the "Save As..." button and a named one gets "Save".
        mbClosingOnPurpose = bAddEditNamedRule

        If mbClosingOnPurpose Then
            ChangeToSaveUI(CurrentCriteriaRule.IsNamed = False)
        End If


        ' Cleared only after every control has been filled, so later description edits count as
        ' user changes.
        mbLoadingCriteriaRule = False
    End Sub

    '**************************************************************************************************
    '* Procedure: ChangeToSaveUI
    '* Args(s): 
    '* Returns: 
    '* Comments: 
    '**************************************************************************************************
    Private Sub ChangeToSaveUI(ByVal bUseSaveAs As Boolean)
        ' Hides OK, Apply, the library button and the instant-update toggle, which leaves the save
        ' button as the only way to commit. Making it the AcceptButton lets Enter trigger it.
        cmdOK.Visible = False
        cmdApply.Visible = False
        Me.cmdAddToLibrary.Visible = False

        Me.ctlFundamentalRange.ShowInstantRuleUpdate = False

        cmdSaveNamedRule.Text = CType(IIf(bUseSaveAs, TL("Save As..."), TL("Save")), String)
        cmdSaveNamedRule.Visible = True
        Me.AcceptButton = cmdSaveNamedRule
    End Sub

    '**************************************************************************************************
    '* Procedure: SetFormTitle
    '* Args(s): 
    '* Returns: 
    '* Comments: 
    '**************************************************************************************************
    Private Sub SetFormTitle()
        Dim sTech As String

        ' For a named rule called Growth, " - Growth" replaces %1 in the title; an unnamed rule
        ' leaves %1 empty.
        sTech = CType(IIf(moCurrentCriteriaRule.IsNamed, " - " & moCurrentCriteriaRule.Name, ""), String)
        Me.Text = TL("Fundamental Criteria Editor%1", sTech)
    End Sub

    '**************************************************************************************************
    '* Procedure: RaiseUpdateEvent
    '* Args(s):  CCriteriaRule
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub RaiseUpdateEvent(ByRef oCriteria As CCriteriaRule)
        ' While suspended, this only records that an event is owed. Otherwise it copies the
        ' description box onto the working copy and then raises the given rule, which may be the
        ' applied snapshot.
        goMouse.Busy()
        If SuspendUpdateEvent Then
            mbUpdateEventNeeded = True
        Else
            mbUpdateEventNeeded = False
            CurrentCriteriaRule.Description = txtDescription.Text
            RaiseEvent UpdateCriteriaRule(oCriteria)
            mbEverUpdated = True

        End If
        goMouse.Done()
    End Sub

    '**************************************************************************************************
    '* Procedure: UpdateRule
    '* Args(s):  CCriteriaRule
    '* Returns:  Void
    '* Comments: Set final criteria for rule
    '**************************************************************************************************
    Private Sub UpdateRule(ByVal oCriteria As CCriteriaRule)
        ' Gives the working copy, together with the control's percentage flag, rule type, field
        ' names and bounds, to UpdateRule_Range. Every path that raises the working copy calls
        ' this first.
        CurrentCriteriaRule.IsUsingPercentage = ctlFundamentalRange.IsUsingPercentages
        oCriteria = goSymbolListManager.UpdateRule_Range(CurrentCriteriaRule,
                                                        ctlFundamentalRange.CriteriaRuleType,
                                                        ctlFundamentalRange.FieldShortName,
                                                        ctlFundamentalRange.FieldDisplayName,
                                                        ctlFundamentalRange.LowerValue,
                                                        ctlFundamentalRange.UpperValue)
    End Sub

    '**************************************************************************************************
    '* Procedure: ctlFundamentalRange_CriteriaRuleChanged
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub ctlFundamentalRange_CriteriaRuleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlFundamentalRange.CriteriaRuleChanged
        ' Always marks the rule dirty. With instant update on, the change is pushed at once;
        ' otherwise it waits for Apply or OK.
        IsDirty = True
        If ctlFundamentalRange.IsInstantRuleUpdateOn Then
            UpdateRule(CurrentCriteriaRule)
            RaiseUpdateEvent(CurrentCriteriaRule)
        End If
    End Sub

    '**************************************************************************************************
    '* Procedure: cmdSaveNamedRule_Click
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub cmdSaveNamedRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveNamedRule.Click
        Dim oNamedFormulaMgr As CNamedFormulaMgr
        Dim oCriteriaRuleLibrary As CCriteriaRuleLibrary
        Dim frm As frmSaveToLibrary

        oNamedFormulaMgr = CNamedFormulaMgr.GetInstance()
        oCriteriaRuleLibrary = CCriteriaRuleLibrary.GetInstance()
        frm = New frmSaveToLibrary
        ' Pulls the control's values into the rule before any save. A named rule is overwritten in
        ' the library under its existing name and the form closes with OK. An unnamed rule goes to
        ' the name dialog.
        UpdateRule(moCurrentCriteriaRule)
        If CurrentCriteriaRule.IsNamed Then

            oCriteriaRuleLibrary.UpdateRule(CurrentCriteriaRule.Name, CurrentCriteriaRule)
            RaiseEvent SavedRuleUpdated(CurrentCriteriaRule)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            mfrmSaveAsDlg = New frmSaveAs
            ' Offers a default name and passes every existing name to the dialog, along with the
            ' pattern that new names must match.
            mfrmSaveAsDlg.Initialize(oNamedFormulaMgr.GetDefaultName("NewCriteria"), oNamedFormulaMgr.GetAllNames())
            mfrmSaveAsDlg.AddValidationSettings(oNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")
            ' While this call blocks, SaveToLibrarySuccess runs from the dialog's SaveButtonClick
            ' and performs the save and the close.
            mfrmSaveAsDlg.ShowDialog()
            mfrmSaveAsDlg.Dispose()
            mfrmSaveAsDlg = Nothing
        End If

        frm.Dispose()
    End Sub

    '**************************************************************************************************
    '* Procedure: cmdApply_Click
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Pushes the edits, then copies the working rule into the applied snapshot so a later
        ' Cancel reverts only to this point. Clearing dirty disables Apply again. If events are
        ' suspended, the event is deferred but the snapshot is still taken.
        CurrentCriteriaRule.Description = txtDescription.Text

        UpdateRule(CurrentCriteriaRule)
        RaiseUpdateEvent(CurrentCriteriaRule)
        CurrentCriteriaRule.CopyTo(AppliedCriteriaRule, True)
        IsDirty = False
    End Sub

    '**************************************************************************************************
    '* Procedure: cmdOK_Click
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Pushes only when dirty. Because Initialize starts the form dirty, pressing OK straight
        ' after opening still raises an update.
        If IsDirty Then
            CurrentCriteriaRule.Description = txtDescription.Text
            UpdateRule(CurrentCriteriaRule)
            RaiseUpdateEvent(CurrentCriteriaRule)
        End If

        mbClosingOnPurpose = True
        ' Closed as a dialog, not hidden: a modal form hidden under Mono leaves its owner disabled
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    '**************************************************************************************************
    '* Procedure: cmdCancel_Click
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Reverts only if some update was raised before. If the owner never received a change,
        ' there is nothing to undo.
        If IsDirty AndAlso mbEverUpdated Then
            RaiseUpdateEvent(AppliedCriteriaRule)
        End If

        mbClosingOnPurpose = True
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    '**************************************************************************************************
    '* Procedure: cmdAddToLibrary_Click
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub cmdAddToLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddToLibrary.Click
        Dim oNamedFormulaMgr As CNamedFormulaMgr

        oNamedFormulaMgr = CNamedFormulaMgr.GetInstance()
        ' Prepares the named-formula manager for criteria scripts before it is asked for a default
        ' name and the list of existing names.
        oNamedFormulaMgr.Initialize(enumVBAScriptType.enuCriteria)

        UpdateRule(moCurrentCriteriaRule)
        mfrmSaveAsDlg = New frmSaveAs
        mfrmSaveAsDlg.Initialize(oNamedFormulaMgr.GetDefaultName("NewCriteria"), oNamedFormulaMgr.GetAllNames())
        mfrmSaveAsDlg.AddValidationSettings(oNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")
        mfrmSaveAsDlg.ShowDialog()
        mfrmSaveAsDlg.Dispose()
        mfrmSaveAsDlg = Nothing
    End Sub

    '**************************************************************************************************
    '* Procedure: SaveToLibrarySuccess
    '* Args(s):  String,  Boolean
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub SaveToLibrarySuccess(ByVal sSelectedName As String, ByVal bIsOverriding As Boolean) Handles mfrmSaveAsDlg.SaveButtonClick
        Dim oNamedFormulaMgr As CNamedFormulaMgr
        Dim oCriteriaRuleLibrary As CCriteriaRuleLibrary
        Dim oRule As CCriteriaRule
        Dim oNFormula As CNamedFormula

        oCriteriaRuleLibrary = CCriteriaRuleLibrary.GetInstance()
        oRule = oCriteriaRuleLibrary.GetRuleByName(sSelectedName)
        oNamedFormulaMgr = CNamedFormulaMgr.GetInstance()

        ' The chosen name is put on the working copy before branching, so every library call below
        ' stores it under that name.
        CurrentCriteriaRule.Name = sSelectedName

        If bIsOverriding Then
            ' Answering No keeps the name dialog open and focused so the user can pick another
            ' name; nothing is written.
            If MessageBox.Show(TL(String.Format("The Criteria '{0}' already exists.", sSelectedName)) & vbCrLf & TL("Do you want to replace the existing Criteria?"), TL("Criteria Library"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                mfrmSaveAsDlg.Focus()
                Return
            End If

            If oRule IsNot Nothing Then
                ' An existing technical rule is deleted and then added again as a saved rule. The
                ' named formula's text is passed to the delete when one exists under that name. A
                ' non-technical rule is updated in place.
                If oRule.IsTechnicalRule Then
                    oNFormula = oNamedFormulaMgr.GetNamedFormula(sSelectedName)
                    If oNFormula Is Nothing Then
                        oCriteriaRuleLibrary.DeleteRule(sSelectedName)
                    Else
                        oCriteriaRuleLibrary.DeleteRule(sSelectedName, oNFormula.FormulaText)
                    End If

                    oCriteriaRuleLibrary.AddSavedRule(sSelectedName, CurrentCriteriaRule)
                Else
                    oCriteriaRuleLibrary.UpdateRule(sSelectedName, CurrentCriteriaRule)
                End If
            Else
                ' Replacing was requested but no rule by that name was found, so the rule is added
                ' as new.
                oCriteriaRuleLibrary.AddSavedRule(sSelectedName, CurrentCriteriaRule)
            End If
        Else
            oCriteriaRuleLibrary.AddSavedRule(sSelectedName, CurrentCriteriaRule)
        End If

        ' After saving, the title shows the new name and the owner is told. The snapshot is
        ' refreshed and dirty is cleared. Closing counts as intentional so no prompt appears, and
        ' then the dialog and this form close.
        SetFormTitle()
        RaiseEvent SaveToLibraryClick(CurrentCriteriaRule)
        CurrentCriteriaRule.CopyTo(AppliedCriteriaRule, True)
        IsDirty = False
        mbClosingOnPurpose = True
        Me.mfrmSaveAsDlg.Close()
        Me.Close()

        oCriteriaRuleLibrary = Nothing
    End Sub

    '**************************************************************************************************
    '* Procedure: txtDescription_TextChanged
    '* Args(s):  Object,  EventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub txtDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        ' Returns during Initialize. With instant update on, only the description is pushed
        ' through UpdateDescription; the range is not rebuilt.
        If mbLoadingCriteriaRule Then Exit Sub
        IsDirty = True
        If Me.ctlFundamentalRange.IsInstantRuleUpdateOn Then
            CurrentCriteriaRule.Description = txtDescription.Text
            RaiseEvent UpdateDescription(CurrentCriteriaRule)
        End If
    End Sub

    '**************************************************************************************************
    '* Procedure: frmFundamentalRuleEditor_Closing
    '* Args(s):  Object,  CancelEventArgs
    '* Returns:  Void
    '* Comments: 
    '**************************************************************************************************
    Private Sub frmFundamentalRuleEditor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim nMsgBox As MsgBoxResult
        Dim oIniFile As CIni

        oIniFile = New CIni(modAppUtils.UserAppPath + "\OT.otd", "INI")

        ' Prompts only when the form is closed some other way, such as the title bar, while
        ' changes are unapplied. DialogResult is set to Cancel before asking.
        If Not mbClosingOnPurpose AndAlso IsDirty Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            nMsgBox = NSMsgBox("Would you like to save the changes made to the Criteria Rule?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Me.Text)
            Select Case nMsgBox
                Case MsgBoxResult.Yes
                    ' Yes rebuilds and pushes the current rule. No reverts to the snapshot, but
                    ' only if updates were raised. Cancel keeps the form open.
                    UpdateRule(CurrentCriteriaRule)
                    RaiseUpdateEvent(CurrentCriteriaRule)
                Case MsgBoxResult.No
                    If Not mbEverUpdated Then Exit Select
                    RaiseUpdateEvent(AppliedCriteriaRule)
                Case MsgBoxResult.Cancel
                    e.Cancel = True
            End Select
        End If

        ' Settings and window position are saved only when the close goes ahead. The file object
        ' is disposed in both cases.
        If Not e.Cancel Then
            oIniFile.SaveData(INI_FUNDRULE_SECTION, INI_INSTANTUPDATE, Me.ctlFundamentalRange.IsInstantRuleUpdateOn)
            oIniFile.SaveData(INI_FUNDRULE_SECTION, INI_USINGPERCENT, Me.ctlFundamentalRange.IsUsingPercentages)
            oIniFile.SaveFormPosition(Me, MyBase.Name)
        End If

        oIniFile.Dispose()
    End Sub

    Protected Overrides Sub TranslateForm()
        ' Captions and tooltips pass through TL. ChangeToSaveUI sets the save button's text on its
        ' own.
        Me.cmdApply.Text = TL("&Apply")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdAddToLibrary.Text = TL("&Save To Library")
        Me.grpDescription.Text = TL("Description (Optional)")
        Me.grpCriteriaRule.Text = TL("Define Criteria Rule")

        Me.ToolTip1.SetToolTip(cmdOK, TL("Apply the changes and close."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made since last Apply."))
        Me.ToolTip1.SetToolTip(cmdAddToLibrary, TL("Apply the changes and save to Criteria Library."))
        Me.ToolTip1.SetToolTip(cmdApply, TL("Apply the changes."))
    End Sub

    Protected Overrides Sub InitializeNSComponents()

    End Sub


End Class
