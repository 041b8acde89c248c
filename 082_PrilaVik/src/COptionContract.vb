' Holds one option contract together with its latest quote, volume, implied volatility and greeks,
' and derives historical option values from a price series of the underlying. The contract
' description lives in an IOption object built by a constructor or by Load. Quote fields are
' filled by SetData or Load and written back by Save under the same attribute names Load reads.
' The Hist and TheoreticalLast properties take a CNSDPBase series and a record index and price the
' option from that record's underlying open, high, low or close through the series' OptionData.
' Once the record date reaches expiration they yield zero or fixed defaults.
Imports System.Xml
Imports CallaRo
Imports PelviLix.modOptionsUtils
Imports PelviLix.modXmlUtils
Imports PelviLix.modDBUtils

Public Class COptionContract
    Implements IOptionContract

    ''' <summary>
    ''' Descriptor of the contract (symbol, underlying, expiration, call or put, strike, unit);
    ''' every historical calculation reads its expiration, call flag and strike.
    ''' </summary>
    Dim moContract As IOption

    ''' <summary>
    ''' Quote values below are stored exactly as given by SetData or Load; nothing here validates
    ''' them or keeps them consistent with each other.
    ''' </summary>
    Dim mfBid As Single
    Dim mfAsk As Single

    Dim mfOpen As Single
    Dim mfHigh As Single
    Dim mfLow As Single
    Dim mfLast As Single

    Dim mfVolume As Single
    Dim mfOpenInterest As Single

    Dim mfPrevClose As Single
    Dim mfPrevVolume As Single

    Dim mfIV As Single

    Dim mfDelta As Single
    Dim mfTheta As Single
    Dim mfVega As Single
    Dim mfGamma As Single

    ''' <summary>
    ''' Timestamp of the stored quote, exposed through the Date property and written by Save.
    ''' </summary>
    Dim mdLastUpdated As Date

    ''' <summary>
    ''' Parses the symbol at fixed positions, so it must be at least 14 characters with digits where
    ''' expected, or Integer.Parse, Single.Parse or the Date constructor throws.
    ''' </summary>
    Public Sub New(sSymbol As String, sUnderlyingSymbol As String)
        moContract = New COption

        moContract.Symbol = sSymbol
        moContract.UnderlyingSymbol = sUnderlyingSymbol
        ' Characters 6-7 are a two-digit year added to 2000, characters 8-9 the month and
        ' characters 10-11 the day.
        moContract.ExpirationDate = New Date(2000 + Integer.Parse(sSymbol.Substring(6, 2)), Integer.Parse(sSymbol.Substring(8, 2)), Integer.Parse(sSymbol.Substring(10, 2)))
        ' Only an upper- or lower-case C at index 12 marks a call; any other character makes a
        ' put.
        moContract.Call = (Char.ToUpper(sSymbol(12)) = "C"c)
        ' The rest of the symbol is the strike in thousandths, so a tail of 00150000 parses to
        ' 150000 and divides to a strike of 150.
        moContract.StrikePrice = Single.Parse(sSymbol.Substring(13)) / 1000
    End Sub

    ''' <summary>
    ''' Empty placeholder contract; Load replaces the whole descriptor. Call defaults to True and
    ''' expiration to Date.MinValue.
    ''' </summary>
    Public Sub New()
        moContract = New COption

        moContract.Symbol = ""
        moContract.UnderlyingSymbol = ""
        moContract.ExpirationDate = Date.MinValue
        moContract.Call = True
        moContract.StrikePrice = 0
    End Sub

    ''' <summary>
    ''' Overwrites every quote field and the unit in one call; the symbol, strike and expiration are
    ''' left untouched, so it only refreshes the prices of an already described contract.
    ''' </summary>
    Public Sub SetData(nUnit As Integer, fBid As Single, fAsk As Single, fOpen As Single, fHigh As Single, fLow As Single, fLast As Single, fPrevClose As Single, fVolume As Single, fPrevVolume As Single, fOpenInterest As Single, fIV As Single, fDelta As Single, fGamma As Single, fTheta As Single, fVega As Single, dLastUpdated As Date)
        moContract.Unit = nUnit
        mfBid = fBid
        mfAsk = fAsk
        mfOpen = fOpen
        mfHigh = fHigh
        mfLow = fLow
        mfLast = fLast
        mfPrevClose = fPrevClose
        mfVolume = fVolume
        mfPrevVolume = fPrevVolume
        mfOpenInterest = fOpenInterest
        mfIV = fIV
        mfDelta = fDelta
        mfGamma = fGamma
        mfTheta = fTheta
        mfVega = fVega

        mdLastUpdated = dLastUpdated
    End Sub

    ''' <summary>
    ''' Setting this swaps the descriptor but keeps the stored quote fields, so the caller must keep
    ''' them matching.
    ''' </summary>
    Public Property Contract() As IOption Implements IOptionContract.Contract
        Get
            Return moContract
        End Get
        Set(oValue As IOption)
            moContract = oValue
        End Set
    End Property

    Public ReadOnly Property Bid() As Single Implements IOptionContract.Bid
        Get
            Return mfBid
        End Get
    End Property

    Public ReadOnly Property Ask() As Single Implements IOptionContract.Ask
        Get
            Return mfAsk
        End Get
    End Property

    Public ReadOnly Property Open() As Single Implements IOptionContract.Open
        Get
            Return mfOpen
        End Get
    End Property

    Public ReadOnly Property High() As Single Implements IOptionContract.High
        Get
            Return mfHigh
        End Get
    End Property

    Public ReadOnly Property Low() As Single Implements IOptionContract.Low
        Get
            Return mfLow
        End Get
    End Property

    ''' <summary>
    ''' Last is the only quote field with a setter, letting it change without a full SetData; Change
    ''' and ChangePct follow it immediately.
    ''' </summary>
    Public Property Last As Single Implements IOptionContract.Last
        Get
            Return mfLast
        End Get
        Set(Value As Single)
            mfLast = Value
        End Set
    End Property

    Public ReadOnly Property Volume() As Single Implements IOptionContract.Volume
        Get
            Return mfVolume
        End Get
    End Property

    Public ReadOnly Property PrevVolume() As Single Implements IOptionContract.PrevVolume
        Get
            Return mfPrevVolume
        End Get
    End Property

    Public ReadOnly Property OpenInterest() As Single Implements IOptionContract.OpenInterest
        Get
            Return mfOpenInterest
        End Get
    End Property

    Public ReadOnly Property PrevClose As Single Implements IOptionContract.PrevClose
        Get
            Return mfPrevClose
        End Get
    End Property

    Public ReadOnly Property Change As Single Implements IOptionContract.Change
        Get
            ' A zero on either side is treated as missing data and gives 0 rather than a
            ' misleading difference.
            If (mfLast <> 0) And (mfPrevClose <> 0) Then Return (mfLast - mfPrevClose) Else Return 0
        End Get
    End Property

    Public ReadOnly Property ChangePct As Single Implements IOptionContract.ChangePct
        Get
            ' Same guard, which also prevents division by zero; for example Last 2.5 and PrevClose
            ' 2.0 give (0.5 / 2.0) * 100 = 25.
            If (mfLast <> 0) And (mfPrevClose <> 0) Then Return (mfLast - mfPrevClose) / mfPrevClose * 100 Else Return 0
        End Get
    End Property

    Public ReadOnly Property IV() As Single Implements IOptionContract.IV
        Get
            Return mfIV
        End Get
    End Property

    Public ReadOnly Property Delta() As Single Implements IOptionContract.Delta
        Get
            Return mfDelta
        End Get
    End Property

    Public ReadOnly Property Gamma() As Single Implements IOptionContract.Gamma
        Get
            Return mfGamma
        End Get
    End Property

    Public ReadOnly Property Theta() As Single Implements IOptionContract.Theta
        Get
            Return mfTheta
        End Get
    End Property

    Public ReadOnly Property Vega() As Single Implements IOptionContract.Vega
        Get
            Return mfVega
        End Get
    End Property

    Public ReadOnly Property [Date]() As Date Implements IOptionContract.[Date]
        Get
            Return mdLastUpdated
        End Get
    End Property

    ''' <summary>
    ''' Uses the underlying's high for a call but its low for a put, because a put is worth most
    ''' when the underlying is lowest. Records on or after expiration fall through the Get and
    ''' return 0.
    ''' </summary>
    Public ReadOnly Property HistHigh(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistHigh
        Get
            If oDp.Date(nRec) < moContract.ExpirationDate Then
                If moContract.Call Then
                    Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec))
                Else
                    Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec))
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Prices the option from the close of the last record in the series; an empty series (NumRec
    ''' 0) gives nRec -1 and returns 0. Unlike the Hist properties, it does not compare the date
    ''' with expiration.
    ''' </summary>
    Public ReadOnly Property TheoreticalLast(oDp As CNSDPBase) As Single Implements IOptionContract.TheoreticalLast
        Get
            Dim nRec As Integer
            nRec = oDp.NumRec - 1
            If nRec < 0 Then Return 0
            Return oDp.OptionData.OptionPriceEx(oDp.Date(oDp.NumRec - 1), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRec))
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the record date is on or after expiration, as the Get then ends without a
    ''' Return.
    ''' </summary>
    Public ReadOnly Property HistClose(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistClose
        Get
            If oDp.Date(nRec) < moContract.ExpirationDate Then
                Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRec))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirror of HistHigh: a call's low comes from the underlying low, a put's from the underlying
    ''' high.
    ''' </summary>
    Public ReadOnly Property HistLow(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistLow
        Get
            If oDp.Date(nRec) < moContract.ExpirationDate Then
                If moContract.Call Then
                    Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec))
                Else
                    Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec))
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Priced from the underlying open of the record, with the same 0 result at or after
    ''' expiration.
    ''' </summary>
    Public ReadOnly Property HistOpen(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistOpen
        Get
            If oDp.Date(nRec) < moContract.ExpirationDate Then
                Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Open(nRec))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Both outputs start at 0, so an expired record yields an interest rate of 0 because CalcStats
    ''' then returns without writing.
    ''' </summary>
    Public ReadOnly Property HistInterest(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistInterest
        Get
            Dim fIV As Single
            Dim fInt As Single

            CalcStats(oDp, nRec, fInt, fIV)
            Return fInt
        End Get
    End Property

    ''' <summary>
    ''' Runs the same CalcStats call as HistInterest, so asking for both repeats the lookup.
    ''' </summary>
    Public ReadOnly Property HistIV(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistIV
        Get
            Dim fIV As Single
            Dim fInt As Single

            CalcStats(oDp, nRec, fInt, fIV)
            Return fIV
        End Get
    End Property

    ''' <summary>
    ''' Each greek property recomputes all three through CalcGreeks and keeps one, so reading delta,
    ''' gamma and theta for a record costs three full calculations.
    ''' </summary>
    Public ReadOnly Property HistDelta(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistDelta
        Get
            Dim fDelta As Single
            Dim fGamma As Single
            Dim fTheta As Single

            CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
            Return fDelta
        End Get
    End Property

    Public ReadOnly Property HistGamma(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistGamma
        Get
            Dim fDelta As Single
            Dim fGamma As Single
            Dim fTheta As Single

            CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
            Return fGamma
        End Get
    End Property

    Public ReadOnly Property HistTheta(oDp As CNSDPBase, nRec As Integer) As Single Implements IOptionContract.HistTheta
        Get
            Dim fDelta As Single
            Dim fGamma As Single
            Dim fTheta As Single

            CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
            Return fTheta
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the descriptor from the node's attributes and returns False if the Symbol cannot be
    ''' parsed. In that case moContract is already the new, partly filled object, and the quote
    ''' fields keep their previous values.
    ''' </summary>
    Public Function Load(xmlNode As XmlNode, sUnderlyingSymbol As String) As Boolean
        moContract = New COption
        moContract.Symbol = GetXMLValue(xmlNode, "@Symbol")
        If Not ParseOptionSymbol(moContract.Symbol, moContract.Call, Nothing, moContract.ExpirationDate, moContract.StrikePrice) Then Return False
        ' The option type is derived from the expiration date rather than read from XML, which is
        ' why Save does not write it.
        moContract.Type = DetermineOptionType(moContract.ExpirationDate)
        moContract.UnderlyingSymbol = sUnderlyingSymbol
        ' Parsed with the US helpers that pair with the NumericToUS and DateFormatToUS calls in
        ' Save, so saved values read back the same way.
        moContract.Unit = StringToIntegerUS(GetXMLValue(xmlNode, "@Unit"))
        mdLastUpdated = DateStringToUS(GetXMLValue(xmlNode, "@LastUpdated"))

        mfAsk = StringToNumericUS(GetXMLValue(xmlNode, "@Ask"))
        mfBid = StringToNumericUS(GetXMLValue(xmlNode, "@Bid"))

        mfOpen = StringToNumericUS(GetXMLValue(xmlNode, "@Open"))
        mfHigh = StringToNumericUS(GetXMLValue(xmlNode, "@High"))
        mfLow = StringToNumericUS(GetXMLValue(xmlNode, "@Low"))
        mfLast = StringToNumericUS(GetXMLValue(xmlNode, "@Last"))
        mfPrevClose = StringToNumericUS(GetXMLValue(xmlNode, "@PrevClose"))

        mfVolume = StringToNumericUS(GetXMLValue(xmlNode, "@Volume"))
        mfPrevVolume = StringToNumericUS(GetXMLValue(xmlNode, "@PrevVolume"))
        mfOpenInterest = StringToNumericUS(GetXMLValue(xmlNode, "@OpenInterest"))

        mfIV = StringToNumericUS(GetXMLValue(xmlNode, "@IV"))

        mfDelta = StringToNumericUS(GetXMLValue(xmlNode, "@Delta"))
        mfGamma = StringToNumericUS(GetXMLValue(xmlNode, "@Gamma"))
        mfTheta = StringToNumericUS(GetXMLValue(xmlNode, "@Theta"))
        mfVega = StringToNumericUS(GetXMLValue(xmlNode, "@Vega"))
        Return True
    End Function

    ''' <summary>
    ''' Writes one Contract element whose attribute names match those Load reads. The underlying
    ''' symbol and option type are not stored, so Load needs the underlying passed in and recomputes
    ''' the type.
    ''' </summary>
    Public Sub Save(xmlWriter As XmlTextWriter)
        With xmlWriter
            XMLNewLine(xmlWriter, 2)
            .WriteStartElement("Contract")
            .WriteAttributeString("Symbol", moContract.Symbol)

            .WriteAttributeString("LastUpdated", DateFormatToUS(mdLastUpdated))
            .WriteAttributeString("Unit", NumericToUS(moContract.Unit))
            .WriteAttributeString("Ask", NumericToUS(mfAsk))
            .WriteAttributeString("Bid", NumericToUS(mfBid))
            .WriteAttributeString("Open", NumericToUS(mfOpen))
            .WriteAttributeString("High", NumericToUS(mfHigh))
            .WriteAttributeString("Low", NumericToUS(mfLow))
            .WriteAttributeString("Last", NumericToUS(mfLast))
            .WriteAttributeString("PrevClose", NumericToUS(mfPrevClose))

            .WriteAttributeString("Volume", NumericToUS(mfVolume))
            .WriteAttributeString("PrevVolume", NumericToUS(mfPrevVolume))
            .WriteAttributeString("OpenInterest", NumericToUS(mfOpenInterest))

            .WriteAttributeString("IV", NumericToUS(mfIV))
            .WriteAttributeString("Delta", NumericToUS(mfDelta))
            .WriteAttributeString("Gamma", NumericToUS(mfGamma))
            .WriteAttributeString("Theta", NumericToUS(mfTheta))
            .WriteAttributeString("Vega", NumericToUS(mfVega))
            XMLNewLine(xmlWriter, 2)
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Outputs default to 0.01 and stay there when the record date is on or after expiration.
    ''' </summary>
    Private Sub CalcGreeks(oDp As CNSDPBase, nRec As Integer, ByRef fHistDelta As Single, ByRef fHistGamma As Single, ByRef fHistTheta As Single)
        Dim fIV As Single
        Dim fInt As Single

        fHistDelta = 0.01
        fHistGamma = 0.01
        fHistTheta = 0.01

        If oDp.Date(nRec) >= moContract.ExpirationDate Then Exit Sub

        With moContract
            ' Interest rate and implied volatility for the record come first, since the greek
            ' calculation needs both along with the underlying close and the two dates.
            CalcStats(oDp, nRec, fInt, fIV)
            OptionCalculateDeltaGammaTheta(.Call, oDp.Close(nRec), .StrikePrice, fIV, fInt, oDp.Date(nRec), .ExpirationDate, fHistDelta, fHistGamma, fHistTheta)
        End With
    End Sub

    ''' <summary>
    ''' Fills the rate and volatility from OptionData only for records before expiration; otherwise
    ''' the ByRef outputs keep whatever the caller passed in.
    ''' </summary>
    Private Sub CalcStats(oDP As CNSDPBase, nRec As Integer, ByRef fHistInterest As Single, ByRef fHistIV As Single)
        If oDP.Date(nRec) < moContract.ExpirationDate Then oDP.OptionData.GetOptionStats(oDP.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDP.Close(nRec), fHistInterest, fHistIV) Else Return
    End Sub
End Class
