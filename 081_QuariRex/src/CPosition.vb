' Holds one trading position: its identity, instrument, quantities, prices, P&L figures and a list
' of transactions kept in date order. Most members implement IPosition privately, so callers reach
' them only through an IPosition reference; TotalValue, CompareTo and OptionChainLastUpdated are
' public. Every transaction enters through AddTransaction, which Clone, CopyProperties and
' FromBinary also use, so the list is re-sorted after each insert. ToBinary and FromBinary share
' one field layout that must stay in step. The option contract is serialized, cloned and copied
' only when the symbol type is enuOption.
Imports CallaRo

Public Class CPosition
    Inherits MarshalByRefObject

    Implements IPosition

    'Store some values in temp variables; this software does not support
    'these, but access is provided for outside clients which want to maintain and
    'access position information in their own ways.  No error checking is performed
    'when assigning this information; it is up to the caller to determine the meaning.
    Private msManagerID As String
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until set; CompareTo compares it with
    ''' String.Compare, which accepts Nothing, rather than calling a method on the field.
    ''' </summary>
    Private msAccountName As String
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String = ""
    Private msUnderlyerCountry As String = ""
    Private msUnderlyerExchange As String = ""
    Private mnUnderlyerSymbolType As enuSymbolType
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Read, written or cloned only when mnSymbolType is enuOption; FromBinary replaces it with a
    ''' new COption, while CopyProperties reuses an existing instance and fills it in place.
    ''' </summary>
    Private moOption As IOption
    Private msMemo As String = ""
    Private mnAdvisor As Integer
    Private mdEntryDate As Date
    Private mdExitDate As Date
    ''' <summary>
    ''' The BarEntryDate and BarExitDate setters pass values through modBrokerSDK.CleanDate, but
    ''' FromBinary and CopyProperties assign these two fields directly, so values arriving by those
    ''' paths are stored as given.
    ''' </summary>
    Private mdBarEntryDate As Date
    Private mdBarExitDate As Date

    'Global variables
    Private mfAggregateQuantity As Single
    ''' <summary>
    ''' ToBinary never writes the aggregate quantity, so FromBinary rebuilds it as closeable plus
    ''' pending buy minus pending sell; for example 100 closeable, 20 pending buy and 50 pending
    ''' sell load as 70.
    ''' </summary>
    Private mfCloseableQuantity As Single
    Private mdEntryPrice As Double
    Private mdExitPrice As Double
    Private mdStrikePrice As Double
    ''' <summary>
    ''' Overwritten by each TotalValue call as well as by the LastPrice setter, so its value depends
    ''' on which ran last; it takes part in CompareTo, Clone and serialization.
    ''' </summary>
    Private mdLastPrice As Double
    Private mfPendingBuyQuantity As Single
    Private mfPendingSellQuantity As Single
    Private mdCurrentPL As Double
    Private mdCurrentPLPercent As Double
    Private mdInvestment As Double
    Private mdRealizedPL As Double
    Private mdCurrentCommission As Double
    Private mnBarsInTrade As Integer
    ''' <summary>
    ''' Backs the public OptionChainLastUpdated property only; Clone, CopyProperties, CompareTo,
    ''' ToBinary and FromBinary all leave it out.
    ''' </summary>
    Private mdOptionChainLastUpdated As DateTime

    'Tracks the information required to execute the trade
    Private matTransactions() As IPosition.TypePositionTransaction = {}

    ''' <summary>
    ''' Only ManagerID gets an explicit value here, an empty string; AccountName keeps Nothing, and
    ''' the transaction array is already an empty array rather than Nothing, so NumTransactions and
    ''' AddTransaction can read its Length straight away.
    ''' </summary>
    Public Sub New()
        msManagerID = ""
    End Sub

    'Calculates the total value of this position.
    Public Function TotalValue(dLastPrice As Double) As Double

        'Store this so we don't have to pass it to other functions.
        mdLastPrice = dLastPrice

        ' Multiplies the price by the aggregate quantity, with an extra factor of 100 for
        ' enuOption positions; stocks and every other symbol type share the plain product. For
        ' example 3 option contracts at 2.50 give 750, while 3 shares at 2.50 give 7.5.
        If mnSymbolType = enuSymbolType.enuStock Then
            Return dLastPrice * mfAggregateQuantity
        ElseIf mnSymbolType = enuSymbolType.enuOption Then
            Return dLastPrice * mfAggregateQuantity * 100
        Else
            Return dLastPrice * mfAggregateQuantity
        End If

    End Function

    ''' <summary>
    ''' Orders two positions field by field and stops at the first difference, ending with the
    ''' underlyer fields and then the option contract. Each step calls CompareTo on the other
    ''' position's value with this instance's field as the argument, so 1 means the other position's
    ''' value is the larger. Nothing, or an object that is not an IPosition, gives -1.
    ''' </summary>
    Public Function CompareTo(oObject As Object) As Integer Implements IComparable.CompareTo

        Dim oPosition As IPosition
        Dim nResult As Integer

        If oObject Is Nothing Then
            Return -1
        ElseIf Not (TypeOf oObject Is IPosition) Then
            Return -1
        End If

        oPosition = CType(oObject, IPosition)

        ' String.CompareTo is culture-sensitive, so the string fields here follow the current
        ' culture's ordering rather than ordinal order.
        nResult = oPosition.ManagerID.CompareTo(msManagerID)
        If nResult <> 0 Then Return nResult
        nResult = String.Compare(oPosition.AccountName, msAccountName)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.AggregateQuantity.CompareTo(mfAggregateQuantity)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.BarEntryDate.CompareTo(mdBarEntryDate)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.BarExitDate.CompareTo(mdBarExitDate)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.BarsInTrade.CompareTo(mnBarsInTrade)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.CloseableQuantity.CompareTo(mfCloseableQuantity)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Compression.CompareTo(mnCompression)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Country.CompareTo(msCountry)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.CurrentCommission.CompareTo(mdCurrentCommission)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.CurrentPL.CompareTo(mdCurrentPL)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.CurrentPLPercent.CompareTo(mdCurrentPLPercent)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Investment.CompareTo(mdInvestment)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.EntryDate.CompareTo(mdEntryDate)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.EntryPrice.CompareTo(mdEntryPrice)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Exchange.CompareTo(msExchange)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.ExitDate.CompareTo(mdExitDate)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.ExitPrice.CompareTo(mdExitPrice)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.LastPrice.CompareTo(mdLastPrice)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Margin.CompareTo(mdMargin)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Memo.CompareTo(msMemo)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Advisor.CompareTo(mnAdvisor)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.PendingBuyQuantity.CompareTo(mfPendingBuyQuantity)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.PendingSellQuantity.CompareTo(mfPendingSellQuantity)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Periodicity.CompareTo(mnPeriodicity)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.PriceFactor.CompareTo(mdPriceFactor)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.RealizedPL.CompareTo(mdRealizedPL)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.Symbol.CompareTo(msSymbol)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.SymbolType.CompareTo(mnSymbolType)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.UnderlyerCountry.CompareTo(msUnderlyerCountry)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.UnderlyerExchange.CompareTo(msUnderlyerExchange)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.UnderlyerSymbol.CompareTo(msUnderlyerSymbol)
        If nResult <> 0 Then Return nResult
        nResult = oPosition.UnderlyerSymbolType.CompareTo(mnUnderlyerSymbolType)
        If nResult <> 0 Then Return nResult

        ' Reached only when every field above is equal, so nResult is 0 here; when both sides hold
        ' a contract they are compared through IComparable, otherwise the checks below decide the
        ' order.
        If Not oPosition.OptionContract Is Nothing AndAlso Not moOption Is Nothing Then
            nResult = CType(oPosition.OptionContract, IComparable).CompareTo(moOption)
            If nResult <> 0 Then Return nResult
        End If

        ' When only one side has an option contract the result depends on which side it is, so the
        ' ordering stays symmetric in that case.
        If Not oPosition.OptionContract Is Nothing AndAlso moOption Is Nothing Then Return 1
        If Not moOption Is Nothing AndAlso oPosition.OptionContract Is Nothing Then Return -1

        ' With all fields equal and neither side holding a contract, or with both contracts
        ' comparing equal, this returns 0.
        Return nResult

    End Function

    'Make a copy of this object.
    Private Function Clone() As IPosition Implements IPosition.Clone

        ' Fills a new CPosition through its IPosition setters rather than its fields, so the bar
        ' dates pass through CleanDate again and a Nothing memo becomes an empty string.
        ' OptionChainLastUpdated is not carried over.
        Dim oPosition As New CPosition()
        Dim pTran As IPosition.TypePositionTransaction

        oPosition.ManagerID = msManagerID
        oPosition.AccountName = msAccountName
        oPosition.Symbol = msSymbol
        oPosition.Country = msCountry
        oPosition.Exchange = msExchange
        oPosition.SymbolType = mnSymbolType
        oPosition.UnderlyerSymbol = msUnderlyerSymbol
        oPosition.UnderlyerCountry = msUnderlyerCountry
        oPosition.UnderlyerExchange = msUnderlyerExchange
        oPosition.UnderlyerSymbolType = mnUnderlyerSymbolType
        oPosition.PriceFactor = mdPriceFactor
        oPosition.Margin = mdMargin
        oPosition.Memo = msMemo
        oPosition.Advisor = mnAdvisor
        oPosition.Periodicity = mnPeriodicity
        oPosition.Compression = mnCompression
        oPosition.BarsInTrade = mnBarsInTrade
        oPosition.AggregateQuantity = mfAggregateQuantity
        oPosition.CloseableQuantity = mfCloseableQuantity
        oPosition.CurrentPL = mdCurrentPL
        oPosition.CurrentPLPercent = mdCurrentPLPercent
        oPosition.Investment = mdInvestment
        oPosition.BarEntryDate = mdBarEntryDate
        oPosition.BarExitDate = mdBarExitDate
        oPosition.EntryDate = mdEntryDate
        oPosition.EntryPrice = mdEntryPrice
        oPosition.ExitDate = mdExitDate
        oPosition.ExitPrice = mdExitPrice
        oPosition.LastPrice = mdLastPrice
        oPosition.PendingBuyQuantity = mfPendingBuyQuantity
        oPosition.PendingSellQuantity = mfPendingSellQuantity
        oPosition.RealizedPL = mdRealizedPL
        oPosition.CurrentCommission = mdCurrentCommission

        ' Transactions are replayed through AddTransaction, which re-sorts after each one; an
        ' unnumbered entry whose date equals the one added just before it is stored one second
        ' later in the copy.
        If Not matTransactions Is Nothing AndAlso matTransactions.Length > 0 Then
            For Each pTran In matTransactions
                oPosition.AddTransaction(pTran.sOrderNumber, pTran.dTransDate, pTran.nOrderAction, pTran.nOrderType, pTran.bMultiLeg, pTran.fQuantity, pTran.dPrice, pTran.dCommission, pTran.dFees, pTran.dAmount)
            Next
        End If

        ' The contract is cloned only for option positions; for any other type the copy's contract
        ' stays Nothing even if this position holds one.
        If mnSymbolType = enuSymbolType.enuOption Then
            oPosition.OptionContract = moOption.Clone()
        End If

        Return oPosition

    End Function

    Private Sub CopyProperties(oPositionSource As IPosition) Implements IPosition.CopyProperties

        ' Overwrites this position by assigning fields directly, so no setter logic runs: bar
        ' dates skip CleanDate and a Nothing memo stays Nothing. The source's Investment and
        ' CurrentPLPercent come across, but OptionChainLastUpdated does not.
        msManagerID = oPositionSource.ManagerID
        msAccountName = oPositionSource.AccountName
        msSymbol = oPositionSource.Symbol
        msCountry = oPositionSource.Country
        msExchange = oPositionSource.Exchange
        mnSymbolType = oPositionSource.SymbolType
        msUnderlyerSymbol = oPositionSource.UnderlyerSymbol
        msUnderlyerCountry = oPositionSource.UnderlyerCountry
        msUnderlyerExchange = oPositionSource.UnderlyerExchange
        mnUnderlyerSymbolType = oPositionSource.UnderlyerSymbolType
        mdPriceFactor = oPositionSource.PriceFactor
        mdMargin = oPositionSource.Margin
        msMemo = oPositionSource.Memo
        mnAdvisor = oPositionSource.Advisor
        mnPeriodicity = oPositionSource.Periodicity
        mnCompression = oPositionSource.Compression
        mfAggregateQuantity = oPositionSource.AggregateQuantity
        mfCloseableQuantity = oPositionSource.CloseableQuantity
        mfPendingBuyQuantity = oPositionSource.PendingBuyQuantity
        mfPendingSellQuantity = oPositionSource.PendingSellQuantity
        mdBarEntryDate = oPositionSource.BarEntryDate
        mdBarExitDate = oPositionSource.BarExitDate
        mdEntryDate = oPositionSource.EntryDate
        mdEntryPrice = oPositionSource.EntryPrice
        mdExitDate = oPositionSource.ExitDate
        mdExitPrice = oPositionSource.ExitPrice
        mdLastPrice = oPositionSource.LastPrice
        mnBarsInTrade = oPositionSource.BarsInTrade
        mdRealizedPL = oPositionSource.RealizedPL
        mdCurrentPL = oPositionSource.CurrentPL
        mdCurrentPLPercent = oPositionSource.CurrentPLPercent
        mdInvestment = oPositionSource.Investment
        mdCurrentCommission = oPositionSource.CurrentCommission

        'Get rid of all the transactions.
        matTransactions = {}
        ' Clearing first makes the list match the source instead of merging into it; each source
        ' entry goes back through AddTransaction, which re-sorts and may shift an unnumbered entry
        ' by one second when its date equals the previous one.
        If oPositionSource.NumTransactions > 0 Then
            For Each pTran In oPositionSource.Transactions
                AddTransaction(pTran.sOrderNumber, pTran.dTransDate, pTran.nOrderAction, pTran.nOrderType, pTran.bMultiLeg, pTran.fQuantity, pTran.dPrice, pTran.dCommission, pTran.dFees, pTran.dAmount)
            Next
        End If

        'If the symbol type is option, get the option contract
        If mnSymbolType = enuSymbolType.enuOption Then
            ' An existing contract object is filled in place, so any other holder of that
            ' reference sees the new values; for non-option types the current contract is left
            ' untouched.
            If moOption Is Nothing Then
                moOption = New COption
            End If
            moOption.CopyProperties(oPositionSource.OptionContract)
        End If

    End Sub

    Private Sub FromBinary(oReader As System.IO.BinaryReader) Implements IPosition.FromBinary

        ' Reads fields in exactly the order ToBinary writes them; a change to either method must
        ' be mirrored in the other, or every later field is misread. Dates arrive as OLE
        ' Automation doubles converted with Date.FromOADate, and enum fields arrive as 16-bit
        ' integers.
        Dim nStatPos2 As Integer
        Dim nNumT As Integer
        Dim pTran As IPosition.TypePositionTransaction

        'Get the items that should be first.
        msManagerID = CBinaryUtils.StringFromBinary(oReader)
        msAccountName = CBinaryUtils.StringFromBinary(oReader)

        'Now get the rest of the data.
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = oReader.ReadInt16()
        msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
        mnUnderlyerSymbolType = oReader.ReadInt16()
        mnPeriodicity = oReader.ReadInt16()
        mnCompression = oReader.ReadInt16()
        mdBarEntryDate = Date.FromOADate(oReader.ReadDouble())
        mdBarExitDate = Date.FromOADate(oReader.ReadDouble())
        mdEntryDate = Date.FromOADate(oReader.ReadDouble())
        mdExitDate = Date.FromOADate(oReader.ReadDouble())
        mfCloseableQuantity = oReader.ReadSingle()
        mfPendingBuyQuantity = oReader.ReadSingle()
        mfPendingSellQuantity = oReader.ReadSingle()
        mfAggregateQuantity = mfCloseableQuantity + mfPendingBuyQuantity - mfPendingSellQuantity
        mdPriceFactor = oReader.ReadDouble()
        mdMargin = oReader.ReadDouble()
        mdEntryPrice = oReader.ReadDouble()
        mdExitPrice = oReader.ReadDouble()
        mdCurrentPL = oReader.ReadDouble()
        mdRealizedPL = oReader.ReadDouble()
        mdCurrentCommission = oReader.ReadDouble()
        mdLastPrice = oReader.ReadDouble()
        ' BarsInTrade, Investment and CurrentPLPercent are not in the stream, so they keep
        ' whatever value this instance already held.
        mnAdvisor = oReader.ReadInt32
        msMemo = CBinaryUtils.StringFromBinary(oReader)

        'Get the transactions.
        nNumT = oReader.ReadInt32
        ' Loaded transactions are added to any entries already held; the array is not emptied
        ' first. Fees are not part of the stream: ToBinary writes no dFees, and none is read here.
        For nStatPos2 = 0 To nNumT - 1
            With pTran
                .sOrderNumber = CBinaryUtils.StringFromBinary(oReader)
                .dTransDate = Date.FromOADate(oReader.ReadDouble())
                .nOrderAction = oReader.ReadInt16
                .nOrderType = oReader.ReadInt16
                .fQuantity = oReader.ReadSingle()
                .dPrice = oReader.ReadDouble()
                .dCommission = oReader.ReadDouble()
                .dAmount = oReader.ReadDouble()
                .bMultiLeg = oReader.ReadBoolean()

                'Force the dates to be the same as for the entry and exit.
                If nStatPos2 = 0 AndAlso modBrokerSDK.CleanDate(mdEntryDate) = modBrokerSDK.CleanDate(pTran.dTransDate) AndAlso mdEntryDate <> pTran.dTransDate Then
                    mdEntryDate = pTran.dTransDate
                ElseIf nStatPos2 = nNumT - 1 AndAlso modBrokerSDK.CleanDate(mdExitDate) = modBrokerSDK.CleanDate(pTran.dTransDate) AndAlso mdExitDate <> pTran.dTransDate Then
                    mdExitDate = pTran.dTransDate
                End If
            End With

            'Add this transaction.
            AddTransaction(pTran.sOrderNumber, pTran.dTransDate, pTran.nOrderAction, pTran.nOrderType, pTran.bMultiLeg, _
                pTran.fQuantity, pTran.dPrice, pTran.dCommission, pTran.dFees, pTran.dAmount)
        Next

        'If this security trades option... read in that information
        If mnSymbolType = enuSymbolType.enuOption Then
            ' The option block follows the transactions only when the symbol type just read is
            ' enuOption, matching ToBinary; otherwise any contract already held is left in place.
            moOption = New COption
            moOption.FromBinary(oReader)
        End If

    End Sub

    Private Sub ToBinary(oWriter As System.IO.BinaryWriter) Implements IPosition.ToBinary

        ' Writes the layout FromBinary reads back: strings through CBinaryUtils, enums narrowed to
        ' Short and dates as OLE Automation doubles. The aggregate quantity is omitted because the
        ' reader derives it; BarsInTrade, Investment, CurrentPLPercent and OptionChainLastUpdated
        ' are not stored.
        CBinaryUtils.StringToBinary(msManagerID, oWriter)
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        oWriter.Write(CShort(mnSymbolType))
        CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
        oWriter.Write(CShort(mnUnderlyerSymbolType))
        oWriter.Write(CShort(mnPeriodicity))
        ' mnCompression is already a Short, so this writes two bytes, matching the ReadInt16 in
        ' FromBinary.
        oWriter.Write(mnCompression)
        oWriter.Write(mdBarEntryDate.ToOADate())
        oWriter.Write(mdBarExitDate.ToOADate())
        oWriter.Write(mdEntryDate.ToOADate())
        oWriter.Write(mdExitDate.ToOADate())
        oWriter.Write(mfCloseableQuantity)
        oWriter.Write(mfPendingBuyQuantity)
        oWriter.Write(mfPendingSellQuantity)
        oWriter.Write(mdPriceFactor)
        oWriter.Write(mdMargin)
        oWriter.Write(mdEntryPrice)
        oWriter.Write(mdExitPrice)
        oWriter.Write(mdCurrentPL)
        oWriter.Write(mdRealizedPL)
        oWriter.Write(mdCurrentCommission)
        oWriter.Write(mdLastPrice)
        oWriter.Write(mnAdvisor)
        CBinaryUtils.StringToBinary(msMemo, oWriter)

        'Write the transactions.
        oWriter.Write(matTransactions.Length)
        ' The count goes out as a 32-bit integer ahead of the entries; each entry is then written
        ' in the field order FromBinary reads, without dFees.
        For Each pTran As IPosition.TypePositionTransaction In matTransactions
            CBinaryUtils.StringToBinary(pTran.sOrderNumber, oWriter)
            oWriter.Write(pTran.dTransDate.ToOADate())
            oWriter.Write(CShort(pTran.nOrderAction))
            oWriter.Write(CShort(pTran.nOrderType))
            oWriter.Write(pTran.fQuantity)
            oWriter.Write(pTran.dPrice)
            oWriter.Write(pTran.dCommission)
            oWriter.Write(pTran.dAmount)
            oWriter.Write(pTran.bMultiLeg)
        Next

        ' The reader decides whether to read this block from the symbol type written earlier, so
        ' this condition must match the one in FromBinary.
        If mnSymbolType = enuSymbolType.enuOption Then
            moOption.ToBinary(oWriter)
        End If

    End Sub

    Private Sub AddTransaction(sOrderNumber As String, dTransDate As DateTime, nOrderAction As IOrder.enuOrderAction, nOrderType As IOrder.enuOrderType, bMultiLeg As Boolean, fQuantity As Single, dPrice As Double, dCommission As Double, dFees As Double, dAmount As Double) Implements IPosition.AddTransaction

        ' Appends one entry and then re-sorts the whole array by date, so the array is in
        ' ascending date order after every call, and index positions seen by callers can shift
        ' with each insertion. A Nothing order number is stored as an empty string.
        Dim oTrans As New IPosition.TypePositionTransaction()

        If sOrderNumber Is Nothing Then
            oTrans.sOrderNumber = ""
        Else
            oTrans.sOrderNumber = sOrderNumber
        End If

        oTrans.dTransDate = dTransDate
        oTrans.nOrderAction = nOrderAction
        oTrans.nOrderType = nOrderType
        oTrans.bMultiLeg = bMultiLeg
        oTrans.fQuantity = fQuantity
        oTrans.dPrice = dPrice
        oTrans.dCommission = dCommission
        oTrans.dFees = dFees
        oTrans.dAmount = dAmount

        'Increment the date; otherwise, you can never have two transactions on
        'the same date (something that happens all the time).
        If oTrans.sOrderNumber.Length = 0 AndAlso matTransactions.Length > 0 AndAlso matTransactions(matTransactions.Length - 1).dTransDate = oTrans.dTransDate Then
            oTrans.dTransDate = dTransDate.AddSeconds(1.0)
        End If
        ' The new upper bound equals the old length, so the array grows by exactly one slot, which
        ' the next line fills.
        ReDim Preserve matTransactions(matTransactions.Length)
        matTransactions(matTransactions.Length - 1) = oTrans

        ' Array.Sort is not stable, so entries with equal dates may change their relative order on
        ' any sort.
        Array.Sort(matTransactions, AddressOf SortByDateAsc)

    End Sub

    ''' <summary>
    ''' The index refers to the current sorted order, and the re-sort afterwards can move the edited
    ''' entry, so indexes held by callers may no longer point to the same transaction. The multi-leg
    ''' flag and fees are not taken as arguments; the replaced entry keeps its existing values for them.
    ''' Unlike AddTransaction, no one-second shift is applied to equal dates.
    ''' </summary>
    Private Sub EditTransaction(nTransNumber As Integer, sOrderNumber As String, dTransDate As DateTime, nOrderAction As IOrder.enuOrderAction, nOrderType As IOrder.enuOrderType, fQuantity As Single, dPrice As Double, dCommission As Double, dAmount As Double) Implements IPosition.EditTransaction

        Dim oTrans As New IPosition.TypePositionTransaction()

        If sOrderNumber Is Nothing Then
            oTrans.sOrderNumber = ""
        Else
            oTrans.sOrderNumber = sOrderNumber
        End If

        oTrans.dTransDate = dTransDate
        oTrans.nOrderAction = nOrderAction
        oTrans.nOrderType = nOrderType
        oTrans.fQuantity = fQuantity
        oTrans.dPrice = dPrice
        oTrans.dCommission = dCommission
        oTrans.dAmount = dAmount
        ' The old entry's multi-leg flag and fees must be read before the assignment below
        ' overwrites that slot.
        oTrans.bMultiLeg = matTransactions(nTransNumber).bMultiLeg
        oTrans.dFees = matTransactions(nTransNumber).dFees
        matTransactions(nTransNumber) = oTrans

        ' Sorting after the replacement keeps the ascending date order that AddTransaction
        ' maintains.
        Array.Sort(matTransactions, AddressOf SortByDateAsc)

    End Sub

    Private Sub DeleteTransaction(nTransNumber As Integer) Implements IPosition.DeleteTransaction

        Dim nPos As Integer

        ' Shifts each later entry down one slot and then drops the last slot, so the remaining
        ' entries keep their sorted order without a re-sort; deleting index 1 of three entries
        ' moves entry 2 into slot 1 and leaves two.
        For nPos = nTransNumber To matTransactions.Length - 2
            matTransactions(nPos) = matTransactions(nPos + 1)
        Next

        'Get rid of extra memory.
        ReDim Preserve matTransactions(matTransactions.Length - 2)

    End Sub

    ''' <summary>
    ''' Comparison used by Array.Sort: earlier dates sort first, and equal dates return 0.
    ''' </summary>
    Private Shared Function SortByDateAsc(oX As IPosition.TypePositionTransaction, oY As IPosition.TypePositionTransaction) As Integer

        Return oX.dTransDate.CompareTo(oY.dTransDate)

    End Function

