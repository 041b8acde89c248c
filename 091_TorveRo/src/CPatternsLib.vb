''' <summary>
''' The library class of this pattern library, as 090's CPatternsLib: in no folder, written for this
''' project from 090's and the GUIDs in modGUIDs.
''' </summary>
<ComClass(CPatternsLibClassId, CPatternsLibInterfaceId)>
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
