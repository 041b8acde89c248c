' Loads the screening fields listed in the FundamentalCriteria table, the industry sector, group
' and subgroup lists, and the ETF family and category lists from the system-lists database, and
' filters symbol sets one rule at a time. Initialize fills all of these caches, GetFields calls it
' on first use, and the Get methods copy the cached lists into caller arrays, taking the Zacks
' lists instead of the IndustryGroups ones when goGlobals.ZacksGroupData is set. Evaluate and
' Evaluate2 share a passed list and a failed list keyed by symbol across successive rules: they
' move failing symbols from the first to the second and store the survivor count on the rule.
' UpdateFieldDataPoints recomputes a field's range and sample points and writes them back, and
' RaiseFieldsUpdatedEvent then reloads the fields and notifies listeners.
Imports System.Data.OleDb
Imports CallaRo
Imports PelviLix
Imports PelviLix.modDBUtils
Imports PelviLix.CADOConnection

''' -----------------------------------------------------------------------------
''' Project	 : PrilaVik
''' Class	 : CFundamentalScans
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' The focus of the FScans module is to provide a means of screening the
''' market in an abstract way
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CFundamentalScans
    ''' <summary>
    ''' Raised only by RaiseFieldsUpdatedEvent, after ReadFields has reloaded matFields, so handlers
    ''' that call GetFields see the new definitions.
    ''' </summary>
    Public Event FundamentalFieldsChanged()

    ''' <summary>
    ''' Set by Initialize and read by GetFields and Terminate; GetFields uses it to load the caches
    ''' on first use.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Passed to every GetSymbolListSQL call, so the evaluation queries only return symbols of the
    ''' type given to the constructor.
    ''' </summary>
    Private mnSymbolType As enuSymbolType

    ''' <summary>
    ''' Used by ReadFields to load definitions and by UpdateFieldDataPoints to write computed ranges
    ''' back.
    ''' </summary>
    Private msFundamentalCriteriaTable As String = "FundamentalCriteria"
    ''' <summary>
    ''' After ReadFields returns, this holds exactly mnNumFields entries, because rejected rows are
    ''' compacted out and the array is trimmed to the count.
    ''' </summary>
    Private matFields() As TypeOmniField
    Private mnNumFields As Integer
    ' Different Industry Groups
    Private maIndSectorID As New ArrayList
    ''' <summary>
    ''' Each ID list runs in parallel with the name array declared below it: index i of the ID list
    ''' and index i of the name array describe the same industry entry.
    ''' </summary>
    Private maIndGroupID As New ArrayList
    Private maIndSubGroupID As New ArrayList

    ''' <summary>
    ''' The fixed sizes are only starting capacities; the Read methods reallocate these arrays and
    ''' then trim each to the count of IDs actually read.
    ''' </summary>
    Private maIndSectorName(50) As String
    Private maIndGroupName(100) As String
    Private maIndSubGroupName(500) As String

    ' Different Zacks Industry Groups
    Private maIndSectorIDZacks As New ArrayList
    Private maIndGroupIDZacks As New ArrayList
    Private maIndSubGroupIDZacks As New ArrayList

    Private maIndSectorNameZacks(50) As String
    Private maIndGroupNameZacks(300) As String
    Private maIndSubGroupNameZacks(1000) As String

    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so GetETFFamilies and GetETFCategories return
    ''' 0 instead of failing when called before Initialize.
    ''' </summary>
    Private manETFFamilyID() As Integer = New Integer() {}
    Private masETFFamilyName() As String = New String() {}

    Private manETFCategoryID() As Integer = New Integer() {}
    Private masETFCategoryName() As String = New String() {}

    Public Sub New(ByVal nSymbolType As enuSymbolType)
        mnSymbolType = nSymbolType
    End Sub

    Public Sub Initialize()
        ' Clears the field list first, so calling Initialize again rebuilds every cache from the
        ' database.
        Terminate()

        ReadFields()
        ReadMGIndustryGroups()
        ReadZacksIndustryGroups()

        ' Each call replaces the ID and name arrays as a pair through ByRef parameters, keeping
        ' them the same length.
        ReadIdNameTable("Category", manETFCategoryID, masETFCategoryName)
        ReadIdNameTable("Family", manETFFamilyID, masETFFamilyName)

        mbInitialized = True
    End Sub

    Public Sub Terminate()
        If Not mbInitialized Then
            Return
        End If

        ' Only the field list is cleared here; the industry and ETF lists stay until the next
        ' Initialize reloads them.
        ReDim matFields(-1)
        mnNumFields = 0
    End Sub

    Public Function ParseScript(ByVal oRule As CCriteriaRule, ByRef sErrors As String) As Boolean
        Return True
    End Function

    'Run though the whole market and figure out what symbols pass or fail the sequence of rules
    Public Function Evaluate(ByVal sListCriteria As String, ByVal nTotalSymbols As Integer, ByVal oRule As CCriteriaRule, ByVal colPassed As SortedList, ByVal colFailed As SortedList) As Boolean
        ' A symbol that matches the list criteria but not the rule's SQL counts as failing, so the
        ' query returns exactly the failures for this rule.
        Dim sCriteria As String = _
            "(" & sListCriteria & ") AND NOT (" & oRule.SQLText & ")"

        Dim atFailedSymbols() As TypeSymbol
        Dim nNumFailed, i As Integer
        goDBCD.GetSymbolListSQL("US", mnSymbolType, sCriteria, False, True, atFailedSymbols, nNumFailed)
        For i = 0 To nNumFailed - 1
            ' A symbol can already be in the failed list from an earlier rule; the check stops
            ' SortedList.Add from throwing on a duplicate key.
            If Not colFailed.Contains(atFailedSymbols(i).sSymbol) Then
                colFailed.Add(atFailedSymbols(i).sSymbol, atFailedSymbols(i))
            End If
            ' SortedList.Remove does nothing when the key is absent, so failures that were never
            ' in the passed list cost nothing here.
            colPassed.Remove(atFailedSymbols(i).sSymbol)
        Next

        ' After this rule runs, the count reflects every rule applied so far, because colPassed is
        ' shared across the sequence.
        oRule.SymbolCount = colPassed.Count

        Return True
    End Function

    'Run though the list of passed symbols and run each through the current rule
    Public Function Evaluate2(ByVal sListCriteria As String, ByVal nTotalSymbols As Integer, ByVal oRule As CCriteriaRule, ByVal colPassed As SortedList, ByVal colFailed As SortedList) As Boolean
        Dim i As Integer

        ' With nothing left in the passed list, the database query is skipped and the rule's count
        ' is set to 0.
        If colPassed.Count > 0 Then
            'Get the list of symbols that pass the current rule in SQL
            Dim aPassedCurrent As New ArrayList(colPassed.Count)
            ' Unlike Evaluate, this query asks for symbols that satisfy the rule, and the passed
            ' list is then intersected with that result.
            Dim sCriteria As String = "(" & sListCriteria & ") AND (" & oRule.SQLText & ")"
            Dim atPassedSymbols() As TypeSymbol
            Dim nNumPassed As Integer
            goDBCD.GetSymbolListSQL("US", mnSymbolType, sCriteria, False, True, atPassedSymbols, nNumPassed)
            For i = 0 To nNumPassed - 1
                'This is a list of current passed rules that pass with all previous rules
                If colPassed.Contains(atPassedSymbols(i).sSymbol) Then
                    aPassedCurrent.Add(atPassedSymbols(i).sSymbol)
                End If
            Next

            ' Equal counts mean every symbol still in colPassed also matched this rule, so nothing
            ' needs to move.
            If colPassed.Count <> aPassedCurrent.Count Then
                Dim sSymbol As String
                ' Walks from the end because RemoveAt shifts later entries down; going backwards
                ' keeps the indexes not yet visited valid.
                For i = colPassed.Count - 1 To 0 Step -1
                    sSymbol = Convert.ToString(colPassed.GetKey(i))
                    If Not aPassedCurrent.Contains(sSymbol) Then
                        If Not colFailed.Contains(sSymbol) Then
                            ' The failed entry keeps the value stored in the passed list, so its
                            ' symbol record travels with it.
                            colFailed.Add(sSymbol, colPassed.GetByIndex(i))
                        End If
                        colPassed.RemoveAt(i)
                    End If
                Next
            End If

        End If

        oRule.SymbolCount = colPassed.Count

        Return True
    End Function

    Public Sub ReadFields()
        Dim nFieldIndex As Integer
        Dim nValue As Integer
        Dim nInputFieldIndex As Integer

        ' Clearing first means a missing criteria table leaves an empty list with a zero count
        ' rather than stale fields.
        ReDim matFields(-1)
        mnNumFields = 0

        If Not goSymbolListManager.DBSystemLists.TableExists(msFundamentalCriteriaTable) Then
            Log("Initialize", "{0}: Table does not exists. Upgrade to OmniScan with dbu files.", msFundamentalCriteriaTable)
            Return
        End If

        Dim sSQL As String
        ' Ordering by FullName fixes the order in which fields appear in matFields and so in
        ' GetFields results.
        sSQL = String.Format("SELECT * FROM {0} ORDER BY [FullName] ASC", msFundamentalCriteriaTable)

        Dim dtFields As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, msFundamentalCriteriaTable)
        mnNumFields = dtFields.Rows.Count

        ReDim matFields(mnNumFields - 1)

        ' Only the column schemas of Symbols and SymbolStats are needed, so one row of each is
        ' enough to get their DataColumnCollections.
        sSQL = "SELECT TOP 1 * FROM Symbols"
        Dim dtSymbols As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, "Symbols")
        Dim dcSymbols As DataColumnCollection = dtSymbols.Columns

        sSQL = "SELECT TOP 1 * FROM [SymbolStats]"
        Dim dtStats As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, "SymbolStats")
        Dim dcStats As DataColumnCollection = dtStats.Columns
        Dim dcCol As DataColumn

        Dim bAddField As Boolean

        ' nInputFieldIndex walks the table rows while nFieldIndex is the next free slot; a
        ' rejected row leaves nFieldIndex unchanged, so the next row overwrites its slot.
        For nInputFieldIndex = 0 To mnNumFields - 1
            bAddField = True

            matFields(nFieldIndex).sName = CType(dtFields.Rows(nInputFieldIndex).Item("FullName"), String)
            matFields(nFieldIndex).sDescription = CType(dtFields.Rows(nInputFieldIndex).Item("Description"), String)
            matFields(nFieldIndex).sAbbreviation = CType(dtFields.Rows(nInputFieldIndex).Item("ShortName"), String)
            matFields(nFieldIndex).decMin = CType(dtFields.Rows(nInputFieldIndex).Item("MinimumValue"), Decimal)
            matFields(nFieldIndex).decMax = CType(dtFields.Rows(nInputFieldIndex).Item("MaximumValue"), Decimal)

            ' DataColumnCollection returns Nothing for an unknown name, so a ShortName is matched
            ' first against Symbols and then against SymbolStats; a name in neither table drops
            ' the field.
            dcCol = dcSymbols(matFields(nFieldIndex).sAbbreviation)
            'As of 12/18/2013 removing the below as it looks for any non Symbols table FundamentalCriteria column ie. lastsplit, createnum, etc..
            'So now the FundamentalCriteria table schema has to match the Symbols table schema.
            'Adding it back for OmniSystem2013 as this was done for OmniScan as the fields lastsplit, createnum, etc... were showing
            'up in OmniRetriever. And the OmniScan Upgrade system didnt want to add them to the Symbols table. So I think they will
            'only show up in OmniScan unless the Symbols table is updated manually.
            If dcCol Is Nothing Then
                dcCol = dcStats(matFields(nFieldIndex).sAbbreviation)
            End If
            If dcCol Is Nothing Then
                bAddField = False
            Else
                ' GetColumnData throws for column types it does not map, and that exception leaves
                ' ReadFields without finishing the list.
                matFields(nFieldIndex).nType = GetColumnData(dcCol)

                matFields(nFieldIndex).nDisplayType = CType(CInt(dtFields.Rows(nInputFieldIndex).Item("DisplayType")), TypeOmniField.enuFieldDisplayType)
                matFields(nFieldIndex).nWidth = GetColumnWidth(dcCol)

                ' Only numeric fields read sample points; a NumDataPoints of -1, as written by
                ' UpdateFieldDataPoints, matches neither branch and leaves the field with no point
                ' array.
                If matFields(nFieldIndex).IsNumeric Then
                    matFields(nFieldIndex).nNumPoints = CType(ScreenForNull(dtFields.Rows(nInputFieldIndex).Item("NumDataPoints"), 0), Integer)

                    If matFields(nFieldIndex).nNumPoints = 0 Then
                        LogMsg("ReadFields", " *{0}: No data points for this field.", matFields(nFieldIndex).sName)
                    ElseIf matFields(nFieldIndex).nNumPoints > 0 Then
                        ' The stored values are comma separated and must number exactly
                        ' NumDataPoints; for example, NumDataPoints 3 needs a string like "1,5,9",
                        ' and any other count rejects the field.
                        Dim asPoints() As String = Split(CType(ScreenForNull(dtFields.Rows(nInputFieldIndex).Item("DataPointsValues"), ""), String), ",")
                        If asPoints.Length <> matFields(nFieldIndex).nNumPoints Then
                            LogMsg("ReadFields", " *{0}: Invalid number of data points for this field.", matFields(nFieldIndex).sName)
                            bAddField = False
                        Else
                            ReDim matFields(nFieldIndex).adPointValues(matFields(nFieldIndex).nNumPoints - 1)
                            For nValue = 0 To asPoints.Length - 1
                                matFields(nFieldIndex).adPointValues(nValue) = StringToNumericUS(asPoints(nValue))
                            Next
                        End If
                    End If
                Else
                    matFields(nFieldIndex).nNumPoints = 0
                End If
            End If

            If bAddField Then
                nFieldIndex += 1
            End If
        Next

        ' For example, 40 rows with 3 rejected give nFieldIndex 37, and the array is shrunk to 37
        ' entries; zero accepted rows give an empty array.
        If nFieldIndex <> mnNumFields Then
            mnNumFields = nFieldIndex
            ReDim Preserve matFields(mnNumFields - 1)
        End If

        ' The three tables are only needed while building matFields, so they are released once it
        ' is filled.
        dtStats.Dispose()
        dtFields.Dispose()
        dtSymbols.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the sector, group and subgroup lists from the IndustryGroups table; nothing is changed
    ''' if goSymbolListManager is not set.
    ''' </summary>
    Private Sub ReadMGIndustryGroups()
        Dim nIndex As Integer
        Dim nValue As Integer
        Dim sValue As String
        Dim sTable As String = "IndustryGroups"
        If goSymbolListManager Is Nothing Then
            Return
        End If

        'Read the industry groups 
        maIndSectorID.Clear()
        maIndGroupID.Clear()
        maIndSubGroupID.Clear()
        ReDim maIndSectorName(50)
        ReDim maIndGroupName(100)
        ReDim maIndSubGroupName(500)

        Dim sSQL As String = String.Format("SELECT * FROM {0} ", sTable)
        Dim dtYGroups As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, sTable)
        For nIndex = 0 To dtYGroups.Rows.Count - 1
            nValue = CInt(dtYGroups.Rows(nIndex).Item("GroupID"))
            sValue = CType(dtYGroups.Rows(nIndex).Item("GroupName"), String)

            ' The size of GroupID picks the level: for example, 7 becomes a sector, 42 a group and
            ' 315 a subgroup, while IDs of 1000 or more are skipped.
            If nValue < 10 Then
                maIndSectorID.Add(nValue)
                ' The name goes into the slot matching the position of the ID just added, which
                ' keeps the ID list and the name array aligned.
                maIndSectorName.SetValue(sValue, maIndSectorID.Count - 1)
            ElseIf nValue < 100 Then
                maIndGroupID.Add(nValue)
                maIndGroupName.SetValue(sValue, maIndGroupID.Count - 1)
            ElseIf nValue < 1000 Then
                maIndSubGroupID.Add(nValue)
                maIndSubGroupName.SetValue(sValue, maIndSubGroupID.Count - 1)
            End If
        Next
        ' Trimming to the ID counts makes each name array exactly as long as its ID list; an empty
        ' level gives a zero-length array.
        ReDim Preserve maIndSectorName(maIndSectorID.Count - 1)
        ReDim Preserve maIndGroupName(maIndGroupID.Count - 1)
        ReDim Preserve maIndSubGroupName(maIndSubGroupID.Count - 1)
    End Sub

    ''' <summary>
    ''' Builds the Zacks sector, group and subgroup lists from industry-type rows of Symbols whose
    ''' symbol starts with ZG, using the same parallel ID and name layout as the other industry
    ''' lists.
    ''' </summary>
    Private Sub ReadZacksIndustryGroups()
        If goSymbolListManager Is Nothing Then
            Return
        End If

        'Read the industry groups
        maIndSectorIDZacks.Clear()
        maIndGroupIDZacks.Clear()
        maIndSubGroupIDZacks.Clear()
        ReDim maIndSectorNameZacks(50)
        ReDim maIndGroupNameZacks(300)
        ReDim maIndSubGroupNameZacks(1000)

        Dim sSQL As String = _
            String.Format("SELECT * FROM [Symbols] WHERE [Type]={0} AND Symbol LIKE 'ZG%'", CInt(enuSymbolType.Industry))
        Dim dtZGroups As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, "Symbols")
        Dim nIndex As Integer
        Dim nValue As Integer
        Dim sID As String
        Dim sValue As String

        For nIndex = 0 To dtZGroups.Rows.Count - 1
            sID = CType(dtZGroups.Rows(nIndex).Item("Symbol"), String)
            sValue = CType(dtZGroups.Rows(nIndex).Item("Name"), String)

            ' The symbol length picks the level, and the ID is always the last three characters:
            ' for example, "ZG012" gives sector 12 and "ZG012345" gives group 345; other lengths
            ' are skipped.
            If sID.Length = 5 Then
                nValue = StringToIntegerUS(sID.Substring(2))
                maIndSectorIDZacks.Add(nValue)
                maIndSectorNameZacks.SetValue(sValue, maIndSectorIDZacks.Count - 1)
            ElseIf sID.Length = 8 Then
                nValue = StringToIntegerUS(sID.Substring(5))
                maIndGroupIDZacks.Add(nValue)
                maIndGroupNameZacks.SetValue(sValue, maIndGroupIDZacks.Count - 1)
            ElseIf sID.Length = 11 Then
                nValue = StringToIntegerUS(sID.Substring(8))
                maIndSubGroupIDZacks.Add(nValue)
                maIndSubGroupNameZacks.SetValue(sValue, maIndSubGroupIDZacks.Count - 1)
            End If
        Next

        ' As in ReadMGIndustryGroups, each name array is trimmed to its ID count so both stay the
        ' same length.
        ReDim Preserve maIndSectorNameZacks(maIndSectorIDZacks.Count - 1)
        ReDim Preserve maIndGroupNameZacks(maIndGroupIDZacks.Count - 1)
        ReDim Preserve maIndSubGroupNameZacks(maIndSubGroupIDZacks.Count - 1)
    End Sub

    ''' <summary>
    ''' Reads the Id and Name columns of a table into two arrays of the same length; a table with no
    ''' rows gives two empty arrays.
    ''' </summary>
    Private Sub ReadIdNameTable(ByVal sTable As String, ByRef anIds() As Integer, ByRef asNames() As String)
        If goSymbolListManager Is Nothing Then
            Return
        End If

        'Read the data from the Id/Name table
        Dim sSQL As String = String.Format("SELECT * FROM [{0}]", sTable)
        Dim dtCommon As DataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQL, sTable)
        Dim nIndex As Integer
        ReDim anIds(dtCommon.Rows.Count - 1)
        ReDim asNames(dtCommon.Rows.Count - 1)

        For nIndex = 0 To dtCommon.Rows.Count - 1
            anIds(nIndex) = CInt(dtCommon.Rows(nIndex).Item("Id"))
            asNames(nIndex) = CType(dtCommon.Rows(nIndex).Item("Name"), String)
        Next
    End Sub

    ''' <summary>
    ''' Returns the number of subgroups and resizes the caller's arrays to that count before
    ''' copying, taking the Zacks list when goGlobals.ZacksGroupData is set and the IndustryGroups
    ''' list otherwise.
    ''' </summary>
    Public Function GetSubGroups(ByRef anSubGroupIDs() As Integer, ByRef anSubGroupNames() As String) As Integer

        If goGlobals.ZacksGroupData Then
            ' With the Zacks setting on, an empty Zacks list returns 0 without falling back to the
            ' IndustryGroups list.
            If maIndSubGroupIDZacks Is Nothing Or maIndSubGroupIDZacks.Count < 1 Then
                Return 0
            End If

            ReDim Preserve anSubGroupIDs(maIndSubGroupIDZacks.Count - 1)
            ReDim Preserve anSubGroupNames(maIndSubGroupIDZacks.Count - 1)
            maIndSubGroupIDZacks.CopyTo(anSubGroupIDs, 0)
            maIndSubGroupNameZacks.CopyTo(anSubGroupNames, 0)
            Return maIndSubGroupIDZacks.Count
        End If

        If maIndSubGroupID Is Nothing Or maIndSubGroupID.Count < 1 Then
            Return 0
        End If

        ReDim Preserve anSubGroupIDs(maIndSubGroupID.Count - 1)
        ReDim Preserve anSubGroupNames(maIndSubGroupID.Count - 1)
        maIndSubGroupID.CopyTo(anSubGroupIDs, 0)
        maIndSubGroupName.CopyTo(anSubGroupNames, 0)
        Return maIndSubGroupID.Count
    End Function

    ''' <summary>
    ''' Same pattern as GetSubGroups, applied to the group level.
    ''' </summary>
    Public Function GetGroups(ByRef anGroupIDs() As Integer, ByRef anGroupNames() As String) As Integer

        If goGlobals.ZacksGroupData Then
            If maIndGroupIDZacks Is Nothing Or maIndGroupIDZacks.Count < 1 Then
                Return 0
            End If

            ReDim Preserve anGroupIDs(maIndGroupIDZacks.Count - 1)
            ReDim Preserve anGroupNames(maIndGroupIDZacks.Count - 1)
            maIndGroupIDZacks.CopyTo(anGroupIDs, 0)
            maIndGroupNameZacks.CopyTo(anGroupNames, 0)
            Return maIndGroupIDZacks.Count
        End If

        If maIndGroupID Is Nothing Or maIndGroupID.Count < 1 Then
            Return 0
        End If

        ReDim Preserve anGroupIDs(maIndGroupID.Count - 1)
        ReDim Preserve anGroupNames(maIndGroupID.Count - 1)
        maIndGroupID.CopyTo(anGroupIDs, 0)
        maIndGroupName.CopyTo(anGroupNames, 0)
        Return maIndGroupID.Count
    End Function

    ''' <summary>
    ''' Same pattern as GetSubGroups, applied to the sector level.
    ''' </summary>
    Public Function GetSectors(ByRef anSectorIDs() As Integer, ByRef anSectorNames() As String) As Integer

        If goGlobals.ZacksGroupData Then
            If maIndSectorIDZacks Is Nothing Or maIndSectorIDZacks.Count < 1 Then
                Return 0
            End If

            ReDim Preserve anSectorIDs(maIndSectorIDZacks.Count - 1)
            ReDim Preserve anSectorNames(maIndSectorIDZacks.Count - 1)
            maIndSectorIDZacks.CopyTo(anSectorIDs, 0)
            maIndSectorNameZacks.CopyTo(anSectorNames, 0)
            Return maIndSectorIDZacks.Count
        End If

        If maIndSectorID Is Nothing Or maIndSectorID.Count < 1 Then
            Return 0
        End If

        ReDim Preserve anSectorIDs(maIndSectorID.Count - 1)
        ReDim Preserve anSectorNames(maIndSectorID.Count - 1)
        maIndSectorID.CopyTo(anSectorIDs, 0)
        maIndSectorName.CopyTo(anSectorNames, 0)
        Return maIndSectorID.Count
    End Function

    ''' <summary>
    ''' The caller's arrays are replaced with new arrays exactly as long as the cached ones, then
    ''' filled by copying; the return value is that length.
    ''' </summary>
    Public Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
        If manETFFamilyID Is Nothing OrElse manETFFamilyID.Length = 0 Then
            Return 0
        End If

        ' The minus one and plus one cancel, so the upper bound equals the length and the array
        ' has one more slot than the cached list.
        ReDim anETFFamilyIDs(manETFFamilyID.Length - 1 + 1)
        ReDim asETFFamilyNames(manETFFamilyID.Length - 1 + 1)
        manETFFamilyID.CopyTo(anETFFamilyIDs, 0)
        masETFFamilyName.CopyTo(asETFFamilyNames, 0)

        Return manETFFamilyID.Length
    End Function

    ''' <summary>
    ''' Same pattern as GetETFFamilies, applied to the ETF category lists.
    ''' </summary>
    Public Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer
        If manETFCategoryID Is Nothing OrElse manETFCategoryID.Length = 0 Then
            Return 0
        End If

        ReDim anETFCategoryIDs(manETFCategoryID.Length - 1 + 1)
        ReDim asETFCategoryNames(manETFCategoryID.Length - 1 + 1)
        manETFCategoryID.CopyTo(anETFCategoryIDs, 0)
        masETFCategoryName.CopyTo(asETFCategoryNames, 0)

        Return manETFCategoryID.Length
    End Function

    ''' <summary>
    ''' Takes an ID as "MG315", "ZG315" or "315", with any case, and returns the matching subgroup
    ''' name; a text that is neither prefixed nor numeric is returned unchanged, and an empty string
    ''' or an unknown ID returns "".
    ''' </summary>
    Public Function GetSubGroupName(ByVal sSubGroupID As String) As String
        sSubGroupID = sSubGroupID.ToUpper()
        Dim nID As Integer

        If sSubGroupID.StartsWith("MG") OrElse sSubGroupID.StartsWith("ZG") Then
            ' Integer.Parse throws if the text after the prefix is not a whole number, so "MGX"
            ' raises an exception instead of returning "".
            nID = Integer.Parse(sSubGroupID.Substring(2))
        Else
            If sSubGroupID.Length > 0 Then
                If IsNumeric(sSubGroupID) Then
                    nID = Integer.Parse(sSubGroupID)
                Else
                    Return sSubGroupID
                End If
            Else
                Return ""
            End If
        End If

        ' Only the ZG prefix searches the Zacks list; MG-prefixed and plain numeric IDs both
        ' search the IndustryGroups list.
        If sSubGroupID.StartsWith("ZG") Then
            For nIndex As Integer = 0 To maIndSubGroupIDZacks.Count - 1
                If CInt(maIndSubGroupIDZacks.Item(nIndex)) = nID Then
                    Return maIndSubGroupNameZacks(nIndex)
                End If
            Next
        Else
            For nIndex As Integer = 0 To maIndSubGroupID.Count - 1
                If CInt(maIndSubGroupID.Item(nIndex)) = nID Then
                    Return maIndSubGroupName(nIndex)
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Maps a column's .NET type to the field type; Integer and Short columns both become Long, and
    ''' any other type throws.
    ''' </summary>
    Public Shared Function GetColumnData(ByVal dcColumn As DataColumn) As enuFieldType
        Dim tType As Type = dcColumn.DataType
        If tType Is GetType(DateTime) Then
            Return enuFieldType.DateTime
        ElseIf tType Is GetType(Boolean) Then
            Return enuFieldType.Boolean
        ElseIf tType Is GetType(String) Then
            Return enuFieldType.String
        ElseIf tType Is GetType(Integer) Then
            Return enuFieldType.Long
        ElseIf tType Is GetType(Single) Then
            Return enuFieldType.Single
        ElseIf tType Is GetType(Double) Then
            Return enuFieldType.Double
        ElseIf tType Is GetType(Short) Then
            Return enuFieldType.Long
        Else
            Dim sType As String = String.Format("Column type not handled: {0}", tType)
            Throw New ApplicationException(sType)
        End If
    End Function

    ''' <summary>
    ''' DataColumn.MaxLength is -1 when no length limit is set, which is the default for non-string
    ''' columns, so those report a width of 0.
    ''' </summary>
    Public Shared Function GetColumnWidth(ByVal dcColumn As DataColumn) As Integer
        If dcColumn.MaxLength < 0 Then
            Return 0
        End If

        Return dcColumn.MaxLength
    End Function

    ''' <summary>
    ''' The caller receives the internal array itself, not a copy, so changes made through atFields
    ''' show up in this object.
    ''' </summary>
    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer
        If Not mbInitialized Then
            Initialize()
        End If

        atFields = matFields
        Return mnNumFields
    End Function

    ''' <summary>
    ''' Scans the non-null values of the field over equity symbols in ascending order, keeping the
    ''' minimum, the maximum and up to 101 evenly spaced samples, then writes them to the criteria
    ''' row whose ShortName matches the field.
    ''' </summary>
    Public Sub UpdateFieldDataPoints(ByVal tField As TypeOmniField)
        Dim dbCADO As CADOConnection = goSymbolListManager.DBSystemLists
        Dim sWhere As String
        Dim sSQL As String

        Dim dDataMin As Double
        Dim dDataMax As Double
        Dim dDataMaxTemp As Double

        Dim nNumValues As Integer
        Dim nIncrement As Integer
        Dim adValues(100) As Double
        Dim nNumPoints As Integer
        Dim sPoints As String
        Dim nValue As Integer

        ' Non-numeric fields, and fields with no values, store -1 points and an empty list, and
        ' the update below then writes 0 for both the minimum and the maximum.
        If Not tField.IsNumeric Then
            nNumPoints = -1
            sPoints = ""
        Else
            sWhere = " WHERE ([" & tField.sAbbreviation & "] IS NOT NULL AND [Type]=" & _
                NumericToUS(enuSymbolType.Equity) & " AND Right(Symbol,2) NOT IN ('.A','.B','.C'))"
            sSQL = "SELECT Count([" & tField.sAbbreviation & "]) FROM SYMBOLS " & sWhere
            nNumValues = CType(dbCADO.ExecuteScalar(sSQL), Integer)
            If nNumValues = 0 Then
                nNumPoints = -1
                sPoints = ""
            Else
                sSQL = "SELECT [" & tField.sAbbreviation & "] FROM SYMBOLS " & sWhere & " ORDER BY [" & tField.sAbbreviation & "] ASC"
                Dim drValue As OleDbDataReader = dbCADO.GetDataReader(sSQL)

                ' Samples are taken every nValues\100 rows; for example, 250 values give a step of
                ' 2, and fewer than 100 values give 0, so no points are computed.
                nIncrement = nNumValues \ 100
                If nIncrement = 0 Then
                    Log(tField.sAbbreviation & ": Two few values to calculate data points (" & nNumValues & ")")
                    nNumPoints = -1
                    sPoints = ""
                Else
                    dDataMin = System.Double.MaxValue
                    dDataMax = System.Double.MinValue
                    Do While drValue.Read()
                        ' At most 101 samples fit, which is the size of adValues (indexes 0 to
                        ' 100).
                        If nNumPoints < 101 Then
                            If nValue Mod nIncrement = 0 Then
                                ' The sample is stored before the current row is read, so it holds
                                ' the value of the row before nValue; for example, with a step of
                                ' 2 the samples come from rows before 0, 2, 4 and so on.
                                adValues(nNumPoints) = dDataMaxTemp
                                nNumPoints += 1
                            End If
                        End If

                        dDataMaxTemp = CType(drValue.Item(tField.sAbbreviation), Double)
                        If dDataMaxTemp < dDataMin Then
                            dDataMin = dDataMaxTemp
                        End If
                        If dDataMaxTemp > dDataMax Then
                            dDataMax = dDataMaxTemp
                        End If
                        nValue += 1
                    Loop
                    ' After the loop nValue equals the row count, so one more sample is taken when
                    ' that count is a multiple of the step; for example, 200 values with a step of
                    ' 2 end with 101 samples.
                    If nNumPoints < 101 Then
                        If nValue > 0 AndAlso nValue Mod nIncrement = 0 Then
                            adValues(nNumPoints) = dDataMaxTemp
                            nNumPoints += 1
                        End If
                    End If
                    ' The last and first samples are replaced by the observed maximum and minimum,
                    ' so the point list always starts at the minimum and ends at the maximum.
                    adValues(nNumPoints - 1) = Math.Round(dDataMax, 4)
                    adValues(0) = dDataMin

                    sPoints = NumericToUS(Math.Round(adValues(0), 4))
                    For nValue = 1 To nNumPoints - 1
                        sPoints &= "," & NumericToUS(Math.Round(adValues(nValue), 4))
                    Next
                End If

                drValue.Close()
            End If
        End If

        ' The same statement serves all three cases: computed values, or -1 points with an empty
        ' list and whatever minimum and maximum were left in dDataMin and dDataMax.
        sSQL = String.Format("UPDATE {0} SET [MinimumValue] = " & NumericToUS(dDataMin) & _
                ",[MaximumValue] = " & NumericToUS(dDataMax) & _
                ",[NumDataPoints] = " & NumericToUS(nNumPoints) & _
                ",[DataPointsValues] = '" & sPoints & _
                "' WHERE [ShortName] = '" & SQLFixup(tField.sAbbreviation) & "'", msFundamentalCriteriaTable)

        dbCADO.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' ReadFields must run before the event is raised so that listeners reloading through GetFields
    ''' get the updated point lists.
    ''' </summary>
    Public Sub RaiseFieldsUpdatedEvent()
        ReadFields()
        RaiseEvent FundamentalFieldsChanged()
    End Sub
End Class
