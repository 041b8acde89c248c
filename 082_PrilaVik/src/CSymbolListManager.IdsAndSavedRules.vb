Option Strict Off
Option Explicit On

Imports PelviLix.modMain
Imports System.IO
Imports CallaRo
Imports enuListType = CallaRo.IOmniScansList.enuListType
Imports CallaRo.modOTError
Imports CallaRo.modSystem
Imports NSResources.styleConstants
Imports PelviLix.modDBUtils
Imports PelviLix.modAppUtils
Imports DorteZo.modSchedulerISAM
Imports System.Runtime.InteropServices
Imports NSOmniScans
Imports System.Collections.Generic


Partial Public Class CSymbolListManager

#Region " Member Variables "

    '******************************************************************************
    'Management of the symbol list content
    '******************************************************************************

#End Region

#Region " Methods "

    ''' <summary>
    ''' Next ID by type. Custom and OmniVest take the lowest ID minus one, e.g. a minimum of -7
    ''' gives -8; the first is -1. Static takes the lowest minus one, starting at
    ''' MYSYMBOLS_LIST_ID_START. System and industry group take the highest plus one, starting at 1.
    ''' Any other type returns 0.
    ''' </summary>
    Private Function GetNewID(ByVal bForList As Boolean, ByVal nListType As enuListType) As Integer

        'Find the next free ID for a list or a folder of the given type.
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim nNewID As Integer
        Dim db As dao.Database

        ' Static folders, unlike static lists, are numbered from the database returned for system
        ' lists.
        If Not bForList AndAlso nListType = enuListType.giSTATIC_LIST Then
            db = GetCorrectDAODatabase(enuListType.giSYSTEM_LIST)
        Else
            db = GetCorrectDAODatabase(nListType)
        End If

        ' [MAX/MIN] is a placeholder that each Case below replaces with MIN or MAX. It must match
        ' the Replace calls exactly.
        sSQL = String.Format("SELECT [MAX/MIN]([{0}]) AS [MinMaxId] FROM [{1}]", CStr(IIf(bForList, "ListID", "FolderID")), CStr(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))

        Select Case nListType
            Case enuListType.giCUSTOM_LIST, enuListType.giOMNIVEST_LIST
                'Custom IDs are negative and count down
                sSQL = Replace(sSQL, "[MAX/MIN]", "MIN")
                If bForList Then
                    ' This skips My Symbols IDs (-1000000 and below), so custom list IDs keep
                    ' counting down from -1 instead of continuing below the static range. Folder
                    ' IDs are not filtered.
                    sSQL &= " WHERE ListId > -1000000"
                End If
                rs = db.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbReadOnly)
                Try
                    ' EOF or NULL means the table is empty. A minimum above -1 means no negative
                    ' ID exists yet.
                    If rs.EOF OrElse IsDBNull(rs.Fields("MinMaxId").Value) OrElse CInt(rs.Fields("MinMaxId").Value) > -1 Then
                        nNewID = -1
                    Else
                        nNewID = CInt(rs.Fields("MinMaxId").Value) - 1
                    End If
                Finally
                    rs.Close()
                End Try

            Case enuListType.giSTATIC_LIST
                'My Symbols IDs start at MYSYMBOLS_LIST_ID_START and count down
                sSQL = Replace(sSQL, "[MAX/MIN]", "MIN")
                rs = db.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbReadOnly)
                Try
                    ' This query has no WHERE, so custom IDs are included. If the minimum is above
                    ' the start value (e.g. only -5 exists), numbering starts at -1000000.
                    If rs.EOF OrElse IsDBNull(rs.Fields("MinMaxId").Value) OrElse CInt(rs.Fields("MinMaxId").Value) > MYSYMBOLS_LIST_ID_START Then
                        nNewID = MYSYMBOLS_LIST_ID_START
                    Else
                        nNewID = CInt(rs.Fields("MinMaxId").Value) - 1
                    End If
                Finally
                    rs.Close()
                End Try

            Case enuListType.giSYSTEM_LIST, enuListType.giINDUSTRY_GROUP
                'System IDs are positive and count up
                sSQL = Replace(sSQL, "[MAX/MIN]", "MAX")
                rs = db.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbReadOnly)
                Try
                    If rs.EOF OrElse IsDBNull(rs.Fields("MinMaxId").Value) OrElse CInt(rs.Fields("MinMaxId").Value) < 1 Then
                        nNewID = 1
                    Else
                        nNewID = CInt(rs.Fields("MinMaxId").Value) + 1
                    End If
                Finally
                    rs.Close()
                End Try
        End Select

        Return nNewID

    End Function

    ''' <summary>
    ''' This always reads the system lists database. Only giCUSTOM_LIST counts down; every other
    ''' type, including OmniVest and static, gets MAX + 1 starting at 1. Custom IDs here are not
    ''' limited to above -1000000.
    ''' </summary>
    Private Function GetNewID_DAO(ByVal bForList As Boolean, ByVal nListType As enuListType) As Integer

        'Find the next free ID for a list or a folder in the system lists database.
        Dim nNewID As Integer = 0
        Dim rs As dao.Recordset
        Dim sSQL As String
        Dim vValue As Object = DBNull.Value

        sSQL = String.Format("SELECT {0}([{1}]) As NewID FROM [{2}]", Convert.ToString(IIf(nListType = enuListType.giCUSTOM_LIST, "MIN", "MAX")), Convert.ToString(IIf(bForList, "ListID", "FolderID")), Convert.ToString(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))
        rs = DAOSystemLists.OpenRecordset(sSQL)
        Try
            ' The aggregate yields at most one row. vValue stays DBNull when there is none.
            Do While Not rs.EOF
                vValue = rs.Fields("NewID").Value
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try

        If nListType = enuListType.giCUSTOM_LIST Then
            If IsDBNull(vValue) OrElse CInt(vValue) > -1 Then
                nNewID = -1
            Else
                nNewID = CInt(vValue) - 1
            End If
        ElseIf IsDBNull(vValue) OrElse CInt(vValue) < 1 Then
            nNewID = 1
        Else
            nNewID = CInt(vValue) + 1
        End If

        Return nNewID

    End Function

    ''' <summary>
    ''' Each list is saved at most once, after all of its rules are checked.
    ''' </summary>
    Public Sub RenameSavedCriteriaRule(ByVal sOldName As String,
                                       ByVal sNewName As String)

        'Iterate all the saved criteria rules and look for
        'the old name, and if found, change it to the new name.
        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                Dim bChanged As Boolean = False
                For Each oCriteriaRule As CCriteriaRule In oList.CriteriaRules
                    If oCriteriaRule.Name = sOldName Then
                        oCriteriaRule.Name = sNewName
                        bChanged = True
                    End If
                Next oCriteriaRule

                'If any criterias name was changed, we save the list.
                If bChanged Then
                    ' Only the name changed, so the list is saved but not reanalyzed.
                    UpdateOmniScript(oList, False)
                End If
            Next oList
        Next oFolder
    End Sub

    Public Sub UpdateSavedCriteriaRule(ByVal sOldName As String,
                                       ByVal oNewCriteriaRuleDefinition As CCriteriaRule)

        'Iterate all the saved criteria rules and look for
        'the old criteria rule name, and if found, copy the new
        'criteria rule to it.
        Dim sError As String = Nothing
        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                Dim bChanged As Boolean = False
                For Each oCriteriaRule As CCriteriaRule In oList.CriteriaRules
                    If oCriteriaRule.Name = sOldName Then
                        ' The existing rule object is overwritten in place, so the list keeps the
                        ' same rule instance.
                        oNewCriteriaRuleDefinition.CopyTo(oCriteriaRule, True)
                        bChanged = True
                    End If
                Next oCriteriaRule

                'If any criteria was changed, we save the list and
                'reanalyze it as well.
                If bChanged Then
                    Call UpdateOmniScript(oList, False)
                    ' The rule's definition changed, so the list is reanalyzed as well as saved.
                    ' sError is shared by every list in the loop.
                    AnalyzeList(oList, True, True, False, sError)
                End If
            Next oList
        Next oFolder
    End Sub

    Public Sub UpdateSavedCriteriaRuleFormula(ByVal sOldName As String,
                                              ByVal sNewFormula As String)

        'Iterate all the saved criteria rules and look for
        'the old criteria rule name, and if found, update the formula
        'text of the rule
        Dim sError As String = Nothing
        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                Dim bChanged As Boolean = False
                For Each oCriteriaRule As CCriteriaRule In oList.CriteriaRules
                    If oCriteriaRule.Name = sOldName Then
                        oCriteriaRule.RuleText = sNewFormula
                        bChanged = True
                    End If
                Next oCriteriaRule

                'If any formula was changed, we save the list and
                're-analyze it as well.
                If bChanged Then
                    Call UpdateOmniScript(oList, False)
                    AnalyzeList(oList, True, True, False, sError)
                End If
            Next oList
        Next oFolder
    End Sub

    Public Sub UpdateSavedCriteriaRuleDescription(ByVal sRuleName As String,
                                                  ByVal sDescription As String)

        'Iterate all the saved criteria rules and look for
        'the criteria rule name, and if found, update the description
        'of the rule
        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                Dim bChanged As Boolean = False
                For Each oCriteriaRule As CCriteriaRule In oList.CriteriaRules
                    If oCriteriaRule.Name = sRuleName Then
                        oCriteriaRule.Description = sDescription
                        bChanged = True
                    End If
                Next oCriteriaRule

                'If any description was changed, we save the list.
                If bChanged Then
                    Call UpdateOmniScript(oList, False)
                End If
            Next oList
        Next oFolder
    End Sub

    Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection)
        Call ConvertStartListsToObjects(colFolders, False)
    End Sub

    ''' <summary>
    ''' With bCustomListsOnly, only plain custom lists are rebuilt: negative ID, not a custom group,
    ''' not OmniVest. StartLists is cleared first, so repeated calls don't duplicate entries.
    ''' Nothing for colFolders means Folders.
    ''' </summary>
    Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection, ByVal bCustomListsOnly As Boolean)

        If colFolders Is Nothing Then colFolders = Folders

        For Each oFolder As CSymbolListFolder In colFolders
            For Each oList As CSymbolList In oFolder.Lists
                If Not bCustomListsOnly OrElse (Not oList.IsCustomGroup AndAlso Not oList.IsOmniVest AndAlso CInt(oList.ListID) < 0) Then

                    oList.StartLists.Clear()
                    Dim oStartList As CSymbolList
                    For Each oStartListInfo As CStartListInfo In oList.StartListsInfo
                        ' A non-empty Profile means the start list belongs to that profile's My
                        ' Symbols. It is rebuilt from the profile, not looked up in colFolders.
                        If oStartListInfo.Profile <> String.Empty Then
                            'My Symbols list
                            oStartList = CreateMySymbolsListFromProfile(oStartListInfo.Id, oStartListInfo.Name, oStartListInfo.Profile)
                        Else
                            oStartList = FindListByID(colFolders, oStartListInfo.Id)
                        End If
                        ' A start list that can't be resolved is logged and skipped, and the rest
                        ' are still added.
                        If oStartList Is Nothing Then
                            LogMsg("ConvertStartListsToObjects", " {0}/{1}/{2}: No list for this ListID.", oStartListInfo.Id, oStartListInfo.Name, oStartListInfo.Profile)
                        Else
                            oList.StartLists.AddList(oStartList)
                        End If
                    Next oStartListInfo
                End If
            Next oList
        Next oFolder
    End Sub

    ''' <summary>
    ''' This returns Nothing when UserAppPath\Profiles\&lt;profile&gt;.otp does not exist. For
    ''' example, profile "Main" needs Profiles\Main.otp.
    ''' </summary>
    Private Function CreateMySymbolsListFromProfile(ByVal sStartListID As String, ByVal sStartListName As String, ByVal sProfile As String) As CSymbolList
        Dim oList As CSymbolList
        oList = New CSymbolList(sStartListName)
        Dim nCount As Integer

        'Check if the profile exists
        Dim sProfilePath As String
        sProfilePath = UserAppPath & "\Profiles\" & sProfile & ".otp"
        If Not System.IO.File.Exists(sProfilePath) Then
            Return Nothing
        End If

        oList.ListID = sStartListID
        oList.SetDefaultProperties(enuListType.giSTATIC_LIST)
        oList.IsAlwaysAnalyzed = True
        oList.IsDeletable = False
        oList.IsEditable = False
        oList.Profile = sProfile

        'Set the filter text
        Dim sSQL As String
        ' The pipes on both sides keep IDs from matching by prefix. For example, ID -1000000
        ' matches '|-1000000|' but not '|-10000001|'. StaticLists is a pipe-delimited field, and
        ' '*' is the DAO LIKE wildcard.
        sSQL = "[StaticLists] LIKE '*|" & oList.ListID & "|*'"
        oList.SQLText = sSQL

        'Load the static list symbols
        Call GetStaticListSymbols(oList, False, Nothing, nCount)

        oList.Count = nCount

        CreateMySymbolsListFromProfile = oList

    End Function

    ''' <summary>
    ''' This ORs the SQLText of every qualifying list and adds the grouped industry IN clauses. It
    ''' returns "" when no list qualifies.
    ''' </summary>
    Public Function GetScanListsAnalyzedSQL() As String

        'Build the SQL statement that will be used to pull data from
        'the data source based on the analyzed scan lists.
        Dim sSQL As String
        Dim sSIC2100 As String
        Dim snIG10 As String
        Dim snIG100 As String
        Dim snIG1000 As String
        Dim sBRGSector As String
        Dim sZGGroup As String

        sSQL = ""
        sSIC2100 = ""
        snIG10 = ""
        snIG100 = ""
        snIG1000 = ""
        sBRGSector = ""
        sZGGroup = ""

        'Get a collection of all the lists in the system
        Dim oListCol As CSymbolListCollection = GetLists(True, "")

        For Each oList As CSymbolList In oListCol

            'Only put analyzed lists into the SQL text; Skip the ALL DATA list (LISTID=1).
            'Don't add white space to an empty string.
            'No need to analyze always analyzed or industry group (or other) generated lists.
            If oList.ListID <> "1" AndAlso _
                oList.SQLText.Trim() <> "" AndAlso _
                Not CBool(oList.IsAlwaysAnalyzed) AndAlso _
                Not CBool(oList.IsCustomGroup) AndAlso _
                Not CBool(oList.IsStatic) AndAlso _
                Not CBool(oList.IsOmniVest) Then

                ' Industry group lists become one IN clause per column, keyed by FolderLookupID,
                ' instead of OR-ing each SQLText. The first matching Case wins, so the text tests
                ' take precedence over the numeric ranges. FolderLookupID must be numeric for
                ' CInt. An ID of 1000 or more with no ZG column name in its text is left out.
                If oList.IsIndustryGroup Then
                    Select Case True
                        Case oList.SQLText.IndexOf("ZGSector", 0, StringComparison.OrdinalIgnoreCase) >= 0
                            snIG1000 = snIG1000 & IIf(snIG1000.Length = 0, "", ",") & oList.FolderLookupID

                        Case oList.SQLText.IndexOf("ZGGroup", 0, StringComparison.OrdinalIgnoreCase) >= 0
                            snIG100 = snIG100 & IIf(snIG100.Length = 0, "", ",") & oList.FolderLookupID

                        Case oList.SQLText.IndexOf("ZGSubGroup", 0, StringComparison.OrdinalIgnoreCase) >= 0
                            snIG10 = snIG10 & IIf(snIG10.Length = 0, "", ",") & oList.FolderLookupID

                        Case CInt(oList.FolderLookupID) < 10
                            ' For example, lookup IDs 3 and 7 produce "( MGSECT IN (3,7) ) OR ".
                            sSIC2100 = sSIC2100 & IIf(sSIC2100.Length = 0, "", ",") & oList.FolderLookupID

                        Case CInt(oList.FolderLookupID) < 100
                            sBRGSector = sBRGSector & IIf(sBRGSector.Length = 0, "", ",") & oList.FolderLookupID

                        Case CInt(oList.FolderLookupID) < 1000
                            sZGGroup = sZGGroup & IIf(sZGGroup.Length = 0, "", ",") & oList.FolderLookupID

                    End Select
                Else
                    'Add the new SQL segment
                    sSQL = sSQL & "( " & oList.SQLText & " ) OR "
                End If
            End If
        Next

        'Add the newly formed SIC2100/BRGSector/ZGGroup lists to the SQL statement
        If sSIC2100.Length > 0 Then sSQL = sSQL & "( MGSECT IN (" & sSIC2100 & ") ) OR "
        If sBRGSector.Length > 0 Then sSQL = sSQL & "( MG_IG2 IN (" & sBRGSector & ") ) OR "
        If sZGGroup.Length > 0 Then sSQL = sSQL & "( MG_IG3 IN (" & sZGGroup & ") ) OR "
        If snIG1000.Length > 0 Then sSQL = sSQL & "( ZGSector IN (" & snIG1000 & ") ) OR "
        If snIG100.Length > 0 Then sSQL = sSQL & "( ZGGroup IN (" & snIG100 & ") ) OR "
        If snIG10.Length > 0 Then sSQL = sSQL & "( ZGSubGroup IN (" & snIG10 & ") ) OR "

        'Strip the trailing OR out of the SQL statement
        If sSQL.Length > 0 Then sSQL = sSQL.Remove(sSQL.Length - 4, 4)

        GetScanListsAnalyzedSQL = sSQL

    End Function

    ''' <summary>
    ''' Only rows with a non-zero IsAnalyzed count, and ListIds not found in Folders are skipped.
    ''' Industry group lists are not grouped here; their SQLText is OR-ed like any other list.
    ''' </summary>
    <CLSCompliant(False)>
    Public Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

        'Build the SQL statement from the lists that are analyzed
        'in the given profile database.
        Dim oList As CSymbolList
        Dim sSQL As String = String.Format("SELECT * FROM {0} WHERE [IsAnalyzed] <> 0", msProfileListTable)
        Dim rs As dao.Recordset = dbProfile.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)

        Try
            ' BOF and EOF both True means the recordset has no rows.
            If rs.BOF And rs.EOF Then
                Return ""
            End If

            sSQL = ""
            Do While Not rs.EOF
                oList = FindListByID(Folders, CStr(rs.Fields("ListId").Value))
                If Not oList Is Nothing AndAlso _
                    oList.ListID <> "1" AndAlso _
                    oList.SQLText.Trim() <> "" AndAlso _
                    Not oList.IsAlwaysAnalyzed AndAlso _
                    Not oList.IsCustomGroup AndAlso _
                    Not oList.IsStatic AndAlso _
                    Not oList.IsOmniVest Then

                    'Add the new SQL segment
                    sSQL = sSQL & "( " & oList.SQLText & " ) OR "
                End If
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try

        'Strip the trailing OR out of the SQL statement
        If sSQL.Length > 0 Then sSQL = sSQL.Remove(sSQL.Length - 4, 4)

        Return sSQL

    End Function

    Public Function GetCustomGroupsAnalyzedSQL() As String

        'Build the SQL statement for custom groups
        Dim oList As CSymbolList
        Dim sSQL As String
        Dim oFolder As CSymbolListFolder

        sSQL = ""

        'Enterprise
        If Not goSecurity.AuthorizedGroupTrader() Then
            Return ""
        End If

        'Get the list folder of My Groups
        oFolder = GetMyGroupsFolder(Folders)

        'Go through all the lists in this folder
        For Each oList In oFolder.Lists
            If Not oList Is Nothing Then
                If CBool(oList.IsCustomGroup) Then
                    'If the list is analyzed, add its SQL to the string
                    If CBool(oList.IsAnalyzed) Then
                        If oList.SQLText.Trim() <> "" Then
                            If sSQL.Length > 0 Then sSQL = sSQL & " OR "
                            sSQL = sSQL & "( " & oList.SQLText & " )"
                        End If
                    End If
                End If
            End If
        Next oList

        GetCustomGroupsAnalyzedSQL = sSQL

    End Function

    Public Function GetPositionsListsAnalyzedSQL() As String

        'Build the SQL statement for portfolio positions
        Dim oList As CSymbolList
        Dim sSQL As String

        sSQL = ""
        oList = FindListByID(Folders, "2")

        ' Positions are looked up by the fixed ListID "2".
        If Not oList Is Nothing Then 'the positions list is always included, do not use <CBool(oList.IsAnalyzed)>
            sSQL = sSQL & "( " & oList.SQLText & " )"
        End If

        GetPositionsListsAnalyzedSQL = sSQL

    End Function

    Public Function GetStaticListsAnalyzedSQL() As String

        'Build the SQL statement for static lists.
        Dim oList As CSymbolList
        Dim sSQL As String
        Dim oFolder As CSymbolListFolder

        'Get the list folder of My Symbols
        oFolder = GetMySymbolsFolder(Folders)

        sSQL = ""

        'Go through all the lists in this folder
        For Each oList In oFolder.Lists
            If Not oList Is Nothing Then
                ' Both static and OmniVest lists in My Symbols contribute. " OR " is added only
                ' between segments, so nothing trails.
                If CBool(oList.IsStatic) OrElse CBool(oList.IsOmniVest) Then

                    'If the list is analyzed, add its SQL to the string
                    If CBool(oList.IsAnalyzed) Then
                        If oList.SQLText.Trim() <> "" Then
                            If sSQL.Length > 0 Then sSQL = sSQL & " OR "
                            sSQL = sSQL & "( " & oList.SQLText & " )"
                        End If
                    End If
                End If
            End If
        Next oList

        GetStaticListsAnalyzedSQL = sSQL

    End Function

    ''' <summary>
    ''' Only LIST_&lt;n&gt; and LIST_U&lt;n&gt; columns are collected, and LIST_2100 is always kept.
    ''' Index 2 of the OLE DB column restrictions is the table name. A bare "LIST_" leaves sList
    ''' empty and is not collected. For example, LIST_U12 gives "-12" and LIST_7 gives "7".
    ''' </summary>
    Private Function CleanupListFields(ByRef colDelFields As System.Collections.Specialized.StringCollection) As Boolean
        'Collects the list fields of the Symbols table (all but LIST_2100) into the collection param.
        'Returns True if any were found.
        Dim oRestrictions() As Object

        ReDim oRestrictions(3)

        oRestrictions(2) = "Symbols"

        colDelFields = New System.Collections.Specialized.StringCollection()

        'Get schema info for current Symbols table
        Dim oTable As DataTable = DBSystemLists.Connection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, oRestrictions)

        Dim sName, sList As String

        For Each oRow As DataRow In oTable.Rows
            sName = oRow("COLUMN_NAME")
            If String.Compare(sName, "LIST_2100", True) <> 0 Then
                If String.Compare(sName, 0, "LIST_U", 0, 6, True) = 0 Then
                    sList = sName.Substring(6)
                    Int32.Parse(sList)
                    sList = "-" & sList
                ElseIf String.Compare(sName, 0, "LIST_", 0, 5, True) = 0 Then
                    sList = sName.Substring(5)
                Else
                    sList = String.Empty
                End If
                ' Under Option Strict Off a non-zero length converts to True.
                If sList.Length Then
                    colDelFields.Add(sName)
                End If
            End If
        Next
        oTable.Dispose()

        Return colDelFields.Count > 0
    End Function

    ''' <summary>
    ''' Order matters. The common database is released, columns are dropped, database objects are
    ''' released for the compact, and then everything is reopened and reacquired. The Finally blocks
    ''' reopen and reacquire even when a drop or the compact fails.
    ''' </summary>
    Private Sub RemoveFields(ByVal colDelFields As System.Collections.Specialized.StringCollection)
        'Try to remove the columns from the symbol table.
        'If it fails because the table is locked, nothing happens.
        Dim sSQL, sField As String
        Dim bErr As Boolean
        ' This records whether an error was already pending, so a swallowed locked-table failure
        ' clears only the error raised here.
        bErr = ErrorOccurred()
        Try
            ReleaseDatabase(GlobalCountry(), enuSymbolType.giCOMMON_DATABASE, False, True, False)

            Try
                For Each sField In colDelFields
                    'Create the Drop field SQL
                    sSQL = "ALTER TABLE [Symbols] DROP " & SQLFixup(sField)
                    DBSystemLists.ExecuteNonQuery(sSQL)
                Next
                ReleaseDatabaseObjects()
                Try
                    Call goDBCD.CompactDatabase(modDataGlobal.GlobalCountry(), enuSymbolType.giCOMMON_DATABASE)
                Finally
                    OpenDatabaseObjects()
                End Try
            Finally
                AcquireDatabase(modDataGlobal.GlobalCountry(), enuSymbolType.giCOMMON_DATABASE, False, True, False)
            End Try
        Catch ex As OleDb.OleDbException
            ' Any OLE DB error other than the locked-table or too-many-fields code is rethrown
            ' wrapped. On a locked table the columns are left in place.
            If ex.Errors.Count = 0 OrElse (ex.Errors(0).NativeError <> TABLE_LOCKED_ERROR AndAlso ex.Errors(0).NativeError <> TOO_MANY_FIELDS_ERROR) Then
                Throw New Exception("AddRemoveFields failed. OleDb Error Code=" & ex.ErrorCode, ex)
            End If
            If ex.Errors.Count > 0 AndAlso ex.Errors(0).NativeError = TOO_MANY_FIELDS_ERROR Then
                LogError(ex, Err.Number, Err.Description & vbCrLf & "You may have reached the maximum number of custom lists you can create." & vbCrLf & "Pease delete some custom lists, in order to get rid of the error.", True)
            End If
            If Not bErr Then
                ResetError()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' My Symbols is reloaded only when the profile lists table is available. OmniScans is
    ''' refreshed only after a successful load.
    ''' </summary>
    Private Sub LoadProfileStaticLists()

        If AddProfileListsTable() Then
            ClearMySymbolsFolder()
            If LoadMySymbolsLists(GetMySymbolsFolder(Folders)) Then
                'Refresh the lists in Omniscan if the reload was successful
                If Not gctlOmniScans Is Nothing Then gctlOmniScans.ReloadMySymbols()
            End If
        End If

    End Sub

    ''' <summary>
    ''' This deletes rows that are not analyzed or whose list no longer exists. It returns True only
    ''' if something was deleted, so the caller knows to save the profile.
    ''' </summary>
    Private Function CleanupProfileLists() As Boolean

        Dim bProfileCleaned As Boolean

        'If we don't have a profile, we are done.
        If msUserDatabase.Length = False Then
            Return False
        End If

        ' An empty table needs no cleanup.
        If mrsProfileLists.BOF And mrsProfileLists.EOF Then
            Return False
        End If


        'Clean up the tblProfileLists table
        mrsProfileLists.MoveFirst()
        Do While Not mrsProfileLists.EOF

            If CBool(mrsProfileLists.Fields("IsAnalyzed").Value) = False OrElse
            FindListByID(Folders, CStr(mrsProfileLists.Fields("ListId").Value)) Is Nothing Then
                mrsProfileLists.Delete()
                bProfileCleaned = True
            End If

            mrsProfileLists.MoveNext()
        Loop

        'If we had to delete an entry from the db,
        'we need to save the profile.
        Return bProfileCleaned

    End Function

    Private Sub OpenProfileDatabase()

        ' The profile's lists table (ListId, IsAnalyzed), made where the profile has none yet, opened
        ' as a table for the Seek of Get/SetProfileListAnalyzed on its primary key
        Dim oDB As dao.Database = goDBEngine().OpenDatabase(msUserDatabase, False)
        If Not DAOTableExists(oDB, msProfileListTable) Then
            oDB.Execute(String.Format("CREATE TABLE [{0}] ([ListId] TEXT(20) NOT NULL, [IsAnalyzed] BIT, PRIMARY KEY ([ListId]))", msProfileListTable))
        End If
        mrsProfileLists = oDB.OpenRecordset(msProfileListTable, dao.RecordsetTypeEnum.dbOpenTable)
        mrsProfileLists.Index = "PrimaryKey"

    End Sub

    Private Sub CloseProfileDatabase()

        ' The reference is cleared, so a second call does nothing.
        If Not mrsProfileLists Is Nothing Then
            mrsProfileLists.Close()
            mrsProfileLists = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns True without writing when there is no profile or the stored value already matches. A
    ''' missing ListId is added, so the table holds at most one row per list. Seek needs the
    ''' recordset opened as a table-type recordset with an index on ListId.
    ''' </summary>
    Private Function SetProfileListAnalyzed(ByVal sListId As String, ByVal bIsAnalyzed As Boolean) As Boolean

        'If we don't have a profile, we are done.
        If msUserDatabase.Length = False Then
            Return True
        End If


        'Find the record and update it.
        mrsProfileLists.Seek("=", sListId)
        If mrsProfileLists.NoMatch Then
            mrsProfileLists.AddNew()
            mrsProfileLists.Fields("ListId").Value = sListId
        ElseIf CBool(mrsProfileLists.Fields("IsAnalyzed").Value) = bIsAnalyzed Then
            Return True
        Else
            mrsProfileLists.Edit()
        End If
        mrsProfileLists.Fields("IsAnalyzed").Value = bIsAnalyzed
        mrsProfileLists.Update()
        SetProfileListAnalyzed = True

    End Function


#End Region

End Class
