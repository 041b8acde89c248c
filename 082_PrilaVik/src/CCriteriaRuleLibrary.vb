' Keeps one shared library of criteria rules and mirrors every change into three stores: the
' in-memory collection, the CriteriaLibrary database table (non-technical rules only), and the
' shared named-formula manager. LoadCriteriaLibrary fills the collection from the table's XML
' scripts, then adds a technical rule for each named formula not yet represented. The add, update,
' rename and delete methods write the table first and return False if that write fails; they then
' update the symbol list manager and the named-formula manager, and rename, update and delete
' raise RefreshCurrentList. GetInstance must run before LoadCriteriaLibrary, because the shared
' methods and event handlers work on the shared instance.
Imports CallaRo
Imports CALMEVIA
Imports PelviLix
Imports Editor
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.DateAndTime

''' <summary>
''' The Protected constructor keeps outside code from calling New, so callers share the single
''' instance that GetInstance creates.
''' </summary>
Public Class CCriteriaRuleLibrary
    Inherits CCriteriaRuleCollection

    ''' <summary>
    ''' Raised after UpdateRule, RenameRule and DeleteRule succeed, so that open lists can reload.
    ''' </summary>
    Public Event RefreshCurrentList()
    ''' <summary>
    ''' Raised from the dialog's insert button once the clicked formula name resolves to a rule;
    ''' bText is passed through unchanged from the dialog event.
    ''' </summary>
    Public Event InsertRule(ByVal oCriteriaRule As CCriteriaRule, ByVal bText As Boolean)


    ''' <summary>
    ''' Set only while ShowCriteriaLibrary's modal dialog is open, and reset to Nothing afterwards.
    ''' WithEvents routes the dialog's button events to the handlers below.
    ''' </summary>
    Private WithEvents mfrmCriteriaLibrary As CALMEVIA.frmCriteriaLibrary

    ''' <summary>
    ''' Shared WithEvents, so the shared handlers in the NamedFormulaMgr region receive its events.
    ''' It is assigned in LoadCriteriaLibrary, and the instance methods use it without a null check,
    ''' so loading must happen first.
    ''' </summary>
    Private Shared WithEvents moNamedFormulaMgr As CNamedFormulaMgr
    ''' <summary>
    ''' The singleton instance. Dispose clears only this reference, so the next GetInstance builds a
    ''' new, empty collection.
    ''' </summary>
    Private Shared moCriteriaLibrary As CCriteriaRuleLibrary
    Private Shared mcolTechnicalBlocks As SortedList

    Private Shared moDBCriteriaLibrary As CADOConnection

    Private Shared ReadOnly Property DBCriteriaLibrary() As CADOConnection
        Get
            ' The connection is built on first read and then cached in the shared field for later
            ' calls.
            If moDBCriteriaLibrary Is Nothing Then
                Dim sDBName As String

                sDBName = goDBCD.GetSymbolsDatabaseName("US", enuSymbolType.enuCustom)
                moDBCriteriaLibrary = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBName)

            End If
            Return moDBCriteriaLibrary
        End Get
    End Property

    ''' <summary>
    ''' Table name used in every SQL statement below. LoadCriteriaLibrary also checks that this
    ''' table exists before reading it.
    ''' </summary>
    Private Shared msSQLCriteriaLibraryTable As String = "CriteriaLibrary"


    Protected Sub New()

    End Sub


    Public Sub Dispose()
        moCriteriaLibrary = Nothing
    End Sub

    ''' <summary>
    ''' Lazily creates the shared instance; later calls return the same object.
    ''' </summary>
    Public Shared Function GetInstance() As CCriteriaRuleLibrary

        If moCriteriaLibrary Is Nothing Then
            moCriteriaLibrary = New CCriteriaRuleLibrary
        End If


        Return moCriteriaLibrary

    End Function

    ''' <summary>
    ''' Uses the rule's own RuleText as the named-formula text.
    ''' </summary>
    Public Function AddSavedRule(ByVal sRuleName As String, ByVal oCriteriaRule As CCriteriaRule) As Boolean

        Return AddSavedRule(sRuleName, oCriteriaRule, oCriteriaRule.RuleText)

    End Function

    ''' <summary>
    ''' Sets the name first, because the insert and the named formula both read it. If the insert of
    ''' a non-technical rule fails, the name is reset to an empty string and nothing else is
    ''' touched. Technical rules skip the database entirely.
    ''' </summary>
    Public Function AddSavedRule(ByVal sRuleName As String, ByVal oCriteriaRule As CCriteriaRule, ByVal sFormulaText As String) As Boolean

        Dim sSQLUpdate As String = "", oNamedFormula As CNamedFormula

        oCriteriaRule.Name = sRuleName

        If Not oCriteriaRule.IsTechnicalRule Then

            ' TotalCount receives SymbolCount. LastEdited is wrapped in # so that Jet reads the
            ' value as a date literal.
            sSQLUpdate = String.Format("INSERT INTO [{0}] ([RuleName],[Script],[IsEditable],[IsViewable],[IsDeletable],[TotalCount],[LastEdited]) VALUES ('{1}','{2}',{3},{4},{5},{6},#{7}#)", _
                    msSQLCriteriaLibraryTable, _
                    SQLFixup(oCriteriaRule.Name), _
                    SQLFixup(oCriteriaRule.Script), _
                    oCriteriaRule.IsEditable, _
                    oCriteriaRule.IsViewable, _
                    oCriteriaRule.IsDeletable, _
                    oCriteriaRule.SymbolCount, _
                    DateFormatToUS(Now))
            If goSymbolListManager.UpdateDBWithListInfo(sSQLUpdate, IOmniScansList.enuListType.enuCriteriaRule) = False Then
                oCriteriaRule.Name = ""
                Return False
            End If

        End If

        With oCriteriaRule

            ' Takes sFormulaText instead of the rule's RuleText, which lets CloneRule register the
            ' original rule's text under the new name.
            oNamedFormula = New CNamedFormula(.Name, sFormulaText, .Description, .IsEditable, .IsDeletable, .IsClonable, .IsTechnicalRule)

        End With


        ' An existing named formula of the same name is kept as it is. The rule is still added to
        ' the collection on the next step.
        If Not moNamedFormulaMgr.NameExists(oCriteriaRule.Name) Then
            moNamedFormulaMgr.AddNamedFormula(enumVBAScriptType.enuMasterPrimitiveCriteria, oNamedFormula)
        End If

        Me.Add(oCriteriaRule)

        Return True

    End Function

    ''' <summary>
    ''' Assumes the rule exists, since the With block on a Nothing result would throw. The
    ''' description changes in memory before the database write, so it stays changed even when False
    ''' is returned.
    ''' </summary>
    Public Function UpdateScript(ByVal sRuleName As String, ByVal sDescription As String) As Boolean

        Dim sSQLUpdate As String = ""

        With FindRuleByName(sRuleName)

            .Description = sDescription

            If Not .IsTechnicalRule Then

                ' Only the Script and LastEdited columns are written; the name and flags in the
                ' row are left unchanged.
                sSQLUpdate = String.Format("UPDATE [{0}] SET [Script]='{1}',[LastEdited]=#{2}# WHERE [RuleName]='{3}'", _
                        msSQLCriteriaLibraryTable, _
                        SQLFixup(.Script), _
                        DateFormatToUS(Now), _
                        SQLFixup(sRuleName))
                If goSymbolListManager.UpdateDBWithListInfo(sSQLUpdate, IOmniScansList.enuListType.enuCriteriaRule) = False Then
                    Return False
                End If

            End If

            goSymbolListManager.UpdateSavedCriteriaRuleDescription(sRuleName, sDescription)
            ' The named formula is updated with the rule's current text, symbol and description,
            ' and not only the description.
            moNamedFormulaMgr.EditNamedFormula(sRuleName, .RuleText, .Symbol, .Description, enumVBAScriptType.enuMasterPrimitiveCriteria)

        End With


        Return True

    End Function

    ''' <summary>
    ''' CopyTo writes the new values into the object already in the collection, so other references
    ''' to that rule see the change. The row is found by sOldName, because the copied name may
    ''' differ from it.
    ''' </summary>
    Public Function UpdateRule(ByVal sOldName As String, ByVal oNewCriteriaRule As CCriteriaRule) As Boolean

        Dim oExistingCriteria As CCriteriaRule, sSQLUpdate As String = ""

        oExistingCriteria = FindRuleByName(sOldName)

        oNewCriteriaRule.CopyTo(oExistingCriteria, True)

        If Not oNewCriteriaRule.IsTechnicalRule Then

            ' Here the flags are written as -1 or 0 through IIf, and the WHERE clause matches the
            ' pre-update name.
            sSQLUpdate = String.Format("UPDATE [{0}] SET [RuleName]='{1}',[Script]='{2}',[IsEditable]={3},[IsViewable]={4},[IsDeletable]={5},[TotalCount]={6},[LastEdited]=#{7}# WHERE [RuleName]='{8}'", _
                    msSQLCriteriaLibraryTable, _
                    SQLFixup(oExistingCriteria.Name), _
                    SQLFixup(oExistingCriteria.Script), _
                    IIf(oExistingCriteria.IsEditable, -1, 0), _
                    IIf(oExistingCriteria.IsViewable, -1, 0), _
                    IIf(oExistingCriteria.IsDeletable, -1, 0), _
                    oExistingCriteria.SymbolCount, _
                    DateFormatToUS(Now), _
                    SQLFixup(sOldName))
            If goSymbolListManager.UpdateDBWithListInfo(sSQLUpdate, IOmniScansList.enuListType.enuCriteriaRule) = False Then
                ' On failure only the name is rolled back; the other copied properties stay on the
                ' in-memory rule.
                oExistingCriteria.Name = sOldName
                Return False
            End If

        End If


        ' The Busy and Done calls bracket the symbol list manager update.
        goMouse.Busy()

        goSymbolListManager.UpdateSavedCriteriaRule(sOldName, oExistingCriteria)

        goMouse.Done()


        ' Technical rules skip EditNamedFormula. Because NamedFormulaEdited calls UpdateRule only
        ' for technical formulas, this keeps an edit from being sent back to the manager.
        If Not oExistingCriteria.IsTechnicalRule Then
            moNamedFormulaMgr.EditNamedFormula(sOldName, oExistingCriteria.RuleText, oExistingCriteria.Symbol, oExistingCriteria.Description, enumVBAScriptType.enuMasterPrimitiveCriteria)
        End If

        RaiseEvent RefreshCurrentList()


        Return True

    End Function

    ''' <summary>
    ''' sNewName is ByRef and returns the chosen name. For example, cloning "Gap" while "Gap" and
    ''' "Gap2" exist yields "Gap3". A technical clone's RuleText becomes "Gap3()", while
    ''' AddSavedRule registers the original's RuleText as the formula text.
    ''' </summary>
    Public Function CloneRule(ByRef sNewName As String, ByVal oOrigCriteriaRule As CCriteriaRule) As Boolean

        Dim oNewCriteriaRule As New CCriteriaRule("")

        sNewName = FindNewRuleName(oOrigCriteriaRule.Name, False)

        oOrigCriteriaRule.CopyTo(oNewCriteriaRule, True)

        If oNewCriteriaRule.IsTechnicalRule Then
            oNewCriteriaRule.RuleText = sNewName & "()"
        End If

        If AddSavedRule(sNewName, oNewCriteriaRule, oOrigCriteriaRule.RuleText) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Assumes the rule exists. The symbol list manager and the in-memory name are renamed before
    ''' the database write, so a failed write returns False with those changes already in place.
    ''' </summary>
    Public Function RenameRule(ByVal sOldName As String, ByVal sNewName As String) As Boolean

        Dim oCriteriaRule As CCriteriaRule, sSQLUpdate As String

        oCriteriaRule = FindRuleByName(sOldName)

        goSymbolListManager.RenameSavedCriteriaRule(sOldName, sNewName)

        If oCriteriaRule.IsTechnicalRule Then
            ' For technical rules, the saved description becomes the new name followed by "()".
            goSymbolListManager.UpdateSavedCriteriaRuleDescription(sNewName, sNewName & "()")
        End If

        oCriteriaRule.Name = sNewName


        If Not oCriteriaRule.IsTechnicalRule Then

            sSQLUpdate = String.Format("UPDATE [{0}] SET [RuleName]='{1}', [Script]='{2}', [LastEdited]=#{3}# WHERE [RuleName]='{4}'", _
                            msSQLCriteriaLibraryTable, _
                            SQLFixup(sNewName), _
                            SQLFixup(oCriteriaRule.Script), _
                            DateFormatToUS(Now), _
                            SQLFixup(sOldName))
            If goSymbolListManager.UpdateDBWithListInfo(sSQLUpdate, IOmniScansList.enuListType.enuCriteriaRule) = False Then
                Return False
            End If

        End If

        ' The named-formula rename and the refresh event happen only after the database step
        ' succeeds or is skipped.
        moNamedFormulaMgr.RenameNamedFormula(sOldName, sNewName, enumVBAScriptType.enuMasterPrimitiveCriteria)

        RaiseEvent RefreshCurrentList()

        Return True

    End Function

    ''' <summary>
    ''' Passes empty text, so a technical rule's script is not written back before removal.
    ''' </summary>
    Public Function DeleteRule(ByVal sRuleName As String) As Boolean

        Return DeleteRule(sRuleName, "")

    End Function

    ''' <summary>
    ''' A name that matches no rule skips the removal and the SQL, but the named formula is still
    ''' deleted and RefreshCurrentList is still raised.
    ''' </summary>
    Public Function DeleteRule(ByVal sRuleName As String, ByVal sRuleText As String) As Boolean

        Dim sSQLUpdate As String, oCriteriaRule As CCriteriaRule

        oCriteriaRule = FindRuleByName(sRuleName)

        If oCriteriaRule Is Nothing = False Then

            'Need to make sure that the script is retained for technical formulas

            If oCriteriaRule.IsTechnicalRule AndAlso sRuleText.Length > 0 Then
                goSymbolListManager.UpdateSavedCriteriaRuleFormula(sRuleName, sRuleText)
            End If

            ' Renaming the saved rule to an empty string is how the symbol list manager is told to
            ' drop it.
            goSymbolListManager.RenameSavedCriteriaRule(sRuleName, "")
            ' Removes the rule from the shared instance, which is the same object as Me when the
            ' instance came from GetInstance.
            moCriteriaLibrary.Remove(oCriteriaRule)


            If Not oCriteriaRule.IsTechnicalRule Then

                sSQLUpdate = String.Format("DELETE FROM [{0}] WHERE [RuleName]='{1}'", msSQLCriteriaLibraryTable, SQLFixup(sRuleName))
                If goSymbolListManager.UpdateDBWithListInfo(sSQLUpdate, IOmniScansList.enuListType.enuCriteriaRule) = False Then
                    Return False
                End If

            End If

        End If

        moNamedFormulaMgr.DeleteNamedFormula(sRuleName)

        RaiseEvent RefreshCurrentList()

        Return True

    End Function

    ''' <summary>
    ''' Shared, and it relies on GetInstance having run, since it clears and fills
    ''' moCriteriaLibrary. If the table is missing, the error is logged and False is returned before
    ''' the manager or the collection is touched.
    ''' </summary>
    Public Shared Function LoadCriteriaLibrary(ByRef oDBCriteriaLibrary As CADOConnection) As Boolean

        Dim oXMLDoc As New Xml.XmlDocument, oDR As OleDb.OleDbDataReader, oCriteriaRule As CCriteriaRule
        Dim sSQL As String, sScript As String, oNamedFormula As CNamedFormula, lIndex As Int32


        If oDBCriteriaLibrary.TableExists(msSQLCriteriaLibraryTable) = False Then
            modOTError.Log("LoadCriterialibrary", "{0}: Table does not exists. Upgrade to OmniScan with dbu files.", msSQLCriteriaLibraryTable)
            Return False
        End If

        If moNamedFormulaMgr Is Nothing Then
            moNamedFormulaMgr = CNamedFormulaMgr.GetInstance()
        End If
        ' The manager is initialised for criteria scripts before any rows are read, so that
        ' NameExists and AddNamedFormula below see its formulas.
        moNamedFormulaMgr.Initialize(enumVBAScriptType.enuMasterPrimitiveCriteria)

        ' Cleared so that reloading does not duplicate rules.
        moCriteriaLibrary.Clear()

        sSQL = String.Format("SELECT * FROM {0}", msSQLCriteriaLibraryTable)
        oDR = oDBCriteriaLibrary.GetDataReader(sSQL)


        ' Each row's Script column holds XML for one rule. Empty scripts are skipped, and any row
        ' whose XML fails to parse or build is skipped silently by the empty Catch. A single
        ' XmlDocument is reused for every row.
        While oDR.Read

            sScript = Convert.ToString(oDR("Script"))

            If (sScript.Length > 0) Then
                Try
                    oXMLDoc.LoadXml(sScript)

                    oCriteriaRule = goSymbolListManager.CreateCriteriaRuleFromXML(oXMLDoc.DocumentElement, False)
                    ' Technical rules stored in the table are ignored here and are rebuilt from
                    ' the named formulas in the loop below. For the rules that are kept, the
                    ' table's flag columns override the flags read from the XML.
                    If oCriteriaRule Is Nothing = False AndAlso oCriteriaRule.IsTechnicalRule = False Then
                        oCriteriaRule.IsEditable = Convert.ToBoolean(oDR("IsEditable"))
                        oCriteriaRule.IsDeletable = Convert.ToBoolean(oDR("IsDeletable"))
                        oCriteriaRule.IsViewable = Convert.ToBoolean(oDR("IsViewable"))

                        ' The rule is added before the name fixup, so that RenameRule can find it
                        ' under its stored name.
                        moCriteriaLibrary.Add(oCriteriaRule)

                        'Fixup rule name if needed
                        Dim sNewName As String
                        ' For example, a stored name of "Gap Up%" that IsValidName rejects becomes
                        ' "GapUp". RenameRule also rewrites the table row and raises
                        ' RefreshCurrentList during the load.
                        If moCriteriaLibrary.NameFixupNeeded(oCriteriaRule.Name, sNewName) Then
                            moCriteriaLibrary.RenameRule(oCriteriaRule.Name, sNewName)
                            oCriteriaRule.Name = sNewName
                        End If

                        With oCriteriaRule
                            oNamedFormula = New CNamedFormula(.Name, .RuleText, .Description, .IsEditable, .IsDeletable, .IsClonable, .IsTechnicalRule)
                        End With

                        If Not moNamedFormulaMgr.NameExists(oCriteriaRule.Name) Then
                            moNamedFormulaMgr.AddNamedFormula(enumVBAScriptType.enuMasterPrimitiveCriteria, oNamedFormula)
                        End If

                    End If

                Catch

                End Try

            End If

        End While

        ''Make sure that the rest of the technical formulas are accounted for

        For lIndex = 0 To moNamedFormulaMgr.NamedFormulaCollection.Count - 1

            ' Every named formula whose name matches no rule (compared without regard to case)
            ' becomes a technical formula rule, which takes its flags and description from the
            ' formula.
            oNamedFormula = moNamedFormulaMgr.NamedFormulaCollection.GetByIndex(lIndex)

            If Not moCriteriaLibrary.RuleNameExists(oNamedFormula.FormulaName) Then

                oCriteriaRule = moCriteriaLibrary.AddRule_TechnicalFormula(oNamedFormula.FormulaText)
                oCriteriaRule.Name = oNamedFormula.FormulaName
                oCriteriaRule.Description = oNamedFormula.Description
                oCriteriaRule.IsDeletable = oNamedFormula.IsDeletable
                oCriteriaRule.IsEditable = oNamedFormula.IsEditable

            End If

        Next

        ' The reader is closed only after both loops have finished.
        oDR.Close()

        Return True

    End Function

    ''' <summary>
    ''' Builds a new list on each call, keyed by rule name and holding technical rules only. The
    ''' name fills both name arguments and RuleText fills both text arguments.
    ''' </summary>
    Public Function GetTechnicalBlocks() As SortedList

        Dim oFormulaBuildingBlock As CFormulaBuildingBlock, oCriteriaRule As CCriteriaRule

        Dim colList As New SortedList

        For Each oCriteriaRule In moCriteriaLibrary
            If oCriteriaRule.IsTechnicalRule Then

                oFormulaBuildingBlock = New CFormulaBuildingBlock("Criteria Library", oCriteriaRule.Name, oCriteriaRule.Name, oCriteriaRule.RuleText, oCriteriaRule.RuleText, Editor.CProperty.enuLongsShorts.enuShort, "", "", False, "", Reflection.MemberTypes.Method)

                ' Only the first rule of each name is kept; the Contains check avoids the
                ' exception that SortedList.Add throws on a duplicate key.
                If colList.Contains(oCriteriaRule.Name) = False Then
                    colList.Add(oCriteriaRule.Name, oFormulaBuildingBlock)
                End If
            End If
        Next


        Return colList

    End Function

    ''' <summary>
    ''' Matches without regard to case, either on the raw names or on their SQLFixup forms, and
    ''' returns the first match or Nothing.
    ''' </summary>
    Public Function GetRuleByName(ByVal sNewName As String) As CCriteriaRule

        Dim oRule As CCriteriaRule, sValue As String

        sValue = SQLFixup(sNewName)

        For Each oRule In moCriteriaLibrary
            If String.Compare(oRule.Name, sNewName, True) = 0 OrElse String.Compare(SQLFixup(oRule.Name), sValue, True) = 0 Then
                Return oRule
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' ShowDialog is modal, so the form's event handlers fire only while the dialog is open.
    ''' </summary>
    Public Sub ShowCriteriaLibrary()

        mfrmCriteriaLibrary = New CALMEVIA.frmCriteriaLibrary
        mfrmCriteriaLibrary.Initialize(False, enumVBAScriptType.enuMasterPrimitiveCriteria, True)
        mfrmCriteriaLibrary.ShowDialog()
        mfrmCriteriaLibrary = Nothing

    End Sub

    ''' <summary>
    ''' Compares with the = operator, so case handling follows the project's Option Compare setting,
    ''' unlike GetRuleByName and RuleNameExists, which ignore case explicitly.
    ''' </summary>
    Public Function FindRuleByName(ByVal sRuleName As String) As CCriteriaRule

        Dim oCriteriaRule As CCriteriaRule

        For Each oCriteriaRule In moCriteriaLibrary
            If oCriteriaRule.Name = sRuleName Then
                Return oCriteriaRule
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the default name if it is free; otherwise appends a number starting at 2. For
    ''' example, with "Rule" and "Rule2" taken, the result is "Rule3".
    ''' </summary>
    Public Function FindNewRuleName(ByVal sDefaultName As String, ByVal bForCopy As Boolean) As String

        Dim lIndex As Integer = 1, sRuleName As String, sFormat As String


        sRuleName = sDefaultName
        sFormat = "{0}{1}"

        While RuleNameExists(sRuleName)
            lIndex += 1
            sRuleName = String.Format(sFormat, sDefaultName, lIndex)
        End While

        Return sRuleName

    End Function

    ''' <summary>
    ''' A name counts as taken if it equals an existing name, or that name's SQLFixup form, without
    ''' regard to case.
    ''' </summary>
    Public Function RuleNameExists(ByVal sNewName As String) As Boolean

        Dim oCriteriaRule As CCriteriaRule

        For Each oCriteriaRule In moCriteriaLibrary
            If String.Compare(oCriteriaRule.Name, sNewName, True) = 0 _
            OrElse String.Compare(SQLFixup(oCriteriaRule.Name), SQLFixup(sNewName), True) = 0 Then
                Return True
            End If
        Next


        Return False

    End Function


    ''' <summary>
    ''' A valid name returns False and leaves sNewName unchanged. Otherwise non-alphanumeric
    ''' characters are stripped. If the stripped name is still invalid, a free "NewCriteria" name
    ''' from FindNewRuleName is used. Both paths for an invalid name return True.
    ''' </summary>
    Private Function NameFixupNeeded(ByVal sCurrentName As String, ByRef sNewName As String) As Boolean

        If moNamedFormulaMgr.IsValidName(sCurrentName) = True Then
            Return False
        Else
            sNewName = Regex.Replace(sCurrentName, "[^A-Za-z0-9]", "")
            If moNamedFormulaMgr.IsValidName(sNewName) = False Then
                sNewName = FindNewRuleName("NewCriteria", False)
                Return True
            Else
                Return True
            End If
        End If

    End Function


    ''' <summary>
    ''' Returns Nothing for non-technical formulas, and every caller checks for that. The rule is
    ''' constructed from FormulaName followed by "()".
    ''' </summary>
    Private Shared Function CreateRuleFromNamedFormula(ByVal oNamedFormula As CNamedFormula) As CCriteriaRule

        Dim oCriteriaRule As CCriteriaRule = Nothing

        With oNamedFormula

            If oNamedFormula.IsTechnical Then
                oCriteriaRule = New CCriteriaRule(oNamedFormula.FormulaName & "()")
                oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
                oCriteriaRule.Name = oNamedFormula.FormulaName
                oCriteriaRule.Description = oNamedFormula.Description
                oCriteriaRule.IsDeletable = oNamedFormula.IsDeletable
                oCriteriaRule.IsEditable = oNamedFormula.IsEditable
            End If

        End With

        Return oCriteriaRule

    End Function


    ''' <summary>
    ''' After the editor closes, the library form is refreshed using the name of the editor's
    ''' CurrentCriteriaRule.
    ''' </summary>
    Private Sub AddFundamentalClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mfrmCriteriaLibrary.AddFundamentalClick

        Dim oEditor As frmFundamentalRuleEditor, oCriteriaRule As New CCriteriaRule("")

        oEditor = New frmFundamentalRuleEditor

        If oCriteriaRule Is Nothing = False Then
            oEditor.Initialize(oCriteriaRule, True)
        End If

        oEditor.ShowDialog()

        mfrmCriteriaLibrary.UpdateFundamentalFormulas(oEditor.CurrentCriteriaRule.Name)

    End Sub

    ''' <summary>
    ''' The formula name is resolved with GetRuleByName, so the lookup ignores case; nothing is
    ''' raised when no rule matches.
    ''' </summary>
    Private Sub InsertLibraryRuleClick(ByVal sender As Object, ByVal e As NamedFormulaEventArgs, ByVal bText As Boolean) Handles mfrmCriteriaLibrary.InsertButtonClick

        Dim oCriteriaRule As CCriteriaRule = GetRuleByName(e.NamedFormula.FormulaName)

        If oCriteriaRule Is Nothing = False Then
            RaiseEvent InsertRule(oCriteriaRule, bText)
        End If

    End Sub

    ''' <summary>
    ''' When no rule matches, the editor is still shown without Initialize, and the form is
    ''' refreshed under the requested name.
    ''' </summary>
    Private Sub EditFundamentalClick(ByVal sRuleName As String) Handles mfrmCriteriaLibrary.EditFundamentalClick

        Dim oEditor As New frmFundamentalRuleEditor, oCriteriaRule As CCriteriaRule

        oCriteriaRule = moCriteriaLibrary.GetRuleByName(sRuleName)
        If oCriteriaRule Is Nothing = False Then
            oEditor.Initialize(oCriteriaRule, True)
        End If

        oEditor.ShowDialog()

        mfrmCriteriaLibrary.UpdateFundamentalFormulas(sRuleName)

    End Sub

