' Reads and writes a folder of price data made of index files (master, emaster, xmaster) plus one
' bar file per symbol, named F<n>.dat or F<n>.mwd, and exposes it through ICyleZa. SwitchToPath
' loads the index tables into member arrays for one folder. FindSymbol then maps a symbol to a
' table and an index, which the load, save, delete and split methods turn into a bar file name.
' Bar files use fixed 20, 24 or 28-byte records chosen by field count, with the header filling the
' first slot, so header counts are one above the bar count. mbMasterHeader and mbDataHeader are
' one-shot gates that callers must set before a single-entry or header write.
Imports CallaRo.modOTError
Imports DorteZo.CVendorsUtils
Imports System.Runtime.InteropServices
Imports CallaRo
Imports PelviLix
Imports System.IO

''' <summary>
''' Exposed to COM with fixed class and interface GUIDs, so changing either value detaches clients
''' already registered against them.
''' </summary>
<ComClass("E1E124D8-F35E-472F-B2FE-A53A4158AF70", "EF32F396-2DAB-46B4-A91C-4AF9BB41E9E0")>
Public Class CLSMetaStock
    Implements ICyleZa

    ' Constants
    Const MASTER_REC_SIZE As Int32 = 53
    ''' <summary>
    ''' Byte size of the xmaster header (4+6+4+4+132) and of each xmaster entry (1+14+1+44+...+30).
    ''' LoadXMasterFile caps the header count with it, and entry i starts at 150 * (i + 1).
    ''' </summary>
    Const MASTERX_REC_SIZE As Int32 = 150

    ''' <summary>
    ''' Highest master file number, so master entries use F1 to F255. xmaster file numbers are
    ''' stored with this value added, so the first one is 256.
    ''' </summary>
    Const MS_MAXFILES As Int16 = 255
    ''' <summary>
    ''' Largest xmaster entry count at which CreateSymbol still adds xmaster entries, giving file
    ''' numbers 256 to 6255.
    ''' </summary>
    Const MS_MAXFILESX As Int16 = 6000

    ''' <summary>
    ''' Absolute tolerance for the close comparisons in IsAdjustedForSplit, in the same units as the
    ''' stored prices.
    ''' </summary>
    Const ERROR_MARGIN As Single = 0.05                     ' In dollars
    Const RATIO_ERROR_MARGIN As Single = 0.15               ' Percentage ratio

    Const MS_DATA5 As Int16 = 16
    Const MS_DATA6 As Int16 = 20
    Const MS_DATA7 As Int16 = 24

    ''' <summary>
    ''' Passed as the vendor id to the symbol translation, and also reused as the 16-byte width of
    ''' the master and emaster name fields and of the 5-field header filler.
    ''' </summary>
    Private Const METASTOCK_ID As Int32 = 16
    Private Const METASTOCK_NAME As String = "MetaStock"

    Private Const VENDORSDATABASENAME As String = "Vendors.otd"
    ''' <summary>
    ''' Relative path: VendorSymbol and FindPathForSymbol prefix it with gsPath, or with the user
    ''' application path plus a backslash when gsPath is empty.
    ''' </summary>
    Private Const VENDORSDATABASE As String = "\Dlls\" & VENDORSDATABASENAME

#Region " Structures "

    ''' <summary>
    ''' Master file header of 53 bytes, the same size as one entry: symbol count, allocated slot
    ''' count and 49 bytes kept as read so that a rewrite reproduces them. Initialize must run
    ''' before WriteData, because the fixed-array attribute does not allocate abData, and writing a
    ''' Nothing array fails (the failure is only logged).
    ''' </summary>
    Private Structure tMasterRec1
        Dim nNumSymbols As Int16                            ' Number of symbols
        Dim nNumAllocated As Int16                          ' Number of allocated slots for symbols (nNumSymbols <= nNumAllocated)
        <VBFixedArray(48)> Dim abData() As Byte             ' Undefined data in hex 2E 01 00 3F 00...00 (49 bytes of 00)
        Public Sub Initialize()
            ReDim abData(48)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                nNumSymbols = oReader.ReadInt16
                nNumAllocated = oReader.ReadInt16
                ' Keeps count <= allocated even for a damaged header. LoadMasterFile sizes
                ' matSymbols from nNumAllocated, so a smaller value would leave too few slots for
                ' the entries it reads.
                If nNumAllocated < nNumSymbols Then nNumAllocated = nNumSymbols
                abData = oReader.ReadBytes(49)
            Catch eX As Exception
                ' Read errors are logged, not rethrown, so a short file leaves whatever fields
                ' were read and the caller goes on with them.
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(nNumSymbols)
                oWriter.Write(nNumAllocated)
                oWriter.Write(abData)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' emaster header, 2+2+188 = 192 bytes, the same size as an emaster entry. It is only read:
    ''' WriteData throws NotImplementedException, so any path that reaches WriteEMasterFile ends
    ''' with that exception.
    ''' </summary>
    Private Structure tEMasterRec1
        Dim nNumSymbols As Int16                            ' Number of symbols
        Dim nNumAllocated As Int16                          ' Number of allocated slots for symbols (nNumSymbols <= nNumAllocated)
        <VBFixedArray(188)> Dim abData() As Byte            '  0 Undefined data in hex 01 00 FC 00 03 00 02 00 00 01 F4 01 30 00 07 00 00 00 .... (189 bytes of 00)
        Public Sub Initialize()
            ReDim abData(188)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                nNumSymbols = oReader.ReadInt16
                nNumAllocated = oReader.ReadInt16
                If nNumAllocated < nNumSymbols Then nNumAllocated = nNumSymbols
                abData = oReader.ReadBytes(188)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            ' EMaster files modified in MetaStock are not updated properly,
            ' so we rely on the original structure and never write them
            Throw New NotImplementedException("MetaStock EMaster files are read-only")
        End Sub
    End Structure

    ''' <summary>
    ''' One 53-byte master entry. The order of the reads in ReadData and the writes in WriteData is
    ''' the file layout and must match MASTER_REC_SIZE. The name is 16 bytes, the symbol 14, and
    ''' each date 4 bytes in the packed form decoded by ConvertMSDate2VBDate.
    ''' </summary>
    Private Structure tMasterRec2
        ' Specific
        Dim nFileNum As Byte                                ' Data file number (the number in F<num>.dat); Min: 1 for M S(30 for Screener) Max: 255.
        Dim x1a As Byte                                     ' Ignored (1 for M S(30 for Screener))
        Dim x1b As Byte                                     ' Ignored (1 for M S(30 for Screener))
        Dim nReclen As Byte                                 ' If different than D, record length
        Dim nNumFields As Byte                              ' Number of fields (7=full record) Min: 1 Max: 7
        Dim x2a As Byte                                     ' Ignored (0 for M S(40 for Screener))
        Dim x2b As Byte                                     ' Ignored (1 for M S(1 for Screener))
        <VBFixedString(METASTOCK_ID), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=METASTOCK_ID)> Dim sName As String '  1 Company Name / description
        Dim z1 As Byte                                      ' Ignored (32 for M S (128 for Screener)[End of Symbol in Symbol column])
        Dim x3 As Byte                                      ' Ignored (32 for M S (8 for Screener))
        <VBFixedArray(3)> Dim abStartDate() As Byte         ' Start date, case in M S  Date MS format conv binary (eight-byte) x 100
        <VBFixedArray(3)> Dim abEndDate() As Byte           ' End date,   case in M S, Date MS format conv binary (eight-byte) x 100
        <VBFixedString(1), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Dim sPeriod As String '  2 Daily (D) or Weekly (W)
        Dim x4 As Byte                                      ' Tag? Ignored, was 10 for M S
        Dim x5 As Byte                                      ' Tag? Ignored, was 32 for M S
        <VBFixedString(14), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Dim sSymbol As String '  3 Symbol (3-15 characters)
        Dim z2 As Byte                                      ' Tag? Ignored, do not change
        Dim nFlag As Byte                                   ' Ignored, was 37 in M S
        Dim x6 As Byte                                      ' Tag? Ignored, was 32 for M S
        Public Sub Initialize()
            ReDim abStartDate(3)
            ReDim abEndDate(3)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)

            With Me
                ' ReadByte throws EndOfStreamException at end of file, and LoadMasterFile catches
                ' that to stop on a truncated master file.
                .nFileNum = oReader.ReadByte()
                .x1a = oReader.ReadByte()
                .x1b = oReader.ReadByte()
                .nReclen = oReader.ReadByte()

                .nNumFields = oReader.ReadByte
                .x2a = oReader.ReadByte
                .x2b = oReader.ReadByte
                ' The name width reuses METASTOCK_ID, which is 16.
                .sName = StringFromBinary(oReader, METASTOCK_ID)
                .z1 = oReader.ReadByte
                .x3 = oReader.ReadByte
                .abStartDate = oReader.ReadBytes(4)
                .abEndDate = oReader.ReadBytes(4)
                .sPeriod = StringFromBinary(oReader, 1)
                .x4 = oReader.ReadByte
                .x5 = oReader.ReadByte
                .sSymbol = StringFromBinary(oReader, 14)
                .z2 = oReader.ReadByte
                .nFlag = oReader.ReadByte
                .x6 = oReader.ReadByte
            End With
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            With Me
                oWriter.Write(.nFileNum)
                oWriter.Write(.x1a)
                oWriter.Write(.x1b)
                oWriter.Write(.nReclen)

                oWriter.Write(.nNumFields)
                oWriter.Write(.x2a)
                oWriter.Write(.x2b)
                ' A Nothing field is written as spaces of the field's width, so every entry keeps
                ' its 53 bytes and the entries after it stay at their offsets.
                If .sName Is Nothing Then
                    WriteEmptySpace(METASTOCK_ID, oWriter)
                Else
                    StringToBinary(.sName, METASTOCK_ID, oWriter)
                End If
                oWriter.Write(.z1)
                oWriter.Write(.x3)
                If .abStartDate Is Nothing Then
                    WriteEmptySpace(4, oWriter)
                Else
                    oWriter.Write(.abStartDate)
                End If
                If .abEndDate Is Nothing Then
                    WriteEmptySpace(4, oWriter)
                Else
                    oWriter.Write(.abEndDate)
                End If
                If .sPeriod Is Nothing Then
                    WriteEmptySpace(1, oWriter)
                Else
                    StringToBinary(.sPeriod, 1, oWriter)
                End If
                oWriter.Write(.x4)
                oWriter.Write(.x5)
                If .sSymbol Is Nothing Then
                    WriteEmptySpace(14, oWriter)
                Else
                    StringToBinary(.sSymbol, 14, oWriter)
                End If
                oWriter.Write(.z2)
                oWriter.Write(.nFlag)
                oWriter.Write(.x6)
            End With
        End Sub
    End Structure

    ''' <summary>
    ''' One 192-byte emaster entry, only ever read. GetSymbols uses its name in place of the master
    ''' name, matching entries by position, when both tables hold the same count.
    ''' </summary>
    Private Structure tEMasterRec2
        <VBFixedArray(1)> Dim abFill1() As Byte       ' 0~1
        Dim nFileNum As Byte ' Data file number (the number in F<num>.dat); Min: 1 for M S (30 for Screener) Max: 255.
        <VBFixedArray(2)> Dim abFill2() As Byte       ' 3~5
        Dim nNumFields As Byte ' Number of fields (7=full record) Min: 1 Max: 7
        <VBFixedArray(3)> Dim abFill3() As Byte       ' 7~10
        <VBFixedString(14), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Dim sSymbol As String ' 11 ~ 24
        <VBFixedArray(6)> Dim abFill4() As Byte       ' 25~31
        <VBFixedString(16), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)> Dim sName As String ' 32 ~ 47
        <VBFixedArray(11)> Dim abFill5() As Byte      ' 48~59
        <VBFixedString(1), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Dim sPeriod As String ' 60 ~ 60 ?
        <VBFixedArray(2)> Dim abFill6() As Byte       ' 61~63
        <VBFixedArray(3)> Dim abStartDate() As Byte   ' 64 ~ 67
        <VBFixedArray(3)> Dim abFill7() As Byte       ' 68 ~ 71
        <VBFixedArray(3)> Dim abEndDate() As Byte     ' 72 ~ 75
        <VBFixedArray(61)> Dim abFill8() As Byte      ' 76 ~ 138
        <VBFixedString(32), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Dim sNameNew As String ' Not sure about the length yet -> 139 ~ 170
        <VBFixedArray(21)> Dim abFill9() As Byte      ' 171 ~ 188
        Public Sub Initialize()
            ReDim abFill1(1)
            ReDim abFill2(2)
            ReDim abFill3(3)
            ReDim abFill4(6)
            ReDim abFill5(11)
            ReDim abFill6(2)
            ReDim abFill7(3)
            ReDim abFill8(61)
            ReDim abFill9(21)
            ReDim abStartDate(3)
            ReDim abEndDate(3)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            ' These fields are always 0 from what we have seen
            abFill1 = oReader.ReadBytes(2)
            nFileNum = oReader.ReadByte
            abFill2 = oReader.ReadBytes(3)
            nNumFields = oReader.ReadByte
            abFill3 = oReader.ReadBytes(4)
            sSymbol = StringFromBinary(oReader, 14)
            abFill4 = oReader.ReadBytes(7)
            ' Read with the 16-byte width, at offsets 32 to 47.
            sName = StringFromBinary(oReader, METASTOCK_ID)
            abFill5 = oReader.ReadBytes(12)
            sPeriod = StringFromBinary(oReader, 1)
            abFill6 = oReader.ReadBytes(3)
            abStartDate = oReader.ReadBytes(4)
            abFill7 = oReader.ReadBytes(4)
            abEndDate = oReader.ReadBytes(4)
            abFill8 = oReader.ReadBytes(63)
            ' 4/10/2015 New data detected, name of Emerging Markets instruments, change metastock file format for reading (not for write)
            sNameNew = StringFromBinary(oReader, 32)
            ' When the 32-byte block at offset 139 starts with a non-NUL character, it replaces
            ' the shorter name read above.
            If AscW(sNameNew(0)) <> 0 Then
                sName = sNameNew
            End If
            abFill9 = oReader.ReadBytes(21)
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            ' EMaster files modified in MetaStock are not updated properly,
            ' so we rely on the original structure and never write them
            Throw New NotImplementedException("MetaStock EMaster files are read-only")
        End Sub
    End Structure

    ''' <summary>
    ''' 150-byte xmaster header. Only nNumSymbols is interpreted; every other byte is kept as read
    ''' and written back unchanged.
    ''' </summary>
    Private Structure tXMasterRec1
        <VBFixedArray(3)> Dim x1() As Byte              '  0
        <VBFixedArray(5)> Dim x2() As Byte              '  4
        Dim nNumSymbols As Int32                        '  10 Number of symbols (not zero for M S)
        <VBFixedArray(3)> Dim x3() As Byte              '  14
        <VBFixedArray(131)> Dim x4() As Byte            '  18 ' MSBin array of the next index to use for a new symbol (0xA0 for M S) 2 bytes
        Public Sub Initialize()
            ReDim x1(3)
            ReDim x2(5)
            ReDim x3(3)
            ReDim x4(131)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            x1 = oReader.ReadBytes(4)
            x2 = oReader.ReadBytes(6)
            nNumSymbols = oReader.ReadInt32
            x3 = oReader.ReadBytes(4)
            x4 = oReader.ReadBytes(132)
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            oWriter.Write(x1)
            oWriter.Write(x2)
            oWriter.Write(nNumSymbols)
            oWriter.Write(x3)
            oWriter.Write(x4)
        End Sub
    End Structure

    ''' <summary>
    ''' One 150-byte xmaster entry. The file number is 16 bits, so it can go above 255. The field
    ''' count is stored on disk as a bit mask, which ReadData and WriteData turn into a plain count
    ''' and back.
    ''' </summary>
    Private Structure tXMasterRec2
        Dim x1 As Byte                              ' One byte field always 0x01
        <VBFixedString(14), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Dim sSymbol As String
        Dim x2 As Byte                              ' One byte field always 0x00
        <VBFixedString(44), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=44)> Dim sName As String
        Dim x3 As Byte                              ' One byte field always 0x00
        Dim x4 As Byte                              ' One byte field always 0x00
        <VBFixedString(1), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Dim sPeriod As String
        <VBFixedArray(1)> Dim x5() As Byte          ' MSBin 2 bytes (2E 00 00 00 for M S, 26 00 00 00 for Screener)
        Dim nFileNum As Short                       ' MSBin 2 bytes
        <VBFixedArray(2)> Dim x6() As Byte          ' MSBin 3 bytes Possible number of fields  7F 00 00 07
        Dim nNumFields As Byte                      ' MSBin 1 bytes
        Dim x7 As Byte                              ' One byte field always 0x00
        <VBFixedArray(35)> Dim x8() As Byte         ' 36 values
        Dim lStartDate As Int32                     ' MSBin 3 bytes (EC 89 7A 00 for M S, 00 00 60 00 for Screener) 00 00 00 00
        <VBFixedArray(3)> Dim x9() As Byte          ' 4 values
        Dim lEndDate As Int32                       ' MSBin 3 bytes: start date - end date
        <VBFixedArray(29)> Dim x10() As Byte        ' 30 values
        Public Sub Initialize()
            x1 = 1
            x2 = 0
            x3 = 0
            x4 = 0
            ReDim x5(1)
            ReDim x6(2)
            ReDim x8(35)
            ReDim x9(3)
            ReDim x10(29)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            x1 = oReader.ReadByte()
            sSymbol = StringFromBinary(oReader, 14)
            x2 = oReader.ReadByte()
            sName = StringFromBinary(oReader, 44)
            x3 = oReader.ReadByte()
            x4 = oReader.ReadByte()
            sPeriod = StringFromBinary(oReader, 1)
            x5 = oReader.ReadBytes(2)              ' MSBin

            nFileNum = oReader.ReadInt16            ' MSBin

            x6 = oReader.ReadBytes(3)             ' MSBin

            Dim nFields As Byte = oReader.ReadByte()
            ' Mask to count: 127 gives Log2(128) = 7, 63 gives 6, 31 gives 5, and a zero byte
            ' gives 0.
            nNumFields = CByte(Math.Log(nFields + 1, 2))

            x7 = oReader.ReadByte()
            x8 = oReader.ReadBytes(36)             ' MSBin
            lStartDate = oReader.ReadInt32          ' MSBin time
            x9 = oReader.ReadBytes(4)             ' MSBin
            lEndDate = oReader.ReadInt32            ' MSBin
            x10 = oReader.ReadBytes(30)             ' MSBin
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            oWriter.Write(x1)
            If sSymbol Is Nothing Then
                WriteEmptySpace(14, oWriter)
            Else
                StringToBinary(sSymbol, 14, oWriter)
            End If
            oWriter.Write(x2)
            If sName Is Nothing Then
                WriteEmptySpace(44, oWriter)
            Else
                StringToBinary(sName, 44, oWriter)
            End If
            oWriter.Write(x3)
            oWriter.Write(x4)
            If sPeriod Is Nothing Then
                WriteEmptySpace(1, oWriter)
            Else
                StringToBinary(sPeriod, 1, oWriter)
            End If
            oWriter.Write(x5)
            oWriter.Write(nFileNum)
            oWriter.Write(x6)
            ' Reverses the read conversion: a count of 7 is written as 2^7 - 1 = 127. Counts above
            ' 8 overflow the Byte conversion.
            oWriter.Write(CType((2 ^ nNumFields) - 1, Byte))
            oWriter.Write(x7)
            oWriter.Write(x8)
            oWriter.Write(lStartDate)
            oWriter.Write(x9)
            oWriter.Write(lEndDate)
            oWriter.Write(x10)
        End Sub
    End Structure

    ''' <summary>
    ''' Header of a 7-field bar file, 2+2+24 = 28 bytes, the size of one bar. The header therefore
    ''' fills slot 0 and bar k (1-based) starts at 28 * k. nNumRec counts the header slot too, so a
    ''' file with 10 bars stores 11.
    ''' </summary>
    Private Structure tDataHeader7
        Dim x1 As Short
        Dim nNumRec As UShort                    ' Number of records  Min: 1 Max: 65536
        <VBFixedArray(23)> Dim x3() As Byte      ' 24 bytes
        Public Sub Initialize()
            nNumRec = 1                             ' Always at least 1   will be replace with nNumRec - 1
            ReDim x3(23)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                x1 = oReader.ReadInt16
                nNumRec = oReader.ReadUInt16     'MSBin
                x3 = oReader.ReadBytes(24)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(x1)
                oWriter.Write(nNumRec)
                oWriter.Write(x3)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' One 28-byte bar: seven 4-byte values in date, open, high, low, close, volume, open-interest
    ''' order. Initialize must allocate the arrays before they are filled for writing.
    ''' </summary>
    Private Structure tData7
        <VBFixedArray(3)> Dim abDate() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abOpen() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abHigh() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abLow() As Byte        ' 4 bytes
        <VBFixedArray(3)> Dim abClose() As Byte      ' 4 bytes
        <VBFixedArray(3)> Dim abVolume() As Byte     ' 4 bytes
        <VBFixedArray(3)> Dim abOpenInt() As Byte    ' 4 bytes
        Public Sub Initialize()
            ReDim abDate(3)                     '  4 bytes
            ReDim abOpen(3)                     '  4 bytes
            ReDim abHigh(3)                     '  4 bytes
            ReDim abLow(3)                      '  4 bytes
            ReDim abClose(3)                    '  4 bytes
            ReDim abVolume(3)                   '  4 bytes
            ReDim abOpenInt(3)                  '  4 bytes
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                abDate = oReader.ReadBytes(4)           ' MSBin date: 1D FE 3E 00
                abOpen = oReader.ReadBytes(4)           ' MSBin open
                abHigh = oReader.ReadBytes(4)           ' MSBin high
                abLow = oReader.ReadBytes(4)            ' MSBin low
                abClose = oReader.ReadBytes(4)          ' MSBin close
                abVolume = oReader.ReadBytes(4)         ' MSBin volume
                abOpenInt = oReader.ReadBytes(4)        ' MSBin open interest
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(abDate)
                oWriter.Write(abOpen)
                oWriter.Write(abHigh)
                oWriter.Write(abLow)
                oWriter.Write(abClose)
                oWriter.Write(abVolume)
                oWriter.Write(abOpenInt)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' 24-byte header (2+2+20), the size of one 6-field bar, with the same header-slot counting as
    ''' the 7-field layout.
    ''' </summary>
    Private Structure tDataHeader6
        Dim x1 As Int16
        Dim nNumRec As UInt16                    ' Number of records  Min: 1 Max: 65536
        <VBFixedArray(19)> Dim x3() As Byte      ' 20 bytes
        Public Sub Initialize()
            nNumRec = 1                             ' Always at least 1   will be replace with nNumRec - 1
            ReDim x3(19)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                x1 = oReader.ReadInt16
                nNumRec = oReader.ReadUInt16     'MSBin
                x3 = oReader.ReadBytes(20)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(x1)
                oWriter.Write(nNumRec)
                oWriter.Write(x3)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' 24-byte bar without open interest; the loaders leave afOpenInt at zero for these files.
    ''' </summary>
    Private Structure tData6
        <VBFixedArray(3)> Dim abDate() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abOpen() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abHigh() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abLow() As Byte        ' 4 bytes
        <VBFixedArray(3)> Dim abClose() As Byte      ' 4 bytes
        <VBFixedArray(3)> Dim abVolume() As Byte     ' 4 bytes
        Public Sub Initialize()
            ReDim abDate(3)                     '  4 bytes
            ReDim abOpen(3)                     '  4 bytes
            ReDim abHigh(3)                     '  4 bytes
            ReDim abLow(3)                      '  4 bytes
            ReDim abClose(3)                    '  4 bytes
            ReDim abVolume(3)                   '  4 bytes
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                abDate = oReader.ReadBytes(4)           ' MSBin date: 1D FE 3E 00
                abOpen = oReader.ReadBytes(4)           ' MSBin open
                abHigh = oReader.ReadBytes(4)           ' MSBin high
                abLow = oReader.ReadBytes(4)            ' MSBin low
                abClose = oReader.ReadBytes(4)          ' MSBin close
                abVolume = oReader.ReadBytes(4)         ' MSBin volume
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(abDate)
                oWriter.Write(abOpen)
                oWriter.Write(abHigh)
                oWriter.Write(abLow)
                oWriter.Write(abClose)
                oWriter.Write(abVolume)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' 20-byte header (2+2+16, the filler reusing METASTOCK_ID), the size of one 5-field bar.
    ''' </summary>
    Private Structure tDataHeader5
        Dim x1 As Short
        Dim nNumRec As UInt16                           ' Number of records Min: 1 Max: 32767
        <VBFixedArray(METASTOCK_ID - 1)> Dim x3() As Byte ' 16 bytes
        Public Sub Initialize()
            nNumRec = 1                                 ' Always at least 1   will be replace with nNumRec - 1
            ReDim x3(METASTOCK_ID - 1)
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                x1 = oReader.ReadInt16
                nNumRec = oReader.ReadUInt16            'MSBin
                x3 = oReader.ReadBytes(METASTOCK_ID)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(x1)
                oWriter.Write(nNumRec)
                oWriter.Write(x3)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' 20-byte bar with no open and no open-interest field; LoadDataNumFields5 copies the close
    ''' into the open.
    ''' </summary>
    Private Structure tData5
        <VBFixedArray(3)> Dim abDate() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abHigh() As Byte       ' 4 bytes
        <VBFixedArray(3)> Dim abLow() As Byte        ' 4 bytes
        <VBFixedArray(3)> Dim abClose() As Byte      ' 4 bytes
        <VBFixedArray(3)> Dim abVolume() As Byte     ' 4 bytes
        Public Sub Initialize()
            ReDim abDate(3)                     '  4 bytes
            ReDim abHigh(3)                     '  4 bytes
            ReDim abLow(3)                      '  4 bytes
            ReDim abClose(3)                    '  4 bytes
            ReDim abVolume(3)                   '  4 bytes
        End Sub
        Public Sub ReadData(ByVal oReader As BinaryReader)
            Try
                abDate = oReader.ReadBytes(4)           ' MSBin date: 1D FE 3E 00
                abHigh = oReader.ReadBytes(4)           ' MSBin high
                abLow = oReader.ReadBytes(4)            ' MSBin low
                abClose = oReader.ReadBytes(4)          ' MSBin close
                abVolume = oReader.ReadBytes(4)         ' MSBin volume
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
        Public Sub WriteData(ByVal oWriter As BinaryWriter)
            Try
                oWriter.Write(abDate)
                oWriter.Write(abHigh)
                oWriter.Write(abLow)
                oWriter.Write(abClose)
                oWriter.Write(abVolume)
            Catch eX As Exception
                LogError(eX, Err.Number, eX.Message, False)
            End Try
        End Sub
    End Structure

