' Holds one order notification: the account, the symbol with its country, exchange and type, a
' periodicity and compression, a date, profit and loss stop levels, and an acknowledged flag. All
' of these are exposed only through IOrderNotification. The string fields start as empty strings,
' and the Symbol, Country and Exchange setters turn Nothing into an empty string, so those values
' on this class are never Nothing when CompareTo calls CompareTo on them. AccountName is stored as
' given and is compared with String.Compare, which accepts Nothing.
Option Explicit On
Option Strict On
Imports CallaRo
Public Class COrderNotification
    Implements IOrderNotification

    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As CallaRo.enuPeriodicity
    Private mnCompression As Short
    Private mdDate As Date
    Private mdProfitStopLevel As Double
    Private mdLossStopLevel As Double
    Private mbAcknowledged As Boolean
    ''' <summary>
    ''' Compares field by field in this order: account, acknowledged flag, country, date, loss stop,
    ''' profit stop, exchange, symbol, symbol type. The first difference decides, and 0 means all of
    ''' these match. Each comparison puts the argument's value on the left and this instance's value
    ''' on the right. Periodicity and Compression take no part. Nothing, or an object that is not an
    ''' IOrderNotification, gives -1.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim n As Integer
        Dim oNotification As IOrderNotification

        If oObject Is Nothing = True Then Return -1
        If TypeOf (oObject) Is IOrderNotification = False Then Return -1

        oNotification = CType(oObject, IOrderNotification)

        n = String.Compare(oNotification.AccountName, msAccountName)
        If n <> 0 Then Return n
        ' Boolean comparison places False before True. With the same account, an acknowledged
        ' argument against an unacknowledged instance gives a positive result.
        n = oNotification.Acknowledged.CompareTo(mbAcknowledged)
        If n <> 0 Then Return n
        n = oNotification.Country.CompareTo(msCountry)
        If n <> 0 Then Return n
        n = oNotification.Date.CompareTo(mdDate)
        If n <> 0 Then Return n
        n = oNotification.LossStopLevel.CompareTo(mdLossStopLevel)
        If n <> 0 Then Return n
        n = oNotification.ProfitStopLevel.CompareTo(mdProfitStopLevel)
        If n <> 0 Then Return n
        n = oNotification.Exchange.CompareTo(msExchange)
        If n <> 0 Then Return n
        n = oNotification.Symbol.CompareTo(msSymbol)
        If n <> 0 Then Return n
        ' The enum is boxed as [Enum] so that its CompareTo can be used.
        n = CType(oNotification.SymbolType, [Enum]).CompareTo(mnSymbolType)
        If n <> 0 Then Return n

        ' Reached only when every compared field matched, so n is 0 here.
        Return n

    End Function
    ''' <summary>
    ''' Stored as given, Nothing included.
    ''' </summary>
    Private Property IOrderNotification_AccountName() As String Implements IOrderNotification.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property

    Private Property IOrderNotification_Symbol() As String Implements IOrderNotification.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string, so this field is never Nothing.
            If Value Is Nothing = False Then
                msSymbol = Value
            Else
                msSymbol = ""
            End If
        End Set
    End Property

    Private Property IOrderNotification_Country() As String Implements IOrderNotification.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing = False Then
                msCountry = Value
            Else
                msCountry = ""
            End If
        End Set
    End Property

    Private Property IOrderNotification_Exchange() As String Implements IOrderNotification.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing = False Then
                msExchange = Value
            Else
                msExchange = ""
            End If
        End Set
    End Property

    Private Property IOrderNotification_SymbolType() As enuSymbolType Implements IOrderNotification.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Private Property IOrderNotification_Periodicity() As enuPeriodicity Implements IOrderNotification.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Private Property IOrderNotification_Compression() As Short Implements IOrderNotification.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    Private Property IOrderNotification_Date() As Date Implements IOrderNotification.Date
        Get
            Return mdDate
        End Get
        Set(ByVal Value As Date)
            mdDate = Value
        End Set
    End Property

    Private Property IOrderNotification_ProfitStopLevel() As Double Implements IOrderNotification.ProfitStopLevel
        Get
            Return mdProfitStopLevel
        End Get
        Set(ByVal Value As Double)
            mdProfitStopLevel = Value
        End Set
    End Property

    Private Property IOrderNotification_LossStopLevel() As Double Implements IOrderNotification.LossStopLevel
        Get
            Return mdLossStopLevel
        End Get
        Set(ByVal Value As Double)
            mdLossStopLevel = Value
        End Set
    End Property

    Private Property IOrderNotification_Acknowledged() As Boolean Implements IOrderNotification.Acknowledged
        Get
            Return mbAcknowledged
        End Get
        Set(ByVal Value As Boolean)
            mbAcknowledged = Value
        End Set
    End Property
End Class
