Option Strict Off
Option Explicit On

''' <summary>
''' The Commitments of Traders reports of one commodity, one record per report in rising date
''' order, as the data profile hands them out (COTDPBase.COTCmdtyData). Long and short positions
''' are given per trader group: commercial, non-commercial and unreportable. Only the description
''' is bound to IOTCOTCommodityData.
''' </summary>
Public MustInherit Class CCOTCommodityDataBase
    Implements IOTCOTCommodityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTCOTCommodityData.Commodity
    Public MustOverride ReadOnly Property Exchange() As String Implements IOTCOTCommodityData.Exchange
    Public MustOverride ReadOnly Property Description() As String Implements IOTCOTCommodityData.Description

    ''' <summary>Number of reports.</summary>
    Public MustOverride ReadOnly Property NumRecs() As Integer
    ''' <summary>Date of report nRec.</summary>
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date
    Public MustOverride ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single
End Class
