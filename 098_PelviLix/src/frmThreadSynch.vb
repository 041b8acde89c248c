Public Class frmThreadSynch

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        'Ensure to create a window handle, so the ctlThreadSynchronization.BeginInvoke style method
        'will work when used in a COM component controled from VBA ( and which does not have a window handle) 
        Dim nDummy As Int32
        nDummy = Me.Handle.ToInt32
    End Sub


    ''' <summary>
    ''' Runs oMethod on this form's thread. On timeout it returns oDefaultValue, yet the queued call
    ''' can still run later.
    ''' </summary>
    Public Function InvokeSafe(ByVal oMethod As [Delegate], ByVal aoArgs() As Object, ByVal nTimeOutMilliSec As Integer, ByVal oDefaultValue As Object) As Object


        Dim oRet As Object = oDefaultValue

        Dim oIAsyncResult As System.IAsyncResult = Me.BeginInvoke(oMethod, aoArgs)
        Dim oWaitHandle As System.Threading.WaitHandle = oIAsyncResult.AsyncWaitHandle

        ' From the form's own thread this always times out, since the wait blocks the loop that
        ' would run the call.
        If (oWaitHandle.WaitOne(nTimeOutMilliSec)) Then

            oRet = Me.EndInvoke(oIAsyncResult)
            oWaitHandle.Close()
        End If

        Return oRet

    End Function

End Class
