' Holds the data operations of the symbol list manager: building range criteria rules, editing
' static symbols, searching folders and lists, picking unused names, reading field data points and
' loading the whole folder tree. Searches walk the shared Folders collection, or a collection
' passed in, and descend into nested lists through the lists' own finder methods. LoadAllLists
' builds a fresh folder collection in a fixed order and publishes it to Folders at the end.
' Several loaders insert special folders at fixed indexes, so the order of their calls decides
' where each folder lands.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports CallaRo
Imports NSEditor
Imports PelviLix
Imports System.Xml

Partial Public Class CSymbolListManager


#Region " Data Operations "

#Region " Member Variables "
#End Region

    ''' <summary>
    ''' Fills in the rule's field names and type, then writes SQLText and RuleText for the chosen
    ''' range kind. For example, field "PE" shown as "P/E" with bounds 5 and 20 on a range-both rule
    ''' gives SQL "[PE] &gt;= 5 AND [PE] &lt;= 20 AND [PE] IS NOT NULL" (bounds formatted by
    ''' NumericToUS) and text "P/E 5 To 20". A one-sided rule leaves the other bound as it was. Any
    ''' other rule type keeps its old SQLText and RuleText. The same object is changed and returned.
    ''' </summary>
    Public Function UpdateRule_Range(ByVal oCriteriaRule As CCriteriaRule, ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule

        With oCriteriaRule
            .FieldShortName = sFieldShortName
            .FieldDisplayName = sFieldDisplayName
            .CriteriaRuleType = enuRuleType
            Select Case enuRuleType
                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    .LowerValue = decLowerValue
                    .UpperValue = decUpperValue
                    ' The IS NOT NULL term keeps rows without a value out of the result.
                    ' NumericToUS formats the numbers for the SQL text, while RuleText uses the
                    ' decimal's own ToString.
                    .SQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", sFieldShortName, modDBUtils.NumericToUS(decLowerValue), modDBUtils.NumericToUS(decUpperValue))
                    ' IsUsingPercentage only changes the display text. The SQL compares the raw
                    ' bounds either way.
                    If (.IsUsingPercentage = True) Then
                        .RuleText = String.Format("{0} {1}% To {2}%", sFieldDisplayName, decLowerValue.ToString, decUpperValue.ToString)
                    Else
                        .RuleText = sFieldDisplayName & " " & decLowerValue.ToString & " To " & decUpperValue.ToString
                    End If
                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    .LowerValue = decLowerValue
                    .SQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", sFieldShortName, modDBUtils.NumericToUS(decLowerValue))
                    If (.IsUsingPercentage = True) Then
                        .RuleText = String.Format("{0} >= {1}%", sFieldDisplayName, decLowerValue.ToString)
                    Else
                        .RuleText = sFieldDisplayName & " >= " & decLowerValue.ToString
                    End If
                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    .UpperValue = decUpperValue
                    .SQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", sFieldShortName, modDBUtils.NumericToUS(decUpperValue))
                    If (.IsUsingPercentage = True) Then
                        .RuleText = String.Format("{0} <= {1}%", sFieldDisplayName, decUpperValue.ToString)
                    Else
                        .RuleText = sFieldDisplayName & " <= " & decUpperValue.ToString
                    End If
            End Select
        End With
        Return oCriteriaRule

    End Function

    ''' <summary>
    ''' Adds static symbols to a list. Returns True if the list was
    ''' successfully updated.
    ''' </summary>
    ''' <param name="oSymbolList">The list to which we are adding</param>
    ''' <param name="sStaticSymbols">The static symbols which we would like added</param>
    Public Function AddStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean

        ' The symbols are added first so UpdateOmniScript sees the new contents. If that call
        ' fails, the same symbols are removed again to undo the change.
        For Each sStaticSymbol As String In sStaticSymbols
            oSymbolList.StaticSymbols.Add(sStaticSymbol)
        Next
        If UpdateOmniScript(oSymbolList, False) Then
            Return True
        Else
            For Each sStaticSymbol As String In sStaticSymbols
                oSymbolList.StaticSymbols.Remove(sStaticSymbol)
            Next
            Return False
        End If

    End Function


    ''' <summary>
    ''' Deletes a static symbol from a list of static symbols. Returns True if
    ''' the symbols were successfully deleted.
    ''' </summary>
    ''' <param name="oSymbolList">The list from which we are deleting</param>
    ''' <param name="sStaticSymbols">The list of static symbols which we would like deleted</param>
    Public Function DeleteStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean

        ' Mirrors AddStaticSymbol: it removes the symbols, tries UpdateOmniScript, and adds them
        ' back if the script update fails.
        For Each sStaticSymbol As String In sStaticSymbols
            oSymbolList.StaticSymbols.Remove(sStaticSymbol)
        Next
        If UpdateOmniScript(oSymbolList, False) Then
            Return True
        Else
            For Each sStaticSymbol As String In sStaticSymbols
                oSymbolList.StaticSymbols.Add(sStaticSymbol)
            Next
            Return False
        End If

    End Function

    ''' <summary>
    ''' Searches only the top-level folders of the given collection, or of Folders when none is
    ''' passed. It returns the first folder whose ID matches, or Nothing.
    ''' </summary>
    Public Function FindFolderByID(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderID As String) As CSymbolListFolder

        If (colFolders Is Nothing) Then colFolders = Folders
        For Each oFolder As CSymbolListFolder In colFolders
            If (oFolder.FolderID = sFolderID) Then Return oFolder
        Next

        Return Nothing

    End Function

    Public Function FindFolderByName(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As CSymbolListFolder

        If (colFolders Is Nothing) Then colFolders = Folders
        For Each oFolder As CSymbolListFolder In colFolders
            If (oFolder.FolderName = sFolderName) Then Return oFolder
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Searches every folder's lists in order, checking each list and then its nested lists, and
    ''' returns the first match. A Nothing ID returns Nothing without searching.
    ''' </summary>
    Public Function FindListByID(ByVal colFolders As CSymbolListFolderCollection, ByVal sListID As String) As CSymbolList

        If sListID Is Nothing Then Return Nothing

        If (colFolders Is Nothing) Then colFolders = Folders
        ' When IsMGSymbol accepts the ID, its first two characters are dropped before matching, so
        ' that prefix never takes part in the comparison.
        If (IsMGSymbol(sListID) = True) Then sListID = sListID.Substring(2)

        For Each oFolder As CSymbolListFolder In colFolders
            For Each oList As CSymbolList In oFolder.Lists
                'look at the top level
                If (oList.ListID = sListID) Then Return oList

                'dig in another level
                Dim oSubList As CSymbolList = oList.FindListByID(sListID)
                If (oSubList Is Nothing = False) Then Return oSubList
            Next
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Matches only when both the ID and the name agree. It always searches the shared Folders
    ''' collection, including nested lists.
    ''' </summary>
    Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList

        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                'look at the top level
                If (oList.ListID = sListID And oList.ListName = sListName) Then Return oList

                'dig in another level
                Dim oSubList As CSymbolList = oList.FindListByIDForImport(sListID, sListName)
                If (oSubList Is Nothing = False) Then Return oSubList
            Next
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the first list with this exact name, searched depth-first through every folder.
    ''' </summary>
    Public Function FindListByName(ByVal sListName As String) As CSymbolList

        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                'look at the top level
                If (oList.ListName = sListName) Then Return oList

                'dig in another level
                Dim oSubList As CSymbolList = oList.FindListByName(sListName)
                If (oSubList Is Nothing = False) Then Return oSubList
            Next
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' For a copy of "Growth", it first tries "Copy of Growth", then "Copy (2) of Growth", "Copy
    ''' (3) of Growth" and so on. Without bForCopy it returns "Growth" if free, otherwise "Growth
    ''' (2)", "Growth (3)", and so on. Counting starts at 2 because nCount is bumped before its
    ''' first use.
    ''' </summary>
    Public Function FindNewListName(ByVal sDefaultName As String, ByVal bForCopy As Boolean) As String

        Dim nCount As Integer = 1

        Dim sListName As String = sDefaultName
        Dim sFormatString As String = CStr(IIf(bForCopy, "Copy ({1}) of {0}", "{0} ({1})"))
        If bForCopy Then
            'try to find a name with no counter
            sListName = String.Format("Copy of {0}", sListName)
            ' When this name is taken, the loop below tests it again, which is true. So the first
            ' numbered attempt is the counter form with 2.
            If ListNameExists(sListName) = False Then Return sListName
        End If

        'keep trying to find a name with a number at the end
        Do While ListNameExists(sListName)
            nCount = nCount + 1
            sListName = String.Format(sFormatString, sDefaultName, nCount)
        Loop

        Return sListName

    End Function

    ''' <summary>
    ''' Ignores case and requires both the list name and the file name from CSymbolList.ListFileName
    ''' to match. Only the top-level lists of each folder are checked, not nested lists.
    ''' </summary>
    Public Function ListNameExists(ByVal sListName As String) As Boolean

        Dim sListFile As String = CSymbolList.ListFileName(sListName)
        For Each oFolder As CSymbolListFolder In Folders
            For Each oList As CSymbolList In oFolder.Lists
                If (String.Compare(oList.ListName, sListName, True) = 0 AndAlso String.Compare(oList.ListFileName, sListFile, True) = 0) Then
                    Return True
                End If
            Next
        Next
        Return False

    End Function

    ''' <summary>
    ''' Unlike list names, folder numbering starts at 1, so a taken "New Folder" becomes "New Folder
    ''' (1)". sDefaultFolderName must not be Nothing, because Trim is called on it. A blank name is
    ''' replaced by "New Folder".
    ''' </summary>
    Public Function FindNewFolderName(ByVal colFolders As CSymbolListFolderCollection, ByVal sDefaultFolderName As String) As String

        Dim nCount As Integer = 0
        If (colFolders Is Nothing) Then colFolders = Folders
        If (sDefaultFolderName.Trim.Length = 0) Then sDefaultFolderName = "New Folder"
        Dim sFolderName As String = sDefaultFolderName

        Do While (FolderNameExists(colFolders, sFolderName) = True)
            nCount = nCount + 1
            sFolderName = String.Format("{0} ({1})", sDefaultFolderName, nCount)
        Loop

        Return sFolderName

    End Function

    Public Function FolderNameExists(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As Boolean

        If (colFolders Is Nothing) Then colFolders = Folders
        For Each oFolder As CSymbolListFolder In colFolders
            If (oFolder.FolderName = sFolderName) Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Looks the field up by abbreviation among the fields returned by goFundamentalScans, using a
    ''' case-sensitive compare. On a match it hands the field's point array back through
    ''' adDataPoints and returns True. Otherwise adDataPoints is left unchanged.
    ''' </summary>
    Public Function GetFieldDataPoints(ByRef adDataPoints() As Double, ByVal sFieldShortName As String) As Boolean

        Dim aoFields() As TypeOmniField = Nothing
        modDataGlobal.goFundamentalScans.GetFields(aoFields)
        For Each oField As TypeOmniField In aoFields
            If (String.Compare(oField.sAbbreviation, sFieldShortName) = 0) Then
                adDataPoints = oField.adPointValues
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Reads a value between two data points. The whole part of decValue picks the point and the
    ''' fraction moves toward the next point. For example, 12.25 with points[12]=10 and
    ''' points[13]=18 gives 10 + 8*0.25 = 12. If there is a fraction, the array must hold index
    ''' nPoint+1. A field without data points (the shipped database has none) reads each percentile
    ''' as its value, as the range finder shows it.
    ''' </summary>
    Public Function GetDataPointValue(ByVal adDataPoints() As Double, ByVal decValue As Decimal) As Double

        ' decValue is held to 0 to 100 before nPoint and decPercent are taken from it.
        If (decValue < 0) Then
            decValue = 0
        ElseIf (decValue > 100) Then
            decValue = 100
        End If
        ' Fix truncates toward zero, and the value is already clamped. So nPoint is 0 to 100 and
        ' decPercent is below 1. A fraction can only occur below 100, so index nPoint+1 is at most
        ' 100.
        Dim nPoint As Integer = CInt(Fix(decValue))
        Dim decPercent As Decimal = decValue - Fix(decValue)
        ' The clamp happens before this check, so with no data points a value of 130 comes back as
        ' 100.
        If adDataPoints Is Nothing Then Return decValue

        If (decPercent > 0) Then
            Dim nOriginal As Double = adDataPoints(nPoint)
            Dim nNext As Double = adDataPoints(nPoint + 1)
            ' The step is the absolute gap between the two points times the fraction, added to the
            ' lower-index point.
            nOriginal += (Math.Abs(nNext - nOriginal) * CDbl(decPercent))
            Return Math.Round(nOriginal, 3)
        Else
            Return Math.Round(adDataPoints(nPoint), 3)
        End If

    End Function

    ''' <summary>
    ''' A list whose short name already has a column in the Symbols table is available at once.
    ''' Otherwise it depends on whether the table has room for another column.
    ''' </summary>
    Public Function IsDBFieldAvailable(ByVal oList As CSymbolList) As Boolean

        If (DBSystemLists.FieldExists("Symbols", oList.ListShortName) = True) Then
            Return True
        Else
            Return IsDBFieldAvailable()
        End If

    End Function

    Public Function IsDBFieldAvailable() As Boolean

        Dim nCount As Integer = DBSystemLists.GetFieldCount("Symbols")
        ' A count of -1 is treated as unavailable, as is a count at or above MAX_ACCESS_FIELDS.
        Return (nCount > -1 AndAlso nCount < MAX_ACCESS_FIELDS)

    End Function

    Public Function FieldExists(ByVal sField As String) As Boolean
        Return DBSystemLists.FieldExists("Symbols", sField)
    End Function

    Public Sub ResetList(ByVal oList As CSymbolList)

        If (oList.IsOmniScan) Then
            ' Only omni-scan lists have rows in ScanSymbols. The list ID is placed unquoted, so it
            ' must be numeric text for the statement to parse.
            Dim sSQLString As String = "DELETE FROM [ScanSymbols] WHERE [ScanId]=" & oList.ListID
            DAOSystemLists.Execute(sSQLString)
        End If

    End Sub

    ''' <summary>
    ''' Builds a new folder collection and publishes it to Folders in the Finally block. The
    ''' assignment happens even after an exception or the early False return, so Folders can end up
    ''' partly loaded. UpdateTimeframesCollection runs only when loading reaches the end.
    ''' </summary>
    Public Function LoadAllLists() As Boolean

        Dim colFolders As New CSymbolListFolderCollection
        Try

            ' The PairTrader folder row is inserted into the database before LoadLists reads the
            ' folders, so the folder is loaded with the others.
            If (modPrilaVikMain.goSecurity.AuthorizedPairTrader) Then
                InsertPairTraderFolderIntoDB()
            End If

            'lists
            If (LoadLists(colFolders) = False) Then Return False

            'static symbols
            If (LoadStaticList(colFolders)) Then
                ' LoadStaticList puts its folder at index 0, which is why the first folder is
                ' passed here.
                LoadMySymbolsLists(colFolders(0))
            End If

            'omnivest
            LoadOmniVest(colFolders)

            'groups manager
            If (modPrilaVikMain.goSecurity.AuthorizedGroupTrader) Then
                LoadCustomGroups(colFolders)
            End If

            ' Runs after every folder has been added, so it sees the final collection.
            ConvertStartListsToObjects(colFolders)

        Finally
            'lock in the collection
            Folders = colFolders
        End Try

        UpdateTimeframesCollection()
        Return True

    End Function

    Private Sub InsertPairTraderFolderIntoDB()

        ' Inserts a fixed folder row with ID 4000 only when the scalar query finds nothing.
        ' Calling this again does not add a duplicate. The VALUES list is positional, so it
        ' follows the Folders table's column order.
        Dim sSQL As String = "SELECT * FROM Folders WHERE FolderName = 'PairTrader'"
        Dim oValue As Object = moDBSystemLists.ExecuteScalar(sSQL)

        If oValue Is Nothing OrElse IsDBNull(oValue) Then
            sSQL = "INSERT INTO [Folders] VALUES(4000, 'PairTrader', 0, True, True, False, '')"
            moDBSystemLists.ExecuteNonQuery(sSQL)
        End If

    End Sub

    Private Sub SetListData(ByVal oSymbolList As CSymbolList, ByVal rsList As dao.Recordset, ByVal bIgnoreNewFields As Boolean)

        ' ListID, FolderID, FolderLookupID, ParentListID and the Boolean and numeric columns are
        ' converted without ScreenForNull, so a null in any of them fails the conversion. Text and
        ' date columns fall back to empty strings or a fixed default date.
        oSymbolList.ListID = CStr(rsList.Fields("ListID").Value)
        oSymbolList.FolderID = CStr(rsList.Fields("FolderID").Value)
        oSymbolList.FolderLookupID = CStr(rsList.Fields("FolderLookupID").Value)
        oSymbolList.ParentListID = CStr(rsList.Fields("ParentListID").Value)
        oSymbolList.Description = CStr(ScreenForNull(rsList.Fields("Description").Value, ""))
        oSymbolList.Script = CStr(ScreenForNull(rsList.Fields("Script").Value, ""))
        oSymbolList.Template = CStr(ScreenForNull(rsList.Fields("Template").Value, ""))
        oSymbolList.LastEdited = CDate(ScreenForNull(rsList.Fields("LastEdited").Value, #1/1/1990#))
        oSymbolList.IsAlwaysAnalyzed = CBool(rsList.Fields("IsAlwaysAnalyzed").Value)
        ' With a user database set, the analyzed flag comes from the profile for this list ID.
        ' Otherwise it copies IsAlwaysAnalyzed.
        If (msUserDatabase.Length <> 0) Then
            'user DB
            oSymbolList.IsAnalyzed = GetProfileListAnalyzed(oSymbolList.ListID)
        Else
            oSymbolList.IsAnalyzed = oSymbolList.IsAlwaysAnalyzed
        End If
        oSymbolList.IsDeletable = CBool(rsList.Fields("IsDeletable").Value)
        oSymbolList.IsEditable = CBool(rsList.Fields("IsEditable").Value)
        oSymbolList.IsQueryBased = CBool(rsList.Fields("IsQueryBased").Value)
        ' Only the first character of BasedOn is kept, in upper case.
        oSymbolList.BasedOn = Char.ToUpper(CChar(rsList.Fields("BasedOn").Value))
        oSymbolList.IsViewable = CBool(rsList.Fields("IsViewable").Value)
        oSymbolList.Count = CInt(rsList.Fields("TotalCount").Value)
        oSymbolList.Periodicity = CType(CInt(rsList.Fields("Periodicity").Value), CallaRo.enuPeriodicity)
        oSymbolList.Compression = CInt(rsList.Fields("Compression").Value)
        If (oSymbolList.IsQueryBased = True) Then
            Dim sSQL As String = CStr(ScreenForNull(rsList.Fields("SQLText").Value, ""))
            ' Removes the ScanSortValues subquery clause for this list ID from stored query SQL,
            ' but only when the text matches exactly, spacing included. Lists that are not
            ' query-based filter ScanSymbols-style rows by ScanId instead.
            oSymbolList.SQLText = sSQL.Replace("AND [Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & oSymbolList.ListID & ")", String.Empty)
        Else
            oSymbolList.SQLText = "[ScanId]=" & oSymbolList.ListID
        End If
        LoadOmniScript(CStr(ScreenForNull(rsList.Fields("Script").Value, "")), oSymbolList, True)
        ' With bIgnoreNewFields the LastCalculated2 column is not read at all. LastCalculated gets
        ' a fixed early date instead.
        If (bIgnoreNewFields = True) Then
            oSymbolList.LastCalculated = #1/1/1900#
        Else
            oSymbolList.LastCalculated = CDate(ScreenForNull(rsList.Fields("LastCalculated2").Value, #1/1/1990#))
        End If

    End Sub

    Private Function LoadStaticList(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        If (colFolders Is Nothing) Then colFolders = Folders
        Dim oFolder As CSymbolListFolder = GetMySymbolsFolder(colFolders)
        ' The folder goes to index 0 only if it is not already in the collection. It returns
        ' whether a folder was found.
        If (oFolder Is Nothing = False AndAlso colFolders.Contains(oFolder) = False) Then colFolders.Insert(0, oFolder)
        Return (oFolder Is Nothing = False)

    End Function

    ''' <summary>
    ''' Places the groups folder at index 0 when no folder with ID "0" exists, otherwise right after
    ''' it at index 1. It then rebuilds the folder's lists from scratch, one per group in
    ''' goGroupsManager. Each list uses the group's Symbol as its ID and takes the group's count.
    ''' </summary>
    Public Function LoadCustomGroups(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        If (colFolders Is Nothing) Then colFolders = Folders
        Dim oFolder As CSymbolListFolder = GetMyGroupsFolder(colFolders)
        If (oFolder Is Nothing = False) Then
            If (colFolders.Contains(oFolder) = False) Then
                'add to the manager if necessary
                If (FindFolderByID(colFolders, "0") Is Nothing) Then
                    colFolders.Insert(0, oFolder)
                Else
                    colFolders.Insert(1, oFolder)
                End If
            End If
            'add folder items now
            oFolder.Lists.Clear()

            'loop thru groups
            Dim oGroup As CCustomGroup
            For Each oGroup In goGroupsManager.Groups.Values
                'create list backed by the custom group
                Dim oList As New CSymbolList(oGroup.DisplayName, oFolder.FolderID)
                oList.ListID = oGroup.Symbol
                oList.SetDefaultProperties(IOmniScansList.enuListType.eGroupManagerList)
                oList.Count = oGroup.Count
                'IMPORTANT: we needed to make the lists load on demand as this
                '           tab is too slow to load. The reason is that these lists
                '           are never analyzed by the Analyzer etc. so the custom 
                '           groups are not automatically updated.
                oFolder.AddList(oList)
            Next
        End If
        Return (oFolder Is Nothing = False)

    End Function

    Public Function LoadOmniVest(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        'add folder if necessary
        If (colFolders Is Nothing) Then colFolders = Folders
        ' The folder is inserted only when ShowOmniVestAccounts is set, at index 1 or 2 depending
        ' on whether a folder with OMNIVEST_FOLDER_ID is already present. It is removed when the
        ' setting is off. Its lists are cleared each time it is shown.
        Dim oFolder As CSymbolListFolder = GetOmniVestFolder(colFolders)
        If (oFolder Is Nothing = False) Then
            If (modUtilityMain.goGlobals.ShowOmniVestAccounts = True) Then
                'show
                If (colFolders.Contains(oFolder) = False) Then
                    'add to the manager if necessary
                    If (FindFolderByID(colFolders, OMNIVEST_FOLDER_ID) Is Nothing) Then
                        colFolders.Insert(1, oFolder)
                    Else
                        colFolders.Insert(2, oFolder)
                    End If
                End If
                'add folder items now
                oFolder.Lists.Clear()
            ElseIf (colFolders.Contains(oFolder)) Then
                colFolders.Remove(oFolder)
            End If

        End If
        Return (oFolder Is Nothing = False)

    End Function

    Private Sub ReadAccountInfoFile(ByVal sAccountPath As String, ByRef sName As String, ByRef nId As Integer, ByRef nNumOrdersPositions As Integer)

        'read name & id & counts
        Dim oInfo As New XmlDocument
        ' Expects AccountInfo.xml directly inside the account path, with Name, Id and Count
        ' attributes on the root AccountInfo element.
        oInfo.Load(sAccountPath & "\AccountInfo.xml")

        Dim oNode As XmlNode = oInfo.SelectSingleNode("/AccountInfo")
        sName = GetXMLValue(oNode, "@Name")
        nId = modDBUtils.StringToIntegerUS(GetXMLValue(oNode, "@Id"))
        nNumOrdersPositions = modDBUtils.StringToIntegerUS(GetXMLValue(oNode, "@Count"))

    End Sub

    ''' <summary>
    ''' Splits at the last underscore. For "Accounts\My_Acct_7" the name is "My_Acct" and the ID is
    ''' 7. Any folder part is dropped by GetFileName. It returns False, leaving both outputs
    ''' unchanged, when there is no underscore, the underscore comes first, or the text after it is
    ''' not numeric.
    ''' </summary>
    Public Function ParseOmniVestAccountName(ByVal sAccount As String, ByRef sAccountName As String, ByRef nAccountId As Integer) As Boolean


        Dim nIndex As Integer = sAccount.LastIndexOf("_")
        If (nIndex <= 0) Then Return False


        Dim sId As String = sAccount.Substring(nIndex + 1)
        If (IsNumeric(sId) = False) Then Return False


        sAccountName = Path.GetFileName(sAccount.Substring(0, nIndex))

        nAccountId = modDBUtils.StringToIntegerUS(sId)
        Return True

    End Function

    ''' <summary>
    ''' Searches nested lists too. An unknown ID is ignored silently.
    ''' </summary>
    Public Sub UpdateListCount(ByVal sListId As String, ByVal nNewCount As Integer)

        Dim oList As CSymbolList = FindListByID(Folders, sListId)
        If (oList Is Nothing = False) Then
            oList.Count = nNewCount
        End If
        oList = Nothing

    End Sub

    ''' <summary>
    ''' Finds the list by exact name, nested lists included. A missing name is ignored silently.
    ''' </summary>
    Public Sub UpdateListCountByName(ByVal sListName As String, ByVal nNewCount As Integer)

        Dim oList As CSymbolList = FindListByName(sListName)
        If (oList Is Nothing = False) Then
            oList.Count = nNewCount
        End If
        oList = Nothing

    End Sub

    ''' <summary>
    ''' Returns True only when the statement changed at least one row. The list type must be one
    ''' that GetCorrectDAODatabase maps to a database, since Execute is called on its result
    ''' directly.
    ''' </summary>
    Friend Function UpdateDBWithListInfo(ByVal sSQLString As String, ByVal nListType As IOmniScansList.enuListType) As Boolean

        Dim oDB As dao.Database = GetCorrectDAODatabase(nListType)
        oDB.Execute(sSQLString)
        Return (oDB.RecordsAffected > 0)

    End Function

    ''' <summary>
    ''' System-wide list types use the system lists connection, and real-time profile lists use the
    ''' profile connection. Unlike the DAO mapping below, eLinkedList falls to Nothing here.
    ''' </summary>
    Private Function GetCorrectDBConnection(ByVal nListType As IOmniScansList.enuListType) As CADOConnection

        Select Case nListType

            Case IOmniScansList.enuListType.eAllLists, IOmniScansList.enuListType.eFolderList, IOmniScansList.enuListType.eTemplateList
                Return DBSystemLists

            Case IOmniScansList.enuListType.eRealTimeProfileList
                Return DBProfileLists
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Only the system list types and eLinkedList map to a DAO database. Real-time profile lists
    ''' and every other type return Nothing.
    ''' </summary>
    Private Function GetCorrectDAODatabase(ByVal nListType As IOmniScansList.enuListType) As dao.Database

        Select Case nListType

            Case IOmniScansList.enuListType.eAllLists, IOmniScansList.enuListType.eFolderList, IOmniScansList.enuListType.eTemplateList, IOmniScansList.enuListType.eLinkedList
                Return DAOSystemLists

            Case IOmniScansList.enuListType.eRealTimeProfileList
                Return Nothing

            Case Else
                Return Nothing
        End Select

    End Function
#End Region

End Class
