' Scores trading signals as a strategy block, using a pair of neural networks, one for long trades
' and one for short trades. The input list and its parameters live in two per-block tables of the
' strategy database, other settings live in an INI store, and trained weights live in further
' per-block tables that are read into DataTables. Loading runs the version upgrades, creates
' missing tables and checks the schema, then builds the input collection, the two template
' networks and the array of per date, symbol and individual networks. Analyze dispatches on the
' training pass: it initializes collection, collects samples per series into data tables, trains,
' and finalizes. In a plain pass it scores bars, filters voted signals or orders by cutoff, and
' caches scores per symbol and timeframe. Saving, serialization and block copying re-read the
' network tables and write them to the target file.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports CallaRo
Imports PrilaVikStoreAPI
Imports DaldeVex
Imports NSIndicators
Imports NSNeuralNetworkSolver
Imports EvmeRen
Imports PelviLix
Imports PelviLix.ModAITypes
Imports PelviLix.ModDBUtils
Imports CALMEVIA

<Serializable()> _
Public Class CBlockScoring
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable

    ''' <summary>
    ''' Suffixes appended to msUniqueID to name this block's two settings tables, so several blocks
    ''' can share one strategy database without clashing. LoadInputs, SaveSettings, DeleteSettings,
    ''' ValidateTables and the table creation routines all build table names this way.
    ''' </summary>
    Const INPUTS_TABLE As String = "_NNInputs"
    Const SYSTEMPARAMS_TABLE As String = "_SystemParams"

    ''' <summary>
    ''' How the networks of a cluster (one per individual) are merged for each bar in AssignScore:
    ''' the average of all valid outputs, or the smallest, or the largest. It is stored as an
    ''' integer in the INI and in the optimizer parameter list, so the order of the members must
    ''' stay fixed.
    ''' </summary>
    Public Enum enuClusterMethod
        enuAverage
        enuMinimum
        enuMaximum
    End Enum

    ''' <summary>
    ''' Full path of the strategy database this block was loaded from. Every connection opened
    ''' during analysis, collection and training uses it, while SaveSettings and DeleteSettings take
    ''' an explicit path instead.
    ''' </summary>
    Private msStrategyPath As String
    ''' <summary>
    ''' Prefix for this block's scripts, built from the strategy name and msUniqueID through
    ''' CIDE.ScriptNameFix. Input scripts use it with an Input suffix, and DeleteScriptsOfThisBlock
    ''' removes scripts by this prefix.
    ''' </summary>
    Private msVBARootName As String
    ''' <summary>
    ''' Symbol, date and individual chosen for display in the editor. LoadINISettings reloads each
    ''' one only when the network is non-global, dynamic or clustered respectively, but
    ''' SaveINISettings always writes all three.
    ''' </summary>
    Private msSelectedSymbol As String = ""
    Private mdSelectedDate As Date
    Private mnSelectedIndividual As Integer

    ''' <summary>
    ''' Moving-average kinds in the order their integer values are written as the Type parameter by
    ''' ConvertFrom2004R3to2005R1. ConvertFrom2005R1to2005R2E uses the stored integer as an index
    ''' into its name array, so this order must match the order of asObsoleteMAs.
    ''' </summary>
    Private Enum enuMAType
        enuExponential
        enuSimple
        enuTriangular
        enuWeighted
    End Enum


    ''' <summary>
    ''' Input definitions (TypeInput items in a 1-based VB Collection), rebuilt by InitInputs from
    ''' the two settings tables. With fewer than two inputs, Trainable offers no training and
    ''' Analyze returns at once.
    ''' </summary>
    Private mcolInputs As Collection
    Dim moStops As CBlockStops


    ''' <summary>
    ''' Trade plans and stops set up by InitStops. mbTradePlan is passed with them to
    ''' GetTargetOrders and decides which exit label Description shows when neither stop is enabled.
    ''' </summary>
    Private moTradePlans As CBlockTradePlans
    Private mbTradePlan As Boolean

    ''' <summary>
    ''' Date span covered by the collected samples. InitializeDataCollection resets it to an
    ''' inverted span (start today, end at the default date) when no samples exist, so that
    ''' PerformDataCollection can widen it with plain less-than and greater-than comparisons.
    ''' </summary>
    Dim mdTrainDateStart As Date
    Dim mdTrainDateEnd As Date
    ''' <summary>
    ''' Row counts of the long and short sample tables, refreshed by CountSamples. SaveDataToTable
    ''' numbers new rows after them, so they must be current before each insert.
    ''' </summary>
    Dim mnLongSamples As Integer
    Dim mnShortSamples As Integer
    ''' <summary>
    ''' Timeframe recorded when collection starts. PerformDataCollection ignores any data series
    ''' with a different periodicity or compression.
    ''' </summary>
    Dim mnTrainPeriodicity As enuPeriodicity
    Dim mnTrainCompression As Short

    ''' <summary>
    ''' Score thresholds a signal must reach to pass. They are compared with the 0-100 score, or
    ''' with the raw prediction when mbTargetCutoff is set.
    ''' </summary>
    Dim mfLongCutoff As Single
    Dim mfShortCutoff As Single
    ''' <summary>
    ''' mbRetrain asks for training and mbCollect keeps collecting samples. With collection on and
    ''' retraining off, TrainPerSymbol and Train exit early, so samples keep accumulating without
    ''' any training.
    ''' </summary>
    Dim mbRetrain As Boolean
    Dim mnTargetType As CNeuralNetwork.enuTargetType
    Dim mbShowLongSettings As Boolean
    Dim mnIgnoreSamples As Integer
    Dim mbLogScore As Boolean
    ''' <summary>
    ''' Extra number passed to some target formulas (Range, NetRange, Hurst exponent). It is also
    ''' the divisor for Profit targets when the series reports a tick size of zero.
    ''' </summary>
    Dim mfTargetParameter As Single
    Dim msVBATargetLong As String
    Dim msVBATargetshort As String
    Dim mbCollect As Boolean
    Dim mbTargetCutoff As Boolean
    ''' <summary>
    ''' Divisor applied to raw predictions when mbTargetCutoff is set and the internal authorization
    ''' check passes, so the prediction is expressed in multiples of ticks.
    ''' </summary>
    Dim mfTickMultiplier As Single

    ''' <summary>
    ''' Inputs and their parameters as read from the two settings tables. mdsData relates the two
    ''' tables on Number, and EditSettingsEx checks all three for pending changes.
    ''' </summary>
    Dim mdtNNInputs As DataTable
    Dim mdtSystemParams As DataTable
    Dim mdsData As DataSet

    ''' <summary>
    ''' Weight tables for each side (input-hidden, hidden-hidden, hidden-output), named with -L for
    ''' long and -S for short. Grid, certainty, per-input statistics and regression tables follow
    ''' below. GetObjectData, SaveSettings and SetBlocks reload these tables before writing them
    ''' elsewhere.
    ''' </summary>
    Dim mdtWihL As DataTable
    Dim mdtWihS As DataTable
    Dim mdtWhhL As DataTable
    Dim mdtWhhS As DataTable
    Dim mdtWhoL As DataTable
    Dim mdtWhoS As DataTable

    Dim mdtGridL As DataTable
    Dim mdtGridS As DataTable

    Dim mdtCertaintyL As DataTable
    Dim mdtCertaintyS As DataTable

    Dim madtStatsL() As DataTable
    Dim madtStatsS() As DataTable

    Dim mdtRegressionL As DataTable
    Dim mdtRegressionS As DataTable

    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase

    ''' <summary>
    ''' Template networks holding the settings of each side. The long one also carries the shared
    ''' settings (Global, Dynamic, Cluster, TrainFor and others) that decide table ordering, network
    ''' lookup and scoring for both sides.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' Trained networks, one entry per trained date, symbol and individual, each holding a long and
    ''' a short network. LoadLocalNetwork searches this array for the entry that applies to a bar.
    ''' EditSettingsEx sets it to Nothing when either network is reset.
    ''' </summary>
    Private matNN() As CDynamicClusterNetwork

    Private mnClusterMethod As enuClusterMethod

    ''' <summary>
    ''' Score cache for plain analysis, keyed by symbol, periodicity and compression. An entry is
    ''' reused only while the date of the last bar still equals the date stored in
    ''' mcolNNScoreLastDate. LoadSettings starts all three dictionaries empty.
    ''' </summary>
    Private mcolLongNNScoreValues As New Dictionary(Of String, Short())
    Private mcolShortNNScoreValues As New Dictionary(Of String, Short())
    Private mcolNNScoreLastDate As New Dictionary(Of String, Date)

    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' msUniqueID defaults to the type name and mbDirty starts set. The timeframe list is a
        ' SortedList ordered by the CPeriod comparer, the same way SetTimeFrames rebuilds it.
        MyBase.New()

        msUniqueID = Me.GetType.ToString
        mbDirty = True
        mcolTimeframes = New SortedList(New CPeriod, 5)
    End Sub

    ''' <summary>
    ''' Deserializing constructor
    ''' </summary>
    ''' <param name="oData"></param>
    ''' <param name="oContext"></param>
    ''' <remarks></remarks>
    Protected Sub New( _
        ByVal oData As SerializationInfo, _
        ByVal oContext As StreamingContext)

        ' Me.New runs first to set the defaults, then every value that GetObjectData stored is
        ' read back under the same key name. The keys in the two methods must stay in step.
        Me.New()

        mbDirty = True
        mdSettingsDate = Now()

        mdtNNInputs = DirectCast(oData.GetValue("mdtNNInputs", GetType(DataTable)), DataTable)
        mdtSystemParams = DirectCast(oData.GetValue("mdtSystemParams", GetType(DataTable)), DataTable)
        ' The dataset is not serialized but rebuilt here, relating the two restored tables on
        ' their Number column.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

        moLongNN = DirectCast(oData.GetValue("moLongNN", GetType(CNeuralNetwork)), CNeuralNetwork)
        moShortNN = DirectCast(oData.GetValue("moShortNN", GetType(CNeuralNetwork)), CNeuralNetwork)


        mdtWihL = DirectCast(oData.GetValue("mdtWihL", GetType(DataTable)), DataTable)
        mdtWihS = DirectCast(oData.GetValue("mdtWihS", GetType(DataTable)), DataTable)
        mdtWhhL = DirectCast(oData.GetValue("mdtWhhL", GetType(DataTable)), DataTable)
        mdtWhhS = DirectCast(oData.GetValue("mdtWhhS", GetType(DataTable)), DataTable)
        mdtWhoL = DirectCast(oData.GetValue("mdtWhoL", GetType(DataTable)), DataTable)
        mdtWhoS = DirectCast(oData.GetValue("mdtWhoS", GetType(DataTable)), DataTable)

        mdtGridL = DirectCast(oData.GetValue("mdtGridL", GetType(DataTable)), DataTable)
        mdtGridS = DirectCast(oData.GetValue("mdtGridS", GetType(DataTable)), DataTable)

        mdtCertaintyL = DirectCast(oData.GetValue("mdtCertaintyL", GetType(DataTable)), DataTable)
        mdtCertaintyS = DirectCast(oData.GetValue("mdtCertaintyS", GetType(DataTable)), DataTable)

        ' Statistics are stored as DataTable arrays, one table per input, and are Nothing for a
        ' side that had no stored network.
        madtStatsL = DirectCast(oData.GetValue("madtStatsL", GetType(DataTable())), DataTable())
        madtStatsS = DirectCast(oData.GetValue("madtStatsS", GetType(DataTable())), DataTable())

        mdtRegressionL = DirectCast(oData.GetValue("mdtRegressionL", GetType(DataTable)), DataTable)
        mdtRegressionS = DirectCast(oData.GetValue("mdtRegressionS", GetType(DataTable)), DataTable)

        ' Settings travel as a CIni snapshot. ApplySettings receives False for bInitStops here,
        ' while LoadSettings passes True.
        Dim oIni As CIni = DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, False)
    End Sub


    ''' <summary>
    ''' Serialization method
    ''' </summary>
    ''' <param name="oData"></param>
    ''' <param name="oContext"></param>
    ''' <remarks></remarks>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Overloads Sub GetObjectData( _
        ByVal oData As SerializationInfo, _
        ByVal oContext As StreamingContext) _
        Implements ISerializable.GetObjectData

        ' The INI snapshot starts empty and SaveINISettings fills it from the in-memory fields at
        ' the end. Before that, each network table is re-read from the strategy database so the
        ' stored weights are captured, and a side's tables are serialized only when that side's
        ' input-hidden table exists.
        Dim oIni As CIni = New CIni
        ' Opens the strategy database at msStrategyPath, which must be set because the connection
        ' is opened without any check.
        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        oData.AddValue("mdtNNInputs", mdtNNInputs, GetType(DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(DataTable))

        oData.AddValue("moLongNN", moLongNN, GetType(CNeuralNetwork))
        oData.AddValue("moShortNN", moShortNN, GetType(CNeuralNetwork))

        Dim bExistsL As Boolean
        Dim bExistsS As Boolean
        Dim sSQL As String
        Dim sSQLSelect As String = "SELECT * FROM ["
        Dim sSQLByID As String = "] ORDER BY ID ASC"
        Dim sSQLByEpoch As String = "] ORDER BY Epoch ASC"
        Dim sName As String
        Dim sSQLByBin As String = "] ORDER BY Bin ASC"

        oADOConn.Open()

        ' Whether the input-hidden table exists on each side, kept in bExistsL and bExistsS,
        ' decides below whether that side's tables are serialized at all.
        sName = msUniqueID & "_Winputhidden-L"
        bExistsL = oADOConn.TableExists(sName)
        If bExistsL Then
            If mdtWihL IsNot Nothing Then
                mdtWihL.Dispose()
            End If
            ' Rows are ordered by ID followed by the symbol, date and individual columns that
            ' EditOrderStatement adds, so the order follows the network's Global, Dynamic and
            ' Cluster settings.
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(True)
            mdtWihL = oADOConn.GetDataTable(sSQL, sName)
        End If
        sName = msUniqueID & "_Winputhidden-S"
        bExistsS = oADOConn.TableExists(sName)
        If bExistsS Then
            If mdtWihS IsNot Nothing Then
                mdtWihS.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(False)
            mdtWihS = oADOConn.GetDataTable(sSQL, sName)
        End If

        sName = msUniqueID & "_Whiddenhidden-L"
        If oADOConn.TableExists(sName) Then
            If mdtWhhL IsNot Nothing Then
                mdtWhhL.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(True)
            mdtWhhL = oADOConn.GetDataTable(sSQL, sName)
        End If
        sName = msUniqueID & "_Whiddenhidden-S"
        If oADOConn.TableExists(sName) Then
            If mdtWhhS IsNot Nothing Then
                mdtWhhS.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(False)
            mdtWhhS = oADOConn.GetDataTable(sSQL, sName)
        End If

        sName = msUniqueID & "_Whiddenoutput-L"
        If oADOConn.TableExists(sName) Then
            If mdtWhoL IsNot Nothing Then
                mdtWhoL.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(True)
            mdtWhoL = oADOConn.GetDataTable(sSQL, sName)
        End If
        sName = msUniqueID & "_Whiddenoutput-S"
        If oADOConn.TableExists(sName) Then
            If mdtWhoS IsNot Nothing Then
                mdtWhoS.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(False)
            mdtWhoS = oADOConn.GetDataTable(sSQL, sName)
        End If


        sName = msUniqueID & "_Grid-L"
        If oADOConn.TableExists(sName) Then
            If mdtGridL IsNot Nothing Then
                mdtGridL.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(True)
            mdtGridL = oADOConn.GetDataTable(sSQL, sName)
        End If
        sName = msUniqueID & "_Grid-S"
        If oADOConn.TableExists(sName) Then
            If mdtGridS IsNot Nothing Then
                mdtGridS.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByID & EditOrderStatement(False)
            mdtGridS = oADOConn.GetDataTable(sSQL, sName)
        End If

        sName = msUniqueID & "_Certainty-L"
        If oADOConn.TableExists(sName) Then
            If mdtCertaintyL IsNot Nothing Then
                mdtCertaintyL.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByEpoch & EditOrderStatement(True)
            mdtCertaintyL = oADOConn.GetDataTable(sSQL, sName)
        End If
        sName = msUniqueID & "_Certainty-S"
        If oADOConn.TableExists(sName) Then
            If mdtCertaintyS IsNot Nothing Then
                mdtCertaintyS.Dispose()
            End If
            sSQL = sSQLSelect & sName & sSQLByEpoch & EditOrderStatement(False)
            mdtCertaintyS = oADOConn.GetDataTable(sSQL, sName)
        End If

        ' One statistics table per input, numbered from 1. The array slot is grown with ReDim
        ' Preserve when a table is found, and a table already in the slot is disposed before it is
        ' replaced.
        If mcolInputs IsNot Nothing Then
            For n As Integer = 1 To mcolInputs.Count
                sName = msUniqueID & "_Stats" & n & IIf(bExistsL, "-L", "-S")
                If oADOConn.TableExists(sName) Then
                    sSQL = sSQLSelect & sName & sSQLByBin & EditOrderStatement(True)
                    ReDim Preserve madtStatsL(n - 1)
                    If madtStatsL(n - 1) IsNot Nothing Then
                        madtStatsL(n - 1).Dispose()
                    End If
                    madtStatsL(n - 1) = oADOConn.GetDataTable(sSQL, sName)
                End If
            Next n

            For n As Integer = 1 To mcolInputs.Count
                sName = msUniqueID & "_Stats" & n & "-S"
                If oADOConn.TableExists(sName) Then
                    sSQL = sSQLSelect & sName & sSQLByBin & EditOrderStatement(False)
                    ReDim Preserve madtStatsS(n - 1)
                    If madtStatsS(n - 1) IsNot Nothing Then
                        madtStatsS(n - 1).Dispose()
                    End If
                    madtStatsS(n - 1) = oADOConn.GetDataTable(sSQL, sName)
                End If
            Next n
        End If

        ' Sides without a stored network are written as Nothing, and the deserializing constructor
        ' then reads Nothing for them. The hidden-hidden table is written only when that side's
        ' network uses an extra layer.
        oData.AddValue("mdtWihL", IIf(bExistsL, mdtWihL, Nothing), GetType(DataTable))
        oData.AddValue("mdtWhhL", IIf(bExistsL And moLongNN.ExtraLayer, mdtWhhL, Nothing), GetType(DataTable))
        oData.AddValue("mdtWhoL", IIf(bExistsL, mdtWhoL, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridL", IIf(bExistsL, mdtGridL, Nothing), GetType(DataTable))
        oData.AddValue("mdtCertaintyL", IIf(bExistsL, mdtCertaintyL, Nothing), GetType(DataTable))
        oData.AddValue("madtStatsL", IIf(bExistsL, madtStatsL, Nothing), GetType(DataTable()))
        oData.AddValue("mdtRegressionL", IIf(bExistsL, mdtRegressionL, Nothing), GetType(DataTable))

        oData.AddValue("mdtWihS", IIf(bExistsS, mdtWihS, Nothing), GetType(DataTable))
        oData.AddValue("mdtWhhS", IIf(bExistsS And moShortNN.ExtraLayer, mdtWhhS, Nothing), GetType(DataTable))
        oData.AddValue("mdtWhoS", IIf(bExistsS, mdtWhoS, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridS", IIf(bExistsS, mdtGridS, Nothing), GetType(DataTable))
        oData.AddValue("mdtCertaintyS", IIf(bExistsS, mdtCertaintyS, Nothing), GetType(DataTable))
        oData.AddValue("madtStatsS", IIf(bExistsS, madtStatsS, Nothing), GetType(DataTable()))
        oData.AddValue("mdtRegressionS", IIf(bExistsS, mdtRegressionS, Nothing), GetType(DataTable))

        oADOConn.Close()
        oADOConn.Dispose()
        oADOConn = Nothing

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    ''' <summary>
    ''' The name of the block
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Name() As String
        Return "NN Score"
    End Function

    ''' <summary>
    ''' A brief description of the block
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Description() As String
        ' Builds a two-line summary: first the trained state from CheckNetworkExistance, then the
        ' number of inputs and the active exit mechanism. The exit checks run in order: N-bar
        ' stop, next-pivot stop, trade plan, and otherwise orders.
        Dim sSummary As String
        Dim bExistsL As Boolean
        Dim bExistsS As Boolean
        Dim bExtraL As Boolean
        Dim bExtraS As Boolean

        ' Without a strategy path nothing is checked, both flags stay False, and the summary reads
        ' "Not Trained".
        If Not msStrategyPath Is Nothing Then
            Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
            oADOConn.Open()
            moLongNN.CheckNetworkExistance(oADOConn, msUniqueID, bExistsL, bExistsS, bExtraL, bExtraS, Nothing, Nothing)
            oADOConn.Close()
            oADOConn.Dispose()
        End If
        ' Either side counts as trained; for example, a strategy with only a short network still
        ' reads "Trained".
        sSummary = IIf(bExistsL Or bExistsS, "", "Not ") & "Trained" & vbCrLf

        If mcolInputs Is Nothing OrElse mcolInputs.Count = 0 Then
            sSummary = sSummary & "Not Configured"
        Else
            ' Example: three inputs give "3 Inputs" and a single input gives "1 Input".
            sSummary = sSummary & mcolInputs.Count & " Input" & IIf(mcolInputs.Count > 1, "s", "") & vbCrLf

            If moStopNBar.Enabled Then
                sSummary = sSummary & "N-Bar"
            ElseIf moStopNPP.Enabled Then
                sSummary = sSummary & "Next Pivot Point"
            Else
                If mbTradePlan Then
                    sSummary = sSummary & "Trade Plan"
                Else
                    sSummary = sSummary & "Orders"
                End If
            End If
        End If
        Return TL(sSummary)
    End Function

    ''' <summary>
    ''' A detailed description of the block
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LongDescription() As String
        Return "Assings a score to the signal line using neural network technology"
    End Function

    ''' <summary>
    ''' The symbol of the block applied to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Pipe-joined list of the distinct symbols named by the inputs, in the order they first
    ''' appear; inputs with an empty symbol are skipped. Example: inputs with symbols A, empty, B
    ''' and A give "A|B".
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            Dim n As Integer
            Dim sSymbol As String = ""
            Dim oInput As TypeInput
            Dim asSymbols() As String

            If mcolInputs Is Nothing Then Return ""

            For n = 1 To mcolInputs.Count
                oInput = DirectCast(mcolInputs(n), TypeInput)
                ' The first non-empty symbol starts both the array and the result. The Contains
                ' check right after it then finds that symbol, so it is not added a second time.
                If oInput.sSymbol.Length > 0 Then
                    If sSymbol.Length = 0 Then
                        ReDim asSymbols(0)
                        asSymbols(0) = oInput.sSymbol
                        sSymbol = oInput.sSymbol
                    End If
                    If Not asSymbols.Contains(oInput.sSymbol) Then
                        ReDim Preserve asSymbols(asSymbols.Length)
                        asSymbols(asSymbols.Length - 1) = oInput.sSymbol
                        sSymbol = sSymbol & "|" & oInput.sSymbol
                    End If
                End If
            Next n

            Return sSymbol
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether this block uses tracks
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether this block has a vote
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Whether this block has filters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether this block can used as the last block in the strategy
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Training is offered only when retraining or collection is on and there are at least two
    ''' inputs; TrainType then chooses between full training and none. mcolInputs must already be
    ''' built, because its Count is read here.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            If (mbRetrain Or mbCollect) And mcolInputs.Count > 1 Then
                Return TrainType()
            Else
                Return enuAITrain.NoTrain
            End If
        End Get
    End Property

    ''' <summary>
    ''' Load settings from file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub LoadSettings( _
        ByVal sStrategyPath As String, _
        ByVal sProfilePath As String, _
        ByVal sResultsPath As String, _
        ByVal sStrategyPassWord As String)
        ' Passing Nothing for both database objects makes the full overload open its own
        ' connection from the path.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Load settings from database (DAO or OLEDB connection)
    ''' </summary>
    ''' <remarks></remarks>
    Overloads Overrides Sub LoadSettings( _
        ByVal sStrategyPath As String, _
        ByVal sProfilePath As String, _
        ByVal sResultsPath As String, _
        ByVal sStrategyPassWord As String, _
        ByVal oDB As dao.Database, _
        ByVal oADOConn As OleDbConnection)

        ' Loads the block. It picks the database, opens an INI view and a connection, then in
        ' order upgrades old versions, creates missing tables, validates the schema, refreshes
        ' measurements, reads the inputs, sets up the networks and settings, and loads the trained
        ' networks. Any failure closes the connection and the INI view and rethrows the error.
        Dim oADONetConn As CADOConnection
        Dim oIni As CIni
        Dim sVBAInputName As String
        Dim hsAllScripts As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)


        ' Because Or is used, the path argument is taken unless both a DAO database and an OLE DB
        ' connection are supplied; in that case the DAO database's own name becomes the path.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If
        ' The score caches start empty on each load, so scores computed under a previous
        ' configuration are never reused.
        mcolLongNNScoreValues = New Dictionary(Of String, Short())
        mcolShortNNScoreValues = New Dictionary(Of String, Short())
        mcolNNScoreLastDate = New Dictionary(Of String, Date)

        Dim sPureStrategyName As String = Path.GetFileNameWithoutExtension(msStrategyPath)

        ' The script prefix is the strategy name, the block ID and a trailing underscore, passed
        ' through ScriptNameFix. Example: strategy Alpha with block ID Blk1 starts from
        ' "Alpha_Blk1_".
        msVBARootName = CIDE.ScriptNameFix(sPureStrategyName & "_" & msUniqueID & "_")
        sVBAInputName = msVBARootName & "Input"

        goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)

        ' The INI view is scoped to this block's ID inside the strategy file.
        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

        If oDB Is Nothing Or oADOConn Is Nothing Then
            oADONetConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
        Else
            oADONetConn = New CADOConnection(oADOConn)
        End If

        ' A supplied connection may already be open, so only a closed one is opened here.
        If oADONetConn.State = ConnectionState.Closed Then
            oADONetConn.Open()
        End If

        Try
        ' Upgrades run before table creation and validation, so that older layouts are converted
        ' into the shape ValidateTables expects.
        CheckVersion(oIni, oADONetConn)
        CreateAllTables(oADONetConn, oIni)
        ' Raises an error when either settings table has the wrong columns, types, key or field
        ' count, which ends loading through the Catch below.
        ValidateTables(oADONetConn)

        UpdateMeasurements(oADONetConn, msUniqueID, enuAIType.Scoring, False)
        ' Inputs must be read before ApplySettings, because its InitInputs call builds mcolInputs
        ' from these tables.
        LoadInputs(oADONetConn)
        ' Creates the template networks if they are missing and loads their settings.
        ' InitializeNetworksFromDB afterwards loads those settings again and builds matNN from the
        ' stored weights.
        InitNetworks(msStrategyPath, oIni)

        ApplySettings(oIni, True)
        InitializeNetworksFromDB(oIni)

        ' The default date marks a file that never recorded a settings date. The current time is
        ' then stored, so later loads find a real value.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now()
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If
        Catch
            ' Cleanup on failure before rethrowing, so the database is not left open.
            oADONetConn.Close()
            oADONetConn.Dispose()
            oIni.Dispose()
            Throw
        End Try

        oIni.Dispose()

        oADONetConn.Close()
        oADONetConn.Dispose()
        oADONetConn = Nothing

        oIni.Dispose()
        oIni = Nothing

        mbDirty = False
    End Sub

    ''' <summary>
    ''' Save settings to file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        ' Writes the block into the strategy file at sPath. With bReSave, rows are added to the
        ' file without any deletes and every loaded network table is copied. Otherwise the
        ' existing settings rows are deleted and rewritten, and the networks are not copied.
        ' mbDirty is cleared at the end.
        Dim sSQL As String
        Dim oADOConn As CADOConnection
        Dim oIni As CIni
        Dim oTable As DataTable
        Dim bExistsL As Boolean
        Dim bExistsS As Boolean
        Dim bExtraL As Boolean
        Dim bExtraS As Boolean
        Dim bExtraLData As Boolean
        Dim bExtraSData As Boolean

        oIni = New CIni(sPath, msUniqueID)
        oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' Only a changed block gets a new settings date; SaveINISettings writes it below.
        If mbDirty Then
            mdSettingsDate = Now()
        End If

        If bReSave Then
            '*** Re-save into same file: open, copy everything w/o deletes
            oADOConn.Open()
            ' Creates the settings tables in the target file if they are missing and stamps the
            ' file with the version label whose table layout is written here.
            CreateAllTables(oADOConn, oIni)
            oIni.SaveData("General", "StrategyVersion", "2006 R1")
            oADOConn.Close()

            '*** tblInputs: copy everything without deletes
            sSQL = "SELECT * FROM [" & msUniqueID & INPUTS_TABLE & "] ORDER BY Number ASC"
            ' CopyAdd builds a separate table, which Update writes through the given SELECT
            ' statement; it is disposed right after.
            oTable = CADOConnection.CopyAdd(mdtNNInputs)
            oADOConn.Update(oTable, sSQL)
            oTable.Dispose()
            oTable = Nothing

            '*** tblSystemParams: copy everything without deletes
            sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            oTable = CADOConnection.CopyAdd(mdtSystemParams)
            oADOConn.Update(oTable, sSQL)
            oTable.Dispose()
            oTable = Nothing

            If Not msStrategyPath Is Nothing AndAlso msStrategyPath.Length > 0 Then
                '*** Because the network tables are only loaded if a settings modification occurred, verify if we need to load them
                If mdtCertaintyL Is Nothing AndAlso mdtCertaintyS Is Nothing Then
                    ' When both certainty tables are still Nothing, the network tables were never
                    ' read. They are then loaded from the current strategy file before copying,
                    ' and each side only if CheckNetworkExistance reports it.
                    oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                    oADOConn.Open()
                    moLongNN.CheckNetworkExistance(oADOConn, msUniqueID, bExistsL, bExistsS, bExtraL, bExtraS, bExtraLData, bExtraSData)
                    If bExistsL Then moLongNN.LoadDataTables(oADOConn, True, msUniqueID, mdtWihL, mdtWhhL, mdtWhoL, mdtGridL, mdtCertaintyL, madtStatsL, mdtRegressionL)
                    If bExistsS Then moShortNN.LoadDataTables(oADOConn, False, msUniqueID, mdtWihS, mdtWhhS, mdtWhoS, mdtGridS, mdtCertaintyS, madtStatsS, mdtRegressionS)
                    oADOConn.Close()
                    oADOConn.Dispose()
                End If
            End If
            ' The template networks now point at the target file.
            moLongNN.Path = sPath
            moShortNN.Path = sPath

            '*** Copy all neural network tables
            oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            ' Copies every loaded network table into sPath. CopyNetworks opens and closes this
            ' connection itself.
            CopyNetworks(oADOConn)
            oADOConn.Dispose()

            SaveINISettings(oIni)
        Else
            '*** Re-save into different path.  Copy only the tables, the status quo exists already.
            '*** tblInputs: delete all then add all
            sSQL = "DELETE * FROM [" & msUniqueID & INPUTS_TABLE & "]"
            oADOConn.Open()
            oADOConn.ExecuteNonQuery(sSQL)
            oADOConn.Close()

            '*** tblInputs: copy everything without deletes
            sSQL = "SELECT * FROM [" & msUniqueID & INPUTS_TABLE & "] ORDER BY Number ASC"
            oTable = CADOConnection.CopyAdd(mdtNNInputs)
            oADOConn.Update(oTable, sSQL)
            oTable.Dispose()
            oTable = Nothing

            '*** tblSystemParams: delete all then add all
            sSQL = "DELETE * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "]"
            oADOConn.Open()
            oADOConn.ExecuteNonQuery(sSQL)
            oADOConn.Close()

            '*** tblSystemParams: copy everything without deletes
            sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
            oTable = CADOConnection.CopyAdd(mdtSystemParams)
            oADOConn.Update(oTable, sSQL)
            oTable.Dispose()
            oTable = Nothing

            SaveINISettings(oIni)
            ' Reapplies the settings just written, rebuilding the stops and inputs from the saved
            ' state.
            ApplySettings(oIni, True)
        End If

        oADOConn.Dispose()
        oADOConn = Nothing

        oIni.Dispose()
        oIni = Nothing

        mbDirty = False
    End Sub

    ''' <summary>
    ''' Translates professional data into screen interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function EditSettings( _
        ByVal sProfileName As String, _
        ByVal sStrategyPath As String, _
        ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx( _
        ByVal sProfileName As String, _
        ByVal sPath As String, _
        ByVal delAddParam As DelegateAddStrategyFinderParameter, _
        ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' Runs the editor dialog. Settings are copied into oOldIni before the dialog and compared
        ' with a fresh copy afterwards; any difference, or any pending table change, marks the
        ' block dirty. Scripts are saved and compiled after the dialog whether or not it was
        ' accepted.
        Dim delParam As DelegateAddStrategyFinderParameter = Nothing
        Dim frmEdit As New frmBlockScore
        Dim oOldIni As New CIni
        Dim oNewIni As New CIni
        Dim bOK As Boolean
        Dim sPureStrategyName As String
        Dim hsAllScripts As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Refused unless at least one of the stock, futures or funds authorizations holds.
        If Not goSecurity.AuthorizedARM2Stocks() And Not goSecurity.AuthorizedARM2Futures() And Not goSecurity.AuthorizedARM2Funds() Then
            MsgBox(TL("You're not authorized to use NN Score."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
            Return False
        End If

        ' Stored for the base class's AddStrategyFinderParameters. The form receives that method
        ' as delParam only when a delegate was supplied.
        mdelAddParam = delAddParam

        frmEdit.BlockReadOnly = BlockReadOnly

        SaveINISettings(oOldIni)

        ' Network settings are reloaded from the copy just taken; the network path comes from
        ' msStrategyPath.
        InitNetworks(sPath, oOldIni)

        sPureStrategyName = System.IO.Path.GetFileNameWithoutExtension(sPath)

        If Not mdelAddParam Is Nothing Then
            delParam = New DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)
        End If
        frmEdit.Initialize(sPath, msUniqueID, mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, _
            mfLongCutoff, mfShortCutoff, mbShowLongSettings, moLongNN, moShortNN, _
            msVBARootName, msSelectedSymbol, mdSelectedDate, mnSelectedIndividual, mnIgnoreSamples, _
            mbLogScore, goSecurity.AuthorizedDalrizaInternal, mfTargetParameter, msVBATargetLong, _
            msVBATargetshort, mbCollect, mbTargetCutoff, mfTickMultiplier, mnClusterMethod, delParam)

        bOK = (frmEdit.ShowDialog() = DialogResult.OK)

        ' Reset requests take effect even when the dialog is cancelled. Either reset drops matNN,
        ' so no stale trained network is used for scoring.
        If frmEdit.NNResetLong Then moLongNN.ResetNetwork()
        If frmEdit.NNResetShort Then moShortNN.ResetNetwork()
        If frmEdit.NNResetLong Or frmEdit.NNResetShort Then matNN = Nothing

        If bOK Then
            frmEdit.GetValues(mcolInputs, moStopNBar, moStopNPP, mnTargetType, _
                mbRetrain, mfLongCutoff, mfShortCutoff, mbShowLongSettings, _
                moLongNN, moShortNN, msSelectedSymbol, _
                mnIgnoreSamples, msVBATargetLong, msVBATargetshort, mbCollect, mbTargetCutoff, _
                mfTickMultiplier, mdSelectedDate, mnSelectedIndividual, mnClusterMethod)
            ' Writes the edited inputs back into the settings tables, which leaves row changes for
            ' the GetChanges checks below.
            UpdateAIDataTables(mcolInputs, enuAIType.Scoring, False, mdtNNInputs, mdtSystemParams)

            ' A block that is already dirty skips the comparison; otherwise any difference between
            ' the old and new INI copies makes it dirty.
            If Not mbDirty Then
                SaveINISettings(oNewIni)
                mbDirty = (oOldIni.CompareTo(oNewIni) <> 0)
            End If

            ' The checks stop at the first source of change found.
            If Not mbDirty Then mbDirty = (Not mdtNNInputs.GetChanges() Is Nothing)
            If Not mbDirty Then mbDirty = (Not mdtSystemParams.GetChanges() Is Nothing)
            If Not mbDirty Then mbDirty = (Not mdsData.GetChanges() Is Nothing)
        End If

        Compile(sPureStrategyName, True)

        oOldIni.Dispose()
        oOldIni = Nothing
        oNewIni.Dispose()
        oNewIni = Nothing
        frmEdit.Dispose()

        Return bOK
    End Function

    ''' <summary>
    ''' Delete settings from strategy file
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub DeleteSettings(ByVal sPath As String)
        ' Removes the block from the file at sPath. It drops the two settings tables and a table
        ' named by the bare ID, deletes the network results, compacts the database, then deletes
        ' the block's scripts. msVBARootName is recomputed from sPath, so it follows the target
        ' strategy.
        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

        oADOConn.Open()
        If oADOConn.TableExists(msUniqueID & INPUTS_TABLE) Then
            oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & INPUTS_TABLE & "]")
        End If
        If oADOConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & SYSTEMPARAMS_TABLE & "]")
        End If
        If oADOConn.TableExists(msUniqueID) Then
            oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        End If
        oADOConn.Close()
        oADOConn.Dispose()
        oADOConn = Nothing

        CNeuralNetwork.DeleteResults(sPath, msUniqueID, False)
        DBCompact(sPath)

        Dim sPureStrategyName As String = Path.GetFileNameWithoutExtension(sPath)
        msVBARootName = CIDE.ScriptNameFix(sPureStrategyName & "_" & msUniqueID & "_")
        CStrategyManager.DeleteScriptsOfThisBlock(sPureStrategyName, msVBARootName, Nothing)
    End Sub

    Public Function SaveScripts(ByVal sStrategyName As String) As Boolean
        Dim hsAllScripts As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Writes the input and target scripts and collects their names in hsAllScripts. Scripts of
        ' this block whose names are not in that set are then deleted.
        modAIUtils.SaveInputScripts(mdtNNInputs, msVBATargetLong, msVBATargetshort, msVBARootName, msVBARootName & "Input", sStrategyName, enuAIType.Scoring, True, False, hsAllScripts)
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, hsAllScripts)
        Return True
    End Function

    ''' <summary>
    ''' Saves the scripts first when asked, then compiles the input scripts for the strategy.
    ''' </summary>
    Public Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean
        Dim sError As String

        If bSaveScripts Then SaveScripts(sStrategyName)
        CompileInputScripts(sStrategyName, True)
        If sError Is Nothing Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' (Re)initializes the timeframe collection
    ''' </summary>
    ''' <param name="nNumPCs"></param>
    ''' <param name="anPeriodicity"></param>
    ''' <param name="anCompression"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        ' Replaces the timeframe list with one entry per PC index, each keyed and valued by a
        ' CPeriod built from the matching periodicity and compression. The arrays must hold at
        ' least nNumPCs items, and a duplicate period makes SortedList.Add throw.
        Dim oPeriod As CPeriod
        Dim nPCIndex As Integer

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For nPCIndex = 0 To nNumPCs - 1
            oPeriod = New CPeriod(anPeriodicity.GetValue(nPCIndex), anCompression.GetValue(nPCIndex))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next nPCIndex
    End Sub

    ''' <summary>
    ''' Sets the parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        ' Parameters exposed to the optimizer. The keys must match those read in SetParameters
        ' letter for letter, spelling included.
        colList.Add("Long Cutoff", enuFieldType.Float)
        colList.Add("Short Cutoff", enuFieldType.Float)
        colList.Add("Ingore Samples", enuFieldType.Integer)
        colList.Add("Cluster Method", enuFieldType.Integer)
        colList.Add("Filter Type", enuFieldType.Boolean)
    End Sub

    ''' <summary>
    ''' Sets the parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        ' Only keys present in the list are applied; missing ones leave the current values. The
        ' settings date is refreshed even when no key matched.
        If colList.Contains("Long Cutoff") Then mfLongCutoff = CSng(colList("Long Cutoff"))
        If colList.Contains("Short Cutoff") Then mfShortCutoff = CSng(colList("Short Cutoff"))
        If colList.Contains("Ingore Samples") Then mnIgnoreSamples = CInt(colList("Ingore Samples"))
        If colList.Contains("Cluster Method") Then mnClusterMethod = CType(colList("Cluster Method"), enuClusterMethod)
        If colList.Contains("Filter Type") Then mbTargetCutoff = CBool(colList("Filter Type"))
        mdSettingsDate = Now()
    End Sub

    ''' <summary>
    ''' Updates the strategy with new block settings, potentially rewiring inputs
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetBlocks( _
        ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, _
        ByVal asStrategy() As String, ByVal asUniqueID() As String, _
        ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        ' Rewires this block to a block in another strategy. It temporarily takes the source ID
        ' and path, loads that block's inputs, settings and networks, compiles scripts under the
        ' base strategy, and optionally reloads the network tables. It then restores the original
        ' ID and path and, if bSaveSettings is set, replaces this block's settings in the base
        ' strategy file.
        Dim oADOConn As CADOConnection
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sStrategyPath As String
        Dim sOldUniqueID As String
        Dim sOldStrategyPath As String
        Dim oIni As CIni
        Dim sVBAInputName As String
        Dim hsAllScripts As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Without a strategy list, the source block lives in the base strategy and is picked from
        ' asBaseUniqueID by nIndex.
        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' Strategy files sit in the Strategies folder under the user application path, with an
        ' .ots extension; for example, strategy Alpha maps to Strategies\Alpha.ots in that folder.
        sStrategyPath = String.Concat(modAppUtils.UserAppPath, "\Strategies\", sStrategy, ".ots")
        ' The current ID and path are kept so they can be restored after reading the source block.
        sOldUniqueID = msUniqueID
        sOldStrategyPath = msStrategyPath

        msUniqueID = sUniqueID
        msStrategyPath = sStrategyPath

        oADOConn = New CADOConnection( _
            String.Concat("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
            "Jet OLEDB:Compact Without Replica Repair=False;" & _
            "Jet OLEDB:Create System Database=False;" & _
            "Jet OLEDB:Database Locking Mode=1;" & _
            "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
            "Jet OLEDB:Encrypt Database=False;" & _
            "Jet OLEDB:Global Bulk Transactions=1;" & _
            "Jet OLEDB:Global Partial Bulk Ops=2;" & _
            "Jet OLEDB:Registry Path=;" & _
            "Jet OLEDB:SFP=False;" & _
            "Jet OLEDB:System database=;" & _
            "Extended Properties=;" & _
            "Mode=Share Deny None;Persist Security Info=False;" & _
            "Data Source=", sStrategyPath), "")

        oADOConn.Open()
        LoadInputs(oADOConn)
        oADOConn.Close()
        oADOConn.Dispose()

        oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)
        InitNetworks(sStrategyPath, oIni)

        ApplySettings(oIni, False)
        InitializeNetworksFromDB(oIni)
        oIni.Dispose()

        sVBAInputName = msVBARootName & "Input"
        ' Scripts are saved under the base strategy name, even though the settings were read from
        ' the source block.
        Compile(sBaseStrategy, True)

        If bSaveSettings Then
            '*** Because the network tables are only loaded if a settings modification occurred, verify if we need to load them
            Dim bExistsL As Boolean
            Dim bExistsS As Boolean
            Dim bExtraL As Boolean
            Dim bExtraS As Boolean
            Dim bExtraLData As Boolean
            Dim bExtraSData As Boolean

            ' Network tables are read here, while msUniqueID and msStrategyPath still point at the
            ' source, so that SaveSettings below can copy them.
            oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
            oADOConn.Open()
            moLongNN.CheckNetworkExistance(oADOConn, msUniqueID, bExistsL, bExistsS, bExtraL, bExtraS, bExtraLData, bExtraSData)
            If bExistsL Then moLongNN.LoadDataTables(oADOConn, True, msUniqueID, mdtWihL, mdtWhhL, mdtWhoL, mdtGridL, mdtCertaintyL, madtStatsL, mdtRegressionL)
            If bExistsS Then moShortNN.LoadDataTables(oADOConn, False, msUniqueID, mdtWihS, mdtWhhS, mdtWhoS, mdtGridS, mdtCertaintyS, madtStatsS, mdtRegressionS)
            oADOConn.Close()
            oADOConn.Dispose()
        End If

        ' The original ID and path are restored before saving, so the settings land under this
        ' block's own ID.
        msUniqueID = sOldUniqueID
        msStrategyPath = sOldStrategyPath
        If bSaveSettings Then
            sStrategyPath = String.Concat(modAppUtils.UserAppPath, "\Strategies\", sBaseStrategy, ".ots")
            ' Deleting first removes the old tables and results; the re-save then writes the
            ' settings and the copied networks into the base file.
            DeleteSettings(sStrategyPath)
            SaveSettings(sStrategyPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Adds the method's plots to the result's plots and returns the updated plot
    ''' </summary>
    ''' <remarks>
    ''' This simply serves the purpose to fill non-committal plots, however, existing plots cannot be modified
    ''' </remarks>
    Overrides Sub Plot( _
        ByVal sUniqueID As String, _
        ByVal sName As String, _
        ByVal oDP As CNSDPBase, _
        ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal nStartRec As Integer, _
        ByVal nNumRec As Integer, _
        ByVal oSymbol As LandeBex, _
        ByVal oResult As CVotingResultBase, _
        ByVal oSignals As CVotingSignalsBase, _
        ByVal oPlot As CSystemPlotExBase, _
        ByVal oDisplaySettings As INSDisplaySettings, _
        ByRef tSettings As TypeAnalyzeSettings)
    End Sub

    ''' <summary>
    ''' Click-through vote (line or text) implementation of IUIStrategy
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClickVote( _
        ByVal nButton As Short, ByVal nShift As Short, _
        ByVal sStrategyID As String, ByVal sBlockID As String, _
        ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, _
        ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, _
        ByVal oSymbol As LandeBex, _
        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
        ByVal lRec As Integer, ByVal sStrategyPath As String)
        ' A plain left click runs DoAssistant; shift plus left click opens the vote probe for the
        ' clicked record.
        If nButton = 1 And nShift = 0 Then
            DoAssistant(oDP, oResult)
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec, oSymbol, oResult)
        End If
    End Sub

    ''' <summary>
    ''' Click through track (line or text) implementation of IUIStrategy
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClickTrack( _
        ByVal nButton As Short, ByVal nShift As Short, _
        ByVal sUniqueID As String, _
        ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, _
        ByVal oSignals As CVotingSignalsBase, _
        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
        ByRef tSettings As TypeAnalyzeSettings, _
        ByVal sName As String, _
        ByVal nType As enuTrackType)
    End Sub


    ''' <summary>
    ''' Dispose of all private resources (mostly database DataTables)
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        ' Releases the two settings tables and the dataset that joins them.
        If mdtNNInputs IsNot Nothing Then
            mdtNNInputs.Dispose()
        End If
        If mdtSystemParams IsNot Nothing Then
            mdtSystemParams.Dispose()
        End If
        If mdsData IsNot Nothing Then
            mdsData.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Main analysis method
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Analyze( _
        ByVal oDP As CNSDPBase, _
        ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, _
        ByRef tSettings As TypeAnalyzeSettings, _
        ByVal oSymbol As LandeBex, _
        ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, _
        ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' Entry point for each analysis pass. The pass comes from tSettings and may be downgraded:
        ' without collection or retraining, a CollectData pass becomes a plain scoring pass.
        ' Initialization, per-symbol training, collection and finalization each call their own
        ' routine; a plain pass scores, using the cache when it can.
        Dim nPass As enuNeuralNetworkPass = tSettings.nPass

        If Not mbCollect Then
            If Not mbRetrain And nPass = enuNeuralNetworkPass.CollectData Then
                nPass = enuNeuralNetworkPass.None
            End If
        End If
        ' VB binds And tighter than Or. The call therefore ends when there are fewer than two
        ' inputs, or when neither collection nor retraining is on and the pass is anything other
        ' than None.
        If mcolInputs.Count < 2 Or (Not mbCollect And Not mbRetrain) And nPass <> enuNeuralNetworkPass.None Then Exit Sub

        Dim sKey As String = Nothing
        Dim bFound As Boolean = False

        Select Case nPass
            Case enuNeuralNetworkPass.InitCollect
                InitializeDataCollection()
            Case enuNeuralNetworkPass.TrainPerSymbol
                TrainPerSymbol(oSymbol)
            Case enuNeuralNetworkPass.CollectData
                PerformDataCollection(oDP, lStartRec, lNumRec, tSettings, oSymbol, oResult, oSignals)
            ' The Train pass has no body; global training runs in the Finalize pass through Train.
            Case enuNeuralNetworkPass.Train
            Case enuNeuralNetworkPass.Finalize
                Train()
            Case enuNeuralNetworkPass.None
                ' The cache is used only when no signals object is passed, because signal
                ' filtering depends on the votes.
                If oSignals Is Nothing Then
                    ' Example key: symbol XYZ, periodicity value 2 and compression 5 give
                    ' "XYZ;2;5".
                    sKey = oDP.Symbol & ";" & CInt(nPeriodicity) & ";" & nCompression.ToString()
                    ' A hit needs all three entries, and the date of the last bar must equal the
                    ' date stored when the scores were computed; a new bar changes that date and
                    ' forces rescoring.
                    bFound = mcolLongNNScoreValues.ContainsKey(sKey) AndAlso mcolShortNNScoreValues.ContainsKey(sKey) AndAlso mcolNNScoreLastDate.ContainsKey(sKey) AndAlso mcolNNScoreLastDate(sKey) = oDP.Date(lNumRec - 1)
                    If bFound Then
                        anScoreLong = mcolLongNNScoreValues(sKey)
                        anScoreShort = mcolShortNNScoreValues(sKey)
                    End If
                End If

                If Not bFound Then
                    Score(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oSymbol, Nothing, Nothing, Nothing, Nothing, anScoreLong, anScoreShort)

                    ' Each key is removed before Add, because Dictionary.Add throws on an existing
                    ' key.
                    If oSignals Is Nothing Then
                        If mcolLongNNScoreValues.ContainsKey(sKey) Then mcolLongNNScoreValues.Remove(sKey)
                        mcolLongNNScoreValues.Add(sKey, anScoreLong)

                        If mcolShortNNScoreValues.ContainsKey(sKey) Then mcolShortNNScoreValues.Remove(sKey)
                        mcolShortNNScoreValues.Add(sKey, anScoreShort)

                        If mcolNNScoreLastDate.ContainsKey(sKey) Then mcolNNScoreLastDate.Remove(sKey)
                        mcolNNScoreLastDate.Add(sKey, oDP.Date(lNumRec - 1))
                    End If
                End If
        End Select
    End Sub


#Region " VBA Scripting Implementation "
    ''' <summary>
    ''' Read-only script notification name
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Return Name()
        End Get
    End Property

    ''' <summary>
    ''' Read-only script notification priority
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return enumNotifyPriority.HighPriority
        End Get
    End Property

    ''' <summary>
    ''' VBA script has been removed from storage
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted( _
        ByVal nType As enumVBAScriptType, _
        ByVal sProgID As String)
        '*** Do nothing
    End Sub

    ''' <summary>
    ''' One or more scripts have been modified or compiled
    ''' </summary>
    Public Overrides Sub VBAScriptChanged( _
        ByRef anType() As enumVBAScriptType, _
        ByRef asProgID() As String)
        '*** Do nothing
    End Sub

    ''' <summary>
    ''' Last call of the sequence
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()
        '*** Do nothing
    End Sub
#End Region

#Region " Implementation "
    ''' <summary>
    ''' Applies settings settings after loading
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitStops As Boolean)
        ' Loads block settings from the INI once the input tables are read: stops, the input
        ' collection, cutoffs, and target and collection settings. Default values apply to missing
        ' keys.
        Dim fOldCutoff As Single

        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)

        ' mdtNNInputs and mdtSystemParams must already be loaded, because the input collection is
        ' rebuilt from them.
        InitInputs(mdtNNInputs, mdtSystemParams, enuAIType.Scoring, False, mcolInputs)

        ' A single older cutoff value serves as the default for both cutoffs; for example, a file
        ' holding only ScoreCutoff 60 loads long and short cutoffs of 60.
        fOldCutoff = oIni.LoadData("ScoreCutoff", "Value", 0.0)
        mfLongCutoff = oIni.LoadData("LongCutoff", "Value", fOldCutoff)
        mfShortCutoff = oIni.LoadData("ShortCutoff", "Value", fOldCutoff)
        mbTargetCutoff = oIni.LoadData("TargetCutoff", "Value", False)
        mfTickMultiplier = oIni.LoadData("Settings", "TickMultiplier", 1)
        mbRetrain = oIni.LoadData("Train", "Value", True)
        mbCollect = oIni.LoadData("Samples", "Collect", False)
        mnTargetType = oIni.LoadData("TargetType", "Value", 0)
        ' The defaults for the training window form the same inverted span that
        ' InitializeDataCollection uses.
        mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today)
        mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)
        mbShowLongSettings = oIni.LoadData("Settings", "ShowLong", True)
        mfTargetParameter = oIni.LoadData("Settings", "TargetParameter", 20)
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")
        mnClusterMethod = oIni.LoadData("Settings", "ClusterMethod", enuClusterMethod.enuAverage)
    End Sub

