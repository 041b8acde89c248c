' Shared helpers that decide whether two orders or two positions refer to the same instrument, and
' that sort symbol types into leveraged and commodity groups. The private constructor keeps the
' class from being instantiated, so callers use the helpers without an instance.
Option Strict On
Option Explicit On


Public Class CSymbolUtils

    Private Sub New()
    End Sub

    Public Shared Function CompareOrderSymbolInfo(ByVal oOrderX As CallaRo.IOrder, ByVal oOrderY As CallaRo.IOrder) As Boolean
        ' Orders match only when symbol, country, exchange and symbol type all compare equal. The
        ' cast to System.Enum lets CompareTo take the other SymbolType as an Object under Option
        ' Strict.
        Return oOrderX.Symbol.CompareTo(oOrderY.Symbol) = 0 And _
               oOrderX.Country.CompareTo(oOrderY.Country) = 0 And _
               oOrderX.Exchange.CompareTo(oOrderY.Exchange) = 0 And _
               CType(oOrderX.SymbolType, System.Enum).CompareTo(oOrderY.SymbolType) = 0
    End Function

    Public Shared Function ComparePositionSymbolInfo(ByVal oPositionX As CallaRo.IPosition, ByVal oPositionY As CallaRo.IPosition) As Boolean
        ' This applies the same four-field rule as CompareOrderSymbolInfo, here to positions.
        Return oPositionX.Symbol.CompareTo(oPositionY.Symbol) = 0 And _
               oPositionX.Country.CompareTo(oPositionY.Country) = 0 And _
               oPositionX.Exchange.CompareTo(oPositionY.Exchange) = 0 And _
               CType(oPositionX.SymbolType, System.Enum).CompareTo(oPositionY.SymbolType) = 0
    End Function

    ''' <summary>
    ''' Six symbol types return True. Any other type falls out of the Select and returns the Boolean
    ''' default, False.
    ''' </summary>
    Public Shared Function LeveragedInstrument(ByVal nSymbolType As CallaRo.enuSymbolType) As Boolean
        Select Case nSymbolType
            Case CallaRo.enuSymbolType.enuStockIndex
                Return True
            Case CallaRo.enuSymbolType.enuFuture
                Return True
            Case CallaRo.enuSymbolType.enuOption
                Return True
            Case CallaRo.enuSymbolType.enuOTC_Bond
                Return True
            Case CallaRo.enuSymbolType.enuOTC_Fund
                Return True
            Case CallaRo.enuSymbolType.enuOTC_Currency
                Return True
        End Select

    End Function

    ''' <summary>
    ''' This is a subset of the leveraged types. For example, enuOption gives True from
    ''' LeveragedInstrument but False here, and so do enuOTC_Bond and enuOTC_Fund.
    ''' </summary>
    Public Shared Function IsCommodityInstrument(ByVal nSymbolType As CallaRo.enuSymbolType) As Boolean
        Select Case nSymbolType
            Case CallaRo.enuSymbolType.enuFuture
                Return True
            Case CallaRo.enuSymbolType.enuStockIndex
                Return True
            Case CallaRo.enuSymbolType.enuOTC_Currency
                Return True
        End Select

    End Function

End Class
