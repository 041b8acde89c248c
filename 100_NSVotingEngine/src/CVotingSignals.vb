' Stores the signals produced for one instrument, grouped by timeframe, together with a tree of
' child nodes of the same kind. Each node maps a CPeriod key to an entry that holds several parts:
' a sparse vote line with parallel per-signal sources and AI probes, dense per-record long and
' short scores, system tracks, filters, orders and statistics. Children sit in maoTree and are
' searched by unique id, compared, merged and serialized recursively. A typical sequence fills an
' entry with SetVoteLine, AddSystem, AddFilter and SetOrders, then attaches sources and AI info
' sized to the vote line, then calculates statistics. Every record index is a bar position in a
' data series. The Convert methods and FromBinary therefore remap them; FromBinary does it by
' matching each saved bar's date against the loaded series.
Option Strict On
Option Explicit On

Imports System.IO
Imports CallaRo
Imports PrilaVikStoreAPI
Imports EvmeRen
Imports PelviLix

''' <summary>
''' A node of the signal tree. The identity fields below apply to every timeframe entry it holds,
''' and maoTree holds its child nodes, which are compared, merged and serialized along with it.
''' </summary>
Public Class CVotingSignals
    Inherits CVotingSignalsBase

    Implements IComparable

    ''' <summary>
    ''' Written to tStats.sig when an entry is created, when its stats are reset, and when
    ''' VotedStatistics finds no entry; CopyTo treats it like zero when deciding whether to stamp a
    ''' strategy name.
    ''' </summary>
    Private Const SIG_NONETRIGGERED As Integer = &H8
    ''' <summary>
    ''' Reported by TypeTrack.CalcSignalStats when the latest signal is in the &amp;H11001 group but
    ''' lies on an earlier record than the one being evaluated; the constant below does the same for
    ''' the &amp;H22002 group.
    ''' </summary>
    Private Const SIG_TRADING_LONG As Integer = &H4000
    Private Const SIG_TRADING_SHORT As Integer = &H8000


    ''' <summary>
    ''' Identity of the instrument, copied by CopyTo and written first by ToBinary; CompareTo orders
    ''' nodes by these fields in this order.
    ''' </summary>
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Starts True in the second constructor, is copied by CopyTo and saved and restored by
    ''' ToBinary and FromBinary; otherwise only VotedPassed changes it.
    ''' </summary>
    Private mbVotePassed As Boolean
    ''' <summary>
    ''' Key that GetSignalsEx matches when searching the tree; CopyTo does not copy it, so a
    ''' destination keeps its own id.
    ''' </summary>
    Private msUniqueId As String
    ''' <summary>
    ''' These three flags gate what ToBinary writes: each is ANDed with the caller's request.
    ''' FromBinary sets them from the written flags, so after a load they say what was actually
    ''' saved rather than what the node once held.
    ''' </summary>
    Private mbHasTracks As Boolean
    Private mbHasVote As Boolean
    Private mbHasFilters As Boolean

    ''' <summary>
    ''' Child nodes; the array length is the child count. Slots are Nothing until ChildSignals
    ''' assigns them, and Merge, CompareTo, ToBinary and GetSignalsEx dereference the slots they
    ''' visit.
    ''' </summary>
    Private maoTree() As CVotingSignalsBase
    ''' <summary>
    ''' Timeframe entries keyed by CPeriod.Key(), with TypeSignals values. Several methods walk the
    ''' list by index in key order and treat the tracks of every entry at or above a timeframe as
    ''' one list, so key order decides how tracks are numbered.
    ''' </summary>
    Private mcolSignals As New SortedList
    ''' <summary>
    ''' Other nodes aligned to this one, keyed by PCKey; created by both constructors and never
    ''' written by ToBinary.
    ''' </summary>
    Private mcolAlignSignals As SortedDictionary(Of String, CVotingSignalsBase)
    ''' <summary>
    ''' Carried over by CopyTo; otherwise only read and written through LastBackTestDate.
    ''' </summary>
    Private mdLastBackTestDate As Date
    Private moDPLastBackTest As CNSDPBase

    ''' <summary>
    ''' Builds a node directly from a stream written by ToBinary; adActualDates is the date table
    ''' that saved records are remapped onto.
    ''' </summary>
    Public Sub New(ByVal oBinReader As BinaryReader, ByVal adActualDates() As Date, ByVal oConditionsMgr As CConditionManager)
        FromBinary(oBinReader, adActualDates, oConditionsMgr)
        ' Created after FromBinary because loading never fills aligned signals.
        mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
    End Sub

    ''' <summary>
    ''' Builds an empty node with nNumConnectingSignals child slots reserved. For example, 3 gives
    ''' slots 0 to 2, all Nothing, and 0 gives an empty array.
    ''' </summary>
    Public Sub New(ByVal sUniqueId As String, ByVal bHasVote As Boolean, ByVal bHasTracks As Boolean, ByVal bHasFilters As Boolean,
                   ByVal nNumConnectingSignals As Integer)
        msUniqueId = sUniqueId
        mbHasVote = bHasVote
        mbHasTracks = bHasTracks
        mbHasFilters = bHasFilters
        ' New nodes count as passed until VotedPassed is set.
        mbVotePassed = True
        ReDim maoTree(nNumConnectingSignals - 1)
        mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
    End Sub

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public Overrides Sub SetSymbol(ByVal sSymbol As String)
        msSymbol = sSymbol
    End Sub

    Public Overrides ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Public Overrides Sub SetCountry(ByVal sCountry As String)
        msCountry = sCountry
    End Sub

    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public Overrides Sub SetExchange(ByVal sExchange As String)
        msExchange = sExchange
    End Sub

    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public Overrides Sub SetSymbolType(ByVal nSymbolType As enuSymbolType)
        mnSymbolType = nSymbolType
    End Sub

    ''' <summary>
    ''' Reads the back-test and forward-test windows saved into the entry's stats by CalcStatistics,
    ''' SetVotedStatistics or FromBinary. All four outputs are -1 when the timeframe has no entry,
    ''' so callers can tell an unknown window from a zero-length one.
    ''' </summary>
    Public Sub GetOptimizationIntervals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                        ByRef nBegBT As Integer, ByRef nLenBT As Integer,
                                        ByRef nBegFT As Integer, ByRef nLenFT As Integer)
        ' Each method here rebuilds the key from periodicity and compression, so two calls with
        ' the same pair always reach the same entry.
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            ' The non-generic SortedList stores entries as Object, so each one is cast back to
            ' TypeSignals.
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            nBegBT = tSignals.tStats.BTBegin
            nLenBT = tSignals.tStats.BTLength
            nBegFT = tSignals.tStats.FTBegin
            nLenFT = tSignals.tStats.FTLength
        Else
            nBegBT = -1
            nLenBT = -1
            nBegFT = -1
            nLenFT = -1
        End If
    End Sub

    ''' <summary>
    ''' Default property. Reading gives 0 when the timeframe has no entry; writing to a missing
    ''' timeframe is silently dropped and does not create one.
    ''' </summary>
    Default Public Overrides Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Get
            Dim nTickCount As Integer
            Dim tSignals As TypeSignals
            Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim sKey As String = oPeriod.Key()

            If mcolSignals.ContainsKey(sKey) Then
                tSignals = CType(mcolSignals(sKey), TypeSignals)
                nTickCount = tSignals.nTickCount
            End If
            Return nTickCount
        End Get
        Set(ByVal value As Integer)
            Dim tSignals As TypeSignals
            Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim sKey As String = oPeriod.Key()

            If mcolSignals.ContainsKey(sKey) Then
                tSignals = CType(mcolSignals(sKey), TypeSignals)
                tSignals.nTickCount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts tracks over every entry whose timeframe is at or above the requested one. And binds
    ''' tighter than Or, so the test is: periodicity greater, or equal periodicity with compression
    ''' at least as large. For example, qualifying entries with 3 and 2 tracks give 5, which
    ''' TrackSignals numbers 0 to 4 in key order.
    ''' </summary>
    Public Overrides Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim tSignals As TypeSignals
        Dim nNumTracks As Short
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                nNumTracks += tSignals.nNumTracks
            End If
        Next
        Return nNumTracks
    End Function

    ''' <summary>
    ''' Finds track nIndex in the same concatenated list that NumTracks counts. It walks qualifying
    ''' entries in key order, subtracting each entry's count until the index falls inside one. With
    ''' entries of 3 and 2 tracks, index 4 skips the first (4-3=1) and returns track 1 of the
    ''' second. Returns 0 and leaves the outputs untouched when the index is past every track.
    ''' </summary>
    Public Overrides Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer,
                                           ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean,
                                           ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short,
                                           ByRef anSig() As Integer, ByRef anRec() As Integer,
                                           ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer
        Dim nNumSignals As Integer
        Dim tSignals As TypeSignals
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                If nIndex - tSignals.nNumTracks < 0 Then
                    With tSignals.atTracks(nIndex)
                        sSystemName = .sSystem
                        bPassed = .bPassed
                        bForced = .bForced
                        nSystemPeriodicity = .nPeriodicity
                        nSystemCompression = .nCompression
                        ' Assigning an array hands the caller the stored array itself, so writes
                        ' into it change the track.
                        anSig = .anSig
                        anRec = .anRec
                        atPatternInfo = .atPatternInfo
                        nNumSignals = .nNumSignals
                    End With
                    Exit For
                End If
                ' Move the index past this entry's tracks before testing the next qualifying
                ' entry.
                nIndex -= tSignals.nNumTracks
            End If
        Next
        Return nNumSignals
    End Function

    ''' <summary>
    ''' Uses the same track lookup as TrackSignals, but returns a dense signal array instead of the
    ''' sparse arrays. The array covers records 0 to nStartRec+nNumRec-1 and is filled only inside
    ''' the requested range. The result is that upper bound, or 0 when the track has no signal in
    ''' the range.
    ''' </summary>
    Public Overrides Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer,
                                                ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean,
                                                ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short,
                                                ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
        Dim nNumSignals As Integer
        Dim tSignals As TypeSignals
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                If nIndex - tSignals.nNumTracks < 0 Then
                    With tSignals.atTracks(nIndex)
                        sSystemName = .sSystem
                        bPassed = .bPassed
                        bForced = .bForced
                        nSystemPeriodicity = .nPeriodicity
                        nSystemCompression = .nCompression
                    End With
                    ' TypeTrack.GetSignalsRange leaves anSig as the caller passed it when it
                    ' returns 0.
                    nNumSignals = tSignals.atTracks(nIndex).GetSignalsRange(nStartRec, nNumRec, anSig, Nothing)
                    Exit For
                End If
                nIndex -= tSignals.nNumTracks
            End If
        Next
        Return nNumSignals
    End Function

    ''' <summary>
    ''' Unlike TrackSignals, the index here is into the single entry whose key matches exactly, not
    ''' into the concatenated list. Returns the track's data timeframe, which Convert sets to the
    ''' series it converted from. Returns the requested timeframe unchanged when the entry or index
    ''' is missing.
    ''' </summary>
    Public Function TrackSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer) As CPeriod
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            If nIndex < tSignals.nNumTracks Then
                With tSignals.atTracks(nIndex)
                    oPeriod.Initialize(.nDataPeriodicity, .nDataCompression, .nDataPeriodicity, .nDataCompression, "")
                End With
            End If
        End If
        Return oPeriod
    End Function

    Public Overrides Property VotedPassed() As Boolean
        Get
            Return mbVotePassed
        End Get
        Set(ByVal value As Boolean)
            mbVotePassed = value
        End Set
    End Property

    ''' <summary>
    ''' Number of sparse signals in the entry's vote line, or 0 when the timeframe has no entry.
    ''' </summary>
    Public Overrides Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            Return tSignals.tVoteLine.nNumSignals
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Hands out the vote line's sparse arrays and the per-record score arrays by reference, so
    ''' they stay shared with the stored entry. When there is no entry, the outputs are untouched
    ''' and the result is 0.
    ''' </summary>
    Public Overrides Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                           ByRef anSig() As Integer, ByRef anRec() As Integer,
                                           ByRef atPatternInfo() As TypePatternSystemInfo,
                                           ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
        Dim nNumSignals As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            anSig = tSignals.tVoteLine.anSig
            anRec = tSignals.tVoteLine.anRec
            atPatternInfo = tSignals.tVoteLine.atPatternInfo
            anLongScore = tSignals.anLongScore
            anShortScore = tSignals.anShortScore
            nNumSignals = tSignals.tVoteLine.nNumSignals
        End If
        Return nNumSignals
    End Function

    ''' <summary>
    ''' Returns the dense form of the vote line for records below nStartRec+nNumRec, plus full
    ''' copies of the score arrays; see TypeSignals.GetSignalsRange for the return value.
    ''' </summary>
    Public Overrides Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                                ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo,
                                                ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
        Dim nResult As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            nResult = tSignals.GetSignalsRange(nStartRec, nNumRec, anSig, atPatternInfo, anLongScore, anShortScore)
        End If
        Return nResult
    End Function

    ''' <summary>
    ''' nNumSources can be smaller than the array when SetSignalsSource clamped the list or received
    ''' fewer strings, so callers should read only that many.
    ''' </summary>
    Public Overrides Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                                 ByRef asSource() As String) As Integer
        Dim nNumSources As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            asSource = tSignals.asSources
            nNumSources = tSignals.nNumSources
        End If
        Return nNumSources
    End Function

    ''' <summary>
    ''' Data timeframe of the vote line, which TypeTrack.Convert sets to the source series;
    ''' otherwise the requested timeframe.
    ''' </summary>
    Public Function VotedSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            With tSignals.tVoteLine
                oPeriod.Initialize(.nDataPeriodicity, .nDataCompression, .nDataPeriodicity, .nDataCompression, "")
            End With
        End If
        Return oPeriod
    End Function

    ''' <summary>
    ''' Replaces the vote line of a timeframe, creating the entry if needed, and sets the score
    ''' arrays. The vote line is always named VoteLine and is marked passed, forced and white.
    ''' Sources and AI info are not touched here, so they may no longer match the new signal count
    ''' until SetVoteLineSource and SetVoteLineAIInfo are called.
    ''' </summary>
    Public Overrides Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                     ByVal nNumRec As Integer, ByVal nNumSignals As Integer,
                                     ByRef anSig() As Integer, ByRef anRec() As Integer,
                                     ByRef atPatternInfo() As TypePatternSystemInfo,
                                     ByRef anLongScore() As Short, ByRef anShortScore() As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            ' A new entry starts with no tracks, filters or orders, and its stats sig is
            ' SIG_NONETRIGGERED.
            mcolSignals.Add(sKey, tSignals)
        End If
        tSignals.tVoteLine = New TypeTrack("VoteLine", True, True, oPeriod.Periodicity, oPeriod.Compression, nNumSignals,
                                           anSig, anRec, atPatternInfo, System.Drawing.Color.White.ToArgb())
        ' With no signals, the scores are reset to nNumRec zeros whatever was passed; for example,
        ' nNumRec 250 gives two arrays of 250 zeros.
        If nNumSignals = 0 Then
            ReDim tSignals.anLongScore(nNumRec - 1)
            ReDim tSignals.anShortScore(nNumRec - 1)
        Else
            ' Scores passed in are copied, so later changes by the caller do not reach the entry;
            ' a missing array becomes nNumRec zeros.
            If anLongScore IsNot Nothing Then
                ReDim tSignals.anLongScore(anLongScore.Length - 1)
                anLongScore.CopyTo(tSignals.anLongScore, 0)
            Else
                ReDim tSignals.anLongScore(nNumRec - 1)
            End If
            If anShortScore IsNot Nothing Then
                ReDim tSignals.anShortScore(anShortScore.Length - 1)
                anShortScore.CopyTo(tSignals.anShortScore, 0)
            Else
                ReDim tSignals.anShortScore(nNumRec - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Range form of SetVoteLine: the vote line is built by scanning the dense anSig from nStartRec
    ''' to nStartRec+nNumRec-1 and keeping the non-zero words.
    ''' </summary>
    Public Overrides Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                          ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo,
                                          ByRef anLongScore() As Short, ByRef anShortScore() As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            mcolSignals.Add(sKey, tSignals)
        End If
        tSignals.tVoteLine = New TypeTrack("VoteLine", True, True, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec,
                                           anSig, atPatternInfo, System.Drawing.Color.White.ToArgb())
        ' When both are zero the range is empty, and the scores become empty arrays.
        If nStartRec + nNumRec = 0 Then
            ReDim tSignals.anLongScore(-1)
            ReDim tSignals.anShortScore(-1)
        Else
            ' A score array passed as Nothing leaves the previous scores in place, unlike
            ' SetVoteLine, which zero-fills.
            If anLongScore IsNot Nothing Then
                ReDim tSignals.anLongScore(anLongScore.Length - 1)
                anLongScore.CopyTo(tSignals.anLongScore, 0)
            End If
            If anShortScore IsNot Nothing Then
                ReDim tSignals.anShortScore(anShortScore.Length - 1)
                anShortScore.CopyTo(tSignals.anShortScore, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for a missing timeframe. The vote line must already be set, because the source
    ''' list is sized to its signal count.
    ''' </summary>
    Public Overrides Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                           ByVal nNumSignalsSource As Integer, ByRef asSource() As String)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.SetSignalsSource(asSource, nNumSignalsSource)
    End Sub

    ''' <summary>
    ''' Applies the same clamping and sizing as SetVoteLineSource, to AI probes; compare
    ''' SetSignalAIInfo, which stores the array as given.
    ''' </summary>
    Public Sub SetVoteLineAIInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                 ByVal nNumAIInfo As Integer, ByVal aoAIInfo() As CAIProbe)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.SetAIInfo(aoAIInfo, nNumAIInfo)
    End Sub

    ''' <summary>
    ''' Removes the order whose four record fields match oOrder, together with the vote-line signals
    ''' strictly inside its span from entry to signal exit.
    ''' </summary>
    Public Sub RemoveOrder(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOrder As COrderStrategy)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.RemoveOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Strips the vote line of signals not covered by any order; see TypeSignals.CleanupSignals.
    ''' </summary>
    Public Sub CleanupSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.CleanupSignals()
    End Sub

    ''' <summary>
    ''' Adds a system track, or refreshes the one with the same name and timeframe. The track's own
    ''' timeframe comes from the key period, so FindTrack on the same inputs finds it next time. A
    ''' new track goes at the end, after the entry's existing tracks.
    ''' </summary>
    Public Overrides Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String,
                                   ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer,
                                   ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer,
                                   ByRef atPatternInfo() As TypePatternSystemInfo)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim tTrack As TypeTrack
        Dim nIndex As Integer
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            mcolSignals.Add(sKey, tSignals)
        End If
        ' The lookup uses the requested timeframe, so the same system name under another timeframe
        ' becomes a separate track.
        nIndex = tSignals.FindTrack(sSystem, nPeriodicity, nCompression)
        If nIndex < 0 Then
            tSignals.nNumTracks += 1S
            ' Grow by one slot while keeping existing tracks; for example, 2 tracks become 3, with
            ' the new one at index 2.
            ReDim Preserve tSignals.atTracks(tSignals.nNumTracks - 1)
            tTrack = New TypeTrack(sSystem, bPassed, bForced, oPeriod.Periodicity, oPeriod.Compression, nNumSignals,
                                   anSig, anRec, atPatternInfo, nColor)
            tSignals.atTracks(tSignals.nNumTracks - 1) = tTrack
        Else
            ' Update is called on the array element itself, so the stored structure changes rather
            ' than a copy.
            tSignals.atTracks(nIndex).Update(bPassed, bForced, nNumSignals, anSig, anRec, atPatternInfo, nColor)
        End If
    End Sub

    ''' <summary>
    ''' Range form of AddSystem: signals come from a dense record-indexed array, and only its
    ''' non-zero words inside the range are kept.
    ''' </summary>
    Public Overrides Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String,
                                        ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer,
                                        ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer,
                                        ByRef atPatternInfo() As TypePatternSystemInfo)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim tTrack As TypeTrack
        Dim nIndex As Integer
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            mcolSignals.Add(sKey, tSignals)
        End If
        nIndex = tSignals.FindTrack(sSystem, nPeriodicity, nCompression)
        If nIndex < 0 Then
            tSignals.nNumTracks += 1S
            ReDim Preserve tSignals.atTracks(tSignals.nNumTracks - 1)
            tTrack = New TypeTrack(sSystem, bPassed, bForced, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec,
                                   anSig, atPatternInfo, nColor)
            tSignals.atTracks(tSignals.nNumTracks - 1) = tTrack
        Else
            tSignals.atTracks(nIndex).Update(bPassed, bForced, nStartRec, nNumRec, anSig, atPatternInfo, nColor)
        End If
    End Sub

    ''' <summary>
    ''' Moves the named track to position nIndex by swapping it with whatever is there, after
    ''' updating its flags. For example, tracks A, B, C with C moved to 0 become C, B, A. Nothing
    ''' happens when the entry or track is missing or nIndex is not below the track count.
    ''' </summary>
    Public Overrides Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String,
                                          ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        Dim nFound As Integer
        Dim tSignals As TypeSignals = CType(mcolSignals(sKey), TypeSignals)
        If nIndex >= tSignals.nNumTracks Then Return
        nFound = tSignals.FindTrack(sSystem, nPeriodicity, nCompression)
        If nFound < 0 Then Return
        tSignals.atTracks(nFound).bPassed = bPassed
        tSignals.atTracks(nFound).bForced = bForced
        ' TypeTrack is a structure, so this is a full value copy used as the swap temporary.
        Dim tTrack As TypeTrack = tSignals.atTracks(nIndex)
        tSignals.atTracks(nIndex) = tSignals.atTracks(nFound)
        tSignals.atTracks(nFound) = tTrack
    End Sub

    ''' <summary>
    ''' Empties the track list of one timeframe; the vote line, filters and orders remain.
    ''' </summary>
    Public Overrides Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        Dim tSignals As TypeSignals = CType(mcolSignals(sKey), TypeSignals)
        ' The count and the array are reset together, because loops use the count.
        tSignals.nNumTracks = 0
        ReDim tSignals.atTracks(-1)
    End Sub

    ''' <summary>
    ''' Resets the voted filter and all filter tracks of one timeframe, leaving the voted filter's
    ''' names in place.
    ''' </summary>
    Public Overrides Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.nNumFilters = 0
        tSignals.tVotedFilter.nNumRec = 0
        ReDim tSignals.tVotedFilter.abLongs(-1)
        ReDim tSignals.tVotedFilter.abShorts(-1)
        ReDim tSignals.atFilters(-1)
    End Sub

    ''' <summary>
    ''' Arrays are returned by reference. When no voted filter has been set, the result is 0 and the
    ''' outputs keep whatever the caller passed.
    ''' </summary>
    Public Overrides Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
        Dim nNumRec As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            If tSignals.tVotedFilter.abLongs Is Nothing Then
                nNumRec = 0
            Else
                abLong = tSignals.tVotedFilter.abLongs
                abShort = tSignals.tVotedFilter.abShorts
                nNumRec = tSignals.tVotedFilter.nNumRec
            End If
        End If
        Return nNumRec
    End Function

    ''' <summary>
    ''' Replaces the voted filter with copies of each array under a fixed name, creating the entry
    ''' when missing.
    ''' </summary>
    Public Overrides Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer,
                                        ByRef abLongs() As Boolean, ByRef abShorts() As Boolean)
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            mcolSignals.Add(sKey, tSignals)
        End If
        ' TypeFilter copies the arrays, so the caller may reuse them afterwards.
        tSignals.tVotedFilter = New TypeFilter("_Filter", "Filter", lNumRec, abLongs, abShorts)
    End Sub

    ''' <summary>
    ''' Appends a filter without looking for an existing name, so adding the same name twice gives
    ''' two filters, and FindFilter returns the first.
    ''' </summary>
    Public Overrides Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sFilterName As String,
                                   ByVal sShortName As String, ByVal nNumRec As Integer,
                                   ByRef abLongs() As Boolean, ByRef abShorts() As Boolean)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
        Else
            tSignals = New TypeSignals(nPeriodicity, nCompression)
            mcolSignals.Add(sKey, tSignals)
        End If
        ' The count and the array grow together.
        tSignals.nNumFilters += 1S
        ReDim Preserve tSignals.atFilters(tSignals.nNumFilters - 1)
        tSignals.atFilters(tSignals.nNumFilters - 1) = New TypeFilter(sFilterName, sShortName, nNumRec, abLongs, abShorts)
    End Sub

    ''' <summary>
    ''' The index is into the one matching entry's filters. Returns 0 with the outputs untouched
    ''' when the entry is missing or the index is too large.
    ''' </summary>
    Public Overrides Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer,
                                          ByRef sFilterName As String, ByRef sShortFilterName As String,
                                          ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) As Integer
        Dim nNumRec As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            If nIndex >= tSignals.nNumFilters Then
                nNumRec = 0
            Else
                With tSignals.atFilters(nIndex)
                    sFilterName = .sName
                    sShortFilterName = .sShortName
                    abLongs = .abLongs
                    abShorts = .abShorts
                    nNumRec = .nNumRec
                End With
            End If
        End If
        Return nNumRec
    End Function

    Public Overrides Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim nNumFilters As Integer
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            nNumFilters = tSignals.nNumFilters
        End If
        Return nNumFilters
    End Function

    ''' <summary>
    ''' Copies the first nNumOrders elements into a fresh array of exactly that length. It only
    ''' applies when the entry already exists, unlike the vote-line and system setters, which create
    ''' it.
    ''' </summary>
    Public Overrides Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumOrders As Integer,
                                   ByRef aoOrders() As COrderStrategy)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            ReDim tSignals.aoOrders(nNumOrders - 1)
            tSignals.nNumOrders = nNumOrders
            ' Array.Copy needs aoOrders to hold at least nNumOrders elements.
            Array.Copy(aoOrders, tSignals.aoOrders, nNumOrders)
        End If
    End Sub

    Private Function CheckOrders(ByVal nNumOrders As Integer, ByVal aoOrders() As COrderStrategy,
                                 ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim oPeriod As CPeriod
        Dim tSignals As TypeSignals
        Dim sKey As String
        Dim n As Integer
        Dim bLastOpen As Boolean

        For n = 0 To nNumOrders - 1
            bLastOpen = False
            If n = nNumOrders - 1 Then
                oPeriod = New CPeriod(nPeriodicity, nCompression)
                sKey = oPeriod.Key()
                If mcolSignals.ContainsKey(sKey) Then
                    tSignals = CType(mcolSignals(sKey), TypeSignals)
                    If tSignals.tVoteLine.nNumSignals > 0 Then
                        bLastOpen = (tSignals.tVoteLine.anSig(tSignals.tVoteLine.nNumSignals - 1) And &H100000) = &H100000
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the stored order array itself together with its count, or 0 with aoOrders untouched
    ''' when the entry is missing.
    ''' </summary>
    Public Overrides Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                        ByRef aoOrders() As COrderStrategy) As Integer
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            aoOrders = tSignals.aoOrders
            Return tSignals.nNumOrders
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Same as GetOrders; array covariance exposes the array through the interface type, and it is
    ''' still the stored array.
    ''' </summary>
    Public Overrides Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByRef aoOrders() As IOrderStrategy) As Integer
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            aoOrders = tSignals.aoOrders
            Return tSignals.nNumOrders
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' asSources is cleared first, so the caller gets Nothing for a missing entry rather than a
    ''' stale array.
    ''' </summary>
    Public Overrides Sub GetSignalSources(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSources() As String)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        asSources = Nothing
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            asSources = tSignals.asSources
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored probe array and its count, or Nothing and 0 when the timeframe has no
    ''' entry.
    ''' </summary>
    Public Function GetSignalAIInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoAIInfo() As CAIProbe) As Integer
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        aoAIInfo = Nothing
        Dim tSignals As TypeSignals = Nothing
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            aoAIInfo = tSignals.aoAIInfo
        End If
        If tSignals Is Nothing Then
            Return 0
        End If
        Return tSignals.nNumAIInfo
    End Function

    ''' <summary>
    ''' Stores the array as given, without the clamping to the vote line's signal count that
    ''' SetVoteLineAIInfo applies.
    ''' </summary>
    Public Sub SetSignalAIInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumAIInfo As Integer,
                               ByVal aoAIInfo() As CAIProbe)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            tSignals.nNumAIInfo = nNumAIInfo
            tSignals.aoAIInfo = aoAIInfo
        End If
    End Sub

    ''' <summary>
    ''' Picks the results database according to the DSS setting and saves the entry's orders there.
    ''' </summary>
    Public Overrides Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity,
                                    ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
        If tAnalyzeSettings.bDSSEnabled Then
            SaveOrdersInternal(oDP, sProfileName, nPeriodicity, nCompression, tAnalyzeSettings, modUtility.goDBResultsDSS())
        Else
            SaveOrdersInternal(oDP, sProfileName, nPeriodicity, nCompression, tAnalyzeSettings, modUtility.goDBResults())
        End If
    End Sub

    ''' <summary>
    ''' Nothing is written when the timeframe has no entry or no orders were ever set.
    ''' </summary>
    Private Sub SaveOrdersInternal(ByVal oDP As CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity,
                                   ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings,
                                   ByVal oDBResults As dao.Database)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)

        If mcolSignals.ContainsKey(oPeriod.Key()) Then
            Dim aoOrders() As COrderStrategy
            Dim tSignals As TypeSignals = CType(mcolSignals(oPeriod.Key()), TypeSignals)
            aoOrders = tSignals.aoOrders
            Dim tStats As TSTATS = tSignals.tStats
            If aoOrders IsNot Nothing Then
                Dim oOrders As New COrders(oDBResults)
                oOrders.Initialize(msUniqueId, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression,
                                   Nothing, String.Empty)
                ' The DSS path passes no data series and instead names the instrument, the windows
                ' saved in the stats and oDP's profit data explicitly. The other path lets COrders
                ' take these from oDP.
                If tAnalyzeSettings.bDSSEnabled Then
                    oOrders.SaveOrders(CType(Nothing, CNSDPBase), msSymbol, msCountry, msExchange, mnSymbolType, oDP.ProfitData,
                                       tSignals.tStats.BTBegin, tSignals.tStats.BTLength, tSignals.tStats.FTBegin, tSignals.tStats.FTLength,
                                       aoOrders, tStats, tAnalyzeSettings, True)
                Else
                    oOrders.SaveOrders(oDP, aoOrders, tStats, tAnalyzeSettings, True)
                End If
                ' COrders is created for this call alone, so it is disposed here.
                oOrders.Dispose()
            End If
        End If
    End Sub

    Public Overrides Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            Return tSignals.nNumOrders
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Copies the stored stats. For a missing timeframe it gives a default TSTATS whose sig is
    ''' SIG_NONETRIGGERED, the same state a new entry starts in.
    ''' </summary>
    Public Overrides Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef t_Stats As TSTATS)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tEmptyStats As TSTATS
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            t_Stats = tSignals.tStats
        Else
            t_Stats = tEmptyStats
            t_Stats.sig = SIG_NONETRIGGERED
        End If
    End Sub

    ''' <summary>
    ''' Recomputes only the signal part of the stats, at the record matching dDate, starting from an
    ''' empty TSTATS; when the timeframe has no entry, tStats is left as passed.
    ''' </summary>
    Public Overrides Sub SignalStatistics(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()
        Dim tEmptyStats As TSTATS

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            tStats = tEmptyStats
            ' The record is found from the date on the given series; CalcSignalStats exits without
            ' filling the signal fields when that record lies outside the series.
            tSignals.CalcSignalStats(CType(oDP, COTDPBase), oDP.FindRecordByDate(dDate), bAllStrategies, tStats)
        End If
    End Sub

    ''' <summary>
    ''' Looks up track nIndex in the concatenated list, as TrackSignals does. Returns the stats
    ''' recorded for back-test end date dBTEndDate, or the track's current stats when that date was
    ''' never recorded. Gives empty stats when the index is past every track.
    ''' </summary>
    Public Overrides Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer,
                                         ByVal dBTEndDate As Date, ByRef t_Stats As TypeSysStats)
        Dim tSignals As TypeSignals
        Dim tEmptyStats As TypeSysStats
        t_Stats = tEmptyStats
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                If nIndex - tSignals.nNumTracks < 0 Then
                    With tSignals.atTracks(nIndex)
                        ' TryGetValue writes a default value on a miss, hence the fallback
                        ' assignment.
                        If Not .colDynamicStats.TryGetValue(dBTEndDate, t_Stats) Then
                            t_Stats = .tStats
                        End If
                    End With
                    Exit For
                Else
                    nIndex -= tSignals.nNumTracks
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends a space and the suffix to each track name of one timeframe; for example, Sys1 with
    ''' suffix B becomes Sys1 B. FindTrack matches the new name afterwards, so a later AddSystem
    ''' with the old name adds a separate track.
    ''' </summary>
    Friend Sub RenameTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        For n As Integer = 0 To tSignals.nNumTracks - 1
            With tSignals.atTracks(n)
                .sSystem = .sSystem & " " & sSuffix
            End With
        Next
    End Sub

    ''' <summary>
    ''' Same renaming, applied to filter names and short names.
    ''' </summary>
    Friend Sub RenameFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
        Dim tSignals As TypeSignals
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        For n As Integer = 0 To tSignals.nNumFilters - 1
            With tSignals.atFilters(n)
                .sName = .sName & " " & sSuffix
                .sShortName = .sShortName & " " & sSuffix
            End With
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the entry's statistics at record nRec for the given back-test and forward-test
    ''' windows. oDP must be a COTDPBase or Nothing, because CType casts it unconditionally.
    ''' </summary>
    Public Overrides Sub CalcVotedStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex,
                                             ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity,
                                             ByVal nCompression As Short, ByVal nRec As Integer,
                                             ByVal nBegBT As Integer, ByVal nLenBT As Integer,
                                             ByVal nBegFT As Integer, ByVal nLenFT As Integer,
                                             ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            tSignals.CalcStatistics(CType(oDP, COTDPBase), nNumBarsPerYear, oSymbol, oProfitData, nRec, nBegBT, nLenBT, nBegFT, nLenFT,
                                    bAllStrategies, tAnalyzeSettings)
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the stored stats, including the windows that GetOptimizationIntervals later
    ''' reads; ignored for a missing timeframe.
    ''' </summary>
    Public Overrides Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If mcolSignals.ContainsKey(sKey) Then
            tSignals = CType(mcolSignals(sKey), TypeSignals)
            tSignals.tStats = tStats
        End If
    End Sub

    ''' <summary>
    ''' Computes profit statistics over the back-test window for one track chosen through the
    ''' concatenated list. The stats are stamped with dBTEndDate and recorded in the track's
    ''' per-date history, replacing any entry for that date. TrackStatistics with the same date
    ''' returns them afterwards.
    ''' </summary>
    Public Overrides Sub CalcTrackStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex,
                                             ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity,
                                             ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date,
                                             ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer,
                                             ByVal nBegFT As Integer, ByVal nLenFT As Integer)
        Dim tSignals As TypeSignals
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                If nIndex - tSignals.nNumTracks < 0 Then
                    With tSignals.atTracks(nIndex)
                        ' Only the back-test window feeds the track's stats.
                        .CalcProfitStats(CType(oDP, COTDPBase), nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT)
                        .tStats.dBTEndDate = dBTEndDate
                        ' Remove comes before Add because Dictionary.Add throws on a duplicate
                        ' key.
                        If .colDynamicStats.ContainsKey(dBTEndDate) Then
                            .colDynamicStats.Remove(dBTEndDate)
                        End If
                        .colDynamicStats.Add(dBTEndDate, .tStats)
                    End With
                    Exit For
                End If
                nIndex -= tSignals.nNumTracks
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same placement as CalcTrackStatistics, but with stats supplied by the caller instead of
    ''' calculated.
    ''' </summary>
    Public Overrides Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer,
                                            ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)
        Dim tSignals As TypeSignals
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            If tSignals.nPeriodicity > nPeriodicity Or tSignals.nPeriodicity = nPeriodicity And tSignals.nCompression >= nCompression Then
                If nIndex - tSignals.nNumTracks < 0 Then
                    With tSignals.atTracks(nIndex)
                        .tStats = tSysStats
                        .tStats.dBTEndDate = dBTEndDate
                        If .colDynamicStats.ContainsKey(dBTEndDate) Then
                            .colDynamicStats.Remove(dBTEndDate)
                        End If
                        .colDynamicStats.Add(dBTEndDate, .tStats)
                    End With
                    Exit For
                End If
                nIndex -= tSignals.nNumTracks
            End If
        Next
    End Sub

    ''' <summary>
    ''' Remaps the vote line, scores and orders from one data series to another. The vote line goes
    ''' first because ConvertOrder looks up converted order records in the already-converted vote
    ''' line. Swapping the two calls would make those lookups fail and drop the orders.
    ''' </summary>
    Public Overrides Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                         ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal oSymbolTo As LandeBex,
                                         ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean,
                                         ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.tVoteLine.Convert(CType(oDPFrom, COTDPBase), CType(oDPTo, COTDPBase), bPreventCheating, bSignalsOnly,
                                   nToleranceBefore, nToleranceAfter)
        tSignals.Convert(CType(oDPFrom, COTDPBase), CType(oDPTo, COTDPBase), oSymbolTo, tCommissions)
    End Sub

    ''' <summary>
    ''' Converts only tracks whose own timeframe equals the requested one; tracks under this key
    ''' with another timeframe keep their source records.
    ''' </summary>
    Public Overrides Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                       ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean,
                                       ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        Dim n As Integer
        Dim oFrom As COTDPBase = CType(oDPFrom, COTDPBase)
        Dim oTo As COTDPBase = CType(oDPTo, COTDPBase)
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        For n = 0 To tSignals.nNumTracks - 1
            If tSignals.atTracks(n).nPeriodicity = nPeriodicity And tSignals.atTracks(n).nCompression = nCompression Then
                tSignals.atTracks(n).Convert(oFrom, oTo, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts the voted filter and every filter track. All end up sized to oDPTo's record count,
    ''' except filters with no records, which are left as they are.
    ''' </summary>
    Public Overrides Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                        ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean,
                                        ByVal bPreviousBar As Boolean)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim tSignals As TypeSignals
        Dim sKey As String = oPeriod.Key()

        If Not mcolSignals.ContainsKey(sKey) Then Return
        Dim n As Integer
        Dim oFrom As COTDPBase = CType(oDPFrom, COTDPBase)
        Dim oTo As COTDPBase = CType(oDPTo, COTDPBase)
        tSignals = CType(mcolSignals(sKey), TypeSignals)
        tSignals.tVotedFilter.Convert(oFrom, oTo, bPreventCheating, bPreviousBar)
        For n = 0 To tSignals.nNumFilters - 1
            tSignals.atFilters(n).Convert(oFrom, oTo, bPreventCheating, bPreviousBar)
        Next
    End Sub

    ''' <summary>
    ''' Copies this node's identity and timeframe entries into oDestSignals, which must be a
    ''' CVotingSignals. The destination's existing entries are discarded, while its unique id,
    ''' content flags, children and aligned signals remain. The three flags choose which parts of
    ''' each entry are copied; see TypeSignals.CopyTo for what ends up shared rather than
    ''' duplicated.
    ''' </summary>
    Public Overrides Sub CopyTo(ByVal oDestSignals As CVotingSignalsBase, ByVal bTracks As Boolean, ByVal bVote As Boolean,
                                ByVal bFilter As Boolean)
        Dim oDest As CVotingSignals = CType(oDestSignals, CVotingSignals)
        oDest.SetSymbol(msSymbol)
        oDest.SetCountry(msCountry)
        oDest.SetExchange(msExchange)
        oDest.SetSymbolType(mnSymbolType)
        oDest.VotedPassed = mbVotePassed
        oDest.mdLastBackTestDate = mdLastBackTestDate
        oDest.mcolSignals.Clear()
        Dim tSrcSignals, tDstSignals As TypeSignals
        Dim n As Integer

        For n = 0 To mcolSignals.Count - 1
            tSrcSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            ' A new TypeSignals is made per entry, so the entry objects themselves are never
            ' shared, even where their arrays are.
            tDstSignals = New TypeSignals(tSrcSignals.nPeriodicity, tSrcSignals.nCompression)
            tSrcSignals.CopyTo(tDstSignals, bTracks, bVote, bFilter)
            ' An entry whose stats show a signal gets the destination's unique id as its strategy
            ' name if that id is non-empty, and otherwise keeps the copied name. An entry with sig
            ' 0 or SIG_NONETRIGGERED gets an empty name. For example, sig SIG_TRADING_LONG copied
            ' into a destination with id S2 gives strategy S2.
            If tSrcSignals.tStats.sig <> 0 And tSrcSignals.tStats.sig <> SIG_NONETRIGGERED Then
                If oDestSignals.UniqueID.Length > 0 Then
                    tDstSignals.tStats.sStrategy = oDestSignals.UniqueID
                End If
            Else
                tDstSignals.tStats.sStrategy = ""
            End If
            ' Same key as the source, so the destination keeps the source's key order.
            oDest.mcolSignals.Add(mcolSignals.GetKey(n), tDstSignals)
        Next
    End Sub

    ''' <summary>
    ''' Merges another node's data for records nStartRec to nEndRec into this one. Entries are
    ''' paired by position in key order, not by key, and the whole merge is skipped when the entry
    ''' counts differ. Children are then merged pairwise, but only if the child counts also match.
    ''' </summary>
    Public Overrides Sub Merge(ByVal oSourceSignals As CVotingSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                               ByVal bOverwriteEntireSection As Boolean)
        Dim tDstSignals, tSrcSignals As TypeSignals
        Dim oSource As CVotingSignals = CType(oSourceSignals, CVotingSignals)

        If mcolSignals.Count <> oSource.mcolSignals.Count Then Return
        Dim n As Integer
        For n = 0 To mcolSignals.Count - 1
            tDstSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            tSrcSignals = CType(oSource.mcolSignals.GetByIndex(n), TypeSignals)
            tDstSignals.Merge(tSrcSignals, nStartRec, nEndRec, bOverwriteEntireSection)
        Next
        ' The child merge is skipped when the child counts differ, after the entries have already
        ' been merged.
        If maoTree.Length <> oSource.maoTree.Length Then Return
        For nChild As Integer = 0 To maoTree.Length - 1
            maoTree(nChild).Merge(oSource.maoTree(nChild), nStartRec, nEndRec, bOverwriteEntireSection)
        Next
    End Sub

    ''' <summary>
    ''' Setting resizes the child array while keeping existing children; new slots are Nothing, and
    ''' 0 leaves an empty array.
    ''' </summary>
    Public Overrides Property NumChildSignals() As Integer
        Get
            Return maoTree.Length
        End Get
        Set(ByVal value As Integer)
            ReDim Preserve maoTree(value - 1)
        End Set
    End Property

    Public Overrides Property ChildSignals(ByVal nIndex As Integer) As CVotingSignalsBase
        Get
            Return maoTree(nIndex)
        End Get
        Set(ByVal oChildSignals As CVotingSignalsBase)
            maoTree(nIndex) = oChildSignals
        End Set
    End Property

    ''' <summary>
    ''' Returns the aligned nodes in key order, which PCKey makes offset-first, in an array that is
    ''' new on each call. Returns 0 and leaves the output untouched when there are none.
    ''' </summary>
    Public Overrides Function GetAlignedSignals(ByRef aoAlignSignals() As CVotingSignalsBase) As Integer
        If mcolAlignSignals.Count = 0 Then
            Return 0
        Else
            ReDim aoAlignSignals(mcolAlignSignals.Count - 1)
            mcolAlignSignals.Values.CopyTo(aoAlignSignals, 0)
            Return mcolAlignSignals.Count
        End If
    End Function

    ''' <summary>
    ''' Searches the whole tree, since -1 means no depth limit.
    ''' </summary>
    Public Overrides Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase
        Return GetSignalsEx(sUniqueId, -1)
    End Function

    ''' <summary>
    ''' Depth 2 searches this node, its children and its grandchildren.
    ''' </summary>
    Public Overrides Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase
        Return GetSignalsEx(sStrategy, 2)
    End Function

    ''' <summary>
    ''' Depth-first search for a node by unique id, testing this node first and then children in
    ''' array order, stopping at the first hit. nMaxLevelDeep is decremented once per level and 0
    ''' stops descent. So with 2, the root calls children with 1 and they call grandchildren with 0,
    ''' which only test themselves. Returns Nothing when not found.
    ''' </summary>
    Public Overrides Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase
        Dim n As Integer
        Dim oSignals As CVotingSignalsBase = Nothing

        If msUniqueId = sUniqueId Then
            oSignals = Me
        Else
            If nMaxLevelDeep <> 0 Then
                If nMaxLevelDeep <> -1 Then
                    nMaxLevelDeep -= 1
                End If
                For n = 0 To maoTree.Length - 1
                    oSignals = maoTree(n).GetSignalsEx(sUniqueId, nMaxLevelDeep)
                    If oSignals IsNot Nothing Then
                        Exit For
                    End If
                Next
            End If
        End If
        Return oSignals
    End Function

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Return msUniqueId
        End Get
    End Property

    ''' <summary>
    ''' Changes the id used by GetSignalsEx and CompareTo; children keep their own ids.
    ''' </summary>
    Friend Sub SetUniqueId(ByVal sUniqueId As String)
        msUniqueId = sUniqueId
    End Sub

    Public Overrides Property HasVote() As Boolean
        Get
            Return mbHasVote
        End Get
        Set(ByVal value As Boolean)
            mbHasVote = value
        End Set
    End Property

    Public Overrides Property HasTracks() As Boolean
        Get
            Return mbHasTracks
        End Get
        Set(ByVal value As Boolean)
            mbHasTracks = value
        End Set
    End Property

    Public Overrides Property HasFilters() As Boolean
        Get
            Return mbHasFilters
        End Get
        Set(ByVal value As Boolean)
            mbHasFilters = value
        End Set
    End Property

    ''' <summary>
    ''' Total order used to compare whole trees. It compares symbol, country, exchange, symbol type,
    ''' unique id, the three content flags, child count and each child recursively, then entry count
    ''' and each entry's key and content in key order. Returns 1 for Nothing and throws for other
    ''' types. Every child slot must hold a CVotingSignals.
    ''' </summary>
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
        If oObj Is Nothing Then Return 1

        If Not TypeOf oObj Is CVotingSignals Then
            Throw New ArgumentException("Invalid object type (!=CVotingSignals).", oObj.ToString)
        End If
        Dim oSignals As CVotingSignals = CType(oObj, CVotingSignals)
        Dim oOtherChild, oChild As CVotingSignals
        Dim tSignals As TypeSignals
        Dim sKey As String
        Dim n As Integer

        ' String.Compare uses the current culture here, and Nothing sorts before any string.
        Dim nRtn As Integer = String.Compare(msSymbol, oSignals.Symbol)
        If nRtn <> 0 Then Return nRtn
        nRtn = String.Compare(msCountry, oSignals.Country)
        If nRtn <> 0 Then Return nRtn
        nRtn = String.Compare(msExchange, oSignals.Exchange)
        If nRtn <> 0 Then Return nRtn
        nRtn = mnSymbolType.CompareTo(oSignals.SymbolType)
        If nRtn <> 0 Then Return nRtn
        nRtn = String.Compare(msUniqueId, oSignals.UniqueID)
        If nRtn <> 0 Then Return nRtn
        nRtn = mbHasTracks.CompareTo(oSignals.HasTracks)
        If nRtn <> 0 Then Return nRtn
        nRtn = mbHasVote.CompareTo(oSignals.HasVote)
        If nRtn <> 0 Then Return nRtn
        nRtn = mbHasFilters.CompareTo(oSignals.HasFilters)
        If nRtn <> 0 Then Return nRtn
        nRtn = maoTree.GetLength(0).CompareTo(oSignals.NumChildSignals)
        If nRtn <> 0 Then Return nRtn
        For n = 0 To maoTree.GetLength(0) - 1
            oChild = CType(maoTree(n), CVotingSignals)
            oOtherChild = CType(oSignals.ChildSignals(n), CVotingSignals)
            nRtn = oChild.CompareTo(oOtherChild)
            If nRtn <> 0 Then Return nRtn
        Next
        nRtn = mcolSignals.Count.CompareTo(oSignals.mcolSignals.Count)
        If nRtn <> 0 Then Return nRtn
        For n = 0 To mcolSignals.Count - 1
            ' Keys come back sorted on both sides, so pairing by position pairs equal keys
            ' whenever the two key sets match.
            sKey = CStr(mcolSignals.GetKey(n))
            nRtn = sKey.CompareTo(CStr(oSignals.mcolSignals.GetKey(n)))
            If nRtn <> 0 Then Return nRtn
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            nRtn = tSignals.CompareTo(CType(oSignals.mcolSignals.GetByIndex(n), TypeSignals))
            If nRtn <> 0 Then Return nRtn
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Writes this node and, up to nDepth levels, its children. The layout is: version 1 as Int16,
    ''' record count, each record's date, instrument strings and type, unique id, VotePassed, five
    ''' flags saying which parts follow, entry count, each entry, then child count and children. A
    ''' part is written only when it is both requested and present in this node; FromBinary must
    ''' read in exactly this order.
    ''' </summary>
    Public Overrides Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oDP As CNSDPBase,
                                  ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean,
                                  ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean,
                                  ByVal bScores As Boolean, ByVal nDepth As Integer, ByVal oConditionsMgr As CConditionManager)
        oBin.Write(1S)
        oBin.Write(oDP.NumRec)
        Dim oChild As CVotingSignals
        Dim tSignals As TypeSignals
        Dim n As Integer
        Dim dDate As Date

        ' Dates are stored as OLE Automation values of their UTC time, and FromBinary turns them
        ' back into local time. Every child writes its own copy of this table.
        For n = 0 To oDP.NumRec - 1
            dDate = oDP.Date(n)
            dDate = dDate.ToUniversalTime()
            oBin.Write(dDate.ToOADate())
        Next
        ' Strings go through CResultsMgr so that FromBinary can read them back with the matching
        ' call.
        CResultsMgr.StringToBinary(msSymbol, oBin)
        CResultsMgr.StringToBinary(msCountry, oBin)
        CResultsMgr.StringToBinary(msExchange, oBin)
        oBin.Write(CShort(mnSymbolType))
        CResultsMgr.StringToBinary(msUniqueId, oBin)
        oBin.Write(mbVotePassed)
        ' The flags below are what actually gets written; FromBinary reads them into mbHasVote,
        ' bScores, mbHasTracks, mbHasFilters and bFilterTracks in the same order.
        Dim bSaveVote As Boolean = bVoteLine AndAlso mbHasVote
        Dim bSaveScores As Boolean = bScores AndAlso mbHasVote
        Dim bSaveTracks As Boolean = bSystemTracks AndAlso mbHasTracks
        Dim bSaveVotedFilter As Boolean = bVotedFilter AndAlso mbHasFilters
        Dim bSaveFilterTracks As Boolean = bFilterTracks AndAlso mbHasFilters
        oBin.Write(bSaveVote)
        oBin.Write(bSaveScores)
        oBin.Write(bSaveTracks)
        oBin.Write(bSaveVotedFilter)
        oBin.Write(bSaveFilterTracks)
        oBin.Write(mcolSignals.Count)
        For n = 0 To mcolSignals.Count - 1
            tSignals = CType(mcolSignals.GetByIndex(n), TypeSignals)
            tSignals.ToBinary(oBin, oDP, bSaveVote, bSaveTracks, bSaveVotedFilter, bSaveFilterTracks, bSaveScores, oConditionsMgr)
        Next
        ' At depth 0 a child count of 0 is written, so the reader sees a leaf even if children
        ' exist. For example, depth 1 writes this node and its children, and each child with no
        ' children of its own.
        If nDepth > 0 Then
            oBin.Write(maoTree.Length)
            For n = 0 To maoTree.Length - 1
                oChild = CType(maoTree(n), CVotingSignals)
                ' Children get the caller's requests, not this node's filtered flags, so each
                ' child applies its own content flags.
                oChild.ToBinary(oBin, oDP, bVoteLine, bSystemTracks, bVotedFilter, bFilterTracks, bScores, nDepth - 1, oConditionsMgr)
            Next
        Else
            oBin.Write(0)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a node from ToBinary output, replacing existing entries and children.
    ''' adActualDPDates is the date table of the series now loaded. Each entry remaps saved record
    ''' indices by looking up the saved date in that table and drops data whose date is absent.
    ''' </summary>
    Public Overrides Sub FromBinary(ByVal oBin As BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager)
        Dim tSignals As TypeSignals
        Dim n, nCount As Integer
        Dim oPeriod As CPeriod
        Dim bScores, bFilterTracks As Boolean
        Dim nVersion As Short = oBin.ReadInt16()
        Dim nNumDates As Integer = oBin.ReadInt32()
        Dim adOriginalDates(nNumDates - 1) As Date
        Dim dDate As Date

        For n = 0 To nNumDates - 1
            dDate = Date.FromOADate(oBin.ReadDouble())
            ' FromOADate yields an unspecified kind, so marking it UTC first makes ToLocalTime
            ' shift it back to the local time that ToBinary converted from.
            dDate = New Date(dDate.Ticks, DateTimeKind.Utc)
            adOriginalDates(n) = dDate.ToLocalTime()
        Next
        msSymbol = CResultsMgr.StringFromBinary(oBin)
        msCountry = CResultsMgr.StringFromBinary(oBin)
        msExchange = CResultsMgr.StringFromBinary(oBin)
        mnSymbolType = CType(oBin.ReadInt16(), enuSymbolType)
        msUniqueId = CResultsMgr.StringFromBinary(oBin)
        mbVotePassed = oBin.ReadBoolean()
        mbHasVote = oBin.ReadBoolean()
        bScores = oBin.ReadBoolean()
        mbHasTracks = oBin.ReadBoolean()
        mbHasFilters = oBin.ReadBoolean()
        bFilterTracks = oBin.ReadBoolean()
        nCount = oBin.ReadInt32()
        ' Entries are re-keyed from their own periodicity and compression, since no keys are
        ' stored.
        mcolSignals = New SortedList(nCount)
        For n = 0 To nCount - 1
            tSignals = New TypeSignals(oBin, adOriginalDates, adActualDPDates, mbHasVote, mbHasTracks, mbHasFilters, bFilterTracks,
                                       bScores, oConditionsMgr)
            oPeriod = New CPeriod(tSignals.nPeriodicity, tSignals.nCompression)
            mcolSignals.Add(oPeriod.Key(), tSignals)
        Next
        nCount = oBin.ReadInt32()
        ' Zero children give an empty array, not Nothing, so Length is always usable.
        ReDim maoTree(nCount - 1)
        For n = 0 To maoTree.Length - 1
            ' Each child reads its own date table from the stream but remaps onto the same actual
            ' dates.
            maoTree(n) = New CVotingSignals(oBin, adActualDPDates, oConditionsMgr)
        Next
    End Sub

    ''' <summary>
    ''' Looks up an aligned node by timeframe and offset; returns False and sets the output to
    ''' Nothing when absent.
    ''' </summary>
    Public Function TryGetAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer,
                                         ByRef oAlignSignal As CVotingSignalsBase) As Boolean
        Return mcolAlignSignals.TryGetValue(PCKey(nPeriodicity, nCompression, nOffset), oAlignSignal)
    End Function

    Public Function ContainsAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As Boolean
        Return mcolAlignSignals.ContainsKey(PCKey(nPeriodicity, nCompression, nOffset))
    End Function

    ''' <summary>
    ''' Stores or replaces the aligned node for a timeframe and offset; passing Nothing removes any
    ''' existing one.
    ''' </summary>
    Public Sub AddAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer,
                                 ByVal oAlignSignals As CVotingSignalsBase)
        Dim sKey As String = PCKey(nPeriodicity, nCompression, nOffset)

        If mcolAlignSignals.ContainsKey(sKey) Then
            mcolAlignSignals.Remove(sKey)
        End If
        If oAlignSignals IsNot Nothing Then
            mcolAlignSignals.Add(sKey, oAlignSignals)
        End If
    End Sub

    Public Sub ClearAlignedSignals()
        If mcolAlignSignals.Count <> 0 Then
            mcolAlignSignals.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Key for aligned nodes. The offset is zero-padded to five characters and placed first, so
    ''' string order sorts by offset for offsets 0 to 99999. For example, offset 12, a periodicity
    ''' whose value is 3 and compression 5 give 00012;3;5.
    ''' </summary>
    Private Function PCKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String
        Return nOffset.ToString().PadLeft(5, "0"c) & ";" & CInt(nPeriodicity).ToString() & ";" & nCompression.ToString()
    End Function

    Public Property LastBackTestDate() As Date
        Get
            Return mdLastBackTestDate
        End Get
        Set(ByVal value As Date)
            mdLastBackTestDate = value
        End Set
    End Property

    Public Property DPLastBackTest() As CNSDPBase
        Get
            Return moDPLastBackTest
        End Get
        Set(ByVal value As CNSDPBase)
            moDPLastBackTest = value
        End Set
    End Property

    ''' <summary>
    ''' Holds all data of one timeframe: the vote line with its parallel per-signal sources and AI
    ''' probes, per-record long and short scores, system tracks, voted filter and filter tracks,
    ''' orders and statistics. Counts are kept beside the arrays, and loops use the counts. As a
    ''' class, an entry fetched from the list is changed in place.
    ''' </summary>
    Private Class TypeSignals
        Implements IComparable

        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        ''' <summary>
        ''' Sparse vote line: ascending anRec with parallel signal words. asSources and aoAIInfo are
        ''' indexed by the same signal positions, which is why RemoveSignal shifts all of them
        ''' together.
        ''' </summary>
        Public tVoteLine As CVotingSignals.TypeTrack
        Public atTracks() As CVotingSignals.TypeTrack
        Public nNumTracks As Short
        Public tVotedFilter As CVotingSignals.TypeFilter
        Public atFilters() As CVotingSignals.TypeFilter
        Public nNumFilters As Short
        Public nTickCount As Integer

        Public atPatternInfo() As TypePatternSystemInfo
        ''' <summary>
        ''' Scores are dense, one per data record, unlike the sparse signals.
        ''' </summary>
        Public anLongScore() As Short
        Public anShortScore() As Short
        Public aoOrders() As COrderStrategy
        Public nNumOrders As Integer
        Public asSources() As String
        Public nNumSources As Integer
        Public aoAIInfo() As CAIProbe
        Public nNumAIInfo As Integer

        ''' <summary>
        ''' sig starts as SIG_NONETRIGGERED for a new entry; the BT and FT fields hold the windows
        ''' that GetOptimizationIntervals reads.
        ''' </summary>
        Public tStats As TSTATS

        ''' <summary>
        ''' Builds an entry from a stream. The string fields are set first so they are never
        ''' Nothing, even when the vote line or voted filter is not in the stream.
        ''' </summary>
        Public Sub New(ByVal oBinReader As BinaryReader, ByVal adOriginalDates() As Date,
                       ByVal adActualDates() As Date, ByVal bVoteLine As Boolean,
                       ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean,
                       ByVal bScores As Boolean, ByVal oConditionsMgr As CConditionManager)
            tVoteLine.sSystem = ""
            tVotedFilter.sName = ""
            tVotedFilter.sShortName = ""

            FromBinary(oBinReader, adOriginalDates, adActualDates, bVoteLine,
                       bSystemTracks, bVotedFilter, bFilterTracks, bScores, oConditionsMgr)
        End Sub

        Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
            tVoteLine.sSystem = ""
            tVotedFilter.sName = ""
            tVotedFilter.sShortName = ""

            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.tStats.sig = SIG_NONETRIGGERED
        End Sub

        ''' <summary>
        ''' Copies this entry into tDestSignals according to the three flags. Tracks, sources, AI
        ''' info and orders end up shared by reference with the source. Score arrays are duplicated.
        ''' </summary>
        Public Sub CopyTo(ByRef tDestSignals As CVotingSignals.TypeSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
            tDestSignals.nPeriodicity = nPeriodicity
            tDestSignals.nCompression = nCompression

            ' Tracks are copied only when requested and present; otherwise the destination's list
            ' becomes Nothing with count 0.
            If bTracks And nNumTracks > 0 Then
                tDestSignals.nNumTracks = nNumTracks
                tDestSignals.atTracks = atTracks
            Else
                tDestSignals.atTracks = Nothing
                tDestSignals.nNumTracks = 0
            End If
            ' With bVote False, the destination keeps its own vote line, scores, sources, AI info
            ' and orders.
            If bVote Then
                If anLongScore IsNot Nothing Then
                    ReDim tDestSignals.anLongScore(anLongScore.Length - 1)
                    anLongScore.CopyTo(tDestSignals.anLongScore, 0)
                Else
                    tDestSignals.anLongScore = Nothing
                End If
                If anShortScore IsNot Nothing Then
                    ReDim tDestSignals.anShortScore(anShortScore.Length - 1)
                    anShortScore.CopyTo(tDestSignals.anShortScore, 0)
                Else
                    tDestSignals.anShortScore = Nothing
                End If
                ' The vote line is rebuilt through the TypeTrack constructor, which copies its
                ' signal arrays; its history dictionary starts empty.
                With tVoteLine
                    tDestSignals.tVoteLine = New CVotingSignals.TypeTrack(.sSystem, .bPassed, .bForced, .nPeriodicity, .nCompression, .nNumSignals,
                                                                          .anSig, .anRec, .atPatternInfo, .nColor)
                End With
                tDestSignals.asSources = asSources
                tDestSignals.nNumSources = nNumSources
                tDestSignals.aoAIInfo = aoAIInfo
                tDestSignals.nNumAIInfo = nNumAIInfo
                tDestSignals.nNumOrders = nNumOrders
                tDestSignals.aoOrders = aoOrders
            End If

            ' Filters get a new array holding the same structure values, so renaming the
            ' destination's filters leaves the source's names alone, though their Boolean arrays
            ' stay shared.
            If bFilters And nNumFilters > 0 Then
                ReDim tDestSignals.atFilters(nNumFilters - 1)
                atFilters.CopyTo(tDestSignals.atFilters, 0)
                tDestSignals.nNumFilters = nNumFilters
            Else
                tDestSignals.atFilters = Nothing
                tDestSignals.nNumFilters = 0
            End If

            ' Stats are copied regardless of the flags.
            tDestSignals.tStats = tStats
        End Sub

        ''' <summary>
        ''' Merges a source entry over records nStartRec to nEndRec. Tracks and filters are matched
        ''' by name, and filter matching ignores case. Source items with no match are skipped, never
        ''' added.
        ''' </summary>
        Public Sub Merge(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                         ByVal bOverwriteEntireSection As Boolean)
            Dim nSrcStartRec As Integer
            Dim nDstStartRec As Integer

            ' Each source track is matched to ours by name within this entry's timeframe.
            If tSourceSignals.nNumTracks > 0 Then
                For Each tSrcTrack As TypeTrack In tSourceSignals.atTracks
                    Dim nIndex As Integer = FindTrack(tSrcTrack.sSystem, nPeriodicity, nCompression)
                    If nIndex < 0 Then
                        Continue For
                    End If
                    atTracks(nIndex).Merge(tSrcTrack, nStartRec, nEndRec, bOverwriteEntireSection, False, nSrcStartRec,
                                           nDstStartRec)
                Next
            End If

            If tSourceSignals.nNumFilters > 0 Then
                For Each tSrcFilter As TypeFilter In tSourceSignals.atFilters
                    Dim nIndex As Integer = FindFilter(tSrcFilter.sName)
                    If nIndex < 0 Then
                        Continue For
                    End If
                    atFilters(nIndex).Merge(tSrcFilter, nStartRec, nEndRec, bOverwriteEntireSection)
                Next
            End If

            ' The voted filter and scores are copied record for record from nStartRec to nEndRec,
            ' then the sources and AI info follow the merged vote line's signals in that range. The
            ' track and vote-line splices find their own start from the signals.
            tVotedFilter.Merge(tSourceSignals.tVotedFilter, nStartRec, nEndRec, bOverwriteEntireSection)
            tVoteLine.Merge(tSourceSignals.tVoteLine, nStartRec, nEndRec, bOverwriteEntireSection, True, nSrcStartRec, nDstStartRec)
            MergeScoresV1(tSourceSignals, nStartRec, nEndRec)
            MergeSourcesV1(tSourceSignals, nStartRec, nEndRec)
            MergeAIInfo(tSourceSignals, nStartRec, nEndRec)
            MergeOrders(tSourceSignals, nStartRec, nEndRec, bOverwriteEntireSection)
        End Sub

        Private Sub MergeScores(ByVal tSourceSignals As TypeSignals, ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)
            Dim nCount As Integer

            If anLongScore Is Nothing OrElse anLongScore.Length = 0 Then
                Return
            End If
            If nSrcStartRec < 0 Then
                If nDstStartRec >= 0 Then
                    For n As Integer = nDstStartRec To anShortScore.Length - 1
                        anShortScore(n) = 0
                        anLongScore(n) = 0
                    Next
                End If
            Else
                nCount = anShortScore.Length - nSrcStartRec
                Array.Copy(tSourceSignals.anShortScore, nSrcStartRec, anShortScore, nSrcStartRec, nCount)
                Array.Copy(tSourceSignals.anLongScore, nSrcStartRec, anLongScore, nSrcStartRec, nCount)
            End If
        End Sub

        Private Sub MergeSources(ByVal tSourceSignals As TypeSignals, ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)
            Dim nCount As Integer

            If nNumSources = 0 Then
                If tSourceSignals.nNumSources = 0 Then
                    Return
                End If
                nNumSources = tSourceSignals.nNumSources
                ReDim asSources(nNumSources - 1)
            End If
            If nSrcStartRec < 0 Then
                If nDstStartRec >= 0 Then
                    For n As Integer = nDstStartRec To nNumSources - 1
                        asSources(n) = String.Empty
                    Next
                End If
            Else
                nCount = nNumSources - nSrcStartRec
                Array.Copy(tSourceSignals.asSources, nSrcStartRec, asSources, nSrcStartRec, nCount)
            End If
        End Sub

        ''' <summary>
        ''' Trims the vote line to what the orders account for. A signal whose record lies in no
        ''' order's span from signal entry to exit is removed. A signal inside a span keeps its
        ''' &amp;H7 bits only if it sits on some order's signal entry record, and its &amp;H1F0 bits
        ''' only if it sits on some order's signal exit record.
        ''' </summary>
        Friend Sub CleanupSignals()
            Dim alRemoveSig As List(Of Integer)
            Dim alRemoveSigEntry As List(Of Integer)
            Dim alRemoveSigExit As List(Of Integer)
            Dim bFound As Boolean

            If tVoteLine.nNumSignals = 0 Then
                Return
            End If

            alRemoveSig = New List(Of Integer)(tVoteLine.nNumSignals)
            alRemoveSigEntry = New List(Of Integer)(tVoteLine.nNumSignals)
            alRemoveSigExit = New List(Of Integer)(tVoteLine.nNumSignals)

            ' Every index starts as a candidate for losing its bits, and is taken off a list as
            ' soon as some order justifies keeping them. For example, take one order with signal
            ' entry 10, signal exit 18 and exit 20, and signals at 5, 10, 15 and 18. Then 5 is
            ' removed, 10 loses &H1F0, 15 loses both groups and 18 loses &H7.
            For n As Integer = 0 To tVoteLine.nNumSignals - 1
                alRemoveSigEntry.Add(n)
                alRemoveSigExit.Add(n)
            Next
            For n As Integer = 0 To tVoteLine.nNumSignals - 1
                bFound = False
                For n1 As Integer = 0 To nNumOrders - 1
                    If tVoteLine.anRec(n) >= aoOrders(n1).nSigEntryRec AndAlso
                       tVoteLine.anRec(n) <= aoOrders(n1).nExitRec Then
                        If tVoteLine.anRec(n) = aoOrders(n1).nSigEntryRec Then
                            alRemoveSigEntry.Remove(n)
                        End If
                        If tVoteLine.anRec(n) = aoOrders(n1).nSigExitRec Then
                            alRemoveSigExit.Remove(n)
                        End If
                        bFound = True
                    End If
                Next
                If bFound = False Then
                    alRemoveSig.Add(tVoteLine.anRec(n))
                End If
            Next

            ' Bits are cleared by index before any removal, because RemoveSignal shifts later
            ' signals down and would invalidate the indices; removal is then done by record
            ' number.
            For Each nOrderIndex As Integer In alRemoveSigEntry
                tVoteLine.anSig(nOrderIndex) = tVoteLine.anSig(nOrderIndex) And Not &H7
            Next
            For Each nOrderIndex As Integer In alRemoveSigExit
                tVoteLine.anSig(nOrderIndex) = tVoteLine.anSig(nOrderIndex) And Not &H1F0
            Next
            For Each nRec As Integer In alRemoveSig
                RemoveSignal(nRec)
            Next
        End Sub

        ''' <summary>
        ''' The order is looked up by its four record fields, not by object identity. Signals
        ''' strictly between its entry and signal exit are removed from the vote line; for example,
        ''' entry 10 and signal exit 14 remove signals at 11, 12 and 13.
        ''' </summary>
        Friend Sub RemoveOrder(ByVal oOrder As COrderStrategy)
            Dim nIndex As Integer

            nIndex = FindOrder(oOrder)
            If nIndex < 0 OrElse nIndex >= nNumOrders Then
                Return
            End If

            If nIndex < nNumOrders - 1 Then
                ' Shift later orders down one slot over the removed one before shrinking.
                Array.Copy(aoOrders, nIndex + 1, aoOrders, nIndex, nNumOrders - nIndex - 1)
            End If

            For n As Integer = oOrder.nEntryRec + 1 To oOrder.nSigExitRec - 1
                RemoveSignal(n)
            Next

            nNumOrders -= 1
            ' Shrinking from 1 gives an empty array, not Nothing.
            ReDim Preserve aoOrders(nNumOrders - 1)
        End Sub

        ''' <summary>
        ''' Deletes the vote-line signal at record nSigRec, together with the source and AI entries
        ''' at the same position. It relies on anRec being ascending for BinarySearch, and an absent
        ''' record leaves everything unchanged. For example, records 3, 7, 9 with 7 removed become
        ''' 3, 9.
        ''' </summary>
        Friend Sub RemoveSignal(ByVal nSigRec As Integer)
            Dim nIndex As Integer

            nIndex = Array.BinarySearch(tVoteLine.anRec, nSigRec)
            If nIndex < 0 OrElse nIndex >= tVoteLine.nNumSignals Then
                Return
            End If
            If nIndex < tVoteLine.nNumSignals - 1 Then
                Array.Copy(tVoteLine.anRec, nIndex + 1, tVoteLine.anRec, nIndex, tVoteLine.nNumSignals - nIndex - 1)
                Array.Copy(tVoteLine.anSig, nIndex + 1, tVoteLine.anSig, nIndex, tVoteLine.nNumSignals - nIndex - 1)
                If nNumSources > 0 Then
                    Array.Copy(asSources, nIndex + 1, asSources, nIndex, tVoteLine.nNumSignals - nIndex - 1)
                End If
                If nNumAIInfo > 0 Then
                    Array.Copy(aoAIInfo, nIndex + 1, aoAIInfo, nIndex, tVoteLine.nNumSignals - nIndex - 1)
                End If
            End If
            tVoteLine.nNumSignals -= 1
            ReDim Preserve tVoteLine.anRec(tVoteLine.nNumSignals - 1), tVoteLine.anSig(tVoteLine.nNumSignals - 1)
            ' Sources and AI info, when present, are resized to the new signal count.
            If nNumSources > 0 Then
                nNumSources = tVoteLine.nNumSignals
                ReDim Preserve asSources(nNumSources - 1)
            End If
            If nNumAIInfo > 0 Then
                nNumAIInfo = tVoteLine.nNumSignals
                ReDim Preserve aoAIInfo(nNumAIInfo - 1)
            End If
        End Sub

        ''' <summary>
        ''' Copies scores for records nStartRec to nEndRec from the source; a source without scores
        ''' empties this entry's scores. When the lengths differ the arrays are reallocated. ReDim
        ''' without Preserve zeroes them, so records outside the range are 0 afterwards.
        ''' </summary>
        Private Sub MergeScoresV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nCount As Integer

            nCount = nEndRec - nStartRec + 1
            If nCount <= 0 Then
                Return
            End If
            If tSourceSignals.anLongScore Is Nothing OrElse tSourceSignals.anLongScore.Length = 0 Then
                ReDim anLongScore(-1)
                ReDim anShortScore(-1)
            Else
                If anLongScore Is Nothing OrElse anLongScore.Length <> tSourceSignals.anLongScore.Length Then
                    ReDim anLongScore(tSourceSignals.anLongScore.Length - 1)
                End If
                If anShortScore Is Nothing OrElse anShortScore.Length <> tSourceSignals.anLongScore.Length Then
                    ReDim anShortScore(tSourceSignals.anShortScore.Length - 1)
                End If
                Array.Copy(tSourceSignals.anLongScore, nStartRec, anLongScore, nStartRec, nCount)
                Array.Copy(tSourceSignals.anShortScore, nStartRec, anShortScore, nStartRec, nCount)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds sources for the merged vote line, so it must run after tVoteLine.Merge. Each
        ''' merged signal in the record range takes the string of the source entry's signal at the
        ''' same record, found by BinarySearch. Signals outside the range keep their old string only
        ''' if the array did not need resizing.
        ''' </summary>
        Private Sub MergeSourcesV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nCount As Integer

            nCount = nEndRec - nStartRec + 1
            If nCount <= 0 Then
                Return
            End If
            If tSourceSignals.asSources Is Nothing OrElse tSourceSignals.asSources.Length = 0 Then
                ReDim asSources(-1)
            Else
                If asSources Is Nothing OrElse asSources.Length <> tVoteLine.nNumSignals Then
                    ReDim asSources(tVoteLine.nNumSignals - 1)
                End If
                For n As Integer = 0 To tVoteLine.nNumSignals - 1
                    If tVoteLine.anRec(n) >= nStartRec AndAlso tVoteLine.anRec(n) <= nEndRec Then
                        Dim nSrc As Integer = Array.BinarySearch(tSourceSignals.tVoteLine.anRec, tVoteLine.anRec(n))
                        If nSrc >= 0 AndAlso nSrc < tSourceSignals.asSources.Length Then
                            asSources(n) = tSourceSignals.asSources(nSrc)
                        End If
                    End If
                Next
            End If
            ' The count follows the array length, not how many strings were actually copied.
            nNumSources = asSources.Length
        End Sub

        ''' <summary>
        ''' Same per-record lookup as MergeSourcesV1, applied to AI probes.
        ''' </summary>
        Private Sub MergeAIInfo(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nCount As Integer

            nCount = nEndRec - nStartRec + 1
            If nCount <= 0 Then
                Return
            End If
            If tSourceSignals.aoAIInfo Is Nothing OrElse tSourceSignals.aoAIInfo.Length = 0 Then
                ReDim aoAIInfo(-1)
            Else
                If aoAIInfo Is Nothing OrElse aoAIInfo.Length <> tVoteLine.nNumSignals Then
                    ReDim aoAIInfo(tVoteLine.nNumSignals - 1)
                End If
                For n As Integer = 0 To tVoteLine.nNumSignals - 1
                    If tVoteLine.anRec(n) >= nStartRec AndAlso tVoteLine.anRec(n) <= nEndRec Then
                        Dim nSrc As Integer = Array.BinarySearch(tSourceSignals.tVoteLine.anRec, tVoteLine.anRec(n))
                        If nSrc >= 0 AndAlso nSrc < tSourceSignals.aoAIInfo.Length Then
                            aoAIInfo(n) = tSourceSignals.aoAIInfo(nSrc)
                        End If
                    End If
                Next
            End If
            nNumAIInfo = aoAIInfo.Length
        End Sub

        ''' <summary>
        ''' Keeps this entry's orders that begin before nStartRec, then appends the source's orders
        ''' from the first that begins at or after nStartRec and not before the exit of the last
        ''' kept order. Example: own orders entering at 5, 12 and 30, the first exiting at 9; source
        ''' orders entering at 5, 14, 28 and 40; nStartRec 10. The result enters at 5, 14, 28 and
        ''' 40.
        ''' </summary>
        Private Sub MergeOrders(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                                ByVal bOverwriteEntireSection As Boolean)
            Dim aoOrdersClone() As COrderStrategy

            Dim nSrcStartIndex As Integer = -1
            Dim nDstStartIndex As Integer = -1
            ' The first own order at or after the merge start is the cut point.
            For n As Integer = 0 To nNumOrders - 1
                If aoOrders(n).nSigEntryRec >= nStartRec Then
                    nDstStartIndex = n
                    Exit For
                End If
            Next
            Dim nStartIndex As Integer
            If nDstStartIndex < 0 Then
                nStartIndex = nNumOrders
            Else
                nStartIndex = nDstStartIndex
            End If
            For n As Integer = 0 To tSourceSignals.nNumOrders - 1
                If tSourceSignals.aoOrders(n).nSigEntryRec >= nStartRec AndAlso
                   (nStartIndex <= 0 OrElse tSourceSignals.aoOrders(n).nSigEntryRec >= aoOrders(nStartIndex - 1).nExitRec) Then
                    nSrcStartIndex = n
                    Exit For
                End If
            Next
            ' With no source order to take, own orders are dropped from the cut point on, or all
            ' are kept if none reach the start.
            If nSrcStartIndex < 0 Then
                If nDstStartIndex >= 0 Then
                    nNumOrders = nDstStartIndex
                    ReDim Preserve aoOrders(nNumOrders - 1)
                End If
                Return
            End If

            If nDstStartIndex < 0 Then
                ' When nothing of ours is cut and the last order has this exit execution value,
                ' the list is left unchanged.
                If nNumOrders > 0 AndAlso aoOrders(nNumOrders - 1).nExitExecution = 496 Then
                    Return
                End If
                nDstStartIndex = nNumOrders
            End If

            Dim nCount As Integer = tSourceSignals.nNumOrders - nSrcStartIndex
            ' The source array is cloned before copying, so this entry gets its own array.
            aoOrdersClone = CType(tSourceSignals.aoOrders.Clone, COrderStrategy())

            ' Resize to the cut point plus the number of source orders taken.
            If nDstStartIndex + nCount <> nNumOrders Then
                nNumOrders = nDstStartIndex + nCount
                ReDim Preserve aoOrders(nNumOrders - 1)
            End If
            If nCount > 0 Then
                Array.Copy(aoOrdersClone, nSrcStartIndex, aoOrders, nDstStartIndex, nCount)
            End If
        End Sub

        ''' <summary>
        ''' Linear search by name and timeframe; returns the first match, or -1.
        ''' </summary>
        Public Function FindTrack(ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
            Dim n As Integer

            For n = 0 To nNumTracks - 1
                If atTracks(n).sSystem = sName And atTracks(n).nPeriodicity = nPeriodicity And atTracks(n).nCompression = nCompression Then
                    Return n
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The name match ignores case; returns -1 when absent.
        ''' </summary>
        Public Function FindFilter(ByVal sName As String) As Integer
            For n As Integer = 0 To nNumFilters - 1
                If String.Compare(atFilters(n).sName, sName, True) = 0 Then
                    Return n
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Remaps scores and orders onto oDPTo's records; the vote line must already be converted.
        ''' Scores are spread forward: each non-zero source score fills target records from just
        ''' after the previous filled one up to its own mapped record. For example, non-zero scores
        ''' at source 2 and 5 mapping to target 4 and 10 fill targets 0 to 4 with the first and 5 to
        ''' 10 with the second. Later targets stay 0.
        ''' </summary>
        Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal oSymbolTo As LandeBex, _
                           ByVal tCommissions As TypeTradeCommissions)
            Dim anSig() As Short, ao() As COrderStrategy
            Dim nCount, nRec, nIndex As Integer
            Dim tProfit As modProfit.TypeProfit
            Dim bCreatedProfitData As Boolean
            Dim oProfitData As CProfitData = Nothing

            ' anSig is a scratch buffer for scores, reused for both sides; ao collects converted
            ' orders, compacted by nCount.
            ReDim anSig(oDPTo.NumRec - 1), ao(oDPTo.NumRec - 1)

            ' When the series, periodicity and compression all match, records can be matched
            ' exactly.
            Dim bSamePeriodicity As Boolean = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso
                    String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0

            If anLongScore IsNot Nothing Then
                nIndex = -1
                For n As Integer = 0 To anLongScore.Length - 1
                    If anLongScore(n) <> 0 Then
                        nRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, n, bSamePeriodicity, True)
                        If nRec >= 0 Then
                            For i As Integer = nIndex + 1 To nRec
                                anSig(i) = anLongScore(n)
                            Next
                        End If
                        nIndex = nRec
                    End If
                Next
            End If
            anLongScore = anSig
            ReDim anSig(oDPTo.NumRec - 1)
            If anShortScore IsNot Nothing Then
                nIndex = -1
                For n As Integer = 0 To anShortScore.Length - 1
                    If anShortScore(n) <> 0 Then
                        nRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, n, bSamePeriodicity, True)
                        If nRec >= 0 Then
                            For i As Integer = nIndex + 1 To nRec
                                anSig(i) = anShortScore(n)
                            Next
                        End If
                        nIndex = nRec
                    End If
                Next
            End If
            anShortScore = anSig

            For n As Integer = 0 To nNumOrders - 1
                ' Orders that convert are kept in order; orders that fail are dropped, except in
                ' the case below.
                If ConvertOrder(oDPFrom, oDPTo, bSamePeriodicity, aoOrders(n), ao(nCount)) = True Then
                    nCount += 1
                ElseIf aoOrders(n).nEntryRec = oDPFrom.NumRec - 1 And aoOrders(n).nExitRec = 0 Then
                    If bCreatedProfitData = False Then
                        oProfitData = CProfitData.GetProfitData(oSymbolTo, oDPTo)
                        bCreatedProfitData = True
                    End If
                    ' The slot still holds the fields that ConvertOrder copied and converted
                    ' before failing, so .nEntryRec here is whatever it had set.
                    With ao(nCount)
                        .fEntryValue = oDPTo.Open(.nEntryRec)
                        oProfitData.SetExchangeRate(.nEntryRec, .fEntryValue)
                        .fEntryExchangeRate = CSng(oProfitData.ExchangeRate)
                        .fMargin = CSng(oProfitData.Margin)

                        .nSigExitRec = oDPTo.NumRec - 1
                        .dSigExitDate = oDPTo.Date(.nSigExitRec)
                        .nExitRec = oDPTo.NumRec - 1
                        .nExitExecution = &HF000000
                        .fExitValue = oDPTo.Close(oDPTo.NumRec - 1)
                        oProfitData.SetExchangeRate(.nExitRec, .fExitValue)
                        .fExitExchangeRate = CSng(oProfitData.ExchangeRate)
                    End With
                    tProfit.Calculate(oDPTo.ArrTBO, oDPTo.TradePeriodPC.NumBarsPerYear, oProfitData,
                                      tCommissions, ao(nCount))
                    nCount += 1
                End If
            Next
            ' Shrink to the kept orders; keeping none gives an empty array.
            ReDim Preserve ao(nCount - 1)

            aoOrders = ao
            nNumOrders = nCount
        End Sub

        ''' <summary>
        ''' Maps an order's signal entry, entry, signal exit and exit records to the target series,
        ''' and each mapped record must carry a vote-line signal. When neither series has a
        ''' calculated period, that signal must also have the matching bits: &amp;H7 or &amp;H3800
        ''' at signal entry, &amp;H30000 at entry, &amp;H1F0 or &amp;H3800 at signal exit,
        ''' &amp;HC0000 at exit. Any failure returns False.
        ''' </summary>
        Public Function ConvertOrder(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal bExactMatch As Boolean, _
                                     ByVal oOrderSrc As COrderStrategy, ByRef oOrderDst As COrderStrategy) As Boolean
            Dim nNewRec, nIndex As Integer

            ' The destination starts as the source order, and its record fields are replaced one
            ' by one as each maps.
            oOrderDst = oOrderSrc
            nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigEntryRec, bExactMatch, False)
            If nNewRec < 0 Then
                Return False
            End If
            nIndex = Array.BinarySearch(tVoteLine.anRec, nNewRec)
            If nIndex < 0 Then
                Return False
            End If
            ' The bit checks apply only when neither series has a calculated period; otherwise
            ' landing on any vote-line signal is enough.
            If oDPFrom.Period.Calculated = False And oDPTo.Period.Calculated = False Then
                If (tVoteLine.anSig(nIndex) And &H7) = 0 AndAlso (tVoteLine.anSig(nIndex) And &H3800) = 0 Then
                    Return False
                End If
            End If
            oOrderDst.nSigEntryRec = nNewRec
            oOrderDst.dSigEntryDate = oDPTo.Date(nNewRec)
            ' Entry and exit are checked only when they differ from the signal records; otherwise
            ' nNewRec still holds the signal record's mapping and is reused.
            If oOrderSrc.nEntryRec <> oOrderSrc.nSigEntryRec Then
                nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nEntryRec, bExactMatch, False)
                If nNewRec < 0 Then
                    Return False
                End If
                nIndex = Array.BinarySearch(tVoteLine.anRec, nNewRec)
                If nIndex < 0 Then
                    Return False
                End If
                If oDPFrom.Period.Calculated = False And oDPTo.Period.Calculated = False Then
                    If (tVoteLine.anSig(nIndex) And &H30000) = 0 Then
                        Return False
                    End If
                End If
            End If
            oOrderDst.nEntryRec = nNewRec
            nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigExitRec, bExactMatch, False)
            If nNewRec < 0 Then
                Return False
            End If
            nIndex = Array.BinarySearch(tVoteLine.anRec, nNewRec)
            If nIndex < 0 Then
                Return False
            End If
            If oDPFrom.Period.Calculated = False And oDPTo.Period.Calculated = False Then
                If (tVoteLine.anSig(nIndex) And &H1F0) = 0 AndAlso (tVoteLine.anSig(nIndex) And &H3800) = 0 Then
                    Return False
                End If
            End If
            oOrderDst.nSigExitRec = nNewRec
            oOrderDst.dSigExitDate = oDPTo.Date(nNewRec)
            If oOrderSrc.nExitRec <> oOrderSrc.nSigExitRec Then
                nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nExitRec, bExactMatch, False)
                If nNewRec < 0 Then
                    Return False
                End If
                nIndex = Array.BinarySearch(tVoteLine.anRec, nNewRec)
                If nIndex < 0 Then
                    Return False
                End If
                If oDPFrom.Period.Calculated = False And oDPTo.Period.Calculated = False Then
                    If (tVoteLine.anSig(nIndex) And &HC0000) = 0 Then
                        Return False
                    End If
                End If
            End If
            oOrderDst.nExitRec = nNewRec

            Return True
        End Function

        ''' <summary>
        ''' Returns the dense vote line up to nStartRec+nNumRec, plus full copies of both score
        ''' arrays rather than just the range. Returns that bound, or 0 with the pattern and score
        ''' outputs set to Nothing and anSig left as passed.
        ''' </summary>
        Public Function GetSignalsRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                        ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, _
                                        ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
            If tVoteLine.GetSignalsRange(nStartRec, nNumRec, anSig, atPatternInfo) = 0 Then
                atPatternInfo = Nothing
                anLongScore = Nothing
                anShortScore = Nothing
                Return 0
            End If

            If Me.anLongScore IsNot Nothing Then
                ReDim anLongScore(Me.anLongScore.Length - 1)
                Me.anLongScore.CopyTo(anLongScore, 0)
            End If
            If Me.anShortScore IsNot Nothing Then
                ReDim anShortScore(Me.anShortScore.Length - 1)
                Me.anShortScore.CopyTo(anShortScore, 0)
            End If
            Return nStartRec + nNumRec
        End Function

        ''' <summary>
        ''' Copies at most as many sources as the vote line has signals, into an array sized to that
        ''' signal count. For example, 10 sources for 6 signals keep the first 6. 4 sources for 6
        ''' signals leave slots 4 and 5 Nothing, with nNumSources 4.
        ''' </summary>
        Public Sub SetSignalsSource(ByVal asSource() As String, ByVal nNumSignalsSource As Integer)
            If nNumSignalsSource > tVoteLine.nNumSignals Then
                nNumSignalsSource = tVoteLine.nNumSignals
            End If
            ' An empty vote line gives an empty array, so nothing is copied.
            ReDim asSources(tVoteLine.nNumSignals - 1)
            nNumSources = nNumSignalsSource
            Array.Copy(asSource, asSources, nNumSignalsSource)
        End Sub

        Public Sub SetAIInfo(ByVal aoAIInfo() As CAIProbe, ByVal nNumAIInfo As Integer)
            If nNumAIInfo > tVoteLine.nNumSignals Then
                nNumAIInfo = tVoteLine.nNumSignals
            End If
            ReDim Me.aoAIInfo(tVoteLine.nNumSignals - 1)
            Me.nNumAIInfo = nNumAIInfo
            Array.Copy(aoAIInfo, Me.aoAIInfo, nNumAIInfo)
        End Sub

        ''' <summary>
        ''' Resets the stats, keeping nAdvCutoff, and fills them for record nRec: windows, back-test
        ''' begin and end dates clamped into the series, the ATR at nRec, then signal and profit
        ''' stats. With a series, it stops after the dates when nRec is outside it. It stops before
        ''' signal and profit stats when no vote-line signal lies at or before nRec.
        ''' </summary>
        Public Sub CalcStatistics(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, _
                                  ByVal oProfitData As IProfitData, _
                                  ByVal nRec As Integer, _
                                  ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
                                  ByVal nBegFT As Integer, ByVal nLenFT As Integer, _
                                  ByVal bAllStrategies As Boolean, _
                                  ByVal tAnalyzeSettings As TypeAnalyzeSettings)
            Dim tNewStats As TSTATS

            ' nAdvCutoff survives the reset because CalcSignalStats reads it back later.
            tNewStats.nAdvCutoff = tStats.nAdvCutoff
            tStats = tNewStats
            tStats.StatsRec = nRec
            tStats.BTBegin = nBegBT
            tStats.BTLength = nLenBT
            tStats.FTBegin = nBegFT
            tStats.FTLength = nLenFT
            tStats.sig = SIG_NONETRIGGERED
            tStats.sStrategy = ""

            tStats.dBTBeginDate = Date.MinValue
            tStats.dBTEndDate = Date.MinValue
            If oDP IsNot Nothing Then
                If nLenBT > 0 AndAlso oDP.NumRec > 0 Then
                    ' Out-of-range window ends are clamped: a begin of -3 reads the first date,
                    ' and an end past the last record reads the last date.
                    If nBegBT >= 0 And nBegBT < oDP.NumRec Then
                        tStats.dBTBeginDate = oDP.Date(nBegBT)
                    Else
                        If nBegBT < 0 Then
                            tStats.dBTBeginDate = oDP.Date(0)
                        ElseIf nBegBT >= oDP.NumRec Then
                            tStats.dBTBeginDate = oDP.Date(oDP.NumRec - 1)
                        End If
                    End If
                    If nBegBT + nLenBT - 1 >= 0 AndAlso nBegBT + nLenBT - 1 < oDP.NumRec Then
                        tStats.dBTEndDate = oDP.Date(nBegBT + nLenBT - 1)
                    Else
                        If nBegBT + nLenBT - 1 < 0 Then
                            tStats.dBTEndDate = oDP.Date(0)
                        ElseIf nBegBT + nLenBT - 1 >= oDP.NumRec Then
                            tStats.dBTEndDate = oDP.Date(oDP.NumRec - 1)
                        End If
                    End If
                End If

                If nRec < 0 Or nRec >= oDP.NumRec Then
                    Exit Sub
                End If
                tStats.fATR = oDP.ATR(nRec)
            End If
            If tVoteLine.nNumSignals = 0 Then
                Exit Sub
            End If

            Dim n As Integer
            ' Search backwards for the last signal at or before nRec; n ends at -1 when there is
            ' none.
            For n = tVoteLine.nNumSignals - 1 To 0 Step -1
                If tVoteLine.anRec(n) <= nRec Then
                    Exit For
                End If
            Next
            If n < 0 Then
                Exit Sub
            End If

            CalcSignalStats(oDP, nRec, bAllStrategies, tStats)
            CalcProfitStats(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT, nBegFT, nLenFT, tAnalyzeSettings)
        End Sub

        ''' <summary>
        ''' Fills the signal part of tStats for record nRec: which order covers it, what the last
        ''' signal at or before it means, the strategy source and the ADV. A negative nRec stands
        ''' for the last signal's record. sig stays SIG_NONETRIGGERED whenever no signal is found.
        ''' </summary>
        Public Sub CalcSignalStats(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bAllStrategies As Boolean, _
                                   ByRef tStats As TSTATS)
            Dim nSigRec, nIndex As Integer
            Dim bLastEntryRec As Boolean
            Dim nSig As Short

            tStats.sig = SIG_NONETRIGGERED
            tStats.sStrategy = ""
            If nRec < 0 AndAlso tVoteLine.nNumSignals > 0 Then
                nRec = tVoteLine.anRec(tVoteLine.nNumSignals - 1)
            End If
            ' When not all strategies are wanted, a fulcrum direction is set if the order covering
            ' nRec has a fulcrum window containing nRec and the record is before the order's
            ' signal entry or that entry is 0.
            If bAllStrategies = False AndAlso aoOrders IsNot Nothing AndAlso tVoteLine.anRec.Length > 0 AndAlso tVoteLine.anRec(nSigRec) > 0 Then
                nIndex = FindOrder(nRec)
                If nIndex >= 0 Then
                    If nRec >= aoOrders(nIndex).nFulcrumRec AndAlso nRec <= aoOrders(nIndex).nFulcrumEndRec AndAlso _
                       (aoOrders(nIndex).nSigEntryRec = 0 OrElse nRec < aoOrders(nIndex).nSigEntryRec) Then
                        tStats.Fulcrum = CShort(aoOrders(nIndex).nFulcrumDirection)
                    End If
                End If
            End If
            If tVoteLine.nNumSignals = 0 Then
                Exit Sub
            End If

            If oDP IsNot Nothing Then
                If nRec < 0 Or nRec >= oDP.NumRec Then
                    Exit Sub
                End If
            End If

            ' nSigRec ends at the last signal at or before nRec, or at -1.
            For nSigRec = tVoteLine.nNumSignals - 1 To 0 Step -1
                If tVoteLine.anRec(nSigRec) <= nRec Then
                    Exit For
                End If
            Next
            If nSigRec < 0 Then
                Exit Sub
            End If
            nIndex = FindOrder(tVoteLine.anRec(nSigRec))

            ' This applies in the two realtime modes, for a non-mechanical order. It decides
            ' whether nRec still falls under that order's latest entry: true when it is the last
            ' order or the next one starts at or after nRec, but false when the pivot point found
            ' for nRec's date reaches the order's signal exit.
            If modUtilityMain.goGlobals.Mode = enuMode.MODE_GENETICS_REALTIME Or modUtilityMain.goGlobals.Mode = enuMode.MODE_NEURAL_REALTIME Then
                If nIndex >= 0 Then
                    If aoOrders(nIndex).bMechanical = False Then
                        If nIndex = nNumOrders - 1 Then
                            bLastEntryRec = True
                        Else
                            bLastEntryRec = aoOrders(nIndex + 1).nSigEntryRec >= nRec
                        End If
                        If bLastEntryRec Then
                            Dim nExitRec As Integer
                            ' The H4 pivot is used for long orders and L4 for short ones.
                            nExitRec = oDP.GetPivotPointForDate(oDP.Date(nRec), CType(IIf(aoOrders(nIndex).bLong, enuPivotPointType.H4, enuPivotPointType.L4), enuPivotPointType))
                            If nExitRec >= aoOrders(nIndex).nSigExitRec Then
                                bLastEntryRec = False
                            End If
                        End If
                        If bLastEntryRec Then
                            ' Walk back from nSigRec to the nearest signal with any &H3C607 bit.
                            ' Passing below the order's signal entry first ends the method with
                            ' sig still SIG_NONETRIGGERED.
                            For nSigRec = nSigRec To 0 Step -1
                                If tVoteLine.anRec(nSigRec) < aoOrders(nIndex).nSigEntryRec Then
                                    nSigRec = -1
                                    Exit For
                                End If
                                If (tVoteLine.anSig(nSigRec) And &H3C607L) <> 0 Then
                                    Exit For
                                End If
                            Next
                            If nSigRec < 0 Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If

            If nIndex >= 0 Then
                ' The order counts as mechanical when flagged so or when it carries more than one
                ' stop.
                tStats.bMechanical = aoOrders(nIndex).bMechanical OrElse (aoOrders(nIndex).asStops IsNot Nothing AndAlso
                                                                          aoOrders(nIndex).asStops.Length > 1)
                tVoteLine.CalcSignalStats(nRec, nSigRec, bAllStrategies, bLastEntryRec, aoOrders(nIndex), tStats)
            Else
                Dim oOrder As New COrderStrategy()
                ' With no covering order, a newly constructed order is passed, so the
                ' exit-execution test in TypeTrack.CalcSignalStats sees its initial values.
                tVoteLine.CalcSignalStats(nRec, nSigRec, bAllStrategies, bLastEntryRec, oOrder, tStats)
            End If

            If oDP IsNot Nothing Then
                tStats.dSignalDate = oDP.Date(nRec)
            End If

            ' nAdvCutoff is saved before clearing and restored only when an order was found;
            ' without one it ends as 0.
            nSig = tStats.nAdvCutoff
            tStats.adv = 0
            tStats.nAdvCutoff = 0

            If nIndex >= 0 Then
                tStats.adv = aoOrders(nIndex).nADV
                ' A per-signal source takes precedence over the order's own source when one exists
                ' for this signal position.
                If nNumSources > 0 AndAlso nSigRec < nNumSources Then
                    tStats.sStrategy = asSources(nSigRec)
                Else
                    tStats.sStrategy = aoOrders(nIndex).sSource
                End If
                tStats.nAdvCutoff = nSig
            End If

        End Sub

        ''' <summary>
        ''' Returns the latest order, searching from the end, whose span from signal entry to exit
        ''' contains nRec, or whose fulcrum window contains nRec when nFulcrumRec is positive; -1 if
        ''' none.
        ''' </summary>
        Private Function FindOrder(ByVal nRec As Integer) As Integer
            Dim n As Integer

            For n = nNumOrders - 1 To 0 Step -1
                If nRec >= aoOrders(n).nSigEntryRec AndAlso nRec <= aoOrders(n).nExitRec Then
                    Return n
                End If
                If aoOrders(n).nFulcrumRec > 0 Then
                    If nRec >= aoOrders(n).nFulcrumRec AndAlso nRec <= aoOrders(n).nFulcrumEndRec Then
                        Return n
                    End If
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Matches on the four record fields; the last matching order wins.
        ''' </summary>
        Private Function FindOrder(ByVal oOrder As COrderStrategy) As Integer
            For n As Integer = nNumOrders - 1 To 0 Step -1
                If aoOrders(n).nSigEntryRec = oOrder.nSigEntryRec AndAlso aoOrders(n).nEntryRec = oOrder.nEntryRec AndAlso
                   aoOrders(n).nSigExitRec = oOrder.nSigExitRec AndAlso aoOrders(n).nExitRec = oOrder.nExitRec Then
                    Return n
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' With orders, the statistics come from COrders over those orders; without them, they come
        ''' from the vote-line signals alone for each window. Each z-score is the average per trade
        ''' divided by the standard deviation, times the square root of the trade count; for
        ''' example, an average of 2, a deviation of 4 and 16 trades give 2. A zero deviation leaves
        ''' the z-score untouched.
        ''' </summary>
        Private Sub CalcProfitStats(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, _
                                    ByVal oProfitData As IProfitData, _
                                    ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
                                    ByVal nBegFT As Integer, ByVal nLenFT As Integer, _
                                    ByVal tAnalyzeSettings As TypeAnalyzeSettings)
            Dim tBTTypeProfit As modProfit.TypeProfitStats
            Dim tFTTypeProfit As modProfit.TypeProfitStats

            If nNumOrders > 0 Then
                Dim oOrders As COrders
                Dim tOrderData As COrderData

                oOrders = New COrders()
                tStats.BarsPerYear = nNumBarsPerYear
                ' Without a data series, the instrument and profit data are passed explicitly.
                If oDP Is Nothing Then
                    tOrderData = oOrders.ConvertOrders(oDP, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, _
                                                       oSymbol.SymbolType, oProfitData, nBegBT, nLenBT, nBegFT, nLenFT, _
                                                       aoOrders, tStats, tAnalyzeSettings, False)
                Else
                    tOrderData = oOrders.ConvertOrders(oDP, aoOrders, tStats, tAnalyzeSettings, False)
                End If
                oOrders.AddOrderData(tOrderData)
                Dim fSD, fFTSD As Single
                With tStats
                    .bthr = CInt(oOrders.AverageHitRate(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE))
                    .btapr = oOrders.AverageAPR(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE)
                    .btnp = oOrders.AverageNetProfitPctSymbol(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE)
                    .fBTAvgPerTrade = oOrders.AverageNetProfitPct(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE)
                    .btnl = oOrders.NumberofTrades(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_LONG)
                    .btns = oOrders.NumberofTrades(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_SHORT)
                    ' Totals are the long and short counts added together.
                    .btnt = .btnl + .btns
                    .btpl = oOrders.ProfitableTrades(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_LONG)
                    .btps = oOrders.ProfitableTrades(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_SHORT)
                    .btpt = .btpl + .btps
                    .btsr = CSng(modProfit.TypeProfitStats.SignificanceRating(.btnt, .btpt))
                    .bttdays = oOrders.NumberOfBarsInTrade(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE)
                    fSD = oOrders.StandardDeviation(String.Empty, enuTestPeriod.BACK_TEST, enuTradeTypes.TRADE_RANGE)
                    If fSD <> 0 Then
                        .btzs = CSng(.fBTAvgPerTrade / fSD * Math.Sqrt(.btnt))
                    End If

                    .fthr = CInt(oOrders.AverageHitRate(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE))
                    .ftapr = oOrders.AverageAPR(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE)
                    .ftnp = oOrders.AverageNetProfitPctSymbol(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE)
                    .fFTAvgPerTrade = oOrders.AverageNetProfitPct(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE)
                    .ftnl = oOrders.NumberofTrades(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_LONG)
                    .ftns = oOrders.NumberofTrades(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_SHORT)
                    .ftnt = .ftnl + .ftns
                    .ftpl = oOrders.ProfitableTrades(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_LONG)
                    .ftps = oOrders.ProfitableTrades(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_SHORT)
                    .ftpt = .ftpl + .ftps
                    .ftsr = CSng(modProfit.TypeProfitStats.SignificanceRating(.ftnt, .ftpt))
                    .fttdays = oOrders.NumberOfBarsInTrade(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE)
                    fFTSD = oOrders.StandardDeviation(String.Empty, enuTestPeriod.FORWARD_TEST, enuTradeTypes.TRADE_RANGE)
                End With
                If fFTSD <> 0 Then
                    tStats.ftzs = CSng(tStats.fFTAvgPerTrade / fFTSD * Math.Sqrt(tStats.ftnt))
                End If
                tOrderData.SetBTStats(tStats)
                oOrders.Dispose()
            Else
                ' This branch reads oDP.TradePeriodPC, so it needs a data series.
                tVoteLine.CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT, tBTTypeProfit)
                tVoteLine.CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegFT, nLenFT, tFTTypeProfit)

                With tStats
                    .bthr = tBTTypeProfit.nHitRate
                    .btsr = tBTTypeProfit.fSignificanceRating
                    .btapr = tBTTypeProfit.fAPR
                    .btnp = tBTTypeProfit.fTotalNet
                    .fBTAvgPerTrade = tBTTypeProfit.fAvgPerTrade
                    .btnl = tBTTypeProfit.nNumLongs
                    .btns = tBTTypeProfit.nNumShorts
                    .btnt = tBTTypeProfit.nNumLongs + tBTTypeProfit.nNumShorts
                    .btpl = tBTTypeProfit.nNumProfLongs
                    .btps = tBTTypeProfit.nNumProfShorts
                    .btpt = tBTTypeProfit.nNumProfLongs + tBTTypeProfit.nNumProfShorts
                    .bttdays = tBTTypeProfit.nDaysInTrade
                    .fthr = tFTTypeProfit.nHitRate
                    .ftsr = tFTTypeProfit.fSignificanceRating
                    .ftapr = tFTTypeProfit.fAPR
                    .ftnp = tFTTypeProfit.fTotalNet
                    .fFTAvgPerTrade = tFTTypeProfit.fAvgPerTrade
                    .ftnl = tFTTypeProfit.nNumLongs
                    .ftns = tFTTypeProfit.nNumShorts
                    .ftnt = tFTTypeProfit.nNumLongs + tFTTypeProfit.nNumShorts
                    .ftpl = tFTTypeProfit.nNumProfLongs
                    .ftps = tFTTypeProfit.nNumProfShorts
                    .ftpt = tFTTypeProfit.nNumProfLongs + tFTTypeProfit.nNumProfShorts
                    .fttdays = tFTTypeProfit.nDaysInTrade
                    .BarsPerYear = oDP.TradePeriodPC.NumBarsPerYear
                End With
            End If
        End Sub

        ''' <summary>
        ''' Orders entries by timeframe, tracks, voted filter, filters, vote line, then scores.
        ''' Scores are compared by length and value only when both entries have both arrays, and
        ''' count as equal when all four are Nothing. Otherwise the result is +1 when the other
        ''' entry lacks either array, else -1.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
            Dim tSignals As TypeSignals

            If oObj Is Nothing Then Return 1

            If Not TypeOf oObj Is TypeSignals Then
                Throw New ArgumentException("Invalid object type (!=TypeSignals).", oObj.ToString)
            End If
            tSignals = CType(oObj, TypeSignals)

            Dim nRtn As Integer = nPeriodicity.CompareTo(tSignals.nPeriodicity)
            If nRtn = 0 Then
                nRtn = nCompression.CompareTo(tSignals.nCompression)
                If nRtn = 0 Then
                    nRtn = nNumTracks.CompareTo(tSignals.nNumTracks)
                    If nRtn = 0 Then
                        For n As Integer = 0 To nNumTracks - 1
                            nRtn = atTracks(n).CompareTo(tSignals.atTracks(n))
                            If nRtn <> 0 Then
                                Return nRtn
                            End If
                        Next
                        nRtn = tVotedFilter.CompareTo(tSignals.tVotedFilter)
                        If nRtn = 0 Then
                            nRtn = nNumFilters.CompareTo(tSignals.nNumFilters)
                            If nRtn = 0 Then
                                For n As Integer = 0 To nNumFilters - 1
                                    nRtn = atFilters(n).CompareTo(tSignals.atFilters(n))
                                    If nRtn <> 0 Then
                                        Return nRtn
                                    End If
                                Next
                                nRtn = tVoteLine.CompareTo(tSignals.tVoteLine)
                                If nRtn = 0 Then
                                    If anLongScore IsNot Nothing And anShortScore IsNot Nothing And _
                                       tSignals.anLongScore IsNot Nothing And tSignals.anShortScore IsNot Nothing Then
                                        nRtn = anLongScore.GetLength(0).CompareTo(tSignals.anLongScore.GetLength(0))
                                        If nRtn <> 0 Then Return nRtn
                                        nRtn = anShortScore.GetLength(0).CompareTo(tSignals.anShortScore.GetLength(0))
                                        If nRtn <> 0 Then Return nRtn
                                        For n As Integer = 0 To anLongScore.GetLength(0) - 1
                                            nRtn = anLongScore(n).CompareTo(tSignals.anLongScore(n))
                                            If nRtn <> 0 Then Return nRtn
                                        Next
                                        For n As Integer = 0 To anShortScore.GetLength(0) - 1
                                            nRtn = anShortScore(n).CompareTo(tSignals.anShortScore(n))
                                            If nRtn <> 0 Then Return nRtn
                                        Next
                                    Else
                                        If anLongScore Is Nothing And anShortScore Is Nothing And _
                                           tSignals.anLongScore Is Nothing And tSignals.anShortScore Is Nothing Then
                                            'Nothing to do.
                                        Else
                                            If tSignals.anLongScore Is Nothing Or tSignals.anShortScore Is Nothing Then
                                                Return +1
                                            End If
                                            Return -1
                                        End If
                                    End If

                                    Return 0
                                End If
                                Return nRtn
                            End If
                            Return nRtn
                        End If
                    End If
                End If
            End If

            Return nRtn
        End Function

        ''' <summary>
        ''' Writes one entry: timeframe, stats sig, the record and window fields, then the optional
        ''' parts. Tracks are written only inside the vote-line part, so they are saved only
        ''' together with the vote line, and FromBinary mirrors this nesting. The score part expects
        ''' both score arrays to exist.
        ''' </summary>
        Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oDP As CNSDPBase, _
                            ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, _
                            ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, _
                            ByVal bScores As Boolean, ByVal oConditionsMgr As CConditionManager)
            Dim n As Integer

            oBin.Write(CShort(nPeriodicity))
            oBin.Write(nCompression)
            oBin.Write(tStats.sig)
            oBin.Write(tStats.StatsRec)
            oBin.Write(tStats.BTBegin)
            oBin.Write(tStats.BTLength)
            oBin.Write(tStats.FTBegin)
            oBin.Write(tStats.FTLength)

            ' Sources and orders are written only together with the vote line.
            If bVoteLine Then
                tVoteLine.ToBinary(oBin)
                oBin.Write(nNumSources)
                For n = 0 To nNumSources - 1
                    CResultsMgr.StringToBinary(asSources(n), oBin)
                Next
                oBin.Write(nNumOrders)
                For n = 0 To nNumOrders - 1
                    ' Before writing, each order's highest high and lowest low are recomputed from
                    ' oDP, so saving changes the stored orders.
                    aoOrders(n).fHighestHigh = COrders.HighestHigh(aoOrders(n), oDP)
                    aoOrders(n).fLowestLow = COrders.LowestLow(aoOrders(n), oDP)
                    aoOrders(n).ToBinary(oBin, oConditionsMgr)
                Next
                If bSystemTracks = True Then
                    ' The track count is written as Int16, matching nNumTracks and the ReadInt16
                    ' in FromBinary.
                    oBin.Write(nNumTracks)
                    For n = 0 To nNumTracks - 1
                        atTracks(n).ToBinary(oBin)
                    Next
                End If
            End If

            ' Filter tracks are written only together with the voted filter.
            If bVotedFilter Then
                tVotedFilter.ToBinary(oBin)
                If bFilterTracks Then
                    oBin.Write(nNumFilters)
                    For n = 0 To nNumFilters - 1
                        atFilters(n).ToBinary(oBin)
                    Next
                End If
            End If

            If bScores Then
                oBin.Write(anLongScore.Length)
                For n = 0 To anLongScore.Length - 1
                    oBin.Write(anLongScore(n))
                Next
                oBin.Write(anShortScore.Length)
                For n = 0 To anShortScore.Length - 1
                    oBin.Write(anShortScore(n))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reads an entry written by TypeSignals.ToBinary. Record fields are remapped through
        ''' ConvertDPRecord, lengths are not. Data whose dates are missing from the actual table is
        ''' dropped and the rest compacted. For example, with saved dates d0 to d4 and actual dates
        ''' d1 to d5, anything at saved record 0 is dropped and saved record 3 becomes 2.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date, _
                              ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, _
                              ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, _
                              ByVal bScores As Boolean, ByVal oConditionsMgr As CConditionManager)
            Dim n, nSource, nNumRec, nRec As Integer
            Dim nCount As Integer
            Dim asSource As String
            Dim ao As COrderStrategy
            Dim nScore As Short
            Dim nPos As Long
            Dim anSavedRec() As Integer

            nPeriodicity = CType(oBin.ReadInt16, enuPeriodicity)
            nCompression = oBin.ReadInt16
            tStats.sig = oBin.ReadInt32
            ' A missing date turns a stats record into -1.
            tStats.StatsRec = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.BTBegin = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.BTLength = oBin.ReadInt32
            tStats.FTBegin = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.FTLength = oBin.ReadInt32

            If bVoteLine Then
                ' The sources run parallel to the saved signals, so the vote line is read once on
                ' its saved records first: source n is kept when signal n's record is.
                nPos = oBin.BaseStream.Position
                anSavedRec = New CVotingSignals.TypeTrack(oBin, adOriginalDates, adOriginalDates).anRec
                ' Rewind so the vote line is read again, this time onto actual records.
                oBin.BaseStream.Position = nPos
                tVoteLine = New CVotingSignals.TypeTrack(oBin, adOriginalDates, adActualDates)
                nNumSources = oBin.ReadInt32
                ReDim asSources(nNumSources - 1)
                nCount = 0
                For n = 0 To nNumSources - 1
                    nSource = ConvertDPRecord(anSavedRec(n), adOriginalDates, adActualDates)
                    asSource = CResultsMgr.StringFromBinary(oBin)
                    If nSource >= 0 Then
                        asSources(nCount) = asSource
                        nCount += 1
                    End If
                Next
                If nCount <> nNumSources Then
                    ReDim Preserve asSources(nCount - 1)
                    nNumSources = nCount
                End If

                nNumOrders = oBin.ReadInt32
                ReDim aoOrders(nNumOrders - 1)
                nCount = 0
                For n = 0 To nNumOrders - 1
                    ao = New COrderStrategy()
                    ' Orders whose FromBinary returns False are dropped.
                    If ao.FromBinary(oBin, adOriginalDates, adActualDates, oConditionsMgr) Then
                        aoOrders(nCount) = ao
                        nCount += 1
                    End If
                Next
                If nCount <> nNumOrders Then
                    ReDim Preserve aoOrders(nCount - 1)
                    nNumOrders = nCount
                End If

                If bSystemTracks = True Then
                    nNumTracks = oBin.ReadInt16
                    ReDim atTracks(nNumTracks - 1)
                    For n = 0 To nNumTracks - 1
                        atTracks(n) = New CVotingSignals.TypeTrack(oBin, adOriginalDates, adActualDates)
                    Next
                End If
            End If

            If bVotedFilter Then
                tVotedFilter = New TypeFilter(oBin, adOriginalDates, adActualDates)
                If bFilterTracks Then
                    nNumFilters = oBin.ReadInt16
                    ReDim atFilters(nNumFilters - 1)
                    For n = 0 To nNumFilters - 1
                        atFilters(n) = New CVotingSignals.TypeFilter(oBin, adOriginalDates, adActualDates)
                    Next
                End If
            End If

            If bScores Then
                nNumRec = oBin.ReadInt32
                ReDim anLongScore(nNumRec - 1)
                nCount = 0
                For n = 0 To anLongScore.Length - 1
                    ' Scores are dense, so the position itself is the saved record that gets
                    ' checked.
                    nRec = ConvertDPRecord(n, adOriginalDates, adActualDates)
                    nScore = oBin.ReadInt16
                    If nRec >= 0 Then
                        anLongScore(nCount) = nScore
                        nCount += 1
                    End If
                Next
                If nCount <> nNumRec Then
                    ReDim Preserve anLongScore(nCount - 1)
                End If

                nNumRec = oBin.ReadInt32
                ReDim anShortScore(nNumRec - 1)
                nCount = 0
                For n = 0 To anShortScore.Length - 1
                    nRec = ConvertDPRecord(n, adOriginalDates, adActualDates)
                    nScore = oBin.ReadInt16
                    If nRec >= 0 Then
                        anShortScore(nCount) = nScore
                        nCount += 1
                    End If
                Next
                If nCount <> nNumRec Then
                    ReDim Preserve anShortScore(nCount - 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps a saved record index to the index in the actual date table that holds the same
        ''' date. Returns -1 when the index is outside the saved table or the date is absent.
        ''' BinarySearch requires adActualDates in ascending order. For example, saved d0, d1, d2
        ''' and actual d1, d2, d3 map 0 to -1 and 1 to 0.
        ''' </summary>
        Public Shared Function ConvertDPRecord(ByVal nRec As Integer, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date) As Integer
            Dim nIndex As Integer

            If nRec < 0 OrElse nRec >= adOriginalDates.Length Then
                Return -1
            End If
            nIndex = Array.BinarySearch(adActualDates, adOriginalDates(nRec))
            If nIndex < 0 Then
                Return -1
            End If
            If nIndex < 0 Or nIndex >= adActualDates.Length Then
                Return -1
            End If
            Return nIndex
        End Function

    End Class

    ''' <summary>
    ''' A sparse signal line: ascending anRec with parallel signal words in anSig, of which
    ''' nNumSignals are valid; used for both the vote line and system tracks. As a structure,
    ''' assignments copy its fields, but the arrays and the dictionary inside stay shared between
    ''' the copies.
    ''' </summary>
    Friend Structure TypeTrack
        Implements IComparable

        Public sSystem As String
        Public bPassed As Boolean
        Public bForced As Boolean
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        ''' <summary>
        ''' Timeframe of the data the signals were last converted from; it equals the track's own
        ''' timeframe until Convert changes it.
        ''' </summary>
        Public nDataPeriodicity As enuPeriodicity
        Public nDataCompression As Short
        Public nColor As Integer
        Public nNumSignals As Integer
        Public anSig() As Integer
        Public anRec() As Integer
        Public atPatternInfo() As TypePatternSystemInfo
        Public tStats As TypeSysStats
        ''' <summary>
        ''' Statistics by back-test end date, filled by CalcTrackStatistics, SetTrackStatistics and
        ''' Merge, and read by TrackStatistics.
        ''' </summary>
        Public colDynamicStats As Dictionary(Of Date, TypeSysStats)
        ''' <summary>
        ''' The vote line's long and short scores by record, kept by the constructor that reads the
        ''' vote line (LongVote and ShortVote read them).
        ''' </summary>
        Public anLongVotes() As Short
        Public anShortVotes() As Short

        ''' <summary>
        ''' Builds a track from sparse arrays; Update copies them, so the caller's arrays stay
        ''' independent.
        ''' </summary>
        Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
                       ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                       ByVal nNumSignals As Integer, _
                       ByVal anSig() As Integer, ByVal anRec() As Integer, _
                       ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            Update(bPassed, bForced, nNumSignals, anSig, anRec, atPatternInfo, nColor)
        End Sub

        ''' <summary>
        ''' Builds a track from a dense record-indexed array; see the range form of Update.
        ''' </summary>
        Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
                       ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                       ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                       ByVal anSig() As Integer, ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            Update(bPassed, bForced, nStartRec, nNumRec, anSig, atPatternInfo, nColor)
        End Sub

        ''' <summary>
        ''' Takes a snapshot of track nIndex of another node. The signals come through TrackSignals,
        ''' and the stats for dBTEndDate come through TrackStatistics, which also seed the per-date
        ''' history. The arrays are shared with that node.
        ''' </summary>
        Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal nIndex As Integer, ByVal dBTEndDate As Date, _
                       ByVal oPeriod As CPeriod)
            Dim sSystem As String = Nothing
            Dim bPassed, bForced As Boolean
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short
            Dim nNumSignals As Integer
            Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
            Dim atPatternInfo() As TypePatternSystemInfo = Nothing
            Dim nColor As Integer

            nNumSignals = oSignals.TrackSignals(oPeriod.Periodicity, oPeriod.Compression, nIndex, sSystem, bPassed, bForced, _
                                                nPeriodicity, nCompression, anSig, anRec, atPatternInfo, nColor)
            oSignals.TrackStatistics(nPeriodicity, nCompression, nIndex, dBTEndDate, tStats)
            colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            colDynamicStats.Add(dBTEndDate, tStats)

            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.bPassed = bPassed
            Me.bForced = bForced
            Me.nNumSignals = nNumSignals
            Me.anSig = anSig
            Me.anRec = anRec
            Me.atPatternInfo = atPatternInfo
            Me.nColor = nColor
        End Sub

        ''' <summary>
        ''' Takes the vote line of oSignals for oPeriod and widens its Short scores into new Integer
        ''' arrays for the caller. The signal arrays themselves are shared, not copied. A score
        ''' output is left unchanged when that side has no scores.
        ''' </summary>
        Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, _
                       ByRef anLongScore() As Integer, ByRef anShortScore() As Integer)
            Dim nNumSignals As Integer
            Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
            Dim atPatternInfo() As TypePatternSystemInfo = Nothing
            Dim anLongScores() As Short = Nothing, anShortScores() As Short = Nothing
            Dim n As Integer

            nNumSignals = oSignals.VotedSignals(oPeriod.Periodicity, oPeriod.Compression, anSig, anRec, atPatternInfo, anLongScores, anShortScores)
            anLongVotes = anLongScores
            anShortVotes = anShortScores
            colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            sSystem = oSignals.UniqueID
            Me.nPeriodicity = oPeriod.Periodicity
            Me.nCompression = oPeriod.Compression
            Me.nDataPeriodicity = oPeriod.Periodicity
            Me.nDataCompression = oPeriod.Compression
            bPassed = False
            bForced = False
            Me.nNumSignals = nNumSignals
            Me.anSig = anSig
            Me.anRec = anRec
            Me.atPatternInfo = atPatternInfo
            If anLongScores IsNot Nothing Then
                ReDim anLongScore(anLongScores.GetLength(0) - 1)
                For n = 0 To anLongScores.GetLength(0) - 1
                    anLongScore(n) = anLongScores(n)
                Next
            End If
            If anShortScores IsNot Nothing Then
                ReDim anShortScore(anShortScores.GetLength(0) - 1)
                For n = 0 To anShortScores.GetLength(0) - 1
                    anShortScore(n) = anShortScores(n)
                Next
            End If
            nColor = 0
        End Sub

        Public Sub New(ByVal oBinReader As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            FromBinary(oBinReader, adOriginalDates, adActualDates)
        End Sub

        ''' <summary>The vote line of oSignals, with its scores</summary>
        Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod)
            Me.New(oSignals, oPeriod, Nothing, Nothing)
        End Sub

        ''' <summary>Another name of Signal: the sign of the signal at nRec</summary>
        Public ReadOnly Property Value(ByVal nRec As Integer) As modSignals.enuSigSign
            Get
                Return Signal(nRec)
            End Get
        End Property

        ''' <summary>
        ''' Vote score at a record, or 0 when there are no scores or the record is out of range.
        ''' </summary>
        Public ReadOnly Property LongVote(ByVal nRec As Integer) As Short
            Get
                If anLongVotes Is Nothing OrElse nRec < 0 OrElse nRec >= anLongVotes.Length Then Return 0
                Return anLongVotes(nRec)
            End Get
        End Property

        Public ReadOnly Property ShortVote(ByVal nRec As Integer) As Short
            Get
                If anShortVotes Is Nothing OrElse nRec < 0 OrElse nRec >= anShortVotes.Length Then Return 0
                Return anShortVotes(nRec)
            End Get
        End Property

        ''' <summary>
        ''' Copies into tTrack with fresh signal arrays and a fresh history dictionary, so the two
        ''' no longer share them. History entries are re-keyed by each stats value's own dBTEndDate.
        ''' </summary>
        Public Sub CopyTo(ByRef tTrack As TypeTrack)
            tTrack.sSystem = sSystem
            tTrack.bPassed = bPassed
            tTrack.nPeriodicity = nPeriodicity
            tTrack.nCompression = nCompression
            tTrack.nDataPeriodicity = nDataPeriodicity
            tTrack.nDataCompression = nDataCompression
            tTrack.nColor = nColor
            tTrack.nNumSignals = nNumSignals
            tTrack.tStats = tStats
            tTrack.colDynamicStats = New Dictionary(Of Date, TypeSysStats)(colDynamicStats.Count)
            For Each tSysStats As TypeSysStats In colDynamicStats.Values
                tTrack.colDynamicStats.Add(tSysStats.dBTEndDate, tSysStats)
            Next
            ReDim tTrack.anSig(tTrack.nNumSignals - 1), tTrack.anRec(tTrack.nNumSignals - 1)
            anSig.CopyTo(tTrack.anSig, 0)
            anRec.CopyTo(tTrack.anRec, 0)
        End Sub

        ''' <summary>
        ''' Splices the source track into this one from nStartRec on. The cut is this track's first
        ''' signed signal at or after nStartRec. nEndOfSrc notes the record of the last signal up to
        ''' the cut with any &amp;HC01F0 bit, plus one if all &amp;H1F0 bits are set. The source
        ''' tail replaces everything from the cut; when the two meeting signals share a record, they
        ''' are ORed.
        ''' </summary>
        Public Sub Merge(ByVal tSourceTrack As TypeTrack, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean, _
                         ByVal bVoteLine As Boolean, ByRef nSrcStartRec As Integer, ByRef nDstStartRec As Integer)
            Dim nStartSource As Integer = -1
            Dim nEndOfSrc As Integer = -1
            Dim nOldEndRec As Integer = -1
            Dim nSig As Integer
            Dim nSigLength As Integer

            nSrcStartRec = -1
            nDstStartRec = -1
            ' Source history entries replace ours for the same back-test end date.
            If tSourceTrack.colDynamicStats IsNot Nothing Then
                For Each tSysStats As TypeSysStats In tSourceTrack.colDynamicStats.Values
                    If colDynamicStats.ContainsKey(tSysStats.dBTEndDate) Then
                        colDynamicStats.Remove(tSysStats.dBTEndDate)
                    End If
                    colDynamicStats.Add(tSysStats.dBTEndDate, tSysStats)
                Next
            End If

            For n As Integer = 0 To nNumSignals - 1
                If (anSig(n) And &HC01F0) <> 0 Then
                    nEndOfSrc = anRec(n)
                    If (anSig(n) And &H1F0) = &H1F0 Then
                        nEndOfSrc += 1
                    End If
                End If
                If anRec(n) >= nStartRec AndAlso modSignals.PureSigSign(anSig(n)) <> modSignals.enuSigSign.SS_NONE Then
                    ' A cut signal with &H1F0 bits keeps its place with bits &H633E0F cleared, and
                    ' the signal after it is zeroed, so the cut moves one position later.
                    If (anSig(n) And &H1F0) <> 0 Then
                        anSig(n) = anSig(n) And Not &H633E0F
                        nOldEndRec = n + 1
                        If nOldEndRec < nNumSignals Then
                            anSig(nOldEndRec) = 0
                        End If
                    Else
                        nOldEndRec = n
                    End If
                    Exit For
                End If
            Next

            For n As Integer = 0 To tSourceTrack.nNumSignals - 1
                ' The source tail starts at the first signed source signal at or after nStartRec
                ' and not before nEndOfSrc; when there was no cut and no earlier exit record, the
                ' nEndOfSrc test is skipped.
                If tSourceTrack.anRec(n) >= nStartRec AndAlso modSignals.PureSigSign(tSourceTrack.anSig(n)) <> modSignals.enuSigSign.SS_NONE _
                   AndAlso (nOldEndRec <= 0 And nEndOfSrc < 0 OrElse tSourceTrack.anRec(n) >= nEndOfSrc) Then
                    nStartSource = n
                    Exit For
                End If
            Next


            ' With nothing to take from the source, truncate at the cut, keeping the cut signal
            ' only if bits remain after clearing &HF733E0F. With no cut, a trailing signal
            ' carrying &H100000 is dropped. nDstStartRec then reports the last remaining record.
            If nStartSource < 0 Then
                If nOldEndRec >= 0 And nOldEndRec < nNumSignals Then
                    anSig(nOldEndRec) = anSig(nOldEndRec) And Not &HF733E0F
                    If anSig(nOldEndRec) <> 0 Then
                        nNumSignals = nOldEndRec + 1
                    Else
                        nNumSignals = nOldEndRec
                    End If
                    ReDim Preserve anRec(nNumSignals - 1), anSig(nNumSignals - 1)
                Else
                    If nNumSignals > 0 AndAlso (anSig(nNumSignals - 1) And &H100000) <> 0 Then
                        nNumSignals -= 1
                        ReDim Preserve anRec(nNumSignals - 1), anSig(nNumSignals - 1)
                    End If
                End If
                nSrcStartRec = -1
                If nNumSignals > 0 Then
                    nDstStartRec = anRec(nNumSignals - 1)
                Else
                    nDstStartRec = -1
                End If
                Return
            End If

            ' Prefer an earlier own signal on the very record where the source tail starts, so the
            ' two are merged rather than duplicated.
            For n As Integer = nOldEndRec - 1 To 0 Step -1
                If anRec(n) = tSourceTrack.anRec(nStartSource) Then
                    nOldEndRec = n
                    Exit For
                End If
            Next
            ' tSourceTrack was passed ByVal, but its arrays are shared, so clearing bits here also
            ' changes the caller's source track.
            tSourceTrack.anSig(nStartSource) = tSourceTrack.anSig(nStartSource) And Not &HF0C09F0
            If nOldEndRec < 0 Then
                If nNumSignals > 0 AndAlso anRec(nNumSignals - 1) = tSourceTrack.anRec(nStartSource) Then
                    nOldEndRec = nNumSignals - 1
                Else
                    nOldEndRec = nNumSignals
                End If
            ElseIf nOldEndRec < nNumSignals Then
                If anRec(nOldEndRec) <> tSourceTrack.anRec(nStartSource) Then
                    anSig(nOldEndRec) = anSig(nOldEndRec) And Not &H633E0F
                End If
            End If

            ' Example: own signals at 2, 5, 9, source signals at 2, 6, 8, nStartRec 4 and no exit
            ' bits. The cut is position 1 (record 5) and the source tail starts at record 6. The
            ' result is 2, 6, 8, with nSrcStartRec 6 and nDstStartRec 5.
            nSigLength = tSourceTrack.nNumSignals - nStartSource
            If nOldEndRec + nSigLength <> nNumSignals Then
                nNumSignals = nOldEndRec + nSigLength
                ReDim Preserve anRec(nNumSignals - 1), anSig(nNumSignals - 1)
            End If
            If nSigLength > 0 Then
                If (nOldEndRec > 0 And nOldEndRec < nNumSignals) Then
                    If tSourceTrack.anRec(nStartSource) = anRec(nOldEndRec) Then
                        nSig = anSig(nOldEndRec) Or tSourceTrack.anSig(nStartSource)
                    Else
                        nSig = 0
                    End If
                End If
                nSrcStartRec = tSourceTrack.anRec(nStartSource)
                ' This slot is read before the copy below overwrites it.
                nDstStartRec = anRec(nOldEndRec)
                Array.Copy(tSourceTrack.anRec, nStartSource, anRec, nOldEndRec, nSigLength)
                Array.Copy(tSourceTrack.anSig, nStartSource, anSig, nOldEndRec, nSigLength)
                If nSig <> 0 Then
                    anSig(nOldEndRec) = nSig
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces flags, color and signals with copies of the first nNumSignals elements. A
        ''' Nothing pattern array leaves default pattern entries, and zero signals give empty
        ''' arrays.
        ''' </summary>
        Public Sub Update(ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nNumSignals As Integer, _
                         ByVal anSig() As Integer, ByVal anRec() As Integer, _
                         ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Me.bPassed = bPassed
            Me.bForced = bForced
            Me.nColor = nColor

            Me.nNumSignals = nNumSignals
            ReDim Me.anSig(nNumSignals - 1), Me.anRec(nNumSignals - 1), Me.atPatternInfo(nNumSignals - 1)
            If nNumSignals > 0 Then
                Array.Copy(anSig, Me.anSig, nNumSignals)
                Array.Copy(anRec, Me.anRec, nNumSignals)
                If atPatternInfo Is Nothing = False Then
                    Array.Copy(atPatternInfo, Me.atPatternInfo, nNumSignals)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keeps each non-zero word of anSig from nStartRec to nStartRec+nNumRec-1 as a sparse
        ''' pair. For example, nStartRec 0, nNumRec 5 and words 0, 3, 0, 0, 5 give signals 3 and 5
        ''' at records 1 and 4. anRec here is the field, since no parameter has that name.
        ''' </summary>
        Public Sub Update(ByVal bPassed As Boolean, ByVal bForced As Boolean, _
                         ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anSig() As Integer, _
                         ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Dim n, nSig As Integer
            Dim nOldEndRec As Integer = -1

            Me.bPassed = bPassed
            Me.bForced = bForced
            Me.nColor = nColor

            ReDim Me.anSig(nNumRec - 1), anRec(nNumRec - 1), Me.atPatternInfo(nNumRec - 1)
            nNumSignals = 0
            For n = nStartRec To nStartRec + nNumRec - 1
                ' GetValue reads the element through the Array base type, by its record index.
                nSig = CInt(anSig.GetValue(n))
                If nSig <> 0 Then
                    Me.anSig(nNumSignals) = nSig
                    anRec(nNumSignals) = n
                    If atPatternInfo Is Nothing = False Then
                        Me.atPatternInfo(nNumSignals) = atPatternInfo(n)
                    End If
                    nNumSignals += 1
                End If
            Next
            ' Trim the arrays to the signals found.
            ReDim Preserve Me.anSig(nNumSignals - 1), anRec(nNumSignals - 1), Me.atPatternInfo(nNumSignals - 1)
        End Sub

        ''' <summary>
        ''' Expands the sparse signals into arrays indexed by record, covering records 0 to
        ''' nStartRec+nNumRec-1 and filled only inside the requested range. For example, signals at
        ''' records 1 and 4 with nStartRec 2 and nNumRec 3 give an array of 5 with only slot 4 set,
        ''' and the result 5. Returns 0, leaving the outputs untouched, when no signal lies in the
        ''' range.
        ''' </summary>
        Public Function GetSignalsRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                        ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo) As Integer
            Dim n As Integer
            Dim bThereIsSigs As Boolean
            Dim anRetSig(nStartRec + nNumRec - 1) As Integer
            Dim atRetPatternInfo(nStartRec + nNumRec - 1) As TypePatternSystemInfo

            For n = 0 To nNumSignals - 1
                If anRec(n) >= nStartRec And anRec(n) < nStartRec + nNumRec Then
                    anRetSig(anRec(n)) = Me.anSig(n)
                    atRetPatternInfo(anRec(n)) = Me.atPatternInfo(n)
                    bThereIsSigs = True
                End If
            Next

            If bThereIsSigs = False Then
                Return 0
            End If

            anSig = anRetSig
            atPatternInfo = atRetPatternInfo

            Return nStartRec + nNumRec
        End Function

        ''' <summary>
        ''' Remaps the signals onto oDPTo's records and records oDPFrom's timeframe as the data
        ''' timeframe. Signals whose records do not map are dropped. A signal is kept only when it
        ''' lands on a later target record than the last kept one, or on the same record when the
        ''' target timeframe is larger, in which case SetSignal replaces the earlier one.
        ''' </summary>
        Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, _
                           ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, _
                           ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
            Dim nNumSig, nPrevRec, nRec, nSigTransform As Integer
            Dim nPrevSig As Integer = -1
            Dim nPrevExactRec As Integer = -1
            Dim nPrevSigType As Integer
            Dim bHasExitSig, bSamePeriodicity, bFromIsHigherPeriodicity As Boolean
            Dim dMarkerDP As Date
            Dim dMarkerFromDP As Date
            Dim nMarkerFromRec As Integer
            Dim enuRealSignSign As modSignals.enuSigSign

            ' The data timeframe is set even when there are no signals to convert.
            nDataPeriodicity = oDPFrom.Periodicity
            nDataCompression = oDPFrom.Compression

            If nNumSignals = 0 Then
                Return
            End If

            ' Target arrays are sized to the target record count and trimmed to the signals
            ' written at the end.
            Dim anSigTo(oDPTo.NumRec - 1) As Integer, anRecTo(oDPTo.NumRec - 1) As Integer

            ' Whether any signal has &HC0000 bits decides between straight copying and the
            ' buffered path below.
            If bSignalsOnly = False Then
                For n As Integer = 0 To nNumSignals - 1
                    If (anSig(n) And &HC0000) <> 0 Then
                        bHasExitSig = True
                        Exit For
                    End If
                Next
            End If

            bSamePeriodicity = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso _
                               String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0

            ' True when the target's periodicity, or its compression at equal periodicity, is
            ' greater than the source's.
            bFromIsHigherPeriodicity = oDPTo.Periodicity > oDPFrom.Periodicity OrElse _
                                       (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso oDPTo.Compression > oDPFrom.Compression)

            For n As Integer = 0 To nNumSignals - 1
                nRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, anRec(n), bSamePeriodicity, bPreventCheating)
                If nRec < 0 Then
                    Continue For
                End If

                ' For a larger target timeframe, find the last source record before the next
                ' target trade date. A signal earlier than that record by more than
                ' nToleranceBefore records is skipped.
                If bFromIsHigherPeriodicity Then
                    dMarkerDP = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nRec))
                    dMarkerFromDP = oDPFrom.TradePeriodPC.PrevTradeDate(dMarkerDP)
                    nMarkerFromRec = oDPFrom.FindRecordByDate(dMarkerFromDP)
                    If nMarkerFromRec <> anRec(n) Then
                        If anRec(n) < nMarkerFromRec - nToleranceBefore Then
                            Continue For
                        End If
                    End If
                End If

                If nRec > nPrevSig OrElse (bFromIsHigherPeriodicity AndAlso nRec >= nPrevSig) Then
                    ' Signals-only mode keeps just the direction, written as 1 or 2.
                    If bSignalsOnly Then
                        enuRealSignSign = modSignals.SigSign(anSig(n))
                        If enuRealSignSign <> modSignals.enuSigSign.SS_NONE Then
                            SetSignal(anSigTo, anRecTo, modUtility.TIIf(enuRealSignSign = modSignals.enuSigSign.SS_LONG, 1, 2),
                                      nRec, nNumSig, 1, bFromIsHigherPeriodicity)
                        End If
                    Else
                        If bHasExitSig = True Then
                            If bSamePeriodicity Then
                                SetSignal(anSigTo, anRecTo, anSig(n), nRec, nNumSig, 1, bFromIsHigherPeriodicity)
                            Else
                                ' Buffered path across timeframes: a signal with &H30000 bits is
                                ' held as pending, and later same-sign signals with &H607 bits are
                                ' parked in the slots after it. A signal with &H1C0000 bits
                                ' flushes the pending one and its parked signals, then writes
                                ' itself if it is on a later record.
                                If nPrevSigType <> 0 Then
                                    If (anSig(n) And &H1C0000) <> 0 Then
                                        ' Writes the pending signal at nNumSig and advances past
                                        ' the nPrevRec parked signals already stored after it.
                                        SetSignal(anSigTo, anRecTo, nPrevSigType, nPrevExactRec, nNumSig, nPrevRec + 1, bFromIsHigherPeriodicity)
                                        If nRec > nPrevExactRec Then
                                            SetSignal(anSigTo, anRecTo, anSig(n), nRec, nNumSig, 1, bFromIsHigherPeriodicity)
                                        End If
                                        nPrevSigType = 0
                                        nPrevRec = 0
                                    ElseIf (anSig(n) And &H607) <> 0 And modSignals.SigSign(nPrevSigType) = modSignals.SigSign(anSig(n)) Then
                                        nPrevRec += 1
                                        anSigTo(nNumSig + nPrevRec) = anSig(n)
                                        anRecTo(nNumSig + nPrevRec) = nRec
                                    End If
                                End If
                                ' Only one pending signal is held at a time.
                                If nPrevSigType = 0 And (anSig(n) And &H30000) <> 0 Then
                                    nPrevExactRec = nRec
                                    nPrevSigType = anSig(n)
                                    nPrevRec = 0
                                End If
                            End If
                        Else
                            SetSignal(anSigTo, anRecTo, anSig(n), nRec, nNumSig, 1, bFromIsHigherPeriodicity)
                        End If
                    End If
                    nPrevSig = nRec
                End If
            Next

            If bSamePeriodicity = False And bHasExitSig = True Then
                If nPrevSigType <> 0 Then
                    ' Save current last record.
                    SetSignal(anSigTo, anRecTo, nPrevSigType, nPrevExactRec, nNumSig, nPrevRec + 1, bFromIsHigherPeriodicity)

                    ' If the source ended on its last record but the pending signal lands before
                    ' the target's last record, a closing word is added on the last target record,
                    ' chosen by the &H10000 bit of the pending signal.
                    If nPrevExactRec < oDPTo.NumRec - 1 And anRec(nNumSignals - 1) = oDPFrom.NumRec - 1 Then
                        If (nPrevSigType And &H10000) <> 0 Then
                            nSigTransform = &HF0401F0
                        Else
                            nSigTransform = &HF0801F0
                        End If
                        SetSignal(anSigTo, anRecTo, nSigTransform, oDPTo.NumRec - 1, nNumSig, 1, bFromIsHigherPeriodicity)
                    End If
                End If
            End If


            If nNumSig <> anSigTo.Length Then
                ReDim Preserve anSigTo(nNumSig - 1), anRecTo(nNumSig - 1)
            End If
            nNumSignals = nNumSig
            Me.anSig = anSigTo
            Me.anRec = anRecTo
        End Sub

        ''' <summary>
        ''' Recomputes the track's summary stats over a record range, keeping only resParm from the
        ''' old stats; with no signals or an empty range, everything else stays at default.
        ''' </summary>
        Public Sub CalcProfitStats(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, _
                                   ByVal oProfitData As IProfitData, _
                                   ByVal nStartRec As Integer, ByVal nNumRec As Integer)
            Dim tProfitStats As modProfit.TypeProfitStats
            Dim tNewStats As TypeSysStats

            tNewStats.resParm = Me.tStats.resParm
            Me.tStats = tNewStats

            If Me.nNumSignals = 0 Or nNumRec = 0 Then
                Return
            End If

            CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, nStartRec, nNumRec, tProfitStats)

            With Me.tStats
                .nl = tProfitStats.nNumLongs
                .pl = tProfitStats.nNumProfLongs
                .lpp = tProfitStats.fLongAPRNet
                .ns = tProfitStats.nNumShorts
                .ps = tProfitStats.nNumProfShorts
                .spp = tProfitStats.fShortAPRNet
                .fNet = tProfitStats.fTotalNet
                .nDaysInMarket = tProfitStats.nDaysInTrade
                .fAPR = tProfitStats.fAPR
                .nHitRate = CShort(tProfitStats.nHitRate)
                .nSigRate = tProfitStats.fSignificanceRating
                .fAvgPerTrade = tProfitStats.fAvgPerTrade
            End With
        End Sub

        ''' <summary>
        ''' Interprets the signal at position nSigRec for record nDPRec and writes sig, sigOP,
        ''' SigType and DaysInSig. Signals in the &amp;H11001 group count as one side, and those in
        ''' &amp;H22002 as the other. A signal with &amp;H30000 bits but none of &amp;HC0000 or
        ''' &amp;H3800 reports 1 or 2 on its own record and the SIG_TRADING constants afterwards;
        ''' other group signals report only on their own record. bIgnoreExits drops the &amp;H1F0
        ''' bits from the analysis.
        ''' </summary>
        Public Sub CalcSignalStats(ByVal nDPRec As Integer, ByVal nSigRec As Integer, _
                                   ByVal bAllStrategies As Boolean, _
                                   ByVal bIgnoreExits As Boolean, ByVal oOrder As COrderStrategy, _
                                   ByRef tStats As TSTATS)

            Dim nSig As Integer = anSig(nSigRec)
            Dim nPrevSig As Integer
            Dim nRec As Integer = anRec(nSigRec)
            Dim n, nSigAll As Integer

            tStats.sig = 0
            tStats.sigOP = 0
            tStats.sigUnMasked = nSig

            If bIgnoreExits Then
                nSigAll = 0
            Else
                nSigAll = nSig And &H1F0
            End If

            ' sigOP is derived first, regardless of nSigAll; sig below repeats the pattern, but
            ' only when no &H1F0 bits are being considered.
            If (nSig And &H11001) <> 0 Then
                If (nSig And &H30000) <> 0 AndAlso (nSig And &HC0000) = 0 AndAlso (nSig And &H3800) = 0 Then
                    If nRec = nDPRec Then
                        'New force entry signal.
                        tStats.sigOP = 1
                    ElseIf nRec < nDPRec Then
                        tStats.sigOP = SIG_TRADING_LONG
                    End If
                ElseIf nRec = nDPRec Then
                    If (nSig And &HF000000) = &H3000000 Then
                        tStats.sigOP = 1
                    Else
                        tStats.sigOP = &H1000
                    End If
                End If
            ElseIf (nSig And &H22002) <> 0 Then
                If (nSig And &H30000) <> 0 AndAlso (nSig And &HC0000) = 0 AndAlso (nSig And &H3800) = 0 Then
                    If nRec = nDPRec Then
                        tStats.sigOP = 2
                    ElseIf nRec < nDPRec Then
                        tStats.sigOP = SIG_TRADING_SHORT
                    End If
                ElseIf nRec = nDPRec Then
                    If (nSig And &HF000000) = &H3000000 Then
                        tStats.sigOP = 2
                    Else
                        tStats.sigOP = &H2000
                    End If
                End If
            End If

            ' With all &H1F0 bits set, sigOP takes &H200 or &H400 from the signal, or else the
            ' side of the nearest earlier group signal.
            If nSigAll = &H1F0 Then
                If tStats.sigOP = 0 And (nSig And &H3800) = 0 Then
                    If (nSig And &H200) <> 0 Then
                        tStats.sigOP = tStats.sigOP Or &H200
                    ElseIf (nSig And &H400) <> 0 Then
                        tStats.sigOP = tStats.sigOP Or &H400
                    ElseIf nSigRec > 0 Then
                        For n = nSigRec - 1 To 0 Step -1
                            nPrevSig = anSig(n)
                            If (nPrevSig And &H11001) <> 0 Then
                                tStats.sigOP = tStats.sigOP Or SIG_TRADING_LONG
                                Exit For
                            End If
                            If (nPrevSig And &H22002) <> 0 Then
                                tStats.sigOP = tStats.sigOP Or SIG_TRADING_SHORT
                                Exit For
                            End If
                        Next
                    End If
                End If
            ElseIf (nSig And &HC0000) <> 0 AndAlso nRec = nDPRec AndAlso _
                   (oOrder.nExitExecution And &H1F0) = 0 AndAlso _
                   (oOrder.nExitExecution And &HF000000) = 0 Then
                ' Exit bits on the evaluated record, with an order whose exit execution has none
                ' of &H1F0 or &HF000000, take the &H1F0 bits of the nearest signal at or before
                ' this one.
                For n = nSigRec To 0 Step -1
                    If (anSig(n) And &H1F0) <> 0 Then
                        tStats.sigOP = tStats.sigOP Or (anSig(n) And &H1F0)
                        Exit For
                    End If
                Next
            ElseIf nSigAll <> 0 AndAlso nRec = nDPRec Then
                tStats.sigOP = tStats.sigOP Or nSigAll
            ElseIf (nSig And &H600) <> 0 Then
                nSig = nSig And &H600
                If nRec = nDPRec Then
                    tStats.sigOP = tStats.sigOP Or nSig
                ElseIf nRec < nDPRec Then
                    tStats.sigOP = tStats.sigOP Or CInt(IIf(nSig = &H200, SIG_TRADING_LONG, SIG_TRADING_SHORT))
                End If
            End If


            ' sig mirrors sigOP for the two groups and also sets SigType to 1 or -1.
            If (nSig And &H11001) <> 0 AndAlso nSigAll = 0 Then
                ' For example, a signal at record 50 with bits only from &H11001 and &H30000,
                ' evaluated at record 53 with no exit bits, gives sig SIG_TRADING_LONG and SigType
                ' 1.
                If (nSig And &H30000) <> 0 AndAlso (nSig And &HC0000) = 0 AndAlso (nSig And &H3800) = 0 Then
                    If nRec = nDPRec Then
                        'New force entry signal.
                        tStats.sig = 1
                    ElseIf nRec < nDPRec Then
                        tStats.sig = SIG_TRADING_LONG
                    End If
                    tStats.SigType = 1
                ElseIf nRec = nDPRec Then
                    If (nSig And &HF000000) = &H3000000 Then
                        tStats.sig = 1
                    Else
                        tStats.sig = &H1000
                    End If
                    tStats.SigType = 1
                End If
            ElseIf (nSig And &H22002) <> 0 AndAlso nSigAll = 0 Then
                If (nSig And &H30000) <> 0 AndAlso (nSig And &HC0000) = 0 AndAlso (nSig And &H3800) = 0 Then
                    If nRec = nDPRec Then
                        tStats.sig = 2
                    ElseIf nRec < nDPRec Then
                        tStats.sig = SIG_TRADING_SHORT
                    End If
                    tStats.SigType = -1
                ElseIf nRec = nDPRec Then
                    If (nSig And &HF000000) = &H3000000 Then
                        tStats.sig = 2
                    Else
                        tStats.sig = &H2000
                    End If
                    tStats.SigType = -1
                End If
            ElseIf nSigAll = &H1F0 Then
                ' With all &H1F0 bits, sig prefers &H200, then &H400, then the &H10000 and &H20000
                ' bits, then the nearest earlier group signal.
                If (nSig And &H200) <> 0 Then
                    tStats.sig = &H200
                    tStats.SigType = 1
                ElseIf (nSig And &H400) <> 0 Then
                    tStats.sig = &H400
                    tStats.SigType = -1
                ElseIf (nSig And &H10000) = &H10000 Then
                    tStats.sig = 1
                    tStats.SigType = 1
                ElseIf (nSig And &H20000) = &H20000 Then
                    tStats.sig = 2
                    tStats.SigType = -1
                ElseIf nSigRec > 0 Then
                    For n = nSigRec - 1 To 0 Step -1
                        nPrevSig = anSig(n)
                        If (nPrevSig And &H11001) <> 0 Then
                            tStats.sig = SIG_TRADING_LONG
                            tStats.SigType = 1
                            Exit For
                        End If
                        If (nPrevSig And &H22002) <> 0 Then
                            tStats.sig = SIG_TRADING_SHORT
                            tStats.SigType = -1
                            Exit For
                        End If
                    Next
                End If
            ElseIf nSigAll <> 0 And nRec = nDPRec Then
                tStats.sig = nSig And &H1F0
            ElseIf (nSig And &HC0000) <> 0 And nRec = nDPRec Then
                For n = nSigRec To 0 Step -1
                    If (anSig(n) And &H1F0) <> 0 Then
                        tStats.sig = anSig(n) And &H1F0
                        Exit For
                    End If
                Next
            ElseIf (nSig And &H600) <> 0 Then
                nSig = nSig And &H600
                If nRec = nDPRec Then
                    tStats.sig = nSig
                ElseIf nRec < nDPRec Then
                    tStats.sig = CInt(IIf(nSig = &H200, SIG_TRADING_LONG, SIG_TRADING_SHORT))
                End If
                tStats.SigType = CShort(IIf(nSig = &H200, 1, -1))
            End If

            'calc days in signal
            If tStats.SigType <> 0 Then
                ' Days in signal counts the records from the nearest signed signal at or before
                ' nSigRec up to nDPRec; for example, a signal at record 50 evaluated at 53 gives
                ' 3.
                For n = nSigRec To 0 Step -1
                    If modSignals.PureSigSign(anSig(n)) <> modSignals.enuSigSign.SS_NONE Then
                        tStats.DaysInSig = CShort(nDPRec - anRec(n))
                        Exit For
                    End If
                Next

                ' A signal on the evaluated record with &H100000 and no &H3000000 bits is
                ' downgraded to &H1000 or &H2000 unless all strategies are wanted.
                If tStats.DaysInSig = 0 And (nSig And &H100000) <> 0 And (nSig And &H3000000) = 0 And Not bAllStrategies Then
                    Select Case tStats.SigType
                        Case 1
                            tStats.sig = &H1000
                        Case -1
                            tStats.sig = &H2000
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Computes profit over a record range from the sparse signals and the series' closes; the
        ''' series must not be Nothing.
        ''' </summary>
        Public Sub CalcProfitInRange(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, _
                                     ByVal oProfitData As IProfitData, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                     ByRef tProfitStats As modProfit.TypeProfitStats)
            tProfitStats.Calculate(anSig, anRec, nNumSignals, oDP.ArrClose(), oDP.ArrTBO, nNumBarsPerYear, oProfitData, nStartRec, nNumRec)
        End Sub

        ''' <summary>
        ''' Sign of the signal exactly at nRec, SS_NONE otherwise. The scan stops once records pass
        ''' nRec, relying on ascending order.
        ''' </summary>
        Default Public ReadOnly Property Signal(ByVal nRec As Integer) As modSignals.enuSigSign
            Get
                Dim n As Integer

                For n = 0 To nNumSignals - 1
                    If anRec(n) = nRec Then
                        Return modSignals.SigSign(anSig(n))
                    ElseIf anRec(n) > nRec Then
                        Return modSignals.enuSigSign.SS_NONE
                    End If
                Next
                Return modSignals.enuSigSign.SS_NONE
            End Get
        End Property

        Public ReadOnly Property RawSignal(ByVal nRec As Integer) As Integer
            Get
                Dim n As Integer

                ' Same scan as Signal, returning the raw word, or 0.
                For n = 0 To nNumSignals - 1
                    If anRec(n) = nRec Then
                        Return anSig(n)
                    ElseIf anRec(n) > nRec Then
                        Return 0
                    End If
                Next
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Position of the signal at nRec, or 0 when there is none, which cannot be told apart from
        ''' the first signal.
        ''' </summary>
        Public ReadOnly Property Index(ByVal nRec As Integer) As Integer
            Get
                Dim n As Integer

                For n = 0 To nNumSignals - 1
                    If anRec(n) = nRec Then
                        Return n
                    ElseIf anRec(n) > nRec Then
                        Return 0
                    End If
                Next
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Appends a signal to the target arrays. With bReplace, a signal on the same record as the
        ''' last one overwrites it; otherwise only an exact duplicate of the last is skipped. An
        ''' nIncrementBy greater than 1 steps over slots already filled by parked signals.
        ''' </summary>
        Private Sub SetSignal(ByVal anSig() As Integer, ByVal anRec() As Integer, _
                              ByVal nSig As Integer, ByVal nRec As Integer, _
                              ByRef nNumSig As Integer, ByVal nIncrementBy As Integer, _
                              ByVal bReplace As Boolean)
            If nNumSig > 0 Then
                If bReplace Then
                    If anRec(nNumSig - 1) = nRec Then
                        anSig(nNumSig - 1) = nSig
                        Exit Sub
                    End If
                Else
                    If anSig(nNumSig - 1) = nSig And anRec(nNumSig - 1) = nRec Then
                        Exit Sub
                    End If
                End If
            End If
            anSig(nNumSig) = nSig
            anRec(nNumSig) = nRec
            nNumSig += nIncrementBy
        End Sub

        ''' <summary>
        ''' Orders tracks by name, passed flag, timeframe, color, count, then each signal word and
        ''' record. bForced, data timeframe, pattern info and stats take no part, so tracks
        ''' differing only in them compare equal.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
            Dim tTrack As TypeTrack
            Dim nRtn, n As Integer

            If oObj Is Nothing Then Return 1

            If Not TypeOf oObj Is TypeTrack Then
                Throw New ArgumentException("Invalid object type (!=TypeTrack).", oObj.ToString)
            End If
            tTrack = CType(oObj, TypeTrack)

            nRtn = String.Compare(sSystem, tTrack.sSystem)
            If nRtn = 0 Then
                nRtn = bPassed.CompareTo(tTrack.bPassed)
                If nRtn = 0 Then
                    nRtn = nPeriodicity.CompareTo(tTrack.nPeriodicity)
                    If nRtn = 0 Then
                        nRtn = nCompression.CompareTo(tTrack.nCompression)
                        If nRtn = 0 Then
                            nRtn = nColor.CompareTo(tTrack.nColor)
                            If nRtn = 0 Then
                                nRtn = nNumSignals.CompareTo(tTrack.nNumSignals)
                                If nRtn = 0 Then
                                    For n = 0 To nNumSignals - 1
                                        nRtn = anSig(n).CompareTo(tTrack.anSig(n))
                                        If nRtn <> 0 Then
                                            Return nRtn
                                        End If
                                        nRtn = anRec(n).CompareTo(tTrack.anRec(n))
                                        If nRtn <> 0 Then
                                            Return nRtn
                                        End If
                                    Next
                                    Return 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return nRtn
        End Function

        ''' <summary>
        ''' Layout: name, bForced, bPassed in that order, periodicity as Int16, compression, color,
        ''' count, then a word and a record per signal; FromBinary reads the same order.
        ''' </summary>
        Public Sub ToBinary(ByVal oBin As BinaryWriter)
            Dim n As Integer

            CResultsMgr.StringToBinary(sSystem, oBin)
            oBin.Write(bForced)
            oBin.Write(bPassed)
            oBin.Write(CShort(nPeriodicity))
            oBin.Write(nCompression)
            oBin.Write(nColor)
            oBin.Write(nNumSignals)
            For n = 0 To nNumSignals - 1
                oBin.Write(anSig(n))
                oBin.Write(anRec(n))
            Next
        End Sub

        ''' <summary>
        ''' Records are remapped to actual dates and unmapped signals dropped. The data timeframe is
        ''' reset to the track's own and the history starts empty. Pattern info is not stored.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            Dim n, nRec, nCount, nSig As Integer

            sSystem = CResultsMgr.StringFromBinary(oBin)
            bForced = oBin.ReadBoolean
            bPassed = oBin.ReadBoolean
            nPeriodicity = CType(oBin.ReadInt16, enuPeriodicity)
            nDataPeriodicity = nPeriodicity
            nCompression = oBin.ReadInt16
            nDataCompression = nCompression
            nColor = oBin.ReadInt32
            nNumSignals = oBin.ReadInt32
            ReDim anSig(nNumSignals - 1), anRec(nNumSignals - 1)
            nCount = 0
            For n = 0 To nNumSignals - 1
                nSig = oBin.ReadInt32
                nRec = TypeSignals.ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
                If nRec >= 0 Then
                    anRec(nCount) = nRec
                    anSig(nCount) = nSig
                    nCount += 1
                End If
            Next
            If nNumSignals <> nCount Then
                ReDim Preserve anRec(nCount - 1), anSig(nCount - 1)
                nNumSignals = nCount
            End If

            colDynamicStats = New Dictionary(Of Date, TypeSysStats)
        End Sub

    End Structure

    ''' <summary>
    ''' Dense per-record long and short Boolean flags with a name and short name; nNumRec entries.
    ''' </summary>
    Friend Structure TypeFilter
        Implements IComparable

        Public sName As String
        Public sShortName As String
        Public abLongs() As Boolean
        Public abShorts() As Boolean
        Public nNumRec As Integer

        ''' <summary>
        ''' CopyTo copies the whole source array, so each source must be no longer than nNumRec, and
        ''' a shorter one leaves the remaining flags False; the typed overload below follows the
        ''' same rule.
        ''' </summary>
        Public Sub New(ByVal sName As String, ByVal sShortName As String, _
                       ByVal nNumRec As Integer, ByVal abLongs As Array, ByVal abShorts As Array)
            Me.sName = sName
            Me.sShortName = sShortName
            Me.nNumRec = nNumRec
            ReDim Me.abLongs(nNumRec - 1), Me.abShorts(nNumRec - 1)
            abLongs.CopyTo(Me.abLongs, 0)
            abShorts.CopyTo(Me.abShorts, 0)
        End Sub

        Public Sub New(ByVal sName As String, ByVal sShortName As String, _
                       ByVal nNumRec As Integer, ByVal abLongs() As Boolean, ByVal abShorts() As Boolean)
            Me.sName = sName
            Me.sShortName = sShortName
            Me.nNumRec = nNumRec
            ReDim Me.abLongs(nNumRec - 1), Me.abShorts(nNumRec - 1)
            abLongs.CopyTo(Me.abLongs, 0)
            abShorts.CopyTo(Me.abShorts, 0)
        End Sub

        Public Sub New(ByVal oBinReader As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            FromBinary(oBinReader, adOriginalDates, adActualDates)
        End Sub

        ''' <summary>
        ''' Replaces the flags with their target-series form and sets the count to the target's
        ''' record count; an empty filter is left unchanged.
        ''' </summary>
        Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal bPreventCheating As Boolean, ByVal bNextBar As Boolean)
            Dim abLongs() As Boolean = Nothing, abShorts() As Boolean = Nothing

            If nNumRec = 0 Then
                Return
            End If

            Convert(oDPFrom, oDPTo, nNumRec, Me.abLongs, Me.abShorts, abLongs, abShorts, bPreventCheating, bNextBar)
            Me.abShorts = abShorts
            Me.abLongs = abLongs

            nNumRec = oDPTo.NumRec
        End Sub

        ''' <summary>
        ''' Spreads per-record flags from oDPFrom onto oDPTo. With bPreventCheating, source record n
        ''' fills target records from its mapped record (one later with bNextBar) through the mapped
        ''' record of n+1. Otherwise, each mapped source record fills the records after the previous
        ''' mapped one up to its own, and for a larger target timeframe only the source record
        ''' closing a target bar fills. For example, mapping 0 to 0, 1 to 2 and 2 to 5 fills targets
        ''' 1-2 from source 1 and 3-5 from source 2.
        ''' </summary>
        Friend Shared Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal nNumRec As Integer, _
                                  ByVal abLongs() As Boolean, ByVal abShorts() As Boolean, _
                                  ByRef abLongDst() As Boolean, ByRef abShortDst() As Boolean, _
                                  ByVal bPreventCheating As Boolean, ByVal bNextBar As Boolean)
            Dim nPrevRec, nCurrentRec, nPrevSign As Integer
            Dim dNextDate, dPrevDate As Date
            Dim bSamePeriodicity, bNewIsHigherPeriodicity As Boolean

            ' Destination arrays are always reallocated to the target length, even for an empty
            ' source.
            ReDim abLongDst(oDPTo.NumRec - 1), abShortDst(oDPTo.NumRec - 1)

            If nNumRec = 0 Then
                Return
            End If

            bSamePeriodicity = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso _
                               String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0
            bNewIsHigherPeriodicity = oDPTo.Periodicity > oDPFrom.Periodicity OrElse _
                                       (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso oDPTo.Compression > oDPFrom.Compression)
            nPrevSign = -1

            If bPreventCheating Then
                For n As Integer = 0 To nNumRec - 2
                    nPrevRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, n, bSamePeriodicity, True)
                    If bNextBar AndAlso nPrevRec > 0 Then
                        nPrevRec += 1
                    End If
                    nCurrentRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, n + 1, bSamePeriodicity, True)
                    ' The final pair still fills up to the last target record when n+1 does not
                    ' map.
                    If nCurrentRec < 0 AndAlso n = nNumRec - 2 Then
                        nCurrentRec = oDPTo.NumRec - 1
                    End If
                    If nPrevRec >= 0 AndAlso nCurrentRec >= 0 Then
                        For n1 As Integer = nPrevRec To nCurrentRec
                            abLongDst(n1) = abLongs(n)
                            abShortDst(n1) = abShorts(n)
                        Next
                    End If
                Next
            Else
                For n As Integer = 0 To nNumRec - 1
                    nCurrentRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, n, bSamePeriodicity, True)
                    If nCurrentRec >= 0 Then
                        ' The first mapped record only sets the starting point, so targets before
                        ' it stay False.
                        If nPrevSign >= 0 Then
                            If bNextBar Then
                                nCurrentRec += 1
                            End If

                            If bNewIsHigherPeriodicity AndAlso nCurrentRec < oDPTo.NumRec Then
                                dNextDate = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nCurrentRec))
                                dPrevDate = oDPFrom.TradePeriodPC.PrevTradeDate(dNextDate)
                                If modUtility.CompareDates(dPrevDate, oDPFrom.Date(n)) <> 0 Then
                                    Continue For
                                End If
                            End If
                            For n1 As Integer = nPrevSign + 1 To Math.Min(nCurrentRec, oDPTo.NumRec - 1)
                                abLongDst(n1) = abLongs(n)
                                abShortDst(n1) = abShorts(n)
                            Next
                        End If
                        nPrevSign = nCurrentRec
                    End If
                Next

                ' Across timeframes, the records after the last mapped one take the last source
                ' flags.
                If bSamePeriodicity = False Then
                    For n As Integer = nPrevSign + 1 To oDPTo.NumRec - 1
                        abLongDst(n) = abLongs(nNumRec - 1)
                        abShortDst(n) = abShorts(nNumRec - 1)
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Copies records nStartRec to nEndRec from the source filter, resizing to the source
        ''' length; an empty source empties this filter.
        ''' </summary>
        Public Sub Merge(ByVal tSourceFilter As TypeFilter, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
            Dim nCount As Integer

            nCount = nEndRec - nStartRec + 1
            If nCount <= 0 Then
                Return
            End If
            If tSourceFilter.nNumRec = 0 Then
                ReDim Preserve abLongs(-1), abShorts(-1)
                nNumRec = 0
                Return
            End If

            ' Preserve keeps the records outside the merged range when the length changes.
            If tSourceFilter.nNumRec <> nNumRec Then
                ReDim Preserve abLongs(tSourceFilter.nNumRec - 1), abShorts(tSourceFilter.nNumRec - 1)
            End If
            Array.Copy(tSourceFilter.abLongs, nStartRec, abLongs, nStartRec, nCount)
            Array.Copy(tSourceFilter.abShorts, nStartRec, abShorts, nStartRec, nCount)
            nNumRec = tSourceFilter.nNumRec
        End Sub

        ''' <summary>
        ''' Orders filters by name, short name, count, then each long and short flag.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
            Dim tFilter As TypeFilter
            Dim nRtn, n As Integer

            If oObj Is Nothing Then Return 1

            If Not TypeOf oObj Is TypeFilter Then
                Throw New ArgumentException("Invalid object type (!=TypeFilter).", oObj.ToString)
            End If
            tFilter = CType(oObj, TypeFilter)

            nRtn = String.Compare(sName, tFilter.sName)
            If nRtn = 0 Then
                nRtn = String.Compare(sShortName, tFilter.sShortName)
                If nRtn = 0 Then
                    nRtn = nNumRec.CompareTo(tFilter.nNumRec)
                    If nRtn = 0 Then
                        For n = 0 To nNumRec - 1
                            nRtn = abLongs(n).CompareTo(tFilter.abLongs(n))
                            If nRtn <> 0 Then
                                Return nRtn
                            End If
                            nRtn = abShorts(n).CompareTo(tFilter.abShorts(n))
                            If nRtn <> 0 Then
                                Return nRtn
                            End If
                        Next
                        Return 0
                    End If
                End If
            End If

            Return nRtn
        End Function

        Public Sub ToBinary(ByVal oBin As BinaryWriter)
            Dim n As Integer

            CResultsMgr.StringToBinary(sName, oBin)
            CResultsMgr.StringToBinary(sShortName, oBin)
            oBin.Write(nNumRec)
            For n = 0 To nNumRec - 1
                oBin.Write(abLongs(n))
                oBin.Write(abShorts(n))
            Next
        End Sub

        ''' <summary>
        ''' Flags are dense, so each position is the saved record checked against the actual dates;
        ''' records absent there are dropped and the rest compacted.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            Dim n, nCount, nRec As Integer
            Dim bLong, bShort As Boolean

            sName = CResultsMgr.StringFromBinary(oBin)
            sShortName = CResultsMgr.StringFromBinary(oBin)
            nNumRec = oBin.ReadInt32
            ReDim abLongs(nNumRec - 1), abShorts(nNumRec - 1)
            nCount = 0
            For n = 0 To nNumRec - 1
                nRec = TypeSignals.ConvertDPRecord(n, adOriginalDates, adActualDates)
                bLong = oBin.ReadBoolean
                bShort = oBin.ReadBoolean
                If nRec >= 0 Then
                    abLongs(nCount) = bLong
                    abShorts(nCount) = bShort
                    nCount += 1
                End If
            Next
            If nNumRec <> nCount Then
                ReDim Preserve abLongs(nCount - 1), abShorts(nCount - 1)
                nNumRec = nCount
            End If

        End Sub

    End Structure

End Class
