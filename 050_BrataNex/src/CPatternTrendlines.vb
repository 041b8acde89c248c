Imports System.Runtime.CompilerServices
Imports CallaRo
Imports BraveLor
Imports PelviLix.CBitEncoder
Imports PelviLix.DateUtils
Imports PelviLix.FileUtils
Imports PelviLix.MathUtils
Imports PelviLix.modWindowUtils
Public Class CPatternTrendlines
   Inherits CPatternBase
   'Let define constants for code readability
   Const nFORMINGLINE = 4
   ''' <summary>
   ''' Colour index shared by both ATR band lines.
   ''' </summary>
   Const nATRBAND = 5
   Const dLSFITR = 0.98
   ''' <summary>
   ''' Added to a line's sign colour to mark an extension.
   ''' </summary>
   Const nEXTENSION = 2
   ''' <summary>
   ''' Largest allowed gap in bars between a break and the search bar in FindNewPatterns.
   ''' </summary>
   Const nMAX_ALLOWABLE_BREAK_BEFORE_FOUND = 3

   ''' <summary>
   ''' The order gives the index into the measurement array filled in DumpPattern.
   ''' enuNumMeasurements must stay last.
   ''' </summary>
   Enum enuMEAS
      Pivot_Term
      Break_Type
      Slope
      Length
      Correlation_Coef
      Num_Pivots
      enuNumMeasurements
   End Enum
   'These need to be coordinated with the Constructor
   Enum enuPARMS
      enuParmPivotTerm
      enuParmFindReversals
      enuParmMinPoints
      enuParmMinLength
      enuParmMaxLength
      enuParmMinDistPnts
      enuParmMaxDistPnts
      enuParmMinAngle
      enuParmMaxAngle
      enuParmMethod
      enuParmDrawATRBand
      enuParmATRMultiplier
      enuParmDistanceLimit
      enuParmR2
      enuParmPatterns
      enuNumParameters
      ' Parameters of other trendline patterns, which 102's trendline-break systems lock. This
      ' class has none of them: their flags stay not editable and count in no parameter.
      enuBreakConfirmation
      enuConfirmationDays
      enuAllowCupsInHnS
      enuEqualPivotPercent
      enuResearchMode
      enuMaxOverlap
      enuMaxSlopeRatio
      enuMaxLineGap
   End Enum

   Private mnPivotTerm As CTrendline.enuPivotTerms
   Private mnFindReversals As CTrendline.enuExtendStop
   Private mnMinPoints As Int32
   Private mbDrawATRBand As Boolean
   Private mnMethod As enuMethod
   Private mfDistanceLimit As Single
   Private mfLSFitR2 As Single
   Private mfATRMultiplier As Single
   Private mnPatternsToReturn As modCommonPattern.enuPatterns

   Enum enuMethod
      enuMethodSearchForLines = 1
      enuMethodUseMediumMinMax = 2
      enuMethodUseLongMinMax = 3
   End Enum

   Public mabParmIsEditable As Boolean()
   Private mnNumUserEditable As Int32
   Private msParamDescription() As String
   Private manMeasureDataType() As Int32
   Private msMeasureName() As String
   Private msMeasureDescription() As String

   Sub New()
      MyBase.New()


      ' Every parameter array is sized from enuNumParameters, and each setter writes at its
      ' enuPARMS slot. A new parameter needs an enum entry before enuNumParameters and a setter
      ' call here.
      ReDim Me.mafParamValue(enuPARMS.enuNumParameters - 1)
      ReDim Me.masParamName(enuPARMS.enuNumParameters - 1)
      ReDim Me.manParamType(enuPARMS.enuNumParameters - 1)
      ReDim Me.mafParamFixValue(enuPARMS.enuNumParameters - 1)
      ReDim Me.mafParamMaxValue(enuPARMS.enuNumParameters - 1)
      ReDim Me.mafParamMinValue(enuPARMS.enuNumParameters - 1)
      ReDim Me.msParamDescription(enuPARMS.enuNumParameters - 1)
      ReDim Me.mabParmIsEditable(enuPARMS.enuMaxLineGap)

      ReDim Me.manMeasureDataType(enuMEAS.enuNumMeasurements - 1)
      ReDim Me.msMeasureName(enuMEAS.enuNumMeasurements - 1)
      ReDim Me.msMeasureDescription(enuMEAS.enuNumMeasurements - 1)

      Call Me.SetPivotTerm(CTrendline.enuPivotTerms.nAll, enuPARMS.enuParmPivotTerm)
      Call Me.SetFindReversals(CTrendline.enuExtendStop.StopAtBounce, enuPARMS.enuParmFindReversals)
      Call Me.SetMinPoints(3, enuPARMS.enuParmMinPoints)
      Call Me.SetMinLength(70, enuPARMS.enuParmMinLength, 30)
      Call Me.SetMaxLength(300, enuPARMS.enuParmMaxLength, 30)
      Call Me.SetMinDistPoints(1, enuPARMS.enuParmMinDistPnts)
      Call Me.SetMaxDistPoints(85, enuPARMS.enuParmMaxDistPnts, 0)
      Call Me.SetMinAngle(0.0, enuPARMS.enuParmMinAngle, -89)
      Call Me.SetMaxAngle(89.0, enuPARMS.enuParmMaxAngle, 0)
      Call Me.SetFirstTouchingMethod(enuMethod.enuMethodSearchForLines, enuPARMS.enuParmMethod)
      Call Me.SetDrawATRBand(0, enuPARMS.enuParmDrawATRBand)
      Call Me.SetATRMultiplier(3.0, enuPARMS.enuParmATRMultiplier, 0.5)
      Call Me.SetDistanceLimit(4, enuPARMS.enuParmDistanceLimit)
      Call Me.SetR2(0.95, enuPARMS.enuParmR2, 0.8)
      Call Me.SetPatternsToReturn(enuPatterns.enuPatternsReturnAll, enuPARMS.enuParmPatterns)

      Call Me.InitializeDescription(206, "Trendlines", "TL", "Trendlines join pivots along a line; a close across the line is a break, a turn back from it a reversal.")
      Call Me.InitializeDisplaySettings(6, {"Shorts", "Longs", "Short Extensions", "Long Extensions", "Forming", "ATR Band"},
                                        {Color.Red, Color.LimeGreen, Color.DarkRed, Color.DarkGreen, Color.Gray, Color.Silver}, New enuLineStyle(5) {}, New Short() {1, 1, 1, 1, 1, 1})
      Array.Copy([Enum].GetNames(GetType(enuMEAS)), Me.msMeasureName, Me.msMeasureName.Length)
      Call Me.InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, Me.msMeasureName)
      Call Me.InitializeDefaultStrengthSettings(New Int32() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})

      Dim nIndex As Int32

      ' Every parameter starts editable, and NumUserParms counts these flags.
      For nIndex = 0 To enuPARMS.enuNumParameters - 1


         Me.mabParmIsEditable(nIndex) = True
      Next


   End Sub


   ''' <summary>
   ''' The setters the constructor calls (in no folder: written for this project from the calls).
   ''' Each declares its parameter at nIndex with its name, type and default value and, where the
   ''' call gives one, the lowest value that the parameter dialog offers.
   ''' </summary>
   Private Sub SetParameter(ByVal nIndex As enuPARMS, ByVal sName As String, ByVal nType As enuParamType,
                            ByVal fValue As Single, Optional ByVal fMin As Single = Single.NaN)
      Call Me.InitializeParameters(nIndex, sName, nType, fValue)
      If Not Single.IsNaN(fMin) Then Call Me.InitializeParameterDisplaySettings(nIndex, fMin, Me.mafMaxDisplayValue(nIndex))
   End Sub
   Private Sub SetPivotTerm(ByVal nValue As CTrendline.enuPivotTerms, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Pivot Term", enuParamType.Integer, nValue)
   End Sub
   Private Sub SetFindReversals(ByVal nValue As CTrendline.enuExtendStop, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Find Reversals", enuParamType.Integer, nValue)
   End Sub
   Private Sub SetMinPoints(ByVal nValue As Int32, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Min Points", enuParamType.Integer, nValue)
   End Sub
   Private Sub SetMinLength(ByVal nValue As Int32, ByVal nIndex As enuPARMS, ByVal nMin As Int32)
      Call SetParameter(nIndex, "Min Length", enuParamType.Integer, nValue, nMin)
   End Sub
   Private Sub SetMaxLength(ByVal nValue As Int32, ByVal nIndex As enuPARMS, ByVal nMin As Int32)
      Call SetParameter(nIndex, "Max Length", enuParamType.Integer, nValue, nMin)
   End Sub
   Private Sub SetMinDistPoints(ByVal nValue As Int32, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Min Distance Between Points", enuParamType.Integer, nValue)
   End Sub
   Private Sub SetMaxDistPoints(ByVal nValue As Int32, ByVal nIndex As enuPARMS, ByVal nMin As Int32)
      Call SetParameter(nIndex, "Max Distance Between Points", enuParamType.Integer, nValue, nMin)
   End Sub
   Private Sub SetMinAngle(ByVal fValue As Single, ByVal nIndex As enuPARMS, ByVal fMin As Single)
      Call SetParameter(nIndex, "Min Angle", enuParamType.Float, fValue, fMin)
   End Sub
   Private Sub SetMaxAngle(ByVal fValue As Single, ByVal nIndex As enuPARMS, ByVal fMin As Single)
      Call SetParameter(nIndex, "Max Angle", enuParamType.Float, fValue, fMin)
   End Sub
   Private Sub SetFirstTouchingMethod(ByVal nValue As enuMethod, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Method", enuParamType.Integer, nValue)
   End Sub
   Private Sub SetDrawATRBand(ByVal nValue As Int32, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Draw ATR Band", enuParamType.Boolean, nValue)
   End Sub
   Private Sub SetATRMultiplier(ByVal fValue As Single, ByVal nIndex As enuPARMS, ByVal fMin As Single)
      Call SetParameter(nIndex, "ATR Multiplier", enuParamType.Float, fValue, fMin)
   End Sub
   Private Sub SetDistanceLimit(ByVal fValue As Single, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Distance Limit", enuParamType.Float, fValue)
   End Sub
   Private Sub SetR2(ByVal fValue As Single, ByVal nIndex As enuPARMS, ByVal fMin As Single)
      Call SetParameter(nIndex, "R2", enuParamType.Float, fValue, fMin)
   End Sub
   Private Sub SetPatternsToReturn(ByVal nValue As enuPatterns, ByVal nIndex As enuPARMS)
      Call SetParameter(nIndex, "Patterns", enuParamType.Integer, nValue)
   End Sub

   ''' <summary>
   ''' True because RunPatterns rebuilds from the results passed to it.
   ''' </summary>
   Public Overrides ReadOnly Property UsesPriorResults() As Boolean
      Get
         Return True
      End Get
   End Property


   Public ReadOnly Property NumUserParms() As Int32
      Get
         Dim nParm As Int32
         Dim nTotalParms As Int32

         For nParm = 0 To UBound(Me.mabParmIsEditable)
            If Me.mabParmIsEditable(nParm) Then
               nTotalParms += 1
            End If
         Next

         Return nTotalParms
      End Get
   End Property

   Default Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Int32) As Boolean
      Get
         ' An index out of range returns False rather than throwing.
         If nIndex < 0 Or
            nIndex >= Me.mabParmIsEditable.Length Then

            Return False
         Else
            Return Me.mabParmIsEditable(nIndex)
         End If
      End Get
   End Property

   Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atResults() As TypePatternResult, ByVal nStartRec As Int32, ByVal nEndRec As Int32) As TypePatternResult()
      Dim sPatternsFound As SortedList = New SortedList()
      Dim sPatternsFormed As SortedList = New SortedList()

      'The minumum length is 4 records which
      'makes this method meaningless if we
      'only has 4 or few records.
      If oDP.NumRec <= nFORMINGLINE Then
         ' Returns Nothing, not an empty array, for four or fewer records.
         Return Nothing
      End If

      '-------------------
      'Run the pattern recognition
      '--------------------
      Call RunPatterns(nStartRec, nEndRec,
                       oDP, oIndicatorLib,
                       Nothing,
                       atResults,
                       sPatternsFound, sPatternsFormed, Nothing)

      '--------------------
      'Get only the requested number
      'of results.  
      '--------------------
      FindPatterns = GetResults(sPatternsFound)

   End Function

   Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()

      Dim sPatternsData As SortedList = New SortedList()
      Dim sPatternsFormed As SortedList = New SortedList()

      'The minumum length is 4 records which
      'makes this method meaningless if we
      'only has 4 or few records.
      If oDP.NumRec <= nFORMINGLINE Then
         Return Nothing
      End If

      '-------------------
      'Run the pattern recognition
      '--------------------
      Call RunPatterns(0, CInt(oDP.NumRec - 1),
                       oDP, oIndicatorLib,
                       Nothing,
                       Nothing,
                       sPatternsData, sPatternsFormed, Nothing)

      FindAllPatterns = GetData(sPatternsData)
   End Function

   Public Function FindIndicatorPatterns(ByVal oDP As CNSDPBase,
                                         ByVal oIndicatorLib As CIndicatorLibBase,
                                         ByVal atResults() As TypePatternResult,
                                         ByVal nStartRec As Int32, ByVal nEndRec As Int32,
                                         ByVal afInd() As Single) As TypePatternResult()
      Dim sPatternsFound As SortedList = New SortedList()
      Dim sPatternsFormed As SortedList = New SortedList()

      'The minumum length is 4 records which
      'makes this method meaningless if we
      'only has 4 or few records.
      If oDP.NumRec <= nFORMINGLINE Then
         Return Nothing
      End If

      '-------------------
      'Run the pattern recognition
      '--------------------
      Call RunPatterns(nStartRec, nEndRec,
                       oDP, oIndicatorLib,
                       Nothing,
                       atResults,
                       sPatternsFound, sPatternsFormed, afInd)

      FindIndicatorPatterns = GetResults(sPatternsFound)

   End Function

   Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase,
                                        ByVal oIndicatorLib As CIndicatorLibBase,
                                        ByVal oPlot As CSystemPlotBase)
      Dim sPlotFound As SortedList = New SortedList()
      Dim sPlotFormed As SortedList = New SortedList()
      Dim oBlob As CBlob
      Dim oLines As New CMultiLines
      Dim oData As CTrendline.structData = New CTrendline.structData(oDP.ArrLow(),
                                                                    oDP.ArrHigh(),
                                                                    oDP.ArrClose(),
                                                                    oDP, False
                                                                    )

      '------------
      'Form all patterns
      '-------------
      Call RunPatterns(0, CInt(oDP.NumRec - 1),
                       oDP, oIndicatorLib,
                       oPlot,
                       Nothing,
                       sPlotFound, sPlotFormed, Nothing)
      Dim af()() As Single = {oDP.ArrLow(), oDP.ArrHigh()}
      ' Only found patterns are drawn, not the forming list.
      For Each DEach As DictionaryEntry In sPlotFound
         Dim oPatterns As structPatterns = CType(DEach.Value, structPatterns)
         oBlob = CType(oPatterns.oBlob, CBlob)

         Call DrawPatternLines(oBlob, oPatterns.tKey.nStartRec,
                              oPatterns.tKey.nEndRec,
                              oPatterns.nDirection,
                              oPatterns.tKey.nType,
                              oLines, oData, oIndicatorLib)
      Next

      '-----------------
      'Plot all lines on the price page
      '-----------------
      Call oLines.PlotPriceMultiLine(Me.manLineColor,
                                    Me.manLineStyle,
                                    Me.manLineWidth,
                                    oPlot)

   End Sub

   Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase,
                                            ByVal oIndicatorLib As CIndicatorLibBase,
                                            ByVal oPlot As CSystemPlotBase,
                                            ByVal tResult As TypePatternResult, ByVal nStartRec As Int32, ByVal nEndRec As Int32)
      Dim oBlob As CBlob
      Dim oLines As New CMultiLines
      Dim oData As CTrendline.structData = New CTrendline.structData(oDP.ArrLow(),
                                                                    oDP.ArrHigh(),
                                                                    oDP.ArrClose(),
                                                                    oDP, False
                                                                    )
      oBlob = CBlob.DecodeBlob(tResult.anBlobData, nStartRec, nEndRec, oDP.NumRec)
      If oBlob Is Nothing OrElse oBlob.bHasError Then
         Exit Sub
      End If

      Call DrawPatternLines(oBlob, nStartRec, nEndRec,
                            tResult.nDirection, tResult.nType,
                            oLines, oData, oIndicatorLib)

      Call oLines.PlotPriceMultiLine(Me.manLineColor,
                                    Me.manLineStyle,
                                    Me.manLineWidth,
                                    oPlot)

   End Sub
   Public Sub PlotIndicatorPatterns(ByVal oDP As CNSDPBase,
                                    ByVal oIndicatorLib As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase,
                                    ByVal atResults() As TypePatternResult,
                                    ByVal afInd() As Single,
                                    ByVal afMin() As Single,
                                    ByVal afMax() As Single,
                                    ByVal bPriceChart As Boolean)

      Dim oBlob As CBlob
      Dim oLines As New CMultiLines
      Dim tResult As TypePatternResult
      ' The indicator is passed as both low and high, so either data selection reads the
      ' indicator.
      Dim oData As CTrendline.structData = New CTrendline.structData(afInd,
                                                                    afInd,
                                                                    Nothing,
                                                                    oDP, True
                                                                    )

      Dim nRecIndexBegin As Int32
      Dim nRecIndexEnd As Int32

      'For every pattern found
      For Each tResult In atResults
         ' Results whose dates are not found in oDP are skipped.
         nRecIndexBegin = oDP.FindRecordByDate(tResult.dStartDate)
         nRecIndexEnd = oDP.FindRecordByDate(tResult.dEndDate)
         'Decode the blob 
         If nRecIndexBegin >= 0 AndAlso
            nRecIndexEnd >= 0 Then

            oBlob = CBlob.DecodeBlob(tResult.anBlobData,
                                    nRecIndexBegin, nRecIndexEnd,
                                    oDP.NumRec)

            If Not oBlob.bHasError Then
               Call DrawPatternLines(oBlob, nRecIndexBegin, nRecIndexEnd,
                                       tResult.nDirection, tResult.nType,
                                       oLines, oData, oIndicatorLib)
            End If
         End If
      Next

      If bPriceChart Then
         Call oLines.PlotPriceMultiLine(Me.manLineColor,
                                       Me.manLineStyle,
                                       Me.manLineWidth,
                                       oPlot)
      Else
         Call oLines.PlotFullMultiLine(Me.manLineColor,
                                       Me.manLineStyle,
                                       Me.manLineWidth,
                                       oPlot, afMin, afMax)
      End If

   End Sub

   Private Sub DrawPatternLines(ByVal oBlob As CBlob,
                                ByVal nStartRec As Int32, ByVal nEndRec As Int32,
                                ByVal nDirection As enuSignalSign, ByVal nType As enuPatternType,
                                ByRef oLines As CMultiLines,
                                ByVal oData As CTrendline.structData,
                                ByVal oIndicatorLib As CIndicatorLibBase)

      Dim nR1 As Int32
      Dim nR2 As Int32
      Dim fDataAtR1 As Single
      Dim fDataAtR2 As Single

      Dim nR3 As Int32
      Dim fDataAtR3 As Single

      Dim dA As Double
      Dim dB As Double
      Dim nColor As Int16
      Dim fR2 As Single


      '--------------------------------
      'Plot the actual line
      '-----------------------------------
      nR1 = nStartRec
      ' The line runs from the start record through the last touch and is extended to the break
      ' record.
      fDataAtR1 = oData.ArrData(oBlob.nDataSelection)(nR1)
      nR2 = oBlob.nLastTouch
      fDataAtR2 = oData.ArrData(oBlob.nDataSelection)(nR2)
      Call CLeastSquares.PointSlope(nR1, fDataAtR1, nR2, fDataAtR2, dA, dB, fR2)

      nR3 = oBlob.nIndexBreakRec
      fDataAtR3 = CSng(CLeastSquares.Value(dA, dB, nR3))

      ' Extensions use the sign colour plus 2, formed lines the sign colour, and anything else
      ' colour 4.
      If oBlob.bIsExtension Then
         nColor = CShort(CTrendline.SignToData(nDirection) + nEXTENSION)

      ElseIf nType = enuPatternType.enuFormed Then
         nColor = CShort(CTrendline.SignToData(nDirection))
      Else
         nColor = nFORMINGLINE
      End If

      Call oLines.AddNewLine(nR1, fDataAtR1, nR3, fDataAtR3, nColor, enuBoxStyle.enuSolid, oData.oDP)

      '------------------------------
      'Draw the ATR Band
      '------------------------------
      If mbDrawATRBand Then
         Dim an(1)() As Int32
         Dim af(1)() As Single

         Call ATRBands(mfATRMultiplier,
                       nStartRec, nEndRec,
                       dA, dB,
                       an(1), af(1),
                       an(0), af(0),
                       oData, oIndicatorLib)

         Call oLines.AddNewLine(an(1), af(1), an(1).Length, nATRBAND, enuBoxStyle.enuSolid)
         Call oLines.AddNewLine(an(0), af(0), an(0).Length, nATRBAND, enuBoxStyle.enuSolid)
      End If

   End Sub

   Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
      Get
         Dim Table As String
         Dim formation As String
         Dim slope As String
         Dim num_pivots As String
         Dim descriptionOut As String

         Call ParseThePatternKey(sKey, Table, formation, slope, num_pivots)

         Select Case formation
            Case "TLB"
               descriptionOut = "Trend Line Break (" & num_pivots & ")"
            Case "TLR"
               descriptionOut = "Trend Line Reversal (" & num_pivots & ")"
            Case "TLF"
               descriptionOut = "Forming Line (" & num_pivots & ")"
            Case "EXP"
               descriptionOut = "Expired Line (" & num_pivots & ")"
            Case Else
               ' Unknown codes fall back to the code text itself.
               descriptionOut = formation & " (" & num_pivots & ")"
         End Select

         Return descriptionOut

      End Get
   End Property

   Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
      PatternDescriptionFromCode = "Dummy Description"
   End Function

   Public Overrides Function GetAllPatternCodes() As String()
      Dim sAllCode() As String
      ReDim sAllCode(0)

      ' Only one code, All, is offered.
      sAllCode(0) = "All"
      Return sAllCode
   End Function

   Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
      Return sKey
   End Function

   Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Int32,
                                                         ByVal lEndRec As Int32,
                                                         ByVal oDP As CNSDPBase,
                                                         ByVal oSignals As CSignalsBase,
                                                         ByVal oIndicators As CIndicatorLibBase,
                                                         ByVal nIndex As Int32
                                                         ) As Single()

      Return Nothing


   End Function
   Private Sub RunPatterns(ByVal nStartRec As Int32, ByVal nEndRec As Int32,
                           ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase,
                           ByVal oPlot As IOTSystemPlot,
                           ByVal atResults() As TypePatternResult,
                           ByRef slPatternData As SortedList,
                           ByRef slFormingData As SortedList,
                           ByVal afInd() As Single)

      ' Parameters are copied into fields at the start of every run, so edits take effect on the
      ' next run. The drawing methods read mbDrawATRBand and mfATRMultiplier as the last run set
      ' them.
      Me.mnPivotTerm = CType(mafParamValue(enuPARMS.enuParmPivotTerm), CTrendline.enuPivotTerms)
      Me.mnFindReversals = CType(mafParamValue(enuPARMS.enuParmFindReversals), CTrendline.enuExtendStop)
      Me.mnMinPoints = CInt(mafParamValue(enuPARMS.enuParmMinPoints))
      Me.mnMethod = CType(mafParamValue(enuPARMS.enuParmMethod), enuMethod)
      Me.mbDrawATRBand = CBool(mafParamValue(enuPARMS.enuParmDrawATRBand))
      Me.mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
      Me.mfDistanceLimit = mafParamValue(enuPARMS.enuParmDistanceLimit)
      Me.mfLSFitR2 = mafParamValue(enuPARMS.enuParmR2)
      mnPatternsToReturn = CType(mafParamValue(enuPARMS.enuParmPatterns), modCommonPattern.enuPatterns)

      ' Fewer than two points cannot define a line, so the lists come back as they were passed in.
      If Me.mnMinPoints < 2 Then
         Exit Sub
      End If

      '-------------------
      'Set the data for the trendline class
      '--------------------
      Dim nIndex As Int32
      Dim oData As CTrendline.structData
      If afInd Is Nothing Then
         oData = New CTrendline.structData(oDP.ArrLow(),
                                           oDP.ArrHigh(),
                                           oDP.ArrClose(),
                                           oDP, False
                                           )
      Else
         oData = New CTrendline.structData(afInd,
                                           afInd,
                                           Nothing,
                                           oDP, True
                                           )

      End If

      'ATR will be needed.
      oData.InitAverageTrueRange(14, oIndicatorLib)

      'Whether we use Min/Max or Pivots, initialize the information required later
      If Me.mnMethod <> enuMethod.enuMethodSearchForLines Then
         ' Min/max data is needed only by the two MinMax methods.
         oData.InitMinMaxData(Me.mnMethod)
      End If

      'We will reprocess all the pattersn that were returned last time
      'or formed patterns that we created based on when they were first found.
      If Me.RebuildPatterns(atResults, slPatternData, slFormingData, oData) Then
         ' Any rebuild or decode error discards all earlier results, and both lists start empty.
         atResults = Nothing
         slPatternData = New SortedList()
         slFormingData = New SortedList()
      End If

      'Look for pattern for Left bar,
      'middle bar and right bar
      'pivots.
      nIndex = 1
      Dim oTerm As enuTerm
      ' The pivot term setting is a bit mask: 1 enables term 0, 2 enables term 1 and 4 enables
      ' term 2. nIndex doubles each pass to follow the bits, so a setting of 5 runs terms 0 and 2.
      For oTerm = CType(0, enuTerm) To CType(2, enuTerm)

         'If the user wants this term enabled?
         If (CInt(Me.mnPivotTerm) And nIndex) <> 0 Then

            'Then initialize the pivot points for that bar term
            If oData.InitPivotPoints(oTerm, oIndicatorLib) Then

               'Call the worker method...finally!
               Call PatternTrendlineBreaks(nStartRec, nEndRec,
                                    oData,
                                    slPatternData, slFormingData)
            End If

         End If
         'Next bar term
         nIndex <<= 1
      Next

      '---------------------
      'Make sure that we don't return more
      'patterns than necessary
      '---------------------

      slPatternData.TrimToSize()

   End Sub

   ''' <summary>
   ''' For each pivot term, forming lines from earlier runs are extended before new lines are
   ''' searched.
   ''' </summary>
   Private Sub PatternTrendlineBreaks(ByVal nStartRec As Int32, ByVal nEndRec As Int32,
                                      ByVal oTLData As CTrendline.structData,
                                      ByRef slPatternData As SortedList,
                                      ByRef slFormingData As SortedList)

      Call ProcessFormingPatterns(oTLData,
                                  slPatternData, slFormingData)

      Call FindNewPatterns(oTLData, slPatternData,
                           nStartRec, nEndRec)

   End Sub

   Private Sub ProcessFormingPatterns(ByVal oTLData As CTrendline.structData,
                                      ByRef slPatternData As SortedList,
                                      ByRef slFormingData As SortedList)

      'Create a trendline class
      Dim oTL As CTrendline
      oTL = New CTrendline(Me.mfLSFitR2, Me.mnMinPoints)

      Dim nIndex As Int32

      ' Walks backwards because entries are removed inside the loop. Going forwards would skip the
      ' entry after each removal.
      For nIndex = slFormingData.Count - 1 To 0 Step -1
         'Structure containing the Pattern key and the blob
         ' and any date information that we want
         Dim tData As structPatterns = CType(slFormingData.GetByIndex(nIndex), structPatterns)
         'The blob contains among other things, the first touching pivots
         Dim oBlob As CBlob = CType(tData.oBlob, CBlob)

         'Skip this line if the pivot term don't agree. A
         'trendline is always created from the same pivot 
         'terms on a given data.
         If oBlob.nPivotTerm <> oTLData.nPivotTerm Then
            ' Lines from another pivot term stay in the forming list for that term's pass.
            Continue For
         End If

         'Check whether this line is even qualified for finding more.
         'First we remove it from the forming table. It is either
         'going to be placed into thhe pattern table, or 
         'back in the forming table. We remove it here
         'to match any return statements
         slFormingData.RemoveAt(nIndex)

         'if any of these fail then this line is not asctive
         If tData.tKey.nStartRec < 0 OrElse
            tData.tKey.nEndRec < 0 Then
            ' The line has already been removed, so a negative record drops it for good.
            Continue For
         End If

         'Initialize the new line class from the old Pattern data
         oTL.Type = enuPatternType.enuDeducted
         oTL.DataSelection = oBlob.nDataSelection
         oTL.StepDir = 1
         oTL.IndexFoundAt = tData.nFormRec
         oTL.IndexFirstData = tData.tKey.nStartRec
         oTL.IndexFirstFound = tData.tKey.nStartRec
         ' The last data bar is one before the stored end record.
         oTL.IndexLastData = tData.tKey.nEndRec - 1
         oTL.IndexLastFound = oBlob.nLastTouch

         'Initialize the 2 touching pivots to the correct line.
         'We should always have a touching pivot since we are
         'tracking an existing pattern
         Dim pivots() As Int32 = {oTL.IndexFirstFound, oTL.IndexLastFound}
         ' Only the first found bar and the last touch survive in the blob. The rebuilt line
         ' passes exactly through those two bars, so its fit is recomputed from them.
         oTL.SetTouchingPivots(pivots)

         'Coef A and B and R2 values are not loaded. Let's create them from the 2 data points
         CLeastSquares.PointSlope(oTL.IndexFirstFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexFirstFound),
                    oTL.IndexLastFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexLastFound),
                    oTL.CoefA, oTL.CoefB, oTL.CorrelationCoef)

         'And extend it to the right!
         'Since this one is currently a deducted patterns , we
         'can't find new pivots to deduct from!
         Call ExtendLine(oTL, slPatternData, oTLData)

      Next

   End Sub


   Private Sub FindNewPatterns(ByVal oTLData As CTrendline.structData,
                               ByRef slPatternData As SortedList,
                               ByVal nStartRec As Int32, ByVal nEndRec As Int32)

      Dim oTL As CTrendline
      Dim nEndIndex As Int32
      Dim nStartIndex As Int32
      Dim nMinPivots As Int32

      '---------------------
      'Creating the trendline object, also initializes the
      'date field for the line.
      '---------------------
      nMinPivots = -1

      oTL = New CTrendline(Me.mfLSFitR2, Me.mnMinPoints)
      oTL.StepDir = 1

      nEndIndex = nStartRec
      Dim oSelection As CTrendline.enuDataSelection = Nothing

      'Find 2 pivot points that are correlated to base our trendline on.
      While CTrendline.GetNextPivot(oTLData, oSelection, nMinPivots, nEndIndex)

         ' Cancellation is checked once per pivot. A cancel ends the search but keeps patterns
         ' already added.
         If CBool(Not goProcess Is Nothing) Then
            Call goProcess.DoEvents(False)

            If goProcess.ProcessIsCanceled Then
               Exit While
            End If
         End If

         oTL.DataSelection = oSelection
         oTL.IndexFoundAt = nEndIndex

         Select Case mnMethod
            Case enuMethod.enuMethodSearchForLines
               Call oTL.ReverseFitPivots(CTrendline.enuStopCondition.AllowOneSkippedPivot,
                                         nEndIndex,
                                         oTLData, False
                                         )

            Case enuMethod.enuMethodUseMediumMinMax, enuMethod.enuMethodUseLongMinMax
               Call oTL.MMPivot(CInt(mnMethod), nMinPivots, nEndIndex, oTLData)

            Case Else
               ' An unknown method ends the search for this term with nothing more added.
               Exit Sub

         End Select

         If oTL.IsRightSlope Then
            '-----------------
            'Redefine the line LastSearch bar
            'to the point where the second touching start.
            ' The first data has already be assigned with
            'the parameter tL.IndexFirstData
            '-------------------
            oTL.IndexLastData = oTL.IndexLastFound
            Call oTL.ReduceDataNBars(oTLData)

            ' Checked again because trimming the data can change the slope.
            If oTL.IsRightSlope Then
               oTL.IndexFoundAt = oTL.IndexLastFound
               oTL.IndexLastSearchBar = nEndIndex

               '------------------------
               'Continue wiht this line until is breaks.
               'Allowable 3 records spike.
               '-------------------------
               Call oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak,
                                     CTrendline.enuExtendStop.StopAtBreak,
                                     oTLData)

               '-------------------
               'We always use the break date for the search date
               '------------------
               oTL.IndexFoundAt = nEndIndex

               ' The line must lie within ATR times the multiplier of the data at bar nMinPivots.
               ' Example: ATR 2 and multiplier 3 allow a line between 94 and 106 when the data is
               ' 100.
               Dim fPriceLine As Single = CSng(oTL(nMinPivots))
               Dim fTriRange As Single = oTLData.afATR(nMinPivots) * mfATRMultiplier
               Dim fPriceData As Single = oTLData.ArrData(oTL.DataSelection)(nMinPivots)
               If oTL.PassedR2 AndAlso
                  fPriceData - fTriRange <= fPriceLine AndAlso
                  fPriceLine <= fPriceData + fTriRange Then

                  ' A break is kept only if it is at most 3 bars before nEndIndex. With nEndIndex
                  ' 50, a break at 47 is kept and one at 46 is dropped.
                  If oTL.FoundBreak Then
                     'Only accept small spikes that fail
                     If Not (nEndIndex - oTL.IndexBreakBounce > nMAX_ALLOWABLE_BREAK_BEFORE_FOUND) Then
                        '---------------
                        'Add the pattern to the list only if found
                        '--------------
                        Call DumpPattern(oTL, oTLData, slPatternData)
                     End If
                  Else    'If found a break
                     '-------------
                     'Start a new pattern if the found pattern does not
                     'spike. Currently this feature is active.
                     '------------
                     Call ExtendLine(oTL, slPatternData, oTLData)
                  End If
               End If
            End If
         End If
      End While
   End Sub


   Private Sub ExtendLine(ByRef oTL As CTrendline,
                          ByRef slPatternData As SortedList,
                          ByVal oTLData As CTrendline.structData)

      Dim nMaxIndexBreakBounce As Int32

      ' Each bounce restarts the search from the bounce bar. The loop ends on the first pass
      ' without a bounce.
      Do
         'We are looking for a line over a short period of 
         'time.  The maximum length of the line is a
         'paramter and less than the line extending
         'to the end of the data!   The line maximum must me 4
         'the length from FIRST TOUCHING PIVOT to breakpoint
         'times the parameter.   
         'So if the original line from top to bottom
         'is 20 days, and the parmeter is 5, then
         'the pattern must be found whin the next 100 days.
         'Thus the LastSearchBar is the min days from 
         'the above equation and the last record in the data!

         nMaxIndexBreakBounce = MaxLengthTillExpiration(oTL, oTLData)
         oTL.IndexLastSearchBar = nMaxIndexBreakBounce

         '------------------------
         'Continue wiht this line until is breaks.
         'Allowable 3 records spike.
         '-------------------------
         Call oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak,
                               Me.mnFindReversals,
                               oTLData)

         '---------------------
         'We are about to start an all new line, so if there
         'is an expired line from the last one, add it to the
         'new list of patterns.  
         'NOTE: There will always be an expired line at the end of
         '      each data set unless the line ends at expactly
         '      the last record of the data set.
         '---------------------
         If Not oTL.ExpiredLine Is Nothing Then
            ' The expired line is stored before the current one.
            Call DumpPattern(oTL.ExpiredLine, oTLData, slPatternData)
         End If

         '---------------
         'Add the pattern to the list only if found
         '--------------
         Call DumpPattern(oTL, oTLData, slPatternData)

         '-------------------
         'If the original line bounced then
         'search for the next pattern. 
         '-------------------
         If oTL.FoundBounce Then
            '---------------
            ' If the pattern was a reversal the line is has a sign changes when a new line goes in the 
            ' opposite directions.  So, start searching from the break if the line BOUNCES. 
            ' Which may not be the first instance a new line goes in the opposite direction
            '--------------
            oTL.IndexFoundAt = oTL.IndexBreakBounce
         End If
      Loop While oTL.FoundBounce

   End Sub

   ''' <summary>
   ''' Turns a finished line into a key, measurements and a blob, and adds it to slPatternData. A
   ''' late break also adds an expired copy.
   ''' </summary>
   Private Sub DumpPattern(ByVal oTL As CTrendline,
                           ByVal oTLData As CTrendline.structData,
                           ByRef slPatternData As SortedList)

      Dim sType As String
      Dim sSlope As String
      Dim sNumPivots As String
      Dim sName As String
      Dim nTerm As enuTerm
      Dim nPatternDir As enuSignalSign
      Dim oBlob As New CBlob

      Dim ab() As Byte
      Dim bSkipToNextPattern As Boolean
      Dim nTouchingStartIndex As Int32
      Dim sKey As String
      ' Start values only. The gap to the break is always measured below, so both are always
      ' replaced.
      Dim nMinLineLength As Int32 = 2000
      Dim nMaxLineLength As Int32 = 0
      Dim bOK As Boolean

      Dim nIndex As Int32
      Dim afMeasureValues(CInt(CPatternTrendlines.enuMEAS.enuNumMeasurements) - 1) As Single

      Dim tKey As structPatternKey
      tKey.nStartRec = oTL.IndexFirstFound
      ' The key ends at whichever comes later, the bar where the line was found or its break or
      ' bounce. Rerunning over the same data gives the same start, end and type, so the Contains
      ' test drops the repeat.
      tKey.nEndRec = Math.Max(oTL.IndexFoundAt, oTL.IndexBreakBounce)
      tKey.nType = oTL.Type

      'Dont add the same pattern to the list
      'more than once.
      'The pattern table ends up being the same 
      'it started with and continues to grow
      If slPatternData.Contains(tKey) Then
         Exit Sub
      End If

      sType = Nothing
      '----------------
      'If the line broke before finding a reversal?
      '   We found a reversal!!!  It can not break and bounce!
      '   
      '---------------
      If oTL.Type = enuPatternType.enuFormed Then

         ' Break_Type is -1 for reversals and +1 for breaks. It stays 0 for expired and forming
         ' lines.
         If oTL.FoundBounce Then
            sType = "TLR"
            nPatternDir = CType(-oTL.DataSign, enuSignalSign)
            ' True when the break comes two or more bars after the found bar. Found at 100 with a
            ' break at 102 sets it, while a break at 101 does not. Such a line is stored twice
            ' below: as an expired pattern ending the bar before the break, and as the break
            ' pattern itself.
            If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then
               'Ends break immediately
               bSkipToNextPattern = True
            End If
            'Down breaks happen during +1 sign of data so we return -1 as the break sign
            'Up breaks are negative changes and failed breaks are positive changes
            afMeasureValues(enuMEAS.Break_Type) = -1 'We reversed the sign in the line above, so counteract that

         ElseIf oTL.FoundBreak Then
            '---------------
            'If the user only wants reversals, and we
            'found a line that bounced we don't want to process
            'the new line since this line is not a breakout on 
            'its own.
            '---------------
            If Me.mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then
               ' With StopAtBounce only reversals are wanted, so a plain break is not stored at
               ' all.
               Exit Sub
            End If
            sType = "TLB"
            nPatternDir = CType(oTL.DataSign, enuSignalSign)
            If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then
               'Ends break immediately
               bSkipToNextPattern = True
            End If
            'Up breaks are positive changes in the same direction and failed breaks are negative changes
            'Down breaks do not happen like this, since the line does not use the data or we set it to 0 if so.
            afMeasureValues(enuMEAS.Break_Type) = 1
         End If

      ElseIf oTL.Type = enuPatternType.enuExpired Then
         sType = "EXP"
         'Not used since the pattern never breaks
         nPatternDir = 0
      Else
         sType = "TLF"
         'Not used since the pattern is still ongoing
         nPatternDir = 0
         ' tKey was fixed above, so this only moves the break used by the gap measurement, the
         ' blob and the drawn line to the last record. That record is never before the key end, so
         ' the blob stores no break offset and decoding puts the break at the pattern end.
         oTL.IndexBreakBounce = oTLData.NumRec - 1
      End If
      '---------------
      'Create the pattern key for the TrendLines Table.
      '---------------
      sSlope = LineSlopeWithSign(oTL.CoefB)
      ' Every count of five or more shares the key text 5+.
      sNumPivots = IIf(oTL.NumPivots >= 5, "5+", oTL.NumPivots)
      nTerm = TermAsPivotTerm(oTLData.nPivotTerm)

      'The 6 basic measurements
      afMeasureValues(enuMEAS.Correlation_Coef) = oTL.CorrelationCoef
      afMeasureValues(enuMEAS.Pivot_Term) = oTLData.nPivotTerm
      afMeasureValues(enuMEAS.Num_Pivots) = oTL.NumPivots
      afMeasureValues(enuMEAS.Slope) = LineSlopeInDegrees(oTL.CoefB)
      afMeasureValues(enuMEAS.Length) = oTL.LengthFromFirstFound

      '--------------------------------------
      'create the blob data.
      '-------------------------------------
      oBlob.nDataSelection = oTL.DataSelection
      oBlob.nPivotTerm = oTLData.nPivotTerm
      oBlob.nLastTouch = oTL.IndexLastFound
      oBlob.bIsExtension = False

      '------------------------------
      'Pattern is on going. We want to allow at most n consecutive 
      'spikes
      '------------------------------
      For nIndex = 1 To CInt(oTL.MinPoints) - 1

         ' Measures gaps between consecutive touching pivots, over the first MinPoints pivots
         ' only. After the loop the For variable equals MinPoints, so the lines below add the gap
         ' from the last of those pivots to the break. Example: pivots 10, 25 and 40 with
         ' MinPoints 3 and a break at 60 give gaps 15, 15 and 20, so the minimum is 15 and the
         ' maximum is 20.
         nMaxLineLength = Math.Max(nMaxLineLength,
                                   oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1)
                                   )
         nMinLineLength = Math.Min(nMinLineLength,
                                   oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1)
                                   )

      Next

      nMaxLineLength = Math.Max(nMaxLineLength,
                                oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1)
                                )
      nMinLineLength = Math.Min(nMinLineLength,
                                oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1)
                                )

      '----------------------
      'Add the extension pattern
      '---------------------
      If bSkipToNextPattern Then

         nTouchingStartIndex = oTL.IndexBreakBounce

         ' The expired copy ends one bar earlier so its key differs from the break pattern's.
         ' Example: found at 100 with a break at 105 gives a key end of 105, an expired pattern
         ' ending at 104 and a break record of 104.
         tKey.nEndRec -= 1
         If Not slPatternData.Contains(tKey) Then

            'Go through the mechanics of creating the new pattern

            'create the pattern description.
            sName = "EXP"
            sKey = MyBase.MakePatternKey(nTerm, sName, sSlope, sNumPivots)

            ' The break record equals the end record here, so the expired blob stores no break
            ' offset.
            oBlob.nIndexBreakRec = Math.Min(oTL.IndexBreakBounce, tKey.nEndRec)
            'Note, encode until the line expires
            ab = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound,
                                  oBlob.nIndexBreakRec, tKey.nEndRec)

            bOK = SlopeTest(tKey, oBlob, oTLData)

            ' Same filters as the break pattern below, applied to the expired copy.
            If Not oBlob.bHasError And
               nMinLineLength >= MyBase.ParameterValue(enuPARMS.enuParmMinDistPnts) And
               nMaxLineLength <= MyBase.ParameterValue(enuPARMS.enuParmMaxDistPnts) And
               bOK Then

               'From Patterns
               Call AddNewPattern(nTerm, sName, sSlope, sNumPivots,
                                  sKey, Me.PatternDescription(sKey),
                                  Me.msName, tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec,
                                  enuPatternType.enuExpired, 0, oBlob,
                                  ab, slPatternData, oTLData.oDP, afMeasureValues,
                                  Me.mnPatternsToReturn, nMinLineLength, nMaxLineLength)
            End If

            '---------------------
            'Put the pattern end back, and reset the blob with its original break point
            '----------------------
            oBlob.nIndexBreakRec = nTouchingStartIndex
            ' The break pattern added below then reports the break bar as where it was found. This
            ' and the break record reset happen only when the expired key was new.
            oTL.IndexFoundAt = tKey.nEndRec + 1

         End If
         ' Restores the key end for the break pattern.
         tKey.nEndRec += CInt(1)
      Else
         oBlob.nIndexBreakRec = oTL.IndexBreakBounce
      End If
      '--------------
      'Add the pattern
      '-------------
      sKey = MyBase.MakePatternKey(nTerm, sType, sSlope, sNumPivots)
      ab = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound,
                            oTL.IndexBreakBounce, tKey.nEndRec)


      bOK = SlopeTest(tKey, oBlob, oTLData)

      ' A pattern is kept only if its blob encoded and its shortest gap is at least the minimum
      ' distance. Its longest gap must also be at most the maximum distance, and its slope must
      ' lie in the angle range.
      If Not oBlob.bHasError And
         nMinLineLength >= MyBase.ParameterValue(enuPARMS.enuParmMinDistPnts) And
         nMaxLineLength <= MyBase.ParameterValue(enuPARMS.enuParmMaxDistPnts) And
         bOK Then

         Call AddNewPattern(nTerm, sType, sSlope, sNumPivots,
                      sKey,
                      Me.PatternDescription(sKey),
                      Me.msName, tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec,
                      oTL.Type, nPatternDir, oBlob, ab, slPatternData,
                      oTLData.oDP, afMeasureValues, Me.mnPatternsToReturn, nMinLineLength, nMaxLineLength)

      End If

   End Sub

   Private Function SlopeTest(ByVal tKey As structPatternKey, ByVal oBlob As CBlob, ByVal oTLData As CTrendline.structData) As Boolean
      Dim nR1 As Int32
      Dim nR2 As Int32
      Dim fY1 As Single
      Dim fY2 As Single
      Dim fSlope As Single

      nR1 = tKey.nStartRec
      fY1 = oTLData.ArrData(oBlob.nDataSelection)(nR1)

      nR2 = oBlob.nLastTouch
      fY2 = oTLData.ArrData(oBlob.nDataSelection)(nR2)

      ' Slope in data units per bar, from the key start to the last touch.
      fSlope = ( fY2 -fY1 ) / CSng(( nR2 - nR1 ) )

      'utilize the normalized slope
      fSlope = NormalizedSlope(oTLData, fSlope)

      ' The absolute value is compared, so falling lines are tested like rising ones. A negative
      ' minimum angle sets no lower limit.
      SlopeTest = (Math.Abs(fSlope) >= MyBase.ParameterValue(enuPARMS.enuParmMinAngle) And
         Math.Abs(fSlope) <= MyBase.ParameterValue(enuPARMS.enuParmMaxAngle))

   End Function

   Private Function MaxLengthTillExpiration(ByVal oTL As CTrendline,
                                            ByVal oTLData As CTrendline.structData) As Int32

      ' Example: first found 50, LengthFirstFoundFoundAt 20 and a distance limit of 4 cap the
      ' search at 130, or at the last record if that comes sooner. CInt rounds to nearest, with
      ' halves going to even.
      Return Math.Min(oTL.IndexFirstFound + CInt(oTL.LengthFirstFoundFoundAt * Me.mfDistanceLimit),
                      oTLData.NumRec - 1)

   End Function

   Private Function RebuildPatterns(ByVal atResults() As TypePatternResult,
                                   ByRef slPatternData As SortedList,
                                   ByRef slFormingData As SortedList,
                                   ByVal oData As CTrendline.structData
                                    ) As Boolean
      Dim nIndex As Int32
      Dim tData As structPatterns
      Dim bError As Boolean


      ' With no prior results this returns False and leaves the lists untouched.
      If atResults Is Nothing Then
         Exit Function
      End If

      For nIndex = 0 To atResults.Length - 1

         ' Any failed rebuild or blob error makes the whole call return True.
         bError = bError Or tData.RebuildPattern(atResults(nIndex), oData.oDP)

         'Decode the blob and add it to the structPatterns data.
         tData.oBlob = CBlob.DecodeBlob(atResults(nIndex).anBlobData,
                                       tData.tKey.nStartRec,
                                       tData.tKey.nEndRec, oData.NumRec)
         ' A blob is Nothing when its records fall outside the data. That result is skipped
         ' without counting as an error.
         If tData.oBlob IsNot Nothing Then
            bError = bError Or CType(tData.oBlob, CBlob).bHasError
            ' Deducted lines go to the forming list to be extended again, and everything else is
            ' final. On a duplicate key the first entry is kept.
            If tData.tKey.nType = enuPatternType.enuDeducted Then
               If Not slFormingData.Contains(tData.tKey) Then
                  slFormingData.Add(tData.tKey, tData)
               End If
            Else
               If Not slPatternData.Contains(tData.tKey) Then
                  slPatternData.Add(tData.tKey, tData)
               End If
            End If
         End If

      Next

      RebuildPatterns = bError

   End Function

   ''' <summary>
   ''' Holds the per-pattern details kept between runs. Records are absolute in memory and relative
   ''' to the first pivot once encoded.
   ''' </summary>
   Public Class CBlob

      'The data on which to set the trendline
      Public nDataSelection As CTrendline.enuDataSelection
      'Pivot term.  Patterns must be created in the same
      'pivot terms.
      Public nPivotTerm As enuTerm

      Public bIsExtension As Boolean
      Public nLastTouch As Int32

      Public nIndexBreakRec As Int32
      Public bHasError As Boolean

      Public Function EncodeBlob(ByVal oTLData As CTrendline.structData,
                                 ByVal nFirstPivot As Int32,
                                 ByVal nIndexBreakRec As Int32, ByVal nEndRec As Int32) As Byte()

         Dim nLastTouching As Int32
         Dim oEncoder As CBitEncoder
         Dim aByte() As Byte
         Dim nMax As Int32

         ' Both offsets are counted from nFirstPivot, and 2047 is the largest value 11 bits hold.
         ' Example: first pivot 100 and last touch 2200 give 2100, which sets bHasError and
         ' returns Nothing.
         nLastTouching = Me.nLastTouch - nFirstPivot
         oEncoder = New CBitEncoder()

         'Encode the blob
         nMax = 2047

         'if there is not enough room in our bytes, then we simply don't add a 
         'pattern.
         If nLastTouching > nMax OrElse
            nIndexBreakRec - nFirstPivot > nMax Then

            Me.bHasError = True
            Return Nothing
         Else

            ' The layout is 1 bit of data selection, 2 bits of pivot term, 1 bit of extension flag
            ' and 11 bits of last-touch offset. Then comes a 1-bit break flag, followed only when
            ' it is set by an 11-bit break offset. That makes 16 or 27 bits. DecodeBlob reads the
            ' same fields in the same order and widths, so a change here must be made there too.
            Call oEncoder.OpenBitEncoder(4)
            Call oEncoder.Encode(1, Me.nDataSelection)
            Call oEncoder.Encode(2, Me.nPivotTerm)
            Call oEncoder.Encode(1, Me.bIsExtension)
            'The Touching bar can't be more than 2047 bars away from the first touch
            Call oEncoder.Encode(11, nLastTouching)
            'The break bar can only be 2047 bars away from the first of the trendline
            If nIndexBreakRec < nEndRec Then
               ' A break on or after nEndRec stores no offset. The decoder then places the break
               ' at the pattern's end record.
               Call oEncoder.Encode(1, True)
               Call oEncoder.Encode(11, nIndexBreakRec - nFirstPivot)
            Else
               Call oEncoder.Encode(1, False)
            End If
            aByte = oEncoder.CloseBitEncoder()
            ' bHasError is only ever OR'd, never cleared, so an error from an earlier encode on
            ' this blob stays set for later ones.
            Me.bHasError = Me.bHasError Or oEncoder.HasError
            Return aByte
         End If

      End Function

      ''' <summary>
      ''' Returns Nothing, not a blob with bHasError, when either record lies outside 0 to nNumRec -
      ''' 1. Callers must test for Nothing before reading any field.
      ''' </summary>
      Public Shared Function DecodeBlob(ByVal aByte() As Byte, ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal nNumRec As Int32) As CBlob

         Dim oEncoder As New CBitEncoder()
         Dim oBlob As New CBlob()

         If nStartRec < 0 Or
            nStartRec >= nNumRec OrElse
            nEndRec < 0 Or
            nEndRec >= nNumRec Then
            Return Nothing
         End If

         Call oEncoder.OpenBitDecoder(aByte)
         oBlob.nDataSelection = CInt(oEncoder.Decode(1, GetType(Integer)))
         oBlob.nPivotTerm = CInt(oEncoder.Decode(2, GetType(Integer)))
         oBlob.bIsExtension = CBool(oEncoder.Decode(1, GetType(Boolean)))
         ' Offsets were stored relative to the first pivot. Adding nStartRec restores absolute
         ' records only when nStartRec is that same first pivot, which is the key start
         ' DumpPattern uses.
         oBlob.nLastTouch = CInt(oEncoder.Decode(11, GetType(Integer))) + nStartRec

         If CBool(oEncoder.Decode(1, GetType(Boolean))) Then
            oBlob.nIndexBreakRec = CInt(oEncoder.Decode(11, GetType(Integer))) + nStartRec
         Else
            oBlob.nIndexBreakRec = nEndRec
         End If

         Call oEncoder.CloseBitDecoder()

         ' A last touch at or past the record count marks the blob bad, for example when it is
         ' decoded against fewer records than it was built on.
         oBlob.bHasError = oBlob.bHasError Or
            oEncoder.HasError Or
            oBlob.nLastTouch >= nNumRec

         Return oBlob

      End Function

   End Class

   Public Enum enuPatterns
      enuPatternsFormedOnly = -1
      enuPatternsReturnAll = 0
      enuPatternsFormedAndFormingOnly = 1
   End Enum


End Class
