Option Explicit On

Imports CallaRo.CPatternBase


''' <summary>
''' Candlestick tests over price bars. Each routine is called for one end record nRec and appends
''' each find to atPatternData and atResults at index nNumPatterns, then increments nNumPatterns.
''' The two arrays must stay the same length, and nNumPatterns must equal that length on entry.
''' </summary>
Public Module modPatternUtils

    ''' <summary>
    ''' The ordinal of each member is stored as afMeasurements(0) of a find (Hammer = 0 through
    ''' ThreeMethodsBear = 31), so inserting or reordering members changes the stored codes. All =
    ''' 32 is the wildcard that runs every test in a routine.
    ''' </summary>
    Public Enum enuCandleType
        Hammer = 0
        Piercing
        EngulfingBull
        HaramiBull
        InvertedHammer
        DojiStarBull
        CounterAttackBull
        KickingBull
        MorningStar
        ThreeInsideUp
        ThreeOutsideUp
        BeltHoldBull
        ThreeWhiteSoldiers
        TasukiBull
        ThreeMethodsBull
        StickSandwich
        HangingMan
        DarkCloudCover
        EngulfingBear
        HaramiBear
        ShootingStar
        DojiStarBear
        CounterAttackBear
        KickingBear
        EveningStar
        ThreeInsideDown
        ThreeOutsideDown
        BeltHoldBear
        ThreeBlackCrows
        SideBySideWhiteLines
        TasukiBear
        ThreeMethodsBear
        All
    End Enum

    'compute candle measurements
    Public Sub CandleMeasurements(ByRef afOpen() As Single, ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef fBodyOne As Single, ByRef fBodyTwo As Single, ByRef fBodyThree As Single, ByRef fBodyFour As Single, ByRef fBodyFive As Single, ByRef fUpShadowOne As Single, ByRef fUpShadowTwo As Single, ByRef fUpShadowThree As Single, ByRef fLoShadowOne As Single, ByRef fLoShadowTwo As Single, ByRef fLoShadowThree As Single, n As Integer)

        ' Compute candle body heights
        fBodyFive = afClose(n - 4) - afOpen(n - 4)
        ' Bar n is the latest bar ("One"), and bodies reach back to n - 4, so n must be at least
        ' 4. A positive body is a rising bar. Shadows are computed only for n, n - 1 and n - 2.
        fBodyFour = afClose(n - 3) - afOpen(n - 3)
        fBodyThree = afClose(n - 2) - afOpen(n - 2)
        fBodyTwo = afClose(n - 1) - afOpen(n - 1)
        fBodyOne = afClose(n) - afOpen(n)

        ' A lower shadow runs from the body bottom to the low, and an upper shadow from the high
        ' to the body top. Example: open 10, close 12, high 13, low 9 gives body 2, lower shadow 1
        ' and upper shadow 1. IIf evaluates both branches, which reads only bars already indexed.
        fLoShadowThree = CSng(IIf((afClose(n - 2) > afOpen(n - 2)), afOpen(n - 2), afClose(n - 2))) - afLow(n - 2)
        fUpShadowThree = afHigh(n - 2) - CSng(IIf((afClose(n - 2) < afOpen(n - 2)), afOpen(n - 2), afClose(n - 2)))

        fLoShadowTwo = CSng(IIf((afClose(n - 1) > afOpen(n - 1)), afOpen(n - 1), afClose(n - 1))) - afLow(n - 1)
        fUpShadowTwo = afHigh(n - 1) - CSng(IIf((afClose(n - 1) < afOpen(n - 1)), afOpen(n - 1), afClose(n - 1)))

        fLoShadowOne = CSng(IIf((afClose(n) > afOpen(n)), afOpen(n), afClose(n))) - afLow(n)
        fUpShadowOne = afHigh(n) - CSng(IIf((afClose(n) < afOpen(n)), afOpen(n), afClose(n)))

    End Sub

    ''' <summary>
    ''' Tests only bar nRec, and only when anDir(nRec) is Up. The hammer needs a lower shadow over 2
    ''' × |body| and an upper shadow under 0.3 × |body|: body 1 needs a lower shadow above 2 and an
    ''' upper shadow below 0.3. A zero body would need a negative upper shadow.
    ''' </summary>
    Public Sub OneBarBullishPatterns(nRec As Integer, _
                                     oDP As CallaRo.CNSDPBase, _
                                     anDir() As CallaRo.enuDirection, _
                                     fBodyOne As Single, _
                                     fLoShadowOne As Single, _
                                     fUpShadowOne As Single, _
                                     sName As String, _
                                     nNumMeasurements As Integer, _
                                     ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                     ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                     ByRef nNumPatterns As Integer, _
                                     bCPRM3 As Boolean)

        ' Determine trend
        If anDir(nRec) = CallaRo.enuDirection.Up Then

            ' Hammer 
            '
            ' Upside Scenario  ___I___ 
            '                       I
            '                    I_____I
            '                       I
            '                       I
            If fLoShadowOne > 2 * Math.Abs(fBodyOne) And fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                ' The code must be set before AddPattern. Without bCPRM3, AddPattern appends
                ' direction and bar count to it ("H" becomes "HL1"). With bCPRM3 it writes them
                ' into the slope code instead and leaves "HL". AddResult builds the key from the
                ' finished fields, so the order is code, then AddPattern, then AddResult. Every
                ' find below follows it.
                atPatternData(nNumPatterns).sPatternCode = "H" & CStr(IIf(bCPRM3, "L", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Buy, bCPRM3)
                
                ' Add the description
                Dim sKey As String = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                ' AddResult has just grown atResults to index nNumPatterns, so this element exists
                ' only after that call.
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' Measurement 0 is the enuCandleType ordinal of the find. Measurements 1 to 3
                ' describe bar nRec only, even for multi-bar finds. The ReDim makes
                ' nNumMeasurements + 1 slots, so nNumMeasurements must be at least 3.
                atResults(nNumPatterns).afMeasurements(0) = CSng(0)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' The shape test is the same as the hammer's, but it applies only when anDir(nRec) is Down.
    ''' The code is measurement 16.
    ''' </summary>
    Public Sub OneBarBearishPatterns(nRec As Integer, _
                                     oDP As CallaRo.CNSDPBase, _
                                     anDir() As CallaRo.enuDirection, _
                                     fBodyOne As Single, _
                                     fLoShadowOne As Single, _
                                     fUpShadowOne As Single, _
                                     sName As String, _
                                     nNumMeasurements As Integer, _
                                     ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                     ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                     ByRef nNumPatterns As Integer, _
                                     bCPRM3 As Boolean)

        ' Determine trend
        If anDir(nRec) = CallaRo.enuDirection.Down Then

            ' Hanging Man
            '
            ' Downside Scenario        
            '                        I
            '                     I_____I
            '                        I
            '                       I
            '                   ___I___
            If fLoShadowOne > 2 * Math.Abs(fBodyOne) And fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "H" & CStr(IIf(bCPRM3, "S", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Sell, bCPRM3)

                ' Add the description
                Dim sKey As String = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(16)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' nRec must be at least 1. Most tests run only when anDir(nRec) is Up. Counterattack and
    ''' Kicking sit outside that check and use their own conditions. With All, several finds can be
    ''' appended for the same nRec.
    ''' </summary>
    Public Sub TwoBarBullishPatterns(nRec As Integer, _
                                     oDP As CallaRo.CNSDPBase, _
                                     anDir() As CallaRo.enuDirection, _
                                     fBodyOne As Single, _
                                     fLoShadowOne As Single, _
                                     fUpShadowOne As Single, _
                                     fBodyTwo As Single, _
                                     fLoShadowTwo As Single, _
                                     fUpShadowTwo As Single, _
                                     sName As String, _
                                     nNumMeasurements As Integer, _
                                     nCandleType As enuCandleType, _
                                     ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                     ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                     ByRef nNumPatterns As Integer, _
                                     bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afLow() As Single = oDP.ArrLow
        Dim sKey As String
        
        ' Determine trend
        If anDir(nRec) = CallaRo.enuDirection.Up Then

            '***********************************
            '* Long pattern (2 bars)           *
            '***********************************

            ' Piercing Lines
            ' 
            ' [The Market]  Body[1] < 0
            '               Body[0] > 0
            '               Close[0] > Open[1] - Body[1]/2
            '               Close[0] < Open[1]
            ' Color               _________                         
            '                    1  |       |
            '    ____________       |       |
            '   |            |      |       |
            '   |            |      |       |
            ' I |      ?     | I    |   0   |
            '   |            |      |       |
            '   |____________|
            '
            '
            ' Upside Definition   Close[1] > Open[0]  [will imply over or undershadows]
            '                       Stock > Shadow + Body * pdUF
            '                       Shadow < (Body[0] * pdUR  + Stock
            ' Downside Definition  Stock < Shadow + Body * pdDF
            '                       Shadow > (Body[0] * pdDR  + Stock
            If nCandleType = enuCandleType.Piercing Or _
               nCandleType = enuCandleType.All Then

                ' Bar n - 1 falls and bar n rises, opens below the prior low, and closes above the
                ' prior body's midpoint but below the prior open. Example: prior 110→100 has
                ' midpoint 105 (the body of -10 halves to -5), so the close must fall between 105
                ' and 110.
                If fBodyTwo < 0 And _
                   fBodyOne > 0 And _
                   afOpen(nRec) < afLow(nRec - 1) And _
                   afClose(nRec) > (afOpen(nRec - 1) + fBodyTwo / 2) And _
                   afClose(nRec) < afOpen(nRec - 1) And _
                   fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "P" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(1)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Bullish Engulfing Lines (Bullish)
            '
            ' Description                  
            '
            ' [Assumption]
            '
            ' Scenario  _____________          ____________
            '          |             |        |            |
            '          |           C |        |C           |
            '          |         0   |        |            |
            '          |             |        |            |
            '  _________________     |        |            |
            ' |             1   |    |        |            | 
            ' |                 |    |        |            |
            ' |                 |    |        |            |
            ' |             O   |    |        |O           |
            ' |                 |    |        |            |
            ' |                 |    |        |            |
            ' |_________________|    |        |            |
            '        Pattern   |     |Upside  |   DnSide   |
            '
            If nCandleType = enuCandleType.EngulfingBull Or _
               nCandleType = enuCandleType.All Then

                ' The rising body strictly covers the prior falling body: it opens below the prior
                ' close and closes above the prior open.
                If afClose(nRec) > afOpen(nRec) And _
                   afOpen(nRec - 1) > afClose(nRec - 1) And _
                   afOpen(nRec - 1) < afClose(nRec) And _
                   afClose(nRec - 1) > afOpen(nRec) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "E"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(2)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If

            ' Bullish Harami (2 Bars -> Long)
            '
            ' Description                  
            '
            ' [Assumption]
            '              
            '     ________     |       
            '    |        |    |       
            '    |        |    |       
            '    |    T   |    |       
            '  __|____    |    |-------        
            ' |  |T   |   | X  |       
            ' |  |    |   |    |- 
            ' |  |    |   |    |       
            ' |  |_X__|   |    |------          
            ' |        |   |    |       
            ' |        |   |    |       
            ' |________|   |    |       
            '   Pattern  I Upside I DownSide      
            '
            If nCandleType = enuCandleType.HaramiBull Or _
               nCandleType = enuCandleType.All Then

                ' The prior bar falls, and the current body is under one eighth of it and lies
                ' strictly inside it. A prior body of 10 allows up to 1.25. The IIf picks the top
                ' and bottom of the current body by its sign.
                If fBodyTwo < 0 And _
                   Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 8 And _
                   afOpen(nRec - 1) > CSng(IIf(fBodyOne > 0, afClose(nRec), afOpen(nRec))) And _
                   afClose(nRec - 1) < CSng(IIf(fBodyOne > 0, afOpen(nRec), afClose(nRec))) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "R"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(3)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If


            ' Inverted Hammer (Long) 
            '
            ' Upside Scenario                 _____
            '                                |     |
            '          _____                 |  I  |
            '         |     |                |     |
            '         |     |                |     |
            '         |  I  |________________|     |
            '         |     |                 |     |
            '         |     |                 |     |
            '         |     |_________________|     |
            ' 
            If nCandleType = enuCandleType.InvertedHammer Or _
               nCandleType = enuCandleType.All Then

                ' The prior bar falls, and the whole current body sits below the prior close. The
                ' body is under half the prior body, the lower shadow under half the body, and the
                ' upper shadow over three times the body.
                If fBodyTwo < 0 And _
                   afClose(nRec - 1) > CSng(IIf(fBodyOne > 0, afClose(nRec), afOpen(nRec))) And _
                   Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 2 And _
                   fLoShadowOne < (Math.Abs(fBodyOne) / 2) And _
                   fUpShadowOne > 3 * (Math.Abs(fBodyOne)) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "I" & CStr(IIf(bCPRM3, "L", ""))
                    ' Recorded as one bar, so the start record is nRec, although the test also
                    ' reads bar nRec - 1.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(4)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If


            ' Doji Star Bullish (2 Bar -> Long)
            '
            ' Description                  
            '
            ' [Assumption]
            '              
            '                        I    
            '                        I
            '     _______     |   ___I___      
            '    |       |    |      I
            '    |       |    |_____I_____   
            '    |   T   |    |      I
            '  __|____   |    |      I
            ' |  |    |  | X  |  
            ' |  |____|  |    |       
            ' |    X    |    |        
            ' |_________|    |         
            '   Pattern  I Upside I DownSide      
            '
            If nCandleType = enuCandleType.DojiStarBull Or _
               nCandleType = enuCandleType.All Then

                ' The body must be exactly zero in Single arithmetic. The prior bar rises, the
                ' doji closes above the prior close, and the prior body exceeds three times the
                ' doji's total shadow: a prior body of 2 allows shadows under about 0.67.
                If fBodyOne = 0 And _
                   fBodyTwo > 0 And _
                   afClose(nRec) > afClose(nRec - 1) And _
                   fBodyTwo > 3 * (fLoShadowOne + fUpShadowOne) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "J"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(5)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If
        End If

        ' Counterattack Lines
        '
        ' Bullish                  _______            _______
        '                    1  |       |      1   |       |
        '    ____________       |       |           |       |
        '   |            |      |       |           |       |      
        '   |         ___i___   0   ___i___ oEnd  0 |  ___i__ 
        ' I |      ?     |   I    __  |      |      |   |   |   I
        '   |            |      i | i |___0  |      |   |   | oStart
        '   |____________|      |_|_|___    |      |   |   |   
        '        Upside           |     |       1   |___|___|   
        '
        If nCandleType = enuCandleType.CounterAttackBull Or _
           nCandleType = enuCandleType.All Then

            ' The bar before nRec must also be marked Up.
            If anDir(nRec - 1) = CallaRo.enuDirection.Up Then

                ' Falling then rising bars with closes within one eighth of the current body, and
                ' the current body larger than the prior one. A body of 8 allows a gap of under 1
                ' between the closes.
                If fBodyTwo < 0 And _
                   fBodyOne > 0 And _
                   Math.Abs(afClose(nRec) - afClose(nRec - 1)) < fBodyOne / 8 And _
                   fBodyOne > Math.Abs(fBodyTwo) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "C"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(6)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If
        End If


        ' Kicking
        '
        '                              _______       _______
        '                            1|       |      |       |
        '    ____________              |       |0     |       |
        '   |            |             |   _f_ |   0  |   _f_ | 
        '   |         _r_|I   I _r__   |  | f | |      |  | f |
        ' I |      ?  |  | |  | | o |1  |  |_f_| |      |  |___|I  
        '   |         |  | |  | | w |   |   ?   |      |  |   |  
        '   |___very__|  |_|__| |_r_|   |_______|      |  |___|          
        '
        If nCandleType = enuCandleType.KickingBull Or _
           nCandleType = enuCandleType.All Then

            ' Falling then rising bars where the current open is above the prior open. Each body
            ' is larger than each of its own shadows.
            If fBodyTwo < 0 And _
               fBodyOne > 0 And _
               afOpen(nRec) - afOpen(nRec - 1) > 0 And _
               fUpShadowTwo < Math.Abs(fBodyTwo) And _
               fLoShadowTwo < Math.Abs(fBodyTwo) And _
               fUpShadowOne < fBodyOne / 1 And _
               fLoShadowOne < fBodyOne / 1 Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "K"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Buy, bCPRM3)

                ' Add the description
                sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(7)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1

            End If
        End If

    End Sub

    ''' <summary>
    ''' The mirror of TwoBarBullishPatterns. nRec must be at least 1. Most tests need anDir(nRec)
    ''' Down, while Counterattack and Kicking have their own checks.
    ''' </summary>
    Public Sub TwoBarBearishPatterns(nRec As Integer, _
                                     oDP As CallaRo.CNSDPBase, _
                                     anDir() As CallaRo.enuDirection, _
                                     fBodyOne As Single, _
                                     fLoShadowOne As Single, _
                                     fUpShadowOne As Single, _
                                     fBodyTwo As Single, _
                                     fLoShadowTwo As Single, _
                                     fUpShadowTwo As Single, _
                                     sName As String, _
                                     nNumMeasurements As Integer, _
                                     nCandleType As enuCandleType, _
                                     ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                     ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                     ByRef nNumPatterns As Integer, _
                                     bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim sKey As String

        ' Determine trend
        If anDir(nRec) = CallaRo.enuDirection.Down Then

            '***********************************
            '* Long pattern (2 bars)           *
            '***********************************

            ' Dark Cloud Cover (short)          
            '             
            ' [The Market]  Body[1] > 0
            '               Body[0] < 0
            '               Close[0] < Open[1] + Body[1]/2
            '               Close[0] > Open[1]
            ' Color               _________   
            '                    1  |       |
            '    ____________       |       |
            '   |            |      |       |
            '   |            |      |       |
            ' I |      ?     |   I  |   0   |
            '   |            |      |       |
            '   |____________|      |       | 
            '
            '
            ' UF : Upper Fraction that must be overshadowed (50%). The price will close above (Body[1] * fUF)
            ' UR : Upper Residual (30% inside the body). The price will not close beyond (-Body[0] * fUF)
            '
            ' Upside Definition   Stock > Shadow - Body * pdUF
            '                     Shadow < Stock + Body[0] * pdUR 
            '
            If nCandleType = enuCandleType.DarkCloudCover Or _
               nCandleType = enuCandleType.All Then

                ' The prior bar rises, and the current bar falls, opens above the prior high, and
                ' closes below the prior midpoint but above the prior open. Its lower shadow is
                ' under 0.3 × body. Example: prior 100→110 means the close must fall between 100
                ' and 105.
                If fBodyTwo > 0 And _
                   fBodyOne < 0 And _
                   afOpen(nRec) > afHigh(nRec - 1) And _
                   afClose(nRec) < (afOpen(nRec - 1) + fBodyTwo / 2) And _
                   afClose(nRec) > afOpen(nRec - 1) And _
                   fLoShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "P" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(17)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If


            ' Bearish Engulfing Lines (short)

            ' [The Market]  Body[1] > 0
            '               Body[0] < 0
            '               Open[0] > Close[1]
            '               Close[0] < Open[1]
            ' Color                  _________     ____________
            '                       |        |    |            |
            '          1  _________ |        |    | 0       O  |
            '            |        C ||        |    |            | 
            '            |       0  ||  1    C |    |            | 
            '            |          ||         |    |            | 
            '            |__________|| O       |  C |            |
            '                       |        |    |            |
            '                       |        |    |            |
            '                       |        |    |            |
            '                       |        |    |            |
            '         Upside        | DnSide |    |  Pattern   |
            '
            If nCandleType = enuCandleType.EngulfingBear Or _
               nCandleType = enuCandleType.All Then

                ' The falling body strictly covers the prior rising body.
                If afClose(nRec) < afOpen(nRec) And _
                   afOpen(nRec - 1) < afClose(nRec - 1) And _
                   afOpen(nRec - 1) > afClose(nRec) And _
                   afClose(nRec - 1) < afOpen(nRec) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "E"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(18)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If


            ' Bearish Harami
            '
            ' [The Market] Body[1] > 0
            '              Open[0] < Close[1]
            '              Close[0] > Open[1]
            ' Color   _________                    
            '        |        |
            '        |        |  O   
            '    ___ |  1     | _0_______
            '   |   ||        ||   0    |
            '   |___||        ||        | 
            '   | 1 ||        || C      |                  
            '    ___ |        ||        |__O 
            '        |        |     1  |   |
            '   Up.  | DnSide |  Pattern|   |             
            '
            If nCandleType = enuCandleType.HaramiBear Or _
               nCandleType = enuCandleType.All Then

                ' The prior bar rises, and the current body is under one eighth of it and lies
                ' strictly inside it.
                If fBodyTwo > 0 And _
                   Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 8 And _
                   afOpen(nRec - 1) < CSng(IIf(fBodyOne < 0, afClose(nRec), afOpen(nRec))) And _
                   afClose(nRec - 1) > CSng(IIf(fBodyOne < 0, afOpen(nRec), afClose(nRec))) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "R"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(19)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Shooting Star 
            '
            ' Downside Scenario  ___I___ 
            '                       I
            '                    I_____I
            '                       I
            '                       I
            If nCandleType = enuCandleType.ShootingStar Or _
               nCandleType = enuCandleType.All Then

                ' The prior bar rises, and the whole current body sits above the prior close. The
                ' body is under half the prior body, with a small lower shadow and an upper shadow
                ' over three times the body.
                If fBodyTwo > 0 And _
                   afClose(nRec - 1) < CSng(IIf(fBodyOne < 0, afClose(nRec), afOpen(nRec))) And _
                   Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 2 And _
                   fLoShadowOne < Math.Abs(fBodyOne) / 2 And _
                   fUpShadowOne > 3 * (Math.Abs(fBodyOne)) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "I" & CStr(IIf(bCPRM3, "S", ""))
                    ' Recorded as one bar, although bar nRec - 1 is read.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(20)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Bearish Doji Star (2 Bar -> Long)
            '
            ' Color    _________     
            '         |        |    
            '    ___  |        |  O _I_
            '   |   | |        |  I   I
            '   | T | |        | _I_  I 
            '   |___|0|        |  _____
            '    ___  |        | |     |
            '   |   | |        | |     | 
            '   | X | |        | |     |
            '   |___| |        | |_____|   
            '   0 Pattern     I Upside | DnSide |
            '
            If nCandleType = enuCandleType.DojiStarBear Or _
               nCandleType = enuCandleType.All Then

                ' An exact zero body after a falling bar, closing below the prior close. The prior
                ' body exceeds three times the doji's total shadow.
                If fBodyOne = 0 And _
                   fBodyTwo < 0 And _
                   afClose(nRec) < afClose(nRec - 1) And _
                   Math.Abs(fBodyTwo) > 3 * (fLoShadowOne + fUpShadowOne) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "J"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(21)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If

        ' Counterattack Lines
        '
        ' Bearish                  _______            _______  
        '                    1  |       |      1   |       |
        '    ____________       |       |           |       |   
        '   |         ___i___   0     |           0 |  ___i__|
        '   |      ?  |   I    |      |             | I |   | oStart
        ' I |      ___|i__      |      |        oEnd |___|_0 | I                 
        '   |_________|____I___|      |       1          |   |   
        '       Downside               |_______         |___|  
        '
        If nCandleType = enuCandleType.CounterAttackBear Or _
           nCandleType = enuCandleType.All Then

            ' Analyze this pattern if the tendency for the second candle is down otherwise it will
            ' conflict with the long CounterAttackLinesPattern_L (avoid ambiguity for LSTM).
            If anDir(nRec - 1) = CallaRo.enuDirection.Down Then

                ' Rising then falling bars with closes within one eighth of the current body, and
                ' the current body larger than the prior one.
                If fBodyTwo > 0 And _
                   fBodyOne < 0 And _
                   Math.Abs(afClose(nRec) - afClose(nRec - 1)) < Math.Abs(fBodyOne) / 8 And _
                   Math.Abs(fBodyOne) > fBodyTwo Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "C"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(22)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If
        End If

        ' Kicking
        '
        '    'too high'    |          _______       _______
        '          _____  |        1|       |      |       |
        '         |     | '|'8'|      |       |0     |       |
        '         |     | = | = |      |   _f_ |   0  |   _r_ | 
        '         |  T  | ' |   I f_ _ |  | f | |      |  | o |
        '         |_____|_|_|___    I  |  |_r_| |      |  | r |I  
        '
        If nCandleType = enuCandleType.KickingBear Or _
           nCandleType = enuCandleType.All Then

            ' Rising then falling bars where the current open is below the prior open. Each body
            ' is larger than each of its own shadows.
            If fBodyTwo > 0 And _
               fBodyOne < 0 And _
               afOpen(nRec) - afOpen(nRec - 1) < 0 And _
               fUpShadowTwo < fBodyTwo And _
               fLoShadowTwo < fBodyTwo And _
               fUpShadowOne < Math.Abs(fBodyOne) And _
               fLoShadowOne < Math.Abs(fBodyOne) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "K"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, enuSignalSign.Sell, bCPRM3)

                ' Add the description
                sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(23)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If
        End If
    End Sub


    ''' <summary>
    ''' nRec must be at least 3: Tasuki reads bar nRec - 3, and three-bar finds read Close(nRec - 3)
    ''' through GetBarIncrement. Bar nRec - 2 is the first of the three.
    ''' </summary>
    Public Sub ThreeBarBullishPatterns(nRec As Integer, _
                                       oDP As CallaRo.CNSDPBase, _
                                       anDir() As CallaRo.enuDirection, _
                                       fBodyOne As Single, _
                                       fLoShadowOne As Single, _
                                       fUpShadowOne As Single, _
                                       fBodyTwo As Single, _
                                       fUpShadowTwo As Single, _
                                       fBodyThree As Single, _
                                       fUpShadowThree As Single, _
                                       sName As String, _
                                       nNumMeasurements As Integer, _
                                       nCandleType As enuCandleType, _
                                       ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                       ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                       ByRef nNumPatterns As Integer, _
                                       bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim sKey As String
        '
        ' Analysis of a long pattern (3 bars and more)
        ' Assume here that all the formations comprehend at most 5 bars.
        ' For Harami, Hammer, and Hanging man we consider only a two bar pattern otherwise it will be counted twice.
        '
        ' Determine trend: analyze the pattern 5-block
        ' - these are the possibilities followed by the number of successive bars in the corresponding direction
        ' 5) UUDUD 'any starting position' * 3
        ' 4) UUDUU 
        ' 4) UDUUD
        ' 3) UUUDU 'shifted to left
        ' 3) UDUUU 'shifted once to the left
        ' 3) DUUUD 'the first bar was neutralized
        ' 3) UUUDD 'this one ends with 3 possibilities
        ' 2) UUDDD 'this one ends with 2 possibilities
        ' 1) UDDDD 'shifted by one to the left (as preceded by a Down)
        ' 1) UUDDU 'along with the Ups preceding, there are 3 Ups following
        ' 2) UDUDU 
        ' 1) DUUUU 'the first bar was neutralized
        ' 1) DDUUU 'same as above.
        '
        ' Determine trend
        If anDir(nRec) = CallaRo.enuDirection.Up Then


            ' Morning Star (3 bar: Long)
            '
            ' Description  _________     _______        _______
            '             |        |   |       | 1   0 |       |
            '             |        |   |   1   |  or   |   1   |
            ' ___ 1__            0 |   | 0     |       |       |
            '|   | 0  |            |
            '|___|__1 | 0'     I '0'I_____1_|
            '    ____|_0__ 1
            '   |    |    |_ 1 or 2. The general case is 2-without shadow
            '   |    |0   |    Beta shadow in Harami Cross is so small that
            '   |____|____|    both cases have nearly similar characteristics
            '                   1
            If nCandleType = enuCandleType.MorningStar Or _
               nCandleType = enuCandleType.All Then

                ' The first bar falls. The second body sits wholly below the first close and is
                ' under a third of the first body. The third bar rises and closes above the first
                ' body's midpoint: for a first bar 110→100 it must close above 105.
                If fBodyThree < 0 And _
                   afClose(nRec - 2) > CSng(IIf(fBodyTwo > 0, afClose(nRec - 1), afOpen(nRec - 1))) And _
                   Math.Abs(fBodyTwo) < Math.Abs(fBodyThree) / 3 And _
                   fBodyOne > 0 And _
                   afClose(nRec) > (afClose(nRec - 2) + Math.Abs(fBodyThree) / 2) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "M" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(8)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If

        '
        '***********************************
        '* One-Two / Long-Short Patterns    *
        '***********************************\
        '
        'Three inside up
        '
        '         Long         '
        '       _______        '
        '  ___ |   1   |   ____'______   
        ' |   ||       |  |    |      |    1
        ' | 0 ||       |  | 1  | 0 or 1  0
        ' |___|| 0     |  |    |       
        '    ___|Short_|  |____|______
        '                       'more long    
        If anDir(nRec - 2) = CallaRo.enuDirection.Up Then


            ' Three Inside Up
            '
            ' Scenario
            ' Three Inside   A Good things   B Things to come
            '                                     
            '                                      
            '          I        I            I     I     
            '      _   I    ____I__      ____I____ I          
            '     |    I   |        | x  |        | I  
            '   I |  0 I   |  opCI_ |   I| 1  Cpc |I 0    
            '     |    I   |    1   |    |        |          
            '  _opo  1 I   |  opo   |  pCp   1    |        
            ' |    |   I   | 1  po  |   I|  pCp   |        
            ' | 0  |   I   |   0    |   I|        |       
            ' |____|   I   |_opC____|   I|________|        
            '        I       1   I            I         
            '        I        I            I                  
            '        I        I            I                  
            '     Long      Upside        DownSide               
            '
            If nCandleType = enuCandleType.ThreeInsideUp Or _
               nCandleType = enuCandleType.All Then

                ' Gated on anDir(nRec - 2), not anDir(nRec). The first bar falls, the second rises
                ' inside the first body, and the third rises and closes above the second close.
                If fBodyThree < 0 And _
                   fBodyTwo > 0 And _
                   afOpen(nRec - 2) > afClose(nRec - 1) And _
                   afClose(nRec - 2) < afOpen(nRec - 1) And _
                   fBodyOne > 0 And _
                   afClose(nRec) > afClose(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "U" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(9)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Three outside
            '
            ' Scenario
            ' Three Inside   A Good things     B Things to come
            '           I          I             I
            '           I          I             I
            '  I____________I       I             I     I               I        I
            ' I              I      I             I    I      ____     I        I
            ' I              I      I   __________I__  I |  C      |    I    c   I
            ' I              I      I  I          I  I  I|         |  I    pc p  I
            ' I _______     I      I  I   co_Cpo__I  I  I|  1  pc  |  I   pc1cp I
            ' I|       |   I      I  I| 0 o  _   I  I  I|         |  I    pcpc I
            ' I|       |   I      I  I|_____|____I  I  I|____0____|  I     pc  I
            ' I|   0   |   I      I  I__I____________I  I  I  C       I     pc  I
            ' I|       |   I      I     I     I        I  I  I         I      p  I
            ' I|       |   I      I     I     I        I  I   I_________I      p  I
            ' I|_______|   I      I     I     I        I  I     I    I         p  I
            '  I_______I    I      I     I     I        I  I     I    I          I
            '      I        I      I     I     I        I  I     I    I          I
            '    Long     Upside           DownSides          Long               I
            '
            If nCandleType = enuCandleType.ThreeOutsideUp Or _
               nCandleType = enuCandleType.All Then

                ' Like Three Inside Up, except the second rising body strictly covers the first
                ' falling body.
                If fBodyThree < 0 And _
                   fBodyTwo > 0 And _
                   afOpen(nRec - 2) < afClose(nRec - 1) And _
                   afClose(nRec - 2) > afOpen(nRec - 1) And _
                   fBodyOne > 0 And _
                   afClose(nRec) > afClose(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "O" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(10)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Belt Hold
            '
            ' Upside Definition Upper Shadow(Under) > 0 ,
            '                     Lower Shadow(Over) = 0
            '                     Body(0) > 5/2 * (|Body(-1)| + |Body(-2)|)
            '
            If nCandleType = enuCandleType.BeltHoldBull Or _
               nCandleType = enuCandleType.All Then

                ' The bar opens exactly at its low and has an upper shadow. Its body exceeds 2.5
                ' times the two prior bodies combined: prior bodies of 1 and 2 need more than 7.5.
                If fBodyOne > 0 And _
                   fBodyOne > 5 * (Math.Abs(fBodyTwo) + Math.Abs(fBodyThree)) / 2 And _
                   fLoShadowOne = 0 And _
                   fUpShadowOne > 0 Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "B"
                    ' Recorded as one bar, although the two prior bodies are read.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(11)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If

        ' Three White Soldier
        '
        ' Description  _________      _________      _________ 
        '             |         |    |         |    |         |
        '             |         |    |         |    |         |
        '           _|__       | o _|__       |  _0|__       |
        '          |  0 | 1  _0_|  | 1  | 1  _C_|_|  2 | 2  _C_
        '          |    | o |     _C_   |    | C   |    |    |    
        '       c  |____|  C   _|_1_|_ C   i|_____|    |   I|____C_   
        '       C       |       0    | C    I        C   I    1    C
        '       C_______|       1____|_C__   I        C   I_______ C
        '         2     i           3     C   I             3   2  C
        '               I                 C  I                   2 i
        '
        If nCandleType = enuCandleType.ThreeWhiteSoldiers Or _
           nCandleType = enuCandleType.All Then

            ' Three rising bars, each with an upper shadow under a third of its body. Closes and
            ' opens both rise, and each open lies below the previous close, within the prior body.
            If fBodyOne > 0 And _
               fBodyTwo > 0 And _
               fBodyThree > 0 And _
               fUpShadowOne < fBodyOne / 3 And _
               fUpShadowTwo < fBodyTwo / 3 And _
               fUpShadowThree < fBodyThree / 3 And _
               afClose(nRec) > afClose(nRec - 1) And _
               afClose(nRec - 1) > afClose(nRec - 2) And _
               afOpen(nRec) > afOpen(nRec - 1) And _
               afOpen(nRec - 1) > afOpen(nRec - 2) And _
               afOpen(nRec) < afClose(nRec - 1) And _
               afOpen(nRec - 1) < afClose(nRec - 2) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "3" & CStr(IIf(bCPRM3, "L", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                ' Add the description
                sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(12)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If
        End If

        '
        ' Tasuki Lines
        '                         'first two should be rising
        '       _______                      'othtervwise Hammer
        '     _|____   |                     _______
        '    | |    |__|_                  __|__   |
        'I   |_| 0  |  | |             I  |  0  |__| |
        ' I______|   _|_| |              I_|__   |_0_| 
        '        |  |_____|               |  | 0   |     
        '        |____0___|               |_ |_____0
        '           UP                   I  |_____| I 
        '           Long                 I DOWN      IDIRECTION
        '
        If nCandleType = enuCandleType.TasukiBull Or _
           nCandleType = enuCandleType.All Then

            ' This check runs regardless of anDir.
            If afClose(nRec - 2) < afClose(nRec - 3) Then

                ' Two rising bars with a gap up (first high below second low). The third falls,
                ' opens inside the second body and closes below the second low, into the gap. It
                ' is signalled as Buy.
                If fBodyThree > 0 And _
                   fBodyTwo > 0 And _
                   afHigh(nRec - 2) < afLow(nRec - 1) And _
                   fBodyOne < 0 And _
                   afOpen(nRec) > afOpen(nRec - 1) And _
                   afOpen(nRec) < afClose(nRec - 1) And _
                   afClose(nRec) < afLow(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "T"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(13)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The mirror of ThreeBarBullishPatterns. nRec must be at least 3 for the side-by-side and
    ''' Tasuki gate, which reads close(nRec - 3).
    ''' </summary>
    Public Sub ThreeBarBearishPatterns(nRec As Integer, _
                                       oDP As CallaRo.CNSDPBase, _
                                       anDir() As CallaRo.enuDirection, _
                                       fBodyOne As Single, _
                                       fLoShadowOne As Single, _
                                       fUpShadowOne As Single, _
                                       fBodyTwo As Single, _
                                       fLoShadowTwo As Single, _
                                       fBodyThree As Single, _
                                       fLoShadowThree As Single, _
                                       sName As String, _
                                       nNumMeasurements As Integer, _
                                       nCandleType As enuCandleType, _
                                       ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                       ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                       ByRef nNumPatterns As Integer, _
                                       bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim sKey As String

        If anDir(nRec) = CallaRo.enuDirection.Down Then

            ' Evening Star (3 bar: Short)
            '
            ' Description       _________     ________      ________
            '                  |          |  |        | 1  |        | 
            ' ___ 1__     0   |       ___|_ |   1    | or |  0     | 
            '|   | 0  |_    |  |  |   |   ||        |    |        |
            '|___|__1 | 0'   I0'|__|___|___|| 0      |    |1_______|
            '    ____|____ 1                1           
            '   |    |    |_ 1 or 2. The general case is 2-without shadow
            '   |    |   0|    Beta shadow is Harami Cross is so small that
            '   |____|____|    both cases have nearly similar characteristics
            '                   1
            If nCandleType = enuCandleType.EveningStar Or _
               nCandleType = enuCandleType.All Then

                ' The first bar rises. The second body sits wholly above the first close and is
                ' under a third of the first body. The third bar falls and closes below the first
                ' body's midpoint.
                If fBodyThree > 0 And _
                   afClose(nRec - 2) < CSng(IIf(fBodyTwo < 0, afClose(nRec - 1), afOpen(nRec - 1))) And _
                   Math.Abs(fBodyTwo) < Math.Abs(fBodyThree) / 3 And _
                   fBodyOne < 0 And _
                   afClose(nRec) < (afClose(nRec - 2) - Math.Abs(fBodyThree) / 2) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "M" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(24)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If

        '
        '***********************************
        '* One-Two / Long-Short Patterns    *
        '***********************************\
        '
        '
        If anDir(nRec - 2) = CallaRo.enuDirection.Down Then

            ' Three inside Down   
            '            '                     
            '       Long I          '
            '       _______                            1  
            ' I ___ |   1   |______  I                 0
            ' I|   ||       |  1   | I          ->  _0____
            ' I|___||   1   |      | I             |  1   |
            ' I    |________1      | I             |      |
            '                      |               |______|
            '
            If nCandleType = enuCandleType.ThreeInsideDown Or _
              nCandleType = enuCandleType.All Then

                ' Gated on anDir(nRec - 2). The first bar rises, the second falls inside the first
                ' body, and the third falls and closes below the second close.
                If fBodyThree > 0 And _
                   fBodyTwo < 0 And _
                   afOpen(nRec - 2) < afClose(nRec - 1) And _
                   afClose(nRec - 2) > afOpen(nRec - 1) And _
                   fBodyOne < 0 And _
                   afClose(nRec) < afClose(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "U" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(25)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If


            ' Three outside
            '
            ' Scenario
            '
            '          I       I         I           I
            '         1I        I        1I     ____I____
            '        oI      _0_I__      0____o|o        |
            '       o I  0   |oO | o I     oO | |  1   o o|
            '      o  I ___   | o | oI       o| |___0  o  |
            '        o| | O|  | O | I         |         o|
            '         |_|__|__|__o_I         |_________o|
            '           I       I            I           I
            '            I      I             I          I
            '              Short Up UpSide              DnSide           
            '                               
            '
            If nCandleType = enuCandleType.ThreeOutsideDown Or _
              nCandleType = enuCandleType.All Then

                ' The second falling body strictly covers the first rising body. The third bar
                ' falls below the second close.
                If fBodyThree > 0 And _
                   fBodyTwo < 0 And _
                   afOpen(nRec - 2) > afClose(nRec - 1) And _
                   afClose(nRec - 2) < afOpen(nRec - 1) And _
                   fBodyOne < 0 And _
                   afClose(nRec) < afClose(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "O" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(26)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Belt Hold
            '
            ' Downside Definition Upper Shadow(Under) = 0 ,
            '                         Lower Shadow(Over) > 0
            '                         |Body(0)| > 5/2 * (|Body(-1)| + |Body(-2)|)
            '
            If nCandleType = enuCandleType.BeltHoldBear Or _
               nCandleType = enuCandleType.All Then

                ' The bar opens exactly at its high and has a lower shadow. Its body exceeds 2.5
                ' times the two prior bodies combined. It is recorded as one bar.
                If fBodyOne < 0 And _
                   Math.Abs(fBodyOne) > 5 * (Math.Abs(fBodyTwo) + Math.Abs(fBodyThree)) / 2 And _
                   fUpShadowOne = 0 And _
                   fLoShadowOne > 0 Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "B"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(27)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If

        ' Three Black Crows
        '
        ' Color  i_______i     i_______i     i_______i     
        '        I       I     I       I  1  I       I     
        '        I       I     I       I     I       I     
        '        I       I     I       I     I       I     
        '    1  _I       I     I       I     I       I     
        'I o I 0  o     _0__   _I___0__I     I _0___I     
        ' Io  1      I  1   o  I  1      I     I|      |     
        ' I 1        I       I I        I  0  I| 0   1 1     
        ' I          I     0_I I        I__   I|1     |     
        ' I          I     _   I I        I I  I|   1__|1     
        ' I_________I      0    I________I_I0_I_________I     
        '
        If nCandleType = enuCandleType.ThreeBlackCrows Or _
           nCandleType = enuCandleType.All Then

            ' Three falling bars, each with a lower shadow under a third of its body. Closes and
            ' opens both fall, and each open lies above the previous close, within the prior body.
            If fBodyOne < 0 And _
               fBodyTwo < 0 And _
               fBodyThree < 0 And _
               fLoShadowOne < Math.Abs(fBodyOne) / 3 And _
               fLoShadowTwo < Math.Abs(fBodyTwo) / 3 And _
               fLoShadowThree < Math.Abs(fBodyThree) / 3 And _
               afClose(nRec) < afClose(nRec - 1) And _
               afClose(nRec - 1) < afClose(nRec - 2) And _
               afOpen(nRec) < afOpen(nRec - 1) And _
               afOpen(nRec - 1) < afOpen(nRec - 2) And _
               afOpen(nRec) > afClose(nRec - 1) And _
               afOpen(nRec - 1) > afClose(nRec - 2) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "3" & CStr(IIf(bCPRM3, "S", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                ' Add the description
                sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(28)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If
        End If


        '
        '***********************************
        '* Continuation and Reversal Lines *
        '***********************************\
        '
        '
        If afClose(nRec - 2) < afClose(nRec - 3) Then
            ' Side by side white lines
            '
            '     _______      ___P___  ___P___
            '    |      0|    |       ||       |
            '  __|____   |    |       ||       |          
            'I |      |   | I  |   1   ||   1   |   1
            '  |______|_0_|   |       ||       |-> o0         
            '      i         o1|_______||_______|
            '
            If nCandleType = enuCandleType.SideBySideWhiteLines Or _
               nCandleType = enuCandleType.All Then

                ' Bar nRec - 1 closes below bar nRec - 2. Then two rising bars have closes within
                ' a fifth of the larger body, and bodies within a factor of 2 of each other.
                ' Bodies of 4 and 5 allow a gap of under 1 between the closes.
                If afClose(nRec - 2) > afClose(nRec - 1) And _
                   fBodyOne > 0 And _
                   fBodyTwo > 0 And _
                   Math.Abs(afClose(nRec) - afClose(nRec - 1)) < CSng(IIf(fBodyOne > fBodyTwo, fBodyOne, fBodyTwo)) / 5 And _
                   fBodyOne < 2 * fBodyTwo And _
                   fBodyTwo < 2 * fBodyOne Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "S" & CStr(IIf(bCPRM3, "S", ""))
                    ' Signalled as Sell over three bars. Under bCPRM3 the code "SS" makes
                    ' GetDescription read it as bearish.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(29)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If

            ' Bearish 
            ' TasukiLine underside
            '
            If nCandleType = enuCandleType.TasukiBear Or _
               nCandleType = enuCandleType.All Then

                ' Two falling bars with a gap down (first low above second high). The third rises,
                ' opens inside the second body and closes above the second high.
                If fBodyThree < 0 And _
                   fBodyTwo < 0 And _
                   afLow(nRec - 2) > afHigh(nRec - 1) And _
                   fBodyOne > 0 And _
                   afOpen(nRec) < afOpen(nRec - 1) And _
                   afOpen(nRec) > afClose(nRec - 1) And _
                   afClose(nRec) > afHigh(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "T"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Sell, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(30)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' nRec must be at least 5: Three Methods reads bar nRec - 4, and five-bar finds read
    ''' Close(nRec - 5).
    ''' </summary>
    Public Sub FiveBarBullishPatterns(nRec As Integer, _
                                      oDP As CallaRo.CNSDPBase, _
                                      anDir() As CallaRo.enuDirection, _
                                      fBodyOne As Single, _
                                      fBodyTwo As Single, _
                                      fBodyThree As Single, _
                                      fBodyFour As Single, _
                                      fBodyFive As Single, _
                                      sName As String, _
                                      nNumMeasurements As Integer, _
                                      nCandleType As enuCandleType, _
                                      ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                      ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                      ByRef nNumPatterns As Integer, _
                                      bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afLow() As Single = oDP.ArrLow
        Dim sKey As String

        ' ThreeMethodsBull
        If nCandleType = enuCandleType.ThreeMethodsBull Or nCandleType = enuCandleType.All Then

            ' The direction checked is that of bar nRec - 3, the first of the small middle bars.
            If anDir(nRec - 3) = CallaRo.enuDirection.Down Then

                ' Bar nRec - 4 rises, and the three middle bars fall, each under half its body: a
                ' first body of 10 allows each under 5. Bar nRec - 1 closes below bar nRec - 3,
                ' and the last bar rises and closes above the open of nRec - 1.
                If fBodyOne > 0 And _
                   fBodyTwo < 0 And _
                   fBodyThree < 0 And _
                   fBodyFour < 0 And _
                   fBodyFive > 0 And _
                   Math.Abs(fBodyFour) < fBodyFive / 2 And _
                   Math.Abs(fBodyThree) < fBodyFive / 2 And _
                   Math.Abs(fBodyTwo) < fBodyFive / 2 And _
                   afClose(nRec - 1) < afClose(nRec - 3) And _
                   afClose(nRec) > afOpen(nRec - 1) Then

                    ' Add a pattern
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "D"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 5, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(14)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1
                End If
            End If
        End If


        ' StickSandwich 
        If nCandleType = enuCandleType.StickSandwich Or nCandleType = enuCandleType.All Then

            ' Downside Scenario  __                         
            '                       I
            '                    1  I_____1                      
            '                       I     I
            '                    1_____1__I__            
            '                       I     I
            '                       I_____I
            If afClose(nRec - 2) < afClose(nRec - 3) Then

                ' Closes fall from nRec - 4 to nRec - 2. Bar nRec - 2 falls, nRec - 1 rises with
                ' its low above close(nRec - 2), and nRec falls and closes within one eighth of
                ' the larger of the two falling bodies from close(nRec - 2).
                If afClose(nRec - 3) < afClose(nRec - 4) And _
                   fBodyThree < 0 And _
                   fBodyTwo > 0 And _
                   afLow(nRec - 1) > afClose(nRec - 2) And _
                   fBodyOne < 0 And _
                   Math.Abs(afClose(nRec - 2) - afClose(nRec)) < CSng(IIf(Math.Abs(fBodyThree) > Math.Abs(fBodyOne), Math.Abs(fBodyThree), Math.Abs(fBodyOne))) / 8 Then

                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "S" & CStr(IIf(bCPRM3, "L", ""))
                    ' Recorded as three bars ending at nRec, although the test reads back to nRec
                    ' - 4.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, enuSignalSign.Buy, bCPRM3)

                    ' Add the description
                    sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                    atResults(nNumPatterns).sDescription = GetDescription(sKey)

                    ' Give the pattern a name
                    atResults(nNumPatterns).sPatternName = sName

                    ' Add the discovery conditions
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    atResults(nNumPatterns).afMeasurements(0) = CSng(15)
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                    ' Update the index/counter
                    nNumPatterns += 1

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' There is no nCandleType parameter, so this test always runs when called. nRec must be at
    ''' least 5.
    ''' </summary>
    Public Sub FiveBarBearishPatterns(nRec As Integer, _
                                      oDP As CallaRo.CNSDPBase, _
                                      anDir() As CallaRo.enuDirection, _
                                      fBodyOne As Single, _
                                      fBodyTwo As Single, _
                                      fBodyThree As Single, _
                                      fBodyFour As Single, _
                                      fBodyFive As Single, _
                                      sName As String, _
                                      nNumMeasurements As Integer, _
                                      ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                      ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                      ByRef nNumPatterns As Integer, _
                                      bCPRM3 As Boolean)

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim sKey As String

        '
        ' ThreeMethods (bearish)
        If anDir(nRec - 3) = CallaRo.enuDirection.Up Then

            ' Bar nRec - 4 falls, and the three middle bars rise, each under half its body. Bar
            ' nRec - 1 closes above bar nRec - 3, and the last bar falls and closes below the open
            ' of nRec - 1.
            If fBodyOne < 0 And _
               fBodyTwo > 0 And _
               fBodyThree > 0 And _
               fBodyFour > 0 And _
               fBodyFive < 0 And _
               fBodyFour < System.Math.Abs(fBodyFive) / 2 And _
               fBodyThree < System.Math.Abs(fBodyFive) / 2 And _
               fBodyTwo < System.Math.Abs(fBodyFive) / 2 And _
               afClose(nRec - 1) > afClose(nRec - 3) And _
               afClose(nRec) < afOpen(nRec - 1) Then

                ' Add a pattern
                ReDim Preserve atPatternData(nNumPatterns)
                atPatternData(nNumPatterns).sPatternCode = "D"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 5, enuSignalSign.Sell, bCPRM3)

                ' Add the description
                sKey = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)

                ' Give the pattern a name
                atResults(nNumPatterns).sPatternName = sName

                ' Add the discovery conditions
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                atResults(nNumPatterns).afMeasurements(0) = CSng(31)
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)

                ' Update the index/counter
                nNumPatterns += 1
            End If
        End If
    End Sub


    ' Add the pattern to the patterns array. This is the array that is 
    ' going to be searched in order to place the result properly.
    Private Sub AddPattern(ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                 nNumPatterns As Integer, oDP As CallaRo.CNSDPBase, _
                                 nEndRec As Integer, _
                                 nBars As Integer, _
                                 nDirection As CallaRo.CPatternBase.enuSignalSign, _
                                 bCPRM3 As Boolean)
        ' The code must already hold the base letter set by the caller. The date lookups need
        ' nEndRec - (nBars - 1) to be a valid record.
        With atPatternData(nNumPatterns)
            ' The start record counts back from the end bar: a 3-bar find ending at 100 starts at
            ' 98, and a 1-bar find starts and ends on the same record.
            .nStartRec = nEndRec - (nBars - 1)
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nEndRec
            .dEndDate = oDP.Date(nEndRec)
            .nTerm = CallaRo.enuTerm.Medium
            .nDirection = nDirection
            ' The suffix is "L" for Buy or "S" for Sell, followed by the bar count. A 2-bar sell
            ' gives "S2", and a 5-bar buy gives "L5".
            Dim sSuffix As String = CStr(IIf(.nDirection = enuSignalSign.Buy, "L", "S")) & CStr(nBars)
            ' With bCPRM3 the slope code starts as the suffix, and the classes are appended after
            ' it ("L1" then "L13"). Otherwise it starts as Nothing, which VB's & treats as an
            ' empty string, so it holds only the class digits.
            If bCPRM3 Then
                .sSlopeCode = sSuffix
            Else
                .sPatternCode &= sSuffix
            End If
            ' Only bar counts 1, 2, 3 and 5 add class and time parts; any other count leaves them
            ' unset. The digits are concatenated with no separator, so their boundaries cannot be
            ' recovered from the code. Dimension keys can be one or two digits, or ten for the
            ' Integer.MaxValue sentinel.
            Select Case nBars
                Case 1
                    .sSlopeCode &= ClassifyCandle(oDP, nEndRec)
                    .sTimeCode = GetRelativeBarDimensions(oDP, nEndRec) & GetBarIncrement(oDP, nEndRec)

                Case 2
                    .sSlopeCode &= ClassifyCandle(oDP, nEndRec) & ClassifyCandle(oDP, nEndRec - 1)
                    .sTimeCode = GetRelativeBarDimensions(oDP, nEndRec) & GetRelativeBarDimensions(oDP, nEndRec - 1) & GetBarIncrement(oDP, nEndRec)

                ' The increment at nEndRec - 2 reads Close(nEndRec - 3), so a three-bar find needs
                ' nEndRec of at least 3.
                Case 3
                    .sSlopeCode &= ClassifyCandle(oDP, nEndRec) & ClassifyCandle(oDP, nEndRec - 1) & ClassifyCandle(oDP, nEndRec - 2)
                    .sTimeCode = GetBarIncrement(oDP, nEndRec) & GetBarIncrement(oDP, nEndRec - 1) & GetBarIncrement(oDP, nEndRec - 2)

                ' Only three candle classes are taken, but there are five increments. The
                ' increment at nEndRec - 4 reads Close(nEndRec - 5), so a five-bar find needs
                ' nEndRec of at least 5.
                Case 5
                    .sSlopeCode &= ClassifyCandle(oDP, nEndRec) & ClassifyCandle(oDP, nEndRec - 1) & ClassifyCandle(oDP, nEndRec - 2)
                    .sTimeCode = GetBarIncrement(oDP, nEndRec) & GetBarIncrement(oDP, nEndRec - 1) & GetBarIncrement(oDP, nEndRec - 2) & _
                                 GetBarIncrement(oDP, nEndRec - 3) & GetBarIncrement(oDP, nEndRec - 4)
            End Select

            .nType = CallaRo.CPatternBase.enuPatternType.TypePattern
        End With

    End Sub

    'Used to characterize a candle body
    Private Function ClassifyCandle(oDP As CallaRo.CNSDPBase, _
                                    nEndRec As Integer) As Integer

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow

        ' Order of the price points from the top to the bottom
        Dim sOrder As String
        Dim nValue As Integer
        ' Select Case True takes the first true case, so order matters. A bar with High = Low is 0
        ' even though its open and close also equal the high. The comparisons are exact Single
        ' equality. Codes: 0 high = low; 1 open = close = high; 2 open at high, close at low; 3
        ' open at high, close between; 4 close at high, open at low; 5 close at high, open
        ' between; 6 open = close = low; 7 open at low, close between; 8 close at low, open
        ' between; 9 open = close, both between; 10 open above close, both between; 11 close above
        ' open, both between.
        Select Case True
            Case afHigh(nEndRec) = afLow(nEndRec)
                sOrder = "LHOC"
                nValue = 0
            Case afHigh(nEndRec) = afOpen(nEndRec)
                sOrder = "O"
                If afHigh(nEndRec) = afClose(nEndRec) Then
                    sOrder &= "CHL"
                    nValue = 1
                Else
                    sOrder &= "H"
                    If afLow(nEndRec) = afClose(nEndRec) Then
                        sOrder &= "LC"
                        nValue = 2
                    Else
                        sOrder &= "CL"
                        nValue = 3
                    End If
                End If
            Case afHigh(nEndRec) = afClose(nEndRec)
                sOrder = "CH"
                If afLow(nEndRec) = afOpen(nEndRec) Then
                    sOrder &= "LO"
                    nValue = 4
                Else
                    sOrder &= "OL"
                    nValue = 5
                End If
            Case Else
                sOrder = "H"
                If afOpen(nEndRec) = afLow(nEndRec) And afClose(nEndRec) = afLow(nEndRec) Then
                    sOrder &= "LOC"
                    nValue = 6
                ElseIf afOpen(nEndRec) = afLow(nEndRec) Then
                    sOrder &= "CLO"
                    nValue = 7
                ElseIf afClose(nEndRec) = afLow(nEndRec) Then
                    sOrder &= "OLC"
                    nValue = 8
                ElseIf afOpen(nEndRec) = afClose(nEndRec) Then
                    nValue = 9
                ElseIf afOpen(nEndRec) > afClose(nEndRec) Then
                    sOrder &= "OCL"
                    nValue = 10
                Else
                    sOrder &= "COL"
                    nValue = 11
                End If
        End Select
        Return nValue

    End Function

    ' Result: a value indicating the intensity of the slope
    Private Function GetBarIncrement(oDP As CallaRo.CNSDPBase,
                                     nRec As Integer) As Integer

        ' If the size is zero, return a null increment
        If oDP.Close(nRec - 1) = 0 Then
            ' A zero previous close returns 0, which differs from the neutral 5 and avoids
            ' dividing by zero.
            Return 0
        End If

        ' This is the percent change from the previous close, so nRec must be at least 1. From 100
        ' to 101 it gives 1.0; from 100 to 99 it gives -1.0.
        Dim fIncrement As Single = CSng((oDP.Close(nRec) - oDP.Close(nRec - 1)) / oDP.Close(nRec - 1)) * 100
        Select Case True

            Case fIncrement >= 0.05   ' An explosive upside move occured
                ' +0.05% maps to 6 (log10(100) = 2), +1% maps to 7.95, which rounds to 8, and +5%
                ' maps to 9. Moves above 5% go past 9, for example +50% gives 10.5. CInt rounds
                ' halves to even, so 10.5 becomes 10.
                Return CInt(9 - 1.5 * Math.Log10(Math.Abs(5 / fIncrement)))

            Case fIncrement <= -0.05  ' An explosive downside move occured
                ' -0.05% maps to 4, -1% maps to 2.05, which rounds to 2, and -5% maps to 1. Larger
                ' drops go below 1.
                Return CInt(1 + 1.5 * Math.Log10(Math.Abs(5 / fIncrement)))

            Case Else
                ' Changes strictly between -0.05% and +0.05% count as neutral.
                Return 5 'Neutral

        End Select

    End Function

    ''' <summary>
    ''' This encodes the upper and lower shadows relative to the body as a two-digit key. Each digit
    ''' runs 0 to 4, so keys run from 0 to 44. The body here is open minus close, the opposite sign
    ''' to CandleMeasurements, so a positive body is a falling bar.
    ''' </summary>
    Private Function GetRelativeBarDimensions(oDP As CallaRo.CNSDPBase, _
                                              nRec As Integer) As Integer
        Dim fOverSize As Single
        Dim fUnderSize As Single
        Dim nKey As Integer

        ' Compute the body 
        Dim fBodySize As Single = oDP.Open(nRec) - oDP.Close(nRec)
        ' Centinel
        If fBodySize = 0 Then
            ' A zero body has no ratio. This sentinel goes into the time code as the ten digits of
            ' Integer.MaxValue.
            Return Integer.MaxValue
        Else

            ' Compute the upper shadow (overscoop)
            fOverSize = CSng(IIf(fBodySize > 0, oDP.High(nRec) - oDP.Open(nRec), oDP.High(nRec) - oDP.Close(nRec)))

            ' Compute the lower shadow (underscoop)
            fUnderSize = CSng(IIf(fBodySize > 0, oDP.Close(nRec) - oDP.Low(nRec), oDP.Open(nRec) - oDP.Low(nRec)))

            ' Example: open 10, close 8, high 10.5, low 7.8. The body is 2, the upper shadow 0.5
            ' gives ratio 0.25, and the lower shadow 0.2 gives ratio 0.1.
            fOverSize = Math.Abs(fOverSize / fBodySize)
            fUnderSize = Math.Abs(fUnderSize / fBodySize)

            ' Ratios of 0.01 and above go through log10 + 2, capped at 4: 0.01 gives 0, 0.1 gives
            ' 1, 1 gives 2, 10 gives 3, and 100 or more gives 4. Ratios below 0.01 are kept as
            ' they are and round to 0 in the key.
            If fOverSize >= 0.01 Then
                fOverSize = Math.Min(Math.Log10(fOverSize) + 2, 4)
            End If

            If fUnderSize >= 0.01 Then
                fUnderSize = Math.Min(Math.Log10(fUnderSize) + 2, 4)
            End If

            ' Create the key
            nKey = CInt(CStr(CInt(fOverSize)) & CStr(CInt(fUnderSize)))
            ' Upper digit first, then lower. Ratios 0.25 and 0.1 give digits 1.4 rounded to 1, and
            ' 1, so the key is 11. A 0 upper digit vanishes through CInt: "0" & "3" gives 3.
            Return nKey

        End If
    End Function

    ''' <summary>
    ''' This maps a key from MakePatternKey to a display name. Unlisted letters return "Unknown
    ''' pattern!".
    ''' </summary>
    Public Function GetDescription(sKey As String) As String
        ' The key always starts with a one-letter term and "-", so Mid(sKey, 3) is the first
        ' letter of the pattern code and Mid(sKey, 4) is its second. Without bCPRM3 the second
        ' letter comes from AddPattern's suffix, as in "M-HL1-...". With bCPRM3 it is the "L" or
        ' "S" added at the call site, as in "M-HL-L1...". Codes that get no letter at the call
        ' site ("E", "R", "J", "C", "K", "B", "T", "D") show "-" at position 4 under bCPRM3 and
        ' read as bearish. Each of these maps to one description whatever the direction.
        Dim bBullish As Boolean = (Mid(sKey, 4, 1) = "L")
        Select Case Mid(sKey, 3, 1)
            Case "H" 'Hammer
                Return CStr(IIf(bBullish, "Hammer", "Hanging Man"))
            Case "B" 'Belthold
                Return "Belt Hold"
            Case "P" 'Piercing
                Return CStr(IIf(bBullish, "Piercing Lines", "Dark Cloud Cover"))
            Case "E" 'Engulfing
                Return "Engulfing Lines"
            Case "R" 'Reversal
                Return "Harami"
            Case "I" 'Inverted
                Return CStr(IIf(bBullish, "Inverted Hammer", "Shooting Star"))
            Case "C" 'Counterattack
                Return "Counterattack"
            Case "K" 'Kicking
                Return "Kicking"
            Case "J" 'Dojy Star
                Return "Doji Star"
            Case "M" 'Morning/Evening Star
                Return CStr(IIf(bBullish, "Morning Star", "Evening Star"))
            Case "U" 'Three Inside Up/Down
                Return CStr(IIf(bBullish, "Three Inside Up", "Three Inside Down"))
            Case "O" 'Three Outside Up/Down
                Return CStr(IIf(bBullish, "Three Outside Up", "Three Outside Down"))
            Case "3" 'Three white soldiers / three black crows
                Return CStr(IIf(bBullish, "Three White Soldiers", "Three Black Crows"))
            Case "S" 'Stick sandwich / side by side white lines
                Return CStr(IIf(bBullish, "Stick Sandwich", "Side By Side White Lines"))
            Case "T" 'Tasuki
                Return "Tasuki"
            Case "D" 'Three Methods
                Return "Three Methods"
        End Select

        Return "Unknown pattern!"

    End Function

    ' Result:  Highest and lowest value and their record numbers 
    Public Sub GetExtremes(oDP As CallaRo.CNSDPBase, _
                           nStartRec As Integer, _
                           nEndRec As Integer, _
                           ByRef fLowValue As Single, _
                           ByRef fHighValue As Single, _
                           ByRef nLowValue As Integer, _
                           ByRef nHighValue As Integer)

        '
        ' Get the extreme values
        '
        ' Initialize local variables
        fHighValue = oDP.High(nStartRec)
        ' The range includes both ends, and strict comparisons keep the earliest record on ties.
        ' If nEndRec < nStartRec, the start bar's values are returned.
        nHighValue = nStartRec
        fLowValue = oDP.Low(nStartRec)
        nLowValue = nStartRec

        For n As Integer = nStartRec + 1 To nEndRec
            If fHighValue < oDP.High(n) Then
                fHighValue = oDP.High(n)
                nHighValue = n
            End If
            If fLowValue > oDP.Low(n) Then
                fLowValue = oDP.Low(n)
                nLowValue = n
            End If
        Next

    End Sub

    ''' <summary>
    ''' This maps point-and-figure boxes onto price records. For each record it fills the direction,
    ''' the box column index and the bars since the last direction change. It returns the index in
    ''' atBoxes of the first box of the column two before the last (at least 1), where a scan of the
    ''' boxes starts.
    ''' </summary>
    Public Function PnFToBar(ByRef anDir() As CallaRo.enuDirection, _
                             ByRef anNumBoxes() As Integer, _
                             ByRef anBarsSinceReversal() As Integer, _
                             atColumns As CallaRo.CPNFColumn(), _
                             atBoxes As CallaRo.CPNFBox(), _
                             nStartRec As Integer, _
                             nEndRec As Integer) As Integer

        Dim n, nIdx As Integer
        Dim nBox As Integer = -1

        ' The ReDims replace the caller's arrays. Records below Math.Max(nStartRec, 1) keep
        ' default values: 0 and the enum's zero member.
        ReDim anDir(nEndRec)
        ReDim anNumBoxes(nEndRec)
        ReDim anBarsSinceReversal(nEndRec)
        anBarsSinceReversal(0) = 0
        Dim nLastColumn As Integer
        Dim oBox As CallaRo.CPNFBox

        ' The values have to be defined in the way to "change" at
        ' the indicated RECORDS in the price data series.
        For n = Math.Max(nStartRec, 1) To nEndRec
            nLastColumn = atColumns.Length - 1
            ' Each box whose nPriceIndex has been reached overwrites the values. The scan stops at
            ' the first such box whose next-box index lies beyond n. With boxes in ascending
            ' nPriceIndex order, this picks the box whose range contains n. If no box has been
            ' reached, the defaults remain.
            For nIdx = 0 To atBoxes.Length - 1
                oBox = atBoxes(nIdx)
                ' Need to find the correct box
                If n >= oBox.nPriceIndex Then
                    anDir(n) = oBox.nDirection
                    anNumBoxes(n) = oBox.nBoxColIndex
                    ' If the box is not yet out of scope, stop here, keep current box
                    If n < oBox.nPriceIndexNextBox Then Exit For
                End If
            Next
            ' nBox is taken once, on the first pass. It comes from the first box of the column two
            ' before the last, with both the column index and a negative nFirstBoxIndex clamped to
            ' 0. atColumns and atBoxes must be non-empty when the loop runs.
            If nBox = -1 Then
                nBox = Math.Max(0, atColumns(Math.Max(0, nLastColumn - 2)).nFirstBoxIndex)
            End If
            ' Count the number of bars since the last turn
            anBarsSinceReversal(n) = anBarsSinceReversal(n - 1) + 1
            ' The counter runs on from record n - 1 and resets to 0 when the direction changes.
            ' The first record compares against the default direction left at n - 1.
            If Not (anDir(n) = anDir(n - 1)) Then anBarsSinceReversal(n) = 0
        Next

        ' If the loop never runs (nStartRec > nEndRec), nBox stays -1 and 1 is returned.
        Return Math.Max(1, nBox)

    End Function


    ' Results: A String generated to identify the pattern and the direction (if DC filter is used)
    '          Also a type data array is populated with the values
    Public Function AddResult(atPatternData() As CallaRo.CPatternBase.TypePatternData, _
                                  nNumPatterns As Integer, _
                                  ByRef atResults() As CallaRo.CPatternBase.TypePatternResult, _
                                  bCPRM3 As Boolean) As String

        ' atPatternData(nNumPatterns) must already be complete, since the key is built from its
        ' codes. atResults must hold exactly nNumPatterns elements for the ReDim to add the
        ' matching one.
        With atPatternData(nNumPatterns)
            'o Redimension the passed array to accommodate the new pattern.
            ReDim Preserve atResults(nNumPatterns)
            'o Create the pattern key, store it in the corresponding placeholder and increment the number of patterns.
            Dim sKey As String = MakePatternKey(.nTerm, .sPatternCode, .sSlopeCode, .sTimeCode)
            atResults(nNumPatterns).sPatternKey = sKey
            'o In order to store the results, the following information must be completed with the same 
            '  values as they were populated in the SearchPatterns() function.
            atResults(nNumPatterns).dStartDate = .dStartDate
            ' The formation date is set equal to the end date.
            atResults(nNumPatterns).dFormDate = .dEndDate
            atResults(nNumPatterns).dEndDate = .dEndDate
            atResults(nNumPatterns).nDirection = .nDirection
            atResults(nNumPatterns).nType = CallaRo.CPatternBase.enuPatternType.TypePattern
            'o The algorithm does not use the following member, so set it to NULL
            atResults(nNumPatterns).anBlobData = Nothing
            atResults(nNumPatterns).bCPRM3 = bCPRM3
            Return sKey
        End With

    End Function

    ' Imported from CPattern.vb
    Private Function MakePatternKey(nTerm As CallaRo.enuTerm, _
                                    sPatternCode As String, _
                                    sSlopeCode As String, _
                                    sTimeCode As String) As String
        ' Example: "M-HL1-3-218". The fields are joined with "-", and ParseThePatternKey splits on
        ' the first three "-", so the pattern and slope codes must not contain one.
        Return TermToString(nTerm) & "-" & sPatternCode & "-" & sSlopeCode & "-" & sTimeCode
    End Function

    ' This class uses this function. The same function resides in the other class and it shouldn't be modified.
    Public Sub ParseThePatternKey(sKey As String, _
                                  ByRef sTerm As String, _
                                  ByRef sPatternCode As String, _
                                  ByRef sSlopeCode As String, _
                                  ByRef sTimeCode As String)
        Dim nStart As Integer = 0
        ' A key without three "-" makes IndexOf return -1, and the Substring call then throws
        ' ArgumentOutOfRangeException. The time code takes everything after the third "-".
        Dim nEnd As Integer = sKey.IndexOf("-")

        sTerm = sKey.Substring(nStart, nEnd)
        nStart = nEnd + 1
        nEnd = sKey.IndexOf("-", nStart)

        sPatternCode = sKey.Substring(nStart, nEnd - nStart)
        nStart = nEnd + 1
        nEnd = sKey.IndexOf("-", nStart)

        sSlopeCode = sKey.Substring(nStart, nEnd - nStart)
        nStart = nEnd + 1

        sTimeCode = sKey.Substring(nStart)

    End Sub

    ' This class uses this function. The same function resides in the other class and it shouldn't be modified.
    Private Function TermToString(nTerm As CallaRo.enuTerm) As String
        Select Case nTerm
            Case CallaRo.enuTerm.Long
                Return "L"
            Case CallaRo.enuTerm.Medium
                Return "M"
            Case CallaRo.enuTerm.Short
                Return "S"
        End Select

        ' An unlisted term yields Nothing, and the key then starts with "-". That shifts the fixed
        ' positions GetDescription reads by one.
        Return Nothing

    End Function

    'Eliminate the patterns with the same end date
    Public Function EliminateMultiplePatterns(atResults() As CallaRo.CPatternBase.TypePatternResult) As CallaRo.CPatternBase.TypePatternResult()

        'Order the array by end date, start date and key
        Dim objClsCompare As New clsCompareTypePatternResult
        ' Array.Sort reorders the caller's array in place. A Nothing argument throws.
        Array.Sort(atResults, objClsCompare)

        Dim dtLastEndDate As Date
        If atResults.Length > 0 Then
            Dim i, j As Integer
            ' This is the same array, not a copy. Compacting in place works because j never passes
            ' i.
            Dim atTempResults = atResults
            j = 0
            For i = 0 To atTempResults.Length - 1
                ' The sort is by end date, then start date ascending, so the first result kept for
                ' each end date has the earliest start, which is the longest pattern. Further ties
                ' fall to the key. dtLastEndDate starts at Date's default value, so a result
                ' ending on that date is skipped.
                If atTempResults(i).dEndDate = dtLastEndDate Then Continue For
                'Add only one pattern with the same end date, that is the longest pattern
                atResults(j) = atTempResults(i)
                dtLastEndDate = atResults(j).dEndDate
                j += 1
            Next

            'Redimension the array 
            ReDim Preserve atResults(j - 1)

        End If

        ' ReDim Preserve yields a new, shorter array. The caller's original array stays sorted,
        ' with its front overwritten by the kept results.
        Return atResults

    End Function

    'Eliminate the patterns with a shorter distance between them than Engine.Discovery.Main.PatternDistance
    Public Function BlockExtraPatterns(atResults() As CallaRo.CPatternBase.TypePatternResult,
                                       oDP As CallaRo.CNSDPBase,
                                       nNumBars As Integer) As CallaRo.CPatternBase.TypePatternResult()

        'Order the array by end date, start date and key
        Dim objClsCompare As New clsCompareTypePatternResult
        ' The caller's array is sorted in place, as in EliminateMultiplePatterns.
        Array.Sort(atResults, objClsCompare)

        If atResults.Length > 0 Then

            Dim atTempResults = atResults
            atResults(0) = atTempResults(0)

            Dim nLastEndRecord As Integer
            Dim j As Integer = 1
            ' The first result is always kept, even if its date has no record, in which case
            ' spacing is measured from -1.
            nLastEndRecord = oDP.FindRecordByDate(atResults(0).dEndDate)

            Dim nEndRecord As Integer
            Dim i As Integer = 1
            For i = 1 To atTempResults.Length - 1

                nEndRecord = oDP.FindRecordByDate(atTempResults(i).dEndDate)
                ' Test the condition
                If nEndRecord >= 0 Then
                    ' A result is kept only if it ends more than nNumBars records after the last
                    ' kept one, not after the last seen. With nNumBars 5 and the last kept at 100,
                    ' a result at 105 is dropped and one at 106 is kept. Results whose date has no
                    ' record are dropped.
                    If nEndRecord - nLastEndRecord <= nNumBars Then Continue For
                    atResults(j) = atTempResults(i)
                    nLastEndRecord = nEndRecord
                    j += 1
                End If
            Next

            'Redimension the array 
            ReDim Preserve atResults(j - 1)

        End If

        Return atResults

    End Function

    ' The pattern can appear multiple times with every change of scales, intraday and extraday.
    ' We need to check for end record, term, direction, code, slope and timecode.
    '
    Public Function CheckForTypeDataDuplicates(ByRef atPatternData() As CallaRo.CPatternBase.TypePatternData,
                                               nStartRec As Integer,
                                               nEndRec As Integer,
                                               nTerm As CallaRo.enuTerm,
                                               sPatternCode As String,
                                               sSlopeCode As String,
                                               sTimeCode As String) As Boolean

        ' No array means no duplicate.
        If atPatternData Is Nothing Then Return False

        Dim nIdx As Integer
        Dim bMatch As Boolean
        For nIdx = 0 To UBound(atPatternData)
            bMatch = (atPatternData(nIdx).nEndRec = nEndRec)
            ' The end record is always compared. A negative nStartRec, nTerm = -1 or a Nothing
            ' code skips that field. An empty string is compared, not skipped.
            If nStartRec >= 0 Then bMatch = bMatch And (atPatternData(nIdx).nStartRec = nStartRec)
            If Not nTerm = -1 Then bMatch = bMatch And (atPatternData(nIdx).nTerm = nTerm)
            If Not sPatternCode Is Nothing Then bMatch = bMatch And (atPatternData(nIdx).sPatternCode = sPatternCode)
            If Not sSlopeCode Is Nothing Then bMatch = bMatch And (atPatternData(nIdx).sSlopeCode = sSlopeCode)
            If Not sTimeCode Is Nothing Then bMatch = bMatch And (atPatternData(nIdx).sTimeCode = sTimeCode)
            If bMatch Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' This fits a line through the pivot (nXPivot, fPivot) and one other body edge in [nStartRec,
    ''' nEndRec - 1]. Shifted by one tick away from the bodies, the line must not cut into any body.
    ''' Among the lines that pass, the one with the smallest total gap is kept. Support uses body
    ''' bottoms and resistance uses body tops; shadows are ignored.
    ''' </summary>
    Public Function FitTrendline(afOpen() As Single, _
                                 afClose() As Single, _
                                 nStartRec As Integer, _
                                 nEndRec As Integer, _
                                 nXPivot As Integer, _
                                 fPivot As Single, _
                                 dTickSize As Double, _
                                 bSupport As Boolean, _
                                 ByRef fA As Single, _
                                 ByRef fB As Single, _
                                 ByRef fY0 As Single, _
                                 ByRef fYF As Single, _
                                 ByRef nXSecondPivot As Integer) As Single

        Dim fSlope As Single
        Dim fConst As Single
        Dim bOutOfBounds As Boolean

        ' We are trying to minimize error
        Dim fTotalError As Single
        Dim fMinError As Single = 0
        Dim bFoundMinError As Boolean = False
        Dim fValue As Single

        ' nEndRec is exclusive. That bar is neither a candidate pivot nor checked against the
        ' line.
        For nXPivot2 As Integer = nStartRec To nEndRec - 1
            If nXPivot2 = nXPivot Then Continue For

            ' Proceed with the computation
            Dim fPivot2 As Single
            Dim x2 As Integer = nXPivot2
            If bSupport Then fPivot2 = Math.Min(afOpen(nXPivot2), afClose(nXPivot2)) Else fPivot2 = Math.Max(afOpen(nXPivot2), afClose(nXPivot2))

            ' Compute the slope
            fSlope = (fPivot2 - fPivot) / (x2 - nXPivot)
            ' Example: pivot (10, 50) and candidate (20, 55) give slope 0.5 and constant 45. At x
            ' = 15 the line is 52.5.
            fConst = fPivot2 - fSlope * x2

            ' Check the array for errors and breaks
            bOutOfBounds = False
            fTotalError = 0

            ' The first pivot is included in the check. At x = nXPivot the line equals fPivot, so
            ' after the tick shift it clears the pivot's own body edge.
            For x1 As Integer = nStartRec To nEndRec - 1
                If x1 = nXPivot2 Then Continue For

                ' Evaluate the segment
                fValue = fSlope * x1 + fConst
                If bSupport Then
                    ' For support the line drops one tick: 52.5 becomes 52.49 with tick 0.01. A
                    ' body bottom below that breaks the candidate.
                    fValue -= CSng(dTickSize)
                    Dim fStickSize As Single = Math.Min(afOpen(x1), afClose(x1))
                    bOutOfBounds = (fValue > fStickSize)
                    ' The error adds each body edge's distance from the line. A broken candidate
                    ' is dropped whatever its partial sum.
                    fTotalError += fStickSize - fValue
                Else
                    fValue += CSng(dTickSize)
                    Dim fStickSize As Single = Math.Max(afOpen(x1), afClose(x1))
                    bOutOfBounds = (fValue < fStickSize)
                    fTotalError += fValue - fStickSize
                End If

                ' If there is a break
                If bOutOfBounds Then Exit For
            Next

            If Not bOutOfBounds Then
                ' The comparison is strict, so the first candidate with the lowest error is kept.
                If Not bFoundMinError OrElse fTotalError < fMinError Then
                    fMinError = fTotalError
                    bFoundMinError = True
                    fA = fSlope
                    fB = fConst
                    nXSecondPivot = x2
                End If
            End If

        Next

        ' If no candidate passes, fA, fB and nXSecondPivot keep the values passed in. The end
        ' values then come from those.
        fY0 = fA * nStartRec + fB
        fYF = fA * nEndRec + fB

        If fPivot > 0 Then
            ' The slope is returned relative to the pivot price: 0.5 per bar at 50 gives 0.01. A
            ' non-positive pivot returns the raw slope.
            Return fA / fPivot
        Else
            Return fA
        End If

    End Function

    '
    ' Compute support and Resistance
    '
    Public Sub FindSupportResistance(afOpen() As Single, _
                                     afClose() As Single, _
                                     nStartRec As Integer, _
                                     nEndRec As Integer, _
                                     ByRef nXSupport As Integer, _
                                     ByRef fSupport As Single, _
                                     ByRef nXResistance As Integer, _
                                     ByRef fResistance As Single)

        ' Support is the lowest body bottom and resistance the highest body top over [nStartRec,
        ' nEndRec - 1], ignoring shadows. With strict comparisons, ties keep the earliest record.
        fSupport = 0
        nXSupport = 0
        fResistance = 0
        nXResistance = 0

        ' Find the actual support. We will be further adjusted by 
        ' trending lines drawn across this support point
        fSupport = Math.Min(afOpen(nStartRec), afClose(nStartRec))
        nXSupport = nStartRec
        fResistance = Math.Max(afOpen(nStartRec), afClose(nStartRec))
        nXResistance = nStartRec

        For n As Integer = nStartRec + 1 To nEndRec - 1
            ' In the case of Candlesticks, we use the min/max of the open-close range
            If fSupport > Math.Min(afOpen(n), afClose(n)) Then
                fSupport = Math.Min(afOpen(n), afClose(n))
                nXSupport = n
            End If

            ' Compute the resistance at this point. We will be adjusted later using 
            ' a trending line.
            If fResistance < Math.Max(afOpen(n), afClose(n)) Then
                fResistance = Math.Max(afOpen(n), afClose(n))
                nXResistance = n
            End If
        Next

    End Sub


    '
    ' Compute the measurements for a red maree
    '
    Public Sub CalculateMeasurements(oDP As CallaRo.CNSDPBase, _
                                     afClose() As Single, _
                                     afOpen() As Single, _
                                     nStartRec As Integer, _
                                     nEndRec As Integer, _
                                     nXSupport As Integer, _
                                     fSupport As Single, _
                                     nXResistance As Integer, _
                                     fResistance As Single, _
                                     ByRef nLength As Integer, _
                                     ByRef fSupportPosition As Single, _
                                     ByRef fResistancePosition As Single, _
                                     ByRef fLowerSlope As Single, _
                                     ByRef fHigherSlope As Single, _
                                     ByRef fStartHeight As Single, _
                                     ByRef fEndHeight As Single, _
                                     ByRef fSupportWidth As Single, _
                                     ByRef fResistanceWidth As Single)

        ' VB's / on integers yields Double, so nLength = 0 gives Infinity or NaN here rather than
        ' an exception. Example: start 100, end 120, support at 105 gives position 0.25.
        nLength = nEndRec - nStartRec
        fSupportPosition = (nXSupport - nStartRec) / nLength
        fResistancePosition = (nXResistance - nStartRec) / nLength
        Dim nXSecondPivot As Integer

        ' build a trending line across the support point
        Dim fSupportY0, fSupportYF As Single
        ' The literal zeros are passed ByRef as temporaries. If no line fits, FitTrendline keeps
        ' that flat zero line, and Y0 and YF come out as 0.
        fLowerSlope = FitTrendline(afOpen, afClose, nStartRec, nEndRec, nXSupport, fSupport, oDP.TickSize, True, 0, 0, fSupportY0, fSupportYF, nXSecondPivot)
        fSupportWidth = Math.Abs(nXSupport - nXSecondPivot) / nLength

        ' build a trending line across the resistance point
        Dim fResistanceY0, fResistanceYF As Single
        fHigherSlope = FitTrendline(afOpen, afClose, nStartRec, nEndRec, nXResistance, fResistance, oDP.TickSize, False, 0, 0, fResistanceY0, fResistanceYF, nXSecondPivot)
        ' nXSecondPivot is shared. If the resistance fit finds no line, it still holds the pivot
        ' from the support fit.
        fResistanceWidth = Math.Abs(nXResistance - nXSecondPivot) / nLength

        ' Channel heights at both ends are in ATR units. A zero ATR gives Infinity or NaN instead
        ' of throwing.
        fStartHeight = Math.Abs((fResistanceY0 - fSupportY0) / oDP.ATR(nStartRec))
        fEndHeight = Math.Abs((fResistanceYF - fSupportYF) / oDP.ATR(nEndRec))

    End Sub

    ''' <summary>
    ''' This maps a 0–1 position to an integer in [0, 10^nMagnitude - 1]. With nMagnitude 1: 0.29
    ''' gives 2.4, which becomes 2; 0.97 gives 9.2, which becomes 9; 1.0 gives 9.5, clamped to 9;
    ''' 0.03 gives 0. The 0.05 offset makes CInt's rounding act like truncation to tenths, except at
    ''' exact halves, where it rounds to even: 0.25 gives 2.0.
    ''' </summary>
    Public Function DiscretizeLength(fPosition As Single, _
                                     nMagnitude As Integer) As Integer

        ' Multiply the value by the corresponding 10 powers
        Return CInt(Math.Max(Math.Min((fPosition - 0.05) * (10 ^ nMagnitude), 10 ^ nMagnitude - 1), 0))

    End Function

    '
    ' Solve a system of three linear equations (Cramer's rule)
    '
    ' using|A1x + B1y + C1z = D1            | D1 B1 C1 |        | A1 D1 C1 |        | A1 B1 D1 | 
    '      |A2x + B2y + C2z = D2   A=Det.   | D2 B2 C2 |  Ax=Det| A2 D2 C2 |  Ay=Det| A2 B2 D2 | 
    '      |A3x + B3y + C3z = D3            | D3 B3 C3 |        | A3 D3 C3 |        | A3 B3 D3 | 
    '
    '            Ax               Ay                Az
    ' x = —————————————     y = ————————     z = —————————————
    '         A                  A                 A                
    '
    Public Function Cramer(fA As Single, _
                           fB As Single, _
                           fC As Single, _
                           fD As Single, _
                           fE As Single, _
                           fF As Single, _
                           fG As Single, _
                           fH As Single, _
                           fI As Single, _
                           fJ As Single, _
                           fK As Single, _
                           fL As Single, _
                           ByRef fX As Single, _
                           ByRef fY As Single, _
                           ByRef fZ As Single) As Boolean

        ' The equations are fA·x + fB·y + fC·z = fJ, fD·x + fE·y + fF·z = fK and fG·x + fH·y +
        ' fI·z = fL. This is the determinant of the coefficient rows (A B C / D E F / G H I).
        Dim fDet As Single = fA * fE * fI + _
                             fB * fF * fG + _
                             fC * fD * fH - _
                             fC * fE * fG - _
                             fA * fF * fH - _
                             fB * fD * fI

        ' No unique solution when the determinant is zero
        If fDet = 0 Then
            ' Only an exact Single zero is rejected. When False is returned, fX, fY and fZ are
            ' left unchanged.
            Return False
        Else
            ' Each numerator is the determinant with that unknown's column replaced by fJ, fK and
            ' fL.
            fX = (fJ * fE * fI + fF * fB * fL + fK * fH * fC - _
                  fC * fE * fL - fF * fH * fJ - fB * fK * fI) / fDet
            fY = (fA * fK * fI + fF * fG * fJ + fD * fL * fC - _
                  fC * fG * fK - fF * fA * fL - fD * fJ * fI) / fDet
            fZ = (fA * fE * fL + fD * fH * fJ + fB * fK * fG - _
                  fE * fG * fJ - fH * fA * fK - fD * fB * fL) / fDet
            Return True

        End If

    End Function


    'Compares two patterns by end date, start date and key
    Public Class clsCompareTypePatternResult
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Ordering is by end date, then start date, then key by String.Compare. Any other
        ''' argument, including Nothing, throws ArgumentException, because TypeOf Nothing Is returns
        ''' False.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim iReturnValue As Integer

            ' Convert the parameters into TypePatternResult.
            Dim oStructX As CallaRo.CPatternBase.TypePatternResult
            If TypeOf x Is CallaRo.CPatternBase.TypePatternResult Then
                oStructX = CType(x, CallaRo.CPatternBase.TypePatternResult)
            Else
                Throw New ArgumentException("object is not a TypePatternResult")
            End If
            Dim oStructY As CallaRo.CPatternBase.TypePatternResult
            If TypeOf y Is CallaRo.CPatternBase.TypePatternResult Then
                oStructY = CType(y, CallaRo.CPatternBase.TypePatternResult)
            Else
                Throw New ArgumentException("object is not a TypePatternResult")
            End If

            ' Compare the end dates.
            iReturnValue = Date.Compare(oStructX.dEndDate, oStructY.dEndDate)

            ' If the end dates are equal, compare the start dates.
            If iReturnValue = 0 Then iReturnValue = Date.Compare(oStructX.dStartDate, oStructY.dStartDate)

            ' If the start dates are equal, compare the pattern keys.
            If iReturnValue = 0 Then iReturnValue = String.Compare(oStructX.sPatternKey, oStructY.sPatternKey)

            'Return the result of the comparison.
            Return iReturnValue

        End Function

    End Class

End Module
