Imports CallaRo

Partial Public NotInheritable Class CPointAndFigure
  Inherits CIndicatorBase


  ''' <summary>
  ''' Line layout: 4 tick lines plus 4 regression lines occupy indices 0 to 7, the alignment line
  ''' is index 8, and that makes 9 lines in all.
  ''' </summary>
  Private Const mnHIGH As Integer = 1
  Private Const mnLOW As Integer = 0
  Private Const mnNUMTICKLINES As Integer = 4
  Private Const mnNUMREGLINES As Integer = 4
  Private Const mnALIGNMENTLINE As Integer = 8
  Private Const mnNUMLINESTOTAL As Integer = 9

  ''' <summary>
  ''' Defaults as CCalc_PointAndFigure's: closes, box size multiplier 1, reversal of 3 boxes; no
  ''' room left above the last bar's column.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    Dim asLineName() As String = {"Tick Line 1", "Tick Line 2", "Tick Line 3", "Tick Line 4", "Regression Line 1", "Regression Line 2", "Regression Line 3", "Regression Line 4", "Alignment"}
    Dim asParamName() As String = {"Price Type", "Box Size Multiplier", "Reversal (Boxes)", "Room Above Last Column"}
    Dim anParamType() As enuParamType = {enuParamType.List, enuParamType.Def, enuParamType.Integer, enuParamType.YesNo}
    Dim anListValues()() As Integer = {New Integer() {1, 2, 3}, Nothing, Nothing, Nothing}
    Dim asListNames()() As String = {New String() {"High-Low", "Close", "Typical"}, Nothing, Nothing, Nothing}

    InitializeIndicator(enuIndicatorType.Other)
    InitializeDescription("Point & Figure", "PNF", "")
    InitializeDisplaySettings(mnNUMLINESTOTAL, asLineName)
    InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {CCalc_PointAndFigure.enuPriceType.enuClose, 1, 3, 0})
    InitializeParameterDisplaySettings(New Single() {1, 0.1F, 1, 0}, New Single() {3, 10, 10, 1}, Nothing, New Integer() {3, 0, 0, 0}, anListValues, asListNames)
  End Sub


#Region "Indicator Parameter Validation"
  ''' <summary>
  ''' Price type must be 1 to 3. Box size and reversal may go up to three times their configured
  ''' maximum, not just the maximum.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    If ParameterValue(0) < 1 Or ParameterValue(0) > 3 Then
      sErrorDescription = "Invalid price type: " & ParameterValue(0).ToString
      Return False
    End If
    If ParameterValue(1) < ParameterMinValue(1) Or ParameterValue(1) > ParameterMaxValue(1) * 3 Then
      sErrorDescription = "Invalid box size value: " & ParameterValue(1).ToString
      Return False
    End If
    If ParameterValue(2) < ParameterMinValue(2) Or ParameterValue(2) > ParameterMaxValue(2) * 3 Then
      sErrorDescription = "Invalid reversal value: " & ParameterValue(2).ToString
      Return False
    End If

    Return True

  End Function
#End Region


#Region "Indicator Parameter Optimization"

#End Region


#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Get the Point & Figure Data for This Security
    Dim afTempParamValue() As Single = {ParameterValue(0), ParameterValue(1), ParameterValue(2), -1}
    Dim oCalc As CCalculationsBase
    oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.Bars, afTempParamValue)
    Dim atColumns() As CPNFColumn
    Dim nNumColumns As Integer
    Dim atBoxes() As CPNFBox
    Dim nNumBoxes As Integer
    Dim afAFTs()() As Single
    ' Fills the columns, the boxes and the jagged AFT arrays that PlotPNF draws.
    oCalc.PointAndFigureData(atColumns, nNumColumns, atBoxes, nNumBoxes, afAFTs)

    ' Return If There Are No Columns
    If nNumColumns = 0 And nNumBoxes = 0 Then Exit Sub

    ' Draw the Point & Figure Chart
    PlotPNF(0, oDP.NumRec, oDP, oPlot, 0, 0, atColumns, nNumColumns, atBoxes, nNumBoxes, afAFTs, CInt(ParameterValue(3)))

  End Sub
#End Region


#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Does Not Support Signal Filters
    Return False

  End Function
#End Region

#Region "Indicator Optimization Properties"
  Public Overrides ReadOnly Property SupportsTimeframe As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsMarketVision As Boolean
    Get
      Return False
    End Get
  End Property
#End Region

