' Exposes the data store and error handling to COM clients. Initialize assigns goDataStore a new,
' initialized CDataStoreAPI, and Terminate disposes it and sets it to Nothing, so Terminate has to
' follow Initialize. The error methods pass straight through to CallaRo.modOTError.
Imports CallaRo.modOTError

<Microsoft.VisualBasic.ComClass("CD04158C-4B64-4176-BD95-CE513E7579BE", "4306daef-c6e6-4652-bef1-c6bafb6d7a27")> Public Class CDataStoreLib

    Public Sub Initialize()
        goDataStore = New CDataStoreAPI()
        goDataStore.Initialize()
    End Sub
    Public Sub Terminate()
        goDataStore.Dispose()
        goDataStore = Nothing
    End Sub
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        CallaRo.modOTError.InitError(sPath, sLogFileName)
    End Sub
    Public Function ErrorOccurred() As Boolean
        Return (CallaRo.modOTError.ErrorOccurred())
    End Function
    Public Sub ResetError()
        CallaRo.modOTError.ResetError()
    End Sub
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when bErrorHasBeenSolved is True and -2 otherwise, with this
        ' method named as the source, so callers can exercise their handling of both cases.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CDataStoreLib.TestErrorHandling", "Testing error handling")
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName)
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

End Class
