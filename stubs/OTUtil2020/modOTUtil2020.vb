Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' Stand-in for the missing native Dlls\OTUtil2020.dll, written for this project: a symbol's bars
''' as one blob for a database field and back (086's CLSDalriza keeps them so). Its callers pass
''' VARIANTs (ByRef Object), which Mono does not marshal to native code, so it is managed code that
''' the caller's project imports in place of the two Declares. The blob: the number of bars (Int32),
''' then each bar as its date (Double, OLE automation date) and open, high, low, close, volume and
''' open interest (Single).
''' </summary>
Public Module modOTUtil2020

    ''' <summary>The bars in the blob as new arrays; their number (0 for no blob)</summary>
    Public Function ConvertBlobToArray(ByRef vatBlob As Object, ByRef adDate As Object, ByRef afOpen As Object, ByRef afHigh As Object, ByRef afLow As Object, ByRef afClose As Object, ByRef afVolume As Object, ByRef afOpenInt As Object) As Integer
        Dim abBlob() As Byte = TryCast(vatBlob, Byte())
        If abBlob Is Nothing OrElse abBlob.Length < 4 Then Return 0
        Using oReader As New BinaryReader(New MemoryStream(abBlob))
            Dim nNumRec As Integer = oReader.ReadInt32()
            Dim ad(nNumRec - 1) As Date, afO(nNumRec - 1) As Single, afH(nNumRec - 1) As Single, afL(nNumRec - 1) As Single
            Dim afC(nNumRec - 1) As Single, afV(nNumRec - 1) As Single, afOI(nNumRec - 1) As Single
            For n As Integer = 0 To nNumRec - 1
                ad(n) = Date.FromOADate(oReader.ReadDouble())
                afO(n) = oReader.ReadSingle() : afH(n) = oReader.ReadSingle() : afL(n) = oReader.ReadSingle()
                afC(n) = oReader.ReadSingle() : afV(n) = oReader.ReadSingle() : afOI(n) = oReader.ReadSingle()
            Next
            adDate = ad : afOpen = afO : afHigh = afH : afLow = afL : afClose = afC : afVolume = afV : afOpenInt = afOI
            Return nNumRec
        End Using
    End Function

    ''' <summary>The first lNumRec bars of the arrays as a new blob; their number</summary>
    Public Function ConvertArrayToBlob(ByRef vatBlob As Object, ByVal lNumRec As Integer, ByRef adDate As Object, ByRef afOpen As Object, ByRef afHigh As Object, ByRef afLow As Object, ByRef afClose As Object, ByRef afVolume As Object, ByRef afOpenInt As Object) As Integer
        Dim ad() As Date = CType(adDate, Date())
        Dim aafValue()() As Single = {CType(afOpen, Single()), CType(afHigh, Single()), CType(afLow, Single()), CType(afClose, Single()), CType(afVolume, Single()), CType(afOpenInt, Single())}
        Using oStream As New MemoryStream, oWriter As New BinaryWriter(oStream)
            oWriter.Write(lNumRec)
            For n As Integer = 0 To lNumRec - 1
                oWriter.Write(ad(n).ToOADate())
                For Each af() As Single In aafValue
                    oWriter.Write(af(n))
                Next
            Next
            oWriter.Flush()
            vatBlob = oStream.ToArray()
        End Using
        Return lNumRec
    End Function

End Module
