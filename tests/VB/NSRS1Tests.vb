Imports System.Reflection
Imports CallaRo
Imports Xunit

' 028_NSRS1: its stop helpers and picture form, from its library (the part has no plottable and keeps
' its module and form to itself: it is laid out in Dlls, not among the plug-ins).
Public Class NSRS1Tests

    Private Shared Function PluginType(ByVal sName As String) As Type
        StartTests.FindPlugins()
        Return Type.GetType(sName & ", NSRS1", True)
    End Function

    <Fact>
    Public Sub ContingencyLevelIsTheEntryOffsetByTheLevelInItsUnit()
        Dim oDP As New CDP
        oDP.Initialize("EURUSD", "", "", enuSymbolType.FOREX, 0.0001, Nothing, Nothing, Nothing, Nothing, Nothing, False)
        oDP.SetPriceArr(2, {1.1F, 1.1F}, {1.11F, 1.11F}, {1.09F, 1.09F}, {1.1F, 1.1F}, {1000, 1000}, {#1/1/2024#, #1/2/2024#}, {0, 0})
        oDP.ProfitData = New PelviLix.CProfitData With {.Pip = 0.0001}
        Dim oLevel As MethodInfo = PluginType("NSRS1.modStops").GetMethod("GetContingencyLevel")
        ' Loss of a long, 20 pips: 1.1 - 0.002
        Assert.Equal(1.098F, CSng(oLevel.Invoke(Nothing, {1, True, enuPriceUnit.Pip, 20.0F, 1.1F, 14, True, oDP})), 4)
        ' Profit of a short, 2 percent: 1.1 - 0.022; loss of a short, 0.01 in price: 1.11
        Assert.Equal(1.078F, CSng(oLevel.Invoke(Nothing, {1, False, enuPriceUnit.PERCENT, 2.0F, 1.1F, 14, False, oDP})), 4)
        Assert.Equal(1.11F, CSng(oLevel.Invoke(Nothing, {1, False, enuPriceUnit.Points, 0.01F, 1.1F, 14, True, oDP})), 4)
    End Sub

    <Fact>
    Public Sub PictureFormShowsItsFifteenStopPictures()
        Using oForm As Form = CType(Activator.CreateInstance(PluginType("NSRS1.frmPictures")), Form)
            Assert.Equal(15, oForm.Controls.OfType(Of PictureBox)().Count(Function(p) p.Image IsNot Nothing))
        End Using
    End Sub

End Class
