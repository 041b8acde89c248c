' Common base for the proprietary NSP voting blocks. Each instance owns an inner strategy in
' moStrategy that does the real analysis; this class forwards data-management calls to it and
' republishes its votes. The constructor creates the inner strategy and sets msUniqueID,
' subclasses point it at their support file in LoadSettings, and Analyze runs it and copies its
' voted signals into the caller's signals object. Parameters, plotting, clicks, connected blocks
' and saving are no-ops here. Dispose releases the inner strategy, and a later call to the
' four-argument LoadSettings recreates it.
Imports CallaRo
Imports CALMEVIA
Imports System.Runtime.Serialization
Imports CallaRo.modLocalize
Imports PelviLix.modAppUtils

<Serializable()> _
Public MustInherit Class CBlockNSPBase
    Inherits CStrategyBlockBase
    Implements ISerializable
    Implements IDisposable

#Region "Private member variables"
    ''' <summary>
    ''' Created as a CStrategyMain in the constructor and set to Nothing only by Dispose, which the
    ''' result-management members at the end check for.
    ''' </summary>
    Protected moStrategy As CStrategyBlockBase 'Collection where all underlying strategy blocks are embedded

#End Region

#Region "Constructor"
    Protected Sub New()
        MyBase.New()

        ' The full type name, e.g. one ending in CBlockNSP41, gives each subclass its own INI
        ' section and serves as the suffix of the inner strategy's UniqueID.
        msUniqueID = Me.GetType.ToString

        ' Starts dirty; each subclass's LoadSettings resets it to False once loading is done.
        mbDirty = True
        moStrategy = New CStrategyMain
    End Sub

    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' MyClass.New runs this class's parameterless constructor, so a deserialized block gets a
        ' fresh inner strategy and UniqueID; the inner strategy holds nothing until LoadSettings
        ' is called again.
        MyClass.New()

        mbDirty = True
        ' A deserialized block takes the current time as its settings date.
        mdSettingsDate = Now
    End Sub
#End Region

    ''' <summary>
    ''' Writes nothing; subclasses shadow this and call it before adding their own keys, and the
    ''' deserialization constructor above reads nothing back.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

    End Sub

#Region "Strategy Block Functions"
    Friend MustOverride Function CompileStrategy() As Boolean

    Public Overrides Function LongDescription() As String
        Return "Signal generator for Dalriza Systems Proprietary block."
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            If moStrategy Is Nothing Then
                ' Returns an empty string instead of failing once Dispose has cleared the inner
                ' strategy.
                Symbol = ""
            Else
                Symbol = moStrategy.Symbol
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Timeframe = moStrategy.Timeframe
        End Get
    End Property

    ''' <summary>
    ''' Fixed capabilities: a single connection, no tracks or filters, but a vote line, which
    ''' Analyze supplies.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            AcceptsMultipleConnections = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            HasTracks = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            HasVote = True
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            HasFilters = False
        End Get
    End Property


    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)

        ' Recreates the inner strategy if Dispose cleared it, before the subclass override of the
        ' six-argument overload loads into it.
        If moStrategy Is Nothing Then
            moStrategy = New CStrategyMain
        End If
        ' With no database handles, each subclass builds the inner UniqueID from the strategy file
        ' name.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing to save at this level; subclasses with a setting override it, while NSP-35 keeps
    ''' this empty version.
    ''' </summary>
    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
    End Sub

    Public Overrides Sub DeleteSettings(sPath As String)

    End Sub

    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        ' Timeframes go only to the inner strategy, which does the analysis.
        moStrategy.SetTimeFrames(nNumPCs, anPeriodicity, anCompression) 'Send the basic timeframes to the back block
    End Sub

    Public Overrides Sub GetParameterList(colList As SortedList)
    End Sub

    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
    End Sub

    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
        'Does not accept any other blocks
    End Sub

    Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)


    End Sub


    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then

        ElseIf nButton = 1 And nShift = 1 Then
        End If
    End Sub

    Public Overrides Function GetParametersOfRightClickedItem(sUniqueId As String, sName As String, nPeriodicity As enuPeriodicity, nCompression As Short, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Return Nothing
    End Function

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
    End Sub

    Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong As Short(), ByRef anScoreShort As Short())
        Dim oResultSignals As CVotingSignalsBase
        Dim nSignals As Integer
        Dim anSignalType As Integer(), alSignals As Integer()
        Dim anCScoreLong As Short(), anCScoreShort As Short()

        ' oResultSignals starts as Nothing and is passed by reference, so the inner strategy must
        ' supply its own signals object; the caller's score arrays are passed straight through to
        ' it.
        moStrategy.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oResultSignals, anScoreLong, anScoreShort)

        ' The inner voted list is read into local arrays, including separate score arrays, so the
        ' caller's anScoreLong and anScoreShort are not overwritten at this step.
        nSignals = oResultSignals.VotedSignals(nPeriodicity, nCompression, anSignalType, alSignals, Nothing, anCScoreLong, anCScoreShort)
        ' Republishes the inner vote in the caller's oSignals, with nSignals entries over
        ' oDP.NumRec records; NSP-41 may rewrite this line afterwards.
        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, nSignals, anSignalType, alSignals, Nothing, anCScoreLong, anCScoreShort)


    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim iTmp As IDisposable

        'Collection will take care of clearing all leftover strategies
        iTmp = moStrategy
        ' The cast lets Dispose be called through IDisposable; setting Nothing afterwards makes
        ' the guarded members skip the inner strategy and lets LoadSettings rebuild it.
        If Not iTmp Is Nothing Then iTmp.Dispose()
        moStrategy = Nothing
    End Sub
#End Region


    Protected Function CompileNSPBlock(sBlockFileName As String) As Boolean
        Dim sStatus As String

        ' Compiles the named NSP module with the block's settings date; any failure throws with
        ' the file name and compiler status, so the function only ever returns True.
        If CIDE.GetInstance.Compile(enuVBACompileProject.NSPModule, sBlockFileName, False, False, False, False, SettingsDate, sStatus) = False Then Throw New Exception(sBlockFileName & ": Compile error - " & sStatus)

        Return True
    End Function

    Public Overrides Sub DeleteSymbolResults(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType)
        ' These result-management calls are forwarded only while an inner strategy exists, so they
        ' do nothing after Dispose.
        If Not moStrategy Is Nothing Then moStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Public Overrides Sub DeleteResultsNotInFL(sProfilePath As String)
        If Not moStrategy Is Nothing Then moStrategy.DeleteResultsNotInFL(sProfilePath)
    End Sub

    Public Overrides Sub DeleteResultsByFilter(sProfilePath As String, sOmniDataDBPath As String, sKeepFilter As String, bStaticList As Boolean)
        If Not moStrategy Is Nothing Then moStrategy.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
    End Sub

    Public Overrides Sub ReleaseResultsDatabase()
        If Not moStrategy Is Nothing Then moStrategy.ReleaseResultsDatabase()
    End Sub

    Public Overrides Sub AcquireResultsDatabase(sResultsDB As String)
        If Not moStrategy Is Nothing Then moStrategy.AcquireResultsDatabase(sResultsDB)
    End Sub

    Public Overrides Sub ResetCache()
        If Not moStrategy Is Nothing Then moStrategy.ResetCache()
    End Sub

End Class
