' Keeps a catalogue of trade scopes built from the .otd files in the user's TradeScope folder and
' caches their results by symbol and bar date. GetResults loads the catalogue on first use and
' finds the named scope. It reuses a cached CTradeScopeResult when the scope name, symbol flag,
' scope build date and daily bar date all still match; otherwise it asks the scope to compute a
' new result and replaces the cache entry. Initialize publishes this instance through
' goTradeScopeMgr and stores the provider manager.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports System.IO
<ComClass("672089C6-0191-48BB-8EC4-04712F0FE71C", "308CA566-ED15-4D2B-952F-6C594E9820E8"), _
 System.Runtime.InteropServices.ComVisible(True)> Public Class CTradeScopeManager

    'Path to the TradeScope Directory
    Public Const TSDIR As String = "\TradeScope\"
    Public Const TS_NONE As String = "None"

    ''' <summary>
    ''' Scopes keyed by name. This stays Nothing until InitializeAnalysis finds the folder, and
    ''' while it is Nothing AddTradeScope does nothing and GetResults returns False.
    ''' </summary>
    Private mcolTradeScope As SortedList
    Private mcolTimeFrames As SortedList
    ''' <summary>
    ''' Keyed by the symbol alone, or by symbol, semicolon and bar date when a record index is
    ''' given.
    ''' </summary>
    Private mcolTradeScopeResults As New SortedList  'Holds on the Symbol/ScopeName as well as results
    ''' <summary>
    ''' Set only after a successful scan. If the folder is missing it stays False, so every
    ''' GetResults call tries the scan again.
    ''' </summary>
    Private mbInitialized As Boolean
    Public moDPMgr As IOTDPMgr


    Public Function Initialize(ByVal oDPMgr As IOTDPMgr) As Boolean
        goTradeScopeMgr = Me
        moDPMgr = oDPMgr
        Return True
    End Function


    Public Sub InitializeAnalysis()

        'I don't want to scan the user directory more than once per execution
        'of the program.  Therefore, I set a boolean flag to indicate if I have
        'already scanned the directories for .otd files


        Dim sTSPath As String = UserAppPath & TSDIR
        ' Exits before the flag is set, so a folder created later is still picked up.
        If Not Directory.Exists(sTSPath) Then Exit Sub
        Dim sFiles() As String = Directory.GetFiles(sTSPath, "*.otd")

        Dim nFile As Integer, oScope As CTradeScope

        ' Replaces the whole catalogue, dropping any scopes added through AddTradeScope before the
        ' scan.
        mcolTradeScope = New SortedList
        If Not sFiles Is Nothing Then
            For nFile = 0 To sFiles.Length - 1
                oScope = New CTradeScope(Path.GetFileNameWithoutExtension(sFiles(nFile)), "", False)
                oScope.Initialize(True)
                mcolTradeScope.Add(oScope.Name, oScope)
            Next
        End If
        mbInitialized = True
    End Sub
    ''' <summary>
    ''' Stores a new scope built from the name only, not the object passed in. Names already present
    ''' are ignored, so duplicate keys never reach SortedList.Add.
    ''' </summary>
    Public Sub AddTradeScope(ByVal oTradeScope As CTradeScope)

        If mcolTradeScope Is Nothing Then Exit Sub

        If mcolTradeScope.ContainsKey(oTradeScope.Name) Then Exit Sub
        Dim oNewTradeScope As New CTradeScope(oTradeScope.Name, "", False)
        oNewTradeScope.Initialize(True)
        mcolTradeScope.Add(oNewTradeScope.Name, oNewTradeScope)

    End Sub
    ''' <summary>
    ''' Returns True with oResult filled from the cache or from a fresh computation. Returns False
    ''' for non-time-based data, an unknown scope, an empty catalogue, or a bar date missing from
    ''' the daily series.
    ''' </summary>
    Public Function GetResults(ByVal oDP As COTDPBase, ByVal sScope As String, ByVal bSymbol As Boolean, ByVal nRec As Integer, ByRef oResult As CTradeScopeResult) As Boolean
        If Not mbInitialized Then InitializeAnalysis()
        If mcolTradeScope Is Nothing Then Return False
        If mcolTradeScope.Count <= 0 Then Return False

        'The first step is to get our Scope -- and to verify it exists
        'Otherwise, return false
        If Not oDP.Period.TimeBased Then Return False

        Dim oScope As CTradeScope
        Dim nScope As Integer
        Dim bFound As Boolean
        ' Scans by value instead of looking up the key, matching names with a plain string
        ' equality test.
        For nScope = 0 To mcolTradeScope.Count - 1
            oScope = mcolTradeScope.GetByIndex(nScope)
            If oScope.Name = sScope Then bFound = True : Exit For
        Next
        If Not bFound Then Return False

        'Now I need to figure out if I already have the Scope and the result in memory
        'I need to compare the dates of the oResult with the oDP data in question
        'if they are not equal, I need to recalculate

        Dim sKey As String = oDP.Symbol
        ' For example, symbol ABC with nRec 10 gives "ABC;" plus that bar's date, while nRec -1
        ' gives "ABC", which stands for the current bar.
        If nRec >= 0 Then sKey = sKey & ";" & oDP.Date(nRec)

        If mcolTradeScopeResults.Contains(sKey) Then
            oResult = mcolTradeScopeResults.Item(sKey)
            Dim oDP2 As CNSDPBase
            ' Freshness is judged on the daily, compression-1 series, so other periodicities are
            ' converted before their bar is located.
            If oDP.Periodicity = enuPeriodicity.Daily AndAlso oDP.Compression = 1 Then
                oDP2 = oDP
            Else
                oDP2 = oDP.GetDP(enuDPConfirmation.None, enuPeriodicity.Daily, 1)
            End If
            Dim nCheckRec As Integer
            If nRec >= 0 Then
                If oDP.Periodicity = enuPeriodicity.Daily AndAlso oDP.Compression = 1 Then
                    nCheckRec = nRec
                Else
                    nCheckRec = oDP2.FindRecordByDate(oDP.Date(nRec))
                End If
            Else
                ' In backtest and test modes the current bar is the one at the simulated time
                ' OT_Now, not the last loaded record.
                If goGlobals.Mode = enuMode.BackTest OrElse goGlobals.Mode = enuMode.Test Then
                    nCheckRec = oDP2.FindRecordByDate(goGlobals.OT_Now)
                Else
                    nCheckRec = oDP2.NumRec - 1
                End If
            End If
            ' A bar date not found in the daily series ends the call without recomputing.
            If nCheckRec < 0 Then Return False
            ' A zero from CompareTo means the cached entry has the same scope, symbol flag, build
            ' date and bar date, so the scope is not rerun.
            If oResult.CompareTo(sScope, bSymbol, oDP2.Date(nCheckRec), oScope.DateBuilt) = 0 Then Return True
        End If

        Dim bRetVal As Boolean = oScope.GetResults(oDP, bSymbol, nRec, oResult)
        If bRetVal Then
            ' Removed first because SortedList.Add throws on an existing key.
            If mcolTradeScopeResults.Contains(sKey) Then mcolTradeScopeResults.Remove(sKey)
            mcolTradeScopeResults.Add(sKey, oResult)
        End If
        Return bRetVal

    End Function

    Public Sub Dispose()
    End Sub

    Public Sub DisplayTradeScope()
    End Sub
End Class
''' <summary>
''' Holds one scope computation together with the scope name, symbol flag, bar date and build date
''' that GetResults checks before reusing it.
''' </summary>
Public Class CTradeScopeResult
    Private mafPriceBoundaries() As Single
    Private mafProbabilities() As Single
    Private mnOutlook As Integer
    Private mnNumSamples As Integer
    Private mfAnchor As Single
    Private mdDate As Date
    Private mdDateBuilt As Date
    Private msScope As String
    Private mbSymbol As Boolean
    Private mbSymbolRun As Boolean

    Public Sub New(ByVal afPriceBoundaries() As Single, ByVal afProbabilities() As Single, ByVal nOutlook As Integer, ByVal nNumSamples As Integer, ByVal sScope As String, ByVal bSymbol As Boolean, ByVal bSymbolRun As Boolean, ByVal fAnchor As Single, ByVal dDate As Date, ByVal dDateBuilt As Date)
        mafPriceBoundaries = afPriceBoundaries
        mafProbabilities = afProbabilities
        mnOutlook = nOutlook
        mnNumSamples = nNumSamples
        msScope = sScope
        mbSymbol = bSymbol
        mbSymbolRun = bSymbolRun
        mfAnchor = fAnchor
        mdDate = dDate
        mdDateBuilt = dDateBuilt
    End Sub

    ''' <summary>
    ''' Compares in this order: scope name, symbol flag, build date, then bar date, and returns the
    ''' first nonzero result. The sign shows the argument relative to the stored value, so a later
    ''' dDateBuilt gives a positive result.
    ''' </summary>
    Public Function CompareTo(ByVal sScope As String, ByVal bSymbol As Boolean, ByVal dDate As Date, ByVal dDateBuilt As Date) As Integer
        Dim nCompare As Integer
        nCompare = sScope.CompareTo(msScope)
        If nCompare <> 0 Then Return nCompare
        nCompare = bSymbol.CompareTo(mbSymbol)
        If nCompare <> 0 Then Return nCompare
        nCompare = dDateBuilt.CompareTo(mdDateBuilt)
        If nCompare <> 0 Then Return nCompare
        nCompare = dDate.CompareTo(mdDate)
        Return nCompare
    End Function
    ''' <summary>
    ''' Returns the stored array itself, so a caller that changes its elements also changes the
    ''' cached result.
    ''' </summary>
    Public Property PriceBoundaries() As Single()
        Get
            Return mafPriceBoundaries
        End Get
        Set(ByVal Value As Single())
            mafPriceBoundaries = Value
        End Set
    End Property
    Public Property Probabilities() As Single()
        Get
            Return mafProbabilities
        End Get
        Set(ByVal Value As Single())
            mafProbabilities = Value
        End Set
    End Property
    Public Property Outlook() As Integer
        Get
            Return mnOutlook
        End Get
        Set(ByVal Value As Integer)
            mnOutlook = Value
        End Set
    End Property
    Public Property Anchor() As Single
        Get
            Return mfAnchor
        End Get
        Set(ByVal Value As Single)
            mfAnchor = Value
        End Set
    End Property
    Public Property NumSamples() As Integer
        Get
            Return mnNumSamples
        End Get
        Set(ByVal Value As Integer)
            mnNumSamples = Value
        End Set
    End Property
    Public Property Symbol() As Boolean
        Get
            Return mbSymbol
        End Get
        Set(ByVal Value As Boolean)
            mbSymbol = Value
        End Set
    End Property
    Public Property SymbolRun() As Boolean
        Get
            Return mbSymbolRun
        End Get
        Set(ByVal Value As Boolean)
            mbSymbolRun = Value
        End Set
    End Property
End Class
