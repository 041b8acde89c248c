' Declares COM-identified enums for bar positions, box styles, bad-tick filters, account values,
' analyzed strategies, basket types, broker history and broker services. Several enums add alias
' names that reuse an existing value. Several also start at 1 instead of 0, so the zero default of
' a new variable matches a named member only where the enum defines 0.
Imports System.Runtime.InteropServices

'==============================================================================
' File:   ULTRADATALib.bas
' Module: ULTRADATA
' This module contains all the enumerated types used by OrionTools.
'==============================================================================
<Guid("7DE06A42-6F00-4C01-BCC7-E1CA438AB4D4")>
Public Enum enuBarPos
    enuBarPosLeft   '0
    enuBarPosMiddle '1
    enuBarPosRight  '2
    ''' <summary>
    ''' The aliases add no values: bpLeft, ClosePlusHalfGap, LeftEdge, OPEN and yValue are 0, Center
    ''' and OpenPlusHalfGap are 1, and bpRight and CLOSE are 2.
    ''' </summary>
    bpLeft = enuBarPosLeft
    bpRight = enuBarPosRight
    Center = enuBarPosMiddle
    CLOSE = enuBarPosRight
    ClosePlusHalfGap = enuBarPosLeft
    LeftEdge = enuBarPosLeft
    OPEN = enuBarPosLeft
    OpenPlusHalfGap = enuBarPosMiddle
    yValue = enuBarPosLeft
End Enum

<Guid("BB7A84C6-5F0F-45E3-9863-272A73D1B942")>
Public Enum enuBoxStyle
     enuBoxStyleNone
     enuBoxStyleSimple
     enuBoxStyleX
     enuBoxStyleBoth
     ''' <summary>
     ''' enuSolid and Highlighted equal enuBoxStyleSimple (1), and NoBox equals enuBoxStyleNone (0).
     ''' </summary>
     enuSolid = enuBoxStyleSimple
     Highlighted = enuBoxStyleSimple
     NoBox = enuBoxStyleNone
 End Enum
 
 <Guid("E6A283F2-D0BB-4DE4-9CD3-CB6E8C96AB60")>
 Public Enum enuBadTicksFilter
     ''' <summary>
     ''' Numbering starts at 1, so a zero-initialized variable of this type holds none of the four
     ''' names.
     ''' </summary>
     enuNone = 1
     enuDefault = 2
     enuVT7 = 3
     enuOT2008 = 4
 End Enum

 
#Region "ULTRADATA Enums"
 
' Alphabetical listing of Enum values in ULTRADATA:
' ------------------------------------------------
'   enuAITrain
'   enuAccountValues
'   enuAllocationMode
'   enuAnalyzedStrategies
'   enuBadTicksFilter
'   enuBarPos
'   enuBasketType
'   enuBoxStyle
'   enuBrokerHistory
'   enuBrokerService
'   enuCalculationMethod
'   enuCalculationType
'   enuChartColorScheme
'   enuChartField
'   enuChartSpeed
'   enuChartType
'   enuCommandId
'   enuCommissionReference

 <Guid("87B8C98B-5EA7-446C-9846-142B9A16FB4E")>
 Public Enum enuAccountValues
     ''' <summary>
     ''' Explicit values 1 to 19 follow declaration order; no member is 0.
     ''' </summary>
     enuAccountValuesCashBalance = 1
     enuAccountValuesAccountValue = 2
     enuAccountValuesStockValue = 3
     enuAccountValuesAvailableCash = 4
     enuAccountValuesAvailableCashwoOpenOrders = 5
     enuAccountValuesAvailableCashForWithDrawal = 6
     enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7
     enuAccountValuesStockBuyingPower = 8
     enuAccountValuesStockBuyingPowerwoOpenOrders = 9
     enuAccountValuesStockDayTradingBuyingPower = 10
     enuAccountValuesOptionBuyingPower = 11
     enuAccountValuesOptionValue = 12
     enuAccountValuesMarginableEquity = 13
     enuAccountValuesEquityWithLoan = 14
     enuAccountValuesInitMarginReq = 15
     enuAccountValuesUnalteredInitMarginReq = 16
     enuAccountValuesMaintMarginReq = 17
     enuAccountValuesUnalteredMaintMarginReq = 18
     enuAccountValuesNetLiquidation = 19
 End Enum

 <Guid("FB469BE4-78B0-447B-AEC6-438AEC76D822")>
 Public Enum enuAnalyzedStrategies
     enuNone = 0
     enuAll = 1
     enuSpecified = 2
     ''' <summary>
     ''' acAllUsing is a distinct value, 3. acAll aliases 1, and acSelected, anaCustomStrategies and
     ''' Enabled alias 2.
     ''' </summary>
     acAllUsing = 3
     acAll = enuAll
     acSelected = enuSpecified
     anaCustomStrategies = enuSpecified
     Enabled = enuSpecified
 End Enum

 <Guid("FD07AC93-53C6-4707-A6AF-4304D638A4F7")>
 Public Enum enuBasketType
     ''' <summary>
     ''' Starts at 1, like the account-value and broker-history enums, so 0 matches no member.
     ''' </summary>
     enuBasketTypeEquallyWeighted = 1
     enuBasketTypeIndividual = 2
 End Enum

 <Guid("D192DA67-64BE-4FB5-A786-6C8C67CE2DD9")>
 Public Enum enuBrokerHistory
     enuBrokerHistoryBought = 1
     enuBrokerHistorySold = 2
     enuBrokerHistoryCashDividend = 3
     enuBrokerHistoryCredit = 4
     enuBrokerHistoryMargin = 5
     enuBrokerHistoryOrderFlowRebate = 6
     enuBrokerHistoryOther = 7
 End Enum

 <Guid("F339C75F-751A-4DBA-A16B-A7FBD6141768")>
 Public Enum enuBrokerService
     ''' <summary>
     ''' Unlike its neighbours, this enum starts at 0, so the default value is
     ''' enuBrokerServiceOrder.
     ''' </summary>
     enuBrokerServiceOrder = 0
     enuBrokerServicePrices = 1
     enuBrokerServiceAll = 2
 End Enum

#End Region ' ULTRADATA Enums
