' Helpers that round-trip text through Base64 as either ASCII or UTF-8 bytes. Each decoder turns
' the Base64 string into bytes first, then reads them with the matching encoding; each encoder
' does the reverse.
Imports System.IO.Path
Imports System.Reflection
Imports CallaRo
Imports PelviLix
Imports Microsoft.Win32
Imports System.Net.NetworkInformation
Imports System.Text

Module modTextUtils

   Public Function ConvertBase64StringToASCII(ByVal sBase64String As String) As String
      Dim atBytes() As Byte
      atBytes = Convert.FromBase64String(sBase64String)
      ' ASCII decoding turns any byte above 127 into "?", so UTF-8 text decoded here loses those
      ' characters.
      Return Text.Encoding.ASCII.GetString(atBytes)
   End Function

   Public Function ConvertASCIIStringToBase64(ByVal sASCIIString As String) As String
      ' ASCII encoding replaces characters outside 0 to 127 with "?" before Base64 is applied.
      Return Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(sASCIIString))
   End Function

   Public Function ConvertBase64StringToUTF8(ByVal sBase64String As String) As String
      Dim atBytes() As Byte
      atBytes = Convert.FromBase64String(sBase64String)
      Return Text.Encoding.UTF8.GetString(atBytes)
   End Function

   Public Function ConvertUTF8StringToBase64(ByVal sUTF8String As String) As String
      Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(sUTF8String))
   End Function

End Module
