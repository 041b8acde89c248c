Option Strict Off
Option Explicit On

''' <summary>
'''  Provides access to the different error handling functions
'''  without revealing the underlying implementation (which is currently
'''  located in CallaRo.modOTError). This approach allows to change the mechanism if needed.
''' </summary>
Public Module modBrokerageUI
    #Region "Error Handling Stuff"
    ''' <summary>
    '''  Initialize the module to use with an autocreated log file which is prefixed
    '''  by the given Log File Prefix.
    ''' </summary>
    ''' <param name="sPath">Path where the error file should be written into.</param>
    ''' <param name="sLogFileName">Log file Name.</param>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        ' sPath and sLogFileName are passed on unchanged, so CallaRo.modOTError alone decides what
        ' happens with an empty or invalid path.
        CallaRo.modOTError.InitError(sPath, sLogFileName)
    End Sub

    ''' <summary>
    '''  Gets a value indicating whether an error (or errors) occur
    '''  in one of the last method calls.
    '''  Reset is done after the property has been read.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        ' No flag is kept in this module; the value comes straight from CallaRo.modOTError, so
        ' every caller of that module shares it.
        ErrorOccurred = CallaRo.modOTError.ErrorOccurred()
    End Function

    ''' <summary>
    '''  Add a Error Type (full qualified exception name) to the
    '''  list of exceptions that don't cause the error routine
    '''  to do anything but setting the ErrorOccurred property to
    '''  True. This is useful for exceptions that are used to
    '''  handle special conditions.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        ' The name is passed on unchanged, so it must be in the fully qualified form the summary
        ' asks for.
        CallaRo.modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    ''' <summary>
    '''  Similar to AddFilterException(sExceptionName As String), but in addition
    '''  to adding the exception type, the error number is checked.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        ' Both values are passed on unchanged; CallaRo.modOTError alone decides how a repeated type
        ' or number is treated.
        CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub
    #End Region
End Module
