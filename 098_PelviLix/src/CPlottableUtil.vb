' Copies a plottable's settings between the plottable and INI-style stores: line colors, styles
' and widths, parameter values, symbol, timeframe, and heat map or market vision settings.
' SavePlottable writes these keys and LoadPlottable reads them back, so both must use the same key
' names and the same section prefixing. Both choose the section from the mode, which keeps a
' plottable's heat map or market vision settings in a prefixed section apart from its plain
' settings. Colors are stored as Win32 integers through ColorTranslator. LoadLineStyles reads only
' the line styles, and it reads them from display settings rather than from a CIni.
#Region "Imports"

Imports CallaRo
#End Region

''' <summary>
''' Class to save and load a plotitem / display settings relationship
''' 
''' </summary>
''' <remarks></remarks>
Public Class CPlottableUtil
    ''' <summary>
    ''' Reads each line's color, style and width from the display settings under the keys
    ''' LineColor_n, LineStyle_n and LineWidth_n. Missing keys fall back to the plottable's default
    ''' color and style and to width 1, so a missing key gives the default look rather than the
    ''' current one.
    ''' </summary>
    Public Shared Sub LoadLineStyles(ByVal oPlottable As CPlottableBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal sSection As String)
        Dim n As Integer

        ' A missing plottable is ignored. The display settings are not checked, so they must be
        ' supplied.
        If oPlottable Is Nothing Then Exit Sub

        For n = 0 To oPlottable.NumLines - 1
            ' Win32 colors hold only red, green and blue. For example, Color.Red is stored as 255
            ' and Color.Green (0,128,0) as 32768, and loading gives back an opaque color.
            oPlottable.LineColor(n) = System.Drawing.ColorTranslator.FromWin32(oDisplaySettings.LineColor(sSection, "LineColor_" & CStr(n), System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColorDefault(n))))
            oPlottable.LineStyle(n) = oDisplaySettings.LineStyle(sSection, "LineStyle_" & CStr(n), oPlottable.LineStyleDefault(n))
            oPlottable.LineWidth(n) = oDisplaySettings.LineWidth(sSection, "LineWidth_" & CStr(n), 1)
        Next
    End Sub

    ''' <summary>
    ''' Used to load plotables (settings, parameters and linestyles) form ini file
    ''' </summary>
    ''' <param name="oPlottable">Plottable object</param>
    ''' <param name="bSetParameters">Set plottable parameters?</param>
    ''' <param name="bSetLineStyles">Set plottable linestyles?</param>
    ''' <param name="oIni">Ini object</param>
    ''' <param name="sSection">Save with this key</param>
    ''' <remarks></remarks>
    Public Shared Sub LoadPlottable(ByVal oPlottable As CPlottableBase, ByVal bSetParameters As Boolean, ByVal bSetLineStyles As Boolean, ByVal oIni As CIni, ByVal sSection As String, ByVal bForChart As Boolean)
        Dim n As Integer

        Dim sSymbol, sCountry, sExchange As String
        Dim nSymbolType As enuSymbolType

        Dim bHeatMap, bMarketVision As Boolean
        ' For a chart, the mode comes from the file. The flag is true if either the plain section
        ' or the prefixed section records it, which is why SavePlottable also writes False into
        ' the prefixed section when a mode is off. Otherwise the plottable's present mode decides.
        If bForChart = True Then
            bHeatMap = oIni.LoadData(sSection, "HeatMap", False) OrElse oIni.LoadData("HeatMap_" & sSection, "HeatMap", False)
            bMarketVision = oIni.LoadData(sSection, "MarketVision", False) OrElse oIni.LoadData("MarketVision_" & sSection, "MarketVision", False)
        Else
            bHeatMap = oPlottable.HeatMap
            bMarketVision = oPlottable.MarketVision
        End If

        ' Heat map wins over market vision when both are set. The section is then prefixed, so
        ' Chart1 becomes Heatmap_Chart1, and every key below is read from that section.
        ' SavePlottable prefixes in the same way.
        If bHeatMap = True Then
            sSection = "Heatmap_" & sSection
        ElseIf bMarketVision = True Then
            sSection = "MarketVision_" & sSection
        End If

        ' Each read passes the current value as its default, so a key absent from the file leaves
        ' the property unchanged.
        oPlottable.RightClickGraph = oIni.LoadData(sSection, "RightClickGraph", oPlottable.RightClickGraph)

        If bSetParameters = True Then
            For n = 0 To oPlottable.NumParameters - 1
                ' String and numeric parameters share the key Param_n but go through different
                ' properties, so the parameter type decides how the stored text is taken.
                If oPlottable.ParameterType(n) = enuParamType.ptString Then
                    oPlottable.ParameterValueString(n) = oIni.LoadData(sSection, "Param_" & CStr(n), oPlottable.ParameterValueString(n))
                Else
                    oPlottable.ParameterValue(n) = oIni.LoadData(sSection, "Param_" & CStr(n), oPlottable.ParameterValue(n))
                End If
            Next

            ' Unlike the parameters, the symbol fields default to empty values and a
            ' basket-or-spread type, and SetSymbol is called even when none of these keys exists.
            sSymbol = oIni.LoadData(sSection, "ParamSymbol", "")
            sCountry = oIni.LoadData(sSection, "ParamCountry", "")
            sExchange = oIni.LoadData(sSection, "ParamExchange", "")
            nSymbolType = oIni.LoadData(sSection, "ParamSymbolType", enuSymbolType.stBasketOrSpread)
            oPlottable.SetSymbol(sSymbol, sCountry, sExchange, nSymbolType)

            ' If the timeframe keys are missing, the timeframe defaults to daily, the chart's own
            ' timeframe, and the method defaults to partial sum for higher timeframes.
            oPlottable.SetTimeframe(oIni.LoadData(sSection, "ParamTimeframe", enuTimeframe.tfDaily))
            oPlottable.SetTimeframeMethod(oIni.LoadData(sSection, "ParamTimeframeMethod", enuHigherTimeframesMethod.htPartialSum))
        End If

        ' The mode is switched on with MakeHeatmap before its settings are assigned. The defaults
        ' are parameter 0, a range of 0 to 100 in steps of 10, and colors red, yellow and green.
        If bHeatMap = True Then
            oPlottable.MakeHeatmap()
            oPlottable.HeatmapParameterIndex = oIni.LoadData(sSection, "HeatmapIndex", 0)
            oPlottable.HeatmapParameterMinimum = oIni.LoadData(sSection, "HeatmapMin", CSng(0))
            oPlottable.HeatmapParameterMaximum = oIni.LoadData(sSection, "HeatmapMax", CSng(100))
            oPlottable.HeatmapParameterIncrement = oIni.LoadData(sSection, "HeatmapInc", CSng(10))
            oPlottable.HeatmapLowColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Red)))
            oPlottable.HeatmapMiddleColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Yellow)))
            oPlottable.HeatmapHighColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Green)))
        ElseIf bMarketVision = True Then
            ' Market vision reuses the heat map color properties and keys, with white instead of
            ' yellow as the middle default. The bins default to automatic, a range of 0 to 100, 5
            ' bins, and custom edges 0, 20, 80, 100.
            oPlottable.MakeMarketVision()
            oPlottable.MTVBinMethod = oIni.LoadData(sSection, "MTVBinMethod", enuMTVisionBinMethod.bmAuto)
            oPlottable.MTVBinMinimum = oIni.LoadData(sSection, "MTVBinLow", CSng(0))
            oPlottable.MTVBinMaximum = oIni.LoadData(sSection, "MTVBinHigh", CSng(100))
            oPlottable.MTVBinNumbers = oIni.LoadData(sSection, "MTVBinNumbers", 5)
            oPlottable.MTVBinCustom = oIni.LoadData(sSection, "MTVBinCustom", "0, 20, 80, 100")
            oPlottable.HeatmapLowColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Red)))
            oPlottable.HeatmapMiddleColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.White)))
            oPlottable.HeatmapHighColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Green)))
        End If

        If bSetLineStyles = True Then
            ' This is the same loop as LoadLineStyles, but it reads from the chosen CIni section.
            For n = 0 To oPlottable.NumLines - 1
                oPlottable.LineColor(n) = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "LineColor_" & CStr(n), System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColorDefault(n))))
                oPlottable.LineStyle(n) = oIni.LoadData(sSection, "LineStyle_" & CStr(n), oPlottable.LineStyleDefault(n))
                oPlottable.LineWidth(n) = oIni.LoadData(sSection, "LineWidth_" & CStr(n), 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Used to save plotables (settings, parameters and linestyles) to ini file
    ''' </summary>
    ''' <param name="oPlottable">Plottable object</param>
    ''' <param name="bSaveParameters">Save parameters?</param>
    ''' <param name="bSaveLineStyles">Save linestyles?</param>
    ''' <param name="oIni">Ini object</param>
    ''' <param name="sSection">Save with this key</param>
    ''' <remarks></remarks>
    Public Shared Sub SavePlottable(ByVal oPlottable As CPlottableBase, ByVal bSaveParameters As Boolean, ByVal bSaveLineStyles As Boolean, ByVal oIni As CIni, ByVal sSection As String)
        Dim n As Integer
        ' The unprefixed name is kept so that the mode flags below can also be cleared in the
        ' prefixed sections.
        Dim sBaseSection As String = sSection

        ' This uses the same prefixing as LoadPlottable, heat map first, so that save and load
        ' address the same section.
        If oPlottable.HeatMap = True Then
            sSection = "Heatmap_" & sSection
        ElseIf oPlottable.MarketVision = True Then
            sSection = "MarketVision_" & sSection
        End If

        oIni.SaveData(sSection, "RightClickGraph", oPlottable.RightClickGraph)

        If bSaveParameters = True Then
            For n = 0 To oPlottable.NumParameters - 1
                If oPlottable.ParameterType(n) = enuParamType.ptString Then
                    oIni.SaveData(sSection, "Param_" & CStr(n), oPlottable.ParameterValueString(n))
                Else
                    oIni.SaveData(sSection, "Param_" & CStr(n), oPlottable.ParameterValue(n))
                End If
            Next

            ' Symbol, symbol type and timeframe values are written as they are. LoadPlottable
            ' reads them back with the defaults it supplies.
            oIni.SaveData(sSection, "ParamSymbol", oPlottable.Symbol)
            oIni.SaveData(sSection, "ParamCountry", oPlottable.Country)
            oIni.SaveData(sSection, "ParamExchange", oPlottable.Exchange)
            oIni.SaveData(sSection, "ParamSymbolType", oPlottable.SymbolType)
            oIni.SaveData(sSection, "ParamTimeframe", oPlottable.Timeframe)
            oIni.SaveData(sSection, "ParamTimeframeMethod", oPlottable.TimeframeMethod)
        End If

        ' Trace for base section Chart1: saving in heat map mode writes HeatMap True in
        ' Heatmap_Chart1. A later save in plain mode writes HeatMap False both in Chart1 and in
        ' Heatmap_Chart1. LoadPlottable ORs the two sections, so it no longer sees the old True.
        oIni.SaveData(sSection, "HeatMap", oPlottable.HeatMap)
        If oPlottable.HeatMap = False Then oIni.SaveData("Heatmap_" & sBaseSection, "HeatMap", False)
        oIni.SaveData(sSection, "MarketVision", oPlottable.MarketVision)
        If oPlottable.MarketVision = False Then oIni.SaveData("MarketVision_" & sBaseSection, "MarketVision", False)

        ' Only the active mode's settings are written. The other mode's section keeps whatever it
        ' held before.
        If oPlottable.HeatMap = True Then
            oIni.SaveData(sSection, "HeatmapIndex", oPlottable.HeatmapParameterIndex)
            oIni.SaveData(sSection, "HeatmapMin", oPlottable.HeatmapParameterMinimum)
            oIni.SaveData(sSection, "HeatmapMax", oPlottable.HeatmapParameterMaximum)
            oIni.SaveData(sSection, "HeatmapInc", oPlottable.HeatmapParameterIncrement)
            oIni.SaveData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapLowColor))
            oIni.SaveData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapMiddleColor))
            oIni.SaveData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapHighColor))
        ElseIf oPlottable.MarketVision = True Then
            oIni.SaveData(sSection, "MTVBinMethod", oPlottable.MTVBinMethod)
            oIni.SaveData(sSection, "MTVBinLow", oPlottable.MTVBinMinimum)
            oIni.SaveData(sSection, "MTVBinHigh", oPlottable.MTVBinMaximum)
            oIni.SaveData(sSection, "MTVBinNumbers", oPlottable.MTVBinNumbers)
            oIni.SaveData(sSection, "MTVBinCustom", oPlottable.MTVBinCustom)
            oIni.SaveData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapLowColor))
            oIni.SaveData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapMiddleColor))
            oIni.SaveData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapHighColor))
        End If

        If bSaveLineStyles = True Then
            For n = 0 To oPlottable.NumLines - 1
                oIni.SaveData(sSection, "LineColor_" & CStr(n), System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColor(n)))
                oIni.SaveData(sSection, "LineStyle_" & CStr(n), oPlottable.LineStyle(n))
                oIni.SaveData(sSection, "LineWidth_" & CStr(n), oPlottable.LineWidth(n))
            Next
        End If
    End Sub
End Class

''' <summary>
''' A plottable's timeframe relative to its chart's (see INSPlottable.Timeframe): tfDaily, 0, is
''' the chart's own.
''' </summary>
Public Enum enuTimeframe
    tfDaily = 0
End Enum
