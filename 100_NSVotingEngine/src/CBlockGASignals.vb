' Holds a strategy block that produces trading votes from a genetic algorithm, keeping its gene
' and data-filter definitions in DataTables and delegating training data and rule lookup to a
' CGeneticAlgorithm instance. LoadSettings opens the strategy database, builds and validates the
' tables, loads inputs and applies INI settings, then prepares the GA tables and rules.
' SaveSettings writes the same tables back, either into a new file together with the GA knowledge
' bases, or in place by replacing every row and then reloading. Binary serialization carries the
' tables, the GA object and an INI snapshot, and the deserializing constructor rebuilds the
' in-memory state from them. The GA's Path and Name must be set before any GA call.
Imports System.Runtime.Serialization
Imports System.Runtime.Remoting
Imports dao
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports CALMEVIA
Imports VelsaNor
Imports CallaRo
Imports PelviLix
Imports PelviLix.modAITypes
Imports PelviLix.modMiningUtils
Imports NSVotingEngineResource
Imports DaldeVex
Imports System.Collections.Generic

<Serializable()> _
Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable

    ' Constants

    ' Data members
    Private msStrategyPath As String
    ''' <summary>
    ''' Derived in LoadSettings from the strategy path's file name, without extension, and used to
    ''' build msVBARootName.
    ''' </summary>
    Private msStrategyName As String
    Private msStrategyPassword As String
    Private msProfilePath As String
    Private msResultsPath As String
    Private msVBARootName As String

    ' Collection of Genes and other Inputs
    Private mcolGenes As Collection
    ''' <summary>
    ''' Filter inputs built from mdtFilters and mdtFiltersParams by InitInputs, kept apart from the
    ''' genes in mcolGenes.
    ''' </summary>
    Private mcolDataFilters As Collection

    ' Abstracted Stops
    Private moStops As CBlockStops
    ' Abstracted Trade Plan
    Private moTradePlans As CBlockTradePlans
    ''' <summary>
    ''' Checked by Description only when neither the N-Bar stop nor the next-pivot-point stop is
    ''' enabled, to report "Trade Plan" instead of "Orders".
    ''' </summary>
    Private mbTradePlan As Boolean

    ' Formerly E Program Variables
    Private msVBATargetLong As String
    Private msVBATargetShort As String
    Private msDataFilterLong As String
    Private msDataFilterShort As String
    Private msDataFilterLongSymbol As String
    Private msDataFilterShortSymbol As String
    Private mnDataFilterLongTimeframe As Integer
    Private mnDataFilterShortTimeframe As Integer
    Private mbDataFilterLongTFDynamic As Boolean
    Private mbDataFilterShortTFDynamic As Boolean
    Private mnTrainBarsCount As Integer
    Private mdTrainDateStart As Date
    Private mdTrainDateEnd As Date
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer
    Private mnTrainPeriodicity As enuPeriodicity
    Private mnTrainCompression As Short

    ' Updated GUI Parameters
    Private mnCannedSetting As enuCannedAccuracy
    ''' <summary>
    ''' Declared with upper bound 3, so it holds four entries, indexes 0 to 3.
    ''' </summary>
    Private matCannedSettings(3) As CGeneticAlgorithm.TypeGALookup

    Private mtSymbolFilter As TypeSymbolFilter

    ' Data Members which replace the StudyParams.mdb (mdtSystemParams) for this strategy
    Private mdtSystemParams As DataTable
    ''' <summary>
    ''' Gene rows; mdsData relates them to mdtSystemParams through the shared "Number" column.
    ''' </summary>
    Private mdtGAGenes As DataTable

    Private mdtFiltersParams As DataTable   ' Filters Parameters table
    Private mdtFilters As DataTable         ' Data Filters Table

    ''' <summary>
    ''' Built by CADOConnection.ConnectTables over mdtGAGenes and mdtSystemParams, both keyed on
    ''' "Number".
    ''' </summary>
    Private mdsData As DataSet              ' Related GAGenes & SYSTEMPARAMS
    Private mdsFiltersData As DataSet

    ' Data needed for GA Computation
    Private mdtGridL As DataTable
    Private mdtGridS As DataTable
    Private mdtInfoL As DataTable
    Private mdtInfoS As DataTable
    ''' <summary>
    ''' Rule tables for long and short, filled by moGeneticAlgorithm.GetDataTables and written by
    ''' CopyKBs or serialization.
    ''' </summary>
    Private madtRulesL() As DataTable
    Private madtRulesS() As DataTable
    Private mdtStatsL As DataTable
    Private mdtStatsS As DataTable
    Private mdtDisabledGenesL As DataTable
    Private mdtDisabledGenesS As DataTable
    Private mdtSymbols As DataTable
    Private mdtGroups As DataTable
    ''' <summary>
    ''' Trainable returns Allowed on a rerun only when this flag is set and a short grid exists.
    ''' </summary>
    Private mbDataCollectionComplete As Boolean

    ''' <summary>
    ''' Description reports whichever of these stops is enabled, checking N-Bar first.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase

    ' Genetic Algorithm 
    Private moGeneticAlgorithm As New CGeneticAlgorithm
    ''' <summary>
    ''' Not read or written anywhere in this class's code here.
    ''' </summary>
    Private matGA() As CDynamicGA


    Private mdSelectedDate As Date

    'used to look-up GA rules based on the gene value.  Used when plotting GABrain.
    Private mcolLongGARulesValues As New System.Collections.Generic.Dictionary(Of String, Integer())
    ''' <summary>
    ''' Cleared with the long dictionary and mcolGARulesLastDate each time LoadSettings runs, so
    ''' cached rule lookups never outlive a reload.
    ''' </summary>
    Private mcolShortGARulesValues As New System.Collections.Generic.Dictionary(Of String, Integer())
    Private mcolGARulesLastDate As New System.Collections.Generic.Dictionary(Of String, Date)

    Private mnStatistic As Integer                                     'Statistic selected
    Private mnCalculation As Integer                                   'Calculation Performed on the Statistic

    'used for AI Probes
    Private moGAProbe As CAIProbe

    'used to prevent extension of liquid stocks to RTM and vice versa
    Private mbSecurityARMStocksLiquid As Boolean
    ''' <summary>
    ''' Both flags are set in LoadSettings by a case-sensitive comparison of the decrypted
    ''' "Security" INI entry against a fixed key; at most one of the two can be True.
    ''' </summary>
    Private mbSecurityARMStocksRTM As Boolean
    'used for Allowing user choice amongst a list of provided Filters
    Private mcolUserDataFilters As HashSet(Of String)

    ''' <summary>
    ''' The unique ID is the runtime type name, so every instance of this class shares the ID that
    ''' prefixes its database tables and INI section.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        msUniqueID = MyBase.GetType().ToString
        mbDirty = True

        ' Default to all since we're only using one timeframe for now.
        mcolTimeframes = New SortedList(New CPeriod, 5)

        'Genetic Algorithm setup
        moGeneticAlgorithm.Name = msUniqueID
        ' msStrategyPath is still unset here; LoadSettings assigns the real path and name to the
        ' GA again.
        moGeneticAlgorithm.Path = msStrategyPath

    End Sub

    ''' <summary>
    ''' Calls the default constructor first, so the ID, timeframe list and GA naming exist before
    ''' the stored state replaces them.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        mbDirty = True
        mdSettingsDate = Now

        ' Each stored table is restored before the DataSet relation that links it is built.
        mdtSystemParams = DirectCast(oData.GetValue("mdtSystemParams", GetType(DataTable)), DataTable)
        mdtGAGenes = DirectCast(oData.GetValue("mdtGAGenes", GetType(DataTable)), DataTable)
        ' Rebuilds the gene-to-parameter relation, because only the two tables are stored and not
        ' the DataSet that joins them.
        mdsData = PelviLix.CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")

        mdtFiltersParams = DirectCast(oData.GetValue("mdtFiltersParams", GetType(DataTable)), DataTable)
        mdtFilters = DirectCast(oData.GetValue("mdtFilters", GetType(DataTable)), DataTable)
        mdsFiltersData = PelviLix.CADOConnection.ConnectTables("Parameters", mdtFilters, "Number", mdtFiltersParams, "Number")

        ' Replaces the GA object the default constructor created with the stored one.
        moGeneticAlgorithm = DirectCast(oData.GetValue("moGeneticAlgorithm", GetType(CGeneticAlgorithm)), CGeneticAlgorithm)

        mdtGridL = DirectCast(oData.GetValue("mdtGridL", GetType(DataTable)), DataTable)
        mdtGridS = DirectCast(oData.GetValue("mdtGridS", GetType(DataTable)), DataTable)
        mdtInfoL = DirectCast(oData.GetValue("mdtInfoL", GetType(DataTable)), DataTable)
        mdtInfoS = DirectCast(oData.GetValue("mdtInfoS", GetType(DataTable)), DataTable)
        madtRulesL = DirectCast(oData.GetValue("madtRulesL", GetType(DataTable())), DataTable())
        madtRulesS = DirectCast(oData.GetValue("madtRulesS", GetType(DataTable())), DataTable())
        mdtStatsL = DirectCast(oData.GetValue("mdtStatsL", GetType(DataTable)), DataTable)
        mdtStatsS = DirectCast(oData.GetValue("mdtStatsS", GetType(DataTable)), DataTable)
        mdtDisabledGenesL = DirectCast(oData.GetValue("mdtDisabledGenesL", GetType(DataTable)), DataTable)
        mdtDisabledGenesS = DirectCast(oData.GetValue("mdtDisabledGenesS", GetType(DataTable)), DataTable)
        mdtSymbols = DirectCast(oData.GetValue("mdtSymbols", GetType(DataTable)), DataTable)
        mdtGroups = DirectCast(oData.GetValue("mdtGroups", GetType(DataTable)), DataTable)

        Dim oIni As CIni
        ' The INI snapshot is applied last, after every table is in place.
        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, True, False)
    End Sub


    ''' <summary>
    ''' Writers must hold the serialization formatter permission, as the ISerializable contract
    ''' expects.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements _
            System.Runtime.Serialization.ISerializable.GetObjectData

        Dim oIni As New CIni

        ' Store Data Table Settings
        oData.AddValue("mdtGAGenes", mdtGAGenes, GetType(DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(DataTable))

        oData.AddValue("mdtFilters", mdtFilters, GetType(DataTable))
        oData.AddValue("mdtFiltersParams", mdtFiltersParams, GetType(DataTable))

        'save the most recent serialization version
        oData.AddValue("moGeneticAlgorithm", moGeneticAlgorithm, GetType(CGeneticAlgorithm))

        ' Get the data tables to store
        Dim bLong, bShort As Boolean
        ' CheckKBs reports whether long and short knowledge bases exist; only those sides are
        ' written below, and the rest are stored as Nothing.
        moGeneticAlgorithm.CheckKBs(bLong, bShort)
        ' Refreshes the member tables from the GA before writing them, so the stream carries the
        ' GA's current data rather than earlier copies.
        moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups)

        oData.AddValue("mdtGridL", IIf(bLong, mdtGridL, Nothing), GetType(DataTable))
        oData.AddValue("madtRulesL", IIf(bLong, madtRulesL, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoL", IIf(bLong, mdtInfoL, Nothing), GetType(DataTable))
        oData.AddValue("mdtStatsL", IIf(bLong, mdtStatsL, Nothing), GetType(DataTable))
        oData.AddValue("mdtDisabledGenesL", IIf(bLong, mdtDisabledGenesL, Nothing), GetType(DataTable))

        oData.AddValue("mdtGridS", IIf(bShort, mdtGridS, Nothing), GetType(DataTable))
        oData.AddValue("madtRulesS", IIf(bShort, madtRulesS, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoS", IIf(bShort, mdtInfoS, Nothing), GetType(DataTable))
        oData.AddValue("mdtStatsS", IIf(bShort, mdtStatsS, Nothing), GetType(DataTable))
        oData.AddValue("mdtDisabledGenesS", IIf(bShort, mdtDisabledGenesS, Nothing), GetType(DataTable))

        ' Symbols and groups are shared by both sides, so they are kept when either side has a
        ' knowledge base.
        oData.AddValue("mdtSymbols", IIf(bLong Or bShort, mdtSymbols, Nothing), GetType(DataTable))
        oData.AddValue("mdtGroups", IIf(bLong Or bShort, mdtGroups, Nothing), GetType(DataTable))

        ' Store version information in addition to GA stuff
        SaveINISettings(oIni)
        ' The INI object carries the remaining settings; the deserializing constructor passes it
        ' to ApplySettings.
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub


    Public Overrides Function Name() As String
        Return "GA Signals"
    End Function

    ''' <summary>
    ''' Builds a two- or three-line status; for example, two genes, a trained grid and both stops
    ''' disabled with no trade plan give "Trained", "2 Genes", "Orders".
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sResults As String
        Dim bLong, bShort As Boolean
        Dim bGridExists As Boolean

        ' Without a GA path the knowledge bases are never checked, so the status falls back to
        ' "Not Trained".
        If Not moGeneticAlgorithm.Path Is Nothing Then
            moGeneticAlgorithm.CheckKBs(bLong, bShort)
            bGridExists = moGeneticAlgorithm.CheckGridTable(True) OrElse moGeneticAlgorithm.CheckGridTable(False)
        End If

        ' The text counts as trained only when a grid table exists for either side and a long or
        ' short knowledge base exists.
        sResults = If(bGridExists AndAlso (bLong Or bShort), "", "Not ") & "Trained" & vbNewLine
        If mcolGenes Is Nothing OrElse mcolGenes.Count = 0 Then
            sResults &= "Not Configured"
        ElseIf moGeneticAlgorithm.ModifiedRulesExist Then
            ' Assigns rather than appends, so the trained line is dropped and only this warning is
            ' shown.
            sResults = "Training Required!!!"
        Else
            sResults &= mcolGenes.Count & " Gene" & CStr(IIf(mcolGenes.Count > 1, "s", "")) & vbNewLine
            If moStopNBar.Enabled Then
                sResults &= "N-Bar"
            ElseIf moStopNPP.Enabled Then
                sResults &= "Next Pivot Point"
            Else
                If mbTradePlan Then
                    sResults &= "Trade Plan"
                Else
                    sResults &= "Orders"
                End If
            End If
        End If
        ' The assembled text is passed through TL before it is returned.
        Description = TL(sResults)
    End Function

    Public Overrides Function LongDescription() As String
        Return "Generates signals using Genetic Algorithm technology"
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Joins the distinct non-empty gene symbols with "|" in first-seen order; for genes "A", "B",
    ''' "A" and "" the result is "A|B".
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            Dim iGeneNum As Integer
            Dim oInput As TypeInput
            Dim sLine As String

            ' Empty when there are no genes or none of them names a symbol.
            sLine = ""
            If mcolGenes Is Nothing Then Return ""
            Dim asOriginalSymbol() As String
            For iGeneNum = 1 To mcolGenes.Count
                oInput = mcolGenes(iGeneNum)
                If oInput.sSymbol.Length > 0 Then
                    If sLine.Length = 0 Then
                        ' The first symbol seeds both the array and the line, so the Contains test
                        ' below skips it and adds no "|".
                        ReDim asOriginalSymbol(0)
                        asOriginalSymbol(0) = oInput.sSymbol
                        sLine = oInput.sSymbol 'if only 1 symbol then no need for |, but if appending then yes need for |
                    End If
                    If asOriginalSymbol.Contains(oInput.sSymbol) = False Then
                        ' Grows the array by one element to record each newly seen symbol.
                        ReDim Preserve asOriginalSymbol(asOriginalSymbol.Length)
                        asOriginalSymbol(asOriginalSymbol.Length - 1) = oInput.sSymbol
                        sLine &= "|" & oInput.sSymbol
                    End If
                End If
            Next iGeneNum
            Return sLine
        End Get
    End Property
    ''' <summary>
    ''' Passes the GA's run mode through unchanged.
    ''' </summary>
    Public ReadOnly Property RunFor() As CGeneticAlgorithm.enuRunFor
        Get
            Return moGeneticAlgorithm.RunFor
        End Get
    End Property
    Public Overrides ReadOnly Property Timeframe() As Integer
        'IMPORTANT: currently the GA blocks are using all time frames
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return False
        End Get
    End Property

    'Strategies exceuting a block of this class will advise the block of when to report tracks.
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Always votes, whatever the training state.
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            'this should eventually be done based on the validity of the strategy
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Without a rerun, training is Disallowed unless the GA is dynamic, and TrainType decides
    ''' otherwise. With a rerun, an existing short grid plus completed data collection gives
    ''' Allowed, and TrainType decides the rest.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get

            Dim bLong, bShort, bGridShortExists As Boolean

            If moGeneticAlgorithm.ReRun = False Then
                If moGeneticAlgorithm Is Nothing OrElse moGeneticAlgorithm.Dynamic = False Then
                    Return enuAITrain.Disallowed
                Else
                    Return TrainType()
                End If
            End If

            ' This three-argument CheckKBs overload also reports whether a short grid table
            ' exists.
            moGeneticAlgorithm.CheckKBs(bLong, bShort, bGridShortExists)
            If bGridShortExists And mbDataCollectionComplete Then Return enuAITrain.Allowed

            Return TrainType()
        End Get
    End Property

    ''' <summary>
    ''' Passes Nothing for both the DAO database and the OLE DB connection, so the full overload
    ''' opens its own connection on the strategy path.
    ''' </summary>
    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Order matters: the version check, table creation and validation run before inputs are loaded
    ''' and settings applied. GA table validation and rule loading come only after the gene
    ''' collection exists, because they need its counts.
    ''' </summary>
    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
        Dim oIni As CIni
        Dim oADOConnection As CADOConnection

        ' Both connection objects are needed to reuse the caller's database; if either is missing,
        ' the supplied path is used and a new connection is opened.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If

        ' The strategy name is the file name without extension.
        msStrategyName = Path.GetFileNameWithoutExtension(msStrategyPath)

        msProfilePath = sProfilePath
        msResultsPath = sResultsPath
        ' Fresh dictionaries drop rule lookups cached for an earlier strategy file.
        mcolLongGARulesValues = New Dictionary(Of String, Integer())
        mcolShortGARulesValues = New Dictionary(Of String, Integer())
        mcolGARulesLastDate = New Dictionary(Of String, Date)
        ' Prefix for every script this block writes; SaveScripts appends "Gene" or "Filter" to it.
        msVBARootName = CIDE.ScriptNameFix(msStrategyName & "_" & msUniqueID & "_")

        ' The GA must point at the strategy file before any of its table calls below.
        moGeneticAlgorithm.Path = msStrategyPath
        moGeneticAlgorithm.Name = msUniqueID

        goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)

        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

        Dim sHash As String

        ' A missing "Security" entry defaults to an empty string before Base64 decoding and
        ' decryption.
        sHash = DecryptTripleDES(Convert.FromBase64String(oIni.LoadData("General", "Security", "")))

        mbSecurityARMStocksLiquid = 0 = String.Compare(sHash, "YOUR_STOCKS_LIQUID_KEY", False)
        mbSecurityARMStocksRTM = 0 = String.Compare(sHash, "YOUR_STOCKS_RTM_KEY", False)

        If oDB Is Nothing Or oADOConn Is Nothing Then
            ' Shares the database (Share Deny None) so other readers can keep it open, and passes
            ' the strategy password through.
            oADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
        Else
            oADOConnection = New CADOConnection(oADOConn)
        End If

        ' On any failure the connection and INI are released and the exception is rethrown,
        ' leaving the block not loaded.
        Try
        If oADOConnection.State = ConnectionState.Closed Then
            oADOConnection.Open()
        End If

        ' Version handling precedes CreateAllTables and ValidateTables, so tables are created
        ' against an up-to-date layout.
        CheckVersion(oIni, oADOConnection)
        CreateAllTables(oADOConnection, oIni)
        ValidateTables(oADOConnection)

        ' Update any new table columns or inputs
        modAIUtils.UpdateMeasurements(oADOConnection, msUniqueID, modAITypes.enuAIType.GASignals, False)
        ' Runs once with each value of the final flag, keeping both kinds of input tables current.
        modAIUtils.UpdateMeasurements(oADOConnection, msUniqueID, modAITypes.enuAIType.GASignals, True)

        ' LoadInputs fills mcolGenes, which ValidateGATables and CountInputs use just below.
        LoadInputs(oADOConnection)

        ApplySettings(oIni, True, False)
        Catch
            oADOConnection.Close()
            oADOConnection.Dispose()
            oIni.Dispose()
            Throw
        End Try
        ' Released on success as well; everything after this point works through the GA object and
        ' the INI.
        oADOConnection.Close()
        oADOConnection.Dispose()
        oADOConnection = Nothing

        ' Passes the total gene count and the long and short gene counts, so the GA tables match
        ' the current inputs.
        moGeneticAlgorithm.ValidateGATables(mcolGenes.Count, CountInputs(mcolGenes, True), CountInputs(mcolGenes, False))
        GetRules(Nothing)
        ' Runs after GetRules, once the GA tables are validated.
        moGeneticAlgorithm.LoadSymbolAndGroupIDs()

        ' The fixed default date marks a missing entry; the first load then stamps the current
        ' time and saves it.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        ' Loaded before the INI is disposed, because it reads from that INI.
        LoadUserDataFilters(oIni)

        'Release resources
        oIni.Dispose()
        ' A fresh load matches what is stored, so the block starts clean.
        mbDirty = False
    End Sub

    ''' <summary>
    ''' Writes the gene scripts and then the filter scripts under the same root. The shared set
    ''' collects the names of both sets, and it must be complete before the deletion call below.
    ''' </summary>
    Public Overloads Function SaveScripts(ByVal sStrategyName As String) As Boolean
        ' Case-insensitive, so names that differ only in case count as the same script.
        Dim hashVBAScriptNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        modAIUtils.SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, msVBARootName, msVBARootName & "Gene", sStrategyName, modAITypes.enuAIType.GASignals, True, False, hashVBAScriptNames)
        ' Filters get no long or short target expressions, only the "Filter" name prefix.
        modAIUtils.SaveInputScripts(mdtFilters, "", "", msVBARootName, msVBARootName & "Filter", sStrategyName, modAITypes.enuAIType.GASignals, True, False, hashVBAScriptNames)

        'Delete redundant scripts
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, hashVBAScriptNames)

        ' Returns True whatever the save and delete calls did.
        Return True
    End Function

    ''' <summary>
    ''' Optionally writes the scripts first, so compilation sees the current gene and filter
    ''' definitions.
    ''' </summary>
    Public Overloads Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean
        Dim sError As String

        If bSaveScripts Then SaveScripts(sStrategyName)
        modAIUtils.CompileInputScripts(sStrategyName, True)

        sError = Nothing

        If Not (sError Is Nothing) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' With bReSave, the tables, INI settings and GA knowledge bases are copied into a new file at
    ''' sPath. Without it, the four tables at sPath are emptied and rewritten, and the block then
    ''' reloads its settings, rules and inputs from that file.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        ' Both the INI and the connection target sPath, which may differ from the loaded strategy
        ' path.
        Dim oSSIni As New CIni(sPath, msUniqueID)
        Dim oSSADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        Dim sSQL As String
        Dim nCountGenesL, nCountGenesS As Integer
        Dim dtChanges As DataTable

        goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        ' The settings date moves only when something has changed.
        If mbDirty Then mdSettingsDate = Now

        ' Copy path: tables are created in the target file before rows are inserted into them.
        If bReSave Then
            oSSADOConn.Open()
            CreateAllTables(oSSADOConn, oSSIni)
            ' The target file gets a fixed strategy version string.
            oSSIni.SaveData("General", "StrategyVersion", "2006 R1")
            oSSADOConn.Close()

            ' CopyAdd supplies the rows that the Update against this SELECT writes into the target
            ' table.
            sSQL = "SELECT * FROM [" & msUniqueID & GENES_TABLE & "] ORDER BY Number ASC"
            dtChanges = CADOConnection.CopyAdd(mdtGAGenes)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing

            sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            dtChanges = CADOConnection.CopyAdd(mdtSystemParams)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing

            sSQL = "SELECT * FROM [" & msUniqueID & FILTERS_TABLE & "] ORDER BY Number ASC"
            dtChanges = CADOConnection.CopyAdd(mdtFilters)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing

            sSQL = "SELECT * FROM [" & msUniqueID & FILTERSPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            dtChanges = CADOConnection.CopyAdd(mdtFiltersParams)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing

            Dim bHasLong, bHasShort, bHasGrid As Boolean

            ' If the GA tables were never pulled into memory, they are read from the source
            ' strategy file while the GA still points at it.
            If String.IsNullOrEmpty(msStrategyPath) = False Then
                If mdtInfoL Is Nothing AndAlso mdtInfoS Is Nothing Then
                    oSSADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                    oSSADOConn.Open()

                    ' Only sides with a knowledge base are fetched; if neither exists, the member
                    ' tables stay as they are.
                    moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasGrid)
                    If bHasLong Or bHasShort Then
                        moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups)
                    End If
                    oSSADOConn.Close()
                    oSSADOConn.Dispose()
                End If
            End If

            ' Path and name switch to the target file only after GetDataTables has read from the
            ' source.
            moGeneticAlgorithm.Path = sPath
            moGeneticAlgorithm.Name = msUniqueID

            ' INI settings are written to the target file.
            SaveINISettings(oSSIni)

            ' Long and short gene counts are passed to CopyKBs along with every GA table.
            nCountGenesL = CountInputs(mcolGenes, True)
            nCountGenesS = CountInputs(mcolGenes, False)
            oSSADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            moGeneticAlgorithm.CopyKBs(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups, nCountGenesL, nCountGenesS)
            oSSADOConn.Dispose()

        Else
            ' In-place path: each table is emptied with DELETE before its rows are written back,
            ' so removed genes or filters do not remain in the file.
            sSQL = "DELETE * FROM [" & msUniqueID & GENES_TABLE & "]"
            oSSADOConn.Open()
            oSSADOConn.ExecuteNonQuery(sSQL)
            oSSADOConn.Close()

            sSQL = "SELECT * FROM [" & msUniqueID & GENES_TABLE & "] ORDER BY Number ASC"
            dtChanges = CADOConnection.CopyAdd(mdtGAGenes)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing


            sSQL = "DELETE * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "]"
            oSSADOConn.Open()
            oSSADOConn.ExecuteNonQuery(sSQL)
            oSSADOConn.Close()

            ' Written in Number then Parameter order, as in the copy path.
            sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            dtChanges = CADOConnection.CopyAdd(mdtSystemParams)
            oSSADOConn.Update(dtChanges, sSQL)


            sSQL = "DELETE * FROM [" & msUniqueID & FILTERS_TABLE & "]"
            oSSADOConn.Open()
            oSSADOConn.ExecuteNonQuery(sSQL)
            oSSADOConn.Close()

            sSQL = "SELECT * FROM [" & msUniqueID & FILTERS_TABLE & "] ORDER BY Number ASC"
            dtChanges = CADOConnection.CopyAdd(mdtFilters)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing

            sSQL = "DELETE * FROM [" & msUniqueID & FILTERSPARAMS_TABLE & "]"
            oSSADOConn.Open()
            oSSADOConn.ExecuteNonQuery(sSQL)
            oSSADOConn.Close()

            sSQL = "SELECT * FROM [" & msUniqueID & FILTERSPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            dtChanges = CADOConnection.CopyAdd(mdtFiltersParams)
            oSSADOConn.Update(dtChanges, sSQL)
            dtChanges.Dispose()
            dtChanges = Nothing
            ' After saving, the block reloads from the same INI and connection, so its in-memory
            ' state matches what was written.
            SaveINISettings(oSSIni)
            ' The final True argument differs from the load path.
            ApplySettings(oSSIni, True, True)
            ' Rules are reloaded before the inputs are rebuilt.
            GetRules(Nothing)
            LoadInputs(oSSADOConn)
            ' Genes and filters are rebuilt from the in-memory tables; the Boolean argument
            ' selects filter handling.
            InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.GASignals, False, mcolGenes)
            InitInputs(mdtFilters, mdtFiltersParams, enuAIType.GASignals, True, mcolDataFilters)
        End If

        ' Disposes whichever connection object was used last.
        oSSADOConn.Dispose()
        oSSADOConn = Nothing
        ' The block is clean once the save completes.
        mbDirty = False
        oSSIni.Dispose()
    End Sub

    ''' <summary>
    ''' Passes Nothing for both delegates, so the dialog opens without the parameter or block
    ''' callbacks.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' InitializeSettingsUI builds the form and a GA object; if it fails, no dialog is shown and
    ''' False is returned.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim oForm As frmBlockGA
        Dim bOK As Boolean
        Dim oGADLL As CGeneticAlgorithm

        modOTError.Log("In CBlockGASignals EditSettingsEx")

        If Not InitializeSettingsUI(sPath, delAddParam, delAddBlock, oGADLL, oForm) Then
            CallaRo.modOTError.Log("CBlockGASignals EditSettingsEx: existing - InitializeSettingsUI returned False")
            Return False
        End If


        ' Only an OK close counts as success.
        bOK = oForm.ShowDialog() = Windows.Forms.DialogResult.OK

        ' Always runs after the dialog closes, and receives the outcome so it can act on both OK
        ' and cancel.
        TerminateSettingsUI(oGADLL, oForm, bOK)

        Return bOK
    End Function

End Class
