Imports System.Runtime.InteropServices

Namespace OrionTools
Namespace Enumerations

#Region "MISCELANEOUS STRUCTURES"
    ''' <summary>
    ''' Nothing limits nHours or nMinutes to clock ranges.
    ''' </summary>
    <Guid("80887EAB-03A1-4D64-9992-5FF1A03DE668")>
    Public Structure TypeIntraDayTime
        Public nHours As Integer
        Public nMinutes As Integer
    End Structure
#End Region ' MISCELANEOUS STRUCTURES

#Region "Shared Enumerations"

#Region "TIMING ENUMERATIONS"

    <Guid("C12CDF1D-D65F-409B-B2A5-232221EAB380")>
    Public Enum enuNRule
        ''' <summary>
        ''' enuNRuleNone is 0 and enuBoth 3.
        ''' </summary>
        enuNRuleNone
        enuSequenceBuy
        enuSequenceSell
        enuBoth
    End Enum

    <Guid("DBD74708-EA5B-4FAD-8CC0-51B05C90B4FB")>
    Public Enum enuTradeERRule
        enuTradeER
        enuDistToTrdLoss
        enuTradeLossST
    End Enum

    <Guid("46400B55-6C12-48FB-895F-87BF06C74156")>
    Public Enum enuEntryRule
        ''' <summary>
        ''' The value is one below the digit in the name: enu1CBTR is 0 and enu4CBTR is 3.
        ''' </summary>
        enu1CBTR
        enu2CBTR
        enu3CBTR
        enu4CBTR
    End Enum

    <Guid("B09BFE7D-A745-4D8E-AA4B-91B454A05FC6")>
    Public Enum enuNuggetBasis
        ''' <summary>
        ''' This enuTrade is 0, while enuCommissionReference.enuTrade is 2, so qualify the enum
        ''' name.
        ''' </summary>
        enuTrade
        enuSignal
    End Enum

#End Region ' TIMING ENUMERATIONS

#End Region ' Shared Enumerations

    '   OrionTools
    '   enuSessionTimeFilter applies to Strategy Designer
    '    Value         Name                  Description
    '        0     enuESN              No session filtering
    '        1     enuFSN              First Session only
    '        2     enuLSN              Last session only

    '   OrionTools
    '   enuTimeFilter applies to Strategy Designer

    '  Value       Name            Description
    '      0     enuAT           At a fixed time of day
    '      1     enuAfterAt      At or after specified time
    '      2     enuBeforeAt     At or before specified time
    '      3     enuNoTimeFilter No time of day filtering

    '   OrionTools
    '   enuExpirationMode applies to Strategy Designer (order cancellation
    '        feature) and Strategy Manager
    '  Value          Name                 Description
    '       0     enuNeverExpire          Order will never
    '                                     expire.
    '       1     enuOneBarExpire         Expires after one bar

End Namespace

End Namespace
