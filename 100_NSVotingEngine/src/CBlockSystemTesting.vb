' Runs a configurable set of trading systems as one strategy block and records each system's
' signals as a separate track with statistics. Per-system rows and their parameter rows live in
' two tables named after msUniqueID inside the strategy file, with the remaining settings kept
' through CIni. LoadSettings, SaveSettings and SetBlocks move that data between the file and
' mdtSystems/mdtParameters, and InitSystems rebuilds the mcolSystems collection of TypeSystemInfo
' from those tables. Analyze runs global optimization and then RunSystems, which picks each
' system's parameters, generates signals, applies stops and stores tracks. The tables must be
' loaded before ApplySettings or SetParameters, because both call InitSystems, which reads
' mdtSystems and its child rows.
Option Explicit On
Option Strict On
Imports NSVotingEngine
Imports System.Runtime.Serialization
Imports CallaRo
Imports PelviLix
Imports PelviLix.Tools
Imports PelviLix.modDBUtils
Imports PrilaVikStoreAPI
Imports GartaRa
Imports NorriVo
Imports EvmeRen
Imports C1.Win.C1Chart
Imports CALMEVIA


Namespace Global.NSVotingEngine
    ''' <summary>
    ''' Custom serialization through ISerializable stores only the two tables, the confirmation flag
    ''' and a CIni snapshot of the settings. Everything else is rebuilt by the deserialization
    ''' constructor from those values.
    ''' </summary>
    <Serializable()> _
    Public Class CBlockSystemTesting
        Inherits CStrategyBlockBase
        Implements ISerializable
#Region "Member Variables / Structures"
        ''' <summary>
        ''' Keyed VB Collection, so it is 1-based, and each item is a boxed TypeSystemInfo keyed by
        ''' the row's Name. Reading an item yields a copy of the structure, so changing a flag means
        ''' rebuilding the collection, as EnableSystemsByTerm does. The parameter arrays inside are
        ''' shared references, so filling them in place is visible to the stored item.
        ''' </summary>
        Private mcolSystems As Collection
        ''' <summary>
        ''' Indicator library handed to CreateSignals in RunSystems and SystemOptimizator. Plot uses
        ''' the global goIndiLib instead.
        ''' </summary>
        Private moIndicators As CIndicatorLib
        ''' <summary>
        ''' Stop container filled by ctlOptimizationMetrics.LoadSettings. RunSystems applies it to
        ''' each system's signal array, and OptimizeSystem passes it to the optimizer.
        ''' </summary>
        Private moStops As CBlockStops
        ''' <summary>
        ''' When non-empty, Plot ignores data for any other symbol. Description shows it on the
        ''' second line.
        ''' </summary>
        Private msSymbol As String
        ''' <summary>
        ''' Signed timeframe offset. Description prefixes positive values with " +", and
        ''' NoOptimization, when the method is eAlign, treats only values &lt;= 0 as needing no
        ''' optimization.
        ''' </summary>
        Private mnTimeframe As Integer
        Private mnHigherTimeframesMethod As enuHigherTimeframesMethod
        ''' <summary>
        ''' In-memory copies of the block's two tables. mdsData links them through a relation named
        ''' "Systems" on Name, which GetChildRows("Systems") relies on throughout.
        ''' </summary>
        Private mdtSystems As DataTable
        Private mdtParameters As DataTable
        Private mdsData As DataSet
        ''' <summary>
        ''' Stop objects whose settings travel through ctlOptimizationMetrics. When signals are not
        ''' reversing, an enabled moStopNPP by itself makes NoOptimization return False.
        ''' </summary>
        Private moStopNBar As CStopBase
        Private moStopNPP As CStopBase
        Private mbReversingSignals As Boolean
        ''' <summary>
        ''' Metric the optimizers rank candidates by. ApplySettings passes eNetProfit alongside it
        ''' to the metrics loader.
        ''' </summary>
        Private mnOptimizeBy As enuCalculationType
        ''' <summary>
        ''' When set, systems discovered later by UpdateSystems are added with Force on and Optimize
        ''' off. Otherwise they get Force off and Optimize on.
        ''' </summary>
        Private mbUsedForConfirmation As Boolean
        ''' <summary>
        ''' Path and password are kept after LoadSettings so the VBA script notifications can reload
        ''' the block without being given them again.
        ''' </summary>
        Private msStrategyPath As String
        Private msStrategyDisplayName As String
        Private msStrategyPassWord As String
        Private mnAcceptableSignals As CSignalsBase.enumAcceptableSignals = CSignalsBase.enumAcceptableSignals.LONG_SHORT
        ''' <summary>
        ''' True when at least one authorized system row was enabled at the last InitSystems.
        ''' </summary>
        Private mbHasSystemsEnabled As Boolean
        ''' <summary>
        ''' Filled by COptimizator.GlobalOptimizationCollectData in RunSystems and read by
        ''' RunGlobalOptimization in Analyze.
        ''' </summary>
        Private mlistResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
        ''' <summary>
        ''' Parameters per period, backtest end date and system name. RunSystems reads it when
        ''' global optimization is on and this pass does not optimize.
        ''' </summary>
        Private mlistGlobalResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))
#End Region
        ''' <summary>
        ''' Table names and the CIni section are built from msUniqueID, so every instance of this
        ''' class uses the same "&lt;type name&gt;_Systems" and "&lt;type name&gt;_Parameters"
        ''' tables. A new block starts dirty, and its timeframe list is empty, sorted by the CPeriod
        ''' comparer.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            msUniqueID = Me.GetType.ToString
            mbDirty = True
            mbUsedForConfirmation = False
            moIndicators = New CIndicatorLib
            mcolTimeframes = New SortedList(New CPeriod, 5)
        End Sub
        ''' <summary>
        ''' Same as the default constructor, but records whether the block is used for confirmation.
        ''' That flag drives the default flags UpdateSystems writes for newly found systems.
        ''' </summary>
        Public Sub New(ByVal bUsedForConfirmation As Boolean)
            Me.New()
            mbUsedForConfirmation = bUsedForConfirmation
        End Sub
        ''' <summary>
        ''' The relation must be rebuilt before ApplySettings, because ApplySettings calls
        ''' InitSystems, which walks child rows. The settings date is then overwritten with the
        ''' current time, replacing the value just read from the stored CIni.
        ''' </summary>
        Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
            Me.New()
            mdtSystems = CType(oData.GetValue("mdtSystems", GetType(DataTable)), DataTable)
            mdtParameters = CType(oData.GetValue("mdtParameters", GetType(DataTable)), DataTable)
            mdsData = CADOConnection.ConnectTables("Systems", mdtSystems, "Name", mdtParameters, "Name")
            mbUsedForConfirmation = oData.GetBoolean("mbUsedForConfirmation")
            ApplySettings(CType(oData.GetValue("oIni", GetType(CIni)), CIni))
            mbDirty = True
            mdSettingsDate = Now
        End Sub
        ''' <summary>
        ''' The CIni written here is what the deserialization constructor later feeds to
        ''' ApplySettings, so SaveINISettings and ApplySettings must read and write the same keys.
        ''' </summary>
        <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
        Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
            Dim oIni As New CIni

            oData.AddValue("mdtSystems", mdtSystems, GetType(DataTable))
            oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
            oData.AddValue("mbUsedForConfirmation", mbUsedForConfirmation)
            SaveINISettings(oIni)
            oData.AddValue("oIni", oIni, GetType(CIni))
        End Sub
#Region "Properties"
        ''' <summary>
        ''' Builds a new list on each call, holding only entries that are enabled and have a system
        ''' object, in mcolSystems order.
        ''' </summary>
        Friend ReadOnly Property Systems() As System.Collections.Generic.List(Of CSystemBase)
            Get
                Dim colSystems As New System.Collections.Generic.List(Of CSystemBase)
                Dim tSystemInfo As TypeSystemInfo

                For Each tSystemInfo In mcolSystems
                    If tSystemInfo.bEnabled AndAlso Not tSystemInfo.oSystem Is Nothing Then colSystems.Add(tSystemInfo.oSystem)
                Next

                Return colSystems
            End Get
        End Property
        Friend ReadOnly Property Stops() As Collections.Generic.List(Of CStopBase)
            Get
                Return moStops.Stops
            End Get
        End Property
        Public Overrides Function Name() As String
            Return "Systems"
        End Function
        ''' <summary>
        ''' Deleted rows are skipped because reading a field of a deleted DataRow throws. With two
        ''' or more enabled rows the count goes in as the argument, with exactly one the row's own
        ''' Name is used, and with none the "0" title is used.
        ''' </summary>
        Public Overrides Function Description() As String
            Dim sTitle As String = TL("%1 Systems", {"0"})
            Dim nSystemCount As Integer
            Dim oRow As DataRow
            Dim sReturn As String = ""
            Dim sTimeframe As String = ""

            If mdtSystems Is Nothing Then Return sTitle
            For Each oRow In mdtSystems.Rows
                If oRow.RowState <> DataRowState.Deleted Then
                    If CBool(oRow.Item("Enabled")) Then
                        nSystemCount += 1
                    End If
                End If
            Next
            ' Example: with three enabled rows the text comes from "%1 Systems" with "3". With one
            ' enabled row named "MACD" the first line is simply "MACD".
            If nSystemCount > 1 Then
                sReturn = TL("%1 Systems", {nSystemCount.ToString})
            ElseIf nSystemCount = 1 Then
                For Each oRow In mdtSystems.Rows
                    If oRow.RowState <> DataRowState.Deleted Then
                        If CBool(oRow.Item("Enabled")) Then
                            sReturn = CStr(oRow.Item("Name"))
                            Exit For
                        End If
                    End If
                Next
            Else
                sReturn = sTitle
            End If
            ' The argument is built with a leading " +" for positive values and a leading " "
            ' otherwise. So 2 gives " +2" and -1 gives " -1", because ToString supplies the minus
            ' sign. The ", " separator is added only when a symbol precedes it.
            If mnTimeframe <> 0 Then
                If Len(msSymbol) > 0 Then
                    sTimeframe = ", "
                End If
                sTimeframe &= TL("Current %1", {CStr(IIf(mnTimeframe > 0, " +", " ")) & mnTimeframe.ToString})
            End If

            ' The symbol and timeframe always form a second line, even when both are empty.
            sReturn &= vbCrLf & msSymbol & sTimeframe

            Return sReturn
        End Function
        Public Overrides Function LongDescription() As String
            Return "Performs System Testing generating signals for each individual system."
        End Function
        Public Overrides ReadOnly Property Symbol() As String
            Get
                Return msSymbol
            End Get
        End Property
        Public Overrides ReadOnly Property Timeframe() As Integer
            Get
                Return mnTimeframe
            End Get
        End Property
        ''' <summary>
        ''' Only one upstream connection is allowed into this block.
        ''' </summary>
        Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Output is reported as per-system tracks rather than a vote or filters.
        ''' </summary>
        Public Overrides ReadOnly Property HasTracks() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property HasVote() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property HasFilters() As Boolean
            Get
                Return False
            End Get
        End Property
        Friend ReadOnly Property HasSystemsEnabled() As Boolean
            Get
                Return mbHasSystemsEnabled
            End Get
        End Property