#Region " Database functions "

    ''' <summary>
    ''' Field counts checked by ValidateTables. They equal the number of columns created by
    ''' CreateNNInputsTable and CreateSystemParamsTable.
    ''' </summary>
    Const NUMINPUTFIELDS As Integer = 8
    Const NUMSYSTEMPARAMFIELDS As Integer = 4

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bValid As Boolean

        ' Every check is combined with the non-short-circuit And, so all checks run, and any
        ' single failure makes the whole schema invalid.
        bValid = True

        '*** tblInputs
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Number", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Measurement", OleDbType.WChar, 255)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Symbol", OleDbType.WChar, 255)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Timeframe", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Dynamic", OleDbType.Boolean)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Tolerance", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Signal", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Type", OleDbType.Integer)

        ' The key layout must match: Number alone for inputs, Number plus Parameter for
        ' parameters.
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & INPUTS_TABLE, New String() {"Number"})
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & INPUTS_TABLE, NUMINPUTFIELDS)

        '*** tblSystemParams
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDbType.Integer)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDbType.Single)

        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, New String() {"Number", "Parameter"})
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, NUMSYSTEMPARAMFIELDS)

        If Not bValid Then
            ' Raising here stops LoadSettings, whose Catch closes its resources and rethrows.
            Err.Raise(-1, "CBlockScoring.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Creates all required database tables
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateAllTables( _
        ByVal oConn As CADOConnection, _
        ByVal oIni As CIni)

        ' Creates only missing tables; existing tables are left as they are for ValidateTables to
        ' check.
        If Not oConn.TableExists(msUniqueID & INPUTS_TABLE) Then
            CreateNNInputsTable(oConn)
        End If

        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the data table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateDataTable( _
        ByVal nNumInputs As Integer, _
        ByVal bLong As Boolean)
        ' Creates the sample table for one side: a record number key, symbol, bar date, target
        ' date, target value, one float column per input of that side, and a Use flag. The column
        ' order matches the INSERT statement built in SaveDataToTable.
        Dim sSQL As String
        Dim nInputIndex As Integer
        Dim oADOConn As CADOConnection
        Dim sName As String

        oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        ' The suffix -L or -S names the long or short table; for example, ID Blk1 gives
        ' Blk1_Data-L.
        sName = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
        sSQL = "CREATE TABLE [" & sName
        sSQL = sSQL & "] ([Rec]                  INT NOT NULL, " & _
            "[Symbol]                TEXT(255) NOT NULL, " & _
            "[Date]                  DATE NOT NULL, " & _
            "[TargetDate]            DATE NOT NULL, " & _
            "[Target]                FLOAT NOT NULL, "
        ' Input columns are numbered 1 to nNumInputs, matching rows 1 and up of the formatted
        ' sample array.
        For nInputIndex = 1 To nNumInputs
            sSQL = sSQL & "[Input" & nInputIndex & "]   FLOAT NOT NULL, "
        Next nInputIndex
        sSQL = sSQL & "[Use]   INT NOT NULL, "

        sSQL = sSQL & "Primary Key ([Rec]))"
        oADOConn.Open()
        oADOConn.ExecuteNonQuery(sSQL)
        oADOConn.Close()

        oADOConn = Nothing
    End Sub

    ''' <summary>
    ''' Creates the inputs table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateNNInputsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        sSQL = "CREATE TABLE [" & msUniqueID & INPUTS_TABLE & "] " & _
            "([Number]             INT NOT NULL, " & _
            "[Measurement]         TEXT(255) NOT NULL, " & _
            "[Symbol]              TEXT(255) NOT NULL, " & _
            "[Timeframe]           INT NOT NULL, " & _
            "[Dynamic]             BIT NOT NULL, " & _
            "[Tolerance]           INT NOT NULL, " & _
            "[Signal]              INT NOT NULL, " & _
            "[Type]                INT NOT NULL, " & _
            "Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Creates the parameters table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        sSQL = "CREATE TABLE [" & msUniqueID & SYSTEMPARAMS_TABLE & "] " & _
            "([Number]             INT NOT NULL, " & _
            "[Parameter]           INT NOT NULL, " & _
            "[ParameterName]       TEXT(255) NOT NULL, " & _
            "[Value]               SINGLE NOT NULL, " & _
            "Primary Key ([Number], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Adds the indicator's parameters to the table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddInputParameter( _
        ByVal oConnection As CADOConnection, _
        ByVal oIndicator As INSPlottable, _
        ByVal sName As String)
        ' Rewrites the stored parameters of one indicator: it deletes every row carrying its name,
        ' then inserts one row per parameter index with its name and value. Text passes through
        ' SQLFixup and numbers through NumericToUS before being placed in the SQL.
        Dim nParameter As Integer
        Dim fValue As Single
        Dim sSQL As String

        sSQL = String.Concat("DELETE FROM [", msUniqueID, "_Parameters] WHERE [Name]='", SQLFixup(sName), "'")
        oConnection.ExecuteNonQuery(sSQL)

        For nParameter = 0 To oIndicator.NumParameters - 1
            fValue = oIndicator.ParameterValue(CShort(nParameter))
            sSQL = String.Concat("INSERT INTO [", msUniqueID, _
                "_Parameters] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('", SQLFixup(sName), _
                "', ", nParameter, ", '", SQLFixup(oIndicator.ParameterName(CShort(nParameter))), _
                "', ", NumericToUS(fValue), ")")
            oConnection.ExecuteNonQuery(sSQL)
        Next nParameter
    End Sub

    ''' <summary>
    ''' Loads the inputs' settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadInputs(ByVal oConnection As CADOConnection)
        ' Reloads the two settings tables, ordered by Number (and by Parameter for the
        ' parameters), and joins them again in mdsData. The previous tables are disposed first.
        ' The connection must already be open.
        Dim sSQL As String

        If mdtNNInputs IsNot Nothing Then
            mdtNNInputs.Dispose()
        End If

        If mdtSystemParams IsNot Nothing Then
            mdtSystemParams.Dispose()
        End If

        If mdsData IsNot Nothing Then
            mdsData.Dispose()
        End If

        sSQL = "SELECT * FROM [" & msUniqueID & INPUTS_TABLE & "] ORDER BY Number ASC"
        mdtNNInputs = oConnection.GetDataTable(sSQL, msUniqueID & INPUTS_TABLE)

        sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
        mdtSystemParams = oConnection.GetDataTable(sSQL, msUniqueID & SYSTEMPARAMS_TABLE)
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")
    End Sub

    ''' <summary>
    ''' Initializes Neural Networks (NOT training though, just the structures)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitNetworks(ByVal sPath As String, ByVal oIni As CIni)
        ' Creates the two template networks only when they are missing, then points them at
        ' msStrategyPath and loads their settings from the INI.
        If moLongNN Is Nothing Then moLongNN = New CNeuralNetwork
        moLongNN.Path = msStrategyPath
        LoadINISettings(moLongNN, oIni, True)

        If moShortNN Is Nothing Then moShortNN = New CNeuralNetwork
        moShortNN.Path = msStrategyPath
        LoadINISettings(moShortNN, oIni, False)
    End Sub

    ''' <summary>
    ''' Loads the inputs' settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadINISettings(ByRef oNN As CNeuralNetwork, ByVal oIni As CIni, ByVal bLong As Boolean)
        ' Copies settings from the INI into a network. Keys with a Long or Short suffix belong to
        ' one side; the others are shared and read the same way for both networks. It also sets
        ' several block fields, so calling it for either side refreshes them.
        Dim sExtension As String = IIf(bLong, "Long", "Short")

        oNN.Automatic = oIni.LoadData("Settings", "Automatic" & sExtension, True)
        oNN.Inputs = oIni.LoadData("Settings", "Inputs" & sExtension, 0)
        oNN.ExtraLayer = oIni.LoadData("Settings", "ExtraLayer" & sExtension, False)
        oNN.TransferFunction = oIni.LoadData("Settings", "TransferFunction" & sExtension, 0)
        oNN.HiddenNeurons = oIni.LoadData("Settings", "HiddenNeurons" & sExtension, 10)
        oNN.HiddenNeuronsTwo = oIni.LoadData("Settings", "HiddenNeuronsExtra" & sExtension, 10)
        oNN.MaxSamples = oIni.LoadData("Settings", "MaxSamples" & sExtension, 1000)
        oNN.Adaptive = oIni.LoadData("Settings", "Adaptive" & sExtension, True)
        oNN.LearningRate = oIni.LoadData("Settings", "LearningRate" & sExtension, 0.005)
        oNN.Momentum = oIni.LoadData("Settings", "Momentum" & sExtension, 0.75)
        oNN.MaxError = oIni.LoadData("Settings", "MaxError" & sExtension, 5.0)
        oNN.OutlierStDev = oIni.LoadData("Settings", "OutlierStDev", 5.0)
        oNN.Epochs = oIni.LoadData("Convergence", "Epochs", 300)
        oNN.Precision = oIni.LoadData("Convergence", "Precision", 1)
        oNN.Validation = oIni.LoadData("Convergence", "Validation", False)
        oNN.ValidationSamples = oIni.LoadData("Convergence", "ValidationSamples", 10.0)
        oNN.Generalization = oIni.LoadData("Convergence", "Generalization", False)
        oNN.GeneralizationSamples = oIni.LoadData("Convergence", "GeneralizationSamples", 10.0)
        oNN.TrainFor = oIni.LoadData("Settings", "TrainFor", 0)

        oNN.BackTest = oIni.LoadData("TrainPeriod", "BackTest", True)
        oNN.BarsPriorTo = oIni.LoadData("TrainPeriod", "NumBars", 1000)
        oNN.LastDate = oIni.LoadData("TrainPeriod", "LastDate", Today)

        oNN.Global = oIni.LoadData("Settings", "Global", True)
        oNN.Dynamic = oIni.LoadData("Settings", "Dynamic", False)
        oNN.DynamicStep = oIni.LoadData("Settings", "DynamicStep", 3)
        oNN.Cluster = oIni.LoadData("Settings", "Cluster", False)
        oNN.NumIndividuals = oIni.LoadData("Settings", "NumIndividuals", 10)

        oNN.WarmUp = oIni.LoadData("Preprocessing", "WarmUp", 50)
        oNN.Discretize = oIni.LoadData("Preprocessing", "Discretize", False)
        oNN.NumBins = oIni.LoadData("Preprocessing", "NumBins", 10)
        oNN.DataMining = oIni.LoadData("Preprocessing", "DataMining", False)
        oNN.RescaleMethod = oIni.LoadData("Preprocessing", "RescaleMethod", 1)
        oNN.SamplesOutOfRange = oIni.LoadData("Preprocessing", "RescalingRange", 10)

        oNN.Manual = oIni.LoadData("Settings", "Manual", False)

        ' The display selections are read only for the modes that use them; otherwise the fields
        ' keep their values.
        If Not oNN.Global Then msSelectedSymbol = oIni.LoadData("Settings", "ShowSymbol", "")
        If oNN.Dynamic Then mdSelectedDate = oIni.LoadData("Settings", "ShowDate", #1/1/1970#)
        If oNN.Cluster Then mnSelectedIndividual = oIni.LoadData("Settings", "ShowIndividual", 0)

        mnIgnoreSamples = oIni.LoadData("Settings", "IgnoreNewSamples", 0)
        mbLogScore = oIni.LoadData("Settings", "LogScore", False)
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")
    End Sub

    ''' <summary>
    ''' Saves the inputs' settings
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        ' Writes all block and network settings into the INI. Side-specific keys come from each
        ' network, while shared keys come from the long network only, which is why LoadINISettings
        ' reads them into both networks.
        SaveStop(oIni, moStopNBar)
        SaveStop(oIni, moStopNPP)

        oIni.SaveData("LongCutoff", "Value", mfLongCutoff)
        oIni.SaveData("ShortCutoff", "Value", mfShortCutoff)
        oIni.SaveData("TargetCutoff", "Value", mbTargetCutoff)
        oIni.SaveData("Settings", "TickMultiplier", mfTickMultiplier)
        oIni.SaveData("Train", "Value", mbRetrain)
        oIni.SaveData("Samples", "Collect", mbCollect)
        oIni.SaveData("TargetType", "Value", mnTargetType)
        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
        oIni.SaveData("Settings", "ShowLong", mbShowLongSettings)
        oIni.SaveData("Settings", "ShowSymbol", CStr(IIf(msSelectedSymbol Is Nothing, "", msSelectedSymbol)))
        oIni.SaveData("Settings", "ShowDate", mdSelectedDate)
        oIni.SaveData("Settings", "ShowIndividual", mnSelectedIndividual)
        oIni.SaveData("Settings", "IgnoreNewSamples", mnIgnoreSamples)
        oIni.SaveData("Settings", "TargetParameter", mfTargetParameter)

        oIni.SaveData("Settings", "AutomaticLong", moLongNN.Automatic)
        oIni.SaveData("Settings", "AutomaticShort", moShortNN.Automatic)
        oIni.SaveData("Settings", "TrainFor", moLongNN.TrainFor)
        oIni.SaveData("Settings", "InputsLong", moLongNN.Inputs)
        oIni.SaveData("Settings", "InputsShort", moShortNN.Inputs)
        oIni.SaveData("Settings", "ExtraLayerLong", moLongNN.ExtraLayer)
        oIni.SaveData("Settings", "ExtraLayerShort", moShortNN.ExtraLayer)
        oIni.SaveData("Settings", "TransferFunctionLong", moLongNN.TransferFunction)
        oIni.SaveData("Settings", "TransferFunctionShort", moShortNN.TransferFunction)


        oIni.SaveData("Settings", "HiddenNeuronsLong", moLongNN.HiddenNeurons)
        oIni.SaveData("Settings", "HiddenNeuronsShort", moShortNN.HiddenNeurons)
        oIni.SaveData("Settings", "HiddenNeuronsExtraLong", moLongNN.HiddenNeuronsTwo)
        oIni.SaveData("Settings", "HiddenNeuronsExtraShort", moShortNN.HiddenNeuronsTwo)
        oIni.SaveData("Settings", "MaxSamplesLong", moLongNN.MaxSamples)
        oIni.SaveData("Settings", "MaxSamplesShort", moShortNN.MaxSamples)
        oIni.SaveData("Settings", "LearningRateLong", moLongNN.LearningRate)
        oIni.SaveData("Settings", "AdaptiveLong", moLongNN.Adaptive)
        oIni.SaveData("Settings", "AdaptiveShort", moShortNN.Adaptive)
        oIni.SaveData("Settings", "LearningRateShort", moShortNN.LearningRate)
        oIni.SaveData("Settings", "MomentumLong", moLongNN.Momentum)
        oIni.SaveData("Settings", "MomentumShort", moShortNN.Momentum)
        oIni.SaveData("Settings", "MaxErrorLong", moLongNN.MaxError)
        oIni.SaveData("Settings", "OutlierStDev", moLongNN.OutlierStDev)
        oIni.SaveData("Settings", "MaxErrorShort", moShortNN.MaxError)
        oIni.SaveData("Convergence", "Epochs", moLongNN.Epochs)
        oIni.SaveData("Convergence", "Precision", moLongNN.Precision)
        oIni.SaveData("Convergence", "Validation", moLongNN.Validation)
        oIni.SaveData("Convergence", "ValidationSamples", moLongNN.ValidationSamples)
        oIni.SaveData("Convergence", "Generalization", moLongNN.Generalization)
        oIni.SaveData("Convergence", "GeneralizationSamples", moLongNN.GeneralizationSamples)

        oIni.SaveData("TrainPeriod", "BackTest", moLongNN.BackTest)
        oIni.SaveData("TrainPeriod", "NumBars", moLongNN.BarsPriorTo)
        oIni.SaveData("TrainPeriod", "LastDate", moLongNN.LastDate)

        oIni.SaveData("Settings", "Global", moLongNN.Global)
        oIni.SaveData("Settings", "Dynamic", moLongNN.Dynamic)
        oIni.SaveData("Settings", "DynamicStep", moLongNN.DynamicStep)
        oIni.SaveData("Settings", "Cluster", moLongNN.Cluster)
        oIni.SaveData("Settings", "NumIndividuals", moLongNN.NumIndividuals)

        oIni.SaveData("Preprocessing", "WarmUp", moLongNN.WarmUp)
        oIni.SaveData("Preprocessing", "Discretize", moLongNN.Discretize)
        oIni.SaveData("Preprocessing", "NumBins", moLongNN.NumBins)
        oIni.SaveData("Preprocessing", "DataMining", moLongNN.DataMining)
        oIni.SaveData("Preprocessing", "RescaleMethod", moLongNN.RescaleMethod)
        oIni.SaveData("Preprocessing", "RescalingRange", moLongNN.SamplesOutOfRange)

        oIni.SaveData("Settings", "LogScore", mbLogScore)
        oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
        oIni.SaveData("Settings", "VBATargetShort", msVBATargetshort)
        oIni.SaveData("Settings", "ClusterMethod", mnClusterMethod)
        ' The settings date is written along with the rest, so LoadSettings finds it on the next
        ' load.
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Copies all networks and corresponding data into the strategy file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CopyNetworks(ByVal oConn As CADOConnection)
        ' Writes each loaded network table into the database behind oConn under this block's ID,
        ' keeping the same row ordering as when the tables were read. The network tables of a side
        ' are created only when that side's input-hidden table is loaded.
        Dim sSQL As String
        Dim sQuery As String
        Dim sSQLByID As String
        Dim sSQLByEpoch As String
        Dim oTable As DataTable

        sSQL = "SELECT * FROM [" & msUniqueID
        sSQLByID = "] ORDER BY ID ASC"
        sSQLByEpoch = "] ORDER BY Epoch ASC"

        If mdtWihL IsNot Nothing Then
            oConn.Open()
            moLongNN.CreateAllTables(oConn, True, msUniqueID)
            oConn.Close()
            sQuery = sSQL & "_Winputhidden-L" & sSQLByID & EditOrderStatement(True)
            oTable = CADOConnection.CopyAdd(mdtWihL)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtWihS IsNot Nothing Then
            oConn.Open()
            moShortNN.CreateAllTables(oConn, False, msUniqueID)
            oConn.Close()
            sQuery = sSQL & "_Winputhidden-S" & sSQLByID & EditOrderStatement(False)
            oTable = CADOConnection.CopyAdd(mdtWihS)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        ' No create call here: this relies on CreateAllTables having been called for the side
        ' together with its input-hidden table above.
        If mdtWhhL IsNot Nothing Then
            sQuery = sSQL & "_Whiddenhidden-L" & sSQLByID & EditOrderStatement(True)
            oTable = CADOConnection.CopyAdd(mdtWhhL)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtWhhS IsNot Nothing Then
            sQuery = sSQL & "_Whiddenhidden-S" & sSQLByID & EditOrderStatement(False)
            oTable = CADOConnection.CopyAdd(mdtWhhS)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtWhoL IsNot Nothing Then
            sQuery = sSQL & "_Whiddenoutput-L" & sSQLByID & EditOrderStatement(True)
            oTable = CADOConnection.CopyAdd(mdtWhoL)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtWhoS IsNot Nothing Then
            sQuery = sSQL & "_Whiddenoutput-S" & sSQLByID & EditOrderStatement(False)
            oTable = CADOConnection.CopyAdd(mdtWhoS)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtGridL IsNot Nothing Then
            sQuery = sSQL & "_Grid-L" & sSQLByID & EditOrderStatement(True)
            oTable = CADOConnection.CopyAdd(mdtGridL)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtGridS IsNot Nothing Then
            sQuery = sSQL & "_Grid-S" & sSQLByID & EditOrderStatement(False)
            oTable = CADOConnection.CopyAdd(mdtGridS)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtCertaintyL IsNot Nothing Then
            sQuery = sSQL & "_Certainty-L" & sSQLByEpoch & EditOrderStatement(True)
            oTable = CADOConnection.CopyAdd(mdtCertaintyL)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If

        If mdtCertaintyS IsNot Nothing Then
            sQuery = sSQL & "_Certainty-S" & sSQLByEpoch & EditOrderStatement(False)
            oTable = CADOConnection.CopyAdd(mdtCertaintyS)
            oConn.Update(oTable, sQuery)
            If oTable IsNot Nothing Then
                oTable.Dispose()
                oTable = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the extra ORDER BY columns that match how a side's tables are split: by symbol when
    ''' not global, by date when dynamic, by individual when clustered. Example: a non-global
    ''' dynamic network gives ", Symbol ASC, Date ASC", which is appended after ORDER BY ID ASC.
    ''' </summary>
    Private Function EditOrderStatement(ByVal bLong As Boolean) As String
        Dim sOrderStatement As String = ""

        If bLong Then
            If Not moLongNN.Global Then sOrderStatement = sOrderStatement & ", Symbol ASC"
            If moLongNN.Dynamic Then sOrderStatement = sOrderStatement & ", Date ASC"
            If moLongNN.Cluster Then sOrderStatement = sOrderStatement & ", Individual"
        Else
            If Not moShortNN.Global Then sOrderStatement = sOrderStatement & ", Symbol ASC"
            If moShortNN.Dynamic Then sOrderStatement = sOrderStatement & ", Date ASC"
            If moShortNN.Cluster Then sOrderStatement = sOrderStatement & ", Individual"
        End If

        Return sOrderStatement
    End Function

    ''' <summary>
    ''' Sets nSamples to the row count of one side's sample table. It returns True only when the
    ''' side is in use but its table is missing, which tells PerformDataCollection to create the
    ''' table. A side excluded by TrainFor returns False with zero samples. TrainFor is read from
    ''' the long network for both sides.
    ''' </summary>
    Private Function CountSamples(ByVal bLong As Boolean, ByRef nSamples As Integer) As Boolean
        Dim oDAODB As dao.Database
        Dim oRecordSet As dao.Recordset
        Dim sSQL As String
        Dim sTableName As String

        If bLong Then
            If moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.Short Then
                nSamples = 0
                Return False
            End If
            sTableName = msUniqueID & "_Data-L"
        Else
            If moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.Long Then
                nSamples = 0
                Return False
            End If
            sTableName = msUniqueID & "_Data-S"
        End If

        ' Existence is tested over OLE DB, while the row count below uses a DAO database.
        Dim bExists As Boolean
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        oConn.Open()
        bExists = oConn.TableExists(sTableName)
        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
        If Not bExists Then
            nSamples = 0
            Return True
        End If

        oDAODB = goDBEngine.OpenDatabase(msStrategyPath, False, False)

        ' Example: a table of 250 rows sets nSamples to 250.
        sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sTableName & "]"
        oRecordSet = oDAODB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        nSamples = CInt(oRecordSet.Fields("RecNum").Value)

        oRecordSet.Close()
        oDAODB.Close()
        oDAODB = Nothing

        Return False
    End Function

    ''' <summary>
    ''' Searches for empty tables; deletes when found
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveEmptyTables()
        ' Runs after training, so sample tables left without rows are removed from the strategy
        ' file.
        RemoveEmptyDataTable(True)
        RemoveEmptyDataTable(False)
    End Sub

    ''' <summary>
    ''' Searches for empty table; removes when found
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveEmptyDataTable(ByVal bLong As Boolean)
        ' Drops one side's sample table when it exists and CountSamples reports no rows. A side
        ' excluded by TrainFor also reports zero, so its table is dropped as well.
        Dim bExists As Boolean
        Dim nNumSamples As Integer
        Dim sName As String
        Dim oConn As CADOConnection

        sName = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        oConn.Open()
        bExists = oConn.TableExists(sName)
        oConn.Close()
        If bExists Then
            CountSamples(bLong, nNumSamples)
            If nNumSamples <= 0 Then
                oConn.Open()
                oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")
                oConn.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts boundaries for the dynamic strategies
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <remarks></remarks>
    Private Sub InitializeDynamicBoundaries(ByVal oDP As CNSDPBase)
        ' For dynamic networks, adds entries to matNN at each step boundary between the training
        ' start and the trade date after the last bar. Each entry collects data from BarsPriorTo
        ' bars before its boundary up to that boundary, and analyzes until the next boundary; the
        ' last entry analyzes until the training end.
        Dim dStart As Date
        Dim dEnd As Date
        Dim dLast As Date
        Dim bAdd As Boolean
        Dim n As Integer

        ' Nothing is added without data, without dynamic mode, or while the training span is still
        ' inverted or empty.
        If oDP.NumRec <= 0 Then Exit Sub
        If Not moLongNN.Dynamic Then Exit Sub
        If mdTrainDateStart >= mdTrainDateEnd Then Exit Sub
        dStart = mdTrainDateStart
        ' dLast is the trade date after the last bar, so the loop can also reach a boundary that
        ' falls after the final bar.
        dLast = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(oDP.Date(oDP.NumRec - 1))

        ' Existing entries that already cover the whole span are kept as they are. Otherwise the
        ' walk restarts from the first entry's collection start whenever that lies before the
        ' training start.
        If Not matNN Is Nothing AndAlso matNN.Length <> 0 AndAlso matNN(0).StartDataCollection <> Nothing Then
            '*** Use existing results, and only calculate what's in excess
            If matNN(0).StartDataCollection <= mdTrainDateStart AndAlso matNN(matNN.Length - 1).EndAnalysis >= mdTrainDateEnd Then
                '*** Minimum conditions are fullfilled
                Exit Sub
            Else
                If mdTrainDateStart > matNN(0).StartDataCollection AndAlso matNN(0).StartDataCollection <> Nothing Then
                    '*** First network date prior to strategy start date. Add all soon to be created networks from this date
                    dStart = matNN(0).StartDataCollection
                End If
            End If
        End If

        ' Walks forward one trade date at a time. A boundary is added when the step from dStart to
        ' the next date crosses a day, week, month, quarter, half-year or year.
        While dStart < dLast
            dEnd = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dStart)
            Select Case moLongNN.DynamicStep
                Case CNeuralNetwork.enuDynamicStepType.Day
                    bAdd = (dStart.DayOfYear <> dEnd.DayOfYear)
                ' Weekly: a week is crossed when the weekday number falls, for example from Friday
                ' to Monday.
                Case CNeuralNetwork.enuDynamicStepType.Week
                    bAdd = (dStart.DayOfWeek > dEnd.DayOfWeek)
                ' Monthly: the day of the month falls at a month change, for example from day 31
                ' to day 1. Quarterly and half-yearly also require the new month to open a quarter
                ' or a half-year.
                Case CNeuralNetwork.enuDynamicStepType.Month
                    bAdd = (dStart.Day > dEnd.Day)
                Case CNeuralNetwork.enuDynamicStepType.Quarter
                    bAdd = (dStart.Day > dEnd.Day And (dEnd.Month = 1 Or dEnd.Month = 4 Or dEnd.Month = 7 Or dEnd.Month = 10))
                Case CNeuralNetwork.enuDynamicStepType.SemiYear
                    bAdd = (dStart.Day > dEnd.Day And (dEnd.Month = 1 Or dEnd.Month = 7))
                Case CNeuralNetwork.enuDynamicStepType.Year
                    bAdd = (dStart.Year < dEnd.Year)
            End Select

            If bAdd Then
                ' n counts the entries added so far, so the array grows by one slot per boundary.
                ReDim Preserve matNN(n)
                matNN(n) = New CDynamicClusterNetwork

                Dim nDPDate As Integer = oDP.FindRecordByDate(dEnd)
                ' Data collection starts BarsPriorTo bars before the boundary bar, clamped at the
                ' first bar; for example, a boundary at bar 300 with 1000 bars prior starts at bar
                ' 0.
                matNN(n).StartDataCollection = oDP.Date(Math.Max(nDPDate - moLongNN.BarsPriorTo, 0))
                matNN(n).EndDataCollection = dEnd
                matNN(n).EndAnalysis = mdTrainDateEnd
                ' The previous entry's analysis now ends at this boundary, so consecutive entries
                ' cover adjacent periods.
                If n > 0 Then
                    matNN(n - 1).EndAnalysis = dEnd
                End If
                n += 1
            End If

            dStart = dEnd
        End While
    End Sub

    ''' <summary>
    ''' Decides whether a dynamic strategy is due for training. A non-dynamic strategy, or one with
    ''' no network entries, always gets full training. Otherwise it finds the latest end date among
    ''' the trained entries and walks day by day up to today, asking for training once a step
    ''' boundary has been reached.
    ''' </summary>
    Private Function TrainType() As enuAITrain
        Dim dStart As Date
        Dim dToday As Date
        Dim dEnd As Date
        Dim bTrain As Boolean
        Dim n As Integer
        Dim nDays As Integer

        If moLongNN Is Nothing OrElse Not moLongNN.Dynamic Then
            Return enuAITrain.Full
        ElseIf matNN Is Nothing OrElse matNN.Length = 0 Then
            Return enuAITrain.Full
        Else
            '*** Find last network, and start from there
            dEnd = matNN(0).EndDataCollection
            Rem *** Just for safety: find last traning date
            For n = 1 To matNN.Length - 1
                ' Only trained entries move the end date forward, while entry 0 sets the starting
                ' value whether it is trained or not.
                If matNN(n).EndDataCollection > dEnd Then
                    If matNN(n).TrainedLong Or matNN(n).TrainedShort Then
                        dEnd = matNN(n).EndDataCollection
                    End If
                End If
            Next n

            dToday = Today
            ' An end date still in the future means no training is due.
            If dToday < dEnd Then Return enuAITrain.NoTrain

            dStart = dEnd.AddDays(1)

            ' nDays counts the days walked after the day following the end date. Weekly example:
            ' with an end on a Wednesday, the first Sunday is reached with nDays 3, which is too
            ' few; the next Sunday, with nDays 10, triggers training if it is not after today.
            While dStart.Date <= dToday.Date
                Select Case moLongNN.DynamicStep
                    Case CNeuralNetwork.enuDynamicStepType.Day
                        bTrain = True
                    Case CNeuralNetwork.enuDynamicStepType.Week
                        bTrain = (nDays >= 7) AndAlso (dStart.DayOfWeek = DayOfWeek.Sunday)
                    ' Monthly needs at least 28 days walked and the first day of a month.
                    ' Quarterly and half-yearly also need that month to open a quarter or a
                    ' half-year. Yearly needs 365 days and the first day of a year.
                    Case CNeuralNetwork.enuDynamicStepType.Month
                        bTrain = (nDays >= 28) AndAlso (dStart.Day = 1)
                    Case CNeuralNetwork.enuDynamicStepType.Quarter
                        bTrain = ((nDays >= 28) AndAlso (dStart.Day = 1)) And (dStart.Month = 1 Or dStart.Month = 4 Or dStart.Month = 7 Or dStart.Month = 10)
                    Case CNeuralNetwork.enuDynamicStepType.SemiYear
                        bTrain = ((nDays >= 28) AndAlso (dStart.Day = 1)) And (dStart.Month = 1 Or dStart.Month = 7)
                    Case CNeuralNetwork.enuDynamicStepType.Year
                        bTrain = (nDays >= 365) AndAlso (dStart.DayOfYear = 1)
                End Select

                If bTrain Then
                    Return enuAITrain.Full
                End If

                dStart = dStart.AddDays(1)
                nDays += 1
            End While
            Return enuAITrain.NoTrain
        End If
    End Function

#End Region

#Region " Training Procedure "

    ''' <summary>
    ''' Loads the template settings for both sides from the INI, then builds matNN from the stored
    ''' network tables.
    ''' </summary>
    Private Sub InitializeNetworksFromDB(ByVal oIni As CIni)
        LoadINISettings(moLongNN, oIni, True)
        LoadINISettings(moShortNN, oIni, False)
        LoadNetworksFromDB(oIni)
    End Sub

    ''' <summary>
    ''' Builds matNN from the stored networks. It reads which sides exist, then the trained dates,
    ''' symbols and individuals for the active modes, and loads each side's tables once. It then
    ''' creates one entry per combination of date, symbol and individual and loads that entry's long
    ''' and short networks. It returns early, leaving matNN unchanged, when nothing is stored or a
    ''' side's tables fail to load.
    ''' </summary>
    Public Sub LoadNetworksFromDB(ByVal oIni As CIni)
        Dim nDate As Integer
        Dim nSymbol As Integer
        Dim nIndividual As Integer
        Dim asSymbols() As String
        Dim adtDates() As Date
        Dim anIndividual() As Integer
        Dim dtDate As Date
        Dim sSymbol As String
        Dim nCount As Integer
        Dim bSTrainLong As Boolean
        Dim bSTrainShort As Boolean
        Dim bLoadedLong As Boolean
        Dim bLoadedShort As Boolean
        Dim bExtraLayerLData As Boolean
        Dim bExtraLayerSData As Boolean
        Dim bHasDates As Boolean
        Dim bHasSymbols As Boolean
        Dim bHasIndividuals As Boolean
        Dim oADOConn As CADOConnection
        Dim adtWihL As DataTable
        Dim adtWhhL As DataTable
        Dim adtWhoL As DataTable
        Dim adtGridL As DataTable
        Dim adtWihS As DataTable
        Dim adtWhhS As DataTable
        Dim adtWhoS As DataTable
        Dim adtGridS As DataTable
        Dim adtCertaintyL As DataTable
        Dim adtCertaintyS As DataTable
        Dim atStatsL() As DataTable
        Dim atStatsS() As DataTable
        Dim adtRegressionL As DataTable
        Dim adtRegressionS As DataTable
        ' Each count defaults to 1, so a mode that is off contributes a single pass with the
        ' default date, no symbol, or individual 0.
        Dim nDateCount As Integer = 1
        Dim nSymbolCount As Integer = 1
        Dim nIndividualCount As Integer = 1

        oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        oADOConn.Open()
        moLongNN.CheckNetworkExistance(oADOConn, msUniqueID, bSTrainLong, bSTrainShort, bLoadedLong, bLoadedShort, bExtraLayerLData, bExtraLayerSData)

        ' Nothing stored on either side: matNN is left untouched.
        If Not (bSTrainLong Or bSTrainShort Or bLoadedLong Or bLoadedShort) Then
            oADOConn.Close()
            oADOConn.Dispose()
            Exit Sub
        End If

        If moLongNN.Dynamic Then
            bHasDates = moLongNN.GetTrainedNets(oADOConn, msUniqueID, CNeuralNetwork.enuNetworkType.Dates, Nothing, adtDates, Nothing)
            If bHasDates Then nDateCount = adtDates.Length
        End If

        If Not moLongNN.Global Then
            bHasSymbols = moLongNN.GetTrainedNets(oADOConn, msUniqueID, CNeuralNetwork.enuNetworkType.Symbols, asSymbols, Nothing, Nothing)
            If bHasSymbols Then nSymbolCount = asSymbols.Length
        End If

        If moLongNN.Cluster Then
            bHasIndividuals = moLongNN.GetTrainedNets(oADOConn, msUniqueID, CNeuralNetwork.enuNetworkType.Individuals, Nothing, Nothing, anIndividual)
            If bHasIndividuals Then nIndividualCount = anIndividual.Length
        End If


        If bSTrainLong Or bLoadedLong Then
            If Not moLongNN.LoadDataTables(oADOConn, True, msUniqueID, _
                    adtWihL, adtWhhL, adtWhoL, adtGridL, adtCertaintyL, atStatsL, adtRegressionL) Then
                oADOConn.Close()
                oADOConn.Dispose()
                Exit Sub
            End If
        End If

        If bSTrainShort Or bLoadedShort Then
            If Not moShortNN.LoadDataTables(oADOConn, False, msUniqueID, _
                    adtWihS, adtWhhS, adtWhoS, adtGridS, adtCertaintyS, atStatsS, adtRegressionS) Then
                oADOConn.Close()
                oADOConn.Dispose()
                Exit Sub
            End If
        End If

        ' The size is the product of the three counts; for example, 2 dates, 3 symbols and 1
        ' individual give 6 entries.
        ReDim matNN(nDateCount * nSymbolCount * nIndividualCount - 1)

        For nDate = 0 To nDateCount - 1
            If bHasDates Then
                dtDate = adtDates(nDate)
            End If

            For nSymbol = 0 To nSymbolCount - 1
                If bHasSymbols Then
                    sSymbol = asSymbols(nSymbol)
                End If

                For nIndividual = 0 To nIndividualCount - 1
                    ' Entries are filled with dates outermost and individuals innermost. The entry
                    ' index is therefore (date index × symbol count + symbol index) × individual
                    ' count + individual index.
                    matNN(nCount) = New CDynamicClusterNetwork

                    If bSTrainLong Or bLoadedLong Then
                        matNN(nCount).LongNeuralNetwork = New CNeuralNetwork
                        LoadINISettings(matNN(nCount).LongNeuralNetwork, oIni, True)
                        ' LoadNetwork's result records whether this entry has a trained long
                        ' network. It is given the shared tables together with this entry's
                        ' symbol, date and individual.
                        matNN(nCount).TrainedLong = matNN(nCount).LongNeuralNetwork.LoadNetwork( _
                            adtWihL, adtWhhL, adtWhoL, _
                            adtGridL, atStatsL, adtRegressionL, sSymbol, dtDate, nIndividual)
                    End If
                    If bSTrainShort Or bLoadedShort Then
                        matNN(nCount).ShortNeuralNetwork = New CNeuralNetwork
                        LoadINISettings(matNN(nCount).ShortNeuralNetwork, oIni, False)
                        matNN(nCount).TrainedShort = matNN(nCount).ShortNeuralNetwork.LoadNetwork( _
                            adtWihS, adtWhhS, adtWhoS, _
                            adtGridS, atStatsS, adtRegressionS, sSymbol, dtDate, nIndividual)
                    End If

                    matNN(nCount).Individual = nIndividual
                    matNN(nCount).Symbol = sSymbol
                    matNN(nCount).EndDataCollection = dtDate

                    nCount += 1
                Next nIndividual
            Next nSymbol
        Next nDate

        oADOConn.Close()
        oADOConn.Dispose()
    End Sub

    ''' <summary>
    ''' Initializes data collection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeDataCollection()
        '*** Define start of training
        mnTrainPeriodicity = goGlobals.MainPeriodicity
        ' Starts a collection run. It records the main timeframe, refreshes the stops, stores the
        ' timeframe in the INI, clears old results unless collection is being kept, and recounts
        ' the samples. With no samples at all, the training window is reset to its inverted
        ' default.
        mnTrainCompression = goGlobals.MainCompression

        Dim oIni As CIni

        oIni = New CIni(msStrategyPath, msUniqueID)
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)

        '*** Add the block version to this file, and enable versioning
        oIni.SaveData("Train", "Periodicity", CInt(mnTrainPeriodicity))
        oIni.SaveData("Train", "Compression", CInt(mnTrainCompression))
        oIni.Dispose()
        oIni = Nothing

        ' Without ongoing collection, previous results are deleted so the run starts fresh; with
        ' collection on, earlier samples are kept and extended.
        If Not mbCollect Then
            CNeuralNetwork.DeleteResults(msStrategyPath, msUniqueID, moLongNN.Dynamic)
        End If

        CountSamples(True, mnLongSamples)
        CountSamples(False, mnShortSamples)

        ' Start today and end at the default date form an inverted span, which the comparisons in
        ' PerformDataCollection then widen.
        If mnLongSamples = 0 And mnShortSamples = 0 Then
            mdTrainDateStart = Today
            mdTrainDateEnd = #1/1/1970#
        End If
    End Sub

    ''' <summary>
    ''' Performs data collection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PerformDataCollection(ByVal oDP As CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase)
        ' Collects samples for one series. It skips series that are not on the training timeframe,
        ' creates missing sample tables, collects, then widens the training date span and updates
        ' the dynamic boundaries.
        If oDP.Periodicity <> mnTrainPeriodicity OrElse oDP.Compression <> mnTrainCompression Then Exit Sub
        ' CountSamples also refreshes the sample counts that SaveDataToTable uses to number new
        ' rows.
        If CountSamples(True, mnLongSamples) Then CreateDataTable(CountInputs(mcolInputs, True), True)
        If CountSamples(False, mnShortSamples) Then CreateDataTable(CountInputs(mcolInputs, False), False)

        CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, oResult)

        Dim nTrainFromBar As Integer
        Dim nTrainNumBars As Integer

        GetTrainingPeriod(moLongNN.LastDate, moLongNN.BarsPriorTo, moLongNN.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongNN.WarmUp, nTrainFromBar, nTrainNumBars)
        ' Dynamic networks use the whole series, from the first bar to the last record, for the
        ' span; static ones use only the training window from GetTrainingPeriod.
        If moLongNN.Dynamic Then
            If oDP.Date(0) < mdTrainDateStart Then mdTrainDateStart = oDP.Date(0)
            If lNumRec > 0 AndAlso oDP.Date(lNumRec - 1) > mdTrainDateEnd Then mdTrainDateEnd = oDP.Date(lNumRec - 1)
        Else
            If nTrainFromBar < oDP.NumRec AndAlso oDP.Date(nTrainFromBar) < mdTrainDateStart Then mdTrainDateStart = oDP.Date(nTrainFromBar)
            ' The end date is taken from the bar just after the window; for example, a start of
            ' 100 with 50 bars uses bar 150.
            If nTrainNumBars > 0 AndAlso oDP.Date(nTrainFromBar + nTrainNumBars) > mdTrainDateEnd Then mdTrainDateEnd = oDP.Date(nTrainFromBar + nTrainNumBars)
        End If

        ' Boundaries are added after the span is widened, so they cover the new dates.
        InitializeDynamicBoundaries(oDP)
    End Sub

    Private Sub TrainPerSymbol(ByVal oSymbol As LandeBex)
        ' Trains a network for one symbol when networks are per symbol and that symbol has none
        ' yet. It is skipped when only collecting, or when the symbol type is not authorized.
        If mbCollect AndAlso Not mbRetrain Then Exit Sub
        If Not goSecurity.AuthorizedARM2(oSymbol.SymbolType) Then Exit Sub

        If Not moLongNN.Global Then
            Dim sSymbol As String

            sSymbol = oSymbol.Symbol
            ' For this futures type the commodity string serves as the symbol name, the same key
            ' that LoadLocalNetwork uses.
            If oSymbol.SymbolType = enuSymbolType.FuturesIM Then
                sSymbol = oSymbol.GetString("Commodity")
            End If
            Dim bIsTrainedSymbol As Boolean

            '*** Check symbol existance
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
            oConn.Open()
            bIsTrainedSymbol = moLongNN.IsTrainedSymbol(oConn, msUniqueID, sSymbol)
            oConn.Close()
            oConn.Dispose()

            '*** Train symbol if not existant
            If Not bIsTrainedSymbol Then
                Dim oIni As New CIni(msStrategyPath, msUniqueID)
                ' The template settings are reloaded from the INI before the run form trains.
                InitNetworks(msStrategyPath, oIni)

                Dim oRun As New frmNNRun
                oRun.Show()

                oRun.Run(msUniqueID, sSymbol, _
                    matNN, moLongNN, moShortNN, _
                    GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), _
                    Not mbLogScore)
                oRun.Dispose()

                ' After a per-symbol run the date span is stored and both sample counts are reset
                ' to zero.
                oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
                oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
                oIni.SaveData("Samples", "NumLong", 0)
                oIni.SaveData("Samples", "NumShort", 0)
                oIni.Dispose()
                oIni = Nothing
            End If
        End If
    End Sub


    ''' <summary>
    ''' Perform training
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Train()
        ' Final training step. When networks are global, it reloads the settings and runs training
        ' without naming a symbol. In either mode, PerformFinalTasks then records the results and
        ' tidies the database.
        If mbCollect AndAlso Not mbRetrain Then Exit Sub
        If Not (goSecurity.AuthorizedARM2Funds() Or goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures()) Then Exit Sub

        If moLongNN.Global Then
            '*** Perform training
            Dim oIni As New CIni(msStrategyPath, msUniqueID)
            InitNetworks(msStrategyPath, oIni)

            Dim oRun As New frmNNRun
            oRun.Show()

            oRun.Run(msUniqueID, Nothing, _
                matNN, moLongNN, moShortNN, _
                GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), _
                Not goSecurity.AuthorizedDalrizaInternal)
            oRun.Dispose()
            oIni.Dispose()
            oIni = Nothing
        End If

        PerformFinalTasks()
    End Sub

    ''' <summary>
    ''' Perform training finalization
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PerformFinalTasks()
        ' After training: if any side has stored networks, clears the retrain flag, saves it
        ' together with the sample span and counts, and rebuilds matNN. In all cases it then
        ' removes empty sample tables and compacts the database.
        Dim oConn As CADOConnection
        Dim bSTrainLong As Boolean
        Dim bSTrainShort As Boolean
        Dim bExtraLayerLData As Boolean
        Dim bExtraLayerSData As Boolean
        Dim bLoadedLong As Boolean
        Dim bLoadedShort As Boolean
        Dim oIni As CIni

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        oConn.Open()
        moLongNN.CheckNetworkExistance(oConn, msUniqueID, bSTrainLong, bSTrainShort, bLoadedLong, bLoadedShort, bExtraLayerLData, bExtraLayerSData)
        oConn.Close()
        oConn.Dispose()

        '*** Save retrain
        oIni = New CIni(msStrategyPath, msUniqueID)

        If bSTrainLong Or bSTrainShort Or bLoadedLong Or bLoadedShort Then
            InitNetworks(msStrategyPath, oIni)
            ' Clearing the flag means Trainable and Analyze stop training until the user asks for
            ' it again.
            mbRetrain = False
            oIni.SaveData("Train", "Value", mbRetrain)
            oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
            oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
            oIni.SaveData("Samples", "NumLong", mnLongSamples)
            oIni.SaveData("Samples", "NumShort", mnShortSamples)
            InitializeNetworksFromDB(oIni)
        End If

        oIni.Dispose()
        oIni = Nothing

        RemoveEmptyTables()

        DBCompact(msStrategyPath)
    End Sub

    ''' <summary>
    ''' Determines targets
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CalculateTarget(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afTarget() As Single, ByRef anBarsInTrade() As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        ' Computes a target for each record of one side. The arrays are sized up to the last
        ' record so they are indexed by absolute record number, and records before nStartRec stay
        ' zero.
        Dim nRec As Integer

        ' The two arrays share one size, so anBarsInTrade and afTarget line up record for record.
        ReDim anBarsInTrade(nStartRec + nNumRec - 1)
        ReDim afTarget(nStartRec + nNumRec - 1)

        '*** Loop through relevant records
        For nRec = nStartRec To nStartRec + nNumRec - 1
            CalculateTargetPerRecord(bLong, oDP, oSymbol, nRec, anBarsInTrade, afTarget, tSettings, oResult, anLongScore, anShortScore)
        Next nRec
    End Sub

    Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex, ByVal nRec As Integer, ByRef anBarsInTrade() As Integer, ByRef afTarget() As Single, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        ' Finds the order that a signal at nRec would produce. With no order the target is NaN,
        ' which FormatData later treats as an invalid sample. Otherwise it stores the trade length
        ' and computes the target chosen by mnTargetType from the order or from the bars it spans.
        Dim oOrderStrategy As COrderStrategy
        Dim nBarsInTrade As Integer
        Dim fProfit As Single
        Dim fAPR As Single
        Dim sSystemName As String = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        If Not GetTargetOrders(bLong, nRec, oDP, oSymbol, mbTradePlan, moTradePlans, moStops, tSettings, oResult, anLongScore, anShortScore, msUniqueID, sSystemName, nBarsInTrade, oOrderStrategy) Then
            afTarget(nRec) = Single.NaN
        Else
            anBarsInTrade(nRec) = nBarsInTrade

            fProfit = oOrderStrategy.fProfitPctGross
            fAPR = oOrderStrategy.fAPR

            Select Case mnTargetType
                Case CNeuralNetwork.enuTargetType.CumNetPl
                    afTarget(nRec) = fProfit

                Case CNeuralNetwork.enuTargetType.APR
                    afTarget(nRec) = fAPR

                Case CNeuralNetwork.enuTargetType.CumNetPlPositive
                    ' Binary target: 1 for a profitable trade, otherwise 0.
                    afTarget(nRec) = IIf(fProfit > 0, 1, 0)

                Case CNeuralNetwork.enuTargetType.SignalToNoiseRatio
                    afTarget(nRec) = SignalToNoiseRatio(bLong, nRec, nBarsInTrade, oDP)

                Case CNeuralNetwork.enuTargetType.Excursion
                    afTarget(nRec) = Excursion(bLong, nRec, nBarsInTrade, fProfit, oDP)

                Case CNeuralNetwork.enuTargetType.WildersRisk
                    afTarget(nRec) = WildersRisk(bLong, nRec, nBarsInTrade, oDP)

                Case CNeuralNetwork.enuTargetType.Range
                    afTarget(nRec) = Range(nRec, nBarsInTrade, oDP, mfTargetParameter)

                Case CNeuralNetwork.enuTargetType.NetRange
                    afTarget(nRec) = NetRange(nRec, nBarsInTrade, oDP, mfTargetParameter)

                Case CNeuralNetwork.enuTargetType.RangeSignChanges
                    afTarget(nRec) = RangeSignChanges(nRec, nBarsInTrade, oDP)

                Case CNeuralNetwork.enuTargetType.DirectionChanges
                    afTarget(nRec) = DirectionChanges(nRec, nBarsInTrade, oDP)

                Case CNeuralNetwork.enuTargetType.HurstExponent
                    afTarget(nRec) = HurstExponent(nRec, nBarsInTrade, oDP, mfTargetParameter)

                Case CNeuralNetwork.enuTargetType.VBA
                    afTarget(nRec) = VBATarget(bLong, nRec, nBarsInTrade, oDP, msVBARootName)

                Case CNeuralNetwork.enuTargetType.Profit
                    ' Profit in ticks, with the sign flipped for shorts. Example: a long entry at
                    ' 100 and exit at 101.5 with tick size 0.25 gives 6, and the same trade taken
                    ' short gives -6. A zero tick size falls back to mfTargetParameter.
                    afTarget(nRec) = (oOrderStrategy.fExitValue - oOrderStrategy.fEntryValue) / CDbl(IIf(Not oDP.TickSize = 0, oDP.TickSize, mfTargetParameter)) * CInt(IIf(bLong, 1, -1))

                Case CNeuralNetwork.enuTargetType.ProfitPositive
                    ' Same as Profit, but never below 0; the short trade in the example above
                    ' gives 0.
                    afTarget(nRec) = Math.Max(0, (oOrderStrategy.fExitValue - oOrderStrategy.fEntryValue) / CDbl(IIf(Not oDP.TickSize = 0, oDP.TickSize, mfTargetParameter)) * CInt(IIf(bLong, 1, -1)))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Assigns the output of the neural network to the production dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AssignScore( _
        ByVal bLong As Boolean, _
        ByVal oDP As INSDP, _
        ByVal nStartRec As Integer, _
        ByVal nNumRec As Integer, _
        ByVal anVotedSig As Array, _
        ByVal anVotedRec As Array, _
        ByRef anScore() As Short, _
        ByRef afPrediction() As Single, _
        ByVal afData(,) As Single, _
        ByVal oSymbol As LandeBex, _
        ByRef oSignals As INSVotingSignals, _
        ByVal tSettings As TypeAnalyzeSettings)
        ' Scores every record of one side. For each record, and for each individual when
        ' clustered, it finds the network that applies, rescales that side's inputs, runs the
        ' network and scales its output to 0-100, and also keeps the inverse-rescaled prediction.
        ' Cluster results are merged according to mnClusterMethod. Optional logging writes each
        ' record together with its actual values.
        Dim nRec As Integer
        Dim nNumInputs As Integer
        Dim afInputs() As Single
        Dim fScore As Single
        Dim oNeuralNet As CNeuralNetwork
        Dim anSignalTypes() As Integer
        Dim bEmpty As Boolean
        Dim afActualValue() As Single
        Dim afActualScore() As Single
        Dim dPredictedEndDate As Date
        Dim nIndividual As Integer
        Dim fRawScore As Single
        Dim fFilterValue As Single
        Dim fRawPrediction As Single
        Dim nValues As Integer
        Dim nIndividuals As Integer

        nIndividuals = 1
        ' Cluster settings come from the long template for both sides.
        If moLongNN.Cluster Then nIndividuals = moLongNN.NumIndividuals
        nNumInputs = CountInputs(mcolInputs, bLong)
        ' Sized one past the side's input count; PerformRescale fills it from index 0.
        ReDim afInputs(nNumInputs)

        anSignalTypes = GetSignalTypes(mcolInputs)

        If oSignals Is Nothing Then
            bEmpty = True
        Else
            bEmpty = oSignals.NumChildSignals <= 0
        End If

        ' Absolute indexing again: records before nStartRec keep 0.
        ReDim afPrediction(nStartRec + nNumRec - 1)
        ReDim anScore(nStartRec + nNumRec - 1)

        ' Logging needs actual values. They are computed for networks that are not clustered; for
        ' clusters the arrays are only sized and stay zero.
        If mbLogScore And Not moLongNN.Cluster Then
            CalculateActualScore(oDP, nStartRec + nNumRec - 1, oSymbol, tSettings, Nothing, bLong, anScore, afActualValue, afActualScore)
        ElseIf mbLogScore Then
            ReDim afActualValue(nStartRec + nNumRec - 1)
            ReDim afActualScore(nStartRec + nNumRec - 1)
        End If

        For nRec = nStartRec To nStartRec + nNumRec - 1
            fFilterValue = 0
            fRawPrediction = 0
            fRawScore = 0
            nValues = 0

            For nIndividual = 0 To nIndividuals - 1
                oNeuralNet = LoadLocalNetwork(bLong, oSymbol, oDP, oDP.Date(nRec), nIndividual, dPredictedEndDate)

                If oNeuralNet IsNot Nothing Then
                    ' A record with a network starts at 0, and records without any network also
                    ' keep 0.
                    anScore(nRec) = 0

                    ' When PerformRescale reports an input outside the network's range, this
                    ' individual contributes nothing to the record.
                    If PerformRescale(oNeuralNet, afData, bLong, nRec, afInputs) Then
                        ' The network output is multiplied by 100; for example, 0.63 gives 63.
                        fScore = oNeuralNet.RunNetwork(afInputs) * 100
                        ' A NaN output scores 0 and is not counted in nValues.
                        If Single.IsNaN(fScore) Then
                            fScore = 0
                        Else
                            afPrediction(nRec) = oNeuralNet.InvRescale(fScore / 100, oNeuralNet.Inputs)
                            ' Clamping to 0-100 applies only to target types other than the range,
                            ' direction, Hurst, VBA and profit types, and only when target cutoff
                            ' is off.
                            If mnTargetType <> CNeuralNetwork.enuTargetType.Range And mnTargetType <> CNeuralNetwork.enuTargetType.NetRange And mnTargetType <> CNeuralNetwork.enuTargetType.RangeSignChanges And mnTargetType <> CNeuralNetwork.enuTargetType.DirectionChanges And mnTargetType <> CNeuralNetwork.enuTargetType.HurstExponent And mnTargetType <> CNeuralNetwork.enuTargetType.VBA And mnTargetType <> CNeuralNetwork.enuTargetType.Profit And mnTargetType <> CNeuralNetwork.enuTargetType.ProfitPositive And Not mbTargetCutoff Then
                                If fScore > 100 Then fScore = 100
                                If fScore < 0 Then fScore = 0
                            End If
                            nValues += 1
                        End If

                        ' fRawScore starts as the score. Under the internal authorization check it
                        ' is replaced, for the listed target types, by the prediction (Hurst
                        ' multiplied by 100), and with target cutoff by the prediction in tick
                        ' units.
                        fRawScore = fScore
                        If goSecurity.AuthorizedDalrizaInternal Then
                            If mnTargetType = CNeuralNetwork.enuTargetType.Range Or mnTargetType = CNeuralNetwork.enuTargetType.NetRange Or mnTargetType = CNeuralNetwork.enuTargetType.RangeSignChanges Or mnTargetType = CNeuralNetwork.enuTargetType.DirectionChanges Or mnTargetType = CNeuralNetwork.enuTargetType.HurstExponent Or mnTargetType = CNeuralNetwork.enuTargetType.VBA Or mnTargetType = CNeuralNetwork.enuTargetType.Profit Or mnTargetType = CNeuralNetwork.enuTargetType.ProfitPositive Then
                                If mnTargetType = CNeuralNetwork.enuTargetType.HurstExponent Then
                                    fRawScore = afPrediction(nRec) * 100
                                Else
                                    fRawScore = afPrediction(nRec)
                                End If
                            End If
                            If mbTargetCutoff And Not mnTargetType = CNeuralNetwork.enuTargetType.HurstExponent Then
                                If mnTargetType = CNeuralNetwork.enuTargetType.Range Or mnTargetType = CNeuralNetwork.enuTargetType.NetRange Or mnTargetType = CNeuralNetwork.enuTargetType.Profit Or mnTargetType = CNeuralNetwork.enuTargetType.ProfitPositive Then
                                    fRawScore = afPrediction(nRec) / mfTickMultiplier
                                Else
                                    ' Example: a prediction of 0.5 with tick size 0.25 and
                                    ' multiplier 2 gives 1; a zero tick size uses 0.01 instead.
                                    fRawScore = afPrediction(nRec) / (CSng(IIf(oDP.TickSize <> 0, oDP.TickSize, 0.01)) * mfTickMultiplier)
                                End If
                            End If
                        End If
                        ' Clustered: averaging sums the values and divides later, while minimum
                        ' and maximum take the first individual's value and then compare.
                        ' Averaging example: 40, 60 and 80 give 60.
                        If moLongNN.Cluster Then
                            Select Case mnClusterMethod
                                Case enuClusterMethod.enuAverage
                                    fFilterValue += fRawScore
                                    fRawPrediction += afPrediction(nRec)

                                Case enuClusterMethod.enuMinimum
                                    fFilterValue = IIf(nIndividual = 0, fRawScore, Math.Min(fFilterValue, fRawScore))
                                    fRawPrediction = IIf(nIndividual = 0, afPrediction(nRec), Math.Min(fRawPrediction, afPrediction(nRec)))

                                Case enuClusterMethod.enuMaximum
                                    fFilterValue = IIf(nIndividual = 0, fRawScore, Math.Max(fFilterValue, fRawScore))
                                    fRawPrediction = IIf(nIndividual = 0, afPrediction(nRec), Math.Max(fRawPrediction, afPrediction(nRec)))

                            End Select
                        End If
                    End If
                End If
            Next nIndividual

            ' Averaging divides by the number of valid outputs and clamps the result to 0-100;
            ' minimum and maximum results are stored as they are.
            If moLongNN.Cluster Then
                If mnClusterMethod = enuClusterMethod.enuAverage Then
                    anScore(nRec) = Math.Min(Math.Max(0, CShort(IIf(nValues > 0, fFilterValue / nValues, fFilterValue))), 100)

                    afPrediction(nRec) = IIf(nValues > 0, fRawPrediction / nValues, fRawPrediction)
                Else
                    anScore(nRec) = fFilterValue
                    afPrediction(nRec) = fRawPrediction
                End If
            Else
                ' Not clustered: the raw score computed for the record is stored.
                anScore(nRec) = fRawScore
            End If

            ' The score passed here is the last individual's score, while the prediction passed is
            ' the merged one.
            If mbLogScore Then LogScore(bLong, oDP, nRec, fScore, afPrediction(nRec), afActualScore(nRec), afActualValue(nRec), IsVotedRec(nRec, anVotedSig, anVotedRec, bLong))
        Next nRec
    End Sub

    Private Function PerformRescale( _
            ByVal oNeuralNet As CNeuralNetwork, _
            ByVal afData(,) As Single, _
            ByVal bLong As Boolean, _
            ByVal nRec As Integer, _
            ByRef afInputs() As Single) As Boolean
        ' Fills afInputs with the rescaled values of the inputs that apply to this side, meaning
        ' neutral inputs plus same-side ones, packed from index 0. Example: with inputs neutral,
        ' short and long, a long network gets inputs 1 and 3 at positions 0 and 1. It returns
        ' False when range checking is on and any value is out of range.
        Dim nTarget As Integer
        Dim nInput As Integer
        Dim anSignalTypes() As Integer
        Dim bSampleFound As Boolean


        anSignalTypes = GetSignalTypes(mcolInputs)

        bSampleFound = True
        nTarget = 0

        Dim fVal As Single

        For nInput = 1 To mcolInputs.Count
            If anSignalTypes(nInput) = enuAISignalType.Neutral Or CBool(IIf(bLong, anSignalTypes(nInput) = enuAISignalType.Long, anSignalTypes(nInput) = enuAISignalType.Short)) Then
                ' Range checks run only when mnIgnoreSamples is positive; the value is rescaled
                ' either way.
                If mnIgnoreSamples > 0 Then
                    bSampleFound = bSampleFound And oNeuralNet.IsWithinRange(afData(nInput, nRec), nTarget, mnIgnoreSamples)
                End If

                fVal = afData(nInput, nRec)

                afInputs(nTarget) = oNeuralNet.Rescale(fVal, nTarget)
                nTarget += 1
            End If
        Next nInput

        Return bSampleFound
    End Function

    ''' <summary>
    ''' Logs score value in file
    ''' </summary>
    Private Sub LogScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nRec As Integer, ByVal fNNScore As Single, ByVal fNNTarget As Single, ByVal fActualScore As Single, ByVal fActualTarget As Single, ByVal bIsVotedRec As Boolean)
        ' Appends one comma-separated line per record to a text file next to the strategy, named
        ' after the strategy and block with -L.txt or -S.txt. A header line is written only when
        ' the file is new. The file is opened in append mode and shared for reading and writing.
        Dim oWriter As StreamWriter
        Dim sPath As String
        Dim sHeaderRow As String
        Dim sDataRow As String
        Dim bNewFile As Boolean

        ' Example: a strategy file Alpha.ots with block ID Blk1 writes long scores to
        ' Alpha_Blk1-L.txt in the same folder.
        sPath = System.IO.Path.GetDirectoryName(msStrategyPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(msStrategyPath) & "_" & msUniqueID & IIf(bLong, "-L.txt", "-S.txt")
        sHeaderRow = "Symbol, Date, NN Score, NN Target, Actual Score, Actual Target, Voted Rec"

        If Not modAppUtils.FileExists(sPath) Then
            bNewFile = True
        End If

        oWriter = New StreamWriter(New FileStream(sPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))

        ' The voted flag is written through CSng, so True appears as -1 and False as 0.
        sDataRow = oDP.Symbol & ", " & oDP.ArrDate(nRec) & ", " & fNNScore & ", " & fNNTarget & ", " & fActualScore & ", " & fActualTarget & ", " & CSng(bIsVotedRec)
        oWriter.AutoFlush = True
        If bNewFile Then oWriter.WriteLine(sHeaderRow)
        oWriter.WriteLine(sDataRow)
        oWriter.Close()
    End Sub


    Private Function LoadLocalNetwork(ByVal bLong As Boolean, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef dEndDate As Date) As CNeuralNetwork
        ' Returns the requested side's network from the matNN entry that fits the bar. The entry
        ' must have the same individual when clustered, the same symbol when per symbol, and, when
        ' dynamic, an end-of-collection date not after the bar date. The search runs from the last
        ' entry backward and stops at the first match, so later entries win. Returns Nothing if no
        ' entry fits.
        Dim sSymbol As String
        Dim n As Integer
        Dim bCheck As Boolean

        If matNN Is Nothing Then Return Nothing

        '*** Check whether a relevant network exists, and tell what fraction of the remaining samples must be collected
        For n = matNN.Length - 1 To 0 Step -1
            bCheck = True
            If moLongNN.Cluster Then
                bCheck = (matNN(n).Individual = nIndividual)
            End If

            If bCheck And Not moLongNN.Global Then
                ' The symbol comes from the symbol object (the commodity string for that futures
                ' type) or, when there is no symbol object, from the data series.
                If Not oSymbol Is Nothing Then
                    sSymbol = oSymbol.Symbol
                    If oSymbol.SymbolType = enuSymbolType.FuturesIM Then
                        sSymbol = oSymbol.GetString("Commodity")
                    End If
                Else
                    sSymbol = oDP.Symbol
                End If
                bCheck = bCheck And (sSymbol = matNN(n).Symbol)
            End If

            If bCheck And moLongNN.Dynamic Then
                bCheck = bCheck And (dDate >= matNN(n).EndDataCollection)
            End If

            If bCheck Then
                dEndDate = matNN(n).EndDataCollection

                If bLong Then
                    Return matNN(n).LongNeuralNetwork
                Else
                    Return matNN(n).ShortNeuralNetwork
                End If
            End If
        Next n

        Return Nothing
    End Function


    Private Function FormatData( _
        ByVal bLong As Boolean, _
        ByVal oDP As INSDP, _
        ByVal oSymbol As LandeBex, _
        ByVal nStartRec As Integer, _
        ByVal nNumRec As Integer, _
        ByVal anVotedSig As Array, _
        ByVal anVotedRec As Array, _
        ByVal afData(,) As Single, _
        ByVal afTarget() As Single, _
        ByVal anBarsInTrade() As Integer, _
        ByRef afFormatData(,) As Single, _
        ByRef asInfo(,) As String) As Boolean
        ' Packs one side's usable samples into a compact array: row 0 holds the target, rows 1 and
        ' up the side's inputs, with one column per kept record, plus symbol, date and target-date
        ' text per column. A record is kept when it was voted (or always when there are no votes),
        ' when its trade ends inside the window, and when no value is NaN or infinite. Returns
        ' False when no record is kept.
        Dim oInput As TypeInput
        Dim nInput As Integer
        Dim nRec As Integer
        Dim nTime As Integer
        Dim nNumInputs As Integer
        Dim nInputs As Integer
        Dim nFormatRec As Integer
        Dim bNaN As Boolean
        Dim bAllSignals As Boolean
        Dim sSymbol As String

        ' A missing vote array means every record is a candidate.
        bAllSignals = (anVotedSig Is Nothing)

        nInputs = mcolInputs.Count
        nNumInputs = CountInputs(mcolInputs, bLong)
        ' Sized generously; the record dimension is trimmed to the number of kept records at the
        ' end.
        ReDim afFormatData(nNumInputs, nStartRec + nNumRec)
        ReDim asInfo(2, nStartRec + nNumRec)

        sSymbol = oSymbol.Symbol
        If oSymbol.SymbolType = enuSymbolType.FuturesIM Then
            sSymbol = oSymbol.GetString("Commodity")
        End If

        ' The trade must end inside the window; for example, with a window ending at record 500,
        ' record 490 with 15 bars in trade is skipped.
        For nRec = nStartRec To nStartRec + nNumRec - 1
            If bAllSignals OrElse IsVotedRec(nRec, anVotedSig, anVotedRec, bLong) Then
                '*** If the target (future) value is within bounds
                If nRec + anBarsInTrade(nRec) < nStartRec + nNumRec Then
                    ' Infinite values count as invalid, just like NaN.
                    bNaN = Single.IsNaN(afTarget(nRec)) Or afTarget(nRec) <= Single.MinValue Or afTarget(nRec) >= Single.MaxValue
                    afData(0, nRec) = afTarget(nRec)
                    afFormatData(0, nFormatRec) = afData(0, nRec)

                    nTime = 0
                    For nInput = 1 To nInputs
                        oInput = DirectCast(mcolInputs(nInput), TypeInput)
                        ' Inputs of the opposite side are skipped; neutral and same-side inputs
                        ' fill rows 1, 2 and so on in input order.
                        If oInput.nSignal <> CInt(IIf(bLong, enuAISignalType.Short, enuAISignalType.Long)) Then
                            nTime = nTime + 1
                            afFormatData(nTime, nFormatRec) = afData(nInput, nRec)
                            If afData(nInput, nRec) <= Single.MinValue Or afData(nInput, nRec) >= Single.MaxValue Or Single.IsNaN(afData(nInput, nRec)) Then
                                bNaN = True
                            End If
                        End If
                    Next nInput

                    asInfo(0, nFormatRec) = sSymbol
                    asInfo(1, nFormatRec) = DateFormatToUS(oDP.Date(nRec))
                    asInfo(2, nFormatRec) = DateFormatToUS(oDP.Date(nRec + anBarsInTrade(nRec)))

                    ' An invalid record is still written into the current column, but the counter
                    ' does not advance, so the next record overwrites it.
                    If Not bNaN Then
                        nFormatRec = nFormatRec + 1
                    End If
                End If
            End If
        Next nRec

        If nFormatRec = 0 Then
            Return False
        End If

        ' ReDim Preserve can change only the last dimension, which here is the record dimension.
        ReDim Preserve afFormatData(nNumInputs, nFormatRec - 1)
        ReDim Preserve asInfo(2, nFormatRec - 1)
        Return True
    End Function

    Private Sub SaveDataToTable(ByVal bLong As Boolean, ByVal afData(,) As Single, ByVal asInfo(,) As String)
        ' Inserts one row per formatted sample into the side's sample table, one INSERT per sample
        ' over a single open connection.
        Dim oNNInputConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim sSQL As String
        Dim sFullSQL As String
        ' Record numbers continue after the existing count; for example, 120 stored samples make
        ' the first new Rec 121.
        Dim nLongSamples As Integer = IIf(bLong, mnLongSamples, mnShortSamples)
        Dim nSample As Integer
        Dim x As Integer
        Dim nNumDataPoints As Integer
        Dim nNumInputs As Integer
        Dim sTable As String = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")

        sSQL = "INSERT INTO [" & sTable & "]"

        ' The first dimension's upper bound equals the number of inputs, because row 0 holds the
        ' target.
        nNumInputs = UBound(afData, 1)
        nNumDataPoints = UBound(afData, 2)

        sSQL = sSQL & " ([Rec], [Symbol], [Date], [TargetDate], [Target]"
        For x = 1 To nNumInputs
            sSQL = sSQL & ", [Input" & x & "]"
        Next x
        sSQL = sSQL & ", [Use]) VALUES ('"

        oNNInputConn.Open()

        For nSample = 0 To nNumDataPoints
            ' Values follow the column order of CreateDataTable: Rec, symbol, date and target
            ' date, then the target and the inputs from the array rows, and Use set to 0.
            sFullSQL = sSQL & (nLongSamples + nSample + 1) & "', '" & SQLFixup(asInfo(0, nSample)) & "', '" & SQLFixup(asInfo(1, nSample)) & "', '" & SQLFixup(asInfo(2, nSample)) & "'"
            For x = 0 To nNumInputs
                sFullSQL = sFullSQL & ", " & NumericToUS(afData(x, nSample))
            Next x
            sFullSQL = sFullSQL & ", 0)"

            oNNInputConn.ExecuteNonQuery(sFullSQL)
        Next nSample

        oNNInputConn.Close()
        oNNInputConn.Dispose()
        oNNInputConn = Nothing
    End Sub

    Private Sub Score(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oSymbol As LandeBex, ByRef nSignalProbe As enuSignals, ByRef nScoreProbe As Integer, ByRef fPrediction As Single, ByRef oProbe As CAIProbe, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' Scores one series and filters its signals. It uploads the input data, runs AssignScore
        ' for each enabled side, then either filters the existing orders by score or walks the
        ' records. Without votes the walk creates signals from the scores alone; with votes it
        ' keeps voted records whose score reaches the cutoff. Results go to the vote line and the
        ' orders; a probe stops the walk at its record and receives that record's inputs and
        ' score.
        Dim anVotedSig() As Integer
        Dim anVotedRec() As Integer
        Dim afData(,) As Single
        Dim afLongScore() As Single
        Dim afShortScore() As Single
        Dim nRec As Integer
        Dim nSignals As Integer
        Dim bEmpty As Boolean
        Dim bScoreLong As Boolean
        Dim bScoreShort As Boolean
        Dim anVotedLongRec() As Integer
        Dim anVotedLongSig() As Integer
        Dim anSignalTypes() As Integer
        Dim nInput As Integer
        Dim aoOrders() As COrderStrategy
        Dim aoFilteredOrders() As COrderStrategy = Nothing

        '*** Init
        If moLongNN.DataMining Then Exit Sub

        ' Score arrays are sized up to the last record and indexed by absolute record number.
        ReDim anScoreLong(nStartRec + nNumRec - 1)
        ReDim anScoreShort(nStartRec + nNumRec - 1)
        ReDim afLongScore(nStartRec + nNumRec - 1)
        ReDim afShortScore(nStartRec + nNumRec - 1)

        Dim nFilteredOrders As Integer
        Dim bFilteredLong As Boolean
        Dim oOrder As COrderStrategy
        Dim bScoreCheckLong As Boolean
        Dim bScoreCheckShort As Boolean

        ' Symbol types that are not authorized get an empty vote line.
        If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then
            oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        Else
            '*** Which signals were voted long and short?
            If oSignals Is Nothing Then
                bEmpty = True
            Else
                ' Reads the voted records and the open orders; bEmpty marks a signals object that
                ' has no child signals.
                oSignals.VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, Nothing, Nothing)
                oSignals.GetOrders(nPeriodicity, oDP.Compression, aoOrders)
                bEmpty = (oSignals.NumChildSignals <= 0)
            End If

            ' A side is scored unless TrainFor limits training to the other side.
            bScoreLong = moLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.Short
            bScoreShort = moShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.Long

            ' When there are child signals but none of them produced a voted record, there is
            ' nothing to filter.
            If Not bEmpty And anVotedRec Is Nothing Then Exit Sub

            ' afData is indexed by input number and record, with inputs starting at row 1, as
            ' PerformRescale reads it.
            UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Input", afData, Nothing, enuAIType.Scoring, False, mcolTimeframes)

            '*** Execute long and short neural networks
            If bScoreLong Then
                If Not afData Is Nothing Then
                    AssignScore(True, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec, anScoreLong, afLongScore, afData, oSymbol, oSignals, tSettings)
                End If
            End If
            If bScoreShort Then
                If Not afData Is Nothing Then
                    AssignScore(False, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec, anScoreShort, afShortScore, afData, oSymbol, oSignals, tSettings)
                End If
            End If

            '*** Process all open orders
            If aoOrders IsNot Nothing Then
                ' Order mode: each order that passes FilterByOrder adds signals for its entry and
                ' exits and is kept, with nADV set to its side's score at the signal entry.
                For Each oOrder In aoOrders
                    If FilterByOrder(oOrder, afLongScore, anScoreLong, afShortScore, anScoreShort, mbTargetCutoff, mfLongCutoff, mfShortCutoff) Then
                        '*** Add signals for entry, and also for exit if different
                        AddSignal(oOrder.nSigEntryRec, oOrder.bLong, anVotedLongSig, anVotedLongRec, nSignals)
                        AddSignalFromOrder(anVotedRec, anVotedSig, oOrder.nEntryRec, oOrder.nEntryExecution, anVotedLongSig, anVotedLongRec, nSignals)
                        AddSignalFromOrder(anVotedRec, anVotedSig, oOrder.nSigExitRec, oOrder.nExitExecution, anVotedLongSig, anVotedLongRec, nSignals)
                        ' The actual exit gets its own signal only when it differs from the signal
                        ' exit.
                        If oOrder.nSigExitRec <> oOrder.nExitRec Then
                            AddSignalFromOrder(anVotedRec, anVotedSig, oOrder.nExitRec, oOrder.nExitExecution, anVotedLongSig, anVotedLongRec, nSignals)
                        End If

                        ReDim Preserve aoFilteredOrders(nFilteredOrders)
                        aoFilteredOrders(nFilteredOrders) = oOrder
                        If oOrder.bLong Then
                            aoFilteredOrders(nFilteredOrders).nADV = anScoreLong(oOrder.nSigEntryRec)
                        Else
                            aoFilteredOrders(nFilteredOrders).nADV = anScoreShort(oOrder.nSigEntryRec)
                        End If
                        nFilteredOrders += 1

                        '*** Probe identified a position ***
                        If Not oProbe Is Nothing Then
                            ' A probe stops the loop at its own order and records that order's
                            ' side.
                            If oProbe.Rec = oOrder.nSigEntryRec Then
                                bFilteredLong = oOrder.bLong
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                '*** Process all records
                For nRec = nStartRec To nStartRec + nNumRec - 1

                    ' No votes: a record becomes a long signal if the long score passes and either
                    ' the short score fails or long is at least as high as short; otherwise a
                    ' passing short score makes it a short signal. Example with both cutoffs at
                    ' 60: long 70 and short 65 give long; long 55 and short 65 give short.
                    If bEmpty Then
                        ' The value compared is the raw prediction when target cutoff is on, and
                        ' the 0-100 score otherwise.
                        bScoreCheckLong = bScoreLong AndAlso CSng(IIf(mbTargetCutoff, afLongScore(nRec), anScoreLong(nRec))) >= mfLongCutoff
                        bScoreCheckShort = bScoreShort AndAlso CSng(IIf(mbTargetCutoff, afShortScore(nRec), anScoreShort(nRec))) >= mfShortCutoff
                        '*** No signals votes.  Fallback to executing score signals
                        If bScoreCheckLong AndAlso (Not bScoreCheckShort OrElse CBool(IIf(mbTargetCutoff, afLongScore(nRec) >= afShortScore(nRec), anScoreLong(nRec) >= anScoreShort(nRec)))) Then
                            AddSignal(nRec, True, anVotedLongSig, anVotedLongRec, nSignals)
                            '*** Probe identified a position ***
                            If Not oProbe Is Nothing Then
                                If oProbe.Rec = nRec Then
                                    bFilteredLong = True
                                    Exit For
                                End If
                            End If
                        ElseIf bScoreCheckShort Then
                            AddSignal(nRec, False, anVotedLongSig, anVotedLongRec, nSignals)
                            '*** Probe identified a position ***
                            If Not oProbe Is Nothing Then
                                If oProbe.Rec = nRec Then
                                    Exit For
                                End If
                            End If
                        End If
                    Else
                        '*** Signals voted: filter by score
                        If IsVotedRec(nRec, anVotedSig, anVotedRec, True) Then
                            ' With votes present, long votes are tested first, and a record voted
                            ' long is not checked as short.
                            If bScoreLong AndAlso CSng(IIf(mbTargetCutoff, afLongScore(nRec), anScoreLong(nRec))) >= mfLongCutoff Then
                                AddSignal(nRec, True, anVotedLongSig, anVotedLongRec, nSignals)
                                '*** Probe identified a position ***
                                If Not oProbe Is Nothing Then
                                    If oProbe.Rec = nRec Then
                                        bFilteredLong = True
                                        Exit For
                                    End If
                                End If
                            End If
                        ElseIf IsVotedRec(nRec, anVotedSig, anVotedRec, False) Then
                            If bScoreShort AndAlso CSng(IIf(mbTargetCutoff, afShortScore(nRec), anScoreShort(nRec))) >= mfShortCutoff Then
                                AddSignal(nRec, False, anVotedLongSig, anVotedLongRec, nSignals)
                                '*** Probe identified a position ***
                                If Not oProbe Is Nothing Then
                                    If oProbe.Rec = nRec Then
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next nRec
            End If

            ' Without a signals object, only the score arrays are returned.
            If oSignals Is Nothing Then Exit Sub
            If anVotedLongRec Is Nothing Then
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                ' The vote line carries the filtered signals and both score arrays.
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, anVotedLongRec.Length, anVotedLongSig, anVotedLongRec, Nothing, anScoreLong, anScoreShort)

                If aoFilteredOrders IsNot Nothing Then
                    oSignals.SetOrders(nPeriodicity, oDP.Compression, aoFilteredOrders.Length, aoFilteredOrders)
                End If

                If oProbe Is Nothing Then Exit Sub

                ' The probe's record must be among the filtered signals of the side found;
                ' otherwise the probe gets nothing and its results stay empty.
                If IsVotedRec(oProbe.Rec, anVotedLongSig, anVotedLongRec, bFilteredLong) Then
                    oProbe.LongSig = bFilteredLong
                    nSignalProbe = IIf(oProbe.LongSig, enuSignals.LongEntry, enuSignals.ShortEntry)
                    '*** The probe takes the inputs of its side at the probed record, as uploaded for scoring
                    If Not afData Is Nothing Then
                        ' Probe inputs are the side's inputs at the probed record, in the same
                        ' order PerformRescale uses.
                        anSignalTypes = GetSignalTypes(mcolInputs)
                        For nInput = 1 To mcolInputs.Count
                            If anSignalTypes(nInput) = enuAISignalType.Neutral Or CBool(IIf(oProbe.LongSig, anSignalTypes(nInput) = enuAISignalType.Long, anSignalTypes(nInput) = enuAISignalType.Short)) Then
                                oProbe.AIResults.Add(False, afData(nInput, oProbe.Rec))
                            End If
                        Next nInput
                    End If

                    ' Score and prediction for the probe come from the probed side; the short side
                    ' is used whenever the probe is short and short scoring is on.
                    If bScoreLong AndAlso oProbe.LongSig Then
                        fPrediction = afLongScore(oProbe.Rec)
                        nScoreProbe = anScoreLong.GetValue(oProbe.Rec)
                    ElseIf bScoreShort Then
                        fPrediction = afShortScore(oProbe.Rec)
                        nScoreProbe = anScoreShort.GetValue(oProbe.Rec)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retrieves data and saves to tables
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectData(ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal oResult As CVotingResultBase)
        ' Collects training samples for one series. It finds the training window, reads the votes
        ' and the scores they carry, and uploads the inputs. Then, for each enabled side, it
        ' computes targets, formats the samples and appends them to that side's sample table.
        Dim nVotedSig() As Integer
        Dim nVotedRec() As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim afData(,) As Single
        Dim afLongTarget() As Single
        Dim afShortTarget() As Single
        Dim anLongBarsInTrade() As Integer
        Dim anShortBarsInTrade() As Integer
        Dim afLongDataPoints(,) As Single
        Dim asLongInfo(,) As String
        Dim nNumRec As Integer
        Dim nStartRec As Integer

        GetTrainingPeriod(moLongNN.LastDate, moLongNN.BarsPriorTo, moLongNN.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongNN.WarmUp, nStartRec, nNumRec)

        Dim nTrainingStart As Integer
        Dim nTrainingNumRec As Integer

        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, nVotedSig, nVotedRec, Nothing, anLongScore, anShortScore)
        ' Dynamic networks take every record after the warm-up, while static ones use the window
        ' from GetTrainingPeriod. Example: a warm-up of 50 with 800 records gives a start of 50
        ' and 750 records.
        If moLongNN.Dynamic Then
            nTrainingStart = moLongNN.WarmUp
            nTrainingNumRec = lNumRec - nTrainingStart
        Else
            nTrainingStart = nStartRec
            nTrainingNumRec = nNumRec
        End If
        ' Nothing is stored if the input data cannot be uploaded.
        If Not UploadData(mcolInputs, msStrategyPath, oDP, nTrainingStart, nTrainingNumRec, msVBARootName & "Input", afData, Nothing, enuAIType.Scoring, False, mcolTimeframes) Then
            Exit Sub
        End If

        If moLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.Short Then
            CalculateTarget(True, oDP, oSymbol, nTrainingStart, nTrainingNumRec, afLongTarget, anLongBarsInTrade, tSettings, oResult, anLongScore, anShortScore)

            If FormatData(True, oDP, oSymbol, nTrainingStart, nTrainingNumRec, nVotedSig, nVotedRec, afData, afLongTarget, anLongBarsInTrade, afLongDataPoints, asLongInfo) Then
                SaveDataToTable(True, afLongDataPoints, asLongInfo)
            End If
        End If

        If moShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.Long Then
            CalculateTarget(False, oDP, oSymbol, nTrainingStart, nTrainingNumRec, afShortTarget, anShortBarsInTrade, tSettings, oResult, anLongScore, anShortScore)

            ' The arrays named for the long side are reused for the short side; FormatData sizes
            ' them again.
            If FormatData(False, oDP, oSymbol, nTrainingStart, nTrainingNumRec, nVotedSig, nVotedRec, afData, afShortTarget, anShortBarsInTrade, afLongDataPoints, asLongInfo) Then
                SaveDataToTable(False, afLongDataPoints, asLongInfo)
            End If
        End If
    End Sub

    Private Sub CalculateActualScore( _
            ByVal oDP As INSDP, ByVal nEndRec As Integer, ByVal oSymbol As LandeBex, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
            ByVal bLong As Boolean, ByVal anScore() As Short, ByRef afActualValue() As Single, ByRef afActualScore() As Single)
        ' For records 0 to nEndRec, computes the actual target value each record's trade produced
        ' and its score on the network's scale, for comparison with the predictions. Only records
        ' that have a network for individual 0 are computed.
        Dim oNN As CNeuralNetwork
        Dim oIni As CIni
        Dim anBI() As Integer
        Dim nRec As Integer
        Dim dEndDate As Date

        ReDim anBI(nEndRec)
        ReDim afActualValue(nEndRec)
        ReDim afActualScore(nEndRec)

        tSettings.bOptimized = True
        oIni = New CIni(msStrategyPath, msUniqueID)
        ' Stops are rebuilt from the stored settings, so actual targets use the saved exit rules.
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
        oIni.Dispose()
        oIni = Nothing

        For nRec = 0 To nEndRec
            oNN = LoadLocalNetwork(bLong, oSymbol, oDP, oDP.Date(nRec), 0, dEndDate)

            If oNN IsNot Nothing Then
                CalculateTargetPerRecord(bLong, oDP, oSymbol, nRec, anBI, afActualValue, tSettings, oResult, anScore, anScore)

                If Not Single.IsNaN(afActualValue(nRec)) Then
                    ' Hurst values are multiplied by 100 and the listed types use the raw value.
                    ' All other types are rescaled at index Inputs, the same index InvRescale uses
                    ' in AssignScore, and then multiplied by 100.
                    If mnTargetType = CNeuralNetwork.enuTargetType.HurstExponent Then
                        afActualScore(nRec) = afActualValue(nRec) * 100
                    ElseIf mnTargetType = CNeuralNetwork.enuTargetType.CumNetPlPositive Or mnTargetType = CNeuralNetwork.enuTargetType.DirectionChanges Or mnTargetType = CNeuralNetwork.enuTargetType.Range Or mnTargetType = CNeuralNetwork.enuTargetType.NetRange Or mnTargetType = CNeuralNetwork.enuTargetType.VBA Or mnTargetType = CNeuralNetwork.enuTargetType.RangeSignChanges Or mnTargetType = CNeuralNetwork.enuTargetType.Profit Or mnTargetType = CNeuralNetwork.enuTargetType.ProfitPositive Then
                        afActualScore(nRec) = afActualValue(nRec)
                    Else
                        afActualScore(nRec) = oNN.Rescale(afActualValue(nRec), oNN.Inputs) * 100
                    End If
                End If
            End If
        Next nRec
    End Sub
#End Region

#Region " Voting Assistance "
    Public Sub DoAssistant( _
            ByVal oDP As INSDP, _
            ByVal oResult As CVotingResultBase)
    End Sub

    Public Sub DoVoteProbe( _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal nRec As Integer, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase)
        ' Opens the probe for one record. It requires a trained network, reruns Score over the
        ' whole series with a probe, marks the Boolean inputs, computes the actual target and
        ' score up to the record, gathers network information and shows the dialog. Records
        ' outside the series are ignored.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub

        Dim oFrmProbe As frmBlockScoringProbe
        Dim bTrainLong As Boolean
        Dim bTrainShort As Boolean
        Dim bLoadedLong As Boolean
        Dim bLoadedShort As Boolean
        Dim bExtraLayerLData As Boolean
        Dim bExtraLayerSData As Boolean
        Dim sDataTable As String
        Dim sIndivDescript As String
        Dim nScore As Integer
        Dim nSignal As enuSignals
        Dim oProbe As CAIProbe
        Dim fPrediction As Single
        Dim afActualValue() As Single
        Dim nInput As Integer
        Dim nCount As Integer
        Dim oInput As TypeInput
        Dim afActualScore() As Single
        Dim tSettings As TypeAnalyzeSettings
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim anLongVotedSig() As Integer
        Dim anLongVotedRec() As Integer
        Dim oNN As CNeuralNetwork
        Dim sInformation As String
        Dim dtDate As Date
        Dim oADOConn As CADOConnection

        oADOConn = New CADOConnection(String.Concat("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=", msStrategyPath))
        oADOConn.Open()
        moLongNN.CheckNetworkExistance(oADOConn, msUniqueID, bTrainLong, bTrainShort, bLoadedLong, bLoadedShort, bExtraLayerLData, bExtraLayerSData)
        oADOConn.Close()
        oADOConn.Dispose()

        Dim anScoreLong() As Short
        Dim anScoreShort() As Short

        ' Nothing is probed unless at least one side has a trained network.
        If Not bTrainLong And Not bTrainShort Then
            MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation, TL("Neural Network Probe"))
            Exit Sub
        End If

        oProbe = New CAIProbe
        oProbe.Rec = nRec
        ' Scoring the full series from record 0 lets the probe stop when the walk reaches its
        ' record.
        Score(oDP, 0, oDP.NumRec, Nothing, oSignals, oDP.Periodicity, oSymbol, nSignal, nScore, fPrediction, oProbe, anScoreLong, anScoreShort)
        oProbe.LongSig = IIf(nSignal = enuSignals.LongEntry, True, False)

        ' No collected inputs means the record was not a passing signal, so nothing is shown.
        If oProbe.AIResults.Count = 0 Then Exit Sub

        ' AIResults were added in the side's input order, so nCount walks through them in step
        ' with that side's inputs.
        nCount = 0
        For nInput = 0 To mcolInputs.Count - 1
            oInput = DirectCast(mcolInputs(nInput + 1), TypeInput)

            If (oProbe.LongSig And Not oInput.nSignal = enuAISignalType.Short) Or (Not oProbe.LongSig And Not oInput.nSignal = enuAISignalType.Long) Then
                If oInput.nType = enuAIMeasurementType.Boolean Then
                    oProbe.AIResults(nCount).BoolOperator = True
                Else
                    oProbe.AIResults(nCount).BoolOperator = False
                End If
                nCount = nCount + 1
            End If
        Next nInput

        ' Reads the scores carried by the votes, which are passed to the actual-score calculation
        ' of the probed side.
        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anLongVotedSig, anLongVotedRec, Nothing, anLongScore, anShortScore)
        If nSignal = enuSignals.LongEntry Then
            CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, True, anLongScore, afActualValue, afActualScore)
            oNN = LoadLocalNetwork(True, oSymbol, oDP, oDP.Date(nRec), 0, dtDate)

            If oNN Is Nothing Then
                MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation, TL("Neural Network Probe"))
                Exit Sub
            End If

            moLongNN.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, dtDate, 0, bTrainLong, bTrainShort, sInformation, sIndivDescript, oNN, Nothing)
        Else
            CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, False, anShortScore, afActualValue, afActualScore)
            oNN = LoadLocalNetwork(False, oSymbol, oDP, oDP.Date(nRec), 0, dtDate)

            If oNN Is Nothing Then
                MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation, TL("Neural Network Probe"))
                Exit Sub
            End If

            moShortNN.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, dtDate, 0, bTrainLong, bTrainShort, sDataTable, sInformation, Nothing, oNN)
        End If
        ' For clusters the information text is replaced by a summary, because the displayed score
        ' and prediction are merged values.
        If moLongNN.Cluster Then sInformation = "A cluster of " & moLongNN.NumIndividuals & " neural networks was trained." & vbCrLf & "Cluster score and prediction are displayed."

        ' The actual value and the actual score are taken at the probed record.
        oFrmProbe = New frmBlockScoringProbe(nSignal, nScore, mcolInputs, sInformation, mnTargetType, moStopNBar, moStopNPP, oProbe, fPrediction, afActualValue(nRec), CInt(afActualScore(nRec)))
        oFrmProbe.ShowDialog()
        oFrmProbe.Dispose()
    End Sub
#End Region

#Region " Version control "
    ''' <summary>
    ''' Upgrades an older strategy file step by step. Each step sets and saves the next version
    ''' label, so the following If matches it, and a file at the oldest label runs every step in one
    ''' call. Labels are compared without regard to case.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        Dim sVersion As String

        UpdateVersion(oIni)
        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2004R3(oConn)
            sVersion = "2004 R3"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2004 R3", True) = 0 Then
            ConvertFrom2004R3to2005R1(oConn)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        'Don't insert anything here BEFORE R2Version (The R1-to-R2 conversion modifies the mesaurements' configuration, which are not equal to the block's in older strategies)
        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ConvertFrom2005R1to2005R2E(oConn)
            sVersion = "2005 R2E"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2005 R2E", True) = 0 Then
            ConvertFrom2005R2Eto2006R1(oConn, oIni)
            sVersion = "2006 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1to2007R3A(oConn)
            sVersion = "2007 R3A"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2007 R3A", True) = 0 Then
            ConvertFrom2007R3Ato2007R4O(oConn)
            sVersion = "2007 R4O"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2007 R4O", True) = 0 Then
            ' The last step converts the inputs table; after it no branch matches, so the chain
            ' ends.
            ConvertTo2011R3G(oConn, msUniqueID & INPUTS_TABLE)
            sVersion = "2011 R3G"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
    End Sub

    ''' <summary>
    ''' Adds two bar-offset text columns to the old inputs table: the first is set to 0, the second
    ''' is copied from the old column, which is then dropped. If a column already exists, the step
    ''' logs it and returns, which also skips the remaining steps.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sName As String = msUniqueID & "_Inputs"

        If oConn.FieldExists(sName, "NumBarsAgo1") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo1 already exists in " & sName)
            Exit Sub
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [NumBarsAgo1] TEXT(255) NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [NumBarsAgo1] = 0")

        If oConn.FieldExists(sName, "NumBarsAgo2") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo2 already exists in " & sName)
            Exit Sub
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [NumBarsAgo2] TEXT(255) NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [NumBarsAgo2] = [NumBarsAgo]")
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] DROP [NumBarsAgo]")
    End Sub

    ''' <summary>
    ''' Adds symbol and timeframe columns to the measurements table and a normalization column to
    ''' the inputs table, filled with empty or zero defaults. If any of these columns already
    ''' exists, the step logs it and returns.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2004R3(ByVal oConn As CADOConnection)
        Dim sName As String
        Dim sDefaultValue As String = ""

        sName = msUniqueID & "_Measurements"
        If oConn.FieldExists(sName, "Symbol") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Symbol already exists in " & sName)
            Exit Sub
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [Symbol] TEXT(255) NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [Symbol] = ''" & sDefaultValue)

        If oConn.FieldExists(sName, "Timeframe") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Timeframe already exists in " & sName)
            Exit Sub
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [Timeframe] INT NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [Timeframe] = 0")

        sName = msUniqueID & "_Inputs"
        If oConn.FieldExists(sName, "Normalization") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Normalization already exists in " & sName)
            Exit Sub
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [Normalization] TEXT(255) NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [Normalization] = ''" & sDefaultValue)
    End Sub

    ''' <summary>
    ''' Merges the four old moving-average measurements into one. Each old average gets a Type
    ''' parameter at index 0 holding its enuMAType value, its Periods parameter moves to index 1,
    ''' and its measurement name becomes the single merged name. Three period indicators are then
    ''' renamed to shorter names.
    ''' </summary>
    Private Sub ConvertFrom2004R3to2005R1(ByVal oConn As CADOConnection)
        Dim asObsoleteMAs() As String
        Dim asPeriodMAs() As String
        Dim asPeriodMAsParam() As String
        Dim anMA() As enuMAType
        Dim sCurrentMA As String
        Dim oData As DataTable
        Dim sSQL As String
        Dim sName As String
        Dim sParam As String
        Dim sValue As String
        Dim nName As Integer
        Dim nMA As Integer

        asObsoleteMAs = New String() {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        asPeriodMAs = New String() {"Highest High Price Indicator", "Highest Volume Indicator", "Lowest Low Price Indicator"}
        asPeriodMAsParam = New String() {"Highest High Price", "Highest Volume", "Lowest Low Price"}
        anMA = New enuMAType() {enuMAType.enuExponential, enuMAType.enuSimple, enuMAType.enuTriangular, enuMAType.enuWeighted}

        sName = msUniqueID & "_Measurements"
        sParam = msUniqueID & "_Parameters"
        For nMA = 0 To asObsoleteMAs.Length - 1
            sCurrentMA = asObsoleteMAs(nMA)

            '*** Parameters: delete [MA type], create per average name entry
            sSQL = "SELECT * FROM [" & sName & "] WHERE Measurement='" & SQLFixup(asObsoleteMAs(nMA)) & "'"
            oData = oConn.GetDataTable(sSQL, sName)
            If oData.Rows.Count > 0 Then
                For nName = 0 To oData.Rows.Count - 1
                    sValue = CStr(oData.Rows(nName).Item("Name"))
                    ' Periods moves to index 1 to make room for Type at index 0.
                    sSQL = "UPDATE [" & sParam & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sValue) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)
                    sSQL = "INSERT INTO [" & sParam & _
                        "] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & SQLFixup(sValue) & _
                        "', 0, '" & SQLFixup("Type") & _
                        "', " & NumericToUS(CInt(anMA(nMA))) & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next nName

                sSQL = "UPDATE [" & sName & "] SET Measurement = 'Moving Average' WHERE Measurement='" & SQLFixup(asObsoleteMAs(nMA)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
            oData.Dispose()
        Next nMA

        For nMA = 0 To asPeriodMAs.Length - 1
            sSQL = "SELECT * FROM [" & sName & "] WHERE Measurement='" & SQLFixup(asPeriodMAs(nMA)) & "'"
            oData = oConn.GetDataTable(sSQL, sName)
            If oData.Rows.Count > 0 Then
                For nName = 0 To oData.Rows.Count - 1
                    sCurrentMA = SQLFixup(asPeriodMAs(nMA))
                    sValue = SQLFixup(asPeriodMAsParam(nMA))
                    sSQL = "UPDATE [" & sName & "] SET [" & sName & "].[Measurement] = '" & sValue & "' WHERE ((([" & sName & "].[Measurement])='" & sCurrentMA & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next nName
            End If
            oData.Dispose()
        Next nMA
    End Sub

    ''' <summary>
    ''' Reverses the merge. For each merged average that has a Type parameter, the Type value picks
    ''' the old measurement name from asObsoleteMAs, the Type row is deleted and Periods moves back
    ''' to index 0. Example: Type 1 restores the simple-average name. Averages without a Type row
    ''' are left unchanged.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2E(ByVal oConn As CADOConnection)
        Dim asObsoleteMAs() As String
        Dim sName As String
        Dim sParam As String

        asObsoleteMAs = New String() {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        sName = msUniqueID & "_Measurements"
        sParam = msUniqueID & "_Parameters"
        If oConn.TableExists(sName) Then
            Dim oData As DataTable
            Dim oParam As DataTable
            Dim sSQL As String

            sSQL = "SELECT * FROM [" & sName & "] WHERE [Measurement]='Moving Average'"
            oData = oConn.GetDataTable(sSQL, sName)
            If oData.Rows.Count > 0 Then
                Dim sCurrentMA As String
                Dim nType As Integer
                Dim nName As Integer

                For nName = 0 To oData.Rows.Count - 1
                    '*** Read MA indicator name
                    sCurrentMA = CStr(oData.Rows(nName).Item("Name"))

                    '*** Retrieve the indicator's MA type
                    sSQL = "SELECT * FROM [" & sParam & "] WHERE [Name] = '" & SQLFixup(sCurrentMA) & "' AND ParameterName = 'Type'"
                    oParam = oConn.GetDataTable(sSQL, sParam)

                    '*** If a MA type exists is found, upgrade
                    If oParam.Rows.Count > 0 Then
                        '*** Retrieve old indicator value
                        nType = CInt(oParam.Rows(0).Item("Value"))

                        '*** Delete parameter
                        sSQL = "DELETE * FROM [" & sParam & "] WHERE [Name] = '" & SQLFixup(sCurrentMA) & "' AND [ParameterName] = 'Type'"
                        oConn.ExecuteNonQuery(sSQL)

                        '*** Update indicator value
                        sSQL = "UPDATE [" & sParam & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sCurrentMA) & "' AND ParameterName='Periods'"
                        oConn.ExecuteNonQuery(sSQL)

                        '*** Change Name display value (from [MA] to "MA (X)")
                        sSQL = "UPDATE [" & sName & "] SET [Measurement] = '" & SQLFixup(asObsoleteMAs(nType)) & "' WHERE Name='" & SQLFixup(sCurrentMA) & "'"
                        oConn.ExecuteNonQuery(sSQL)
                    End If
                    oParam.Dispose()
                Next nName
            End If
            oData.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Moves to the new table layout. It creates the inputs and parameters tables when missing,
    ''' converts the data through ConvertToOT2006, copies settings from the old settings table's
    ''' first row into the INI with the same values for both sides, rebuilds both template networks
    ''' from the INI, and drops the old table.
    ''' </summary>
    Private Sub ConvertFrom2005R2Eto2006R1(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        If Not oConn.TableExists(msUniqueID & INPUTS_TABLE) Then
            CreateNNInputsTable2006(oConn)
        End If

        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn)
        End If

        ConvertToOT2006(oConn, msUniqueID, False, msStrategyPath)

        '*** Copy settings table
        If Not oConn.TableExists(msUniqueID & "_Settings") Then Exit Sub

        Dim oData As DataTable = oConn.GetDataTable("SELECT * FROM [" & msUniqueID & "_Settings] ORDER BY Automatic ASC", msUniqueID & "_Settings")

        If oData.Rows.Count > 0 Then
            oIni.SaveData("Settings", "AutomaticLong", CBool(oData.Rows(0).Item("Automatic")))
            oIni.SaveData("Settings", "AutomaticShort", CBool(oData.Rows(0).Item("Automatic")))
            oIni.SaveData("Settings", "TrainFor", CInt(oData.Rows(0).Item("TrainFor")))
            oIni.SaveData("Settings", "InputsLong", CInt(oData.Rows(0).Item("NoOfInputs")))
            oIni.SaveData("Settings", "InputsShort", CInt(oData.Rows(0).Item("NoOfInputs")))
            oIni.SaveData("Settings", "ExtraLayerLong", CBool(oData.Rows(0).Item("ExtraLayer")))
            oIni.SaveData("Settings", "ExtraLayerShort", CBool(oData.Rows(0).Item("ExtraLayer")))
            oIni.SaveData("Settings", "HiddenNeuronsLong", CInt(oData.Rows(0).Item("NoOfHidNeu")))
            oIni.SaveData("Settings", "HiddenNeuronsShort", CInt(oData.Rows(0).Item("NoOfHidNeu")))
            oIni.SaveData("Settings", "HiddenNeuronsExtraLong", CInt(oData.Rows(0).Item("NoOfHidNeu2")))
            oIni.SaveData("Settings", "HiddenNeuronsExtraShort", CInt(oData.Rows(0).Item("NoOfHidNeu2")))
            oIni.SaveData("Settings", "MaxSamplesLong", CInt(oData.Rows(0).Item("MaxSamples")))
            oIni.SaveData("Settings", "MaxSamplesShort", CInt(oData.Rows(0).Item("MaxSamples")))
            oIni.SaveData("Convergence", "Epochs", CInt(oData.Rows(0).Item("NumEpochs")))
            oIni.SaveData("Convergence", "Precision", CInt(oData.Rows(0).Item("Precision")))
            ' The old TrainPeriod column is stored inverted as BackTest.
            oIni.SaveData("TrainPeriod", "BackTest", Not CBool(oData.Rows(0).Item("TrainPeriod")))
            oIni.SaveData("TrainPeriod", "NumBars", CInt(oData.Rows(0).Item("BarsPriorTo")))
            oIni.SaveData("TrainPeriod", "LastDate", CDate(oData.Rows(0).Item("LastDate")))
            oIni.SaveData("Settings", "Global", CBool(oData.Rows(0).Item("Global")))

        End If
        oData.Dispose()
        oData = Nothing

        ' New networks replace any existing ones, so they carry only the converted settings.
        moLongNN = New CNeuralNetwork
        moLongNN.Path = msStrategyPath
        LoadINISettings(moLongNN, oIni, True)

        moShortNN = New CNeuralNetwork
        moShortNN.Path = msStrategyPath
        LoadINISettings(moShortNN, oIni, False)

        oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Settings]")
    End Sub

    ''' <summary>
    ''' Converts the old bound tables of both sides into grid tables.
    ''' </summary>
    Private Sub ConvertFrom2006R1to2007R3A(ByVal oConn As CADOConnection)
        ConvertBoundsToGrid(oConn, True)
        ConvertBoundsToGrid(oConn, False)
    End Sub

    Private Sub ConvertBoundsToGrid(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        ' Reads the old low and high bound per ID, plus the symbol when the table has a symbol
        ' column, and creates the grid table. Each row is inserted with 101 bin values, bins 0 to
        ' 49 at the low bound and bins 50 to 100 at the high bound, and the bound table is then
        ' dropped. An empty or unreadable bound table is left in place.
        Dim anID() As Integer = Nothing
        Dim afLo() As Single = Nothing
        Dim afHi() As Single = Nothing
        Dim abPerf() As Boolean = Nothing
        Dim asSymbol() As String = Nothing
        Dim sName As String
        Dim sSQL As String
        Dim sData As String
        Dim nRec As Integer
        Dim nBin As Integer
        Dim oData As DataTable
        Dim oNN As New CNeuralNetwork

        sName = msUniqueID & "_Bounds-" & IIf(bLong, "L", "S")

        If oConn.TableExists(sName) Then
            ' A bound table with a SYMBOL column belongs to a per-symbol network.
            oNN.Global = Not oConn.FieldExists(sName, "SYMBOL")

            sSQL = "SELECT * FROM [" & sName & "]"
            sSQL = sSQL & " ORDER BY ID ASC"
            oData = oConn.GetDataTable(sSQL, sName)
            If oData Is Nothing Then Exit Sub
            If oData.Rows.Count = 0 Then Exit Sub

            ReDim anID(oData.Rows.Count - 1)
            ReDim Preserve abPerf(oData.Rows.Count - 1)
            ReDim Preserve afLo(oData.Rows.Count - 1)
            ReDim Preserve afHi(oData.Rows.Count - 1)
            If Not oNN.Global Then ReDim asSymbol(oData.Rows.Count - 1)

            For nRec = 0 To oData.Rows.Count - 1
                anID(nRec) = CInt(oData.Rows(nRec).Item("ID"))
                abPerf(nRec) = CInt(oData.Rows(nRec).Item("Perf")) <> 0
                afLo(nRec) = CSng(oData.Rows(nRec).Item("LoBound"))
                afHi(nRec) = CSng(oData.Rows(nRec).Item("UpBound"))

                If Not oNN.Global Then asSymbol(nRec) = CStr(oData.Rows(nRec).Item("Symbol"))
            Next nRec

            oData.Dispose()
            oData = Nothing

            oNN.CreateGridTable(oConn, bLong, msUniqueID)

            For nRec = 0 To abPerf.Length - 1

                ' Row layout: ID, then the symbol for per-symbol networks, the performance flag
                ' written as True or False text, then the bins.
                sData = NumericToUS(anID(nRec)) & ", "

                If Not oNN.Global Then
                    sData = sData & "'" & SQLFixup(asSymbol(nRec)) & "', "
                End If
                sData = sData & abPerf(nRec) & ", "
                For nBin = 0 To 100
                    If nBin < 50 Then
                        sData = sData & NumericToUS(afLo(nRec)) & ", "
                    Else
                        sData = sData & NumericToUS(afHi(nRec)) & ", "
                    End If
                Next
                ' Removes the trailing comma and space left by the loop.
                sData = sData.Substring(0, sData.Length - 2)

                sSQL = "INSERT INTO [" & msUniqueID & IIf(bLong, "_Grid-L", "_Grid-S")
                sSQL = sSQL & "] VALUES(" & sData & ")"
                oConn.ExecuteNonQuery(sSQL)
            Next nRec

            oConn.ExecuteNonQuery("DROP TABLE [" & sName & "]")
        End If
    End Sub

    ''' <summary>
    ''' Adds a target-date column to existing sample tables and fills it with each row's own date,
    ''' so they have the column CreateDataTable now creates.
    ''' </summary>
    Private Sub ConvertFrom2007R3Ato2007R4O(ByVal oConn As CADOConnection)
        Dim sName As String

        sName = msUniqueID & "_Data-L"
        If oConn.TableExists(sName) Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [TargetDate] DATE NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [TargetDate] = [Date]")
        End If

        sName = msUniqueID & "_Data-S"
        If oConn.TableExists(sName) Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sName & "] ADD [TargetDate] DATE NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sName & "] SET [TargetDate] = [Date]")
        End If
    End Sub

    ''' <summary>
    ''' * Only used in 2005R2 version conversion *
    ''' Creates the inputs table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateNNInputsTable2006(ByVal oConn As CADOConnection)
        ' Inputs table layout used only by the 2006 conversion. It has no Timeframe or Dynamic
        ' columns, unlike the layout ValidateTables checks, and the later CheckVersion steps run
        ' on it before validation.
        Dim sSQL As String

        sSQL = "CREATE TABLE [" & msUniqueID & INPUTS_TABLE & "] " & _
            "([Number]             INT NOT NULL, " & _
            "[Measurement]         TEXT(255) NOT NULL, " & _
            "[Symbol]              TEXT(255) NOT NULL, " & _
            "[Tolerance]           INT NOT NULL, " & _
            "[Signal]              INT NOT NULL, " & _
            "[Type]                INT NOT NULL, " & _
            "Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
#End Region

#End Region

End Class
