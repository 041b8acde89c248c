''' <summary>
''' Holds the DSS settings that are read from and written to an INI file through CIni: an activation
''' flag, a count-in-trade flag, a signal rank name, an ordered list of market filter names and a
''' priority number for each filter name. LoadSettings must run before any filter or priority member
''' is used, because it is the only place that creates both collections. SaveSettings writes the
''' filters as MarketFilter_1..N in section DSS. It then rebuilds section DSSMBPriority as keys
''' P&lt;priority&gt; holding filter names, which LoadSettings reads back in numeric order until the
''' first empty key.
''' </summary>
<ComClass("D9B33F8B-EA75-453D-949F-F8BC2257A93A", "D31EBEC4-9D26-424F-9D9E-D0B1C8F3A8C3")> _
Public Class CProfileDSSSettings

    Private mbDSSActivated As Boolean
    Private mbCountInTradeSignals As Boolean
    Private msSignalRank As String
    Private mcolMarketFilters As List(Of String)
    Private mcolMarketFiltersPriority As Dictionary(Of String, Integer)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property DSSActivated() As Boolean
        Get
            DSSActivated = mbDSSActivated
        End Get
        Set(ByVal bDSSActivated As Boolean)
            mbDSSActivated = bDSSActivated
        End Set
    End Property

    Public Property CountInTradeSignals() As Boolean
        Get
            CountInTradeSignals = mbCountInTradeSignals
        End Get
        Set(ByVal bCountInTradeSignals As Boolean)
            mbCountInTradeSignals = bCountInTradeSignals
        End Set
    End Property

    Public Property SignalRank() As String
        Get
            SignalRank = msSignalRank
        End Get
        Set(ByVal sSignalRank As String)
            msSignalRank = sSignalRank
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list rather than a copy, so a caller editing it changes these settings
    ''' directly.
    ''' </summary>
    Public ReadOnly Property MarketFilters() As List(Of String)
        Get
            MarketFilters = mcolMarketFilters
        End Get
    End Property

    ''' <summary>
    ''' Copies the elements one by one. Passing MarketFilters itself empties it before the loop,
    ''' leaving no filters.
    ''' </summary>
    Public Sub SetMarketFilters(ByVal colMarketFilters As List(Of String))
        mcolMarketFilters.Clear()
        For Each sMF As String In colMarketFilters
            mcolMarketFilters.Add(sMF)
        Next
    End Sub

    Public Sub ClearMarketFilters()
        mcolMarketFilters.Clear()
    End Sub

    Public Function MarketFilterEnabled(ByVal sMarketFilter As String) As Boolean
        ' The match is case-insensitive under the current culture, so "nasdaq" matches "NASDAQ".
        ' The priority dictionary, by contrast, compares keys case-sensitively.
        MarketFilterEnabled = mcolMarketFilters.Contains(sMarketFilter, StringComparer.CurrentCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' A name that never received a priority yields Integer.MaxValue.
    ''' </summary>
    Public Function GetMarketFilterPriority(ByVal sMarketFilter As String) As Integer
        Dim nPriority As Integer

        If mcolMarketFiltersPriority.TryGetValue(sMarketFilter, nPriority) Then
            GetMarketFilterPriority = nPriority
        Else
            GetMarketFilterPriority = Integer.MaxValue
        End If
    End Function

    Public Sub SetMarketFilterPriority(ByVal sMarketFilter As String, ByVal nPriority As Integer)
        ' Removing first lets Add replace an existing entry, because Dictionary.Add throws
        ' ArgumentException on a duplicate key.
        If (mcolMarketFiltersPriority.TryGetValue(sMarketFilter, 0)) Then mcolMarketFiltersPriority.Remove(sMarketFilter)

        mcolMarketFiltersPriority.Add(sMarketFilter, nPriority)
    End Sub

    Public Sub LoadSettings(ByVal oIni As CIni)
        Dim nNumMarketFilters As Integer
        Dim sMarketFilter As String
        Dim nMF As Integer
        Dim nPriority As Integer = 1

        ' Each load discards the previous collections.
        mcolMarketFilters = New List(Of String)
        mcolMarketFiltersPriority = New Dictionary(Of String, Integer)

        mbDSSActivated = oIni.LoadData("DSS", "Activated", False)
        mbCountInTradeSignals = oIni.LoadData("DSS", "CountInTrade", False)
        msSignalRank = oIni.LoadData("DSS", "SignalRank", "Relative Strength")

        nNumMarketFilters = oIni.LoadData("DSS", "NumMarketFilters", 0)
        For nMF = 1 To nNumMarketFilters
            ' Empty entries are skipped, so the list can be shorter than NumMarketFilters.
            sMarketFilter = oIni.LoadData("DSS", "MarketFilter_" & NumericToUS(nMF), String.Empty)

            If sMarketFilter <> String.Empty Then
                mcolMarketFilters.Add(sMarketFilter)
            End If
        Next

        'Load Market Filter priorities
        sMarketFilter = oIni.LoadData("DSSMBPriority", "P1", String.Empty)

        ' Without P1, priorities follow list order; filters A, B get A=1, B=2, and a repeated
        ' filter name makes Add throw.
        If sMarketFilter = String.Empty Then
            'The priorities are not defined yet (but the filters may be)
            For Each sMF As String In mcolMarketFilters
                mcolMarketFiltersPriority.Add(sMF, nPriority)
                nPriority += 1
            Next
        Else
            'Read the filters and priorities until priority = String.Empty
            While True
                ' Reading restarts at P1 and stops at the first empty key, so a gap at P3 drops P4
                ' and later keys.
                sMarketFilter = oIni.LoadData("DSSMBPriority", "P" & NumericToUS(nPriority), String.Empty)

                If sMarketFilter = String.Empty Then
                    Exit While
                Else
                    ' The same filter under two P keys makes Add throw ArgumentException.
                    mcolMarketFiltersPriority.Add(sMarketFilter, nPriority)
                    nPriority += 1
                End If
            End While
        End If
    End Sub

    Public Sub SaveSettings(ByVal oIni As CIni)
        Dim nMF As Integer

        oIni.SaveData("DSS", "Activated", mbDSSActivated)
        oIni.SaveData("DSS", "CountInTrade", mbCountInTradeSignals)
        oIni.SaveData("DSS", "SignalRank", msSignalRank)

        ' The count plus 1-based keys mirror exactly what LoadSettings reads.
        oIni.SaveData("DSS", "NumMarketFilters", mcolMarketFilters.Count)
        For nMF = 0 To mcolMarketFilters.Count - 1
            oIni.SaveData("DSS", "MarketFilter_" & NumericToUS(nMF + 1), mcolMarketFilters(nMF))
        Next

        'Save filter priorities
        oIni.DeleteSection("DSSMBPriority")

        ' DeleteSection runs first so that P keys from an earlier save do not linger. Keys and
        ' Values enumerate in the same order, so each priority stays paired with its filter name.
        For nMF = 0 To mcolMarketFiltersPriority.Count - 1
            oIni.SaveData("DSSMBPriority", "P" & NumericToUS(mcolMarketFiltersPriority.Values(nMF)), mcolMarketFiltersPriority.Keys(nMF))
        Next
    End Sub

End Class
