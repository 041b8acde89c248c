Option Strict Off
Option Explicit On

Imports PelviLix

''' <summary>
''' The pattern engine's licence check, built as 082's, 084's and 093's CSecurity: each product
''' (pattern recognition, CPRM3, CPRM4, CPRM5, a plottable library by its ID) is asked through its
''' own Authorize event with a fresh random key, and the answer that the host's handler leaves in
''' the descriptor is kept. Library 0 (the built-in plottables) is always allowed. The class was in
''' no folder (goSecurity was never assigned; 076 creates JalmeRo.CSecurity) and is written for this
''' project from its callers. The licence service is not rebuilt: nothing answers these events, so
''' every Authorized* answers No. The Authorize*EventHandler delegates are 084's.
''' </summary>
<ComClass(CSecurityClassID, CSecurityInterfaceId, CSecurityEventID)>
Public Class CSecurity

    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    Public Event AuthorizeCPRM3 As AuthorizeCPRM3EventHandler
    Public Event AuthorizeCPRM4 As AuthorizeCPRM4EventHandler
    Public Event AuthorizeCPRM5 As AuthorizeCPRM5EventHandler
    Public Event AuthorizeSystem As AuthorizeSystemEventHandler

    Private mbAuthorizedPatterns As Boolean
    Private mbAuthorizedCPRM3 As Boolean
    Private mbAuthorizedCPRM4 As Boolean
    Private mbAuthorizedCPRM5 As Boolean
    Private mabSystemAuthorized() As Boolean = {True}

    ''' <summary>
    ''' The newest instance is the one the engine asks (modMain.goSecurity).
    ''' </summary>
    Public Sub New()
        goSecurity = Me
        Randomize()
    End Sub

    ''' <summary>
    ''' Asks for each product again; library answers asked earlier are dropped.
    ''' </summary>
    Friend Sub Initialize()
        Dim abKey() As Byte
        Dim oSD As CSecurityDescriptor

        ReDim mabSystemAuthorized(0)
        mabSystemAuthorized(0) = True

        abKey = NewKey()
        oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizePatternRecognition(abKey, oSD)
        mbAuthorizedPatterns = oSD.Authorized
        abKey = NewKey()
        oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeCPRM3(abKey, oSD)
        mbAuthorizedCPRM3 = oSD.Authorized
        abKey = NewKey()
        oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeCPRM4(abKey, oSD)
        mbAuthorizedCPRM4 = oSD.Authorized
        abKey = NewKey()
        oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeCPRM5(abKey, oSD)
        mbAuthorizedCPRM5 = oSD.Authorized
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

    Friend Function AuthorizedPatterns() As Boolean
        AuthorizedPatterns = mbAuthorizedPatterns
    End Function

    Friend Function AuthorizedCPRM3() As Boolean
        AuthorizedCPRM3 = mbAuthorizedCPRM3
    End Function

    Friend Function AuthorizedCPRM4() As Boolean
        AuthorizedCPRM4 = mbAuthorizedCPRM4
    End Function

    Friend Function AuthorizedCPRM5() As Boolean
        AuthorizedCPRM5 = mbAuthorizedCPRM5
    End Function

    ''' <summary>
    ''' A library ID is asked through AuthorizeSystem the first time it is needed, and its answer
    ''' kept at that index.
    ''' </summary>
    Friend Function AuthorizedSystem(ByVal nLibraryID As Integer) As Boolean
        Dim abKey() As Byte
        Dim oSD As CSecurityDescriptor

        If nLibraryID >= mabSystemAuthorized.Length Then
            ReDim Preserve mabSystemAuthorized(nLibraryID)
            abKey = NewKey()
            oSD = New CSecurityDescriptor(abKey)
            RaiseEvent AuthorizeSystem(abKey, nLibraryID, oSD)
            mabSystemAuthorized(nLibraryID) = oSD.Authorized
        End If
        AuthorizedSystem = mabSystemAuthorized(nLibraryID)
    End Function

End Class
