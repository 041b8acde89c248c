' Implements a strategy block that filters the entry signals of the blocks connected below it.
' Each filter is a long and a short Boolean condition, stored as expression text in three linked
' tables (filters, parameters and conditions) and turned into VBA scripts wrapped in CVBAFilter
' objects. LoadSettings, or the deserialization constructor, fills the DataTables, and
' ApplySettings rebuilds mcolFilters from them. Analyze then runs every enabled filter over the
' bars and counts long and short passes per bar. It reduces those counts with the any, all or
' percent rule and removes child vote or track signals on bars that fail. Filters can be
' optimized, read from a higher timeframe or another symbol, and older stores are upgraded step by
' step on load.
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports NSHIDE = CALMEVIA.CIDE
Imports System.Data.OleDb

Imports PelviLix
Imports CALMEVIA
Imports CallaRo

''' <summary>
''' Serialized through GetObjectData and the protected constructor, which carry the three tables
''' plus a CIni holding the scalar settings. Dispose releases only the CVBAFilter objects held in
''' mcolFilters; the tables and settings stay in place.
''' </summary>
<Serializable()> Public Class CBlockFilter
    Inherits CallaRo.CStrategyBlockBase
    Implements ISerializable
    Implements IDisposable

    ''' <summary>
    ''' Number of optimization steps at or above which CheckIterations asks the user to confirm the
    ''' parameter range before going on.
    ''' </summary>
    Private Const ITERATION As Integer = 1000
    Private Const FLT_FLOOR As Single = -3.4028235E+38F

    ''' <summary>
    ''' Consensus rule that VoteFilters applies to the per-bar pass counts. It is persisted as the
    ''' integer FilterMethod setting, and ApplySettings defaults it to enuAny.
    ''' </summary>
    Private mnFilterMethod As enuFilterMethod
    ''' <summary>
    ''' Share of enabled filters, as a fraction, that must pass under enuPercent. The default from
    ''' ApplySettings is 0.6; with 5 filters that means at least 3 must pass.
    ''' </summary>
    Private mfFilterPct As Single
    ''' <summary>
    ''' Runtime view of the filters, keyed by filter name, holding TypeFilterInfo structures.
    ''' Because items are structures, an edited copy must be removed and re-added to store its
    ''' changes, as SetParameters and UpdateVBAFunctionName do. InitFilters rebuilds the whole
    ''' collection from mdtFilters.
    ''' </summary>
    Private mcolFilters As Collection
    ''' <summary>
    ''' One row per filter, with the columns Name (primary key), Enabled and Optimize, as created by
    ''' CreateFiltersTable.
    ''' </summary>
    Private mdtFilters As DataTable
    ''' <summary>
    ''' Parameter rows keyed by Name and ParameterName. They are the child rows of a filter row
    ''' through the Parameters relation.
    ''' </summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Condition rows keyed by Name and bLong, so each filter has at most one long and one short
    ''' expression row.
    ''' </summary>
    Private mdtConditions As DataTable
    ''' <summary>
    ''' DataSet that owns the Parameters and Conditions relations. GetChildRows on mdtFilters rows
    ''' works only after ConnectTables has built it around the current tables.
    ''' </summary>
    Private mdsData As DataSet

    ''' <summary>
    ''' Stops object given to the optimizer. ctlOptimizationMetrics.LoadSettings fills it, and
    ''' EditSettingsEx copies the reversing flag onto it after editing.
    ''' </summary>
    Private moStops As CBlockStops
    ''' <summary>
    ''' Optional symbol whose data the filters run on instead of the voted symbol. Empty means the
    ''' voted symbol, and Plot then draws for any symbol.
    ''' </summary>
    Private msSymbol As String
    ''' <summary>
    ''' Offset into mcolTimeframes relative to the vote period. 0 keeps the vote period, +1 takes
    ''' the next entry of the sorted list and -1 the previous one.
    ''' </summary>
    Private mnTimeframe As Integer

    ''' <summary>
    ''' Chooses between converting higher-timeframe filter results in one pass (RunFilters) and
    ''' per-bar aligned signal sets (RunFiltersDynamic). It also sets the non-strict flag passed to
    ''' the conversions.
    ''' </summary>
    Private mnHigherTimeframesMethod As enuHigherTimeframesMethod


#Region " Other Variables "
    ''' <summary>
    ''' Stop settings that ctlOptimizationMetrics loads and saves together with the reversing flag
    ''' and the optimize-by type. They are handed to the edit form and read back from it.
    ''' </summary>
    Private moStopNBar As CallaRo.CStopBase
    Private moStopNPP As CallaRo.CStopBase
    Private mbReversingSignals As Boolean
    ''' <summary>
    ''' Calculation type used as the optimization objective by OptimizeFilter. ApplySettings
    ''' defaults it to enuNPP.
    ''' </summary>
    Private mnOptimizeBy As CallaRo.enuCalculationType
    ''' <summary>
    ''' Path or database name that LoadSettings opened. NameRoot uses it in SaveScripts and
    ''' SaveCondition to build the script names.
    ''' </summary>
    Private msStrategyPath As String
    Private msStrategyDisplayName As String

    ''' <summary>
    ''' Per period and back-test end date, a per-filter list of the parameters used in each run.
    ''' GlobalOptimizationCollectData fills it, and RunGlobalOptimization receives it from Analyze.
    ''' </summary>
    Private mlistResults As SortedList(Of PelviLix.CPeriod, SortedList(Of DateTime, SortedList(Of String, SortedList)))
    ''' <summary>
    ''' Output of global optimization: parameter arrays by period, end date and filter name.
    ''' RunFilters reads it when global optimization is on and the current pass does not optimize.
    ''' </summary>
    Private mlistGlobalResults As SortedList(Of PelviLix.CPeriod, SortedList(Of DateTime, SortedList(Of String, Single())))
#End Region

    ''' <summary>
    ''' Uses the runtime type name as the block's unique ID; this ID prefixes every table name and
    ''' every script name root. The block stays dirty until settings are loaded or saved.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        msUniqueID = Me.GetType.ToString
        mbDirty = True
        ' Empty timeframe list ordered by the CPeriod comparer. SetTimeFrames replaces it before
        ' offsets such as mnTimeframe can be resolved.
        mcolTimeframes = New SortedList(New CPeriod, 5)
    End Sub

    ''' <summary>
    ''' Deserialization constructor: restores the three tables, rebuilds their relations, then
    ''' applies the scalar settings carried in the CIni. An empty strategy name is passed to
    ''' ApplySettings, so LoadFilterConditions records the condition text but writes no scripts and
    ''' creates no CVBAFilter objects.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()
        mdtFilters = CType(oData.GetValue("mdtFilters", GetType(DataTable)), DataTable)
        mdtParameters = CType(oData.GetValue("mdtParameters", GetType(DataTable)), DataTable)
        mdtConditions = CType(oData.GetValue("mdtConditions", GetType(DataTable)), DataTable)
        ' The relations must exist before ApplySettings, because InitFilters reads parameter and
        ' condition rows through GetChildRows.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Name", mdtParameters, "Name")
        CADOConnection.ConnectTables(mdsData, "Conditions", mdtFilters, "Name", mdtConditions, "Name")

        Dim oIni As CIni
        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)

        ApplySettings(oIni, "")
        ' The restored block is marked dirty, and the SettingsDate loaded by ApplySettings is
        ' replaced by the current time.
        mbDirty = True
        mdSettingsDate = Now()
    End Sub

    ''' <summary>
    ''' Writes the same keys that the deserialization constructor reads. The scalar settings travel
    ''' in a fresh CIni filled by SaveINISettings, so the two methods must agree on the key names.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As CIni
        oIni = New CIni
        oData.AddValue("mdtFilters", mdtFilters, GetType(DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
        oData.AddValue("mdtConditions", mdtConditions, GetType(DataTable))
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub


    Public Overrides Function Name() As String
        Return "Filter"
    End Function

    ''' <summary>
    ''' Builds a two-line caption. The first line is the enabled-filter count, or the name of the
    ''' single enabled filter; the second is the symbol followed by the timeframe offset. With three
    ''' enabled filters, no symbol and mnTimeframe = -1, it yields TL("%1 Filters", "3") and then
    ''' TL("Current %1", " -1").
    ''' </summary>
    Public Overrides Function Description() As String
        Const nMax As Integer = 1
        Dim nCount As Integer
        Dim oRow As DataRow
        Dim sDesc1 As String = Nothing
        Dim sDesc2 As String = Nothing

        ' Return immediately if there are no filters to talk about.
        Description = CallaRo.modLocalize.TL("%1 Filters", "0")
        If mdtFilters Is Nothing Then Exit Function

        For Each oRow In mdtFilters.Rows
            ' Accessing columns of a deleted row throws DeletedRowInaccessibleException, so
            ' deleted rows are skipped before reading Enabled.
            If Not (oRow.RowState = DataRowState.Deleted) Then
                If CType(oRow("Enabled"), Boolean) Then nCount += 1
            End If
        Next
        ' With nMax = 1, two or more enabled filters show a count and exactly one shows that
        ' filter's name. The second loop stops at the first enabled, non-deleted row.
        If nCount > nMax Then
            sDesc1 = CallaRo.modLocalize.TL("%1 Filters", nCount.ToString)
        ElseIf nCount = nMax Then
            For Each oRow In mdtFilters.Rows
                If Not (oRow.RowState = DataRowState.Deleted) Then
                    If CType(oRow("Enabled"), Boolean) Then
                        sDesc1 = CType(oRow("Name"), String)
                        Exit For
                    End If
                End If
            Next
        Else
            sDesc1 = Description
        End If

        If mnTimeframe <> 0 Then
            ' The comma separator is added only when a symbol precedes the timeframe text on the
            ' second line.
            If Len(msSymbol) > 0 Then sDesc2 = ", "
            ' The sign is written explicitly, so offsets +2 and -2 give different captions (" +2"
            ' and " -2").
            sDesc2 = sDesc2 & CallaRo.modLocalize.TL("Current %1", CStr(IIf(mnTimeframe > 0, " +", " -")) & Math.Abs(mnTimeframe).ToString)
        End If
        sDesc1 &= vbCrLf & msSymbol & sDesc2
        Description = sDesc1
    End Function

    Public Overrides Function LongDescription() As String
        LongDescription = "Performs entry signal filtering using indicators and operators"
    End Function

    ''' <summary>
    ''' The public symbol is always empty. The configured filter symbol is exposed only inside the
    ''' assembly, through SymbolEx.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    Friend ReadOnly Property SymbolEx() As String
        Get
            Return msSymbol
        End Get
    End Property

    ''' <summary>
    ''' Likewise, the public timeframe is always 0, and the configured offset is available only
    ''' through TimeframeEx.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Friend ReadOnly Property TimeframeEx As Integer
        Get
            Return mnTimeframe
        End Get
    End Property

    ''' <summary>
    ''' Capability flags of this block: a single connection, no tracks of its own, and it provides
    ''' both a vote and filters.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Overload with no open DAO database and no OLE DB connection, so the main overload opens the
    ''' strategy file path directly.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the strategy store, upgrades older layouts, makes sure the 06 tables exist with the
    ''' expected schema, loads them, and rebuilds the runtime filters and their scripts. The
    ''' connection is closed and disposed, and the CIni disposed, in the Finally block, even when
    ''' ValidateTables raises. mbDirty is cleared only when loading completes.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                      ByVal sProfilePath As String, _
                                      ByVal sResultsPath As String, _
                                      ByVal sStrategyPassWord As String, _
                                      ByVal oDB As dao.Database, _
                                      ByVal oADOConn As OleDbConnection)

        Dim sName As String
        Dim oIni As CIni
        Dim oConn As CADOConnection

        ' Both an open DAO database and an OLE DB connection are needed to reuse the caller's
        ' store; otherwise sStrategyPath names the file. Or evaluates both sides, so oDB.Name is
        ' read only in the Else branch, where oDB is known to be set.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            sName = sStrategyPath
        Else
            sName = oDB.Name
        End If
        msStrategyPath = sName
        msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(sName)
        goProcess.ProcessMajor = CallaRo.modLocalize.TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

        ' CIni bound to the strategy store, this block's unique ID and the password. Later steps
        ' read and write the version and settings through it.
        oIni = New CIni(sName, msUniqueID, sStrategyPassWord, oDB)

        If oDB Is Nothing Or oADOConn Is Nothing Then
            ' Jet OLE DB connection string for the strategy file. The password is passed to
            ' CADOConnection separately, not inside the string.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sName, sStrategyPassWord)
        Else
            oConn = New CADOConnection(oADOConn)
        End If
        Try
            ' CheckVersion runs before validation so that older table sets are converted into the
            ' 06 tables first. CreateAllTables afterwards covers stores that had no filter tables
            ' at all.
            If oConn.State = ConnectionState.Closed Then oConn.Open()
            'Create tables is they do not exist
            CheckVersion(oIni, oConn, sName)
            CreateAllTables(oConn, oIni)

            ' NEW 1.1.33 validate that tables have correct design: expected fields types
            ValidateTables(oConn)
            ' ValidateTables raises on any schema mismatch, so LoadFilters only reads tables with
            ' the expected columns and keys.
            LoadFilters(oConn)

            ' Passing the strategy name lets LoadFilterConditions write the scripts under this
            ' file's name root and create the CVBAFilter objects.
            ApplySettings(oIni, IO.Path.GetFileNameWithoutExtension(sName))
            ' A missing SettingsDate comes back as the ApplySettings default. It is replaced by
            ' the current time and stored, so later loads see the same stamp.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now()
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If
        Finally
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
            oIni.Dispose()
        End Try

        ' Freshly loaded settings match the store, so nothing is pending to save.
        mbDirty = False
    End Sub

    ''' <summary>
    ''' Writes the tables and the scalar settings to sPath. With bReSave the 06 tables are created
    ''' if missing and each table goes through CADOConnection.CopyAdd before the update; SetBlocks
    ''' uses this right after DeleteSettings. Otherwise only pending row changes are written, and
    ''' the settings are re-applied under the new file's name.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As CIni

        oIni = New CIni(sPath, msUniqueID)
        Dim oConn As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        goProcess.ProcessMajor = CallaRo.modLocalize.TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        ' Only a dirty block gets a new SettingsDate. That date is passed to NeedToOptimize in
        ' RunFilters and to the compiler.
        If mbDirty Then
            mdSettingsDate = Now()
        End If

        If bReSave Then
            ' Always create tables if they don't exist
            oConn.Open()
            ' Tables are made sure to exist, and the connection is closed again before the Update
            ' calls.
            CreateAllTables(oConn, oIni)
            oConn.Close()
            Dim sSQL As String

            sSQL = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtFilters), sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtParameters), sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtConditions), sSQL)

            SaveINISettings(oIni)

        Else
            Dim sSQL As String

            sSQL = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
            oConn.Update(mdtFilters, sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
            oConn.Update(mdtParameters, sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
            oConn.Update(mdtConditions, sSQL)

            SaveINISettings(oIni)
            ' Re-applying rebuilds mcolFilters from the saved tables and regenerates the scripts
            ' under the name root of the file just written.
            ApplySettings(oIni, IO.Path.GetFileNameWithoutExtension(sPath))
        End If

        mbDirty = False
        oIni.Dispose()
        oConn.Dispose()
    End Sub

    ''' <summary>
    ''' The add-block delegate is not forwarded, and no parameter delegate is passed, so the form
    ''' gets no parameter callback.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Edits copies of the three tables in a modal form. Only on OK are the copies adopted and the
    ''' scalar values read back. Dirtiness is judged first by comparing CIni snapshots taken before
    ''' and after editing, then by pending changes in each copied table and in the dataset.
    ''' mcolFilters is rebuilt later, by ApplySettings, for example in SaveSettings.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                                             ByVal sPath As String, _
                                             ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                             ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim delAddOneParam As DelegateAddStrategyFinderParameter = Nothing
        Dim fEditSet As frmBlockFilter
        Dim dtFilters As DataTable
        Dim dtConditions As DataTable
        Dim dtParams As DataTable
        Dim dsData As DataSet
        Dim oChangesIni As CIni
        Dim oChangesIniNow As CIni

        ' Make copies of members.
        fEditSet = New frmBlockFilter
        ' The copies keep Cancel from touching the live tables. DataTable.Copy keeps row states,
        ' so GetChanges later sees both the edits made in the form and earlier unsaved changes.
        dtFilters = mdtFilters.Copy
        dtParams = mdtParameters.Copy
        dtConditions = mdtConditions.Copy
        oChangesIni = New CIni
        oChangesIniNow = New CIni
        Dim sSymbol As String = msSymbol
        mdelAddParam = delAddParam

        ' Allow the form to notify of changes to VBA functions' names after having been opened.
        AddHandler fEditSet.UpdateVBAFunctionName, AddressOf UpdateVBAFunctionName

        ' Provide form with read-only status so it doesn't update screen controls.
        fEditSet.BlockReadOnly = Me.BlockReadOnly

        ' Prepare VBA-friendly dataset for form to edit.
        dsData = CADOConnection.ConnectTables("Parameters", dtFilters, "Name", dtParams, "Name")
        CADOConnection.ConnectTables(dsData, "Conditions", dtFilters, "Name", dtConditions, "Name")
        ' Snapshot of the scalar settings before editing, compared against oChangesIniNow after
        ' OK.
        SaveINISettings(oChangesIni)

        ' New 2.3: Allow adding of parameters when creating new sysorg.
        ' Wrap known delegate with one that includes fields automatically added for every parameter.
        If mdelAddParam IsNot Nothing Then
            ' The form gets a parameter delegate only when the caller supplied one; otherwise
            ' Nothing is passed to Initialize.
            delAddOneParam = AddressOf MyBase.AddStrategyFinderParameters
        End If
        fEditSet.Initialize(sPath, msUniqueID, dtFilters, dtParams, dtConditions, mnFilterMethod, _
        mfFilterPct, sSymbol, mnTimeframe, mnHigherTimeframesMethod, moStopNBar, moStopNPP, _
        mbReversingSignals, mnOptimizeBy, NameRoot(sPath), delAddOneParam)

        EditSettingsEx = (fEditSet.ShowDialog() = DialogResult.OK)

        If EditSettingsEx Then
            ' GetValues writes straight into the members, so the block's scalar settings change
            ' only when the dialog returns OK.
            fEditSet.GetValues(mnFilterMethod, mfFilterPct, msSymbol, mnTimeframe, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, mnHigherTimeframesMethod)
            moStops.ReversingSignals = mbReversingSignals
            ' Each check runs only while no change has been found, so the later GetChanges calls
            ' are skipped once the block is dirty.
            If Not mbDirty Then
                SaveINISettings(oChangesIniNow)
                mbDirty = (oChangesIni.CompareTo(oChangesIniNow) <> 0)
            End If
            If Not mbDirty Then mbDirty = (dtFilters.GetChanges IsNot Nothing)
            If Not mbDirty Then mbDirty = (dtParams.GetChanges IsNot Nothing)
            If Not mbDirty Then mbDirty = (dtConditions.GetChanges IsNot Nothing)
            If Not mbDirty Then mbDirty = (dsData.GetChanges IsNot Nothing)

            ' The edited copies replace the live tables. The relations now live in dsData, which
            ' is adopted with them.
            mdtFilters = dtFilters
            mdtParameters = dtParams
            mdtConditions = dtConditions
            mdsData = dsData

            ' When the form compiled scripts, the settings date is moved forward even if nothing
            ' else changed.
            If fEditSet.Compiled Then
                mdSettingsDate = Now
            End If
        End If
        fEditSet.Dispose()
    End Function

    ''' <summary>
    ''' Drops the 06 tables and any table named by the bare unique ID, each only if it exists. It
    ''' then deletes this block's scripts for the strategy named by sPath.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oConn As CADOConnection

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oConn.Open()

        If oConn.TableExists(msUniqueID & "_Filters06") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Filters06]")
        End If

        If oConn.TableExists(msUniqueID & "_Parameters06") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters06]")
        End If

        If oConn.TableExists(msUniqueID & "_Conditions06") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Conditions06]")
        End If

        If oConn.TableExists(msUniqueID) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        End If

        oConn.Close()
        oConn.Dispose()
        Dim sStrategy As String = IO.Path.GetFileNameWithoutExtension(sPath)
        ' Nothing is passed where SaveScripts passes the set of script names to keep.
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, NameRoot(sPath), Nothing)
    End Sub

    ''' <summary>
    ''' Drops the pre-06 tables. ConvertFrom2005R2ETo2006R1 calls it only after the converted
    ''' scripts compiled without error.
    ''' </summary>
    Private Sub DeleteTables05(ByVal oConn As CADOConnection)
        If oConn.TableExists(msUniqueID & "_Filters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Filters]")
        End If

        If oConn.TableExists(msUniqueID & "_Parameters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
        End If

        If oConn.TableExists(msUniqueID & "_Conditions") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Conditions]")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the sorted timeframe list that timeframe offsets are resolved against. Entries are
    ''' ordered by the CPeriod comparer, so an index is a rank. A duplicate period makes
    ''' SortedList.Add throw ArgumentException.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As CallaRo.enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod
        Dim nPerCompCount As Integer

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For nPerCompCount = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPerCompCount), CallaRo.enuPeriodicity), CType(anCompression.GetValue(nPerCompCount), Short))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next nPerCompCount
    End Sub

    ''' <summary>
    ''' Adds one entry per filter: a SortedList with the Enabled and Optimize types and, per
    ''' parameter name, a nested SortedList of field types. SetParameters expects values in this
    ''' same shape. A filter name already present in colList makes SortedList.Add throw.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim oFilterInfo As TypeFilterInfo
        Dim colThisFilter As SortedList
        Dim colParams As SortedList
        Dim nParam As Integer

        ' Returns a list of parameter names and their type in ALL filters.
        ' The filter path method names are returned as the top level.
        For Each oFilterInfo In mcolFilters
            colThisFilter = New SortedList
            colThisFilter.Add("Enabled", CallaRo.enuFieldType.enuBoolean)
            colThisFilter.Add("Optimize", CallaRo.enuFieldType.enuBoolean)
            For nParam = 0 To oFilterInfo.nNumParameter - 1
                colParams = New SortedList
                colParams.Add("Default", CallaRo.enuFieldType.enuSingle)
                colParams.Add("Min", CallaRo.enuFieldType.enuSingle)
                colParams.Add("Max", CallaRo.enuFieldType.enuSingle)
                colParams.Add("Increment", CallaRo.enuFieldType.enuSingle)
                colParams.Add("Optimized", CallaRo.enuFieldType.enuBoolean)
                colThisFilter.Add(oFilterInfo.asParamNames(nParam), colParams)
            Next nParam

            colList.Add(oFilterInfo.sName, colThisFilter)
        Next oFilterInfo

    End Sub

    ''' <summary>
    ''' Writes values back into both the runtime TypeFilterInfo and the matching DataTable rows.
    ''' Keys of colList must name filters in mcolFilters. Nested values are matched by name against
    ''' asParamNames, and the child row at the same index is updated. Child row nRow is therefore
    ''' taken to be parameter nRow.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim oFilterInfo As TypeFilterInfo
        Dim sPathName As String
        Dim colThisFilter As SortedList
        Dim colParams As SortedList
        Dim nFilter As Integer
        Dim nRow As Integer
        Dim nParam As Integer
        Dim nNumParams As Integer
        Dim aoFilterParams() As DataRow = Nothing
        For nFilter = 0 To colList.Count - 1
            sPathName = CStr(colList.GetKey(nFilter))
            ' Collection.Item throws for a missing key, so every key in colList must name an
            ' existing filter.
            oFilterInfo = DirectCast(mcolFilters.Item(sPathName), TypeFilterInfo)
            colThisFilter = CType(colList.Item(sPathName), SortedList)

            For nParam = 0 To colThisFilter.Count - 1
                ' These checks do not depend on nParam, so every pass of the loop sets the same
                ' Enabled and Optimize values again.
                If colThisFilter.Contains("Enabled") Then
                    oFilterInfo.bEnabled = CBool(colThisFilter.Item("Enabled"))
                    For nRow = 0 To mdtFilters.Rows.Count - 1
                        If CStr(mdtFilters.Rows(nRow).Item("Name")) = sPathName Then
                            mdtFilters.Rows(nRow).Item("Enabled") = oFilterInfo.bEnabled
                        End If
                    Next nRow
                End If

                If colThisFilter.Contains("Optimize") Then
                    oFilterInfo.bOptimize = CBool(colThisFilter.Item("Optimize"))
                    For nRow = 0 To mdtFilters.Rows.Count - 1
                        If CStr(mdtFilters.Rows(nRow).Item("Name")) = sPathName Then
                            mdtFilters.Rows(nRow).Item("Optimize") = oFilterInfo.bOptimize
                        End If
                    Next nRow
                End If

                nNumParams = oFilterInfo.nNumParameter
                ' Only entries whose value is a nested SortedList describe parameters; the Boolean
                ' Enabled and Optimize entries fall through.
                If TypeOf colThisFilter.GetByIndex(nParam) Is SortedList Then
                    colParams = CType(colThisFilter.GetByIndex(nParam), SortedList)
                    For nRow = 0 To mdtFilters.Rows.Count - 1
                        If CStr(mdtFilters.Rows(nRow).Item("Name")) = sPathName Then
                            ' When several filter rows share the name, the child rows of the last
                            ' match are used.
                            aoFilterParams = mdtFilters.Rows(nRow).GetChildRows("Parameters")
                        End If
                    Next nRow
                    If aoFilterParams IsNot Nothing Then
                        If aoFilterParams.Length > 0 Then
                            ' Set parameter values.
                            For nRow = 0 To nNumParams - 1
                                If oFilterInfo.asParamNames(nRow) = CStr(colThisFilter.GetKey(nParam)) Then
                                    If colParams.Contains("Default") Then
                                        oFilterInfo.afDefParam(nRow) = CSng(colParams.Item("Default"))
                                        aoFilterParams(nRow).Item("DefaultValue") = oFilterInfo.afDefParam(nRow)
                                    End If

                                    If colParams.Contains("Min") Then
                                        oFilterInfo.afMinParam(nRow) = CSng(colParams.Item("Min"))
                                        aoFilterParams(nRow).Item("MinValue") = oFilterInfo.afMinParam(nRow)
                                    End If

                                    If colParams.Contains("Max") Then
                                        oFilterInfo.afMaxParam(nRow) = CSng(colParams.Item("Max"))
                                        aoFilterParams(nRow).Item("MaxValue") = oFilterInfo.afMaxParam(nRow)
                                    End If

                                    If colParams.Contains("Increment") Then
                                        oFilterInfo.afIncParam(nRow) = CSng(colParams.Item("Increment"))
                                        aoFilterParams(nRow).Item("Increment") = oFilterInfo.afIncParam(nRow)
                                    End If

                                    If colParams.Contains("Optimized") Then
                                        oFilterInfo.abOptimize(nRow) = CBool(colParams.Item("Optimized"))
                                        aoFilterParams(nRow).Item("Optimize") = oFilterInfo.abOptimize(nRow)
                                    End If
                                End If
                            Next nRow
                        End If
                    End If

                End If
            Next nParam

            ' TypeFilterInfo is a structure held by copy, so the edited copy must replace the
            ' collection item to take effect.
            mcolFilters.Remove(oFilterInfo.sName)
            mcolFilters.Add(oFilterInfo, oFilterInfo.sName)
        Next nFilter

        mdSettingsDate = Now      ' Force recompile.
    End Sub

    ''' <summary>
    ''' Loads the filter tables of another block, chosen by strategy and unique ID, into this block;
    ''' the indexed entry comes from the base arrays or the explicit arrays. msUniqueID is switched
    ''' to the source ID only for LoadFilters and for building the CIni, then restored. Saving
    ''' therefore writes under this block's own ID. This block's existing scripts are deleted first.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
                                   ByVal asBaseUniqueID() As String, _
                                   ByVal asStrategy() As String, _
                                   ByVal asUniqueID() As String, _
                                   ByVal nIndex As Integer, _
                                   ByVal bSaveSettings As Boolean)

        Dim oConn As CADOConnection
        Dim sStrategy As String
        Dim sBlockID As String
        Dim sPath As String

        ' Without explicit strategy arrays, the source block lives in the base strategy.
        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sBlockID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sBlockID = asUniqueID(nIndex)
        End If

        ' Source strategy file in the Strategies folder under the user application path.
        sPath = modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"
        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")

        Dim sSavedID As String = msUniqueID
        CStrategyManager.DeleteScriptsOfThisBlock(sBaseStrategy, NSHIDE.ScriptNameFix(NameRoot(sBaseStrategy)), Nothing)

        msUniqueID = sBlockID
        LoadFilters(oConn)

        oConn.Close()
        oConn.Dispose()

        ' The CIni is built while msUniqueID still holds the source ID, so the scalar settings are
        ' read from the source block.
        Dim oIni As CIni = New CIni(sPath, msUniqueID, "", Nothing)

        msUniqueID = sSavedID
        ' ApplySettings runs with the restored ID and the base strategy name, so the scripts are
        ' generated under this block's own name root.
        ApplySettings(oIni, sBaseStrategy)
        oIni.Dispose()

        If bSaveSettings Then
            sPath = modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            ' Drops this block's tables in the base file, then re-saves with bReSave so every
            ' loaded row is written into fresh tables.
            DeleteSettings(sPath)
            SaveSettings(sPath, True)
        End If
    End Sub


    ''' <summary>
    ''' Draws a filter only for custom plots, and only when the data symbol matches the filter
    ''' symbol if one is set. sName matches a filter either exactly or when it contains the filter
    ''' name wrapped in underscores, as the names built from NameRoot do.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, _
                              ByVal sName As String, _
                              ByVal oDP As CallaRo.CNSDPBase, _
                              ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, _
                              ByVal nNumRec As Integer, _
                              ByVal oSymbol As CallaRo.LandeBex, _
                              ByVal oResult As CallaRo.CVotingResultBase, _
                              ByVal oSignals As CallaRo.CVotingSignalsBase, _
                              ByVal oPlot As CallaRo.CSystemPlotExBase, _
                              ByVal oDisplaySettings As CallaRo.INSDisplaySettings, _
                              ByRef tSettings As CallaRo.TypeAnalyzeSettings)

        Dim oFilter As TypeFilterInfo
        Dim bPlot As Boolean

        If oPlot.PlotType <> enuPlotType.enuCustom Then Exit Sub
        ' And evaluates both sides; with msSymbol empty, the whole test is False whatever the data
        ' symbol is.
        If msSymbol.Length > 0 And oDP.Symbol <> msSymbol Then Exit Sub

        For Each oFilter In mcolFilters
            If oFilter.sName = sName OrElse _
              InStr(sName, "_" & oFilter.sName & "_") > 0 Then
                bPlot = True
                Exit For
            End If
        Next oFilter

        ' oFilter still holds the matched structure here, because the loop left through Exit For.
        If bPlot Then
            PlotFilter(oFilter, oDP, oPlot)
        End If
    End Sub

    ''' <summary>
    ''' Attaches a plottable object for the long script, or for the short one when no long label was
    ''' built, to oPlot. It builds a label and then lets each VBA function plot on the same data.
    ''' With both sides, filter F gets the label F(long params, short params), and the short branch
    ''' adds the closing parenthesis. With only a long side, the Else at the end closes it.
    ''' </summary>
    Private Sub PlotFilter(ByVal tFilterInfo As TypeFilterInfo, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oPlot As CallaRo.CSystemPlotExBase)

        Dim sLabel As String = Nothing
        Dim sProgID As String
        Dim oPlottable As CallaRo.CPlottableBase

        ' Long side VBA Boolean function.
        If tFilterInfo.oLongVBAFunc IsNot Nothing Then
            sProgID = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sLongPath)
            oPlottable = CVotingEngineLib.CreatePlottableObject(tFilterInfo.sLongPath, sProgID)
            oPlot.SetChild(oPlottable)
            oPlot.ProgID = sProgID
            oPlottable.ArrParameterValue = tFilterInfo.oLongVBAFunc.ArrParameterValue
            oPlottable.RightClickGraph = True

            ' Records the long path, or the short path when no long path exists, under its
            ' VBAFilter alias in gcolAllfiltersPath.
            UpdateFilterPathCollection(tFilterInfo, True)
            sLabel = tFilterInfo.sName & "(" & Parameters2String(tFilterInfo.oLongVBAFunc)
        End If

        ' Short side VBA Boolean function.
        If tFilterInfo.oShortVBAFunc IsNot Nothing Then
            ' The short script gets its own child plottable only when the plot is unnamed or no
            ' long label was built. Otherwise its parameters are appended to the long label.
            If oPlot.Name Is Nothing OrElse sLabel Is Nothing Then
                sProgID = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sShortPath)
                oPlottable = CVotingEngineLib.CreatePlottableObject(tFilterInfo.sShortPath, sProgID)
                oPlot.SetChild(oPlottable)
                oPlot.ProgID = sProgID
                oPlottable.ArrParameterValue = tFilterInfo.oShortVBAFunc.ArrParameterValue

                UpdateFilterPathCollection(tFilterInfo, True)
                sLabel = tFilterInfo.sName & "(" & Parameters2String(tFilterInfo.oShortVBAFunc) & ")"
            Else
                sLabel &= ", " & Parameters2String(tFilterInfo.oShortVBAFunc) & ")"
            End If
        Else
            sLabel &= ")"
        End If
        oPlot.Name = sLabel

        If tFilterInfo.oLongVBAFunc IsNot Nothing Then
            tFilterInfo.oLongVBAFunc.Plot(oDP, Nothing, oPlot, Nothing, Nothing)
        End If

        If tFilterInfo.oShortVBAFunc IsNot Nothing Then
            tFilterInfo.oShortVBAFunc.Plot(oDP, Nothing, oPlot, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Left click with no modifier calls DoAssistant. Left click with shift = 1 opens the vote
    ''' probe for record lRec. Other combinations do nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CallaRo.CNSDPBase, ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub

    ''' <summary>
    ''' Returns the parameters that the filter named sName uses. When the filter optimizes and has
    ''' parameters, these are the stored results for the period and back-test end date; otherwise
    ''' they are the defaults. bValidParams is False when no filter matches or the chosen array is
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, _
                                                              ByVal sName As String, _
                                                              ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                                              ByVal nCompression As Short, _
                                                              ByVal oResults As CallaRo.CVotingResultBase, _
                                                              ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                                              ByVal bSystem As Boolean, _
                                                              ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                                                              ByRef bValidParams As Boolean) As Single()


        Dim oFilter As TypeFilterInfo
        Dim afParams() As Single = Nothing

        For Each oFilter In mcolFilters
            If oFilter.sName = sName Then
                If oFilter.nNumParameter > 0 And oFilter.bOptimize Then
                    ' If LoadResult finds no stored result, the defaults are used instead.
                    If Not CStrategyBlockUtils.LoadResult(oResults, nPeriodicity, nCompression, tSettings.dBTEndDate, _
                                                          "Filters", oFilter.sName, tSettings, afParams) Then
                        afParams = oFilter.afDefParam
                    End If
                Else
                    afParams = oFilter.afDefParam
                End If

                bValidParams = True
                Exit For
            End If
        Next

        If afParams Is Nothing Then
            bValidParams = False
        End If

        Return afParams
    End Function

    ''' <summary>
    ''' Shows an assistant dialog listing the clicked filter's parameter values. The period is first
    ''' shifted by mnTimeframe, so results are read for the timeframe the filter actually ran on. It
    ''' exits silently when the shifted index falls outside mcolTimeframes.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, _
                            ByVal sUniqueID As String, _
                            ByVal oDP As CallaRo.CNSDPBase, _
                            ByVal oResult As CallaRo.CVotingResultBase, _
                            ByVal oSignals As CallaRo.CVotingSignalsBase, _
                            ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                            ByVal sName As String, _
                            ByVal nType As CallaRo.enuTrackType)
        Dim oFilter As TypeFilterInfo
        Dim frmAssist As FrmSystemAssistant
        Dim afParams() As Single = Nothing
        Dim sTrackName As String
        Dim sTitle As String
        Dim sDescr As String
        Dim nMaxNameLen As Integer
        Dim nCount As Integer

        If mnTimeframe <> 0 Then
            Dim oPeriod As CPeriod = New CPeriod(nPeriodicity, nCompression)
            Dim oNewPeriod As Integer

            ' IndexOfKey returns -1 for a period not in the list. With mnTimeframe = +1, an
            ' unknown period therefore maps to index 0.
            oNewPeriod = mcolTimeframes.IndexOfKey(oPeriod) + mnTimeframe
            If oNewPeriod < 0 Or oNewPeriod >= mcolTimeframes.Count Then
                Exit Sub
            End If

            nPeriodicity = CType(mcolTimeframes.GetByIndex(oNewPeriod), CPeriod).Periodicity
            nCompression = CType(mcolTimeframes.GetByIndex(oNewPeriod), CPeriod).Compression
        End If


        For Each oFilter In mcolFilters
            If oFilter.sName = sName Then
                sTrackName = sName
                If oFilter.nNumParameter > 0 Then
                    For nCount = 0 To oFilter.nNumParameter - 1
                        ' The longest parameter name sets the column width for the description
                        ' text.
                        If Len(oFilter.asParamNames(nCount)) > nMaxNameLen Then nMaxNameLen = Len(oFilter.asParamNames(nCount))
                    Next nCount

                    If oFilter.nNumParameter > 0 And oFilter.bOptimize Then
                        If Not CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, _
                                                              "Filters", oFilter.sName, tSettings, afParams) Then
                            afParams = oFilter.afDefParam
                        End If
                    Else
                        afParams = oFilter.afDefParam
                    End If

                    ' Each line is the name padded to the longest length plus 10, followed by its
                    ' value. With names Period and Level, for example, each name is padded to 16
                    ' characters.
                    sDescr = "Parameters:" & vbNewLine
                    For nCount = 0 To oFilter.nNumParameter - 1
                        sDescr = sDescr & oFilter.asParamNames(nCount).PadRight(nMaxNameLen + 10, " "c) &
                            CStr(afParams.GetValue(nCount)) & vbNewLine
                    Next nCount

                    sTitle = "Assistant for " & sName

                Else
                    sTitle = "Assistant for " & sName
                    sDescr = CallaRo.modLocalize.TL("This filter does not have any parameters.")
                End If

                frmAssist = New FrmSystemAssistant(sTitle, Nothing, sTrackName, "", "", sDescr, "", False, enuSystemClass.enuRegular)
                frmAssist.ShowDialog()
                frmAssist.Dispose()
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Per-period entry point. The global optimizer gets a chance to run first. Filters then run
    ''' either through per-bar aligned higher-timeframe signals (dynamic method with a positive
    ''' offset) or directly through RunFilters.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, _
    ByVal nPeriodicity As CallaRo.enuPeriodicity, _
    ByVal nCompression As Short, _
    ByVal lStartRec As Integer, _
    ByVal lNumRec As Integer, _
    ByVal bOptimize As Boolean, _
    ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
    ByVal oSymbol As CallaRo.LandeBex, _
    ByVal oResult As CallaRo.CVotingResultBase, _
    ByRef oSignals As CallaRo.CVotingSignalsBase, _
    ByRef anScoreLong() As Short, _
    ByRef anScoreShort() As Short)

        Dim oVotePeriod As CPeriod

        oVotePeriod = New CPeriod(nPeriodicity, nCompression)

        ' A False return from RunGlobalOptimization ends the analysis for this period, and the
        ' signals are left as they are.
        If Not COptimizator.RunGlobalOptimization(nPeriodicity, nCompression, tSettings, True, mcolFilters, mlistResults, mlistGlobalResults) Then
            Exit Sub
        End If

        ' Dynamic alignment applies only to higher timeframes; zero or negative offsets always go
        ' through RunFilters.
        If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuDynamic AndAlso mnTimeframe > 0 Then
            RunFiltersDynamic(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, oVotePeriod)
        Else
            RunFilters(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, oVotePeriod, _
            mnTimeframe, False)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when nothing here needs optimizing. An enabled, optimizable filter with at
    ''' least one optimizable parameter row returns False at once. Otherwise the strict method with
    ''' a positive offset still counts as optimizable; for example, enuStrict with mnTimeframe = 2
    ''' gives False.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim oRowFilter As DataRow
        Dim oRowParam As DataRow
        Dim sFilterName As String

        NoOptimization = False

        ' With no filters table yet, the result stays False, meaning the block is reported as
        ' optimizable.
        If mdtFilters Is Nothing Then Exit Function

        For Each oRowFilter In mdtFilters.Rows
            If Not (oRowFilter.RowState = DataRowState.Deleted) Then
                If CType(oRowFilter("Enabled"), Boolean) AndAlso CType(oRowFilter("Optimize"), Boolean) Then
                    sFilterName = CType(oRowFilter("Name"), String)
                    For Each oRowParam In mdtParameters.Rows
                        ' Parameter rows are matched to the filter by name with a case-sensitive
                        ' String.Compare.
                        If String.Compare(sFilterName, oRowParam("Name").ToString) = 0 Then
                            If CType(oRowParam("Optimize"), Boolean) Then
                                ' We have something to optimize.
                                Exit Function
                            End If
                        End If
                    Next
                End If
            End If
        Next

        If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuStrict Then
            NoOptimization = (mnTimeframe <= 0)
        Else
            NoOptimization = True
        End If
    End Function

    ''' <summary>
    ''' Regenerates the scripts of all enabled filters, then deletes every other script of this
    ''' block. The name root loses its first and last character before cleaning gcolAllfiltersPath,
    ''' because CleanPartCollection wraps the root in underscores itself. For example, a root _S_ID_
    ''' becomes S_ID.
    ''' </summary>
    Friend Function SaveScripts(ByVal sStrategy As String) As Boolean
        Dim oFilterInfo As TypeFilterInfo
        Dim colExceptFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim nCount As Integer

        Dim sRoot As String = NSHIDE.ScriptNameFix(NameRoot(msStrategyPath)).Trim
        CleanPartCollection(sRoot.Substring(1, sRoot.Length - 2))

        ' VB Collection indexes start at 1.
        For nCount = 1 To mcolFilters.Count
            oFilterInfo = CType(mcolFilters.Item(nCount), TypeFilterInfo)

            ' Only enabled filters are saved.
            If oFilterInfo.bEnabled Then
                SaveFilterConditions(oFilterInfo, colExceptFiles)
            End If
        Next nCount

        ' Scripts named in colExceptFiles are kept; every other script of this block in the
        ' strategy is removed.
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, NSHIDE.ScriptNameFix(NameRoot(msStrategyPath)), colExceptFiles)
        Return True
    End Function

    ''' <summary>
    ''' Writes the long and the short script of one filter, each only when its condition text is not
    ''' empty.
    ''' </summary>
    Private Sub SaveFilterConditions(ByVal tFilter As TypeFilterInfo, ByVal colExceptFiles As HashSet(Of String))

        If tFilter.sLongCondition <> String.Empty Then
            SaveCondition(True, tFilter.sLongCondition, tFilter.sName, tFilter.nNumParameter, _
                    tFilter.asParamNames, tFilter.afDefParam, colExceptFiles)

        End If

        If tFilter.sShortCondition <> String.Empty Then
            SaveCondition(False, tFilter.sShortCondition, tFilter.sName, tFilter.nNumParameter, _
                    tFilter.asParamNames, tFilter.afDefParam, colExceptFiles)
        End If

    End Sub

    ''' <summary>
    ''' The script name is the strategy name root, then the filter name, then _Long or _Short. A
    ''' condition that starts with an apostrophe is commented out: no file is written, and its name
    ''' is not added to colExceptFiles. SaveScripts then lets any older script with that name be
    ''' deleted.
    ''' </summary>
    Private Sub SaveCondition(ByVal bLong As Boolean, ByVal sScript As String, ByVal sFilterName As String, _
                              ByVal nNumParams As Integer, ByVal asNames() As String, ByVal afDefaultValues() As Single, ByVal colExceptFiles As HashSet(Of String))

        Dim sFullName As String = NameRoot(msStrategyPath) & sFilterName
        sFullName = NSHIDE.ScriptNameFix(sFullName).Trim
        Dim tParamsList() As FilterParameters
        Dim sParamsCode As String

        If bLong Then
            sFullName = sFullName & "_Long"
        Else
            sFullName = sFullName & "_Short"
        End If

        If sScript Is Nothing OrElse sScript.Length = 0 Then
            Exit Sub
        End If

        ' Parameters to add to the top of the code.
        tParamsList = LoadParamsNameWithDefaultValuesEx(nNumParams, asNames, afDefaultValues, False)
        ' #Param header lines, one per parameter with its default value. SaveScript places them
        ' ahead of the expression.
        sParamsCode = AddParametersIntoScript(tParamsList, sScript)

        If Not sScript.StartsWith("'") Then
            sFullName = SaveScript(sFullName, sScript, sParamsCode, enumVBAScriptType.enuFilter, IO.Path.GetFileNameWithoutExtension(msStrategyPath), True, bLong)
            ' The set ignores case, so names that differ only in case are stored once.
            If Not colExceptFiles.Contains(sFullName) Then colExceptFiles.Add(sFullName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the converted rows held in the member tables into the 06 tables, at the end of the
    ''' conversion.
    ''' </summary>
    Private Sub SaveAll05Into06(ByVal oConn As CADOConnection)
        Dim ssql As String

        ssql = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
        oConn.Update(mdtFilters, ssql)

        ssql = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
        oConn.Update(mdtParameters, ssql)

        ssql = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
        oConn.Update(mdtConditions, ssql)

    End Sub

    ''' <summary>
    ''' Maps an old filter type name to the call text that the 06 scripts use for the long and short
    ''' side. A name that is not an indicator stays as it is and gets its parameter list appended;
    ''' for example, type Foo with parameters Period and Level becomes Foo(Period, Level).
    ''' Indicators listed as ignored set bIgnore so the caller drops the filter. The parameter rows
    ''' may be rewritten on the way.
    ''' </summary>
    Private Sub GetScriptName(ByVal sFilterName As String, _
                              ByRef sLongName As String, _
                              ByRef sShortName As String, _
                              ByVal atParamNames() As CBlockFilter.FilterParameters, _
                              ByRef bIgnore As Boolean)
        Dim sClassName As String
        Dim bNoParam As Boolean
        Dim oIndi As CallaRo.CIndicatorBase

        Dim asParamNames() As String = Nothing
        Dim afParamValue() As Single = Nothing
        Dim anIndex() As Int32 = Nothing
        Dim oBuildingBlockHelper As CALMEVIA.CFormulaBuildingBlocksMgr = CALMEVIA.CFormulaBuildingBlocksMgr.GetInstance
        Dim asTypeName() As String = Nothing

        GetNameAndValueFromParameterStuct(atParamNames, asParamNames, afParamValue)
        bIgnore = False
        'Rename some names
        sFilterName = oBuildingBlockHelper.FindTheMissingFunctions(sFilterName)
        ' A type that names no indicator is called by its own name.
        sLongName = sFilterName
        sShortName = sFilterName

        ' Names not found among the indicators keep their own name and go straight to
        ' FormFullIndi.
        If gcolAllIndicators.Contains(sFilterName) Then  'A single Indicator  
            sClassName = CStr(gcolAllIndicators(sFilterName))
            If (oBuildingBlockHelper.IsIgnoreClassNames(sClassName)) Then
                bIgnore = True
                Exit Sub
            End If
            ' OK, so we have an indicator here.  Create a dummy object for the sake of getting name strings.
            oIndi = CVotingEngineLib.CreateIndicatorObject(sClassName)
            ' The parameter rows are rebuilt from the indicator's own definitions when the stored
            ' list is missing or its length differs from the indicator's parameter count.
            If (asParamNames Is Nothing AndAlso oIndi.NumParameters > 0) OrElse (asParamNames IsNot Nothing AndAlso oIndi.NumParameters <> asParamNames.Length) Then
                atParamNames = LoadParamStructFromIndiClass(oIndi, sFilterName)
                Update06ParameterTable(atParamNames, False)
                GetNameAndValueFromParameterStuct(atParamNames, asParamNames, afParamValue)
            End If
            'We have a change classname in the new version, We should change the old script names 
            sLongName = oBuildingBlockHelper.GetShortNameFromClassName(sClassName, True, bNoParam, asParamNames)
            sShortName = oBuildingBlockHelper.GetShortNameFromClassName(sClassName, False, bNoParam, asParamNames)

            ' An empty short name leads to a name chosen by an enumeration parameter's value. That
            ' parameter is then removed from both the table and the name list.
            If sLongName.Length = 0 Then
                If oBuildingBlockHelper.GetShortNameByEnum(sClassName, True, afParamValue, anIndex, sLongName) Then

                    UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, Nothing, True, True)
                    oBuildingBlockHelper.GetShortNameByEnum(sClassName, False, afParamValue, anIndex, sShortName)

                End If
            End If
            ' Last resort: the indicator's own ShortName. With no parameters, bNoParam is set and
            ' no parentheses are added.
            If sLongName.Length = 0 Then
                sLongName = oIndi.ShortName
                sShortName = sLongName
                If asParamNames Is Nothing OrElse asParamNames.Length = 0 Then
                    bNoParam = True
                End If
            End If

            ' Renamed parameters are written back, by index, to the table rows and to the name
            ' list.
            If oBuildingBlockHelper.ChangeParameterName(sClassName, asParamNames, anIndex, asTypeName) Then
                oBuildingBlockHelper.ChangeParameterName(sClassName, asParamNames, anIndex, asTypeName)
                UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, asTypeName, False)
            End If
            ' Enumeration-typed parameters are deleted from the table, while the name list keeps
            ' them.
            If oBuildingBlockHelper.HasEnumerationField(sClassName, afParamValue, asTypeName, anIndex) Then
                UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, asTypeName, True)
            End If
        End If

        ' When bNoParam is False, the parameter list is appended to both names, or "()" is added
        ' when there is no list.
        If Not bNoParam Then
            FormFullIndi(sLongName, sShortName, asParamNames)
        End If
    End Sub

    ''' <summary>
    ''' Renames a filter in its parameter rows and then in its filter row. Rows.Find looks the row
    ''' up through the primary key on Name.
    ''' </summary>
    Private Sub UpdateFilterName(ByVal sOldName As String, ByVal sNewName As String)
        Dim oRows() As DataRow

        oRows = mdtParameters.Select("Name ='" & SQLFixup(sOldName) & "'")
        For nCount As Integer = 0 To oRows.Length - 1
            oRows(nCount).Item("Name") = sNewName
        Next
        mdtFilters.Rows.Find(sOldName).Item("Name") = sNewName
    End Sub

    ''' <summary>
    ''' Replaces every parameter row of the filter named by the first struct with rows built from
    ''' atParams. atParams must hold at least one element, because its first item supplies the
    ''' filter name.
    ''' </summary>
    Private Sub Update06ParameterTable(ByVal atParams() As CBlockFilter.FilterParameters, ByVal bNeedFixName As Boolean)
        Dim oRows() As DataRow
        Dim oRow As DataRow
        Dim nCount As Integer
        oRows = mdtParameters.Select("Name ='" & SQLFixup(atParams(0).sFilterName) & "'")
        For nCount = 0 To oRows.Length - 1
            oRows(nCount).Delete()
        Next
        For nCount = 0 To atParams.Length - 1
            oRow = mdtParameters.NewRow
            Init06ParameterRowFromStruct(oRow, atParams(nCount), bNeedFixName)
            mdtParameters.Rows.Add(oRow)
        Next
    End Sub

    ''' <summary>
    ''' With bNeedFixName, the parameter name goes through ScriptNameFix before trimming, matching
    ''' the names written elsewhere during conversion.
    ''' </summary>
    Private Sub Init06ParameterRowFromStruct(ByRef oRow As DataRow, ByVal atParam As FilterParameters, ByVal bNeedFixName As Boolean)
        oRow.Item("Name") = atParam.sFilterName
        If bNeedFixName Then
            oRow.Item("ParameterName") = NSHIDE.ScriptNameFix(atParam.sName).Trim
        Else
            oRow.Item("ParameterName") = atParam.sName.Trim
        End If

        oRow.Item("Optimize") = atParam.bOptimize
        oRow.Item("MinValue") = atParam.fMin
        oRow.Item("MaxValue") = atParam.fMax
        oRow.Item("Increment") = atParam.fIncrement
        oRow.Item("DefaultValue") = atParam.fDefault
    End Sub

    ''' <summary>
    ''' Builds one struct per indicator parameter from its fixed, increment, max, min and optimize
    ''' settings. An indicator with no parameters gives an empty array.
    ''' </summary>
    Private Function LoadParamStructFromIndiClass(ByVal oIndi As CallaRo.CIndicatorBase, ByVal sFilterName As String) As CBlockFilter.FilterParameters()
        Dim atParams() As CBlockFilter.FilterParameters
        Dim nIndex As Integer

        ReDim atParams(oIndi.NumParameters - 1)
        For nIndex = 0 To atParams.Length - 1
            atParams(nIndex) = New CBlockFilter.FilterParameters(NSHIDE.ScriptNameFix(oIndi.ParameterName(nIndex)))
            atParams(nIndex).fDefault = oIndi.ParameterFixedValue(nIndex)
            atParams(nIndex).fIncrement = oIndi.ParameterIncrementValue(nIndex)
            atParams(nIndex).fMax = oIndi.ParameterMaxValue(nIndex)
            atParams(nIndex).fMin = oIndi.ParameterMinValue(nIndex)
            atParams(nIndex).sFilterName = sFilterName
            atParams(nIndex).bOptimize = oIndi.ParameterOptimized(nIndex)
        Next
        Return atParams
    End Function

    ''' <summary>
    ''' Splits structs into parallel name and default-value arrays. Nothing as input leaves both
    ''' outputs untouched.
    ''' </summary>
    Private Sub GetNameAndValueFromParameterStuct(ByVal atParams() As CBlockFilter.FilterParameters, _
                                                  ByRef asNames() As String, _
                                                  ByRef afValues() As Single)
        Dim nIndex As Integer
        If Not atParams Is Nothing Then
            ReDim asNames(atParams.Length - 1)
            ReDim afValues(atParams.Length - 1)
            For nIndex = 0 To atParams.Length - 1
                asNames(nIndex) = atParams(nIndex).sName
                afValues(nIndex) = atParams(nIndex).fDefault
            Next
        End If
    End Sub

    ''' <summary>
    ''' Passes bRemoveName = False, so the name list is renamed in place rather than shrunk,
    ''' whatever bRemove says about the table.
    ''' </summary>
    Private Sub UpdateAndRemoveThisParamter(ByVal sFilterName As String, _
                                ByRef asParamName() As String, _
                                ByVal anIndex() As Int32, _
                                ByVal asData() As String, _
                                ByVal bRemove As Boolean)
        UpdateAndRemoveThisParamter(sFilterName, asParamName, anIndex, asData, bRemove, False)
    End Sub


    ''' <summary>
    ''' For each index in anIndex, deletes or renames the matching parameter row, then either drops
    ''' the name from asParamName or overwrites it with asData. It stops at the first index whose
    ''' row is not found.
    ''' </summary>
    Private Sub UpdateAndRemoveThisParamter(ByVal sFilterName As String, _
                            ByRef asParamName() As String, _
                            ByVal anIndex() As Int32, _
                            ByVal asData() As String, _
                            ByVal bRemoveInTable As Boolean, _
                            ByVal bRemoveName As Boolean)
        Dim oRows() As DataRow
        Dim nCount, nCount2, nCount3 As Integer
        Dim asNewParam() As String

        For nCount = 0 To anIndex.Length - 1
            oRows = mdtParameters.Select("Name ='" & SQLFixup(sFilterName) &
            "' And ParameterName='" & SQLFixup(asParamName(anIndex(nCount))) & "'")
            If oRows Is Nothing OrElse oRows.Length = 0 Then
                Exit Sub
            Else
                If bRemoveInTable Then
                    oRows(0).Delete()
                Else
                    oRows(0).Item("ParameterName") = asData(nCount)
                End If
            End If


            ' The new array is shorter by anIndex.Length. For example, names {A, B, C} with index
            ' 1 give length 2: position 0 copies A, and position 1 skips to C, giving {A, C}.
            If bRemoveName Then

                ' Resize array.
                ReDim asNewParam(asParamName.Length - 1 - anIndex.Length)

                ' Copy over existing items.
                nCount3 = 0
                For nCount2 = 0 To asNewParam.Length - 1
                    If nCount2 <> anIndex(nCount) Then
                        asNewParam(nCount2) = asParamName(nCount3)
                        nCount3 = nCount3 + 1

                    Else
                        nCount3 = nCount3 + 1
                        asNewParam(nCount2) = asParamName(nCount3)
                    End If
                Next
                asParamName = asNewParam
            Else
                ' Renaming in place: asData holds the new names in the same order as anIndex.
                asParamName(anIndex(nCount)) = asData(nCount)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Appends the parameter list to both names. Example: "Period" and " Level " give "Name(Period,
    ''' Level)". With asNames Nothing, "()" is appended unless the name is a price or volume name.
    ''' </summary>
    Private Sub FormFullIndi(ByRef sLongName As String, ByRef sShortName As String, ByVal asNames() As String)
        Dim nCount As Integer
        Dim sParamNames As String = ""
        ' StrComp with Text ignores case, so the mixed case in this list does not affect the
        ' match.
        Dim asPriceVol() As String = {"close", "open", "High", "low", "Volume"}

        If asNames Is Nothing Then
            Dim bPriceVol As Boolean = False
            For nCount = 0 To asPriceVol.Length - 1
                If StrComp(sLongName, asPriceVol(nCount), CompareMethod.Text) = 0 Then
                    bPriceVol = True
                    Exit For
                End If
            Next
            If Not bPriceVol Then
                sLongName = sLongName & "()"
                sShortName = sShortName & "()"
            End If
        Else
            For nCount = 0 To asNames.Length - 1
                sParamNames = sParamNames & asNames(nCount).Trim & ", "
            Next
            ' Removes the trailing comma and space left by the loop.
            sParamNames = Left(sParamNames, sParamNames.Length - 2)
            sLongName = sLongName & "(" & sParamNames & ")"
            sShortName = sShortName & "(" & sParamNames & ")"
        End If


    End Sub

    ''' <summary>
    ''' Builds one VB expression per side from the old per-condition rows, joining conditions with
    ''' AndAlso. Each row compares operand 1 with operand 2; "Float" or "0" selects the stored
    ''' constant, and other labels go through FormOperand. For example, long rows Indicator &gt;
    ''' High Price and Indicator &gt; Float 20 with name Foo(Period) give Foo(Period) &gt; H AndAlso
    ''' Foo(Period) &gt; 20.
    ''' </summary>
    Private Sub FormConditions(ByVal sLongName As String, ByVal sShortName As String, ByVal oRows() As DataRow, ByRef sLong As String, ByRef sShort As String)
        Dim nCount As Integer
        Dim nNumBars As Integer
        Dim sOperator As String
        Dim sOperand2 As String
        Dim sOperand1 As String
        Dim nConditionNum As Integer
        Dim sIndiName As String

        sLong = Nothing
        sShort = Nothing

        If oRows Is Nothing OrElse oRows.Length = 0 Then
            Exit Sub
        End If

        For nCount = 0 To oRows.Length - 1
            ' Rows missing either operand label are skipped entirely.
            If CType(oRows(nCount).Item("Indicator"), String) IsNot Nothing AndAlso
            CType(oRows(nCount).Item("Indicator"), String).Length <> 0 AndAlso
            CType(oRows(nCount).Item("Value"), String) IsNot Nothing AndAlso
            CType(oRows(nCount).Item("Value"), String).Length <> 0 Then

                If CType(oRows(nCount).Item("bLong"), Boolean) Then
                    sIndiName = sLongName
                Else
                    sIndiName = sShortName
                End If

                If StrComp(CType(oRows(nCount).Item("Indicator"), String), "Float", CompareMethod.Text) = 0 OrElse _
                StrComp(CType(oRows(nCount).Item("Indicator"), String), "0", CompareMethod.Text) = 0 Then
                    sOperand1 = CStr(CType(oRows(nCount).Item("IndicatorFloat"), Single))
                Else
                    sOperand1 = FormOperand(CType(oRows(nCount).Item("Indicator"), String), sIndiName)
                End If
                sOperator = " " & CType(oRows(nCount).Item("Operator"), String) & " "
                nNumBars = CType(oRows(nCount).Item("NumBarsAgo"), Int32)
                If StrComp(CType(oRows(nCount).Item("Value"), String), "Float", CompareMethod.Text) = 0 OrElse _
                StrComp(CType(oRows(nCount).Item("Value"), String), "0", CompareMethod.Text) = 0 Then
                    sOperand2 = CStr(CType(oRows(nCount).Item("ValueFloat"), Single))
                Else
                    sOperand2 = FormOperand(CType(oRows(nCount).Item("Value"), String), sIndiName)
                    ' The bars-ago offset applies only to a named second operand, giving for
                    ' example C[1]. Constants never get an offset.
                    If nNumBars > 0 Then
                        sOperand2 = sOperand2 & "[" & CStr(nNumBars) & "]"
                    End If
                End If

                nConditionNum = CType(oRows(nCount).Item("ConditionNum"), Int32)

                If CType(oRows(nCount).Item("bLong"), Boolean) Then
                    ' A row with ConditionNum 0 restarts that side's expression, so it must come
                    ' before the other conditions of the same side.
                    If nConditionNum = 0 Then
                        sLong = sOperand1 & sOperator & sOperand2
                    Else
                        sLong = sLong & " AndAlso " & sOperand1 & sOperator & sOperand2
                    End If
                Else
                    If nConditionNum = 0 Then
                        sShort = sOperand1 & sOperator & sOperand2
                    Else
                        sShort = sShort & " AndAlso " & sOperand1 & sOperator & sOperand2
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns an operand label into script text. "Indicator" becomes the indicator call, the four
    ''' price labels and Volume become O, C, L, H and V, and any other label becomes an empty
    ''' string.
    ''' </summary>
    Private Function FormOperand(ByVal sValue As String, ByVal sIndiName As String) As String
        Dim bNeedPara As Boolean
        If sIndiName.IndexOf("(") <> -1 Then
            bNeedPara = True
        End If
        Select Case sValue
            Case "Indicator"
                Return sIndiName
            Case "Open Price"
                Return "O"
            Case "Close Price"
                Return "C"
            Case "Low Price"
                Return "L"
            Case "High Price"
                Return "H"
            Case "Volume"
                Return "V"
            Case Else
                Return ""
        End Select
    End Function


    ''' <summary>
    ''' Adds the converted expressions as condition rows keyed by filter name and side. With both
    ''' sides present, it recurses once for the short side, so two rows are added with the short row
    ''' added first. Nothing is added when both sides are Nothing.
    ''' </summary>
    Private Sub SaveRowIntoCondition06Table(ByVal sLong As String, ByVal sShort As String, ByVal sPrimaryKey As String)
        Dim oRow As DataRow

        If sLong Is Nothing AndAlso sShort Is Nothing Then
            Exit Sub
        End If

        oRow = mdtConditions.NewRow
        oRow.Item("Name") = sPrimaryKey

        If Not sLong Is Nothing AndAlso sShort Is Nothing Then
            AddItmesToConditionDataRow(oRow, sLong, True)
        ElseIf sLong Is Nothing AndAlso Not sShort Is Nothing Then
            AddItmesToConditionDataRow(oRow, sShort, False)
        Else
            AddItmesToConditionDataRow(oRow, sLong, True)
            SaveRowIntoCondition06Table(Nothing, sShort, sPrimaryKey)
        End If

        mdtConditions.Rows.Add(oRow)
    End Sub

    Private Sub AddItmesToConditionDataRow(ByRef oRow As DataRow, ByVal sExpression As String, ByVal bLong As Boolean)
        oRow.Item("bLong") = bLong
        oRow.Item("Expression") = sExpression
    End Sub

    ''' <summary>
    ''' Adds or removes this filter's script alias in gcolAllfiltersPath. The long path is
    ''' preferred, and the short path is used only when there is no long path. Adding an alias that
    ''' exists, or removing one that is missing, does nothing.
    ''' </summary>
    Private Sub UpdateFilterPathCollection(ByVal tFilterInfo As TypeFilterInfo, ByVal bAdd As Boolean)
        Dim sAliasName As String
        Dim bLongSide As Boolean

        If tFilterInfo.sLongPath IsNot Nothing Then
            sAliasName = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sLongPath)
            bLongSide = True
        Else
            sAliasName = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sShortPath)
            bLongSide = False
        End If

        If bAdd AndAlso Not gcolAllfiltersPath.ContainsKey(sAliasName) Then
            If bLongSide Then
                gcolAllfiltersPath.Add(sAliasName, tFilterInfo.sLongPath)
            Else
                gcolAllfiltersPath.Add(sAliasName, tFilterInfo.sShortPath)
            End If

        ElseIf Not bAdd AndAlso gcolAllfiltersPath.ContainsKey(sAliasName) Then
            gcolAllfiltersPath.Remove(sAliasName)
        End If

    End Sub

#Region " Private Methods "

    ''' <summary>
    ''' Creates whichever 06 tables are missing. Only a missing filters table marks the store as
    ''' new; it then stamps the newest layout version so that later conversion steps see no old
    ''' version. The return value reports that case.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni) As Boolean
        Dim bJustCreated As Boolean

        'Create tables is they do not exist
        If Not oConn.TableExists(msUniqueID & "_Filters06") Then
            CreateFiltersTable(oConn)
            ' I assume if the table doesn't exist then it has been just created.  Set the right 
            ' version so that it won't trigger an unnecessary conversion process.
            oIni.SaveData("General", "StrategyVersion", "2006 R1A")
            bJustCreated = True
        End If

        If Not oConn.TableExists(msUniqueID & "_Parameters06") Then
            CreateParametersTable(oConn)
        End If

        If Not oConn.TableExists(msUniqueID & "_Conditions06") Then
            CreateFilterConditionsTable(oConn)
        End If

        Return bJustCreated
    End Function

    ''' <summary>
    ''' Checks each 06 table's field types, primary key and field count, and raises when any check
    ''' fails, which stops LoadSettings before LoadFilters. And does not short-circuit, so every
    ''' check runs.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bValid As Boolean
        '1. validate Filters table: types and prim.keys
        bValid = oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Name", OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Enabled", OleDbType.Boolean, 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Optimize", OleDbType.Boolean, 0, True, False, Nothing) _
            And bValid = bValid _
            And oConn.PrimaryKeyCheck(msUniqueID & "_Filters06", "Name")
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Filters06", 3)

        '2. validate Parameters table: types and prim.keys
        bValid = bValid _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Name", OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "ParameterName", OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Optimize", OleDbType.Boolean, 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "MinValue", OleDbType.[Single], 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "MaxValue", OleDbType.[Single], 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Increment", OleDbType.[Single], 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "DefaultValue", OleDbType.[Single], 0, True, False, Nothing)
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & "_Parameters06", "Name", "ParameterName")
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Parameters06", 7)

        '3. validate Conditions table: types and prim.keys
        bValid = bValid _
            And oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "Name", OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "bLong", OleDbType.Boolean, 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "Expression", OleDbType.WChar, 0, True, False, Nothing) _
            And bValid = bValid _
            And oConn.PrimaryKeyCheck(msUniqueID & "_Conditions06", "Name", "bLong")
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Conditions06", 3)
        If Not bValid Then
            Err.Raise(-1, "CBlockFilter.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Must match ValidateTables: three fields, with Name as the primary key.
    ''' </summary>
    Private Sub CreateFiltersTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Create new tables.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Filters06] (" &
          "[Name]             TEXT(255) NOT NULL, " &
          "[Enabled]           BIT NOT NULL, " &
          "[Optimize]          BIT NOT NULL, " &
          "Primary Key ([Name]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub


    ''' <summary>
    ''' Seven fields keyed by filter name and parameter name, so a parameter name can occur only
    ''' once per filter.
    ''' </summary>
    Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Create new tables.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Parameters06] (" &
          "[Name]             TEXT(255) NOT NULL, " &
          "[ParameterName]     TEXT(255) NOT NULL, " &
          "[Optimize]          BIT NOT NULL, " &
          "[MinValue]          SINGLE NOT NULL, " &
          "[MaxValue]          SINGLE NOT NULL, " &
          "[Increment]         SINGLE NOT NULL, " &
          "[DefaultValue]      SINGLE NOT NULL, " &
          "Primary Key ([Name], [ParameterName]))"

        oConn.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Expression is a MEMO field so long conditions fit. The key on Name and bLong allows one long
    ''' and one short row per filter.
    ''' </summary>
    Private Sub CreateFilterConditionsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Create new tables.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Conditions06] (" &
          "[Name]             TEXT(255) NOT NULL, " &
          "[bLong]             BIT NOT NULL, " &
          "[Expression]        MEMO NOT NULL, " &
          "Primary Key ([Name], [bLong]))"

        oConn.ExecuteNonQuery(sSQL)

    End Sub


    ''' <summary>
    ''' Reads the pre-06 tables into the caller's variables and links them the same way LoadFilters
    ''' does. It is used only during conversion and leaves the member tables untouched.
    ''' </summary>
    Private Sub LoadFilters05(ByVal oConnection As CADOConnection, _
                              ByRef dtFilters As DataTable, _
                              ByRef dtConditions As DataTable, _
                              ByRef DtParams As DataTable, _
                              ByRef dsData As DataSet)
        Dim sSQL As String

        ' Get all TSL filters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Filters] " &
               "ORDER BY Name ASC"
        dtFilters = oConnection.GetDataTable(sSQL, msUniqueID & "_Filters")

        ' Get all TSL filter parameters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Parameters] " &
               "ORDER BY Name ASC, Parameter ASC"
        DtParams = oConnection.GetDataTable(sSQL, msUniqueID & "_Parameters")

        ' Get all user-specified filter indicator parameters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Conditions] " &
               "ORDER BY Name ASC, ConditionNum ASC"
        dtConditions = oConnection.GetDataTable(sSQL, msUniqueID & "_Conditions")

        ' Set up data relations for ADO connection.
        dsData = CADOConnection.ConnectTables("Parameters", dtFilters, "Name", DtParams, "Name")
        CADOConnection.ConnectTables(dsData, "Conditions", dtFilters, "Name", dtConditions, "Name")

    End Sub

    ''' <summary>
    ''' Replaces the member tables with this block's 06 tables and links parameters and conditions
    ''' to filters by Name. InitFilters and SetParameters rely on the relation names Parameters and
    ''' Conditions.
    ''' </summary>
    Private Sub LoadFilters(ByVal oConnection As CADOConnection)
        Dim sSQL As String

        ' Get all TSL filters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Filters06] " &
               "ORDER BY Name ASC"
        mdtFilters = oConnection.GetDataTable(sSQL, msUniqueID & "_Filters06")

        ' Get all TSL filter parameters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Parameters06] " &
               "ORDER BY Name ASC, ParameterName ASC"
        mdtParameters = oConnection.GetDataTable(sSQL, msUniqueID & "_Parameters06")

        ' Get all user-specified filter indicator parameters.
        sSQL = "SELECT * " &
               "FROM [" & msUniqueID & "_Conditions06] " &
               "ORDER BY Name ASC, bLong ASC"
        mdtConditions = oConnection.GetDataTable(sSQL, msUniqueID & "_Conditions06")

        ' Set up data relations for ADO connection.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Name", mdtParameters, "Name")
        CADOConnection.ConnectTables(mdsData, "Conditions", mdtFilters, "Name", mdtConditions, "Name")

    End Sub

    ''' <summary>
    ''' Rebuilds mcolFilters from the filter rows and their child rows, disposing the previous VBA
    ''' objects first. A duplicate filter name would make Collection.Add throw, which the Name
    ''' primary key rules out.
    ''' </summary>
    Private Sub InitFilters(ByVal sStrategy As String)
        Dim oFilterInfo As TypeFilterInfo
        Dim sName As String
        Dim nRow As Integer

        If mcolFilters IsNot Nothing Then ' Not the first call: release the previous VBA objects.
            CleanVBAObjs()
        End If

        mcolFilters = New Collection

        For nRow = 0 To mdtFilters.Rows.Count - 1
            sName = CStr(mdtFilters.Rows(nRow).Item("Name"))
            oFilterInfo = New TypeFilterInfo(sName)
            oFilterInfo.bEnabled = CBool(mdtFilters.Rows(nRow).Item("Enabled"))
            oFilterInfo.bOptimize = CBool(mdtFilters.Rows(nRow).Item("Optimize"))
            LoadFilterParameters(oFilterInfo, mdtFilters.Rows(nRow).GetChildRows("Parameters"))
            LoadFilterConditions(oFilterInfo, mdtFilters.Rows(nRow).GetChildRows("Conditions"), sStrategy)

            mcolFilters.Add(oFilterInfo, oFilterInfo.sName)
        Next nRow
    End Sub

    ''' <summary>
    ''' Disposes every filter's long and short CVBAFilter, leaving the structures in the collection.
    ''' </summary>
    Private Sub CleanVBAObjs()
        Dim oFilterInfo As TypeFilterInfo
        If mcolFilters Is Nothing Then Exit Sub

        For Each oFilterInfo In mcolFilters
            If Not oFilterInfo.oLongVBAFunc Is Nothing Then
                oFilterInfo.oLongVBAFunc.Dispose()
            End If
            If Not oFilterInfo.oShortVBAFunc Is Nothing Then
                oFilterInfo.oShortVBAFunc.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Single-filter form, used when a renamed filter replaces its old entry.
    ''' </summary>
    Private Sub CleanVBAObjs(ByRef oFilterInfo As TypeFilterInfo)
        If Not oFilterInfo.oLongVBAFunc Is Nothing Then
            oFilterInfo.oLongVBAFunc.Dispose()
        End If
        If Not oFilterInfo.oShortVBAFunc Is Nothing Then
            oFilterInfo.oShortVBAFunc.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Sizes every parameter array to the number of child rows and fills them in case-insensitive
    ''' ParameterName order. This fixes the index order that the #Param headers, the optimizer and
    ''' SetParameters use. With no rows, the arrays are empty and nNumParameter is 0.
    ''' </summary>
    Private Sub LoadFilterParameters(ByRef oFilterInfo As TypeFilterInfo, ByVal oRows() As DataRow)
        Dim nCount As Integer
        Dim nCount2 As Integer

        nCount = oRows.Length

        oFilterInfo.nNumParameter = nCount
        ReDim oFilterInfo.asParamNames(nCount - 1)
        ReDim oFilterInfo.abOptimize(nCount - 1)
        ReDim oFilterInfo.afDefParam(nCount - 1)
        ' afOptParam is only sized here; OptimizeFilter fills it.
        ReDim oFilterInfo.afOptParam(nCount - 1)
        ReDim oFilterInfo.afMinParam(nCount - 1)
        ReDim oFilterInfo.afMaxParam(nCount - 1)
        ReDim oFilterInfo.afIncParam(nCount - 1)

        ' Sort rows by parameter order.
        Array.Sort(oRows, New ParameterComparator)

        For nCount2 = 0 To nCount - 1
            oFilterInfo.asParamNames(nCount2) = CStr(oRows(nCount2).Item("ParameterName"))
            oFilterInfo.abOptimize(nCount2) = CBool(oRows(nCount2).Item("Optimize"))
            oFilterInfo.afDefParam(nCount2) = CSng(oRows(nCount2).Item("DefaultValue"))
            oFilterInfo.afMinParam(nCount2) = CSng(oRows(nCount2).Item("MinValue"))
            oFilterInfo.afMaxParam(nCount2) = CSng(oRows(nCount2).Item("MaxValue"))
            oFilterInfo.afIncParam(nCount2) = CSng(oRows(nCount2).Item("Increment"))
        Next nCount2

    End Sub

    ''' <summary>
    ''' Takes the long and short expressions from the condition rows. When a strategy name is given
    ''' and the text is not commented out with a leading apostrophe, it writes the script and wraps
    ''' it in a CVBAFilter. Script names come from the strategy name root plus the row's filter
    ''' name, then _Long or _Short. Without a strategy name, only the condition text is kept.
    ''' </summary>
    Private Sub LoadFilterConditions(ByRef oFilterInfo As TypeFilterInfo, ByVal oRows() As DataRow, ByVal sStrategy As String)
        Dim sNameRoot As String = NameRoot(sStrategy)
        Dim sShortName As String
        Dim sScript As String
        Dim sParamsCode As String
        Dim nCount As Integer

        If oRows Is Nothing OrElse oRows.Length = 0 Then
            Exit Sub
        End If

        sNameRoot = sNameRoot & CType(oRows(0).Item("Name"), String)
        sNameRoot = NSHIDE.ScriptNameFix(sNameRoot).Trim

        For nCount = 0 To oRows.Length - 1
            If CType(oRows(nCount).Item("bLong"), Boolean) Then
                oFilterInfo.sLongCondition = CStr(oRows(nCount).Item("Expression")).Trim
                sShortName = sNameRoot & "_Long"
                sScript = oFilterInfo.sLongCondition
                ' #Param header built from the filter's parameter names and defaults. SaveScript
                ' prepends it to the script.
                sParamsCode = AddParametersIntoScript(oFilterInfo, sScript)

                If sStrategy IsNot Nothing AndAlso sStrategy.Length <> 0 Then
                    If Not sScript.Trim.StartsWith("'") Then
                        oFilterInfo.sLongPath = SaveScript(sShortName, sScript, sParamsCode, enumVBAScriptType.enuFilter, sStrategy, False, True)
                        oFilterInfo.oLongVBAFunc = New CVBAFilter(oFilterInfo.sLongPath)
                    End If
                End If
            Else
                oFilterInfo.sShortCondition = CStr(oRows(nCount).Item("Expression")).Trim
                sShortName = sNameRoot & "_Short"
                sScript = oFilterInfo.sShortCondition
                sParamsCode = AddParametersIntoScript(oFilterInfo, sScript)

                If sStrategy IsNot Nothing AndAlso sStrategy.Length <> 0 Then
                    If Not sScript.Trim.StartsWith("'") Then
                        oFilterInfo.sShortPath = SaveScript(sShortName, sScript, sParamsCode, enumVBAScriptType.enuFilter, sStrategy, False, False)
                        oFilterInfo.oShortVBAFunc = New CVBAFilter(oFilterInfo.sShortPath)
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Writes every scalar setting that ApplySettings reads back, mostly in the General section.
    ''' The stop and metric settings are handled by ctlOptimizationMetrics.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
        oIni.SaveData("General", "FilterMethod", CType(mnFilterMethod, Integer))
        oIni.SaveData("General", "FilterPct", mfFilterPct)
        oIni.SaveData("General", "Symbol", msSymbol)
        oIni.SaveData("General", "TimeFrame", mnTimeframe)
        oIni.SaveData("General", "HigherTimeframesMethod", CType(mnHigherTimeframesMethod, Integer))
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Multi-parameter global training is offered only when there is something to optimize and the
    ''' profile turns global optimization on.
    ''' </summary>
    Public Overrides ReadOnly Property GloballyOptimizable As enuAITrain
        Get
            If NoOptimization() Then
                GloballyOptimizable = enuAITrain.enuNotAITrain
            ElseIf Not goProfileIni.LoadData("Time Periods", "GlobalOptimization", False) Then
                GloballyOptimizable = enuAITrain.enuNotAITrain
            Else
                GloballyOptimizable = enuAITrain.enuMultiParamSingle
            End If
        End Get
    End Property

    Friend ReadOnly Property HigherTimeframesMethod As enuHigherTimeframesMethod
        Get
            Return mnHigherTimeframesMethod
        End Get
    End Property

#End Region

#Region " ApplySettings "
    ''' <summary>
    ''' Rebuilds the filters from the current tables, then loads the scalar settings with their
    ''' defaults: any filter passes, 0.6, no symbol, the same timeframe and the dynamic method.
    ''' InitFilters runs first, so it depends only on the tables.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal sStrategy As String)

        InitFilters(sStrategy)

        mnFilterMethod = CType(oIni.LoadData("General", "FilterMethod", CType(enuFilterMethod.enuAny, Integer)), enuFilterMethod)
        mfFilterPct = oIni.LoadData("General", "FilterPct", 0.6F)
        msSymbol = oIni.LoadData("General", "Symbol", "")
        mnTimeframe = oIni.LoadData("General", "TimeFrame", 0)
        mnHigherTimeframesMethod = CType(oIni.LoadData("General", "HigherTimeframesMethod", CType(enuHigherTimeframesMethod.enuDynamic, Integer)), enuHigherTimeframesMethod)

        ' Fills moStops and the two stop objects, the reversing flag and the optimize-by type,
        ' with NPP passed as the default type.
        ctlOptimizationMetrics.LoadSettings(oIni, moStops, moStopNBar, moStopNPP, True, mbReversingSignals, True, mnOptimizeBy, enuCalculationType.enuNPP)

        ' This date is set by save mechanism and should NEVER be re-written by settings dialog.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub
