''' <summary>
''' Keeps a copy of a key byte array and an authorization flag that SetAuthorization may set once a
''' string key passes ValidKey. ValidKey starts a total at 13, adds each byte not divisible by 5
''' modulo 1000000, and requires the total's decimal digits at key positions 13, 26, 39 and so on.
''' </summary>
<ComClass("66C48562-ABC0-4502-BDEC-35516ADE04FF", "1260ED48-C65E-4B65-8155-8BF704E5D6C1")> _
Public Class CSecurityDescriptor

    Private ReadOnly mabKey() As Byte
    Private mbAuthorized As Boolean

    Public Sub New(ByVal abKey() As Byte)
        mabKey = New Byte(abKey.Length - 1) {}
        Array.Copy(abKey, mabKey, abKey.Length)
    End Sub

    Public Function Authorized() As Boolean

        Authorized = mbAuthorized

    End Function

    Public Sub SetAuthorization(ByVal sKey As String, ByVal bAuthorized As Boolean)
        ' A Static local is per instance; it is set on the first call and never cleared, so later
        ' calls return at once.
        Static bSettingAuth As Boolean

        'This is to prevent that a function calls the SetAuthorization-method
        'from another thread (almost impossible, but indeed possible)
        If bSettingAuth = True Then Exit Sub
        bSettingAuth = True

        If bAuthorized = False Then
            If ValidKey(sKey) Then
                mbAuthorized = True
            End If
        End If

    End Sub

    Private Function ValidKey(ByVal sKey As String) As Boolean
        Dim nTotal As Integer, nIndex As Integer
        Dim sTotal As String

        nTotal = 13
        For nIndex = 0 To mabKey.Length - 1
            ' For bytes {10, 7, 3}, 10 is skipped and the total is 13+7+3 = 23.
            If ((mabKey(nIndex) Mod 5) > 0) Then nTotal = (nTotal + mabKey(nIndex)) Mod 1000000
        Next

        sTotal = nTotal.ToString()

        ' With "23", the key must exceed 26 characters, and positions 13 and 26 must hold 2 and 3.
        If (Len(sTotal) * 13) >= Len(sKey) Then Exit Function

        For nIndex = 0 To sTotal.Length - 1
            If sTotal.Chars(nIndex) <> sKey.Chars(13 * (nIndex + 1)) Then
                Exit Function
            End If
        Next

        ValidKey = True

    End Function

End Class
