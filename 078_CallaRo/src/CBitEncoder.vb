Option Strict Off
Option Explicit On

''' <summary>
''' Packs a pattern's state into the bytes of its result (TypePatternResult.anBlobData) and reads
''' it back: in no folder, written for this project from its callers. Values are written as fields
''' of a given number of bits (low bit first) or as 32-bit Singles, and read back in the same
''' order and widths. A value that does not fit its field, or a read past the end, sets HasError.
''' </summary>
Public Class CBitEncoder

    Private mabyData() As Byte
    Private mnBit As Integer
    Private mbHasError As Boolean

    ''' <summary>Starts a new blob of nBytes bytes, which grows as the fields need.</summary>
    Public Sub OpenBitEncoder(ByVal nBytes As Integer)
        ReDim mabyData(Math.Max(nBytes, 1) - 1)
        mnBit = 0
        mbHasError = False
    End Sub

    Public Sub Encode(ByVal nBits As Integer, ByVal nValue As Integer)
        If nValue < 0 OrElse (nBits < 31 AndAlso nValue >= (1 << nBits)) Then mbHasError = True
        For n As Integer = 0 To nBits - 1
            If mnBit \ 8 > mabyData.Length - 1 Then ReDim Preserve mabyData(mabyData.Length * 2 - 1)
            If (nValue >> n And 1) = 1 Then mabyData(mnBit \ 8) = mabyData(mnBit \ 8) Or CByte(1 << (mnBit Mod 8))
            mnBit += 1
        Next
    End Sub

    Public Sub Encode(ByVal nBits As Integer, ByVal bValue As Boolean)
        Encode(nBits, If(bValue, 1, 0))
    End Sub

    Public Sub Encode(ByVal fValue As Single)
        For Each byValue As Byte In BitConverter.GetBytes(fValue)
            Encode(8, CInt(byValue))
        Next
    End Sub

    ''' <summary>The bytes written, as many as the fields take.</summary>
    Public Function CloseBitEncoder() As Byte()
        ReDim Preserve mabyData((mnBit + 7) \ 8 - 1)
        Return mabyData
    End Function

    Public Sub OpenBitDecoder(ByVal abyData() As Byte)
        mabyData = If(abyData, New Byte() {})
        mnBit = 0
        mbHasError = False
    End Sub

    ''' <summary>The next field of nBits bits, as an Integer or a Boolean (oType).</summary>
    Public Function Decode(ByVal nBits As Integer, ByVal oType As Type) As Object
        Dim nValue As Integer = 0
        For n As Integer = 0 To nBits - 1
            If mnBit \ 8 > mabyData.Length - 1 Then
                mbHasError = True
            ElseIf (mabyData(mnBit \ 8) >> (mnBit Mod 8) And 1) = 1 Then
                nValue = nValue Or (1 << n)
            End If
            mnBit += 1
        Next
        If oType Is GetType(Boolean) Then Return nValue <> 0
        Return nValue
    End Function

    ''' <summary>The next Single (oType is GetType(Single)).</summary>
    Public Function Decode(ByVal oType As Type) As Object
        Dim abyValue(3) As Byte
        For n As Integer = 0 To 3
            abyValue(n) = CByte(Decode(8, GetType(Integer)))
        Next
        Return BitConverter.ToSingle(abyValue, 0)
    End Function

    Public Sub CloseBitDecoder()
        mabyData = Nothing
    End Sub

    Public ReadOnly Property HasError() As Boolean
        Get
            Return mbHasError
        End Get
    End Property

End Class
