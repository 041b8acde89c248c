Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' A symbol an order trades on instead of the series' own symbol (an option leg, a pair leg), with
''' its underlyer and the price factor, margin and exchange rate that value it.
''' </summary>
Public Class CSymbolX
    Public sSymbol As String
    Public sUnderlyer As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public dblPriceFactor As Double
    Public dblMargin As Double
    Public fExchangeRate As Single
    Public nCurrencyIndicator As enuGlobalCurrencyIndicator

    Public Sub Initialize(ByVal sSymbol As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String,
                          ByVal nSymbolType As enuSymbolType, ByVal dblPriceFactor As Double, ByVal dblMargin As Double,
                          ByVal fExchangeRate As Single, ByVal nCurrencyIndicator As enuGlobalCurrencyIndicator)
        Me.sSymbol = sSymbol
        Me.sUnderlyer = sUnderlyer
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nSymbolType = nSymbolType
        Me.dblPriceFactor = dblPriceFactor
        Me.dblMargin = dblMargin
        Me.fExchangeRate = fExchangeRate
        Me.nCurrencyIndicator = nCurrencyIndicator
    End Sub

    ''' <summary>
    ''' All fields are values or strings, so a member-wise copy is independent of this one.
    ''' </summary>
    Public Function Clone() As CSymbolX
        Return DirectCast(MemberwiseClone(), CSymbolX)
    End Function

    ''' <summary>
    ''' Writes a presence flag and, when oSymbolX is set, its fields. ReadBinary reads the same
    ''' layout back.
    ''' </summary>
    Friend Shared Sub WriteBinary(ByVal oBin As BinaryWriter, ByVal oSymbolX As CSymbolX)
        oBin.Write(oSymbolX IsNot Nothing)
        If oSymbolX Is Nothing Then Exit Sub
        With oSymbolX
            oBin.Write(If(.sSymbol, String.Empty))
            oBin.Write(If(.sUnderlyer, String.Empty))
            oBin.Write(If(.sCountry, String.Empty))
            oBin.Write(If(.sExchange, String.Empty))
            oBin.Write(CInt(.nSymbolType))
            oBin.Write(.dblPriceFactor)
            oBin.Write(.dblMargin)
            oBin.Write(.fExchangeRate)
            oBin.Write(CInt(.nCurrencyIndicator))
        End With
    End Sub

    Friend Shared Function ReadBinary(ByVal oBin As BinaryReader) As CSymbolX
        If Not oBin.ReadBoolean Then Return Nothing
        Dim oSymbolX As New CSymbolX
        With oSymbolX
            .sSymbol = oBin.ReadString
            .sUnderlyer = oBin.ReadString
            .sCountry = oBin.ReadString
            .sExchange = oBin.ReadString
            .nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
            .dblPriceFactor = oBin.ReadDouble
            .dblMargin = oBin.ReadDouble
            .fExchangeRate = oBin.ReadSingle
            .nCurrencyIndicator = CType(oBin.ReadInt32, enuGlobalCurrencyIndicator)
        End With
        Return oSymbolX
    End Function
End Class
