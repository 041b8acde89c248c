Module modGeneral

    ''' <summary>
    ''' Declared Public, but the module defaults to Friend, so this stays inside this assembly.
    ''' </summary>
    Public Const VBTRACETXTFILE As String = "MoneyZone3.txt"

    ''' <summary>
    ''' The two confluence indicators' setup, from what RunValueLineConfluence and
    ''' RunVolumeAtPriceConfluence read: 0 Size and 1 Unit (the profile's row height), 2 and 3 the
    ''' lookback in days for daily and for intraday bars, 4 the boundary of a period, 5 the ATR
    ''' period, 6 the boundaries a level stays monitored, 7 the cushion around a level in ATRs, 8 the
    ''' levels that make a confluence, 9 the boundaries a confluence lasts untouched. Lines: 0 a
    ''' confluence until confirmed, 1 from then on, 2 the levels that joined one, 3 sLevelLine.
    ''' </summary>
    Friend Sub InitializeConfluence(ByVal oIndicator As CallaRo.CIndicatorBase, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sLevelLine As String)
        Dim asParamNames() As String = {"Size", "Unit", "Lookback EOD", "Lookback RT", "Boundary", "ATR Periods", "Confluence Lookback", "Confluence Buffer", "Min Confluence", "Level Duration"}
        Dim aenuParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.enuParamTypeFloat, CallaRo.enuParamType.enuParamTypeEnum, CallaRo.enuParamType.enuParamTypeInteger, CallaRo.enuParamType.enuParamTypeInteger, CallaRo.enuParamType.enuParamTypeEnum, _
            CallaRo.enuParamType.enuParamTypeInteger, CallaRo.enuParamType.enuParamTypeInteger, CallaRo.enuParamType.enuParamTypeFloat, CallaRo.enuParamType.enuParamTypeInteger, CallaRo.enuParamType.enuParamTypeInteger}
        Dim afMin() As Single = {0.0001F, 0, 1, 1, 0, 1, 1, 0, 1, 1}
        Dim afMax() As Single = {1000, 3, 250, 20, 3, 100, 100, 10, 20, 100}
        oIndicator.InitializeIndicator(CallaRo.enuIndicatorType.enuIndicatorTypePriceEnvelope)
        oIndicator.InitializeDescription(sName, sShortName, sDescription)
        oIndicator.InitializeDisplaySettings(4, {"Confluence", "Confirmed Confluence", "Confluence Level", sLevelLine}, _
            {Drawing.Color.Orange, Drawing.Color.Red, Drawing.Color.Gray, Drawing.Color.Blue}, New CallaRo.enuLineStyle(3) {}, New Short() {1, 2, 1, 1})
        oIndicator.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, New Single() {10, CallaRo.enuMoneyZoneUnit.Ticks, 20, 1, CallaRo.enuMoneyZoneBoundaries.Daily, 14, 10, 0.5F, 2, 5})
        oIndicator.InitializeParameterDisplaySettings(afMin, afMax, New Boolean(asParamNames.Length - 1) {})
        oIndicator.InitializeOptimization(afMin, afMax, Enumerable.Repeat(1.0F, asParamNames.Length).ToArray(), New Boolean(asParamNames.Length - 1) {})
    End Sub

End Module
