Partial Public Class ctlCurvePlot

    ''' <summary>
    ''' Required by the Form Designer
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ctlCurvePlot
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ctlCurvePlot"
        Me.Size = New System.Drawing.Size(411, 224)

    End Sub

End Class
