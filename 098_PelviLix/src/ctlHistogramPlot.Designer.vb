Imports System.ComponentModel

Partial Public Class ctlHistogramPlot

    ''' <summary>
    ''' Required by the Form Designer
    ''' </summary>
    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)

    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ctlCurvePlot
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ctlFitnessCurve"
        Me.Size = New System.Drawing.Size(756, 332)

    End Sub

End Class
