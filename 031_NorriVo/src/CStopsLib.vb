Imports CallaRo

''' <summary>Provides a public entry point to the COM-Visible Library.</summary>
<ComClass("FAB50F13-6A40-4121-867D-22F4222CD5AE", "7B5621AA-6F7A-4E3C-9519-43E3CF6CCDAF")> _
Public Class CStopsLib

  ''' <summary>
  ''' Initializes this library's error logging functionality
  ''' </summary>
  ''' <param name="sPath"></param>
  ''' <param name="sLogFileName"></param>
  ''' <remarks></remarks>
  Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
    ' Error state lives in modOTError rather than in this object, so every CStopsLib instance
    ' shares the same log settings and error flag.
    modOTError.InitError(sPath, sLogFileName)
  End Sub

  ''' <summary>
  ''' Returns TRUE if any error has occured in most recent call to DLL.
  ''' Call this immediately upon return from any VB call to this DLL.
  ''' </summary>
  ''' <returns>True if any error has occured in most recent call to DLL.</returns>
  ''' <remarks></remarks>
  Public Function ErrorOccurred() As Boolean
    ' The flag is shared across the library, so check it right after each call, before making
    ' another.
    Return modOTError.ErrorOccurred
  End Function

  Public Sub ResetError()
    modOTError.ResetError()
  End Sub

  ''' <summary>
  ''' Tests this library's ability to catch .NET errors, log them appropriately, and then
  ''' handle them appropriately: reset the error condition if the error has
  ''' been solved; and rethrow the exception if the error is persistent.
  ''' </summary>
  ''' <param name="bErrorHasBeenSolved">If true, resets the DLL's error status.  If false, rethrows the error.</param>
  ''' <remarks></remarks>
  Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
    ' IIf yields an Object that becomes the error number: -1 when marked solved, -2 otherwise.
    Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CStopsLib.TestErrorHandling", "Testing error handling")
  End Sub

  ''' <summary>
  ''' Add an exception type by name to be filtered when logging or displaying exceptions.
  ''' </summary>
  ''' <param name="sExceptionTypeName"></param>
  ''' <remarks></remarks>
  Public Sub AddFilterException(ByVal sExceptionTypeName As String)
    modOTError.AddFilterException(sExceptionTypeName)
  End Sub

  ''' <summary>
  ''' Same as above, but takes account of an error code as well, and filters out
  ''' the message if both match.
  ''' </summary>
  ''' <param name="sExceptionTypeName"></param>
  ''' <param name="nErrorNr"></param>
  ''' <remarks></remarks>
  Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
    ' COM has no overloading, so COM clients see this overload under a decorated name.
    modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
  End Sub

End Class
