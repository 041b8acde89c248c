' Declares a game trading session. It starts at a date with starting capital, a default quantity
' and an auto-execution flag, then takes deposits, reports account values, shows results and info
' views, and ends. The session's IBrokerClient is exposed through Client, and the interface
' inherits IDisposable.
Imports System.Runtime.InteropServices

<Guid("F4260F96-7DB6-4538-8355-A6C0F7DCBD4A")> _
Public Interface IGameControl
  Inherits IDisposable

  ''' <summary>
  ''' The quantity and auto-execution values given here match the DefaultQuantity and
  ''' AutoTPExecution properties, which can also be changed later.
  ''' </summary>
  Sub StartGameSession(ByVal dGameDate As Date, _
                       ByVal dStartingCapital As Double, _
                       ByVal fQuantity As Single, _
                       ByVal bAutoTPExecution As Boolean)

  Sub EndGameSession()
  Sub MakeDeposit(ByVal dDeposit As Double)
  ''' <summary>
  ''' Passes back five Doubles by reference: cash, longs, shorts, margin and equity.
  ''' </summary>
  Sub GetAccountValues(ByRef dCash As Double, _
                       ByRef dLongs As Double, _
                       ByRef dShorts As Double, _
                       ByRef dMargin As Double, _
                       ByRef dEquity As Double)
  ''' <summary>
  ''' End results are shown for one symbol, named by the four-part key.
  ''' </summary>
  Sub ShowEndResults(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType)
  Sub ShowAccountInfo()
  Sub ShowPositionInfo()
  Sub ShowOrderInfo()
  Sub ShowNotifications()

  Property AutoTPExecution() As Boolean
  Property DefaultQuantity() As Single
  ReadOnly Property GameModeAccountName() As String
  ReadOnly Property Client() As IBrokerClient

End Interface