#End Region

#Region " CreateAlignedTSLData "
    ''' <summary>
    ''' Resolves the timeframe nTimeframe steps away from the vote period. For every bar of oDP, it
    ''' builds an aligned signal set computed on that timeframe. It returns False when the offset
    ''' leaves mcolTimeframes, or when the target period is not time-based or is calculated.
    ''' Existing aligned signals are cleared first.
    ''' </summary>
    Private Function PrepareAlignedSignals( _
        ByVal nTimeframe As Integer, _
        ByVal oDP As CDP, _
        ByVal oPeriodVote As CPeriod, _
        ByVal oSignals As CallaRo.CVotingSignalsBase, _
        ByVal bOptimize As Boolean, _
        ByVal tSettings As TypeAnalyzeSettings, _
        ByVal oSymbol As LandeBex, _
        ByVal oResult As CVotingResultBase, _
        ByRef oHigherTimeframe As CPeriod) As Boolean

        Dim nStartRecDP As Integer
        Dim nNumRecDP As Integer
        Dim nCurIndex As Integer
        Dim oDPAlign As CallaRo.CNSDPBase
        Dim oSymbolAlign As CallaRo.LandeBex

        nStartRecDP = 0
        nNumRecDP = oDP.NumRec
        ' For example, a vote period at index 0 with offset 2 resolves to index 2. With three
        ' entries, offset 3 falls outside the list and the method returns False.
        nCurIndex = mcolTimeframes.IndexOfKey(oPeriodVote) + nTimeframe

        If nCurIndex < 0 _
        Or nCurIndex >= mcolTimeframes.Count Then
            Return False
        End If

        oHigherTimeframe = CType(mcolTimeframes.GetByIndex(nCurIndex), CPeriod)
        If Not oHigherTimeframe.TimeBased _
          OrElse oHigherTimeframe.Calculated Then
            Return False
        End If

        oDPAlign = oDP
        oSymbolAlign = oSymbol

        CType(oSignals, CVotingSignals).ClearAlignedSignals()
        ' CreateAlignedSignals returns at once when a higher-timeframe key already has signals, so
        ' the work is done once per aligned record.
        For nCurDate As Integer = nStartRecDP To nStartRecDP + nNumRecDP - 1
            CreateAlignedSignals(CType(oDPAlign, CDP), oSignals, oDPAlign.Date(nCurDate), oPeriodVote, oHigherTimeframe, _
            bOptimize, tSettings, oSymbolAlign, oResult)
        Next

        Return True
    End Function

    ''' <summary>
    ''' For one vote bar, finds the matching higher-timeframe record, builds aligned data up to it,
    ''' and runs all filters on that data with a copy of the child signals. It converts the results
    ''' back to the vote period and stores them in oSignals under the align key. The Finally
    ''' disposes the symbol and result clones when AdjustSymbol flagged them.
    ''' </summary>
    Private Sub CreateAlignedSignals(ByVal oDP As CDP, ByVal oSignals As CVotingSignalsBase, ByVal dAlignToDate As Date, ByVal oPeriodVote As CPeriod, ByVal oAlignPeriod As CPeriod, ByVal bOptimize As Boolean, ByVal tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CallaRo.CVotingResultBase)
        Dim oDPAlign As CDP = Nothing
        Dim oSignalsAlign As CallaRo.CVotingSignalsBase
        Dim oDPVote As CallaRo.CNSDPBase
        Dim oSymbolVote As LandeBex
        Dim sRef As String = Nothing
        Dim nRecAlign As Integer
        Dim nAlignKey As Integer
        Dim bMustAdjustSymbol As Boolean
        Dim bCloneFreeFlag As Boolean
        Dim nStartRecDP As Integer
        Dim nNumRecDP As Integer
        nStartRecDP = 0
        nNumRecDP = oDP.NumRec

        ' Compute record number for the record in the higher timeframe that match the date (dVoteDate).
        nRecAlign = CStrategyBlockUtils.CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nAlignKey, sRef)
        ' Several vote bars share one higher-timeframe bar; only the first of them builds the
        ' signals.
        If (CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nAlignKey)) Then
            Exit Sub
        End If
        oDPVote = oDP
        oSymbolVote = oSymbol
        If (CStrategyBlockUtils.AdjustSymbol(msUniqueID, oDP, msSymbol, oPeriodVote, oDPVote, bMustAdjustSymbol, oSymbolVote, bCloneFreeFlag, oSignals, oResult, nStartRecDP, nNumRecDP)) Then
            Try
                If Not CStrategyMain.CreateAlignedDP(CType(oDPVote, CDP), nRecAlign, oAlignPeriod, False, True, oDPAlign) Then
                    Exit Sub
                End If

                tSettings.nDynamicConfirmId = nRecAlign + 1
                oSignalsAlign = New CVotingSignals(msUniqueID, False, False, True, 0)
                oSignals.CopyTo(oSignalsAlign, False, True, False)
                ' bIgnoreTimeframeSymbol = True because the aligned data already has the target
                ' period and symbol, so RunFilters must not shift or adjust them again.
                RunFilters(oDPAlign, oSymbolVote, 0, oDPAlign.NumRec, bOptimize, tSettings, oResult, oSignalsAlign, oPeriodVote, mnTimeframe, True)
                oSignalsAlign.ConvertFilters(oDP.Periodicity, oDP.Compression, CType(oDPAlign, CNSDPBase), oDP, True, False)
                CType(oSignalsAlign, CVotingSignals).SetUniqueId(sRef)
                CType(oSignalsAlign, CVotingSignals).RenameFilters(oPeriodVote.Periodicity, oPeriodVote.Compression, sRef)
                CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nAlignKey, oSignalsAlign)
            Finally
                If bCloneFreeFlag Then
                    oSymbolVote.Dispose()
                    oResult.Dispose()
                End If
            End Try
        End If
    End Sub
