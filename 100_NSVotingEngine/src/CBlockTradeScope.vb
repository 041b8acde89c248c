' Implements a voting strategy block that filters signals through a CTradeScope object, using
' eleven long and short threshold settings. The settings are kept in the "General" section of a
' CIni. The block's per-instance tables are named from msUniqueID, and the five suffixed ones
' (Data, Grid, Lookup, Measurements, SystemParams) are copied between strategy database files.
' LoadSettings reads the settings and builds moTradeScope. EditSettingsEx and SetParameters change
' the settings, and SaveSettings writes them out, also rebuilding the tables in the target file
' when bReSave is set. Analyze hands the settings to AnalyzeHistorical, and serialization carries
' the tables plus a CIni snapshot that the deserializing constructor applies again.
Imports NSVotingEngine
Imports System.Runtime.Serialization
Imports CallaRo
Imports PelviLix

Namespace Global.NSVotingEngine
<Serializable()> Public Class CBlockTradeScope
    Inherits CallaRo.CStrategyBlockBase
    Implements ISerializable, IDisposable

    ''' <summary>
    ''' Built by LoadSettings, EditSettingsEx and the resave path of SaveSettings, but not by either
    ''' constructor; Analyze exits early while it is Nothing, and GetObjectData calls it, so it must
    ''' exist before serialization.
    ''' </summary>
    Private moTradeScope As CTradeScope
    ''' <summary>
    ''' The "Symbol Based" parameter, stored as SymbolBased; it defaults to False in ApplySettings
    ''' and is passed straight to AnalyzeHistorical.
    ''' </summary>
    Private mbSymbol As Boolean
    ''' <summary>
    ''' Long and short segment, cutoff and minimum-sample settings; each is round-tripped through
    ''' SaveINISettings and ApplySettings and passed in this fixed order to the form and to
    ''' AnalyzeHistorical.
    ''' </summary>
    Private mnLongSegmentTop As Integer
    Private mfLongCutoffTop As Single
    Private mnLongSegmentBottom As Integer
    Private mfLongCutoffBottom As Single
    Private mnLongMinSamples As Integer
    Private mnShortSegmentBottom As Integer
    Private mfShortCutoffBottom As Single
    Private mnShortSegmentTop As Integer
    Private mfShortCutoffTop As Single
    Private mnShortMinSamples As Integer
    ''' <summary>
    ''' Loaded and saved as "Symbol"; the public Symbol property still returns an empty string, and
    ''' only SymbolEx exposes this value.
    ''' </summary>
    Private msSymbol As String
    Private mnTimeframe As Integer
    ''' <summary>
    ''' Database file the block was loaded from; GetObjectData and the resave path of SaveSettings
    ''' read tables back from it.
    ''' </summary>
    Private msStrategyPath As String
    Private msStrategyDisplayName As String
    ''' <summary>
    ''' Cached copies of the block's tables; they are filled from the database or from serialization
    ''' and written to a new file by SaveSettings when bReSave is set.
    ''' </summary>
    Private mdtData As DataTable
    Private mdtGrid As DataTable
    Private mdtLookup As DataTable
    Private mdtMeasurements As DataTable
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Settings snapshot set by the deserializing constructor; when present, the resave path of
    ''' SaveSettings reads TradeScope settings from it instead of opening msStrategyPath.
    ''' </summary>
    Private moSettingsIni As CIni

    ''' <summary>
    ''' msUniqueID becomes the type's full name, which prefixes every table name and keys the CIni;
    ''' the timeframe list is sorted by a CPeriod comparer.
    ''' </summary>
    Public Sub New()
        msUniqueID = Me.GetType.ToString
        mbDirty = True

        mcolTimeframes = New SortedList(New CPeriod, 5)
    End Sub

    ''' <summary>
    ''' Me.New runs first so msUniqueID and the timeframe list are set before stored values are read
    ''' back.
    ''' </summary>
    Protected Sub New(oData As Runtime.Serialization.SerializationInfo, oContext As Runtime.Serialization.StreamingContext)
        Me.New()

        mbDirty = True
        ' ApplySettings below replaces this with the stored SettingsDate, or with the 1/1/1970
        ' default when none was saved.
        mdSettingsDate = Now
        mdtData = oData.GetValue("mdtData", GetType(DataTable))
        mdtGrid = oData.GetValue("mdtGrid", GetType(DataTable))
        mdtLookup = oData.GetValue("mdtLookup", GetType(DataTable))
        mdtMeasurements = oData.GetValue("mdtMeasurements", GetType(DataTable))
        mdtParameters = oData.GetValue("mdtParameters", GetType(DataTable))

        Dim oIni As CIni
        ' The "oIni" key must match the one written at the end of GetObjectData.
        oIni = oData.GetValue("oIni", GetType(CIni))
        ApplySettings(oIni, "")
        ' Kept so a later SaveSettings with bReSave can take TradeScope settings from this
        ' snapshot, because no source file was loaded.
        moSettingsIni = oIni
    End Sub

    ''' <summary>
    ''' Rereads each of the five tables from msStrategyPath before adding it, so the serialized copy
    ''' reflects the database. A table that is missing leaves its field at its earlier value, which
    ''' may be Nothing. Block and TradeScope settings go into a fresh CIni built with no path, which
    ''' the deserializing constructor reads back.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Dim oIni As New CIni
        Dim oOLEDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        oOLEDB.Open()
        Dim sSQL As String
        Dim sTbl As String

        ' With the constructor's msUniqueID this gives "NSVotingEngine.CBlockTradeScope_Data"; the
        ' square brackets let the dotted name work as a table name in SQL.
        sTbl = msUniqueID & "_Data"
        sSQL = "SELECT * FROM [" & sTbl & "]"
        If oOLEDB.TableExists(sTbl) Then
            mdtData = oOLEDB.GetDataTable(sSQL, sTbl)
        End If

        sTbl = msUniqueID & "_Grid"
        sSQL = "SELECT * FROM [" & sTbl & "]"
        If oOLEDB.TableExists(sTbl) Then
            mdtGrid = oOLEDB.GetDataTable(sSQL, sTbl)
        End If

        sTbl = msUniqueID & "_Lookup"
        sSQL = "SELECT * FROM [" & sTbl & "]"
        If oOLEDB.TableExists(sTbl) Then
            mdtLookup = oOLEDB.GetDataTable(sSQL, sTbl)
        End If

        sTbl = msUniqueID & "_Measurements"
        sSQL = "SELECT * FROM [" & sTbl & "]"
        If oOLEDB.TableExists(sTbl) Then
            mdtMeasurements = oOLEDB.GetDataTable(sSQL, sTbl)
        End If

        sTbl = msUniqueID & "_SystemParams"
        sSQL = "SELECT * FROM [" & sTbl & "]"
        If oOLEDB.TableExists(sTbl) Then
            mdtParameters = oOLEDB.GetDataTable(sSQL, sTbl)
        End If

        oData.AddValue("mdtData", mdtData, GetType(DataTable))
        oData.AddValue("mdtGrid", mdtGrid, GetType(DataTable))
        oData.AddValue("mdtLookup", mdtLookup, GetType(DataTable))
        oData.AddValue("mdtMeasurements", mdtMeasurements, GetType(DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
        oOLEDB.Close()
        oOLEDB.Dispose()
        oOLEDB = Nothing

        ' Block settings and TradeScope settings share this one CIni, so the deserialized object
        ' gets both from the "oIni" value.
        SaveINISettings(oIni)
        moTradeScope.SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    Public Overrides Function Name() As String
        Return "TradeScope"
    End Function

    Public Overrides Function Description() As String
        ' Falls back to the plain name when there is no TradeScope yet or its template is "None".
        If moTradeScope Is Nothing OrElse moTradeScope.Template = "None" Then Return "TradeScope"
        Return String.Format("TradeScope based on {0}", moTradeScope.Template)
    End Function

    Public Overrides Function LongDescription() As String
        Return "Performs signal filtering using TradeScope metrics"
    End Function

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

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Taken together, these flags mark the block as one that votes and filters, takes a single
    ''' connection and draws no tracks.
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
    ''' Passes Nothing for both database objects, so the overload below opens the file at
    ''' sStrategyPath itself.
    ''' </summary>
    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As DAO.Database, oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sPath As String
        Dim oIni As CIni
        Dim oADO As CADOConnection

        ' Or evaluates both sides: unless both the DAO database and the OLEDB connection are
        ' supplied, the path argument is used; otherwise the DAO database's Name gives the file
        ' path.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            sPath = sStrategyPath
        Else
            sPath = oDB.Name
        End If
        msStrategyPath = sPath
        msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(sPath)

        ' Sets ProcessMajor to a label built from the strategy's display name and msUniqueID.
        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)
        ' Reads this block's settings from the strategy file under msUniqueID, using the password
        ' and the DAO database when one was given.
        oIni = New CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
        If oDB Is Nothing Or oADOConn Is Nothing Then
            oADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, sStrategyPassWord)
        Else
            oADO = New CADOConnection(oADOConn)
        End If
        ' A supplied connection may already be open, so Open is called only when it is closed.
        If oADO.State = ConnectionState.Closed Then oADO.Open()

        ' Settings must be applied before the TradeScope is built, since the new object and later
        ' calls depend on the loaded fields.
        ApplySettings(oIni, IO.Path.GetFileNameWithoutExtension(sPath))

        moTradeScope = New CTradeScope(msUniqueID, msStrategyPath, True)
        ' LoadSettings passes True here, while EditSettingsEx and the resave path pass False.
        moTradeScope.Initialize(True)

        ' 1/1/1970 is ApplySettings' default, meaning no SettingsDate was stored. The first load
        ' stamps the current time and writes it back so later loads see the same date.
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        oADO.Close()
        oADO.Dispose()
        oADO = Nothing

        ' A freshly loaded block counts as unchanged until it is edited or given new parameters.
        mbDirty = False
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the settings to the file at sPath. When bReSave is set, it also rebuilds the
    ''' TradeScope against sPath and copies the five tables into that file, reading them from the
    ''' old file when there is no snapshot and from the cached fields otherwise.
    ''' </summary>
    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oIni As New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' SettingsDate moves only when something changed since the last load or save.
        If mbDirty Then mdSettingsDate = Now

        If bReSave Then
            Dim bClose As Boolean
            Dim oOldADO As CADOConnection
            ' Without a snapshot (the block was loaded, not deserialized), settings and tables
            ' come from msStrategyPath; bClose records that the old file was opened here and must
            ' be read and then closed.
            If moSettingsIni Is Nothing Then
                moSettingsIni = New CIni(msStrategyPath, msUniqueID)
                oOldADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                oOldADO.Open()
                bClose = True
            End If

            ' The new TradeScope is bound to the target path, so the table work below acts on the
            ' new file.
            moTradeScope = New CTradeScope(msUniqueID, sPath, True)
            moTradeScope.LoadINISettings(moSettingsIni)
            moTradeScope.SaveINISettings(oIni)

            Dim oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            Dim sSQL As String
            Dim dt As DataTable

            ' Existing TradeScope data is cleared before the tables are created in the target
            ' file.
            moTradeScope.DeleteData()

            oADO.Open()
            moTradeScope.CreateAllTables(oADO, True)
            oADO.Close()

            Dim sTbl As String
            sTbl = msUniqueID & "_Measurements"
            sSQL = "SELECT * FROM [" & sTbl & "]"
            ' Tables are reread only from a file opened here; after deserialization the fields
            ' restored by the constructor are used as they are.
            If bClose Then
                If oOldADO.TableExists(sTbl) Then
                    mdtMeasurements = oOldADO.GetDataTable(sSQL, sTbl)
                End If
            End If
            If mdtMeasurements IsNot Nothing Then
                ' The copy returned by CopyAdd is what gets written and then disposed, so
                ' mdtMeasurements itself stays in place for later saves.
                dt = CADOConnection.CopyAdd(mdtMeasurements)
                oADO.Update(dt, sSQL)
                dt.Dispose()
                dt = Nothing
            End If

            sTbl = msUniqueID & "_SystemParams"
            sSQL = "SELECT * FROM [" & sTbl & "]"
            If bClose Then
                If oOldADO.TableExists(sTbl) Then
                    mdtParameters = oOldADO.GetDataTable(sSQL, sTbl)
                End If
            End If
            If mdtParameters IsNot Nothing Then
                dt = CADOConnection.CopyAdd(mdtParameters)
                oADO.Update(dt, sSQL)
                dt.Dispose()
                dt = Nothing
            End If

            ' Measurements and SystemParams are written before this Initialize and
            ' CreateTrainingTables; Data, Grid and Lookup are written only after them.
            moTradeScope.Initialize(False)
            moTradeScope.CreateTrainingTables(oADO)

            sTbl = msUniqueID & "_Data"
            sSQL = "SELECT * FROM [" & sTbl & "]"
            If bClose Then
                If oOldADO.TableExists(sTbl) Then
                    mdtData = oOldADO.GetDataTable(sSQL, sTbl)
                End If
            End If
            If mdtData IsNot Nothing Then
                dt = CADOConnection.CopyAdd(mdtData)
                oADO.Update(dt, sSQL)
                dt.Dispose()
                dt = Nothing
            End If

            sTbl = msUniqueID & "_Grid"
            sSQL = "SELECT * FROM [" & sTbl & "]"
            If bClose Then
                If oOldADO.TableExists(sTbl) Then
                    mdtGrid = oOldADO.GetDataTable(sSQL, sTbl)
                End If
            End If
            If mdtGrid IsNot Nothing Then
                dt = CADOConnection.CopyAdd(mdtGrid)
                oADO.Update(dt, sSQL)
                dt.Dispose()
                dt = Nothing
            End If

            sTbl = msUniqueID & "_Lookup"
            sSQL = "SELECT * FROM [" & sTbl & "]"
            If bClose Then
                If oOldADO.TableExists(sTbl) Then
                    mdtLookup = oOldADO.GetDataTable(sSQL, sTbl)
                End If
            End If
            If mdtLookup IsNot Nothing Then
                dt = CADOConnection.CopyAdd(mdtLookup)
                oADO.Update(dt, sSQL)
                dt.Dispose()
                dt = Nothing
            End If

            oADO.Dispose()
            oADO = Nothing

            ' The old file is released only when this method opened it, followed by a one-second
            ' pause.
            If bClose Then
                oOldADO.Close()
                oOldADO.Dispose()
                oOldADO = Nothing
                System.Threading.Thread.Sleep(1000)
            End If

            ' Block settings are written after the table copy, in both branches, to the same CIni
            ' at sPath.
            SaveINISettings(oIni)
        Else
            SaveINISettings(oIni)
            ' Reapplies what was just written, so the fields take the values as stored and
            ' reloaded from the CIni.
            ApplySettings(oIni, IO.Path.GetFileNameWithoutExtension(sPath))
        End If

        mbDirty = False
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Passes Nothing for both delegates, so the dialog gets no callback for adding strategy finder
    ''' parameters, and delAddBlock is not used.
    ''' </summary>
    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As CallaRo.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter, delAddBlock As CallaRo.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim oForm As frmBlockTradeScope
        Dim oOldIni As CIni
        Dim oNewIni As CIni
        Dim bValid As Boolean
        Dim sOldSymbol As String
        Dim delAdd As DelegateAddStrategyFinderParameter

        oForm = New frmBlockTradeScope
        oOldIni = New CIni
        oNewIni = New CIni
        sOldSymbol = msSymbol
        mdelAddParam = delAddParam
        oForm.BlockReadOnly = BlockReadOnly

        SaveINISettings(oOldIni)

        ' delAdd stays Nothing unless a parameter callback was given, and the form receives that
        ' Nothing.
        If mdelAddParam IsNot Nothing Then delAdd = AddressOf AddStrategyFinderParameters

        oForm.Initialize(msUniqueID, msStrategyPath, mbSymbol, mnLongSegmentTop, mfLongCutoffTop, mnLongSegmentBottom, mfLongCutoffBottom, mnLongMinSamples, mnShortSegmentBottom, mfShortCutoffBottom, mnShortSegmentTop, mfShortCutoffTop, mnShortMinSamples, delAdd)
        bValid = (oForm.ShowDialog = DialogResult.OK)
        ' Only on OK are the fields handed to GetValues and the TradeScope rebuilt; Cancel leaves
        ' settings, moTradeScope and mdSettingsDate unchanged.
        If bValid Then
            oForm.GetValues(mbSymbol, mnLongSegmentTop, mfLongCutoffTop, mnLongSegmentBottom, mfLongCutoffBottom, mnLongMinSamples, mnShortSegmentBottom, mfShortCutoffBottom, mnShortSegmentTop, mfShortCutoffTop, mnShortMinSamples)

            SaveINISettings(oNewIni)

            ' Marks the block dirty so the next SaveSettings stamps a new SettingsDate.
            Me.mbDirty = True

            moTradeScope = New CTradeScope(msUniqueID, msStrategyPath, True)
            moTradeScope.Initialize(False)
            mdSettingsDate = Now
        End If

        oForm.Dispose()

        Return bValid
    End Function

    ''' <summary>
    ''' Drops the table named msUniqueID itself plus the five suffixed tables, each only if it
    ''' exists, so a repeat call finds nothing to drop. It then deletes the scripts matched by
    ''' ScriptNameFix applied to strategy, uniqueID and "_", so for "C:\S\Alpha.mdb" the input is
    ''' "Alpha_" &amp; msUniqueID &amp; "_".
    ''' </summary>
    Public Overrides Sub DeleteSettings(sPath As String)
        Dim oOLEDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oOLEDB.Open()

        Dim sTable As String

        sTable = msUniqueID
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        sTable = msUniqueID & "_Data"
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        sTable = msUniqueID & "_Grid"
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        sTable = msUniqueID & "_Lookup"
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        sTable = msUniqueID & "_Measurements"
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        sTable = msUniqueID & "_SystemParams"
        If oOLEDB.TableExists(sTable) Then
            oOLEDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        Dim sStrategy As String
        sStrategy = IO.Path.GetFileNameWithoutExtension(sPath)
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, CALMEVIA.CIDE.ScriptNameFix(sStrategy & "_" & msUniqueID & "_"), Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the timeframe list from the first nNumPCs periodicity and compression pairs; both
    ''' arrays need at least that many entries. A count of 0 leaves an empty list, and a pair the
    ''' CPeriod comparer treats as equal to an earlier one makes SortedList.Add throw.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As CallaRo.enuPeriodicity, ByRef anCompression() As Short)
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        Dim oPer As CPeriod
        Dim i As Integer

        For i = 0 To nNumPCs - 1
            oPer = New CPeriod(anPeriodicity.GetValue(i), anCompression.GetValue(i))
            mcolTimeframes.Add(oPer, oPer)
        Next
    End Sub

    ''' <summary>
    ''' These names must match the keys SetParameters looks up. Cutoffs are float lists and the rest
    ''' are fixed lists, and adding a name colList already holds throws.
    ''' </summary>
    Public Overrides Sub GetParameterList(colList As SortedList)
        colList.Add("Symbol Based", enuFieldType.FieldTypeListFixed)
        colList.Add("Long Segment Top", enuFieldType.FieldTypeListFixed)
        colList.Add("Long Cutoff Top", enuFieldType.FieldTypeListFloat)
        colList.Add("Long Segment Bottom", enuFieldType.FieldTypeListFixed)
        colList.Add("Long Cutoff Bottom", enuFieldType.FieldTypeListFloat)
        colList.Add("Long Min Samples", enuFieldType.FieldTypeListFixed)
        colList.Add("Short Segment Top", enuFieldType.FieldTypeListFixed)
        colList.Add("Short Cutoff Top", enuFieldType.FieldTypeListFloat)
        colList.Add("Short Segment Bottom", enuFieldType.FieldTypeListFixed)
        colList.Add("Short Cutoff Bottom", enuFieldType.FieldTypeListFloat)
        colList.Add("Short Min Samples", enuFieldType.FieldTypeListFixed)
    End Sub

    ''' <summary>
    ''' Only keys present in colList change a field; absent keys keep their values. Each item is
    ''' converted from Object to the field's type, and SettingsDate is stamped even if nothing
    ''' matched.
    ''' </summary>
    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
        If colList.Contains("Symbol Based") Then mbSymbol = colList.Item("Symbol Based")
        If colList.Contains("Long Segment Top") Then mnLongSegmentTop = colList.Item("Long Segment Top")
        If colList.Contains("Long Cutoff Top") Then mfLongCutoffTop = colList.Item("Long Cutoff Top")
        If colList.Contains("Long Segment Bottom") Then mnLongSegmentBottom = colList.Item("Long Segment Bottom")
        If colList.Contains("Long Cutoff Bottom") Then mfLongCutoffBottom = colList.Item("Long Cutoff Bottom")
        If colList.Contains("Long Min Samples") Then mnLongMinSamples = colList.Item("Long Min Samples")
        If colList.Contains("Short Segment Top") Then mnShortSegmentTop = colList.Item("Short Segment Top")
        If colList.Contains("Short Cutoff Top") Then mfShortCutoffTop = colList.Item("Short Cutoff Top")
        If colList.Contains("Short Segment Bottom") Then mnShortSegmentBottom = colList.Item("Short Segment Bottom")
        If colList.Contains("Short Cutoff Bottom") Then mfShortCutoffBottom = colList.Item("Short Cutoff Bottom")
        If colList.Contains("Short Min Samples") Then mnShortMinSamples = colList.Item("Short Min Samples")
        mdSettingsDate = Now
    End Sub

    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
        'nop
    End Sub

    Public Overrides Sub Plot(sUniqueId As String, sName As String, oDP As CallaRo.CNSDPBase, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As CallaRo.LandeBex, oResult As CallaRo.CVotingResultBase, oSignals As CallaRo.CVotingSignalsBase, oPlot As CallaRo.CSystemPlotExBase, oDisplaySettings As CallaRo.INSDisplaySettings, ByRef tSettings As CallaRo.TypeAnalyzeSettings)
        'nop
    End Sub

    ''' <summary>
    ''' A left click with no shift (1, 0) runs DoAssistant and a left click with shift (1, 1) runs
    ''' DoVoteProbe; any other button and shift pair does nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CallaRo.CNSDPBase, oResult As CallaRo.CVotingResultBase, oSignals As CallaRo.CVotingSignalsBase, ByRef tSettings As CallaRo.TypeAnalyzeSettings, oSymbol As CallaRo.LandeBex, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub

    Public Overrides Function GetParametersOfRightClickedItem(sUniqueId As String, sName As String, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, oResults As CallaRo.CVotingResultBase, oSignals As CallaRo.CVotingSignalsBase, bSystem As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Dim fValues() As Single

        Return fValues
    End Function

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CallaRo.CNSDPBase, oResult As CallaRo.CVotingResultBase, oSignals As CallaRo.CVotingSignalsBase, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, ByRef tSettings As CallaRo.TypeAnalyzeSettings, sName As String, nType As CallaRo.enuTrackType)
        'nop
    End Sub

    ''' <summary>
    ''' Exits without touching oSignals when the TradeScope check fails or no TradeScope exists.
    ''' anScoreLong and anScoreShort are never written.
    ''' </summary>
    Public Overrides Sub Analyze(oDP As CallaRo.CNSDPBase, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, oSymbol As CallaRo.LandeBex, oResult As CallaRo.CVotingResultBase, ByRef oSignals As CallaRo.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        If Not goSecurity.AuthorizedTradeScope2() Then Exit Sub

        If moTradeScope Is Nothing Then Exit Sub
        ' The end record is inclusive: lStartRec 100 with lNumRec 50 analyses records 100 to 149.
        If Not moTradeScope.AnalyzeHistorical(oDP, mbSymbol, mnLongSegmentTop, mfLongCutoffTop, mnLongSegmentBottom, mfLongCutoffBottom, mnLongMinSamples, mnShortSegmentBottom, mfShortCutoffBottom, mnShortSegmentTop, mfShortCutoffTop, mnShortMinSamples, lStartRec, lStartRec + lNumRec - 1, mcolTimeframes, oSignals) Then
            ' When AnalyzeHistorical returns False, SetVoteLine is called with the data's
            ' periodicity, compression and record count, then zero and Nothing for the remaining
            ' arguments.
            oSignals.SetVoteLine(oDP.Periodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        End If
    End Sub

    Public Overrides Function NoOptimization() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Writes fourteen keys to "General"; their names must match those ApplySettings reads, or
    ''' values revert to defaults on the next load.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("General", "SymbolBased", mbSymbol)
        oIni.SaveData("General", "LongSegmentTop", mnLongSegmentTop)
        oIni.SaveData("General", "LongCutoffTop", mfLongCutoffTop)
        oIni.SaveData("General", "LongSegmentBottom", mnLongSegmentBottom)
        oIni.SaveData("General", "LongCutoffBottom", mfLongCutoffBottom)
        oIni.SaveData("General", "LongMinSamples", mnLongMinSamples)
        oIni.SaveData("General", "ShortSegmentTop", mnShortSegmentTop)
        oIni.SaveData("General", "ShortCutoffTop", mfShortCutoffTop)
        oIni.SaveData("General", "ShortSegmentBottom", mnShortSegmentBottom)
        oIni.SaveData("General", "ShortCutoffBottom", mfShortCutoffBottom)
        oIni.SaveData("General", "ShortMinSamples", mnShortMinSamples)
        oIni.SaveData("General", "Symbol", msSymbol)
        oIni.SaveData("General", "TimeFrame", mnTimeframe)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    Friend ReadOnly Property HigherTimeframesMethod As enuHigherTimeframesMethod
        Get
            Return enuHigherTimeframesMethod.None
        End Get
    End Property

    ''' <summary>
    ''' Defaults when a key is missing: segments 1, long cutoffs 80 top and 100 bottom, short
    ''' cutoffs 100 top and 80 bottom, minimum samples 25, an empty symbol and timeframe 0. The
    ''' 1/1/1970 date is the value LoadSettings treats as never stamped.
    ''' </summary>
    Private Sub ApplySettings(oIni As CIni, sStrategy As String)
        mbSymbol = oIni.LoadData("General", "SymbolBased", False)
        mnLongSegmentTop = oIni.LoadData("General", "LongSegmentTop", 1)
        mfLongCutoffTop = oIni.LoadData("General", "LongCutoffTop", 80.0#)
        mnLongSegmentBottom = oIni.LoadData("General", "LongSegmentBottom", 1)
        mfLongCutoffBottom = oIni.LoadData("General", "LongCutoffBottom", 100.0#)
        mnLongMinSamples = oIni.LoadData("General", "LongMinSamples", 25)
        mnShortSegmentTop = oIni.LoadData("General", "ShortSegmentTop", 1)
        mfShortCutoffTop = oIni.LoadData("General", "ShortCutoffTop", 100.0#)
        mnShortSegmentBottom = oIni.LoadData("General", "ShortSegmentBottom", 1)
        mfShortCutoffBottom = oIni.LoadData("General", "ShortCutoffBottom", 80.0#)
        mnShortMinSamples = oIni.LoadData("General", "ShortMinSamples", 25)
        msSymbol = oIni.LoadData("General", "Symbol", "")
        mnTimeframe = oIni.LoadData("General", "TimeFrame", 0)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    Private Sub DoAssistant()
        'nop
    End Sub

    ''' <summary>
    ''' Reached from ClickVote on a shift left click with the data provider, signals and clicked
    ''' record.
    ''' </summary>
    Private Sub DoVoteProbe(oDP As CNSDPBase, oSignals As CVotingSignalsBase, nRec As Integer)
        'nop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub

End Class
End Namespace
