Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports CallaRo

''' <summary>
''' Written for this project from its callers (CBrokerUtils.InitHistPositions and AddHistPosition,
''' CPositionDatabase.LoadHistPositions, the brokers' HistPositionCollection): the closed positions,
''' each a position manager kept under its ID, as CPositionCollection keeps the open ones.
''' </summary>
Public Class CPositionHistCollection
    Inherits MarshalByRefObject
    Implements IPositionHistCollection

    Private mcolPositions As New Dictionary(Of String, IPositionManager)(StringComparer.OrdinalIgnoreCase)
    Private moPositionsLock As New ReaderWriterLockSlim

    Private Sub ClearPositions() Implements IPositionHistCollection.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub RemovePosition(oPosition As IPositionManager) Implements IPositionHistCollection.RemovePosition
        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(oPosition.ID) Then mcolPositions.Remove(oPosition.ID)
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Function ContainsPosition(sID As String) As Boolean Implements IPositionHistCollection.ContainsPosition
        moPositionsLock.EnterReadLock()
        Try
            Return mcolPositions.ContainsKey(sID)
        Finally
            moPositionsLock.ExitReadLock()
        End Try
    End Function

    Private Function PositionsByAccount(sAccountName As String) As List(Of IPositionManager) Implements IPositionHistCollection.PositionsByAccount
        Return (From oPositionMgr In Positions Where StrComp(oPositionMgr.AccountName, sAccountName, vbTextCompare) = 0).ToList()
    End Function

    ''' <summary>
    ''' A position whose ID is already held is ignored.
    ''' </summary>
    Private Sub AddPosition(oPosition As IPositionManager) Implements IPositionHistCollection.AddPosition
        moPositionsLock.EnterWriteLock()
        Try
            If Not mcolPositions.ContainsKey(oPosition.ID) Then mcolPositions.Add(oPosition.ID, oPosition)
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Function GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionHistCollection.GetSymbols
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
            nNumSymbols += 1
        Next
        Return nNumSymbols
    End Function

    ''' <summary>
    ''' The setter only replaces a position already held under that ID.
    ''' </summary>
    Private Property Position(sID As String) As IPositionManager Implements IPositionHistCollection.Position
        Get
            Dim oPositionMgr As IPositionManager = Nothing

            moPositionsLock.EnterReadLock()
            Try
                mcolPositions.TryGetValue(sID, oPositionMgr)
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Return oPositionMgr
        End Get
        Set(value As IPositionManager)
            moPositionsLock.EnterWriteLock()
            Try
                If mcolPositions.ContainsKey(sID) Then mcolPositions(sID) = value
            Finally
                moPositionsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    Private ReadOnly Property Positions As List(Of IPositionManager) Implements IPositionHistCollection.Positions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return New List(Of IPositionManager)(mcolPositions.Values)
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    Private ReadOnly Property SubPositions As List(Of IPosition) Implements IPositionHistCollection.SubPositions
        Get
            Return Positions.SelectMany(Function(oPositionMgr) oPositionMgr.Positions).ToList()
        End Get
    End Property

    Private ReadOnly Property SubPositionsVB6 As IPosition() Implements IPositionHistCollection.SubPositionsVB6
        Get
            Return SubPositions.ToArray()
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccount(sAccountName As String) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).SelectMany(Function(oPositionMgr) oPositionMgr.Positions).ToList()
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccountVB6(sAccountName As String) As IPosition() Implements IPositionHistCollection.SubPositionsByAccountVB6
        Get
            Return SubPositionsByAccount(sAccountName).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' The account's closed sub-positions whose underlyer is the given symbol.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Return (From oPosition In SubPositionsByAccount(sAccountName)
                    Where StrComp(oPosition.UnderlyerSymbol, sSymbol, vbTextCompare) = 0 AndAlso StrComp(oPosition.UnderlyerCountry, sCountry, vbTextCompare) = 0 AndAlso
                          StrComp(oPosition.UnderlyerExchange, sExchange, vbTextCompare) = 0 AndAlso oPosition.UnderlyerSymbolType = nSymbolType).ToList()
        End Get
    End Property

    ''' <summary>
    ''' As above, those that were closed on or after dStartDate.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, dStartDate As Date) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Return (From oPosition In SubPositionsByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) Where oPosition.ExitDate >= dStartDate).ToList()
        End Get
    End Property

    Private ReadOnly Property NumPositions As Integer Implements IPositionHistCollection.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return mcolPositions.Count
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    Private ReadOnly Property NumPositionsByAccount(sAccountName As String) As Integer Implements IPositionHistCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

End Class
