' Holds order-execution settings (entry, exit and re-entry) and a set of stops for a strategy, and
' stores them in four database tables whose names start with the block's unique ID, plus a
' key/value settings store handled through CIni. LoadSettings opens the strategy database, creates
' any missing tables, runs the version, validation and update steps, loads the stops, and then
' calls ApplySettings to rebuild execution settings and stop objects from the stored values.
' SaveSettings writes the tables back, either in place or into a fresh file. EditSettingsEx and
' SetParameters change the in-memory tables and the mcolStops cache, and both end by resetting
' cached stops. Analyze hands the work to AnalyzePC for one period.
Imports System.Runtime.Serialization
Imports System.IO
Imports CallaRo
Imports PelviLix
Imports NSIndicators

<Serializable()> _
Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, ISerializable

#Region " Instance variables "
    'NOTE: See also modSDK.bas: CBlockStops related variables and functions
    Private msLastSymbol As String = ""
    ''' <summary>
    ''' Cached exit records: the constructor starts this as an empty array with mnNumCachedExits at
    ''' zero, and mbCacheExits copies the global gbCacheExits setting.
    ''' </summary>
    Private matExits() As tCachedExits
    Private mnNumCachedExits As Integer
    Private mbCacheExits As Boolean
    Private mbUseEntries As Boolean
    ''' <summary>
    ''' Keyed by stop name, with TypeStopInfo values. SetParameters adds an entry when a stop is
    ''' enabled and removes it when the stop is disabled. The Stops property reads the values in
    ''' sorted key order.
    ''' </summary>
    Private mcolStops As SortedList

    Private mbReversingSignals As Boolean

    Private mtEntryExecution As TypeEntryExecution
    Private mtExitExecution As TypeExitExecution
    Private mtReEntryExecution As TypeReEntryExecution

    ''' <summary>
    ''' mdtStops and mdtParameters are joined on their "Stop" columns in mdsData by a relation named
    ''' "Parameters". GetParameterList and SetParameters rely on that relation through GetChildRows.
    ''' </summary>
    Private mdtStops As DataTable
    Private mdtParameters As DataTable

    ''' <summary>
    ''' The entry and re-entry parameter tables are saved and copied alongside the others but are
    ''' not part of the relation.
    ''' </summary>
    Private mdtEntryParameters As DataTable
    Private mdtReEntryParameters As DataTable

    Private mdsData As DataSet

    ''' <summary>
    ''' Voting settings for this block. The constructor sets a zero tolerance and the extended "any"
    ''' vote method.
    ''' </summary>
    Private moVote As New CBlockVoting
    Private msStrategyPath As String
    Private msStrategyDisplayName As String
    Private msStrategyPassWord As String

    Private mbMechanicalExits As Boolean        'test if any stop grabbing exits
    Private mbAIStrategy As Boolean
#End Region

#Region " Construction "
    ''' <summary>
    ''' Builds a block that is ready to be edited or loaded: no stops, an empty exit cache, and
    ''' entries enabled for both directions at market on close, with exits at market on close and
    ''' re-entry off.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Unique Strategy Block ID
        msUniqueID = MyBase.GetType.ToString

        ' A new block starts dirty, so it counts as unsaved until SaveSettings or LoadSettings
        ' clears the flag.
        mbDirty = True

        ' The initial capacity of 16 only reserves space, and the list can grow past it.
        mcolStops = New SortedList(16)

        'Cached Exits
        mnNumCachedExits = 0
        ' ReDim to -1 gives a zero-length array rather than Nothing, so code can take its length
        ' without a null check.
        ReDim matExits(-1)
        mbCacheExits = gbCacheExits

        'Entries enabled
        mbUseEntries = True

        'Default Entry Execution
        mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth
        mtEntryExecution.mnExecution = enumEntryExecution.enuMarketOnClose

        'Default Exit Execution
        mtExitExecution.mnExecution = enumExitExecution.enuMarketOnClose

        'Default ReEntry Execution
        mtReEntryExecution.mnExecution = enumReEntryExecution.enuNone

        InitDefaultEntryExecution()
        InitDefaultExitExecution()
        InitDefaultReEntryExecution()

        moVote.Tolerance = 0
        moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAnyExtended 'DEFAULT IS avoid regression
    End Sub
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Deserialization constructor. It runs the normal constructor first so every default exists,
    ''' then replaces the four tables and applies the settings that were serialized with them.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        mdtStops = oData.GetValue("mdtStops", GetType(DataTable))
        mdtParameters = oData.GetValue("mdtParameters", GetType(DataTable))
        mdtEntryParameters = oData.GetValue("mdtEntryParameters", GetType(DataTable))
        mdtReEntryParameters = oData.GetValue("mdtReEntryParameters", GetType(DataTable))

        ' Only the tables are serialized, so the "Stop" relation has to be rebuilt here before any
        ' GetChildRows("Parameters") call can succeed.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        Dim oIni As CIni = oData.GetValue("oIni", GetType(CIni))

        ApplySettings(oIni)

        ' The block is marked dirty and the settings date is set to now, which replaces the date
        ' that ApplySettings just loaded from the serialized settings.
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni

        oData.AddValue("mdtStops", mdtStops, GetType(DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
        oData.AddValue("mdtEntryParameters", mdtEntryParameters, GetType(DataTable))
        oData.AddValue("mdtReEntryParameters", mdtReEntryParameters, GetType(DataTable))

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
#End Region

    ''' <summary>
    ''' Builds a new list on every call and skips any entry whose stop object is Nothing, so callers
    ''' can change the list without affecting mcolStops.
    ''' </summary>
    Friend ReadOnly Property Stops() As List(Of CStopBase)
        Get
            Dim alStops As New List(Of CStopBase)
            Dim oStop As CStopBase

            For Each oStopInfo As TypeStopInfo In mcolStops.Values
                oStop = oStopInfo.oStop
                If oStop IsNot Nothing Then
                    alStops.Add(oStop)
                End If
            Next

            Return alStops
        End Get
    End Property

    Public Overrides Function Name() As String
        Return "Orders"
    End Function

    ''' <summary>
    ''' Builds a short summary for display. For example, entry at market on close, re-entry enabled
    ''' and two enabled stops give "Market on Close (R)", a line break, then the stop-count text for
    ''' 2. With exactly one enabled stop, the second line comes from GetStopDetails instead.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sDesc As String = TL("%1 Stops", "0")
        Dim nNumEnabledStops As Integer
        Dim oStopRow As DataRow
        Dim sExecutionDesc As String = ""

        ' Entry execution modes that are not listed leave the text empty.
        Select Case mtEntryExecution.mnExecution
            Case enumEntryExecution.enuLimitRange
                sExecutionDesc = TL("Limit Range")
            Case enumEntryExecution.enuMarketOnClose
                sExecutionDesc = TL("Market on Close")
            Case enumEntryExecution.enuMarketOnOpen
                sExecutionDesc = TL("Market on Open")
            Case enumEntryExecution.enuMarketRange
                sExecutionDesc = TL("Market Range")
            Case enumEntryExecution.enuSWLevel
                sExecutionDesc = TL("Signal Watch Level")
        End Select

        Select Case mtReEntryExecution.mnExecution
            Case enumReEntryExecution.enuReEnter
                sExecutionDesc &= TL(" (R)")
        End Select

        ' With market-reversal exits the stops are not counted at all, and the second line always
        ' reads as a reversal.
        If mtExitExecution.mnExecution <> enumExitExecution.enuMarketReversal Then
            If mdtStops IsNot Nothing Then
                For Each oStopRow In mdtStops.Rows
                    ' Rows marked Deleted are skipped because reading a field of a deleted DataRow
                    ' throws.
                    If oStopRow.RowState <> DataRowState.Deleted Then
                        If CBool(oStopRow.Item("Enabled")) Then
                            nNumEnabledStops = nNumEnabledStops + 1
                        End If
                    End If
                Next
            End If

            ' With no enabled stops, the zero-stops text is returned and the execution text built
            ' above is dropped.
            If nNumEnabledStops = 0 Then
                Return sDesc
            ElseIf nNumEnabledStops > 1 Then
                sExecutionDesc &= vbCrLf & TL("%1 Stops", nNumEnabledStops.ToString)
            Else
                sExecutionDesc &= vbCrLf & GetStopDetails(mdtStops)
            End If
        Else
            sExecutionDesc &= vbCrLf & TL("Market Reversal")
        End If

        Return sExecutionDesc
    End Function

    Public Overrides Function LongDescription() As String
        Return "Evaluates signals and executes orders"
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return True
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
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing for both the database and the connection makes the full overload open its
    ''' own connection from the given path.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The call order matters: tables must exist before the version check, validation and update
    ''' steps run, and the stops are loaded only after those steps finish. ApplySettings runs after
    ''' the connection is closed because it reads only from the settings store.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim oIni As CIni
        Dim oConn As CADOConnection
        Dim bTableCreated As Boolean

        ' An external connection is used only when both oDB and oADOConn are supplied. In that
        ' case the path comes from the database name rather than from sStrategyPath.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If
        msStrategyDisplayName = Path.GetFileNameWithoutExtension(msStrategyPath)

        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

        msStrategyPassWord = sStrategyPassWord
        ' The settings store is created before the Try, so the Finally block can always dispose
        ' it.
        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)
        Try

        If oDB Is Nothing Or oADOConn Is Nothing Then
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, msStrategyPassWord)
        Else
            oConn = New CADOConnection(oADOConn)
        End If
        If oConn.State = ConnectionState.Closed Then
            oConn.Open()
        End If

        'CREATE STOPS TABLES, if they don't already exist
        bTableCreated = CreateAllTables(oConn)

        CheckVersion(oIni, oConn, sResultsPath)

        ValidateTables(oConn)

        ' The settings date is stamped only when UpdateStops returns True.
        If UpdateStops(oConn, bTableCreated) Then oIni.SaveData("General", "SettingsDate", Now)

        LoadStops(oConn)

        ' Setting oConn to Nothing after closing it stops the Finally block from closing and
        ' disposing it a second time. On an exception the Finally block does the cleanup instead.
        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        ApplySettings(oIni)

        'IF no settings date, date is now
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        mbAIStrategy = goVote.IsAIStrategy(msStrategyDisplayName)
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
                oConn.Dispose()
            End If
            oIni.Dispose()
        End Try
        ' This line is reached only when loading succeeds, so a failed load leaves the dirty flag
        ' unchanged.
        mbDirty = False
    End Sub

    ''' <summary>
    ''' Creates each of the four block tables that is missing. Only a missing Stops table sets the
    ''' return value, so a missing parameter table alone returns False.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As CADOConnection) As Boolean
        Dim bChanged As Boolean

        If oConn.TableExists(msUniqueID & "_Stops") = False Then
            CreateStopsTable(oConn)
            bChanged = True
        End If

        If oConn.TableExists(msUniqueID & "_Parameters") = False Then
            CreateParametersTable(oConn)
        End If

        If oConn.TableExists((msUniqueID & "_EntryParameters")) = False Then
            CreateEntryParametersTable(oConn)
        End If

        If oConn.TableExists(msUniqueID & "_ReEntryParameters") = False Then
            CreateReEntryParametersTable(oConn)
        End If

        Return bChanged
    End Function

    ''' <summary>
    ''' Execution settings are read before InitStops, and the settings date is read last. Both the
    ''' load path and the deserialization path depend on this method to turn stored settings into
    ''' live state.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        InitEntryExecution(oIni)
        InitExitExecution(oIni)
        InitReEntryExecution(oIni)

        'initialize stops
        InitStops()

        'LOAD THEIR CACHE DATE
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    ''' <summary>
    ''' With bReSave set, the tables are created at sPath and copies made by CopyAdd are written
    ''' there. This is how SetBlocks writes a fresh file after dropping the old tables. Otherwise
    ''' the live tables are updated in place, and the stops and settings are reloaded from what was
    ''' just written.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As CIni
        Dim oConn As CADOConnection
        Dim sSQL As String

        ' No password is passed here, unlike in LoadSettings.
        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oIni = New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' The settings date moves forward only when something has changed since the last load or
        ' save.
        If mbDirty Then mdSettingsDate = Now

        If bReSave Then
            'Save as

            'Create the Tables
            oConn.Open()
            CreateAllTables(oConn)

            oConn.Close()

            ' Each table is written through a SELECT over its own prefixed table, ordered by Name.
            sSQL = "SELECT * FROM [" & msUniqueID & "_Stops" & "] " & "ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtStops), sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtParameters), sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtEntryParameters), sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(CADOConnection.CopyAdd(mdtReEntryParameters), sSQL)

            SaveINISettings(oIni)
        Else
            'Save

            sSQL = "SELECT * FROM [" & msUniqueID & "_Stops" & "] " & "ORDER BY Name ASC"
            ' Updating the live tables in place, rather than copies, is what lets LoadStops below
            ' read back the rows that were just written.
            oConn.Update(mdtStops, sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(mdtParameters, sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(mdtEntryParameters, sSQL)

            sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters" & "] " & "ORDER BY Name ASC"
            oConn.Update(mdtReEntryParameters, sSQL)

            LoadStops(oConn)

            SaveINISettings(oIni)
            ' ApplySettings runs after SaveINISettings, so the execution settings and stop objects
            ' are rebuilt from the values that were just saved.
            ApplySettings(oIni)
        End If

        oIni.Dispose()

        mbDirty = False

        oConn.Dispose()
    End Sub

    ''' <summary>
    ''' With no finder-parameter delegate, the dialog receives no add-parameter callback.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
    End Function

    ''' <summary>
    ''' The form edits copies of the four tables, so Cancel leaves the block unchanged. On OK the
    ''' copies replace the fields, and the dirty flag is computed from the settings comparison and
    ''' the pending table changes.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim bReturn As Boolean
        Dim oForm As New frmBlockStops
        Dim dtStops As DataTable
        Dim dtParameters As DataTable
        Dim dtEntryParameters As DataTable
        Dim dtReEntryParameters As DataTable
        Dim dsSets As DataSet
        Dim oOriginalSettings As New CIni
        Dim oNewSettings As New CIni
        Dim delAddParams As CStrategyBlockBase.DelegateAddStrategyFinderParameter

        mdelAddParam = delAddParam

        dtStops = mdtStops.Copy
        dtParameters = mdtParameters.Copy

        dtEntryParameters = mdtEntryParameters.Copy
        dtReEntryParameters = mdtReEntryParameters.Copy

        ' The relation is rebuilt on the copies so the form sees each stop's parameter rows.
        dsSets = CADOConnection.ConnectTables("Parameters", dtStops, "Stop", dtParameters, "Stop")

        oForm.BlockReadOnly = BlockReadOnly

        ' delAddParams stays Nothing unless a delegate was supplied. AddStrategyFinderParameters
        ' later uses the delegate stored in mdelAddParam.
        If mdelAddParam IsNot Nothing Then delAddParams = AddressOf AddStrategyFinderParameters

        ' A snapshot of the current settings is taken before the dialog opens so it can be
        ' compared with the edited values afterwards.
        SaveINISettings(oOriginalSettings)

        oForm.Initialize(sPath, msUniqueID, mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, mtEntryExecution.mnOptimizeBy, mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy, dtStops, dtParameters, dtEntryParameters, dtReEntryParameters, delAddParams)

        bReturn = oForm.ShowDialog = DialogResult.OK

        If bReturn Then
            oForm.GetValues(mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, mtEntryExecution.mnOptimizeBy, mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy)
            ' Each check runs only while the flag is still False. Settings are compared first,
            ' then pending changes in each table, then in the dataset, so a block that is already
            ' dirty stays dirty.
            If mbDirty = False Then
                SaveINISettings(oNewSettings)
                mbDirty = (oOriginalSettings.CompareTo(oNewSettings) <> 0)
            End If

            If mbDirty = False Then mbDirty = dtStops.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = dtParameters.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = dtEntryParameters.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = dtReEntryParameters.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = dsSets.GetChanges IsNot Nothing

            ' The edited copies become the live tables, which disconnects the old tables from the
            ' block.
            mdtStops = dtStops
            mdtParameters = dtParameters

            mdtEntryParameters = dtEntryParameters
            mdtReEntryParameters = dtReEntryParameters

            mdsData = dsSets

            'initialize stops
            ResetCachedStops()
        End If

        oForm.Dispose()
        Return bReturn
    End Function

    ''' <summary>
    ''' Drops the four prefixed tables and a table named exactly after the unique ID. Each table is
    ''' checked first, so a missing table causes no error.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oConn As CADOConnection

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

        oConn.Open()

        If oConn.TableExists(msUniqueID & "_Stops") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Stops" & "]")
        End If

        If oConn.TableExists(msUniqueID & "_Parameters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters" & "]")
        End If

        If oConn.TableExists(msUniqueID & "_EntryParameters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_EntryParameters" & "]")
        End If

        If oConn.TableExists(msUniqueID & "_ReEntryParameters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_ReEntryParameters" & "]")
        End If

        If oConn.TableExists(msUniqueID) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        End If

        oConn.Close()
        oConn.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds the timeframe list from parallel arrays, keyed by period through the CPeriod
    ''' comparer. For example, nNumPCs = 2 adds the pairs at indexes 0 and 1, and a repeated
    ''' periodicity and compression pair would make SortedList.Add throw.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod
        Dim nTF As Integer

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For nTF = 0 To nNumPCs - 1
            oPeriod = New CPeriod(anPeriodicity.GetValue(nTF), anCompression.GetValue(nTF))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next
    End Sub

    ''' <summary>
    ''' Describes the editable fields for the optimizer. For each stop row whose name is in
    ''' gcolAllStops, whether enabled or not, it adds four stop-level fields plus one nested list
    ''' per parameter row, each holding five value fields. A repeated stop name in mdtStops would
    ''' make colList.Add throw.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim nRow As Integer
        Dim sStop As String
        Dim colStopList As SortedList
        Dim colParamList As SortedList
        Dim aoChildRows() As DataRow
        Dim nChild As Integer

        For nRow = 0 To mdtStops.Rows.Count - 1
            sStop = mdtStops.Rows(nRow).Item("Stop")
            If gcolAllStops.Contains(sStop) Then
                colStopList = New SortedList

                colStopList.Add("Enabled", enuFieldType.enuCheckField)
                colStopList.Add("Optimize", enuFieldType.enuCheckField)
                colStopList.Add("UseClosePrice", enuFieldType.enuCheckField)
                colStopList.Add("Unit", enuFieldType.enuComboField)

                aoChildRows = mdtStops.Rows(nRow).GetChildRows("Parameters")
                For nChild = 0 To aoChildRows.Length - 1
                    colParamList = New SortedList

                    colParamList.Add("Default", enuFieldType.enuSingleField)
                    colParamList.Add("Min", enuFieldType.enuSingleField)
                    colParamList.Add("Max", enuFieldType.enuSingleField)
                    colParamList.Add("Increment", enuFieldType.enuSingleField)
                    colParamList.Add("Optimized", enuFieldType.enuCheckField)

                    ' Repeated parameter names within one stop keep only the first entry.
                    If Not colStopList.Contains(CStr(aoChildRows(nChild).Item("ParameterName"))) Then
                        colStopList.Add(CStr(aoChildRows(nChild).Item("ParameterName")), colParamList)
                    End If
                Next

                colList.Add(sStop, colStopList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies optimizer values in colList to both the stop rows and the mcolStops cache. Only
    ''' stops that exist in the table, in gcolAllStops and in colList are touched.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim colStop As SortedList
        Dim colParams As SortedList
        Dim tStopInfo As TypeStopInfo
        Dim oStop As CStopBase
        Dim sStop As String
        Dim bEnabled As Boolean
        Dim nStop As Integer
        Dim nParamIndex As Integer
        Dim aoChildRows() As DataRow

        For nStop = 0 To mdtStops.Rows.Count - 1
            sStop = mdtStops.Rows(nStop).Item("Stop")
            If gcolAllStops.Contains(sStop) And colList.Contains(sStop) Then
                colStop = colList(sStop)

                If colStop.Contains("Enabled") Then
                    bEnabled = colStop("Enabled")
                    mdtStops.Rows(nStop).Item("Enabled") = bEnabled

                    ' Enabling a stop that is not cached builds its info with InitStop and adds
                    ' it, and disabling a cached stop removes it. A stop whose state already
                    ' matches is left as it is.
                    If bEnabled And Not mcolStops.Contains(sStop) Then
                        InitStop(mdtStops.Rows(nStop), CStr(gcolAllStops(sStop)), oStop, tStopInfo)
                        tStopInfo.bEnabled = True

                        mcolStops.Add(sStop, tStopInfo)
                    ElseIf Not bEnabled And mcolStops.Contains(sStop) Then
                        mcolStops.Remove(sStop)
                    End If
                End If

                ' Only cached stops, meaning enabled ones, get parameter values, so values sent
                ' for a disabled stop are ignored.
                If mcolStops.Contains(sStop) Then
                    tStopInfo = mcolStops(sStop)
                    oStop = tStopInfo.oStop
                    aoChildRows = mdtStops.Rows(nStop).GetChildRows("Parameters")

                    ' Child row nParamIndex is assumed to be the row for parameter nParamIndex of
                    ' the stop, so the row order must match the stop's parameter order.
                    For nParamIndex = 0 To oStop.NumParameters - 1
                        ' Cross-check and dual-check parameters are skipped and keep their current
                        ' values.
                        If oStop.ParameterType(nParamIndex) <> enuParamType.nCrossCheck And oStop.ParameterType(nParamIndex) <> enuParamType.nDualCheck Then
                            If colStop.Contains(oStop.ParameterName(nParamIndex)) Then
                                colParams = colStop(oStop.ParameterName(nParamIndex))

                                If colParams.Contains("Default") Then
                                    tStopInfo.afDefParam(nParamIndex) = colParams("Default")
                                    aoChildRows(nParamIndex).Item("DefaultValue") = tStopInfo.afDefParam(nParamIndex)
                                End If

                                If colParams.Contains("Min") Then
                                    tStopInfo.afMinParam(nParamIndex) = colParams("Min")
                                    aoChildRows(nParamIndex).Item("MinValue") = tStopInfo.afMinParam(nParamIndex)
                                End If

                                If colParams.Contains("Max") Then
                                    tStopInfo.afMaxParam(nParamIndex) = colParams("Max")
                                    aoChildRows(nParamIndex).Item("MaxValue") = tStopInfo.afMaxParam(nParamIndex)
                                End If

                                If colParams.Contains("Increment") Then
                                    tStopInfo.afIncParam(nParamIndex) = colParams("Increment")
                                    aoChildRows(nParamIndex).Item("Increment") = tStopInfo.afIncParam(nParamIndex)
                                End If

                                If colParams.Contains("Optimized") Then
                                    tStopInfo.abOptimize(nParamIndex) = colParams("Optimized")
                                    aoChildRows(nParamIndex).Item("Optimize") = tStopInfo.abOptimize(nParamIndex)
                                End If
                            End If
                        End If
                    Next

                    If colStop.Contains("Optimize") Then
                        tStopInfo.bOptimize = colStop("Optimize")
                        mdtStops.Rows(nStop).Item("Optimize") = colStop("Optimize")

                        ' Removing and re-adding the entry stores the local tStopInfo, with its
                        ' new bOptimize, back into the list under the same key.
                        mcolStops.Remove(sStop)
                        mcolStops.Add(sStop, tStopInfo)
                    End If

                    If colStop.Contains("UseClosePrice") Then
                        ' The "UseClosePrice" key is stored in the "ClosePrices" column.
                        tStopInfo.oStop.UseClosePrice = colStop("UseClosePrice")
                        mdtStops.Rows(nStop).Item("ClosePrices") = colStop("UseClosePrice")
                    End If


                    If colStop.Contains("Unit") Then
                        tStopInfo.oStop.Unit = colStop("Unit")
                        mdtStops.Rows(nStop).Item("Unit") = colStop("Unit")
                    End If
                End If
            End If
        Next

        ' The settings date moves to now even when colList held no matching stops.
        mdSettingsDate = Now

        'initialize stops
        ResetCachedStops()
    End Sub

    ''' <summary>
    ''' Loads the stops and settings of another block by pointing msUniqueID at that block's ID for
    ''' a while. The strategy name and ID come from the base arrays when asStrategy is Nothing,
    ''' otherwise from the given arrays, both at nIndex. The ID is restored in Finally even if
    ''' loading fails.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sStrategyPath As String
        Dim oIni As CIni
        Dim oConn As CADOConnection
        Dim sOldUniqueID As String
        Dim sStrategy As String
        Dim sUniqueID As String

        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' The strategy file is <UserAppPath>\Strategies\<name>.ots.
        sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, "")

        sOldUniqueID = msUniqueID
        msUniqueID = sUniqueID
        Try
            Try
                LoadStops(oConn)
            Finally
                oConn.Close()
                oConn.Dispose()
            End Try

            oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()
        Finally
            msUniqueID = sOldUniqueID
        End Try

        ' To save, the block's tables under its own ID are dropped from the base strategy file,
        ' then rewritten through the create-and-copy path of SaveSettings.
        If bSaveSettings Then
            sStrategyPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            DeleteSettings(sStrategyPath)
            SaveSettings(sStrategyPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the periodicity and compression in a CPeriod and runs AnalyzePC with the data
    ''' provider's profit data. The long and short score arrays are not passed on.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        Dim oPeriod As CPeriod = New CPeriod(nPeriodicity, nCompression)

        AnalyzePC(oPeriod, oDP, lStartRec, lNumRec, oSymbol, oResult, oDP.ProfitData, bOptimize, tSettings, oSignals)

    End Sub

End Class
