' A property-editing dialog for one plot, or for a set of fulcrum entries, built around a single
' settings control. Initialize or InitializeFulcrum must be called before the form is shown. Each
' one sizes and fills the control, stacks the Close button under it and fits the form to the
' result. Changes to the symbol, parameters or display inside the control all come out as the
' form's one SettingsChanged event.
Imports System.Collections.Generic
Imports CallaRo.modLocalize
Imports System.Windows.Forms
Imports CallaRo

Public Class frmPlottable
    Inherits CallaRo.frmBase

    Public Event SettingsChanged()

    Public Sub Initialize(ByVal oPlottable As CallaRo.CPlottableBase, ByVal nChartPeriodicity As CallaRo.enuPeriodicity, _
        ByVal nChartCompression As Short, ByVal bEditParameters As Boolean, _
        ByVal bEditSymbol As Boolean, ByVal bEditLineStyles As Boolean, ByVal colAllIndicators As SortedList(Of String, CallaRo.CPlottableBase))

        ' The size is set before Initialize, so the layout below reads the control's final height
        ' and width.
        ctlPlottableSettings1.SetControlSize(lblctlPlottableSettings1)
        ctlPlottableSettings1.Initialize(oPlottable, nChartPeriodicity, nChartCompression, bEditParameters, bEditSymbol, bEditLineStyles, colAllIndicators)

        ' Close sits 4 pixels below the control, and the form grows to fit it. For example, a
        ' control at top 8 with height 300 puts Close at 312, and the form height becomes 312 plus
        ' the button height, the caption height and 4.
        cmdClose.Top = ctlPlottableSettings1.Top + ctlPlottableSettings1.Height + 4
        Me.Height = cmdClose.Top + cmdClose.Height + GetCaptionHeight(Me.FormBorderStyle) + 4
        ' The width adds both frame borders and 6 pixels of padding to the control width.
        Me.Width = ctlPlottableSettings1.Width + 2 * SystemInformation.FixedFrameBorderSize.Width + 6

        Select Case oPlottable.PlotType
            Case CallaRo.enuPlotType.EnumIndicatorPlot
                ' HeatMap is tested before MarketVision, so a plot with both flags gets the
                ' heatmap title.
                If oPlottable.HeatMap Then
                    Me.Text = TL("Edit Heatmap Properties")
                ElseIf oPlottable.MarketVision Then
                    Me.Text = TL("Edit MTVision Properties")
                Else
                    Me.Text = TL("Edit Indicator Properties")
                End If
            Case CallaRo.enuPlotType.EnumStopPlot
                Me.Text = TL("Edit Stop Properties")
            Case CallaRo.enuPlotType.EnumSystemPlot
                Me.Text = TL("Edit System Properties")
            Case CallaRo.enuPlotType.EnumPatternPlot
                Me.Text = TL("Edit Pattern Properties")
            Case CallaRo.enuPlotType.EnumMeasurementPlot
                Me.Text = TL("Edit Measurement Properties")
            Case Else
                Me.Text = TL("Edit Plot Properties")
        End Select

    End Sub

    Public Sub InitializeFulcrum(ByVal atFulcrumInfo() As CallaRo.CPlottableBase.TypeFulcrumPlotInfo)

        ctlPlottableSettings1.SetControlSize(lblctlPlottableSettings1)
        ctlPlottableSettings1.InitializeFulcrum(atFulcrumInfo)

        ' This path sets only the height, so the form keeps its designer width.
        cmdClose.Top = ctlPlottableSettings1.Top + ctlPlottableSettings1.Height + 4
        Me.Height = cmdClose.Top + cmdClose.Height + GetCaptionHeight(Me.FormBorderStyle) + 4

        Me.Text = TL("Edit Fulcrum Properties")

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.cmdClose.Text = TL("&Close")

        Me.ToolTip1.SetToolTip(cmdClose, "Close the form")
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' All three control events map to SettingsChanged, and the parameter index from ParamChanged
    ''' is dropped, so listeners must re-read the settings themselves.
    ''' </summary>
    Private Sub ctlPlottableSettings1_SymbolChanged() Handles ctlPlottableSettings1.SymbolChanged
        RaiseEvent SettingsChanged()
    End Sub

    Private Sub ctlPlottableSettings1_ParamChanged(ByVal nParam As Integer) Handles ctlPlottableSettings1.ParamChanged
        RaiseEvent SettingsChanged()
    End Sub

    Private Sub ctlPlottableSettings1_DisplaySettingsChanged() Handles ctlPlottableSettings1.DisplaySettingsChanged
        RaiseEvent SettingsChanged()
    End Sub
End Class
