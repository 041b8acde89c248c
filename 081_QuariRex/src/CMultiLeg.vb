' Represents one leg of a multi-leg order: symbol, symbol type, order action, last price, quantity
' and, for option legs, an option contract. Besides plain properties, it supports ordering against
' other legs, copying by Clone or CopyProperties, and a binary format that ToBinary writes and
' FromBinary reads back in the same field order. Only legs whose SymbolType is Option carry their
' contract through Clone and the binary format, and CopyProperties gives them a contract object of
' their own. Inheriting MarshalByRefObject lets the object be used by reference across application
' domain boundaries.
Imports CallaRo
Imports System.IO

Public Class CMultiLeg
    Inherits MarshalByRefObject
    Implements IMultiLeg

    Private msSymbol As String = ""
    Private mnSymbolType As CallaRo.enuSymbolType
    Private moOption As IOption
    Private mnOrderAction As IOrder.enuOrderAction
    Private mdLastPrice As Double
    Private mfQuantity As Single

    ''' <summary>
    ''' Each field is compared as the argument against this instance, so a positive result means the
    ''' argument's value is larger. Sorting with it therefore puts legs in descending order of
    ''' symbol, type, action, price and quantity, checked in that order. Nothing, or an object that
    ''' is not an IMultiLeg, returns -1.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements System.IComparable.CompareTo
        Dim oMultiLeg As IMultiLeg
        Dim nReturn As Integer

        If oObject Is Nothing Then Return -1

        If TypeOf (oObject) IsNot IMultiLeg Then Return -1

        oMultiLeg = CType(oObject, IMultiLeg)

        nReturn = oMultiLeg.Symbol.CompareTo(msSymbol)
        If nReturn <> 0 Then Return nReturn

        nReturn = oMultiLeg.SymbolType.CompareTo(mnSymbolType)
        If nReturn <> 0 Then Return nReturn

        nReturn = oMultiLeg.OrderAction.CompareTo(mnOrderAction)
        If nReturn <> 0 Then Return nReturn

        nReturn = oMultiLeg.LastPrice.CompareTo(mdLastPrice)
        If nReturn <> 0 Then Return nReturn

        nReturn = oMultiLeg.Quantity.CompareTo(mfQuantity)
        If nReturn <> 0 Then Return nReturn

        ' Option contracts are compared only when both legs have one, again as the argument
        ' against this instance.
        If Not (oMultiLeg.OptionContract Is Nothing) AndAlso Not (moOption Is Nothing) Then
            nReturn = oMultiLeg.OptionContract.CompareTo(moOption)
            If nReturn <> 0 Then Return nReturn
        End If

        ' When exactly one leg has an option contract, the leg with it counts as the greater one,
        ' whichever side it is. When neither has one and all earlier fields match, the result is 0.
        If oMultiLeg.OptionContract Is Nothing AndAlso Not (moOption Is Nothing) Then
            nReturn = -1
        ElseIf Not (oMultiLeg.OptionContract Is Nothing) AndAlso moOption Is Nothing Then
            nReturn = 1
        End If
        Return nReturn
    End Function

    Function Clone() As IMultiLeg Implements IMultiLeg.Clone
        Dim oMultiLeg As CMultiLeg

        oMultiLeg = New CMultiLeg
        oMultiLeg.Symbol = msSymbol
        oMultiLeg.SymbolType = mnSymbolType
        oMultiLeg.OrderAction = mnOrderAction
        oMultiLeg.LastPrice = mdLastPrice
        oMultiLeg.Quantity = mfQuantity
        ' Only option legs get a cloned contract, so other legs come out with no contract even if
        ' this one holds one. An option leg with no contract makes moOption.Clone fail.
        If mnSymbolType = CallaRo.enuSymbolType.Option Then oMultiLeg.OptionContract = moOption.Clone
        Return oMultiLeg
    End Function

    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg) Implements IMultiLeg.CopyProperties
        msSymbol = oMultiLegSource.Symbol
        mnSymbolType = oMultiLegSource.SymbolType
        ' This assigns the source's contract by reference, and non-option legs keep that shared
        ' reference.
        moOption = oMultiLegSource.OptionContract
        mdLastPrice = oMultiLegSource.LastPrice
        mnOrderAction = oMultiLegSource.OrderAction
        mfQuantity = oMultiLegSource.Quantity

        If mnSymbolType = CallaRo.enuSymbolType.Option Then
            ' For option legs, the field still points at the source's contract after the
            ' assignment above whenever the source returns the same object. In that case a fresh
            ' COption is made and filled instead, leaving this leg with its own copy.
            If moOption Is Nothing OrElse moOption Is oMultiLegSource.OptionContract Then
                moOption = New COption
            End If
            moOption.CopyProperties(oMultiLegSource.OptionContract)
        End If
    End Sub

    ''' <summary>
    ''' Reads fields in exactly the order ToBinary writes them, with both enums read from 16-bit
    ''' integers. For non-option types moOption keeps whatever it held before the call.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader) Implements IMultiLeg.FromBinary
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = oReader.ReadInt16
        mnOrderAction = oReader.ReadInt16
        mdLastPrice = oReader.ReadDouble
        mfQuantity = oReader.ReadSingle
        If mnSymbolType = CallaRo.enuSymbolType.Option Then
            moOption = New COption
            moOption.FromBinary(oReader)
        End If
    End Sub

    Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IMultiLeg.ToBinary
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        ' CShort narrows each enum value to 16 bits and throws on values outside the Int16 range.
        oWriter.Write(CShort(mnSymbolType))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(mdLastPrice)
        oWriter.Write(mfQuantity)
        ' The contract is written only for option legs, and it must be set for them, because it is
        ' called without a Nothing check.
        If mnSymbolType = CallaRo.enuSymbolType.Option Then
            moOption.ToBinary(oWriter)
        End If
    End Sub

    Property Symbol() As String Implements IMultiLeg.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal sSymbol As String)
            msSymbol = sSymbol
        End Set
    End Property

    Property SymbolType() As enuSymbolType Implements IMultiLeg.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnSymbolType = nSymbolType
        End Set
    End Property

    Property OptionContract() As IOption Implements IMultiLeg.OptionContract
        Get
            Return moOption
        End Get
        Set(ByVal oOption As IOption)
            moOption = oOption
        End Set
    End Property

    Property OrderAction() As IOrder.enuOrderAction Implements IMultiLeg.OrderAction
        Get
            Return mnOrderAction
        End Get
        Set(ByVal nOrderAction As IOrder.enuOrderAction)
            mnOrderAction = nOrderAction
        End Set
    End Property

    Property LastPrice() As Double Implements IMultiLeg.LastPrice
        Get
            Return mdLastPrice
        End Get
        Set(ByVal dLastPrice As Double)
            mdLastPrice = dLastPrice
        End Set
    End Property

    Property Quantity() As Single Implements IMultiLeg.Quantity
        Get
            Return mfQuantity
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantity = fQuantity
        End Set
    End Property

End Class
