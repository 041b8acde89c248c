' Keeps a thread-safe registry of position managers, one per combination of account, symbol,
' country, exchange and symbol type, stored under a string key that Key joins from those five
' values. Add, remove, clear and the keyed setter take the write side of a ReaderWriterLockSlim,
' and readers take the read side. Queries that return several managers first copy them into a new
' list under the read lock and then work on that copy unlocked, so totals and sub-position lists
' come from a snapshot. Lookups by ID scan every manager ignoring case, and the ID-based setter
' finds the manager first and then reuses the keyed setter. All members are private interface
' implementations, so callers reach them only through IPositionCollection.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports CallaRo

''' <summary>
'''     This class contains a collection of PositionManager objects.
'''     PositionManager objects are well organized by first collecting the PositionManager
'''     by account.  Then, by symbol.
'''     The individual symbols may have also been traded on a stock exchange.  In
'''     that case they may be many individual positions in the same security.
'''     To uniquely identify any particular PositionManager in the collection,
'''     the account name, the symbol the stock exchange and the type of symbol
'''     must be provided.
'''     Since account names and symbols are always text, this may be stored efficiently
'''     as a Dictionary.
'''     </summary>
Public Class CPositionCollection
    Inherits MarshalByRefObject
    Implements IPositionCollection

    ''' <summary>
    ''' Maps the string from Key to its manager. The dictionary uses the default comparer, so key
    ''' lookups are case-sensitive, while the account and ID searches below use vbTextCompare and
    ''' ignore case.
    ''' </summary>
    Private mcolPositions As New Dictionary(Of String, IPositionManager)
    ''' <summary>
    ''' Guards every access to mcolPositions. Read and write sections are never nested, which
    ''' matters because a ReaderWriterLockSlim created this way does not allow recursive entry.
    ''' </summary>
    Private moPositionsLock As New ReaderWriterLockSlim

    Private Sub AddPosition(oPositionMgr As IPositionManager) Implements IPositionCollection.AddPosition
        ' The key is built before taking the lock so that only the dictionary work is done while
        ' writers are blocked.
        Dim sKey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            ' A manager whose key is already present is ignored silently. The first one added
            ' stays, and replacing it needs the Position setter.
            If Not mcolPositions.ContainsKey(sKey) Then
                mcolPositions.Add(sKey, oPositionMgr)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub ClearPositions() Implements IPositionCollection.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Function ContainsPosition(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean Implements IPositionCollection.ContainsPosition
        Dim skey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        moPositionsLock.EnterReadLock()
        Try
            Return mcolPositions.ContainsKey(skey)
        Finally
            moPositionsLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Unlike the keyed overload, this one cannot use the dictionary index. It compares every
    ''' manager's ID to sID ignoring case, so its cost grows with the number of managers.
    ''' </summary>
    Private Function ContainsPosition(sID As String) As Boolean Implements IPositionCollection.ContainsPosition
        Dim positions As IEnumerable(Of IPositionManager)

        moPositionsLock.EnterReadLock()
        Try
            positions = (From IPositionManager In mcolPositions.Values Where StrComp(IPositionManager.ID, sID, vbTextCompare) = 0).ToList()
        Finally
            moPositionsLock.ExitReadLock()
        End Try

        Return (positions IsNot Nothing AndAlso positions.Count > 0)
    End Function

    ''' <summary>
    ''' Returns a new list on each call, possibly empty but never Nothing. Callers can enumerate it
    ''' after the lock is released without being affected by later adds or removes.
    ''' </summary>
    Private Function PositionsByAccount(sAccountName As String) As List(Of IPositionManager) Implements IPositionCollection.PositionsByAccount
        Dim arrPositionManagers As List(Of IPositionManager) = New List(Of IPositionManager)
        Dim positionMgrs As IEnumerable(Of IPositionManager)

        moPositionsLock.EnterReadLock()
        Try
            positionMgrs = (From IPositionManager In mcolPositions.Values Where StrComp(IPositionManager.AccountName, sAccountName, vbTextCompare) = 0
                Select IPositionManager).ToList()
        Finally
            moPositionsLock.ExitReadLock()
        End Try

        If positionMgrs IsNot Nothing AndAlso positionMgrs.Count > 0 Then
            arrPositionManagers.AddRange(positionMgrs)
        End If

        Return arrPositionManagers
    End Function

    Private Sub RemovePosition(oPositionMgr As IPositionManager) Implements IPositionCollection.RemovePosition
        ' The key comes from the passed manager's properties, so whatever entry sits under that
        ' key is removed, even if it is a different object with the same five values. A key that
        ' is not present is a no-op.
        Dim skey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(skey) Then
                mcolPositions.Remove(skey)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Sums each manager's own NumActive over the account's snapshot. The managers are called
    ''' outside the collection lock, and an unknown account gives 0.
    ''' </summary>
    Private Function NumActive(sAccountName As String) As Integer Implements IPositionCollection.NumActive
        Dim nNumActive As Integer

        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)
            nNumActive += oPositionMgr.NumActive()
        Next

        Return nNumActive
    End Function

    ''' <summary>
    ''' Works the same way as NumActive, but totals NumPending across the account's managers.
    ''' </summary>
    Private Function NumPending(sAccountName As String) As Integer Implements IPositionCollection.NumPending
        Dim nNumPending As Integer

        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)
            nNumPending += oPositionMgr.NumPending()
        Next

        Return nNumPending
    End Function

    ''' <summary>
    ''' Fills four parallel ByRef arrays, where index i in each describes the same manager, and
    ''' returns how many were written. Each array grows by one slot per manager, so with three
    ''' managers they end with indexes 0 to 2 and the function returns 3. With no managers the
    ''' arrays are left as passed in and 0 is returned.
    ''' </summary>
    Private Function GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes As enuSymbolType()) As Integer Implements IPositionCollection.GetSymbols

        Dim nNumSymbols As Integer

        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)

            ReDim Preserve asSymbols(0 To nNumSymbols)
            ReDim Preserve asCountries(0 To nNumSymbols)
            ReDim Preserve asExchanges(0 To nNumSymbols)
            ReDim Preserve anSymbolTypes(0 To nNumSymbols)

            asSymbols(nNumSymbols) = oPositionMgr.Symbol
            asCountries(nNumSymbols) = oPositionMgr.Country
            asExchanges(nNumSymbols) = oPositionMgr.Exchange
            anSymbolTypes(nNumSymbols) = oPositionMgr.SymbolType

            nNumSymbols = nNumSymbols + 1
        Next

        Return nNumSymbols

    End Function

    ''' <summary>
    ''' Get returns Nothing when the key is absent. Set only replaces an existing entry and never
    ''' adds one, so a value assigned for an unknown key is dropped.
    ''' </summary>
    Private Property Position(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As IPositionManager Implements IPositionCollection.Position
        Get
            Dim skey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

            moPositionsLock.EnterReadLock()
            Try
                If mcolPositions.ContainsKey(skey) Then
                    Return mcolPositions(skey)
                Else
                    Return Nothing
                End If

            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
        Set(value As IPositionManager)
            Dim skey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

            moPositionsLock.EnterWriteLock()
            Try
                If mcolPositions.ContainsKey(skey) Then
                    mcolPositions(skey) = value
                End If
            Finally
                moPositionsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Get returns the first manager whose ID matches sID ignoring case, or Nothing when none does.
    ''' </summary>
    Private Property Position(sID As String) As IPositionManager Implements IPositionCollection.Position
        Get
            Dim positions As List(Of IPositionManager)

            moPositionsLock.EnterReadLock()
            Try
                positions = (From IPositionManager In mcolPositions.Values Where StrComp(IPositionManager.ID, sID, vbTextCompare) = 0).ToList()

            Finally
                moPositionsLock.ExitReadLock()
            End Try

            If positions IsNot Nothing AndAlso positions.Count > 0 Then
                Return positions(0)
            Else
                Return Nothing
            End If
        End Get

        Set(value As IPositionManager)
            Dim positions As IEnumerable(Of IPositionManager)

            ' The read lock is released before the keyed setter is called below. That setter takes
            ' the write lock, and entering it while still holding the read lock would not be
            ' allowed.
            moPositionsLock.EnterReadLock()
            Try
                positions = (From IPositionManager In mcolPositions.Values Where StrComp(IPositionManager.ID, sID, vbTextCompare) = 0).ToList()
            Finally
                moPositionsLock.ExitReadLock()
            End Try

            Dim oPositionManager As IPositionManager
            If positions IsNot Nothing AndAlso positions.Count > 0 Then
                oPositionManager = positions(0)
            End If

            If oPositionManager IsNot Nothing Then
                With oPositionManager
                    ' Replaces the entry stored under the found manager's own five values. It goes
                    ' through the keyed setter, so the key stays the same even if value has
                    ' different account or symbol data.
                    Position(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) = value
                End With
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a copy of all managers taken under the read lock. It is a new list on every call,
    ''' and an empty collection gives an empty list.
    ''' </summary>
    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionCollection.Positions
        Get
            Dim arrPositionManagers As New List(Of IPositionManager)

            moPositionsLock.EnterReadLock()
            Try
                If mcolPositions.Count > 0 Then
                    arrPositionManagers.AddRange(mcolPositions.Values)
                End If
            Finally
                moPositionsLock.ExitReadLock()
            End Try

            Return arrPositionManagers
        End Get
    End Property

    ''' <summary>
    ''' Flattens every manager's Positions into one list. Only the manager snapshot is protected by
    ''' the collection lock, and each manager's own Positions is read unlocked.
    ''' </summary>
    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionCollection.SubPositions
        Get
            Dim arrPositions As New List(Of IPosition)

            For Each oPositionMgr As IPositionManager In Positions
                For Each oPosition As IPosition In oPositionMgr.Positions
                    arrPositions.Add(oPosition)
                Next
            Next

            Return arrPositions
        End Get
    End Property

    ''' <summary>
    ''' Returns the same content as SubPositions as an array. When there are no sub-positions it
    ''' gives a zero-length array rather than Nothing.
    ''' </summary>
    Private ReadOnly Property SubPositionsVB6() As IPosition() Implements IPositionCollection.SubPositionsVB6
        Get
            Dim lstSubPositions = SubPositions
            If lstSubPositions.Count > 0 Then
                Dim positionsArr(0 To lstSubPositions.Count - 1) As IPosition
                lstSubPositions.CopyTo(positionsArr)
                Return positionsArr
            Else
                Return New IPosition() {}
            End If
        End Get
    End Property

    ''' <summary>
    ''' Filters the Positions snapshot by account name, ignoring case, and then flattens the
    ''' matching managers' sub-positions.
    ''' </summary>
    Private ReadOnly Property SubPositions(sAccountName As String) As List(Of IPosition) Implements IPositionCollection.SubPositionsByAccount
        Get
            Dim arrPositions As List(Of IPosition) = New List(Of IPosition)
            For Each oPositionMgr As IPositionManager In Positions
                If StrComp(oPositionMgr.AccountName, sAccountName, vbTextCompare) = 0 Then

                    For Each oPosition As IPosition In oPositionMgr.Positions
                        arrPositions.Add(oPosition)
                    Next

                End If
            Next

            Return arrPositions
        End Get
    End Property

    ''' <summary>
    ''' This is the array form of SubPositions(sAccountName). An account with no sub-positions gives
    ''' a zero-length array.
    ''' </summary>
    Private ReadOnly Property SubPositionsVB6(sAccountName As String) As IPosition() Implements IPositionCollection.SubPositionsByAccountVB6
        Get
            Dim lstSubPositions = SubPositions(sAccountName)
            If lstSubPositions.Count > 0 Then
                Dim positionsArr(0 To lstSubPositions.Count - 1) As IPosition
                lstSubPositions.CopyTo(positionsArr)
                Return positionsArr
            Else
                Return New IPosition() {}
            End If
        End Get
    End Property

    Private ReadOnly Property NumPositions As Integer Implements IPositionCollection.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return mcolPositions.Count
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts the managers for the account, not their sub-positions.
    ''' </summary>
    Private ReadOnly Property NumPositions(sAccountName As String) As Integer Implements IPositionCollection.NumPositionsByAccount
        Get
            With PositionsByAccount(sAccountName)
                Return .Count
            End With
        End Get
    End Property

    ''' <summary>
    ''' Joins the five values with hyphens, and the symbol type appears as its numeric value. For
    ''' example, account ACC1, symbol MSFT, country US, exchange NASDAQ and a symbol type whose
    ''' value is 1 give the key "ACC1-MSFT-US-NASDAQ-1". Because the text is not case-folded, "acc1"
    ''' and "ACC1" produce different keys.
    ''' </summary>
    Private Function Key(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As String

        Dim sBuiltKey As String = sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType

        Return sBuiltKey

    End Function

End Class
