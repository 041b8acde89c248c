' Declares the COM-visible contracts for open positions. IPositionManager groups IPosition entries
' under one ID, account and symbol. IPositionCollection holds managers, reachable by ID or by
' account, symbol, country, exchange and symbol type. IPosition carries one position's figures and
' its list of transactions, and IPositionDatabase records auto-trade position entries. Managers
' and positions inherit IComparable so implementations can be ordered, and both declare ToBinary
' and FromBinary for streaming through BinaryWriter and BinaryReader.
Imports System.Runtime.InteropServices

''' <summary>
''' The position information, essentially a position affecting a margin account.
''' </summary>
<Guid("D369F643-29A3-4949-9262-359A7124CD89")> _
Public Interface IPositionManager
    Inherits IComparable

    ''' <summary>
    ''' BinaryReader reads raw values with no field markers, so FromBinary must read exactly the
    ''' fields, types and order that ToBinary wrote, or every later value in the stream is misread.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Clone yields a new manager, while CopyProperties fills an existing instance from a source.
    ''' </summary>
    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Inside a manager, a sub-position is found by symbol plus symbol type, the same pair the
    ''' indexed Position property takes.
    ''' </summary>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    Sub AddPosition(ByVal oPosition As IPosition)

    Function NumActive() As Integer
    Function NumPending() As Integer

    ''' <summary>
    ''' All three value functions take the utility and the data manager as arguments on each call,
    ''' so callers must supply both every time.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double

    ''' <summary>
    ''' Fills two parallel ByRef arrays, symbol and symbol type, and returns an Integer.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property ID() As String

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property Grouping() As String

    Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ReadOnly Property Positions() As List(Of IPosition)

    ReadOnly Property PositionsShortFirst() As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface

''' <summary>
''' A collection of positions sorted by ID.
''' </summary>
<Guid("5BBE3FDB-9617-46EB-BBF4-D3899748D5DC")> _
Public Interface IPositionCollection

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' A manager can be addressed either by the five-part key of account, symbol, country, exchange
    ''' and symbol type or by its string ID.
    ''' </summary>
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, _
                              ByVal sCountry As String, ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer

    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, _
                        ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property Position(ByVal sAccountName As String, ByVal sSymbol As String, _
                        ByVal sCountry As String, ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As IPositionManager

    Property Position(ByVal sID As String) As IPositionManager

    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

''' <summary>
''' The individual positions information stored in the database in position or position history.
''' </summary>
<Guid("43F8BC48-EB6E-4F43-B3D5-2AC8438C2076")> _
Public Interface IPosition
    Inherits IComparable

    ''' <summary>
    ''' Carries its own Guid so the structure can cross to COM clients, and Transaction and
    ''' Transactions expose it directly.
    ''' </summary>
    <Guid("C358137F-F106-4081-B1AE-343BCB0E900D")> _
    Structure TypePositionTransaction
        ''' <summary>
        ''' MarshalAs BStr makes the order number marshal as a COM BSTR string.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> _
        Dim sOrderNumber As String
        Dim dTransDate As Date
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim fQuantity As Single
        Dim dPrice As Double
        Dim dCommission As Double
        Dim dFees As Double
        Dim dAmount As Double
        Dim bMultiLeg As Boolean
    End Structure

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' Watch the parameter order here: bMultiLeg comes before quantity, and fees sit between
    ''' commission and amount.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, _
                       ByVal nOrderAction As IOrder.enuOrderAction, _
                       ByVal nOrderType As IOrder.enuOrderType, _
                       ByVal bMultiLeg As Boolean, _
                       ByVal fQuantity As Single, ByVal dPrice As Double, _
                       ByVal dCommission As Double, ByVal dFees As Double, _
                       ByVal dAmount As Double)
    ''' <summary>
    ''' Takes no fees or multi-leg parameter, unlike AddTransaction; the remaining values follow the
    ''' same order as there, minus those two.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, _
                        ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
                        ByVal nOrderType As IOrder.enuOrderType, _
                        ByVal fQuantity As Single, ByVal dPrice As Double, _
                        ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property UnderlyerSymbol() As String

    Property UnderlyerCountry() As String

    Property UnderlyerExchange() As String

    Property UnderlyerSymbolType() As enuSymbolType

    Property ManagerID() As String

    Property OptionContract() As IOption

    Property PriceFactor() As Double

    Property Margin() As Double

    Property Advisor() As Integer

    Property Memo() As String

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double

    Property BarEntryDate() As Date
    Property BarExitDate() As Date

    Property LastPrice() As Double
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single
    Property BarsInTrade() As Integer
    Property CurrentPL() As Double
    Property CurrentPLPercent() As Double
    Property Investment() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' TypePositionTransaction is a structure, so this returns a copy, and changing the copy's
    ''' fields does not change the transaction held by the position.
    ''' </summary>
    ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

End Interface

''' <summary>
''' Provides the interface to the database operations that specifically affect positions.
''' </summary>
<Guid("F8AE4D87-E3ED-4531-B42A-BFE86F494D82")> _
Public Interface IPositionDatabase

    ''' <summary>
    ''' The quantity is passed as an Integer count while the percentage is a Single, and the status
    ''' code and details are passed as separate strings.
    ''' </summary>
    Sub AddAutoTradePositionATM(ByVal sProfile As String, ByVal sMethod As String, _
                                ByVal sBroker As String, _
                                ByVal sAccount As String, _
                                ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal dATMDate As Date, _
                                ByVal nQuantity As Integer, ByVal fQuantityPerc As Single, _
                                ByVal sStatusCode As String, _
                                ByVal sStatusDetails As String)

End Interface
