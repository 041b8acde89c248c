''' <summary>
''' The size of a trade by the method the user chose in the trade (or option) calculator: a fixed
''' number of shares, a fixed amount of money, or a percent of the account's equity, each turned
''' into whole units at the price of the bar. The class was in no folder; it is written for this
''' project from its callers (ctlGlobalOrderInfo, ctlOptionFinder, ctlAllocation).
''' </summary>
Public Class CTradeSize

    ''' <summary>The method's name as the ini keeps it, and each method's amount.</summary>
    Public Structure TypeTradeSizeParameters
        Dim sVTSelectedMethod As String
        Dim dFixedTradeSize As Double
        Dim dFixedAmount As Double
        Dim dPercentOfEQuity As Double
    End Structure

    Friend Const METHOD_FIXED_TRADE_SIZE As String = "FixedTradeSize"
    Friend Const METHOD_FIXED_AMOUNT As String = "FixedAmount"
    Friend Const METHOD_PERCENT_OF_EQUITY As String = "PercentOfEquity"

    Private moSymbol As LandeBex
    Private mdDate As Date
    Private mfClose As Single
    Private mnAdvisor As Integer
    Private moOrderSupport As IOrderSupport
    Private msProfile As String
    Private mbOption As Boolean
    Private msAccountName As String = ""
    Private mfCurrentTradeSize As Single

    Public Sub New(ByVal oSymbol As LandeBex, ByVal dDate As Date, ByVal fClose As Single, ByVal nAdvisor As Integer, ByVal oOrderSupport As IOrderSupport, ByVal sProfile As String, ByVal bOption As Boolean)
        moSymbol = oSymbol
        mdDate = dDate
        mfClose = fClose
        mnAdvisor = nAdvisor
        moOrderSupport = oOrderSupport
        msProfile = sProfile
        mbOption = bOption
    End Sub

    ''' <summary>The account whose equity a percent of equity is taken of.</summary>
    Public Sub UpdateAccount(ByVal sAccountName As String)
        msAccountName = If(sAccountName, "")
    End Sub

    ''' <summary>
    ''' The calculator's settings from the section (AllocationControl, OptionAllocationControl):
    ''' by default 100 shares.
    ''' </summary>
    Public Function LoadParameters(ByVal oIni As CIni, ByVal sSection As String, ByVal oDP As CNSDPBase) As TypeTradeSizeParameters
        Dim tParams As TypeTradeSizeParameters
        tParams.sVTSelectedMethod = oIni.LoadData(sSection, "VTSelectedMethod", METHOD_FIXED_TRADE_SIZE)
        tParams.dFixedTradeSize = oIni.LoadData(sSection, "FixedTradeSize", CDbl(COrderUtils.DefaultQuantity))
        tParams.dFixedAmount = oIni.LoadData(sSection, "FixedAmount", 10000.0#)
        tParams.dPercentOfEQuity = oIni.LoadData(sSection, "PercentOfEquity", 10.0#)
        Return tParams
    End Function

    Public Sub SaveParameters(ByVal oIni As CIni, ByVal sSection As String, ByVal tParams As TypeTradeSizeParameters)
        oIni.SaveData(sSection, "VTSelectedMethod", tParams.sVTSelectedMethod)
        oIni.SaveData(sSection, "FixedTradeSize", tParams.dFixedTradeSize)
        oIni.SaveData(sSection, "FixedAmount", tParams.dFixedAmount)
        oIni.SaveData(sSection, "PercentOfEquity", tParams.dPercentOfEQuity)
    End Sub

    ''' <summary>
    ''' The quantity the chosen method gives at the close of nRec: the fixed size; the amount over
    ''' the price; the percent of the account's equity over the price (whole units, rounded down).
    ''' </summary>
    Public Function GetDefaultMethodQuantity(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal tParams As TypeTradeSizeParameters, ByVal oIni As CIni, ByVal oTradePlan As ITradePlan) As Single
        Dim dPrice As Double = If(oDP IsNot Nothing AndAlso nRec >= 0 AndAlso nRec < oDP.NumRec, oDP.Close(nRec), mfClose)
        Select Case If(tParams.sVTSelectedMethod, "").ToUpperInvariant
            Case METHOD_FIXED_AMOUNT.ToUpperInvariant
                Return UnitsFor(tParams.dFixedAmount, dPrice)
            Case METHOD_PERCENT_OF_EQUITY.ToUpperInvariant
                Return UnitsFor(tParams.dPercentOfEQuity / 100.0# * AccountEquity(), dPrice)
            Case Else
                Return CSng(Math.Floor(Math.Max(tParams.dFixedTradeSize, 0)))
        End Select
    End Function

    Private Shared Function UnitsFor(ByVal dAmount As Double, ByVal dPrice As Double) As Single
        If dPrice <= 0 OrElse dAmount <= 0 Then Return 0
        Return CSng(Math.Floor(dAmount / dPrice))
    End Function

    ''' <summary>The equity of the account (the default broker's), 0 where there is none.</summary>
    Friend Function AccountEquity() As Double
        Dim oAccount As IAccount = Nothing
        If modUtilityMain.goBrokerManager Is Nothing OrElse modUtilityMain.goBrokerManager.DefaultBroker Is Nothing Then Return 0
        With modUtilityMain.goBrokerManager.DefaultBroker
            If msAccountName.Length > 0 AndAlso .AccountCollection IsNot Nothing Then oAccount = .AccountCollection.Account(msAccountName)
            If oAccount Is Nothing Then oAccount = .DefaultAccount
        End With
        Return If(oAccount Is Nothing, 0, oAccount.CurrentEquity)
    End Function

    Public Property CurrentTradeSize() As Single
        Get
            Return mfCurrentTradeSize
        End Get
        Set(value As Single)
            mfCurrentTradeSize = value
        End Set
    End Property

End Class
