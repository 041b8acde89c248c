' Builds a settings panel for one chart plottable and writes the user's edits straight back into
' it. Initialize runs InitializeControls, SetControls and ArrangeControls in that order: the first
' creates one editor per editable parameter, the second loads the plottable's values, and the
' third stacks the frames. Parameter edits pass through ParamValue_Changed or
' ParamEditValue_Leave, which validate through the plottable and raise ParamChanged. Color, width
' and style edits raise DisplaySettingsChanged. The mbSettingControls flag and paired
' RemoveHandler/AddHandler calls keep value loading from being taken as user edits, and
' InitializeFulcrum edits an array of line records instead.
Imports CallaRo

<System.Runtime.InteropServices.Guid("CA777A48-0024-4728-A18C-43D4A71971E7")> _
Public Class ctlPlottableSettings

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised with the plottable's own parameter index, not the editor's position, and only after a
    ''' parameter edit passes ValidParameters.
    ''' </summary>
    Public Event ParamChanged(ByVal nParam As Integer)
    ''' <summary>
    ''' Raised after a line color, width or style changes, whether it went to a fulcrum record, a
    ''' heatmap/MTVision color slot or a plottable line.
    ''' </summary>
    Public Event DisplaySettingsChanged()
    ''' <summary>
    ''' Raised for a symbol change and also for timeframe and timeframe-method changes made in this
    ''' panel.
    ''' </summary>
    Public Event SymbolChanged()
    Public Event TimeframeChanged()


    ''' <summary>
    ''' Layout sizes in pixels. mnTOP is both the starting row offset and the number of parameter
    ''' rows per column in ArrangeControls.
    ''' </summary>
    Private Const mnTOP = 15
    Private Const mnHMARGIN = 10
    Private Const mnVMARGIN = 5
    Private Const mnCONTROL_HEIGHT = 20
    Private Const mnCONTROL_WIDTH = 140
    Private Const mnTRACKBAR_HEIGHT = 20

    ''' <summary>
    ''' The plottable being edited; handlers write to it directly, so every accepted edit takes
    ''' effect at once rather than on a commit.
    ''' </summary>
    Private moPlottable As CallaRo.CPlottableBase
    ''' <summary>
    ''' Chart periodicity and compression are kept only for the upper/lower timeframe lookup in
    ''' cmbTimeframe_SelectedIndexChanged.
    ''' </summary>
    Private mnChartPeriodicity As CallaRo.enuPeriodicity
    Private mnChartCompression As Short
    ''' <summary>
    ''' Stored by the full Initialize overload; the shorter overloads pass Nothing.
    ''' </summary>
    Private mcolAllIndicators As SortedList(Of String, CallaRo.CPlottableBase)

    ''' <summary>
    ''' Combo item that displays sName while carrying nValue, so a handler can recover the enum
    ''' value of the selected entry whatever its display text.
    ''' </summary>
    Private Structure TypeListItem
        Public sName As String
        Public nValue As Integer

        Public Sub New(ByVal sName As String, ByVal nValue As Integer)
            Me.sName = sName
            Me.nValue = nValue
        End Sub
        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Structure

    ''' <summary>
    ''' Parallel control arrays rebuilt by InitializeControls. maoName and maoValueRadio hold one
    ''' entry per editable parameter; the others hold one per parameter of their type, in parameter
    ''' order. manRangeParam maps a position in maoRangeEdit/maoValueRange to the editable-parameter
    ''' ordinal.
    ''' </summary>
    Private maoName() As Label = {}
    Private maoValueBoolean() As CheckBox = {}
    Private maoValueRange() As HScrollBar = {}
    Private maoRangeEdit() As TextBox = {}
    Private manRangeParam() As Integer = {}
    Private maoValueString() As TextBox = {}
    Private maoValueEnum() As ComboBox = {}
    Private maoValueRadio() As RadioButton = {}
    ''' <summary>
    ''' mbHasErrors holds the result of the last parameter validation, and mbFulcrum sends the line
    ''' handlers to matFulcrumInfo. mbSettingControls is True while SetControls loads values, so
    ''' handlers that test it ignore those changes. mbQuick marks the reduced layout of the
    ''' four-argument Initialize, and nothing in this class sets it back to False.
    ''' </summary>
    Private mbHasErrors As Boolean
    Private mbFulcrum As Boolean
    Private matFulcrumInfo() As CallaRo.CPlottableBase.TypeFulcrumPlotInfo
    Private mbSettingControls As Boolean
    Private mbQuick As Boolean
    Private mbMTVIsion As Boolean

    ''' <summary>
    ''' Localizes the fixed captions through modLocalize.TL; captions that change at run time are
    ''' localized where they are set.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdChangeColor.Text = modLocalize.TL("C&hange...")
        fraParameters.Text = modLocalize.TL("Parameters")
        lblLineColor.Text = modLocalize.TL("C&olor:")
        lblLineWidth.Text = modLocalize.TL("&Width:")
        lblLineStyle.Text = modLocalize.TL("&Style:")
        fraMessage.Text = modLocalize.TL("Message")
        lblMessage.Text = modLocalize.TL("NONE")
    End Sub

    ''' <summary>
    ''' Quick mode turns parameter editing off. mbQuick must be set before the full overload runs,
    ''' because InitializeControls, SetControls and ArrangeControls all test it to hide the
    ''' parameter frame and skip loading parameter values.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As CallaRo.CPlottableBase, ByVal nChartPeriodicity As CallaRo.enuPeriodicity, ByVal nChartCompression As Short, ByVal bMTVision As Boolean)
        mbQuick = True

        mbMTVIsion = bMTVision

        Initialize(oPlottable, nChartPeriodicity, nChartCompression, False, True, True, Nothing)
    End Sub
    ''' <summary>
    ''' Full editing of parameters, symbol and line styles, with no indicator list.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As CallaRo.CPlottableBase, ByVal nChartPeriodicity As CallaRo.enuPeriodicity, ByVal nChartCompression As Short)
        Initialize(oPlottable, nChartPeriodicity, nChartCompression, True, True, True, Nothing)
    End Sub

    ''' <summary>
    ''' Order matters: SetControls and ArrangeControls walk the arrays InitializeControls has just
    ''' built. They apply the same editable-parameter filter, so their per-type counters stay in
    ''' step with those arrays.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As CallaRo.CPlottableBase, ByVal nChartPeriodicity As CallaRo.enuPeriodicity, ByVal nChartCompression As Short, ByVal bEditParameters As Boolean, ByVal bEditSymbol As Boolean, ByVal bEditLineStyles As Boolean, ByVal colAllIndicators As SortedList(Of String, CallaRo.CPlottableBase))
        moPlottable = oPlottable
        mnChartPeriodicity = nChartPeriodicity
        mnChartCompression = nChartCompression
        mcolAllIndicators = colAllIndicators

        InitializeControls(oPlottable)

        SetControls(oPlottable)

        ArrangeControls(oPlottable, bEditParameters, bEditSymbol, bEditLineStyles)
    End Sub

    ''' <summary>
    ''' Switches the panel to editing the caller's fulcrum line records. Arrays are references, so
    ''' the color, width and style the handlers write into its elements are seen by the caller.
    ''' atFulcrumInfo must have at least one element, because element 0 seeds the controls. Style is
    ''' stored as a list position here, not through TypeListItem.nValue.
    ''' </summary>
    Public Sub InitializeFulcrum(ByVal atFulcrumInfo() As CallaRo.CPlottableBase.TypeFulcrumPlotInfo)
        Dim nLeft As Integer
        Dim nTop As Integer
        Dim nLineName As Integer
        Dim nArrow As Integer
        Const nCONTROL_WIDTH As Integer = 140
        Const nSPACE As Integer = 20
        Const nTOP_MARGIN As Integer = 15

        mbFulcrum = True
        matFulcrumInfo = atFulcrumInfo

        lblLineStyle.Visible = True
        cmbLineStyle.Visible = True

        With cmbLineStyle
            .Sorted = False
            .DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            .Items.Add(New TypeListItem("Solid", CallaRo.enuLineStyle.lsSolid))
            .Items.Add(New TypeListItem("Dash", CallaRo.enuLineStyle.lsDash))
            .Items.Add(New TypeListItem("Dot", CallaRo.enuLineStyle.lsDot))
            .Items.Add(New TypeListItem("Dash-Dot", CallaRo.enuLineStyle.lsDashDot))
            .Items.Add(New TypeListItem("Dash-Dot-Dot", CallaRo.enuLineStyle.lsDashDotDot))
        End With 'cmbLineStyle

        cmbLineName.Sorted = False
        cmbLineName.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList

        ' Same width limits as the normal line mode; a stored nWidth outside 1 to 10 makes the
        ' up-down control throw when assigned below.
        udLineWidth.Minimum = 1
        udLineWidth.Maximum = 10

        For nLineName = 0 To atFulcrumInfo.Length - 1
            cmbLineName.Items.Add(atFulcrumInfo(nLineName).sName)
        Next nLineName

        udLineWidth.Value = atFulcrumInfo(0).nWidth
        lblPickedColor.BackColor = ColorTranslator.FromWin32(atFulcrumInfo(0).nColor)
        cmbLineStyle.SelectedIndex = atFulcrumInfo(0).nStyle
        cmbLineName.SelectedIndex = 0

        ' The handlers are attached only after the controls are seeded, so the initial assignments
        ' don't fire them.
        AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
        AddHandler cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
        AddHandler udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged

        'Introduces the Properties controls
        '------------------------------------------------------------------------------
        nLeft = fraParameters.Width - nCONTROL_WIDTH - nSPACE
        nTop = nSPACE
        nArrow = nTOP_MARGIN

        ' Only the line settings frame stays visible, and the panel height becomes the top margin
        ' plus that frame.
        fraHeatmap.Visible = False
        fraHeatmap.Height = 0

        fraParameters.Visible = False
        fraParameters.Height = 0

        nTop = nTOP_MARGIN
        'Introduces the Line Settings
        '------------------------------------------------------------------------------
        fraLineSettings.Visible = True
        fraLineSettings.Top = 5

        fraSymbol.Visible = False

        fraMessage.Visible = False
        Me.Height = nTop + fraLineSettings.Height

    End Sub

    ''' <summary>
    ''' Resets every parameter, the line styles, the symbol and the timeframe, then reloads the
    ''' controls. Values come from oClone when one is given, otherwise from the plottable's fixed
    ''' defaults. Text parameters go through the string accessors and all other types through the
    ''' numeric ones.
    ''' </summary>
    Public Sub RestoreDefaultValues(ByVal oClone As CallaRo.CPlottableBase)
        Dim nParam As Integer
        Dim nLine As Integer

        'Restore default values for parameters
        '------------------------------------------------------------
        For nParam = 0 To moPlottable.NumParameters - 1
            If moPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtTEXT Then
                If Not oClone Is Nothing Then
                    moPlottable.ParameterValueString(nParam) = oClone.ParameterValueString(nParam)
                Else
                    moPlottable.ParameterValueString(nParam) = moPlottable.ParameterFixedValueString(nParam)
                End If
            Else
                If Not oClone Is Nothing Then
                    moPlottable.ParameterValue(nParam) = oClone.ParameterValue(nParam)
                Else
                    moPlottable.ParameterValue(nParam) = moPlottable.ParameterFixedValue(nParam)
                End If
            End If
        Next nParam

        ' Heatmap and MTVision plottables rebuild their own color setup through
        ' MakeHeatmap/MakeMarketVision instead of taking per-line defaults.
        If moPlottable.HeatMap Then
            moPlottable.MakeHeatmap()
        ElseIf moPlottable.MarketVision Then
            moPlottable.MakeMarketVision()
        Else
            'Restore the default settings for plottables
            '------------------------------------------------------------
            For nLine = 0 To moPlottable.NumLines - 1
                If Not oClone Is Nothing Then
                    moPlottable.LineColor(nLine) = oClone.LineColor(nLine)
                    moPlottable.LineStyle(nLine) = oClone.LineStyle(nLine)
                    moPlottable.LineWidth(nLine) = oClone.LineWidth(nLine)
                Else
                    moPlottable.LineColor(nLine) = moPlottable.LineColorDefault(nLine)
                    moPlottable.LineStyle(nLine) = moPlottable.LineStyleDefault(nLine)
                    moPlottable.LineWidth(nLine) = moPlottable.LineWidthDefault(nLine)
                End If
            Next nLine
        End If

        If Not oClone Is Nothing Then
            moPlottable.SetSymbol(oClone.Symbol, oClone.Country, oClone.Exchange, oClone.SymbolType)
        Else
            ' Without a clone the symbol is cleared, using the same empty country/exchange and -1
            ' type that txtSymbol_Leave passes.
            moPlottable.SetSymbol("", "", "", -1)
        End If

        '----------------------------------------------------------------------------------------
        'Restore the Timeframe
        '----------------------------------------------------------------------------------------
        moPlottable.SetTimeframe(0)
        ' Timeframe 0 is shown by SetControls as the 'Current' entry at index 3. The method
        ' returns to htmTRANSPOSENEXT, which is also the option SetControls falls back to for an
        ' unknown method.
        moPlottable.SetTimeframeMethod(CallaRo.enuHigherTimeframesMethod.htmTRANSPOSENEXT)

        'SetControls for Plottables
        '----------------------------------------------------------------------------------------
        SetControls(moPlottable)
    End Sub

    ''' <summary>
    ''' Swaps the plottable without rebuilding or reloading the controls; Initialize does that.
    ''' </summary>
    Public Property Plottable() As CallaRo.CPlottableBase
        Get
            Return moPlottable
        End Get
        Set(ByVal oInfo As CallaRo.CPlottableBase)
            moPlottable = oInfo
        End Set
    End Property

    ''' <summary>
    ''' Reflects the last validation in ParamValue_Changed or ParamEditValue_Leave; the heatmap and
    ''' MTVision text checks don't change it.
    ''' </summary>
    Public ReadOnly Property HasErrors() As Boolean
        Get
            Return mbHasErrors
        End Get
    End Property

    ''' <summary>
    ''' Creates the editor controls and fills the line, color-slot and timeframe lists. A
    ''' CPatternBase parameter whose ParameterEditable is False gets no controls at all, and
    ''' nParamIndex counts only the parameters that do. Positions are set later by ArrangeControls
    ''' and values by SetControls.
    ''' </summary>
    Private Sub InitializeControls(ByVal oPlottable As CallaRo.CPlottableBase)
        Dim oEnumItem As TypeListItem

        Dim nParam As Integer
        Dim nItem As Integer
        Dim nParamType As Integer
        Dim aoEnumIndexes() As Integer = Nothing
        Dim asEnumStrings() As String = Nothing
        Dim nRadioIndex As Integer
        Dim bHave As Boolean
        Dim nParamIndex As Integer

        mbSettingControls = True

        ' ReDim to -1 leaves zero-length arrays. Each ReDim Preserve(Length) below then grows an
        ' array by one, and the new control sits at Length - 1.
        ReDim maoName(-1)
        ReDim maoValueRadio(-1)
        ReDim maoValueBoolean(-1)
        ReDim maoRangeEdit(-1)
        ReDim maoValueRange(-1)
        ReDim manRangeParam(-1)
        ReDim maoValueString(-1)
        ReDim maoValueEnum(-1)

        For nParam = 0 To oPlottable.NumParameters - 1
            If Not TypeOf oPlottable Is CallaRo.CPatternBase OrElse DirectCast(oPlottable, CallaRo.CPatternBase).ParameterEditable(nParam) Then

                ReDim Preserve maoName(maoName.Length)
                maoName(maoName.Length - 1) = New Label
                maoName(maoName.Length - 1).Text = oPlottable.ParameterName(nParam) & ":"
                maoName(maoName.Length - 1).Parent = Me.fraParameters

                ' In heatmap mode each editable parameter gets a radio, which keeps this array
                ' aligned with maoName. Only range-like parameters get a visible, tagged radio.
                ' The Tag counts range-like parameters, so it equals their position in
                ' maoRangeEdit: the same three types create the range controls below.
                If oPlottable.HeatMap Then
                    ReDim Preserve maoValueRadio(maoValueRadio.Length)
                    maoValueRadio(maoValueRadio.Length - 1) = New RadioButton
                    With maoValueRadio(maoValueRadio.Length - 1)
                        .Parent = Me.fraParameters
                        bHave = (oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE) Or _
                                (oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtDEPRECATED) Or _
                                (oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtSELECT2)
                        .Visible = bHave
                        If bHave Then
                            .Tag = nRadioIndex
                            nRadioIndex += 1
                            AddHandler .CheckedChanged, AddressOf HeatmapIndex_Changed
                        End If
                    End With 'oValueRadio
                End If

                Select Case oPlottable.ParameterType(nParam)
                    Case CallaRo.enuParamType.pmtBOOLEAN
                        ReDim Preserve maoValueBoolean(maoValueBoolean.Length)
                        maoValueBoolean(maoValueBoolean.Length - 1) = New CheckBox
                        With maoValueBoolean(maoValueBoolean.Length - 1)
                            ' Checkbox, text and combo tags hold the editable-parameter ordinal,
                            ' which ParameterIndex turns back into the plottable's index.
                            .Tag = nParamIndex
                            .Parent = Me.fraParameters
                            AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                        End With 'oValueBoolean

                    Case CallaRo.enuParamType.pmtRANGE, CallaRo.enuParamType.pmtDEPRECATED, CallaRo.enuParamType.pmtSELECT2
                        ReDim Preserve maoRangeEdit(maoRangeEdit.Length)
                        maoRangeEdit(maoRangeEdit.Length - 1) = New TextBox
                        With maoRangeEdit(maoRangeEdit.Length - 1)
                            .Parent = Me.fraParameters
                            ' Range edit box and scrollbar tags hold the position within the range
                            ' arrays; manRangeParam supplies the ordinal for that position.
                            .Tag = maoRangeEdit.Length - 1
                            AddHandler .Leave, AddressOf ParamEditValue_Leave
                        End With 'oRangeEdit

                        ReDim Preserve maoValueRange(maoValueRange.Length)
                        maoValueRange(maoValueRange.Length - 1) = New HScrollBar
                        With maoValueRange(maoValueRange.Length - 1)
                            ' With a positive display span, pmtRANGE values map onto 100 scroll
                            ' steps through TranslateToScrollValue. The other range-like types
                            ' scroll directly over their display min and max. A zero or negative
                            ' span disables the scrollbar, its edit box and its label, and
                            ' SetControls then leaves that scrollbar's value alone.
                            If (oPlottable.ParameterDisplayMax(nParam) - oPlottable.ParameterDisplayMin(nParam)) > 0 Then
                                .SmallChange = 1
                                .LargeChange = 1
                                If oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE Then
                                    .Minimum = 0
                                    .Maximum = 100
                                Else
                                    .Minimum = oPlottable.ParameterDisplayMin(nParam)
                                    .Maximum = oPlottable.ParameterDisplayMax(nParam)
                                End If
                            Else
                                .Enabled = False
                                maoRangeEdit(maoRangeEdit.Length - 1).Enabled = False
                                maoName(maoName.Length - 1).Enabled = False
                            End If
                            .Tag = maoValueRange.Length - 1
                            .Parent = Me.fraParameters
                            AddHandler .ValueChanged, AddressOf ParamValue_Changed
                        End With 'oValueRange

                        ReDim Preserve manRangeParam(manRangeParam.Length)
                        manRangeParam(manRangeParam.Length - 1) = nParamIndex

                    Case CallaRo.enuParamType.pmtTEXT
                        ReDim Preserve maoValueString(maoValueString.Length)
                        maoValueString(maoValueString.Length - 1) = New TextBox
                        With maoValueString(maoValueString.Length - 1)
                            .Tag = nParamIndex
                            .Parent = Me.fraParameters
                            AddHandler .Leave, AddressOf ParamValue_Changed
                        End With 'oValueString

                    Case CallaRo.enuParamType.pmtSELECT, CallaRo.enuParamType.pmtSELECT3
                        ReDim Preserve maoValueEnum(maoValueEnum.Length)
                        maoValueEnum(maoValueEnum.Length - 1) = New ComboBox
                        With maoValueEnum(maoValueEnum.Length - 1)
                            .Sorted = False
                            .DropDownStyle = ComboBoxStyle.DropDownList
                            ' ParameterDisplayEnum returns the item count and fills both arrays by
                            ' reference. Each combo entry shows its string and keeps its index
                            ' value.
                            nParamType = oPlottable.ParameterDisplayEnum(nParam, aoEnumIndexes, asEnumStrings)
                            For nItem = 0 To nParamType - 1
                                oEnumItem = New TypeListItem(asEnumStrings.GetValue(nItem), aoEnumIndexes.GetValue(nItem))
                                .Items.Add(oEnumItem)
                            Next nItem
                            .Tag = nParamIndex
                            .Parent = Me.fraParameters
                            AddHandler .SelectedIndexChanged, AddressOf ParamValue_Changed
                        End With 'oValueEnum

                    Case Else
                        ' Any other parameter type is rejected; SetControls and ArrangeControls
                        ' carry the same guard.
                        Throw New NotImplementedException("Parameter type " & oPlottable.ParameterType(nParam).ToString & " not implemented.")

                End Select

                nParamIndex += 1
            End If
        Next nParam

        ' AndAlso binds tighter than OrElse, so this reads as (quick and MTVision) or a
        ' heatmap/MarketVision plottable. In that mode the line combo lists three color slots
        ' instead of lines, and width and style are hidden. The handler is attached before
        ' SelectedIndex = 0, so it runs once and loads the low color into lblPickedColor.
        If mbQuick AndAlso mbMTVIsion OrElse (Not oPlottable Is Nothing AndAlso (oPlottable.HeatMap OrElse oPlottable.MarketVision)) Then
            fraLineSettings.Height = cmdChangeColor.Bottom + mnHMARGIN
            If moPlottable.HeatMap Then
                fraLineSettings.Text = modLocalize.TL("Heatmap Color Settings")
            Else
                fraLineSettings.Text = modLocalize.TL("MTVision Color Settings")
            End If
            lblLineName.Text = modLocalize.TL("Value:")
            lblLineWidth.Visible = False
            udLineWidth.Visible = False
            lblLineStyle.Visible = False
            cmbLineStyle.Visible = False
            cmbLineName.Sorted = False
            cmbLineName.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            cmbLineName.Items.Add("Low Color")
            cmbLineName.Items.Add("Middle Color")
            cmbLineName.Items.Add("High Color")
            AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            cmbLineName.SelectedIndex = 0
        ElseIf mbQuick OrElse oPlottable.NumLines > 0 Then
            lblLineStyle.Visible = False
            cmbLineStyle.Visible = True

            With cmbLineStyle
                .Sorted = False
                .DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                .Items.Add(New TypeListItem("Solid", CallaRo.enuLineStyle.lsSolid))
                .Items.Add(New TypeListItem("Dash", CallaRo.enuLineStyle.lsDash))
                .Items.Add(New TypeListItem("Dot", CallaRo.enuLineStyle.lsDot))
                .Items.Add(New TypeListItem("Dash-Dot", CallaRo.enuLineStyle.lsDashDot))
                .Items.Add(New TypeListItem("Dash-Dot-Dot", CallaRo.enuLineStyle.lsDashDotDot))
            End With 'cmbLineStyle

            cmbLineName.Sorted = False
            cmbLineName.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            For nParam = 0 To oPlottable.NumLines - 1
                cmbLineName.Items.Add(oPlottable.LineName(nParam))
            Next nParam

            udLineWidth.Minimum = 1
            udLineWidth.Maximum = 10

            If oPlottable.NumLines > 0 Then
                cmbLineName.SelectedIndex = 0
                ReSetLinePropertyControls(0)
            End If

            AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            AddHandler cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            AddHandler udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged
        End If

        ' Higher timeframes
        cmbTimeframe.Items.Clear()
        ' Seven entries, with index = 3 - Timeframe: 'Current +3' is Timeframe 3, 'Current' is 0
        ' and 'Current -3' is -3. SetControls and cmbTimeframe_SelectedIndexChanged depend on this
        ' order.
        cmbTimeframe.Items.Add(modLocalize.TL("Current +3"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current +2"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current +1"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current -1"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current -2"))
        cmbTimeframe.Items.Add(modLocalize.TL("Current -3"))
    End Sub
    ''' <summary>
    ''' Maps an editable-parameter ordinal to the plottable's parameter index by counting the
    ''' parameters that pass the CPatternBase editable filter. Example: if parameter 1 is not
    ''' editable, ordinal 1 returns 2. An ordinal past the last editable parameter comes back
    ''' unchanged, and for a non-pattern plottable every ordinal maps to itself.
    ''' </summary>
    Private Function ParameterIndex(ByVal nTag As Integer) As Integer
        Dim nTotal As Integer
        Dim nParam As Integer

        For nParam = 0 To moPlottable.NumParameters - 1
            If Not TypeOf moPlottable Is CallaRo.CPatternBase OrElse DirectCast(moPlottable, CallaRo.CPatternBase).ParameterEditable(nParam) Then
                If nTotal = nTag Then
                    Return nParam
                End If
                nTotal += 1
            End If
        Next nParam

        Return nTag
    End Function

    ''' <summary>
    ''' Enables all three line editors, then disables the ones the plottable fixes for this line.
    ''' Color fixes the color only, ColorWidth adds the width, and ColorWidthStyle fixes all three.
    ''' Any other LineProperty value leaves everything enabled.
    ''' </summary>
    Private Sub ReSetLinePropertyControls(ByVal nIndex As Integer)
        cmdChangeColor.Enabled = True
        udLineWidth.Enabled = True
        cmbLineStyle.Enabled = True

        If moPlottable.LineProperty(nIndex) = CallaRo.CPlottableBase.GivenProperty.Color Then
            cmdChangeColor.Enabled = False
        ElseIf moPlottable.LineProperty(nIndex) = CallaRo.CPlottableBase.GivenProperty.ColorWidth Then
            cmdChangeColor.Enabled = False
            udLineWidth.Enabled = False
        ElseIf moPlottable.LineProperty(nIndex) = CallaRo.CPlottableBase.GivenProperty.ColorWidthStyle Then
            cmdChangeColor.Enabled = False
            udLineWidth.Enabled = False
            cmbLineStyle.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Places the parameter controls in columns, then stacks the frames top to bottom. nNextTop
    ''' accumulates so that each visible frame starts 5 pixels below the previous one. The final
    ''' nNextTop becomes the control's height and nMaxWidth its width.
    ''' </summary>
    Private Sub ArrangeControls(ByVal oPlottable As CallaRo.CPlottableBase, ByVal bEditParameters As Boolean, ByVal bEditSymbol As Boolean, ByVal bEditLineStyles As Boolean)

        Dim nParam As Integer
        Dim nBoolean As Integer
        Dim nRangeEdit As Integer
        Dim nString As Integer
        Dim nEnum As Integer
        Dim nWidth As Integer
        Dim nRowHeight As Integer
        Dim nMaxWidth As Integer
        Dim nControlWidth As Integer
        Dim nTop As Integer
        Dim nMaxTop As Integer
        Dim nNextTop As Integer
        Dim bAddTop As Boolean
        Dim bHaveRange As Boolean
        Dim nParamIndex As Integer

        ' Example for the first column: labels sit at 150 - 140 + 10 = 20 and editors at 150,
        ' nWidth = frame width - 160 wide. Each row takes 20 + 5 = 25 pixels, so three parameters
        ' end at nTop = 15 + 75 = 90 and the frame becomes 95 high.
        nMaxWidth = fraParameters.Width
        nControlWidth = 150
        nWidth = fraParameters.Width - mnCONTROL_WIDTH - 20
        nRowHeight = 20
        nTop = mnTOP
        nMaxTop = mnTOP

        For nParam = 0 To oPlottable.NumParameters - 1
            If Not TypeOf oPlottable Is CallaRo.CPatternBase OrElse DirectCast(oPlottable, CallaRo.CPatternBase).ParameterEditable(nParam) Then

                'Calculate the label's position
                maoName(nParamIndex).Left = nControlWidth - mnCONTROL_WIDTH + mnHMARGIN
                maoName(nParamIndex).Top = nTop + 5
                maoName(nParamIndex).Height = mnTOP
                maoName(nParamIndex).Width = 130
                maoName(nParamIndex).Show()

                ' The radio sits left of the label, at x = 5 on the same row.
                If oPlottable.HeatMap Then
                    'Calculate the radio position
                    maoValueRadio(nParamIndex).Left = 5
                    maoValueRadio(nParamIndex).Top = nTop
                    maoValueRadio(nParamIndex).Refresh()
                End If

                Select Case moPlottable.ParameterType(nParam)
                    Case CallaRo.enuParamType.pmtBOOLEAN
                        'Calculate the checkbox's position
                        maoValueBoolean(nBoolean).Left = nControlWidth
                        maoValueBoolean(nBoolean).Top = nTop
                        maoValueBoolean(nBoolean).Height = mnCONTROL_HEIGHT
                        maoValueBoolean(nBoolean).Width = nWidth
                        maoValueBoolean(nBoolean).Show()
                        nBoolean += 1

                    ' A range row is a 35-pixel edit box at the editor column, with the scrollbar
                    ' filling the rest of the width.
                    Case CallaRo.enuParamType.pmtRANGE, CallaRo.enuParamType.pmtDEPRECATED, CallaRo.enuParamType.pmtSELECT2
                        'Calculate the hscrollbar position + value editbox
                        maoValueRange(nRangeEdit).Left = nControlWidth + 35
                        maoValueRange(nRangeEdit).Top = nTop
                        maoValueRange(nRangeEdit).Height = mnCONTROL_HEIGHT
                        maoValueRange(nRangeEdit).Width = nWidth - 35
                        maoValueRange(nRangeEdit).Show()

                        'Calculate the value edit box position
                        maoRangeEdit(nRangeEdit).Left = nControlWidth
                        maoRangeEdit(nRangeEdit).Top = nTop
                        maoRangeEdit(nRangeEdit).Height = 20
                        maoRangeEdit(nRangeEdit).Width = 35
                        maoRangeEdit(nRangeEdit).Show()

                        nRangeEdit += 1
                        bHaveRange = True

                    Case CallaRo.enuParamType.pmtTEXT
                        'Calculate the string editbox's position
                        maoValueString(nString).Left = nControlWidth
                        maoValueString(nString).Top = nTop
                        maoValueString(nString).Height = mnCONTROL_HEIGHT
                        maoValueString(nString).Width = nWidth
                        maoValueString(nString).Show()
                        nString += 1

                    Case CallaRo.enuParamType.pmtSELECT, CallaRo.enuParamType.pmtSELECT3
                        'Calculate the combobox's position
                        maoValueEnum(nEnum).Left = nControlWidth
                        maoValueEnum(nEnum).Top = nTop
                        maoValueEnum(nEnum).Height = mnCONTROL_HEIGHT
                        maoValueEnum(nEnum).Width = nWidth
                        maoValueEnum(nEnum).Show()
                        nEnum += 1

                    Case Else
                        Throw New NotImplementedException("Parameter type " & moPlottable.ParameterType(nParam).ToString & " not implemented.")

                End Select
                ' Both branches give mnCONTROL_HEIGHT, so every row advances 25 pixels; nMaxTop
                ' keeps the deepest row for the frame height.
                nRowHeight = IIf(bHaveRange, mnCONTROL_HEIGHT, mnCONTROL_HEIGHT)
                nTop = nTop + (nRowHeight + mnVMARGIN)
                If nTop > nMaxTop Then nMaxTop = nTop
                bHaveRange = False

                nParamIndex += 1

                ' After every 15th editable parameter a new column starts at the top. It is
                ' shifted 2 * 140 + 20 + 30 = 330 pixels, and the frame widens by the same amount.
                ' The look-ahead skips this when no editable parameter follows, so a count that is
                ' an exact multiple of 15 adds no empty column.
                If nParamIndex Mod mnTOP = 0 Then
                    Dim bEndParameter As Boolean = True
                    For nNextParam As Integer = nParam + 1 To oPlottable.NumParameters - 1
                        If Not TypeOf oPlottable Is CallaRo.CPatternBase OrElse DirectCast(oPlottable, CallaRo.CPatternBase).ParameterEditable(nNextParam) Then
                            bEndParameter = False
                            Exit For
                        End If
                    Next

                    'Calculate the next column position after mnTOP controls
                    If Not bEndParameter Then
                        nTop = mnTOP
                        nControlWidth = nControlWidth + 2 * mnCONTROL_WIDTH + 20 + 30
                        nMaxWidth = nMaxWidth + 2 * mnCONTROL_WIDTH + 20 + 30
                    End If
                End If
            End If
        Next nParam

        'Places the Parameters

        If Not mbQuick AndAlso (oPlottable.NumParameters > 0 AndAlso bEditParameters) Then

            ' The parameter frame shows only outside quick mode, with at least one parameter and
            ' with parameter editing allowed. Otherwise it collapses to zero height and the next
            ' frame starts at mnTOP.
            fraParameters.Visible = True
            fraParameters.Height = nMaxTop + 5
            fraParameters.Width = nMaxWidth
            nNextTop = fraParameters.Top + fraParameters.Height
            bAddTop = True
        Else
            fraParameters.Visible = False
            fraParameters.Height = 0
            nNextTop = mnTOP
        End If

        ' The heatmap or MTVision frame goes directly under the parameter frame, and the MTVision
        ' branch also hides the timeframe combo. A frame not in use keeps zero height at the
        ' parameter frame's bottom, so later Top calculations that use it still land in the right
        ' place.
        If Not mbQuick AndAlso oPlottable.HeatMap Then
            fraHeatmap.Visible = True
            fraHeatmap.Top = fraParameters.Top + fraParameters.Height + 5
            fraMTVision.Visible = False
            fraMTVision.Top = fraParameters.Bottom
            fraMTVision.Height = 0
            nNextTop = fraHeatmap.Top + fraHeatmap.Height

            lblMin.Left = 20
            lblMax.Left = 20
            lblInc.Left = 20
            txtMin.Left = 150
            txtMax.Left = 150
            txtIncrement.Left = 150
            bAddTop = True
        ElseIf oPlottable.MarketVision Then
            fraHeatmap.Visible = False
            fraMTVision.Visible = True
            fraMTVision.Top = fraParameters.Top + fraParameters.Height + 5
            nNextTop = fraMTVision.Top + fraMTVision.Height
            bAddTop = True
            lblTimeFrame.Visible = False
            cmbTimeframe.Visible = False

        Else
            fraHeatmap.Visible = False
            fraHeatmap.Top = fraParameters.Bottom
            fraHeatmap.Height = 0

            fraMTVision.Visible = False
            fraMTVision.Top = fraParameters.Bottom
            fraMTVision.Height = 0
        End If


        'Sets the Line Settings size (Not for Plottables that have only Parameters and not Lines)
        If oPlottable.NumLines > 0 AndAlso bEditLineStyles Then
            ' Line settings go under the MTVision frame, or under the heatmap frame, whose height
            ' is zero unless it is shown. In quick mode, or with no parameters, they take the
            ' heatmap frame's Top without the 5-pixel gap.
            fraLineSettings.Visible = True

            If oPlottable.MarketVision Then
                fraLineSettings.Top = fraMTVision.Top + fraMTVision.Height + 5
            Else
                If Not mbQuick AndAlso oPlottable.NumParameters > 0 Then
                    fraLineSettings.Top = fraHeatmap.Top + fraHeatmap.Height + 5
                Else
                    fraLineSettings.Top = fraHeatmap.Top
                End If
            End If

            nNextTop = fraLineSettings.Top + fraLineSettings.Height
        Else
            fraLineSettings.Visible = False
        End If

        'Sets the Symbol and Timeframe Setting Controls
        If mbQuick OrElse (TypeOf oPlottable Is CallaRo.INSIndicator OrElse TypeOf oPlottable Is CallaRo.IOTSystem) And bEditParameters And bEditSymbol Then
            ' The condition above parses as mbQuick OrElse ((indicator or system) And
            ' bEditParameters And bEditSymbol), because And binds tighter than OrElse. The symbol
            ' and higher-timeframe frames are placed here. In quick mode this branch always runs
            ' and sets bAddTop False, so the message frame is never shown there.
            fraSymbol.Visible = True
            fraSymbol.Top = nNextTop + 5
            nNextTop = fraSymbol.Top + fraSymbol.Height

            fraHigherTimeframes.Visible = True
            fraHigherTimeframes.Top = nNextTop + 5
            nNextTop = fraHigherTimeframes.Top + fraHigherTimeframes.Height

            ' Sets the Error/Warning Control
            bAddTop = Not mbQuick
        Else
            fraHigherTimeframes.Visible = False
            fraSymbol.Visible = False
        End If

        ' Outside quick mode bAddTop is True once any editable frame was placed, and the message
        ' frame then closes the stack.
        If bAddTop Then
            fraMessage.Visible = True
            fraMessage.Top = nNextTop + 5
            nNextTop = fraMessage.Top + fraMessage.Height
        Else
            fraMessage.Visible = False
        End If

        Me.Height = nNextTop
        Me.Width = nMaxWidth
    End Sub

    ''' <summary>
    ''' Loads the plottable's current values into the controls. Each control's change handler is
    ''' detached around its assignment and reattached afterwards, so loading neither writes values
    ''' back nor raises events. Handlers wired with Handles test mbSettingControls instead, and it
    ''' is cleared at the end. Parameter values are skipped in quick mode, where the controls exist
    ''' but ArrangeControls hides their frame.
    ''' </summary>
    Private Sub SetControls(ByVal oPlottable As CallaRo.CPlottableBase)
        Dim nParam As Integer
        Dim nBoolean As Integer
        Dim nRangeEdit As Integer
        Dim nString As Integer
        Dim nEnum As Integer
        Dim nItem As Integer
        Dim nParamIndex As Integer
        Dim aoEnumIndexes() As Integer = Nothing
        Dim asEnumStrings() As String = Nothing
        Dim nParamsType As Integer
        Dim bHaveRadio As Boolean

        mbSettingControls = True

        If Not mbQuick Then
            For nParam = 0 To oPlottable.NumParameters - 1
                If Not TypeOf oPlottable Is CallaRo.CPatternBase OrElse DirectCast(oPlottable, CallaRo.CPatternBase).ParameterEditable(nParam) Then
                    Select Case oPlottable.ParameterType(nParam)
                        Case CallaRo.enuParamType.pmtBOOLEAN
                            With maoValueBoolean(nBoolean)
                                RemoveHandler .CheckedChanged, AddressOf ParamValue_Changed
                                ' Any nonzero value checks the box; ParamValue_Changed stores a
                                ' checked box as CSng(True), which is -1.
                                .Checked = oPlottable.ParameterValue(nParam) <> 0
                                AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                            End With

                            nBoolean += 1

                        Case CallaRo.enuParamType.pmtRANGE, CallaRo.enuParamType.pmtDEPRECATED, CallaRo.enuParamType.pmtSELECT2
                            'Set the value edit box text
                            With maoRangeEdit(nRangeEdit)
                                RemoveHandler .Leave, AddressOf ParamEditValue_Leave
                                ' pmtRANGE shows two decimals; the other range-like types show
                                ' whole numbers.
                                If oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE Then
                                    .Text = Format(oPlottable.ParameterValue(nParam), "0.00")
                                Else
                                    .Text = Format(oPlottable.ParameterValue(nParam), "0")
                                End If
                                AddHandler .Leave, AddressOf ParamEditValue_Leave
                            End With

                            'Set the hscrollbar value
                            With maoValueRange(nRangeEdit)
                                ' Only scrollbars with a positive display span are set, matching
                                ' the ones InitializeControls enabled. Other types are clamped
                                ' into the scrollbar's range. Example: with display min 5 and max
                                ' 50, a value of 60 puts the scrollbar at 50 while the edit box
                                ' still shows 60.
                                If (oPlottable.ParameterDisplayMax(nParam) - oPlottable.ParameterDisplayMin(nParam)) > 0 Then
                                    RemoveHandler .ValueChanged, AddressOf ParamValue_Changed
                                    If oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE Then
                                        .Value = TranslateToScrollValue(oPlottable.ParameterDisplayMin(nParam), oPlottable.ParameterDisplayMax(nParam), oPlottable.ParameterValue(nParam), .Maximum)
                                    Else
                                        If CInt(oPlottable.ParameterValue(nParam)) < CInt(oPlottable.ParameterDisplayMin(nParam)) Then
                                            .Value = oPlottable.ParameterDisplayMin(nParam)
                                        ElseIf CInt(oPlottable.ParameterValue(nParam)) > CInt(oPlottable.ParameterDisplayMax(nParam)) Then
                                            .Value = oPlottable.ParameterDisplayMax(nParam)
                                        Else
                                            .Value = oPlottable.ParameterValue(nParam)
                                        End If
                                    End If
                                    AddHandler .ValueChanged, AddressOf ParamValue_Changed
                                End If
                            End With

                            nRangeEdit += 1

                        Case CallaRo.enuParamType.pmtTEXT
                            With maoValueString(nString)
                                RemoveHandler .Leave, AddressOf ParamValue_Changed
                                .Text = oPlottable.ParameterValueString(nParam)
                                AddHandler .Leave, AddressOf ParamValue_Changed
                            End With
                            nString += 1
                        Case CallaRo.enuParamType.pmtSELECT, CallaRo.enuParamType.pmtSELECT3
                            With maoValueEnum(nEnum)
                                RemoveHandler .SelectedIndexChanged, AddressOf ParamValue_Changed

                                nParamsType = oPlottable.ParameterDisplayEnum(nParam, aoEnumIndexes, asEnumStrings)
                                For nItem = 0 To nParamsType - 1
                                    ' Selects the item whose index value matches. If none matches
                                    ' and the combo still has no selection, the first item is
                                    ' chosen; this isn't written back, because the handler is
                                    ' detached.
                                    If oPlottable.ParameterValue(nParam) = CSng(aoEnumIndexes.GetValue(nItem)) Then
                                        .SelectedIndex = nItem
                                    End If
                                Next nItem
                                If .SelectedIndex < 0 Then
                                    .SelectedIndex = 0
                                End If

                                AddHandler .SelectedIndexChanged, AddressOf ParamValue_Changed
                            End With 'maoValueEnum(nEnum)

                            nEnum += 1
                        Case Else
                            Throw New NotImplementedException("Parameter type " & oPlottable.ParameterType(nParam).ToString & " not implemented.")

                    End Select
                    nParamIndex += 1
                End If
            Next nParam
        End If

        ' RemoveHandler on a handler that isn't attached does nothing, so the first call in effect
        ' adds ParamValue_Changed to the radios. A radio change then also reaches the heatmap
        ' branch of ParamValue_Changed. The stored HeatmapParameterIndex is checked only when it
        ' names a range-like parameter; otherwise the first range-like parameter becomes the
        ' heatmap parameter.
        If oPlottable.HeatMap Then
            'Set the positions for these parameters
            For nParam = 0 To oPlottable.NumParameters - 1
                With maoValueRadio(nParam)
                    RemoveHandler .CheckedChanged, AddressOf ParamValue_Changed
                    If nParam = oPlottable.HeatmapParameterIndex Then
                        If oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE OrElse oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtDEPRECATED OrElse oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtSELECT2 Then
                            maoValueRadio(nParam).Checked = True
                            bHaveRadio = True
                        End If
                    End If
                    AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                End With
            Next nParam

            If Not bHaveRadio Then
                For nParam = 0 To oPlottable.NumParameters - 1
                    If oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE OrElse oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtDEPRECATED OrElse oPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtSELECT2 Then
                        oPlottable.HeatmapParameterIndex = nParam
                        maoValueRadio(nParam).Checked = True
                        Exit For
                    End If
                Next nParam
            End If

            ' The heatmap bounds are loaded with their Leave handler detached. The TextChanged
            ' validators still run on these assignments and may update lblMessage.
            RemoveHandler txtMin.Leave, AddressOf ParamValue_Changed
            txtMin.Text = moPlottable.HeatmapParameterMinimum.ToString
            AddHandler txtMin.Leave, AddressOf ParamValue_Changed

            RemoveHandler txtMax.Leave, AddressOf ParamValue_Changed
            txtMax.Text = moPlottable.HeatmapParameterMaximum.ToString
            AddHandler txtMax.Leave, AddressOf ParamValue_Changed

            RemoveHandler txtIncrement.Leave, AddressOf ParamValue_Changed
            txtIncrement.Text = moPlottable.HeatmapParameterIncrement.ToString
            AddHandler txtIncrement.Leave, AddressOf ParamValue_Changed

            ' The low color is shown to match the combo's first slot.
            RemoveHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            lblPickedColor.BackColor = moPlottable.HeatmapLowColor
            AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
        ElseIf oPlottable.MarketVision Then

            ' The bin-method options are updated with ParamValue_Changed detached, because
            ' checking one unchecks another and both would fire.
            RemoveHandler optMTVAutomatic.CheckedChanged, AddressOf ParamValue_Changed
            RemoveHandler optMTVEqualBinSize.CheckedChanged, AddressOf ParamValue_Changed
            RemoveHandler OptMTVCustomBoundaries.CheckedChanged, AddressOf ParamValue_Changed
            Select Case moPlottable.MTVBinMethod
                Case CallaRo.enuMTVisionBinMethod.AUTOMATIC
                    optMTVAutomatic.Checked = True
                Case CallaRo.enuMTVisionBinMethod.EQUAL_BIN_SIZE
                    optMTVEqualBinSize.Checked = True
                Case CallaRo.enuMTVisionBinMethod.CUSTOM_BOUNDARIES
                    OptMTVCustomBoundaries.Checked = True
            End Select
            AddHandler optMTVAutomatic.CheckedChanged, AddressOf ParamValue_Changed
            AddHandler optMTVEqualBinSize.CheckedChanged, AddressOf ParamValue_Changed
            AddHandler OptMTVCustomBoundaries.CheckedChanged, AddressOf ParamValue_Changed

            RemoveHandler txtMTVLow.Leave, AddressOf ParamValue_Changed
            txtMTVLow.Text = moPlottable.MTVBinMinimum.ToString
            AddHandler txtMTVLow.Leave, AddressOf ParamValue_Changed

            RemoveHandler txtMTVHigh.Leave, AddressOf ParamValue_Changed
            txtMTVHigh.Text = moPlottable.MTVBinMaximum.ToString
            AddHandler txtMTVHigh.Leave, AddressOf ParamValue_Changed

            RemoveHandler txtMTVBins.Leave, AddressOf ParamValue_Changed
            txtMTVBins.Text = moPlottable.MTVBinNumbers.ToString
            AddHandler txtMTVBins.Leave, AddressOf ParamValue_Changed

            RemoveHandler txtMTVCustomBoundaries.Leave, AddressOf ParamValue_Changed
            ' MTVBinCustom is copied only when set, so a Nothing value leaves whatever text the
            ' box already holds.
            If Not moPlottable.MTVBinCustom Is Nothing Then
                txtMTVCustomBoundaries.Text = moPlottable.MTVBinCustom.ToString
            End If
            AddHandler txtMTVCustomBoundaries.Leave, AddressOf ParamValue_Changed


            RemoveHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            lblPickedColor.BackColor = moPlottable.HeatmapLowColor
            AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
        ElseIf (mbQuick OrElse oPlottable.NumLines > 0) AndAlso cmbLineName.SelectedIndex >= 0 Then
            RemoveHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            RemoveHandler cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            RemoveHandler udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged

            lblPickedColor.BackColor = moPlottable.LineColor(cmbLineName.SelectedIndex)
            udLineWidth.Value = Math.Max(udLineWidth.Minimum, Math.Min(udLineWidth.Maximum, CDec(moPlottable.LineWidth(cmbLineName.SelectedIndex))))
            cmbLineStyle.SelectedIndex = moPlottable.LineStyle(cmbLineName.SelectedIndex)

            AddHandler cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            AddHandler cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            AddHandler udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged
        End If

        txtSymbol.Text = oPlottable.Symbol

        ' Set current higher timeframe in combo
        Me.cmbTimeframe.SelectedIndex = 3 - oPlottable.Timeframe
        ' The combo was just set to 3 - Timeframe; for example, Timeframe 1 selects 'Current +1'
        ' at index 2. That assignment runs cmbTimeframe_SelectedIndexChanged, which writes the
        ' same timeframe back and sets the option enablement. mbSettingControls suppresses its
        ' event, and the enablement is overwritten below. An unknown method falls back to the
        ' align option.
        Select Case oPlottable.TimeframeMethod
            Case CallaRo.enuHigherTimeframesMethod.htmTRANSPOSENEXT
                Me.optAlignHigherTimeframes.Checked = True
            Case CallaRo.enuHigherTimeframesMethod.htmPREVFULLBAR
                Me.optUsePreviousFullBar.Checked = True
            Case Else
                Me.optAlignHigherTimeframes.Checked = True
        End Select

        ' Only CIndicatorBase plottables get timeframe controls, and only when SupportsTimeframe
        ' is set. The method options are enabled when Timeframe is above 0 or the plottable is
        ' MarketVision. The timeframe combo and the caption mentioning it appear only for
        ' non-MarketVision plottables.
        If TypeOf oPlottable Is CallaRo.CIndicatorBase Then
            ' We offer higher timeframes capability only if the indicator is running on the current timeframe
            Me.optAlignHigherTimeframes.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe
            Me.optUsePreviousFullBar.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe
            Me.fraHigherTimeframes.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe
            Me.lblTimeFrame.Visible = oPlottable.SupportsTimeframe AndAlso Not oPlottable.MarketVision
            Me.cmbTimeframe.Visible = oPlottable.SupportsTimeframe AndAlso Not oPlottable.MarketVision
            If oPlottable.SupportsTimeframe AndAlso Not oPlottable.MarketVision Then
                fraSymbol.Text = modLocalize.TL("Symbol and Timeframe")
            Else
                fraSymbol.Text = modLocalize.TL("Symbol")
            End If
        Else
            Me.optAlignHigherTimeframes.Enabled = False
            Me.optUsePreviousFullBar.Enabled = False
            Me.fraHigherTimeframes.Enabled = False
            Me.lblTimeFrame.Visible = False
            Me.cmbTimeframe.Visible = False
        End If

        ' Cleared last, so handlers wired through Handles act on user changes again.
        mbSettingControls = False

    End Sub

    ''' <summary>
    ''' Opens the color dialog on the current color and, on OK, writes the choice to the target the
    ''' mode selects. A fulcrum record takes it as a Win32 color. Heatmap and MarketVision
    ''' plottables take it in one of three color slots, by combo position. Otherwise it becomes the
    ''' selected line's color.
    ''' </summary>
    Private Sub cmdChangeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeColor.Click
        Dim oResult As DialogResult
        dlgColor.Color = lblPickedColor.BackColor
        oResult = dlgColor.ShowDialog(Me)
        If oResult = DialogResult.OK Then
            lblPickedColor.BackColor = dlgColor.Color


            If mbFulcrum Then
                matFulcrumInfo(cmbLineName.SelectedIndex).nColor = ColorTranslator.ToWin32(dlgColor.Color)
            ElseIf moPlottable.HeatMap OrElse moPlottable.MarketVision Then
                Select Case cmbLineName.SelectedIndex
                    Case 0
                        moPlottable.HeatmapLowColor = dlgColor.Color
                    Case 1
                        moPlottable.HeatmapMiddleColor = dlgColor.Color
                    Case 2
                        moPlottable.HeatmapHighColor = dlgColor.Color
                End Select
            Else

                moPlottable.LineColor(cmbLineName.SelectedIndex) = dlgColor.Color

            End If
            RaiseEvent DisplaySettingsChanged()
        End If
    End Sub

    ''' <summary>
    ''' Shows the stored settings of the newly selected line or color slot. The width and style
    ''' handlers stay attached here, so when the new line's width or style differs from the one
    ''' shown, they run. They write the displayed value back to the new line and raise
    ''' DisplaySettingsChanged. Widths are clamped to 1 to 10 first, so the up-down control accepts
    ''' them.
    ''' </summary>
    Private Sub cmbLineName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nWidth As Short

        If mbFulcrum Then
            lblPickedColor.BackColor = ColorTranslator.FromWin32(matFulcrumInfo(cmbLineName.SelectedIndex).nColor)
            udLineWidth.Value = matFulcrumInfo(cmbLineName.SelectedIndex).nWidth
            cmbLineStyle.SelectedIndex = matFulcrumInfo(cmbLineName.SelectedIndex).nStyle
        Else
            If moPlottable.HeatMap OrElse moPlottable.MarketVision Then
                Select Case cmbLineName.SelectedIndex
                    Case 0
                        lblPickedColor.BackColor = moPlottable.HeatmapLowColor
                    Case 1
                        lblPickedColor.BackColor = moPlottable.HeatmapMiddleColor
                    Case 2
                        lblPickedColor.BackColor = moPlottable.HeatmapHighColor
                End Select
            Else
                lblPickedColor.BackColor = moPlottable.LineColor(cmbLineName.SelectedIndex)
                nWidth = moPlottable.LineWidth(cmbLineName.SelectedIndex)
                If nWidth < udLineWidth.Minimum Then
                    nWidth = udLineWidth.Minimum
                End If
                If nWidth > udLineWidth.Maximum Then
                    nWidth = udLineWidth.Maximum
                End If
                udLineWidth.Value = nWidth
                cmbLineStyle.SelectedIndex = moPlottable.LineStyle(cmbLineName.SelectedIndex)
                ' Runs after the values are shown, so any editor the plottable fixes for this line
                ' ends up disabled.
                ReSetLinePropertyControls(cmbLineName.SelectedIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fulcrum mode stores the list position; otherwise the selected TypeListItem's nValue goes to
    ''' the selected line.
    ''' </summary>
    Private Sub cmbLineStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oItem As TypeListItem

        If mbFulcrum Then
            matFulcrumInfo(cmbLineName.SelectedIndex).nStyle = cmbLineStyle.SelectedIndex
        Else
            oItem = cmbLineStyle.Items(cmbLineStyle.SelectedIndex)
            moPlottable.LineStyle(cmbLineName.SelectedIndex) = oItem.nValue
        End If

        RaiseEvent DisplaySettingsChanged()
    End Sub

    ''' <summary>
    ''' The up-down control's 1 to 10 limits bound the width stored in either target.
    ''' </summary>
    Private Sub udLineWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If mbFulcrum Then
            matFulcrumInfo(cmbLineName.SelectedIndex).nWidth = udLineWidth.Value
        Else
            moPlottable.LineWidth(cmbLineName.SelectedIndex) = udLineWidth.Value
        End If
        RaiseEvent DisplaySettingsChanged()
    End Sub

    ''' <summary>
    ''' Tag is the radio's position among range-like parameters, so it indexes maoRangeEdit and
    ''' maoValueRange directly. manRangeParam gives the ordinal used for the radio array. Checking a
    ''' radio disables that parameter's edit box and scrollbar. The radio it replaces also fires on
    ''' being unchecked and re-enables its own.
    ''' </summary>
    Private Sub HeatmapIndex_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nParamIndex As Integer
        Dim nParam As Integer

        If Not TypeOf sender Is System.Windows.Forms.RadioButton Then Return
        nParamIndex = DirectCast(sender, System.Windows.Forms.RadioButton).Tag
        If nParamIndex < 0 Then Return
        nParam = manRangeParam(nParamIndex)

        maoRangeEdit(nParamIndex).Enabled = Not maoValueRadio(nParam).Checked
        maoValueRange(nParamIndex).Enabled = Not maoValueRadio(nParam).Checked

    End Sub

    ''' <summary>
    ''' Common handler for parameter editors and for the heatmap/MTVision inputs. A parameter editor
    ''' resolves to a plottable index nParam and a new value. Anything else, including radios,
    ''' option buttons and the heatmap/MTVision text boxes, leaves nParam at -1 and takes the
    ''' bulk-copy branch.
    ''' </summary>
    Private Sub ParamValue_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nParam As Integer = -1
        Dim nParamIndex As Integer
        Dim nTotal As Integer
        Dim nChange As Single
        Dim sString As String = ""
        Dim sMessage As String = ""
        If TypeOf sender Is System.Windows.Forms.HScrollBar Then
            nParamIndex = DirectCast(sender, HScrollBar).Tag
            ' A scrollbar's Tag is its range-array position: manRangeParam gives the editable
            ' ordinal, and ParameterIndex gives the plottable index. The edit box beside it is
            ' updated to mirror the new value.
            nParam = ParameterIndex(manRangeParam(nParamIndex))

            If moPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE Then
                ' Example: display min 2, max 4, scroll value 50 of 100 gives 2 + 50 * (2 / 100) =
                ' 3.00.
                nChange = TranslateScrollValue(moPlottable.ParameterDisplayMin(nParam), moPlottable.ParameterDisplayMax(nParam), DirectCast(sender, HScrollBar).Value, DirectCast(sender, HScrollBar).Maximum)
                maoRangeEdit(nParamIndex).Text = Format(nChange, "0.00")
            Else
                nChange = DirectCast(sender, HScrollBar).Value
                maoRangeEdit(nParamIndex).Text = Format(nChange, "0")
            End If
            maoRangeEdit(nParamIndex).Refresh()
            ' Converted to the editable ordinal, because maoName is indexed by ordinal in the
            ' validation step below.
            nParamIndex = manRangeParam(nParamIndex)

        ElseIf TypeOf sender Is System.Windows.Forms.CheckBox Then
            nParamIndex = DirectCast(sender, CheckBox).Tag
            ' CSng of a Boolean gives -1 for True and 0 for False; SetControls treats any nonzero
            ' value as checked.
            nChange = CSng(DirectCast(sender, CheckBox).Checked)
            nParam = ParameterIndex(nParamIndex)
        ElseIf TypeOf sender Is System.Windows.Forms.ComboBox Then
            nParamIndex = DirectCast(sender, ComboBox).Tag
            ' The stored value is the item's nValue from ParameterDisplayEnum, not its list
            ' position.
            nChange = DirectCast(DirectCast(sender, ComboBox).Items(DirectCast(sender, ComboBox).SelectedIndex), TypeListItem).nValue
            nParam = ParameterIndex(nParamIndex)

        ElseIf TypeOf sender Is System.Windows.Forms.TextBox Then
            ' Heatmap and MTVision parameters are handled below
            If Not sender Is txtMin AndAlso Not sender Is txtMax AndAlso Not sender Is txtIncrement AndAlso Not sender Is txtMTVLow AndAlso Not sender Is txtMTVHigh AndAlso Not sender Is txtMTVBins AndAlso Not sender Is txtMTVCustomBoundaries Then
                nParamIndex = DirectCast(sender, TextBox).Tag
                sString = DirectCast(sender, TextBox).Text
                nParam = ParameterIndex(nParamIndex)
            End If
        Else
        End If

        ' No parameter editor fired, so all heatmap or MTVision inputs are copied into the
        ' plottable at once. Numeric inputs are copied only when IsNumeric accepts them, so
        ' invalid text leaves the previous value in place, and the TextChanged validators explain
        ' why. The custom boundaries go over as raw text.
        If nParam < 0 Then
            ' Check whether a Heatmap is changed
            If moPlottable.HeatMap Then
                For nParamIndex = 0 To moPlottable.NumParameters - 1
                    If maoValueRadio(nParamIndex).Checked Then
                        moPlottable.HeatmapParameterIndex = nParamIndex
                    End If
                Next nParamIndex

                If IsNumeric(txtMin.Text) Then
                    moPlottable.HeatmapParameterMinimum = txtMin.Text
                End If

                If IsNumeric(txtMax.Text) Then
                    moPlottable.HeatmapParameterMaximum = txtMax.Text
                End If

                If IsNumeric(txtIncrement.Text) Then
                    moPlottable.HeatmapParameterIncrement = txtIncrement.Text
                End If
            ElseIf moPlottable.MarketVision Then
                ' Select Case True takes the first checked option; with none checked, the method
                ' stays as it was.
                Select Case True
                    Case optMTVAutomatic.Checked
                        moPlottable.MTVBinMethod = CallaRo.enuMTVisionBinMethod.AUTOMATIC
                    Case optMTVEqualBinSize.Checked
                        moPlottable.MTVBinMethod = CallaRo.enuMTVisionBinMethod.EQUAL_BIN_SIZE
                    Case OptMTVCustomBoundaries.Checked
                        moPlottable.MTVBinMethod = CallaRo.enuMTVisionBinMethod.CUSTOM_BOUNDARIES
                End Select

                If IsNumeric(txtMTVLow.Text) Then
                    moPlottable.MTVBinMinimum = txtMTVLow.Text
                End If

                If IsNumeric(txtMTVHigh.Text) Then
                    moPlottable.MTVBinMaximum = txtMTVHigh.Text
                End If

                If IsNumeric(txtMTVBins.Text) Then
                    moPlottable.MTVBinNumbers = txtMTVBins.Text
                End If

                moPlottable.MTVBinCustom = txtMTVCustomBoundaries.Text
            End If

            Exit Sub
        Else
            If moPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtTEXT Then
                moPlottable.ParameterValueString(nParam) = sString
            Else
                moPlottable.ParameterValue(nParam) = nChange
            End If
            ' On failure only the changed parameter's label turns red. On success every editable
            ' label is reset, with nTotal counting editable parameters so the label index matches.
            ' Only success raises ParamChanged, but a value that fails validation still stays in
            ' the plottable.
            If Not moPlottable.ValidParameters(sMessage) Then
                maoName(nParamIndex).ForeColor = Drawing.Color.Red
                fraMessage.ForeColor = Drawing.Color.Red
                lblMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                lblMessage.Text = sMessage
                mbHasErrors = True
            Else
                For nParamIndex = 0 To moPlottable.NumParameters - 1
                    If Not TypeOf moPlottable Is CallaRo.CPatternBase OrElse DirectCast(moPlottable, CallaRo.CPatternBase).ParameterEditable(nParamIndex) Then
                        maoName(nTotal).ForeColor = System.Windows.Forms.Control.DefaultForeColor
                        nTotal += 1
                    End If
                Next nParamIndex
                fraMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                lblMessage.Text = modLocalize.TL("NONE")
                mbHasErrors = False
                RaiseEvent ParamChanged(nParam)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Commits a value typed into a range-like parameter's edit box when it loses focus, then moves
    ''' the scrollbar to match. Tag is the range-array position, as for the scrollbar. Non-numeric
    ''' text marks the label red and returns without touching the plottable.
    ''' </summary>
    Private Sub ParamEditValue_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nParamIndex As Integer
        Dim nTotal As Integer
        Dim nParam As Integer
        Dim sMessage As String = ""
        Dim nScrollValue As Integer
        Dim fNewValue As Single
        Dim sNewValue As String

        If TypeOf sender Is System.Windows.Forms.TextBox Then
            nParamIndex = DirectCast(sender, TextBox).Tag
            nParam = ParameterIndex(manRangeParam(nParamIndex))
            sNewValue = DirectCast(sender, TextBox).Text
        Else
            Throw New NotImplementedException("Parameter type not implemeneted.")
        End If

        Select Case moPlottable.ParameterType(nParam)
            Case CallaRo.enuParamType.pmtRANGE, CallaRo.enuParamType.pmtDEPRECATED, CallaRo.enuParamType.pmtSELECT2
                ' Validate New Value
                If Not IsNumeric(sNewValue) Then
                    fraMessage.ForeColor = Drawing.Color.Red
                    lblMessage.Text = "Please enter a valid number for " & moPlottable.ParameterName(nParam) & "."
                    lblMessage.ForeColor = Control.DefaultForeColor
                    ' manRangeParam yields the editable ordinal, which is the index used for
                    ' maoName.
                    maoName(manRangeParam(nParamIndex)).ForeColor = Drawing.Color.Red
                    mbHasErrors = True
                    Exit Sub
                Else
                    fNewValue = Single.Parse(sNewValue)
                End If

            Case Else
                Throw New NotImplementedException("Parameter type not implemeneted.")
        End Select

        ' An exact Single comparison: retyping the same number changes nothing and raises no
        ' event.
        If moPlottable.ParameterValue(nParam) = fNewValue Then Exit Sub

        moPlottable.ParameterValue(nParam) = fNewValue

        If Not moPlottable.ValidParameters(sMessage) Then
            fraMessage.ForeColor = Drawing.Color.Red
            lblMessage.Text = sMessage
            lblMessage.ForeColor = Control.DefaultForeColor
            maoName(manRangeParam(nParamIndex)).ForeColor = Drawing.Color.Red
            mbHasErrors = True
        Else
            ' The scrollbar moves with ParamValue_Changed detached. Otherwise it would rewrite the
            ' edit box and the parameter from the rounded scroll position: for pmtRANGE with min 0
            ' and max 10, typing 2.53 gives position 25, which maps back to 2.50. Integer types
            ' are clamped into the scrollbar's minimum and maximum.
            RemoveHandler maoValueRange(nParamIndex).ValueChanged, AddressOf ParamValue_Changed
            If moPlottable.ParameterType(nParam) = CallaRo.enuParamType.pmtRANGE Then
                nScrollValue = TranslateToScrollValue(moPlottable.ParameterDisplayMin(nParam), moPlottable.ParameterDisplayMax(nParam), fNewValue, maoValueRange(nParamIndex).Maximum)
            Else
                nScrollValue = fNewValue
            End If
            If nScrollValue < maoValueRange(nParamIndex).Minimum Then
                maoValueRange(nParamIndex).Value = maoValueRange(nParamIndex).Minimum
            ElseIf nScrollValue > maoValueRange(nParamIndex).Maximum Then
                maoValueRange(nParamIndex).Value = maoValueRange(nParamIndex).Maximum
            Else
                maoValueRange(nParamIndex).Value = nScrollValue
            End If
            AddHandler maoValueRange(nParamIndex).ValueChanged, AddressOf ParamValue_Changed

            For nParamIndex = 0 To moPlottable.NumParameters - 1
                If Not TypeOf moPlottable Is CallaRo.CPatternBase OrElse DirectCast(moPlottable, CallaRo.CPatternBase).ParameterEditable(nParamIndex) Then
                    maoName(nTotal).ForeColor = Control.DefaultForeColor
                    nTotal += 1
                End If
            Next nParamIndex
            fraMessage.ForeColor = Control.DefaultForeColor
            lblMessage.Text = modLocalize.TL("NONE")
            mbHasErrors = False
            RaiseEvent ParamChanged(nParam)
        End If

    End Sub

    ''' <summary>
    ''' The comparison ignores case, so changing only the letter case neither uppercases the text
    ''' nor raises SymbolChanged. A new symbol is stored uppercased, with empty country and exchange
    ''' and type -1.
    ''' </summary>
    Private Sub txtSymbol_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSymbol.Leave
        If String.Compare(moPlottable.Symbol, txtSymbol.Text, True) = 0 Then Return

        txtSymbol.Text = txtSymbol.Text.ToUpper()
        moPlottable.SetSymbol(txtSymbol.Text, "", "", -1)
        RaiseEvent SymbolChanged()
    End Sub

    ''' <summary>
    ''' Validates the heatmap range as the user types and stops at the first failure: all three
    ''' numeric, maximum above minimum, positive increment, and 1 to 100 steps, where steps =
    ''' Floor((max - min) / increment). Example: min 10, max 20, increment 0.05 gives 200 steps and
    ''' is rejected; increment 2 gives 5. It only sets lblMessage, while ParamValue_Changed copies
    ''' the values on Leave.
    ''' </summary>
    Private Sub txtHeatmapParameter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMin.TextChanged, txtMax.TextChanged, txtIncrement.TextChanged
        Dim sMessage As String = ""
        Dim bHasMessage As Boolean

        If moPlottable Is Nothing Then Exit Sub
        If Not moPlottable.HeatMap Then Exit Sub

        ' The message is cleared only if the previous text looked like one of these heatmap
        ' messages, so messages from parameter validation are left alone.
        bHasMessage = lblMessage.Text.Contains("Heatmap Parameter")

        If Not IsNumeric(txtMin.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for Minimum Heatmap Parameter.")
        End If
        If sMessage.Length = 0 AndAlso Not IsNumeric(txtMax.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for Maximum Heatmap Parameter.")
        End If
        If sMessage.Length = 0 AndAlso Not IsNumeric(txtIncrement.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for Increment Heatmap Parameter.")
        End If
        If sMessage.Length = 0 AndAlso CSng(txtMax.Text) <= CSng(txtMin.Text) Then
            sMessage = modLocalize.TL("Maximum Heatmap Parameter must be greater than Minimum Heatmap Parameter.")
        End If
        If sMessage.Length = 0 AndAlso CSng(txtIncrement.Text) <= 0 Then
            sMessage = modLocalize.TL("Increment Heatmap Parameter must be positive.")
        End If
        If sMessage.Length = 0 AndAlso System.Math.Floor((CSng(txtMax.Text) - CSng(txtMin.Text)) / CSng(txtIncrement.Text)) < 1 Then
            sMessage = modLocalize.TL("Not enough iterations. Increment Heatmap Parameter is too large.")
        End If
        If sMessage.Length = 0 AndAlso System.Math.Floor((CSng(txtMax.Text) - CSng(txtMin.Text)) / CSng(txtIncrement.Text)) > 100 Then
            sMessage = modLocalize.TL("Too many iterations. Increment Heatmap Parameter is too small.")
        End If

        If sMessage.Length > 0 Then
            lblMessage.Text = sMessage
        ElseIf bHasMessage Then
            lblMessage.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern for MTVision bins: low and high numeric, high above low, and a bin
    ''' count above 2 and at most 100. The custom boundaries are checked next, even when a different
    ''' bin method is selected.
    ''' </summary>
    Private Sub txtMTVisionParameter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMTVLow.TextChanged, txtMTVHigh.TextChanged, txtMTVBins.TextChanged, txtMTVCustomBoundaries.TextChanged
        Dim sMessage As String = ""
        Dim bHasMessage As Boolean
        Dim arBoundaries As String()
        Dim i As Integer
        Dim prevBound As Single

        If moPlottable Is Nothing Then Exit Sub
        If Not moPlottable.MarketVision Then Exit Sub

        bHasMessage = lblMessage.Text.Contains("MTVision Parameter")

        If Not IsNumeric(txtMTVLow.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for Low Bin MTVision Parameter.")
        End If
        If sMessage.Length = 0 AndAlso Not IsNumeric(txtMTVHigh.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for High Bin MTVision Parameter.")
        End If
        If sMessage.Length = 0 AndAlso Not IsNumeric(txtMTVBins.Text) Then
            sMessage = modLocalize.TL("Please enter a valid number for Bins MTVision Parameter.")
        End If
        If sMessage.Length = 0 AndAlso CSng(txtMTVHigh.Text) <= CSng(txtMTVLow.Text) Then
            sMessage = modLocalize.TL("High Bin MTVision Parameter must be greater than Low Bin MTVision Parameter.")
        End If
        If sMessage.Length = 0 AndAlso CSng(txtMTVBins.Text) <= 2 Then
            sMessage = modLocalize.TL("Bins MTVision Parameter must be greater than two.")
        End If
        If sMessage.Length = 0 AndAlso CSng(txtMTVBins.Text) > 100 Then
            sMessage = modLocalize.TL("Bins MTVision Parameter must be less or equal to 100.")
        End If
        If sMessage.Length = 0 Then
            ' String.Split returns at least one element, so empty text gives one piece and fails
            ' the two-boundary rule. Each piece must be numeric and strictly greater than the one
            ' before: '1,5,3' fails at 3, and '1,5,5' at the second 5.
            arBoundaries = txtMTVCustomBoundaries.Text.Split(",".ToCharArray)
            If arBoundaries Is Nothing OrElse arBoundaries.Length < 2 Then
                sMessage = modLocalize.TL("You must specify at least two Custom Boundaries MTVision Parameter, separated by commas.")
            Else
                For i = 0 To arBoundaries.Length - 1
                    If Not IsNumeric(arBoundaries(i)) Then
                        sMessage = modLocalize.TL("Custom Boundaries MTVision Parameter must be numeric!")
                        Exit For
                    End If
                    If i > 0 Then
                        If CSng(arBoundaries(i)) <= prevBound Then
                            sMessage = modLocalize.TL("Custom Boundaries MTVision Parameter must be expressed in ascending numerical order!")
                            Exit For
                        End If
                    End If
                    prevBound = CSng(arBoundaries(i))
                Next
            End If
        End If

        If sMessage.Length > 0 Then
            lblMessage.Text = sMessage
        ElseIf bHasMessage Then
            lblMessage.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Maps a scroll position to a parameter value linearly as min + position * (max - min) /
    ''' nMaxValue. Example: min 0, max 10, position 25 of 100 gives 2.5.
    ''' </summary>
    Private Function TranslateScrollValue(ByVal fParamMin As Single, ByVal fParamMax As Single, ByVal nScrollValue As Integer, ByVal nMaxValue As Integer) As Single
        Return fParamMin + nScrollValue * ((fParamMax - fParamMin) / nMaxValue)
    End Function

    ''' <summary>
    ''' Inverse of TranslateScrollValue: clamps the value into [min, max], then scales and rounds it
    ''' to a position from 0 to nMaxValue. Example: min 2, max 4, value 3.3 gives Round(0.65 * 100)
    ''' = 65. Math.Round rounds exact halves to the even position.
    ''' </summary>
    Private Function TranslateToScrollValue(ByVal fParamMin As Single, ByVal fParamMax As Single, ByVal fValue As Single, ByVal nMaxValue As Integer) As Integer

        ' avoid overflow exception, doesn't have a practical value here.
        If fValue < fParamMin Then fValue = fParamMin
        If fValue > fParamMax Then fValue = fParamMax

        Dim fNum As Single = (fValue - fParamMin)
        Dim fDen As Single = (fParamMax - fParamMin)
        Dim nResult As Integer = Math.Round(fNum / fDen * nMaxValue)

        Return nResult

    End Function

    ''' <summary>
    ''' Tries step counts from 50 to 150 and returns the first whose step, (max - min) / count
    ''' rounded to four decimals and scaled by 10^4, is a nonzero multiple of 5 or any multiple of
    ''' 10. Example: min 0, max 1 gives 0.02, scaled to 200, so 50 is returned. Returns 0 when min
    ''' is not below max, and 100 when no count qualifies.
    ''' </summary>
    Private Function CalcBeautifullMaxValue(ByVal fMinParam As Single, ByVal fMaxParam As Single) As Integer
        Dim nValue As Integer = 50
        Dim dVal As Double

        If fMinParam >= fMaxParam Then Return 0

        Do
            dVal = Math.Round((fMaxParam - fMinParam) / nValue, 4)
            dVal = dVal * (10 ^ 4)

            If (dVal <> 0 AndAlso dVal Mod 5 = 0) Or dVal Mod 10 = 0 Then
                Return nValue
            End If
            nValue += 1
        Loop Until nValue > 150

        Return 100

    End Function

    ''' <summary>
    ''' Both option handlers act only for the button being checked, since the other button fires too
    ''' on being unchecked. Both ignore changes made while SetControls is loading.
    ''' </summary>
    Private Sub optAlignHigherTimeframes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAlignHigherTimeframes.CheckedChanged
        If mbSettingControls OrElse Not optAlignHigherTimeframes.Checked Then Exit Sub

        moPlottable.SetTimeframeMethod(CallaRo.enuHigherTimeframesMethod.htmTRANSPOSENEXT)
        RaiseEvent SymbolChanged()
    End Sub

    Private Sub optUsePreviousFullBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUsePreviousFullBar.CheckedChanged
        If mbSettingControls OrElse Not optUsePreviousFullBar.Checked Then Exit Sub

        moPlottable.SetTimeframeMethod(CallaRo.enuHigherTimeframesMethod.htmPREVFULLBAR)
        RaiseEvent SymbolChanged()
    End Sub

    ''' <summary>
    ''' Stores the timeframe as 3 - index, so index 3 stores 0. bIsUp starts True for a timeframe of
    ''' 0 or below. For a nonzero timeframe, a successful GetUpperLowerTimeframe lookup for this
    ''' chart's periodicity and compression replaces it with the returned bHaveUpper. MarketVision
    ''' forces it False, and the method options are enabled only when it ends False.
    ''' </summary>
    Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTimeframe.SelectedIndexChanged
        Dim bHaveUpper As Boolean
        Dim bIsUp As Boolean = False

        moPlottable.SetTimeframe(3 - cmbTimeframe.SelectedIndex)
        bIsUp = (moPlottable.Timeframe <= 0)

        If moPlottable.Timeframe <> 0 Then
            If CallaRo.goIDataServer.GetUpperLowerTimeframe(Me.mnChartPeriodicity, Me.mnChartCompression, moPlottable.Timeframe, Nothing, Nothing, Nothing, Nothing, Nothing, bHaveUpper) Then
                bIsUp = bHaveUpper
            End If
        End If

        bIsUp = bIsUp AndAlso Not moPlottable.MarketVision

        Me.optAlignHigherTimeframes.Enabled = Not bIsUp
        Me.optUsePreviousFullBar.Enabled = Not bIsUp
        Me.fraHigherTimeframes.Enabled = Not bIsUp

        ' Suppressed while SetControls selects the combo, so only user selections report a change.
        If Not mbSettingControls Then RaiseEvent SymbolChanged()
    End Sub
End Class
