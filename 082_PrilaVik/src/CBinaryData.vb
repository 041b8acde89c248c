' Converts a set of typed values, each keyed by a one-byte id, to a compact byte block and parses
' such blocks back. The Set methods put each value in a per-type SortedList, set that type's bit
' in a mask and add the entry's exact byte cost to a running length. ToBinary writes a 7-byte
' header (total length, Type byte, mask) and then one section per type in a fixed order. Each
' section is a count byte followed by id/value entries in ascending id order. FromBinary walks the
' same order, guided by the mask, and uses CheckReadRange to reject any read past the declared
' length. Numbers pass through unmanaged buffers via Marshal and RtlMoveMemory, so multi-byte
' fields are in machine byte order; only a single string's two-byte length is written high byte
' first.
Option Explicit On

Public Class CBinaryData
#Region "Private constants"
    ''' <summary>
    ''' Bit flags stored in the Short mask at header offset 5, where a set bit means that type's
    ''' section is present. The order of sections in the stream comes from the call order in
    ''' ToBinary and FromBinary, not from these values; the ByteArrayLong section, flag 128, is
    ''' written and read last.
    ''' </summary>
    Private Enum enuDataType As Short
        enuDataTypeInvalid = 0
        enuDataTypeByte = 1
        enuDataTypeShort = 2
        enuDataTypeInt = 4
        enuDataTypeSingle = 8
        enuDataTypeDouble = 16
        enuDataTypeDate = 32
        enuDataTypeString = 64
        enuDataTypeByteArrayLong = 128
        enuDataTypeByteArray = 256
        enuDataTypeShortArray = 512
        enuDataTypeIntArray = 1024
        enuDataTypeSingleArray = 2048
        enuDataTypeDoubleArray = 4096
        enuDataTypeDateArray = 8192
        enuDataTypeStringArray = 16384

    End Enum

    ''' <summary>
    ''' Each string-array element stores its length in a single byte, so elements are cut to this
    ''' many characters.
    ''' </summary>
    Private Const MAX_STRING_LEN_ARR As Byte = 255
    ''' <summary>
    ''' A single string stores its length in two bytes, so 65535 is the largest length that field
    ''' can hold.
    ''' </summary>
    Private Const MAX_STRING_LEN As Integer = 65535
    Private Const LEN_BYTE As Short = 1
    Private Const LEN_SHORT As Short = 2
    Private Const LEN_INT As Short = 4
    Private Const LEN_SINGLE As Short = 4
    Private Const LEN_DOUBLE As Short = 8
    Private Const LEN_DATE As Short = 8
    ''' <summary>
    ''' 4-byte total length + 1-byte Type + 2-byte mask. An mnLength equal to this value means no
    ''' data has been added.
    ''' </summary>
    Private Const LEN_HEADER As Short = 7

#End Region

#Region "Private variables"
    ''' <summary>
    ''' One list per value type, keyed by the Byte id and sorted by it, so writers emit entries in
    ''' ascending id order. A list stays Nothing until the first Set of its type, or until
    ''' FromBinary reads a non-empty section for it.
    ''' </summary>
    Private mDataByte As SortedList
    Private mDataShort As SortedList
    Private mDataInt As SortedList
    Private mDataSingle As SortedList
    Private mDataDouble As SortedList
    ''' <summary>
    ''' Holds OLE Automation Doubles, not Date values, so the Double writer and reader also handle
    ''' this list.
    ''' </summary>
    Private mDataDate As SortedList
    Private mDataString As SortedList
    Private mDataBitArray As SortedList
    Private mDataByteArray As SortedList
    Private mDataByteArrayLong As SortedList
    Private mDataShortArray As SortedList
    Private mDataIntArray As SortedList
    Private mDataSingleArray As SortedList
    ''' <summary>
    ''' Holds Double() arrays made from Dates by SetDateArray.
    ''' </summary>
    Private mDataDateArray As SortedList
    Private mDataDoubleArray As SortedList
    Private mDataStringArray As SortedList

    ''' <summary>
    ''' Carried in the header at offset 4 and given back by FromBinary; nothing in this class
    ''' interprets it.
    ''' </summary>
    Private mbyType As Byte
    ''' <summary>
    ''' Exact serialized size including the header. Each Set method adds its entry's bytes, and the
    ''' first entry of a type adds one more for the section count byte. ToBinary writes this value
    ''' as the header length and sizes both of its buffers with it, so every writer must emit
    ''' exactly what the matching Set counted.
    ''' </summary>
    Private mnLength As Integer
    ''' <summary>
    ''' OR of the enuDataType flags of every type added; FromBinary decides which sections to read
    ''' from it alone.
    ''' </summary>
    Private mnDataTypeMask As Short
    ''' <summary>
    ''' Bytes available to the current FromBinary call: from nStartIndex to the end of the
    ''' input, then the declared length once it is read. CheckReadRange tests against this value.
    ''' </summary>
    Private mnReadLength As Integer
#End Region

