' Defines a strategy block that filters the votes already cast for a timeframe with a seasonality
' indicator, keeping only votes whose entry-filter reading at that position strongly agrees with
' the vote's direction code. Four settings (seasonality period, lookback, market-relative flag and
' comparison symbol) travel through a CIni store. SaveINISettings writes them and ApplySettings
' reads them back with defaults, and loading, saving, editing and binary serialization all route
' through that pair, so the two must keep the same section and keys. Analyze turns the settings
' into indicator parameters, asks the indicator for filter data and rewrites the vote line with
' the surviving votes. mbDirty and mdSettingsDate record whether and when the settings last
' changed.
Imports System.Runtime.Serialization
Imports GartaRa
Imports System
Imports System.IO
Imports CallaRo
Imports PelviLix
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports dao

''' <summary>
''' Implements ISerializable, so instead of serializing fields one by one, the whole state is packed
''' into a single CIni value and rebuilt from it.
''' </summary>
<Serializable()>
Public Class CBlockSeasonality
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements ISerializable

    Const ITERATION As Integer = 1000
    Private Const FLT_FLOOR As Single = -3.4028235E+38F

    ''' <summary>
    ''' Defaults come from ApplySettings when the store holds no value: MonthOfYear, not market
    ''' relative, "$SPX" and a lookback of 10.
    ''' </summary>
    Private mnSeasonalityPeriod As enuSeasonalityPeriodicity
    Private mbMarketRelative As Boolean
    Private msSymbol As String
    Private mnLookback As Integer

    ''' <summary>
    ''' Holds the file path, or the database name when loaded through a database; its file name
    ''' without extension appears in progress messages.
    ''' </summary>
    Private msStrategyPath As String
    Private msStrategyDisplayName As String

    ' ====================================================
    ' Constructor - initializes unique ID
    ' ====================================================
    Sub New()
        ' The runtime type name serves as the block ID, so every instance of this class shares it;
        ' the same ID is passed to CIni and names the table DeleteSettings drops.
        msUniqueID = Me.GetType().ToString()
        mbDirty = True

        ' Starts with an empty timeframe list ordered by the CPeriod comparer; SetTimeFrames
        ' replaces it.
        mcolTimeframes = New SortedList(New CPeriod, 5)

    End Sub

    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Runs the normal constructor first so the ID and timeframe list exist before settings are
        ' applied.
        MyClass.New()
        Dim oIni As CIni

        oIni = DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, "")
        ' The restored copy is marked dirty, so the next SaveSettings stamps a fresh settings
        ' date.
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni

        ' All state goes through SaveINISettings, so a new setting survives serialization only if
        ' it is added there and in ApplySettings.
        SaveINISettings(oIni)

        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub


    Public Overrides Function Name() As String
        Return "Seasonality"
    End Function

    Public Overrides Function Description() As String
        Dim sReturn As String
        ' A period value not listed leaves sReturn as Nothing, which VB concatenation treats as
        ' empty, so the text then begins with the line break.
        Select Case mnSeasonalityPeriod
            Case enuSeasonalityPeriodicity.QuarterOfYear : sReturn = "Quarter of Year"
            Case enuSeasonalityPeriodicity.MonthOfYear : sReturn = "Month of Year"
            Case enuSeasonalityPeriodicity.WeekOfYear : sReturn = "Week of Year"
            Case enuSeasonalityPeriodicity.WeekOfQuarter : sReturn = "Week of Quarter"
            Case enuSeasonalityPeriodicity.DayOfMonth : sReturn = "Day of Month"
            Case enuSeasonalityPeriodicity.DayOfWeek : sReturn = "Day of Week"
            Case enuSeasonalityPeriodicity.HourOfWeek : sReturn = "Hour of Week"
            Case enuSeasonalityPeriodicity.HourOfDay : sReturn = "Hour of Day"
        End Select

        sReturn &= vbCrLf & "Seasonal Lookback: " & mnLookback.ToString
        ' The comparison symbol is shown only when the block is market relative.
        If mbMarketRelative Then sReturn &= vbCrLf & msSymbol
        Return sReturn
    End Function

    Public Overrides Function LongDescription() As String
        Return "Performs signal filtering using seasonality indicators"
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
            Return False
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassword As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
        Dim oIni As CIni

        ' If either handle is missing, the plain file path is used; the database name is used only
        ' when both are supplied.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If

        msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassword, oDB)

        ApplySettings(oIni, IO.Path.GetFileNameWithoutExtension(msStrategyPath))
        ' ApplySettings returns 1970-01-01 when no date was stored, so a first load stamps the
        ' current time and writes it back immediately.
        If mdSettingsDate = New Date(1970, 1, 1) Then
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If
        ' A freshly loaded block counts as unchanged.
        mbDirty = False
        oIni.Dispose()

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As CIni
        oIni = New CIni(sPath, msUniqueID)
        goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        ' The date is refreshed only when something changed since the last load or save; an
        ' unchanged block keeps its earlier stamp.
        If mbDirty Then mdSettingsDate = Now

        SaveINISettings(oIni)
        ' Unless resaving, the values are read back from the store just written, so the fields
        ' match what was persisted.
        If Not bReSave Then ApplySettings(oIni, System.IO.Path.GetFileNameWithoutExtension(sPath))

        mbDirty = False

        oIni.Dispose()
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim oEdit As frmBlockSeasonality
        Dim bRet As Boolean
        Dim delAddPS As DelegateAddStrategyFinderParameter
        Dim oCurrentSettings As New CIni
        Dim oOriginalSettings As New CIni
        Dim sOriginalSymbol As String = msSymbol

        ' Without Wizard authorization, a call that supplies a parameter delegate is refused with
        ' a message and returns False before any dialog opens.
        If Not goSecurity.AuthorizedStrategyWizard3 Then
            If Not delAddParam Is Nothing Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
                Return False
            End If
        End If

        mdelAddParam = delAddParam
        oEdit = New frmBlockSeasonality

        oEdit.BlockReadOnly = BlockReadOnly


        ' Snapshot of the settings before editing, compared after OK to decide whether anything
        ' changed.
        SaveINISettings(oCurrentSettings)

        ' The form receives the parameter callback only when a delegate was supplied and the user
        ' is authorized.
        If Not mdelAddParam Is Nothing AndAlso goSecurity.AuthorizedStrategyWizard3() Then
            delAddPS = AddressOf AddStrategyFinderParameters
        Else
            delAddPS = Nothing
        End If
        oEdit.Initialize(mnSeasonalityPeriod, mbMarketRelative, msSymbol, mnLookback, delAddPS)
        bRet = (oEdit.ShowDialog() = Windows.Forms.DialogResult.OK)

        If bRet Then
            oEdit.GetValues(mnSeasonalityPeriod, mbMarketRelative, msSymbol, mnLookback)
            ' The edited values go straight into the fields. A block that was already dirty stays
            ' dirty; otherwise it becomes dirty only when the re-serialized settings differ from
            ' the snapshot.
            If Not mbDirty Then
                SaveINISettings(oOriginalSettings)
                mbDirty = (oCurrentSettings.CompareTo(oOriginalSettings) <> 0)
            End If
            ' The settings date is refreshed on every OK, even when nothing changed.
            mdSettingsDate = Now
        End If

        oEdit.Dispose()
        Return bRet
    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oDB As CADOConnection

        oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oDB.Open()

        ' The connection is closed and disposed even if the drop fails, and a missing table is
        ' left alone.
        Try
            If oDB.TableExists(msUniqueID) Then
                oDB.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If
        Finally
            oDB.Close()
            oDB.Dispose()
        End Try
    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod
        Dim nPC As Integer

        ' Rebuilds the list from the given arrays; any pair that the CPeriod comparer treats as
        ' equal to an earlier one makes SortedList.Add throw.
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For nPC = 0 To nNumPCs - 1
            ' Reads entries by index, so both arrays must hold at least nNumPCs elements.
            oPeriod = New CPeriod(anPeriodicity.GetValue(nPC), anCompression.GetValue(nPC))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next nPC
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        ' These names are the keys SetParameters looks for.
        colList.Add("Seasonality", enuFieldType.cInteger)
        colList.Add("Seasonal Lookback", enuFieldType.cInteger)
        colList.Add("Market Relative", enuFieldType.cBoolean)
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        ' Only keys that are present change a setting; absent keys leave the current value.
        If colList.Contains("Seasonality") Then
            mnSeasonalityPeriod = CType(colList("Seasonality"), enuSeasonalityPeriodicity)
        End If
        If colList.Contains("Seasonal Lookback") Then
            mnLookback = CInt(colList("Seasonal Lookback"))
        End If
        If colList.Contains("Market Relative") Then
            mbMarketRelative = CBool(colList("Market Relative"))
        End If
        ' The date is stamped even when no key matched, and mbDirty is not changed here.
        mdSettingsDate = Now
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        ' do nothing, accepts no blocks
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        ' Button 1 with no shift calls DoAssistant and button 1 with shift value 1 calls
        ' DoVoteProbe; every other combination is ignored.
        If nButton = 1 And nShift = 0 Then
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim oIndi As CIndicatorBase, sIndi As String
        Dim alParamTemp() As Single
        Dim sVote() As Integer, alVote() As Integer
        Dim anTypeVoteLong() As Short
        Dim anTypeVoteShort() As Short
        Dim alVoteLong() As Integer
        Dim alVoteShort() As Integer
        Dim nVoteCount As Integer
        Dim bSignal As Boolean
        Dim oMatrix As CIndicatorLibBase
        Dim lRec As Integer

        ' The four indicator parameters, in order, are the period as its integer code, the
        ' lookback, the market flag and a zero.
        ReDim alParamTemp(4 - 1)
        alParamTemp(0) = CInt(mnSeasonalityPeriod)
        alParamTemp(1) = CSng(mnLookback)
        ' CInt on a Boolean gives -1 for True and 0 for False, so a market-relative block passes
        ' -1.
        alParamTemp(2) = CInt(mbMarketRelative)
        alParamTemp(3) = CSng(0)

        ' sVote receives a direction code for each vote and alVote the value used as that vote's
        ' position in the filter arrays. With no votes there is nothing to filter, and the vote
        ' line is left unchanged.
        oSignals.VotedSignals(nPeriodicity, nCompression, sVote, alVote, Nothing, anTypeVoteLong, anTypeVoteShort)
        If alVote Is Nothing Then Exit Sub

        sIndi = "NSSeasonalityModuleTwo.CDirectionalSeasonalityTwo"

        ' The indicator is created by type name through the global factory; if creation fails, the
        ' votes are left untouched.
        oIndi = DirectCast(gdelCreatePlottable(sIndi), CIndicatorBase)
        If oIndi Is Nothing Then Exit Sub

        ' Copies as many of the prepared values as the indicator reports parameters, then sets the
        ' symbol as the text of parameter 3.
        For lRec = 0 To oIndi.NumParameters - 1
            oIndi.ParameterValue(lRec) = alParamTemp(lRec)
        Next lRec
        oIndi.ParameterValueString(3) = msSymbol

        oMatrix = New GartaRa.CIndicatorLib


        Dim afEntryFilter() As Single
        Dim afNeutralFilter() As Single
        Dim bBetterMatch As Boolean


        ' When the indicator yields no filter data, the vote line is replaced by an empty one
        ' without type arrays, which drops every vote.
        If Not oIndi.GetEntryFilterData(oDP, oMatrix, afEntryFilter, afNeutralFilter, bBetterMatch) Then
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        End If

        ' A code 1 vote survives only above 75 and a code 2 vote only below -75. For example, a
        ' code 1 vote at a position with filter 80 is kept and one at 60 is dropped, while a code
        ' 2 vote at -90 is kept.
        For lRec = 0 To alVote.Length - 1
            bSignal = False
            If sVote(lRec) = 1 Then

                bSignal = afEntryFilter(alVote(lRec)) > 75
            ElseIf sVote(lRec) = 2 Then

                bSignal = afEntryFilter(alVote(lRec)) < -75
            End If

            If bSignal Then
                ' The arrays grow by one element per kept vote, in the original order. alVoteLong
                ' holds the vote's position and alVoteShort its direction code.
                ReDim Preserve alVoteLong(nVoteCount), alVoteShort(nVoteCount)
                alVoteLong(nVoteCount) = alVote(lRec)
                alVoteShort(nVoteCount) = sVote(lRec)

                nVoteCount = nVoteCount + 1
            End If
        Next

        ' If no vote survived, an empty vote line is written, but the type arrays are still passed
        ' on.
        If alVoteLong Is Nothing Then
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, anTypeVoteLong, anTypeVoteShort)
        Else
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, alVoteLong.Length, alVoteShort, alVoteLong, Nothing, anTypeVoteLong, anTypeVoteShort)
        End If
    End Sub

    Public Overrides Function NoOptimization() As Boolean
        Return True
    End Function

    Friend Sub SaveINISettings(ByVal oIni As CIni)
        ' The section and keys must match ApplySettings; the period is stored as its integer code.
        oIni.SaveData("General", "Period", CInt(mnSeasonalityPeriod))
        oIni.SaveData("General", "MarketRelative", mbMarketRelative)
        oIni.SaveData("General", "Symbol", msSymbol)
        oIni.SaveData("General", "Lookback", mnLookback)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    Private Sub ApplySettings(ByVal oIni As CIni, ByVal sStrategy As String)
        ' Each read supplies the default that applies when the key is absent, including the
        ' 1970-01-01 date that LoadSettings treats as "never stamped".
        mnSeasonalityPeriod = CType(oIni.LoadData("General", "Period", CInt(enuSeasonalityPeriodicity.MonthOfYear)), enuSeasonalityPeriodicity)
        mbMarketRelative = oIni.LoadData("General", "MarketRelative", False)
        msSymbol = oIni.LoadData("General", "Symbol", "$SPX")
        mnLookback = oIni.LoadData("General", "Lookback", 10)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", New Date(1970, 1, 1))
    End Sub

    Private Sub DoAssistant()

    End Sub

    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