#End Region
#Region "Public Subs and Functions"
        ''' <summary>
        ''' Passes no DAO or OLE DB objects, so the main overload opens its own connection from the
        ''' path and password.
        ''' </summary>
        Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Loads the block from a strategy file. It ensures the tables exist and have the expected
        ''' schema, reconciles them with the systems currently available, reads them into memory,
        ''' and then applies the CIni settings. The order matters: ApplySettings needs the tables in
        ''' memory for InitSystems.
        ''' </summary>
        Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
            Dim oIni As CIni
            Dim oADOConnection As CADOConnection
            Dim bCreated As Boolean
            Dim bChanged As Boolean

            ' The caller's database objects are used only when both are supplied. Otherwise the
            ' path argument decides which file is opened.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If
            msStrategyPassWord = sStrategyPassWord
            msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            goProcess.ProcessMajor = TL("Loading: %1: %2", {msStrategyDisplayName, msUniqueID})
            oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)
            If oDB Is Nothing Or oADOConn Is Nothing Then
                oADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, sStrategyPassWord)
            Else
                oADOConnection = New CADOConnection(oADOConn)
            End If
            ' Only creation and validation are guarded. On failure the connection and CIni are
            ' released and the error is rethrown, so a schema error from ValidateTables reaches
            ' the caller.
            Try
                If oADOConnection.State = ConnectionState.Closed Then oADOConnection.Open()
                bCreated = CreateAllTables(oADOConnection)
                ValidateTables(oADOConnection)
            Catch
                oADOConnection.Close()
                oADOConnection.Dispose()
                oIni.Dispose()
                Throw
            End Try
            ' UpdateSystems returns True when stored rows changed in a way that affects results.
            ' That bumps the saved SettingsDate so stored optimization results can be judged
            ' stale.
            bChanged = UpdateSystems(oADOConnection, bCreated)
            If bChanged Then
                oIni.SaveData("General", "SettingsDate", Now)
            End If
            ' Must run before ApplySettings, because InitSystems reads mdtSystems and its
            ' parameter child rows.
            LoadSystemsData(oADOConnection)
            oADOConnection.Close()
            oADOConnection.Dispose()
            oADOConnection = Nothing
            ApplySettings(oIni)
            ' 1/1/1970 is the default ApplySettings uses when no SettingsDate key exists. On a
            ' first load the current time is stamped and persisted.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If
            oIni.Dispose()
            mbDirty = False
        End Sub
        ''' <summary>
        ''' With bReSave the tables are created if missing, and rows are written from CopyAdd copies
        ''' rather than the live tables; SetBlocks uses this right after DeleteSettings. Without it
        ''' the live tables are written, then reloaded from the file, and ApplySettings rebuilds
        ''' mcolSystems from the reloaded rows.
        ''' </summary>
        Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
            Dim oConn As CADOConnection
            Dim oIni As CIni
            Dim sQuery As String

            oIni = New CIni(sPath, msUniqueID)
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            goProcess.ProcessMajor = TL("Saving: %1: %2", {IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID})
            ' A dirty block gets a new settings date before SaveINISettings writes it, so the
            ' saved date marks the change.
            If mbDirty Then
                mdSettingsDate = Now
            End If
            If bReSave Then
                oConn.Open()
                CreateAllTables(oConn)
                oConn.Close()
                sQuery = "SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtSystems), sQuery)
                sQuery = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtParameters), sQuery)
                SaveINISettings(oIni)
            Else
                sQuery = "SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Name ASC"
                oConn.Update(mdtSystems, sQuery)
                sQuery = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(mdtParameters, sQuery)
                ' Reloading replaces mdtSystems/mdtParameters with what was just stored, before
                ' ApplySettings runs InitSystems on them.
                LoadSystemsData(oConn)
                SaveINISettings(oIni)
                ApplySettings(oIni)
            End If
            mbDirty = False
            oIni.Dispose()
            oConn.Dispose()
        End Sub
        ''' <summary>
        ''' Delegates to EditSettingsEx without a parameter callback, so the form gets no
        ''' finder-parameter delegate.
        ''' </summary>
        Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        End Function
        ''' <summary>
        ''' The dialog edits copies of the tables and a before-snapshot of the settings, all made by
        ''' InitUI. Only when the user confirms with OK does GetValuesFromUI swap the copies in and
        ''' work out the dirty flag, so cancelling leaves the block unchanged.
        ''' </summary>
        Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
            Dim frm As frmBlockSystemTesting
            Dim bRetCode As Boolean
            Dim dtSysCopy As DataTable
            Dim dtParamCopy As DataTable
            Dim dsDataCopy As DataSet
            Dim oIniBefore As CIni
            Dim delAddParamPrivate As DelegateAddStrategyFinderParameter = Nothing

            frm = New frmBlockSystemTesting
            mdelAddParam = delAddParam
            frm.BlockReadOnly = BlockReadOnly
            ' The form receives the base class's AddStrategyFinderParameters only when the caller
            ' supplied its own delegate, which is stored in mdelAddParam first.
            If Not mdelAddParam Is Nothing Then
                delAddParamPrivate = AddressOf MyBase.AddStrategyFinderParameters
            End If
            InitUI(frm.ctlBlockSystemTesting1, sPath, False, False, delAddParamPrivate, dtSysCopy, dtParamCopy, dsDataCopy, oIniBefore)
            bRetCode = (frm.ShowDialog() = DialogResult.OK)
            If bRetCode Then GetValuesFromUI(frm.ctlBlockSystemTesting1, dtSysCopy, dtParamCopy, dsDataCopy, oIniBefore)
            frm.Dispose()

            Return bRetCode
        End Function
        ''' <summary>
        ''' Drops the two system tables and a third table named just msUniqueID. Each table is
        ''' dropped only if it exists, so calling this on a file without them does nothing but open
        ''' and close the connection.
        ''' </summary>
        Public Overrides Sub DeleteSettings(ByVal sPath As String)
            Dim oConn As CADOConnection

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oConn.Open()
            If oConn.TableExists(msUniqueID & "_Systems") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Systems]")
            End If
            If oConn.TableExists(msUniqueID & "_Parameters") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
            End If
            If oConn.TableExists(msUniqueID) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If
            oConn.Close()
            oConn.Dispose()
        End Sub
        ''' <summary>
        ''' Replaces the timeframe list, using each CPeriod as both key and value. A repeated
        ''' periodicity/compression pair makes SortedList.Add throw.
        ''' </summary>
        Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
            Dim oPC As CPeriod
            Dim nPC As Integer

            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            For nPC = 0 To nNumPCs - 1
                oPC = New CPeriod(CType(anPeriodicity.GetValue(nPC), enuPeriodicity), CShort(anCompression.GetValue(nPC)))
                mcolTimeframes.Add(oPC, oPC)
            Next
        End Sub
        ''' <summary>
        ''' Describes the editable parameters as nested SortedLists that SetParameters reads back.
        ''' The top level holds "SignalDirection" plus one entry per known system row, keyed by row
        ''' Name. Each entry holds Enabled, Force and Optimize plus one list per parameter, keyed by
        ''' ParameterName, with DefaultValue, MinValue, MaxValue, Increment and Optimize.
        ''' </summary>
        Public Overrides Sub GetParameterList(ByVal colList As SortedList)
            Dim oRows() As DataRow
            Dim colSystem As SortedList
            Dim colParameter As SortedList
            Dim sSystem As String
            Dim sSystemName As String
            Dim nSys As Integer
            Dim nParam As Integer

            colList.Add("SignalDirection", enuFieldType.eSignalDirection)
            For nSys = 0 To mdtSystems.Rows.Count - 1
                sSystem = CStr(mdtSystems.Rows(nSys).Item("System"))
                sSystemName = CStr(mdtSystems.Rows(nSys).Item("Name"))
                ' Rows whose System is not in gcolAllSystems are left out, so they cannot be set
                ' through SetParameters either.
                If gcolAllSystems.Contains(sSystem) Then
                    colSystem = New SortedList
                    colSystem.Add("Enabled", enuFieldType.eCheck)
                    colSystem.Add("Force", enuFieldType.eCheck)
                    colSystem.Add("Optimize", enuFieldType.eCheck)
                    oRows = mdtSystems.Rows(nSys).GetChildRows("Systems")
                    For nParam = 0 To oRows.Length - 1
                        colParameter = New SortedList
                        colParameter.Add("DefaultValue", enuFieldType.eNumber)
                        colParameter.Add("MinValue", enuFieldType.eNumber)
                        colParameter.Add("MaxValue", enuFieldType.eNumber)
                        colParameter.Add("Increment", enuFieldType.eNumber)
                        colParameter.Add("Optimize", enuFieldType.eCheck)
                        colSystem.Add(CStr(oRows(nParam).Item("ParameterName")), colParameter)
                    Next
                    colList.Add(sSystemName, colSystem)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Applies a list shaped like GetParameterList's output straight into the live table rows.
        ''' Only keys present are written, so a partial list changes just those fields. InitSystems
        ''' then rebuilds mcolSystems from the edited rows, and the settings date is stamped.
        ''' </summary>
        Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
            Dim oRows() As DataRow
            Dim colSystem As SortedList
            Dim colParameter As SortedList
            Dim sSystem As String
            Dim sSystemName As String
            Dim nSys As Integer
            Dim nParam As Integer

            If colList.Contains("SignalDirection") Then
                ' The value is cast directly to the signal-direction enumeration with no range
                ' check.
                mnAcceptableSignals = CType(colList.Item("SignalDirection"), CSignalsBase.enumAcceptableSignals)
            End If
            For nSys = 0 To mdtSystems.Rows.Count - 1
                sSystem = CStr(mdtSystems.Rows(nSys).Item("System"))
                sSystemName = CStr(mdtSystems.Rows(nSys).Item("Name"))
                ' Uses And, so both lookups run for every row. A system row is touched only when
                ' the list has an entry under its Name.
                If gcolAllSystems.Contains(sSystem) And colList.Contains(sSystemName) Then
                    colSystem = CType(colList.Item(sSystemName), SortedList)
                    If colSystem.Contains("Enabled") Then mdtSystems.Rows(nSys).Item("Enabled") = CBool(colSystem.Item("Enabled"))
                    If colSystem.Contains("Force") Then mdtSystems.Rows(nSys).Item("Force") = CBool(colSystem.Item("Force"))
                    If colSystem.Contains("Optimize") Then mdtSystems.Rows(nSys).Item("Optimize") = CBool(colSystem.Item("Optimize"))
                    oRows = mdtSystems.Rows(nSys).GetChildRows("Systems")
                    For nParam = 0 To oRows.Length - 1
                        If colSystem.Contains(CStr(oRows(nParam).Item("ParameterName"))) Then
                            colParameter = CType(colSystem.Item(CStr(oRows(nParam).Item("ParameterName"))), SortedList)
                            ' Values go through CSng and CBool, so a list entry that cannot
                            ' convert throws partway through the loop, leaving earlier rows
                            ' already changed.
                            If colParameter.Contains("DefaultValue") Then oRows(nParam).Item("DefaultValue") = CSng(colParameter.Item("DefaultValue"))
                            If colParameter.Contains("MinValue") Then oRows(nParam).Item("MinValue") = CSng(colParameter.Item("MinValue"))
                            If colParameter.Contains("MaxValue") Then oRows(nParam).Item("MaxValue") = CSng(colParameter.Item("MaxValue"))
                            If colParameter.Contains("Increment") Then oRows(nParam).Item("Increment") = CSng(colParameter.Item("Increment"))
                            If colParameter.Contains("Optimize") Then oRows(nParam).Item("Optimize") = CBool(colParameter.Item("Optimize"))
                        End If
                    Next
                End If
            Next
            ' Without this rebuild, RunSystems would keep using the TypeSystemInfo arrays built
            ' before the edit.
            InitSystems()
            mdSettingsDate = Now
        End Sub
        ''' <summary>
        ''' Copies this block's configuration from another strategy's file. It picks the strategy
        ''' and unique id at nIndex, from the base arrays when asStrategy is Nothing. It then loads
        ''' that file's tables and settings under that id, and optionally rewrites the base
        ''' strategy's tables with the result.
        ''' </summary>
        Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
            Dim oConn As CADOConnection
            Dim oIni As CIni
            Dim sUniqueID As String
            Dim sFinder As String
            Dim sStrategy As String

            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If
            sFinder = modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sFinder, "")
            ' sStrategy is reused to hold this block's own id. msUniqueID is switched because
            ' LoadSystemsData and CIni build table and section names from it, and it is restored
            ' after ApplySettings.
            sStrategy = msUniqueID
            msUniqueID = sUniqueID
            LoadSystemsData(oConn)
            oConn.Close()
            oConn.Dispose()
            oIni = New CIni(sFinder, msUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()
            msUniqueID = sStrategy
            ' Dropping first and then saving with bReSave recreates the tables, so rows from the
            ' previous configuration do not linger in the base strategy file.
            If bSaveSettings Then
                sFinder = modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sFinder)
                SaveSettings(sFinder, True)
            End If
        End Sub
        ''' <summary>
        ''' Draws one system's signals for a track name. It finds the TypeSystemInfo whose
        ''' "&lt;Name&gt;-&lt;period&gt;" matches sName over every configured timeframe and creates
        ''' a fresh plottable system from the ProgID stored in gcolAllSystems. It then loads stored
        ''' optimized parameters or defaults, as RunSystems does, and plots either directly or
        ''' through the data for a confirmation timeframe.
        ''' </summary>
        Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
            Dim oSystem As CSystemBase
            Dim oSignalsPlot As CSignalsExBase
            Dim tSystemInfo As TypeSystemInfo
            Dim tSystemFound As TypeSystemInfo = Nothing
            Dim oPeriod As CPeriod
            Dim sDPSystem As String
            Dim afParam() As Single = Nothing
            Dim nParam As Integer
            Dim sDPPeriod As String
            Dim sDPSystemPeriod As String

            If oPlot.PlotType <> enuPlotType.ePlotSystem Then Exit Sub
            ' And evaluates both sides. An empty msSymbol means any symbol is plotted.
            If msSymbol.Length > 0 And oDP.Symbol <> msSymbol Then Exit Sub
            sDPPeriod = CProfile.GetPeriod(nPeriodicity, nCompression).XShortDescription
            For Each oPeriod In mcolTimeframes.Values
                sDPPeriod = oPeriod.XShortDescription
                ' Example: if a system Name is "MACD" and a period's XShortDescription is "D",
                ' then sName "MACD-D" matches the first test. A bare "MACD" matches the second,
                ' since sName & "-D" then equals "MACD-D". Exit For leaves only the inner loop, so
                ' a match under a later timeframe replaces an earlier one.
                For Each tSystemInfo In mcolSystems
                    sDPSystemPeriod = tSystemInfo.sName & "-" & sDPPeriod
                    If sDPSystemPeriod = sName Then
                        tSystemFound = tSystemInfo
                        Exit For
                    Else
                        sDPSystem = sName & "-" & sDPPeriod
                        If sDPSystemPeriod = sDPSystem Then
                            tSystemFound = tSystemInfo
                        End If
                    End If
                Next
            Next
            ' When nothing matched, tSystemFound is still the default structure, whose oSystem is
            ' Nothing.
            If tSystemFound.oSystem Is Nothing Then Exit Sub

            oPlot.ProgID = CStr(gcolAllSystems.Item(tSystemFound.oSystem.ShortName))
            oSystem = CType(CVotingEngineLib.CreatePlottableObject(oPlot.ProgID), CSystemBase)
            ' A LibraryID of 0 bypasses the authorization check. Any other value must pass
            ' goSecurity.AuthorizedSystem or nothing is drawn.
            If oSystem.LibraryID <> 0 Then
                If Not goSecurity.AuthorizedSystem(oSystem.LibraryID) Then Exit Sub
            End If
            oPlot.Name = oSystem.ShortNameParam
            oPlot.SetChild(oSystem)
            oSystem.RightClickGraph = True
            ' Stored results are consulted only for systems that have parameters and the Optimize
            ' flag. If LoadResult returns False, the defaults from the parameter table are used.
            If tSystemFound.oSystem.NumParameters > 0 And tSystemFound.bOptimize Then
                ' Load optimization results
                goProfile.GetAnalyzeSettings(Nothing, enuPeriodicity.enuv0PeriodicityInvalid, 0, tSettings)
                If Not CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tSystemFound.sName, tSettings, afParam) Then afParam = tSystemFound.afDefParam
            Else ' Use default value
                afParam = tSystemFound.afDefParam
            End If
            ' Parameters of type prmSystem are never overwritten. afParam must hold at least
            ' NumParameters values.
            For nParam = 0 To oSystem.NumParameters - 1
                If oSystem.ParameterType(nParam) <> enuParamType.prmSystem Then
                    oSystem.ParameterValue(nParam) = afParam(nParam)
                End If
            Next
            ' Signals are filtered by the block's long/short setting, as in RunSystems.
            oSignalsPlot = New CSignals
            oSignalsPlot.AcceptableSignals = mnAcceptableSignals
            ' Same periodicity and compression as the supplied data, so the system draws its own
            ' plot.
            If nPeriodicity = oDP.Periodicity And nCompression = oDP.Compression Then
                oSystem.CreatePlot(oDP, oSignalsPlot, goIndiLib, oPlot)
                oPlot.PlotPriceSignals(oSignalsPlot)
            Else ' If we're plotting a confirming time frame, get appropriate data point object
                ' Other timeframe: the matching confirmation data is fetched, and if none is
                ' available nothing is plotted.
                oDP = oDP.GetDP(enuDPConfirmation.eCONFIRMATION_DESIRED, nPeriodicity, nCompression)
                If oDP Is Nothing Then Exit Sub
                oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignalsPlot, goIndiLib)
                If oSignalsPlot.NumberOfSignals > 0 Then
                    Dim oSignalTempPlot As CSignalsExBase
                    oSignalTempPlot = New CSignals
                    ' Each signal is copied with its record number and a value of 0 onto the
                    ' primary chart zone, so only signal markers appear.
                    For nParam = 0 To oSignalsPlot.NumberOfSignals - 1
                        oSignalTempPlot.AddSignalToPlot(CType(oSignalsPlot.ArrSignals.GetValue(nParam), enuSignals), CInt(oSignalsPlot.ArrRecordNumbers.GetValue(nParam)), 0.0!, enuPCDChartZone.ePrimaryChart)
                    Next
                    oPlot.PlotPriceSignals(oSignalTempPlot)
                End If
            End If
        End Sub

        ''' <summary>
        ''' A plain left click runs DoAssistant. A left click with shift held opens the probe at the
        ''' clicked record, using the backtest end date from tSettings.
        ''' </summary>
        Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec)
            End If
        End Sub
        ''' <summary>
        ''' Finds the parameters in effect for a track name of the form
        ''' "&lt;system&gt;-&lt;period&gt;". The text before the last hyphen is compared with each
        ''' system's ShortName. Example: "RSI-D" has its last hyphen at index 3, so Mid takes three
        ''' characters, "RSI". Stored optimized values or defaults are returned, and bValidParams is
        ''' False only when no system matched.
        ''' </summary>
        Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
            Dim afParams() As Single = Nothing
            Dim sIndi As String
            Dim oSystem As CSystemBase
            Dim tSystemInfo As TypeSystemInfo

            sIndi = Mid(sName, 1, sName.LastIndexOf("-"))
            For Each tSystemInfo In mcolSystems
                oSystem = tSystemInfo.oSystem
                If oSystem.ShortName = sIndi Then
                    If oSystem.NumParameters > 0 And tSystemInfo.bOptimize Then
                        If Not CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tSystemInfo.sName, tSettings, afParams) Then afParams = tSystemInfo.afDefParam
                    Else
                        afParams = tSystemInfo.afDefParam
                    End If
                    bValidParams = True
                    Exit For
                End If
            Next
            If afParams Is Nothing Then bValidParams = False
            Return afParams
        End Function
        ''' <summary>
        ''' Opens the system assistant for a clicked track. The description, class and name come
        ''' from the system whose ShortName precedes the last hyphen of sName. Backtest statistics
        ''' come from the track whose name equals sName, and parameter values from stored results or
        ''' defaults, formatted as fixed-width text.
        ''' </summary>
        Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
            Dim tSystemInfo As TypeSystemInfo
            Dim oFrm As FrmSystemAssistant
            Dim sSystem As String = Nothing
            Dim sTitle As String = Nothing
            Dim sDescription As String = Nothing
            Dim sParameters As String = Nothing
            Dim sTrackName As String
            Dim param As Integer
            Dim nLastParam As Integer
            Dim afParam() As Single = Nothing
            Dim tStatistics As TypeSysStats
            Dim sIndi As String
            Dim sRowTrack As String = Nothing
            Dim sPeriod As String
            Dim eSystemClass As enuSystemClass

            sSystem = ""
            sIndi = Mid(sName, 1, sName.LastIndexOf("-"))
            sTitle = "Assistant for " & sName
            sPeriod = sIndi & " " & CProfile.GetPeriodDescription(nPeriodicity, nCompression)
            For Each tSystemInfo In mcolSystems
                If tSystemInfo.oSystem.ShortName = sIndi Then
                    sDescription = tSystemInfo.oSystem.Description
                    sSystem = tSystemInfo.oSystem.Name
                    eSystemClass = tSystemInfo.oSystem.Class
                    ' Scans every track for this timeframe until one's name equals sName. If none
                    ' matches, sRowTrack stays Nothing and no backtest section is shown.
                    For param = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
                        Call oSignals.TrackSignals(nPeriodicity, nCompression, CShort(param), sTrackName, False, False, CType(0, enuPeriodicity), 0, Nothing, Nothing, Nothing, 0)
                        If sName = sTrackName Then
                            ' Retrieve statistics
                            oSignals.TrackStatistics(nPeriodicity, nCompression, CShort(param), tSettings.dBTEndDate, tStatistics)
                            ' Each statistic is left-aligned in a 7-character column under the
                            ' header built below. Example: nl = 12 gives "12" followed by 5
                            ' spaces. APR is last and is not padded.
                            sRowTrack = CStr(tStatistics.nl) & New String(" "c, 7 - Len(CStr(tStatistics.nl))) & _
                                CStr(tStatistics.pl) & New String(" "c, 7 - Len(CStr(tStatistics.pl))) & _
                                CStr(tStatistics.ns) & New String(" "c, 7 - Len(CStr(tStatistics.ns))) & _
                                CStr(tStatistics.ps) & New String(" "c, 7 - Len(CStr(tStatistics.ps))) & _
                                CStr(tStatistics.nHitRate) & New String(" "c, 7 - Len(CStr(tStatistics.nHitRate))) & _
                                CStr(Math.Round(tStatistics.fNet, 2)) & New String(" "c, 7 - Len(CStr(Math.Round(tStatistics.fNet, 2)))) & _
                                CStr(tStatistics.nDaysInMarket) & New String(" "c, 7 - Len(CStr(tStatistics.nDaysInMarket))) & _
                                CStr(tStatistics.fAPR)
                            Exit For
                        End If
                    Next
                    ' Finds the longest parameter name so the values line up. With names "Period"
                    ' (6) and "Threshold" (9), nLastParam is 9, so "Period" gets 13 spaces and
                    ' "Threshold" gets 10, and both values start at column 19.
                    For param = 0 To tSystemInfo.oSystem.NumParameters - 1
                        If Len(tSystemInfo.oSystem.ParameterName(param)) > nLastParam Then nLastParam = Len(tSystemInfo.oSystem.ParameterName(param))
                    Next
                    If tSystemInfo.oSystem.NumParameters > 0 And tSystemInfo.bOptimize Then
                        If Not CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tSystemInfo.sName, tSettings, afParam) Then afParam = tSystemInfo.afDefParam
                    Else
                        afParam = tSystemInfo.afDefParam
                    End If
                    For param = 0 To tSystemInfo.oSystem.NumParameters - 1
                        sParameters &= tSystemInfo.oSystem.ParameterName(param) & New String(" "c, nLastParam - Len(tSystemInfo.oSystem.ParameterName(param)) + 10) & CStr(afParam.GetValue(param)) & vbCrLf
                        If Len(tSystemInfo.oSystem.ParameterName(param)) > nLastParam Then nLastParam = Len(tSystemInfo.oSystem.ParameterName(param))
                    Next
                    Exit For
                End If
            Next
            sDescription &= vbCrLf
            If sParameters <> "" Then sParameters = "Parameters:" & vbCrLf & sParameters
            ' The column headers match the order of the fields written into sRowTrack above.
            If sRowTrack <> "" Then sRowTrack = "Backtest Results:" & vbCrLf & "NL     PL     NS     PS     HR%    P%     DAYS   APR%" & vbCrLf & sRowTrack
            oFrm = New FrmSystemAssistant(sTitle, Nothing, sSystem, sPeriod, sDescription, sParameters, sRowTrack, True, eSystemClass)
            oFrm.ShowDialog()
            oFrm.Dispose()

        End Sub
        ''' <summary>
        ''' Global optimization runs first over all systems with the shared result lists. If it
        ''' returns False, no tracks are produced for this call. Otherwise RunSystems builds the
        ''' tracks for this periodicity and compression.
        ''' </summary>
        Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
            Dim period As CPeriod

            period = New CPeriod(nPeriodicity, nCompression)

            'Run process optimization
            If Not COptimizator.RunGlobalOptimization(nPeriodicity, nCompression, tSettings, False, mcolSystems, mlistResults, mlistGlobalResults) Then Exit Sub

            ' Now run the systems, using the parameters specified in the results for each system
            RunSystems(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, period)
        End Sub
        ''' <summary>
        ''' Returns False as soon as any enabled, optimizing, compiled system has a non-system,
        ''' non-boolean parameter whose row has Optimize set. It also returns False when signals are
        ''' not reversing and the moStopNPP stop is enabled. Otherwise, with the eAlign method, only
        ''' a timeframe offset &lt;= 0 counts as needing no optimization.
        ''' </summary>
        Public Overrides Function NoOptimization() As Boolean
            Dim oRow As DataRow
            Dim oRowParam As DataRow
            Dim sSystem As String
            Dim oSystem As CSystemBase
            Dim nParam As Integer

            ' With no tables loaded, the block is reported as needing optimization.
            If mdtSystems Is Nothing Then Return False
            For Each oRow In mdtSystems.Rows
                If oRow.RowState <> DataRowState.Deleted Then
                    If CBool(oRow.Item("Enabled")) AndAlso CBool(oRow.Item("Optimize")) Then
                        sSystem = CStr(oRow.Item("System"))
                        oSystem = CType(gcolAllSystemObjects.Item(sSystem), CSystemBase)
                        If oSystem.Compiled Then
                            For nParam = 0 To oSystem.NumParameters - 1
                                If oSystem.ParameterType(nParam) <> enuParamType.prmSystem And _
                                    oSystem.ParameterType(nParam) <> enuParamType.prmBoolean Then
                                    ' Child rows are indexed by parameter position, so this
                                    ' assumes they come back in Parameter order, one row per
                                    ' parameter.
                                    oRowParam = oRow.GetChildRows("Systems")(nParam)
                                    If CBool(oRowParam.Item("Optimize")) Then Return False
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            If Not mbReversingSignals Then
                If moStopNPP.Enabled Then Return False
            End If
            If mnHigherTimeframesMethod = enuHigherTimeframesMethod.eAlign Then
                Return (mnTimeframe <= 0)
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Sets bEnabled from the flags for systems whose Description ends in "-ST", "-MT" or
        ''' "-LT", compared case-insensitively; example: "Trend-st" follows bShortTerm. Other
        ''' systems keep their state. Only mcolSystems changes; the next InitSystems rebuilds it
        ''' from mdtSystems.
        ''' </summary>
        Public Sub EnableSystemsByTerm(ByVal bShortTerm As Boolean, ByVal bMediumTerm As Boolean, ByVal bLongTerm As Boolean)
            Dim collNewSystems As List(Of TypeSystemInfo)
            Dim tSystemInfo As TypeSystemInfo

            collNewSystems = New List(Of TypeSystemInfo)(mcolSystems.Count)
            For i As Integer = 1 To mcolSystems.Count
                tSystemInfo = CType(mcolSystems(i), TypeSystemInfo)
                If tSystemInfo.sDescription.ToUpper.EndsWith("-ST") Then
                    If tSystemInfo.bEnabled <> bShortTerm Then
                        tSystemInfo.bEnabled = bShortTerm
                    End If
                End If
                If tSystemInfo.sDescription.ToUpper.EndsWith("-MT") Then
                    If tSystemInfo.bEnabled <> bMediumTerm Then
                        tSystemInfo.bEnabled = bMediumTerm
                    End If
                End If
                If tSystemInfo.sDescription.ToUpper.EndsWith("-LT") Then
                    If tSystemInfo.bEnabled <> bLongTerm Then
                        tSystemInfo.bEnabled = bLongTerm
                    End If
                End If
                ' Because items are structure copies, the modified copies are gathered and the
                ' collection is refilled under the same Name keys.
                collNewSystems.Add(tSystemInfo)
            Next
            mcolSystems.Clear()
            For Each tSystemInfo In collNewSystems
                mcolSystems.Add(CObj(tSystemInfo), tSystemInfo.sName)
            Next
        End Sub
        Public Overrides ReadOnly Property VBAScriptNotifyName() As String
            Get
                Return Name()
            End Get
        End Property
        Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
            Get
                Return enumNotifyPriority.eChildren
            End Get
        End Property
        ''' <summary>
        ''' Only deletion of a system script matters, and only after a load has recorded
        ''' msStrategyPath. The reload repeats UpdateSystems, which drops rows for systems no longer
        ''' in gcolAllSystems.
        ''' </summary>
        Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
            If nType <> enumVBAScriptType.eSystem Then Exit Sub
            If msStrategyPath Is Nothing Then Exit Sub
            LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
        End Sub
        ''' <summary>
        ''' Reloads at most once, however many changed scripts are systems. Other script types are
        ''' ignored.
        ''' </summary>
        Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
            Dim bChanged As Boolean
            Dim n As Integer

            If msStrategyPath Is Nothing Then Exit Sub
            For n = 0 To anType.Length - 1
                If CType(anType.GetValue(n), enumVBAScriptType) = enumVBAScriptType.eSystem Then
                    bChanged = True
                    Exit For
                End If
            Next
            If bChanged Then
                LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
            End If
        End Sub
        Public Overrides Sub VBAScriptChangedFinalCall()
        End Sub
        ''' <summary>
        ''' The block offers training only when NoOptimization returns False and the profile has
        ''' GlobalOptimization enabled under "Time Periods".
        ''' </summary>
        Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
            Get
                If NoOptimization() Then
                    Return enuAITrain.eNoTraining
                ElseIf Not goProfileIni.LoadData("Time Periods", "GlobalOptimization", False) Then
                    Return enuAITrain.eNoTraining
                Else
                    Return enuAITrain.eCanTrain
                End If
            End Get
        End Property
        Friend ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
            Get
                Return mnHigherTimeframesMethod
            End Get
        End Property
#End Region
#Region "Private Subs and Functions"
        ''' <summary>
        ''' InitSystems runs first and needs mdtSystems loaded. The metrics control then loads the
        ''' stop settings, reversing flag and optimize-by metric. The remaining keys mirror
        ''' SaveINISettings, with defaults eDetachedDuplicate, LONG_SHORT, timeframe 0, empty symbol
        ''' and 1/1/1970.
        ''' </summary>
        Private Sub ApplySettings(ByVal oIni As CIni)
            InitSystems()
            ctlOptimizationMetrics.LoadSettings(oIni, moStops, moStopNBar, moStopNPP, True, mbReversingSignals, True, mnOptimizeBy, enuCalculationType.eNetProfit)
            msSymbol = oIni.LoadData("General", "Symbol", "")
            mnTimeframe = CInt(oIni.LoadData("General", "TimeFrame", 0))
            mnHigherTimeframesMethod = CType(oIni.LoadData("General", "HigherTimeframesMethod", CInt(enuHigherTimeframesMethod.eDetachedDuplicate)), enuHigherTimeframesMethod)
            mnAcceptableSignals = CType(oIni.LoadData("General", "AcceptableSignals", CInt(CSignalsBase.enumAcceptableSignals.LONG_SHORT)), CSignalsBase.enumAcceptableSignals)
            mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
        End Sub
        ''' <summary>
        ''' Takes a settings snapshot and copies both tables with their own relation. It then hands
        ''' the copies and current values to the control, so the user edits copies. The ByRef
        ''' outputs must be passed unchanged to GetValuesFromUI.
        ''' </summary>
        Friend Sub InitUI(ByVal oCtl As ctlBlockSystemTesting, ByVal sPath As String, ByVal bEnableAlignTimeframes As Boolean, ByVal bHigherTimeframesPresent As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByRef dtSysCopy As DataTable, ByRef dtParamCopy As DataTable, ByRef dsDataCopy As DataSet, ByRef oIniBefore As CIni)
            Dim oConn As New CADOConnection

            oIniBefore = New CIni
            SaveINISettings(oIniBefore)
            dtSysCopy = mdtSystems.Copy
            dtParamCopy = mdtParameters.Copy
            dsDataCopy = CADOConnection.ConnectTables("Systems", dtSysCopy, "Name", dtParamCopy, "Name")
            oCtl.Initialize(sPath, msUniqueID, mbUsedForConfirmation, dtSysCopy, dtParamCopy, msSymbol, mnTimeframe, bEnableAlignTimeframes, bHigherTimeframesPresent, mnHigherTimeframesMethod, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, mnAcceptableSignals, delAddParam)
            oConn.Dispose()
        End Sub
        ''' <summary>
        ''' Copies the control's values into the fields, then decides dirtiness: a differing
        ''' settings snapshot, or any pending change in the copied tables or dataset. Once one test
        ''' marks the block dirty the rest are skipped. The copies then replace the live tables,
        ''' with mcolSystems left as InitSystems last built it.
        ''' </summary>
        Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockSystemTesting, ByVal dtSysCopy As DataTable, ByVal dtParamCopy As DataTable, ByVal dsDataCopy As DataSet, ByVal oIniBefore As CIni)
            Dim oIni As New CIni

            oCtl.GetValues(msSymbol, mnTimeframe, mnHigherTimeframesMethod, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, mnAcceptableSignals)
            ' Keeps the stop container's reversing flag in step with the value just read from the
            ' control.
            moStops.ReversingSignals = mbReversingSignals
            If Not mbDirty Then
                SaveINISettings(oIni)
                mbDirty = (oIniBefore.CompareTo(oIni) <> 0)
            End If
            If Not mbDirty Then mbDirty = (dtSysCopy.GetChanges() IsNot Nothing)
            If Not mbDirty Then mbDirty = (dtParamCopy.GetChanges() IsNot Nothing)
            If Not mbDirty Then mbDirty = (dsDataCopy.GetChanges() IsNot Nothing)
            mdtSystems = dtSysCopy
            mdtParameters = dtParamCopy
            mdsData = dsDataCopy
        End Sub
        ''' <summary>
        ''' Produces one track per enabled, authorized system that signals or is forced. For each
        ''' system it chooses parameters, extends the range back by the warmup, generates signals,
        ''' applies stops, records the track with statistics and the parameters used, and reports
        ''' progress. Parameters chosen by optimization are saved at the end.
        ''' </summary>
        Private Sub RunSystems(ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod)
            Dim bNeedToOptimize As Boolean
            Dim bOptimizeSegm As Boolean
            Dim tSystemInfo As TypeSystemInfo
            Dim oSystem As CSystemBase
            Dim oSignalsTrack As CSignalsExBase = New CSignals
            Dim anSig() As Integer
            Dim atInfo() As TypePatternSystemInfo
            Dim afSystemParams() As Single
            Dim afParams() As Single
            Dim sName As String
            Dim sID As String
            Dim sParamComment As String = Nothing

            If oDP Is Nothing Then Exit Sub
            ' Tracks for this timeframe are cleared first, so the early exits below leave it with
            ' no tracks.
            oSignals.ClearTracks(oPeriod.Periodicity, oPeriod.Compression)

            Dim nTrack As Short
            Dim i As Integer
            Dim nStartDPRec As Integer
            Dim nNumDPRec As Integer
            Dim nStartDPStatsRec As Integer
            Dim nTrainStartSegm As Integer
            Dim nTrainNumSegm As Integer
            Dim nOOSStartSegm As Integer
            Dim nOOSStartSegmNumRec As Integer
            Dim nPercent As Integer
            Dim nNextPercent As Integer
            Dim tStatistics As TypeSysStats
            Dim colSystemParams As SortedList = Nothing
            Dim colSaveParams As SortedList
            Dim bOptimized As Boolean
            Dim bTrainSystems As Boolean
            Dim param As Integer
            Dim bGloballyOptimized As Boolean
            Dim colResultsSystems As SortedList(Of Date, SortedList(Of String, Single()))
            Dim colResultsSym As SortedList(Of String, Single())
            Dim bForce As Boolean
            Dim nIndex As Integer

            ' An empty range still advances TickCount for this timeframe, as the normal end of the
            ' method does.
            If nNumRec = 0 Or oDP.NumRec = 0 Then
                oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1
                Exit Sub
            End If
            bNeedToOptimize = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
            ' Invalid profit data ends the run without advancing TickCount.
            If Not oDP.ProfitData.IsValid() Then Exit Sub
            bGloballyOptimized = goProfileIni.LoadData("Time Periods", "GlobalOptimization", False)
            ' Fills the training segment start and length and the out-of-sample start and length.
            ' These are used both for optimization and for the statistics split.
            CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nTrainStartSegm, nTrainNumSegm, nOOSStartSegm, nOOSStartSegmNumRec)
            nStartDPStatsRec = oDP.FindRecordByDate(tSettings.dStatsDate)
            sID = oDP.Period.XShortDescription
            ' Stored results are loaded only if at least one enabled, optimizing system has
            ' parameters. colSystemParams is read only under the same condition.
            For Each tSystemInfo In mcolSystems
                If tSystemInfo.bEnabled AndAlso tSystemInfo.bOptimize AndAlso tSystemInfo.oSystem.NumParameters > 0 Then
                    bTrainSystems = True : Exit For
                End If
            Next
            If bTrainSystems Then
                sParamComment = oDP.Period.DescriptionTL
                CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Systems", tSettings, colSystemParams)
            End If
            colSaveParams = New SortedList(mcolSystems.Count)
            ' A "1" under Incremental in Optimize.ini selects the incremental optimizer; any other
            ' value selects the exhaustive one. This is unrelated to a system's Force flag.
            bForce = (CIni.LoadStringFromIni(modAppUtils.UserAppPath & "\Optimize.ini", "Optimization", "Incremental", "0") = "1")
            For i = 1 To mcolSystems.Count
                tSystemInfo = CType(mcolSystems(i), TypeSystemInfo)
                If tSystemInfo.bEnabled Then
                    If tSystemInfo.bAuthorized Then
                        oSystem = tSystemInfo.oSystem
                        sName = tSystemInfo.sName & "-" & sID
                        oSignalsTrack.Reset()
                        If bTrainSystems AndAlso tSystemInfo.bOptimize AndAlso oSystem.NumParameters > 0 Then
                            ' Stored parameters are reused only when their count matches the
                            ' system's parameter count. Otherwise afParams stays Nothing, which
                            ' below forces optimization on an eligible pass.
                            If colSystemParams.Contains(tSystemInfo.sName) Then
                                afSystemParams = CType(colSystemParams(tSystemInfo.sName), Single())
                                If afSystemParams.Length = oSystem.NumParameters Then
                                    afParams = afSystemParams
                                Else
                                    afParams = Nothing
                                End If
                            Else
                                afParams = Nothing
                            End If
                            ' With global optimization on, systems are optimized only on the
                            ' overall out-of-sample pass. Otherwise they are optimized on the
                            ' training or overall out-of-sample pass, and only when requested,
                            ' when settings changed, or when no usable stored values exist.
                            ' Example: training pass, valid stored values, no request and
                            ' unchanged settings keeps the stored values. IIf evaluates both
                            ' branches.
                            If CType(IIf(bGloballyOptimized, tSettings.nPass = enuNeuralNetworkPass.eTestOutOfSampleNNOverall, (tSettings.nPass = enuNeuralNetworkPass.eTestResultNNTraining OrElse tSettings.nPass = enuNeuralNetworkPass.eTestOutOfSampleNNOverall) AndAlso (bOptimize Or bNeedToOptimize Or afParams Is Nothing)), Boolean) Then
                                ' Without training records there is nothing to optimize over, so a
                                ' copy of the defaults is used.
                                If nTrainNumSegm > 0 Then
                                    If OptimizeSystem(tSystemInfo, oDP, oSymbol, nTrainStartSegm, nTrainNumSegm, bForce) Then bOptimizeSegm = True
                                    ' The old stored entry is removed, and the new optimum is
                                    ' queued in colSaveParams for SaveResults.
                                    If afParams IsNot Nothing Then colSystemParams.Remove(tSystemInfo.sName)
                                    colSaveParams.Add(tSystemInfo.sName, tSystemInfo.afOptParam)
                                    ' Only the training pass flags results for saving here. The
                                    ' out-of-sample pass optimizes but does not save through this
                                    ' path.
                                    bOptimized = (tSettings.nPass = enuNeuralNetworkPass.eTestResultNNTraining)
                                    ' afParams gets its own copy, so a later optimization writing
                                    ' into afOptParam cannot change the values already applied and
                                    ' recorded.
                                    ReDim afParams(tSystemInfo.afOptParam.Length - 1)
                                    Array.Copy(CType(tSystemInfo.afOptParam, Array), afParams, tSystemInfo.afOptParam.Length)
                                Else
                                    ReDim afParams(tSystemInfo.afDefParam.Length - 1)
                                    Array.Copy(CType(tSystemInfo.afDefParam, Array), afParams, tSystemInfo.afDefParam.Length)
                                End If
                            Else
                                ' Global results are looked up by period, then backtest end date,
                                ' then system name. A hit also marks results for saving.
                                If bGloballyOptimized Then
                                    If Not mlistGlobalResults Is Nothing AndAlso mlistGlobalResults.ContainsKey(oPeriod) Then
                                        ' Get global results section
                                        colResultsSystems = mlistGlobalResults.Item(oPeriod)
                                        ' Get the results collection for a given time
                                        If Not colResultsSystems Is Nothing AndAlso colResultsSystems.ContainsKey(tSettings.dBTEndDate) Then
                                            ' Get the collection of parameters
                                            colResultsSym = colResultsSystems.Item(tSettings.dBTEndDate)
                                            ' Get the collection of parameters for the current system
                                            If Not colResultsSym Is Nothing AndAlso colResultsSym.ContainsKey(tSystemInfo.sName) Then
                                                afParams = colResultsSym.Item(tSystemInfo.sName)
                                                bOptimized = True
                                            End If
                                        End If
                                    End If
                                End If
                                ' If neither stored nor global values were found, the defaults are
                                ' used.
                                If afParams Is Nothing Then afParams = tSystemInfo.afDefParam
                                colSaveParams.Add(tSystemInfo.sName, afParams)
                            End If
                            ' The parameters chosen for each optimizing system are reported to the
                            ' global collector, whatever their source.
                            COptimizator.GlobalOptimizationCollectData(tSettings, oPeriod, tSettings.dBTEndDate, tSystemInfo.sName, oDP.Symbol, afParams, mlistResults)
                        Else
                            afParams = tSystemInfo.afDefParam
                        End If

                        ' Warmup is computed from the maximum parameter values, not the chosen
                        ' ones. Example: nStartRec 100, warmup 30, nNumRec 50 gives a start of 70
                        ' and a count of 80, ending at record 149. If the data has 140 records,
                        ' the count is cut to 70.
                        nStartDPRec = nStartRec - oSystem.WarmupPeriod(tSystemInfo.afMaxParam)
                        If nStartDPRec < 0 Then nStartDPRec = 0
                        nNumDPRec = nNumRec + (nStartRec - nStartDPRec)
                        If nStartDPRec + nNumDPRec > oDP.NumRec Then nNumDPRec = oDP.NumRec - nStartDPRec

                        ' Parameters of type prmSystem are never overwritten. afParams must have
                        ' at least NumParameters entries.
                        For param = 0 To oSystem.NumParameters - 1
                            If oSystem.ParameterType(param) <> enuParamType.prmSystem Then oSystem.ParameterValue(param) = afParams(param)
                        Next

                        oSignalsTrack.AcceptableSignals = mnAcceptableSignals
                        oSystem.CreateSignals(nStartDPRec, nStartDPRec + nNumDPRec - 1, oDP, oSignalsTrack, moIndicators)
                        ' Unforced systems that produce no signals get no track and do not advance
                        ' nTrack.
                        If tSystemInfo.bForce Or (oSignalsTrack.NumberOfSignals > 0) Then
                            If oSignalsTrack.NumberOfSignals > 0 Then
                                With oSignalsTrack
                                    ' Turns the signal list into a per-record array covering
                                    ' record 0 through the end of the window.
                                    anSig = modSignals.ConvertSignalsToArray(.ArrSignals, .ArrRecordNumbers, .NumberOfSignals, nStartDPRec + nNumDPRec)
                                    ' Each record index is binary-searched in ArrRecordNumbers,
                                    ' which must be sorted ascending. Records that carry a signal
                                    ' get that signal's pattern info tagged with the system
                                    ' description, and all others keep an empty entry.
                                    ReDim atInfo(anSig.Length - 1)
                                    For param = 0 To atInfo.Length - 1
                                        nIndex = Array.BinarySearch(.ArrRecordNumbers, param)
                                        If nIndex >= 0 Then
                                            atInfo(param) = .ArrPatternInfo(nIndex)
                                            atInfo(param).sSystem = tSystemInfo.sDescription
                                        End If
                                    Next
                                End With
                                ' Stops are applied over the warmup-extended window before the
                                ' signals are stored.
                                moStops.ApplyStops(oDP, anSig, Nothing, Nothing, nStartDPRec + nNumDPRec, nStartDPRec, nStartDPRec + nNumDPRec - 1, True, False)
                                oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sName, True, tSystemInfo.bForce, Color.White.ToArgb(), nStartDPRec, nNumDPRec, anSig, atInfo)
                                oSignals.CalcTrackStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, nStartDPStatsRec, nTrainStartSegm, nTrainNumSegm, nOOSStartSegm, nOOSStartSegmNumRec)
                            Else
                                ' A forced system with no signals still gets an empty track, so
                                ' its slot and statistics exist.
                                oSignals.AddSystem(oPeriod.Periodicity, oPeriod.Compression, sName, True, tSystemInfo.bForce, Color.White.ToArgb(), 0, Nothing, Nothing, Nothing)
                            End If
                            ' Statistics are read back and written again with resParm holding the
                            ' parameters used, so the assistant and the results can show them.
                            oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, tStatistics)
                            ReDim tStatistics.resParm(afParams.Length - 1)
                            afParams.CopyTo(tStatistics.resParm, 0)
                            oSignals.SetTrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, tStatistics)

                            ' nTrack is the index the next added track will have. It advances only
                            ' when a track is added, which keeps it aligned with the AddSystem
                            ' calls.
                            nTrack += 1S
                        End If
                    End If
                End If
                ' Progress text appears only after some optimization has returned True. Example:
                ' system 3 of 7 gives CInt(42.857) = 43. It is shown when the value is a multiple
                ' of 10 or exceeds nNextPercent, which starts at 0.
                If bOptimizeSegm Then
                    nPercent = CInt(i / mcolSystems.Count * 100)
                    If nPercent Mod 10 = 0 Or nPercent > nNextPercent Then
                        With tSettings
                            Select Case .nPass
                                Case enuNeuralNetworkPass.eTestResultNNTraining
                                    If .bFloatingBacktest And .bDynamicBacktest Then
                                        goProcess.ProcessMajor = String.Format("{0}: {1} - Optimizing {2} {3} {4} ({5})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sParamComment, TIIf(oDP.Periodicity <= enuPeriodicity.ePeriodicityHour1, .dBTEndDate.ToString, .dBTEndDate.ToShortDateString), nPercent)
                                    Else
                                        goProcess.ProcessMajor = String.Format("{0}: {1} - Optimizing {2} {3} ({4})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sParamComment, nPercent)
                                    End If
                                Case Else
                                    goProcess.ProcessMajor = String.Format("{0}: Performing Global Optimization...", oDP.Symbol)
                            End Select
                        End With
                        nNextPercent = nPercent + 10
                    End If
                End If
                ' Lets the host process events once per system, whether or not the system ran.
                goProcess.DoEvents(False)
            Next
            ' Only runs that set bOptimized save, and whether Optimize.ini exists is passed along.
            If bOptimized Then CStrategyBlockUtils.SaveResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Systems", tSettings, colSaveParams, oSignals, msStrategyDisplayName, FileExists(modAppUtils.UserAppPath & "\Optimize.ini"))
            ' The caller's flag accumulates: once set by any block or pass, it stays set.
            tSettings.bOptimized = (tSettings.bOptimized Or bOptimizeSegm Or bNeedToOptimize)
            oSignals.TickCount(oDP.Periodicity, oDP.Compression) += 1

        End Sub
        ''' <summary>
        ''' Optimizes one system on a copy of the data that ends at the training window's end. It
        ''' uses the same warmup extension as RunSystems and seeds afOptParam with the defaults, so
        ''' parameters not marked in abOptimize keep them. It then runs the incremental or
        ''' exhaustive optimizer with SystemOptimizator as the callback and returns the optimizer's
        ''' result.
        ''' </summary>
        Private Function OptimizeSystem(ByRef tSystemInfo As TypeSystemInfo, ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bIncremental As Boolean) As Boolean
            Dim anSig() As Integer
            Dim bReturn As Boolean
            Dim colArgs As New SortedList
            Dim oDPTraining As COTDPBase = Nothing
            Dim nStartDPRec As Integer
            Dim nNumDPRec As Integer
            Dim nEndDPRec As Integer

            nStartDPRec = nStartRec - tSystemInfo.oSystem.WarmupPeriod(tSystemInfo.afMaxParam)
            If nStartDPRec < 0 Then nStartDPRec = 0
            nNumDPRec = nNumRec + (nStartRec - nStartDPRec)
            If nStartDPRec + nNumDPRec > oDP.NumRec Then nNumDPRec = oDP.NumRec - nStartDPRec

            bReturn = False
            nEndDPRec = nStartDPRec + nNumDPRec
            ' The copy holds records 0 through nEndDPRec-1, so the optimizer cannot see data past
            ' the training window.
            oDPTraining = CType(CType(oDP, CDP).Copy(nEndDPRec), COTDPBase)
            ReDim anSig(nEndDPRec - 1)
            ' The callback gets the system through this list. The boxed copy shares its parameter
            ' arrays and system object with tSystemInfo.
            colArgs.Add("SystemInfo", tSystemInfo)
            ' Writes into the existing afOptParam array, which the caller's stored TypeSystemInfo
            ' also references. The optimizer's results therefore reach RunSystems through that
            ' array.
            tSystemInfo.afDefParam.CopyTo(tSystemInfo.afOptParam, 0)
            If bIncremental Then
                bReturn = COptimizator.OptimizeMultiParamsIncremental(moStops, False, oDPTraining, oSymbol, anSig, Nothing, Nothing, nEndDPRec, False, nStartDPRec, nNumDPRec, mnOptimizeBy, tSystemInfo.abOptimize, tSystemInfo.afMinParam, tSystemInfo.afMaxParam, tSystemInfo.afIncParam, tSystemInfo.afDefParam, tSystemInfo.afOptParam, tSystemInfo.oSystem.NumParameters, AddressOf SystemOptimizator, colArgs)
            Else
                bReturn = COptimizator.OptimizeMultiParamsExhaustive(moStops, False, oDPTraining, oSymbol, anSig, Nothing, Nothing, nEndDPRec, False, nStartDPRec, nNumDPRec, mnOptimizeBy, tSystemInfo.abOptimize, tSystemInfo.afMinParam, tSystemInfo.afMaxParam, tSystemInfo.afIncParam, tSystemInfo.afDefParam, tSystemInfo.afOptParam, tSystemInfo.oSystem.NumParameters, AddressOf SystemOptimizator, colArgs)
            End If

            Return bReturn
        End Function
        ''' <summary>
        ''' Called by the optimizer for each candidate parameter set. It applies the values,
        ''' skipping prmSystem parameters, generates signals over the requested range, and returns
        ''' them as a per-record array. With no signals it returns False and leaves anSig as passed
        ''' in.
        ''' </summary>
        Private Function SystemOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
            Dim tSystemInfo As TypeSystemInfo
            Dim p As Integer
            Dim oSignalsOptimize As CSignalsExBase

            oSignalsOptimize = New CSignals
            tSystemInfo = CType(oListArgs.Item("SystemInfo"), TypeSystemInfo)
            For p = 0 To tSystemInfo.oSystem.NumParameters - 1
                If tSystemInfo.oSystem.ParameterType(p) <> enuParamType.prmSystem Then
                    tSystemInfo.oSystem.ParameterValue(p) = afParams(p)
                End If
            Next
            oSignalsOptimize.AcceptableSignals = mnAcceptableSignals
            tSystemInfo.oSystem.CreateSignals(nStartRec, nStartRec + nNumRec - 1, oDP, oSignalsOptimize, moIndicators)
            If oSignalsOptimize.NumberOfSignals = 0 Then Return False
            With oSignalsOptimize
                anSig = modSignals.ConvertSignalsToArray(.ArrSignals, .ArrRecordNumbers, .NumberOfSignals, nStartRec + nNumRec)
                ' nNumSig is the length of the per-record array, not the number of signals.
                nNumSig = anSig.Length
            End With
            Return (nNumSig > 0)
        End Function
        ''' <summary>
        ''' Checks every column's type, size and nullability, the primary keys and the exact column
        ''' counts: 6 for systems and 8 for parameters. These match the tables created below. And
        ''' evaluates every check, and any mismatch raises error -1, which LoadSettings turns into a
        ''' failed load.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
        Private Sub ValidateTables(ByVal oConn As CADOConnection)
            Dim bRetCode As Boolean

            bRetCode = _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Name", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "System", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Description", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Enabled", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Optimize", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Force", OleDb.OleDbType.Boolean, 0, True, False, Nothing)
            bRetCode = bRetCode And oConn.PrimaryKeyCheck(msUniqueID & "_Systems", New String() {"Name"})
            bRetCode = bRetCode And oConn.NumFieldCheck(msUniqueID & "_Systems", 6)
            bRetCode = bRetCode And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Name", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Parameter", OleDb.OleDbType.Integer, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "ParameterName", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Optimize", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MinValue", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MaxValue", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Increment", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "DefaultValue", OleDb.OleDbType.Single, 0, True, False, Nothing)
            bRetCode = bRetCode And oConn.PrimaryKeyCheck(msUniqueID & "_Parameters", New String() {"Name", "Parameter"})
            bRetCode = bRetCode And oConn.NumFieldCheck(msUniqueID & "_Parameters", 8)
            If Not bRetCode Then
                Err.Raise(-1, "CSystemTestingBlock.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
            End If
        End Sub
        ''' <summary>
        ''' Returns True only when the systems table was created. A missing parameters table is
        ''' created too but reported as False, so UpdateSystems then takes its reconcile path.
        ''' </summary>
        Private Function CreateAllTables(ByVal oConn As CADOConnection) As Boolean
            Dim bNewlyCreating As Boolean

            If Not oConn.TableExists(msUniqueID & "_Systems") Then
                CreateSystemsTable(oConn)
                bNewlyCreating = True
            End If
            If Not oConn.TableExists(msUniqueID & "_Parameters") Then
                CreateParametersTable(oConn)
            End If
            Return bNewlyCreating
        End Function
        ''' <summary>
        ''' Name is the key, so each system row name is unique. InitSystems relies on that when it
        ''' uses Name as the collection key.
        ''' </summary>
        Private Sub CreateSystemsTable(ByVal oConn As CADOConnection)
            Dim sCreate As String

            sCreate = "CREATE TABLE [" & msUniqueID & "_Systems] " & _
            "([Name]             TEXT(255) NOT NULL, " & _
            "[System]            TEXT(255) NOT NULL, " & _
            "[Description]       TEXT(255) NOT NULL, " & _
            "[Enabled]           BIT NOT NULL, " & _
            "[Optimize]          BIT NOT NULL, " & _
            "[Force]             BIT NOT NULL, " & _
            "Primary Key ([Name]))"
            oConn.ExecuteNonQuery(sCreate)
        End Sub
        ''' <summary>
        ''' The composite key (Name, Parameter) gives one row per parameter index per system.
        ''' Parameter positions are the indexes InitSystems and NoOptimization use.
        ''' </summary>
        Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
            Dim sCreate As String

            sCreate = "CREATE TABLE [" & msUniqueID & "_Parameters] " & _
            "([Name]             TEXT(255) NOT NULL, " & _
            "[Parameter]         INT NOT NULL, " & _
            "[ParameterName]     TEXT(255) NOT NULL, " & _
            "[Optimize]          BIT NOT NULL, " & _
            "[MinValue]          SINGLE NOT NULL, " & _
            "[MaxValue]          SINGLE NOT NULL, " & _
            "[Increment]         SINGLE NOT NULL, " & _
            "[DefaultValue]      SINGLE NOT NULL, " & _
            "Primary Key ([Name], " & _
            "[Parameter]))"
            oConn.ExecuteNonQuery(sCreate)
        End Sub
        ''' <summary>
        ''' Brings the stored rows in line with the systems now available. A new table gets every
        ''' non-proprietary system, disabled and not optimized. Otherwise it removes rows of
        ''' vanished systems and orphaned parameters, re-adds parameters whose count no longer
        ''' matches, and adds rows for newly available systems. The result says whether removals or
        ''' re-added parameters changed what affects results.
        ''' </summary>
        Private Function UpdateSystems(ByVal oConnection As CADOConnection, ByVal bNewlyCreating As Boolean) As Boolean
            Dim oSystem As CSystemBase
            Dim oReader As OleDb.OleDbDataReader
            Dim oTable As DataTable
            Dim oView As DataView
            Dim sError As String
            Dim sSystem As String
            Dim sSystemName As String
            Dim sQuery As String
            Dim nRow As Integer
            Dim nSystem As Integer
            Dim nNumParam As Integer
            Dim bChanged As Boolean

            If bNewlyCreating Then
                For Each oSystem In gcolAllSystemObjects.Values
                    If Not oSystem.Proprietary Then
                        AddSystem(oConnection, oSystem, False, False, False)
                        AddSystemParameters(oConnection, oSystem, oSystem.ShortName)
                    End If
                Next
                Return True
            End If
            oReader = oConnection.GetDataReader("SELECT [Name], " & _
                "System, " & _
                "Enabled FROM [" & msUniqueID & "_Systems] " & _
                "ORDER BY Name ASC")
            ' A removed row counts as a change only if it was enabled; disabled systems
            ' disappearing do not alter results.
            Do While oReader.Read()
                sSystemName = oReader.GetString(0)
                sSystem = oReader.GetString(1)
                If Not gcolAllSystems.ContainsKey(sSystem) Then
                    If oReader.GetBoolean(2) Then bChanged = True
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Systems] " & _
                        "WHERE [Name]='" & SQLFixup(sSystemName) & "'")
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Parameters] " & _
                        "WHERE [Name]='" & SQLFixup(sSystemName) & "'")
                End If
            Loop
            oReader.Close()

            ' Parameter rows whose Name no longer exists in the systems table are removed. Any
            ' removal counts as a change.
            If oConnection.ExecuteNonQuery("DELETE FROM [" & msUniqueID & "_Parameters] " & _
                "WHERE [Name] NOT IN (" & _
                "SELECT [Name] FROM [" & msUniqueID & "_Systems])") > 0 Then
                bChanged = True
            End If
            ' The LEFT JOIN yields a count of 0 for systems with no parameter rows. All nine
            ' placeholders receive msUniqueID.
            sQuery = TL("SELECT [%1_Systems].System, " & _
                "[%2_Systems].Name, COUNT([%3_Parameters].Parameter) AS NumParam " & _
                "FROM [%4_Systems] LEFT JOIN [%5_Parameters] ON [%6_Systems].Name = [%7_Parameters].Name " & _
                "GROUP BY [%8_Systems].System, [%9_Systems].Name", {msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID})
            oReader = oConnection.GetDataReader(sQuery)
            While oReader.Read()
                sSystem = oReader.GetString(0)
                sSystemName = oReader.GetString(1)
                nNumParam = CInt(oReader.GetValue(2))
                oSystem = CType(gcolAllSystemObjects.Item(sSystem), CSystemBase)
                ' Only compiled systems are repaired. Their parameter rows are rebuilt from the
                ' system's own defaults, discarding stored edits for that system.
                If nNumParam <> oSystem.NumParameters Then
                    If oSystem.Compiled Then
                        bChanged = True
                        sError = TL("Mismatch between number of parameters (%1) in table, and in the system (%2). Re-adding parameters for: %3", {nNumParam, oSystem.NumParameters, sSystemName})
                        modOTError.Log(sError)
                        AddSystemParameters(oConnection, oSystem, sSystemName)
                    End If
                End If
            End While
            oReader.Close()

            oTable = oConnection.GetDataTable("SELECT " & _
                "System FROM [" & msUniqueID & "_Systems]", msUniqueID & "_Systems")
            ' The view is sorted on System so Find can locate a row by system key. It returns -1
            ' when none exists.
            oView = New DataView(oTable)
            oView.Sort = "System ASC"
            oView.RowStateFilter = DataViewRowState.CurrentRows
            For nSystem = 0 To gcolAllSystems.Count - 1
                sSystem = CType(gcolAllSystems.GetKey(nSystem), String)
                nRow = oView.Find(sSystem)
                If nRow < 0 Then
                    oSystem = CType(gcolAllSystemObjects.Item(sSystem), CSystemBase)
                    If Not oSystem.Proprietary Then
                        ' New systems start disabled. A confirmation block gets Force on and
                        ' Optimize off, and any other block gets the reverse. These additions do
                        ' not count as a change.
                        AddSystem(oConnection, oSystem, False, mbUsedForConfirmation, Not mbUsedForConfirmation)
                        AddSystemParameters(oConnection, oSystem, oSystem.ShortName)
                    End If
                End If
            Next
            If Not oTable Is Nothing Then oTable.Dispose()
            If Not oView Is Nothing Then oView.Dispose()

            Return bChanged
        End Function
        ''' <summary>
        ''' Name and System both get the ShortName, and Description gets the system's Name. The
        ''' flags are written as 1 or 0 literals.
        ''' </summary>
        Private Sub AddSystem(ByVal oConnection As CADOConnection, ByVal oSystem As CSystemBase, ByVal bEnable As Boolean, ByVal bForce As Boolean, ByVal bOptimize As Boolean)
            Dim sSQL As String

            sSQL = "INSERT INTO [" & msUniqueID & "_Systems] " & _
                "([Name], " & _
                "[System], " & _
                "[Description], " & _
                "[Enabled], " & _
                "[Optimize], " & _
                "[Force]) VALUES (" & _
                "'" & SQLFixup(oSystem.ShortName) & "', " & _
                "'" & SQLFixup(oSystem.ShortName) & "', " & _
                "'" & SQLFixup(oSystem.Name) & "', " & _
                CStr(IIf(bEnable, "1,", "0,")) & _
                CStr(IIf(bOptimize, "1,", "0,")) & _
                CStr(IIf(bForce, "1", "0")) & ")"
            oConnection.ExecuteNonQuery(sSQL)

        End Sub
        ''' <summary>
        ''' Replaces every parameter row for sName with one row per parameter index
        ''' 0..NumParameters-1. CStr writes ParameterOptimized as the text True or False, and the
        ''' numeric values pass through NumericToUS.
        ''' </summary>
        Private Sub AddSystemParameters(ByVal oConnection As CADOConnection, ByVal oSystem As CSystemBase, ByVal sName As String)
            Dim nParam As Integer
            Dim sSQL As String

            sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] " & _
                "WHERE [Name]='" & SQLFixup(sName) & "'"
            oConnection.ExecuteNonQuery(sSQL)

            For nParam = 0 To oSystem.NumParameters - 1
                sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] " & _
                    "([Name], " & _
                    "[Parameter], " & _
                    "[ParameterName], " & _
                    "[Optimize], " & _
                    "[MinValue], " & _
                    "[MaxValue], " & _
                    "[Increment], " & _
                    "[DefaultValue]) VALUES (" & _
                    "'" & SQLFixup(sName) & "', " & _
                    CStr(nParam) & ", " & _
                    "'" & SQLFixup(oSystem.ParameterName(nParam)) & "', " & _
                    CStr(oSystem.ParameterOptimized(nParam)) & ", " & _
                    NumericToUS(oSystem.ParameterMinValue(nParam)) & ", " & _
                    NumericToUS(oSystem.ParameterMaxValue(nParam)) & ", " & _
                    NumericToUS(oSystem.ParameterIncrementValue(nParam)) & ", " & _
                    NumericToUS(oSystem.ParameterFixedValue(nParam)) & ")"
                oConnection.ExecuteNonQuery(sSQL)
            Next
        End Sub
        ''' <summary>
        ''' Disposes the previous objects, then reads both tables and relinks them. Systems come
        ''' ordered by Enabled then Name, which becomes the order of mcolSystems and of the tracks
        ''' RunSystems adds.
        ''' </summary>
        Private Sub LoadSystemsData(ByVal oConnection As CADOConnection)

            If Not mdtSystems Is Nothing Then mdtSystems.Dispose()
            If Not mdtParameters Is Nothing Then mdtParameters.Dispose()
            If Not mdsData Is Nothing Then mdsData.Dispose()
            mdtSystems = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Enabled ASC, Name ASC", msUniqueID & "_Systems")
            mdtParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC, Parameter ASC", msUniqueID & "_Parameters")
            mdsData = CADOConnection.ConnectTables("Systems", mdtSystems, "Name", mdtParameters, "Name")
        End Sub
        ''' <summary>
        ''' Rebuilds mcolSystems from mdtSystems. Each row's System must exist in
        ''' gcolAllSystemObjects, which UpdateSystems ensures for loaded rows. Rows whose library is
        ''' neither 0 nor authorized are left out entirely, and bAuthorized is stored separately for
        ''' the check in RunSystems.
        ''' </summary>
        Private Sub InitSystems()
            Dim oRow As DataRow
            Dim tSystemInfo As TypeSystemInfo
            Dim oRowParam As DataRow
            Dim oSystem As CSystemBase
            Dim sSystem As String
            Dim nSystem As Integer
            Dim nParam As Integer
            Dim nParamTotal As Integer

            mbHasSystemsEnabled = False
            mcolSystems = New Collection
            For nSystem = 0 To mdtSystems.Rows.Count - 1
                sSystem = CStr(mdtSystems.Rows(nSystem).Item("System"))
                oSystem = CType(gcolAllSystemObjects.Item(sSystem), CSystemBase)
                If oSystem.LibraryID = 0 OrElse goSecurity.AuthorizedSystem(oSystem.LibraryID) Then
                    oRow = mdtSystems.Rows(nSystem)
                    tSystemInfo = New TypeSystemInfo(oSystem)
                    tSystemInfo.sName = CStr(oRow.Item("Name"))
                    tSystemInfo.sDescription = CStr(oRow.Item("Description"))
                    tSystemInfo.bEnabled = CBool(oRow.Item("Enabled"))
                    tSystemInfo.bAuthorized = goSecurity.AuthorizedSystem(oSystem.LibraryID)
                    tSystemInfo.bForce = CBool(oRow.Item("Force"))
                    tSystemInfo.bOptimize = CBool(oRow.Item("Optimize"))
                    nParamTotal = oSystem.NumParameters
                    ' ReDim with an upper bound of -1 gives empty arrays for systems without
                    ' parameters. Entries not read below stay 0 or False.
                    ReDim tSystemInfo.abOptimize(nParamTotal - 1)
                    ReDim tSystemInfo.afDefParam(nParamTotal - 1)
                    ReDim tSystemInfo.afOptParam(nParamTotal - 1)
                    ReDim tSystemInfo.afMinParam(nParamTotal - 1)
                    ReDim tSystemInfo.afMaxParam(nParamTotal - 1)
                    ReDim tSystemInfo.afIncParam(nParamTotal - 1)
                    If oSystem.Compiled Then
                        For nParam = 0 To nParamTotal - 1
                            If oSystem.ParameterType(nParam) <> enuParamType.prmSystem And _
                                oSystem.ParameterType(nParam) <> enuParamType.prmBoolean Then
                                ' Child rows are taken by parameter position. Only non-system,
                                ' non-boolean parameters of compiled systems are read, so their
                                ' defaults and ranges come from the table.
                                oRowParam = oRow.GetChildRows("Systems")(nParam)
                                tSystemInfo.abOptimize(nParam) = CBool(oRowParam.Item("Optimize"))
                                tSystemInfo.afDefParam(nParam) = CSng(oRowParam.Item("DefaultValue"))
                                tSystemInfo.afMinParam(nParam) = CSng(oRowParam.Item("MinValue"))
                                tSystemInfo.afMaxParam(nParam) = CSng(oRowParam.Item("MaxValue"))
                                tSystemInfo.afIncParam(nParam) = CSng(oRowParam.Item("Increment"))
                            End If
                        Next
                    End If
                    ' Adding a duplicate key to a Collection throws, and Name is the table's
                    ' primary key, so each row maps to one entry.
                    mcolSystems.Add(CObj(tSystemInfo), tSystemInfo.sName)
                    mbHasSystemsEnabled = mbHasSystemsEnabled Or tSystemInfo.bEnabled
                End If
            Next

        End Sub
        ''' <summary>
        ''' Writes the keys that ApplySettings reads back, plus the stop and metric settings through
        ''' the metrics control. Serialization, EditSettingsEx's dirty comparison and SaveSettings
        ''' all depend on this matching ApplySettings.
        ''' </summary>
        Friend Sub SaveINISettings(ByVal oIni As CIni)
            oIni.SaveData("General", "Symbol", msSymbol)
            oIni.SaveData("General", "TimeFrame", mnTimeframe)
            oIni.SaveData("General", "HigherTimeframesMethod", CInt(mnHigherTimeframesMethod))
            oIni.SaveData("General", "AcceptableSignals", CInt(mnAcceptableSignals))
            ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End Sub
        Private Sub DoAssistant()

        End Sub
        ''' <summary>
        ''' Clicks outside the data's record range are ignored. The probe control variable goes to
        ''' the form's constructor before SetupVoteProbe uses it, and the dialog is modal.
        ''' </summary>
        Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
            If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub
            Dim ctlSystemTestingProbe As ctlBlockSystemTestingProbe = Nothing
            Dim frmSystemTestingProbe As New frmBlockSystemTestingProbe(ctlSystemTestingProbe)
            SetupVoteProbe(ctlSystemTestingProbe, oSignals, dBTEndDate, oDP, nRec, 0)
            frmSystemTestingProbe.ShowDialog()
            frmSystemTestingProbe.Dispose()
        End Sub