#Region "Private functions to write simple types"
    ''' <summary>
    ''' RtlMoveMemory with ByRef arguments copies raw bytes between two variables. Here it
    ''' reinterprets a Single as an Integer or a Double as a Long (and back) without numeric
    ''' conversion. The IntPtr overload copies between unmanaged blocks.
    ''' </summary>
    Public Declare Function MoveMemory Lib "KERNEL32.DLL" Alias "RtlMoveMemory" (ByRef dst As Integer, ByRef src As Single, ByVal nLength As Integer) As Boolean
    Public Declare Function MoveMemory Lib "KERNEL32.DLL" Alias "RtlMoveMemory" (ByRef dst As Long, ByRef src As Double, ByVal nLength As Integer) As Boolean
    Public Declare Function MoveMemory Lib "KERNEL32.DLL" Alias "RtlMoveMemory" (ByRef dst As Single, ByRef src As Integer, ByVal nLength As Integer) As Boolean
    Public Declare Function MoveMemory Lib "KERNEL32.DLL" Alias "RtlMoveMemory" (ByRef dst As Double, ByRef src As Long, ByVal nLength As Integer) As Boolean
    Public Declare Function MoveMemory Lib "KERNEL32.DLL" Alias "RtlMoveMemory" (ByVal dst As IntPtr, ByVal src As IntPtr, ByVal nLength As Integer) As Boolean

    ''' <summary>
    ''' Moves the 8 bytes of dValue into a Long unchanged and writes them at pData+nOffset; for
    ''' example 1.0 is written as the Long &amp;H3FF0000000000000.
    ''' </summary>
    Public Shared Sub WriteDouble(ByVal dValue As Double, ByVal pData As IntPtr, ByVal nOffset As Integer)
        Dim lngTemp As Long

        MoveMemory(lngTemp, dValue, Len(lngTemp))

        Runtime.InteropServices.Marshal.WriteInt64(pData, nOffset, lngTemp)
    End Sub

    ''' <summary>
    ''' Throws unless the range nOffset to nOffset+nSize lies inside mnReadLength. nSize is a Long
    ''' so callers can multiply element counts without overflow. Negative sizes read from corrupt
    ''' data fail here, before any ReDim or copy uses them. Example: with mnReadLength 13 and
    ''' nOffset 8, nSize 5 passes (13 ≤ 13) and nSize 6 throws.
    ''' </summary>
    Private Sub CheckReadRange(ByVal nOffset As Integer, ByVal nSize As Long)
        If nOffset < 0 OrElse nSize < 0 OrElse nOffset + nSize > mnReadLength Then
            Throw New ArgumentException("The binary data is truncated or malformed.")
        End If
    End Sub

    ''' <summary>
    ''' A section is a count byte then count pairs of (id byte, value byte); ByRef nOffset is left
    ''' just past the section. A count of 0 returns Nothing, though the writers never emit an empty
    ''' section. A repeated id in the input makes SortedList.Add throw ArgumentException.
    ''' </summary>
    Private Function ReadDataByte(ByVal pData As IntPtr, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim byValue As Byte
        Dim sl As SortedList

        ' The count byte is checked on its own; each entry is checked in the loop before it is
        ' read.
        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_BYTE)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            byValue = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            sl.Add(nIndex, byValue)
            nOffset += LEN_BYTE
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Same layout as ReadDataByte but each value is an Int16 in machine byte order, so an entry
    ''' takes 3 bytes.
    ''' </summary>
    Private Function ReadDataShort(ByVal pData As IntPtr, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim shValue As Short
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            shValue = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            sl.Add(nIndex, shValue)
            nOffset += LEN_SHORT
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Each entry is an id byte plus an Int32, 5 bytes, matching the +5 in SetInt.
    ''' </summary>
    Private Function ReadDataInt(ByVal pData As IntPtr, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nValue As Integer
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_INT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nValue = System.Runtime.InteropServices.Marshal.ReadInt32(pData, nOffset)
            sl.Add(nIndex, nValue)
            nOffset += LEN_INT
        Next

        Return sl
    End Function

    ''' <summary>
    ''' The value is read as an Int32 and its 4 bytes moved into a Single, reversing WriteDataSingle
    ''' so the exact bit pattern comes back.
    ''' </summary>
    Private Function ReadDataSingle(ByVal pData As IntPtr, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nValue As Integer
        Dim fValue As Single
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SINGLE)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nValue = System.Runtime.InteropServices.Marshal.ReadInt32(pData, nOffset)
            MoveMemory(fValue, nValue, Len(fValue))
            sl.Add(nIndex, fValue)
            nOffset += LEN_SINGLE
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Also reads the Date section, whose values are OLE Automation Doubles; each 8-byte Long is
    ''' moved bit for bit into a Double.
    ''' </summary>
    Private Function ReadDataDouble(ByVal pData As IntPtr, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim lValue As Long
        Dim dValue As Double
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_DOUBLE)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            lValue = System.Runtime.InteropServices.Marshal.ReadInt64(pData, nOffset)
            MoveMemory(dValue, lValue, Len(dValue))
            sl.Add(nIndex, dValue)
            nOffset += LEN_DOUBLE
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Reads the id through the unmanaged copy and the length and text from the managed array
    ''' abyData. Both start at the object's first byte, so the same nOffset is valid in each. The
    ''' length is two bytes with the high byte first: bytes 01 02 give 258.
    ''' </summary>
    Private Function ReadDataString(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nLen As Integer
        Dim nCount As Short
        Dim sValue As String
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            ' The two length bytes were already covered by the check on 261; the text itself is
            ' checked next, before decoding.
            nLen = Convert.ToUInt16(abyData(nOffset) * 256 + abyData(nOffset + 1))
            nOffset += LEN_SHORT
            CheckReadRange(nOffset, nLen)
            ' Decodes as ASCII, one byte per character, matching WriteDataString.
            sValue = System.Text.Encoding.ASCII.GetString(abyData, nOffset, nLen)
            nOffset += nLen
            sl.Add(nIndex, sValue)
        Next

        Return sl
    End Function

    Private Function ReadDataBitArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nBitsCount As Integer
        Dim nBytesCount As Integer
        Dim nCount As Short
        Dim ba As BitArray
        Dim sl As SortedList
        Dim byArr() As Byte

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nBitsCount = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT

            'calculate the lenght of an array and the create it
            nBytesCount = CInt(Fix(nBitsCount / 8)) + CInt(IIf((nBitsCount Mod 8) <> 0, 1, 0))
            CheckReadRange(nOffset, nBytesCount)
            ReDim byArr(nBytesCount - 1)
            'copy the data in the created array
            Array.Copy(abyData, nOffset, byArr, 0, nBytesCount)
            ba = New BitArray(byArr)
            ba.Length = nBitsCount
            nOffset += nBytesCount * LEN_BYTE
            sl.Add(nIndex, ba)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Each entry is an id byte, an Int16 length in machine byte order, then that many raw bytes
    ''' copied from abyData. A length of 0 yields an empty array, since ReDim aby(-1) makes zero
    ''' elements. A negative length fails in CheckReadRange before the ReDim.
    ''' </summary>
    Private Function ReadDataByteArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim aby() As Byte
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            CheckReadRange(nOffset, CLng(nLen) * LEN_BYTE)
            ReDim aby(nLen - 1)
            Array.Copy(abyData, nOffset, aby, 0, nLen)
            nOffset += nLen * LEN_BYTE
            sl.Add(nIndex, aby)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Same as ReadDataByteArray but the length is an Int32, so an entry header is 5 bytes and
    ''' arrays longer than 32767 bytes fit.
    ''' </summary>
    Private Function ReadDataByteArrayLong(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim aby() As Byte
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_INT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt32(pData, nOffset)
            nOffset += LEN_INT
            CheckReadRange(nOffset, CLng(nLen) * LEN_BYTE)
            ReDim aby(nLen - 1)
            Array.Copy(abyData, nOffset, aby, 0, nLen)
            nOffset += nLen * LEN_BYTE
            sl.Add(nIndex, aby)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Each entry is an id byte, an Int16 element count, then count×2 bytes. Those bytes are copied
    ''' from the input block into a temporary CoTaskMem buffer and then into a new Short(). The
    ''' buffer is freed on every pass. Example: a count of 3 moves 6 bytes, and nOffset advances by
    ''' 6.
    ''' </summary>
    Private Function ReadDataShortArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim ash() As Short
        Dim sl As SortedList
        Dim pTempSource As System.IntPtr

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            ' The check runs before ReDim and AllocCoTaskMem, so a corrupt count never drives an
            ' allocation or a copy past the declared length.
            CheckReadRange(nOffset, CLng(nLen) * LEN_SHORT)
            ReDim ash(nLen - 1)
            pTempSource = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(nLen * LEN_SHORT)
            MoveMemory(pTempSource, IntPtr.Add(pData, nOffset), nLen * LEN_SHORT)
            System.Runtime.InteropServices.Marshal.Copy(pTempSource, ash, 0, nLen)
            nOffset += nLen * LEN_SHORT
            sl.Add(nIndex, ash)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempSource)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Same as ReadDataShortArray with 4-byte Integer elements; the element count is still an
    ''' Int16.
    ''' </summary>
    Private Function ReadDataIntArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim anData() As Integer
        Dim sl As SortedList
        Dim pTempSource As System.IntPtr

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            CheckReadRange(nOffset, CLng(nLen) * LEN_INT)
            ReDim anData(nLen - 1)
            pTempSource = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(nLen * LEN_INT)
            MoveMemory(pTempSource, IntPtr.Add(pData, nOffset), nLen * LEN_INT)
            System.Runtime.InteropServices.Marshal.Copy(pTempSource, anData, 0, nLen)
            nOffset += nLen * LEN_INT
            sl.Add(nIndex, anData)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempSource)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Same as ReadDataIntArray with 4-byte Single elements, copied as raw bits.
    ''' </summary>
    Private Function ReadDataSingleArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim afData() As Single
        Dim sl As SortedList
        Dim pTempSource As System.IntPtr

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            CheckReadRange(nOffset, CLng(nLen) * LEN_SINGLE)
            ReDim afData(nLen - 1)
            pTempSource = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(nLen * LEN_SINGLE)
            MoveMemory(pTempSource, IntPtr.Add(pData, nOffset), nLen * LEN_SINGLE)
            System.Runtime.InteropServices.Marshal.Copy(pTempSource, afData, 0, nLen)
            nOffset += nLen * LEN_SINGLE
            sl.Add(nIndex, afData)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempSource)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Also reads the Date array section, which holds Double() arrays of OLE Automation values;
    ''' each element is 8 bytes.
    ''' </summary>
    Private Function ReadDataDoubleArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i As Integer
        Dim nIndex As Byte
        Dim nCount As Short
        Dim nLen As Integer
        Dim adData() As Double
        Dim sl As SortedList
        Dim pTempSource As System.IntPtr

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            CheckReadRange(nOffset, CLng(nLen) * LEN_DOUBLE)
            ReDim adData(nLen - 1)
            pTempSource = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(nLen * LEN_DOUBLE)
            MoveMemory(pTempSource, IntPtr.Add(pData, nOffset), nLen * LEN_DOUBLE)
            System.Runtime.InteropServices.Marshal.Copy(pTempSource, adData, 0, nLen)
            nOffset += nLen * LEN_DOUBLE
            sl.Add(nIndex, adData)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempSource)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Each entry is an id byte, an Int16 element count, then each element as a one-byte length and
    ''' that many ASCII bytes. Example: {"ab", ""} after the count is 02 61 62 00, four bytes in
    ''' all.
    ''' </summary>
    Private Function ReadDataStringArray(ByVal pData As IntPtr, ByVal abyData() As Byte, ByRef nOffset As Integer) As SortedList

        Dim i, j As Integer
        Dim nCount As Short
        Dim nIndex As Byte
        Dim nLen As Integer
        Dim nLen2 As Short
        Dim asData() As String
        Dim sl As SortedList

        CheckReadRange(nOffset, LEN_BYTE)
        nCount = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
        nOffset += LEN_BYTE

        If nCount = 0 Then
            Return Nothing
        End If

        sl = New SortedList(nCount)

        For i = 0 To nCount - 1
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            nIndex = System.Runtime.InteropServices.Marshal.ReadByte(pData, nOffset)
            nOffset += LEN_BYTE
            nLen2 = System.Runtime.InteropServices.Marshal.ReadInt16(pData, nOffset)
            nOffset += LEN_SHORT
            ' Every element needs at least its length byte, so count×1 bytes must fit. This
            ' rejects negative or oversized counts before ReDim, and each element is then checked
            ' on its own.
            CheckReadRange(nOffset, CLng(nLen2) * LEN_BYTE)
            ReDim asData(nLen2 - 1)
            For j = 0 To nLen2 - 1
                CheckReadRange(nOffset, LEN_BYTE)
                ' A single byte, so element lengths run 0 to 255, the cap SetStringArray enforces.
                nLen = abyData(nOffset)
                nOffset += LEN_BYTE
                CheckReadRange(nOffset, nLen)
                asData(j) = System.Text.Encoding.ASCII.GetString(abyData, nOffset, nLen)
                nOffset += nLen
            Next
            sl.Add(nIndex, asData)
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Writes nothing for a Nothing or empty list, which keeps the output the size mnLength
    ''' counted. Otherwise writes a count byte, then id and value pairs in the list's index order,
    ''' which is ascending id order.
    ''' </summary>
    Private Sub WriteDataByte(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim byValue As Byte

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        nCount = CByte(oData.Count)
        System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            byValue = CByte(oData.GetKey(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, byValue)
            nOffset += LEN_BYTE
            byValue = CByte(oData.GetByIndex(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, byValue)
            nOffset += LEN_BYTE
        Next
    End Sub

    ''' <summary>
    ''' nCount is reused to hold each id before writing it. Each entry takes 3 bytes, the
    ''' Len(nData)+1 that SetShort counted.
    ''' </summary>
    Private Sub WriteDataShort(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim shValue As Short

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        nCount = CByte(oData.Count)
        System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
            nOffset += LEN_BYTE
            shValue = CShort(oData.GetByIndex(i))
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, nOffset, shValue)
            nOffset += LEN_SHORT
        Next
    End Sub

    ''' <summary>
    ''' Each entry takes 5 bytes (id plus Int32), as SetInt counted.
    ''' </summary>
    Private Sub WriteDataInt(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nValue As Integer

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        nCount = CByte(oData.Count)
        System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
            nOffset += LEN_BYTE
            nValue = CInt(oData.GetByIndex(i))
            System.Runtime.InteropServices.Marshal.WriteInt32(pData, nOffset, nValue)
            nOffset += LEN_INT
        Next
    End Sub

    ''' <summary>
    ''' Moves each Single's bits into an Integer and writes it as an Int32, so ReadDataSingle
    ''' recovers the same bits.
    ''' </summary>
    Private Sub WriteDataSingle(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim sgValue As Single
        Dim lngValue As Integer

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        nCount = CByte(oData.Count)
        System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
            nOffset += LEN_BYTE
            sgValue = CSng(oData.GetByIndex(i))
            MoveMemory(lngValue, sgValue, Len(lngValue))
            System.Runtime.InteropServices.Marshal.WriteInt32(pData, nOffset, lngValue)
            nOffset += LEN_SINGLE
        Next
    End Sub

    ''' <summary>
    ''' Also writes the Date list, whose values are already Doubles; each entry is 9 bytes as
    ''' SetDouble and SetDate counted.
    ''' </summary>
    Private Sub WriteDataDouble(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim dValue As Double
        Dim lngValue As Long

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        nCount = CByte(oData.Count)
        System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            System.Runtime.InteropServices.Marshal.WriteByte(pData, nOffset, nCount)
            nOffset += LEN_BYTE
            dValue = CDbl(oData.GetByIndex(i))
            MoveMemory(lngValue, dValue, Len(lngValue))
            System.Runtime.InteropServices.Marshal.WriteInt64(pData, nOffset, lngValue)
            nOffset += LEN_DOUBLE
        Next
    End Sub

    ''' <summary>
    ''' Writes straight into the managed output array. Each entry is the id, a two-byte length with
    ''' the high byte first (300 chars gives 01 2C), then the ASCII bytes. SetString keeps lengths
    ''' at 65535 or below, so Length \ 256 always fits a byte. ASCII encoding yields one byte per
    ''' character, which matches the length SetString counted.
    ''' </summary>
    Private Sub WriteDataString(ByVal oData As SortedList, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim sValue As String

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            sValue = CStr(oData.GetByIndex(i))
            abyData(nOffset) = CByte(sValue.Length \ 256)
            abyData(nOffset + 1) = CByte(sValue.Length Mod 256)
            nOffset += LEN_SHORT
            System.Text.Encoding.ASCII.GetBytes(sValue, 0, sValue.Length, abyData, nOffset)
            nOffset += sValue.Length
        Next
    End Sub

    ''' <summary>
    ''' pData is only scratch here. The Int16 length is written at pData offset 0 and two bytes are
    ''' copied out, so the length lands in the machine byte order ReadInt16 expects. ToBinary calls
    ''' this only after the fixed sections have been copied out of pData.
    ''' </summary>
    Private Sub WriteDataByteArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim aby() As Byte

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            aby = CType(oData.GetByIndex(i), Byte())
            nLen = CShort(aby.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            ' The bytes go straight from the caller's array into the output; nothing is staged.
            Array.Copy(aby, 0, abyData, nOffset, nLen)
            nOffset += nLen * LEN_BYTE
        Next
    End Sub

    ''' <summary>
    ''' Same as WriteDataByteArray with a four-byte Int32 length staged through pData.
    ''' </summary>
    Private Sub WriteDataByteArrayLong(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Integer
        Dim aby() As Byte

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            aby = CType(oData.GetByIndex(i), Byte())
            nLen = aby.Length
            System.Runtime.InteropServices.Marshal.WriteInt32(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 4)
            nOffset += LEN_INT
            Array.Copy(aby, 0, abyData, nOffset, nLen)
            nOffset += nLen * LEN_BYTE
        Next
    End Sub

    ''' <summary>
    ''' The Int16 count and then the Short elements are staged through pData from offset 0 and
    ''' copied into abyData as raw bytes. pData holds mnLength bytes, which already include these
    ''' elements, so the staging fits.
    ''' </summary>
    Private Sub WriteDataShortArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim ash() As Short

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            ash = CType(oData.GetByIndex(i), Short())
            nLen = CShort(ash.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            System.Runtime.InteropServices.Marshal.Copy(ash, 0, pData, ash.Length)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, ash.Length * LEN_SHORT)
            nOffset += ash.Length * LEN_SHORT
        Next
    End Sub

    ''' <summary>
    ''' Same staging as WriteDataShortArray with 4-byte Integer elements and an Int16 count.
    ''' </summary>
    Private Sub WriteDataIntArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim anData() As Integer

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            anData = CType(oData.GetByIndex(i), Integer())
            nLen = CShort(anData.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            System.Runtime.InteropServices.Marshal.Copy(anData, 0, pData, anData.Length)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, anData.Length * LEN_INT)
            nOffset += anData.Length * LEN_INT
        Next
    End Sub

    ''' <summary>
    ''' Same staging with 4-byte Single elements, copied as raw bits.
    ''' </summary>
    Private Sub WriteDataSingleArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim afData() As Single

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            afData = CType(oData.GetByIndex(i), Single())
            nLen = CShort(afData.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            System.Runtime.InteropServices.Marshal.Copy(afData, 0, pData, afData.Length)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, afData.Length * LEN_SINGLE)
            nOffset += afData.Length * LEN_SINGLE
        Next
    End Sub

    ''' <summary>
    ''' Also writes the Date array list, whose arrays are already Double(); each element takes 8
    ''' bytes.
    ''' </summary>
    Private Sub WriteDataDoubleArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim adData() As Double

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            adData = CType(oData.GetByIndex(i), Double())
            nLen = CShort(adData.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            System.Runtime.InteropServices.Marshal.Copy(adData, 0, pData, adData.Length)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, adData.Length * LEN_DOUBLE)
            nOffset += adData.Length * LEN_DOUBLE
        Next
    End Sub

    ''' <summary>
    ''' After the id and the Int16 element count, each element is written as a one-byte length plus
    ''' ASCII bytes. SetStringArray has already cut elements to 255 characters, so CByte of the
    ''' length holds.
    ''' </summary>
    Private Sub WriteDataStringArray(ByVal oData As SortedList, ByVal pData As IntPtr, ByRef abyData() As Byte, ByRef nOffset As Integer)

        Dim i, j As Integer
        Dim nCount As Byte
        Dim nLen As Short
        Dim asData() As String

        If oData Is Nothing OrElse oData.Count = 0 Then
            Return
        End If

        abyData(nOffset) = CByte(oData.Count)
        nOffset += LEN_BYTE

        For i = 0 To oData.Count - 1
            nCount = CByte(oData.GetKey(i))
            abyData(nOffset) = nCount
            nOffset += LEN_BYTE
            asData = CType(oData.GetByIndex(i), String())
            nLen = CShort(asData.Length)
            System.Runtime.InteropServices.Marshal.WriteInt16(pData, 0, nLen)
            System.Runtime.InteropServices.Marshal.Copy(pData, abyData, nOffset, 2)
            nOffset += LEN_SHORT
            For j = 0 To asData.Length - 1
                abyData(nOffset) = CByte(asData(j).Length)
                nOffset += LEN_BYTE
                System.Text.Encoding.ASCII.GetBytes(asData(j), 0, asData(j).Length, abyData, nOffset)
                nOffset += asData(j).Length
            Next
        Next
    End Sub
#End Region

#Region "Constructors and data access methods"
    ''' <summary>
    ''' Starts empty: the length equals the header size, so ToBinary returns Nothing until a Set
    ''' method adds data.
    ''' </summary>
    Public Sub New()
        mnLength = LEN_HEADER
    End Sub

    ''' <summary>
    ''' Parses at once; any ArgumentException from malformed input leaves the constructor by that
    ''' exception.
    ''' </summary>
    Public Sub New(ByRef abyData() As Byte, ByVal nStartIndex As Integer)
        mnLength = LEN_HEADER
        FromBinary(abyData, nStartIndex)
    End Sub

    ''' <summary>
    ''' Header byte at offset 4; it is written and read as given and not used in any other way here.
    ''' </summary>
    Public Property Type() As Byte
        Get
            Return mbyType
        End Get
        Set(ByVal Value As Byte)
            mbyType = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 for an empty object, otherwise the full serialized size including the 7-byte
    ''' header. Example: after SetByte(1, 9) on a new object it is 7 + 1 + 2 = 10.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return CInt(IIf(mnLength = LEN_HEADER, 0, mnLength))
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Clears every list, the mask and the length so the object serializes as empty. Type is left
    ''' unchanged.
    ''' </summary>
    Public Sub Reset()
        mnLength = LEN_HEADER
        mnDataTypeMask = 0
        mDataByte = Nothing
        mDataShort = Nothing
        mDataInt = Nothing
        mDataSingle = Nothing
        mDataDouble = Nothing
        mDataDate = Nothing
        mDataString = Nothing
        mDataBitArray = Nothing
        mDataByteArray = Nothing
        mDataByteArrayLong = Nothing
        mDataShortArray = Nothing
        mDataIntArray = Nothing
        mDataSingleArray = Nothing
        mDataDateArray = Nothing
        mDataDoubleArray = Nothing
        mDataStringArray = Nothing
    End Sub

    ''' <summary>
    ''' Works in two phases. The header and fixed-width sections go through the unmanaged block
    ''' pTempOutput and are then copied into abyData in one step. The variable-length sections are
    ''' then written directly into abyData, reusing pTempOutput from offset 0 as scratch. An empty
    ''' object returns Nothing.
    ''' </summary>
    Public Function ToBinary() As Byte()

        Dim pTempOutput As System.IntPtr
        ' Sized from the mnLength tally, not measured, so it holds exactly what the Set methods
        ' counted.
        Dim abyData(mnLength - 1) As Byte
        Dim nOffset As Integer

        nOffset = 0
        If mnLength = LEN_HEADER Then
            'The object is empty
            Return Nothing
        End If

        pTempOutput = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(mnLength)

        'Write the header
        System.Runtime.InteropServices.Marshal.WriteInt32(pTempOutput, nOffset, mnLength)
        nOffset += LEN_INT
        System.Runtime.InteropServices.Marshal.WriteByte(pTempOutput, nOffset, mbyType)
        nOffset += LEN_BYTE
        System.Runtime.InteropServices.Marshal.WriteInt16(pTempOutput, nOffset, mnDataTypeMask)
        nOffset += LEN_SHORT

        'Write in the buffer
        'there are no variable types
        WriteDataByte(mDataByte, pTempOutput, nOffset)
        WriteDataShort(mDataShort, pTempOutput, nOffset)
        WriteDataInt(mDataInt, pTempOutput, nOffset)
        WriteDataSingle(mDataSingle, pTempOutput, nOffset)
        WriteDataDouble(mDataDouble, pTempOutput, nOffset)
        ' Dates are stored as Doubles, so the Double writer handles them.
        WriteDataDouble(mDataDate, pTempOutput, nOffset)

        ' This copy must precede the variable-length writers, because they overwrite the start of
        ' pTempOutput as scratch space.
        System.Runtime.InteropServices.Marshal.Copy(pTempOutput, abyData, 0, nOffset)

        'write directly in the array
        'there are variable types
        WriteDataString(mDataString, abyData, nOffset)
        WriteDataByteArray(mDataByteArray, pTempOutput, abyData, nOffset)
        WriteDataShortArray(mDataShortArray, pTempOutput, abyData, nOffset)
        WriteDataIntArray(mDataIntArray, pTempOutput, abyData, nOffset)
        WriteDataSingleArray(mDataSingleArray, pTempOutput, abyData, nOffset)
        WriteDataDoubleArray(mDataDoubleArray, pTempOutput, abyData, nOffset)
        WriteDataDoubleArray(mDataDateArray, pTempOutput, abyData, nOffset)
        WriteDataStringArray(mDataStringArray, pTempOutput, abyData, nOffset)
        ' Written last, after the string arrays, because FromBinary also reads it last even though
        ' its flag is lower than the array flags.
        WriteDataByteArrayLong(mDataByteArrayLong, pTempOutput, abyData, nOffset)

        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempOutput)

        Return abyData
    End Function

    ''' <summary>
    ''' Copies the serialized block into the caller's buffer at nOffset and returns its length. The
    ''' buffer needs that much room from nOffset, or Array.Copy throws. nOffset is not advanced, so
    ''' the caller adds the returned count. For an empty object nothing is copied and the function
    ''' returns 0, the Integer default.
    ''' </summary>
    Public Function ToBinary(ByRef abyData() As Byte, ByRef nOffset As Integer) As Integer
        Dim abyTemp(-1) As Byte
        abyTemp = ToBinary()
        If Not (abyTemp Is Nothing) Then
            Array.Copy(abyTemp, 0, abyData, nOffset, abyTemp.Length)
            Return abyTemp.Length
        End If
    End Function

    ''' <summary>
    ''' Parses one block that starts at nStartIndex into this object and returns the bytes consumed.
    ''' It returns 0, leaving length and type unchanged, when five or fewer bytes remain or the
    ''' declared length exceeds what remains. Sections whose mask bit is clear leave their lists as
    ''' they were. Truncated sections throw ArgumentException from CheckReadRange.
    ''' </summary>
    Public Function FromBinary(ByRef abyDataIn() As Byte, ByVal nStartIndex As Integer) As Integer

        Dim nOffset As Integer
        Dim abyNewData(-1) As Byte
        Dim nMaxLen As Integer
        Dim nLenOfData As Integer
        Dim pTempInput As System.IntPtr

        nOffset = 0
        ' Bytes from the start index to the end of the input; e.g. a 20-byte array with start 8
        ' gives 12.
        nMaxLen = abyDataIn.Length - nStartIndex
        ' Len of an Integer is 4, so at least 5 bytes must remain past the start for the length
        ' field and anything after it.
        If nMaxLen <= Len(nLenOfData) Then
            Return 0
        End If

        ' At start 0 the caller's array is used as is. Otherwise the tail is copied so that
        ' offsets into abyNewData and pTempInput both count from the object's first byte.
        If nStartIndex = 0 Then
            abyNewData = abyDataIn
        Else
            ReDim abyNewData(nMaxLen - 1)
            Array.Copy(abyDataIn, nStartIndex, abyNewData, 0, nMaxLen)
        End If

        ' The Marshal.Read calls need an unmanaged copy. It is freed in the Finally block, which
        ' also runs on the early Return 0 and on exceptions.
        pTempInput = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(nMaxLen)
        ' Bounds checks cover the bytes from nStartIndex to the end until the declared length
        ' is read, and then that length.
        mnReadLength = nMaxLen
        Try
            System.Runtime.InteropServices.Marshal.Copy(abyNewData, 0, pTempInput, nMaxLen)

            'Retrieve object length
            nLenOfData = System.Runtime.InteropServices.Marshal.ReadInt32(pTempInput, nOffset)
            ' A declared length larger than the bytes available means the block is incomplete; 0
            ' is returned before any field changes.
            If nMaxLen < nLenOfData Then
                Return 0
            End If
            mnLength = nLenOfData
            ' From here on reads are limited to the declared length. A section running past it
            ' throws even if more input bytes follow, such as a next block.
            mnReadLength = nLenOfData
            nOffset += LEN_INT

            'Retrieve object type
            CheckReadRange(nOffset, LEN_BYTE + LEN_SHORT)
            mbyType = System.Runtime.InteropServices.Marshal.ReadByte(pTempInput, nOffset)
            nOffset += LEN_BYTE

            'Retrieve data type mask
            mnDataTypeMask = System.Runtime.InteropServices.Marshal.ReadInt16(pTempInput, nOffset)
            nOffset += LEN_SHORT

            ' And gives a nonzero Short when the flag is set, which converts to True. The sequence
            ' of these tests must match the write order in ToBinary.
            If mnDataTypeMask And enuDataType.enuDataTypeByte Then
                mDataByte = ReadDataByte(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeShort Then
                mDataShort = ReadDataShort(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeInt Then
                mDataInt = ReadDataInt(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeSingle Then
                mDataSingle = ReadDataSingle(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeDouble Then
                mDataDouble = ReadDataDouble(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeDate Then
                ' Date values arrive as Doubles and stay Doubles in mDataDate; GetDate converts
                ' them back.
                mDataDate = ReadDataDouble(pTempInput, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeString Then
                mDataString = ReadDataString(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeByteArray Then
                mDataByteArray = ReadDataByteArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeShortArray Then
                mDataShortArray = ReadDataShortArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeIntArray Then
                mDataIntArray = ReadDataIntArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeSingleArray Then
                mDataSingleArray = ReadDataSingleArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeDoubleArray Then
                mDataDoubleArray = ReadDataDoubleArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeDateArray Then
                mDataDateArray = ReadDataDoubleArray(pTempInput, abyNewData, nOffset)
            End If

            If mnDataTypeMask And enuDataType.enuDataTypeStringArray Then
                mDataStringArray = ReadDataStringArray(pTempInput, abyNewData, nOffset)
            End If

            ' Read last, matching its place in ToBinary.
            If mnDataTypeMask And enuDataType.enuDataTypeByteArrayLong Then
                mDataByteArrayLong = ReadDataByteArrayLong(pTempInput, abyNewData, nOffset)
            End If
        Finally
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTempInput)
        End Try

        ' The offset just past the last section read. For a well-formed block it equals the
        ' declared length, e.g. 13 for a single SetInt entry, so a caller can add it to
        ' nStartIndex to reach the next block.
        Return nOffset

    End Function

    ''' <summary>
    ''' The first entry of a type adds 1 for the section count byte; each entry adds 1 id byte plus
    ''' the value size. Example: two SetByte calls on a new object give 7 + 1 + 2 + 2 = 12. A
    ''' repeated id makes Add throw ArgumentException before the length or mask change.
    ''' </summary>
    Public Sub SetByte(ByVal nId As Byte, ByVal byData As Byte)
        If mDataByte Is Nothing Then
            mDataByte = New SortedList(5)
            mnLength += 1
        End If
        mDataByte.Add(nId, byData)
        mnLength += Len(byData) + 1
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeByte
    End Sub

    ''' <summary>
    ''' Adds 3 per entry: the id byte plus Len of a Short, 2.
    ''' </summary>
    Public Sub SetShort(ByVal nId As Byte, ByVal nData As Short)
        If mDataShort Is Nothing Then
            mDataShort = New SortedList(5)
            mnLength += 1
        End If
        mDataShort.Add(nId, nData)
        mnLength += Len(nData) + 1
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeShort
    End Sub

    ''' <summary>
    ''' Adds 5 per entry: id byte plus 4-byte Integer.
    ''' </summary>
    Public Sub SetInt(ByVal nId As Byte, ByVal nData As Integer)
        If mDataInt Is Nothing Then
            mDataInt = New SortedList(5)
            mnLength += 1
        End If
        mDataInt.Add(nId, nData)
        mnLength += 5
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeInt
    End Sub

    ''' <summary>
    ''' Adds 5 per entry: id byte plus 4-byte Single.
    ''' </summary>
    Public Sub SetSingle(ByVal nId As Byte, ByVal fData As Single)
        If mDataSingle Is Nothing Then
            mDataSingle = New SortedList(5)
            mnLength += 1
        End If
        mDataSingle.Add(nId, fData)
        mnLength += 5
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeSingle
    End Sub

    ''' <summary>
    ''' Adds 9 per entry: id byte plus 8-byte Double.
    ''' </summary>
    Public Sub SetDouble(ByVal nId As Byte, ByVal dData As Double)
        If mDataDouble Is Nothing Then
            mDataDouble = New SortedList(5)
            mnLength += 1
        End If
        mDataDouble.Add(nId, dData)
        mnLength += 9
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeDouble
    End Sub

    ''' <summary>
    ''' Stored as an OLE Automation Double via ToOADate, so the Double writer and reader carry it; 9
    ''' bytes per entry.
    ''' </summary>
    Public Sub SetDate(ByVal nId As Byte, ByVal dData As Date)
        If mDataDate Is Nothing Then
            mDataDate = New SortedList(5)
            mnLength += 1
        End If
        mDataDate.Add(nId, dData.ToOADate)
        mnLength += 9
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeDate
    End Sub

    ''' <summary>
    ''' Strings longer than 65535 characters are cut so the length fits the two-byte field. The
    ''' count is text length + 1 id byte + 2 length bytes.
    ''' </summary>
    Public Sub SetString(ByVal nId As Byte, ByVal sData As String)
        If mDataString Is Nothing Then
            mDataString = New SortedList(1)
            mnLength += 1
        End If
        If sData.Length > MAX_STRING_LEN Then
            sData = sData.Substring(0, MAX_STRING_LEN)
        End If
        mDataString.Add(nId, sData)
        mnLength += sData.Length + LEN_BYTE + LEN_SHORT
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeString
    End Sub

    ''' <summary>
    ''' The caller's array object is stored, so element changes made later by the caller appear in
    ''' ToBinary output. Adds length + 2 for the Int16 length + 1 for the id.
    ''' </summary>
    Public Sub SetByteArray(ByVal nId As Byte, ByRef abyData() As Byte)
        If mDataByteArray Is Nothing Then
            mDataByteArray = New SortedList(1)
            mnLength += 1
        End If
        mDataByteArray.Add(nId, abyData)
        mnLength += abyData.Length * LEN_BYTE + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeByteArray
    End Sub

    ''' <summary>
    ''' Like SetByteArray but the length field is 4 bytes, so each entry costs length + 5.
    ''' </summary>
    Public Sub SetByteArrayLong(ByVal nId As Byte, ByRef abyData() As Byte)
        If mDataByteArrayLong Is Nothing Then
            mDataByteArrayLong = New SortedList(1)
            mnLength += 1
        End If
        mDataByteArrayLong.Add(nId, abyData)
        mnLength += abyData.Length * LEN_BYTE + LEN_INT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeByteArrayLong
    End Sub

    ''' <summary>
    ''' Each entry costs 2 bytes per element + 2 for the count + 1 for the id.
    ''' </summary>
    Public Sub SetShortArray(ByVal nId As Byte, ByRef anData() As Short)
        If mDataShortArray Is Nothing Then
            mDataShortArray = New SortedList(1)
            mnLength += 1
        End If
        mDataShortArray.Add(nId, anData)
        mnLength += anData.Length * LEN_SHORT + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeShortArray
    End Sub

    ''' <summary>
    ''' Each entry costs 4 bytes per element + 3.
    ''' </summary>
    Public Sub SetIntArray(ByVal nId As Byte, ByRef anData() As Integer)
        If mDataIntArray Is Nothing Then
            mDataIntArray = New SortedList(1)
            mnLength += 1
        End If
        mDataIntArray.Add(nId, anData)
        mnLength += anData.Length * LEN_INT + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeIntArray
    End Sub

    ''' <summary>
    ''' Each entry costs 4 bytes per element + 3.
    ''' </summary>
    Public Sub SetSingleArray(ByVal nId As Byte, ByRef afData() As Single)
        If mDataSingleArray Is Nothing Then
            mDataSingleArray = New SortedList(6)
            mnLength += 1
        End If
        mDataSingleArray.Add(nId, afData)
        mnLength += afData.Length * LEN_SINGLE + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeSingleArray
    End Sub

    ''' <summary>
    ''' Each entry costs 8 bytes per element + 3.
    ''' </summary>
    Public Sub SetDoubleArray(ByVal nId As Byte, ByRef adData() As Double)
        If mDataDoubleArray Is Nothing Then
            mDataDoubleArray = New SortedList(1)
            mnLength += 1
        End If
        mDataDoubleArray.Add(nId, adData)
        mnLength += adData.Length * LEN_DOUBLE + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeDoubleArray
    End Sub

    ''' <summary>
    ''' Each Date becomes an OLE Automation Double in a new array, so later changes to the caller's
    ''' Date array do not reach the stored values. The cost matches SetDoubleArray.
    ''' </summary>
    Public Sub SetDateArray(ByVal nId As Byte, ByRef adData() As Date)
        Dim i As Integer
        Dim adData2(adData.Length - 1) As Double
        If mDataDateArray Is Nothing Then
            mDataDateArray = New SortedList(1)
            mnLength += 1
        End If
        For i = 0 To adData.Length - 1
            adData2(i) = adData(i).ToOADate
        Next
        mDataDateArray.Add(nId, adData2)
        mnLength += adData.Length * LEN_DOUBLE + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeDateArray
    End Sub

    ''' <summary>
    ''' Elements longer than 255 characters are cut in the caller's own array, which is then stored.
    ''' The cost is each element's length, plus one length byte per element, plus 2 for the count
    ''' and 1 for the id. Example: {"ab", "cde"} costs 2 + 3 + 2 + 2 + 1 = 10.
    ''' </summary>
    Public Sub SetStringArray(ByVal nId As Byte, ByRef asData() As String)
        Dim i As Integer
        If mDataStringArray Is Nothing Then
            mDataStringArray = New SortedList(1)
            mnLength += 1
        End If
        For i = 0 To asData.Length - 1
            If asData(i).Length > MAX_STRING_LEN_ARR Then
                asData(i) = asData(i).Substring(0, MAX_STRING_LEN_ARR)
            End If
            mnLength += CShort(asData(i).Length)
        Next
        mDataStringArray.Add(nId, asData)
        mnLength += asData.Length * LEN_BYTE + LEN_SHORT + LEN_BYTE
        mnDataTypeMask = mnDataTypeMask Or enuDataType.enuDataTypeStringArray
    End Sub

    ''' <summary>
    ''' Reads the list directly, so it throws NullReferenceException when no Byte value was ever set
    ''' or parsed. A missing id in an existing list yields Nothing, which CByte turns into 0. The
    ''' other scalar getters behave the same way.
    ''' </summary>
    Public Function GetByte(ByVal nId As Byte) As Byte
        Return CByte(mDataByte.Item(nId))
    End Function

    Public Function GetShort(ByVal nId As Byte) As Short
        Return CShort(mDataShort.Item(nId))
    End Function

    Public Function GetInt(ByVal nId As Byte) As Integer
        Return CInt(mDataInt.Item(nId))
    End Function

    Public Function GetSingle(ByVal nId As Byte) As Single
        Return CSng(mDataSingle.Item(nId))
    End Function

    Public Function GetDouble(ByVal nId As Byte) As Double
        Return CDbl(mDataDouble.Item(nId))
    End Function

    ''' <summary>
    ''' Checks for a Date id without touching a Nothing list; only some types have such a check, and
    ''' the Get methods have none.
    ''' </summary>
    Public Function FindDate(ByVal nId As Byte) As Boolean
        If mDataDate Is Nothing Then
            Return False
        End If
        Return mDataDate.Contains(nId)
    End Function

    Public Function ContainsStringArray(ByVal nId As Byte) As Boolean
        If mDataStringArray Is Nothing Then
            Return False
        End If
        Return mDataStringArray.Contains(nId)
    End Function

    Public Function ContainsDoubleArray(ByVal nId As Byte) As Boolean
        If mDataDoubleArray Is Nothing Then
            Return False
        End If
        Return mDataDoubleArray.Contains(nId)
    End Function

    Public Function ContainsSingleArray(ByVal nId As Byte) As Boolean
        If mDataSingleArray Is Nothing Then
            Return False
        End If
        Return mDataSingleArray.Contains(nId)
    End Function

    Public Function ContainsInteger(ByVal nId As Byte) As Boolean
        If mDataInt Is Nothing Then
            Return False
        End If
        Return mDataInt.Contains(nId)
    End Function

    Public Function ContainsSingle(ByVal nId As Byte) As Boolean
        If mDataSingle Is Nothing Then
            Return False
        End If
        Return mDataSingle.Contains(nId)
    End Function

    ''' <summary>
    ''' Converts the stored OLE Automation Double back to a Date.
    ''' </summary>
    Public Function GetDate(ByVal nId As Byte) As Date
        Return Date.FromOADate(CDbl(mDataDate.Item(nId)))
    End Function

    ''' <summary>
    ''' A missing id yields Nothing from the list, and CStr passes it on as Nothing.
    ''' </summary>
    Public Function GetString(ByVal nId As Byte) As String
        Return CStr(mDataString.Item(nId))
    End Function

    Public Function GetBitArray(ByVal nId As Byte) As Boolean()
        Dim ba As BitArray
        Dim bool(-1) As Boolean

        ba = CType(mDataBitArray.Item(nId), BitArray)
        ReDim bool(ba.Length - 1)
        ba.CopyTo(bool, 0)

        Return bool
    End Function

    ''' <summary>
    ''' Returns the stored array itself, which may be the caller's own array from SetByteArray or
    ''' one FromBinary built; changes made to it change this object's data.
    ''' </summary>
    Public Function GetByteArray(ByVal nId As Byte) As Byte()
        Return CType(mDataByteArray.Item(nId), Byte())
    End Function

    Public Function GetByteArrayLong(ByVal nId As Byte) As Byte()
        Return CType(mDataByteArrayLong.Item(nId), Byte())
    End Function

    Public Function GetShortArray(ByVal nId As Byte) As Short()
        Return CType(mDataShortArray.Item(nId), Short())
    End Function

    Public Function GetIntArray(ByVal nId As Byte) As Integer()
        Return CType(mDataIntArray.Item(nId), Integer())
    End Function

    Public Function GetSingleArray(ByVal nId As Byte) As Single()
        Return CType(mDataSingleArray.Item(nId), Single())
    End Function

    Public Function GetDoubleArray(ByVal nId As Byte) As Double()
        Return CType(mDataDoubleArray.Item(nId), Double())
    End Function

    ''' <summary>
    ''' Builds a new Date array on each call from the stored Doubles, so changes to the result do
    ''' not affect this object.
    ''' </summary>
    Public Function GetDateArray(ByVal nId As Byte) As Date()
        Dim i As Integer
        Dim adData() As Double
        Dim adResult(-1) As Date

        adData = CType(mDataDateArray.Item(nId), Double())
        ReDim adResult(adData.Length - 1)
        For i = 0 To adResult.Length - 1
            adResult(i) = Date.FromOADate(adData(i))
        Next

        Return adResult
    End Function

    ''' <summary>
    ''' Returns the stored array itself; after SetStringArray that is the caller's array with any
    ''' long elements already cut to 255 characters.
    ''' </summary>
    Public Function GetStringArray(ByVal nId As Byte) As String()
        Return CType(mDataStringArray.Item(nId), String())
    End Function
End Class
