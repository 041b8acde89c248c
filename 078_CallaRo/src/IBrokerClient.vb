' Declares the COM-visible contract for one broker connection. It covers connecting, placing,
' replacing and cancelling orders, closing positions, managing accounts, and letting listeners
' subscribe to broker, account, order, notification and position events. Of the 24 functions that
' return Boolean, 19 also hand back a message through a ByRef sError, so a caller tests the result
' and then reads sError for the reason. Each Advise method returns a string handle through its
' ByRef argument, and that handle is the key to pass to the matching Unadvise. The interface
' inherits IDisposable, so whoever creates a client is responsible for disposing it.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

''' <summary>
''' The fixed Guid keeps the COM interface identity stable, so COM clients bound to it keep working
''' as long as it stays unchanged.
''' </summary>
<Guid("AE934F81-2FA0-4308-AAE8-97FA8AF53B97")> _
Public Interface IBrokerClient
  Inherits IDisposable

  ''' <summary>
  ''' Besides the Boolean result, two values come back by reference: an unrecoverable-error flag and
  ''' an error message. Every other argument is an input, including an Integer timeout and a Single
  ''' leverage cap, and many of them share names with the read-only properties at the end of the
  ''' interface.
  ''' </summary>
  Function Connect(ByVal sUserID As String, _
                   ByVal sPassword As String, _
                   ByVal sBrokerName As String, _
                   ByVal sHost As String, _
                   ByVal nPort As Integer, _
                   ByVal nClientID As Integer, _
                   ByVal sToken As String, _
                   ByVal sTokenSecret As String, _
                   ByVal nTimeout As Integer, _
                   ByVal fMaxLeverage As Single, _
                   ByVal sForexSpotCode As String, _
                   ByVal sForexContributor As String, _
                   ByVal sPrimaryExchange As String, _
                   ByVal sDefaultCurrency As String, _
                   ByRef bUnrecoverableError As Boolean, _
                   ByRef sError As String) As Boolean

  ''' <summary>
  ''' Disconnect reports only a Boolean and returns no message, unlike Connect.
  ''' </summary>
  Function Disconnect() As Boolean
  Sub ShowAccountInfo()
  Sub ShowPositionInfo()
  Sub ShowOrderInfo()
  Function EditSettings() As Boolean
  Function OrderSupport() As IOrderSupport

  ''' <summary>
  ''' This call has no sError; its outputs are an order token string and the list of trade plan
  ''' orders to submit. Because the list is passed ByRef, the implementation may assign a new list,
  ''' so read the caller's variable after the call rather than a reference captured before it.
  ''' </summary>
  Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, _
                      ByRef sOrderToken As String, _
                      ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
  ''' <summary>
  ''' Replace and cancel identify the order by its order number string, not by the token returned
  ''' from PlaceOrder.
  ''' </summary>
  Function ReplaceOrder(ByVal sOrderNumber As String, _
                        ByVal oOrderDetails As CTypePlaceOrderDetails, _
                        ByRef sError As String) As Boolean
  Function CancelOrder(ByVal sOrderNumber As String, _
                       ByRef sError As String) As Boolean
  ''' <summary>
  ''' These two overloads differ only in arity: this one narrows the match by exchange and symbol
  ''' type, and the next one filters by account, symbol and country alone.
  ''' </summary>
  Function CancelOrders(ByVal sAccountName As String, _
                        ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByRef sError As String) As Boolean
  Function CancelOrders(ByVal sAccountName As String, _
                        ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByRef sError As String) As Boolean
  ''' <summary>
  ''' Takes the same five-part filter as the first CancelOrders overload, but applies it per
  ''' underlyer.
  ''' </summary>
  Function CancelOrdersByUnderlyer(ByVal sAccountName As String, _
                                   ByVal sSymbol As String, _
                                   ByVal sCountry As String, _
                                   ByVal sExchange As String, _
                                   ByVal nSymbolType As enuSymbolType, _
                                   ByRef sError As String) As Boolean
  Function CancelAllOrdersInAccount(ByVal sAccountName As String, _
                                    ByRef sError As String) As Boolean
  ''' <summary>
  ''' The Boolean bIgnoreCancelFailure is an input to the close. The caller reads the outcome from
  ''' the result and from sError.
  ''' </summary>
  Function CloseEntirePosition(ByVal sAccountName As String, _
                               ByVal sUnderlyer As String, _
                               ByVal sCountry As String, _
                               ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, _
                               ByVal bIgnoreCancelFailure As Boolean, _
                               ByRef sError As String) As Boolean
  ''' <summary>
  ''' Works on one IPosition object instead of a symbol filter.
  ''' </summary>
  Function CloseSubPosition(ByVal oSubPosition As IPosition, _
                            ByRef sError As String) As Boolean
  Function CloseAllPositionsInAccount(ByVal sAccountName As String, _
                                      ByRef sError As String) As Boolean
  Function CloseLongPositionsInAccount(ByVal sAccountName As String, _
                                       ByRef sError As String) As Boolean
  Function CloseShortPositionsInAccount(ByVal sAccountName As String, _
                                        ByRef sError As String) As Boolean
  Function CloseAllPositions(ByRef sError As String) As Boolean
  ''' <summary>
  ''' oCommissions is ByRef, so the implementation can replace the caller's ICommissions reference.
  ''' dCash and dMargin are Doubles, and dDate is a Date.
  ''' </summary>
  Function AddAccount(ByVal sAccountName As String, _
                      ByVal sAccountNumber As String, _
                      ByVal dCash As Double, _
                      ByRef oCommissions As ICommissions, _
                      ByVal dMargin As Double, _
                      ByVal bDefaultAccount As Boolean, _
                      ByVal dDate As Date, _
                      ByRef sError As String) As Boolean
  Function ResetAccount(ByVal sAccountName As String, _
                        ByRef sError As String) As Boolean
  Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
  Function DeleteAccount(ByVal sAccountName As String, _
                         ByRef sError As String) As Boolean
  Function DeleteAllAccounts(ByRef sError As String) As Boolean
  Sub CloseManagers()

  ''' <summary>
  ''' Each event family below follows the same pairing: Advise takes the notify object and fills
  ''' sHandle, and Unadvise takes that same handle back.
  ''' </summary>
  Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, _
                         ByRef sHandle As String)
  Sub UnadviseBrokerEvents(ByVal sHandle As String)

  Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, _
                          ByRef sHandle As String)
  Sub UnadviseAccountEvents(ByVal sHandle As String)

  Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, _
                        ByRef sHandle As String)
  Sub UnadviseOrderEvents(ByVal sHandle As String)

  Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, _
                                    ByRef sHandle As String)
  Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

  Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, _
                           ByRef sHandle As String)
  Sub UnadvisePositionEvents(ByVal sHandle As String)

  Sub ImportPortfolio(ByVal sDBPath As String)
  Sub ShowNotifications()
  Function SupportedMode(ByVal nMode As enuMode) As Boolean

  ''' <summary>
  ''' Open notifications are added one IOrderNotification at a time but cleared by the five-part
  ''' symbol key.
  ''' </summary>
  Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
  Sub ClearOpenNotifications(ByVal sAccountName As String, _
                             ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType)
  Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, _
                             ByRef sError As String) As Boolean

  ''' <summary>
  ''' Two portfolio passes, both keyed by timeframe: one for a single symbol and one for the entire
  ''' portfolio.
  ''' </summary>
  Sub ProcessSymbolPortfolio(ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType, _
                             ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short)
  Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short)
  ''' <summary>
  ''' Checks one symbol and timeframe, returning a Boolean and putting the explanation in sError.
  ''' </summary>
  Function SafeToClosePosition(ByVal sSymbol As String, _
                               ByVal sCountry As String, _
                               ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, _
                               ByVal nPeriodicity As enuPeriodicity, _
                               ByVal nCompression As Short, _
                               ByRef sError As String) As Boolean
  ''' <summary>
  ''' Maps the application's four-part symbol key to the string this broker uses.
  ''' </summary>
  Function GetBrokerSymbol(ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType) As String
  Sub UpdateEquityCurve(ByVal sAccountName As String)

  ''' <summary>
  ''' The remaining members are read-only, so connection settings can be read back here but can
  ''' change only through Connect or EditSettings.
  ''' </summary>
  ReadOnly Property Name() As String
  ReadOnly Property Broker() As String
  ReadOnly Property PaperBased() As Boolean
  ReadOnly Property AllowMultiLegOrders() As Boolean
  ReadOnly Property AllowNaked() As Boolean
  ReadOnly Property Connected() As Boolean
  ReadOnly Property DefaultAccount() As IAccount
  ReadOnly Property AccountCollection() As IAccountCollection
  ReadOnly Property OpenConfirmationCollection() As IOrderCollection
  ReadOnly Property OpenOrderCollection() As IOrderCollection
  ReadOnly Property HistConfirmationCollection() As IOrderCollection
  ReadOnly Property HistOrderCollection() As IOrderCollection
  ReadOnly Property OpenPositionCollection() As IPositionCollection
  ReadOnly Property HistPositionCollection() As IPositionHistCollection
  ReadOnly Property TradePlanManager() As ITradePlanManager
  ReadOnly Property Country() As String
  ReadOnly Property UserID() As String
  ReadOnly Property Password() As String
  ReadOnly Property Timeout() As Integer
  ReadOnly Property Host() As String
  ReadOnly Property Port() As Integer
  ReadOnly Property ClientID() As Integer
  ReadOnly Property UsesSeperateHost() As Boolean
  ReadOnly Property UsesForexTranslation() As Boolean
  ReadOnly Property MaxLeverage() As Single
  ReadOnly Property ForexSpotCode() As String
  ReadOnly Property ForexContributor() As String

End Interface
