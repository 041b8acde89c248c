' Declares the COM-visible contract for a collection of historical position managers, each
' addressed by a string ID. Queries can filter by account name. The SubPositions members reach
' down to the IPosition objects, the element type that IPositionManager exposes through its own
' Positions list. Each VB6-suffixed property returns a plain array instead of a generic List.
Imports System.Runtime.InteropServices

''' <summary>
''' A collection of historical positions sorted by ID.
''' </summary>
<Guid("FD6BABDF-3B9C-4363-B9B0-B77F48144950")> _
Public Interface IPositionHistCollection
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

    Sub AddPosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' Four parallel ByRef arrays describe each symbol by symbol, country, exchange and type,
    ''' restricted to the given account name, with an Integer result.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, ByRef asCountries() As String, _
                        ByRef asExchanges() As String, _
                        ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, _
                                              ByVal sSymbol As String, ByVal sCountry As String, _
                                              ByVal sExchange As String, _
                                              ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    ''' <summary>
    ''' Overload of the preceding property with an added start date; both identify the underlyer by
    ''' account, symbol, country, exchange and symbol type.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, _
                                              ByVal sSymbol As String, ByVal sCountry As String, _
                                              ByVal sExchange As String, _
                                              ByVal nSymbolType As enuSymbolType, _
                                              ByVal dStartDate As Date) As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface
