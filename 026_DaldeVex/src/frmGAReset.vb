Option Explicit On

' Written for this project: the GA Signals block's reset dialog (100's frmBlockGASignals opens it
' from its Reset button), from its caller: the trained knowledge bases and the collected samples
' are offered for deletion where there are any, and the choice is read back with GetValues.
Public Class frmGAReset

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub Initialize(ByVal bHasKBs As Boolean, ByVal bHasSamples As Boolean)
        chkDeleteKBs.Enabled = bHasKBs
        chkDeleteSamples.Enabled = bHasSamples
        cmdOK.Enabled = bHasKBs Or bHasSamples
    End Sub

    Public Sub GetValues(ByRef bDeleteKBs As Boolean, ByRef bDeleteSamples As Boolean)
        bDeleteKBs = chkDeleteKBs.Enabled AndAlso chkDeleteKBs.Checked
        bDeleteSamples = chkDeleteSamples.Enabled AndAlso chkDeleteSamples.Checked
    End Sub

End Class
