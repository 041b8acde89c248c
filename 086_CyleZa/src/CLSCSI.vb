' Reads price data from CSI-format directories through the CallaRo.ICyleZa data-source interface
' and reports itself as read-only. A directory qualifies when it holds a QMASTER index.
' SwitchToPath loads that index once per path into mtSymbols as 64-byte MasterRec records.
' FindSymbol then finds an active record by symbol and, as a side effect, stores that record's
' conversion factor in mnConvertionFactor. LoadData turns the record index into a data file name
' F<n>.dta, whose zero padding GetRightDataFormat picks from the file names already in the
' directory. LoadCSIData then reads the file's 32-byte header and 32-byte bars into parallel price
' arrays, so the path switch and symbol lookup must run before any load.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo.modOTError
Imports PelviLix

''' <summary>
''' ComClass exposes the class to COM under these fixed class and interface identifiers, so changing
''' them breaks any client registered against the current ones.
''' </summary>
<ComClass("3145A6C4-81B5-43FA-8C77-870E25B1ABC0", "1BF45D96-907C-4FF4-A3DD-8489F7BB7170")>
Public Class CLSCSI
    Implements CallaRo.ICyleZa

    ''' <summary>
    ''' One 64-byte entry of the QMASTER index: 4+20+1+2+2+2+5+2+1+1+5+6+1+2+10 bytes.
    ''' LoadMasterFile depends on this size when it divides the file length by 64.
    ''' </summary>
    Private Structure MasterRec
        ''' <summary>
        ''' Kept as raw bytes so it can be written back unchanged.
        ''' </summary>
        Dim id() As Byte                'ID
        Dim sName As String          'SecurityName
        Dim sPeriod As String          'Period
        Dim DeliveryMonth As String         'Delivery Month
        Dim DeliveryYear As String              'Delivery Year
        Dim ConversionFactor As String        'Conversion Factor
        Dim PriceUnit() As Byte             'Price Unit
        Dim sCommoditySymbol As String            'Commodity Symbol
        Dim sCommodityOrStock As String            'Commodity Stock Flag (c = Commodity/S=Stocks)
        Dim sOptionFlag As String            'Option Flag
        Dim StrikePrice() As Byte           'Strike Price
        Dim StockSymbol As String              'Stock Symbol
        ''' <summary>
        ''' Compared against the characters "0" and "9". Any other value leaves the record loaded
        ''' but never counted or matched.
        ''' </summary>
        Dim Deleted As Char                   'Deleted (0 = Active, 9 = Deleted)
        Dim ShortEndDate As Short                    'Short End Date
        Dim x1() As Byte            'spare

        Sub Initialize()
        End Sub

        ''' <summary>
        ''' Fields are read in exact file order and width, so reordering or resizing any read shifts
        ''' every later field of this record and all following records.
        ''' </summary>
        Public Sub ReadData(oBin As BinaryReader)
            id = oBin.ReadBytes(4)
            ' Text fields are trimmed after reading, so padding never reaches symbol comparisons
            ' or the names shown to callers.
            sName = CLSMetaStock.StringFromBinary(oBin, 20).Trim
            sPeriod = CLSMetaStock.StringFromBinary(oBin, 1).Trim()
            DeliveryMonth = CLSMetaStock.StringFromBinary(oBin, 2).Trim
            DeliveryYear = CLSMetaStock.StringFromBinary(oBin, 2).Trim
            ConversionFactor = CLSMetaStock.StringFromBinary(oBin, 2).Trim
            PriceUnit = oBin.ReadBytes(5)
            sCommoditySymbol = CLSMetaStock.StringFromBinary(oBin, 2).Trim
            sCommodityOrStock = CLSMetaStock.StringFromBinary(oBin, 1).Trim
            ' Unlike its neighbours, this one-character field is kept untrimmed.
            sOptionFlag = CLSMetaStock.StringFromBinary(oBin, 1)
            StrikePrice = oBin.ReadBytes(5)
            StockSymbol = CLSMetaStock.StringFromBinary(oBin, 6).Trim
            ' BinaryReader.ReadChar decodes one character with the reader's encoding, which
            ' consumes a single byte for ASCII content.
            Deleted = oBin.ReadChar
            ShortEndDate = oBin.ReadInt16
            x1 = oBin.ReadBytes(10)
        End Sub

        ''' <summary>
        ''' Mirrors ReadData field for field. A field that is Nothing is replaced by WriteEmptySpace
        ''' of the same width, so the output record stays 64 bytes and later fields stay aligned.
        ''' </summary>
        Public Sub WriteData(oWriter As BinaryWriter)
            If id Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oWriter)
            Else
                oWriter.Write(id)
            End If

            If sName Is Nothing Then
                CLSMetaStock.WriteEmptySpace(20, oWriter)
            Else
                CLSMetaStock.StringToBinary(sName, 20, oWriter)
            End If

            If sPeriod Is Nothing Then
                CLSMetaStock.WriteEmptySpace(1, oWriter)
            Else
                CLSMetaStock.StringToBinary(sPeriod, 1, oWriter)
            End If

            If DeliveryMonth Is Nothing Then
                CLSMetaStock.WriteEmptySpace(2, oWriter)
            Else
                CLSMetaStock.StringToBinary(DeliveryMonth, 2, oWriter)
            End If

            If DeliveryYear Is Nothing Then
                CLSMetaStock.WriteEmptySpace(2, oWriter)
            Else
                CLSMetaStock.StringToBinary(DeliveryYear, 2, oWriter)
            End If

            If ConversionFactor Is Nothing Then
                CLSMetaStock.WriteEmptySpace(2, oWriter)
            Else
                CLSMetaStock.StringToBinary(ConversionFactor, 2, oWriter)
            End If

            If PriceUnit Is Nothing Then
                CLSMetaStock.WriteEmptySpace(5, oWriter)
            Else
                oWriter.Write(PriceUnit)
            End If

            If sCommoditySymbol Is Nothing Then
                CLSMetaStock.WriteEmptySpace(2, oWriter)
            Else
                CLSMetaStock.StringToBinary(sCommoditySymbol, 2, oWriter)
            End If

            If sCommodityOrStock Is Nothing Then
                CLSMetaStock.WriteEmptySpace(1, oWriter)
            Else
                CLSMetaStock.StringToBinary(sCommodityOrStock, 1, oWriter)
            End If

            If sOptionFlag Is Nothing Then
                CLSMetaStock.WriteEmptySpace(1, oWriter)
            Else
                CLSMetaStock.StringToBinary(sOptionFlag, 1, oWriter)
            End If

            If StrikePrice Is Nothing Then
                CLSMetaStock.WriteEmptySpace(5, oWriter)
            Else
                oWriter.Write(StrikePrice)
            End If

            If StockSymbol Is Nothing Then
                CLSMetaStock.WriteEmptySpace(6, oWriter)
            Else
                CLSMetaStock.StringToBinary(StockSymbol, 6, oWriter)
            End If

            oWriter.Write(Deleted)

            oWriter.Write(ShortEndDate)

            If x1 Is Nothing Then
                CLSMetaStock.WriteEmptySpace(10, oWriter)
            Else
                oWriter.Write(x1)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' Count of records whose Deleted flag is "0". It is reset only when LoadMasterFile runs, and
    ''' GetSymbols uses it to size its result.
    ''' </summary>
    Private mnNumSymbols As Integer 'various info fields in the interface
    ''' <summary>
    ''' The loaded QMASTER records, indexed in file order. The position of a record here plus one
    ''' gives the number in its data file name.
    ''' </summary>
    Private mtSymbols() As MasterRec
    Private mnMaxRecs As Integer
    ''' <summary>
    ''' Conversion factor of the symbol most recently matched by FindSymbol. LoadCSIData reads it,
    ''' so it is only meaningful right after a successful FindSymbol.
    ''' </summary>
    Private mnConvertionFactor As Single
    ''' <summary>
    ''' Format strings for the numeric part of data file names: index 5 becomes "0005" or "0000005".
    ''' </summary>
    Private Const DATAFILEFORMAT1 As String = "0000"
    Private Const DATAFILEFORMAT2 As String = "0000000"

    'This structure models the header of the file which holds the data.
    Private Structure CSIDataHeader
        ''' <summary>
        ''' The header is 32 bytes: six 4-byte fields, the one-byte flag, and 3 plus 4 spare bytes.
        ''' </summary>
        Dim nEndRecord() As Byte    '4 byte bin for the end record
        Dim dMaxDate() As Byte      ' 4 byte bin for max date
        Dim fHighestHigh() As Byte  '4 byte bin for the highest high
        Dim fLowestLow() As Byte  '4 byte bin for the lowest low
        Dim dFirstDate() As Byte ' 4 byte bin for first date
        Dim dLastDate() As Byte ' 4 byte bin for last date
        ''' <summary>
        ''' LoadCSIData treats the character "0" here as switching on the extra two high bits per
        ''' price.
        ''' </summary>
        Dim nExtendedFlag As Char  ' 1 byte for extended precision
        Dim x1() As Byte ' 3 byte spare
        Dim x2() As Byte ' 4 byte spare

        Sub Initialize()
        End Sub

        Sub ReadData(oBin As BinaryReader)
            nEndRecord = oBin.ReadBytes(4)
            dMaxDate = oBin.ReadBytes(4)
            fHighestHigh = oBin.ReadBytes(4)
            fLowestLow = oBin.ReadBytes(4)
            dFirstDate = oBin.ReadBytes(4)
            dLastDate = oBin.ReadBytes(4)
            nExtendedFlag = oBin.ReadChar
            x1 = oBin.ReadBytes(3)
            x2 = oBin.ReadBytes(4)
        End Sub

        ''' <summary>
        ''' Writes the header back in read order, padding any missing byte field to its fixed width
        ''' so the header stays 32 bytes.
        ''' </summary>
        Sub WriteDate(oBin As BinaryWriter)
            If nEndRecord Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(nEndRecord)
            End If

            If dMaxDate Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(dMaxDate)
            End If

            If fHighestHigh Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(fHighestHigh)
            End If

            If fLowestLow Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(fLowestLow)
            End If

            If dFirstDate Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(dFirstDate)
            End If

            If dLastDate Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(dLastDate)
            End If

            oBin.Write(nExtendedFlag)

            If x1 Is Nothing Then
                CLSMetaStock.WriteEmptySpace(3, oBin)
            Else
                oBin.Write(x1)
            End If

            If x2 Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(x2)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' One 32-byte daily bar: 4-byte date, day-of-week byte, six unsigned 16-bit values, four
    ''' 3-byte counts, two extension bytes and one spare.
    ''' </summary>
    Public Structure CSIDataRec
        Dim dDate() As Byte         '4 bytes+
        Dim nDayOfWeek As Byte              '1 bytes+
        ''' <summary>
        ''' Prices are stored as unsigned integers. The real price comes from adding the extension
        ''' bits and applying the conversion factor in LoadCSIData.
        ''' </summary>
        Dim fOpen As UInt16               '2 bytes+
        Dim fHigh As UInt16               '2 bytes+
        Dim fLow As UInt16                '2 bytes+
        Dim fClose As UInt16              '2 bytes+
        Dim fNoon As UInt16               '2 bytes+ - quarter day volume for currencies (4 times a day, always quarter day)
        Dim fCash As UInt16               '2 bytes+ - quarter day open interest for currencies  (4 times a day, always quarter day)
        ''' <summary>
        ''' Three-byte little-endian count, decoded by CalculateVolAndOpenInt.
        ''' </summary>
        Dim fVolume() As Byte       'volume could be in number of contracts whereas money contract is about cash
        Dim fOpenInt() As Byte      'open interest, number of contracts that are outstanding
        Dim fcontractVolume() As Byte       'volume could be in number of contracts whereas money contract is about cash
        Dim fcontractOpenInt() As Byte      'open interest, number of contracts that are outstanding
        ''' <summary>
        ''' Only the first byte is used: it carries two extra high bits for each of close, low, high
        ''' and open, at bit pairs 0, 1, 2 and 3.
        ''' </summary>
        Dim extendedBits() As Byte      ' used for extended precision
        Dim x1 As Byte                      'spare

        Public Sub ReadData(oBin As BinaryReader)
            dDate = oBin.ReadBytes(4)
            nDayOfWeek = oBin.ReadByte
            fOpen = oBin.ReadUInt16()
            fHigh = oBin.ReadUInt16()
            fLow = oBin.ReadUInt16()
            fClose = oBin.ReadUInt16()
            fNoon = oBin.ReadUInt16()
            fCash = oBin.ReadUInt16()
            fVolume = oBin.ReadBytes(3)
            fOpenInt = oBin.ReadBytes(3)
            fcontractVolume = oBin.ReadBytes(3)
            fcontractOpenInt = oBin.ReadBytes(3)
            extendedBits = oBin.ReadBytes(2)
            x1 = oBin.ReadByte
        End Sub

        ''' <summary>
        ''' Writes the bar in the same order and widths as ReadData, padding missing byte arrays so
        ''' the record stays 32 bytes.
        ''' </summary>
        Public Sub WriteDate(oBin As BinaryWriter)
            If dDate Is Nothing Then
                CLSMetaStock.WriteEmptySpace(4, oBin)
            Else
                oBin.Write(dDate)
            End If
            oBin.Write(nDayOfWeek)
            oBin.Write(fOpen)
            oBin.Write(fHigh)
            oBin.Write(fLow)
            oBin.Write(fClose)
            oBin.Write(fNoon)
            oBin.Write(fCash)
            If fVolume Is Nothing Then
                CLSMetaStock.WriteEmptySpace(3, oBin)
            Else
                oBin.Write(fVolume)
            End If
            If fOpenInt Is Nothing Then
                CLSMetaStock.WriteEmptySpace(3, oBin)
            Else
                oBin.Write(fOpenInt)
            End If
            If fcontractVolume Is Nothing Then
                CLSMetaStock.WriteEmptySpace(3, oBin)
            Else
                oBin.Write(fcontractVolume)
            End If

            If fcontractOpenInt Is Nothing Then
                CLSMetaStock.WriteEmptySpace(3, oBin)
            Else
                oBin.Write(fcontractOpenInt)
            End If
            If extendedBits Is Nothing Then
                CLSMetaStock.WriteEmptySpace(2, oBin)
            Else
                oBin.Write(extendedBits)
            End If
            oBin.Write(x1)
        End Sub

    End Structure

    ''' <summary>
    ''' Directory kinds distinguished by GetFileFormatType from which index file is present.
    ''' </summary>
    Private Enum enuDirType
        NODATA
        MSDATA
        CSIDATA
        CSVDATA
    End Enum

    ''' <summary>
    ''' Directory whose QMASTER is currently loaded. SwitchToPath compares against it to skip
    ''' reloading on repeated calls for the same path.
    ''' </summary>
    Private msPath As String

    Public Function GetOtherFormat(sFormatName As String) As CallaRo.ICyleZa Implements CallaRo.ICyleZa.GetOtherFormat
    End Function

    Public Sub DeleteSymbol(sSymbol As String, sCountry As String,
     sExchange As String, nSymbolType As CallaRo.enuSymbolType, sPath As String,
     nProfileMode As CallaRo.enuProfileMode, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short,
     bRefresh As Boolean) Implements CallaRo.ICyleZa.DeleteSymbol
    End Sub

    Private Sub DeleteAllData(nProfileMode As CallaRo.enuProfileMode) Implements CallaRo.ICyleZa.DeleteAllData
    End Sub

    Public ReadOnly Property DirectoryBased As Boolean Implements CallaRo.ICyleZa.DirectoryBased
        Get
            DirectoryBased = True
        End Get
    End Property

    ''' <summary>
    ''' Resolves the data file of a symbol in the same way LoadData does. For example, record index
    ''' 4 with the four-digit pattern gives sPath\F0005.dta; an unknown symbol returns sPath
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property FullPath(sSymbol As String, sCountry As String,
     sExchange As String, nSymbolType As CallaRo.enuSymbolType, sPath As String,
     nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short) As String Implements CallaRo.ICyleZa.FullPath
        Get
            Dim nSymbolIndex As Integer

            'first switch the to right directory (within our case it have to be a 
            'path specifying the directory)
            SwitchToPath(sPath)

            ' Besides locating the record, FindSymbol also sets mnConvertionFactor here.
            nSymbolIndex = FindSymbol(sSymbol)
            If nSymbolIndex >= 0 Then
                FullPath = sPath & "\" & "F" & String.Format(("{0:" & GetRightDataFormat(sPath) & "}"), nSymbolIndex + 1) & ".dta"
            Else
                FullPath = sPath    'use path to indicate the wrong path
            End If
        End Get
    End Property

    Public Sub GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements CallaRo.ICyleZa.GetCountries
        nNumCountries = 0
    End Sub

    Sub GetLists(nSymbolType As CallaRo.enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements CallaRo.ICyleZa.GetLists
    End Sub

    ''' <summary>
    ''' Only the name comes from the index record. Country, exchange, dates and prices are fixed
    ''' placeholder values. The integer results 1 and 0 become True and False under Option Strict
    ''' Off.
    ''' </summary>
    Function GetSymbolInfo(sPath As String, sSymbol As String, ByRef tSymbolInfo As CallaRo.TypeSymbolInfo) As Boolean Implements CallaRo.ICyleZa.GetSymbolInfo
        Dim lSymbolIndex As Integer

        SwitchToPath(sPath)
        lSymbolIndex = FindSymbol(sSymbol)

        If lSymbolIndex >= 0 Then
            tSymbolInfo.sCountry = "US"
            tSymbolInfo.sName = CString2VB(mtSymbols(lSymbolIndex).sName)
            tSymbolInfo.sExchange = "N/A"
            tSymbolInfo.dStartDate = #1/1/1970#
            tSymbolInfo.dEndDate = #1/1/1970#
            tSymbolInfo.fPrevClose = 0
            tSymbolInfo.fOpen = 0
            tSymbolInfo.fhigh = 0
            tSymbolInfo.fLow = 0
            tSymbolInfo.fClose = 0
            tSymbolInfo.fVOlume = 0
            GetSymbolInfo = 1
        Else
            GetSymbolInfo = 0
        End If
    End Function

    ''' <summary>
    ''' sList is treated as a directory path. Rows are produced only for records flagged "0" and are
    ''' packed without gaps, so row k is the k-th active record rather than mtSymbols(k).
    ''' </summary>
    Sub GetSymbols(sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As CallaRo.enuFieldType, ByRef avInfo(,) As Object) Implements CallaRo.ICyleZa.GetSymbols
        Dim lSymbolIndex, lCurrentSymbol As Integer

        SwitchToPath(sList)

        ' The row count comes from the active-record count of the last index load, matching the
        ' rows the loop below fills.
        lNumSymbols = mnNumSymbols
        nNumFields = 3
        If lNumSymbols > 0 Then
            ReDim asCaption(nNumFields - 1)
            ReDim anType(nNumFields - 1)
            ReDim avInfo(lNumSymbols - 1, nNumFields - 1)

            asCaption(0) = "Symbol"
            anType(0) = CallaRo.enuFieldType.eString
            asCaption(1) = "Name"
            anType(1) = CallaRo.enuFieldType.eString
            ' The End column is declared, but the loop below leaves it empty.
            asCaption(2) = "End"
            anType(2) = CallaRo.enuFieldType.eDouble

            For lSymbolIndex = 0 To UBound(mtSymbols)
                If mtSymbols(lSymbolIndex).Deleted = "0" Then
                    avInfo(lCurrentSymbol, 0) = CString2VB(mtSymbols(lSymbolIndex).StockSymbol)
                    avInfo(lCurrentSymbol, 1) = CString2VB(mtSymbols(lSymbolIndex).sName)
                    lCurrentSymbol += 1
                End If
            Next
        End If
    End Sub

    Public Sub Initialize() Implements CallaRo.ICyleZa.Initialize
    End Sub

    Public ReadOnly Property IsInstalled(nSymbolType As CallaRo.enuSymbolType, bFuzzyAnswer As Boolean) As Boolean Implements CallaRo.ICyleZa.IsInstalled
        Get
            IsInstalled = True
        End Get
    End Property

    ''' <summary>
    ''' Only non-minute periodicities are served. Country, exchange, profile, compression and record
    ''' limits are ignored, and the return value is the number of bars placed in the arrays.
    ''' </summary>
    Function LoadData(sSymbol As String, sCountry As String,
     sExchange As String, nSymbolType As CallaRo.enuSymbolType, sPath As String,
     nProfileMode As CallaRo.enuProfileMode, lMaxNumRec As Integer, dMarketDate As Date,
     nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, ByRef adDate() As Date,
     ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
     ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single,
     ByRef dLastUpdated As Date, ByRef dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.LoadData
        Dim nSymbolIndex As Integer

        ' we have no intraday data
        If nPeriodicity = CallaRo.enuPeriodicity.eMinute Then
            LoadData = 0
            Exit Function
        End If

        SwitchToPath(sPath)

        nSymbolIndex = FindSymbol(sSymbol)

        If nSymbolIndex >= 0 Then
            ' The file number is the record index plus one, padded by the pattern
            ' GetRightDataFormat chooses, so the index order of QMASTER must match the numbering
            ' of the data files.
            LoadData = LoadCSIData(sPath & "\" & "F" & String.Format(("{0:" & GetRightDataFormat(sPath) & "}"), nSymbolIndex + 1) & ".dta", adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        Else
            LoadData = 0
        End If
    End Function

    Public ReadOnly Property [ReadOnly] As Boolean Implements CallaRo.ICyleZa.ReadOnly
        Get
            [ReadOnly] = True
        End Get
    End Property

    Sub Refresh(nSymbolType As CallaRo.enuSymbolType) Implements CallaRo.ICyleZa.Refresh

    End Sub

    Function SaveData(sSymbol As String, sCountry As String, sExchange As String,
     nSymbolType As CallaRo.enuSymbolType, sName As String, sPath As String, nProfileMode As CallaRo.enuProfileMode,
     nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, bAppend As Boolean, lNumRec As Integer,
     ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
     ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, nBarsSaved As Integer,
     dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.SaveData
    End Function

    Public Sub Terminate() Implements CallaRo.ICyleZa.Terminate
    End Sub

    ''' <summary>
    ''' A path is accepted only if it is an existing directory containing a qmaster file. Dir
    ''' returns an empty string when nothing matches. Any exception is logged and the result stays
    ''' at its default of False.
    ''' </summary>
    Public Function ValidPath(sPath As String) As Boolean Implements CallaRo.ICyleZa.ValidPath
        Try
            If Not System.IO.Directory.Exists(sPath) Then
                ValidPath = False
                Exit Function
            End If
            If SafeGetAttr(sPath) And FileAttribute.Directory Then
                ' a directory
                ' but we cannot test if a file exists in the directory
                ' that is because dir succeds on empty string
                ValidPath = (Len(Dir(sPath & "\qmaster")) > 0)
            End If
        Catch ex As Exception
            Log("ICyleZa_ValidPath: '" & sPath & "'")
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Function

    Public ReadOnly Property VendorName As String Implements CallaRo.ICyleZa.VendorName
        Get
            VendorName = "CSI"
        End Get
    End Property

    Public Function VendorSymbol(sOTSymbol As String, sCountry As String, sOTExchange As String,
            nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.VendorSymbol
        VendorSymbol = sOTSymbol
    End Function

    Public Function FindPathForSymbol(sDataPath As String,
                                      sSymbol As String,
                                      sCountry As String,
                                      nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.FindPathForSymbol
    End Function

    ''' <summary>
    ''' Returns the number of bars loaded and resizes every array to exactly that length. It returns
    ''' 0 without touching the arrays when the file is missing or its header reports no records.
    ''' </summary>
    Private Function LoadCSIData(sPath As String, ByRef adDate() As Date, ByRef afOpen() As Single,
     ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
     ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
        If Not System.IO.File.Exists(sPath) Then
            LoadCSIData = 0
            Exit Function ' file does not exists
        End If

        ' The header and every bar are read sequentially from the same reader, so the header must
        ' be consumed first for the bars to align.
        Dim oStream As New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim oBin As New BinaryReader(oStream)

        Dim tHeader As CSIDataHeader
        tHeader.ReadData(oBin)

        Dim lTotalNumRec As Integer
        ' The record count comes from the header's end-record field through ConvertMSBin2Float. It
        ' sizes the arrays and bounds how many bars are kept.
        lTotalNumRec = ConvertMSBin2Float(tHeader.nEndRecord(0))

        If lTotalNumRec = 0 Then
            oBin.Close()
            oStream.Close()
            LoadCSIData = 0
            Exit Function ' no records are available
        End If

        Dim bExtended As Boolean
        ' With the flag set, each price gains two extra high bits from extendedBits(0), widening
        ' the raw range from 16 to 18 bits.
        bExtended = (tHeader.nExtendedFlag = "0")

        Dim tdataRec As New CSIDataRec
        Dim i As Integer
        If lTotalNumRec > 0 Then
            ReDim adDate(lTotalNumRec - 1)
            ReDim afOpen(lTotalNumRec - 1)
            ReDim afHigh(lTotalNumRec - 1)
            ReDim afLow(lTotalNumRec - 1)
            ReDim afClose(lTotalNumRec - 1)
            ReDim afVolume(lTotalNumRec - 1)
            ReDim afOpenInt(lTotalNumRec - 1)

            For i = 0 To lTotalNumRec - 1
                ' Stops early when the file holds fewer bars than the header claims. The trim
                ' below then shortens the arrays to the bars actually stored.
                If oBin.BaseStream.Position >= oBin.BaseStream.Length Then
                    Exit For
                End If
                tdataRec.ReadData(oBin)
                'there should not be any week end day in the files from CSI
                'but they are, so to be compatible with our standards
                If tdataRec.nDayOfWeek <= 5 AndAlso tdataRec.nDayOfWeek >= 1 Then
                    adDate(i) = CLSMetaStock.ConvertMSDate2VBDate(tdataRec.dDate)
                    ' A factor of 0 means the raw integer, plus any extension bits, is used as the
                    ' price. Any other factor goes through CSIApplyConversionFactor.
                    If mnConvertionFactor = 0 Then
                        ' Bit pair 3 of the extension byte belongs to open, 2 to high, 1 to low
                        ' and 0 to close.
                        afOpen(i) = tdataRec.fOpen + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 3)
                        afHigh(i) = tdataRec.fHigh + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 2)
                        afLow(i) = tdataRec.fLow + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 1)
                        afClose(i) = tdataRec.fClose + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 0)
                    Else
                        afOpen(i) = CSIApplyConversionFactor(tdataRec.fOpen + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 3))
                        afHigh(i) = CSIApplyConversionFactor(tdataRec.fHigh + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 2))
                        afLow(i) = CSIApplyConversionFactor(tdataRec.fLow + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 1))
                        afClose(i) = CSIApplyConversionFactor(tdataRec.fClose + UseExtendedBit(bExtended, tdataRec.extendedBits(0), 0))
                    End If
                    afVolume(i) = CalculateVolAndOpenInt(tdataRec.fVolume)
                    afOpenInt(i) = CalculateVolAndOpenInt(tdataRec.fOpenInt)
                Else
                    ' Stepping i back means the next bar reuses this slot and the loop runs one
                    ' extra time. For example, with three slots and bars Mon, Sat, Tue, Wed, the
                    ' kept bars are Mon, Tue and Wed in slots 0 to 2.
                    i = i - 1 ' this bar was not loaded so decrease index by one
                End If
            Next i
        End If
        oBin.Close()
        oStream.Close()

        'resize the arrays in case bars were skipped or the file ended early
        If i < lTotalNumRec Then
            ' After an early exit, i equals the number of filled slots. For example, if the file
            ' ends after Mon, Sat and Tue, i is 2 and each array is cut to two elements. When i is
            ' 0, the arrays become empty.
            ReDim Preserve adDate(i - 1)
            ReDim Preserve afOpen(i - 1)
            ReDim Preserve afHigh(i - 1)
            ReDim Preserve afLow(i - 1)
            ReDim Preserve afClose(i - 1)
            ReDim Preserve afVolume(i - 1)
            ReDim Preserve afOpenInt(i - 1)
            lTotalNumRec = i
        End If

        LoadCSIData = lTotalNumRec
    End Function

    ''' <summary>
    ''' Decodes a 3-byte little-endian count: the first two bytes form an unsigned 16-bit value, and
    ''' the third byte adds multiples of 65536. For example, bytes 0x10, 0x27, 0x02 give 10000 +
    ''' 131072 = 141072.
    ''' </summary>
    Private Function CalculateVolAndOpenInt(aBytes() As Byte) As Single
        Dim n4thByte As Byte
        n4thByte = aBytes(2)
        ' ReDim Preserve builds a new two-element array for the local parameter only, so the
        ' caller's three-byte field is left intact. BitConverter then reads just those two bytes.
        ReDim Preserve aBytes(1)
        CalculateVolAndOpenInt = BitConverter.ToUInt16(aBytes, 0)
        If n4thByte > 0 Then
            CalculateVolAndOpenInt = CSng(CalculateVolAndOpenInt + (Math.Pow(2, 16) * n4thByte))
        End If

    End Function

    ''' <summary>
    ''' Turns a raw integer price into a real price using mnConvertionFactor. Factors outside -4 to
    ''' 4 return the input unchanged, and a factor of 0 would fall through every case and return 0,
    ''' which is why LoadCSIData avoids calling it then.
    ''' </summary>
    Private Function CSIApplyConversionFactor(ByVal fValue As Single) As Single
        Dim fShift As Single = 1
        Dim fReturn As Single = 0
        Dim fFractValue As Single = 0 'used for some special case conversionfactors
        Dim i As Integer = 1 'counter for loop

        If mnConvertionFactor < -4 OrElse mnConvertionFactor > 4 Then
            CSIApplyConversionFactor = fValue
            Exit Function
        End If

        ' Positive factors shift the decimal point left. After the loop, fReturn is fValue divided
        ' by 10 to that power: 12345 with factor 2 gives 123.45. A fractional factor such as 2.5
        ' still divides by 100, since the loop runs only while i stays within the factor.
        If mnConvertionFactor > 0 Then ' The conversion factor is less than the actual price; e.g. it is 100 oz.
            While i <= mnConvertionFactor
                fShift *= 10
                fReturn = fValue / fShift
                i += 1
            End While
        Else ' The conversion factor is greater than the actual price; e.g. it is 1/100 for Treasury Bonds.
            ' For the fractional cases, the last two decimal digits of the raw value hold the
            ' numerator, and the digits before them hold the whole part.
            fFractValue = CLng(fValue) Mod 100 'zero out the integer 
            Select Case mnConvertionFactor
                Case -1
                    ' The last digit counts eighths: 1234 becomes 123 + 4/8 = 123.5.
                    fReturn = (fValue \ 10) + CSng((CLng(fValue) Mod 10) / 8) ' using integer division. valid for 10 and 1/10
                Case -2
                    ' The last two digits count sixteenths: 1208 becomes 12 + 8/16 = 12.5. Factors
                    ' -3 and -4 work the same way with thirty-seconds and sixty-fourths, so 10116
                    ' with -3 gives 101 + 16/32 = 101.5.
                    fReturn = (fValue \ 100) + (fFractValue / 16)
                Case -3
                    fReturn = (fValue \ 100) + (fFractValue / 32)
                Case -4
                    fReturn = (fValue \ 100) + (fFractValue / 64)
            End Select
        End If
        CSIApplyConversionFactor = fReturn
    End Function

    ''' <summary>
    ''' Moves bit pair nPos of nByte up to bits 16 and 17, so the result is 0, 65536, 131072 or
    ''' 196608. TIIf picks that value or 0 according to bUseExtend. For example, with nByte
    ''' &amp;HC1, nPos 0 masks 1 and gives 65536, while nPos 3 masks &amp;HC0 (192) and shifts it
    ''' left by 10, giving 196608.
    ''' </summary>
    Private Function UseExtendedBit(bUseExtend As Boolean, nByte As Byte, nPos As Short) As Single
        UseExtendedBit = TIIf(bUseExtend, (nByte And (3 << (2 * nPos))) << (16 - (2 * nPos)), 0)
    End Function

    ''' <summary>
    ''' Linear, case-insensitive search over active records by StockSymbol. For commodities, this
    ''' has already been rebuilt by LoadMasterFile. The first match wins, so duplicate symbols
    ''' resolve to the lowest index.
    ''' </summary>
    Private Function FindSymbol(sSymbol As String) As Integer
        Dim i As Integer

        FindSymbol = -1
        Try
            For i = 0 To UBound(mtSymbols)
                If mtSymbols(i).Deleted = "0" AndAlso StrComp(CString2VB(mtSymbols(i).StockSymbol), sSymbol, CompareMethod.Text) = 0 Then
                    ' This conversion runs before the index is assigned, so a factor that cannot
                    ' be converted leaves the result at -1 and the symbol is treated as not found.
                    ' When no match occurs, the previous factor stays in place.
                    mnConvertionFactor = CSng(mtSymbols(i).ConversionFactor.Trim)
                    FindSymbol = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            Log("The conversion factor in QMaster is invalid to convert to single")
        End Try
    End Function

    ''' <summary>
    ''' The checks run in order, so a directory holding both MASTER and QMASTER is classed as
    ''' MSDATA.
    ''' </summary>
    Private Function GetFileFormatType(sFilePath As String) As enuDirType
        If sFilePath Is Nothing OrElse sFilePath.Length = 0 Then
            GetFileFormatType = enuDirType.NODATA
            Exit Function
        End If

        If System.IO.File.Exists(sFilePath & "\MASTER") Then
            GetFileFormatType = enuDirType.MSDATA
        ElseIf System.IO.File.Exists(sFilePath & "\QMASTER") Then
            GetFileFormatType = enuDirType.CSIDATA
        ElseIf System.IO.File.Exists(sFilePath & "\*.csv") Then
            GetFileFormatType = enuDirType.CSVDATA
        Else
            GetFileFormatType = enuDirType.NODATA
        End If
    End Function

    ''' <summary>
    ''' The index is reloaded only when the path changes. An invalid path leaves mtSymbols empty, so
    ''' later lookups return -1.
    ''' </summary>
    Private Sub SwitchToPath(sPath As String)
        If sPath = msPath Then Exit Sub

        msPath = sPath

        ReDim mtSymbols(-1) ' release the symbol information

        If ValidPath(sPath) Then LoadMasterFile(sPath)
    End Sub

    ''' <summary>
    ''' Fills mtSymbols from QMASTER and counts active records. Commodity records get a constructed
    ''' symbol so that FindSymbol and GetSymbols can match and list them.
    ''' </summary>
    Private Sub LoadMasterFile(sFilePath As String)
        Dim lLoadPosition As Integer ' load position
        Dim lMaxNumElements As Integer

        Dim oStream As New FileStream(sFilePath & "\QMASTER", FileMode.Open, FileAccess.Read)
        Dim oBin As New BinaryReader(oStream)
        ' The capacity is one slot per 64-byte record. ReDim with this upper bound gives one spare
        ' slot.
        lMaxNumElements = oStream.Length \ 64
        ReDim mtSymbols(lMaxNumElements)

        mnNumSymbols = 0 'reading the master file updates mnNumSymbols
        While oBin.BaseStream.Position < oBin.BaseStream.Length  'read the file until the end
            If lLoadPosition <= lMaxNumElements Then
                mtSymbols(lLoadPosition).ReadData(oBin)
                ' A record flagged "9" ends the load. Stepping the position back before leaving
                ' makes the final trim drop that record: with records active and then "9", only
                ' index 0 is kept.
                If mtSymbols(lLoadPosition).Deleted = "9" Then
                    lLoadPosition = lLoadPosition - 1
                    Exit While
                ElseIf mtSymbols(lLoadPosition).Deleted = "0" Then
                    mnNumSymbols = mnNumSymbols + 1
                    ' Commodity records, flagged "C" in any case, replace their stock symbol with
                    ' commodity symbol, delivery month, a slash and delivery year.
                    If StrComp(mtSymbols(lLoadPosition).sCommodityOrStock, "C", CompareMethod.Text) = 0 Then
                        mtSymbols(lLoadPosition).StockSymbol = ConstructCommoditySymbol(mtSymbols(lLoadPosition))
                    End If
                End If
            Else
                ReDim Preserve mtSymbols(lMaxNumElements * 2)
                lMaxNumElements *= 2
            End If
            lLoadPosition = lLoadPosition + 1
        End While

        oBin.Close()
        oStream.Close()

        ' After a normal end, lLoadPosition equals the number of records read, so the trim keeps
        ' those plus one empty trailing slot. That slot's Deleted is not "0", so searches and
        ' listings skip it.
        If lLoadPosition < lMaxNumElements Then
            ReDim Preserve mtSymbols(lLoadPosition)
        End If
    End Sub

    Private Function ConstructCommoditySymbol(tSymbol As MasterRec) As String
        ConstructCommoditySymbol = tSymbol.sCommoditySymbol & tSymbol.DeliveryMonth & "/" & tSymbol.DeliveryYear
    End Function

    ''' <summary>
    ''' Picks the zero padding for data file names from the first file in the directory whose name
    ''' contains an upper-case F, falling back to the last file. A base name of at most four
    ''' characters selects the four-digit pattern, and a longer one selects the seven-digit pattern.
    ''' The directory is scanned on every call.
    ''' </summary>
    Private Function GetRightDataFormat(sPath As String) As String
        Dim sFiles As String()
        Dim i As Integer

        sFiles = System.IO.Directory.GetFiles(sPath)

        'get an example of any data file in the path
        Do Until i = UBound(sFiles) OrElse Path.GetFileName(sFiles(i)).IndexOf("F") >= 0
            i += 1
        Loop

        If Path.GetFileNameWithoutExtension(sFiles(i)).Length <= 4 Then
            ' mnMaxRecs is recorded as a side effect alongside the chosen pattern.
            mnMaxRecs = 999
            GetRightDataFormat = DATAFILEFORMAT1
        Else
            mnMaxRecs = 9999999
            GetRightDataFormat = DATAFILEFORMAT2
        End If
    End Function

End Class
