' Implements an "RT Trading" strategy block that gates long and short signals with up to four
' filters: a session time window, signal quality from pivot price spread against ATR, pivot trend
' direction, and the same trend test on a higher timeframe. Settings live in private fields that
' ApplySettings fills from a CIni and SaveINISettings writes back. Loading, saving, editing,
' serialization and block composition all round-trip through that pair. Analyze builds one mask
' per enabled filter for AddFilter while ANDing every filter into back masks, then adds voted bars
' that pass those back masks to the vote line as long or short votes. SetTimeFrames must run
' before Analyze for the higher-timeframe filter to find a target period.
Option Explicit On
Option Strict On

Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports GartaRa
Imports EvmeRen
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.ComponentModel


''' <summary>
''' Uses custom ISerializable, so only a CIni snapshot of the settings is serialized, not any
''' runtime state.
''' </summary>
<Serializable()> _
Public Class CBlockRTTrading
    Inherits CStrategyBlockBase
    Implements IDisposable, ISerializable

#Region "Private Varialbes"

    ''' <summary>
    ''' Switch for the session-window filter; the window is shrunk from session open and session
    ''' close by the hour/minute offsets below.
    ''' </summary>
    Private mbTimeControls As Boolean

    ''' <summary>
    ''' Offset added to each bar's session start; combined with mnStartMinute into a TimeSpan in
    ''' Analyze.
    ''' </summary>
    Private mnStartHour As Integer
    Private mnStartMinute As Integer
    ''' <summary>
    ''' Offset subtracted from each bar's session close; combined with mnEndMinute into a TimeSpan
    ''' in Analyze.
    ''' </summary>
    Private mnEndHour As Integer
    Private mnEndMinute As Integer

    ''' <summary>
    ''' Signal quality switch; mnQuality is the ATR multiple stored times ten, so 40 means 4.0 ATR.
    ''' </summary>
    Private mbSignalQuality As Boolean
    Private mnQuality As Integer

    ''' <summary>
    ''' Trend confirmation switch; the value is the pivot distance threshold factor stored times
    ''' ten, so 20 gives 2.0.
    ''' </summary>
    Private mbTrendConfirmation As Boolean
    Private mnTrendConfirmationValue As Integer

    ''' <summary>
    ''' Higher-timeframe trend switch. mnTimeframe is a step count in the sorted mcolTimeframes list
    ''' from the primary period's position, and mnTimeframeConfValue is that filter's threshold
    ''' factor times ten.
    ''' </summary>
    Private mbTimeframe As Boolean
    Private mnTimeframe As Integer
    Private mnTimeframeConfValue As Integer

    Private msSymbol As String ' RT Symbol (not comaptible with picking symbol)

    ''' <summary>
    ''' Path of the strategy file or database last loaded, and its file name without extension for
    ''' progress text.
    ''' </summary>
    Private msStrategyPath As String
    Private msStrategyDisplayName As String
#End Region

#Region "Nested Class TypeFilterInfo"

    ''' <summary>
    ''' Public parameter descriptor; the constructor sets only sName, so every other field keeps its
    ''' default (Nothing, 0 or False).
    ''' </summary>
    Public Structure FilterParameters
        Dim sFilterName As String
        Dim sName As String
        Dim fMin As Single
        Dim fMax As Single
        Dim fIncrement As Single
        Dim fDefault As Single

        Dim bOptimize As Boolean

        Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub
    End Structure

    ''' <summary>
    ''' Per-filter record with long/short condition text and paths, compiled VBA filter objects, and
    ''' parallel parameter arrays counted by nNumParameter.
    ''' </summary>
    Private Structure TypeFilterInfo
        Dim sName As String
        Dim bEnabled As Boolean
        Dim bOptimize As Boolean
        Dim sLongCondition As String
        Dim sShortCondition As String
        Dim sLongPath As String
        Dim sShortPath As String
        Dim oLongVBAFunc As CVBAFilter
        Dim oShortVBAFunc As CVBAFilter
        Dim nNumParameter As Integer
        Dim asParamNames() As String
        Dim abOptimize() As Boolean
        Dim afMinParam() As Single
        Dim afMaxParam() As Single
        Dim afIncParam() As Single
        Dim afOptParam() As Single
        Dim afDefParam() As Single

        Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub

        ''' <summary>
        ''' Copies every field except sName into oToFilter. Arrays are copied by reference, so both
        ''' structures then share the same arrays. With bWithVBADelegate, any VBA filter the target
        ''' holds is disposed unless it is the very object being copied in, and then the source's
        ''' filters are shared. Without the flag the target keeps its own filters.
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
                If oToFilter.oLongVBAFunc IsNot Nothing AndAlso oToFilter.oLongVBAFunc IsNot oFromFilter.oLongVBAFunc Then oToFilter.oLongVBAFunc.Dispose()
                If oToFilter.oShortVBAFunc IsNot Nothing AndAlso oToFilter.oShortVBAFunc IsNot oFromFilter.oShortVBAFunc Then oToFilter.oShortVBAFunc.Dispose()
                oToFilter.oLongVBAFunc = oFromFilter.oLongVBAFunc
                oToFilter.oShortVBAFunc = oFromFilter.oShortVBAFunc
            End If

        End Sub

    End Structure

#End Region

#Region "Constructors & Serialization Functions"

    ''' <summary>
    ''' Default state: the unique ID is the runtime type name, which also names this block's
    ''' settings table. The block starts dirty, and an empty CPeriod-ordered timeframe list exists
    ''' so Analyze can query it before SetTimeFrames runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        msUniqueID = Me.GetType.ToString
        mbDirty = True

        mcolTimeframes = New SortedList(New CPeriod, 5)

    End Sub

    ''' <summary>
    ''' Deserialization constructor: runs the default constructor first, then restores settings from
    ''' the CIni stored by GetObjectData. It then marks the block dirty and stamps the settings date
    ''' with the current time, replacing the date just read from the snapshot.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        Dim oIni As CIni

        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni)

        mbDirty = True
        mdSettingsDate = Now

    End Sub

    ''' <summary>
    ''' Serializes settings only: a CIni filled by SaveINISettings, stored under the key oIni that
    ''' the deserialization constructor reads back.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

        Dim oIni As New CIni

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub

#End Region

    Public Overrides Function Name() As String

        Return ("RT Trading")

    End Function

    ''' <summary>
    ''' Builds one line per enabled filter. With all four enabled the text is replaced by All
    ''' filters; with none enabled sDescription is still Nothing and No filters is returned. For
    ''' example, Signal Quality and Trend Confirmation alone give those two names, each followed by
    ''' a line break.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sDescription As String

        If mbTimeControls Then sDescription = "Time Controls" & vbCrLf
        If mbSignalQuality Then sDescription &= "Signal Quality" & vbCrLf
        If mbTrendConfirmation Then sDescription &= "Trend Confirm" & vbCrLf
        If mbTimeframe Then sDescription &= "HT Trend Confirm" & vbCrLf

        If mbTimeControls AndAlso mbSignalQuality AndAlso mbTrendConfirmation AndAlso mbTimeframe Then
            sDescription = "All filters"
        ElseIf (sDescription Is Nothing) Then
            Return ("No filters")
        End If

        Return (sDescription)
    End Function

    Public Overrides Function LongDescription() As String

        Return ("RT Trading")

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ("") ' Return empty symbol to avoid picking another symbol for this block
        End Get
    End Property

    ''' <summary>
    ''' Symbol read from settings, visible inside the assembly, while the public Symbol stays empty.
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            Return (msSymbol)
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0 ' The highest resolution of this block
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return (False)
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return (False) ' Triggers do not use Tracks
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return (True)
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return (True)
        End Get
    End Property

#Region "Settings & Profiles"

    ''' <summary>
    ''' Overload without database objects; it forwards Nothing for both, so the file-path branch is
    ''' taken.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub
    ' LoadSettings
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)

        ' Reads settings through CIni from sStrategyPath, or from the DAO database's own name when
        ' both oDB and oADOConn are supplied; if either is missing, the file path is used. A
        ' CADOConnection is built from the Jet string or the supplied connection, opened only if
        ' closed, and closed and disposed after the load.
        Dim oIni As CIni
        Dim oFile As CADOConnection
        Dim sPath As String

        ' Prepare strategy's full path & display name
        If oDB Is Nothing Or oADOConn Is Nothing Then
            sPath = sStrategyPath
        Else
            sPath = oDB.Name
        End If
        msStrategyPath = sPath
        msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(sPath)

        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

        ' CIni is given msUniqueID, the same name DeleteSettings drops as a table, and the
        ' password and DAO database are passed through.
        oIni = New CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
        If oDB Is Nothing Or oADOConn Is Nothing Then
            oFile = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;" & _
                 "Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                 "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;" & _
                 "Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                 "Persist Security Info=False;Data Source=" & sPath, sStrategyPassWord)
        Else
            oFile = New CADOConnection(oADOConn)
        End If

        If oFile.State = ConnectionState.Closed Then oFile.Open()

        ApplySettings(oIni)
        ' Load Last settings saved date
        If mdSettingsDate = #1/1/1970# Then
            ' 1/1/1970 is the default ApplySettings returns when no SettingsDate is stored; the
            ' current time is then stamped and written back, so later loads see a real date.
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        oFile.Close()
        oFile.Dispose()
        oFile = Nothing

        ' A block freshly loaded from its store matches it, so it is not dirty.
        mbDirty = False
        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Writes all settings to the CIni at sPath. The settings date is refreshed only when the block
    ''' is dirty. Without bReSave the written values are read straight back through ApplySettings,
    ''' so the fields end up exactly as stored. With bReSave only the write happens.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        If mbDirty Then mdSettingsDate = Now

        If bReSave Then
            SaveINISettings(oIni)
        Else
            SaveINISettings(oIni)
            ApplySettings(oIni)
        End If

        mbDirty = False
        oIni.Dispose()
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Shows the settings dialog and returns True only when it closes with OK. A user who fails the
    ''' RT authorization check gets a message and False. A snapshot taken before the dialog is
    ''' compared with one taken after, to decide whether the edit changed anything.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        Dim frmSettings As New frmBlockRTTrading
        Dim oIni1 As New CIni
        Dim oIni2 As New CIni
        Dim bCancel As Boolean

        If Not goSecurity.AuthorizedRTX3() Then
            MsgBox(TL("You're not authorized to use RT Trading."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
            Return (False)
        End If

        ' Save Current Settings to compare later
        mdelAddParam = delAddParam
        ' When a finder delegate is supplied, the block is shown read-only and the dialog receives
        ' a delegate bound to AddStrategyFinderParameters; otherwise it receives Nothing.
        frmSettings.BlockReadOnly = mdelAddParam IsNot Nothing
        SaveINISettings(oIni1)

        Dim oDelegateAddStrategyFinderParameter As DelegateAddStrategyFinderParameter

        If mdelAddParam IsNot Nothing Then oDelegateAddStrategyFinderParameter = New DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters)

        frmSettings.Initialize(sPath, msUniqueID, mbTimeControls, mnStartHour, mnStartMinute, mnEndHour, mnEndMinute, mbSignalQuality, mnQuality, mbTrendConfirmation, mnTrendConfirmationValue, mbTimeframe, mnTimeframe, mnTimeframeConfValue, oDelegateAddStrategyFinderParameter)

        ' bCancel holds True when the dialog returned OK, and that value drives both the copy-back
        ' of values and the return.
        bCancel = frmSettings.ShowDialog = DialogResult.OK

        If bCancel Then

            frmSettings.GetValues(mbTimeControls, mnStartHour, mnStartMinute, mnEndHour, mnEndMinute, mbSignalQuality, mnQuality, mbTrendConfirmation, mnTrendConfirmationValue, mbTimeframe, mnTimeframe, mnTimeframeConfValue)

            ' A block that is already dirty stays dirty; otherwise it becomes dirty only if the
            ' two CIni snapshots differ. The settings date below is stamped on every OK, even when
            ' nothing changed.
            If Not (mbDirty) Then
                SaveINISettings(oIni2)
                ' If the new settings are different from the old ones
                ' set dirty flag
                mbDirty = (oIni1.CompareTo(oIni2) <> 0)
            End If

            ' Store at which moment settings where changed for the last time
            mdSettingsDate = Now
        End If

        frmSettings.Dispose()

        Return (bCancel)

    End Function

    ''' <summary>
    ''' Removes this block's stored settings by dropping the table named msUniqueID from the Jet
    ''' file at sPath; a file without that table is left as it is.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Dim oFile As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;" & _
                               "Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                               "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;" & _
                               "Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                               "Persist Security Info=False;Data Source=" & sPath)

        oFile.Open()

        If oFile.TableExists(msUniqueID) Then
            oFile.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        End If

        oFile.Close()
        oFile.Dispose()

    End Sub

#End Region

    ' SetTimeFrames
    ' SPECIFIES THE REQUIRED TIMEFRAMES FOR VOTING
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim oTimeframe As CPeriod
        Dim i As Integer

        ' Rebuilds the timeframe list from the first nNumPCs entries of both arrays, keyed and
        ' ordered by the CPeriod comparer. Analyze finds the primary period in this order and
        ' steps mnTimeframe places to reach the higher timeframe, so the order matters. Adding the
        ' same period twice makes SortedList.Add throw.
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For i = 0 To nNumPCs - 1
            oTimeframe = New CPeriod(CType(anPeriodicity.GetValue(i), enuPeriodicity), CType(anCompression.GetValue(i), Short))
            mcolTimeframes.Add(oTimeframe, oTimeframe)
        Next i

    End Sub

    ' GetParameterList
    ' POPULATES A SORTEDLIST WITH THE EXTERNAL PARAMETERS AND THEIR TYPE (ENUFIELDTYPE)
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        ' Keys here must match those SetParameters reads. The three Value entries are reported as
        ' Single because SetParameters multiplies them by ten before storing. SortedList.Add
        ' throws if colList already holds any of these keys.
        colList.Add("Time Controls", enuFieldType.ftBoolean)
        colList.Add("Start Hour", enuFieldType.ftInteger)
        colList.Add("Start Minute", enuFieldType.ftInteger)
        colList.Add("End Hour", enuFieldType.ftInteger)
        colList.Add("End Minute", enuFieldType.ftInteger)
        colList.Add("Signal Quality", enuFieldType.ftBoolean)
        colList.Add("Signal Quality Value", enuFieldType.ftSingle)
        colList.Add("Trend Confirmation", enuFieldType.ftBoolean)
        colList.Add("Trend Confirmation Value", enuFieldType.ftSingle)
        colList.Add("Higher Timeframe Trend Confirmation", enuFieldType.ftBoolean)
        colList.Add("Timeframe", enuFieldType.ftInteger)
        colList.Add("Higher Timeframe Trend Confirmation Value", enuFieldType.ftSingle)

    End Sub

    ' CLIENT CALLED METHODS : enability to set the value of external parameters
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

        ' Every key is optional; an absent key leaves its field unchanged.
        If colList.Contains("Time Controls") Then mbTimeControls = CBool(colList.Item("Time Controls"))

        If colList.Contains("Start Hour") Then mnStartHour = CInt(colList.Item("Start Hour"))
        If colList.Contains("Start Minute") Then mnStartMinute = CInt(colList.Item("Start Minute"))
        If colList.Contains("End Hour") Then mnEndHour = CInt(colList.Item("End Hour"))
        If colList.Contains("End Minute") Then mnEndMinute = CInt(colList.Item("End Minute"))

        If colList.Contains("Signal Quality") Then mbSignalQuality = CBool(colList.Item("Signal Quality"))
        ' Scaled by ten to the stored form: 4.0 becomes 40, and Analyze divides by ten again.
        If colList.Contains("Signal Quality Value") Then mnQuality = CInt(CSng(colList.Item("Signal Quality Value")) * 10)

        If colList.Contains("Trend Confirmation") Then mbTrendConfirmation = CBool(colList.Item("Trend Confirmation"))
        If colList.Contains("Trend Confirmation Value") Then mnTrendConfirmationValue = CInt(CSng(colList.Item("Trend Confirmation Value")) * 10)

        If colList.Contains("Higher Timeframe Trend Confirmation") Then mbTimeframe = CBool(colList.Item("Higher Timeframe Trend Confirmation"))
        If colList.Contains("Timeframe") Then mnTimeframe = CInt(colList.Item("Timeframe"))
        If colList.Contains("Higher Timeframe Trend Confirmation Value") Then mnTimeframeConfValue = CInt(CSng(colList.Item("Higher Timeframe Trend Confirmation Value")) * 10)

        ' Any call stamps the settings date, even one that matched no keys.
        mdSettingsDate = Now

    End Sub

    ''' <summary>
    ''' Loads the settings of block nIndex from a strategy file and optionally stores them in the
    ''' base strategy's file. If asStrategy is Nothing, the block comes from the base strategy using
    ''' asBaseUniqueID; otherwise asStrategy and asUniqueID give the strategy name and ID at the
    ''' same index.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sPath As String
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim oTempIni As CIni

        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' Load Block settings in a temp Ini object
        sPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        ' Strategy files live under UserAppPath\Strategies with an .ots extension; no password or
        ' database is passed.
        oTempIni = New CIni(sPath, sUniqueID, "", Nothing)
        ApplySettings(oTempIni)

        oTempIni.Dispose()

        ' Save the final Block settings in the composite strategy file
        If bSaveSettings Then
            ' Old settings are dropped first so the table is written fresh; SaveSettings with
            ' bReSave True only writes and does not reload.
            sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"

            ' Delete previous block settings (if any)
            DeleteSettings(sPath)
            ' Save final block settings
            SaveSettings(sPath, True)
        End If
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

    End Sub

    ''' <summary>
    ''' A left click with no modifier runs DoAssistant; a left click with shift value 1 runs
    ''' DoVoteProbe at lRec. Any other combination does nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

        If nButton = 1 And nShift = 0 Then ' Left Mouse Button
            Call DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            Call DoVoteProbe(oDP, oSignals, lRec)
        End If

    End Sub

    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oResults As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Return (Nothing)
    End Function

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    End Sub

    ' NAME : Analyze
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        ' Builds per-filter masks and the vote line. Each later filter resets abLong/abShort to
        ' True before filling them, so AddFilter receives that filter's verdict alone.
        ' abBackLong/abBackShort are only ever cleared, so they end as the AND of every enabled
        ' filter, and only they gate the final votes. All masks span oDP.NumRec, the full series.
        Dim nRec As Integer
        Dim nDirection As Integer
        Dim nOrder As Integer
        Dim fPrice As Single

        Dim oIndi As New CIndicatorLib
        Dim abLong(oDP.NumRec - 1) As Boolean
        Dim abShort(oDP.NumRec - 1) As Boolean
        Dim abBackLong(oDP.NumRec - 1) As Boolean
        Dim abBackShort(oDP.NumRec - 1) As Boolean
        Dim adtTradTime As Date
        Dim adtCloseTime As Date
        Dim afDates() As Date
        Dim nStartOfDay As Integer
        Dim nEndOfDay As Integer
        Dim fDistThresholdFactor As Single
        Dim nDistSign As Single
        Dim i As Integer
        Dim afATR(oDP.NumRec - 1) As Single
        Dim nEndOfBase As Integer
        Dim nNumRecBase As Integer
        Dim anPivotDirection() As Integer
        Dim anPivotBarsSinceDirection() As Integer
        Dim afTempPriceBuffer() As Single
        Dim afTempSlopeBuffer() As Single
        Dim bIsPivot As Boolean
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim nNumRecTimeframe As Integer
        Dim oHTCTimeframe As CPeriod
        Dim odp_Timeframe As CNSDPBase
        Dim nTFCompression As Integer

        Dim anTL() As Integer
        Dim anSL() As Integer


        ' Prepare vote line
        Dim nNumVotes As Integer
        Dim anVBars As Integer()
        Dim anVLongs As Integer()


        ' Without RT authorization nothing is written to oSignals or the score arrays.
        If Not goSecurity.AuthorizedRTX3() Then Exit Sub

        ' Fill both backup long & backup short array's assuming all is OK
        For i = 0 To oDP.NumRec - 1
            ' Every bar starts allowed on both sides, so with no filter enabled the back masks
            ' stay all True.
            abLong(i) = True
            abShort(i) = True
            abBackLong(i) = True
            abBackShort(i) = True
        Next

        ' ####################################################################
        ' Apply Filters
        If mbTimeControls Then
            Dim tp As INSTradePeriodPC
            Dim tsStartHour As TimeSpan
            Dim tsEndHour As TimeSpan

            ' Daily trade period of the data; its MakeTradeDate and MakeCloseDate give each bar's
            ' session start and close, which the offsets then shrink.
            tp = CType(oDP.TradePeriod(enuPeriodicity.DAY_, 1), INSTradePeriodPC)
            tsStartHour = New TimeSpan(mnStartHour, mnStartMinute, 0)
            tsEndHour = New TimeSpan(mnEndHour, mnEndMinute, 0)

            afDates = oDP.ArrDate

            ' Calulate start/end of day for successive days
            For i = 0 To oDP.NumRec - 1
                adtTradTime = tp.MakeTradeDate(afDates(i)).Add(tsStartHour)
                adtCloseTime = tp.MakeCloseDate(afDates(i)).Subtract(tsEndHour)

                ' A bar is blocked on both sides outside session start plus start offset through
                ' session close minus end offset. For example, if MakeTradeDate gives 09:30 and
                ' MakeCloseDate gives 16:00, the default 1:00 offsets allow only 10:30 to 15:00
                ' inclusive.
                If afDates(i) < adtTradTime OrElse afDates(i) > adtCloseTime Then
                    abLong(i) = False
                    abBackLong(i) = False
                    abShort(i) = False
                    abBackShort(i) = False
                End If
            Next
            ' This is the first filter to run, so its per-filter masks equal the back masks at
            ' this point.
            oSignals.AddFilter(nPeriodicity, nCompression, "Time Controls", "Time", lNumRec, abLong, abShort)
        End If

        ' Primary price arrays; the higher-timeframe section later points these variables at the
        ' other series.
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' ####################################################################
        ' Signal Quality Filter
        If mbSignalQuality Then
            ' Definitions
            Dim fWidest As Single
            Dim fNarrowest As Single

            ' Quality setup: 40-bar Wilder volatility, pivots starting at bar 81 (2*40+1), and
            ' two-slot buffers read at index 0. With 81 or fewer records the filter leaves every
            ' bar allowed.
            nEndOfBase = 40
            nNumRecBase = 0
            fDistThresholdFactor = 1
            nStartOfDay = 2 * nEndOfBase + 1

            ' Initialize
            For i = 0 To oDP.NumRec - 1
                abLong(i) = True
                abShort(i) = True
            Next

            If nStartOfDay <= oDP.NumRec - 1 Then
                ReDim anPivotDirection(0 To nNumRecBase + 1)
                ReDim anPivotBarsSinceDirection(0 To nNumRecBase + 1)
                ReDim afTempPriceBuffer(0 To nNumRecBase + 1)
                ReDim afTempSlopeBuffer(0 To nNumRecBase + 1)
                ' If the volatility calculation returns False, no bar is blocked by this filter.
                If oIndi.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nEndOfBase, afATR) Then
                    oIndi.indInitializeWTPivots(afHigh, afLow, afClose, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, bIsPivot, nNumRecBase, nStartOfDay)

                    ' Bars before nStartOfDay are never tested and stay allowed.
                    For nEndOfDay = nStartOfDay To oDP.NumRec - 1

                        oIndi.indWTPivots(afHigh(nEndOfDay), afLow(nEndOfDay), afClose(nEndOfDay), afClose, nEndOfDay, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, fDistThresholdFactor, bIsPivot, afATR)

                        ' On a pivot, the two bounds are taken from slot nNumRecBase of the
                        ' buffers and kept for later bars until the next pivot.
                        If bIsPivot Then
                            fWidest = afTempPriceBuffer(nNumRecBase)
                            fNarrowest = afTempSlopeBuffer(nNumRecBase)
                            bIsPivot = False
                        End If

                        ' Blocks both sides when fNarrowest minus fWidest is at most the 40-bar
                        ' ATR times mnQuality/10. For example, ATR 1.5 and mnQuality 40 give a
                        ' limit of 6.0, so a gap of 5 blocks the bar and a gap of 7 passes. Before
                        ' the first pivot both values are 0, so the bar is blocked whenever the
                        ' limit is zero or more.
                        If fNarrowest - fWidest <= (oDP.ATREx(nEndOfDay, 40) * (mnQuality / 10)) Then
                            abLong(nEndOfDay) = False
                            abBackLong(nEndOfDay) = False
                            abShort(nEndOfDay) = False
                            abBackShort(nEndOfDay) = False
                        End If
                    Next
                End If
            End If

            oSignals.AddFilter(nPeriodicity, nCompression, "Signal Quality", "Sig Quality", lNumRec, abLong, abShort)
        End If
        ' ####################################################################
        ' Trend Confirmation
        If mbTrendConfirmation Then
            For i = 0 To oDP.NumRec - 1
                abLong(i) = True
                abShort(i) = True
            Next

            ' Trend setup: 100-bar volatility, pivots starting at bar 201, five-slot buffers (0 to
            ' 4), and threshold mnTrendConfirmationValue/10, so the default 20 gives 2.0. More
            ' than 201 records are needed; otherwise every bar passes.
            nEndOfBase = 100
            nNumRecBase = 3
            fDistThresholdFactor = CSng(mnTrendConfirmationValue / 10)
            nStartOfDay = 2 * nEndOfBase + 1

            If nStartOfDay < oDP.NumRec Then
                ReDim anPivotDirection(0 To nNumRecBase + 1)
                ReDim anPivotBarsSinceDirection(0 To nNumRecBase + 1)
                ReDim afTempPriceBuffer(0 To nNumRecBase + 1)
                ReDim afTempSlopeBuffer(0 To nNumRecBase + 1)
                If oIndi.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nEndOfBase, afATR) Then
                    oIndi.indInitializeWTPivots(afHigh, afLow, afClose, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, bIsPivot, nNumRecBase, nStartOfDay)

                    For nEndOfDay = nStartOfDay To oDP.NumRec - 1
                        oIndi.indWTPivots(afHigh(nEndOfDay), afLow(nEndOfDay), afClose(nEndOfDay), afClose, nEndOfDay, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, fDistThresholdFactor, bIsPivot, afATR)

                        ' A pivot with direction 1 sets nDistSign to -1, and direction -1 sets it
                        ' to 1; any other direction keeps the previous sign. The sign persists for
                        ' later bars.
                        If bIsPivot Then
                            If nDirection = 1 Then
                                nDistSign = -1
                                bIsPivot = False
                            ElseIf nDirection = -1 Then
                                nDistSign = 1
                                bIsPivot = False
                            End If
                        End If

                        ' Both statements after Then belong to the single-line If. Long is allowed
                        ' only while nDistSign is -1 and short only while it is 1, so the initial
                        ' 0 blocks both sides until the first pivot. Bars before 201 stay allowed.
                        If nDistSign <> -1 Then abLong(nEndOfDay) = False : abBackLong(nEndOfDay) = False
                        If nDistSign <> 1 Then abShort(nEndOfDay) = False : abBackShort(nEndOfDay) = False
                    Next
                End If
            End If
            oSignals.AddFilter(nPeriodicity, nCompression, "Trend Confirmation", "Trend Conf", lNumRec, abLong, abShort)
        End If

        ' ####################################################################
        ' Timeframe
        'Timeframes comparable to primary DP:
        'Daily:
        '60min, 45, 30, 15, 10, 5
        '240min, 120, 80, 40, 60, 20  
        '1440 min, 720, 480, 240, 400, 200
        '10080, 5040, 3360, 1680, 1200, 600

        If mbTimeframe Then
            For i = 0 To oDP.NumRec - 1
                abLong(i) = True
                abShort(i) = True
            Next

            'Find current timeframe and Check is next timeframe > current timeframe
            nNumRecTimeframe = mcolTimeframes.IndexOfKey(New CPeriod(oDP.Periodicity, oDP.Compression)) + mnTimeframe
            ' Index 0 or an index past the list, a non-time-based period, missing data, or 201 or
            ' fewer higher-timeframe records each leave every bar allowed on both sides for this
            ' filter.
            If nNumRecTimeframe <= 0 OrElse nNumRecTimeframe >= mcolTimeframes.Count Then
                'nothing
            Else
                oHTCTimeframe = CType(mcolTimeframes.GetByIndex(nNumRecTimeframe), CPeriod)
                If (oHTCTimeframe.TimeBased = False) Then
                    'nothing
                Else
                    'Calculate the next timeframe
                    odp_Timeframe = oDP.GetDPEx(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oHTCTimeframe.Periodicity, oHTCTimeframe.Compression)
                    If (odp_Timeframe Is Nothing) Then
                        'nothing
                    Else
                        'Calculate Trend Conf
                        nEndOfBase = 100
                        nNumRecBase = 3
                        fDistThresholdFactor = CSng(mnTimeframeConfValue / 10)
                        ' Holds 201, the first higher-timeframe record evaluated; the higher
                        ' series must have more records than this.
                        nTFCompression = nEndOfBase * 2 + 1
                        If nTFCompression >= odp_Timeframe.NumRec Then
                            'nothing
                        Else
                            ReDim anPivotDirection(0 To nNumRecBase + 1)
                            ReDim anPivotBarsSinceDirection(0 To nNumRecBase + 1)
                            ReDim afTempPriceBuffer(0 To nNumRecBase + 1)
                            ReDim afTempSlopeBuffer(0 To nNumRecBase + 1)

                            afHigh = odp_Timeframe.ArrHigh
                            afLow = odp_Timeframe.ArrLow
                            afClose = odp_Timeframe.ArrClose

                            If Not oIndi.indWildersVolatility(0, odp_Timeframe.NumRec, afHigh, afLow, afClose, nEndOfBase, afATR) Then
                                'nothing
                            Else
                                'Initialize Pivots
                                oIndi.indInitializeWTPivots(afHigh, afLow, afClose, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, bIsPivot, nNumRecBase, nTFCompression)

                                'Pre-Calculation
                                For i = 0 To oDP.NumRec - 1
                                    ' Primary bars dated before higher-timeframe record 202 get no
                                    ' trend verdict and are blocked on both sides. The loop leaves
                                    ' i at the first primary bar on or after that date. If the
                                    ' higher series has no record 202, every primary bar is
                                    ' blocked, i ends at oDP.NumRec, and the later assignment loop
                                    ' does nothing.
                                    If nTFCompression + 1 < odp_Timeframe.NumRec AndAlso oDP.Date(i) >= odp_Timeframe.Date(nTFCompression + 1) Then Exit For
                                    abLong(i) = False
                                    abBackLong(i) = False
                                    abShort(i) = False
                                    abBackShort(i) = False
                                Next

                                'Real Calculate
                                For nEndOfDay = nTFCompression To odp_Timeframe.NumRec - 1
                                    oIndi.indWTPivots(afHigh(nEndOfDay), afLow(nEndOfDay), afClose(nEndOfDay), afClose, nEndOfDay, nDirection, fPrice, nOrder, anPivotDirection, afTempPriceBuffer, anPivotBarsSinceDirection, afTempSlopeBuffer, fDistThresholdFactor, bIsPivot, afATR)

                                    If bIsPivot Then
                                        If nDirection = 1 Then
                                            nDistSign = -1
                                            bIsPivot = False
                                        ElseIf nDirection = -1 Then
                                            nDistSign = 1
                                            bIsPivot = False
                                        End If
                                    End If

                                    ' Applies the verdict of higher record n to primary bars dated
                                    ' from record n+1 up to before record n+2. For example, after
                                    ' record 201 it covers bars from the date of 202 to before
                                    ' 203. For the second-last record the upper bound is dropped,
                                    ' and for the last both bounds are dropped, so it takes all
                                    ' remaining bars. The loop stops at the first bar outside the
                                    ' range, and i never moves back.
                                    Do While i < oDP.NumRec AndAlso _
                                             (nEndOfDay >= odp_Timeframe.NumRec - 1 OrElse oDP.Date(i) >= odp_Timeframe.Date(nEndOfDay + 1)) AndAlso _
                                             (nEndOfDay >= odp_Timeframe.NumRec - 2 OrElse oDP.Date(i) < odp_Timeframe.Date(nEndOfDay + 2))
                                        ' Same sign rule as trend confirmation: long needs -1 and
                                        ' short needs 1.
                                        If nDistSign <> -1 Then abLong(i) = False : abBackLong(i) = False
                                        If nDistSign <> 1 Then abShort(i) = False : abBackShort(i) = False
                                        i += 1
                                    Loop
                                Next

                            End If
                        End If
                    End If
                End If
            End If

            oSignals.AddFilter(nPeriodicity, nCompression, "Higher Timeframe Trend Confirmation", "HTTC", lNumRec, abLong, abShort)

        End If

        ' Retrieves the voted bars and their long flags for the primary period into anVBars and
        ' anVLongs, passing the score arrays along.
        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anVBars, anVLongs, Nothing, anScoreLong, anScoreShort)

        ' Creates the Vote Methods VoteLine
        If Not anVBars Is Nothing AndAlso anVLongs.Length > 0 Then
            ' Scans every record. IsVotedRec decides for each side whether nRec is a voted bar,
            ' and AddSignal appends it through anTL/anSL and counts it in nNumVotes.
            For nRec = 0 To oDP.NumRec - 1
                ' A bar that passes the long back mask is tested as a long vote, and a bar
                ' that passes the short back mask is tested as a short vote. A bar passing
                ' both masks is tested on both sides.
                If abBackLong(nRec) Then
                    If IsVotedRec(nRec, anVBars, anVLongs, True) = True Then AddSignal(nRec, True, anTL, anSL, nNumVotes)
                End If
                If abBackShort(nRec) Then
                    If IsVotedRec(nRec, anVBars, anVLongs, False) = True Then AddSignal(nRec, False, anTL, anSL, nNumVotes)
                End If
            Next

            ' Save Filtered Back signals so they can be used by other strategies/Portfolios if needed.
            oSignals.SetVotedFilter(nPeriodicity, nCompression, lNumRec, abBackLong, abBackShort)

            ' If no vote was added, anTL is still Nothing and an empty vote line of count 0 is
            ' stored; otherwise anSL's length gives the count.
            If anTL Is Nothing Then
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, anScoreLong, anScoreShort)
            Else
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, anSL.Length, anTL, anSL, Nothing, anScoreLong, anScoreShort)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports that this block takes no part in optimization.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Return (True)
    End Function

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Return (Name())
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return (enumNotifyPriority.LOW)
        End Get
    End Property

    ''' <summary>
    ''' Writes every setting under section General. Keys must match ApplySettings; the
    ''' higher-timeframe switch, for example, is stored as HTCTrend. Values are stored in field
    ''' form, so thresholds stay multiplied by ten.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("General", "TimeControls", mbTimeControls)
        oIni.SaveData("General", "StartHour", mnStartHour)
        oIni.SaveData("General", "StartMinute", mnStartMinute)
        oIni.SaveData("General", "EndHour", mnEndHour)
        oIni.SaveData("General", "EndMinute", mnEndMinute)
        oIni.SaveData("General", "SignalQuality", mbSignalQuality)
        oIni.SaveData("General", "Quality", mnQuality)
        oIni.SaveData("General", "TrendConfirmation", mbTrendConfirmation)
        oIni.SaveData("General", "TrendConfirmationValue", mnTrendConfirmationValue)
        oIni.SaveData("General", "HTCTrend", mbTimeframe)
        oIni.SaveData("General", "HTCConfirmationValue", mnTimeframeConfValue)
        oIni.SaveData("General", "TimeFrame", mnTimeframe)
        oIni.SaveData("General", "Symbol", msSymbol)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

    End Sub

    Friend ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            Return enuHigherTimeframesMethod.RT_TradingSystem_Filtering_Method
        End Get
    End Property

    ''' <summary>
    ''' Reads each setting with a default: all four filters on, 1:00 start and end offsets, quality
    ''' 40, trend 20, higher-timeframe value 15 with offset 1, and an empty symbol. The 1/1/1970
    ''' settings date marks a store without a date, which LoadSettings then replaces.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)

        mbTimeControls = oIni.LoadData("General", "TimeControls", True)

        mnStartHour = oIni.LoadData("General", "StartHour", 1)
        mnStartMinute = oIni.LoadData("General", "StartMinute", 0)
        mnEndHour = oIni.LoadData("General", "EndHour", 1)
        mnEndMinute = oIni.LoadData("General", "EndMinute", 0)

        mbSignalQuality = oIni.LoadData("General", "SignalQuality", True)
        mnQuality = oIni.LoadData("General", "Quality", 40)

        mbTrendConfirmation = oIni.LoadData("General", "TrendConfirmation", True)
        mnTrendConfirmationValue = oIni.LoadData("General", "TrendConfirmationValue", 20)

        mbTimeframe = oIni.LoadData("General", "HTCTrend", True)
        mnTimeframeConfValue = oIni.LoadData("General", "HTCConfirmationValue", 15)
        mnTimeframe = oIni.LoadData("General", "TimeFrame", 1)

        msSymbol = oIni.LoadData("General", "Symbol", "")
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    Private Sub DoAssistant()

    End Sub

    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub

End Class
