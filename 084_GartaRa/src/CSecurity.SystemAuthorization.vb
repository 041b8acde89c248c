Option Strict Off
Option Explicit On

Partial Public Class CSecurity

    ''' <summary>
    ''' Asks the platform about one licence ID through AuthorizeSystem and keeps the answer at that
    ''' index of mabSystemAuthorized, which grows to take the ID and keeps earlier answers.
    ''' </summary>
    Private Sub InitializeSystem(ByVal nLibraryID As Integer)
        Dim abKey() As Byte = NewKey()
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        If nLibraryID >= mabSystemAuthorized.Length Then
            ReDim Preserve mabSystemAuthorized(nLibraryID)
        End If
        RaiseEvent AuthorizeSystem(abKey, nLibraryID, oSD)
        mabSystemAuthorized(nLibraryID) = oSD.Authorized
    End Sub

    ''' <summary>
    ''' Each NSP module is asked through its own event, with a fresh key, into its own flag.
    ''' </summary>
    Private Sub InitializeNSP31()
        Dim abKey() As Byte = NewKey()
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP31(abKey, oSD)
        mbAuthorizedNSP31 = oSD.Authorized
    End Sub

    Private Sub InitializeNSP33()
        Dim abKey() As Byte = NewKey()
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP33(abKey, oSD)
        mbAuthorizedNSP33 = oSD.Authorized
    End Sub

    Private Sub InitializeNSP35()
        Dim abKey() As Byte = NewKey()
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP35(abKey, oSD)
        mbAuthorizedNSP35 = oSD.Authorized
    End Sub

    Private Sub InitializeNSP41()
        Dim abKey() As Byte = NewKey()
        Dim oSD As New PelviLix.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP41(abKey, oSD)
        mbAuthorizedNSP41 = oSD.Authorized
    End Sub

    ''' <summary>
    ''' 128 random bytes, so each question carries a key of its own.
    ''' </summary>
    Private Shared Function NewKey() As Byte()
        Dim abKey(127) As Byte, i As Integer
        For i = 0 To abKey.Length - 1
            abKey(i) = CByte(Rnd() * 255)
        Next i
        Return abKey
    End Function

    Friend Function AuthorizedProfitView() As Boolean
        AuthorizedProfitView = mbAuthorizedProfitView
    End Function

    ''' <summary>
    ''' Read from the licence file on every access: entry "1" of section KEYS_LNG, 0 where it is
    ''' missing or not a number.
    ''' </summary>
    Friend ReadOnly Property CustomerNumber() As Integer
        Get
            Dim sKeys_lng As String = PelviLix.CIni.LoadStringFromIni(msPath, "KEYS_LNG", "1", "0")
            If IsNumeric(sKeys_lng) Then
                CustomerNumber = CInt(sKeys_lng)
            Else
                CustomerNumber = 0
            End If
        End Get
    End Property

End Class