#End Region

#Region " RunFilters "
    ''' <summary>
    ''' Dynamic path. It clears this period's filters and, with no enabled filter, copies the first
    ''' child's signals through unchanged. Otherwise it builds aligned signals for the higher
    ''' timeframe, filters each child's vote or track signals bar by bar against them, and raises
    ''' the tick count.
    ''' </summary>
    Private Sub RunFiltersDynamic(ByVal oDPVote As CallaRo.CNSDPBase, _
                                  ByVal oSymbolVote As CallaRo.LandeBex, _
                                  ByVal nStartRecVote As Integer, _
                                  ByVal nNumRecVote As Integer, _
                                  ByVal bOptimize As Boolean, _
                                  ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                                  ByVal oResult As CallaRo.CVotingResultBase, _
                                  ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                  ByVal oPeriodVote As CPeriod)
        Dim oAllChildSignals() As CallaRo.CVotingSignalsBase = Nothing
        Dim nNumChilds As Integer
        Dim oHigherPeriod As CPeriod = Nothing
        Dim nCurFilter As Integer

        oSignals.ClearFilters(oPeriodVote.Periodicity, oPeriodVote.Compression)

        'First Check weather we have Filter(s)
        Dim oFilterInfo As TypeFilterInfo
        Dim nNumFilters As Integer
        For nCurFilter = 1 To mcolFilters.Count
            oFilterInfo = CType(mcolFilters.Item(nCurFilter), TypeFilterInfo)
            If oFilterInfo.bEnabled Then
                nNumFilters += 1
            End If
        Next
        ' With no enabled filters, the block passes its first child's signals through.
        If nNumFilters <= 0 Then
            If oSignals.NumChildSignals > 0 Then
                oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
            End If
            Exit Sub
        End If

        If Not PrepareAlignedSignals(mnTimeframe, CType(oDPVote, CDP), oPeriodVote, oSignals, _
            bOptimize, tSettings, oSymbolVote, oResult, oHigherPeriod) Then
            Exit Sub
        End If

        nNumChilds = oSignals.GetAlignedSignals(oAllChildSignals)
        ' Without aligned sets nothing is filtered and the tick count is not raised.
        If nNumChilds = 0 Then
            Exit Sub
        End If

        FilterSignalsDynamic(oSignals, False, oDPVote, oDPVote, oPeriodVote, oHigherPeriod, oSymbolVote, tSettings, nStartRecVote, nNumRecVote)

        oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) = oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) + 1

    End Sub

    ''' <summary>
    ''' Core run. It resolves the filter period and data (timeframe offset and optional symbol),
    ''' optionally optimizes each enabled filter, and evaluates each enabled filter into per-bar
    ''' long and short flags. It then counts passes per bar, reduces the counts with the consensus
    ''' rule, and applies the result to the child signals. Clones from AdjustSymbol are disposed in
    ''' the Finally.
    ''' </summary>
    Private Sub RunFilters(ByVal oDPVote As CallaRo.CNSDPBase, _
                           ByVal oSymbolVote As CallaRo.LandeBex, _
                           ByVal nStartRecVote As Integer, _
                           ByVal nNumRecVote As Integer, _
                           ByVal bOptimize As Boolean, _
                           ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                           ByVal oResult As CallaRo.CVotingResultBase, _
                           ByVal oSignals As CallaRo.CVotingSignalsBase, _
                           ByVal oPeriodVote As CPeriod, _
                           ByVal nTimeframe As Integer, _
                           ByVal bIgnoreTimeframeSymbol As Boolean)

        Dim sResultPeriod As String = Nothing

        If oDPVote Is Nothing Then Exit Sub
        ' Filters are cleared before the empty-data check, so an empty run leaves none from a
        ' previous pass.
        oSignals.ClearFilters(oPeriodVote.Periodicity, oPeriodVote.Compression)
        If oDPVote.NumRec = 0 OrElse nNumRecVote = 0 Then Exit Sub

        Dim oTFPeriod As CPeriod
        Dim oDPFilter As CallaRo.CNSDPBase
        Dim oSymbolFilter As CallaRo.LandeBex
        Dim nStartRecFilter As Integer
        Dim nNumRecFilter As Integer
        Dim oFilterInfo As TypeFilterInfo
        Dim nNumFilteredRecords As Integer
        Dim oOptiInfo As TypeOptimizationInfo
        Dim anFilterRecs() As Int32 = Nothing
        Dim anLongCounter() As Int32
        Dim anShortCounter() As Int32
        Dim abLong() As Boolean = Nothing
        Dim abShort() As Boolean = Nothing

        Dim bNeedToClone As Boolean
        Dim bNeedToConvertSignals As Boolean
        Dim bStartOptimization As Boolean
        Dim bFilterOptimized As Boolean
        Dim bSaveResults As Boolean
        Dim nFilter As Integer
        Dim colResults As SortedList = Nothing
        Dim colFilterSets As SortedList
        Dim colGlobalDates As SortedList(Of DateTime, SortedList(Of String, Single()))
        Dim colGlobalParams As SortedList(Of String, Single())

        Dim nCountOfGlobalOptimized As Integer
        Dim bHaveNence As Boolean
        Dim nCurPercent As Integer
        Dim nLastPercent As Integer

        ' Shifts to the filter timeframe. An offset outside the list passes the first child's
        ' signals through unfiltered.
        If Not bIgnoreTimeframeSymbol AndAlso nTimeframe <> 0 Then
            Dim nNewPeriod As Integer

            nNewPeriod = mcolTimeframes.IndexOfKey(oPeriodVote) + nTimeframe
            If nNewPeriod < 0 Or nNewPeriod >= mcolTimeframes.Count Then
                oSignals.ChildSignals(0).CopyTo(oSignals, True, False, True)

                Exit Sub
            End If
            oTFPeriod = CType(mcolTimeframes.GetByIndex(nNewPeriod), CPeriod)
        Else
            oTFPeriod = oPeriodVote
        End If

        nStartRecFilter = nStartRecVote
        nNumRecFilter = nNumRecVote
        oDPFilter = oDPVote
        oSymbolFilter = oSymbolVote

        If Not bIgnoreTimeframeSymbol Then
            ' When AdjustSymbol cannot supply data for the filter symbol or period, the first
            ' child's signals are passed through.
            If Not CStrategyBlockUtils.AdjustSymbol(msUniqueID, oDPFilter, msSymbol, oTFPeriod, oDPFilter, bNeedToClone, oSymbolFilter, bNeedToConvertSignals, oSignals, oResult, nStartRecFilter, nNumRecFilter) Then
                oSignals.ChildSignals(0).CopyTo(oSignals, True, False, True)

                Exit Sub
            End If
        End If

        Try

            ' NeedToOptimize is given the analysis settings, the settings date and the
            ' force-full-optimization flag.
            bStartOptimization = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
            Dim bGlobalOptimization As Boolean = goProfileIni.LoadData("Time Periods", "GlobalOptimization", False)

            Dim nStartRec As Integer
            Dim nNumRec As Integer
            Dim nStartOptimization As Integer
            Dim nNumRecOptimization As Integer
            ' Optimization window in vote records. When the filter data is a different series,
            ' AdjustInterval maps the window to filter records, and a failure clears the vote
            ' line.
            CStrategyBlockUtils.GetOptimizationIntervals(oDPVote, tSettings, nStartOptimization, nNumRecOptimization)
            nStartRec = nStartOptimization
            nNumRec = nNumRecOptimization
            If bNeedToClone Then
                If Not CStrategyBlockUtils.AdjustInterval(oDPVote, oDPFilter, nStartRec, nNumRec) Then
                    oSignals.SetVoteLine(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPVote.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            End If
            ' Pass counters sized to the filter data, so each filter's flags can be added bar by
            ' bar.
            ReDim anLongCounter(oDPFilter.NumRec - 1)
            ReDim anShortCounter(oDPFilter.NumRec - 1)

            ' The voted signals in the optimization window feed the optimizer. With none, a
            ' zero-filled array reaching the end of the window is used.
            nNumFilteredRecords = oSignals.VotedSignalsRange(oPeriodVote.Periodicity, oPeriodVote.Compression, nStartOptimization, nNumRecOptimization, anFilterRecs, Nothing, _
            Nothing, Nothing)
            If nNumFilteredRecords = 0 Then
                ReDim anFilterRecs(nStartOptimization + nNumRecOptimization - 1)
            End If

            oOptiInfo.oDPFilter = oDPFilter
            oOptiInfo.nStartRecFilter = nStartRec
            oOptiInfo.nNumRecFilter = nNumRec

            oOptiInfo.bDiffDP = bNeedToClone

            'Check authozation: only sp_level 3 and 4 can run advanced strategies
            Dim bAuthorizedRunAdvancedStrategies As Boolean = goSecurity.AuthorizedRunAdvancedStrategies
            ' Stored results are loaded only when some enabled filter optimizes; colResults is
            ' read below only under that same condition.
            For Each oFilterInfo In mcolFilters
                If oFilterInfo.bEnabled AndAlso oFilterInfo.bOptimize Then
                    bHaveNence = True
                    Exit For
                End If
            Next
            If bHaveNence Then
                sResultPeriod = CPeriod.GetDescription(oTFPeriod, CPeriod.enuCPeriodDescription.enuNsOptimize)
                CStrategyBlockUtils.LoadResults(oResult, oDPFilter.Periodicity, oDPFilter.Compression, tSettings.dBTEndDate, "Filters", tSettings, colResults)
            End If

            ' Parameter sets chosen in this run, keyed by filter name, later handed to
            ' SaveResults.
            colFilterSets = New SortedList(mcolFilters.Count)

            For nFilter = 1 To mcolFilters.Count

                oFilterInfo = CType(mcolFilters.Item(nFilter), TypeFilterInfo)
                If oFilterInfo.bEnabled Then
                    Dim afFilterParams() As Single = oFilterInfo.afDefParam
                    If oFilterInfo.bOptimize And oFilterInfo.nNumParameter > 0 Then
                        ' Optimizable filters require the advanced-strategy authorization. Without
                        ' it, the vote line is cleared and the run ends.
                        If Not bAuthorizedRunAdvancedStrategies Then
                            oSignals.SetVoteLine(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPVote.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Exit Sub
                        End If

                        If colResults.Contains(oFilterInfo.sName) Then
                            afFilterParams = CType(colResults(oFilterInfo.sName), Single())
                        Else
                            afFilterParams = Nothing
                        End If

                        ' With global optimization, a filter optimizes only in the pass before the
                        ' global run. Otherwise it optimizes in the standard pass when asked to,
                        ' when NeedToOptimize said so, or when no stored result exists.
                        If CBool(IIf(bGlobalOptimization, _
                            tSettings.nPass = enuNeuralNetworkPass.enuPriorToGlobalOptimization, _
                            tSettings.nPass = enuNeuralNetworkPass.enuStandard AndAlso (bOptimize Or bStartOptimization Or afFilterParams Is Nothing))) Then

                            ' An empty optimization window keeps the defaults.
                            If nNumRecOptimization > 0 Then
                                If OptimizeFilter(oFilterInfo, oOptiInfo, oDPVote, oSymbolVote, anFilterRecs, nStartOptimization, nNumRecOptimization) Then
                                    bFilterOptimized = True
                                End If
                                ' OptimizeFilter seeds afOptParam with the defaults before
                                ' searching, so the array holds a full parameter set even when no
                                ' optimization took place.
                                colFilterSets.Add(oFilterInfo.sName, oFilterInfo.afOptParam)
                                ' Results are saved only from the standard pass.
                                bSaveResults = (tSettings.nPass = enuNeuralNetworkPass.enuStandard)
                                ' Copy optimized parameters onto the default so we won't even have to change CreateFilterData().
                                ReDim afFilterParams(oFilterInfo.afOptParam.Length - 1)
                                Array.Copy(oFilterInfo.afOptParam, afFilterParams, oFilterInfo.afOptParam.Length)
                            Else
                                ReDim afFilterParams(oFilterInfo.afDefParam.Length - 1)
                                Array.Copy(oFilterInfo.afDefParam, afFilterParams, oFilterInfo.afDefParam.Length)
                            End If
                        Else
                            ' When not optimizing now with global optimization on, the global
                            ' result for this period, end date and filter is taken, falling back
                            ' to the defaults.
                            If bGlobalOptimization Then
                                ' Take the parameters found by global optimization.
                                If mlistGlobalResults IsNot Nothing AndAlso mlistGlobalResults.ContainsKey(oPeriodVote) Then
                                    colGlobalDates = mlistGlobalResults(oPeriodVote)
                                    If colGlobalDates IsNot Nothing AndAlso colGlobalDates.ContainsKey(tSettings.dBTEndDate) Then
                                        colGlobalParams = colGlobalDates(tSettings.dBTEndDate)
                                        If colGlobalParams IsNot Nothing AndAlso colGlobalParams.ContainsKey(oFilterInfo.sName) Then
                                            afFilterParams = colGlobalParams(oFilterInfo.sName)
                                            bSaveResults = True
                                        End If
                                    End If
                                End If
                                If afFilterParams Is Nothing Then afFilterParams = oFilterInfo.afDefParam
                            End If
                            colFilterSets.Add(oFilterInfo.sName, afFilterParams)
                        End If
                        ' Records the parameters used, together with the symbol, period and end
                        ' date, into mlistResults.
                        COptimizator.GlobalOptimizationCollectData(tSettings, oPeriodVote, tSettings.dBTEndDate, oFilterInfo.sName, oSymbolVote.Symbol, afFilterParams, mlistResults)
                    Else
                        afFilterParams = oFilterInfo.afDefParam
                    End If

                    ' A filter whose scripts produced no flags adds nothing to the counters, but
                    ' it still counts toward the total below.
                    If CreateFilterData(oDPFilter, nStartRecFilter, nNumRecFilter, afFilterParams, oFilterInfo, abLong, abShort) Then
                        AccumulateFilter(abLong, abShort, nStartRecFilter, nNumRecFilter, anLongCounter, anShortCounter)
                        oSignals.AddFilter(oPeriodVote.Periodicity, oPeriodVote.Compression, oFilterInfo.sName, oFilterInfo.sName, nStartRecFilter + nNumRecFilter, abLong, abShort)
                    End If

                    ' Counts the enabled filters; this is the total the consensus rule divides by.
                    nCountOfGlobalOptimized = nCountOfGlobalOptimized + 1
                    goProcess.DoEvents(False)
                End If

                ' Progress text is updated once any filter has been optimized: whenever the
                ' percentage is a multiple of 5 or passes the last shown step. For example, filter
                ' 3 of 8 gives CInt(37.5) = 38.
                If bFilterOptimized Then
                    nCurPercent = CInt((nFilter / mcolFilters.Count * 100))
                    If nCurPercent Mod 5 = 0 Or nCurPercent > nLastPercent Then
                        If tSettings.nPass <> enuNeuralNetworkPass.enuStandard Then
                            goProcess.ProcessMajor = String.Format("{0}: Performing Global Optimization...", oDPFilter.Symbol)
                        Else
                            goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing {2} {3} ({4})%...", oDPFilter.Symbol, msStrategyDisplayName, msUniqueID, sResultPeriod, nCurPercent)
                        End If
                        nLastPercent = nCurPercent + 5
                    End If
                End If
            Next

            ' With no enabled filter, the first child's signals are passed through.
            If nCountOfGlobalOptimized <= 0 Then
                If oSignals.NumChildSignals > 0 Then
                    oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
                End If

                Exit Sub
            End If

            If bSaveResults Then
                CStrategyBlockUtils.SaveResults(oResult, oDPFilter.Periodicity, oDPFilter.Compression, tSettings.dBTEndDate, "Filters", tSettings, colFilterSets, oSignals, msStrategyDisplayName, FileExists(modAppUtils.UserAppPath & "\Optimize.ini"))
            End If

            ' The per-filter flags were computed on the filter data and are converted to the vote
            ' data. The non-strict flag is passed unless the method is strict.
            If bNeedToClone Then
                oSignals.ConvertFilters(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPFilter, oDPVote, mnHigherTimeframesMethod <> enuHigherTimeframesMethod.enuStrict, False)
                If bSaveResults AndAlso oDPVote.Symbol <> oDPFilter.Symbol Then  'If they are the same symbol Optimization is cool already
                    'Optimization happened on another symbol
                    oSymbolFilter.BeginUpdate()
                    oSymbolFilter.SetDate("BTRunDate", True, Now) 'Updated to current date/time that application ran
                    oSymbolFilter.SetDate("BTEnd", True, tSettings.dBTEndDate) 'Updated with DB End Date
                    oSymbolFilter.EndUpdate()
                End If
            End If

            ' tSettings is ByRef, so the caller sees that optimization took place.
            tSettings.bOptimized = tSettings.bOptimized Or bFilterOptimized Or bStartOptimization
            ' At least one enabled filter ran CreateFilterData, so abLong and abShort exist over
            ' the filter range. VoteFilters overwrites them with the consensus of all enabled
            ' filters.
            VoteFilters(nStartRecFilter, nNumRecFilter, nCountOfGlobalOptimized, anLongCounter, anShortCounter, abLong, abShort)

            ' The consensus flags move onto the vote data's records before they are applied.
            If bNeedToClone Then
                ConvertFilterRecord(oDPFilter, oDPVote, abLong, abShort)
            End If
            FilterSignals(oSignals, False, oDPVote, oDPFilter, oPeriodVote, oSymbolVote, tSettings, nStartRecVote, nNumRecVote, abLong, abShort)
            ' Combined flags are stored only when more than one filter voted; with a single
            ' filter, its own AddFilter entry already holds the same flags.
            If nCountOfGlobalOptimized > 1 Then
                oSignals.SetVotedFilter(oPeriodVote.Periodicity, oPeriodVote.Compression, nStartRecVote + nNumRecVote, abLong, abShort)
            End If

            oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) = oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) + 1

        Finally
            If bNeedToConvertSignals Then
                oSymbolFilter.Dispose()
                oResult.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Maps per-record flags from the filter data onto the vote data, replacing both arrays. It
    ''' does nothing when the filter data is empty.
    ''' </summary>
    Private Sub ConvertFilterRecord(ByVal oDPFrom As CallaRo.CNSDPBase, ByVal oDPTo As CallaRo.CNSDPBase, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
        '  New Timeframe require new signals as dates would not match
        If oDPFrom.NumRec = 0 Then
            Exit Sub
        End If
        Dim abLongConv() As Boolean = Nothing
        Dim abShortConv() As Boolean = Nothing
        CVotingSignals.TypeFilter.Convert(CType(oDPFrom, COTDPBase), CType(oDPTo, COTDPBase), abLong.Length, abLong, abShort, abLongConv, abShortConv, mnHigherTimeframesMethod <> enuHigherTimeframesMethod.enuStrict, False)
        abShort = abShortConv
        abLong = abLongConv
    End Sub

    ''' <summary>
    ''' Applies the consensus flags to every child. Voted signals are filtered and written back,
    ''' with their AI probe info pruned to the signals that survive. Reversing or converted tracks
    ''' in this period are filtered, re-added, and get their statistics recalculated. HasVote and
    ''' HasTracks are recomputed from the children, and the return value says whether any signal was
    ''' removed.
    ''' </summary>
    Private Function FilterSignals(ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                   ByVal bConvert As Boolean, _
                                   ByVal oDPVote As CallaRo.CNSDPBase, _
                                   ByVal oDPFilter As CallaRo.CNSDPBase, _
                                   ByVal oPeriod As CPeriod, _
                                   ByVal oSymbolVote As CallaRo.LandeBex, _
                                   ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                   ByVal nStartRecVote As Integer, _
                                   ByVal nNumRecVote As Integer, _
                                   ByVal abLong() As Boolean, _
                                   ByVal abShort() As Boolean) As Boolean

        Dim anSig() As Int32 = Nothing
        Dim atPatternInfo() As CallaRo.TypePatternSystemInfo = Nothing
        Dim nCount As Integer
        Dim nNumSig As Integer
        Dim nTrack As Integer
        Dim nNumTracks As Integer
        Dim sName As String = Nothing
        Dim nSystem As Integer
        Dim bApplied As Boolean
        Dim bReversing As Boolean
        Dim eTrackPeriodicity As enuPeriodicity
        Dim nTrackCompression As Short
        Dim bConverted As Boolean
        Dim anRecAIInfo() As Int32 = Nothing
        Dim aoAIInfo() As PelviLix.CAIProbe = Nothing
        Dim nTotalNumInfo As Integer
        Dim aoNewAIInfo() As PelviLix.CAIProbe = Nothing
        Dim nNewNumAIInfo As Integer = 0

        oSignals.HasVote = False
        oSignals.HasTracks = False
        For nCount = 0 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(nCount).HasVote Then
                oSignals.HasVote = True
                nNumSig = oSignals.ChildSignals(nCount).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression,
                    nStartRecVote, nNumRecVote, anSig, atPatternInfo, Nothing, Nothing)
                If nNumSig > 0 Then
                    ' Record numbers and probe objects of the AI info, used so that only info for
                    ' surviving signals is kept.
                    oSignals.ChildSignals(nCount).VotedSignals(oPeriod.Periodicity, oPeriod.Compression, Nothing, anRecAIInfo, Nothing, Nothing, Nothing)
                    nTotalNumInfo = CType(oSignals.ChildSignals(nCount), CVotingSignals).GetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, aoAIInfo)

                    If ApplyFilter(anSig, bConvert, oDPVote, oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, anRecAIInfo, aoAIInfo, nTotalNumInfo, aoNewAIInfo, nNewNumAIInfo) Then

                        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, atPatternInfo, Nothing, Nothing)
                        CType(oSignals, CVotingSignals).SetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, nNewNumAIInfo, aoNewAIInfo)
                        bApplied = True
                    End If

                End If
            Else
                oSignals.HasTracks = True
                nNumTracks = oSignals.ChildSignals(nCount).NumTracks(oPeriod.Periodicity, oPeriod.Compression)
                For nTrack = 0 To nNumTracks - 1
                    nNumSig = oSignals.ChildSignals(nCount).TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRecVote, nNumRecVote, sName, bReversing, bConverted, eTrackPeriodicity, nTrackCompression, anSig, nSystem)

                    ' Only tracks with this periodicity and compression that are reversing or
                    ' converted are filtered.
                    If nNumSig > 0 And (bReversing Or bConverted) And eTrackPeriodicity = oPeriod.Periodicity And nTrackCompression = oPeriod.Compression Then
                        If ApplyFilter(anSig, bConvert, oDPVote, oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, Nothing, Nothing, 0, aoNewAIInfo, nNewNumAIInfo) Then
                            oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sName, bReversing, bConverted, nSystem, nStartRecVote, nNumRecVote, anSig, atPatternInfo)
                            ' Statistics are recomputed because removing signals changes the
                            ' track's trades.
                            ReApplyTrackStatistics(oSignals, nTrack, oDPVote, oSymbolVote, oPeriod, tSettings)
                            bApplied = True
                        End If
                    End If
                Next nTrack
            End If
        Next nCount

        Return bApplied

    End Function

    ''' <summary>
    ''' Dynamic counterpart of FilterSignals. Each child's vote or track signals are filtered bar by
    ''' bar against the aligned signal set of that bar's higher-timeframe record. AI probe info is
    ''' not carried over, and fresh pattern info is used when tracks are re-added.
    ''' </summary>
    Private Function FilterSignalsDynamic(ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                           ByVal bConvert As Boolean, _
                                           ByVal oDPVote As CallaRo.CNSDPBase, _
                                           ByVal oDPFilter As CallaRo.CNSDPBase, _
                                           ByVal oPeriod As CPeriod, _
                                           ByVal oHigherTimeframe As CPeriod, _
                                           ByVal oSymbolVote As CallaRo.LandeBex, _
                                           ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                           ByVal nStartRecVote As Integer, _
                                           ByVal nNumRecVote As Integer) As Boolean
        Dim anSig() As Int32 = Nothing
        Dim atPatternInfo() As CallaRo.TypePatternSystemInfo = Nothing
        Dim nCount As Integer
        Dim nNumSig As Integer
        Dim nTrack As Integer
        Dim nNumTracks As Integer
        Dim sName As String = Nothing
        Dim nSystem As Integer
        Dim bApplied As Boolean
        Dim bReversing As Boolean
        Dim eTrackPeriodicity As enuPeriodicity
        Dim nTrackCompression As Short
        Dim bConverted As Boolean

        For nCount = 0 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(nCount).HasVote Then

                nNumSig = oSignals.ChildSignals(nCount).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, atPatternInfo, Nothing, Nothing)

                If nNumSig > 0 Then
                    If ApplyFilterDynamic(CType(oSignals, CVotingSignals), anSig, oDPVote, oHigherTimeframe, nStartRecVote, nNumRecVote) Then
                        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, atPatternInfo, Nothing, Nothing)
                        bApplied = True
                    End If
                End If

            Else
                nNumTracks = oSignals.ChildSignals(nCount).NumTracks(oPeriod.Periodicity, oPeriod.Compression)
                For nTrack = 0 To nNumTracks - 1
                    nNumSig = oSignals.ChildSignals(nCount).TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRecVote, nNumRecVote, sName, bReversing, bConverted, eTrackPeriodicity, nTrackCompression, anSig, nSystem)

                    If nNumSig > 0 And (bReversing Or bConverted) And eTrackPeriodicity = oPeriod.Periodicity And nTrackCompression = oPeriod.Compression Then
                        If ApplyFilterDynamic(CType(oSignals, CVotingSignals), anSig, oDPVote, oHigherTimeframe, nStartRecVote, nNumRecVote) Then
                            ' Empty pattern info sized to the end of the vote range, for the
                            ' re-added track.
                            atPatternInfo = New CallaRo.TypePatternSystemInfo(nStartRecVote + nNumRecVote - 1) {}
                            oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sName, bReversing, bConverted, nSystem, nStartRecVote, nNumRecVote, anSig, atPatternInfo)
                            ReApplyTrackStatistics(oSignals, nTrack, oDPVote, oSymbolVote, oPeriod, tSettings)
                            bApplied = True
                        End If
                    End If
                Next nTrack
            End If
        Next nCount

        Return bApplied
    End Function

    ''' <summary>
    ''' Recomputes the statistics of one track over the optimization and out-of-sample windows,
    ''' starting from the record of the statistics date.
    ''' </summary>
    Private Sub ReApplyTrackStatistics(ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                       ByVal nTrack As Integer, _
                                       ByVal oDP As CallaRo.CNSDPBase, _
                                       ByVal oSymbol As CallaRo.LandeBex, _
                                       ByVal oPeriod As CPeriod, _
                                       ByVal tSettings As CallaRo.TypeAnalyzeSettings)

        Dim nFirstSig As Integer
        Dim nStartOptimization As Integer
        Dim nNumRecOptimization As Integer
        Dim nStartOutOfSample As Integer
        Dim nNumRecOutOfSample As Integer

        CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nStartOptimization, nNumRecOptimization, nStartOutOfSample, nNumRecOutOfSample)
        nFirstSig = oDP.FindRecordByDate(tSettings.dStatsDate)
        oSignals.CalcTrackStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, nFirstSig, nStartOptimization, nNumRecOptimization, nStartOutOfSample, nNumRecOutOfSample)

    End Sub

    ''' <summary>
    ''' Walks the vote range. For each bar with a signal, it finds the filter record (converted when
    ''' the data differ) and removes the signal bits of a side that failed. Bits 1 and 2 go through
    ''' WipeOutTrade, while bits 512 and 1024 are simply cleared; 1 and 512 belong to the long test,
    ''' 2 and 1024 to the short one. Bars mapping outside the filter data lose their signal, and AI
    ''' info of kept signals is copied.
    ''' </summary>
    Private Function ApplyFilter(ByRef anSig() As Int32, _
                                 ByVal bDiffDP As Boolean, _
                                 ByVal oDPVote As CallaRo.CNSDPBase, _
                                 ByVal oDPFilter As CallaRo.CNSDPBase, _
                                 ByVal nStartRecVote As Integer, _
                                 ByVal nNumRecVote As Integer, _
                                 ByVal abLong() As Boolean, _
                                 ByVal abShort() As Boolean, _
                                 ByVal anRecAIInfo() As Int32, _
                                 ByVal aoAIInfo() As PelviLix.CAIProbe, _
                                 ByVal nNumAIInfo As Integer, _
                                 ByRef aoNewAIInfo() As PelviLix.CAIProbe, _
                                 ByRef nNewNumAIInfo As Integer) As Boolean

        Dim nVoteRec As Integer
        Dim nFilterRec As Integer
        Dim nSig As Integer
        Dim bWipedOut As Boolean
        Dim oVoteDP As COTDPBase
        Dim oFilterDP As COTDPBase
        Dim nAIRec As Integer
        Dim bSigAllowed As Boolean

        oVoteDP = CType(oDPVote, COTDPBase)
        oFilterDP = CType(oDPFilter, COTDPBase)
        ' Index for new information segregated with new data from the filter.
        nNewNumAIInfo = 0
        ' Sized for all incoming info and trimmed at the end. With nNumAIInfo = 0 it is an empty
        ' array.
        ReDim aoNewAIInfo(nNumAIInfo - 1)

        For nVoteRec = nStartRecVote To nStartRecVote + nNumRecVote - 1
            nSig = CInt(anSig.GetValue(nVoteRec))
            If nSig <> 0 Then
                If bDiffDP Then
                    nFilterRec = CStrategyBlockUtils.ConvertRecord(oVoteDP, oFilterDP, nVoteRec, True, False)
                Else
                    nFilterRec = nVoteRec
                End If
                If nFilterRec >= 0 Then
                    If nFilterRec < abLong.Length Then
                        bSigAllowed = True
                        ' Signal isn't allowed if the bar doesn't pass the conditions.
                        If Not abLong(nFilterRec) Then
                            ' For example, nSig = 512 on a bar failing the long test becomes 0.
                            ' nSig = 513 goes to WipeOutTrade instead, because bit 1 is set.
                            If ((nSig And 1) = 1) Then
                                WipeOutTrade(nVoteRec, anSig)
                                bWipedOut = True
                                bSigAllowed = False
                            ElseIf ((nSig And 512) = 512) Then
                                anSig(nVoteRec) = nSig And Not 512
                                bWipedOut = True
                                bSigAllowed = False
                            End If
                        End If
                        ' The short test reads nSig as the long test left it, so a bar
                        ' rejected on both sides goes through both branches.
                        nSig = anSig(nVoteRec)
                        If Not abShort(nFilterRec) Then
                            If ((nSig And 2) = 2) Then
                                WipeOutTrade(nVoteRec, anSig)
                                bWipedOut = True
                                bSigAllowed = False
                            ElseIf ((nSig And 1024) = 1024) Then
                                anSig(nVoteRec) = nSig And Not 1024
                                bWipedOut = True
                                bSigAllowed = False
                            End If
                        End If
                        ' BinarySearch requires anRecAIInfo to be sorted ascending over its first
                        ' nNumAIInfo entries.
                        If bSigAllowed AndAlso nNumAIInfo > 0 Then
                            nAIRec = Array.BinarySearch(anRecAIInfo, 0, nNumAIInfo, nVoteRec)
                            If nAIRec >= 0 Then
                                aoNewAIInfo(nNewNumAIInfo) = aoAIInfo(nAIRec)
                                nNewNumAIInfo = nNewNumAIInfo + 1
                            End If

                        End If
                    Else
                        ' A filter record past the end of the flags drops the signal.
                        anSig.SetValue(CType(0, Short), nVoteRec)
                    End If
                Else
                    ' A negative filter record, meaning no matching bar, also drops the signal.
                    anSig.SetValue(CType(0, Short), nVoteRec)
                End If
            End If
        Next nVoteRec

        ' Resize the array if we discarded any.
        If nNewNumAIInfo <> aoNewAIInfo.Length Then
            ' When nothing was kept, ReDim Preserve to -1 leaves an empty array.
            ReDim Preserve aoNewAIInfo(nNewNumAIInfo - 1)
        End If

        Return bWipedOut

    End Function

    ''' <summary>
    ''' For each bar with a signal, computes the higher-timeframe align key, fetches the set stored
    ''' by CreateAlignedSignals, and reads its combined filter flags or else the first track's
    ''' flags. A bar with no aligned set loses its signal; a set with neither kind of flags leaves
    ''' it unchanged. Flags are indexed by vote record, because the aligned set was converted to the
    ''' vote period.
    ''' </summary>
    Private Function ApplyFilterDynamic(ByVal oSignals As CVotingSignals, _
                                                   ByRef anSig() As Int32, _
                                                   ByVal oDPVote As CallaRo.CNSDPBase, _
                                                   ByVal oDynamicPeriod As CPeriod, _
                                                   ByVal nStartRecVote As Integer, _
                                                   ByVal nNumRecVote As Integer) As Boolean
        Dim nVoteRec As Integer
        Dim nSig As Integer
        Dim bWipedOut As Boolean
        Dim oVoteDP As CDP

        oVoteDP = CType(oDPVote, CDP)

        Dim abLong() As Boolean = Nothing
        Dim abShort() As Boolean = Nothing
        Dim nAlignedNumRec As Integer
        Dim nAlignKey As Integer
        Dim oSignalsAlign As CallaRo.CVotingSignalsBase = Nothing

        For nVoteRec = nStartRecVote To nStartRecVote + nNumRecVote - 1
            nSig = CInt(anSig.GetValue(nVoteRec))
            If nSig <> 0 Then

                nAlignedNumRec = CStrategyBlockUtils.CalcAlignedDateOffset(oVoteDP, oDPVote.Date(nVoteRec), oDynamicPeriod, False, nAlignKey, Nothing)

                If Not oSignals.TryGetAlignedSignals(oDynamicPeriod.Periodicity, oDynamicPeriod.Compression, nAlignKey, oSignalsAlign) Then
                    anSig.SetValue(CType(0, Short), nVoteRec)
                    Continue For
                End If

                ' Combined flags exist only when several filters ran, since RunFilters calls
                ' SetVotedFilter only then.
                If oSignalsAlign.VotedFilter(oDPVote.Periodicity, oDPVote.Compression, abLong, abShort) <= 0 Then
                    If oSignalsAlign.TrackFilter(oDPVote.Periodicity, oDPVote.Compression, 0, Nothing, Nothing, abLong, abShort) <= 0 Then
                        Continue For
                    End If
                End If

                If nVoteRec < abLong.Length Then
                    ' Signal isn't allowed if the bar doesn't pass the conditions.
                    If Not abLong(nVoteRec) Then
                        If ((nSig And 1) = 1) Then
                            WipeOutTrade(nVoteRec, anSig)
                            bWipedOut = True
                        ElseIf ((nSig And 512) = 512) Then
                            anSig(nVoteRec) = nSig And Not 512
                            bWipedOut = True
                        End If
                    End If
                    nSig = anSig(nVoteRec)
                    If Not abShort(nVoteRec) Then
                        If ((nSig And 2) = 2) Then
                            WipeOutTrade(nVoteRec, anSig)
                            bWipedOut = True
                        ElseIf ((nSig And 1024) = 1024) Then
                            anSig(nVoteRec) = nSig And Not 1024
                            bWipedOut = True
                        End If
                    End If
                Else
                    anSig.SetValue(CType(0, Short), nVoteRec)
                End If
            End If

        Next nVoteRec

        Return bWipedOut

    End Function

    ''' <summary>
    ''' Clears bits 1, 2, 65536 and 131072 at nStartRec. It then scans forward and adjusts only the
    ''' first later bar carrying bit 512, bit 1024 or any of the bits in 496. Bit 512 becomes 1 plus
    ''' 65536, bit 1024 becomes 2 plus 131072, and the 496 and 786432 bits are cleared. For example,
    ''' a later value of 512 becomes 65537.
    ''' </summary>
    Private Sub WipeOutTrade(ByVal nStartRec As Integer, ByRef anSig() As Int32)
        Dim nSig As Integer
        Dim nNewSig As Integer

        ' Wipe out the trading signals at the offending bar, then search forward
        ' for the first following signal and adjust it.

        nNewSig = nStartRec
        ' First clean out the starting rec.
        anSig(nStartRec) = anSig(nStartRec) And Not 1 And Not 65536 And Not 2 And Not 131072

        ' The scan stops at the first adjusted bar or at the end of the array.
        While nNewSig < anSig.Length - 1
            nNewSig = nNewSig + 1
            nSig = anSig(nNewSig)
            If ((nSig And 512) = 512) Then
                nSig = (nSig And Not 512) Or 1 Or 65536

                anSig(nNewSig) = nSig
                Exit While
            ElseIf ((nSig And 1024) = 1024) Then
                nSig = (nSig And Not 1024) Or 2 Or 131072

                anSig(nNewSig) = nSig
                Exit While
            ElseIf (nSig And 496) <> 0 Then
                ' Remove sig.
                nSig = nSig And Not 496 And Not 786432

                anSig(nNewSig) = nSig
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Overwrites the flags over the range with the consensus of each bar's pass counts;
    ''' nNumFilters is the number of enabled filters.
    ''' </summary>
    Private Sub VoteFilters(ByVal nStartRec As Integer, _
                            ByVal nNumRec As Integer, _
                            ByVal nNumFilters As Integer, _
                            ByVal anLong() As Int32, _
                            ByVal anShort() As Int32, _
                            ByRef abLong() As Boolean, _
                            ByRef abShort() As Boolean)
        Dim nCurRec As Integer

        For nCurRec = nStartRec To nStartRec + nNumRec - 1
            abLong(nCurRec) = CheckConsensus(anLong(nCurRec), nNumFilters, mnFilterMethod, mfFilterPct)
            abShort(nCurRec) = CheckConsensus(anShort(nCurRec), nNumFilters, mnFilterMethod, mfFilterPct)
        Next nCurRec

    End Sub

    ''' <summary>
    ''' Any needs at least one pass, All needs every filter to pass, and Percent needs the passing
    ''' share to reach fFilterPct. For example, 2 of 3 is 0.667, which passes at 0.6 and fails at
    ''' 0.7. A method outside these three returns False.
    ''' </summary>
    Private Function CheckConsensus(ByVal nNumPassed As Integer, ByVal nNumTotal As Integer, ByVal nFilterMethod As enuFilterMethod, ByVal fFilterPct As Single) As Boolean

        Select Case nFilterMethod
            Case enuFilterMethod.enuAny
                CheckConsensus = (nNumPassed > 0)

            Case enuFilterMethod.enuAll
                CheckConsensus = (nNumPassed / nNumTotal = 1)

            Case enuFilterMethod.enuPercent
                CheckConsensus = (nNumPassed / nNumTotal >= fFilterPct)

        End Select

    End Function

    ''' <summary>
    ''' Adds one to a bar's long or short counter wherever this filter's flags pass within the
    ''' range.
    ''' </summary>
    Private Sub AccumulateFilter(ByVal abLong() As Boolean, ByVal abShort() As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anLong() As Int32, ByRef anShort() As Int32)
        Dim nCurRec As Integer

        For nCurRec = nStartRec To nStartRec + nNumRec - 1
            If abLong(nCurRec) Then
                anLong(nCurRec) += 1
            End If

            If abShort(nCurRec) Then
                anShort(nCurRec) += 1
            End If
        Next nCurRec
    End Sub

