Partial Friend Class ctlAllocationAdjuster
    Inherits CallaRo.ctlBase

#Region "Upgrade Support "
    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Upgrade Support
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ctlAllocationAdjuster
        '
        Me.Name = "ctlAllocationAdjuster"
        Me.Size = New System.Drawing.Size(28, 126)

    End Sub

End Class
