''' <summary>
''' The expanded view of a condition's stop parameters (the plan editor's menu): the same rows in a
''' larger grid, edited through the editor's own handlers. The form was in no folder; it is written
''' for this project from ctlTradePlanEditor's call.
''' </summary>
Friend Class frmStopParameters
    Inherits CallaRo.frmBase

    Friend WithEvents tdbStopParams As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    Public Sub New()
        tdbStopParams = New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill, .Name = "tdbStopParams"}
        Controls.Add(tdbStopParams)
        ClientSize = New Size(420, 300)
        Text = TL("Stop Parameters")
    End Sub

    Friend Sub Initialize(ByVal dvStopParams As DataView, ByVal delBeforeColUpdate As EventHandler(Of C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs),
                          ByVal delAfterColUpdate As EventHandler(Of C1.Win.C1TrueDBGrid.ColEventArgs), ByVal delMouseUp As MouseEventHandler)
        tdbStopParams.SetDataBinding(dvStopParams, "", True)
        AddHandler tdbStopParams.BeforeColUpdate, delBeforeColUpdate
        AddHandler tdbStopParams.AfterColUpdate, delAfterColUpdate
        AddHandler tdbStopParams.MouseUp, delMouseUp
    End Sub

End Class
