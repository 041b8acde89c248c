Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization
Imports CallaRo.modLocalize
Imports PelviLix
Imports PelviLix.modSignals

''' <summary>
''' The "Vote" block: votes the signals of its inputs into a vote line. Its class was in no folder
''' of this part (only its form, control and probe are); written for this project from its callers
''' and from those: the composites (Classic OT, ARM2R2, ARM2R3), the stops, trade-plan and fulcrum
''' blocks and the strategy manager, which set its vote method and lookback and let it vote.
''' The inputs are the children's vote lines (those that passed the ranking) or, for children
''' without one, their passed systems (tracks); with no children, the block's own tracks. A signal
''' is voted on a bar where an input fires, counting each input's latest signal within the lookback
''' (Tolerance) bars; the vote method picks the direction and the conflict resolution decides when
''' both directions fired.
''' </summary>
<Serializable()> Friend Class CBlockVoting
    Inherits CStrategyBlockBase
    Implements ISerializable

    Public Enum enuVoteMethod
        enuAny
        enuAll
        enuPercent
        enuBestRank
        enuBestScore
        ''' <summary>Any, keeping the inputs' whole signal (exits and order bits) on the vote line</summary>
        enuAnyExtended
    End Enum

    Public Enum enuConflictResolution
        enuNoSignal
        enuPercent
        enuIgnore
    End Enum

    ''' <summary>One input of the vote: its signals (sorted by record) and their scores</summary>
    Public Structure TypeVoteData
        Dim sBlock As String
        Dim sSource As String
        Dim nNumSig As Integer
        Dim anSig() As Integer
        Dim anRec() As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim atPatternInfo() As TypePatternSystemInfo
    End Structure

    Private mnTolerance As Integer
    Private mnVoteMethod As enuVoteMethod = enuVoteMethod.enuAny
    Private mfVotePct As Single = 0.5
    Private mnConflictResolution As enuConflictResolution = enuConflictResolution.enuNoSignal
    Private mfConflictPct As Single = 0.5
    Private mbIgnoreReinforcedSignals As Boolean
    Private mbSignalsSources As Boolean

#Region " Constructors "
    Public Sub New()
        MyBase.New()
        msUniqueID = Me.GetType().ToString
        mbDirty = True
    End Sub

    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        msUniqueID = Me.GetType().ToString
        ApplySettings(CType(oData.GetValue("oIni", GetType(CIni)), CIni))
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
#End Region

#Region " Properties "
    ''' <summary>The lookback period: an input's signal counts for this many bars after it fired</summary>
    Friend Property Tolerance() As Integer
        Get
            Return mnTolerance
        End Get
        Set(ByVal value As Integer)
            mnTolerance = value
        End Set
    End Property

    Friend Property VoteMethod() As enuVoteMethod
        Get
            Return mnVoteMethod
        End Get
        Set(ByVal value As enuVoteMethod)
            mnVoteMethod = value
        End Set
    End Property

    ''' <summary>A signal in the direction of the last voted signal is not voted again</summary>
    Friend Property IgnoreReinforcedSignals() As Boolean
        Get
            Return mbIgnoreReinforcedSignals
        End Get
        Set(ByVal value As Boolean)
            mbIgnoreReinforcedSignals = value
        End Set
    End Property

    ''' <summary>Each voted signal keeps the names of the inputs that voted it ("|A|B")</summary>
    Friend Property SignalsSources() As Boolean
        Get
            Return mbSignalsSources
        End Get
        Set(ByVal value As Boolean)
            mbSignalsSources = value
        End Set
    End Property

    Public Overrides Function Name() As String
        Return "Vote"
    End Function

    Public Overrides Function Description() As String
        Return TL("Vote")
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Vote arrays of signals and generate a voteline")
    End Function

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return True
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
#End Region

