' Holds one symbol list: its identity, flags, criteria rules, sort rule, start lists, static
' symbols and nested child lists. It also turns that definition into SQL filters and compiled scan
' formulas, and evaluates which symbols pass. The usual cycle is: set defaults by list type, add
' rules and start lists, then call Compile. Compile stores each technical or quote-based rule as a
' formula named from ListFileName. Evaluate loads those formulas by the same names, filters the
' start lists' symbols and writes the survivors into [ScanSymbols]. When a sort rule is set, it
' also keeps only the top values in [ScanSortValues]. Most work goes through the shared global
' managers (goDBCD, goSymbolListManager, goTechnicalScans, goFundamentalScans).
Option Strict On
Option Explicit On

Imports System.Collections.Specialized
Imports System.Data
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix
Imports CALMEVIA

<ComClass("3DC47B01-4179-4F11-A007-FF0AC6A08AE6", "E9DC53E4-92E5-41C5-ABC9-5BE97779A710", "713482D1-E864-450A-91E1-7E6FD05E5A2D")> Public Class CSymbolList
    Implements IOmniScansList

    'local variable(s) to hold property value(s)
    Private msVTGroupName As String 'local copy

    ''' <summary>
    ''' Child lists are kept in mcolSubListColl, created on first use by Lists; the parent reference
    ''' is declared here but nothing in this class assigns it.
    ''' </summary>
    Private moParentList As CSymbolList
    Private mcolSubListColl As CSymbolListCollection

    ''' <summary>
    ''' Start lists are the lists whose symbols feed Evaluate. maoStartListsInfo is a separate
    ''' record of ID, name and profile added through AddStartList(String, String, String), and the
    ''' two are not kept in step by this class.
    ''' </summary>
    Private moStartLists As CSymbolListCollection
    Private maoStartListsInfo As List(Of CStartListInfo)

    Private mcolCriteriaRules As CCriteriaRuleCollection
    ''' <summary>
    ''' The sort rule is kept apart from mcolCriteriaRules. Compile stores it as the "_Sort_1" float
    ''' formula, and CalcSortCriteriaValues uses it to fill [ScanSortValues].
    ''' </summary>
    Private moSortCriteria As CCriteriaRule
    Private msSortOrder As String
    ''' <summary>
    ''' Number of rows SetListSymbolsUsingSortOrder keeps in [ScanSortValues];
    ''' SetDefaultSortProperties sets it to 30.
    ''' </summary>
    Private mnTopSymbolsCount As Integer

    Private mbDynamicScanList As Boolean

    Private msListName As String = "New List"
    Private msListID As String = ""
    Private msFolderID As String = ""
    Private msFolderLookupID As String = ""
    Private msParentListID As String = ""
    Private msDescription As String = ""
    Private msScript As String = ""
    Private msSortCriteria As String = ""
    Private msSQLText As String = ""
    Private msTemplate As String = ""
    ''' <summary>
    ''' -100 acts as the "not set" periodicity; GetMinimumTimeframe tests for the same value on a
    ''' fresh CPeriod.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity = CType(-100, enuPeriodicity)
    Private mnCompression As Integer = -1
    Private mbIsDeletable As Boolean = False
    Private mbIsEditable As Boolean = False
    Private mbIsViewable As Boolean = False
    Private mbIsClonable As Boolean = True
    Private mbIsAnalyzed As Boolean = False
    Private mbIsAlwaysAnalyzed As Boolean = False
    Private mbIsQueryBased As Boolean = False
    ''' <summary>
    ''' Static symbols are compared case-insensitively (set up in the constructors), so "msft" and
    ''' "MSFT" count as one entry.
    ''' </summary>
    Private moStaticSymbols As HashSet(Of String)
    Private msPassword As String = ""
    Private mnListType As IOmniScansList.enuListType = IOmniScansList.enuListType.nsSysList
    ''' <summary>
    ''' Pass count from the last evaluation, exposed through Count and CountText and written to
    ''' [Lists].[TotalCount].
    ''' </summary>
    Private mnPassedCount As Integer
    ''' <summary>
    ''' Only the first character of the value given to BasedOn is kept. "F", "D" and "M" make the
    ''' list analyzable, and "F" also selects the plain [Symbols] queries in GetSymbolsUsedInVb60.
    ''' </summary>
    Private mcBasedOn As Char
    Private mnUpdateInterval As Integer
    Private mbUpdatePeriodically As Boolean
    Private mdLastEdited As Date
    Private mdLastCalculated As Date
    Private moSymbols As DataTable
    Private msProfile As String

    '************* Methods ****************************************
    Public Sub New(ByVal sListName As String)
        ' Goes through the ListName setter, so an empty name is ignored and the field keeps its
        ' "New List" default.
        ListName = sListName
        msSortOrder = "Asc"
        ' Both constructors must create this set and the start-list info list, because
        ' AddStaticSymbol, GetStaticSymbolsVB6 and AddStartList use them without a null check.
        moStaticSymbols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        maoStartListsInfo = New List(Of CStartListInfo)
        msProfile = String.Empty
    End Sub

    Public Sub New(ByVal sListName As String, ByVal sFolderID As String)
        ListName = sListName
        FolderID = sFolderID
        msSortOrder = "Asc"
        moStaticSymbols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        maoStartListsInfo = New List(Of CStartListInfo)
        msProfile = String.Empty
    End Sub

    Public Property VTGroupName() As String
        Get
            Return msVTGroupName
        End Get
        Set(ByVal Value As String)
            ' An empty name leaves the old value in place and shows a message box. A Nothing value
            ' fails inside IsValidListName, because it reads Length.
            If IsValidListName(Value) Then
                msVTGroupName = Value
            Else
                MsgBox("Invalid List Name", MsgBoxStyle.OkOnly, "Invalid List Name")
            End If
        End Set
    End Property

    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            ' Created lazily, so reading Lists never returns Nothing. Recursive walks such as
            ' GetLists and FindListByID rely on this at every level.
            If mcolSubListColl Is Nothing Then
                mcolSubListColl = New CSymbolListCollection
            End If
            Lists = mcolSubListColl
        End Get
    End Property

    Public ReadOnly Property StartLists() As CSymbolListCollection
        Get
            If moStartLists Is Nothing Then
                moStartLists = New CSymbolListCollection
            End If
            StartLists = moStartLists
        End Get
    End Property

    Friend ReadOnly Property StartListsInfo() As List(Of CStartListInfo)
        Get
            Return maoStartListsInfo
        End Get
    End Property

    Public Property CriteriaRules() As CCriteriaRuleCollection
        Get
            If mcolCriteriaRules Is Nothing Then
                mcolCriteriaRules = New CCriteriaRuleCollection
            End If
            CriteriaRules = mcolCriteriaRules
        End Get
        Set(ByVal Value As CCriteriaRuleCollection)
            mcolCriteriaRules = Value
        End Set
    End Property

    Public Property SortCriteria() As CCriteriaRule
        Get
            SortCriteria = moSortCriteria
        End Get
        Set(ByVal Value As CCriteriaRule)
            moSortCriteria = Value
        End Set
    End Property

    Public ReadOnly Property HasSortCriteria() As Boolean
        Get
            ' A sort rule with empty RuleText counts as no sort rule. This flag decides whether
            ' SQLText adds the [ScanSortValues] restriction and whether Evaluate runs the top-N
            ' step.
            HasSortCriteria = Not moSortCriteria Is Nothing AndAlso moSortCriteria.RuleText <> String.Empty
        End Get
    End Property

    Public Property SortOrder() As String
        Get
            SortOrder = msSortOrder
        End Get
        Set(ByVal Value As String)
            msSortOrder = Value
        End Set
    End Property

    Public Property TopSymbolsCount() As Integer
        Get
            TopSymbolsCount = mnTopSymbolsCount
        End Get
        Set(ByVal Value As Integer)
            mnTopSymbolsCount = Value
        End Set
    End Property

    Public Property DynamicScanList() As Boolean
        Get
            DynamicScanList = mbDynamicScanList
        End Get
        Set(ByVal Value As Boolean)
            mbDynamicScanList = Value
        End Set
    End Property

    Public ReadOnly Property LastCriteriaRule() As CCriteriaRule
        Get
            ' Goes through CriteriaRules, so it creates an empty collection if none exists yet and
            ' then returns Nothing.
            If CriteriaRules.Count > 0 Then
                LastCriteriaRule = CriteriaRules.Item(CriteriaRules.Count - 1)
            Else
                LastCriteriaRule = Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property NumTechnicalCriteria() As Integer
        Get
            Dim oRule As CCriteriaRule
            Dim nCount As Integer

            ' Reads the field directly, so asking for the count does not create a rule collection.
            If mcolCriteriaRules Is Nothing Then
                NumTechnicalCriteria = 0
            Else
                For Each oRule In mcolCriteriaRules
                    If oRule.IsTechnicalRule Then nCount += 1
                Next
                NumTechnicalCriteria = nCount
            End If
        End Get
    End Property

    Public Function GetStaticSymbolsVB6(ByRef aoSymbols() As CNSSymbol) As Integer
        ' For an empty set this becomes ReDim aoSymbols(-1), a zero-length array, and the function
        ' returns 0. Each entry gets GlobalCountry, an empty exchange and the stock symbol type.
        ReDim aoSymbols(Me.moStaticSymbols.Count - 1)

        Dim nCount As Integer
        For Each sSymbol As String In moStaticSymbols
            aoSymbols(nCount) = New CNSSymbol(sSymbol, GlobalCountry, "", enuSymbolType.nsSymStock)
            nCount = nCount + 1
        Next
        Return nCount
    End Function

    Public ReadOnly Property StaticSymbols() As HashSet(Of String)
        Get
            Return moStaticSymbols
        End Get
    End Property

    Public Property Symbols() As DataTable
        Get
            Symbols = moSymbols
        End Get
        Set(ByVal Value As DataTable)
            moSymbols = Value
        End Set
    End Property

    Public Property ListName() As String Implements IOmniScansList.Name
        Get
            Return msListName
        End Get
        Set(ByVal Value As String)
            If Not IsValidListName(Value) Then Exit Property

            If SetAttributeAtDatabase(Value) Then msListName = Value
        End Set
    End Property

    Public ReadOnly Property ListShortName() As String
        Get
            ' Needs a non-empty msListID. Negative IDs get a "U" prefix in place of the sign:
            ' "-12" gives "LIST_U12" and "7" gives "LIST_7". This matches BuildListShortName.
            If (msListID.Substring(0, 1) = "-") Then
                ListShortName = "LIST_U" & msListID.Substring(1)
            Else
                ListShortName = "LIST_" & msListID
            End If
            Return ListShortName
        End Get
    End Property

    ''' <summary>
    ''' Returns the list folder (and subfolder(s)) based on the namespace.
    ''' </summary>
    ''' <returns>The list hierarchy based on the namespace.</returns>
    Public ReadOnly Property ListFileName() As String
        Get
            ' Delegates to the shared overload, so instance and static callers get the same file
            ' name for a given list name.
            Return ListFileName(msListName)
        End Get
    End Property

    ''' <summary>
    ''' Returns the list folder (and subfolder(s)) based on the namespace.
    ''' </summary>
    ''' <value>The list name after removing all characters (backslashes) that can interfere with folders.</value>
    ''' <returns>The list hierarchy based on the namespace.</returns>
    Public Shared ReadOnly Property ListFileName(sListName As String) As String
        Get
            ' Compile's saved formulas and the error lines parsed by ReformatErrors are both named
            ' from this value, so the two must see the same list name.
            Return CIDE.MakeValidVBAFileName(sListName)
        End Get
    End Property

    Public ReadOnly Property ListNameWithProfile() As String
        Get
            ' For example, list "Growth" with profile "Daily" gives "Growth (Daily)". With an
            ' empty profile only the name is returned.
            ListNameWithProfile = If(msProfile = String.Empty, msListName, msListName & " (" & msProfile & ")")
        End Get
    End Property

    Public Property ListID() As String Implements IOmniScansList.Id
        Get
            Return msListID
        End Get
        Set(ByVal Value As String)
            msListID = Value
        End Set
    End Property

    'Add a unique ID for every list to map to and from IDS
    Public ReadOnly Property DescriptiveID() As String
        Get
            Dim result As String
            Dim sType As String = ""

            ' Builds the type prefix, so a custom list with ID "-3" gives "CustList-3". Types not
            ' listed here, such as nsPairTrader, get an empty prefix and return the bare ID.
            Select Case ListType
                Case IOmniScansList.enuListType.nsSysList
                    sType = "SysList"
                Case IOmniScansList.enuListType.nsCustList
                    sType = "CustList"
                Case IOmniScansList.enuListType.nsIndustryGroup
                    sType = "IGList"
                Case IOmniScansList.enuListType.nsCustomGroup
                    sType = "CustGroup"
                Case IOmniScansList.enuListType.nsStatList
                    sType = "StatList"
            End Select

            result = sType & msListID
            Return result
        End Get
    End Property

    Public Property ParentListID() As String
        Get
            ParentListID = msParentListID
        End Get
        Set(ByVal Value As String)
            msParentListID = Value
        End Set
    End Property

    Public Property FolderID() As String
        Get
            FolderID = msFolderID
        End Get
        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property

    Public Property FolderLookupID() As String
        Get
            Return msFolderLookupID
        End Get
        Set(ByVal Value As String)
            msFolderLookupID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Profile() As String
        Get
            Return msProfile
        End Get
        Set(ByVal Value As String)
            msProfile = Value
        End Set
    End Property

    Public Property Script() As String Implements IOmniScansList.Script
        Get
            Script = msScript
        End Get
        Set(ByVal Value As String)
            msScript = Value
        End Set
    End Property

    Public Property SortCriteriaText() As String
        Get
            SortCriteriaText = msSortCriteria
        End Get
        Set(ByVal Value As String)
            msSortCriteria = Value
        End Set
    End Property

    Public Property SQLText() As String
        Get
            ' With a sort rule, the base filter is narrowed to symbols that have a
            ' [ScanSortValues] row for this list. For base "[ScanId]=5" and ID 5 the result is
            ' "([ScanId]=5) AND [Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSortValues] WHERE
            ' [ListId]=5)". An empty base is returned unchanged.
            If msSQLText.Length > 0 Then
                If Me.HasSortCriteria Then
                    SQLText = "(" & msSQLText & ") AND [Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & msListID & ")"
                Else
                    SQLText = msSQLText
                End If
            Else
                SQLText = msSQLText
            End If
        End Get
        Set(ByVal Value As String)
            msSQLText = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored filter without the sort-value restriction. CalcSortCriteriaValues needs
    ''' this form because it runs just after clearing [ScanSortValues].
    ''' </summary>
    Friend ReadOnly Property SQLTextBasic As String
        Get
            SQLTextBasic = msSQLText
        End Get
    End Property

    Public Property UpdatePeriodically() As Boolean
        Get
            UpdatePeriodically = mbUpdatePeriodically
        End Get
        Set(ByVal Value As Boolean)
            mbUpdatePeriodically = Value
        End Set
    End Property

    Public Property UpdateInterval() As Integer
        Get
            UpdateInterval = mnUpdateInterval
        End Get
        Set(ByVal Value As Integer)
            mnUpdateInterval = Value
        End Set
    End Property

    Public ReadOnly Property SQLTextActive() As String
        Get
            ' Like SQLText, but it also keeps only rows whose [Status] is 'A' or NULL. The
            ' parentheses around the stored filter keep any OR inside it from escaping the added
            ' ANDs.
            If msSQLText.Length > 0 Then
                If Me.HasSortCriteria Then
                    SQLTextActive = "(" & msSQLText & ") AND ([Status]='A' OR [Status] IS NULL) AND [Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & msListID & ")"
                Else
                    SQLTextActive = "(" & msSQLText & ") AND ([Status]='A' OR [Status] IS NULL)"
                End If
            Else
                SQLTextActive = msSQLText
            End If
        End Get
    End Property

    Public Property IsEditable() As Boolean
        Get
            IsEditable = mbIsEditable
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property

    Public Property IsViewable() As Boolean
        Get
            Return mbIsViewable
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property

    Public Property IsDeletable() As Boolean
        Get
            IsDeletable = mbIsDeletable
        End Get
        Set(ByVal Value As Boolean)
            mbIsDeletable = Value
        End Set
    End Property

    '09/20/2011, id4372
    'Property "ListClonable" was changed into read only "IsClonable", since
    'this property has nothing to do with the database-related properties
    '"IsEditable" and "IsDeleted" and get/set valued should not depend on them.    
    Public ReadOnly Property IsClonable() As Boolean
        Get
            Return Not IsQueryBased
        End Get
    End Property

    Public Property IsAnalyzed() As Boolean
        Get
            IsAnalyzed = mbIsAnalyzed
        End Get
        Set(ByVal Value As Boolean)
            ' An always-analyzed list cannot be switched off here; any value sets the flag to
            ' True.
            If IsAlwaysAnalyzed Then
                mbIsAnalyzed = True
            Else
                mbIsAnalyzed = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any of this list's child lists are analyzed
    ''' </summary>
    Public ReadOnly Property IsAnyChildAnalyzed() As Boolean
        Get
            ' Depth-first over all descendants. It stops at the first analyzed child, and a list
            ' with no children gives False.
            Dim oSymList As PrilaVik.CSymbolList

            For Each oSymList In Me.Lists
                If oSymList.IsAnalyzed Or oSymList.IsAnyChildAnalyzed Then Return True
            Next

            Return False
        End Get
    End Property

    Public Property IsAlwaysAnalyzed As Boolean Implements IOmniScansList.IsAlwaysAnalyzed
        Get
            Return mbIsAlwaysAnalyzed
        End Get
        Set(value As Boolean)
            mbIsAlwaysAnalyzed = value
            ' Turning the flag on also forces IsAnalyzed on. That is why the default setters
            ' assign IsAnalyzed before IsAlwaysAnalyzed, and why CopyTo does the same.
            If mbIsAlwaysAnalyzed Then Me.IsAnalyzed = True
        End Set
    End Property

    Public Property IsQueryBased() As Boolean
        Get
            Return mbIsQueryBased
        End Get
        Set(ByVal Value As Boolean)
            mbIsQueryBased = Value
        End Set
    End Property

    Public Property BasedOn() As String
        Get
            Return mcBasedOn
        End Get
        Set(ByVal Value As String)
            ' Keeps only the first character, so "Fund" is stored as "F". An empty string throws,
            ' because the char array has no element 0.
            mcBasedOn = Value.ToCharArray()(0)
        End Set
    End Property

    Public ReadOnly Property IsUserList() As Boolean
        Get
            ' Needs ListID to be numeric, because Convert.ToInt32 throws otherwise. Negative IDs
            ' mark user lists, which matches the "U" in ListShortName. Custom groups are excluded
            ' before the conversion is attempted.
            Return Not Me.IsCustomGroup AndAlso Convert.ToInt32(Me.ListID) < 0
        End Get
    End Property

    Public ReadOnly Property IsOmniScan() As Boolean
        Get
            ' True unless the list is static, a custom group, or one of the two other types tested
            ' below.
            Return Not Me.IsStatic AndAlso Not Me.IsCustomGroup AndAlso Not Me.IsPairTrader AndAlso Not IsOmniVest
        End Get
    End Property

    Public ReadOnly Property IsStatic() As Boolean
        Get
            Return ListType = IOmniScansList.enuListType.nsStatList
        End Get
    End Property

    Public ReadOnly Property IsCustomGroup() As Boolean
        Get
            Return ListType = IOmniScansList.enuListType.nsCustomGroup
        End Get
    End Property

    Public ReadOnly Property IsPairTrader() As Boolean
        Get
            Return ListType = IOmniScansList.enuListType.nsPairTrader
        End Get
    End Property

    Public ReadOnly Property IsOmniVest() As Boolean
        Get
            Return ListType = IOmniScansList.enuListType.nsOmniVest
        End Get
    End Property

    Public ReadOnly Property IsIndustryGroup() As Boolean
        Get
            Dim nFolderLookupID As Integer = 0

            ' A blank or non-numeric lookup ID leaves the value at 0, so only a positive numeric
            ' FolderLookupID marks an industry group.
            If Me.FolderLookupID.Length > 0 AndAlso IsNumeric(Me.FolderLookupID) Then
                nFolderLookupID = CInt(Me.FolderLookupID)
            End If

            Return nFolderLookupID > 0
        End Get
    End Property

    Public ReadOnly Property IsPureTechnical() As Boolean
        Get
            ' A list is pure technical only if it has at least one criteria rule, every rule is
            ' technical, and the sort rule, when present, is technical too.
            Dim oRule As CCriteriaRule

            'If we have a preset script, return non-pure
            If Not SortCriteria Is Nothing AndAlso Not SortCriteria.IsTechnicalRule Then Return False

            'If we don't have any rules, return non-pure
            If CriteriaRules.Count = 0 Then Return False

            'Check criteria rules
            For Each oRule In CriteriaRules
                If Not oRule.IsTechnicalRule Then Return False
            Next

            Return True
        End Get
    End Property

    Public Property Template() As String
        Get
            Template = msTemplate
        End Get
        Set(ByVal Value As String)
            msTemplate = Value
        End Set
    End Property

    Public Property ListType() As IOmniScansList.enuListType Implements IOmniScansList.ListType
        Get
            Return mnListType
        End Get
        Set(ByVal Value As IOmniScansList.enuListType)
            mnListType = Value
        End Set
    End Property

    Public ReadOnly Property HasChildren() As Boolean
        Get
            Return Me.Lists.Count > 0
        End Get
    End Property

    Public ReadOnly Property HasMySymbolsStartLists As Boolean
        Get
            Dim bHasMySymbolsStartLists As Boolean
            For Each NSList As CSymbolList In StartLists
                ' True as soon as one start list is neither a custom list nor a system list, for
                ' example a static list or a custom group.
                If NSList.ListType <> IOmniScansList.enuListType.nsCustList AndAlso NSList.ListType <> IOmniScansList.enuListType.nsSysList Then bHasMySymbolsStartLists = True : Exit For
            Next
            Return bHasMySymbolsStartLists
        End Get
    End Property

    Public Property Count() As Integer
        Get
            Return mnPassedCount
        End Get
        Set(ByVal Value As Integer)
            mnPassedCount = Value
        End Set
    End Property

    Public Property Periodicity() As enuPeriodicity
        Get
            Periodicity = mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Public Property Compression() As Integer
        Get
            Compression = mnCompression
        End Get
        Set(ByVal Value As Integer)
            mnCompression = Value
        End Set
    End Property

    Public Property CountText() As String
        Get
            ' Formats the count with thousands grouping, so 12345 gives "12,345" using the current
            ' culture's separator.
            CountText = String.Format("{0:#,##0}", mnPassedCount)
        End Get
        Set(ByVal Value As String)
            ' Non-numeric text is ignored and the count stays as it was.
            If IsNumeric(Value) Then mnPassedCount = Convert.ToInt32(Value)
        End Set
    End Property

    Public Property LastEdited() As Date
        Get
            ' Reading can change state: when the stored date part matches the date parsed from the
            ' literal, the current time is stored and returned.
            If mdLastEdited.Date = Convert.ToDateTime("#12:00:00#") Then
                mdLastEdited = Now()
            End If
            LastEdited = mdLastEdited
        End Get
        Set(ByVal Value As Date)
            mdLastEdited = Value
        End Set
    End Property

    Public Property LastCalculated() As Date
        Get
            ' An unset Date equals Nothing (DateTime.MinValue). The first read then stores and
            ' returns the current time.
            If mdLastCalculated = Nothing Then
                mdLastCalculated = Now()
            End If
            LastCalculated = mdLastCalculated
        End Get
        Set(ByVal Value As Date)
            mdLastCalculated = Value
        End Set
    End Property

    Public ReadOnly Property ContainsTechnicalFormulas() As Boolean
        Get
            Dim oRule As CCriteriaRule
            For Each oRule In CriteriaRules
                ' Quote-based range rules count as technical here, because Compile and Evaluate
                ' run them as scan formulas and not as SQL.
                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oRule) Then Return True
            Next
            Return False
        End Get
    End Property

    Public Shared Function BuildListShortName(ByVal nId As Integer) As String
        ' For example, -5 gives "LIST_U5" and 5 gives "LIST_5", the same shape as ListShortName
        ' for the same ID.
        If nId < 0 Then
            BuildListShortName = "LIST_U" & (Math.Abs(nId)).ToString()
        Else
            BuildListShortName = "LIST_" & nId.ToString()
        End If
    End Function

    Public Function IsValidListName(ByVal sNewValue As String) As Boolean
        Return sNewValue.Length > 0
    End Function

    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        ' Returns the same object it was given, so callers can chain on it. No duplicate check is
        ' made here.
        Lists.AddList(oSymbolList)
        Return oSymbolList
    End Function

    Public Sub AddStartList(ByVal sListID As String, ByVal sListName As String, ByVal sProfile As String)
        maoStartListsInfo.Add(New CStartListInfo(sListID, sListName, sProfile))
    End Sub

    Public Function AddStartList(ByVal oSymbolList As CSymbolList) As Boolean
        ' Contains goes through StartLists, which creates moStartLists if needed. This is why the
        ' next line can use the field directly; calling AddList first would fail on a list that
        ' has no start lists yet.
        If StartLists.Contains(oSymbolList) Then
            Return False
        End If
        moStartLists.AddList(oSymbolList)
        Return True
    End Function

    Public Function DeleteStartList(ByVal oSymbolList As CSymbolList) As Boolean
        ' Always reports True, whether or not the list was in the collection.
        StartLists.Remove(oSymbolList)
        Return True
    End Function


    Public Function AddStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim bAdded As Boolean
        ' The set is case-insensitive, so adding "aapl" after "AAPL" returns False.
        If moStaticSymbols.Contains(sStaticSymbol) Then
            bAdded = False
        Else
            moStaticSymbols.Add(sStaticSymbol)
            bAdded = True
        End If
        Return bAdded
    End Function

    Public Function DeleteStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim bDeleted As Boolean
        If Not moStaticSymbols.Contains(sStaticSymbol) Then
            bDeleted = False
        Else
            moStaticSymbols.Remove(sStaticSymbol)
            bDeleted = True
        End If
        Return bDeleted
    End Function

    Public Function GetNumOfSymbols(ByRef nNumSymbols As Integer) As Boolean
        ' Counts with SQLText, so for a list with a sort rule only symbols that already have
        ' [ScanSortValues] rows are counted.
        goDBCD.GetNumSymbolSQL(enuSymbolType.nsSymStock, SQLText, True, nNumSymbols)

        GetNumOfSymbols = nNumSymbols > 0
    End Function

    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer, ByVal bTopMembersOnly As Boolean) As Boolean
        ' Static lists get their symbols from the list manager. Other lists run SQL: the
        ' sort-restricted SQLText when only top members are wanted, otherwise the plain
        ' SQLTextBasic. The fourth argument, Not IsQueryBased, differs between query-based and
        ' member-based lists.
        If Me.IsStatic Then
            goSymbolListManager.GetStaticListSymbols(Me, bTopMembersOnly, atSymbols, nNumSymbols)
            GetSymbols = nNumSymbols > 0
        Else
            goDBCD.GetSymbolListSQL(GlobalCountry(), enuSymbolType.nsSymStock, If(bTopMembersOnly, SQLText, SQLTextBasic), Not Me.IsQueryBased, True, _
                atSymbols, nNumSymbols)

            GetSymbols = nNumSymbols > 0
        End If
    End Function

    Public Function GetSymbolsUsedInVb60(ByRef atTSymbols() As CallaRo.tSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim atSymbols() As TypeSymbol
        Dim nSymbol As Integer
        Dim colAddedSymbols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim sSQL As String

        ' Picks one of twelve queries. There are three sort cases: no sort rule (order by symbol),
        ' a fundamental field (that column returned as [Value]), or any other rule (values from
        ' [ScanSortValues] for this ListID). Each has two sources: [Symbols] alone when BasedOn is
        ' "F", else a left join to [ScanSymbols]. Each also has two column sets chosen by
        ' goGlobals.ZacksGroupData. All variants filter with SQLTextActive.
        If Me.SortCriteria Is Nothing OrElse Me.SortCriteria.RuleText.Trim = String.Empty Then
            If Me.BasedOn = "F" Then
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup] FROM [Symbols] WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3] FROM [Symbols] WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                End If
            Else
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                End If
            End If
        ElseIf Me.SortCriteria.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField Then
            If Me.BasedOn = "F" Then
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [Symbols].[{0}] AS [Value]  FROM [Symbols] WHERE ({1}) ORDER BY [Symbols].[{0}] {2}, [Symbols].[Symbol] ASC", Me.SortCriteria.RuleText, SQLTextActive, Me.SortOrder)
                Else
                    ' In this branch the fundamental field value is selected as [Value] and the
                    ' query uses DISTINCT; the rows are ordered by [Value] and then by symbol.
                    sSQL = String.Format("SELECT DISTINCT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [Symbols].[{0}] AS [Value]  FROM [Symbols] WHERE ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", Me.SortCriteria.RuleText, SQLTextActive, Me.SortOrder)
                End If
            Else
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [Symbols].[{0}] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({1}) ORDER BY [Symbols].[{0}] {2}, [Symbols].[Symbol] ASC", Me.SortCriteria.RuleText, SQLTextActive, Me.SortOrder)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [Symbols].[{0}] AS [Value]  FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", Me.SortCriteria.RuleText, SQLTextActive, Me.SortOrder)
                End If
            End If
        Else
            If Me.BasedOn = "F" Then
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [ScanSortValues].[Value] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", CStr(Me.ListID), SQLTextActive, Me.SortOrder)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [ScanSortValues].[Value] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", CStr(Me.ListID), SQLTextActive, Me.SortOrder)
                End If
            Else
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [ScanSortValues].[Value] AS [Value] FROM (([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", CStr(Me.ListID), SQLTextActive, Me.SortOrder)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [ScanSortValues].[Value] AS [Value] FROM (([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", CStr(Me.ListID), SQLTextActive, Me.SortOrder)
                End If
            End If
        End If

        ' All rows come back before duplicates are removed; the joins can return a symbol more
        ' than once.
        goDBCD.GetSymbolListFullSQL(GlobalCountry(), enuSymbolType.nsSymStock, sSQL, atSymbols, 0)

        ' The output array is sized for every row. After duplicates are dropped, only the first
        ' nNumSymbols entries are filled.
        ReDim atTSymbols(atSymbols.Length - 1)
        nNumSymbols = 0

        For nSymbol = 0 To atSymbols.Length - 1

            ' Keeps the first row of each symbol, compared case-insensitively, so the sort order
            ' of the query is kept.
            If Not colAddedSymbols.Contains(atSymbols(nSymbol).sSymbol) Then

                colAddedSymbols.Add(atSymbols(nSymbol).sSymbol)

                atTSymbols(nNumSymbols).nSymbolType = atSymbols(nSymbol).nType
                atTSymbols(nNumSymbols).sCountry = atSymbols(nSymbol).sCountry
                atTSymbols(nNumSymbols).sExchange = atSymbols(nSymbol).sExchange
                atTSymbols(nNumSymbols).sGroup = atSymbols(nSymbol).sGroup
                atTSymbols(nNumSymbols).sName = atSymbols(nSymbol).sName
                atTSymbols(nNumSymbols).sSector = atSymbols(nSymbol).sSector
                atTSymbols(nNumSymbols).sSubGroup = atSymbols(nSymbol).sSubGroup
                atTSymbols(nNumSymbols).sSymbol = atSymbols(nSymbol).sSymbol

                nNumSymbols += 1
            End If
        Next

        GetSymbolsUsedInVb60 = nNumSymbols > 0
    End Function

    Public Function GetSymbolsMinMaxGroup(ByRef atSymbols() As CallaRo.tSymbol, ByRef nNumSymbols As Integer, ByVal nMinGroup As Integer, ByVal nMaxGroup As Integer) As Boolean
        Dim atSymbolsSector As CallaRo.tSymbol()
        Dim dictGroupCounts As Dictionary(Of String, Integer)
        Dim nSymbol As Integer, nGroupCount As Integer, nNewSymbol As Integer

        ' Starts from the sorted, de-duplicated list. When both limits are 0 it returns that list
        ' unchanged.
        If Not GetSymbolsUsedInVb60(atSymbols, nNumSymbols) Then Return False

        If nMinGroup = 0 AndAlso nMaxGroup = 0 Then
            GetSymbolsMinMaxGroup = True
            Exit Function
        End If

        dictGroupCounts = New Dictionary(Of String, Integer)(100)
        ' The scratch array has nNumSymbols + 1 slots; the loop below fills at most nNumSymbols of
        ' them.
        ReDim atSymbolsSector(nNumSymbols)

        For nSymbol = 0 To nNumSymbols - 1
            ' Counts symbols per subgroup by removing and re-adding the entry with the count plus
            ' one. The count includes symbols dropped by the maximum, so the minimum test below
            ' sees the full subgroup size.
            If dictGroupCounts.ContainsKey(atSymbols(nSymbol).sSubGroup) Then
                nGroupCount = dictGroupCounts.Item(atSymbols(nSymbol).sSubGroup)
                dictGroupCounts.Remove(atSymbols(nSymbol).sSubGroup)
            Else
                nGroupCount = 0
            End If

            nGroupCount += 1

            'check my symbol count group within required range
            If nMaxGroup <= 0 Or nGroupCount <= nMaxGroup Then
                atSymbolsSector(nNewSymbol) = atSymbols(nSymbol)
                nNewSymbol += 1
            End If
            dictGroupCounts.Add(atSymbols(nSymbol).sSubGroup, nGroupCount)
        Next

        nNumSymbols = 0
        '*Now, we need to go through and remove symbols that don't meet the
        '*  minimum constraints
        For nSymbol = 0 To nNewSymbol - 1
            ' Pass 2 drops every kept symbol whose whole subgroup is smaller than nMinGroup.
            ' Continuing the example with minimum 2, the two A symbols stay (3 >= 2) and B is
            ' dropped (1 < 2), so 2 symbols are returned.
            nGroupCount = dictGroupCounts.Item(atSymbolsSector(nSymbol).sSubGroup)
            'check my symbol count group within required range
            If nMinGroup <= 0 Or nGroupCount >= nMinGroup Then
                atSymbols(nNumSymbols) = atSymbolsSector(nSymbol)
                nNumSymbols += 1
            End If
        Next

        GetSymbolsMinMaxGroup = nNumSymbols > 0
    End Function

    Public Function GetDBFieldsUsed(ByRef asFields() As String) As Integer
        Dim sDBFieldUsed As String
        Dim oRule As PrilaVik.CCriteriaRule
        Dim nFieldsUsed As Integer
        Dim nRuleIndex As Integer

        For nRuleIndex = 0 To CriteriaRules.Count - 1
            oRule = CriteriaRules(nRuleIndex)

            ' Only fundamental-style rules contribute; empty and technical-formula rules are
            ' skipped, as are rules with a blank FieldShortName.
            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuNone AndAlso oRule.CriteriaRuleType <> enuCriteriaRuleType.enuTechnicalFormula Then 'not technical or empty
                sDBFieldUsed = oRule.FieldShortName
                If sDBFieldUsed.Length <> 0 Then
                    ' The array grows one slot per field. If nothing is added, the caller's array
                    ' is left as it was and the function returns 0.
                    ReDim Preserve asFields(nFieldsUsed)
                    asFields(nFieldsUsed) = sDBFieldUsed
                    nFieldsUsed += 1
                End If
            End If
        Next

        'Add "based on list" to validate for corresponding mapping.
        If Not Me.IsQueryBased Then
            ' A member-based list also reports its own short name, for example "LIST_U12", so the
            ' mapping for that column can be checked.
            ReDim Preserve asFields(nFieldsUsed)
            asFields(nFieldsUsed) = Me.ListShortName
            nFieldsUsed += 1
        End If

        GetDBFieldsUsed = nFieldsUsed
    End Function

    Public Function Compile(ByRef sErrors As String) As Boolean
        ' Compiles every rule. Passing -1 means any errors for the sort rule set the sort flag,
        ' and the failure flags are discarded.
        Return Compile(sErrors, -1, False, False)
    End Function

    ''' <summary>
    ''' Compile the list.
    ''' </summary>
    ''' <param name="sErrors">Output.</param>
    ''' <param name="nCurrentRuleIndex">Tells whether to compile a specific rule (which index is being passed here). 
    ''' If not, then its value should be -1 and all rules should be compiled.</param>
    ''' <param name="bCurrentRuleFailed">Output.</param>
    ''' <param name="bSortRuleFailed">Output.</param>
    ''' <remarks>
    ''' - Only one of the latest 2 ByRef parameters can become True, as well as one of the "ReformatErrors" sub-functions will be called
    ''' - If the "failed" parameter is True, then the errors string should never be empty/null/nothing
    ''' - If the 2 latest "failed" parameters are already True, then they should not change/affect the value(s) set by the parent routine.
    ''' </remarks>
    Public Function Compile(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer,
                            ByRef bCurrentRuleFailed As Boolean, ByRef bSortRuleFailed As Boolean) As Boolean
        Dim oCriteriaRule As CCriteriaRule
        Dim nIndex As Integer
        Dim sFormula As String

        Dim bHaveTechnicalRules As Boolean

        ' Errors start empty, and the list's existing scan formulas are deleted before anything is
        ' saved, so formulas from rules that were removed do not survive.
        sErrors = ""

        'Make sure corresponding scan formulas are deleted from database
        goTechnicalScans.DeleteList(Me)

        ' loop through the criteria rules 
        For nIndex = 0 To CriteriaRules.Count - 1
            oCriteriaRule = CriteriaRules.Item(nIndex)

            ' Quote-based range rules go down the technical path, as in ContainsTechnicalFormulas.
            ' Deleting all technical formula lists happens once, before the first such rule is
            ' saved.
            If oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oCriteriaRule) Then
                'Make sure we remove unused scan formulas from database
                If Not bHaveTechnicalRules Then
                    goTechnicalScans.DeleteAllTechnicalFormulaLists()
                    bHaveTechnicalRules = True
                End If

                'Save the scan formula to the database
                If oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula Then
                    sFormula = oCriteriaRule.RuleText
                Else
                    ' A quote-based rule is first turned into an expression such as "CLOSE >= 10
                    ' And CLOSE <= 20" by BuildQuoteRuleFormula.
                    sFormula = BuildQuoteRuleFormula(oCriteriaRule)
                End If

                ' Saved as "<ListFileName>_<n>" with n = rule index + 1. Evaluate builds the same
                ' names when it loads the formulas and ReformatErrors matches them, so the
                ' numbering must not change. Dynamic lists save a different boolean formula type.
                goTechnicalScans.SaveFormulaToVBAPath(Me.ListFileName, If(mbDynamicScanList, CTechnicalScans.enuScanFormulaType.enuBooleanDynamic, CTechnicalScans.enuScanFormulaType.enuBoolean),
                    Me.ListFileName & "_" & (nIndex + 1).ToString, sFormula)
            Else
                'delegate task to fundamental engine
                goFundamentalScans.ParseScript(oCriteriaRule, sErrors)
            End If
        Next

        'evaluate sort criteria

        'Don't save sort criteria data in DB
        If Not moSortCriteria Is Nothing Then

            oCriteriaRule = moSortCriteria
            If oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oCriteriaRule) Then
                ' A technical sort rule with blank text is skipped. The RuleText is saved as is,
                ' even for a quote-based rule, and uses the float-array type so that
                ' CalcSortCriteriaValues can read a number per symbol.
                If oCriteriaRule.RuleText.Trim <> String.Empty Then
                    'Make sure we remove unused scan formulas from database
                    'Called only once
                    If Not bHaveTechnicalRules Then
                        goTechnicalScans.DeleteAllTechnicalFormulaLists()
                        bHaveTechnicalRules = True
                    End If

                    'Save the scan formula to the database
                    sFormula = oCriteriaRule.RuleText

                    ' The "_Sort_1" name must match the formula that CalcSortCriteriaValues opens
                    ' and the file name that ReformatErrors looks for.
                    goTechnicalScans.SaveFormulaToVBAPath(Me.ListFileName, CTechnicalScans.enuScanFormulaType.enuFloatArray,
                        Me.ListFileName & "_Sort_1", sFormula)
                End If
            Else
                'delegate task to fundamental engine
                goFundamentalScans.ParseScript(oCriteriaRule, sErrors)
            End If

        End If


        ' The technical compile runs only when at least one formula was saved, and it adds its
        ' messages to sErrors.
        If bHaveTechnicalRules Then
            goTechnicalScans.Compile(Me.ListFileName, sErrors)
        End If

        'Make sure we reported the proper sub-routine call's result
        If sErrors.Length > 0 Then
            ' A negative index means no single rule is being edited, so errors go to the sort-rule
            ' flag; otherwise they go to the current-rule flag. Flags are only ever set, never
            ' cleared, so True values from the caller stay True.
            If nCurrentRuleIndex < 0 Then
                bSortRuleFailed = ReformatErrors(sErrors, nCurrentRuleIndex)
            Else
                bCurrentRuleFailed = ReformatErrors(sErrors, nCurrentRuleIndex)
            End If
        End If

        ' Success means no error text is left after reformatting. ReformatErrors may clear text it
        ' cannot tie to this list.
        Return sErrors Is Nothing OrElse sErrors.Length = 0
    End Function

    Public Sub UpdateSymbols(ByRef atSymbols() As CallaRo.tSymbol, ByVal nNumSymbols As Integer)
        Dim nSymbol As Integer
        Dim oSymbolGroupMgr As CCustomGroupManager
        Dim oSymbol As CNSSymbol

        'Update the custom group
        If Me.IsStatic Then

            ' Only static lists are rebuilt. The stored group file under "My Symbols" is emptied,
            ' and its symbols are regrouped by each symbol's subgroup.
            oSymbolGroupMgr = New CCustomGroupManager
            oSymbolGroupMgr.Initialize(modAppUtils.UserAppPath & "\My Symbols\" & CFileDatabase.SymbolToFile(ListName))
            oSymbolGroupMgr.RemoveAllGroups(False)

            Me.Count = nNumSymbols

            ' With no symbols, only the stored count is refreshed, and the method returns before
            ' Save is called.
            If nNumSymbols = 0 Then

                oSymbolGroupMgr.UpdateSymbolsCount()

                Exit Sub

            End If

            For nSymbol = 0 To nNumSymbols - 1

                If oSymbolGroupMgr.GroupExists(atSymbols(nSymbol).sSubGroup) = False Then
                    ' The subgroup text is used both as the group's key and as its display name,
                    ' so symbols with the same subgroup share one group.
                    oSymbolGroupMgr.AddGroup(atSymbols(nSymbol).sSubGroup, atSymbols(nSymbol).sSubGroup)
                End If

                oSymbol = New CNSSymbol(atSymbols(nSymbol).sSymbol, atSymbols(nSymbol).sCountry, atSymbols(nSymbol).sExchange, atSymbols(nSymbol).nSymbolType)

                oSymbolGroupMgr.Groups.Item(atSymbols(nSymbol).sSubGroup).AddSymbol(oSymbol)

            Next

            oSymbolGroupMgr.Save()

        End If

    End Sub

    Private Function ReformatErrors(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer) As Boolean
        Dim asLines() As String
        Dim nIndex, nRuleIndex As Integer
        Dim sFileName As String
        Dim bNewRule As Boolean
        Dim sScriptErrors As String = ""
        Dim sCriteriaErrors As String = ""

        ' Any text without the list's file name at an index of 1 or more is cleared, and the
        ' method returns False.
        If sErrors.IndexOf(ListFileName) < 1 Then
            sErrors = ""
            ReformatErrors = False
            Exit Function
        End If

        ' Each compiler line is expected to begin "FileName: <ListFileName>_<n>.TXT; ". That
        ' prefix is replaced by a tab, so "FileName: MyList_2.TXT; Syntax error" becomes a tab
        ' followed by "Syntax error".
        asLines = Split(sErrors, vbCrLf)
        sErrors = ""

        ' When a rule is being edited, errors are sorted into that rule's section and numbered
        ' sections for the others. Otherwise only the sort formula's lines are kept.
        If nCurrentRuleIndex >= 0 Then

            For nRuleIndex = 0 To CriteriaRules.Count - 1
                sFileName = "FileName: " & ListFileName & "_" & CStr(nRuleIndex + 1) & ".TXT"
                bNewRule = True

                For nIndex = 0 To asLines.Length - 1

                    If asLines(nIndex).StartsWith(sFileName) Then

                        ' Lines for the edited rule go under "The current Criteria Rule:" and
                        ' count toward the return value. Lines for other rules go under "Criteria
                        ' Rule #k:" with k starting at 1.
                        If nCurrentRuleIndex = nRuleIndex Then
                            If bNewRule Then
                                If sScriptErrors.Length > 0 Then
                                    sScriptErrors &= vbCrLf
                                End If
                                sScriptErrors &= "The current Criteria Rule:" & vbCrLf
                                bNewRule = False
                            End If
                            sScriptErrors = sScriptErrors & asLines(nIndex).Replace(sFileName & "; ", vbTab) & vbCrLf
                        Else
                            If bNewRule Then
                                If sCriteriaErrors.Length > 0 Then
                                    sCriteriaErrors &= vbCrLf
                                End If
                                sCriteriaErrors = sCriteriaErrors & String.Format("Criteria Rule #{0}:{1}", (nRuleIndex + 1).ToString, vbCrLf)
                                bNewRule = False
                            End If
                            sCriteriaErrors = sCriteriaErrors & asLines(nIndex).Replace(sFileName & "; ", vbTab) & vbCrLf
                        End If
                    End If
                Next
            Next

        Else

            sFileName = "FileName: " & ListFileName & "_Sort_1.TXT"
            bNewRule = True

            For nIndex = 0 To asLines.Length - 1

                If asLines(nIndex).StartsWith(sFileName) Then

                    If bNewRule Then
                        If sScriptErrors.Length > 0 Then
                            sScriptErrors &= vbCrLf
                        End If
                        sScriptErrors &= "The sort criteria rule:" & vbCrLf
                        bNewRule = False
                    End If

                    sScriptErrors = sScriptErrors & asLines(nIndex).Replace(sFileName & "; ", vbTab) & vbCrLf
                End If
            Next

        End If

        ' The current-rule or sort errors come before the other rules' errors. Global compile
        ' errors are added only if the global script did not compile and reported text.
        If sScriptErrors.Length > 0 Or sCriteriaErrors.Length > 0 Then
            sErrors = "The following compile errors occured during calculation:" & vbCrLf & vbCrLf

            If sScriptErrors.Length > 0 Then
                sErrors &= sScriptErrors
            End If

            If sCriteriaErrors.Length > 0 Then
                sErrors &= sCriteriaErrors
            End If

            'Make sure we check for global errors only if the individual script didn't just compile
            If Not goIDE.GlobalCompiled AndAlso goIDE.GlobalErrorString.Length > 0 Then
                sErrors &= vbCrLf & vbCrLf &
                    "The following are global compile errors that could be preventing the current List" & vbCrLf &
                    "from successfully compiling:" & vbCrLf & vbCrLf &
                    goIDE.GlobalErrorString
            End If
        Else
            'I have yet to record the exact same compile errors more than once
            sErrors = ""
        End If

        ' The whole message is passed through TL as the final step, including the empty string
        ' when nothing matched.
        sErrors = TL(sErrors)

        ' True only when there were errors for the edited rule or the sort rule. Errors in other
        ' rules alone give False, even though sErrors is not empty.
        Return sScriptErrors.Length > 0

    End Function

    Public ReadOnly Property IsAnalyzable() As Boolean
        Get
            ' Only lists based on "F", "D" or "M" are evaluated. "U" and "G", which the default
            ' setters use for static lists and groups, are not.
            Return (mcBasedOn = "F" OrElse mcBasedOn = "D" OrElse mcBasedOn = "M")
        End Get
    End Property

    ''' <summary>
    ''' Technical and quote-based rules are run by loading "&lt;ListFileName&gt;_&lt;n&gt;"
    ''' formulas, so Compile must have saved them first. Returns False only when the progress window
    ''' is cancelled; every other exit returns True.
    ''' </summary>
    Public Function Evaluate(ByVal bShowProgress As Boolean) As Boolean
        Dim sSQL As String = String.Empty
        Dim oScan As CALMEVIA.CVBATechnicalFormula
        Dim nRuleIndex As Integer, nSymbolIndex As Integer
        Dim oList As CSymbolList
        Dim oCriteriaRule As CCriteriaRule
        Dim atSymbols() As TypeSymbol
        Dim oEvaluationSymbol As TypeSymbol
        Dim tCriteriaSymbol As TypeSymbol
        Dim nOverallTicks As Long, nEvaluateTicks As Long, nScanTicks As Long
        Dim oEvaluationSymbolList As SortedList, oScanSymbolList As SortedList, oSymbolCache As SortedList, oResultsCache As SortedList
        Dim nNumSymbols, nNumProcessedSymbols As Integer
        Dim btResult As Boolean
        Dim nPreviousSymbolCount As Integer
        Dim oProgressForm As frmBatchDownload
        Dim colSymbolsToRemove As StringCollection
        Dim sSymbolList As String = String.Empty
        Dim sSQLStart As String = String.Empty
        Dim sSQLEnd As String = String.Empty
        Dim nNumTotalSymbols As Integer
        Dim oClientDB As CClientDatabase
        Dim oSimpleSymbolList As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        Dim sbSymbols As New System.Text.StringBuilder

        'Make sure when Calculate is called, Moon is ignored
        If Not Me.IsAnalyzable Then Return True

        nOverallTicks = Now().Ticks

        ' The count is reset and the list's earlier results are cleared through ResetList before
        ' any filtering, so early returns below leave a count of 0.
        mnPassedCount = 0

        oClientDB = goDBCD.GetSymbolsDatabase(GlobalCountry(), enuSymbolType.nsSymStock)

        goSymbolListManager.ResetList(Me)

        'Handle query based list
        If Me.IsQueryBased Then
            'If query-based simply build the SQL text
            If SQLText <> "" Then
                ' A query-based list just counts active rows matching its own filter. Nothing is
                ' written to [ScanSymbols] in this branch.
                sSQL = "SELECT Count(Symbol) FROM [Symbols] WHERE " & Me.SQLTextActive
                mnPassedCount = CInt(oClientDB.ExecuteScalar(sSQL))
            End If
        Else
            'Initialize the count for each criteria rule to zero
            '(the counts are populated later)
            For Each oCriteriaRule In CriteriaRules
                ' Rule counts are zeroed so each rule's SymbolCount reflects only this run.
                oCriteriaRule.SymbolCount = 0
            Next

            'Check if there's anything to calculate
            If StartLists.Count = 0 Then Return True

            'Obtain symbols matching criteria rules
            If ContainsTechnicalFormulas Then
                nScanTicks = Now().Ticks
                'Gather all symbols going through the list
                oEvaluationSymbolList = New SortedList(5000)
                oScanSymbolList = New SortedList(5000)
                oSymbolCache = New SortedList(2000)
                oResultsCache = New SortedList(300)

                colSymbolsToRemove = New StringCollection

                For Each oList In StartLists

                    ' Builds the union of all start lists' symbols keyed by symbol, keeping the
                    ' first record seen. Symbols from static lists are also registered in the
                    ' symbols database.
                    If oList.GetSymbols(atSymbols, nNumSymbols, False) Then

                        For nSymbolIndex = 0 To nNumSymbols - 1

                            If Not oEvaluationSymbolList.Contains(atSymbols(nSymbolIndex).sSymbol) Then
                                oEvaluationSymbolList.Add(atSymbols(nSymbolIndex).sSymbol, atSymbols(nSymbolIndex))
                                If oList.IsStatic Then
                                    'Update the current list of symbols
                                    goDBCD.GetSymbolsDatabase(GlobalCountry(), enuSymbolType.nsSymStock).CheckAddSymbol(atSymbols(nSymbolIndex), False, 0)
                                End If
                            End If
                        Next

                        ' Only start lists that returned symbols add their filter to the OR chain,
                        ' so an empty chain can occur only when the candidate list is empty, which
                        ' returns just below.
                        sSQLStart = sSQLStart & oList.SQLText & " OR "
                    End If
                Next

                If oEvaluationSymbolList.Count = 0 Then Return True

                If bShowProgress Then
                    oProgressForm = New frmBatchDownload
                    oProgressForm.Initialize(TL("OmniScan Progress"), Nothing)
                    oProgressForm.StartPosition = FormStartPosition.Manual
                    CenterWindow(oProgressForm.Handle, gnAppWindow, False)

                    oProgressForm.ProgressFileEnabled = CriteriaRules.Count > 1

                    oProgressForm.SetCancelVisible(False)

                    oProgressForm.Show()
                    oProgressForm.Refresh()
                End If

                ' Removing the trailing " OR " (4 characters) and adding outer parentheses turns
                ' "A OR B OR " into "(A OR B)". The fundamental rules further down then narrow
                ' this filter.
                nNumTotalSymbols = oEvaluationSymbolList.Count

                'Regroup all the filtered lists in a filter
                sSQLStart = "(" & sSQLStart.Remove(sSQLStart.Length - 4, 4) & ")"

                ' Rules run in order, and each one only narrows the surviving set, so a rule's
                ' SymbolCount is how many symbols passed it after all earlier rules.
                For nRuleIndex = 0 To CriteriaRules.Count - 1

                    oCriteriaRule = CriteriaRules(nRuleIndex)

                    If oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oCriteriaRule) Then

                        ' The formula name must match the one Compile saved for this rule index,
                        ' counting from 1.
                        oScan = New CALMEVIA.CVBATechnicalFormula(Me.ListFileName & "_" & (nRuleIndex + 1).ToString)

                        If bShowProgress Then
                            oProgressForm.SetStatusMessage("Analyzing " & oCriteriaRule.RuleDisplayText & "...")
                        End If

                        'initialize count
                        nPreviousSymbolCount = oCriteriaRule.SymbolCount
                        ' The results cache holds answers per reference symbol and is cleared for
                        ' each rule, because results from another formula would not apply.
                        colSymbolsToRemove.Clear()
                        oResultsCache.Clear()
                        nNumProcessedSymbols = 0

                        For Each oEvaluationSymbol In oEvaluationSymbolList.Values

                            'take care of cancel button
                            If Not oProgressForm Is Nothing AndAlso oProgressForm.Cancelled Then
                                oProgressForm.Close()
                                goProcess.ProcessMajor = TL("Done.")
                                Return False
                            End If

                            Application.DoEvents()

                            ' A rule with its own Symbol is evaluated on a related symbol, not the
                            ' candidate. Special names such as "$INDEX" resolve first; otherwise
                            ' ResolveSymbol runs unless that name is already cached. If neither
                            ' resolves, the symbol is blanked and the candidate itself is
                            ' evaluated.
                            If oCriteriaRule.Symbol.Length <> 0 Then
                                tCriteriaSymbol = New TypeSymbol(oCriteriaRule.Symbol, "", "", CType(-1, enuSymbolType))
                                If Not ResolveSpecialSymbol(tCriteriaSymbol, oEvaluationSymbol, tCriteriaSymbol) AndAlso Not oResultsCache.Contains(tCriteriaSymbol.sSymbol) AndAlso
                                    Not ResolveSymbol(tCriteriaSymbol, oEvaluationSymbol, tCriteriaSymbol, True) Then

                                    tCriteriaSymbol.sSymbol = ""

                                End If
                            Else
                                tCriteriaSymbol.sSymbol = ""
                            End If

                            ' Symbols already rejected by an earlier rule are skipped. They stay
                            ' in oEvaluationSymbolList until the removal step after the loop.
                            If Not oScanSymbolList.Contains(oEvaluationSymbol.sSymbol) Then

                                If tCriteriaSymbol.sSymbol.Length <> 0 Then

                                    ' Candidates that share one reference symbol, such as all NYSE
                                    ' stocks resolving to "$NYA", reuse the cached result instead
                                    ' of evaluating the formula again.
                                    If oResultsCache.Contains(tCriteriaSymbol.sSymbol) Then
                                        btResult = DirectCast(oResultsCache(tCriteriaSymbol.sSymbol), Boolean)
                                    Else
                                        btResult = goTechnicalScans.Evaluate(tCriteriaSymbol, oScan)
                                        oResultsCache.Add(tCriteriaSymbol.sSymbol, btResult)
                                    End If
                                Else
                                    btResult = goTechnicalScans.Evaluate(oEvaluationSymbol, oScan)
                                End If

                                'Check if calculation is executed prior
                                If btResult Then
                                    nPreviousSymbolCount += 1
                                Else
                                    ' A rejected symbol is recorded in the shared reject list for
                                    ' later rules and queued for removal. Removing it now would
                                    ' change oEvaluationSymbolList while its Values are being
                                    ' enumerated.
                                    oScanSymbolList.Add(oEvaluationSymbol.sSymbol, oEvaluationSymbol)
                                    colSymbolsToRemove.Add(oEvaluationSymbol.sSymbol)
                                End If

                            End If

                            nNumProcessedSymbols += 1

                            If bShowProgress Then
                                If CriteriaRules.Count > 1 Then
                                    ' With 1000 candidates, 250 processed and rule 2 of 4, the
                                    ' file bar shows 25 and the overall bar shows 50. With a
                                    ' single rule, the overall bar tracks the symbols.
                                    oProgressForm.SetProgressFile(CInt(nNumProcessedSymbols / oEvaluationSymbolList.Count * 100))
                                    oProgressForm.SetProgressOverall(CInt(((nRuleIndex + 1) / CriteriaRules.Count) * 100))
                                Else
                                    oProgressForm.SetProgressOverall(CInt(nNumProcessedSymbols / oEvaluationSymbolList.Count * 100))
                                End If
                                oProgressForm.Refresh()
                            End If
                        Next

                        'update number of symbols for criteria rules
                        For nSymbolIndex = 0 To colSymbolsToRemove.Count - 1
                            oEvaluationSymbolList.Remove(colSymbolsToRemove(nSymbolIndex))
                        Next

                        ' SymbolCount counts only passes. It started from the zero set before the
                        ' loop.
                        oCriteriaRule.SymbolCount = nPreviousSymbolCount

                        If Not oScan Is Nothing Then
                            oScan.Dispose()
                        End If

                    ElseIf oCriteriaRule.CriteriaRuleType <> enuCriteriaRuleType.enuNone Then
                        'prevents fundamental problem after technical
                        goFundamentalScans.Evaluate2(sSQLStart, nNumTotalSymbols, oCriteriaRule, oEvaluationSymbolList, oScanSymbolList)
                        ' After the fundamental evaluation, this rule's SQL is ANDed onto the
                        ' start filter, so later fundamental rules see the narrowed set.
                        sSQLStart &= " AND (" & oCriteriaRule.SQLText & ")"
                    End If
                Next

                If bShowProgress AndAlso Not oProgressForm Is Nothing Then
                    oProgressForm.Close()
                    oProgressForm = Nothing
                End If

                modAppUtils.TraceTiming(nScanTicks, String.Format("{0}: EVALUATE ONLY took ", msListName))

                'Set the count property
                mnPassedCount = oEvaluationSymbolList.Count

                ' Every survivor is written as a [ScanSymbols] row keyed by this ListID. SQLFixup
                ' is applied to the symbol and country text.
                If mnPassedCount > 0 Then
                    nEvaluateTicks = Now().Ticks

                    'store the symbols to current scan in the db
                    For Each oEvaluationSymbol In oEvaluationSymbolList.Values
                        sSQL = String.Format("INSERT INTO [ScanSymbols] (ScanId,Symbol,Country,SymbolType) VALUES ({0},'{1}','{2}',{3})",
                                    ListID, modDBUtils.SQLFixup(oEvaluationSymbol.sSymbol), modDBUtils.SQLFixup(oEvaluationSymbol.sCountry), CInt(oEvaluationSymbol.nType))

                        oClientDB.Execute(sSQL)
                    Next

                    modAppUtils.TraceTiming(nEvaluateTicks, String.Format("{0}: SAVE ONLY took ", msListName))

                End If
            Else

                'here is an optimization
                'first is we are static we don't care
                ' what is sql string just get the symbols
                For Each oList In StartLists

                    ' IsStatic is tested before IsQueryBased because static lists are query-based
                    ' too (see SetDefaultStaticListProperties). Here their symbols are registered
                    ' in the symbols database and their filter joins the start filter.
                    If oList.IsStatic Then 'Static Lists

                        If oList.GetSymbols(atSymbols, nNumSymbols, False) Then
                            For nSymbolIndex = 0 To nNumSymbols - 1

                                goDBCD.GetSymbolsDatabase(GlobalCountry(), enuSymbolType.nsSymStock).CheckAddSymbol(atSymbols(nSymbolIndex), False, 0)

                            Next
                            ' The static list's filter joins the OR chain after its symbols are
                            ' registered, so those symbols are present in [Symbols] when the
                            ' filter runs.
                            sSQLStart = sSQLStart & "(" & oList.SQLText & ") OR "
                        End If

                    ElseIf Not oList.IsQueryBased() Then
                        ' A member-based start list contributes only its top members, fetched with
                        ' the sort-restricted filter. They are gathered into one quoted IN list
                        ' without duplicates.
                        If oList.GetSymbols(atSymbols, nNumSymbols, True) Then
                            For nSymbolIndex = 0 To nNumSymbols - 1

                                If Not oSimpleSymbolList.Contains(atSymbols(nSymbolIndex).sSymbol) Then
                                    oSimpleSymbolList.Add(atSymbols(nSymbolIndex).sSymbol)
                                    sbSymbols.Append("'")
                                    sbSymbols.Append(modDBUtils.SQLFixup(atSymbols(nSymbolIndex).sSymbol))
                                    sbSymbols.Append("',")
                                End If
                            Next
                        End If

                    Else
                        sSQLStart = sSQLStart & "(" & oList.SQLText & ") OR "
                    End If
                Next

                If sbSymbols.Length <> 0 Then
                    ' Drops the trailing comma, so "'A','B'," becomes "'A','B'".
                    sbSymbols.Remove(sbSymbols.Length - 1, 1)
                    sSQLStart = sSQLStart & "(Symbol IN (" & sbSymbols.ToString & ")) OR "
                End If

                'Regroup all the filtered lists in a filter
                If sSQLStart <> String.Empty Then
                    ' For example, "(X) OR (Y) OR " becomes "(((X) OR (Y)) AND ([Status] = 'A'))",
                    ' so only active symbols of the start lists qualify.
                    sSQLStart = "(" & sSQLStart.Remove(sSQLStart.Length - 4, 4) & ")"
                    sSQLStart = "(" & sSQLStart & " AND ([Status] = 'A'))"
                End If

                If CriteriaRules.Count > 0 Then
                    For nRuleIndex = 0 To CriteriaRules.Count - 1

                        oCriteriaRule = CriteriaRules(nRuleIndex)

                        If oCriteriaRule.CriteriaRuleType <> enuCriteriaRuleType.enuNone Then
                            ' sSQLEnd grows with each rule, first " AND (R1)", then " AND (R1) AND
                            ' (R2)". Each rule's count is therefore the number of symbols passing
                            ' it and all rules before it.
                            sSQLEnd = String.Format("{0} AND ({1})", sSQLEnd, oCriteriaRule.SQLText)

                            ' With no start filter, Substring(5) removes the leading " AND " so
                            ' the WHERE clause starts with the first rule.
                            sSQL = "SELECT Count(*) FROM [Symbols] WHERE " & If(sSQLStart <> String.Empty, "(" & sSQLStart & ")" & sSQLEnd, sSQLEnd.Substring(5))

                            oCriteriaRule.SymbolCount = CInt(oClientDB.ExecuteScalar(sSQL))
                        End If
                    Next
                End If

                ' The survivors are inserted in one statement, and the row count returned by
                ' Execute becomes the pass count. With neither a start filter nor rules, no SQL is
                ' built and the count is 0.
                If sSQLStart <> String.Empty Then
                    sSQL = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId]," &
                                   "Symbols.[Symbol],Symbols.[Country],Symbols.[Type] AS [SymbolType] " &
                                   "FROM [Symbols] WHERE (" & sSQLStart & ")" & sSQLEnd, msListID)
                ElseIf sSQLEnd <> String.Empty Then
                    sSQL = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId]," &
                                   "Symbols.[Symbol],Symbols.[Country],Symbols.[Type] AS [SymbolType] " &
                                   "FROM [Symbols] WHERE " & sSQLEnd.Substring(5), msListID)
                End If

                mnPassedCount = If(sSQL <> String.Empty, oClientDB.Execute(sSQL), 0)
            End If

        End If

        'Filter based on Sort Criteria
        If HasSortCriteria Then
            ' The sort step runs after every path, including query-based lists. It recomputes sort
            ' values and then trims them to the top N, and the pass count becomes the number of
            ' rows left.
            Me.CalcSortCriteriaValues()
            mnPassedCount = Me.SetListSymbolsUsingSortOrder
        End If

        ' The final count is written to [Lists] whichever path produced it.
        sSQL = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & Me.ListID
        goSymbolListManager.DAOSystemLists.Execute(sSQL)

        modAppUtils.TraceTiming(nOverallTicks, String.Format("{0}: ENTIRE EVALUATION took ", msListName))
        goProcess.ProcessMajor = TL("Done.")

        Return True
    End Function

    Private Function SetListSymbolsUsingSortOrder() As Integer
        Dim sSQL As String
        Dim rs As dao.Recordset

        ' Keeps only the top N rows for this list, ordered by value in the list's sort order with
        ' symbol as a tiebreak. With N = 30, every row outside the first 30 is deleted.
        sSQL = String.Format("DELETE FROM [ScanSortValues] WHERE [ListId]={0} AND Symbol NOT IN (SELECT TOP {1} [Symbol] FROM [ScanSortValues] WHERE [ListId] = {2} ORDER BY [Value] {3}, [Symbol] ASC)", ListID, NumericToUS(mnTopSymbolsCount), ListID, modDBUtils.SQLFixup(msSortOrder))
        goSymbolListManager.DAOSystemLists.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)

        sSQL = String.Format("SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]={0}", ListID)

        rs = goSymbolListManager.DAOSystemLists.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbReadOnly)

        Try
            If rs.EOF Then
                Return 0
            End If

            ' A DAO dynaset reports its full RecordCount only after moving to the last record, so
            ' the move is needed before the count is read. An empty set returns 0 first.
            rs.MoveLast(0)
            Return rs.RecordCount
        Finally
            rs.Close()
        End Try
    End Function

    Public Sub CalcSortCriteriaValues()
        Dim sSQL As String
        Dim atSymbols() As TypeSymbol
        Dim nSymbolCount As Integer
        Dim nIndex As Integer
        Dim oSortScanFormula As CVBAFuncFloat
        Dim nSortValue As Single

        If moSortCriteria Is Nothing Then Exit Sub

        ' Old values for this list are cleared before they are recomputed, so symbols that no
        ' longer qualify leave no stale rows.
        sSQL = "DELETE * FROM [ScanSortValues] WHERE [ListId]=" & Me.ListID
        goSymbolListManager.DAOSystemLists.Execute(sSQL)

        oSortScanFormula = New CVBAFuncFloat(Me.ListFileName & "_Sort_1")

        ' Uses the plain filter (bTopMembersOnly False). The sort-restricted filter would match
        ' nothing, because [ScanSortValues] was just emptied for this list.
        If Me.GetSymbols(atSymbols, nSymbolCount, False) Then

            For nIndex = 0 To nSymbolCount - 1

                ' Only symbols whose "_Sort_1" formula evaluates successfully get a value row, so
                ' the others cannot reach the top-N set.
                If goTechnicalScans.Evaluate(atSymbols(nIndex), oSortScanFormula, nSortValue) Then
                    sSQL = String.Format("INSERT INTO [ScanSortValues] ([ListId], [Symbol], [Value]) VALUES ({0},'{1}',{2})",
                                     Me.ListID, modDBUtils.SQLFixup(atSymbols(nIndex).sSymbol), modDBUtils.NumericToUS(nSortValue))
                    goSymbolListManager.DAOSystemLists.Execute(sSQL)
                End If

            Next

        End If

    End Sub

    Public Sub SaveCount(ByVal nCount As Integer)
        Dim sSQL As String = String.Empty

        mnPassedCount = nCount
        ' Same update as the end of Evaluate, for callers that obtain the count some other way.
        sSQL = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & Me.ListID
        goSymbolListManager.DAOSystemLists.Execute(sSQL)
    End Sub


    Public Sub CopyTo(ByVal oList As CSymbolList, ByVal bAnalyzedOnly As Boolean)
        Dim oSubList As CSymbolList, oSubListCopy As CSymbolList
        Dim oRule As CCriteriaRule, oListItem As CSymbolList

        'copy to oList data that would be copied to a snapshot

        oList.ListName = msListName
        ' Scalar settings are copied, but the sort rule, criteria rule objects, start lists and
        ' the Symbols table are shared by reference. Changing one of those on the copy changes it
        ' on the source too.
        oList.ListID = msListID
        oList.FolderID = msFolderID
        oList.FolderLookupID = msFolderLookupID
        oList.ParentListID = msParentListID
        oList.Description = msDescription
        oList.Script = msScript
        oList.SortCriteria = moSortCriteria
        oList.UpdateInterval = mnUpdateInterval
        oList.UpdatePeriodically = mbUpdatePeriodically
        ' Copies the raw stored filter, not the getter's form, so the sort-value restriction is
        ' not added twice.
        oList.SQLText = msSQLText
        oList.IsDeletable = mbIsDeletable
        oList.IsEditable = mbIsEditable
        oList.IsViewable = mbIsViewable
        ' IsAnalyzed is assigned before IsAlwaysAnalyzed, so an always-analyzed source still ends
        ' up analyzed on the copy.
        oList.IsAnalyzed = mbIsAnalyzed
        oList.IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
        oList.IsQueryBased = mbIsQueryBased
        oList.BasedOn = mcBasedOn
        oList.Periodicity = mnPeriodicity
        oList.Compression = mnCompression
        oList.ListType = mnListType
        oList.LastEdited = mdLastEdited
        oList.LastCalculated = mdLastCalculated
        oList.mnPassedCount = mnPassedCount
        oList.Template = msTemplate
        oList.Symbols = moSymbols
        oList.SortOrder = msSortOrder
        oList.TopSymbolsCount = mnTopSymbolsCount

        For Each oListItem In StartLists
            oList.StartLists.AddList(oListItem)
        Next

        oList.SortCriteria = SortCriteria
        For Each oRule In CriteriaRules
            oList.CriteriaRules.Add(oRule)
        Next

        ' Child lists are copied deeply and recursively into new objects. With bAnalyzedOnly set,
        ' a branch is skipped unless the child or one of its descendants is analyzed.
        For Each oSubList In Lists
            If Not bAnalyzedOnly OrElse oSubList.IsAnalyzed OrElse oSubList.IsAnyChildAnalyzed Then
                oSubListCopy = New CSymbolList(oSubList.ListName)
                oSubList.CopyTo(oSubListCopy, bAnalyzedOnly)
                oList.AddList(oSubListCopy)
            End If
        Next

        If moStaticSymbols.Count > 0 Then
            For Each sStaticSymbol As String In moStaticSymbols
                ' Static symbols are added into the target's existing set, so symbols already on
                ' the target stay. Case-insensitive duplicates are skipped.
                oList.AddStaticSymbol(sStaticSymbol)
            Next
        End If

    End Sub

    Public Sub GetLists(ByVal colLists As CSymbolListCollection, ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String)
        Dim oSymbolList As CSymbolList

        ' Flattens all descendants into colLists, depth-first. The recursion into a child runs
        ' even when that child was filtered out, so analyzed grandchildren of a non-analyzed list
        ' are still collected. The BasedOn match ignores case, and an empty filter accepts every
        ' list.
        For Each oSymbolList In Lists
            If Not bAnalyzedOnly OrElse oSymbolList.IsAnalyzed Then
                'Add only the sub-lists that are of the desired "based on list" type request
                If sBasedOn = String.Empty OrElse String.Compare(oSymbolList.BasedOn, sBasedOn, True) = 0 Then
                    'Add the current sub-list if we don't care about "based on" or they're the same in this sense
                    colLists.AddList(oSymbolList)
                End If
            End If
            'Check whether we have sub-sub-lists...
            oSymbolList.GetLists(colLists, bAnalyzedOnly, sBasedOn)
        Next

    End Sub

    Public Function FindListByID(ByVal sListID As String) As CSymbolList
        Dim oChildSymbolList As CSymbolList

        ' Depth-first, pre-order search of descendants only; the list itself is not checked. The
        ' first match found is returned.
        For Each oChildSymbolList In Lists
            If oChildSymbolList.ListID = sListID Then
                Return oChildSymbolList
            End If

            oChildSymbolList = oChildSymbolList.FindListByID(sListID)
            If Not oChildSymbolList Is Nothing Then
                Return oChildSymbolList
            End If
        Next

        Return Nothing
    End Function

    Public Function FindListByIDForImport(sListID As String, sListName As String) As CSymbolList
        Dim oChildSymbolList As CSymbolList

        For Each oChildSymbolList In Lists
            ' Only first-level children must match both ID and name. Deeper levels are searched
            ' with FindListByID, so there only the ID is compared.
            If oChildSymbolList.ListID = sListID AndAlso oChildSymbolList.ListName = sListName Then
                Return oChildSymbolList
            End If

            oChildSymbolList = oChildSymbolList.FindListByID(sListID)
            If Not oChildSymbolList Is Nothing Then
                Return oChildSymbolList
            End If
        Next

        Return Nothing
    End Function

    Public Function FindListByName(ByVal sListName As String) As CSymbolList
        Dim oChildSymbolList As CSymbolList

        For Each oChildSymbolList In Lists
            If oChildSymbolList.ListName = sListName Then
                Return oChildSymbolList
            End If

            oChildSymbolList = oChildSymbolList.FindListByName(sListName)
            If Not oChildSymbolList Is Nothing Then
                Return oChildSymbolList
            End If
        Next

        Return Nothing
    End Function

    Public Sub SetDefaultProperties(ByVal nListType As IOmniScansList.enuListType)
        ' Sets defaults by type. Pair-trader lists take the custom-list defaults and then restore
        ' their own type. Types not listed are left unchanged. ListID should be set first, because
        ' the defaults copy it into ParentListID and the SQL filter.
        Select Case nListType
            Case IOmniScansList.enuListType.nsPairTrader
                SetDefaultCustomListProperties()
                Me.ListType = IOmniScansList.enuListType.nsPairTrader
            Case IOmniScansList.enuListType.nsCustList
                SetDefaultCustomListProperties()
            Case IOmniScansList.enuListType.nsIndustryGroup
                SetDefaultSystemListProperties()
            Case IOmniScansList.enuListType.nsSysList
                SetDefaultSystemListProperties()
            Case IOmniScansList.enuListType.nsStatList
                SetDefaultStaticListProperties()
            Case IOmniScansList.enuListType.nsCustomGroup
                SetDefaultGroupListProperties()
        End Select
    End Sub

    Public Function ContainsAnyField(ByVal colFields As StringCollection) As Boolean
        Dim sFieldName As String

        For Each sFieldName In colFields
            ' A plain, case-insensitive substring search of the active SQL, so a name also matches
            ' inside a longer identifier or a literal.
            If InStr(Me.SQLTextActive, sFieldName, CompareMethod.Text) > 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As CPeriod, ByVal bOnlyThisTimeframe As Boolean) As Boolean
        Dim bIsIncluded As Boolean
        Dim oCriteriaRule As CCriteriaRule
        Dim nIndex As Integer

        bIsIncluded = False

        ' enuAll matches every list, even one with no rules. Any other filter returns False when
        ' there are no rules.
        If nTimeframeFilter = enuTimeframeFilter.enuAll Then
            Return True
        End If

        For nIndex = 0 To CriteriaRules.Count - 1
            oCriteriaRule = CriteriaRules(nIndex)

            Select Case nTimeframeFilter
                Case enuTimeframeFilter.enuSpecific

                    ' Any matching rule marks the list as included. With bOnlyThisTimeframe, a
                    ' single non-matching rule returns False at once.
                    If oCriteriaRule.Timeframe.CompareTo(oTimeframe) = 0 Then
                        bIsIncluded = True
                    ElseIf bOnlyThisTimeframe Then
                        Return False
                    End If
                Case enuTimeframeFilter.enuAllEndOfDay

                    If oCriteriaRule.Timeframe.Periodicity <> enuPeriodicity.dbIntraday AndAlso oCriteriaRule.Timeframe.Periodicity <> enuPeriodicity.dbSecI Then
                        bIsIncluded = True
                    ElseIf bOnlyThisTimeframe Then
                        Return False
                    End If
                Case enuTimeframeFilter.enuAllIntraday

                    If oCriteriaRule.Timeframe.Periodicity = enuPeriodicity.dbIntraday OrElse oCriteriaRule.Timeframe.Periodicity = enuPeriodicity.dbSecI Then
                        bIsIncluded = True
                    ElseIf bOnlyThisTimeframe Then
                        Return False
                    End If
            End Select
        Next

        Return bIsIncluded
    End Function

    Public Function HasPrePostMarketCriterias() As Boolean
        Dim oCriteriaRule As CCriteriaRule
        Dim nIndex As Integer

        For nIndex = 0 To CriteriaRules.Count - 1
            oCriteriaRule = CriteriaRules(nIndex)

            If oCriteriaRule.TradingSession = enuTradingSession.enuTradingSessionPostMarket OrElse oCriteriaRule.TradingSession = enuTradingSession.enuTradingSessionPreMarket Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function HasOnlyPrePostMarketCriterias() As Boolean
        Dim oCriteriaRule As CCriteriaRule
        Dim nIndex As Integer

        ' Returns True when there are no rules, since no rule breaks the condition.
        For nIndex = 0 To CriteriaRules.Count - 1
            oCriteriaRule = CriteriaRules(nIndex)

            If oCriteriaRule.TradingSession <> enuTradingSession.enuTradingSessionPostMarket AndAlso oCriteriaRule.TradingSession <> enuTradingSession.enuTradingSessionPreMarket Then
                Return False
            End If
        Next

        Return True
    End Function

    Public Function GetMinimumTimeframe() As CPeriod
        Dim oCriteriaRule As CCriteriaRule
        Dim nIndex As Integer
        Dim oMinimumTimeframe As New CPeriod

        For nIndex = 0 To CriteriaRules.Count - 1
            oCriteriaRule = CriteriaRules(nIndex)

            If oCriteriaRule.Timeframe.TimeBased Then
                ' Only time-based rules are considered. A periodicity of -100 on the working
                ' CPeriod means nothing is stored yet, so the first time-based rule is always
                ' taken. If there are none, a new CPeriod is returned unchanged.
                If CInt(oMinimumTimeframe.Periodicity) = -100 OrElse oCriteriaRule.Timeframe.CompareTo(oMinimumTimeframe) < 0 Then
                    oMinimumTimeframe.Initialize(oCriteriaRule.Timeframe.Periodicity, oCriteriaRule.Timeframe.Compression, oCriteriaRule.Timeframe.Periodicity, _
                                                    oCriteriaRule.Timeframe.Compression, "")

                End If
            End If
        Next

        Return oMinimumTimeframe
    End Function

    Private Sub SetDefaultCustomListProperties()
        ' IsAnalyzed comes before IsAlwaysAnalyzed here and in the other default setters, because
        ' the second setter can force the first to True.
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = True
        IsDeletable = True
        IsQueryBased = False
        BasedOn = "M"
        IsViewable = True
        ListType = IOmniScansList.enuListType.nsCustList
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        ' The filter ties the list to its own rows in [ScanSymbols]; list 42 gives "[ScanId]=42".
        ' Evaluate inserts those rows under the same ID.
        SQLText = "[ScanId]=" & Me.msListID

        SetDefaultSortProperties()
    End Sub

    Public Sub SetDefaultSortProperties()
        ' Default sort: rank by average close times average volume over 10 bars, keep the top 30,
        ' with the highest values first.
        SortCriteria = New CCriteriaRule("AVG(C,10)*AVG(V,10)", "", enuCriteriaRuleType.enuTechnicalFormula)
        TopSymbolsCount = 30
        SortOrder = "DESC"
    End Sub

    Private Sub SetDefaultSystemListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        IsQueryBased = True
        IsViewable = False
        BasedOn = "F"
        ListType = IOmniScansList.enuListType.nsSysList
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        SQLText = "[ScanId]=" & Me.msListID
    End Sub

    Public Sub SetDefaultOmniVestListProperties()
        IsAnalyzed = False
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        IsQueryBased = True
        IsViewable = False
        BasedOn = "U"
        ListType = IOmniScansList.enuListType.nsOmniVest
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        ' Matches symbols whose [StaticLists] field contains this ID between pipe characters; ID
        ' 42 gives "[StaticLists] Like '*|42|*'".
        SQLText = "[StaticLists] Like '*|" & modDBUtils.SQLFixup(Me.ListID) & "|*'"
    End Sub

    Private Sub SetDefaultDalrizaListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        ' Like the custom-list defaults, but not editable or deletable, typed as a system list,
        ' and without the default sort rule.
        IsQueryBased = False
        IsViewable = True
        BasedOn = "M"
        ListType = IOmniScansList.enuListType.nsSysList
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        SQLText = "[ScanId]=" & Me.msListID
    End Sub

    Private Sub SetDefaultStaticListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = True
        IsEditable = True
        IsDeletable = True
        ' Static lists are also query-based, which is why Evaluate tests IsStatic before
        ' IsQueryBased. Setting IsAlwaysAnalyzed after IsAnalyzed keeps the list analyzed.
        IsQueryBased = True
        IsViewable = False
        BasedOn = "U"
        ListType = IOmniScansList.enuListType.nsStatList
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        SQLText = "[StaticLists] Like '*|" & modDBUtils.SQLFixup(Me.ListID) & "|*'"
    End Sub

    Private Sub SetDefaultGroupListProperties()
        IsAnalyzed = False
        IsAlwaysAnalyzed = False
        IsEditable = True
        IsDeletable = True
        IsQueryBased = False
        IsViewable = False
        BasedOn = "G"
        ListType = IOmniScansList.enuListType.nsCustomGroup
        Count = 0
        Description = Me.ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = Me.ListID
        SQLText = "[StaticLists] Like '*|" & modDBUtils.SQLFixup(Me.ListID) & "|*'"
    End Sub

    Public Shared Function ResolveSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol, ByVal bTranslate As Boolean) As Boolean
        ' tResolved is set to the reference symbol before the lookup, so a failed resolution still
        ' leaves it holding tRefSymbol.
        tResolved = tRefSymbol
        Dim zToResolve, zRef, zResolved As tSymbol

        zToResolve = tToResolve.ToOTSymbol
        zRef = tRefSymbol.ToOTSymbol

        If Not goDPMgr.ResolveSymbol(zToResolve, zRef, zResolved) Then Return False

        tResolved.FromOTSymbol(zResolved)
        If bTranslate Then
            ' With bTranslate, resolved index and mutual-fund symbols are passed through
            ' VendorSymbol; other types keep the resolved symbol.
            If tResolved.nType = enuSymbolType.nsSymIndex Or tResolved.nType = enuSymbolType.nsSymMutual Then
                tResolved.sSymbol = VendorSymbol(tResolved.sSymbol, tResolved.sSymbol, tResolved.sSymbol, tResolved.nType)
            End If
        End If

        Return True
    End Function

    Private Function ResolveSpecialSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol) As Boolean
        Dim nStatus As Boolean = True
        Dim tSpecialSymbol As TypeSymbol = tRefSymbol

        ' The name is trimmed and compared in upper case, so " $index" also matches. "$INDEX"
        ' picks an index by the reference symbol's exchange: "AMEX" gives "$XAX", the NASDAQ
        ' variants give "$COMPQ", "NYSE" gives "$NYA", and any other exchange fails. The sector,
        ' group and subgroup names take the matching field of the reference symbol.
        Select Case tToResolve.sSymbol.ToUpper.Trim
            Case "$INDEX"
                tSpecialSymbol.nType = enuSymbolType.nsSymIndex
                Select Case tRefSymbol.sExchange
                    Case "AMEX"
                        tSpecialSymbol.sSymbol = "$XAX"
                    Case "NASDAQ", "NASDAQ-BB", "NASDAQ-OTC"
                        tSpecialSymbol.sSymbol = "$COMPQ"
                    Case "NYSE"
                        tSpecialSymbol.sSymbol = "$NYA"
                    Case Else
                        nStatus = False
                End Select
            Case "$SECTOR"
                tSpecialSymbol.sSymbol = tRefSymbol.sSector
                tSpecialSymbol.nType = enuSymbolType.nsSymIndGroup
            Case "$GROUP"
                tSpecialSymbol.sSymbol = tRefSymbol.sGroup
                tSpecialSymbol.nType = enuSymbolType.nsSymIndGroup
            Case "$SUBGROUP"
                tSpecialSymbol.sSymbol = tRefSymbol.sSubGroup
                tSpecialSymbol.nType = enuSymbolType.nsSymIndGroup
            Case Else
                nStatus = False
        End Select

        ' tResolved is assigned only on success, so a failed call leaves the caller's value as it
        ' was.
        If nStatus Then
            tResolved = tSpecialSymbol
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True in every case, so the ListName setter accepts any non-empty name.
    ''' </summary>
    Private Function SetAttributeAtDatabase(ByVal sNewValue As String) As Boolean
        '   This method should be used to validate and set the attribute Name 
        '   at the OT database.
        Return True
    End Function

    Public Function IsQuoteBasedRule(ByVal oRule As CCriteriaRule) As Boolean
        Dim csFirstQuoteLikeVariable() As String 'generated from VBA Technical spreadsheet
        Dim sFieldUpcase As String

        ' Array.BinarySearch requires ascending order, and these names are listed in that order; a
        ' new name must go in its sorted position.
        csFirstQuoteLikeVariable = New String() {"CLOSE", "HIGH", "LOW", "OPEN", "VOLUME"}

        ' Only fundamental range rules on one of these quote fields count, with the field name
        ' compared in upper case. Such rules are then compiled and evaluated as technical
        ' formulas.
        If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly Then
            sFieldUpcase = oRule.FieldShortName.ToUpper
            Return Array.BinarySearch(csFirstQuoteLikeVariable, sFieldUpcase) >= 0
        End If
        Return False
    End Function

    Public Function BuildQuoteRuleFormula(ByVal oRule As CCriteriaRule) As String
        Dim adDataPoints() As Double
        Dim dUpperBound, dLowerBound As Double

        ' Percentage bounds are turned into actual values using the field's data points. Otherwise
        ' the rule's upper and lower values are converted to numbers directly.
        If oRule.IsUsingPercentage Then
            With goSymbolListManager
                .GetFieldDataPoints(adDataPoints, oRule.FieldShortName)
                dUpperBound = .GetDataPointValue(adDataPoints, oRule.UpperValue)
                dLowerBound = .GetDataPointValue(adDataPoints, oRule.LowerValue)
            End With
        Else
            dUpperBound = Convert.ToDouble(oRule.UpperValue)
            dLowerBound = Convert.ToDouble(oRule.LowerValue)
        End If

        ' For field CLOSE with bounds 10 and 20, the "both" case gives "CLOSE >= 10 And CLOSE <=
        ' 20". NumericToUS is applied to the bounds when they are written into the text.
        Select Case oRule.CriteriaRuleType
            Case enuCriteriaRuleType.enuFundamentalRangeBoth
                BuildQuoteRuleFormula = oRule.FieldShortName & " >= " & NumericToUS(dLowerBound) & " And " & oRule.FieldShortName & " <= " & NumericToUS(dUpperBound)
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                BuildQuoteRuleFormula = oRule.FieldShortName & " <= " & NumericToUS(dUpperBound)
            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                BuildQuoteRuleFormula = oRule.FieldShortName & " >= " & NumericToUS(dLowerBound)
            Case Else
                Throw New ApplicationException("Can't build a technical formula for other criteria than fundamental range.")
        End Select
    End Function

End Class