#End Region

#Region " Filter Optimization Functions "
    ''' <summary>
    ''' Runs an exhaustive search over the filter's optimizable parameters, using a copy of the data
    ''' cut to nStartRec + nNumRec records; FilterOptimizator is the evaluation callback. The
    ''' structure is boxed into oListArgs, but its arrays are shared references, so the callback
    ''' sees the same parameter arrays. afOptParam is seeded with the defaults and passed for the
    ''' optimizer to fill.
    ''' </summary>
    Private Function OptimizeFilter(ByRef tFilterInfo As TypeFilterInfo, _
    ByRef tOptiInfo As TypeOptimizationInfo, _
    ByVal oDP As CallaRo.CNSDPBase, _
    ByVal oSymbol As CallaRo.LandeBex, _
    ByVal anSig() As Int32, _
    ByVal nStartRec As Integer, _
    ByVal nNumRec As Integer) As Boolean
        Dim nCount As Integer
        Dim nMaxIter As Integer
        Dim oDPOptimize As CallaRo.COTDPBase
        Dim oListArgs As SortedList = New SortedList
        Dim bOptimize As Boolean = False

        Try
            nMaxIter = nStartRec + nNumRec
            oDPOptimize = CType((CType(oDP, CDP)).Copy(nMaxIter), CallaRo.COTDPBase)

            oListArgs.Add("FilterInfo", tFilterInfo)
            oListArgs.Add("OptiInfo", tOptiInfo)

            ' Store normal parameters.
            tFilterInfo.afDefParam.CopyTo(tFilterInfo.afOptParam, 0)

            If gtsOptimize.TraceInfo Then
                For nCount = 0 To tFilterInfo.nNumParameter - 1
                    Debug.WriteLine("CBlockFilter.OptimizeFilter: def opt. param (" & nCount & "): " & tFilterInfo.afDefParam(nCount) & ", " & tFilterInfo.afOptParam(nCount))
                Next
            End If
            'we need to do optimization first
            bOptimize = COptimizator.OptimizeMultiParamsExhaustive(moStops, _
            False, _
            oDPOptimize, _
            oSymbol, _
            anSig, _
            Nothing, _
            Nothing, _
            nMaxIter, _
            True, _
            nStartRec, _
            nNumRec, _
            mnOptimizeBy, _
            tFilterInfo.abOptimize, _
            tFilterInfo.afMinParam, _
            tFilterInfo.afMaxParam, _
            tFilterInfo.afIncParam, _
            tFilterInfo.afDefParam, _
            tFilterInfo.afOptParam, _
            tFilterInfo.nNumParameter, _
            AddressOf FilterOptimizator, _
            oListArgs)
            If gtsOptimize.TraceInfo Then
                For nCount = 0 To tFilterInfo.nNumParameter - 1
                    Debug.WriteLine("CBlockFilter.OptimizeFilter: best opt. param (" & nCount & "): " & tFilterInfo.afDefParam(nCount) & ", " & tFilterInfo.afOptParam(nCount))
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bOptimize
    End Function

    ''' <summary>
    ''' Optimizer callback. It evaluates the filter with the candidate afParams on the filter data
    ''' and strips anSig of the signals the filter rejects. It returns False when neither side
    ''' produced flags, leaving anSig unchanged.
    ''' </summary>
    Private Function FilterOptimizator(ByRef anSig() As Int32, _
                                        ByRef nNumSig As Integer, _
                                        ByVal oDPVote As CallaRo.CNSDPBase, _
                                        ByVal nStartRecVote As Integer, _
                                        ByVal nNumRecVote As Integer, _
                                        ByVal oListArgs As SortedList, _
                                        ByVal afParams() As Single) As Boolean

        Dim oFilterInfo As TypeFilterInfo
        Dim oOptiInfo As TypeOptimizationInfo
        Dim abLong() As Boolean = Nothing
        Dim abShort() As Boolean = Nothing

        oFilterInfo = DirectCast(oListArgs.Item("FilterInfo"), TypeFilterInfo)
        oOptiInfo = DirectCast(oListArgs.Item("OptiInfo"), TypeOptimizationInfo)

        If CreateFilterData(oOptiInfo.oDPFilter, oOptiInfo.nStartRecFilter, oOptiInfo.nNumRecFilter, afParams, oFilterInfo, abLong, abShort) Then
            ApplyFilter(anSig, oOptiInfo.bDiffDP, oDPVote, oOptiInfo.oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, Nothing, Nothing, 0, Nothing, 0)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fills the long and short flags for the range, starting from True and narrowing each side
    ''' with its script; bars before nStartRec stay False. A side with no script keeps True, and a
    ''' failing script sets its side False. Returns True when at least one side's script ran.
    ''' </summary>
    Private Function CreateFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal nStartRec As Integer, _
                                      ByVal nNumRec As Integer, _
                                      ByVal afParams() As Single, _
                                      ByVal tFilterInfo As TypeFilterInfo, _
                                      ByRef abLong() As Boolean, _
                                      ByRef abShort() As Boolean) As Boolean
        Dim nRec As Integer

        ReDim abLong(nNumRec + nStartRec - 1)
        ReDim abShort(nNumRec + nStartRec - 1)
        For nRec = nStartRec To nNumRec + nStartRec - 1
            abLong(nRec) = True
            abShort(nRec) = True
        Next nRec

        ' Or keeps True once either side succeeded; the long side is evaluated first.
        CreateFilterData = CreateFilterData Or ApplyFilterCondition(oDP, afParams, nStartRec, nNumRec, tFilterInfo.oLongVBAFunc, True, abLong)
        CreateFilterData = CreateFilterData Or ApplyFilterCondition(oDP, afParams, nStartRec, nNumRec, tFilterInfo.oShortVBAFunc, False, abShort)
    End Function

    ''' <summary>
    ''' Evaluates the script from nStartRec to the end of oDP and ANDs the result into abPassed over
    ''' the range. A failed evaluation marks the whole range False. Runtime errors jump to tagErr,
    ''' which logs the context, and the function then returns False.
    ''' </summary>
    Private Function ApplyFilterCondition(ByVal oDP As CallaRo.CNSDPBase, _
                                          ByVal afParams() As Single, _
                                          ByVal nStartRec As Integer, _
                                          ByVal nNumRec As Integer, _
                                          ByVal oVBAFuncBool As CVBAFilter, _
                                          ByVal bLong As Boolean, _
                                          ByRef abPassed() As Boolean) As Boolean
        Dim abPassedArray() As Boolean = Nothing
        Dim nLabel As Int32
        Dim nCount As Integer

        nLabel = 1
        On Error GoTo tagErr

        If oVBAFuncBool Is Nothing Then
            Exit Function
        End If
        ' The evaluation covers records up to oDP.NumRec - 1, which can go past the range; only
        ' the range is copied into abPassed.
        If oVBAFuncBool.GetBooleanDataWithParameters(oDP, nStartRec, oDP.NumRec - 1, afParams, Nothing, Nothing, abPassedArray) = False Then
            For nCount = nStartRec To nNumRec + nStartRec - 1
                abPassed(nCount) = False
            Next nCount
            Return False
        End If

        If bLong Then
            For nCount = nStartRec To nNumRec + nStartRec - 1
                abPassed(nCount) = abPassed(nCount) And abPassedArray(nCount)
            Next nCount
        Else
            For nCount = nStartRec To nNumRec + nStartRec - 1
                abPassed(nCount) = abPassed(nCount) And abPassedArray(nCount)
            Next nCount
        End If

        nLabel = 15
        Return True

