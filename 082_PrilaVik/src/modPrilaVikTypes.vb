' Defines the value types used to describe market symbols and the binary records of historical
' data files, plus the conversions between exchange names, exchange codes and symbol-type letters.
' TypeSymbol is the identity shared by most other records: history info, file headers and rename
' records all embed it and order themselves through its CompareTo. Each FromBinary reads fields in
' exactly the order the matching ToBinary writes them, so the two must be changed together. The
' header structures fix field widths (Int16, Int32, one byte), and their Size functions return
' those byte counts for callers that compute offsets.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports PelviLix.modDBUtils
Imports CallaRo.modNSGlobals
Imports CallaRo.modNSSymbol

''' <summary>
''' Identity of a tradable symbol. Equality and ordering use symbol, country, exchange and type
''' only; the name, classification fields and bOptionable play no part in keys, comparison or
''' serialization.
''' </summary>
Public Structure TypeSymbol

    Implements IComparable

    Public sSymbol As String
    Public sName As String
    Public sCountry As String
    Public sExchange As String
    Public sSector As String
    Public sGroup As String
    Public sSubGroup As String
    Public nType As CallaRo.enuSymbolType
    Public nClass As CallaRo.enuSymbolClass
    Public bOptionable As Boolean

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType)
        Me.sSymbol = sSymbol
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nType = nType
        sName = ""
    End Sub

    ''' <summary>
    ''' Parses the compact key produced by DBKey: two characters of country, a two-character
    ''' exchange code, two decimal digits of type, then the symbol. For example "US" &amp; "SC"
    ''' &amp; "01" &amp; "IBM" gives country "US", exchange "NYSE", type 1, symbol "IBM". Keys
    ''' shorter than six characters make Substring throw, non-digit type text makes Integer.Parse
    ''' throw, and an unknown exchange code throws CPriviNix.
    ''' </summary>
    Public Sub New(ByVal sSymbolKey As String)
        sCountry = sSymbolKey.Substring(0, 2)
        sExchange = ExchangeCodeToName(sSymbolKey.Substring(2, 2))
        nType = CType(Integer.Parse(sSymbolKey.Substring(4, 2)), CallaRo.enuSymbolType)
        sSymbol = sSymbolKey.Substring(6)
        sName = ""
    End Sub

    ''' <summary>
    ''' Returns the same semicolon-separated text as ToString, so the two can be used
    ''' interchangeably as lookup keys.
    ''' </summary>
    Public Function Key() As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CType(nType, Integer)
    End Function

    ''' <summary>
    ''' Omits country and exchange, so the same symbol and type listed on different exchanges share
    ''' this key.
    ''' </summary>
    Public Function TypeKey() As String
        Return sSymbol & ";" & CType(nType, Integer)
    End Function

    ''' <summary>
    ''' Inverse of the key constructor. The type is zero-padded to two digits (type 1 gives "01"),
    ''' which keeps the symbol starting at position 6 for any type value below 100.
    ''' </summary>
    Public Function DBKey() As String
        Return sCountry & ExchangeNameToCode(sExchange) & Format(CType(nType, Integer), "00") & sSymbol
    End Function

    ''' <summary>
    ''' Reads only symbol, name, country, exchange and a one-byte type, in the order ToBinary writes
    ''' them; the other fields keep whatever values the structure already had.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        sSymbol = StringFromBinary(oBin)
        sName = StringFromBinary(oBin)
        sCountry = StringFromBinary(oBin)
        sExchange = StringFromBinary(oBin)
        nType = CType(oBin.ReadByte, CallaRo.enuSymbolType)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        StringToBinary(sSymbol, oBin)
        StringToBinary(sName, oBin)
        StringToBinary(sCountry, oBin)
        StringToBinary(sExchange, oBin)
        ' The type is written as a single byte, so only values 0 to 255 survive the round trip.
        oBin.Write(CByte(CInt(nType)))
    End Sub

    ''' <summary>
    ''' Counts one byte per string (four strings) plus each string's character count, plus one byte
    ''' for the type. With symbol "IBM", empty name, country "US" and exchange "NYSE" this gives 4 +
    ''' 3 + 0 + 2 + 4 + 1 = 14. Every string must be non-Nothing or .Length throws.
    ''' </summary>
    Public Function Size() As Integer
        Return 4 * Len(CByte(0)) + sSymbol.Length + sName.Length + sCountry.Length + sExchange.Length + Len(CByte(CInt(nType)))
    End Function

    Public Overrides Function ToString() As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CType(nType, Integer)
    End Function

    Public Function ToOTSymbol() As CallaRo.tSymbol
        Dim tOTSymbol As CallaRo.tSymbol

        tOTSymbol.sSymbol = sSymbol
        tOTSymbol.sCountry = sCountry
        tOTSymbol.sExchange = sExchange
        tOTSymbol.nSymbolType = nType
        tOTSymbol.sName = sName
        Return tOTSymbol
    End Function

    Public Sub FromOTSymbol(ByVal tOTSymbol As CallaRo.tSymbol)
        sSymbol = tOTSymbol.sSymbol
        sCountry = tOTSymbol.sCountry
        sExchange = tOTSymbol.sExchange
        nType = tOTSymbol.nSymbolType
        sName = tOTSymbol.sName
    End Sub

    Public Function SQLFilter() As String
        ' The three text values pass through SQLFixup before being quoted; the type is inserted as
        ' an unquoted integer.
        Return String.Format("[Symbol]='{0}' AND [Country]='{1}' AND [Exchange]='{2}' AND [Type]={3}", SQLFixup(sSymbol), SQLFixup(sCountry), SQLFixup(sExchange), CType(nType, Integer))
    End Function

    ''' <summary>
    ''' Case-insensitive because the character is upper-cased first; any letter outside the seven
    ''' listed throws CPriviNix. SymbolTypeToChar is its exact inverse.
    ''' </summary>
    Public Shared Function CharToSymbolType(ByVal cSymbolType As Char) As CallaRo.enuSymbolType
        Select Case Char.ToUpper(cSymbolType)
            Case "S"c
                Return CallaRo.enuSymbolType.enuSymbolTypeStock
            Case "I"c
                Return CallaRo.enuSymbolType.enuSymbolTypeIndex
            Case "M"c
                Return CallaRo.enuSymbolType.enuSymbolTypeMutualFund
            Case "F"c
                Return CallaRo.enuSymbolType.enuSymbolTypeFutures
            Case "G"c
                Return CallaRo.enuSymbolType.enuSymbolTypeFundamental
            Case "O"c
                Return CallaRo.enuSymbolType.enuSymbolTypeOption
            Case "X"c
                Return CallaRo.enuSymbolType.enuSymbolTypeIntOption
            Case Else
                Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid symbol type character")
        End Select
    End Function

    Public Shared Function SymbolTypeToChar(ByVal nSymbolType As CallaRo.enuSymbolType) As Char
        Select Case nSymbolType
            Case CallaRo.enuSymbolType.enuSymbolTypeStock
                Return "S"c
            Case CallaRo.enuSymbolType.enuSymbolTypeIndex
                Return "I"c
            Case CallaRo.enuSymbolType.enuSymbolTypeMutualFund
                Return "M"c
            Case CallaRo.enuSymbolType.enuSymbolTypeFutures
                Return "F"c
            Case CallaRo.enuSymbolType.enuSymbolTypeFundamental
                Return "G"c
            Case CallaRo.enuSymbolType.enuSymbolTypeOption
                Return "O"c
            Case CallaRo.enuSymbolType.enuSymbolTypeIntOption
                Return "X"c
            Case Else
                Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid symbol type enumeration value")
        End Select
    End Function

    ''' <summary>
    ''' The mapping is not one-to-one both ways: "PB" and "2C" both map to "PHLX", but
    ''' ExchangeNameToCode returns "PB" for "PHLX". Comparison is case-insensitive because the code
    ''' is upper-cased before matching.
    ''' </summary>
    Public Shared Function ExchangeCodeToName(ByVal sExchangeCode As String) As String
        Select Case sExchangeCode.ToUpper
            Case "SC"
                Return "NYSE"
            Case "2G"
                Return "AMEX"
            Case "PB"
                Return "PHLX"
            Case "QZ"
                Return "NASDAQ"
            Case "BB"
                Return "NASDAQ-BB"
            Case "QV"
                Return "NASDAQ-OTC"
            Case "BT"
                Return "BATS"
            Case "QF"
                Return "NASDAQ-MF"
            Case "2E"
                Return "NASDAQ-MM"
            Case "UI"
                Return "NASDAQ-UIT"
            Case "2C"
                Return "PHLX"
            Case "OC"
                Return "OPRA"
            Case "ZZ"
                Return "INDEX"
            Case Else
                Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Unknown exchange code: " & sExchangeCode)
        End Select
    End Function

    ''' <summary>
    ''' "NASDAQ-BB" and "OTCBB" both give "BB", and "BB" maps back to "NASDAQ-BB", so a symbol built
    ''' with "OTCBB" comes back from a DBKey round trip with a different exchange name.
    ''' </summary>
    Public Shared Function ExchangeNameToCode(ByVal sExchangeName As String) As String
        Select Case sExchangeName.ToUpper
            Case "NYSE"
                Return "SC"
            Case "AMEX"
                Return "2G"
            Case "PHLX"
                Return "PB"
            Case "NASDAQ"
                Return "QZ"
            Case "NASDAQ-BB"
                Return "BB"
            Case "NASDAQ-OTC"
                Return "QV"
            Case "NASDAQ-MF"
                Return "QF"
            Case "NASDAQ-MM"
                Return "2E"
            Case "NASDAQ-UIT"
                Return "UI"
            Case "BATS"
                Return "BT"
            Case "OTCBB"
                Return "BB"
            Case "OPRA"
                Return "OC"
            Case "INDEX"
                Return "ZZ"
            Case Else
                Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Unknown exchange name: " & sExchangeName)
        End Select
    End Function

    ''' <summary>
    ''' Builds a flag set from markers found anywhere in the text. "abc~grp~~etf~" yields Group Or
    ''' ETF, because matching runs after upper-casing. Nothing or empty input returns
    ''' enuSymbolClassNone.
    ''' </summary>
    Public Shared Function SymbolClassEnum(ByVal sClass As String) As CallaRo.enuSymbolClass
        Dim nClass As CallaRo.enuSymbolClass = CallaRo.enuSymbolClass.enuSymbolClassNone
        Dim nColonPos As Integer

        If sClass IsNot Nothing AndAlso sClass <> String.Empty Then
            ' do string operations in UCase
            sClass = sClass.ToUpper

            nColonPos = sClass.IndexOf("~GRP~")

            If nColonPos >= 0 Then nClass = nClass Or CallaRo.enuSymbolClass.enuSymbolClassGroup

            nColonPos = sClass.IndexOf("~ETF~")

            If nColonPos >= 0 Then nClass = nClass Or CallaRo.enuSymbolClass.enuSymbolClassETF

        End If

        Return nClass
    End Function

    ''' <summary>
    ''' Orders by symbol, then country, then exchange, then numeric type, stopping at the first
    ''' difference. String comparison is culture-sensitive. The strings of the instance being
    ''' compared must be set, since a default structure holds Nothing strings and calling CompareTo
    ''' on them throws. An argument that is not a TypeSymbol fails the cast.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim tSym As TypeSymbol = CType(obj, TypeSymbol)
        Dim nRet As Integer

        ' Try to compare by symbol
        nRet = sSymbol.CompareTo(tSym.sSymbol)
        If nRet = 0 Then
            ' If symbols match compare by country
            nRet = sCountry.CompareTo(tSym.sCountry)
            If nRet = 0 Then
                ' If countries match compare by exchange
                nRet = sExchange.CompareTo(tSym.sExchange)
                If nRet = 0 Then
                    ' If exchanges match compare by symbol type
                    nRet = nType.CompareTo(tSym.nType)
                    If nRet = 0 Then
                        ' If all others match then symbols are the same
                        Return 0
                    Else
                        ' Symbol types don't match return comparison result
                        Return nRet
                    End If
                Else
                    ' Exchanges don't match return comparison result
                    Return nRet
                End If
            Else
                ' Countries don't match return comparison result
                Return nRet
            End If
        Else
            ' Symbols don't match return comparison result
            Return nRet
        End If
    End Function

End Structure

''' <summary>
''' Metadata about one symbol's stored history. Ordering depends only on the embedded TypeSymbol.
''' </summary>
Public Structure TypeHistoryInfo

    Implements IComparable

    Public tSymbol As TypeSymbol
    Public sSector As String
    Public sGroup As String
    Public sSubGroup As String
    Public sZSector As String
    Public sZGroup As String
    Public sZSubGroup As String
    Public sMSector As String
    Public sMGroup As String
    Public sMSubGroup As String
    Public sFile As String ' Data file name
    Public nNumBars As Integer ' Number of Bars
    Public dStartDate As Date ' Start Date
    Public dEndDate As Date ' End Date
    Public tLastBar As TypeQuote
    Public fPrevClose As Single ' Previous close
    Public sInverseSymbol As String
    Public fBeta As Single

    ''' <summary>
    ''' Only the symbol, name and date range are set here; the classification fields, file name, bar
    ''' count and last bar keep their default values.
    ''' </summary>
    Public Sub New(ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date)
        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)
        tSymbol.sName = sName
        Me.dStartDate = dStartDate
        Me.dEndDate = dEndDate
    End Sub

    ''' <summary>
    ''' Accepts another TypeHistoryInfo, a bare TypeSymbol, or a String compared against the symbol
    ''' text alone. This lets a sorted collection of these records be searched with any of the
    ''' three. Any other argument type fails the cast.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is TypeHistoryInfo Then
            Return tSymbol.CompareTo(CType(obj, TypeHistoryInfo).tSymbol)
        ElseIf TypeOf obj Is TypeSymbol Then
            Return tSymbol.CompareTo(CType(obj, TypeSymbol))
        Else
            Return tSymbol.sSymbol.CompareTo(CType(obj, String))
        End If
    End Function
