Imports CallaRo

''' <summary>
''' All orders of one symbol for one strategy, with what the statistics need to price them: the
''' symbol, its currency and price factor, the bars per year and the back-test and forward-test
''' lengths. COrders keeps one per symbol and stores it as one blob (ToBinary/FromBinary). It was in
''' no folder of the part and is written for this project from COrders' and COrderRecord's calls.
''' </summary>
Public Class COrderData
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nCurrencyIndicator As enuGlobalCurrencyIndicator
    Public dPriceFactor As Double
    Public nNumBarsPerYear As Integer
    Public tBTStats As TSTATS
    Public nBTLength As Integer
    Public nFTLength As Integer
    Public aoOrders() As COrderRecord

    Public Sub SetBTStats(ByVal tStats As TSTATS)
        tBTStats = tStats
    End Sub

    ''' <summary>
    ''' The orders are copied too, so that the filters may shorten the copy's list.
    ''' </summary>
    Public Function Clone() As COrderData
        Dim oClone As COrderData = DirectCast(MemberwiseClone(), COrderData)
        If aoOrders IsNot Nothing Then
            ReDim oClone.aoOrders(aoOrders.Length - 1)
            For n As Integer = 0 To aoOrders.Length - 1
                If aoOrders(n) IsNot Nothing Then oClone.aoOrders(n) = aoOrders(n).Clone()
            Next n
        End If
        Return oClone
    End Function

    ''' <summary>
    ''' The bars in trade of all its orders.
    ''' </summary>
    Public Function BarsInTrade() As Integer
        Dim nBars As Integer
        If aoOrders Is Nothing Then Return 0
        For Each oOrder As COrderRecord In aoOrders
            nBars += oOrder.BarsInTrade()
        Next oOrder
        Return nBars
    End Function

    ''' <summary>
    ''' FromBinary reads the same fields in the same order; the statistics record keeps its
    ''' back-test part only.
    ''' </summary>
    Friend Sub ToBinary(ByVal oBin As IO.BinaryWriter, ByVal oConditionMgr As CConditionManager)
        oBin.Write(If(sSymbol, String.Empty))
        oBin.Write(If(sCountry, String.Empty))
        oBin.Write(If(sExchange, String.Empty))
        oBin.Write(CInt(nSymbolType))
        oBin.Write(CInt(nCurrencyIndicator))
        oBin.Write(dPriceFactor)
        oBin.Write(nNumBarsPerYear)
        oBin.Write(nBTLength)
        oBin.Write(nFTLength)
        tBTStats.ToBinaryBTOnly(oBin)
        oBin.Write(aoOrders.Length)
        For Each oOrder As COrderRecord In aoOrders
            oOrder.ToBinary(oBin, oConditionMgr)
        Next oOrder
    End Sub

    Friend Sub FromBinary(ByVal oBin As IO.BinaryReader, ByVal oConditionMgr As CConditionManager)
        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
        nCurrencyIndicator = CType(oBin.ReadInt32, enuGlobalCurrencyIndicator)
        dPriceFactor = oBin.ReadDouble
        nNumBarsPerYear = oBin.ReadInt32
        nBTLength = oBin.ReadInt32
        nFTLength = oBin.ReadInt32
        tBTStats.FromBinaryBTOnly(oBin)
        ReDim aoOrders(oBin.ReadInt32 - 1)
        For n As Integer = 0 To aoOrders.Length - 1
            aoOrders(n) = New COrderRecord
            aoOrders(n).FromBinary(oBin, oConditionMgr)
        Next n
    End Sub
End Class