#Region "Properties"

    ''' <summary>
    ''' Each IPosition property here is Private, so it is reachable only through an IPosition
    ''' reference; most just read or write the backing field.
    ''' </summary>
    Private Property ManagerID As String Implements IPosition.ManagerID
        Get
            Return msManagerID
        End Get
        Set(ByVal value As String)
            msManagerID = value
        End Set
    End Property

    Private Property AccountName As String Implements IPosition.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal value As String)
            msAccountName = value
        End Set
    End Property

    Private Property Symbol As String Implements IPosition.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal value As String)
            msSymbol = value
        End Set
    End Property

    Private Property Country As String Implements IPosition.Country
        Get
            Return msCountry
        End Get
        Set(ByVal value As String)
            msCountry = value
        End Set
    End Property

    Private Property Exchange As String Implements IPosition.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal value As String)
            msExchange = value
        End Set
    End Property

    Private Property SymbolType As enuSymbolType Implements IPosition.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property

    Private Property UnderlyerSymbol As String Implements IPosition.UnderlyerSymbol
        Get
            Return msUnderlyerSymbol
        End Get
        Set(ByVal value As String)
            msUnderlyerSymbol = value
        End Set
    End Property

    Private Property UnderlyerCountry As String Implements IPosition.UnderlyerCountry
        Get
            Return msUnderlyerCountry
        End Get
        Set(ByVal value As String)
            msUnderlyerCountry = value
        End Set
    End Property

    Private Property UnderlyerExchange As String Implements IPosition.UnderlyerExchange
        Get
            Return msUnderlyerExchange
        End Get
        Set(ByVal value As String)
            msUnderlyerExchange = value
        End Set
    End Property

    Private Property UnderlyerSymbolType As enuSymbolType Implements IPosition.UnderlyerSymbolType
        Get
            Return mnUnderlyerSymbolType
        End Get
        Set(ByVal value As enuSymbolType)
            mnUnderlyerSymbolType = value
        End Set
    End Property

    Private Property PriceFactor As Double Implements IPosition.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal value As Double)
            mdPriceFactor = value
        End Set
    End Property

    Private Property Margin As Double Implements IPosition.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal value As Double)
            mdMargin = value
        End Set
    End Property

    Private Property Periodicity As enuPeriodicity Implements IPosition.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal value As enuPeriodicity)
            mnPeriodicity = value
        End Set
    End Property

    Private Property Compression As Short Implements IPosition.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal value As Short)
            mnCompression = value
        End Set
    End Property

    Private Property OptionContract As IOption Implements IPosition.OptionContract
        Get
            Return moOption
        End Get
        Set(ByVal value As IOption)
            moOption = value
        End Set
    End Property

    Private Property Memo As String Implements IPosition.Memo
        Get
            Return msMemo
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string, so a memo set through this property can safely have
            ' CompareTo called on it.
            If value Is Nothing Then
                msMemo = ""
            Else
                msMemo = value
            End If
        End Set
    End Property

    Private Property Advisor As Integer Implements IPosition.Advisor
        Get
            Return mnAdvisor
        End Get
        Set(ByVal value As Integer)
            mnAdvisor = value
        End Set
    End Property

    Private Property EntryDate As Date Implements IPosition.EntryDate
        Get
            Return mdEntryDate
        End Get
        Set(ByVal value As Date)
            mdEntryDate = value
        End Set
    End Property

    Private Property ExitDate As Date Implements IPosition.ExitDate
        Get
            Return mdExitDate
        End Get
        Set(ByVal value As Date)
            mdExitDate = value
        End Set
    End Property

    Private Property BarEntryDate As Date Implements IPosition.BarEntryDate
        Get
            Return mdBarEntryDate
        End Get
        Set(ByVal value As Date)
            ' The stored value is CleanDate's result, so reading it back may not equal what was
            ' set; CompareTo, Clone and ToBinary all work on the cleaned value.
            mdBarEntryDate = modBrokerSDK.CleanDate(value)
        End Set
    End Property

    Private Property BarExitDate As Date Implements IPosition.BarExitDate
        Get
            Return mdBarExitDate
        End Get
        Set(ByVal value As Date)
            mdBarExitDate = modBrokerSDK.CleanDate(value)
        End Set
    End Property

    Private Property AggregateQuantity As Single Implements IPosition.AggregateQuantity
        Get
            Return mfAggregateQuantity
        End Get
        Set(ByVal value As Single)
            mfAggregateQuantity = value
        End Set
    End Property

    Private Property CloseableQuantity As Single Implements IPosition.CloseableQuantity
        Get
            Return mfCloseableQuantity
        End Get
        Set(ByVal value As Single)
            mfCloseableQuantity = value
        End Set
    End Property

    Private Property EntryPrice As Double Implements IPosition.EntryPrice
        Get
            Return mdEntryPrice
        End Get
        Set(ByVal value As Double)
            mdEntryPrice = value
        End Set
    End Property

    Private Property ExitPrice As Double Implements IPosition.ExitPrice
        Get
            Return mdExitPrice
        End Get
        Set(ByVal value As Double)
            mdExitPrice = value
        End Set
    End Property

    Private Property LastPrice As Double Implements IPosition.LastPrice
        Get
            Return mdLastPrice
        End Get
        Set(ByVal value As Double)
            mdLastPrice = value
        End Set
    End Property

    Private Property PendingBuyQuantity As Single Implements IPosition.PendingBuyQuantity
        Get
            Return mfPendingBuyQuantity
        End Get
        Set(ByVal value As Single)
            mfPendingBuyQuantity = value
        End Set
    End Property

    Private Property PendingSellQuantity As Single Implements IPosition.PendingSellQuantity
        Get
            Return mfPendingSellQuantity
        End Get
        Set(ByVal value As Single)
            mfPendingSellQuantity = value
        End Set
    End Property

    Private Property BarsInTrade As Integer Implements IPosition.BarsInTrade
        Get
            Return mnBarsInTrade
        End Get
        Set(ByVal value As Integer)
            mnBarsInTrade = value
        End Set
    End Property

    Private Property CurrentPL As Double Implements IPosition.CurrentPL
        Get
            Return mdCurrentPL
        End Get
        Set(ByVal value As Double)
            mdCurrentPL = value
        End Set
    End Property

    Private Property CurrentPLPercent As Double Implements IPosition.CurrentPLPercent
        Get
            Return mdCurrentPLPercent
        End Get
        Set(ByVal value As Double)
            mdCurrentPLPercent = value
        End Set
    End Property

    Private Property Investment As Double Implements IPosition.Investment
        Get
            Return mdInvestment
        End Get
        Set(ByVal value As Double)
            mdInvestment = value
        End Set
    End Property

    Private Property RealizedPL As Double Implements IPosition.RealizedPL
        Get
            Return mdRealizedPL
        End Get
        Set(ByVal value As Double)
            mdRealizedPL = value
        End Set
    End Property

    Private Property CurrentCommission As Double Implements IPosition.CurrentCommission
        Get
            Return mdCurrentCommission
        End Get
        Set(ByVal value As Double)
            mdCurrentCommission = value
        End Set
    End Property

    ''' <summary>
    ''' Counts the entries in the sorted array; CopyProperties checks it on the source before
    ''' walking Transactions.
    ''' </summary>
    Private ReadOnly Property NumTransactions As Integer Implements IPosition.NumTransactions
        Get
            Return matTransactions.Length
        End Get
    End Property

    ''' <summary>
    ''' nIndex is a position in the current date order, which AddTransaction and EditTransaction can
    ''' change.
    ''' </summary>
    Private ReadOnly Property Transactions(ByVal nIndex As Integer) As IPosition.TypePositionTransaction Implements IPosition.Transaction
        Get
            Return matTransactions(nIndex)
        End Get
    End Property

    'Stores the collection of transactions for this order
    Private ReadOnly Property Transactions() As IPosition.TypePositionTransaction() Implements IPosition.Transactions
        Get
            ' Returns the internal array itself, not a copy, so writing into it changes this
            ' position's transactions and bypasses the date sort.
            Return matTransactions
        End Get
    End Property

    ''' <summary>
    ''' Public and outside IPosition, so callers need a CPosition reference to use it.
    ''' </summary>
    Public Property OptionChainLastUpdated As DateTime
        Get
            Return mdOptionChainLastUpdated
        End Get
        Set(ByVal Value As DateTime)
            mdOptionChainLastUpdated = Value
        End Set
    End Property

#End Region

End Class
