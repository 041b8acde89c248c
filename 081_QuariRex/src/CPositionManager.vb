Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports CallaRo

''' <summary>
''' Written for this project from its callers (CBrokerUtils, 079's database updates): one position
''' in an account's underlying symbol, holding its sub-positions (the underlying itself and the
''' options or other instruments on it), each keyed by symbol and symbol type.
''' Its binary form is the ID, account, symbol, country and exchange strings, the Int16 symbol type,
''' an Int32 count and each sub-position's own binary form, the layout 079's updates write.
''' </summary>
Public Class CPositionManager
    Inherits MarshalByRefObject
    Implements IPositionManager

    Private msID As String = ""
    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private msGrouping As String = ""

    Private mcolPositions As New Dictionary(Of String, IPosition)
    Private moPositionsLock As New ReaderWriterLockSlim

    Public Function CompareTo(oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oPositionMgr As IPositionManager
        Dim nResult As Integer

        If oObject Is Nothing OrElse Not (TypeOf oObject Is IPositionManager) Then Return -1
        oPositionMgr = CType(oObject, IPositionManager)

        nResult = oPositionMgr.ID.CompareTo(msID)
        If nResult <> 0 Then Return nResult
        nResult = oPositionMgr.AccountName.CompareTo(msAccountName)
        If nResult <> 0 Then Return nResult
        nResult = oPositionMgr.Symbol.CompareTo(msSymbol)
        If nResult <> 0 Then Return nResult
        nResult = oPositionMgr.SymbolType.CompareTo(mnSymbolType)
        If nResult <> 0 Then Return nResult
        Return oPositionMgr.NumPositions.CompareTo(NumPositions)
    End Function

    Private Sub ToBinary(oWriter As System.IO.BinaryWriter) Implements IPositionManager.ToBinary
        Dim oPositions As List(Of IPosition) = Positions

        CBinaryUtils.StringToBinary(msID, oWriter)
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        oWriter.Write(CShort(mnSymbolType))
        oWriter.Write(oPositions.Count)
        For Each oPosition As IPosition In oPositions
            oPosition.ToBinary(oWriter)
        Next
    End Sub

    Private Sub FromBinary(oReader As System.IO.BinaryReader) Implements IPositionManager.FromBinary
        Dim nNumPositions As Integer
        Dim oPosition As IPosition

        msID = CBinaryUtils.StringFromBinary(oReader)
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = CType(oReader.ReadInt16(), enuSymbolType)
        ClearPositions()
        nNumPositions = oReader.ReadInt32()
        For nIndex As Integer = 0 To nNumPositions - 1
            oPosition = New CPosition
            oPosition.FromBinary(oReader)
            AddPosition(oPosition)
        Next
    End Sub

    Private Function Clone() As IPositionManager Implements IPositionManager.Clone
        Dim oPositionMgr As IPositionManager = New CPositionManager

        oPositionMgr.CopyProperties(Me)
        Return oPositionMgr
    End Function

    ''' <summary>
    ''' The sub-positions are copied through their own Clone, so the two managers share none.
    ''' </summary>
    Private Sub CopyProperties(oSource As IPositionManager) Implements IPositionManager.CopyProperties
        msID = oSource.ID
        msAccountName = oSource.AccountName
        msSymbol = oSource.Symbol
        msCountry = oSource.Country
        msExchange = oSource.Exchange
        mnSymbolType = oSource.SymbolType
        msGrouping = oSource.Grouping
        ClearPositions()
        For Each oPosition As IPosition In oSource.Positions
            AddPosition(oPosition.Clone())
        Next
    End Sub

    Private Sub ClearPositions() Implements IPositionManager.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub RemovePosition(oPosition As IPosition) Implements IPositionManager.RemovePosition
        Dim sKey As String = Key(oPosition.Symbol, oPosition.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(sKey) Then mcolPositions.Remove(sKey)
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Function ContainsPosition(sSymbol As String, nSymbolType As enuSymbolType) As Boolean Implements IPositionManager.ContainsPosition
        moPositionsLock.EnterReadLock()
        Try
            Return mcolPositions.ContainsKey(Key(sSymbol, nSymbolType))
        Finally
            moPositionsLock.ExitReadLock()
        End Try
    End Function

    Private Function PositionsByType(nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionManager.PositionsByType
        Return (From oPosition In Positions Where oPosition.SymbolType = nSymbolType).ToList()
    End Function

    ''' <summary>
    ''' A sub-position whose symbol and type are already held is ignored, as in CPositionCollection.
    ''' </summary>
    Private Sub AddPosition(oPosition As IPosition) Implements IPositionManager.AddPosition
        Dim sKey As String = Key(oPosition.Symbol, oPosition.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If Not mcolPositions.ContainsKey(sKey) Then mcolPositions.Add(sKey, oPosition)
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Sub-positions that hold a quantity.
    ''' </summary>
    Private Function NumActive() As Integer Implements IPositionManager.NumActive
        Return (From oPosition In Positions Where oPosition.CloseableQuantity <> 0).Count()
    End Function

    ''' <summary>
    ''' Sub-positions with a quantity still waiting to be bought or sold.
    ''' </summary>
    Private Function NumPending() As Integer Implements IPositionManager.NumPending
        Return (From oPosition In Positions Where oPosition.PendingBuyQuantity <> 0 OrElse oPosition.PendingSellQuantity <> 0).Count()
    End Function

    ''' <summary>
    ''' The three values take each sub-position at its last price (an option contract at its unit);
    ''' short positions count as negative, and the whole as the sum of both sides' sizes.
    ''' </summary>
    Private Function AllPositionsValue(oOTUtility As IOTUtility, oDataManager As IDataManager) As Double Implements IPositionManager.AllPositionsValue
        Return LongPositionsValue(oOTUtility, oDataManager) - ShortPositionsValue(oOTUtility, oDataManager)
    End Function

    Private Function LongPositionsValue(oOTUtility As IOTUtility, oDataManager As IDataManager) As Double Implements IPositionManager.LongPositionsValue
        Return (From oPosition In Positions Where oPosition.AggregateQuantity > 0 Select PositionValue(oPosition)).Sum()
    End Function

    Private Function ShortPositionsValue(oOTUtility As IOTUtility, oDataManager As IDataManager) As Double Implements IPositionManager.ShortPositionsValue
        Return (From oPosition In Positions Where oPosition.AggregateQuantity < 0 Select PositionValue(oPosition)).Sum()
    End Function

    Private Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionManager.GetSymbols
        Dim nNumSymbols As Integer

        For Each oPosition As IPosition In Positions
            ReDim Preserve asSymbols(0 To nNumSymbols)
            ReDim Preserve anSymbolTypes(0 To nNumSymbols)
            asSymbols(nNumSymbols) = oPosition.Symbol
            anSymbolTypes(nNumSymbols) = oPosition.SymbolType
            nNumSymbols += 1
        Next
        Return nNumSymbols
    End Function

    Private Property ID As String Implements IPositionManager.ID
        Get
            Return msID
        End Get
        Set(value As String)
            msID = value
        End Set
    End Property

    Private Property AccountName As String Implements IPositionManager.AccountName
        Get
            Return msAccountName
        End Get
        Set(value As String)
            msAccountName = value
        End Set
    End Property

    Private Property Symbol As String Implements IPositionManager.Symbol
        Get
            Return msSymbol
        End Get
        Set(value As String)
            msSymbol = value
        End Set
    End Property

    Private Property Country As String Implements IPositionManager.Country
        Get
            Return msCountry
        End Get
        Set(value As String)
            msCountry = value
        End Set
    End Property

    Private Property Exchange As String Implements IPositionManager.Exchange
        Get
            Return msExchange
        End Get
        Set(value As String)
            msExchange = value
        End Set
    End Property

    Private Property SymbolType As enuSymbolType Implements IPositionManager.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property

    Private Property Grouping As String Implements IPositionManager.Grouping
        Get
            Return msGrouping
        End Get
        Set(value As String)
            msGrouping = value
        End Set
    End Property

    ''' <summary>
    ''' The setter only replaces a sub-position already held under that symbol and type.
    ''' </summary>
    Private Property Position(sSymbol As String, nSymbolType As enuSymbolType) As IPosition Implements IPositionManager.Position
        Get
            Dim oPosition As IPosition = Nothing

            moPositionsLock.EnterReadLock()
            Try
                mcolPositions.TryGetValue(Key(sSymbol, nSymbolType), oPosition)
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Return oPosition
        End Get
        Set(value As IPosition)
            Dim sKey As String = Key(sSymbol, nSymbolType)

            moPositionsLock.EnterWriteLock()
            Try
                If mcolPositions.ContainsKey(sKey) Then mcolPositions(sKey) = value
            Finally
                moPositionsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' A copy taken under the lock, so callers may remove sub-positions while they walk it.
    ''' </summary>
    Private ReadOnly Property Positions As List(Of IPosition) Implements IPositionManager.Positions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return New List(Of IPosition)(mcolPositions.Values)
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    Private ReadOnly Property PositionsShortFirst As List(Of IPosition) Implements IPositionManager.PositionsShortFirst
        Get
            Return (From oPosition In Positions Order By If(oPosition.AggregateQuantity < 0, 0, 1)).ToList()
        End Get
    End Property

    Private ReadOnly Property NumPositions As Integer Implements IPositionManager.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return mcolPositions.Count
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    Private ReadOnly Property NumPositionsByType(nSymbolType As enuSymbolType) As Integer Implements IPositionManager.NumPositionsByType
        Get
            Return PositionsByType(nSymbolType).Count
        End Get
    End Property

    Private Shared Function PositionValue(oPosition As IPosition) As Double
        If oPosition.OptionContract IsNot Nothing Then
            Return oPosition.LastPrice * oPosition.AggregateQuantity * oPosition.OptionContract.Unit
        End If
        Return oPosition.LastPrice * oPosition.AggregateQuantity
    End Function

    Private Shared Function Key(sSymbol As String, nSymbolType As enuSymbolType) As String
        Return sSymbol & "-" & CInt(nSymbolType).ToString
    End Function

End Class