End Structure

''' <summary>
''' One dated quote. The date is stored as an OLE Automation double, giving an 8-byte prefix before
''' the quote data.
''' </summary>
Public Structure TypeBar

    Implements IComparable

    Public dDate As Date
    Public tQuote As TypeQuote

    ''' <summary>
    ''' The price type must be the same one used when the bar was written, because it decides how
    ''' TypeQuote reads its part.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As enuPriceType)
        dDate = Date.FromOADate(oBin.ReadDouble)
        tQuote.FromBinary(oBin, nPriceType)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As enuPriceType)
        oBin.Write(dDate.ToOADate)
        tQuote.ToBinary(oBin, nPriceType)
    End Sub

    ''' <summary>
    ''' Fixed record length for a given price type: 8 bytes for the date plus TypeQuote.Size. This
    ''' lets callers compute bar offsets in a file.
    ''' </summary>
    Public Shared Function Size(ByVal nPriceType As enuPriceType) As Integer
        Return Len(CDbl(0)) + TypeQuote.Size(nPriceType)
    End Function

    Public Overloads Function ToString() As String
        Return String.Format("{0},{1}", dDate, tQuote.ToString)
    End Function

    Public Function IsEmpty(ByVal nPriceType As enuPriceType) As Boolean
        Return tQuote.IsEmpty(nPriceType)
    End Function

    ''' <summary>
    ''' The typed overload breaks date ties by comparing quotes. The IComparable version compares
    ''' dates only, so sorts and searches through IComparable treat bars with the same date as
    ''' equal.
    ''' </summary>
    Public Function CompareTo(ByVal tBar As TypeBar) As Integer
        Dim nRet As Integer

        ' try to compare by date
        nRet = CompareDates(dDate, tBar.dDate)
        If nRet = 0 Then
            ' compare by quote object
            Return tQuote.CompareTo(tBar.tQuote)
        Else
            ' return comparison results
            Return nRet
        End If
    End Function

    ''' <summary>
    ''' Also accepts a plain Date, so a sorted bar collection can be searched by date. Any other
    ''' argument type fails the cast.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is TypeBar Then
            Return CompareDates(dDate, CType(obj, TypeBar).dDate)
        Else
            Return CompareDates(dDate, CType(obj, Date))
        End If
    End Function

End Structure

Public Structure TypeFileInfo

    Implements IComparable

    Public sFileName As String
    Public nFileSize As Long
    Public dFileDate As Date
    Public bArchive As Boolean
    Public dLastUpdated As Date
    Public bTimeStamps As Boolean
    Public colData As SortedList

    ''' <summary>
    ''' Orders files by file date only; name and size do not take part.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return CompareDates(dFileDate, CType(obj, TypeFileInfo).dFileDate)
    End Function

End Structure

Public Structure TypeHistHeader

    ' The header record of historical data files

    Public nSize As Short
    Public nVersion As Short
    Public nPriceType As enuPriceType
    Public tSymbol As TypeSymbol

    ''' <summary>
    ''' nSize is left at zero here and is only filled in when ToBinary runs.
    ''' </summary>
    Public Sub New(ByVal nVersion As Short, ByVal nPriceType As enuPriceType, ByVal sName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType)
        Me.nVersion = nVersion
        Me.nPriceType = nPriceType
        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)
        tSymbol.sName = sName
    End Sub

    ''' <summary>
    ''' nSize is taken as stored and is not checked against what was read. The price type comes from
    ''' an Int16 and is not validated against enuPriceType.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        nSize = oBin.ReadInt16
        nVersion = oBin.ReadInt16
        nPriceType = CType(oBin.ReadInt16, enuPriceType)
        tSymbol.FromBinary(oBin)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        ' The header length is recomputed on every write, overwriting any value a caller set. It
        ' is 2 + 2 + 2 for the three shorts plus tSymbol.Size; with the 14-byte symbol example
        ' this gives 20.
        nSize = CShort(Len(nSize) + Len(nVersion) + Len(CShort(nPriceType)) + tSymbol.Size)
        oBin.Write(nSize)
        oBin.Write(nVersion)
        oBin.Write(CShort(nPriceType))
        tSymbol.ToBinary(oBin)
    End Sub

End Structure

''' <summary>
''' Header of the quotes section. It is 9 bytes on disk: two Int16 values, one Int32 and one flag
''' byte.
''' </summary>
Public Structure TypeQuotesHeader

    ' The header record of historical quotes data

    Public nVersion As Short
    Public nPriceType As enuPriceType
    Public nNumQuotes As Integer
    Public bTimeStamps As Boolean

    Public Sub New(ByVal nVersion As Short, ByVal nPriceType As enuPriceType, ByVal nNumQuotes As Integer, ByVal bTimeStamps As Boolean)
        Me.nVersion = nVersion
        Me.nPriceType = nPriceType
        Me.nNumQuotes = nNumQuotes
        Me.bTimeStamps = bTimeStamps
    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        nVersion = oBin.ReadInt16
        nPriceType = CType(oBin.ReadInt16, enuPriceType)
        nNumQuotes = oBin.ReadInt32
        bTimeStamps = (oBin.ReadByte <> 0)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(nVersion)
        oBin.Write(CShort(nPriceType))
        oBin.Write(nNumQuotes)
        ' CByte(True) is 255 in Visual Basic; FromBinary treats any non-zero byte as True, so the
        ' flag round-trips.
        oBin.Write(CByte(bTimeStamps))
    End Sub

    ''' <summary>
    ''' 2 × 2 + 4 + 1 = 9, matching the fields ToBinary writes.
    ''' </summary>
    Public Shared Function Size() As Integer
        Return 2 * Len(CShort(0)) + Len(CInt(0)) + Len(CByte(0))
    End Function

