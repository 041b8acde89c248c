' Holds one symbol's pattern-scan output: identity fields fixed in the constructor, a replaceable
' array of pattern results, and a table of per-pattern dates keyed by pattern name.
' SaveAnalysisStats creates or updates an entry, GetStatInfo reads one back, DeleteStat drops one,
' and Statistics exposes every stored entry.
Option Explicit On

Imports CallaRo
Friend Class CPatternResult
    Private mnSymbolIndex As Integer
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private matResults() As CPatternBase.TypePatternResult
    ''' <summary>
    ''' Maps pattern name to CPatternStatistic; keys compare case-sensitively, so names differing
    ''' only in case are separate entries.
    ''' </summary>
    Private mcolStats As Hashtable

    Public Sub New(nSymbolIndex As Integer, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType,
                   nPeriodicity As enuPeriodicity, nCompression As Short,
                   atResults() As CPatternBase.TypePatternResult, nNumPatterns As Integer)
        mnSymbolIndex = nSymbolIndex
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        ' nNumPatterns is only the initial capacity; the table grows if more pattern names are
        ' saved.
        mcolStats = New Hashtable(nNumPatterns)
        ' The caller's array reference is kept, not copied, so later changes to its elements
        ' through either reference show in both.
        matResults = atResults
    End Sub

    Public ReadOnly Property SymbolIndex As Integer
        Get
            Return mnSymbolIndex
        End Get
    End Property
    Public ReadOnly Property Symbol As String
        Get
            Return msSymbol
        End Get
    End Property
    Public ReadOnly Property Country As String
        Get
            Return msCountry
        End Get
    End Property
    Public ReadOnly Property Exchange As String
        Get
            Return msExchange
        End Get
    End Property
    Public ReadOnly Property SymbolType As enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property
    Public ReadOnly Property Periodicity As enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property
    Public ReadOnly Property Compression As Short
        Get
            Return mnCompression
        End Get
    End Property
    Public Property Results As CPatternBase.TypePatternResult()
        Get
            Return matResults
        End Get
        Set(atResults() As CPatternBase.TypePatternResult)
            matResults = atResults
        End Set
    End Property
    Public ReadOnly Property Statistics As ICollection
        Get
            ' Live view of the table's values; its enumeration order does not follow insertion
            ' order.
            Return mcolStats.Values
        End Get
    End Property

    Public Sub SaveAnalysisStats(sPatternName As String, dLastBarDate As Date, dAnalysisDate As Date)
        Dim sstat As CPatternStatistic
        ' The Hashtable indexer yields Nothing for an unknown name, which marks a pattern not yet
        ' saved.
        sstat = DirectCast(mcolStats(sPatternName), CPatternStatistic)
        If sstat Is Nothing Then
            ' Adding only when absent avoids the exception Add raises on a duplicate key.
            mcolStats.Add(sPatternName, New CPatternStatistic(sPatternName, dLastBarDate, dAnalysisDate))
        Else
            ' Updating the existing object in place keeps exactly one entry per pattern name.
            sstat.LastBarDate = dLastBarDate
            sstat.LastAnalyzed = dAnalysisDate
        End If
    End Sub

    Public Sub DeleteStat(sPatternName As String)
        ' Removing a name that is not present does nothing.
        mcolStats.Remove(sPatternName)
    End Sub

    Public Function GetStatInfo(sPatternName As String, ByRef dLastBarDate As Date, ByRef dLastAnalyzed As Date) As Boolean
        Dim sstat As CPatternStatistic
        sstat = DirectCast(mcolStats(sPatternName), CPatternStatistic)
        If sstat Is Nothing Then
            ' Both outputs are set to Date.MinValue when nothing is stored, so callers must check
            ' the False result before using them.
            dLastBarDate = Date.MinValue
            dLastAnalyzed = Date.MinValue
            Return False
        Else
            dLastBarDate = sstat.LastBarDate
            dLastAnalyzed = sstat.LastAnalyzed
            Return True
        End If
    End Function


End Class