tagErr:
        CallaRo.modOTError.Log("CBlockFilter Error in ApplyFilter" & nLabel)
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter: start record number " & nStartRec)
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter:  number of records" & nNumRec)
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter: oDP NumRec " & oDP.NumRec)
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter: oDP Symbol " & oDP.Symbol)
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter: oDP Periodicity " & CInt(oDP.Periodicity))
        CallaRo.modOTError.Log("CBlockFilter ApplyFilter: oDP Compression " & CInt(oDP.Compression))

    End Function

#End Region

#Region " UI Functions "

    Private Sub DoAssistant()

    End Sub

    ''' <summary>
    ''' Opens the probe dialog for record nRec with the current consensus method and percentage.
    ''' Records outside the data are ignored.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal nRec As Integer)
        Dim oPeriodicity As CPeriod
        Dim frmProbe As frmBlockFilterProbe

        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            Exit Sub
        End If

        oPeriodicity = New CPeriod(oDP.Periodicity, oDP.Compression)
        frmProbe = New frmBlockFilterProbe(oSignals, oPeriodicity, nRec, mnFilterMethod, mfFilterPct)
        frmProbe.ShowDialog()
        frmProbe.Dispose()
    End Sub

#End Region

#Region " Version Upgrade Methods "
    ''' <summary>
    ''' Upgrades an older store step by step. Each conversion runs when the stored version equals
    ''' its starting version and then records the next version, so a store several versions behind
    ''' runs every later step in order. The steps up to the 06 layout run only when the pre-06
    ''' filters table exists; the final step depends only on the version.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection, ByVal sPath As String)
        Dim sVersion As String
        Dim bJustCreated As Boolean

        ' Update version number to the current product version.
        UpdateVersion(oIni)

        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        If Not oConn.TableExists(msUniqueID & "_Filters") Then
            bJustCreated = True
        End If
        ' Makes sure the 06 tables exist before any conversion writes to them.
        CreateAllTables(oConn, oIni)

        If Not bJustCreated Then
            If String.Compare(sVersion, "2004 R1", True) = 0 Then
                ConvertFrom2004R1to2004R2(oConn)
                sVersion = "2004 R2"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If String.Compare(sVersion, "2004 R2", True) = 0 Then

                ConvertFrom2004R2to2005R1(oConn)
                sVersion = "2005 R1"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If String.Compare(sVersion, "2005 R1", True) = 0 Then
                ConvertFrom2005R1to2005R2E(oConn)
                sVersion = "2005 R2E"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If String.Compare(sVersion, "2005 R2E", True) = 0 Then
                ' The tables are ensured again right before the 06 conversion, which reads the old
                ' set and writes the new one.
                CreateAllTables(oConn, oIni)
                ConvertFrom2005R2ETo2006R1(oConn, IO.Path.GetFileNameWithoutExtension(sPath))
                sVersion = "2006 R1"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
        End If

        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1To2006R1A(oConn)
            sVersion = "2006 R1A"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    ''' <summary>
    ''' Adds IndicatorFloat to the old conditions table and sets it to 0 on existing rows. When the
    ''' field already exists, it only logs.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sTable As String
        Dim sSQL As String

        sTable = msUniqueID & "_Conditions"

        If oConn.FieldExists(sTable, "IndicatorFloat") Then
            CallaRo.modOTError.Log("ConvertFrom2004R1to2004R2: field IndicatorFloat already exists in " & sTable)
        Else
            sSQL = "ALTER TABLE [" & sTable & "] " &
                  "ADD [IndicatorFloat] SINGLE NOT NULL"

            oConn.ExecuteNonQuery(sSQL)

            sSQL = "UPDATE [" & sTable & "] " &
                   "SET [IndicatorFloat] = 0"

            oConn.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' Merges the four moving-average variants into one Moving Average type. Periods becomes
    ''' parameter 1, and a new Type parameter 0 holds the variant's enuMAType value with range 0 to
    ''' 3 and step 1. Three indicator names also lose their Indicator suffix, pairing asOldNames2
    ''' with asNewNames by index.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2005R1(ByVal oConn As CADOConnection)
        Dim asOldNames() As String = New String() {"Moving Average (Exponential)", "Moving Average (Simple)",
                                         "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim asOldNames2() As String = New String() {"Highest High Price Indicator", "Highest Volume Indicator",
                                         "Lowest Low Price Indicator"}
        Dim asNewNames() As String = New String() {"Highest High Price", "Highest Volume", "Lowest Low Price"}
        Dim anMethod() As enuMAType = New enuMAType() {enuMAType.enuExponential, enuMAType.enuSimple, enuMAType.enuTriangular, enuMAType.enuWeighted}
        Dim sFiltersTable As String
        Dim sParamsTable As String
        Dim sSQL As String
        Dim oData As DataTable
        Dim nCount As Integer
        Dim nCount2 As Integer
        Dim sName As String

        sFiltersTable = msUniqueID & "_Filters"
        sParamsTable = msUniqueID & "_Parameters"

        For nCount = 0 To asOldNames.Length - 1

            'Replace filter names with new names.
            sSQL = "SELECT * FROM [" & sFiltersTable & "] WHERE Filter='" & modDBUtils.SQLFixup(asOldNames(nCount)) & "'"
            oData = oConn.GetDataTable(sSQL, sFiltersTable)

            If oData.Rows.Count > 0 Then
                For nCount2 = 0 To oData.Rows.Count - 1
                    sName = CStr(oData.Rows(nCount2).Item("Name"))

                    ' Add method parameter to parameters table.
                    sSQL = "UPDATE [" & sParamsTable & "] SET Parameter = 1 " &
                       "WHERE Name='" & modDBUtils.SQLFixup(sName) &
                       "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)

                    sSQL = "INSERT INTO [" & sParamsTable & "] " &
                           "([Name], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " &
                           "VALUES ('" & modDBUtils.SQLFixup(sName) & "', " &
                           "0" &
                           ", '" & modDBUtils.SQLFixup("Type") & "', " &
                            CStr(False) & ", " &
                           modDBUtils.NumericToUS(enuMAType.enuExponential) & ", " &
                           modDBUtils.NumericToUS(enuMAType.enuWeighted) & ", " &
                           modDBUtils.NumericToUS(1) & ", " &
                           modDBUtils.NumericToUS(anMethod(nCount)) & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next nCount2

                ' Now update filter name.
                sSQL = "UPDATE [" & sFiltersTable & "] SET Filter = 'Moving Average' " &
                   "WHERE Filter='" & modDBUtils.SQLFixup(asOldNames(nCount)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
        Next nCount

        ' Convert some indicators with "Indicator" in the name.

        For nCount = 0 To asOldNames2.Length - 1

            'Replace filter names with new names.
            sSQL = "SELECT * FROM [" & sFiltersTable & "] WHERE Filter='" & modDBUtils.SQLFixup(asOldNames2(nCount)) & "'"
            oData = oConn.GetDataTable(sSQL, sFiltersTable)

            If oData.Rows.Count > 0 Then
                For nCount2 = 0 To oData.Rows.Count - 1
                    Dim ssOldName As String
                    Dim ssNewName As String

                    ssOldName = modDBUtils.SQLFixup(asOldNames2(nCount))
                    ssNewName = modDBUtils.SQLFixup(asNewNames(nCount))
                    ' Now update filter name.
                    sSQL = "UPDATE [" & sFiltersTable & "]" &
                           " SET [" & sFiltersTable & "].[Filter] = '" & ssNewName &
                           "' WHERE ((([" & sFiltersTable & "].[Filter])='" & ssOldName & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next nCount2
            End If
        Next nCount

    End Sub

    ''' <summary>
    ''' Splits Moving Average filters back into variants. The Type default indexes asOldNames, the
    ''' Type row is deleted, and Periods returns to position 0. For example, a Type default of 2
    ''' renames the filter to Moving Average (Triangular).
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2E(ByVal oConn As CADOConnection)
        Dim asOldNames() As String = New String() {"Moving Average (Exponential)", "Moving Average (Simple)",
                                         "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim sFiltersTable As String
        Dim sParamsTable As String
        Dim sSQL As String
        Dim oData As DataTable
        Dim oData2 As DataTable
        Dim nCount As Integer
        Dim sName As String
        Dim nValue As Integer

        sFiltersTable = msUniqueID & "_Filters"
        sParamsTable = msUniqueID & "_Parameters"


        sSQL = "SELECT * FROM [" & sFiltersTable & "] WHERE Filter='Moving Average'"
        oData = oConn.GetDataTable(sSQL, sFiltersTable)

        If oData.Rows.Count > 0 Then
            For nCount = 0 To oData.Rows.Count - 1
                sName = CStr(oData.Rows(nCount).Item("Name"))
                sSQL = "SELECT * FROM [" & sParamsTable & "] WHERE [Name] = '" & modDBUtils.SQLFixup(sName) &
                       "' AND ParameterName = 'Type'"
                oData2 = oConn.GetDataTable(sSQL, sParamsTable)

                If oData2.Rows.Count > 0 Then
                    nValue = CInt(oData2.Rows(0).Item("DefaultValue"))

                    sSQL = "DELETE * FROM [" & sParamsTable & "] WHERE [Name] = '" &
                           modDBUtils.SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
                    oConn.ExecuteNonQuery(sSQL)

                    sSQL = "UPDATE [" & sParamsTable & "] SET Parameter = 0 " &
                           "WHERE Name='" & modDBUtils.SQLFixup(sName) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)

                    sSQL = "UPDATE [" & sFiltersTable & "] SET Filter = '" & modDBUtils.SQLFixup(asOldNames(nValue)) & "'" &
                           " WHERE Name='" & modDBUtils.SQLFixup(sName) & "'"
                    oConn.ExecuteNonQuery(sSQL)
                End If
            Next nCount
        End If


    End Sub

    Private Sub ConvertFrom2005R2ETo2006R1(ByVal oConn As CADOConnection, ByVal sStrategy As String)
        ' sStrategy: to get Strategy name so we can create path
        ' 1)read filter, parameter and condition tables from 2005 R2E and save them in temp tables: 
        '    possible names: Filters05, Parameters05, Conditions05
        ' 2)Convert data to RI version (save them into their tables)
        ' 3)Create a temp collection which records check whether we have same condision with different nameRoot 
        '    if yes, then change all their names as the same
        ' 4)leave old tables, but create dataset, datatable for RI

        Dim sLong As String = Nothing
        Dim sShort As String = Nothing
        Dim sLongName As String = Nothing
        Dim sShortName As String = Nothing
        Dim sNameRoot As String
        Dim sShapeType As String
        Dim dtFilters As DataTable = Nothing
        Dim dtParams As DataTable = Nothing
        Dim dtConditions As DataTable = Nothing
        Dim dsData As DataSet = Nothing
        Dim nCount As Integer
        Dim sFilterName As String
        Dim bIgnoreScript As Boolean
        Dim asPaths() As String ' paths of scripts
        Dim atParamsName() As FilterParameters

        sNameRoot = NameRoot(sStrategy)
        'save data to temp tables first

        LoadFilters05(oConn, dtFilters, dtConditions, dtParams, dsData)

        ' The member tables now hold this block's 06 tables and receive the copied filter and
        ' parameter rows next.
        LoadFilters(oConn)
        InitFilterAndParamTable06(dtFilters, dtParams)

        ' Parameter names go through ScriptNameFix so they match the names InitParamRow wrote.
        For nCount = 0 To dtFilters.Rows.Count() - 1
            ' Get list of parameter names.
            atParamsName = LoadParamsNameWithDefaultValues(dtFilters.Rows(nCount).GetChildRows("Parameters"), True)

            GetScriptName(CStr(dtFilters.Rows(nCount).Item("Filter")), sLongName, sShortName, atParamsName, bIgnoreScript)
            sFilterName = CStr(dtFilters.Rows(nCount).Item("Name"))

            If Not bIgnoreScript Then
                ' Form conditions.
                FormConditions(sLongName, sShortName, dtFilters.Rows(nCount).GetChildRows("Conditions"), sLong, sShort)
                SaveRowIntoCondition06Table(sLong, sShort, sFilterName)
            Else
                RemoveThisFilterAndParameters(sFilterName)
            End If
        Next

        ReDim asPaths(mdtConditions.Rows.Count - 1)
        For nCount = 0 To mdtFilters.Rows.Count() - 1
            sShapeType = sNameRoot & CType(mdtFilters.Rows(nCount).Item("Name"), String)
            atParamsName = LoadParamsNameWithDefaultValues(mdtFilters.Rows(nCount).GetChildRows("Parameters"))
            SaveConditionsScripts(mdtFilters.Rows(nCount).GetChildRows("Conditions"), sStrategy, sShapeType, asPaths, atParamsName)
        Next nCount

        ' The old tables are dropped only when the generated scripts compile without error; the
        ' converted rows are written to the 06 tables either way.
        If Compile(sStrategy, False) Then
            DeleteTables05(oConn)
        End If
        SaveAll05Into06(oConn)

        ' The member tables are cleared after saving; LoadSettings reloads them through
        ' LoadFilters once CheckVersion returns.
        mdsData.Clear()
        mdtFilters.Clear()
        mdtConditions.Clear()
        mdtParameters.Clear()

    End Sub

    Private Sub ConvertFrom2006R1To2006R1A(ByVal oConn As CADOConnection)
        AlterConditionField(oConn)
    End Sub

    ''' <summary>
    ''' Deletes a filter's parameter rows, then its filter row found by primary key. A missing
    ''' filter row is ignored.
    ''' </summary>
    Private Sub RemoveThisFilterAndParameters(ByVal sFilterName As String)
        Dim oRows() As DataRow
        Dim oRow As DataRow
        Dim nCount As Integer

        oRows = mdtParameters.Select("Name ='" & SQLFixup(sFilterName) & "'")
        If Not oRows Is Nothing Then
            For nCount = 0 To oRows.Length - 1
                oRows(nCount).Delete()
            Next
        End If

        oRow = mdtFilters.Rows.Find(sFilterName)
        If Not oRow Is Nothing Then
            oRow.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Writes a _Long or _Short script for each condition row that is not empty and not commented
    ''' out, overwriting existing files. Each path is stored at the row's index in asPaths.
    ''' </summary>
    Private Sub SaveConditionsScripts(ByVal oRows() As DataRow, _
    ByVal sStrategy As String, _
    ByVal sFileName As String, _
    ByRef asPaths() As String, _
    ByVal oParamsList() As FilterParameters)
        Dim nCount As Integer
        Dim sName As String
        Dim sScript As String
        Dim sParamsCode As String
        Dim bLong As Boolean

        sFileName = NSHIDE.ScriptNameFix(sFileName).Trim
        For nCount = 0 To oRows.Length - 1
            If CType(oRows(nCount).Item("bLong"), Boolean) Then
                sName = sFileName & "_Long"
                bLong = True
            Else
                sName = sFileName & "_Short"
                bLong = False
            End If
            sScript = CStr(oRows(nCount).Item("Expression")).Trim
            If sScript.Length > 0 Then
                sParamsCode = AddParametersIntoScript(oParamsList, sScript)
                If Not sScript.Trim.StartsWith("'") Then
                    asPaths(nCount) = SaveScript(sName, sScript, sParamsCode, enumVBAScriptType.enuFilter, sStrategy, True, bLong)
                End If
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Copies filter and parameter rows from the old tables into the 06 tables. The old Filter type
    ''' column is not carried over, and parameter names go through ScriptNameFix.
    ''' </summary>
    Private Sub InitFilterAndParamTable06(ByVal dtFilters As DataTable, ByVal dtParams As DataTable)
        Dim oRow As DataRow
        Dim nCount As Integer

        For nCount = 0 To dtFilters.Rows.Count - 1
            oRow = mdtFilters.NewRow
            InitFilterRow(oRow, dtFilters.Rows(nCount), False)
            mdtFilters.Rows.Add(oRow)
        Next

        For nCount = 0 To dtParams.Rows.Count - 1
            oRow = mdtParameters.NewRow
            InitParamRow(oRow, dtParams.Rows(nCount), False)
            mdtParameters.Rows.Add(oRow)
        Next
    End Sub

    ''' <summary>
    ''' bUpdate True leaves the target's key column unchanged.
    ''' </summary>
    Private Sub InitFilterRow(ByRef toRow As DataRow, ByVal FromRow As DataRow, ByVal bUpdate As Boolean)
        If Not bUpdate Then
            toRow.Item("Name") = FromRow.Item("Name")
        End If
        toRow.Item("Enabled") = FromRow.Item("Enabled")
        toRow.Item("Optimize") = FromRow.Item("Optimize")
    End Sub

    Private Sub InitParamRow(ByRef toRow As DataRow, ByVal FromRow As DataRow, ByVal bUPdate As Boolean)
        If Not bUPdate Then
            toRow.Item("Name") = FromRow.Item("Name")
            toRow.Item("ParameterName") = NSHIDE.ScriptNameFix(CStr(FromRow.Item("ParameterName"))).Trim
        End If
        toRow.Item("Optimize") = FromRow.Item("Optimize")
        toRow.Item("MinValue") = FromRow.Item("MinValue")
        toRow.Item("MaxValue") = FromRow.Item("MaxValue")
        toRow.Item("Increment") = FromRow.Item("Increment")
        toRow.Item("DefaultValue") = FromRow.Item("DefaultValue")
    End Sub

    ''' <summary>
    ''' Optionally regenerates the scripts, then compiles the strategy's VBA project with the
    ''' settings date. Success means no error text, either Nothing or empty, came back.
    ''' </summary>
    Friend Function Compile(ByVal sStrategy As String, ByVal bSaveScripts As Boolean) As Boolean
        If bSaveScripts Then
            SaveScripts(sStrategy)
        End If
        Dim sError As String = Nothing
        CIDE.GetInstance.Compile(enuVBACompileProject.enuStrategy, sStrategy, False, False, False, False, mdSettingsDate, sError)
        If sError Is Nothing OrElse sError.Length = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Compiles with no strategy name. Success here only requires the error text to be Nothing.
    ''' </summary>
    Private Function Compile() As Boolean
        Dim sError As String = Nothing
        CIDE.GetInstance.Compile(enuVBACompileProject.enuStrategy, "", False, False, False, False, mdSettingsDate, sError)
        If sError Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Turns Expression into a MEMO column in place, keeping the existing rows.
    ''' </summary>
    Private Sub AlterConditionField(ByVal oConn As CADOConnection)
        Dim sStr As String

        sStr = "ALTER TABLE [" & msUniqueID & "_Conditions06]" & " " & _
        "ALTER COLUMN Expression MEMO"

        oConn.ExecuteNonQuery(sStr)

    End Sub

#Region " Private INI helpers "
    ''' <summary>
    ''' Fills the old tables with one disabled filter per known indicator, two sample conditions per
    ''' side, and default parameters for every parameter that is neither Boolean nor a back-test
    ''' period. It then writes all three tables back.
    ''' </summary>
    Private Sub CreateTests(ByVal dtFilters As DataTable, ByVal dtConditions As DataTable, ByVal dtParams As DataTable, ByVal oConn As CADOConnection)
        Dim nCount As Integer
        Dim oRow As DataRow
        Dim nParam As Integer
        Dim sSQL As String
        Dim oIndi As CallaRo.CIndicatorBase
        Dim sClassName As String

        ' Force the filters table to get all the indicators that have been developed.
        For nCount = 0 To gcolAllIndicators.Count - 1
            If dtFilters.Rows.Find(CStr(gcolAllIndicators.GetKey(nCount))) Is Nothing Then
                sClassName = CStr(gcolAllIndicators.GetByIndex(nCount))
                oIndi = CVotingEngineLib.CreateIndicatorObject(sClassName)

                oRow = dtFilters.NewRow
                oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("Filter") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("Enabled") = CBool(False)
                oRow.Item("Optimize") = CBool(False)
                dtFilters.Rows.Add(oRow)

                ' Now add a dummy filter for each indicator.
                oRow = dtConditions.NewRow
                oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("ConditionNum") = 0
                oRow.Item("bLong") = True
                oRow.Item("Indicator") = "Indicator"
                oRow.Item("Operator") = ">"
                oRow.Item("Value") = "High Price"
                oRow.Item("ValueFloat") = 0
                oRow.Item("NumBarsAgo") = 0
                oRow.Item("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRow)
                oRow = dtConditions.NewRow
                oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("ConditionNum") = 0
                oRow.Item("bLong") = CBool(False)
                oRow.Item("Indicator") = "Indicator"
                oRow.Item("Operator") = "<"
                oRow.Item("Value") = "Close Price"
                oRow.Item("ValueFloat") = 0
                oRow.Item("NumBarsAgo") = 0
                oRow.Item("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRow)

                oRow = dtConditions.NewRow
                oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("ConditionNum") = 1
                oRow.Item("bLong") = True
                oRow.Item("Indicator") = "Indicator"
                oRow.Item("Operator") = ">"
                oRow.Item("Value") = "Float"
                oRow.Item("ValueFloat") = 20
                oRow.Item("NumBarsAgo") = 0
                oRow.Item("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRow)
                oRow = dtConditions.NewRow
                oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                oRow.Item("ConditionNum") = 1
                oRow.Item("bLong") = CBool(False)
                oRow.Item("Indicator") = "Float"
                oRow.Item("Operator") = "<"
                oRow.Item("Value") = "Indicator"
                oRow.Item("ValueFloat") = 0
                oRow.Item("NumBarsAgo") = 1
                oRow.Item("IndicatorFloat") = 50

                dtConditions.Rows.Add(oRow)

                ' Let's create some default parameters.
                For nParam = 0 To oIndi.NumParameters - 1
                    If oIndi.ParameterType(nParam) <> enuParamType.enuBoolean AndAlso oIndi.ParameterType(nParam) <> enuParamType.enuBackTestPeriod Then
                        oRow = dtParams.NewRow
                        oRow.Item("Name") = CStr(gcolAllIndicators.GetKey(nCount))
                        oRow.Item("Parameter") = CInt(nParam)
                        oRow.Item("ParameterName") = oIndi.ParameterName(nParam)
                        oRow.Item("Optimize") = oIndi.ParameterOptimized(nParam)
                        oRow.Item("MinValue") = oIndi.ParameterMinValue(nParam)
                        oRow.Item("MaxValue") = oIndi.ParameterMaxValue(nParam)
                        oRow.Item("Increment") = oIndi.ParameterIncrementValue(nParam)
                        oRow.Item("DefaultValue") = oIndi.ParameterFixedValue(nParam)
                        dtParams.Rows.Add(oRow)
                    End If
                Next nParam
            End If
        Next nCount

        ' Need to re-update the database everytime we open the block.  This is needed in order to deal with new indicators.
        sSQL = "SELECT * FROM [" & msUniqueID & "_Filters] ORDER BY Name ASC"
        oConn.Update(dtFilters, sSQL)
        sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions] ORDER BY Name ASC"
        oConn.Update(dtConditions, sSQL)
        sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
        oConn.Update(dtParams, sSQL)

    End Sub

#End Region

#Region " Type definitions "

    ''' <summary>
    ''' Values are stored as integers in the FilterMethod setting, so existing numbers must not
    ''' change.
    ''' </summary>
    Friend Enum enuFilterMethod
        enuAny = 0
        enuPercent = 1
        enuAll = 2
    End Enum

    ''' <summary>
    ''' Values are stored as the Type parameter default and used as indexes into asOldNames, so
    ''' their order must match that array.
    ''' </summary>
    Private Enum enuMAType
        enuExponential = 0
        enuSimple = 1
        enuTriangular = 2
        enuWeighted = 3
    End Enum

    ''' <summary>
    ''' Runtime state of one filter. As a structure, a copy shares its arrays and CVBAFilter
    ''' references but not its scalar fields, which is why changes are stored by replacing the
    ''' collection item.
    ''' </summary>
    Friend Structure TypeFilterInfo
        Public sName As String
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public sLongCondition As String
        Public sShortCondition As String
        Public sLongPath As String
        Public sShortPath As String
        ''' <summary>
        ''' Wrappers for the two scripts. Each is Nothing when that side has no condition, is
        ''' commented out, or was loaded without a strategy name.
        ''' </summary>
        Public oLongVBAFunc As CVBAFilter
        Public oShortVBAFunc As CVBAFilter
        ''' <summary>
        ''' Length of every parameter array below.
        ''' </summary>
        Public nNumParameter As Integer
        Public asParamNames() As String
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        ''' <summary>
        ''' Filled by OptimizeFilter, which first seeds it with the defaults.
        ''' </summary>
        Public afOptParam() As Single
        Public afDefParam() As Single


        Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub

        ''' <summary>
        ''' Copies every field except the name, with arrays copied by reference. With
        ''' bWithVBADelegate the VBA objects move too, and the target's own, different objects are
        ''' disposed first.
        ''' </summary>
        Public Shared Sub CopyFilter(ByVal oFromFilter As TypeFilterInfo, ByRef oToFilter As TypeFilterInfo, ByVal bWithVBADelegate As Boolean)
            oToFilter.nNumParameter = oFromFilter.nNumParameter
            oToFilter.sLongCondition = oFromFilter.sLongCondition
            oToFilter.sLongPath = oFromFilter.sLongPath
            oToFilter.sShortCondition = oFromFilter.sShortCondition
            oToFilter.sShortPath = oFromFilter.sShortPath

            oToFilter.abOptimize = oFromFilter.abOptimize
            oToFilter.afDefParam = oFromFilter.afDefParam
            oToFilter.afIncParam = oFromFilter.afIncParam
            oToFilter.afMaxParam = oFromFilter.afMaxParam
            oToFilter.afMinParam = oFromFilter.afMinParam
            oToFilter.afOptParam = oFromFilter.afOptParam
            oToFilter.asParamNames = oFromFilter.asParamNames
            oToFilter.bEnabled = oFromFilter.bEnabled
            oToFilter.bOptimize = oFromFilter.bOptimize

            If bWithVBADelegate Then
                If Not oToFilter.oLongVBAFunc Is Nothing AndAlso oToFilter.oLongVBAFunc IsNot oFromFilter.oLongVBAFunc Then
                    oToFilter.oLongVBAFunc.Dispose()
                End If
                If Not oToFilter.oShortVBAFunc Is Nothing AndAlso oToFilter.oShortVBAFunc IsNot oFromFilter.oShortVBAFunc Then
                    oToFilter.oShortVBAFunc.Dispose()
                End If
                oToFilter.oLongVBAFunc = oFromFilter.oLongVBAFunc
                oToFilter.oShortVBAFunc = oFromFilter.oShortVBAFunc
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' Parameter description used during conversion and when generating #Param headers.
    ''' </summary>
    Public Structure FilterParameters
        Public sFilterName As String
        Public sName As String
        Public fMin As Single
        Public fMax As Single
        Public fIncrement As Single
        Public fDefault As Single
        Public bOptimize As Boolean

        Public Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub
    End Structure

    ''' <summary>
    ''' Filter-data details for the optimizer callback: whether the filter data differs from the
    ''' vote data, and the filter record range.
    ''' </summary>
    Private Structure TypeOptimizationInfo
        Public bDiffDP As Boolean
        Public oDPFilter As CNSDPBase
        Public nStartRecFilter As Integer
        Public nNumRecFilter As Integer
    End Structure

    ''' <summary>
    ''' Orders parameter rows by ParameterName without regard to case. This fixes the index order of
    ''' every parameter array.
    ''' </summary>
    Friend Class ParameterComparator
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Return StrComp(CStr(CType(x, DataRow).Item("ParameterName")), CStr(CType(y, DataRow).Item("ParameterName")), CompareMethod.Text)
        End Function

    End Class
#End Region

    ''' <summary>
    ''' Releases the VBA filter objects; the tables and settings are left in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CleanVBAObjs()
    End Sub

    ''' <summary>
    ''' Builds one #Param "name", default line per parameter, with a period as decimal separator.
    ''' For example, Period 14 and Level 0.5 give #Param "Period", 14 and #Param "Level", 0.5. It
    ''' returns Nothing when there are no parameters.
    ''' </summary>
    Private Function AddParametersIntoScript(ByVal tFilterInfo As TypeFilterInfo, ByVal sScript As String) As String
        Dim nCount As Integer
        Dim sParamsCode As String = Nothing
        Dim sQuote As String = """"
        Dim ci As New System.Globalization.CultureInfo("en-US")
        ci.NumberFormat.NumberDecimalSeparator = "."

        For nCount = 0 To tFilterInfo.nNumParameter - 1
            sParamsCode &= "#Param " & sQuote & tFilterInfo.asParamNames(nCount) & sQuote _
            & ", " & tFilterInfo.afDefParam(nCount).ToString(ci) & vbCrLf
        Next
        Return sParamsCode
    End Function

    ''' <summary>
    ''' For example, a path ending Alpha.ots with ID Blk gives _Alpha_Blk_; script names then append
    ''' the filter name.
    ''' </summary>
    Private Function NameRoot(ByVal sPath As String) As String
        Return "_" & IO.Path.GetFileNameWithoutExtension(sPath) & "_" & msUniqueID & "_"
    End Function

    ' This method is passed as a delegate to the form and is invoked when changing filter names in the grid.
    Private Sub UpdateVBAFunctionName(ByVal sOldName As String, ByVal sNewName As String)
        Dim nCount As Integer
        Dim oFilterOld As TypeFilterInfo
        Dim oFilterNew As TypeFilterInfo
        sOldName = sOldName.Trim
        sNewName = sNewName.Trim
        ' Finds the filter by case-insensitive name and builds a replacement under the new name,
        ' with script paths rewritten from _old_ to _new_ and new CVBAFilter objects for them. It
        ' then disposes the old objects and swaps the collection item.
        For nCount = 1 To mcolFilters.Count
            oFilterOld = DirectCast(mcolFilters.Item(nCount), TypeFilterInfo)

            If StrComp(oFilterOld.sName, sOldName, CompareMethod.Text) = 0 Then
                oFilterNew = New TypeFilterInfo(sNewName)
                TypeFilterInfo.CopyFilter(oFilterOld, oFilterNew, False)
                If Not oFilterNew.sLongPath Is Nothing AndAlso oFilterNew.sLongPath.Length <> 0 Then
                    oFilterNew.sLongPath = oFilterNew.sLongPath.Replace("_" & sOldName & "_", "_" & sNewName & "_")
                End If
                If Not oFilterNew.sShortPath Is Nothing AndAlso oFilterNew.sShortPath.Length <> 0 Then
                    oFilterNew.sShortPath = oFilterNew.sShortPath.Replace("_" & sOldName & "_", "_" & sNewName & "_")
                End If
                If Not String.IsNullOrEmpty(oFilterNew.sLongPath) Then oFilterNew.oLongVBAFunc = New CVBAFilter(oFilterNew.sLongPath)
                If Not String.IsNullOrEmpty(oFilterNew.sShortPath) Then oFilterNew.oShortVBAFunc = New CVBAFilter(oFilterNew.sShortPath)
                CleanVBAObjs(oFilterOld)
                mcolFilters.Remove(oFilterOld.sName)
                mcolFilters.Add(oFilterNew, oFilterNew.sName)
                Exit For
            End If
        Next
    End Sub

    'the function is used to sign when the fMaxValue and fMinvalue is larger than the limit of the double
    Friend Shared Function CheckLimitsOfParameters(ByVal fDataValue As Double, ByVal bSingle As Boolean) As Boolean
        ' Values strictly below Single.MaxValue or Integer.MaxValue pass; a value equal to the
        ' limit fails.
        If bSingle AndAlso fDataValue < Single.MaxValue Then
            Return True
        ElseIf Not bSingle AndAlso fDataValue < Integer.MaxValue Then
            Return True
        Else
            Return False
        End If

    End Function

    ' The function is used to check whether the max or min value is larger than the limits of sigle or int32 or not
    Friend Shared Function CheckLimitsOfParameters(ByVal sDataValue As String, ByVal bSingle As Boolean) As Boolean
        Dim sValue As String
        Dim nPos As Integer
        Dim nLimit As Integer
        ' Counts the characters before the first period: 38 or more fails for Single, and 10 or
        ' more fails for Integer. For example, 2147483647 has 10 digits and fails, while 999999999
        ' passes. A minus sign counts as a character.
        If bSingle Then
            ' Only the number of digits before the decimal point is checked.
            nLimit = 38
        Else
            nLimit = 10 '= Integer.MaxValue "2147483647"
        End If
        nPos = sDataValue.IndexOf(".")
        If nPos < 0 Then
            sValue = sDataValue
        Else
            sValue = sDataValue.Substring(0, nPos)
        End If
        If sValue.Length < nLimit Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Prepares and saves a filter script. Newlines become spaces, and a single comparison gets
    ''' variables and Plot calls from GetFullScriptWithPlot. A non-plottable expression gets Return
    ''' in front unless it already starts with it, and the #Param header goes on top. The saved path
    ''' is registered and returned trimmed; an empty script returns Nothing.
    ''' </summary>
    Friend Shared Function SaveScript(ByVal sFullName As String, ByVal sScript As String, ByVal sParamsCode As String, _
        ByVal nType As CallaRo.enumVBAScriptType, ByVal sStrategy As String, ByVal bOverWrite As Boolean, ByVal bLong As Boolean) As String
        Dim sFullPath As String
        Dim bPlottable As Boolean = False

        If sScript Is Nothing OrElse sScript.Length = 0 Then
            Return Nothing
        End If

        sScript = sScript.Replace(vbCrLf, " ").Trim
        If Not sScript.StartsWith("'") Then
            sScript = GetFullScriptWithPlot(sScript, bLong, bPlottable)
        End If
        If Not bPlottable Then
            ' InStr is 1-based, so only an expression that already starts with Return is left as
            ' it is.
            If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
                sScript = "Return " & sScript
            End If
        End If
        sScript = sParamsCode & sScript
        sFullPath = CIDE.SaveScript(nType, sStrategy, sFullName, sScript, bOverWrite)
        UpdateFilterPathCollection(sFullPath)
        Return sFullPath.Trim
    End Function

    ''' <summary>
    ''' Adds the alias only when it is absent; an existing entry is not replaced.
    ''' </summary>
    Friend Shared Sub UpdateFilterPathCollection(ByVal sPath As String)
        Dim sAliasName As String

        If sPath IsNot Nothing Then
            sAliasName = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(sPath)

            If Not gcolAllfiltersPath.ContainsKey(sAliasName) Then
                gcolAllfiltersPath.Add(sAliasName, sPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds gcolAllfiltersPath without paths containing _strategy_. At block level, it drops
    ''' paths containing either _strategy_ or _block_. Empty names leave the map unchanged.
    ''' </summary>
    Friend Shared Sub CleanPartCollection(ByVal sStrategy As String, ByVal sBlock As String, _
        ByVal bStrategyLevel As Boolean)
        Dim colTempPath As SortedList
        Dim sName As String
        Dim nCount As Integer
        colTempPath = CType(gcolAllfiltersPath.Clone, SortedList)
        If bStrategyLevel AndAlso Not (sStrategy Is Nothing OrElse sStrategy.Length = 0) Then
            gcolAllfiltersPath.Clear()
            For nCount = 0 To colTempPath.Count - 1
                sName = CStr(colTempPath.GetByIndex(nCount))
                If InStr(sName, "_" & sStrategy & "_", CompareMethod.Text) <= 0 Then
                    gcolAllfiltersPath.Add(colTempPath.GetKey(nCount), colTempPath.GetByIndex(nCount))
                End If
            Next
        End If

        If Not bStrategyLevel AndAlso Not (sStrategy Is Nothing OrElse sStrategy.Length = 0) AndAlso _
        Not (sBlock Is Nothing OrElse sBlock.Length = 0) Then
            gcolAllfiltersPath.Clear()
            For nCount = 0 To colTempPath.Count - 1
                sName = CStr(colTempPath.GetByIndex(nCount))
                If InStr(sName, "_" & sStrategy & "_", CompareMethod.Text) <= 0 AndAlso _
              InStr(sName, "_" & sBlock & "_", CompareMethod.Text) <= 0 Then
                    gcolAllfiltersPath.Add(colTempPath.GetKey(nCount), colTempPath.GetByIndex(nCount))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Removes every entry whose path contains _sNameRoot_, ignoring case.
    ''' </summary>
    Friend Shared Sub CleanPartCollection(ByVal sNameRoot As String)
        Dim colTempPath As SortedList
        Dim sName As String
        Dim nCount As Integer

        colTempPath = CType(gcolAllfiltersPath.Clone, SortedList)
        If Not (sNameRoot Is Nothing OrElse sNameRoot.Length = 0) Then
            gcolAllfiltersPath.Clear()
            For nCount = 0 To colTempPath.Count - 1
                sName = CStr(colTempPath.GetByIndex(nCount))
                If InStr(sName, "_" & sNameRoot & "_", CompareMethod.Text) <= 0 Then
                    gcolAllfiltersPath.Add(colTempPath.GetKey(nCount), colTempPath.GetByIndex(nCount))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes entries under the name root whose path contains the name of any compile error. It
    ''' iterates backward so RemoveAt does not skip entries.
    ''' </summary>
    Friend Shared Sub CleanPartCollection(ByVal tErrors() As CALMEVIA.CIDE.VBAErrorMsg, ByVal sNameRoot As String)
        Dim sName As String
        Dim nCount As Integer
        Dim nCount2 As Integer
        '  clean up  the bad scripts
        If Not (sNameRoot Is Nothing OrElse sNameRoot.Length = 0) AndAlso Not tErrors Is Nothing Then
            For nCount = gcolAllfiltersPath.Count - 1 To 0 Step -1
                sName = CStr(gcolAllfiltersPath.GetByIndex(nCount))
                If InStr(sName, "_" & sNameRoot & "_", CompareMethod.Text) > 0 Then
                    For nCount2 = 0 To tErrors.Length - 1
                        If InStr(sName, tErrors(nCount2).sName, CompareMethod.Text) > 0 Then
                            gcolAllfiltersPath.RemoveAt(nCount)
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns a single comparison into code that stores both sides in variables, plots them (green
    ''' for long, red for short) and returns the comparison on those variables. Any logical
    ''' operator, or other than exactly two relational pieces, returns the script unchanged with
    ''' bPlottable False. A trailing apostrophe comment is cut off.
    ''' </summary>
    Private Shared Function GetFullScriptWithPlot(ByVal sScript As String, ByVal bLong As Boolean, ByRef bPlottable As Boolean) As String
        Dim asLogicalOps() As String = {"AndAlso", "OrElse", "Or", "And", "Xor", "Not"}
        Dim sRelational As String
        Dim sCode As String = ""
        Dim asPieces() As String
        Dim sVar1 As String
        Dim sVar2 As String
        Dim sComment As String
        Dim nLabel As Integer

        Try
            bPlottable = True
            If CParserUtils.IndexOfAnyInString(sScript, asLogicalOps, True) <> -1 Then
                bPlottable = False
                Return sScript
            End If
            nLabel = 1
            If sScript.IndexOf("'"c) <> -1 Then
                sComment = sScript.Substring(sScript.IndexOf("'"c))
                sScript = Left(sScript, sScript.IndexOf("'"c))
            End If
            sRelational = CParserUtils.GetRelationalPiece(sScript)
            nLabel = 2
            asPieces = sRelational.Split("|"c)
            If asPieces.Length <> 2 Then
                bPlottable = False
                Return sScript
            End If
            nLabel = 3
            asPieces = CParserUtils.MoveLongestFnFront(asPieces)
            nLabel = 4
            sVar1 = "_NATempArr1"
            sCode = "Dim " & sVar1 & " As Single" & vbCrLf
            sVar2 = "_NATempArr2"
            sCode = sCode & "Dim " & sVar2 & " As Single" & vbCrLf
            sCode = sCode & sVar1 & " = " & asPieces(0) & vbCrLf
            sCode = sCode & sVar2 & " = " & asPieces(1) & vbCrLf
            nLabel = 5
            If bLong Then
                sCode = sCode & "Plot(""1"", " & sVar1 & ", Green)" & vbCrLf
                sCode = sCode & "Plot(""2"", " & sVar2 & ", Green)" & vbCrLf
            Else
                sCode = sCode & "Plot(""1"", " & sVar1 & ", Red)" & vbCrLf
                sCode = sCode & "Plot(""2"", " & sVar2 & ", Red)" & vbCrLf
            End If
            sScript = CParserUtils.ReplaceStringWith(sScript, asPieces(0).Trim, sVar1)
            sScript = CParserUtils.ReplaceStringWith(sScript, asPieces(1).Trim, sVar2)
            sCode = sCode & "Return " & sScript
            Return sCode
        Catch ex As Exception
            CallaRo.modOTError.Log("GetFullScriptPlot: label is " & nLabel & ", script is " & sCode & ", message is " & ex.Message)
            Throw New CException(Err.Number, Err.Description, ex)
        Finally
            If Err.Number <> 0 Then
                CallaRo.modOTError.Log("GetFullScriptPlot: label is " & nLabel & ", script is " & sScript & " and parserd code is " & sCode)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Defaults to names without ScriptNameFix.
    ''' </summary>
    Friend Shared Function LoadParamsNameWithDefaultValues(ByVal oRow() As DataRow) As FilterParameters()
        Return LoadParamsNameWithDefaultValues(oRow, False)
    End Function

    ''' <summary>
    ''' One struct per parameter row, with the trimmed name and the default value. Returns Nothing
    ''' when there are no rows.
    ''' </summary>
    Friend Shared Function LoadParamsNameWithDefaultValues(ByVal oRow() As DataRow, ByVal bFixName As Boolean) As FilterParameters()
        If oRow Is Nothing OrElse oRow.Length = 0 Then
            Return Nothing
        End If

        Dim nCount As Integer
        Dim atParams() As FilterParameters
        ReDim atParams(oRow.Length - 1)
        For nCount = 0 To oRow.Length - 1
            If bFixName Then
                atParams(nCount) = New FilterParameters(NSHIDE.ScriptNameFix(CStr(oRow(nCount).Item("ParameterName"))).Trim)
            Else
                atParams(nCount) = New FilterParameters(CStr(oRow(nCount).Item("ParameterName")).Trim)
            End If
            atParams(nCount).fDefault = CSng(oRow(nCount).Item("DefaultValue"))
        Next
        Return atParams
    End Function

    ''' <summary>
    ''' Same result built from parallel arrays. nNumParams = 0 gives Nothing, so
    ''' AddParametersIntoScript then returns Nothing too.
    ''' </summary>
    Private Function LoadParamsNameWithDefaultValuesEx(ByVal nNumParams As Integer, ByVal asNames() As String, ByVal afDefaultValues() As Single, ByVal bFixName As Boolean) As FilterParameters()
        If nNumParams = 0 Then
            Return Nothing
        End If

        Dim nCount As Integer
        Dim atParams() As FilterParameters
        ReDim atParams(nNumParams - 1)
        For nCount = 0 To nNumParams - 1
            If bFixName Then
                atParams(nCount) = New FilterParameters(NSHIDE.ScriptNameFix(asNames(nCount)).Trim)
            Else
                atParams(nCount) = New FilterParameters(asNames(nCount).Trim)
            End If
            atParams(nCount).fDefault = afDefaultValues(nCount)
        Next
        Return atParams
    End Function

    ''' <summary>
    ''' Nothing in gives Nothing out; otherwise one #Param line per entry.
    ''' </summary>
    Friend Shared Function AddParametersIntoScript(ByVal atParams() As FilterParameters, ByVal sScript As String) As String
        Dim nCount As Integer
        Dim sParamsCode As String = ""
        Dim sQuote As String = """"
        Dim ci As New System.Globalization.CultureInfo("en-US")
        ci.NumberFormat.NumberDecimalSeparator = "."

        If atParams Is Nothing Then
            Return Nothing
        End If

        For nCount = 0 To atParams.Length - 1
            sParamsCode = sParamsCode & "#Param " & sQuote & atParams(nCount).sName & sQuote _
            & ", " & atParams(nCount).fDefault.ToString(ci) & vbCrLf
        Next
        Return sParamsCode
    End Function

    ''' <summary>
    ''' Warns when the increment is zero, and asks for confirmation when the step count reaches
    ''' ITERATION or passes the Integer range. For example, min 0, max 500 and increment 0.25 give
    ''' 2000 steps and a prompt, while increment 1 gives 500 and passes quietly.
    ''' </summary>
    Friend Shared Function CheckIterations(ByVal fMax As Single, ByVal fMin As Single, ByVal fInc As Single) As Boolean
        If fInc = 0 Then
            MsgBox(CallaRo.modLocalize.TL("There will be infinite iterations, please give a valid increment value?"), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Infinite iterations"))
            Return False
        Else
            Dim nIterations As Integer
            Dim bTooMany As Boolean
            Dim fIterations As Single = Math.Abs(fMax - fMin) / fInc

            If Not CheckLimitsOfParameters(fIterations, False) Then
                nIterations = Integer.MaxValue
                bTooMany = True
            Else
                nIterations = CInt(fIterations)
                If nIterations < ITERATION Then
                    bTooMany = False
                Else
                    bTooMany = True
                End If
            End If

            If bTooMany Then
                If MsgBox(CallaRo.modLocalize.TL("There will be over %1 times of iterations, do you still want to do it?", nIterations), MsgBoxStyle.YesNo, CallaRo.modLocalize.TL("Too many iterations")) = MsgBoxResult.No Then
                    Return False
                End If
            End If
            Return True
        End If
    End Function

#Region " VBA Script Notifier Interface Implementation "

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Return Name()
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As CallaRo.enumNotifyPriority
        Get
            Return enumNotifyPriority.enuFilterGuard
        End Get
    End Property

    ''' <summary>
    ''' For indicator script types, recompiles once when an enabled filter's condition calls the
    ''' script's name followed by an opening parenthesis. The name is the ProgID text after the
    ''' first period.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As CallaRo.enumVBAScriptType, ByVal sProgID As String)
        Dim oFilter As TypeFilterInfo
        Dim sScriptName As String = Nothing

        If nType = enumVBAScriptType.XIND OrElse nType = enumVBAScriptType.XEIND Then
            If Not mcolFilters Is Nothing Then
                If sProgID.IndexOf(".") <> -1 Then
                    sScriptName = sProgID.Substring(sProgID.IndexOf("."c) + 1)
                End If

                For Each oFilter In mcolFilters
                    If Not sScriptName Is Nothing AndAlso sScriptName.Length > 0 _
                    AndAlso oFilter.bEnabled _
                    AndAlso (InStr(oFilter.sLongCondition, sScriptName & "(", CompareMethod.Text) > 0 _
                    OrElse InStr(oFilter.sShortCondition, sScriptName & "(", CompareMethod.Text) > 0) Then
                        Compile()
                        Exit Sub
                    End If
                Next oFilter
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stamps the settings date, then recompiles once when any changed indicator script is called
    ''' by an enabled filter's condition, matched the same way as in VBAScriptDeleted.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As CallaRo.enumVBAScriptType, ByRef asProgID() As String)
        Dim oFilter As TypeFilterInfo
        Dim nIndex As Integer
        Dim sScriptName As String = Nothing

        mdSettingsDate = Now

        If Not mcolFilters Is Nothing Then
            For nIndex = 0 To asProgID.Length - 1
                If CType(anType.GetValue(nIndex), enumVBAScriptType) = enumVBAScriptType.XIND _
               OrElse CType(anType.GetValue(nIndex), enumVBAScriptType) = enumVBAScriptType.XEIND Then
                    If CType(asProgID.GetValue(nIndex), String).IndexOf(".") <> -1 Then
                        sScriptName = CType(asProgID.GetValue(nIndex), String).Substring(CType(asProgID.GetValue(nIndex), String).IndexOf(".") + 1)
                    End If

                    For Each oFilter In mcolFilters
                        If Not sScriptName Is Nothing AndAlso sScriptName.Length > 0 _
                        AndAlso oFilter.bEnabled _
                        AndAlso (InStr(oFilter.sLongCondition, sScriptName & "(", CompareMethod.Text) > 0 _
                        OrElse InStr(oFilter.sShortCondition, sScriptName & "(", CompareMethod.Text) > 0) Then
                            Compile()
                            Exit Sub
                        End If
                    Next oFilter
                End If
            Next
        End If
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        'Normaly sub serve like event notification that cycle of repetable calls for script changes has finished
        'and is introduced mostly for reason to set to false CBaseOrganization.Filter_Changed variable if it was true.
        'Sub can be used for other kinds of process finalisation but generally should be empty.
    End Sub

#End Region

End Class
