''' <summary>
''' Interface to control processing status on multi-threaded analysis.
''' </summary>
Public Interface IProcessStatusUI

    ''' <summary>
    ''' Calls may come from worker threads, so form-based implementations must marshal them onto
    ''' the UI thread.
    ''' </summary>
    Sub SetProcessStatus(ByVal sStatus As String)
    Sub SetProcessProgress(ByVal fProgress As Single)
    Sub SetStatusIndicator(ByVal bBusy As Boolean)

    Sub CancelProcess()

End Interface
