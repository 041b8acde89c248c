' Holds one order's option and leg settings as plain fields that are reachable only through the
' IOrderClassInfo interface, because every implementing property is Private. Each property reads
' or writes its own backing field, with no validation, conversion or side effects. Until a caller
' sets a value through the interface, it keeps its type default: zero, False or Nothing.
Imports CallaRo

''' <summary>
''' Friend scope keeps the class inside its assembly, and because every property is Private, even
''' code there reaches the values only after converting an instance to IOrderClassInfo.
''' </summary>
Friend Class COrderClassInfo
    Implements IOrderClassInfo

    Private mnLegID As Integer
    Private mnOrderClass As enuOrderClass
    ''' <summary>
    ''' Starts as Nothing, so readers of OptionContract must handle a missing contract until one is
    ''' assigned.
    ''' </summary>
    Private moOptionContract As IOption
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single
    Private mnOptionRoll As Integer
    Private mfQuantityPercent As Single
    Private mbLong As Boolean
    Private mbLeg As Boolean

    ''' <summary>
    ''' The interface member LegID maps to this Private property, so the name LegID is usable
    ''' without the interface only inside this class.
    ''' </summary>
    Private Property LegID As Integer Implements IOrderClassInfo.LegID
        Get
            Return mnLegID
        End Get
        Set(value As Integer)
            mnLegID = value
        End Set
    End Property

    Private Property OrderClass As enuOrderClass Implements IOrderClassInfo.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(value As enuOrderClass)
            mnOrderClass = value
        End Set
    End Property

    Private Property OptionExpiration As Integer Implements IOrderClassInfo.OptionExpiration
        Get
            Return mnOptionExpiration
        End Get
        Set(value As Integer)
            mnOptionExpiration = value
        End Set
    End Property

    Private Property OptionITM As Boolean Implements IOrderClassInfo.OptionITM
        Get
            Return mbOptionITM
        End Get
        Set(value As Boolean)
            mbOptionITM = value
        End Set
    End Property

    Private Property OptionOffsetAmount As Single Implements IOrderClassInfo.OptionOffsetAmount
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(value As Single)
            mfOptionOffsetAmount = value
        End Set
    End Property

    Private Property OptionRoll As Integer Implements IOrderClassInfo.OptionRoll
        Get
            Return mnOptionRoll
        End Get
        Set(value As Integer)
            mnOptionRoll = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing without checking, which clears any previously stored contract.
    ''' </summary>
    Private Property OptionContract As IOption Implements IOrderClassInfo.OptionContract
        Get
            Return moOptionContract
        End Get
        Set(value As IOption)
            moOptionContract = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Single like OptionOffsetAmount, so fractional values keep only single-precision
    ''' accuracy.
    ''' </summary>
    Private Property QuantityPercent As Single Implements IOrderClassInfo.QuantityPercent
        Get
            Return mfQuantityPercent
        End Get
        Set(value As Single)
            mfQuantityPercent = value
        End Set
    End Property

    Private Property IsLong As Boolean Implements IOrderClassInfo.IsLong
        Get
            Return mbLong
        End Get
        Set(value As Boolean)
            mbLong = value
        End Set
    End Property

    Private Property IsLeg As Boolean Implements IOrderClassInfo.IsLeg
        Get
            Return mbLeg
        End Get
        Set(value As Boolean)
            mbLeg = value
        End Set
    End Property
End Class
