''' <summary>
''' The option finder's profit curves in a window of their own (a double click on the curves):
''' ctlProfitCurves on the positions, as the finder shows them. The form was in no folder; it is
''' written for this project from ctlOptionFinder's call.
''' </summary>
Friend Class frmProfitCurves
    Inherits CallaRo.frmBase

    Friend WithEvents ctlProfitCurves As ctlProfitCurves

    Public Sub New()
        ctlProfitCurves = New ctlProfitCurves With {.Dock = DockStyle.Fill}
        Controls.Add(ctlProfitCurves)
        ClientSize = New Size(760, 460)
        Text = TL("Profit Curves")
    End Sub

    Friend Sub Initialize(ByVal oDP As COTDPBase, ByVal nCurrentRec As Integer, ByVal colPositions As List(Of CPositionInfo), ByVal fCommissionsPerContract As Single, ByVal fIVMultiplier As Single, ByVal fLossLevel As Single, ByVal fProfitLevel As Single, ByVal dMultiplierDate As Date)
        ctlProfitCurves.Initialize(oDP, nCurrentRec, colPositions, False, fCommissionsPerContract, fIVMultiplier, fLossLevel, fProfitLevel, True, dMultiplierDate)
    End Sub

End Class
