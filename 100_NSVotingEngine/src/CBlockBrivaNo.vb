' Acts as a voting block that sends bar data to a local HTTP service through a WebClient and turns
' the service's per-bar replies into long and short vote signals. Its two settings, a profile name
' and a train flag, travel through CIni for every path: loading from a strategy file or database,
' saving, editing in a form, and serializing. LoadSettings must run before analysis, because it
' creates the WebClient, obtains a client ID and builds the reference-symbol cache. The Train pass
' uploads the reference symbols and the strategy's own bars. The Normal pass uploads them as well,
' then reads back one vote code per bar; reference uploads are skipped while their last bar date
' is unchanged.
Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.modMain
Imports PelviLix
Imports dao
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Text
<Serializable()>
Public Class CBlockBrivaNo
    Inherits CStrategyBlockBase
    Implements ISerializable

    Const TIMEOUT As Integer = 10000
    Const URL As String = "http://127.0.0.1/norverix/"
    Const WARMUP As Integer = 500

    ''' <summary>
    ''' Created once by ConnectToNorverix and shared by every request; while it is Nothing, editing,
    ''' training and analysis all return without contacting the service.
    ''' </summary>
    Private moWebClient As WebClient
    ''' <summary>
    ''' ID from the service's connect reply, placed as the first path segment of every upload URL;
    ''' it stays 0 until a connect reply parses as an integer.
    ''' </summary>
    Private mnClientID As Integer
    Private msProfile As String
    Private mbTrain As Boolean
    Private msPath As String
    ''' <summary>
    ''' Cache of reference uploads keyed by "symbol;periodicity;compression", holding the date of
    ''' the last bar sent, so an unchanged series is not uploaded again.
    ''' </summary>
    Private mcolRefSymbols As SortedList(Of String, Date)

#Region "Textual Description"
    ''' <summary>
    ''' Symbols fetched through GetDPEx at the strategy's own timeframe and sent before every
    ''' training or signal upload.
    ''' </summary>
    Private masReferenceSymbols() As String = {"$SPX", "$VIX", "SPY"}
#End Region