#Region " NamedFormulaMgr updates "

    ''' <summary>
    ''' Mirrors technical formulas added through the manager into the library, skipping names
    ''' already present, so that each name appears once.
    ''' </summary>
    Private Shared Sub NamedFormulaAdded(ByVal sender As Object, ByVal e As NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaAdded

        Dim oCriteriaRule As CCriteriaRule

        If e.NamedFormula.IsTechnical AndAlso moCriteriaLibrary.RuleNameExists(e.NamedFormula.FormulaName) = False Then

            oCriteriaRule = CreateRuleFromNamedFormula(e.NamedFormula)
            If oCriteriaRule Is Nothing = False Then

                moCriteriaLibrary.Add(oCriteriaRule)

            End If

        End If


    End Sub

    ''' <summary>
    ''' Passes the formula text along so that DeleteRule can save a technical rule's script before
    ''' the rule is removed.
    ''' </summary>
    Private Shared Sub NamedFormulaDeleted(ByVal sender As Object, ByVal e As NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaDeleted

        If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False Then

            moCriteriaLibrary.DeleteRule(e.NamedFormula.FormulaName, e.NamedFormula.FormulaText)

        End If

    End Sub

    ''' <summary>
    ''' Routes description changes through UpdateScript, which also rewrites the table row of a
    ''' non-technical rule.
    ''' </summary>
    Private Shared Sub NamedFormulaDescChange(ByVal sender As Object, ByVal e As NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaDescChange

        If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False Then
            moCriteriaLibrary.UpdateScript(e.NamedFormula.FormulaName, e.NamedFormula.Description)
        End If

    End Sub

    ''' <summary>
    ''' Only technical formulas are mirrored. UpdateRule skips both the database and
    ''' EditNamedFormula for them, so the edit is not echoed back to the manager.
    ''' </summary>
    Private Shared Sub NamedFormulaEdited(ByVal sender As Object, ByVal e As NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaEdited

        Dim oCriteriaRule As CCriteriaRule

        If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False Then

            With e.NamedFormula
                If e.NamedFormula.IsTechnical Then
                    oCriteriaRule = CreateRuleFromNamedFormula(e.NamedFormula)
                    If oCriteriaRule Is Nothing = False Then
                        moCriteriaLibrary.UpdateRule(.FormulaName, oCriteriaRule)
                    End If
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' The rule is located by the formula's old name and renamed to the formula's current name.
    ''' </summary>
    Private Shared Sub NamedFormulaRenamed(ByVal sender As Object, ByVal e As NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaRenamed

        If moCriteriaLibrary.FindRuleByName(e.OldName) Is Nothing = False Then
            moCriteriaLibrary.RenameRule(e.OldName, e.NamedFormula.FormulaName)
        End If

    End Sub

#End Region

End Class
