Option Strict On
Option Explicit On

Imports System.Threading
Imports CallaRo

''' <summary>
''' Shared error handling and connection services for the brokerage functions
'''</summary>
Public Module modBrokerageUtility

#Region "Constants, Enums and Types"
    ''' <summary>
    ''' Invalid error date
    ''' </summary>
    Friend Const INVALID_DATE As Date = #12:00:00 PM#

#End Region

#Region "Enums and Interface Types"
    ''' <summary>
    ''' Enumerate the trading interfaces that use the interface (for code sharing)
    ''' </summary>
    Public Enum enuTradeInterface
        ''' <summary>
        ''' Starts at 1, so a zero value matches no member; the rest follow as 2 to 5.
        ''' </summary>
        enuQuickTrade = 1
        enuTradeManager
        enuTradePlan
        enuTradeLog
        enuOptionFinder
        ' Other names (096's trading screens; the trade summary is the trade log)
        QuickTrade = enuQuickTrade
        QuickInterface = enuQuickTrade
        TradeManager = enuTradeManager
        TradeManagerInterface = enuTradeManager
        TradePlan = enuTradePlan
        TradePlanInterface = enuTradePlan
        TradeLog = enuTradeLog
        TradeSummaryInterface = enuTradeLog
        OptionFinder = enuOptionFinder
    End Enum

#End Region

#Region "Member variables"

    ''' <summary>
    ''' Starts at 0, so the first handle handed out is 1.
    ''' </summary>
    Private mnConnectionHandle As Integer 'an arbitrary integer identifier for CAPI connections
#End Region

    ''' <summary>
    ''' These wrappers pass their arguments through unchanged to modOTError.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

#Region "Brokerage Link Services"
    ''' <summary>
    ''' Return an arbitrary connection identifier
    ''' </summary>
    Friend Function GetConnectionHandle() As Integer
        ' Interlocked keeps concurrent increments from being lost; past 2147483647 the counter
        ' wraps to negative values.
        Return Interlocked.Increment(mnConnectionHandle)
    End Function
#End Region

End Module
