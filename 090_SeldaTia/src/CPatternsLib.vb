Imports CallaRo

''' <summary>
''' Class and interface GUIDs for COM registration. Changing them breaks existing COM clients.
''' </summary>
<ComClass("A925A7B7-C5C4-44D3-B9D3-2759AC564320", "82214BEE-7BE0-4C0E-94F7-558B501142BF")>
Public Class CPatternsLib
    Public Sub New()
        MyBase.New()
    End Sub

    'InitError should be called once when the DLL first loads
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    'ErrorOccurred will return true if an error has not yet been reset
    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred()
    End Function

    'ResetError will reset the error status so future calls to ErrorOccurred will return false.
    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when the flag is True and -2 otherwise.
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CPatternsLib.TestErrorHandling", "Testing error handling")
    End Sub
End Class
