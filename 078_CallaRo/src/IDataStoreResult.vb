' Declares a stored result identified by symbol, country, exchange, symbol type, periodicity,
' compression and Id. It is written with ToBinary and read back with FromBinary, which must mirror
' the write order. Compression here is Integer, not the Short used elsewhere.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("8F373CE0-5721-4CC4-880C-D2FEB8534F3B")> _
Public Interface IDataStoreResult
  Readonly Property Symbol() As String
  Readonly Property Country() As String
  Readonly Property Exchange() As String
  Readonly Property SymbolType() As enuSymbolType
  Readonly Property Periodicity() As enuPeriodicity
  Readonly Property Compression() As Integer
  Readonly Property Id() As String
  Sub ToBinary(ByVal oWriter As BinaryWriter)
  Sub FromBinary(ByVal oBin As BinaryReader)
End Interface