#Region "New & Serialize & Dispose"
    ''' <summary>
    ''' The unique ID is the type's full name, so every instance reads and writes the same CIni
    ''' section; a new block starts dirty so that it gets saved.
    ''' </summary>
    Public Sub New()
        msUniqueID = Me.GetType().ToString
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Settings come back as a CIni stored under the key "oIni", the same key GetObjectData writes.
    ''' The settings date is then reset to now, replacing the date ApplySettings loaded. No web
    ''' connection is made here; that happens only in LoadSettings.
    ''' </summary>
    Protected Sub New(oData As SerializationInfo, oContext As StreamingContext)
        Dim oIni As CIni

        oIni = oData.GetValue("oIni", GetType(CIni))
        msUniqueID = Me.GetType().ToString
        Call ApplySettings(oIni)
        mbDirty = True
        mdSettingsDate = Now()
    End Sub

    ''' <summary>
    ''' Serializes a CIni snapshot of the settings rather than the fields themselves, so the client
    ''' ID, web client and reference cache are not carried over.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(oData As SerializationInfo, oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni

        Call SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

#End Region

#Region "CStrategyBlockBase"
#Region "Readonly Properties"
    Public Overrides Function Name() As String
        Return "BrivaNo"
    End Function
    Public Overrides Function Description() As String
        ' A training block shows its profile and then "Train" on a second line; otherwise only the
        ' profile is shown.
        Return msProfile & IIf(mbTrain, vbCrLf & "Train", "")
    End Function
    Public Overrides Function LongDescription() As String
        Return "Interface block for BrivaNo"
    End Function
    Public Overrides ReadOnly Property Symbol As String
        Get
            Return String.Empty
        End Get
    End Property
    Public Overrides ReadOnly Property Timeframe As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Trainable As enuAITrain
        Get
            ' The train flag maps to Rebuild; without it, training is Disabled.
            If mbTrain Then
                Return enuAITrain.Rebuild
            Else
                Return enuAITrain.Disabled
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property AcceptsMultipleConnections As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property HasTracks As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property HasVote As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property HasFilters As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property AllowedAsLastBlock As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Serialization"
    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        Call LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' When a database is given, its name replaces the strategy path both in the progress text and
    ''' as the CIni source. msPath still keeps the strategy path, and ResetSettings later saves to
    ''' it.
    ''' </summary>
    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As Database, oADOConn As OleDb.OleDbConnection)
        Dim oIni As CIni
        Dim sPath As String

        msPath = sStrategyPath
        If oDB Is Nothing Then
            sPath = sStrategyPath
        Else
            sPath = oDB.Name
        End If
        goProcess.ProcessMajor = TL("Loading: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        oIni = New CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
        Call ApplySettings(oIni)

        ' The loaded date equals the default from ApplySettings only when none was stored, so the
        ' first load stamps and writes the current time.
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now()
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        oIni.Dispose()
        ' The connection and a fresh, empty reference cache are set up on every load, so a reload
        ' resends all reference symbols.
        Call ConnectToNorverix()
        mcolRefSymbols = New SortedList(Of String, Date)

        mbDirty = False
    End Sub
    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oIni As New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
        ' The date is refreshed only for changed settings, so an unchanged block keeps its old
        ' settings date.
        If mbDirty Then mdSettingsDate = Now
        SaveINISettings(oIni)
        mbDirty = False

        oIni.Dispose()
    End Sub
    Public Overrides Sub DeleteSettings(sPath As String)
    End Sub
#End Region

#Region "Create / Edit"
    ''' <summary>
    ''' Forwards with Nothing for both delegates; EditSettingsEx does not use them.
    ''' </summary>
    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function
    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim oFrm As New frmBlockBrivaNo
        Dim sURL As String
        Dim sProfiles As String
        Dim asProfiles() As String
        Dim bReturnValue As Boolean

        sURL = "http://127.0.0.1/norverix/Profiles"

        ' Without a connection made by LoadSettings the profile list cannot be fetched, so the
        ' edit is refused.
        If moWebClient Is Nothing Then
            Return False
        End If

        Try
            sProfiles = moWebClient.DownloadString(New Uri(sURL))
            ' Drops the first and last character of the reply, so "xA|Bx" becomes "A|B". A reply
            ' shorter than two characters throws here, and the edit then returns False.
            sProfiles = sProfiles.Substring(1, sProfiles.Length - 2)
        Catch ex As Exception
            Call Log(ex.Message)
            oFrm.Dispose()
            Return False
        End Try
        ' The stripped reply is a pipe-separated list of profile names; for example "A|B" gives
        ' the form two choices.
        asProfiles = Split(sProfiles, "|")
        If asProfiles Is Nothing Then Return False

        oFrm.Initialize(asProfiles, msProfile, mbTrain)

        ' Values are copied back only when the user confirms with OK, and the return value tells
        ' the caller whether anything may have changed.
        bReturnValue = (oFrm.ShowDialog = Windows.Forms.DialogResult.OK)
        If bReturnValue Then GetValuesFromUI(oFrm)

        oFrm.Dispose()

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Saves the settings to a CIni before and after reading the form and compares the two
    ''' snapshots. mbDirty becomes True only if the profile or train flag really changed, and this
    ''' method never clears it.
    ''' </summary>
    Friend Sub GetValuesFromUI(oFrm As frmBlockBrivaNo)
        Dim oIni1 As New CIni
        Dim oIni2 As New CIni

        SaveINISettings(oIni1)
        oFrm.GetValues(msProfile, mbTrain)
        SaveINISettings(oIni2)
        mbDirty = mbDirty Or (oIni2.CompareTo(oIni1) <> 0)
    End Sub

#End Region

#Region "Process Pass 0 to N-1"
    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim nIndex As Integer
        Dim oPeriod As CPeriod

        ' Timeframes are keyed by CPeriod, with a CPeriod as comparer; nNumPCs sets the initial
        ' capacity and how many entries of the two arrays are read.
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For nIndex = 0 To nNumPCs - 1
            oPeriod = New CPeriod(anPeriodicity.GetValue(nIndex), anCompression.GetValue(nIndex))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next
    End Sub
    Public Overrides Sub GetParameterList(colList As SortedList)
    End Sub
    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
        ' Any parameter change stamps a new settings date, even though GetParameterList adds no
        ' parameters of this block.
        mdSettingsDate = Now()
    End Sub
    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
    End Sub
#End Region

#Region "Process Pass N"
    Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' The pass chooses the work. The collect passes empty the reference cache so the next
        ' upload resends everything, Train uploads training data, ResetSettings turns training
        ' off, and Normal asks the service for signals.
        Select Case tSettings.nPass
            Case enuNeuralNetworkPass.CollectClearData, enuNeuralNetworkPass.CollectFuzzyData
                mcolRefSymbols = New SortedList(Of String, Date)

            Case enuNeuralNetworkPass.Train
                'Connect to Norverix and send over data. We will need to loop through all referencing symbols 
                'and bulk upload them to Norverix. 
                Call CollectData(oDP)

            Case enuNeuralNetworkPass.ResetSettings
                ' Turning training off marks the block dirty only if it was on, and SaveSettings
                ' then writes the new flag to the path kept by LoadSettings.
                mbDirty = mbDirty Or mbTrain
                mbTrain = False
                Call SaveSettings(msPath, False)

            Case enuNeuralNetworkPass.Normal
                'Analyze oDP and invoke a call into Norverix to get the signals.
                Call AnalyzePC(oDP, lStartRec, lNumRec, oSignals, tSettings)

        End Select
    End Sub
    Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub
    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
    End Sub
    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)

        ' Button 1 with shift 0 calls DoAssistant and with shift 1 calls DoVoteProbe; all other
        ' combinations are ignored.
        If nButton = 1 And nShift = 0 Then
            'Left click for assistant
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            'Shift + Left Click for testing a signal
            DoVoteProbe()
        End If
    End Sub
#End Region
#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Creates the WebClient if needed, requests the service status, then sends a connect request
    ''' with 1 and "1.0" in the URL. The reply's first and last characters are removed and the rest
    ''' is parsed as the client ID; if parsing fails, TryParse sets mnClientID to 0. A network error
    ''' is only logged, and the WebClient stays in place for later calls.
    ''' </summary>
    Private Sub ConnectToNorverix()
        Dim sURL As String
        Dim sStatus As String
        Dim sID As String

        sURL = "http://127.0.0.1/norverix/Connect/0/{0}/{1}"

        If moWebClient Is Nothing Then moWebClient = New WebClient

        Try

            sStatus = moWebClient.DownloadString(New Uri("http://127.0.0.1/norverix/Status"))
            sURL = String.Format(sURL, 1, "1.0")
            sID = moWebClient.DownloadString(New Uri(sURL))
            sID = sID.Substring(1, sID.Length - 2)

            If Not Integer.TryParse(sID, mnClientID) Then
            End If

        Catch ex As Exception
            Call Log(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each reference symbol, loads its series at oDP's periodicity and compression. It skips
    ''' the symbol when no data comes back or when the last bar date matches the cache; otherwise it
    ''' uploads all bars and records the new last date. bForTrain goes into the last URL segment
    ''' through CInt, so True becomes -1 and False becomes 0. A failure on one symbol is logged and
    ''' the loop moves on to the next.
    ''' </summary>
    Private Sub LoadReferenceSymbols(oDP As CNSDPBase, bForTrain As Boolean)
        Dim sPushURL As String
        Dim sReturnURL As String
        Dim sData As String
        Dim nRefDP As CNSDPBase

#Region "Sending Reference Timeframes to Norverix and its Reference Commodities"

        If moWebClient Is Nothing Then
            Exit Sub
        End If

        For Each sSymbol In masReferenceSymbols
            sPushURL = "http://127.0.0.1/norverix/UsingSymbol/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}/{8}"

            ' Cache key: the symbol followed by the numeric periodicity and compression, separated
            ' by semicolons.
            sReturnURL = sSymbol & ";" & CInt(oDP.Periodicity) & ";" & CInt(oDP.Compression)

            Try

                nRefDP = oDP.GetDPEx(sSymbol, String.Empty, String.Empty, -1, oDP.Periodicity, oDP.Compression)
                If nRefDP Is Nothing Then
                    Continue For
                End If

                If mcolRefSymbols.ContainsKey(sReturnURL) Then
                    'Search the list, to see if there are any changes. If there are changes, then apply again.
                    If mcolRefSymbols(sReturnURL) = nRefDP.Date(nRefDP.NumRec - 1) Then
                        Continue For
                    End If
                End If

                ' The URL carries the client ID, symbol, profile, "ALL", periodicity, compression
                ' and the record range 0 to NumRec - 1; a 250-bar series sends 0 and 249.
                sPushURL = String.Format(sPushURL, mnClientID.ToString, sSymbol, msProfile, "ALL", CInt(oDP.Periodicity), CInt(oDP.Compression), 0, nRefDP.NumRec - 1, CInt(bForTrain))
                sData = FormatData(nRefDP)

                moWebClient.UploadString(New Uri(sPushURL), sData)

                ' The cache is updated only after UploadString returns, so a failed upload is
                ' tried again on the next call.
                If mcolRefSymbols.ContainsKey(sReturnURL) Then
                    mcolRefSymbols(sReturnURL) = nRefDP.Date(nRefDP.NumRec - 1)
                Else
                    mcolRefSymbols.Add(sReturnURL, nRefDP.Date(nRefDP.NumRec - 1))
                    ' New
                End If

            Catch ex As Exception
                Call Log(ex.Message)
            End Try
        Next
#End Region
    End Sub
    ''' <summary>
    ''' Runs only with training on and a connection present. It first uploads the reference symbols
    ''' for training, then the strategy's own full bar history to the training URL. Errors are
    ''' logged rather than raised, so the Train pass carries on.
    ''' </summary>
    Private Sub CollectData(oDP As CNSDPBase)
        Dim sPushURL As String
        Dim sData As String

        sPushURL = "http://127.0.0.1/norverix/TrainData/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}"
        If Not mbTrain Then Exit Sub
        If moWebClient Is Nothing Then Exit Sub

#Region "Sending Reference Timeframes to Norverix and its Reference Commodities"
        Call LoadReferenceSymbols(oDP, True)

        Try

            sPushURL = String.Format(sPushURL, mnClientID.ToString, oDP.Symbol, msProfile, "ALL", CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
            sData = FormatData(oDP)

            moWebClient.UploadString(New Uri(sPushURL), sData)

        Catch ex As Exception
            Call Log(ex.Message)
        End Try

#End Region

    End Sub

    ''' <summary>
    ''' Refreshes the reference symbols, posts the whole series to the signals URL, then reads one
    ''' code per bar from the reply. Codes "1" and "5" become long signals and "-1" and "-5" short
    ''' ones; any other code adds nothing. For example, a reply stripped to "1|0|-5" gives a long at
    ''' record 0 and a short at record 2, so nNumSigs is 2.
    ''' </summary>
    Private Sub AnalyzePC(oDP As CNSDPBase, nStartRec As Integer, nNumRec As Integer, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings)
        Dim sPushURL As String
        Dim sData As String
        Dim asData() As String
        Dim sDatum As String
        Dim sVoteData As String
        Dim oPeriod As CPeriod
        Dim nNumSigs As Integer
        Dim lSig() As Integer
        Dim lRec() As Integer
        Dim anScore() As Short

        oPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)
        sPushURL = "http://127.0.0.1/norverix/Signals/{0}/{1}/{2}/ALL/{3}/{4}/{5}/{6}/0"
        If oSignals Is Nothing Then Exit Sub
        If moWebClient Is Nothing Then Exit Sub

#Region "Sending Reference Timeframes to Norverix and its Reference Commodities"
        Call LoadReferenceSymbols(oDP, False)

        Try

            sPushURL = String.Format(sPushURL, mnClientID.ToString, oDP.Symbol, msProfile, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
            sData = FormatData(oDP)

            sVoteData = moWebClient.UploadString(New Uri(sPushURL), sData)

            ' As with the other replies, the first and last characters are removed before
            ' splitting on pipes.
            sVoteData = sVoteData.Substring(1, sVoteData.Length - 2)

            asData = Split(sVoteData, "|")
            If asData Is Nothing Then Exit Sub

            For nDP = 0 To oDP.NumRec - 1
                sDatum = asData(nDP)

                Select Case sDatum
                    Case "1"
                        Call AddSignal(nDP, enuSignals.Long, lRec, lSig, nNumSigs)
                    Case "-1"
                        Call AddSignal(nDP, enuSignals.Short, lRec, lSig, nNumSigs)
                    Case "5"
                        Call AddSignal(nDP, enuSignals.Long, lRec, lSig, nNumSigs)
                    Case "-5"
                        Call AddSignal(nDP, enuSignals.Short, lRec, lSig, nNumSigs)
                End Select
            Next

            ' nNumSigs contains the number of signals found. 
            If nNumSigs = 0 Then Exit Sub

            ' A zeroed score array the length of the series is passed as both the long and the
            ' short scores.
            ReDim anScore(oDP.NumRec - 1)

            ' SetVoteLine receives the parallel record and signal arrays built by AddSignal;
            ' nothing is set when no signals were found.
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, nNumSigs, lSig, lRec, Nothing, anScore, anScore)

        Catch ex As Exception
            Call Log(ex.Message)
        End Try
#End Region

    End Sub
    ''' <summary>
    ''' Builds one line per bar: date, open, high, low, close and volume joined by pipes, each line
    ''' ending in a line feed. Dates use the "yyyy.MM.dd HH:mm:ss" pattern, and numbers use their
    ''' default ToString.
    ''' </summary>
    Private Function FormatData(oDP As CNSDPBase) As String

        Dim sBuilder As New StringBuilder
        Dim nDP As Integer

        For nDP = 0 To oDP.NumRec - 1

            sBuilder.Append(String.Format("{0}|{1}|{2}|{3}|{4}|{5}", oDP.Date(nDP).ToString("yyyy.MM.dd HH:mm:ss"), oDP.Open(nDP).ToString, oDP.High(nDP).ToString, oDP.Low(nDP).ToString, oDP.Close(nDP).ToString, oDP.Volume(nDP).ToString))
            sBuilder.Append(vbLf)

        Next

        Return sBuilder.ToString
    End Function

    ''' <summary>
    ''' Writes the two user settings under the same section and keys that ApplySettings reads;
    ''' GetValuesFromUI and GetObjectData rely on this pair staying in step.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("Norverix", "Profile", msProfile)
        oIni.SaveData("Norverix", "Train", mbTrain)
    End Sub

    ''' <summary>
    ''' Missing keys fall back to an empty profile, training off, and a default settings date that
    ''' LoadSettings treats as never saved.
    ''' </summary>
    Private Sub ApplySettings(oIni As CIni)
        msProfile = oIni.LoadData("Norverix", "Profile", "")
        mbTrain = oIni.LoadData("Norverix", "Train", False)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    ''' <summary>
    ''' Grows both arrays by one with ReDim Preserve and writes at index nNumSig before incrementing
    ''' it, so the arrays hold exactly nNumSig entries. Starting from Nothing, the first call
    ''' creates one-element arrays.
    ''' </summary>
    Private Sub AddSignal(nRec As Integer, nSignal As enuSignals, ByRef anVotedRec() As Integer, ByRef anVotedSig() As Integer, ByRef nNumSig As Integer)

        ReDim Preserve anVotedRec(nNumSig)
        ReDim Preserve anVotedSig(nNumSig)
        anVotedRec(nNumSig) = nRec
        anVotedSig(nNumSig) = nSignal
        nNumSig = nNumSig + 1

    End Sub

    ''' <summary>
    ''' An entry call creates a new mechanical order in the next slot without counting it. A later
    ''' exit call sets the exit record and date on that same order, stores it again in that slot,
    ''' and only then increments nNumOrders.
    ''' </summary>
    Private Sub AddOrder(bLong As Boolean, bExit As Boolean, nRec As Integer, dDate As Date, ByRef oOrder As COrderStrategy, ByRef atOrders() As COrderStrategy, ByRef nNumOrders As Integer)
        If bExit Then
            oOrder.nSigExitRec = nRec
            oOrder.nExitRec = nRec
            oOrder.SigExitDate = dDate
            oOrder.ExitDate = dDate
            atOrders(nNumOrders) = oOrder
            nNumOrders = nNumOrders + 1
        Else
            ReDim Preserve atOrders(nNumOrders)
            oOrder = New COrderStrategy
            oOrder.bMechanical = True
            oOrder.bLong = bLong
            oOrder.nSigEntryRec = nRec
            oOrder.nEntryRec = nRec
            oOrder.SigEntryDate = dDate
            oOrder.EntryDate = dDate
            atOrders(nNumOrders) = oOrder
        End If
    End Sub


#End Region

    Private Sub DoAssistant()

    End Sub

    Private Sub DoVoteProbe()

    End Sub

End Class
