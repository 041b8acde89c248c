' Holds one strategy's statistics as a flat record: signal values, a bt-prefixed and an
' ft-prefixed group of parallel result fields, date ranges and ranking data. The two methods
' persist only the bt group plus BarsPerYear and DSSRank. They use 14 four-byte values, 56 bytes
' in all, in a fixed order, so the writer and the reader must list the same fields in the same
' order.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.IO
<Runtime.InteropServices.GuidAttribute("FB118879-8481-4A52-8A39-F8FBABDEDE67")> _
Public Structure TSTATS

    Public sig As Integer
    Public sigOP As Integer
    Public sigUnMasked As Integer
    Public adv As Short
    ''' <summary>
    ''' Marshalled as a COM BSTR when the structure crosses interop.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sStrategy As String
    Public fATR As Single
    Public nAdvCutoff As Short
    Public StatsRec As Integer
    Public dBTBeginDate As Date
    Public dBTEndDate As Date
    Public BTBegin As Integer
    Public BTLength As Integer
    Public FTBegin As Integer
    Public FTLength As Integer

    Public bthr As Integer
    Public btsr As Single
    Public btapr As Single
    Public btnp As Single
    Public fBTAvgPerTrade As Single
    Public btnl As Integer
    Public btns As Integer
    Public btnt As Integer
    Public btpl As Integer
    Public btps As Integer
    Public btpt As Integer
    Public btzs As Single
    Public bttdays As Integer

    Public fthr As Integer
    Public ftsr As Single
    Public ftapr As Single
    Public ftnp As Single
    Public fFTAvgPerTrade As Single
    Public ftnl As Integer
    Public ftns As Integer
    Public ftnt As Integer
    Public ftpl As Integer
    Public ftps As Integer
    Public ftpt As Integer
    Public ftzs As Single
    Public fttdays As Integer


    Public DaysInSig As Integer

    Public SigType As Short

    Public BarsPerYear As Integer

    Public lGSig As Integer
    Public fGSigCount As Single

    Public Fulcrum As Short

    Public DSSRank As Integer
    Public dSignalDate As Date
    Public bMechanical As Boolean
    ''' <summary>
    ''' Each Integer and Single is written as four little-endian bytes. Of the bt fields, only btzs
    ''' is left out of the record.
    ''' </summary>
    Public Sub ToBinaryBTOnly(ByVal oBin As BinaryWriter)
        oBin.Write(bthr)
        oBin.Write(btsr)
        oBin.Write(btapr)
        oBin.Write(btnp)
        oBin.Write(fBTAvgPerTrade)
        oBin.Write(btnl)
        oBin.Write(btns)
        oBin.Write(btnt)
        oBin.Write(btpl)
        oBin.Write(btps)
        oBin.Write(btpt)
        oBin.Write(bttdays)
        oBin.Write(BarsPerYear)
        oBin.Write(DSSRank)

    End Sub

    ''' <summary>
    ''' Reads the same 14 values in the same order. Fields outside the record keep whatever they
    ''' held, and a stream that ends early makes BinaryReader throw EndOfStreamException.
    ''' </summary>
    Public Sub FromBinaryBTOnly(ByVal oBin As BinaryReader)
        bthr = oBin.ReadInt32
        btsr = oBin.ReadSingle
        btapr = oBin.ReadSingle
        btnp = oBin.ReadSingle
        fBTAvgPerTrade = oBin.ReadSingle
        btnl = oBin.ReadInt32
        btns = oBin.ReadInt32
        btnt = oBin.ReadInt32
        btpl = oBin.ReadInt32
        btps = oBin.ReadInt32
        btpt = oBin.ReadInt32
        bttdays = oBin.ReadInt32
        BarsPerYear = oBin.ReadInt32
        DSSRank = oBin.ReadInt32
    End Sub

End Structure
