''' <summary>
''' Provides the information required to create an order of the given class.
''' </summary>
Public Interface IOrderClassInfo

    ''' <summary>
    ''' LegID and IsLeg place this entry within a multi-leg order, and IsLong sets its side
    ''' separately from OrderClass.
    ''' </summary>
    Property LegID() As Integer

    Property OrderClass() As IOrder.enuOrderClass

    Property OptionExpiration() As Integer

    Property OptionITM() As Boolean

    Property OptionOffsetAmount() As Single

    Property OptionRoll() As Integer

    Property OptionContract() As IOption

    Property QuantityPercent() As Single

    Property IsLong() As Boolean

    Property IsLeg() As Boolean

End Interface