#End Region

#Region " Members "

    ''' <summary>
    ''' Folder whose index files are loaded into the tables below. Every bar file name is built from
    ''' it, so methods that take a table index assume SwitchToPath has already run for the right
    ''' folder.
    ''' </summary>
    Private msPath As String                                    ' Path of the current metastock installation
    ''' <summary>
    ''' Directory write time seen at the last check; a different value makes SwitchToPath reload the
    ''' tables even though the path is unchanged.
    ''' </summary>
    Private mdLastDirectoryWriteTime As DateTime                ' To handle change of last write time of path folders 

    ''' <summary>
    ''' In-memory master header. nNumSymbols is the number of valid entries at the front of
    ''' matSymbols, and the array can be longer than that.
    ''' </summary>
    Private mtHeader As tMasterRec1
    Private matSymbols() As tMasterRec2                         ' Master symbol array
    Private mtXHeader As tXMasterRec1
    Private matXSymbols() As tXMasterRec2                       ' XMaster symbol array

    ''' <summary>
    ''' emaster header and entries. They are used only for names in GetSymbols, and only when the
    ''' emaster count equals the master count.
    ''' </summary>
    Private mtEHeader As tEMasterRec1
    Private matESymbols() As tEMasterRec2

    ''' <summary>
    ''' Symbol total recorded by GetSymbols; CreateMasterFile refuses to run while it is above zero.
    ''' </summary>
    Private mnNumSymbols As Int32
    ''' <summary>
    ''' One-shot gate for both single-entry index writers: they write only while it is True and
    ''' clear it afterwards. Every change that needs an index write must set it just before the
    ''' call.
    ''' </summary>
    Private mbMasterHeader As Boolean
    ''' <summary>
    ''' One-shot gate for WriteDataHeader, set and cleared the same way as mbMasterHeader;
    ''' PutRecByDate clears it and sets it again only when the bar count or the range changes.
    ''' </summary>
    Private mbDataHeader As Boolean

    ''' <summary>
    ''' Created on the first index translation in VendorSymbol and disposed in ICyleZa_Terminate.
    ''' </summary>
    Private moTranslation As DorteZo.CVendorsUtils
    ''' <summary>
    ''' CSI handler created on demand and reused by GetOtherFormat.
    ''' </summary>
    Private oCLSCSI As CLSCSI

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns a handler for another format. Only the name CSI, compared case-insensitively, is
    ''' recognised, and every call returns the same CLSCSI instance; any other name gives Nothing.
    ''' </summary>
    Public Function GetOtherFormat(ByVal sFormatName As String) As ICyleZa Implements ICyleZa.GetOtherFormat

        GetOtherFormat = Nothing

        If StrComp(sFormatName, "CSI", CompareMethod.Text) = 0 Then
            GetOtherFormat = GetCSILoadSave()
            Exit Function
        End If

        GetOtherFormat = Nothing

    End Function

    Public Sub ICyleZa_Initialize() Implements ICyleZa.Initialize

    End Sub

    ''' <summary>
    ''' Releases the translation object, so a later VendorSymbol call builds and initialises a new
    ''' one.
    ''' </summary>
    Public Sub ICyleZa_Terminate() Implements ICyleZa.Terminate

        If moTranslation IsNot Nothing Then
            moTranslation.Dispose()
            moTranslation = Nothing
        End If

    End Sub

    Private Sub ICyleZa_Refresh(ByVal nSymbolType As enuSymbolType) Implements ICyleZa.Refresh

    End Sub

    Private ReadOnly Property ICyleZa_VendorName() As String Implements ICyleZa.VendorName
        Get
            ICyleZa_VendorName = METASTOCK_NAME
        End Get
    End Property

    Private ReadOnly Property ICyleZa_ReadOnly() As Boolean Implements ICyleZa.ReadOnly
        Get
            ICyleZa_ReadOnly = False
        End Get
    End Property

    Private ReadOnly Property ICyleZa_DirectoryBased() As Boolean Implements ICyleZa.DirectoryBased
        Get
            ICyleZa_DirectoryBased = True
        End Get
    End Property

    ''' <summary>
    ''' Answers True for every symbol type without checking the disk.
    ''' </summary>
    Private ReadOnly Property ICyleZa_IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean Implements ICyleZa.IsInstalled
        Get
            ICyleZa_IsInstalled = True
        End Get
    End Property

    ''' <summary>
    ''' Loads the folder's tables, then returns the symbol's bar file: F&lt;n&gt;.mwd for an xmaster
    ''' entry, F&lt;n&gt;.dat for a master entry. A master entry with file number 12 gives
    ''' sPath\F12.dat, and an unknown symbol returns the folder itself.
    ''' </summary>
    Private ReadOnly Property ICyleZa_FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements ICyleZa.FullPath
        Get
            Dim bXMaster As Boolean
            Dim nIndex As Int16

            SwitchToPath(sPath)

            nIndex = FindSymbol(sSymbol, bXMaster)
            If nIndex >= 0 Then
                If bXMaster Then
                    Return sPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
                Else
                    Return sPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
                End If
            Else

                ICyleZa_FullPath = sPath
            End If

        End Get
    End Property

    ''' <summary>
    ''' A path is valid when it is an existing directory that contains a file named master or
    ''' xmaster. Any exception is logged, and the result stays False.
    ''' </summary>
    Private Function ICyleZa_ValidPath(ByVal sPath As String) As Boolean Implements ICyleZa.ValidPath

        Try

            If Not Directory.Exists(sPath) Then
                Return False
            Else

                If (SafeGetAttr(sPath) And FileAttribute.Directory) <> FileAttribute.Directory Then
                    ' Not a directory
                    Exit Function

                Else

                    ' Dir$ returns an empty string when nothing matches, so each length test
                    ' checks only that the file is present.
                    ICyleZa_ValidPath = Len(Dir$(sPath & "\master", FileAttribute.Normal)) > 0 Or
                                            Len(Dir$(sPath & "\xmaster", FileAttribute.Normal)) > 0

                End If

            End If

        Catch eX As Exception

            Log("ICyleZa_ValidPath: '" & sPath & "'")
            LogError(eX, Err.Number, Err.Description, True)

        End Try

    End Function

    ''' <summary>
    ''' No country list: the count is set to 0 and the array is left as passed.
    ''' </summary>
    Private Sub ICyleZa_GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements ICyleZa.GetCountries

        nNumCountries = 0

    End Sub

    Private Sub ICyleZa_GetLists(ByVal nType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements ICyleZa.GetLists

        Err.Raise(-2147467263, Nothing, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Builds a four-column grid (symbol, name, start, end) of every entry in the folder, master
    ''' rows first and xmaster rows after them. With 3 master and 2 xmaster entries, rows 0 to 2
    ''' come from master and rows 3 to 4 from xmaster. With no entries, the output arrays are left
    ''' untouched.
    ''' </summary>
    Public Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Int32, ByRef nNumFields As Int16, ByRef asCaption() As String, ByRef anType() As CallaRo.enuFieldType, ByRef avInfo(,) As Object) Implements ICyleZa.GetSymbols

        SwitchToPath(sList)

        lNumSymbols = mtHeader.nNumSymbols + mtXHeader.nNumSymbols
        ' Remembered so that CreateMasterFile can tell the folder already holds symbols.
        mnNumSymbols = lNumSymbols

        nNumFields = 4

        If lNumSymbols > 0 Then

            ReDim asCaption(nNumFields - 1)
            ReDim anType(nNumFields - 1)
            ReDim avInfo(lNumSymbols - 1, nNumFields - 1)

            asCaption(0) = "Symbol"
            anType(0) = enuFieldType.nText

            asCaption(1) = "Name"
            anType(1) = enuFieldType.nText

            asCaption(2) = "Start"
            anType(2) = enuFieldType.nDate

            asCaption(3) = "End"
            anType(3) = enuFieldType.nDate

            Dim i As Integer

            For i = 0 To mtHeader.nNumSymbols - 1

                avInfo(i, 0) = CString2VB(matSymbols(i).sSymbol)
                avInfo(i, 1) = CString2VB(matSymbols(i).sName)

                'check first if mEmaster has a definition for this symbol
                If mtEHeader.nNumSymbols = mtHeader.nNumSymbols Then ' Make sure we are in sync
                    ' Entries are matched only by position, so the count check above is the only
                    ' sign that row i of both tables is the same symbol; a non-empty emaster name
                    ' then wins.
                    If matESymbols(i).sName <> String.Empty Then avInfo(i, 1) = CString2VB(matESymbols(i).sName)
                End If

                ' Master dates are packed 4-byte values while xmaster dates are plain integers,
                ' hence the two different converters.
                avInfo(i, 2) = ConvertMSDate2VBDate(matSymbols(i).abStartDate)
                avInfo(i, 3) = ConvertMSDate2VBDate(matSymbols(i).abEndDate)

            Next i

            For i = 0 To mtXHeader.nNumSymbols - 1

                avInfo(mtHeader.nNumSymbols + i, 0) = CString2VB(matXSymbols(i).sSymbol)
                avInfo(mtHeader.nNumSymbols + i, 1) = CString2VB(matXSymbols(i).sName)
                avInfo(mtHeader.nNumSymbols + i, 2) = ConvertMSLongToVBDate(matXSymbols(i).lStartDate)
                avInfo(mtHeader.nNumSymbols + i, 3) = ConvertMSLongToVBDate(matXSymbols(i).lEndDate)
            Next i

        End If

    End Sub

    ''' <summary>
    ''' Only the name comes from the tables; country, exchange, dates and prices are fixed
    ''' placeholders. Returns True when the symbol is found; otherwise it returns False and leaves
    ''' tSymbolInfo untouched.
    ''' </summary>
    Private Function ICyleZa_GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As CallaRo.TypeSymbolInfo) As Boolean Implements ICyleZa.GetSymbolInfo

        Dim nIndex As Int16
        Dim bXMaster As Boolean

        SwitchToPath(sPath)

        nIndex = FindSymbol(sSymbol, bXMaster)

        If nIndex >= 0 Then

            tSymbolInfo.sCountry = "US"
            If bXMaster Then
                tSymbolInfo.sName = CString2VB(matXSymbols(nIndex).sName)
            Else
                tSymbolInfo.sName = CString2VB(matSymbols(nIndex).sName)
            End If
            tSymbolInfo.sExchange = "N/A"

            tSymbolInfo.dStartDate = #1/1/1970#
            tSymbolInfo.dEndDate = #1/1/1970#

            tSymbolInfo.fPrevClose = 0
            tSymbolInfo.fOpen = 0
            tSymbolInfo.fhigh = 0
            tSymbolInfo.fLow = 0
            tSymbolInfo.fClose = 0
            tSymbolInfo.fVOlume = 0

            ICyleZa_GetSymbolInfo = True

        End If

    End Function

    ''' <summary>
    ''' Only US index symbols beginning with $ go through the vendors database, looked up under
    ''' vendor id METASTOCK_ID; every other symbol comes back unchanged.
    ''' </summary>
    Private Function ICyleZa_VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements ICyleZa.VendorSymbol

        If sCountry.ToUpper = "US" AndAlso nSymbolType = enuSymbolType.nINDICES AndAlso sOTSymbol.StartsWith("$") Then

            If moTranslation Is Nothing Then

                ' Created once and kept in moTranslation for later calls.
                moTranslation = CVendorsUtils.GetInstance()

                Dim sDBPath As String
                If gsPath = "" Then
                    sDBPath = PelviLix.modAppUtils.UserAppPath & "\" & VENDORSDATABASE
                Else
                    sDBPath = gsPath & VENDORSDATABASE
                End If

                ' When the database file is missing, the symbol is returned untranslated.
                If Len(Dir(sDBPath)) > 0 Then
                    moTranslation.InitDatabase(sDBPath)
                Else
                    Return sOTSymbol
                End If

            End If

            Return moTranslation.VendorSymbol(METASTOCK_ID, METASTOCK_NAME, sOTSymbol, sCountry, sExchange, nSymbolType)

        Else

            Return sOTSymbol

        End If

    End Function

    ''' <summary>
    ''' Loads every bar of one symbol, looked up under its translated vendor symbol. xmaster files
    ''' get record size 0 so the loader's default applies, while master entries pass their own
    ''' record length. Returns the bar count, or 0 for an invalid periodicity or an unknown symbol.
    ''' </summary>
    Private Function ICyleZa_LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                          ByVal nSymbolType As enuSymbolType, ByVal sPath As String,
                                          ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer,
                                          ByVal dMarketDate As Date,
                                          ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single,
                                          ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single,
                                          ByRef afOpenInt() As Single,
                                          ByRef dLastUpdated As Date, ByRef dStartDateRequested As Date) As Integer _
                                          Implements ICyleZa.LoadData

        Dim nIndex As Int16
        Dim bXMaster As Boolean

        If nPeriodicity = enuPeriodicity.enuPeriodInvalid Then
            ICyleZa_LoadData = 0
            Exit Function
        End If

        SwitchToPath(sPath)

        Dim sSymbolToLoad As String = ICyleZa_VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        nIndex = FindSymbol(sSymbolToLoad, bXMaster)
        If nIndex >= 0 Then

            If bXMaster Then
                ICyleZa_LoadData = LoadData(sPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd",
                                                matXSymbols(nIndex).nNumFields, 0,
                                                adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
            Else
                ICyleZa_LoadData = LoadData(sPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat",
                                                matSymbols(nIndex).nNumFields, matSymbols(nIndex).nReclen,
                                                adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

            End If

        Else
            ICyleZa_LoadData = 0
        End If

    End Function

    ''' <summary>
    ''' Writes bars for a symbol, creating its index entry and bar file when needed. A count of zero
    ''' or less deletes the symbol unless bAppend is set, and returns that count unchanged. An
    ''' invalid periodicity returns -1.
    ''' </summary>
    Private Function ICyleZa_SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                          ByVal nSymbolType As enuSymbolType, ByVal sName As String,
                                          ByVal sPath As String, ByVal nProfileMode As enuProfileMode,
                                          ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date,
                                          ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
                                          ByRef afClose() As Single, ByRef afVolume() As Single,
                                          ByRef afOpenInt() As Single, ByVal nBarsToSave As Integer,
                                          ByVal dStartDateRequested As Date) As Integer _
                                          Implements ICyleZa.SaveData

        Dim bXMaster As Boolean
        Dim nIndex As Int32

        If nPeriodicity = enuPeriodicity.enuPeriodInvalid Then
            ICyleZa_SaveData = -1
            Exit Function
        End If

        If lNumRec <= 0 Then
            If Not bAppend Then
                ICyleZa_DeleteSymbol(sSymbol, sCountry, sExchange, nSymbolType, sPath, nProfileMode, nPeriodicity, nCompression, True)
            End If
            ICyleZa_SaveData = lNumRec
            Exit Function
        End If

        ' CreateDataFile finds or creates the entry, writes an empty header for a new file, and
        ' uses adDate(0) as the start and adDate(lNumRec - 1) as the end of an existing entry's
        ' range. adDate must therefore hold at least lNumRec dates.
        nIndex = CreateDataFile(sSymbol, sName, nPeriodicity, nCompression, sPath, adDate(0), adDate(lNumRec - 1), bXMaster)

        If bXMaster Then
            ICyleZa_SaveData = SaveData(sPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd",
                                            matXSymbols(nIndex).nNumFields, 0, bAppend, lNumRec, adDate,
                                            afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

        Else
            ICyleZa_SaveData = SaveData(sPath & "\F" & matSymbols(nIndex).nFileNum & ".dat",
                                            matSymbols(nIndex).nNumFields, matSymbols(nIndex).nReclen, bAppend,
                                            lNumRec, adDate, afOpen, afHigh,
                                            afLow, afClose, afVolume, afOpenInt)

        End If

    End Function

    ''' <summary>
    ''' Removes a symbol: deletes its bar file, moves the later entries of its table down one place,
    ''' and rewrites the whole index file. Nothing happens when the symbol is unknown.
    ''' </summary>
    Public Sub ICyleZa_DeleteSymbol(ByVal sSymbol As String,
                                        ByVal sCountry As String, ByVal sExchange As String,
                                        ByVal nSymbolType As enuSymbolType,
                                        ByVal sPath As String,
                                        ByVal nProfileMode As enuProfileMode,
                                        ByVal nPeriodicity As enuPeriodicity,
                                        ByVal nCompression As Short, ByVal bRefresh As Boolean) _
                                        Implements ICyleZa.DeleteSymbol

        Dim nIndex As Int32
        Dim i As Int32
        Dim bXMaster As Boolean

        SwitchToPath(sPath)

        nIndex = FindSymbol(sSymbol, bXMaster)

        If nIndex >= 0 Then

            If bXMaster Then

                ' Delete the associated data file
                sPath = sPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
                If Len(Dir(sPath, FileAttribute.Normal)) > 0 Then
                    Kill(sPath)
                End If

                ' Shift down the list of symbols
                For i = nIndex + 1 To mtXHeader.nNumSymbols - 1
                    ' Entries keep their file numbers and only change position, so an index a
                    ' caller holds past nIndex now points to the entry that used to be one place
                    ' further on.
                    matXSymbols(i - 1) = matXSymbols(i)
                Next i

                ' Reduce the symbol count
                mtXHeader.nNumSymbols -= 1

                ' Write back the XMaster file
                WriteXMasterFile()

            Else

                ' Delete the associated data file
                sPath = sPath & "\F" & matSymbols(nIndex).nFileNum & ".dat"
                If Len(Dir(sPath, FileAttribute.Normal)) > 0 Then
                    Kill(sPath)
                End If

                ' Shift down the list of symbols
                For i = nIndex + 1 To mtHeader.nNumSymbols - 1
                    matSymbols(i - 1) = matSymbols(i)
                Next i

                ' The last slot keeps a copy of the moved entry but falls outside the count, so it
                ' is neither searched nor written.
                mtHeader.nNumSymbols -= 1
                mtHeader.nNumAllocated = mtHeader.nNumSymbols

                ' Write back the master file
                WriteMasterFile()

            End If

        End If

    End Sub

    Private Sub ICyleZa_DeleteAllData(ByVal nProfileMode As enuProfileMode) Implements ICyleZa.DeleteAllData

    End Sub

    ''' <summary>
    ''' Searches sRootPath and every subfolder for the symbol and returns the folder whose bar file
    ''' was written most recently, or an empty string if none qualifies. Index symbols are first
    ''' translated under vendor id 15 when the vendors database exists. A separate CLSMetaStock does
    ''' the scanning, so this instance keeps its loaded folder.
    ''' </summary>
    Public Function FindPathForSymbol(ByVal sRootPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String Implements ICyleZa.FindPathForSymbol

        Dim oTmpMSData As New CLSMetaStock
        Dim sBestPath As String = String.Empty
        Dim dLastUpdated As Date = Date.MinValue

        Dim sSymbolToSearch As String = sSymbol
        Dim oVendor As DorteZo.CVendorsUtils = Nothing

        If nSymbolType = enuSymbolType.nINDICES Then

            oVendor = DorteZo.CVendorsUtils.GetInstance()

            Dim sDBPath As String
            If gsPath = "" Then
                sDBPath = PelviLix.modAppUtils.UserAppPath & "\" & VENDORSDATABASE
            Else
                sDBPath = gsPath & VENDORSDATABASE
            End If

            If Len(Dir(sDBPath)) > 0 Then
                oVendor.InitDatabase(sDBPath)
                Try
                    sSymbolToSearch = oVendor.VendorSymbol(15, "ReutersXenit", sSymbol, sCountry, String.Empty, nSymbolType)
                Finally
                    ' Disposed as soon as the translation returns, even if it throws; unlike
                    ' moTranslation, this instance is not kept.
                    oVendor.Dispose()
                End Try
            End If

        End If
        FindPathForSymbolRecursive(oTmpMSData, sRootPath, sSymbolToSearch, sCountry, nSymbolType, sBestPath, dLastUpdated)
        Return sBestPath
    End Function

    ''' <summary>
    ''' Depth-first walk: loads each folder into oMSData, checks the symbol there, then recurses
    ''' into every subfolder. sSymbolPath and dLastUpdated carry the best match across the whole
    ''' walk.
    ''' </summary>
    Public Sub FindPathForSymbolRecursive(ByVal oMSData As CLSMetaStock,
                                          ByVal sPath As String, ByVal sSymbol As String,
                                          ByVal sCountry As String, ByVal nSymbolType As enuSymbolType,
                                          ByRef sSymbolPath As String, ByRef dLastUpdated As Date)

        Dim sFileName As String
        Dim nFileIndex As Int32
        Dim bXMaster As Boolean
        Dim nFileLen As Int64
        Dim nNumFields As Integer

        oMSData.SetPath(sPath)

        Dim dFileLastWrite As New System.DateTime

        nFileIndex = oMSData.FindSymbol(sSymbol, bXMaster)
        If nFileIndex >= 0 Then

            oMSData.GetFileNameAndNumFields(nFileIndex, bXMaster, sFileName, nNumFields)

            nFileLen = FileLen(sFileName)
            ' Files of 28 bytes or less (at most a 7-field header) are skipped. A larger file
            ' replaces the best match only when its write time is strictly later.
            If nFileLen > 28 Then
                dFileLastWrite = System.IO.File.GetLastWriteTime(sFileName)
                If dFileLastWrite > dLastUpdated Then
                    sSymbolPath = sPath
                    dLastUpdated = dFileLastWrite
                End If
            End If

        End If

        ' GetDirectories throws on a folder that cannot be listed, and that exception ends the
        ' whole search.
        Dim oFolders As String() = System.IO.Directory.GetDirectories(sPath)
        Dim sFolder As String
        For Each sFolder In oFolders
            FindPathForSymbolRecursive(oMSData, sFolder, sSymbol, sCountry, nSymbolType, sSymbolPath, dLastUpdated)
        Next

    End Sub

#End Region

#Region " Internal methods "

    ''' <summary>
    ''' Makes sPath the current folder. The tables are reloaded when the path differs from msPath
    ''' (case-insensitively), or when the path is the same, still valid, and its directory write
    ''' time has changed. A reload empties every table first, so an invalid folder ends with empty
    ''' tables rather than the previous folder's entries.
    ''' </summary>
    Private Sub SwitchToPath(ByVal sPath As String)

        Dim bPathChanged As Boolean = StrComp(sPath, msPath, CompareMethod.Text) <> 0
        Dim bPathIsValid As Boolean = ICyleZa_ValidPath(sPath)

        If bPathIsValid AndAlso Not bPathChanged Then
            ' Check the LastWriteTime to confirm the vendor hasn't modified the path folder
            Dim di As New System.IO.DirectoryInfo(sPath)
            ' Creating, deleting or renaming files inside the folder changes this time, so index
            ' changes made by other programs are picked up.
            If mdLastDirectoryWriteTime <> di.LastWriteTime Then
                bPathChanged = True
                mdLastDirectoryWriteTime = di.LastWriteTime
            End If
        End If

        If bPathChanged Then

            ' Save the path
            msPath = sPath

            ' Init tables
            mtHeader.Initialize()
            mtEHeader.Initialize()
            mtXHeader.Initialize()
            ' Empty arrays rather than Nothing, because CreateSymbolEx and CreateXSymbol read
            ' .Length before growing them.
            ReDim matSymbols(-1)
            ReDim matXSymbols(-1)
            mtHeader.nNumAllocated = 0
            mtHeader.nNumSymbols = 0
            mtEHeader.nNumAllocated = 0
            mtEHeader.nNumSymbols = 0
            mtXHeader.nNumSymbols = 0

            ' Loads master, then emaster, then xmaster; the master and xmaster loads rewrite their
            ' files when they drop invalid entries.
            If bPathIsValid Then
                ' Initialize the tables for this new path
                LoadMasterFile(sPath)
                LoadEMasterFile(sPath)
                LoadXMasterFile(sPath)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the master entries, keeping only those with a file number above zero, packed at the
    ''' front of matSymbols. When fewer valid entries remain than the header claimed, both header
    ''' counts are lowered and the master file is rewritten.
    ''' </summary>
    Private Sub LoadMasterFile(ByVal sPath As String)

        Dim i As Int32
        Dim nNumRec As Int16

        If Len(Dir(sPath & "\" & "master", FileAttribute.Normal)) = 0 Then Exit Sub

        ' Open the file
        Dim fs As New FileStream(msPath & "\master", FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)

        ' Read the header
        mtHeader.ReadData(br)

        ' No file, return
        If mtHeader.nNumAllocated <= 0 Then
            br.Close()
            fs.Close()
            Exit Sub
        End If

        ' Allocate space for all the symbols (take unallocated symbols into account 2008-01-29)
        ReDim matSymbols(mtHeader.nNumAllocated - 1)

        ' Read all symbols
        For i = 0 To mtHeader.nNumSymbols - 1
            Try
                ' nNumRec advances only for a valid entry, so an entry with file number 0 is
                ' overwritten by the next read. A header count of 5 with entry 2 invalid leaves
                ' four entries in slots 0 to 3.
                matSymbols(nNumRec).Initialize()
                matSymbols(nNumRec).ReadData(br)
                If matSymbols(nNumRec).nFileNum > 0 Then        ' Take valid files only into account (2008-01-29)
                    nNumRec = CType(nNumRec + 1, Short)
                End If
            Catch ex As EndOfStreamException
                ' Reached on a truncated file: the entries read so far are kept, and the count
                ' correction below still applies.
                Err.Clear()
                Exit For
            End Try
        Next i

        br.Close()
        fs.Close()

        ' Case like SEC (delete)
        If mtHeader.nNumSymbols <> nNumRec Then
            mtHeader.nNumSymbols = nNumRec
            mtHeader.nNumAllocated = mtHeader.nNumSymbols
            ' This write happens during a load, so simply opening a folder can change its master
            ' file.
            WriteMasterFile()
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the master header and every record. An empty table writes the header alone.
    ''' </summary>
    Private Sub WriteMasterFile()

        If mtHeader.nNumSymbols < 0 Then Exit Sub
        ' Allocated is forced equal to the symbol count, so no spare slots are recorded on disk.
        mtHeader.nNumAllocated = mtHeader.nNumSymbols

        ' Create the directory if it does not exist
        If Not Directory.Exists(msPath) Then Directory.CreateDirectory(msPath)

        ' Remove the read-only flag; MetaStock flags the file as read only when it updates it
        Dim sFile As String = msPath & "\" & "master"
        If File.Exists(sFile) Then
            ' Only the read-only bit is tested; clearing it lets the read/write open below
            ' succeed.
            If (GetAttr(sFile) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                SetAttr(sFile, vbNormal)
            End If
        End If

        ' The stream is not truncated. When the table shrank, old bytes past the last entry
        ' remain, and readers rely on the header count alone.
        Dim fs As New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim bw As New BinaryWriter(fs)

        mtHeader.WriteData(bw)

        ' Write all symbols
        For i As Int32 = 0 To mtHeader.nNumSymbols - 1
            matSymbols(i).WriteData(bw)
        Next

        bw.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' Reads emaster entries the same way as LoadMasterFile, skipping entries with file number 0.
    ''' It never writes the file back and leaves the header count as read; matESymbols is sized by
    ''' nNumSymbols rather than by the allocated count.
    ''' </summary>
    Private Sub LoadEMasterFile(ByVal sPath As String)

        Dim i As Int32
        Dim nNumRec As Int16

        If Len(Dir(sPath & "\" & "emaster", FileAttribute.Normal)) = 0 Then Exit Sub
        ' Open the file
        Dim fs As New FileStream(msPath & "\emaster", FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)

        ' Read the header
        mtEHeader.ReadData(br)

        ' No file, return
        If mtEHeader.nNumAllocated <= 0 Then
            br.Close()
            fs.Close()
            Exit Sub
        End If

        ' Allocate space for all the symbols
        ReDim matESymbols(mtEHeader.nNumSymbols - 1)

        ' Read all symbols
        For i = 0 To mtEHeader.nNumSymbols - 1
            Try
                matESymbols(nNumRec).Initialize()
                matESymbols(nNumRec).ReadData(br)
                If matESymbols(nNumRec).nFileNum > 0 Then        ' Take valid files only into account (2008-01-29)
                    nNumRec = CType(nNumRec + 1, Short)
                End If
            Catch ex As EndOfStreamException
                Err.Clear()
                Exit For
            End Try
        Next i

        br.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' Follows WriteMasterFile for the emaster table, but tEMasterRec1.WriteData throws
    ''' NotImplementedException, so the call stops once the file is open.
    ''' </summary>
    Private Sub WriteEMasterFile()

        If mtEHeader.nNumSymbols <= 0 Then Exit Sub
        mtEHeader.nNumAllocated = mtEHeader.nNumSymbols

        ' Create the directory if it does not exist
        If Not Directory.Exists(msPath) Then Directory.CreateDirectory(msPath)

        ' Remove the read-only flag; MetaStock flags the file as read only when it updates it
        Dim sFile As String = msPath & "\" & "emaster"
        If File.Exists(sFile) Then
            If (GetAttr(sFile) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                SetAttr(sFile, vbNormal)
            End If
        End If

        Dim fs As New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim bw As New BinaryWriter(fs)

        mtEHeader.WriteData(bw)

        ' Write all symbols
        For i As Int32 = 0 To mtHeader.nNumSymbols - 1
            matESymbols(i).WriteData(bw)
        Next

        bw.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' Loads the xmaster entries. The header count is first capped by what the file length can
    ''' hold. Entries with file number 0 are then dropped as in LoadMasterFile, and a changed count
    ''' is written back with WriteXMasterFile.
    ''' </summary>
    Private Sub LoadXMasterFile(ByVal sPath As String)

        Dim i As Int32
        Dim nNumRec As Int32

        If Len(Dir(sPath & "\XMaster", FileAttribute.Normal)) = 0 Then Exit Sub

        ' Open the file
        Dim fs As New FileStream(msPath & "\XMaster", FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)

        ' Read the header
        mtXHeader.ReadData(br)

        ' The symbol count can not exceed the number of records present in the file
        Dim lMaxSymbols As Int64 = Math.Max((fs.Length - MASTERX_REC_SIZE) \ MASTERX_REC_SIZE, 0)
        If mtXHeader.nNumSymbols > lMaxSymbols Then
            mtXHeader.nNumSymbols = CInt(lMaxSymbols)
        End If

        ' No file, reset
        If mtXHeader.nNumSymbols <= 0 Then
            br.Close()
            fs.Close()
            Exit Sub
        End If

        ' Allocate space for all the symbols
        ReDim matXSymbols(mtXHeader.nNumSymbols - 1)

        ' Read all symbols
        For i = 0 To mtXHeader.nNumSymbols - 1
            ' The cap above guarantees enough bytes for each 150-byte entry read here, so this
            ' loop has no end-of-stream handling.
            matXSymbols(nNumRec).Initialize()
            matXSymbols(nNumRec).ReadData(br)
            If matXSymbols(nNumRec).nFileNum > 0 Then       ' Take valid files only into account (2008-01-29)
                nNumRec += 1
            End If
        Next i

        br.Close()
        fs.Close()

        ' Change in number of symbols (SEC delete)
        If mtXHeader.nNumSymbols <> nNumRec Then
            mtXHeader.nNumSymbols = nNumRec
            WriteXMasterFile()
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the xmaster header and records. Unlike the master, the file must already exist,
    ''' because FileMode.Open does not create it. An empty table writes the header alone.
    ''' </summary>
    Private Sub WriteXMasterFile()

        Dim i As Int32

        If mtXHeader.nNumSymbols < 0 Then Exit Sub

        ' Create the directory if it does not exist
        If Not Directory.Exists(msPath) Then Directory.CreateDirectory(msPath)

        Dim sFile As String = msPath & "\" & "xmaster"
        If File.Exists(sFile) Then
            If (GetAttr(sFile) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                SetAttr(sFile, vbNormal)
            End If
        End If

        ' Open the file
        Dim fs As New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite)
        Dim bw As New BinaryWriter(fs)

        ' Write the header
        mtXHeader.WriteData(bw)

        ' Write all the symbols
        For i = 0 To mtXHeader.nNumSymbols - 1
            ' Entries follow the 150-byte header in table order; as with the master file, bytes
            ' past the last entry are left in place.
            matXSymbols(i).WriteData(bw)
        Next i

        bw.Close()
        fs.Close()

    End Sub

#Region " Update methods "

    ''' <summary>
    ''' Rewrites the header and one master entry in place without touching the other entries.
    ''' Nothing is written unless mbMasterHeader is True, which the private overload checks and then
    ''' clears.
    ''' </summary>
    Public Sub WriteSingleMasterRecord(ByVal nIndex As Integer)

        ' Do nothing when no symbol exists
        If mtHeader.nNumSymbols <= 0 Then Return

        ' Create the directory if it does not exist
        If Not Directory.Exists(msPath) Then Directory.CreateDirectory(msPath)

        Dim sFile As String = msPath & "\" & "master"
        If File.Exists(sFile) Then
            If (GetAttr(sFile) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                SetAttr(sFile, vbNormal)
            End If
        End If

        ' Open the file
        Dim fs As New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim bw As New BinaryWriter(fs)
        WriteSingleMasterRecord(bw, nIndex)

        bw.Close()
        fs.Close()

    End Sub
    ''' <summary>
    ''' Writes the header at the start of the stream, then seeks to entry nIndex: entry 2 is at 53 +
    ''' 2 * 53 = 159. The writer passed in must be at offset 0.
    ''' </summary>
    Private Sub WriteSingleMasterRecord(ByVal oWriter As BinaryWriter, ByVal nIndex As Integer)

        If mbMasterHeader Then
            mtHeader.WriteData(oWriter)

            Dim l As Integer = MASTER_REC_SIZE + (nIndex * MASTER_REC_SIZE)
            oWriter.Seek(l, SeekOrigin.Begin)

            matSymbols(nIndex).WriteData(oWriter)
            mbMasterHeader = False
        End If

    End Sub

    ''' <summary>
    ''' Same as WriteSingleMasterRecord for the xmaster file, gated by the same mbMasterHeader flag.
    ''' </summary>
    Public Sub WriteSingleXMasterRecord(ByVal nIndex As Integer)

        ' Do nothing when no symbol exists
        If mtXHeader.nNumSymbols <= 0 Then Return

        ' Create the directory if it does not exist
        If Not Directory.Exists(msPath) Then Directory.CreateDirectory(msPath)

        Dim sFile As String = msPath & "\xmaster"
        If File.Exists(sFile) Then
            If (GetAttr(sFile) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                SetAttr(sFile, vbNormal)
            End If
        End If

        ' Open the file
        Dim fs As New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim bw As New BinaryWriter(fs)

        WriteSingleXMasterRecord(bw, nIndex)

        bw.Close()
        fs.Close()

    End Sub
    Private Sub WriteSingleXMasterRecord(ByVal oWriter As BinaryWriter, ByVal nIndex As Integer)

        If mbMasterHeader Then
            mtXHeader.WriteData(oWriter)

            ' Entry 3 is written at 150 + 3 * 150 = 600.
            Dim l As Integer = MASTERX_REC_SIZE + (nIndex * MASTERX_REC_SIZE)
            oWriter.Seek(l, SeekOrigin.Begin)

            matXSymbols(nIndex).WriteData(oWriter)
            mbMasterHeader = False
        End If

    End Sub

#End Region

#Region " Data access methods "

    ''' <summary>
    ''' Dispatches on the field count, accepting both the plain count (5, 6, 7) and the bit-mask
    ''' form (31, 63, 127). nRecSize 0 selects the layout's default size. Unknown counts are logged
    ''' and give 0 bars.
    ''' </summary>
    Private Function LoadData(ByVal sPath As String, ByVal nNumFields As Int16, ByVal nRecSize As Int16,
                              ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single,
                              ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single,
                              ByRef afOpenInt() As Single) As UInt16

        Select Case nNumFields

            Case 7, 127
                LoadData = LoadDataNumFields7(sPath, nRecSize, adDate, afOpen, afHigh, afLow, afClose, afVolume,
                                              afOpenInt)

            Case 6, 63
                LoadData = LoadDataNumFields6(sPath, nRecSize, adDate, afOpen, afHigh, afLow, afClose, afVolume,
                                              afOpenInt)

            Case 5, 31
                LoadData = LoadDataNumFields5(sPath, nRecSize, adDate, afOpen, afHigh, afLow, afClose, afVolume,
                                              afOpenInt)

            Case Else
                Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)

        End Select

    End Function

    ''' <summary>
    ''' Loads the bars of the entry at nIndex in the current folder, always using the default record
    ''' size; an index of -1 returns -1.
    ''' </summary>
    Public Function LoadDataArray(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByRef adDate() As Date,
                                  ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
                                  ByRef afClose() As Single, ByRef afVolume() As Single,
                                  ByRef afOpenInt() As Single) As Integer

        Dim sFileName As String
        Dim nNumFields As Integer

        If nIndex = -1 Then Return -1
        GetFileNameAndNumFields(nIndex, bXmaster, sFileName, nNumFields)
        Return LoadData(sFileName, nNumFields, 0, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

    End Function

    ''' <summary>
    ''' Same dispatch as LoadData. lNumRec is narrowed to Int16, so more than 32767 bars raises
    ''' OverflowException before anything is written. An unknown field count returns -1.
    ''' </summary>
    Private Function SaveData(ByVal sPath As String, ByVal nNumFields As Int16, ByVal nRecSize As Int16,
                              ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date,
                              ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
                              ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Short

        Select Case nNumFields

            Case 7, 127
                SaveData = SaveDataNumFields7(sPath, nRecSize, bAppend, CType(lNumRec, Int16), adDate, afOpen,
                                              afHigh, afLow, afClose, afVolume, afOpenInt)

            Case 6, 63
                SaveData = SaveDataNumFields6(sPath, nRecSize, bAppend, CType(lNumRec, Int16), adDate, afOpen,
                                              afHigh, afLow, afClose, afVolume, afOpenInt)

            Case 5, 31
                SaveData = SaveDataNumFields5(sPath, nRecSize, bAppend, CType(lNumRec, Int16), adDate, afOpen,
                                              afHigh, afLow, afClose, afVolume, afOpenInt)

            Case Else
                Log("CLSMetaStock_SaveData: Unknown number of fields: " & nNumFields)
                SaveData = -1

        End Select
    End Function

    ''' <summary>
    ''' Saves the bars of the entry at nIndex, widens its start/end range to the saved dates, then
    ''' writes that one index entry. UpdateStartEndDate sets mbMasterHeader, which is what lets the
    ''' single-entry write run.
    ''' </summary>
    Public Function SaveRecArray(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal bAppend As Boolean,
                                 ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single,
                                 ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                                 ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Short

        Dim sFileName As String
        Dim nNumFields As Integer

        If nIndex = -1 Then Return -1

        GetFileNameAndNumFields(nIndex, bXmaster, sFileName, nNumFields)
        SaveRecArray = SaveData(sFileName, nNumFields, 0, bAppend, lNumRec, adDate, afOpen, afHigh, afLow, afClose,
                                afVolume, afOpenInt)

        UpdateStartEndDate(adDate, nIndex, bXmaster)

        If bXmaster Then
            WriteSingleXMasterRecord(nIndex)
        Else
            WriteSingleMasterRecord(nIndex)
        End If

    End Function

    ''' <summary>
    ''' Builds the bar file path from msPath and the entry's file number (F&lt;n&gt;.mwd for
    ''' xmaster, F&lt;n&gt;.dat for master) and returns its field count. nIndex must be valid for
    ''' the chosen table.
    ''' </summary>
    Private Sub GetFileNameAndNumFields(ByVal nIndex As Integer, ByVal bXMaster As Boolean, ByRef sFileName As String,
                                        ByRef nNumField As Integer)

        If bXMaster = True Then
            sFileName = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumField = matXSymbols(nIndex).nNumFields
        Else
            sFileName = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumField = matSymbols(nIndex).nNumFields
        End If

    End Sub

#Region " Load methods "

    ''' <summary>
    ''' Reads every bar of a 7-field file into the seven arrays. The header count includes its own
    ''' slot, so a header of 11 gives 10 bars, while 0 or 1 gives 0 bars and leaves the arrays as
    ''' passed. A file shorter than its header claims is read to its end, and the arrays are trimmed
    ''' to what was read.
    ''' </summary>
    Private Function LoadDataNumFields7(ByVal sPath As String, ByVal nRecSize As Short, ByRef adDate() As Date,
                                        ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single,
                                        ByRef afClose() As Single, ByRef afVolume() As Single,
                                        ByRef afOpenInt() As Single) As UInt16

        Dim tHead As New tDataHeader7
        tHead.Initialize()

        Dim tData As New tData7
        tData.Initialize()

        Dim nNumRec As Int32
        Dim i As Int32

        If Not FileExists(sPath) Then
            LoadDataNumFields7 = 0
            Exit Function
        End If

        If nRecSize = 0 Then nRecSize = 28

        Dim oFileStream As New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(oFileStream)

        ' Read header
        tHead.ReadData(br)

        ' A zero count does not even cover the header slot, so the file is treated as empty.
        If tHead.nNumRec = 0 Then
            LoadDataNumFields7 = 0
            br.Close()
            oFileStream.Close()
            Exit Function
        End If

        ' Get number of record
        nNumRec = tHead.nNumRec - 1

        If nNumRec > 0 Then

            ' Resize the destination buffers
            ReDim adDate(nNumRec - 1)
            ReDim afOpen(nNumRec - 1)
            ReDim afHigh(nNumRec - 1)
            ReDim afLow(nNumRec - 1)
            ReDim afClose(nNumRec - 1)
            ReDim afVolume(nNumRec - 1)
            ReDim afOpenInt(nNumRec - 1)

            ' Read all the records
            For i = 0 To nNumRec - 1
                ' Stops at the end of the file instead of failing, so the trimming below can
                ' shrink the arrays.
                If br.BaseStream.Position >= br.BaseStream.Length Then Exit For
                tData.ReadData(br)
                adDate(i) = ConvertMSDate2VBDate(tData.abDate)
                afOpen(i) = ConvertMSBin2Float(tData.abOpen(0))
                afHigh(i) = ConvertMSBin2Float(tData.abHigh(0))
                afLow(i) = ConvertMSBin2Float(tData.abLow(0))
                afClose(i) = ConvertMSBin2Float(tData.abClose(0))
                afVolume(i) = ConvertMSBin2Float(tData.abVolume(0))
                afOpenInt(i) = ConvertMSBin2Float(tData.abOpenInt(0))
            Next i

        End If

        br.Close()
        oFileStream.Close()

        ' Get the real number of records if different
        If i < nNumRec Then

            ' A For loop that completes leaves i at nNumRec, so trimming happens only after an
            ' early exit. An exit at i = 0 gives empty arrays with upper bound -1.
            ReDim Preserve adDate(i - 1)
            ReDim Preserve afOpen(i - 1)
            ReDim Preserve afHigh(i - 1)
            ReDim Preserve afLow(i - 1)
            ReDim Preserve afClose(i - 1)
            ReDim Preserve afVolume(i - 1)
            ReDim Preserve afOpenInt(i - 1)

            nNumRec = i

        End If

        LoadDataNumFields7 = CType(nNumRec, UShort)

    End Function

    ''' <summary>
    ''' Writes nNumRec bars starting at the slot chosen by the append scan, then sets the header
    ''' count to that position plus the new bars plus one for the header. Without bAppend, writing
    ''' starts at bar 1 and the header count becomes nNumRec + 1; older bars beyond that stay on
    ''' disk but fall outside the count.
    ''' </summary>
    Private Function SaveDataNumFields7(ByVal sPath As String, ByVal nRecSize As Short, ByVal bAppend As Boolean, ByVal nNumRec As Int16,
                                ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single,
                                ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single,
                                ByRef afOpenInt() As Single) As Int16

        Dim tHead As New tDataHeader7
        tHead.Initialize()

        Dim tData As New tData7
        tData.Initialize()

        If nRecSize = 0 Then nRecSize = 28

        Dim tmpDate As Date
        Dim nLastRecPosition As Integer
        Dim i, p As Int32

        ' Open stream and reader/writer
        Dim oStream As FileStream
        Dim br As BinaryReader
        Dim bw As BinaryWriter
        ' Reader and writer share one stream and therefore one position, so every phase below
        ' seeks explicitly first.
        GetReaderWriter(sPath, oStream, br, bw)

        ' Find out the last record of the file
        If bAppend Then

            ' Read header
            tHead.ReadData(br)

            ' Get the old number of record
            For i = CType(tHead.nNumRec - 1, Int16) To 1 Step -1

                ' Set the read position
                p = CType(TIIf(nRecSize * i <= br.BaseStream.Length - nRecSize,
                               CLng(nRecSize * i), br.BaseStream.Length - nRecSize), Int32)
                ' Bar i (1-based) sits at nRecSize * i because the header fills slot 0.
                br.BaseStream.Position = nRecSize * i

                tData.ReadData(br)
                ' Walking back from the last bar, the first stored date not later than adDate(0)
                ' decides where writing starts. An earlier stored date keeps bar i and writes
                ' after it; an equal date overwrites bar i. With 10 bars and adDate(0) equal to
                ' bar 10's date, nLastRecPosition becomes 9.
                tmpDate = ConvertMSDate2VBDate(tData.abDate)

                ' Found a date in the way
                If adDate(0) >= tmpDate Then
                    ' Next record
                    nLastRecPosition = i - TIIf(adDate(0) > tmpDate, 0, 1)
                    Exit For
                End If

            Next i

        End If

        ' New number of records
        tHead.nNumRec = CType(nLastRecPosition + nNumRec + 1, UShort)    ' Do not forget the extra +1 was here when we create MWD file for the first time

        ' Write the new header
        bw.Seek(0, SeekOrigin.Begin)
        ' If the scan finds no stored date at or before adDate(0), nLastRecPosition stays 0 and
        ' the new bars overwrite from bar 1. In the example, 3 new bars give a header of 9 + 3 + 1
        ' = 13, that is 12 bars.
        tHead.WriteData(bw)

        ' Set head position
        p = nRecSize + (nLastRecPosition * nRecSize)
        ' Writing starts at nRecSize * (nLastRecPosition + 1): in the example 28 * 10 = 280, which
        ' is bar 10.
        bw.Seek(p, SeekOrigin.Begin)

        ' Write all the records
        For i = 0 To CType(nNumRec - 1, Short)

            ConvertVBDate2MSDate(adDate(i), tData.abDate)
            ConvertFloat2MSBin(afOpen(i), tData.abOpen(0))
            ConvertFloat2MSBin(afHigh(i), tData.abHigh(0))
            ConvertFloat2MSBin(afLow(i), tData.abLow(0))
            ConvertFloat2MSBin(afClose(i), tData.abClose(0))
            ConvertFloat2MSBin(afVolume(i), tData.abVolume(0))
            ConvertFloat2MSBin(afOpenInt(i), tData.abOpenInt(0))

            tData.WriteData(bw)

        Next i

        br.Close()
        bw.Close()
        oStream.Close()

        ' Returns the number of bars written, not the new total in the file.
        SaveDataNumFields7 = nNumRec

    End Function

    ''' <summary>
    ''' Same procedure as the 7-field loader with 24-byte bars. afOpenInt is resized but stays zero
    ''' because these files carry no open interest, and the file is opened for read/write although
    ''' it is only read.
    ''' </summary>
    Private Function LoadDataNumFields6(ByVal sPath As String, ByVal nRecSize As Short, ByRef adDate() As Date, ByRef afOpen() As Single,
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                            ByRef afVolume() As Single, ByRef afOpenInt() As Single) As UInt16

        Dim tHead As New tDataHeader6
        tHead.Initialize()

        Dim tData As New tData6
        tData.Initialize()

        Dim nNumRec As UInt16
        Dim i As UInt16

        If Not FileExists(sPath) Then
            LoadDataNumFields6 = 0
            Exit Function
        End If

        If nRecSize = 0 Then nRecSize = 24

        Dim oFileStream As New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite)
        Dim br As New BinaryReader(oFileStream)

        ' Read header
        tHead.ReadData(br)

        If tHead.nNumRec = 0 Then
            LoadDataNumFields6 = 0
            br.Close()
            oFileStream.Close()
            Exit Function
        End If

        ' Get number of record
        ' A file whose records were all deleted keeps only the header record,
        ' so the count minus one must be checked before reading
        nNumRec = CType(tHead.nNumRec - 1, UInt16)
        If nNumRec > 0 Then

            ' Resize the destination buffers
            ReDim adDate(nNumRec - 1)
            ReDim afOpen(nNumRec - 1)
            ReDim afHigh(nNumRec - 1)
            ReDim afLow(nNumRec - 1)
            ReDim afClose(nNumRec - 1)
            ReDim afVolume(nNumRec - 1)
            ReDim afOpenInt(nNumRec - 1)

            ' Read all the records
            For i = 0 To nNumRec - 1
                If br.BaseStream.Position >= br.BaseStream.Length Then Exit For
                tData.ReadData(br)

                adDate(i) = ConvertMSDate2VBDate(tData.abDate)

                afOpen(i) = ConvertMSBin2Float(tData.abOpen(0))
                afHigh(i) = ConvertMSBin2Float(tData.abHigh(0))
                afLow(i) = ConvertMSBin2Float(tData.abLow(0))
                afClose(i) = ConvertMSBin2Float(tData.abClose(0))
                afVolume(i) = ConvertMSBin2Float(tData.abVolume(0))

            Next i

        End If

        br.Close()
        oFileStream.Close()

        ' Get the real number of records if different
        If i < nNumRec Then

            ReDim Preserve adDate(i - 1)
            ReDim Preserve afOpen(i - 1)
            ReDim Preserve afHigh(i - 1)
            ReDim Preserve afLow(i - 1)
            ReDim Preserve afClose(i - 1)
            ReDim Preserve afVolume(i - 1)
            ReDim Preserve afOpenInt(i - 1)

            nNumRec = i

        End If

        LoadDataNumFields6 = nNumRec

    End Function

    ''' <summary>
    ''' Same append scan and header arithmetic as SaveDataNumFields7, with 24-byte bars; afOpenInt
    ''' is ignored.
    ''' </summary>
    Private Function SaveDataNumFields6(ByVal sPath As String, ByVal nRecSize As Short, ByVal bAppend As Boolean,
                                        ByVal nNumRec As Int16,
                            ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single,
                            ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single,
                            ByRef afOpenInt() As Single) As Short

        Dim tHead As New tDataHeader6
        tHead.Initialize()

        Dim tData As New tData6
        tData.Initialize()

        If nRecSize = 0 Then nRecSize = 24

        Dim tmpDate As Date
        Dim nLastRecPosition As Int32
        Dim i, p As Int32

        ' Open stream and reader/writer
        Dim oStream As FileStream
        Dim br As BinaryReader
        Dim bw As BinaryWriter
        GetReaderWriter(sPath, oStream, br, bw)

        ' Find out the last record of the file
        If bAppend Then

            ' Read header
            tHead.ReadData(br)

            ' Get the old number of record
            For i = tHead.nNumRec - 1 To 1 Step -1

                ' Set the read position
                p = CType(TIIf(nRecSize * i <= br.BaseStream.Length - nRecSize,
                               CLng(nRecSize * i), br.BaseStream.Length - nRecSize), Int32)
                ' Bar i sits at 24 * i, the header taking slot 0.
                br.BaseStream.Position = nRecSize * i

                tData.ReadData(br)
                tmpDate = ConvertMSDate2VBDate(tData.abDate)

                ' Found a date in the way
                If adDate(0) >= tmpDate Then
                    ' Next record
                    nLastRecPosition = i - CType(IIf(adDate(0) > tmpDate, 0, 1), Short)
                    Exit For
                End If

            Next i

        End If

        ' New number of records
        tHead.nNumRec = CType(nLastRecPosition + nNumRec + 1, UInt16)

        ' Write the new header
        bw.Seek(0, SeekOrigin.Begin)
        tHead.WriteData(bw)

        ' Set head position
        p = nRecSize + (nLastRecPosition * nRecSize)
        ' Writing starts at 24 * (nLastRecPosition + 1).
        bw.Seek(p, SeekOrigin.Begin)

        ' Write all the records
        For i = 0 To nNumRec - 1

            ConvertVBDate2MSDate(adDate(i), tData.abDate)
            ConvertFloat2MSBin(afOpen(i), tData.abOpen(0))
            ConvertFloat2MSBin(afHigh(i), tData.abHigh(0))
            ConvertFloat2MSBin(afLow(i), tData.abLow(0))
            ConvertFloat2MSBin(afClose(i), tData.abClose(0))
            ConvertFloat2MSBin(afVolume(i), tData.abVolume(0))

            tData.WriteData(bw)

        Next i

        br.Close()
        bw.Close()
        oStream.Close()

        SaveDataNumFields6 = nNumRec

    End Function

    ''' <summary>
    ''' 5-field loader: 20-byte bars with no open field, so afOpen receives the close and afOpenInt
    ''' stays zero. Counting and trimming work as in the other loaders.
    ''' </summary>
    Private Function LoadDataNumFields5(ByVal sPath As String, ByVal nRecSize As Short, ByRef adDate() As Date, ByRef afOpen() As Single,
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                            ByRef afVolume() As Single, ByRef afOpenInt() As Single) As UInt16

        Dim tHead As New tDataHeader5
        tHead.Initialize()

        Dim tData As New tData5
        tData.Initialize()

        Dim nNumRec As UInt16
        Dim i As UInt16

        If Not FileExists(sPath) Then
            LoadDataNumFields5 = 0
            Exit Function
        End If

        If nRecSize = 0 Then nRecSize = 20

        Dim oFileStream As New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(oFileStream)

        ' Read header
        tHead.ReadData(br)

        If tHead.nNumRec = 0 Then
            LoadDataNumFields5 = 0
            br.Close()
            oFileStream.Close()
            Exit Function
        End If

        ' Get number of record
        nNumRec = CType(tHead.nNumRec - 1, UInt16)
        If nNumRec > 0 Then

            ' Resize the destination buffers
            ReDim adDate(nNumRec - 1)
            ReDim afOpen(nNumRec - 1)
            ReDim afHigh(nNumRec - 1)
            ReDim afLow(nNumRec - 1)
            ReDim afClose(nNumRec - 1)
            ReDim afVolume(nNumRec - 1)
            ReDim afOpenInt(nNumRec - 1)

            ' Read all the records
            For i = 0 To nNumRec - 1
                If br.BaseStream.Position >= br.BaseStream.Length Then Exit For
                tData.ReadData(br)

                adDate(i) = ConvertMSDate2VBDate(tData.abDate)

                afHigh(i) = ConvertMSBin2Float(tData.abHigh(0))
                afLow(i) = ConvertMSBin2Float(tData.abLow(0))
                afClose(i) = ConvertMSBin2Float(tData.abClose(0))
                afVolume(i) = ConvertMSBin2Float(tData.abVolume(0))
                afOpen(i) = afClose(i)      ' Because no open field is available

            Next i

        End If

        br.Close()
        oFileStream.Close()

        ' Get the real number of records if different
        If i < nNumRec Then

            ReDim Preserve adDate(i - 1)
            ReDim Preserve afOpen(i - 1)
            ReDim Preserve afHigh(i - 1)
            ReDim Preserve afLow(i - 1)
            ReDim Preserve afClose(i - 1)
            ReDim Preserve afVolume(i - 1)
            ReDim Preserve afOpenInt(i - 1)

            nNumRec = i

        End If

        LoadDataNumFields5 = nNumRec

    End Function

    ''' <summary>
    ''' Same append logic as the 7-field writer with 20-byte bars; open and open interest are
    ''' dropped because the layout has no room for them.
    ''' </summary>
    Private Function SaveDataNumFields5(ByVal sPath As String, ByVal nRecSize As Short, ByVal bAppend As Boolean, ByVal nNumRec As Int16,
                            ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single,
                            ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single,
                            ByRef afOpenInt() As Single) As Int16

        Dim tHead As New tDataHeader5
        tHead.Initialize()

        Dim tData As New tData5
        tData.Initialize()

        If nRecSize = 0 Then nRecSize = 20

        Dim tmpDate As Date
        Dim nLastRecPosition As Int32
        Dim i, p As Integer

        ' Open stream and reader/writer
        Dim oStream As FileStream
        Dim br As BinaryReader
        Dim bw As BinaryWriter
        GetReaderWriter(sPath, oStream, br, bw)

        ' Find out the last record of the file
        If bAppend Then

            ' Read header
            tHead.ReadData(br)

            ' Get the old number of record
            For i = tHead.nNumRec - 1 To 1 Step -1

                ' Set the read position
                p = CType(TIIf(nRecSize * i <= br.BaseStream.Length - nRecSize,
                               CLng(nRecSize * i), br.BaseStream.Length - nRecSize), Int32)
                ' Bar i sits at 20 * i.
                br.BaseStream.Position = nRecSize * i

                tData.ReadData(br)
                tmpDate = ConvertMSDate2VBDate(tData.abDate)

                ' Found a date in the way
                If adDate(0) >= tmpDate Then
                    ' Next record
                    nLastRecPosition = i - CType(IIf(adDate(0) > tmpDate, 0, 1), Short)
                    Exit For
                End If

            Next i

        End If

        ' New number of records
        tHead.nNumRec = CType(nLastRecPosition + nNumRec + 1, UInt16)

        ' Write the new header
        bw.Seek(0, SeekOrigin.Begin)
        tHead.WriteData(bw)

        ' Set head position
        p = nRecSize + (nLastRecPosition * nRecSize)
        bw.Seek(p, SeekOrigin.Begin)

        ' Write all the records
        For i = 0 To CType(nNumRec - 1, Short)

            ConvertVBDate2MSDate(adDate(i), tData.abDate)
            ConvertFloat2MSBin(afHigh(i), tData.abHigh(0))
            ConvertFloat2MSBin(afLow(i), tData.abLow(0))
            ConvertFloat2MSBin(afClose(i), tData.abClose(0))
            ConvertFloat2MSBin(afVolume(i), tData.abVolume(0))

            tData.WriteData(bw)

        Next i

        br.Close()
        bw.Close()
        oStream.Close()

        SaveDataNumFields5 = nNumRec

    End Function

#End Region

#End Region

#End Region

#Region " Miscellaneous methods "

    ''' <summary>
    ''' Searches master first, then xmaster, comparing case-insensitively after CString2VB cuts each
    ''' symbol at its first NUL and trims it. Returns the index within the table that matched, or
    ''' -1. bXMaster is only ever set to True here, so callers must pass a variable that starts as
    ''' False.
    ''' </summary>
    Public Function FindSymbol(ByVal sSymbol As String, ByRef bXMaster As Boolean) As Int16

        Dim i As Int16

        FindSymbol = -1

        ' Search in master
        For i = 0 To mtHeader.nNumSymbols - 1
            If StrComp(CString2VB(matSymbols(i).sSymbol), sSymbol, CompareMethod.Text) = 0 Then
                FindSymbol = i
                Exit Function
            End If
        Next i

        ' Search on xmaster
        For i = 0 To mtXHeader.nNumSymbols - 1
            If StrComp(CString2VB(matXSymbols(i).sSymbol), sSymbol, CompareMethod.Text) = 0 Then
                FindSymbol = i
                bXMaster = True
                Exit Function
            End If
        Next i

    End Function

    ''' <summary>
    ''' Picks the lowest free file number and adds an entry: to master while it holds fewer than 255
    ''' entries, otherwise to xmaster with numbers from 256 up. Used master numbers {1, 2, 4} give
    ''' 3. Returns -1 when both tables are at their limits.
    ''' </summary>
    Private Function CreateSymbol(ByVal sSymbol As String, ByVal sName As String,
                                  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                  ByRef bXMaster As Boolean) As Int32
        Dim bUsedFiles() As Boolean
        Dim i, nFileNum As Int32

        ' Search in master
        If mtHeader.nNumSymbols < MS_MAXFILES Then
            ReDim bUsedFiles(MS_MAXFILES)
            For i = 0 To mtHeader.nNumSymbols - 1
                ' Numbers outside 1 to 255 are skipped, so a damaged entry cannot index past the
                ' flag array.
                If matSymbols(i).nFileNum > 0 And matSymbols(i).nFileNum <= MS_MAXFILES Then
                    bUsedFiles(matSymbols(i).nFileNum) = True
                End If
            Next i
            For i = 1 To MS_MAXFILES
                If bUsedFiles(i) = False Then
                    bXMaster = False
                    CreateSymbol = CreateSymbolEx(i, sSymbol, sName, nPeriodicity, nCompression)
                    Exit Function
                End If
            Next
        End If

        ' Search in xmaster
        If mtXHeader.nNumSymbols < MS_MAXFILESX Then
            ReDim bUsedFiles(MS_MAXFILESX)
            For i = 0 To mtXHeader.nNumSymbols - 1
                ' xmaster numbers are stored with the 255 offset, so file number 256 marks flag 1.
                nFileNum = matXSymbols(i).nFileNum - MS_MAXFILES
                If nFileNum > 0 And nFileNum <= MS_MAXFILESX Then
                    bUsedFiles(nFileNum) = True
                End If
            Next i
            For i = 1 To MS_MAXFILESX
                If bUsedFiles(i) = False Then
                    bXMaster = True
                    ' The offset is added back, so the first xmaster file becomes F256.mwd.
                    CreateSymbol = CreateXSymbol(i + MS_MAXFILES, sSymbol, sName, nPeriodicity, nCompression)
                    Exit Function
                End If
            Next
        End If

        CreateSymbol = -1

    End Function

    ''' <summary>
    ''' Appends a master entry at the end of the table and returns its index. When the array is full
    ''' it grows by 1000 spare slots, so repeated creations rarely reallocate. A new entry always
    ''' describes a 7-field file with the default record size and today's date as both start and
    ''' end.
    ''' </summary>
    Private Function CreateSymbolEx(ByVal nFileNum As Int32, ByVal sSymbol As String, ByVal sName As String,
                                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Int16

        mtHeader.nNumSymbols += 1
        mtHeader.nNumAllocated = mtHeader.nNumSymbols

        If mtHeader.nNumSymbols > matSymbols.Length Then
            ReDim Preserve matSymbols(mtHeader.nNumSymbols + 1000)
        End If

        With matSymbols(mtHeader.nNumSymbols - 1)

            ' The date arrays must be allocated before ConvertVBDate2MSDate fills them below.
            matSymbols(mtHeader.nNumSymbols - 1).Initialize()

            .nFileNum = CType(nFileNum, Byte)

            .x1a = 101
            .x1b = 32
            ' 0 makes LoadData and SaveData fall back to the layout's default record size.
            .nReclen = 0
            .nNumFields = 7
            .x2a = 0
            .x2b = 32
            .sName = sName
            .z1 = 0
            .x3 = 0
            ConvertVBDate2MSDate(Today, .abStartDate)
            ConvertVBDate2MSDate(Today, .abEndDate)
            ' Only weekly maps to W; every other periodicity is stored as daily.
            .sPeriod = IIf(nPeriodicity = enuPeriodicity.nWeekly, "W", "D")
            .x4 = 0
            .x5 = 0
            .sSymbol = sSymbol
            .z2 = 0
            .nFlag = 32
            .x6 = 0

            CreateSymbolEx = mtHeader.nNumSymbols - 1
        End With

    End Function

    ''' <summary>
    ''' Appends an xmaster entry the same way. Its dates use the full-year integer form from
    ''' ConvertVBDate2MSLongEx, which ConvertMSLongToVBDate also decodes.
    ''' </summary>
    Private Function CreateXSymbol(ByVal nFileNum As Int32, ByVal sSymbol As String,
                                   ByVal sName As String, ByVal nPeriodicity As enuPeriodicity,
                                   ByVal nCompression As Short) As Int32
        mtXHeader.nNumSymbols += 1
        If mtXHeader.nNumSymbols > matXSymbols.Length Then
            ReDim Preserve matXSymbols(mtXHeader.nNumSymbols + 1000)
        End If
        With matXSymbols(mtXHeader.nNumSymbols - 1)
            matXSymbols(mtXHeader.nNumSymbols - 1).Initialize()
            .nFileNum = CType(nFileNum, Int16)
            .nNumFields = 7 ' 7=Full record
            .sName = sName
            ' Year 2001, month 3, day 5 gives 20010305.
            .lStartDate = ConvertVBDate2MSLongEx(Today)
            .lEndDate = .lStartDate
            .sPeriod = IIf(nPeriodicity = enuPeriodicity.nWeekly, "W", "D")
            .sSymbol = sSymbol
            .sName = sName
            CreateXSymbol = mtXHeader.nNumSymbols - 1
        End With
    End Function

#Region " Date converts "

    ''' <summary>
    ''' Packs a date into the 4-byte field: the year-1900 integer from ConvertVBDate2MSLong, stored
    ''' through ConvertFloat2MSBin.
    ''' </summary>
    Private Sub ConvertVBDate2MSDate(ByVal dDate As Date, ByRef abData() As Byte)

        ConvertFloat2MSBin(ConvertVBDate2MSLong(dDate), abData(0))

    End Sub

    Private Function ConvertVBDate2MSLong(ByVal dDate As Date) As Int32

        ' Year 2001, month 3, day 5 gives 10000 * 101 + 300 + 5 = 1010305; years before 2000 give
        ' six digits.
        Return 10000 * (dDate.Year - 1900) + 100 * dDate.Month + dDate.Day

    End Function

    Private Function ConvertVBDate2MSLongEx(ByVal dDate As Date) As Int32

        Return 10000 * dDate.Year + 100 * (dDate.Month) + dDate.Day

    End Function

    ''' <summary>
    ''' Inverse of ConvertVBDate2MSDate: unpacks the float, keeps at most eight digits, and decodes
    ''' the resulting integer.
    ''' </summary>
    Friend Shared Function ConvertMSDate2VBDate(ByRef abData() As Byte) As Date

        Dim lDate As Int32

        lDate = CType(ConvertMSBin2Float(abData(0)), Int32) Mod 100000000

        Return ConvertMSLongToVBDate(lDate)

    End Function

    ''' <summary>
    ''' Accepts both integer forms. 1010305 gives year 101, which is below 1900 and becomes 2001,
    ''' while 20010305 gives 2001 directly. The month is (305 / 100) Mod 100 = 3 and the day 305 Mod
    ''' 100 = 5. The fractions stay below 0.5, so CInt's rounding never moves the year or the month.
    ''' </summary>
    Friend Shared Function ConvertMSLongToVBDate(ByVal lDate As Int32) As Date

        Dim nYear, nMonth, nDay As Integer

        nYear = CInt(lDate / 10000)
        If nYear < 1900 Then
            nYear = nYear + 1900
        End If
        nMonth = CInt((lDate Mod 10000) / 100 Mod 100)
        nDay = lDate Mod 100

        Return (DateSerial(nYear, nMonth, nDay))

    End Function

#End Region

    ''' <summary>
    ''' Cuts a fixed-width field at its first NUL and trims spaces, so ABC followed by a NUL and
    ''' leftover bytes becomes ABC.
    ''' </summary>
    Private Function CString2VB(ByVal s1 As String) As String
        Dim i As Integer

        ' Get index of null
        i = InStr(s1, Chr(0))

        ' Remove everything after the first null
        If i > 0 Then s1 = Left(s1, i - 1)

        ' Trim
        CString2VB = Trim(s1)

    End Function

    ''' <summary>
    ''' Opens the file for read/write, clearing a read-only flag first, or creates it when it is
    ''' missing. Reader and writer wrap the same stream, so they share one position and closing
    ''' either one closes the file.
    ''' </summary>
    Private Sub GetReaderWriter(ByVal sPath As String, ByRef oStream As FileStream, ByRef oReader As BinaryReader, ByRef oWriter As BinaryWriter)

        ' Open Stream
        If IO.File.Exists(sPath) Then
            If (File.GetAttributes(sPath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                IO.File.SetAttributes(sPath, FileAttributes.Normal)
            End If
            oStream = New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite)
        Else
            oStream = New FileStream(sPath, FileMode.CreateNew, FileAccess.ReadWrite)
        End If

        ' Open Reader/Writer
        oReader = New BinaryReader(oStream)
        oWriter = New BinaryWriter(oStream)

    End Sub

    ''' <summary>
    ''' Pads with spaces or truncates to nLen characters before encoding, so fixed-width fields keep
    ''' their width: ABC with nLen 14 is written as ABC plus 11 spaces.
    ''' </summary>
    Friend Shared Sub StringToBinary(ByVal sString As String, ByVal nLen As Int32, ByVal oWriter As BinaryWriter)

        If sString.Length < nLen Then
            sString = sString.PadRight(nLen, Chr(32))
        ElseIf sString.Length > nLen Then
            sString = sString.Substring(0, nLen)
        End If

        oWriter.Write(goAsciiEnconding.GetBytes(sString))
    End Sub

    ''' <summary>
    ''' At the end of the stream ReadBytes returns fewer bytes, so the string can be shorter than
    ''' nLen.
    ''' </summary>
    Friend Shared Function StringFromBinary(ByVal oReader As BinaryReader, ByVal nLen As Int32) As String
        Return goAsciiEnconding.GetString(oReader.ReadBytes(nLen))
    End Function

    ''' <summary>
    ''' Writes nSize spaces one at a time; used in place of a string field that is Nothing.
    ''' </summary>
    Friend Shared Sub WriteEmptySpace(ByVal nSize As Int32, ByRef oWriter As BinaryWriter)

        For i As Int32 = 0 To nSize - 1
            oWriter.Write(goAsciiEnconding.GetBytes(Chr(32)))
        Next
    End Sub

#Region " Child class methods "

    ''' <summary>
    ''' Created on the first request and reused afterwards.
    ''' </summary>
    Private Function GetCSILoadSave() As ICyleZa

        If oCLSCSI Is Nothing Then oCLSCSI = New CLSCSI
        Return oCLSCSI

    End Function

#End Region

#End Region

#Region " Update "

#Region " Data "

    ''' <summary>
    ''' Empties a symbol's bar file by writing a header that counts only its own slot, and sets the
    ''' entry's start and end to now before writing the entry. Both gates are set first because
    ''' WriteDataHeader and the single-entry writers do nothing without them. The bar bytes stay on
    ''' disk, and dEndDate is not changed.
    ''' </summary>
    Public Function DeleteAllRecords(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByRef dEndDate As Date) As Boolean

        If nIndex < 0 Then Return False

        ' Reset flags
        mbMasterHeader = True
        mbDataHeader = True

        If bXmaster Then
            ' Stored in the year-1900 integer form, which ConvertMSLongToVBDate decodes like the
            ' full-year form.
            matXSymbols(nIndex).lStartDate = ConvertVBDate2MSLong(Now)
            matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(Now)
            WriteDataHeader(nIndex, True, 0)
            WriteSingleXMasterRecord(nIndex)
        Else
            ConvertVBDate2MSDate(Now, matSymbols(nIndex).abEndDate)
            ConvertVBDate2MSDate(Now, matSymbols(nIndex).abStartDate)
            WriteDataHeader(nIndex, False, 0)
            WriteSingleMasterRecord(nIndex)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Looks the symbol up in the current folder's tables and empties it; returns False when the
    ''' symbol is unknown.
    ''' </summary>
    Public Function DeleteAllRecordsBySym(ByVal sSymbol As String) As Boolean

        Dim bXMaster As Boolean
        Dim nIndex As Integer = FindSymbol(sSymbol, bXMaster)
        If nIndex < 0 Then Return False
        Return DeleteAllRecords(nIndex, bXMaster, Date.MinValue)

    End Function

    ''' <summary>
    ''' Drops the newest nNumRec bars; non-positive counts and negative indexes are rejected.
    ''' </summary>
    Public Function DeleteRecordsByNum(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal nNumRec As Integer, ByRef dEndDate As Date) As Boolean

        If nNumRec <= 0 OrElse nIndex < 0 Then Return False

        Return DeleteRecords(nIndex, nNumRec, bXmaster, dEndDate)

    End Function

    ''' <summary>
    ''' Cuts the file after the bar found for dDate (see GetRecordIndexByDate), and returns True
    ''' only when that exact date was found.
    ''' </summary>
    Public Function DeleteRecordsByDate(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal dDate As Date) As Boolean

        Return GetRecordIndexByDate(nIndex, bXmaster, dDate, True, 0) >= 0

    End Function

#Region " Transactions "

    ''' <summary>
    ''' Binary search for dDate in a symbol's bar file. Returns the zero-based bar index, or -1 when
    ''' no bar has that exact date, and gives the bar count through nNumRec. With bDeleteRec it also
    ''' shortens the file so that the found bar becomes the last one, and writes the entry's new end
    ''' date.
    ''' </summary>
    Private Function GetRecordIndexByDate(ByVal nIndex As Integer, ByVal bXmaster As Boolean,
                                          ByVal dDate As Date, ByVal bDeleteRec As Boolean,
                                          ByRef nNumRec As Integer) As Integer

        Dim sPath As String
        Dim nNumFields As Integer
        Dim br As BinaryReader

        If nIndex < 0 Then Return -1

        If bXmaster Then
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
        Else
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
        End If

        ' Set record index
        Dim nRecIndex, p1, p2 As Int32
        Dim lStart As Int64
        Dim bFoundDate As Boolean

        ' Get record num
        Dim tHead7 As New tDataHeader7
        Dim tData7 As New tData7

        Dim tHead6 As New tDataHeader6
        Dim tData6 As New tData6

        Dim tHead5 As New tDataHeader5
        Dim tData5 As New tData5

        Select Case nNumFields

            Case 7, 127
                br = New BinaryReader(New FileStream(sPath, FileMode.Open, FileAccess.Read))
                tHead7.ReadData(br)
                lStart = br.BaseStream.Position

                ' A header count of 0 or 1 means no bars; nNumRec is then left as passed.
                If tHead7.nNumRec <= 1 Then
                    nRecIndex = 0
                    Exit Select
                End If

                nNumRec = tHead7.nNumRec - 1
                nRecIndex = 0
                ' p1 and p2 are exclusive bounds around the candidate range; the loop ends when
                ' they are adjacent.
                p1 = -1 : p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If br.BaseStream.Position < br.BaseStream.Length Then

                        ' Turns the half-width into a probe position. With 10 bars, (10 - -1) \ 2
                        ' = 5 plus p1 (-1) probes bar 4. If the target is later, p1 becomes 4 and
                        ' the next probe is 4 + (10 - 4) \ 2 = 7.
                        nRecIndex = nRecIndex + p1
                        ' Skips forward from the position just after the header, which is restored
                        ' after each probe, so no absolute seek is needed.
                        br.ReadBytes(28 * nRecIndex)

                        ' Break if past EOF
                        If br.BaseStream.Position > br.BaseStream.Length Then
                            Exit Do
                        End If

                        tData7.ReadData(br)

                        If dDate = ConvertMSDate2VBDate(tData7.abDate) Then
                            bFoundDate = True
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData7.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        br.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            ' Same search with 24-byte bars.
            Case 6, 63
                br = New BinaryReader(New FileStream(sPath, FileMode.Open, FileAccess.Read))
                tHead6.ReadData(br)
                lStart = br.BaseStream.Position

                If tHead6.nNumRec <= 1 Then
                    nRecIndex = 0
                    Exit Select
                End If

                nNumRec = tHead6.nNumRec - 1
                nRecIndex = 0
                p1 = -1 : p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If br.BaseStream.Position < br.BaseStream.Length Then

                        nRecIndex = nRecIndex + p1
                        br.ReadBytes(24 * nRecIndex)

                        ' Break if past EOF
                        If br.BaseStream.Position > br.BaseStream.Length Then
                            Exit Do
                        End If

                        tData6.ReadData(br)

                        If dDate = ConvertMSDate2VBDate(tData6.abDate) Then
                            bFoundDate = True
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData6.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        br.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            ' Same search with 20-byte bars; here only a header count of 0 is treated as empty.
            Case 5, 31
                br = New BinaryReader(New FileStream(sPath, FileMode.Open, FileAccess.Read))
                tHead5.ReadData(br)
                lStart = br.BaseStream.Position

                If tHead5.nNumRec = 0 Then
                    nRecIndex = 0
                    Exit Select
                End If

                nNumRec = tHead5.nNumRec - 1
                nRecIndex = 0
                p1 = -1 : p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If br.BaseStream.Position < br.BaseStream.Length Then

                        nRecIndex = nRecIndex + p1
                        br.ReadBytes(20 * nRecIndex)

                        ' Break if past EOF
                        If br.BaseStream.Position > br.BaseStream.Length Then
                            Exit Do
                        End If

                        tData5.ReadData(br)

                        If dDate = ConvertMSDate2VBDate(tData5.abDate) Then
                            bFoundDate = True
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData5.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        br.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            Case Else
                Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)

        End Select

        br.Close()

        ' Write changes
        If bDeleteRec Then

            mbDataHeader = True
            mbMasterHeader = True

            If bXmaster Then

                ' When the index reaches the last bar, the whole file is emptied and its range
                ' reset to now. Otherwise nRecIndex + 1 bars are kept and the end date becomes
                ' dDate: a match at index 6 of 10 keeps 7 bars.
                If nRecIndex >= nNumRec - 1 Then

                    ' Delete all record
                    matXSymbols(nIndex).lStartDate = ConvertVBDate2MSLong(Now)
                    matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(Now)
                    WriteDataHeader(nIndex, True, 0)

                Else

                    ' End at the specified date
                    matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(dDate)
                    WriteDataHeader(nIndex, True, nRecIndex + 1)

                End If

                WriteSingleXMasterRecord(nIndex)

            Else

                ' Same rule for a master entry, with dates in the packed 4-byte form.
                If nRecIndex >= nNumRec - 1 Then

                    ' Delete all records
                    ConvertVBDate2MSDate(Now, matSymbols(nIndex).abEndDate)
                    ConvertVBDate2MSDate(Now, matSymbols(nIndex).abStartDate)
                    WriteDataHeader(nIndex, False, 0)

                Else

                    ' End at the specified date
                    ConvertVBDate2MSDate(dDate, matSymbols(nIndex).abEndDate)
                    WriteDataHeader(nIndex, False, nRecIndex + 1)

                End If

                WriteSingleMasterRecord(nIndex)

            End If

        End If

        ' Return result
        Return CInt(TIIf(bFoundDate, nRecIndex, -1))

    End Function

    ''' <summary>
    ''' Same binary search on a reader supplied by the caller, which must be positioned at the start
    ''' of the file. It returns the index of the last probe whether or not the date matched, and
    ''' reads nNumRec from the header without checking for an empty file.
    ''' </summary>
    Private Function GetRecordIndexByDate(ByVal oReader As BinaryReader, ByVal nNumFields As Int32,
                                          ByVal dDate As Date, ByRef nNumRec As Int32) As Int32

        ' Set record index
        Dim nRecIndex, p1, p2 As Int32
        Dim lStart As Int64

        ' Get record num
        Dim tHead7 As New tDataHeader7
        Dim tData7 As New tData7

        Dim tHead6 As New tDataHeader6
        Dim tData6 As New tData6

        Dim tHead5 As New tDataHeader5
        Dim tData5 As New tData5

        Select Case nNumFields

            Case 7, 127

                tHead7.ReadData(oReader)
                lStart = oReader.BaseStream.Position

                nNumRec = tHead7.nNumRec - 1
                nRecIndex = 0
                p1 = -1
                p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If oReader.BaseStream.Position < oReader.BaseStream.Length Then

                        nRecIndex = nRecIndex + p1
                        oReader.ReadBytes(28 * nRecIndex)

                        ' Break if past EOF
                        If oReader.BaseStream.Position > oReader.BaseStream.Length Then
                            Exit Do
                        End If

                        tData7.ReadData(oReader)

                        If dDate = ConvertMSDate2VBDate(tData7.abDate) Then
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData7.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        oReader.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            Case 6, 63

                tHead6.ReadData(oReader)
                lStart = oReader.BaseStream.Position

                nNumRec = tHead6.nNumRec - 1
                nRecIndex = 0
                p1 = -1
                p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If oReader.BaseStream.Position < oReader.BaseStream.Length Then

                        nRecIndex = nRecIndex + p1
                        oReader.ReadBytes(24 * nRecIndex)

                        ' Break if past EOF
                        If oReader.BaseStream.Position > oReader.BaseStream.Length Then
                            Exit Do
                        End If

                        tData6.ReadData(oReader)

                        If dDate = ConvertMSDate2VBDate(tData6.abDate) Then
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData6.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        oReader.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            Case 5, 31

                tHead5.ReadData(oReader)
                lStart = oReader.BaseStream.Position

                nNumRec = tHead5.nNumRec - 1
                nRecIndex = 0
                p1 = -1
                p2 = nNumRec
                nRecIndex = (p2 - p1) \ 2

                Do Until nRecIndex <= 0

                    If oReader.BaseStream.Position < oReader.BaseStream.Length Then

                        nRecIndex = nRecIndex + p1
                        oReader.ReadBytes(20 * nRecIndex)

                        ' Break if past EOF
                        If oReader.BaseStream.Position > oReader.BaseStream.Length Then
                            Exit Do
                        End If

                        tData5.ReadData(oReader)

                        If dDate = ConvertMSDate2VBDate(tData5.abDate) Then
                            Exit Do
                        ElseIf ConvertMSDate2VBDate(tData5.abDate) < dDate Then
                            p1 = nRecIndex
                        Else
                            p2 = nRecIndex
                        End If

                        nRecIndex = (p2 - p1) \ 2
                        oReader.BaseStream.Position = lStart

                    Else
                        Exit Do
                    End If

                Loop

            Case Else
                Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)

        End Select

        Return nRecIndex

    End Function

    ''' <summary>
    ''' Drops the newest nNumRec bars. GetRecord reads the bar that becomes the new last one, and
    ''' its date becomes the new end date. With 10 bars and nNumRec 3, the 7th bar is read and the
    ''' header is rewritten to hold 7 bars. When nNumRec reaches the bar count, GetRecord sets bAll
    ''' and the file is emptied instead.
    ''' </summary>
    Private Function DeleteRecords(ByVal nIndex As Integer, ByVal nNumRec As Integer, ByVal bXMaster As Boolean,
                                   ByRef dEndDate As Date) As Boolean

        Dim dDate As Date

        Dim fOpen, fHigh, fLow, fClose, fVolume, fOpenInt As Single
        Dim bAll As Boolean

        GetRecord(nIndex, bXMaster, nNumRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, bAll)

        ' Set after GetRecord and right before the writes that consume them.
        mbMasterHeader = True
        mbDataHeader = True

        Dim nTotalNumRec As Int32

        If bXMaster Then
            ' Only the search's nNumRec output, the total, is used; its return value is discarded.
            GetRecordIndexByDate(nIndex, True, dDate, False, nTotalNumRec)
        Else
            ' With a real index, RecordsCount reads the master table entry, since its own bXMaster
            ' stays False.
            nTotalNumRec = RecordsCount("", nIndex)
        End If

        If bXMaster Then

            If bAll Then

                ' Delete the whole file
                matXSymbols(nIndex).lStartDate = ConvertVBDate2MSLong(Now)
                matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(Now)
                WriteDataHeader(nIndex, True, 0)

            Else

                ' Set end date
                matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(dDate)
                WriteDataHeader(nIndex, True, nTotalNumRec - nNumRec)
                dEndDate = dDate

            End If

            WriteSingleXMasterRecord(nIndex)

        Else

            If bAll Then

                ' Delete the whole file
                ConvertVBDate2MSDate(Now, matSymbols(nIndex).abEndDate)
                ConvertVBDate2MSDate(Now, matSymbols(nIndex).abStartDate)
                WriteDataHeader(nIndex, False, 0)

            Else

                ' Set end date
                ConvertVBDate2MSDate(dDate, matSymbols(nIndex).abEndDate)
                WriteDataHeader(nIndex, False, nTotalNumRec - nNumRec)
                dEndDate = dDate

            End If

            WriteSingleMasterRecord(nIndex)

        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads one bar counted back from the newest. nRec is the number of bars after the one
    ''' returned: with 10 bars, nRec 0 gives the 10th and nRec 3 gives the 7th. bAll turns True when
    ''' nRec reaches the bar count, and then nothing is read.
    ''' </summary>
    Public Sub GetRecord(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal nRec As Integer,
                         ByRef dDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single,
                         ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single,
                         ByRef bAll As Boolean)

        Dim sPath As String
        Dim nNumFields As Integer

        If bXmaster Then
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
        Else
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
        End If

        ' Cleared first; only the field readers set it.
        bAll = False

        ' 5-field files leave fOpen and fOpenInt untouched, and 6-field files leave fOpenInt
        ' untouched.
        Select Case nNumFields

            Case 7, 127
                GetRecordField7(sPath, nRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, bAll)

            Case 6, 63
                GetRecordField6(sPath, nRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, bAll)

            Case 5, 31
                GetRecordField5(sPath, nRec, dDate, fHigh, fLow, fClose, fVolume, bAll)

            Case Else
                Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)

        End Select

    End Sub

    ''' <summary>
    ''' Opens the bar file read-only for the reader overload and closes it afterwards.
    ''' </summary>
    Private Sub GetRecordField7(ByVal sPath As String, ByVal nRec As Integer, ByRef dDate As Date,
                                ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single,
                                ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single,
                                ByRef bALL As Boolean)

        Dim oStream As New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim oReader As New BinaryReader(oStream)

        GetRecordField7(oReader, nRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, bALL)

        oReader.Close()
        oStream.Close()

    End Sub

    ''' <summary>
    ''' Rewinds the reader, reads the header, then skips to bar nNumRec - nRec (1-based). The header
    ''' is 28 bytes, so after it, skipping 28 * (k - 1) bytes lands on bar k: with 10 bars and nRec
    ''' 3, bar 7 starts at 28 + 168 = 196. An nRec of 0 or less selects the newest bar.
    ''' </summary>
    Private Sub GetRecordField7(ByVal oReader As BinaryReader, ByVal nRec As Int32, ByRef dDate As Date,
                                ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single,
                                ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef bALL As Boolean)

        Dim tHead7 As New tDataHeader7
        tHead7.Initialize()

        Dim tData7 As New tData7
        tData7.Initialize()

        Dim nRecLen As Int32 = 28

        ' Seek reader to header
        oReader.BaseStream.Position = 0

        ' Read header
        tHead7.ReadData(oReader)

        ' Get number of record
        Dim nNumRec As Int32 = tHead7.nNumRec - 1

        ' bALL reports that nRec reaches back to or beyond the first bar; nothing is read in that
        ' case.
        If nRec > 0 Then
            If nRec >= nNumRec Then
                bALL = True
                Return
            Else
                nNumRec = nNumRec - nRec
            End If
        End If

        oReader.ReadBytes(nRecLen * (nNumRec - 1))
        tData7.ReadData(oReader)

        dDate = ConvertMSDate2VBDate(tData7.abDate)
        fOpen = ConvertMSBin2Float(tData7.abOpen(0))
        fHigh = ConvertMSBin2Float(tData7.abHigh(0))
        fLow = ConvertMSBin2Float(tData7.abLow(0))
        fClose = ConvertMSBin2Float(tData7.abClose(0))
        fVolume = ConvertMSBin2Float(tData7.abVolume(0))
        fOpenInt = ConvertMSBin2Float(tData7.abOpenInt(0))

    End Sub

    ''' <summary>
    ''' Opens the 24-byte file for the reader overload and closes it afterwards.
    ''' </summary>
    Private Sub GetRecordField6(ByVal sPath As String, ByVal nRec As Integer,
                                ByRef dDate As Date, ByRef fOpen As Single,
                                ByRef fHigh As Single, ByRef fLow As Single,
                                ByRef fClose As Single, ByRef fVolume As Single,
                                ByRef bAll As Boolean)

        Dim oStream = New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim oReader As New BinaryReader(oStream)

        GetRecordField6(oReader, nRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, bAll)

        oReader.Close()
        oStream.Close()

    End Sub

    ''' <summary>
    ''' Same arithmetic as the 7-field reader with 24-byte bars: bar k starts at 24 * k.
    ''' </summary>
    Private Sub GetRecordField6(ByVal oReader As BinaryReader, ByVal nRec As Integer, ByRef dDate As Date,
                                ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single,
                                ByRef fClose As Single, ByRef fVolume As Single, ByRef bALl As Boolean)

        Dim tHead6 As New tDataHeader6
        tHead6.Initialize()

        Dim tData6 As New tData6
        tData6.Initialize()

        Dim nRecLen As Int32 = 24

        ' Seek reader to header
        oReader.BaseStream.Position = 0

        ' Read header
        tHead6.ReadData(oReader)

        ' Get number of record
        Dim nNumRec As Int32 = tHead6.nNumRec - 1

        If nRec > 0 Then
            If nRec >= nNumRec Then
                bALl = True
                Return
            Else
                nNumRec = nNumRec - nRec
            End If
        End If

        oReader.ReadBytes(nRecLen * (nNumRec - 1))
        tData6.ReadData(oReader)

        dDate = ConvertMSDate2VBDate(tData6.abDate)
        fOpen = ConvertMSBin2Float(tData6.abOpen(0))
        fHigh = ConvertMSBin2Float(tData6.abHigh(0))
        fLow = ConvertMSBin2Float(tData6.abLow(0))
        fClose = ConvertMSBin2Float(tData6.abClose(0))
        fVolume = ConvertMSBin2Float(tData6.abVolume(0))

    End Sub

    ''' <summary>
    ''' Opens the 20-byte file for the reader overload and closes it afterwards.
    ''' </summary>
    Private Sub GetRecordField5(ByVal sPath As String, ByVal nRec As Integer,
                                ByRef dDate As Date,
                                ByRef fHigh As Single, ByRef fLow As Single,
                                ByRef fClose As Single, ByRef fVolume As Single, ByRef bAll As Boolean)

        Dim oStream = New FileStream(sPath, FileMode.Open, FileAccess.Read)
        Dim oReader As New BinaryReader(oStream)

        GetRecordField5(oReader, nRec, dDate, fHigh, fLow, fClose, fVolume, bAll)

        oReader.Close()
        oStream.Close()

    End Sub

    ''' <summary>
    ''' Same arithmetic with 20-byte bars; the layout has no open value, so the caller's open is
    ''' never set.
    ''' </summary>
    Private Sub GetRecordField5(ByVal oReader As BinaryReader, ByVal nRec As Integer, ByRef dDate As Date,
                                ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single,
                                ByRef fVolume As Single, ByRef bAll As Boolean)

        Dim tHead5 As New tDataHeader5
        tHead5.Initialize()

        Dim tData5 As New tData5
        tData5.Initialize()

        Dim nRecLen As Int32 = 20

        ' Seek reader to header
        oReader.BaseStream.Position = 0

        ' Read header
        tHead5.ReadData(oReader)

        ' Get number of record
        Dim nNumRec As Int32 = tHead5.nNumRec - 1

        If nRec > 0 Then
            If nRec >= nNumRec Then
                bAll = True
                Return
            Else
                nNumRec = nNumRec - nRec
            End If
        End If

        oReader.ReadBytes(nRecLen * (nNumRec - 1))
        tData5.ReadData(oReader)

        dDate = ConvertMSDate2VBDate(tData5.abDate)
        fHigh = ConvertMSBin2Float(tData5.abHigh(0))
        fLow = ConvertMSBin2Float(tData5.abLow(0))
        fClose = ConvertMSBin2Float(tData5.abClose(0))
        fVolume = ConvertMSBin2Float(tData5.abVolume(0))
    End Sub

#End Region

#End Region

#Region " Attributes "

#Region " Start/End "

    ''' <summary>
    ''' Reads or stores an entry's start date in the table only; nothing is written to disk. xmaster
    ''' entries hold a plain integer and master entries the packed 4-byte form, and nIndex must be
    ''' valid for the chosen table.
    ''' </summary>
    Public Property StartDateByIndex(ByVal nIndex As Integer, ByVal bXmaster As Boolean) As Date
        Get
            If bXmaster Then
                Return ConvertMSLongToVBDate(matXSymbols(nIndex).lStartDate)
            Else
                Return ConvertMSDate2VBDate(matSymbols(nIndex).abStartDate)
            End If
        End Get
        Private Set(ByVal dDate As Date)
            If bXmaster Then
                ' Stores the year-1900 form; the getter reads it as well as the full-year form
                ' used when the entry was created.
                matXSymbols(nIndex).lStartDate = ConvertVBDate2MSLong(dDate)
            Else
                ConvertVBDate2MSDate(dDate, matSymbols(nIndex).abStartDate)
            End If
        End Set
    End Property

    ''' <summary>
    ''' End-date counterpart of StartDateByIndex, with the same storage rules.
    ''' </summary>
    Public Property EndDateByIndex(ByVal nIndex As Integer, ByVal bXmaster As Boolean) As Date
        Get
            If bXmaster Then
                Return ConvertMSLongToVBDate(matXSymbols(nIndex).lEndDate)
            Else
                Return ConvertMSDate2VBDate(matSymbols(nIndex).abEndDate)
            End If
        End Get
        Private Set(ByVal dDate As Date)
            If bXmaster Then
                matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLong(dDate)
            Else
                ConvertVBDate2MSDate(dDate, matSymbols(nIndex).abEndDate)
            End If
        End Set
    End Property

#Region " Symbol based attributes "

    ''' <summary>
    ''' Symbol lookup in the current tables. For an unknown symbol the getter returns the default
    ''' Date value and the setter does nothing.
    ''' </summary>
    Public Property StartDate(ByVal sSymbol As String) As Date
        Get
            Dim bXMaster As Boolean
            Dim nIndex As Integer

            nIndex = FindSymbol(sSymbol, bXMaster)

            If nIndex <> -1 Then
                Return StartDateByIndex(nIndex, bXMaster)
            End If
        End Get
        Private Set(ByVal dDate As Date)
            Dim bXMaster As Boolean
            Dim nIndex As Integer

            nIndex = FindSymbol(sSymbol, bXMaster)

            If nIndex <> -1 Then
                StartDateByIndex(nIndex, bXMaster) = dDate
            End If
        End Set
    End Property

    ''' <summary>
    ''' End date by symbol, with the same handling of unknown symbols.
    ''' </summary>
    Public Property EndDate(ByVal sSymbol As String) As Date
        Get
            Dim bXMaster As Boolean
            Dim nIndex As Integer

            nIndex = FindSymbol(sSymbol, bXMaster)

            If nIndex <> -1 Then
                Return EndDateByIndex(nIndex, bXMaster)
            End If
        End Get
        Private Set(ByVal dDate As Date)
            Dim bXMaster As Boolean
            Dim nIndex As Integer

            nIndex = FindSymbol(sSymbol, bXMaster)

            If nIndex <> -1 Then
                EndDateByIndex(nIndex, bXMaster) = dDate
            End If
        End Set
    End Property

#End Region

#End Region

#End Region

#Region " Data modifications "

    ''' <summary>
    ''' Opens the symbol's bar file and checks, around dteTemp, whether the prices already reflect a
    ''' split. The first search call only refreshes nNum; the reader overload repeats the search on
    ''' its own stream.
    ''' </summary>
    Public Function IsAdjustedForSplit(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal dteTemp As Date, ByVal fSplitRatio As Single, ByVal fPrevClose As Single, ByVal fTodayClose As Single) As Boolean

        Dim sPath As String
        Dim nNumFields As Integer
        Dim nNum As Integer

        GetRecordIndexByDate(nIndex, bXmaster, dteTemp, False, nNum)

        If bXmaster Then
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
        Else
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
        End If

        Dim br As New BinaryReader(New FileStream(sPath, FileMode.Open, FileAccess.Read))

        IsAdjustedForSplit = IsAdjustedForSplit(br, nNumFields, dteTemp, fSplitRatio, fPrevClose, fTodayClose)

        br.Close()

    End Function

    ''' <summary>
    ''' Locates dteTemp by binary search, then reads that bar and the bar after it. Only a bar
    ''' strictly inside the file (neither the first nor the last) is tested; in every other case the
    ''' answer is False.
    ''' </summary>
    Private Function IsAdjustedForSplit(ByVal oReader As BinaryReader, ByVal nNumFields As Integer, ByVal dteTemp As Date, ByVal fSplitRatio As Single, ByVal fPrevClose As Single, ByVal fTodayClose As Single) As Boolean

        Dim nRecNum As Integer = -1

        ' Read the record
        oReader.BaseStream.Position = 0

        Dim dDate As Date
        Dim fOpen, fHigh, fLow, fClose, fVolume, fOpenInt As Single
        Dim dPrevDate As Date
        Dim fPrevOpen, fPrevHigh, fPrevLow, fPrevRecClose As Single
        Dim fPrevVolume, fPrevOpenInt As Single
        Dim nNumRec As Integer

        nRecNum = GetRecordIndexByDate(oReader, nNumFields, dteTemp, nNumRec)

        IsAdjustedForSplit = False
        If nRecNum > 0 And nRecNum < nNumRec - 1 Then
            oReader.BaseStream.Position = 0
            Select Case nNumFields

                Case 7, 127
                    ' nRec counts back from the newest bar, so total - index - 1 selects bar index
                    ' (zero-based) and total - index - 2 the next, later bar. The Prev variables
                    ' hold that later bar.
                    GetRecordField7(oReader, nNumRec - nRecNum - 1, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, False)
                    GetRecordField7(oReader, nNumRec - nRecNum - 2, dPrevDate, fPrevOpen, fPrevHigh, fPrevLow, fPrevRecClose, fPrevVolume, fPrevOpenInt, False)

                Case 6, 63
                    GetRecordField6(oReader, nNumRec - nRecNum - 1, dDate, fOpen, fHigh, fLow, fClose, fVolume, False)
                    GetRecordField6(oReader, nNumRec - nRecNum - 2, dPrevDate, fPrevOpen, fPrevHigh, fPrevLow, fPrevRecClose, fPrevVolume, False)

                Case 5, 31
                    GetRecordField5(oReader, nNumRec - nRecNum - 1, dDate, fHigh, fLow, fClose, fVolume, False)
                    GetRecordField5(oReader, nNumRec - nRecNum - 2, dPrevDate, fPrevHigh, fPrevLow, fPrevRecClose, fPrevVolume, False)

                Case Else
                    Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)

            End Select

            ' Check only the first price to save time (change 2008-01-21)
            If fSplitRatio > 0 And dDate < dPrevDate Then
                ' When both closes are supplied, the data counts as adjusted if this bar's close
                ' is within ERROR_MARGIN of fPrevClose and the later bar's close is within it of
                ' fTodayClose.
                If Not fPrevClose = 0 And Not fTodayClose = 0 Then
                    If Math.Abs(fClose - fPrevClose) < ERROR_MARGIN And Math.Abs(fPrevRecClose - fTodayClose) < ERROR_MARGIN Then
                        IsAdjustedForSplit = True   ' The data is already adjusted
                    End If
                ElseIf fPrevOpen = 0 Or fSplitRatio = 0 Then
                    IsAdjustedForSplit = False
                ElseIf Math.Abs(fClose / fPrevOpen - 1 / fSplitRatio) < 0.15 Then
                    ' With fSplitRatio 0.5, a close of 100 followed by an open of 50 gives 100 /
                    ' 50 = 2, equal to 1 / 0.5, so this branch is taken.
                    IsAdjustedForSplit = False  ' The price jump matches the split ratio, so the data is not adjusted yet
                Else
                    IsAdjustedForSplit = True   ' Otherwise we consider the data is already adjusted
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Applies or reverses a split on the bars up to dteSplit. It acts only when IsAdjustedForSplit
    ''' agrees: forward on data not yet adjusted, reverse on adjusted data. Prices are multiplied by
    ''' the ratio and volume divided by it, so ratio 0.5 turns a close of 100 into 50 and a volume
    ''' of 1000 into 2000.
    ''' </summary>
    Public Sub DoSplit(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal dteSplit As Date, ByVal fSplitRatio As Single, ByVal bReverse As Boolean)

        Dim nIIndex As Integer
        Dim dDate As Date
        Dim dEndDate As Date
        Dim fOpen, fHigh, fLow, fClose, fVolume, fOpenInt As Single

        Dim sPath As String
        Dim nNumFields As Integer
        Dim bAdjusted As Boolean

        If bXmaster Then
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
            dEndDate = ConvertMSLongToVBDate(matXSymbols(nIndex).lEndDate)
        Else
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
            dEndDate = ConvertMSDate2VBDate(matSymbols(nIndex).abEndDate)
        End If

        Dim br As New BinaryReader(New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite))
        Dim bw As New BinaryWriter(br.BaseStream)

        Dim nNumRec As Integer

        Dim tHead7 As New tDataHeader7
        Dim tHead6 As New tDataHeader6
        Dim tHead5 As New tDataHeader5

        Select Case nNumFields

            Case 7, 127

                tHead7.ReadData(br)
                ' The header count minus its own slot gives the bar count.
                nNumRec = tHead7.nNumRec - 1

            Case 6, 63

                tHead6.ReadData(br)
                nNumRec = tHead6.nNumRec - 1

            Case 5, 31

                tHead5.ReadData(br)
                nNumRec = tHead5.nNumRec - 1

        End Select

        bAdjusted = IsAdjustedForSplit(br, nNumFields, dteSplit, fSplitRatio, 0, 0)

        If (bAdjusted And bReverse) Or (Not bAdjusted And Not bReverse) Then

            If bReverse Then
                ' Reversing uses the reciprocal, so 0.5 becomes 2.
                fSplitRatio = 1.0! / fSplitRatio
            Else
                fSplitRatio = fSplitRatio
            End If

            If nNumRec > 0 Then

                For nIIndex = 1 To nNumRec

                    Select Case nNumFields

                        Case 7, 127

                            ' For nIIndex below the total, nRec = total - nIIndex - 1 reads bar
                            ' nIIndex + 1 (1-based). That is the slot PutRecByDate writes for
                            ' record number nIIndex, so each bar is rewritten where it was read.
                            GetRecordField7(br, nNumRec - nIIndex - 1, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, False)

                        Case 6, 63

                            GetRecordField6(br, nNumRec - nIIndex - 1, dDate, fOpen, fHigh, fLow, fClose, fVolume, False)

                        Case 5, 31

                            GetRecordField5(br, nNumRec - nIIndex - 1, dDate, fHigh, fLow, fClose, fVolume, False)

                        Case Else
                            Log("CLSMetaStock_LoadData: Unknown number of fields: " & nNumFields)
                    End Select

                    ' If we are still in the splits
                    If dDate <= dteSplit And dDate <= dEndDate Then

                        ' Save the changes if there is no more split                    
                        br.BaseStream.Position = 0
                        ' Only bars up to one past the split date's search index are changed. The
                        ' search reruns from the start of the file for each bar, hence the
                        ' position reset just before it.
                        If nIIndex < GetRecordIndexByDate(br, nNumFields, dteSplit, 0) + 1 Then
                            fOpen = fOpen * fSplitRatio
                            fHigh = fHigh * fSplitRatio
                            fLow = fLow * fSplitRatio
                            fClose = fClose * fSplitRatio
                            If fSplitRatio <> 0 Then
                                fVolume = fVolume / fSplitRatio
                            End If
                            ' Writes the scaled bar back in place by record number.
                            PutRecByDate(br, bw, nIndex, bXmaster, nNumRec, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, nIIndex)

                        End If

                    Else
                        Exit For
                    End If

                Next

                WriteDataHeader(bw, nNumFields, nNumRec)

                If bXmaster Then
                    WriteSingleXMasterRecord(bw, nIndex)
                Else
                    WriteSingleMasterRecord(bw, nIndex)
                End If

            End If
        End If

        bw.Close()
        br.Close()

    End Sub

    ''' <summary>
    ''' Writes one bar for a symbol by date, switching folder first when sPath is given. The date
    ''' search supplies both the candidate record number and the bar total, which PutRecByDate may
    ''' change. The data header and index entry are then written only if PutRecByDate set their
    ''' gates.
    ''' </summary>
    Public Sub PutRec(ByVal sPath As String, ByVal sSymbol As String, ByVal dDate As Date, ByVal fOPen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)

        If sPath.Length > 0 Then
            SwitchToPath(sPath)
        End If

        Dim nIndex As Int32
        Dim bXMaster As Boolean

        nIndex = FindSymbol(sSymbol, bXMaster)

        If nIndex = -1 Then Exit Sub

        Dim sFileName As String
        Dim nNumFields, nNumRec, nIIndex As Int32
        Dim br As BinaryReader
        Dim bw As BinaryWriter
        Dim oFileStream As FileStream

        If bXMaster Then
            sFileName = msPath & "\F" & matXSymbols(nIndex).nFileNum & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
        Else
            sFileName = msPath & "\F" & matSymbols(nIndex).nFileNum & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
        End If

        nIIndex = GetRecordIndexByDate(nIndex, bXMaster, dDate, False, nNumRec)
        GetReaderWriter(sFileName, oFileStream, br, bw)

        PutRecByDate(br, bw, nIndex, bXMaster, nNumRec, dDate, fOPen, fHigh, fLow, fClose, fVolume, fOpenInt, nIIndex)
        WriteDataHeader(bw, nNumFields, nNumRec)

        If bXMaster Then
            WriteSingleXMasterRecord(nIndex)
        Else
            WriteSingleMasterRecord(nIndex)
        End If

        br.Close()
        bw.Close()
        oFileStream.Close()

    End Sub

    ''' <summary>
    ''' Opens the entry's bar file and writes a new header; the file must already exist, because
    ''' FileMode.Open does not create it.
    ''' </summary>
    Private Sub WriteDataHeader(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal nNumRec As Integer)

        Dim bw As BinaryWriter
        Dim sPath As String
        Dim nNumFields As Integer

        If bXmaster Then
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
            nNumFields = matXSymbols(nIndex).nNumFields
        Else
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
            nNumFields = matSymbols(nIndex).nNumFields
        End If

        bw = New BinaryWriter(New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite))
        WriteDataHeader(bw, nNumFields, nNumRec)
        bw.Close()

    End Sub

    ''' <summary>
    ''' Writes a header whose count is nNumRec + 1 for the header slot, so 7 bars are stored as 8.
    ''' The header is rebuilt from Initialize, so every byte other than the count is written as zero
    ''' rather than kept. Only field counts 5, 6, 7 or 31, 63, 127 write anything, but the gate is
    ''' cleared either way.
    ''' </summary>
    Private Sub WriteDataHeader(ByVal oWriter As BinaryWriter, ByVal nNumFields As Integer, ByVal nNumRec As Integer)

        Dim tHead7 As tDataHeader7 = Nothing
        Dim tHead6 As tDataHeader6 = Nothing
        Dim tHead5 As tDataHeader5 = Nothing

        If Not mbDataHeader Then Exit Sub

        oWriter.Seek(0, SeekOrigin.Begin)
        Select Case nNumFields
            Case 7, 127
                tHead7.Initialize()
                tHead7.nNumRec = CType(nNumRec + 1, UInt16)
                tHead7.WriteData(oWriter)
            Case 6, 63
                tHead6.Initialize()
                tHead6.nNumRec = CType(nNumRec + 1, UInt16)
                tHead6.WriteData(oWriter)
            Case 5, 31
                tHead5.Initialize()
                tHead5.nNumRec = CType(nNumRec + 1, UInt16)
                tHead5.WriteData(oWriter)
        End Select

        mbDataHeader = False

    End Sub

    ''' <summary>
    ''' Chooses the slot for one bar and writes it there. Both gates are cleared first and set again
    ''' only by the branches that change the count or the range, so an in-place overwrite leaves the
    ''' header and the index entry alone.
    ''' </summary>
    Private Sub PutRecByDate(ByVal oReader As BinaryReader, ByVal oWriter As BinaryWriter, ByVal nIndex As Int32,
                             ByVal bXMaster As Boolean, ByRef nTotalNum As Int32, ByVal dDate As Date,
                             ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single,
                             ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single,
                             ByVal nRecNum As Int32)

        Dim nRecIndex As Int32
        Dim dStartDate As Date
        Dim dEndDate As Date
        Dim nNumFields As Integer
        Dim sSymbol As String
        Dim sPath As String

        mbMasterHeader = False
        mbDataHeader = False

        If bXMaster Then
            dStartDate = ConvertMSLongToVBDate(matXSymbols(nIndex).lStartDate)
            dEndDate = ConvertMSLongToVBDate(matXSymbols(nIndex).lEndDate)
            nNumFields = matXSymbols(nIndex).nNumFields
            sSymbol = matXSymbols(nIndex).sSymbol.Trim
            sPath = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
        Else
            dStartDate = ConvertMSDate2VBDate(matSymbols(nIndex).abStartDate)
            dEndDate = ConvertMSDate2VBDate(matSymbols(nIndex).abEndDate)
            nNumFields = matSymbols(nIndex).nNumFields
            sSymbol = matSymbols(nIndex).sSymbol.Trim
            sPath = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
        End If

        ' Get the record index
        If nRecNum > -1 AndAlso nRecNum <= nTotalNum AndAlso nRecNum >= 1 AndAlso nTotalNum > 0 Then
            ' Use the specified record number
            nRecIndex = nRecNum + 1

        ElseIf dDate > dEndDate Then

            ' Append the date at the end
            nRecIndex = nTotalNum + 1
            ' Appends after the end: with 10 bars, the new bar goes to slot 11 and the total
            ' becomes 11.
            nTotalNum = nRecIndex
            EndDateByIndex(nIndex, bXMaster) = dDate
            mbMasterHeader = True
            mbDataHeader = True

        ElseIf dDate < dStartDate Then

            ' Append the date at the beginning
            nTotalNum = 1
            ' A date before the start resets the count to one bar in slot 1 and makes the range
            ' that single date; later bars stay on disk outside the count.
            nRecIndex = 1
            StartDateByIndex(nIndex, bXMaster) = dDate
            EndDateByIndex(nIndex, bXMaster) = dDate
            mbMasterHeader = True
            mbDataHeader = True

        ElseIf dDate = dEndDate Then

            ' A date equal to the end overwrites the last bar and leaves the count unchanged.
            nRecIndex = nTotalNum

        Else ' within start and end dates
            ' Get record index in the metastock file
            nRecIndex = GetRecordIndexByDate(oReader, nNumFields, dDate, 0) + 1
            If nRecIndex = 0 Then
                Log("PutRec", "Date " & dDate & " does not exist in symbol " & sSymbol)
            End If
            ' The search result plus one is a 1-based slot. The count is cut back to it, so bars
            ' after dDate drop out of the count and the end date moves to dDate.
            nTotalNum = nRecIndex

            ' Reset range
            EndDateByIndex(nIndex, bXMaster) = dDate
            mbDataHeader = True
            mbMasterHeader = True

        End If

        ' Save the record
        If nRecIndex <> 0 Then

            ' Only the plain counts 5, 6 and 7 are handled here, whereas the loaders also accept
            ' the mask forms; other values are logged and nothing is written.
            Select Case nNumFields
                Case 5 : SaveRecordField5(oReader, oWriter, nRecIndex, dDate, fHigh, fLow, fClose, fVolume)
                Case 7 : SaveRecordField7(oReader, oWriter, nRecIndex, dDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)
                Case 6 : SaveRecordField6(oReader, oWriter, nRecIndex, dDate, fOpen, fHigh, fLow, fClose, fVolume)
                Case Else
                    Log("PutRec", "Invalid field count: " & Str(nNumFields))
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Widens the in-memory range to the saved dates and sets mbMasterHeader so that a following
    ''' single-entry write runs. A date earlier than the current start moves both start and end to
    ''' it; any other date moves only the end, so the end finishes as the last element. A start S
    ''' with dates [S-1, S+2, S+3] gives start S-1 and end S+3.
    ''' </summary>
    Private Sub UpdateStartEndDate(ByVal adDate() As Date, ByVal nIndex As Integer, ByVal bXmaster As Boolean)

        If adDate Is Nothing OrElse adDate.Length = 0 Then Return

        Dim dStartDate As Date = StartDateByIndex(nIndex, bXmaster)
        Dim dEndDate As Date = EndDateByIndex(nIndex, bXmaster)
        Dim i As Int32

        For i = 0 To adDate.Length - 1
            If adDate(i) < dStartDate Then
                dStartDate = adDate(i)
                dEndDate = adDate(i)
            Else
                dEndDate = adDate(i)
            End If
        Next

        EndDateByIndex(nIndex, bXmaster) = dEndDate
        StartDateByIndex(nIndex, bXmaster) = dStartDate

        mbMasterHeader = True

    End Sub

    ''' <summary>
    ''' Overwrites the bar in 1-based slot nRec at offset 28 * nRec. It refuses to write beyond the
    ''' current end, but writing exactly at the end extends the file by one bar: a 112-byte file
    ''' (header plus 3 bars) accepts nRec 4 at 112 and skips nRec 5 at 140.
    ''' </summary>
    Private Function SaveRecordField7(ByVal oReader As BinaryReader, ByVal oWriter As BinaryWriter, ByVal nRec As Integer,
                                      ByVal dDate As Date, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single,
                                      ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) As Int16

        Dim tData7 As New tData7
        tData7.Initialize()

        ' Reposition writer
        Dim nRecLen As Integer = 28

        ' Don't write past end of file. (2008-01-29)
        Dim nPos As Integer = nRecLen + nRecLen * (nRec - 1)
        If nPos > oWriter.BaseStream.Length Then Exit Function
        oWriter.Seek(nPos, SeekOrigin.Begin)

        ' Write data
        ConvertVBDate2MSDate(dDate, tData7.abDate)
        ConvertFloat2MSBin(fOpen, tData7.abOpen(0))
        ConvertFloat2MSBin(fHigh, tData7.abHigh(0))
        ConvertFloat2MSBin(fLow, tData7.abLow(0))
        ConvertFloat2MSBin(fClose, tData7.abClose(0))
        ConvertFloat2MSBin(fVolume, tData7.abVolume(0))
        ConvertFloat2MSBin(fOpenInt, tData7.abOpenInt(0))
        tData7.WriteData(oWriter)

    End Function

    ''' <summary>
    ''' 24-byte counterpart writing at 24 * nRec; unlike the 7-field writer, it has no end-of-file
    ''' check.
    ''' </summary>
    Private Function SaveRecordField6(ByVal oReader As BinaryReader, ByVal oWriter As BinaryWriter,
                                      ByVal nRec As Integer,
                                      ByVal dDate As Date, ByVal fOpen As Single, ByVal fHigh As Single,
                                      ByVal fLow As Single,
                                      ByVal fClose As Single, ByVal fVolume As Single) As Int16

        Dim tData6 As New tData6
        tData6.Initialize()

        ' Reposition writer
        Dim dptr As Int32
        Dim nRecLen As Int32 = 24

        dptr = nRecLen + nRecLen * (nRec - 1)
        oWriter.Seek(dptr, SeekOrigin.Begin)

        ' Write data

        ConvertVBDate2MSDate(dDate, tData6.abDate)
        ConvertFloat2MSBin(fOpen, tData6.abOpen(0))
        ConvertFloat2MSBin(fHigh, tData6.abHigh(0))
        ConvertFloat2MSBin(fLow, tData6.abLow(0))
        ConvertFloat2MSBin(fClose, tData6.abClose(0))
        ConvertFloat2MSBin(fVolume, tData6.abVolume(0))
        tData6.WriteData(oWriter)

    End Function

    ''' <summary>
    ''' 20-byte counterpart writing at 20 * nRec, also without an end-of-file check; no open value
    ''' is stored.
    ''' </summary>
    Private Function SaveRecordField5(ByVal oReader As BinaryReader, ByVal oWriter As BinaryWriter,
                                      ByVal nRec As Integer,
                                      ByVal dDate As Date,
                                      ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single,
                                      ByVal fVolume As Single) As Integer

        Dim tData5 As New tData5
        tData5.Initialize()

        ' Reposition writer
        Dim dptr As Int32

        Dim nRecLen As Int32 = 20

        dptr = nRecLen + nRecLen * (nRec - 1)
        oWriter.Seek(dptr, SeekOrigin.Begin)

        ' Write data
        ConvertVBDate2MSDate(dDate, tData5.abDate)
        ConvertFloat2MSBin(fHigh, tData5.abHigh(0))
        ConvertFloat2MSBin(fLow, tData5.abLow(0))
        ConvertFloat2MSBin(fClose, tData5.abClose(0))
        ConvertFloat2MSBin(fVolume, tData5.abVolume(0))
        tData5.WriteData(oWriter)

    End Function

    ''' <summary>
    ''' Writes a bare master header for the current folder. It needs msPath set and refuses when
    ''' GetSymbols has reported symbols. The header carries whatever counts mtHeader holds, which
    ''' are zero after switching to a folder without a master file.
    ''' </summary>
    Public Sub CreateMasterFile()

        If msPath = "" Then
            Log("CreateMasterFile", "Must specify path first.")
            Return
        End If

        If mnNumSymbols > 0 Then
            Log("CreateMetaDir", "MS Directory already exists.")
            Return
        End If

        mnNumSymbols = 0
        ChangeAttr(msPath & "\MASTER.")

        Dim bw As BinaryWriter
        bw = New BinaryWriter(New FileStream(msPath & "\MASTER", FileMode.OpenOrCreate, FileAccess.ReadWrite))
        mtHeader.Initialize()
        mtHeader.WriteData(bw)

        bw.Close()

    End Sub

    ''' <summary>
    ''' Clears read-only only when it is the file's sole attribute, so a read-only file that also
    ''' carries another flag such as Archive keeps it.
    ''' </summary>
    Private Sub ChangeAttr(ByVal sFile As String)

        Dim atr As FileAttributes

        If Dir$(sFile) <> "" Then
            atr = File.GetAttributes(sFile)
            If atr = FileAttributes.ReadOnly Then
                File.SetAttributes(sFile, FileAttributes.Normal)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds or creates the symbol's entry and returns its index. For a new entry it first writes
    ''' an empty bar-file header whose count covers only the header slot. It then writes the index
    ''' entry; an existing entry first gets dStartDate and dEndDate as its range, while a new one
    ''' keeps today's date from creation.
    ''' </summary>
    Public Function CreateDataFile(ByVal sSymbol As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity,
                                   ByVal nCompression As Short, ByVal sPath As String, ByVal dStartDate As Date,
                                   ByVal dEndDate As Date, ByRef bXMaster As Boolean) As Integer

        SwitchToPath(sPath)

        Dim nIndex As Int32 = FindSymbol(sSymbol, bXMaster)
        Dim bNewFileCreated As Boolean


        If nIndex < 0 Then

            ' Create the symbol
            nIndex = CreateSymbol(sSymbol, sName, nPeriodicity, nCompression, bXMaster)
            bNewFileCreated = True

            ' Open the data file
            Dim bw As BinaryWriter
            If bXMaster Then
                bw = New BinaryWriter(New FileStream(sPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd", FileMode.OpenOrCreate, FileAccess.Write))
            Else
                bw = New BinaryWriter(New FileStream(sPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat", FileMode.OpenOrCreate, FileAccess.Write))
            End If

            Dim nNumFields As Int32

            ' The header layout follows the first xmaster entry's field count when any xmaster
            ' entries exist, otherwise the 7-field layout.
            If matXSymbols.Length > 0 Then
                nNumFields = matXSymbols(0).nNumFields
            Else
                nNumFields = 7   ' Force MWD (7=Full record)
            End If

            Select Case nNumFields

                Case 7, 127
                    Dim tData7 As New tDataHeader7
                    tData7.Initialize()
                    tData7.WriteData(bw)

                Case 6, 63
                    Dim tData6 As New tDataHeader6
                    tData6.Initialize()
                    tData6.WriteData(bw)

                Case 5, 31
                    Dim tData5 As New tDataHeader5
                    tData5.Initialize()
                    tData5.WriteData(bw)

            End Select

            bw.Close()

        End If

        ' On error in create symbol, return
        If nIndex >= 0 Then

            ' Update the master record
            mbMasterHeader = True
            ' The mbMasterHeader set just above is what lets the single-entry write run; xmaster
            ' ranges are stored in the full-year integer form.
            If bXMaster Then
                If Not bNewFileCreated Then
                    matXSymbols(nIndex).lStartDate = ConvertVBDate2MSLongEx(dStartDate)
                    matXSymbols(nIndex).lEndDate = ConvertVBDate2MSLongEx(dEndDate)
                End If
                WriteSingleXMasterRecord(nIndex)
            Else
                If Not bNewFileCreated Then
                    ConvertVBDate2MSDate(dStartDate, matSymbols(nIndex).abStartDate)
                    ConvertVBDate2MSDate(dEndDate, matSymbols(nIndex).abEndDate)
                End If
                WriteSingleMasterRecord(nIndex)
            End If

        Else
            ' ERROR
            CreateDataFile = -1
            Exit Function
        End If

        CreateDataFile = nIndex

    End Function

    ''' <summary>
    ''' Returns the bar count from the data header: the header count minus its own slot, never below
    ''' 0, so a header of 11 gives 10. nIndex -1 looks the symbol up in both tables and returns -1
    ''' when it is unknown. Any other nIndex is taken as a master index, because bXMaster stays
    ''' False.
    ''' </summary>
    Public Function RecordsCount(ByVal sSymbol As String, ByVal nIndex As Integer) As Integer

        Dim bXMaster As Boolean
        Dim nNumField As Integer
        Dim sFileName As String
        Dim br As BinaryReader
        Dim nRes As Int32 = 0
        Dim tHead7 As New tDataHeader7
        Dim tHead6 As New tDataHeader6
        Dim tHead5 As New tDataHeader5

        If nIndex = -1 Then
            Dim nTemp As Int32
            nTemp = FindSymbol(sSymbol, bXMaster)
            If nTemp < 0 Then
                RecordsCount = -1
                Return RecordsCount
            End If
            nIndex = nTemp
        End If

        If bXMaster Then
            nNumField = matXSymbols(nIndex).nNumFields
            sFileName = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
        Else
            nNumField = matSymbols(nIndex).nNumFields
            sFileName = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
        End If

        br = New BinaryReader(New FileStream(sFileName, FileMode.Open, FileAccess.Read))

        Select Case nNumField

            Case 7, 127
                tHead7.Initialize()
                tHead7.ReadData(br)
                nRes = tHead7.nNumRec - 1

            Case 6, 63
                tHead6.Initialize()
                tHead6.ReadData(br)
                nRes = tHead6.nNumRec - 1

            Case 5, 31
                tHead5.Initialize()
                tHead5.ReadData(br)
                nRes = tHead5.nNumRec - 1

        End Select
        br.Close()

        RecordsCount = CInt(TIIf(nRes < 0, 0, nRes))

    End Function

    ''' <summary>
    ''' Public entry point to SwitchToPath, used for example by FindPathForSymbolRecursive on its
    ''' scratch instance.
    ''' </summary>
    Public Sub SetPath(ByVal sPath As String)

        SwitchToPath(sPath)

    End Sub

    ''' <summary>
    ''' Walks back from the split date's bar index toward the oldest bar and returns the date of the
    ''' first bar that IsAdjustedForSplit reports as unadjusted. When none is found, or the date is
    ''' missing (index -1, so the loop never runs), it returns the day after dteSplit.
    ''' </summary>
    Public Function ScanForUnadjustedRecords(ByVal nIndex As Integer, ByVal bXmaster As Boolean, ByVal dteSplit As Date, ByVal fRatio As Single) As Date

        Dim nNumRec As Integer
        Dim nRecIndex As Integer

        For nRecIndex = GetRecordIndexByDate(nIndex, bXmaster, dteSplit, False, nNumRec) To 0 Step -1

            Dim dDate As Date
            Dim fOpen, fClose, fhigh, fLow, fVolume, fOpenInt As Single

            ' GetRecord counts nRec back from the newest bar, so nRecIndex + 1 here is an offset
            ' from the end, not from the start.
            GetRecord(nIndex, bXmaster, nRecIndex + 1, dDate, fOpen, fhigh, fLow, fClose, fVolume, fOpenInt, False)

            If Not IsAdjustedForSplit(nIndex, bXmaster, dDate, fRatio, 0, 0) Then
                ScanForUnadjustedRecords = dDate
                Exit Function
            End If

        Next

        ScanForUnadjustedRecords = dteSplit.AddDays(1)

    End Function

    ''' <summary>
    ''' Total entries in both tables after loading the folder.
    ''' </summary>
    Public Function NumSymbols(ByVal sPath As String) As Integer
        SwitchToPath(sPath)
        Return mtHeader.nNumSymbols + mtXHeader.nNumSymbols
    End Function

    ''' <summary>
    ''' True only when the symbol is in the folder's tables and its bar file exists on disk.
    ''' </summary>
    Public Function DataFileExits(ByVal sSymbol As String, ByVal sPath As String) As Boolean

        SwitchToPath(sPath)

        Dim nIndex As Integer
        Dim bXMaster As Boolean
        Dim sFileName As String

        nIndex = FindSymbol(sSymbol, bXMaster)

        If nIndex = -1 Then
            DataFileExits = False
            Exit Function
        End If

        If bXMaster Then
            sFileName = msPath & "\F" & matXSymbols(nIndex).nFileNum.ToString & ".mwd"
        Else
            sFileName = msPath & "\F" & matSymbols(nIndex).nFileNum.ToString & ".dat"
        End If

        If Not File.Exists(sFileName) Then
            DataFileExits = False
            Exit Function
        End If

        DataFileExits = True

    End Function

    ''' <summary>
    ''' Reads the header and then each counted bar of a 7-field file in turn without keeping
    ''' anything; the reader ends after the last counted bar.
    ''' </summary>
    Private Sub Display(ByVal oReader As BinaryReader)
        Dim i As Integer

        oReader.BaseStream.Seek(0, SeekOrigin.Begin)

        Dim tH As New tDataHeader7
        tH.Initialize()
        tH.ReadData(oReader)

        Dim t As New tData7
        t.Initialize()
        For i = 0 To tH.nNumRec - 2
            t.ReadData(oReader)
        Next i

    End Sub

#End Region

#End Region

End Class