#Region "Indicator Heatmap Properties"
  Public Overrides ReadOnly Property SupportsHeatmap As Boolean
    Get
      Return False
    End Get
  End Property

#End Region


#Region "Private Methods"
  ''' <summary>
  ''' Draws the chart on a scale of box numbers labelled with box prices (PlotPNFScale): each
  ''' column spreads over nPNFColWidth bars (PNFWidthAndOffset), and each of its boxes is written
  ''' as "X" (up column) or "O" (down column) at the column's middle bar. nAlignPriceNdx and
  ''' nAlignPNFNdx put column nAlignPNFNdx on bar nAlignPriceNdx (both 0: the columns fill the
  ''' chart); a non-zero nRSDP leaves room for two more boxes above the highest on the last bar.
  ''' </summary>
  Private Sub PlotPNF(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal nAlignPriceNdx As Integer, ByVal nAlignPNFNdx As Integer, ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal atBoxes() As CPNFBox, ByVal nNumBoxes As Integer, ByVal afData()() As Single, ByVal nRSDP As Integer)
    Dim nPNFColWidth As Integer
    Dim nPNFOffset As Integer
    Dim anMinMaxBox() As Integer = {Integer.MaxValue, Integer.MinValue}
    Dim afMin() As Single = Nothing
    Dim afMax() As Single = Nothing
    Dim nIndex As Integer

    For nIndex = 0 To nNumColumns - 1
      anMinMaxBox(0) = Math.Min(anMinMaxBox(0), atColumns(nIndex).anBox(0))
      anMinMaxBox(1) = Math.Max(anMinMaxBox(1), atColumns(nIndex).anBox(1))
    Next nIndex
    PNFWidthAndOffset(nNumColumns, nAlignPriceNdx, nAlignPNFNdx, nNumRec, nPNFColWidth, nPNFOffset)
    PlotPNFScale(nStartRec, nNumRec, oPlot, atColumns, nNumColumns, anMinMaxBox, afMin, afMax, nPNFColWidth, nPNFOffset, nRSDP <> 0, CCalc_PointAndFigure.ResizeMultiplier(ParameterValue(1), oDP))

    For nIndex = 0 To nNumBoxes - 1
      With atBoxes(nIndex)
        oPlot.PlotFullText(nPNFOffset + .nColumn * nPNFColWidth + nPNFColWidth \ 2, .nBox + 0.5F, CStr(IIf(.nDirection = enuDirection.enuUp, "X", "O")), afMin, afMax)
      End With
    Next nIndex

  End Sub

  ''' <summary>
  ''' Works out how many bars each column spans and how many leading bars come before the first
  ''' column. In the whole-chart case, 100 bars and 9 columns give width 99\9 = 11 and offset 100
  ''' - 99 = 1.
  ''' </summary>
  Private Shared Sub PNFWidthAndOffset(ByVal nNumColumns As Integer, ByVal nAlignPriceNdx As Integer, ByVal nAlignPNFNdx As Integer, ByVal nNumRec As Integer, ByRef nPNFColWidth As Integer, ByRef nPNFOffset As Integer)
    Dim fColWidth1 As Double
    Dim fColWidth2 As Double
    Dim nTempNumCol As Integer

    ' Handle the Whole Chart Option
    If (nAlignPriceNdx = 0) Or (nAlignPNFNdx = 0) Then
      nPNFColWidth = (nNumRec - 1) \ nNumColumns
      ' Width drops by one if the last column's final bar would fall at or past nNumRec.
      If ((nNumColumns - 1) * nPNFColWidth + nPNFColWidth - 1) >= nNumRec Then
        nPNFColWidth = nPNFColWidth - 1
      End If
      nPNFOffset = nNumRec - ((nNumColumns - 1) * nPNFColWidth + nPNFColWidth)
      Exit Sub
    End If

    ' Width1 Provides a Price File Ratio to Keep the Chart Square 
    fColWidth1 = nAlignPriceNdx / CInt(IIf(nAlignPNFNdx = 0, 1, nAlignPNFNdx))

    ' Width2 Provides a the Number of Columns to Keep the Last Price Bar 
    nTempNumCol = nNumColumns - nAlignPNFNdx
    fColWidth2 = (nNumRec - 1 - nAlignPriceNdx) / CInt(IIf(nTempNumCol = 0, 1, nTempNumCol))
    ' The narrower of the square-ratio width and the fit-to-last-bar width is used, floored and
    ' then raised to at least 1.
    If fColWidth1 < fColWidth2 Then
      nPNFColWidth = Math.Floor(fColWidth1)
    Else
      nPNFColWidth = Math.Floor(fColWidth2)
    End If

    ' Handle An Invalid Column Width
    If nPNFColWidth < 1 Then nPNFColWidth = 1

    ' Handle Cases Where the Alignment Band is Not at the End
    Dim nPriceOffset As Double
    Dim nDiff As Double
    ' nDiff is the number of bars left after all columns. The offset moves the alignment column
    ' onto the alignment bar but never past it. With 100 bars, width 10 and 9 columns, nDiff is
    ' 10. Alignment column 5 at bar 60 gives 50 + 10 - 60 = 0, so the offset is 10 and column 5
    ' starts at bar 60.
    nDiff = nNumRec - nPNFColWidth * nNumColumns
    nPriceOffset = nAlignPNFNdx * nPNFColWidth + nDiff - nAlignPriceNdx
    If nPriceOffset < 0 Then nPriceOffset = 0
    nPNFOffset = nDiff - nPriceOffset

  End Sub

  ''' <summary>
  ''' Builds a per-bar box range for the scale. Major labels fall every 10 boxes up to the top
  ''' box. For example, a top box of 35 gives majors at 0, 10, 20 and 30.
  ''' </summary>
  Private Shared Sub PlotPNFScale(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oPlot As CSystemPlotBase, ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal anMinMaxBox() As Integer, ByRef afMin() As Single, ByRef afMax() As Single, ByVal nPNFColWidth As Integer, ByVal nPNFOffset As Integer, ByVal bRSDP As Boolean, fBoxMultiplier As Single)
    Dim anScaleMajors() As Single
    Dim asScaleMajors() As String
    Dim nScaleMajors As Integer
    Dim nCol As Integer
    Dim nRec As Integer
    Dim nNumRecCol As Integer
    Dim oColumn As CPNFColumn

    ' Initialize the Method Variables
    If oPlot Is Nothing Then Exit Sub
    nScaleMajors = anMinMaxBox(1) \ 10
    ReDim anScaleMajors(nScaleMajors)
    ReDim asScaleMajors(nScaleMajors)
    ' The arrays are sized by nStartRec + nNumRec, so they can be indexed by bar number.
    ReDim afMax(nStartRec + nNumRec - 1)
    ReDim afMin(nStartRec + nNumRec - 1)

    ' Create the Scale Values
    For nRec = 0 To nScaleMajors
      anScaleMajors(nRec) = nRec * 10
      asScaleMajors(nRec) = CCalc_PointAndFigure.GetBoxByNumber(fBoxMultiplier, nRec * 10)
    Next nRec

    ' Set the Scale Range for Each Record
    For nCol = 0 To nNumColumns - 1
      oColumn = atColumns(nCol)
      nNumRecCol = nPNFOffset + nCol * nPNFColWidth
      For nRec = 0 To nPNFColWidth - 1
        ' The top bound is one above the highest box so that box lies inside the range.
        afMax(nNumRecCol + nRec) = oColumn.anBox(1) + 1
        afMin(nNumRecCol + nRec) = oColumn.anBox(0)
      Next nRec
      oColumn = Nothing
    Next nCol

    ' Fill the Other Scale Range Values
    For nRec = 0 To nPNFOffset - 1
      ' Bars before the first column take the first column's range.
      afMax(nRec) = atColumns(0).anBox(1) + 1
      afMin(nRec) = atColumns(0).anBox(0)
    Next nRec
    ' Bars after the last column take the last column's range.
    For nRec = nPNFOffset + (nNumColumns - 1) * nPNFColWidth + nPNFColWidth To UBound(afMax)
      afMax(nRec) = atColumns(nNumColumns - 1).anBox(1) + 1
      afMin(nRec) = atColumns(nNumColumns - 1).anBox(0)
    Next nRec
    If bRSDP = True Then
      ' When bRSDP is set, the last bar's top is raised to two above the highest box.
      afMax(nStartRec + nNumRec - 1) = anMinMaxBox(1) + 2
    End If

    ' Draw the Scale
    oPlot.PlotFullScaleCustom(nScaleMajors + 1, anScaleMajors, asScaleMajors, afMin, afMax, False, oPlot.Palette(enuPCDPalette.Analytic))

  End Sub

  Private Shared Function Min(ByVal f1 As Single, ByVal f2 As Single, ByVal f3 As Single) As Single
    Return Math.Min(Math.Min(f1, f2), f3)
  End Function
#End Region


End Class
