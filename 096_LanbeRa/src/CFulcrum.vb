''' <summary>
''' A fulcrum: a trend line through two dated prices on a symbol's chart, with cushions around it,
''' that arms and then fires a trade plan when the price crosses it. Its fields are the columns of
''' the [Fulcrums] table that CFulcrumData reads and writes. The class was in no folder; it is
''' written for this project from CFulcrumData, frmEditFulcrum and ctlFulcrumSettings.
''' </summary>
Public Class CFulcrum
    Implements IFulcrum

    Public Property FulcrumID As Integer Implements IFulcrum.FulcrumID
    Public Property State As IFulcrum.enuFulcrumState Implements IFulcrum.State
    Public Property AdjustPosition As Boolean Implements IFulcrum.AdjustPosition
    Public Property ATRPeriods As Integer Implements IFulcrum.ATRPeriods
    Public Property ArmedCondition As IFulcrum.enuFulcrumTradeCondition Implements IFulcrum.ArmedCondition
    Public Property Broker As String Implements IFulcrum.Broker
    Public Property Symbol As String Implements IFulcrum.Symbol
    Public Property Country As String Implements IFulcrum.Country
    Public Property Exchange As String Implements IFulcrum.Exchange
    Public Property SymbolType As enuSymbolType Implements IFulcrum.SymbolType
    Public Property Periodicity As enuPeriodicity Implements IFulcrum.Periodicity
    Public Property Compression As Short Implements IFulcrum.Compression
    Public Property Date1 As Date Implements IFulcrum.Date1
    Public Property Date2 As Date Implements IFulcrum.Date2
    Public Property DateActivated As Date Implements IFulcrum.DateActivated
    Public Property DateExpired As Date Implements IFulcrum.DateExpired
    Public Property DateLastAnalyzed As Date Implements IFulcrum.DateLastAnalyzed
    Public Property Price1 As Single Implements IFulcrum.Price1
    Public Property Price2 As Single Implements IFulcrum.Price2
    Public Property TradingCushionActive As Boolean Implements IFulcrum.TradingCushionActive
    Public Property TradingCushion As Single Implements IFulcrum.TradingCushion
    Public Property TradingCushionUnit As IOrder.enuOffsetUnit Implements IFulcrum.TradingCushionUnit
    Public Property TradingUpperCushionLevel As Single Implements IFulcrum.TradingUpperCushionLevel
    Public Property TradingLowerCushionLevel As Single Implements IFulcrum.TradingLowerCushionLevel
    Public Property FulcrumCushionActive As Boolean Implements IFulcrum.FulcrumCushionActive
    Public Property FulcrumCushion As Single Implements IFulcrum.FulcrumCushion
    Public Property FulcrumCushionUnit As IOrder.enuOffsetUnit Implements IFulcrum.FulcrumCushionUnit
    Public Property FulcrumUpperCushionLevel As Single Implements IFulcrum.FulcrumUpperCushionLevel
    Public Property FulcrumLowerCushionLevel As Single Implements IFulcrum.FulcrumLowerCushionLevel
    Public Property FulcrumLevel As Single Implements IFulcrum.FulcrumLevel
    Public Property RespectSignalDirection As Boolean Implements IFulcrum.RespectSignalDirection
    Public Property AlwaysActive As Boolean Implements IFulcrum.AlwaysActive
    Public Property PeriodsActive As Integer Implements IFulcrum.PeriodsActive
    Public Property PeriodsRemaining As Integer Implements IFulcrum.PeriodsRemaining
    Public Property AccountName As String Implements IFulcrum.AccountName
    Public Property InitialQuantity As Single Implements IFulcrum.InitialQuantity
    Public Property TradePlan As String Implements IFulcrum.TradePlan
    Public Property ArmedRule As IFulcrum.enuFulcrumArmedRule Implements IFulcrum.ArmedRule
    Public Property TradeRule As IFulcrum.enuFulcrumTradeRule Implements IFulcrum.TradeRule
    Public Property TradeCondition As IFulcrum.enuFulcrumTradeCondition Implements IFulcrum.TradeCondition
    Public Property ReActivateCount As Integer Implements IFulcrum.ReActivateCount
    Public Property ArmWithinZone As Boolean Implements IFulcrum.ArmWithinZone

    ''' <summary>A fulcrum is active from its activation until it expires (or fires into a trade).</summary>
    Public ReadOnly Property Active() As Boolean Implements IFulcrum.Active
        Get
            Return State = IFulcrum.enuFulcrumState.enuActive OrElse State = IFulcrum.enuFulcrumState.enuArmed
        End Get
    End Property

    ''' <summary>A new fulcrum with the defaults of one drawn on a chart: inactive, both sides, the default ATR periods.</summary>
    Public Function Initialize() As IFulcrum Implements IFulcrum.Initialize
        Dim oFulcrum As New CFulcrum
        oFulcrum.State = IFulcrum.enuFulcrumState.enuInactive
        oFulcrum.ATRPeriods = COrderUtils.DefaultATRPeriods
        oFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuBoth
        oFulcrum.ArmedCondition = IFulcrum.enuFulcrumTradeCondition.enuBoth
        oFulcrum.FulcrumCushionUnit = IOrder.enuOffsetUnit.Percent
        oFulcrum.TradingCushionUnit = IOrder.enuOffsetUnit.Percent
        oFulcrum.InitialQuantity = COrderUtils.DefaultQuantity
        oFulcrum.Broker = ""
        oFulcrum.Symbol = ""
        oFulcrum.Country = ""
        oFulcrum.Exchange = ""
        oFulcrum.AccountName = ""
        oFulcrum.TradePlan = ""
        Return oFulcrum
    End Function

    ''' <summary>Fulcrums order by their IDs.</summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim oOther As IFulcrum = TryCast(obj, IFulcrum)
        If oOther Is Nothing Then Return 1
        Return FulcrumID.CompareTo(oOther.FulcrumID)
    End Function

    Public Function Clone() As IFulcrum Implements IFulcrum.Clone
        Return CType(MemberwiseClone(), IFulcrum)
    End Function

    ''' <summary>Takes over every field of the other fulcrum.</summary>
    Public Sub CopyProperties(ByVal oFulcrum As IFulcrum) Implements IFulcrum.CopyProperties
        For Each oProperty As Reflection.PropertyInfo In GetType(IFulcrum).GetProperties
            If oProperty.CanWrite Then oProperty.SetValue(Me, oProperty.GetValue(oFulcrum, Nothing), Nothing)
        Next
    End Sub

End Class