End Structure

''' <summary>
''' Same 9-byte layout as TypeQuotesHeader, with a correction count in place of the quote count.
''' </summary>
Public Structure TypeCorrectionsHeader

    ' The header record of corrections data section

    Public nVersion As Short
    Public nPriceType As enuPriceType
    Public nNumCorrections As Integer
    Public bTimeStamps As Boolean

    Public Sub New(ByVal nVersion As Short, ByVal nPriceType As enuPriceType, ByVal nNumCorrections As Integer, ByVal bTimeStamps As Boolean)
        Me.nVersion = nVersion
        Me.nPriceType = nPriceType
        Me.nNumCorrections = nNumCorrections
        Me.bTimeStamps = bTimeStamps
    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        nVersion = oBin.ReadInt16
        nPriceType = CType(oBin.ReadInt16, enuPriceType)
        nNumCorrections = oBin.ReadInt32
        bTimeStamps = (oBin.ReadByte <> 0)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(nVersion)
        oBin.Write(CShort(nPriceType))
        oBin.Write(nNumCorrections)
        oBin.Write(CByte(bTimeStamps))
    End Sub

    Public Shared Function Size() As Integer
        Return 2 * Len(CShort(0)) + Len(CInt(0)) + Len(CByte(0))
    End Function

End Structure

''' <summary>
''' Unlike the other section headers it has no price type, so it is 7 bytes: Int16 version, Int32
''' count and a flag byte.
''' </summary>
Public Structure TypeSplitsHeader

    ' The header record of splits data section

    Public nVersion As Short
    Public nNumSplits As Integer
    Public bTimeStamps As Boolean

    Public Sub New(ByVal nVersion As Short, ByVal nNumSplits As Integer, ByVal bTimeStamps As Boolean)
        Me.nVersion = nVersion
        Me.nNumSplits = nNumSplits
        Me.bTimeStamps = bTimeStamps
    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        nVersion = oBin.ReadInt16
        nNumSplits = oBin.ReadInt32
        bTimeStamps = (oBin.ReadByte <> 0)
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(nVersion)
        oBin.Write(nNumSplits)
        oBin.Write(CByte(bTimeStamps))
    End Sub

    ''' <summary>
    ''' 2 + 4 + 1 = 7, matching the fields ToBinary writes.
    ''' </summary>
    Public Shared Function Size() As Integer
        Return Len(CShort(0)) + Len(CInt(0)) + Len(CByte(0))
    End Function

