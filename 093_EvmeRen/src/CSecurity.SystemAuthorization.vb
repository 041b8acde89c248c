Option Strict Off
Option Explicit On

' The members of CSecurity that Initialize calls and that are in no file of the part, written for
' this project from Initialize's calls, as 084's CSecurity has them. Nothing answers the licence
' events here (the licence service is not rebuilt), so every answer stays No.
Partial Public Class CSecurity

    ''' <summary>
    ''' Asks the platform about one numbered system through AuthorizeSystem, with a challenge of
    ''' its own, and keeps the answer at that index of mabSystemAuthorized, which grows to take it.
    ''' </summary>
    Private Sub InitializeSystem(ByVal nSystemID As Integer)
        Dim abyCheckSum() As Byte = NewCheckSum()
        Dim oSecurityDescriptor As New PelviLix.CSecurityDescriptor(abyCheckSum)

        If nSystemID >= mabSystemAuthorized.Length Then ReDim Preserve mabSystemAuthorized(nSystemID)
        RaiseEvent AuthorizeSystem(abyCheckSum, nSystemID, oSecurityDescriptor)
        mabSystemAuthorized(nSystemID) = oSecurityDescriptor.Authorized
    End Sub

    Private Sub InitializeNSP31()
        Dim abyCheckSum() As Byte = NewCheckSum()
        Dim oSecurityDescriptor As New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeNSP31(abyCheckSum, oSecurityDescriptor)
        mbAuthorizedNSP31 = oSecurityDescriptor.Authorized
    End Sub

    Private Sub InitializeNSP33()
        Dim abyCheckSum() As Byte = NewCheckSum()
        Dim oSecurityDescriptor As New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeNSP33(abyCheckSum, oSecurityDescriptor)
        mbAuthorizedNSP33 = oSecurityDescriptor.Authorized
    End Sub

    Private Sub InitializeNSP35()
        Dim abyCheckSum() As Byte = NewCheckSum()
        Dim oSecurityDescriptor As New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeNSP35(abyCheckSum, oSecurityDescriptor)
        mbAuthorizedNSP35 = oSecurityDescriptor.Authorized
    End Sub

    Private Sub InitializeNSP41()
        Dim abyCheckSum() As Byte = NewCheckSum()
        Dim oSecurityDescriptor As New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeNSP41(abyCheckSum, oSecurityDescriptor)
        mbAuthorizedNSP41 = oSecurityDescriptor.Authorized
    End Sub

    ''' <summary>A 128 byte random challenge, as Initialize makes them</summary>
    Private Shared Function NewCheckSum() As Byte()
        Dim abyCheckSum(127) As Byte
        Call New System.Security.Cryptography.RNGCryptoServiceProvider().GetBytes(abyCheckSum)
        Return abyCheckSum
    End Function

End Class
