Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' One order that a trade plan placed for a strategy order: the leg and step it belongs to, what
''' it traded (the main symbol, or oTradeOnSymbolX) and at what price, quantity and cost.
''' COrderStrategy.aoOrderTradePlan holds them in the order placed.
''' </summary>
<Guid(COrderTradePlan_GUID)>
Public Class COrderTradePlan
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    ''' <summary>
    ''' True when the order trades the main symbol (as the Orders block's plans, which name no
    ''' other symbol, do); otherwise oTradeOnSymbolX names what it trades.
    ''' </summary>
    Public bMainSymbol As Boolean = True
    Public oTradeOnSymbolX As CSymbolX
    Public nLegID As Short
    Public nStep As Integer
    Public dDate As Date
    Public nTBO As Integer
    Public nOrderType As IOrder.enuOrderType
    Public nOrderEvent As IOrder.enuOrderEvent
    ''' <summary>
    ''' Signed: buying is above 0 and selling below.
    ''' </summary>
    Public fQuantity As Single
    Public fPrice As Single
    Public dStopPrice As Double
    Public dLimitPrice As Double
    Public fUnderlyerPrice As Single
    Public sCondition As String
    Public fCommissions As Single
    Public fExchangeRate As Single
    Public dMargin As Double
    Public dPriceFactor As Double

    ''' <summary>
    ''' FromBinary reads the same fields in the same order. The condition text is stored as its
    ''' index in oConditionMgr's table (-1 for none or without a manager).
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oConditionMgr As CConditionManager)
        Dim nConditionIndex As Integer = -1

        If oConditionMgr IsNot Nothing Then
            oConditionMgr.SetCondition(sCondition)
            nConditionIndex = oConditionMgr.ConditionIndex
        End If

        oBin.Write(If(sSymbol, String.Empty))
        oBin.Write(If(sCountry, String.Empty))
        oBin.Write(If(sExchange, String.Empty))
        oBin.Write(CInt(nSymbolType))
        oBin.Write(bMainSymbol)
        CSymbolX.WriteBinary(oBin, oTradeOnSymbolX)
        oBin.Write(nLegID)
        oBin.Write(nStep)
        oBin.Write(dDate.ToOADate)
        oBin.Write(nTBO)
        oBin.Write(CInt(nOrderType))
        oBin.Write(CInt(nOrderEvent))
        oBin.Write(fQuantity)
        oBin.Write(fPrice)
        oBin.Write(dStopPrice)
        oBin.Write(dLimitPrice)
        oBin.Write(fUnderlyerPrice)
        oBin.Write(nConditionIndex)
        oBin.Write(fCommissions)
        oBin.Write(fExchangeRate)
        oBin.Write(dMargin)
        oBin.Write(dPriceFactor)
    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal oConditionMgr As CConditionManager)
        Dim nConditionIndex As Integer

        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
        bMainSymbol = oBin.ReadBoolean
        oTradeOnSymbolX = CSymbolX.ReadBinary(oBin)
        nLegID = oBin.ReadInt16
        nStep = oBin.ReadInt32
        dDate = Date.FromOADate(oBin.ReadDouble)
        nTBO = oBin.ReadInt32
        nOrderType = CType(oBin.ReadInt32, IOrder.enuOrderType)
        nOrderEvent = CType(oBin.ReadInt32, IOrder.enuOrderEvent)
        fQuantity = oBin.ReadSingle
        fPrice = oBin.ReadSingle
        dStopPrice = oBin.ReadDouble
        dLimitPrice = oBin.ReadDouble
        fUnderlyerPrice = oBin.ReadSingle
        nConditionIndex = oBin.ReadInt32
        fCommissions = oBin.ReadSingle
        fExchangeRate = oBin.ReadSingle
        dMargin = oBin.ReadDouble
        dPriceFactor = oBin.ReadDouble

        If nConditionIndex >= 0 AndAlso oConditionMgr IsNot Nothing Then
            sCondition = oConditionMgr.GetCondition(nConditionIndex)
        Else
            sCondition = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' The copy gets its own oTradeOnSymbolX.
    ''' </summary>
    Public Function Clone() As COrderTradePlan
        Dim oClone As COrderTradePlan = DirectCast(MemberwiseClone(), COrderTradePlan)
        If oTradeOnSymbolX IsNot Nothing Then oClone.oTradeOnSymbolX = oTradeOnSymbolX.Clone
        Return oClone
    End Function
End Class
