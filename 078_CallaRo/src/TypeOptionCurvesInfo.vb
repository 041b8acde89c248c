' Groups the values kept for an option curve: a list of positions, a stock price, an entry value,
' a date range, a dirty flag, commission, fixed loss and profit settings, and label choices.
' Fields declared with Dim are public in a structure, just like the Public ones, and colPositions
' stays Nothing until a list is assigned.
Imports System.Runtime.InteropServices

#Region "Option Finder structures"
<Guid("E8162C9B-778E-44E0-B90A-B9B438B7CBB1")>
Public Structure TypeOptionCurvesInfo
    Dim colPositions As List(Of CPositionInfo)
    Dim fStockPrice As Single
    Dim fPositionValueAtEntry As Single
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim bDirty As Boolean
    'variables for setting
    Dim fCommissionPerContract As Single
    Dim dMultiplierDate As Date
    Dim bDrawFixedLoss As Boolean
    Dim fFixedLoss As Single
    Dim bDrawFixedProfit As Boolean
    Dim fFixedProfit As Single
    Public bLabelPercGain As Boolean
    Public bLabelPoints As Boolean
    Public bLabelTotalGain As Boolean
    ''' <summary>
    ''' The type is nested in IOptionFinderSettings; moving it breaks this reference.
    ''' </summary>
    Public nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify

End Structure


#End Region