#End Region
        ''' <summary>
        ''' Forwards to the probe control with the look-back count; DoVoteProbe passes 0.
        ''' </summary>
        Friend Sub SetupVoteProbe(ByRef oSystemTestingProbe As ctlBlockSystemTestingProbe, ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nLookBack As Integer)
            oSystemTestingProbe.SetupVoteProbe(oSignals, dBTEndDate, oDP, nRec, nLookBack)
        End Sub

#Region "Internal Data Structures"
        ''' <summary>
        ''' Per-system runtime data built by InitSystems. The arrays are parallel and indexed by
        ''' parameter number, each NumParameters long. The min, max, increment, default and optimize
        ''' flags come from the parameter rows, and afOptParam is filled by OptimizeSystem. As a
        ''' structure it is copied on assignment, but its arrays and system object are shared by
        ''' reference.
        ''' </summary>
        Friend Structure TypeSystemInfo
            Public ReadOnly oSystem As CSystemBase
            Public sName As String
            Public sDescription As String
            Public bEnabled As Boolean
            Public bAuthorized As Boolean
            Public bForce As Boolean
            Public bOptimize As Boolean
            Public abOptimize() As Boolean
            Public afMinParam() As Single
            Public afMaxParam() As Single
            Public afIncParam() As Single
            Public afOptParam() As Single
            Public afDefParam() As Single
            Public Sub New(ByVal oSystem As CSystemBase)
                Me.oSystem = oSystem
            End Sub
        End Structure

#End Region
    End Class

End Namespace
