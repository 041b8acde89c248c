' Represents one trading order as a flat set of fields, reached mainly through the IOrder
' interface because nearly every member implements an interface member privately. CompareTo orders
' two orders field by field and stops at the first difference. Clone and CopyProperties duplicate
' state. The nested option contract and the multi-leg list are either deep-copied or shared by
' reference, depending on the symbol type and the member used. ToBinary and FromBinary form a
' positional binary format with no field tags, so the two must write and read the same fields in
' the same order. The option contract and the leg records are present in the stream only when the
' symbol type and the multi-leg flag say so.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports CallaRo

''' <summary>
''' Inheriting MarshalByRefObject means that code in another application domain works with this
''' order through a proxy rather than a copy. Changes made through that proxy therefore land on this
''' instance.
''' </summary>
Public Class COrder
   Inherits MarshalByRefObject
   Implements IOrder, IComparable

#Region " Interface implementations "

   ''' <summary>
   ''' Each field is compared with the other order's value as the receiver, so the sign is reversed
   ''' from the usual convention. For example, if this order's AccountName is "A" and the other's is
   ''' "B", String.Compare("B", "A") is positive, and that positive value is returned. TimeLimit,
   ''' StopLossType, OrderBeingReplaced and MultiLegDescription play no part in the result.
   ''' </summary>
   Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo

      ' A missing argument sorts as less instead of raising an error, so a Nothing in a collection
      ' gets a fixed answer.
      If oObject Is Nothing Then
         Return -1
      End If

      ' Any object that does not implement IOrder, including an unrelated type, gets the same -1
      ' as Nothing.
      If Not TypeOf oObject Is IOrder Then
         Return -1
      End If

      Dim oOrder2 As IOrder = DirectCast(oObject, IOrder)
      ' nLegIndex starts at zero and is only advanced inside the leg loop below, where it indexes
      ' this order's own leg list.
      Dim nCompare, nLegIndex As Integer

      ' String.Compare accepts Nothing on either side, treats Nothing as less than any string, and
      ' treats two Nothings as equal. The Underlyer strings, which have no default value, are
      ' compared the same way.
      nCompare = String.Compare(oOrder2.AccountName, msAccountName)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Acknowledged.CompareTo(mbAcknowledged)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.BarExecutedDate.CompareTo(mdBarExecutedDate)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.BarSubmittedDate.CompareTo(mdBarSubmittedDate)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Commission.CompareTo(mdCommission)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Compression.CompareTo(mnCompression)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      ' Country is compared by calling an instance method on the other order's value, so that
      ' value must not be Nothing. The same holds for Exchange, Message, OrderNumber, Route,
      ' Symbol and Token. The OrderNumber, Route, Token and Message setters in this class turn
      ' Nothing into an empty string.
      nCompare = oOrder2.Country.CompareTo(msCountry)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Exchange.CompareTo(msExchange)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.ExecutionDate.CompareTo(mdExecutionDate)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.ExecutionPrice.CompareTo(mdExecutionPrice)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Margin.CompareTo(mdMargin)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Message.CompareTo(msMessage)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderClass.CompareTo(mnOrderClass)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderAction.CompareTo(mnOrderAction)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderAtTime.CompareTo(mdOrderAtTime)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderDate.CompareTo(mdOrderDate)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderEvent.CompareTo(mnOrderEvent)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderNumber.CompareTo(msOrderNumber)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.OrderType.CompareTo(mnOrderType)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Periodicity.CompareTo(mnPeriodicity)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.LastPrice.CompareTo(mdLastPrice)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.PriceFactor.CompareTo(mdPriceFactor)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Quantity.CompareTo(mfQuantity)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.QuantityFilled.CompareTo(mfQuantityFilled)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.QuantityFilledLast.CompareTo(mfQuantityFilledLast)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.QuantityRemaining.CompareTo(mfQuantityRemaining)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.QuantityInPosition.CompareTo(mfQuantityInPosition)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Replaceable.CompareTo(mbReplaceable)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Route.CompareTo(msRoute)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.LimitPrice.CompareTo(mdLimitPrice)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.StopPrice.CompareTo(mdStopPrice)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Symbol.CompareTo(msSymbol)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.SymbolType.CompareTo(mnSymbolType)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.TimeInForce.CompareTo(mnTimeInForce)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Token.CompareTo(msToken)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.TrailOffset.CompareTo(mdTrailOffset)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.Submitted.CompareTo(mbSubmitted)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = String.Compare(oOrder2.UnderlyerCountry, msUnderlyerCountry)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = String.Compare(oOrder2.UnderlyerExchange, msUnderlyerExchange)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = String.Compare(oOrder2.UnderlyerSymbol, msUnderlyerSymbol)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      nCompare = oOrder2.UnderlyerSymbolType.CompareTo(mnUnderlyerSymbolType)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      ' The contracts are compared only when both orders carry one. The other order's contract
      ' must implement IComparable, or the DirectCast fails.
      If oOrder2.OptionContract IsNot Nothing AndAlso moOption IsNot Nothing Then
         nCompare = DirectCast(oOrder2.OptionContract, IComparable).CompareTo(moOption)
         If (nCompare <> 0) Then
            Return nCompare
         End If
      End If

      ' If only one side has a contract, the side with the contract counts as the greater one, so
      ' the two orders never compare as equal.
      If (oOrder2.OptionContract IsNot Nothing AndAlso moOption Is Nothing) Then
         Return 1
      End If
      If (moOption IsNot Nothing AndAlso oOrder2.OptionContract Is Nothing) Then
         Return -1
      End If

      ' The flag is compared before any leg, so a multi-leg order never equals a single-leg one.
      nCompare = oOrder2.MultiLeg.CompareTo(mbMultiLeg)
      If (nCompare <> 0) Then
         Return nCompare
      End If

      ' The leg count is checked first, so the loop only runs when both orders report the same
      ' NumMultiLegs. The loop walks the other order's actual list, though, so this order's list
      ' must hold at least as many items as that list, or Item(nLegIndex) goes out of range.
      If (mbMultiLeg) Then
         nCompare = oOrder2.NumMultiLegs.CompareTo(mnNumMultiLegs)
         If (nCompare <> 0) Then
            Return nCompare
         End If
         For Each oMultiLeg As IMultiLeg In oOrder2.MultiLegs
            ' Legs are compared in order. The first pair that differs decides the result, and that
            ' leg must implement IComparable.
            nCompare = CType(oMultiLeg, IComparable).CompareTo(mlistMultiLegs.Item(nLegIndex))
            If (nCompare <> 0) Then
               Return nCompare
            End If
            nLegIndex += 1
         Next oMultiLeg
      End If

      ' This is zero whenever every compared field matched, because nCompare was last set by a
      ' comparison that returned zero.
      Return nCompare

   End Function

   ''' <summary>
   ''' Builds a new COrder by assigning through its property setters, so the setters' rules apply to
   ''' the copy. The bar dates pass through CleanDate, and OrderBeingReplaced is cloned again by its
   ''' setter. The result is reachable only through IOrder because the method is Private.
   ''' </summary>
   Private Function Clone() As IOrder Implements IOrder.Clone

      Dim oOrder As COrder = New COrder
      oOrder.AccountName = msAccountName
      oOrder.Symbol = msSymbol
      oOrder.Country = msCountry
      oOrder.Exchange = msExchange
      oOrder.SymbolType = mnSymbolType
      oOrder.UnderlyerSymbol = msUnderlyerSymbol
      oOrder.UnderlyerCountry = msUnderlyerCountry
      oOrder.UnderlyerExchange = msUnderlyerExchange
      oOrder.UnderlyerSymbolType = mnUnderlyerSymbolType
      oOrder.PriceFactor = mdPriceFactor
      oOrder.Margin = mdMargin
      oOrder.Periodicity = mnPeriodicity
      oOrder.Compression = mnCompression
      ' The contract reference is shared at first. It is replaced by an independent copy below
      ' only for option orders, so for every other symbol type both orders point to the same
      ' contract object.
      oOrder.OptionContract = moOption
      oOrder.Acknowledged = mbAcknowledged
      oOrder.BarExecutedDate = mdBarExecutedDate
      oOrder.BarSubmittedDate = mdBarSubmittedDate
      oOrder.OrderDate = mdOrderDate
      ' The OrderBeingReplaced setter clones a non-Nothing value, so the copy gets its own
      ' replaced order. That clone in turn clones its own OrderBeingReplaced, repeating down the
      ' chain.
      oOrder.OrderBeingReplaced = moOrderBeingReplaced
      oOrder.OrderAtTime = mdOrderAtTime
      oOrder.ExecutionDate = mdExecutionDate
      oOrder.ExecutionPrice = mdExecutionPrice
      oOrder.OrderNumber = msOrderNumber
      oOrder.Token = msToken
      oOrder.Message = msMessage
      oOrder.OrderClass = mnOrderClass
      oOrder.OrderEvent = mnOrderEvent
      oOrder.OrderAction = mnOrderAction
      oOrder.OrderType = mnOrderType
      oOrder.Route = msRoute
      oOrder.LastPrice = mdLastPrice
      oOrder.Commission = mdCommission
      oOrder.TrailOffset = mdTrailOffset
      oOrder.Quantity = mfQuantity
      oOrder.QuantityFilled = mfQuantityFilled
      oOrder.QuantityFilledLast = mfQuantityFilledLast
      oOrder.QuantityRemaining = mfQuantityRemaining
      oOrder.QuantityInPosition = mfQuantityInPosition
      oOrder.Replaceable = mbReplaceable
      oOrder.LimitPrice = mdLimitPrice
      oOrder.StopPrice = mdStopPrice
      oOrder.TimeInForce = mnTimeInForce
      oOrder.TimeLimit = mnTimeLimit
      oOrder.Submitted = mbSubmitted
      oOrder.StopLossType = mbStopLossType

      ' Only an option order with a contract gets a deep copy. An option order without a contract
      ' keeps the Nothing that was assigned above.
      If (mnSymbolType = enuSymbolType.Option) AndAlso moOption IsNot Nothing Then
         oOrder.OptionContract = moOption.Clone()
      End If

      ' These fields are set directly on the new instance, which is allowed inside the same class,
      ' because no setter logic is wanted for them.
      oOrder.mbMultiLeg = mbMultiLeg
      oOrder.mnNumMultiLegs = mnNumMultiLegs

      If (oOrder.mbMultiLeg) Then
         ' AddMultiLeg copies six leg values into a new leg object. The leg's option contract is
         ' still passed by reference, so cloned legs share their contracts with the source legs.
         For Each oMultiLeg As IMultiLeg In mlistMultiLegs
            oOrder.AddMultiLeg(oMultiLeg.Symbol, oMultiLeg.SymbolType, oMultiLeg.OrderAction, oMultiLeg.Quantity, oMultiLeg.LastPrice, oMultiLeg.OptionContract)
         Next oMultiLeg
         ' The description is copied only for multi-leg orders and otherwise stays Nothing on the
         ' copy.
         oOrder.msMultiLegDescription = msMultiLegDescription
      End If

      Return oOrder

   End Function

   ''' <summary>
   ''' Overwrites this order's fields with those of oOrderSource, keeping this instance's identity.
   ''' Callers holding a reference to it therefore see the new values. TimeLimit is not taken from
   ''' the source.
   ''' </summary>
   Private Sub CopyProperties(ByVal oOrderSource As IOrder) Implements IOrder.CopyProperties

      msAccountName = oOrderSource.AccountName
      msSymbol = oOrderSource.Symbol
      msCountry = oOrderSource.Country
      msExchange = oOrderSource.Exchange
      mnSymbolType = oOrderSource.SymbolType
      msUnderlyerSymbol = oOrderSource.UnderlyerSymbol
      msUnderlyerCountry = oOrderSource.UnderlyerCountry
      msUnderlyerExchange = oOrderSource.UnderlyerExchange
      mnUnderlyerSymbolType = oOrderSource.UnderlyerSymbolType
      mdPriceFactor = oOrderSource.PriceFactor
      mdMargin = oOrderSource.Margin
      mnPeriodicity = oOrderSource.Periodicity
      mnCompression = oOrderSource.Compression
      ' For option orders the reference is cleared here so that the later block builds a fresh
      ' COption and fills it from the source contract. Non-option orders share the source's
      ' contract reference instead.
      If (mnSymbolType = enuSymbolType.Option) Then
         moOption = Nothing
      Else
         moOption = oOrderSource.OptionContract
      End If
      mbAcknowledged = oOrderSource.Acknowledged
      mdBarExecutedDate = oOrderSource.BarExecutedDate
      mdBarSubmittedDate = oOrderSource.BarSubmittedDate
      mdLastPrice = oOrderSource.LastPrice
      mdLimitPrice = oOrderSource.LimitPrice
      mdStopPrice = oOrderSource.StopPrice
      mdTrailOffset = oOrderSource.TrailOffset
      mdExecutionDate = oOrderSource.ExecutionDate
      mdExecutionPrice = oOrderSource.ExecutionPrice
      msMessage = oOrderSource.Message
      mnOrderClass = oOrderSource.OrderClass
      mnOrderAction = oOrderSource.OrderAction
      mdOrderAtTime = oOrderSource.OrderAtTime
      mdOrderDate = oOrderSource.OrderDate
      ' When the source has no replaced order, this order keeps whatever replaced order it already
      ' had instead of clearing it.
      If oOrderSource.OrderBeingReplaced IsNot Nothing Then
         moOrderBeingReplaced = oOrderSource.OrderBeingReplaced.Clone()
      End If
      mnOrderEvent = oOrderSource.OrderEvent
      msOrderNumber = oOrderSource.OrderNumber
      mnOrderType = oOrderSource.OrderType
      mfQuantity = oOrderSource.Quantity
      mfQuantityFilled = oOrderSource.QuantityFilled
      mfQuantityFilledLast = oOrderSource.QuantityFilledLast
      mfQuantityRemaining = oOrderSource.QuantityRemaining
      mfQuantityInPosition = oOrderSource.QuantityInPosition
      mbReplaceable = oOrderSource.Replaceable
      msRoute = oOrderSource.Route
      mnTimeInForce = oOrderSource.TimeInForce
      msToken = oOrderSource.Token
      mbSubmitted = oOrderSource.Submitted
      mdCommission = oOrderSource.Commission
      mbStopLossType = oOrderSource.StopLossType

      ' The contract is filled in only after all the scalar fields are copied. mnSymbolType
      ' already holds the source's type at this point, so the check follows the source order.
      If (mnSymbolType = enuSymbolType.Option) Then
         If (moOption Is Nothing) Then
            moOption = New COption
         End If
         moOption.CopyProperties(oOrderSource.OptionContract)
      End If

      mbMultiLeg = oOrderSource.MultiLeg
      mnNumMultiLegs = oOrderSource.NumMultiLegs

      ' A source that is not multi-leg leaves the existing leg list and description untouched.
      ' Only the flag and the count are overwritten.
      If (mbMultiLeg) Then
         mlistMultiLegs.Clear()
         ' The loop is driven by NumMultiLegs, not by the source list's size. The source list must
         ' therefore hold at least that many legs. For example, a count of 3 reads items 0, 1 and
         ' 2.
         For nLegIndex As Integer = 0 To mnNumMultiLegs - 1
            Dim oMultiLeg As IMultiLeg = New CMultiLeg
            oMultiLeg.CopyProperties(oOrderSource.MultiLegs.Item(nLegIndex))
            ' Copied legs are added to the end of the list, which was emptied above.
            mlistMultiLegs.Add(oMultiLeg)
         Next
         msMultiLegDescription = oOrderSource.MultiLegDescription
      End If

   End Sub

   ''' <summary>
   ''' Reads fields in exactly the order ToBinary writes them. Changing, adding or removing a field
   ''' on one side shifts every later value on the other side.
   ''' </summary>
   Private Sub FromBinary(ByVal oReader As BinaryReader) Implements IOrder.FromBinary

      ' Strings go through CBinaryUtils in both directions, so that helper decides how an empty
      ' string or Nothing looks once it has been read back.
      msAccountName = CBinaryUtils.StringFromBinary(oReader)
      msSymbol = CBinaryUtils.StringFromBinary(oReader)
      msCountry = CBinaryUtils.StringFromBinary(oReader)
      msExchange = CBinaryUtils.StringFromBinary(oReader)
      ' Enumerations are stored as 16-bit integers and cast back here, so a stored value that no
      ' member defines still loads as a bare number.
      mnSymbolType = CType(oReader.ReadInt16(), enuSymbolType)
      msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
      msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
      msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
      mnUnderlyerSymbolType = CType(oReader.ReadInt16(), enuSymbolType)
      mnPeriodicity = CType(oReader.ReadInt16(), enuPeriodicity)
      mnCompression = oReader.ReadInt16()
      msOrderNumber = CBinaryUtils.StringFromBinary(oReader)
      msToken = CBinaryUtils.StringFromBinary(oReader)
      msMessage = CBinaryUtils.StringFromBinary(oReader)
      msRoute = CBinaryUtils.StringFromBinary(oReader)
      mnOrderClass = CType(oReader.ReadInt16(), IOrder.enuOrderClass)
      mnOrderAction = CType(oReader.ReadInt16(), IOrder.enuOrderAction)
      mnOrderType = CType(oReader.ReadInt16(), IOrder.enuOrderType)
      mnOrderEvent = CType(oReader.ReadInt16(), IOrder.enuOrderEvent)
      mnTimeInForce = CType(oReader.ReadInt16(), IOrder.enuTimeInForce)
      ' TimeLimit is the only 32-bit integer among the scalar fields, matching the Integer that
      ' ToBinary writes.
      mnTimeLimit = oReader.ReadInt32()
      mbAcknowledged = oReader.ReadBoolean()
      ' Dates are stored as OLE Automation doubles. For example, 1.5 reads back as 30 December
      ' 1899 plus one day and twelve hours, which is noon on 31 December 1899.
      mdBarExecutedDate = Date.FromOADate(oReader.ReadDouble())
      mdBarSubmittedDate = Date.FromOADate(oReader.ReadDouble())
      mdOrderDate = Date.FromOADate(oReader.ReadDouble())
      mdExecutionDate = Date.FromOADate(oReader.ReadDouble())
      mdOrderAtTime = Date.FromOADate(oReader.ReadDouble())
      mdExecutionPrice = oReader.ReadDouble()
      mdPriceFactor = oReader.ReadDouble()
      mdMargin = oReader.ReadDouble()
      mdLastPrice = oReader.ReadDouble()
      mdLimitPrice = oReader.ReadDouble()
      mdStopPrice = oReader.ReadDouble()
      ' The quantities are four-byte singles, while the prices and the commission are eight-byte
      ' doubles.
      mfQuantity = oReader.ReadSingle()
      mfQuantityFilled = oReader.ReadSingle()
      mdCommission = oReader.ReadDouble()
      mbSubmitted = oReader.ReadBoolean()
      ' No flag in the stream marks the option contract. Its presence is inferred from the symbol
      ' type just read, so both sides must agree on that rule.
      If (mnSymbolType = enuSymbolType.Option) Then
         moOption = New COption
         moOption.FromBinary(oReader)
      End If

      ' The flag and the count are always present. The leg records that follow are present only
      ' when the flag is True.
      mbMultiLeg = oReader.ReadBoolean()
      mnNumMultiLegs = oReader.ReadInt32()

      ' Legs are appended to the existing list without clearing it first, so the method expects an
      ' instance whose list is still empty.
      If (mbMultiLeg) Then
         For nLegIndex As Integer = 0 To mnNumMultiLegs - 1
            Dim oMultiLeg As IMultiLeg = New CMultiLeg
            oMultiLeg.FromBinary(oReader)
            mlistMultiLegs.Add(oMultiLeg)
         Next
      End If

   End Sub

   ''' <summary>
   ''' Writes this order's fields in the fixed order that FromBinary reads. The only fields with
   ''' presence depending on state are the option contract and the legs.
   ''' </summary>
   Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IOrder.ToBinary

      CBinaryUtils.StringToBinary(msAccountName, oWriter)
      CBinaryUtils.StringToBinary(msSymbol, oWriter)
      CBinaryUtils.StringToBinary(msCountry, oWriter)
      CBinaryUtils.StringToBinary(msExchange, oWriter)
      ' CShort narrows each enumeration to two bytes to match ReadInt16. A value outside the Int16
      ' range raises an OverflowException here.
      oWriter.Write(CShort(mnSymbolType))
      CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
      CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
      CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
      oWriter.Write(CShort(mnUnderlyerSymbolType))
      oWriter.Write(CShort(mnPeriodicity))
      ' mnCompression is already an Int16, so this call writes two bytes without a cast.
      oWriter.Write(mnCompression)
      CBinaryUtils.StringToBinary(msOrderNumber, oWriter)
      CBinaryUtils.StringToBinary(msToken, oWriter)
      CBinaryUtils.StringToBinary(msMessage, oWriter)
      CBinaryUtils.StringToBinary(msRoute, oWriter)
      oWriter.Write(CShort(mnOrderClass))
      oWriter.Write(CShort(mnOrderAction))
      oWriter.Write(CShort(mnOrderType))
      oWriter.Write(CShort(mnOrderEvent))
      oWriter.Write(CShort(mnTimeInForce))
      ' This writes four bytes, because mnTimeLimit is an Integer, and FromBinary reads it back
      ' with ReadInt32.
      oWriter.Write(mnTimeLimit)
      oWriter.Write(mbAcknowledged)
      ' ToOADate turns each date into a double that FromOADate reverses. The default mdOrderAtTime
      ' of 1 January 1970 is written the same way as any other date.
      oWriter.Write(mdBarExecutedDate.ToOADate())
      oWriter.Write(mdBarSubmittedDate.ToOADate())
      oWriter.Write(mdOrderDate.ToOADate())
      oWriter.Write(mdExecutionDate.ToOADate())
      oWriter.Write(mdOrderAtTime.ToOADate())
      oWriter.Write(mdExecutionPrice)
      oWriter.Write(mdPriceFactor)
      oWriter.Write(mdMargin)
      oWriter.Write(mdLastPrice)
      oWriter.Write(mdLimitPrice)
      oWriter.Write(mdStopPrice)
      oWriter.Write(mfQuantity)
      oWriter.Write(mfQuantityFilled)
      oWriter.Write(mdCommission)
      oWriter.Write(mbSubmitted)
      ' For option orders moOption must be set before writing, because the contract's own data is
      ' written next.
      If (mnSymbolType = enuSymbolType.Option) Then
         moOption.ToBinary(oWriter)
      End If

      oWriter.Write(mbMultiLeg)
      ' The stored count comes from mnNumMultiLegs, but the loop below writes every item in the
      ' list. The reader trusts the count, so the two must be equal for the stream to read back
      ' correctly.
      oWriter.Write(mnNumMultiLegs)
      If (mbMultiLeg) Then
         For Each oMultiLeg As IMultiLeg In mlistMultiLegs
            oMultiLeg.ToBinary(oWriter)
         Next
      End If

   End Sub

#End Region

#Region " Private & protected members "

   ''' <summary>
   ''' Symbol, Country, Exchange and several other strings start as empty strings. The Underlyer
   ''' strings, the account name and the multi-leg description start as Nothing, and the code above
   ''' handles that with String.Compare.
   ''' </summary>
   Private msSymbol As String = ""
   Private msCountry As String = ""
   Private msExchange As String = ""
   Private mnSymbolType As enuSymbolType
   Private msUnderlyerSymbol As String
   Private msUnderlyerCountry As String
   Private msUnderlyerExchange As String
   Private mnUnderlyerSymbolType As enuSymbolType
   Private mdPriceFactor As Double
   Private mdMargin As Double
   Private mnPeriodicity As enuPeriodicity
   Private mnCompression As Int16
   ''' <summary>
   ''' This reference may be shared with other orders or legs, depending on how it arrived (see
   ''' Clone and CopyProperties).
   ''' </summary>
   Private moOption As IOption
   Private msAccountName As String
   Private mdBarSubmittedDate As Date
   Private mdBarExecutedDate As Date
   Private mbAcknowledged As Boolean
   Private mdExecutionDate As Date
   Private mdExecutionPrice As Double
   Private mnOrderClass As IOrder.enuOrderClass
   Private mnOrderEvent As IOrder.enuOrderEvent
   Private mnOrderAction As IOrder.enuOrderAction
   Private mdOrderDate As Date
   ''' <summary>
   ''' This field always holds a clone made by the OrderBeingReplaced setter or by CopyProperties,
   ''' never the caller's instance.
   ''' </summary>
   Private moOrderBeingReplaced As IOrder
   Private msOrderNumber As String = ""
   Private mnOrderType As IOrder.enuOrderType
   Private mdLastPrice As Double
   Private mdCommission As Double
   Private mdTrailOffset As Double
   Private mfQuantity As Single
   Private mbReplaceable As Boolean
   Private msRoute As String = ""
   Private mfQuantityFilled As Single
   Private mfQuantityFilledLast As Single
   Private mfQuantityRemaining As Single
   Private mfQuantityInPosition As Single
   Private mdLimitPrice As Double
   Private mdStopPrice As Double
   Private mbStopLossType As Boolean
   ''' <summary>
   ''' Defaults to 1 January 1970 rather than Date.MinValue, so a new order serializes and compares
   ''' with that date.
   ''' </summary>
   Private mdOrderAtTime As Date = #1/1/1970#
   Private mnTimeInForce As IOrder.enuTimeInForce
   Private mnTimeLimit As Integer
   Private msToken As String = ""
   Private msMessage As String = ""
   Private msOrigTraderID As String = ""
   Private msRemoteID As String = ""
   Private msTraderID As String = ""
   Private mbSubmitted As Boolean
   Private mbMultiLeg As Boolean
   Private mnNumMultiLegs As Integer
   ''' <summary>
   ''' The list is created with each instance, so it is not Nothing unless the MultiLegs setter is
   ''' given Nothing. Its length is kept separately in mnNumMultiLegs.
   ''' </summary>
   Private mlistMultiLegs As New List(Of IMultiLeg)
   Private msMultiLegDescription As String

#End Region

#Region " Private & protected methods "

   ''' <summary>
   ''' Appends one new leg built from the given values. Clone uses it to rebuild the leg list. It
   ''' does not update mnNumMultiLegs, so callers set the count themselves.
   ''' </summary>
   Private Sub AddMultiLeg(ByVal sSymbol As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal nOrderAction As IOrder.enuOrderAction, _
                           ByVal fQuantity As Single, _
                           ByVal fLastPrice As Double, _
                           ByVal oOption As IOption)

      Dim oMultiLeg As IMultiLeg = New CMultiLeg

      oMultiLeg.Symbol = sSymbol
      oMultiLeg.SymbolType = nSymbolType
      oMultiLeg.OrderAction = nOrderAction
      oMultiLeg.Quantity = fQuantity
      oMultiLeg.LastPrice = fLastPrice
      ' The option contract is stored by reference, not copied.
      oMultiLeg.OptionContract = oOption
      mlistMultiLegs.Add(oMultiLeg)

   End Sub

#End Region

#Region " Public & friend members "

#Region " Interface properties "

   ''' <summary>
   ''' The interface properties are Private, so outside this class they are reached only through an
   ''' IOrder reference. Most of them store and return the field as is.
   ''' </summary>
   Private Property Symbol() As String Implements IOrder.Symbol
      Get
         Return msSymbol
      End Get
      Set(ByVal Value As String)
         msSymbol = Value
      End Set
   End Property

   Private Property Country() As String Implements IOrder.Country
      Get
         Return msCountry
      End Get
      Set(ByVal Value As String)
         msCountry = Value
      End Set
   End Property

   Private Property Exchange() As String Implements IOrder.Exchange
      Get
         Return msExchange
      End Get
      Set(ByVal Value As String)
         msExchange = Value
      End Set
   End Property

   Private Property SymbolType() As enuSymbolType Implements IOrder.SymbolType
      Get
         Return mnSymbolType
      End Get
      Set(ByVal Value As enuSymbolType)
         mnSymbolType = Value
      End Set
   End Property

   Private Property UnderlyerSymbol() As String Implements IOrder.UnderlyerSymbol
      Get
         Return msUnderlyerSymbol
      End Get
      Set(ByVal Value As String)
         msUnderlyerSymbol = Value
      End Set
   End Property

   Private Property UnderlyerCountry() As String Implements IOrder.UnderlyerCountry
      Get
         Return msUnderlyerCountry
      End Get
      Set(ByVal Value As String)
         msUnderlyerCountry = Value
      End Set
   End Property

   Private Property UnderlyerExchange() As String Implements IOrder.UnderlyerExchange
      Get
         Return msUnderlyerExchange
      End Get
      Set(ByVal Value As String)
         msUnderlyerExchange = Value
      End Set
   End Property

   Private Property UnderlyerSymbolType() As enuSymbolType Implements IOrder.UnderlyerSymbolType
      Get
         Return mnUnderlyerSymbolType
      End Get
      Set(ByVal Value As enuSymbolType)
         mnUnderlyerSymbolType = Value
      End Set
   End Property

   Private Property PriceFactor() As Double Implements IOrder.PriceFactor
      Get
         Return mdPriceFactor
      End Get
      Set(ByVal Value As Double)
         mdPriceFactor = Value
      End Set
   End Property

   Private Property Margin() As Double Implements IOrder.Margin
      Get
         Return mdMargin
      End Get
      Set(ByVal Value As Double)
         mdMargin = Value
      End Set
   End Property

   Private Property Periodicity() As enuPeriodicity Implements IOrder.Periodicity
      Get
         Return mnPeriodicity
      End Get
      Set(ByVal Value As enuPeriodicity)
         mnPeriodicity = Value
      End Set
   End Property

   Private Property Compression() As Short Implements IOrder.Compression
      Get
         Return mnCompression
      End Get
      Set(ByVal Value As Short)
         mnCompression = Value
      End Set
   End Property

   ''' <summary>
   ''' The contract is stored by reference. Clone and CopyProperties decide separately whether an
   ''' order gets its own copy.
   ''' </summary>
   Private Property OptionContract() As IOption Implements IOrder.OptionContract
      Get
         Return moOption
      End Get
      Set(ByVal Value As IOption)
         moOption = Value
      End Set
   End Property

   Private Property AccountName() As String Implements IOrder.AccountName
      Get
         Return msAccountName
      End Get
      Set(ByVal Value As String)
         msAccountName = Value
      End Set
   End Property

   Private Property BarSubmittedDate() As System.DateTime Implements IOrder.BarSubmittedDate
      Get
         Return mdBarSubmittedDate
      End Get
      Set(ByVal Value As System.DateTime)
         ' Both bar dates are passed through modBrokerSDK.CleanDate on every assignment, including
         ' the ones made by Clone. The stored value is therefore whatever CleanDate returns, not
         ' necessarily the value passed in. FromBinary and CopyProperties write the fields
         ' directly and skip this step.
         mdBarSubmittedDate = modBrokerSDK.CleanDate(Value)
      End Set
   End Property

   Private Property BarExecutedDate() As Date Implements IOrder.BarExecutedDate
      Get
         Return mdBarExecutedDate
      End Get
      Set(ByVal Value As Date)
         mdBarExecutedDate = modBrokerSDK.CleanDate(Value)
      End Set
   End Property

   Private Property Acknowledged() As Boolean Implements IOrder.Acknowledged
      Get
         Return mbAcknowledged
      End Get
      Set(ByVal Value As Boolean)
         mbAcknowledged = Value
      End Set
   End Property

   Private Property ExecutionDate() As Date Implements IOrder.ExecutionDate
      Get
         Return mdExecutionDate
      End Get
      Set(ByVal Value As Date)
         mdExecutionDate = Value
      End Set
   End Property

   Private Property ExecutionPrice() As Double Implements IOrder.ExecutionPrice
      Get
         Return mdExecutionPrice
      End Get
      Set(ByVal Value As Double)
         mdExecutionPrice = Value
      End Set
   End Property

   Private Property OrderClass() As IOrder.enuOrderClass Implements IOrder.OrderClass
      Get
         Return mnOrderClass
      End Get
      Set(ByVal Value As IOrder.enuOrderClass)
         mnOrderClass = Value
      End Set
   End Property

   Private Property OrderEvent() As IOrder.enuOrderEvent Implements IOrder.OrderEvent
      Get
         Return mnOrderEvent
      End Get
      Set(ByVal Value As IOrder.enuOrderEvent)
         mnOrderEvent = Value
      End Set
   End Property


   Private Property OrderAction() As IOrder.enuOrderAction Implements IOrder.OrderAction
      Get
         Return mnOrderAction
      End Get
      Set(ByVal Value As IOrder.enuOrderAction)
         mnOrderAction = Value
      End Set
   End Property

   Private Property OrderDate() As Date Implements IOrder.OrderDate
      Get
         Return mdOrderDate
      End Get
      Set(ByVal Value As Date)
         mdOrderDate = Value
      End Set
   End Property

   Private Property OrderBeingReplaced() As IOrder Implements IOrder.OrderBeingReplaced
      Get
         Return moOrderBeingReplaced
      End Get
      Set(ByVal Value As IOrder)
         ' Assigning Nothing is ignored, so once a replaced order is set, this property cannot
         ' clear it. A non-Nothing value is cloned, so later changes to the caller's order do not
         ' reach this one.
         If Value IsNot Nothing Then
            moOrderBeingReplaced = Value.Clone
         End If
      End Set
   End Property
   Private Property OrderNumber() As String Implements IOrder.OrderNumber
      Get
         Return msOrderNumber
      End Get
      Set(ByVal Value As String)
         ' Nothing becomes an empty string, which keeps the instance-method comparison in
         ' CompareTo working for this field. Route, Token and Message use the same rule.
         If Value IsNot Nothing Then
            msOrderNumber = Value
         Else
            msOrderNumber = ""
         End If
      End Set
   End Property


   Private Property OrderType() As IOrder.enuOrderType Implements IOrder.OrderType
      Get
         Return mnOrderType
      End Get
      Set(ByVal Value As IOrder.enuOrderType)
         mnOrderType = Value
      End Set
   End Property

   ''' <summary>
   ''' This is the only interface property declared Friend, so code in the same assembly can also
   ''' use it directly on a COrder.
   ''' </summary>
   Friend Property TimeLimit() As Integer Implements IOrder.TimeLimit
      Get
         Return mnTimeLimit
      End Get
      Set(ByVal nTimeLimit As Integer)
         mnTimeLimit = nTimeLimit
      End Set
   End Property

   Private Property LastPrice() As Double Implements IOrder.LastPrice
      Get
         Return mdLastPrice
      End Get
      Set(ByVal Value As Double)
         mdLastPrice = Value
      End Set
   End Property

   Private Property Commission() As Double Implements IOrder.Commission
      Get
         Return mdCommission
      End Get
      Set(ByVal Value As Double)
         mdCommission = Value
      End Set
   End Property

   Private Property TrailOffset() As Double Implements IOrder.TrailOffset
      Get
         Return mdTrailOffset
      End Get
      Set(ByVal Value As Double)
         mdTrailOffset = Value
      End Set
   End Property

   Private Property Quantity() As Single Implements IOrder.Quantity
      Get
         Return mfQuantity
      End Get
      Set(ByVal Value As Single)
         mfQuantity = Value
      End Set
   End Property

   Private Property Replaceable() As Boolean Implements IOrder.Replaceable
      Get
         Return mbReplaceable
      End Get
      Set(ByVal Value As Boolean)
         mbReplaceable = Value
      End Set
   End Property

   Private Property Route() As String Implements IOrder.Route
      Get
         Return msRoute
      End Get
      Set(ByVal Value As String)
         If Value IsNot Nothing Then
            msRoute = Value
         Else
            msRoute = ""
         End If
      End Set
   End Property

   Private Property QuantityFilled() As Single Implements IOrder.QuantityFilled
      Get
         Return mfQuantityFilled
      End Get
      Set(ByVal Value As Single)
         mfQuantityFilled = Value
      End Set
   End Property

   Private Property QuantityFilledLast() As Single Implements IOrder.QuantityFilledLast
      Get
         Return mfQuantityFilledLast
      End Get
      Set(ByVal Value As Single)
         mfQuantityFilledLast = Value
      End Set
   End Property

   Private Property QuantityRemaining() As Single Implements IOrder.QuantityRemaining
      Get
         Return mfQuantityRemaining
      End Get
      Set(ByVal Value As Single)
         mfQuantityRemaining = Value
      End Set
   End Property

   Private Property QuantityInPosition() As Single Implements IOrder.QuantityInPosition
      Get
         Return mfQuantityInPosition
      End Get
      Set(ByVal Value As Single)
         mfQuantityInPosition = Value
      End Set
   End Property

   Private Property LimitPrice() As Double Implements IOrder.LimitPrice
      Get
         Return mdLimitPrice
      End Get
      Set(ByVal Value As Double)
         mdLimitPrice = Value
      End Set
   End Property

   Private Property StopPrice() As Double Implements IOrder.StopPrice
      Get
         Return mdStopPrice
      End Get
      Set(ByVal Value As Double)
         mdStopPrice = Value
      End Set
   End Property

   Private Property StopLossType() As Boolean Implements IOrder.StopLossType
      Get
         Return mbStopLossType
      End Get
      Set(ByVal Value As Boolean)
         mbStopLossType = Value
      End Set
   End Property

   Private Property OrderAtTime() As Date Implements IOrder.OrderAtTime
      Get
         Return mdOrderAtTime
      End Get
      Set(ByVal Value As Date)
         mdOrderAtTime = Value
      End Set
   End Property


   Private Property TimeInForce() As IOrder.enuTimeInForce Implements IOrder.TimeInForce
      Get
         Return mnTimeInForce
      End Get
      Set(ByVal Value As IOrder.enuTimeInForce)
         mnTimeInForce = Value
      End Set
   End Property

   Private Property Token() As String Implements IOrder.Token
      Get
         Return msToken
      End Get
      Set(ByVal Value As String)
         If Value IsNot Nothing Then
            msToken = Value
         Else
            msToken = ""
         End If
      End Set
   End Property

   Private Property Message() As String Implements IOrder.Message
      Get
         Return msMessage
      End Get
      Set(ByVal Value As String)
         If Value IsNot Nothing Then
            msMessage = Value
         Else
            msMessage = ""
         End If
      End Set
   End Property
   Private Property Submitted() As Boolean Implements IOrder.Submitted
      Get
         Return mbSubmitted
      End Get
      Set(ByVal Value As Boolean)
         mbSubmitted = Value
      End Set
   End Property
   Private Property MultiLeg() As Boolean Implements IOrder.MultiLeg
      Get
         Return mbMultiLeg
      End Get
      Set(ByVal Value As Boolean)
         mbMultiLeg = Value
      End Set
   End Property

   ''' <summary>
   ''' The count is stored as given and is not checked against the list. CompareTo, CopyProperties,
   ''' FromBinary and ToBinary all rely on it matching the actual number of legs.
   ''' </summary>
   Private Property NumMultiLegs() As Integer Implements IOrder.NumMultiLegs
      Get
         Return mnNumMultiLegs
      End Get
      Set(ByVal Value As Integer)
         mnNumMultiLegs = Value
      End Set
   End Property

   Private Property MultiLegs() As List(Of IMultiLeg) Implements IOrder.MultiLegs
      Get
         Return mlistMultiLegs
      End Get
      Set(ByVal Value As List(Of IMultiLeg))
         ' The caller's list is stored by reference, so later changes the caller makes to that
         ' list show up in this order.
         mlistMultiLegs = Value
      End Set
   End Property

   Private Property MultiLegDescription() As String Implements IOrder.MultiLegDescription
      Get
         Return msMultiLegDescription
      End Get
      Set(ByVal Value As String)
         msMultiLegDescription = Value
      End Set
   End Property
#End Region


#End Region

End Class
