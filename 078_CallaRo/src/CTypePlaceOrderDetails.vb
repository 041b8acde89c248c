Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' What a broker order is placed with (IBrokerClient.PlaceOrder): the symbol, account and period,
''' action, type, time in force and route, the price levels, and for a multi-leg order one element
''' per leg in each of the parallel multi-leg arrays (nNumLegs of them used).
''' </summary>
<Guid(TypePlaceOrderDetails_GUID)>
Public Class CTypePlaceOrderDetails
    Public sSymbol As String
    Public sAccountName As String
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public OptionContract As IOption

    Public nOrderAction As IOrder.enuOrderAction
    Public nOrderType As IOrder.enuOrderType
    Public nOrderTIF As IOrder.enuTimeInForce
    Public sOrderRoute As String
    Public fQuantity As Single

    Public dLastPrice As Double
    Public dStopPrice As Double
    Public dLimitPrice As Double
    Public dTrailOffset As Double

    Public bMultiLeg As Boolean
    Public nNumLegs As Integer
    Public asMultiLegSymbols() As String
    Public anMutliLegSymbolTypes() As enuSymbolType
    Public anMultiLegOrderActions() As IOrder.enuOrderAction
    Public afMultiLegQuantities() As Single
    Public adMultiLegLastPrices() As Double
    Public aoMultiLegOptionContracts() As IOption
End Class
