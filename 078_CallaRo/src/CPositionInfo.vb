Option Strict Off
Option Explicit On

''' <summary>
''' One leg of a position (the underlyer or an option contract) as the option and margin
''' calculations see it. The data profile given at construction (daily data, or Nothing) is the
''' one whose option data prices the contract; bHistorical picks the historical (modelled)
''' contract rather than the current chain's.
''' </summary>
Public Class CPositionInfo

    Private moDP As CNSDPBase
    Private mbHistorical As Boolean

    Public Property Symbol As String
    Public Property Country As String
    Public Property Exchange As String
    Public Property SymbolType As enuSymbolType
    ''' <summary>
    ''' Nothing for a leg that is not an option.
    ''' </summary>
    Public Property Contract As IOption
    ''' <summary>
    ''' Signed: long is above 0 and short below.
    ''' </summary>
    Public Property Quantity As Single
    Public Property EntryPrice As Single
    Public Property StockPriceAtEntry As Single
    Public Property Margin As Double
    Public Property Bid As Single
    Public Property Ask As Single
    Public Property Last As Single
    Public Property Volume As Single
    Public Property LegID As Integer
    Public Property OrderClass As IOrder.enuOrderClass
    ''' <summary>A position the plan already holds (096's option finder keeps these and drops the others).</summary>
    Public Property Open As Boolean

    Public Sub New(ByVal oDP As CNSDPBase, ByVal bHistorical As Boolean)
        moDP = oDP
        mbHistorical = bHistorical
    End Sub

    ''' <summary>
    ''' Implied volatility of the contract at record nRec of the construction data profile; 0 when
    ''' there is no contract or no option data for it.
    ''' </summary>
    Public ReadOnly Property IV(ByVal nRec As Integer) As Single
        Get
            Dim oContract As IOptionContract = GetOptionContract(moDP)
            If oContract Is Nothing Then Return 0
            Return oContract.HistIV(moDP, nRec)
        End Get
    End Property

    ''' <summary>
    ''' Interest rate at record nRec of the construction data profile; 0 as for IV.
    ''' </summary>
    Public ReadOnly Property Interest(ByVal nRec As Integer) As Single
        Get
            Dim oContract As IOptionContract = GetOptionContract(moDP)
            If oContract Is Nothing Then Return 0
            Return oContract.HistInterest(moDP, nRec)
        End Get
    End Property

    ''' <summary>
    ''' The contract's close at record nRec of oDP, priced from oDP's option data; 0 as for IV.
    ''' </summary>
    Public Function OptionLast(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
        Dim oContract As IOptionContract = GetOptionContract(oDP)
        If oContract Is Nothing Then Return 0
        Return oContract.HistClose(oDP, nRec)
    End Function

    ''' <summary>
    ''' A member-wise copy: it shares the data profile and the Contract object with this one.
    ''' </summary>
    Public Function Clone() As CPositionInfo
        Return DirectCast(MemberwiseClone(), CPositionInfo)
    End Function

    Private Function GetOptionContract(ByVal oDP As CNSDPBase) As IOptionContract
        If oDP Is Nothing OrElse Contract Is Nothing Then Return Nothing
        Dim oOptionable As IOptionable = oDP.OptionData
        If oOptionable Is Nothing Then Return Nothing
        If mbHistorical Then
            GetOptionContract = oOptionable.GetHistOptionContract(Contract.Symbol)
            If GetOptionContract Is Nothing Then GetOptionContract = oOptionable.BuildHistContractFromOptionSymbol(Contract.Symbol)
        Else
            GetOptionContract = oOptionable.GetOptionContract(Contract.Symbol)
        End If
    End Function

End Class
