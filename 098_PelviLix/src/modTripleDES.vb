Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' The decryption of the program's triple-DES data, moved down here from 082's modCommGlobal (beside
''' its EncryptTripleDES) for 100's blocks, which check a strategy's security entry with it.
''' </summary>
Public Module modTripleDES

    Private Const FENVELIO_3DESKEY As String = "<3DES-KEY-24-CHARACTERS>"
    Private Const FENVELIO_IV As String = "<IV-8CH>"

    Public Function DecryptTripleDES(ByVal anData() As Byte) As String
        Dim oTripleDES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim sInput As New System.Text.StringBuilder
        Dim ms As MemoryStream

        Dim byteHash() As Byte
        Dim byteKey() As Byte
        Dim byteIV() As Byte

        byteHash = ASCIIEncoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
        byteIV = ASCIIEncoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)

        ReDim byteKey(anData.Length - 1)


        ms = New MemoryStream(anData)
        oTripleDES.Key = byteHash
        Dim c As New CryptoStream(ms, oTripleDES.CreateDecryptor(byteHash, byteIV), CryptoStreamMode.Read)
        c.Read(byteKey, 0, byteKey.Length)

        Dim sRes As String = UnicodeEncoding.Unicode.GetString(byteKey)
        Dim nInd As Integer = InStr(sRes, Chr(0))
        If nInd > 0 Then
            sRes = Left(sRes, nInd - 1)
        End If

        Return sRes
    End Function

End Module