#Region " Settings "
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String,
                                      ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sDBName As String = If(oDB Is Nothing, sStrategyPath, oDB.Name)
        CallaRo.modMain.goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sDBName), msUniqueID)
        Dim oIni As New CIni(sDBName, msUniqueID, sStrategyPassWord, oDB)
        ApplySettings(oIni)
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If
        oIni.Dispose()
        mbDirty = False
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As New CIni(sPath, msUniqueID)
        CallaRo.modMain.goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        If mbDirty Then mdSettingsDate = Now
        SaveINISettings(oIni)
        mbDirty = False
        oIni.Dispose()
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
        oConn.Open()
        If oConn.TableExists(msUniqueID) Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        oConn.Close()
        oConn.Dispose()
    End Sub

    Private Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("General", "Tolerance", mnTolerance)
        oIni.SaveData("General", "VoteMethod", CInt(mnVoteMethod))
        oIni.SaveData("General", "VotePct", mfVotePct)
        oIni.SaveData("General", "ConflictResolution", CInt(mnConflictResolution))
        oIni.SaveData("General", "ConflictPct", mfConflictPct)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    Private Sub ApplySettings(ByVal oIni As CIni)
        mnTolerance = oIni.LoadData("General", "Tolerance", 0)
        mnVoteMethod = CType(oIni.LoadData("General", "VoteMethod", CInt(enuVoteMethod.enuAny)), enuVoteMethod)
        mfVotePct = oIni.LoadData("General", "VotePct", 0.5F)
        mnConflictResolution = CType(oIni.LoadData("General", "ConflictResolution", CInt(enuConflictResolution.enuNoSignal)), enuConflictResolution)
        mfConflictPct = oIni.LoadData("General", "ConflictPct", 0.5F)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sPath, Nothing, delAddBlock)
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim oUI As New frmBlockVoting
        oUI.BlockReadOnly = BlockReadOnly
        mdelAddParam = delAddParam
        InitUI(oUI.ctlBlockVoting1, False, True, False, If(delAddParam Is Nothing, Nothing, New DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters)))
        Dim bOK As Boolean = (oUI.ShowDialog() = DialogResult.OK)
        If bOK Then GetValuesFromUI(oUI.ctlBlockVoting1)
        oUI.Dispose()
        Return bOK
    End Function

    Friend Sub InitUI(ByVal oCtl As ctlBlockVoting, ByVal bStrategyVoting As Boolean, ByVal bEnableBestScore As Boolean, ByVal bARM2 As Boolean, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        oCtl.Initialize(bStrategyVoting, bEnableBestScore, bARM2, mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct, delAddParam)
    End Sub

    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockVoting)
        Dim oBefore As New CIni, oAfter As New CIni
        SaveINISettings(oBefore)
        oCtl.GetValues(mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct)
        SaveINISettings(oAfter)
        mbDirty = mbDirty Or oAfter.CompareTo(oBefore) <> 0
    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For n As Integer = 0 To nNumPCs - 1
            Dim oPeriod As New CPeriod(anPeriodicity(n), anCompression(n))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        colList.Add("Tolerance", enuFieldType.enuInteger)
        colList.Add("VoteMethod", enuFieldType.enuInteger)
        colList.Add("VotePct", enuFieldType.enuInteger)
        colList.Add("ConflictResolution", enuFieldType.enuInteger)
        colList.Add("ConflictPct", enuFieldType.enuInteger)
    End Sub

    ''' <summary>The percentages come as whole percents (as the control shows them)</summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        If colList.Contains("Tolerance") Then mnTolerance = CInt(colList("Tolerance"))
        If colList.Contains("VoteMethod") Then mnVoteMethod = CType(CInt(colList("VoteMethod")), enuVoteMethod)
        If colList.Contains("VotePct") Then mfVotePct = CSng(colList("VotePct")) / 100
        If colList.Contains("ConflictResolution") Then mnConflictResolution = CType(CInt(colList("ConflictResolution")), enuConflictResolution)
        If colList.Contains("ConflictPct") Then mfConflictPct = CSng(colList("ConflictPct")) / 100
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sStrat As String = If(asStrategy Is Nothing, sBaseStrategy, asStrategy(nIndex))
        Dim sID As String = If(asStrategy Is Nothing, asBaseUniqueID(nIndex), asUniqueID(nIndex))
        Dim oIni As New CIni(modAppUtils.UserAppPath & "\Strategies\" & sStrat & ".ots", sID, "", Nothing)
        ApplySettings(oIni)
        oIni.Dispose()
        If bSaveSettings Then
            Dim sPath As String = modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            DeleteSettings(sPath)
            SaveSettings(sPath, True)
        End If
    End Sub
#End Region

#Region " Analyze "
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer,
                                 ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase,
                                 ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        If oSignals Is Nothing Then Exit Sub
        Dim atData() As TypeVoteData = GetVoteData(oSignals, nPeriodicity, nCompression)
        Dim nEndRec As Integer = lStartRec + lNumRec
        Dim anSig(Math.Max(nEndRec, 1) - 1) As Integer
        Dim atPatternInfo(Math.Max(nEndRec, 1) - 1) As TypePatternSystemInfo
        Dim anLong(Math.Max(nEndRec, 1) - 1) As Short, anShort(Math.Max(nEndRec, 1) - 1) As Short
        Dim colSources As New List(Of String)
        Dim nLastSign As enuSigSign = enuSigSign.enuNone

        For nRec As Integer = lStartRec To nEndRec - 1
            Dim tProbe As ctlBlockVotingProbe.tVotingProbe = Nothing
            Dim nSig As Integer, nScore As Short, sSource As String = Nothing, sSystem As String = Nothing
            Dim nSign As enuSigSign = VoteAt(atData, nRec, tProbe, nSig, nScore, sSource, sSystem)
            If nSign = enuSigSign.enuNone Then Continue For
            If mbIgnoreReinforcedSignals AndAlso nSign = nLastSign Then Continue For
            nLastSign = nSign
            anSig(nRec) = nSig
            atPatternInfo(nRec) = New TypePatternSystemInfo(sSystem, nRec, enuPatternPower.enuPatternPowerOff)
            If nSign = enuSigSign.enuLong Then anLong(nRec) = nScore Else anShort(nRec) = nScore
            colSources.Add(sSource)
        Next
        oSignals.SetVoteLineRange(nPeriodicity, nCompression, lStartRec, lNumRec, anSig, atPatternInfo, anLong, anShort)
        If mbSignalsSources Then oSignals.SetVoteLineSource(nPeriodicity, nCompression, colSources.Count, colSources.ToArray())
        anScoreLong = anLong
        anScoreShort = anShort
    End Sub

    ''' <summary>
    ''' The inputs: each child that has a vote line and passed, else each passed (or forced) system
    ''' of a child in this timeframe; with no children, this block's own systems
    ''' </summary>
    Private Function GetVoteData(ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As TypeVoteData()
        Dim colData As New List(Of TypeVoteData)
        If oSignals.NumChildSignals = 0 Then
            AddTracks(oSignals, nPeriodicity, nCompression, colData)
        Else
            For nChild As Integer = 0 To oSignals.NumChildSignals - 1
                Dim oChild As CVotingSignalsBase = oSignals.ChildSignals(nChild)
                If oChild Is Nothing Then Continue For
                If oChild.HasVote Then
                    If Not oChild.VotedPassed Then Continue For
                    Dim t As New TypeVoteData With {.sBlock = oChild.UniqueId, .sSource = oChild.UniqueId}
                    Dim anRecLong() As Short = Nothing, anRecShort() As Short = Nothing
                    t.nNumSig = oChild.VotedSignals(nPeriodicity, nCompression, t.anSig, t.anRec, t.atPatternInfo, anRecLong, anRecShort)
                    ' The vote line's scores are kept by record; an input's are kept by signal
                    ReDim t.anLongScore(Math.Max(t.nNumSig, 1) - 1), t.anShortScore(Math.Max(t.nNumSig, 1) - 1)
                    For n As Integer = 0 To t.nNumSig - 1
                        If anRecLong IsNot Nothing AndAlso t.anRec(n) < anRecLong.Length Then t.anLongScore(n) = anRecLong(t.anRec(n))
                        If anRecShort IsNot Nothing AndAlso t.anRec(n) < anRecShort.Length Then t.anShortScore(n) = anRecShort(t.anRec(n))
                    Next
                    If t.nNumSig > 0 Then colData.Add(t)
                ElseIf oChild.HasTracks Then
                    AddTracks(oChild, nPeriodicity, nCompression, colData)
                End If
            Next
        End If
        Return colData.ToArray()
    End Function

    Private Sub AddTracks(ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal colData As List(Of TypeVoteData))
        For nTrack As Integer = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
            Dim t As New TypeVoteData With {.sBlock = oSignals.UniqueId}
            Dim bPassed, bForced As Boolean, nSysPeriodicity As enuPeriodicity, nSysCompression As Short, nColor As Integer
            t.nNumSig = oSignals.TrackSignals(nPeriodicity, nCompression, nTrack, t.sSource, bPassed, bForced, nSysPeriodicity, nSysCompression, t.anSig, t.anRec, t.atPatternInfo, nColor)
            If (bPassed Or bForced) AndAlso t.nNumSig > 0 AndAlso nSysPeriodicity = nPeriodicity AndAlso nSysCompression = nCompression Then colData.Add(t)
        Next
    End Sub

    ''' <summary>
    ''' Votes bar nRec: each input's latest signal within the lookback counts once. Returns the
    ''' voted direction (enuNone where no input fired on the bar in that direction, or the vote or
    ''' the conflict resolution refused it), with the signal to write, its score, the voting inputs
    ''' ("|A|B") and the deciding input's name; tProbe gets the counts and both steps' directions.
    ''' </summary>
    Private Function VoteAt(ByVal atData() As TypeVoteData, ByVal nRec As Integer, ByRef tProbe As ctlBlockVotingProbe.tVotingProbe,
                            ByRef nSig As Integer, ByRef nScore As Short, ByRef sSources As String, ByRef sSystem As String) As enuSigSign
        Dim anSign(atData.Length - 1) As enuSigSign, anScore(atData.Length - 1) As Short, anIndex(atData.Length - 1) As Integer
        Dim nFreshLong, nFreshShort As Integer
        Dim nBest As Integer = -1
        tProbe.nSources = atData.Length
        tProbe.atData = atData
        For nData As Integer = 0 To atData.Length - 1
            anIndex(nData) = LatestSignal(atData(nData), nRec)
            If anIndex(nData) < 0 Then Continue For
            With atData(nData)
                anSign(nData) = SigSign(.anSig(anIndex(nData)))
                If anSign(nData) = enuSigSign.enuLong Then
                    tProbe.nLongs = CShort(tProbe.nLongs + 1)
                    If .anLongScore IsNot Nothing Then anScore(nData) = .anLongScore(anIndex(nData))
                ElseIf anSign(nData) = enuSigSign.enuShort Then
                    tProbe.nShorts += 1
                    If .anShortScore IsNot Nothing Then anScore(nData) = .anShortScore(anIndex(nData))
                End If
                If .anRec(anIndex(nData)) = nRec Then
                    If anSign(nData) = enuSigSign.enuLong Then nFreshLong += 1
                    If anSign(nData) = enuSigSign.enuShort Then nFreshShort += 1
                End If
            End With
        Next
        If nFreshLong + nFreshShort = 0 Then Return enuSigSign.enuNone

        ' The vote method's direction (on a tie, that of the inputs firing on this bar)
        Dim nTie As enuSigSign = If(nFreshLong >= nFreshShort, enuSigSign.enuLong, enuSigSign.enuShort)
        Dim nDir As enuSigSign = enuSigSign.enuNone
        Select Case mnVoteMethod
            Case enuVoteMethod.enuAny, enuVoteMethod.enuAnyExtended
                nDir = Majority(tProbe.nLongs, tProbe.nShorts, nTie)
            Case enuVoteMethod.enuAll
                If tProbe.nLongs = atData.Length Then nDir = enuSigSign.enuLong
                If tProbe.nShorts = atData.Length Then nDir = enuSigSign.enuShort
            Case enuVoteMethod.enuPercent
                Dim bLong As Boolean = tProbe.nLongs > 0 AndAlso tProbe.nLongs >= mfVotePct * atData.Length
                Dim bShort As Boolean = tProbe.nShorts > 0 AndAlso tProbe.nShorts >= mfVotePct * atData.Length
                If bLong And bShort Then
                    nDir = Majority(tProbe.nLongs, tProbe.nShorts, nTie)
                ElseIf bLong Then
                    nDir = enuSigSign.enuLong
                ElseIf bShort Then
                    nDir = enuSigSign.enuShort
                End If
            Case enuVoteMethod.enuBestRank
                ' The inputs stand in rank order (the ranking block sorts them)
                nBest = Array.FindIndex(anSign, Function(n) n <> enuSigSign.enuNone)
                If nBest >= 0 Then nDir = anSign(nBest)
            Case enuVoteMethod.enuBestScore
                For nData As Integer = 0 To atData.Length - 1
                    If anSign(nData) <> enuSigSign.enuNone AndAlso (nBest < 0 OrElse anScore(nData) > anScore(nBest)) Then nBest = nData
                Next
                If nBest >= 0 Then nDir = anSign(nBest)
        End Select
        tProbe.nVoteMethodSig = nDir

        ' Conflict resolution: where both directions fired within the lookback
        If nDir <> enuSigSign.enuNone AndAlso tProbe.nLongs > 0 AndAlso tProbe.nShorts > 0 Then
            Select Case mnConflictResolution
                Case enuConflictResolution.enuNoSignal
                    nDir = enuSigSign.enuNone
                Case enuConflictResolution.enuPercent
                    Dim nCount As Integer = If(nDir = enuSigSign.enuLong, tProbe.nLongs, tProbe.nShorts)
                    If nCount < mfConflictPct * (tProbe.nLongs + tProbe.nShorts) Then nDir = enuSigSign.enuNone
            End Select
        End If
        tProbe.nConflictResSig = nDir
        ' A vote is made on a bar where an input fires in its direction
        If nDir = enuSigSign.enuLong And nFreshLong = 0 OrElse nDir = enuSigSign.enuShort And nFreshShort = 0 Then Return enuSigSign.enuNone
        If nDir = enuSigSign.enuNone Then Return enuSigSign.enuNone

        nSig = If(nDir = enuSigSign.enuLong, SIG_LONG, SIG_SHORT)
        sSources = ""
        For nData As Integer = 0 To atData.Length - 1
            If anSign(nData) <> nDir Then Continue For
            sSources &= "|" & atData(nData).sSource
            nScore = Math.Max(nScore, anScore(nData))
            If nBest < 0 Then nBest = nData
            ' The extended vote keeps the whole signals of the inputs firing on this bar
            If mnVoteMethod = enuVoteMethod.enuAnyExtended AndAlso atData(nData).anRec(anIndex(nData)) = nRec Then nSig = nSig Or atData(nData).anSig(anIndex(nData))
        Next
        If mnVoteMethod = enuVoteMethod.enuBestScore Then nScore = anScore(nBest)
        sSystem = atData(nBest).sSource
        Return nDir
    End Function

    Private Shared Function Majority(ByVal nLongs As Integer, ByVal nShorts As Integer, ByVal nTie As enuSigSign) As enuSigSign
        If nLongs > nShorts Then Return enuSigSign.enuLong
        If nShorts > nLongs Then Return enuSigSign.enuShort
        Return nTie
    End Function

    ' The index of the input's latest long or short signal in [nRec - Tolerance, nRec], or -1
    Private Function LatestSignal(ByVal tData As TypeVoteData, ByVal nRec As Integer) As Integer
        For n As Integer = tData.nNumSig - 1 To 0 Step -1
            If tData.anRec(n) > nRec Then Continue For
            If tData.anRec(n) < nRec - mnTolerance Then Return -1
            If SigSign(tData.anSig(n)) <> enuSigSign.enuNone Then Return n
        Next
        Return -1
    End Function
#End Region

#Region " Probe and drawing "
    ''' <summary>Shows how bar nRec was voted; nVotedSignal gets the voted direction</summary>
    Friend Sub SetupVoteProbe(ByRef oProbe As ctlBlockVotingProbe, ByVal oSignals As CVotingSignalsBase, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByRef nVotedSignal As enuSigSign)
        Dim tProbe As ctlBlockVotingProbe.tVotingProbe = Nothing
        Dim atData() As TypeVoteData = GetVoteData(oSignals, oDP.Periodicity, oDP.Compression)
        VoteAt(atData, nRec, tProbe, 0, 0, Nothing, Nothing)
        tProbe.nSources = atData.Length
        tProbe.atData = atData
        If oProbe Is Nothing Then oProbe = New ctlBlockVotingProbe
        oProbe.SetupVoteProbe(tProbe, oDP, nRec, mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct)
        nVotedSignal = tProbe.nConflictResSig
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    End Sub
#End Region

End Class