End Structure

''' <summary>
''' Renames sort first by old symbol, so all renames of one symbol are adjacent, then by new symbol,
''' then by date.
''' </summary>
Public Structure TypeRenameRec

    Implements IComparable

    ' A record describing symbol rename event
    Public tOldSym As TypeSymbol
    Public tNewSym As TypeSymbol
    Public dRenameDate As Date

    ''' <summary>
    ''' Symbol comparisons go through TypeSymbol.CompareTo, so names are ignored and two records
    ''' differing only in symbol names compare equal. Any argument other than a TypeRenameRec fails
    ''' the cast.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim tRen As TypeRenameRec = CType(obj, TypeRenameRec)
        Dim nRet As Integer

        ' Try to compare by old symbol
        nRet = tOldSym.CompareTo(tRen.tOldSym)
        If nRet = 0 Then
            ' If old symbols match compare by new symbol
            nRet = tNewSym.CompareTo(tRen.tNewSym)
            If nRet = 0 Then
                ' If new symbols match compare by rename date
                nRet = CompareDates(dRenameDate, tRen.dRenameDate)
                If nRet = 0 Then
                    ' If all others match then records are the same
                    Return 0
                Else
                    ' Rename dates don't match return comparison result
                    Return nRet
                End If
            Else
                ' New symbols don't match return comparison result
                Return nRet
            End If
        Else
            ' Old symbols don't match return comparison result
            Return nRet
        End If
    End Function

End Structure
