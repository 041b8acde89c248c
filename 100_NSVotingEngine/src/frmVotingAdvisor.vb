' Shows a fixed-size dialog with an advisor's description and values, an optional long or short
' rating, a table of the exit order's trade plan, and a table of active stops. The constructor
' sizes the descriptive labels with AdjustLabelHeight. It then passes a running vertical offset
' through SetTradePlanInfo and then SetStopInfo; each places its header at the offset it receives,
' adds one new Label per cell, and returns a y position below its rows. Rows reuse the left
' positions and sizes of the designer's column header labels, and the final offset sets the form
' height.
Imports CallaRo
Imports PelviLix
Imports EvmeRen

Friend Class frmVotingAdvisor
    Inherits CallaRo.frmBase

    'Constructor.
    Public Sub New(ByVal sCaption As String, ByVal sAdvisor As String, ByVal sAdvisorValues As String, ByVal enuType As Short, ByVal nRating As Short, ByVal oEntryOrder As CallaRo.COrderStrategy, ByVal oExitOrder As CallaRo.COrderStrategy, ByVal oDP As CallaRo.CNSDPBase, ByVal sCurrency As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim nHeight As Integer = 0
        Me.Text = sCaption
        Me.lblAdvisor.Text = sAdvisor
        Me.lblAdvisorValues.Text = sAdvisorValues
        ' The rating goes into both labels; enuType below decides which one, if either, is shown.
        Me.lblLong.Text = nRating
        Me.lblShort.Text = nRating
        Me.AdjustLabelHeight(lblAdvisor.Width, lblAdvisor)
        Me.AdjustLabelHeight(lblAdvisorValues.Width, lblAdvisorValues)
        ' If the wrapped values text is shorter than the picture plus 30 pixels, the label is
        ' narrowed by the picture's width and wrapped again at that width, which can only keep or
        ' raise its line count.
        If Me.lblAdvisorValues.Height < picAdvisor.Height + 30 Then
            Me.lblAdvisorValues.Width = Me.lblAdvisorValues.Width - Me.picAdvisor.Width
            Me.AdjustLabelHeight(lblAdvisorValues.Width, lblAdvisorValues)
        End If
        ' enuType 1 shows lblLong, -1 shows lblShort, and any other value hides both; the panel
        ' height is the picture height plus the height of the shown rating label.
        If enuType = 1 Then
            Me.lblLong.Visible = True
            Me.lblShort.Visible = False
            Me.pnlAdvisor.Height = picAdvisor.Height + lblLong.Height
        ElseIf enuType = -1 Then
            Me.lblLong.Visible = False
            Me.lblShort.Visible = True
            Me.pnlAdvisor.Height = picAdvisor.Height + lblShort.Height
        Else
            Me.lblLong.Visible = False
            Me.lblShort.Visible = False
            Me.pnlAdvisor.Height = picAdvisor.Height
        End If
        ' Only the exit order's trade plan is listed, starting below the values label; with no
        ' exit order every trade plan header is hidden and the stop section starts directly below
        ' the values label.
        If Not oExitOrder Is Nothing Then
            nHeight = SetTradePlanInfo(oExitOrder.aoOrderTradePlan, oDP, sCurrency, Me.lblAdvisorValues.Top + Me.lblAdvisorValues.Height)
        Else
            nHeight = Me.lblAdvisorValues.Top + Me.lblAdvisorValues.Height
            Me.lblTradePlanInfo.Visible = False
            Me.lblStep.Visible = False
            Me.lblCondition.Visible = False
            Me.lblSecurity.Visible = False
            Me.lblDate.Visible = False
            Me.lblTradeSize.Visible = False
            Me.lblPrice.Visible = False
            Me.lblNet.Visible = False
        End If
        Dim nLowestHeight As Integer
        nLowestHeight = SetStopInfo(oEntryOrder, oExitOrder, sCurrency, nHeight)
        ' The form grows to whichever bottom edge is lower, content or panel, plus the OK button,
        ' the fixed-dialog caption height and a 10 pixel margin; for example, content bottom 300,
        ' panel bottom 180, button 23 and caption 20 give 353.
        If nLowestHeight > pnlAdvisor.Top + pnlAdvisor.Height Then
            Me.Height = nLowestHeight + Me.cmdOK.Height + PelviLix.modAppUtils.GetCaptionHeight(System.Windows.Forms.FormBorderStyle.FixedDialog) + 10
        Else
            Me.Height = Me.pnlAdvisor.Top + Me.pnlAdvisor.Height + Me.cmdOK.Height + PelviLix.modAppUtils.GetCaptionHeight(System.Windows.Forms.FormBorderStyle.FixedDialog) + 10
        End If
    End Sub

    'Translate the form.
    Protected Overrides Sub TranslateForm()
        ' Only the button caption is translated here; trade size and stop texts are translated
        ' where they are built.
        Me.cmdOK.Text = CallaRo.modLocalize.TL("&OK")
    End Sub

    ' Handle clicking the OK button.
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws the trade plan table starting at nHeight and returns the bottom of the last drawn row,
    ''' or 100 if no row was drawn. Entries whose condition is "Next Pivot Point" draw nothing but
    ''' still add to the running net and the per-leg totals.
    ''' </summary>
    Private Function SetTradePlanInfo(ByVal aoOrderTradePlan As CallaRo.COrderTradePlan(), ByVal oDP As CallaRo.COTDPBase, ByVal sCurrency As String, ByVal nHeight As Integer) As Integer
        Dim oLabel As System.Windows.Forms.Label = Nothing
        Dim nStep As Integer
        Dim nOrder As Integer
        Dim sDate As String
        Dim sTradeSize As String
        Dim nMaxHeight As Integer
        Dim nRecord As Integer
        Dim fNet As Single
        Dim nOriginalQuantity() As Single
        Dim nLegQuantity()() As Single

        'Check if the plan Is Nothing.
        If aoOrderTradePlan Is Nothing Then
            Me.lblTradePlanInfo.Visible = False
            Me.lblStep.Visible = False
            Me.lblSecurity.Visible = False
            Me.lblCondition.Visible = False
            Me.lblDate.Visible = False
            Me.lblTradeSize.Visible = False
            Me.lblPrice.Visible = False
            Me.lblNet.Visible = False
            Return nHeight
        End If

        'Calculate the height for each label.
        nMaxHeight = Me.lblStep.Height

        ' nMaxHeight starts as the header label height and is the gap added before each row; after
        ' each drawn row it becomes that row's tallest wrapped cell, so the next row starts below
        ' it.
        nHeight = nHeight + nMaxHeight
        Me.lblTradePlanInfo.Top = nHeight
        nHeight = nHeight + Me.lblTradePlanInfo.Height
        Me.lblStep.Top = nHeight
        Me.lblCondition.Top = nHeight
        Me.lblSecurity.Top = nHeight
        Me.lblDate.Top = nHeight
        Me.lblTradeSize.Top = nHeight
        Me.lblPrice.Top = nHeight
        Me.lblNet.Top = nHeight
        ' nLegQuantity is filled as closable quantity by [step][leg]; each entry's nStep and
        ' nLegID index into it below.
        EvmeRen.COrders.GetClosableQuantityForEachLegPerStep(aoOrderTradePlan, nLegQuantity)
        For nOrder = 0 To aoOrderTradePlan.Length - 1
            Dim nLeg As Integer
            nLeg = aoOrderTradePlan(nOrder).nLegID
            nStep = aoOrderTradePlan(nOrder).nStep
            ' The array grows to hold index nLeg while keeping earlier sums; each slot holds its
            ' leg's running quantity through the current entry.
            If nOriginalQuantity Is Nothing OrElse nOriginalQuantity.Length <= nLeg Then
                ReDim Preserve nOriginalQuantity(nLeg)
            End If
            ' The offset advances for every entry, including those the condition check below
            ' leaves undrawn.
            nHeight = nHeight + nMaxHeight
            nRecord = oDP.FindRecordByTBO(aoOrderTradePlan(nOrder).nTBO)
            ' Intraday periodicities add the short time to the short date of the bar matched by
            ' the entry's TBO.
            If CPeriod.IsIntradayPeriodicity(oDP.Period.BasePeriodicity) Then
                sDate = Format(oDP.Date(nRecord), "Short Date") & " " & Format(oDP.Date(nRecord), "Short Time")
            Else
                sDate = Format(oDP.Date(nRecord), "Short Date")
            End If
            ' fNet is a running cash flow: a positive quantity subtracts quantity times price and
            ' a negative one adds it, scaled by the price factor for pair traders. For example,
            ' 0.5 at 100 gives -50, then -0.5 at 110 brings it to 5.
            If oDP.IsPairTrader Then
                fNet += (-1 * aoOrderTradePlan(nOrder).fQuantity * aoOrderTradePlan(nOrder).fPrice * CSng(aoOrderTradePlan(nOrder).dPriceFactor))
            Else
                fNet += (-1 * aoOrderTradePlan(nOrder).fQuantity * aoOrderTradePlan(nOrder).fPrice)
            End If
            nOriginalQuantity(nLeg) += aoOrderTradePlan(nOrder).fQuantity
            ' The comparison ignores case.
            If String.Compare(aoOrderTradePlan(nOrder).sCondition, "Next Pivot Point", True) <> 0 Then
                ' A positive quantity reads "Buy" only when both the closable quantity for this
                ' step and leg and the leg's running total are positive, otherwise "Cover"; a
                ' negative one reads "Short" only when both are negative, otherwise "Sell".
                ' Quantity is shown as a percent, so -0.3333 gives "Sell 33.33%" or "Short
                ' 33.33%".
                If aoOrderTradePlan(nOrder).fQuantity > 0 Then
                    If nLegQuantity(nStep)(nLeg) > 0 AndAlso nOriginalQuantity(nLeg) > 0 Then
                        sTradeSize = CallaRo.modLocalize.TL("Buy %1%", Math.Round(Math.Abs(aoOrderTradePlan(nOrder).fQuantity) * 100, 2))
                    Else
                        sTradeSize = CallaRo.modLocalize.TL("Cover %1%", Math.Round(Math.Abs(aoOrderTradePlan(nOrder).fQuantity) * 100, 2))
                    End If
                Else
                    If nLegQuantity(nStep)(nLeg) < 0 AndAlso nOriginalQuantity(nLeg) < 0 Then
                        sTradeSize = CallaRo.modLocalize.TL("Short %1%", Math.Round(Math.Abs(aoOrderTradePlan(nOrder).fQuantity) * 100, 2))
                    Else
                        sTradeSize = CallaRo.modLocalize.TL("Sell %1%", Math.Round(Math.Abs(aoOrderTradePlan(nOrder).fQuantity) * 100, 2))
                    End If
                End If

                'Step.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblStep.Left
                oLabel.Top = nHeight
                oLabel.Size = Me.lblStep.Size
                oLabel.Text = (nStep + 1).ToString
                Me.Controls.Add(oLabel)
                'Promotion Condition.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblCondition.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblCondition.Size
                oLabel.Text = aoOrderTradePlan(nOrder).sCondition
                ' The height is multiplied by the number of whole widths the text needs plus one;
                ' a preferred width of 170 in an 80 pixel cell gives 170 \ 80 = 2, so three lines.
                oLabel.Height = oLabel.Height * (1 + oLabel.PreferredWidth \ oLabel.Width)
                Me.Controls.Add(oLabel)
                nMaxHeight = oLabel.Height

                'Security.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblSecurity.Left
                oLabel.Top = nHeight
                oLabel.Size = Me.lblSecurity.Size
                If aoOrderTradePlan(nOrder).bMainSymbol = True Then
                    oLabel.Text = aoOrderTradePlan(nOrder).sSymbol
                Else
                    ' Rows for a symbol other than the main one show the short option contract
                    ' description of the traded-on symbol.
                    oLabel.Text = PelviLix.modOptionsUtils.OptionContractDescriptionShort(aoOrderTradePlan(nOrder).oTradeOnSymbolX.sSymbol, False, False)
                End If
                oLabel.Height = oLabel.Height * (1 + oLabel.PreferredWidth \ oLabel.Width)
                Me.Controls.Add(oLabel)
                ' The row height is the largest of the condition, security and date heights.
                If oLabel.Height > nMaxHeight Then
                    nMaxHeight = oLabel.Height
                End If

                '	Date.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblDate.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblDate.Size
                oLabel.Text = sDate
                oLabel.Height = oLabel.Height * (1 + oLabel.PreferredWidth \ oLabel.Width)
                Me.Controls.Add(oLabel)
                If oLabel.Height > nMaxHeight Then
                    nMaxHeight = oLabel.Height
                End If

                'Trade Size.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblTradeSize.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblTradeSize.Size
                oLabel.Text = sTradeSize
                ' Trade size, price and net are not wrapped, so they never raise the row height.
                Me.Controls.Add(oLabel)

                'Price.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblPrice.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblPrice.Size
                ' Forex prices round to 5 decimals, everything else to 2; the net label below
                ' follows the same rule.
                If aoOrderTradePlan(nOrder).nSymbolType = enuSymbolType.Forex Then
                    oLabel.Text = sCurrency & System.Math.Round(aoOrderTradePlan(nOrder).fPrice, 5).ToString
                Else
                    oLabel.Text = sCurrency & System.Math.Round(aoOrderTradePlan(nOrder).fPrice, 2).ToString
                End If
                Me.Controls.Add(oLabel)

                'Net.
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblNet.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblNet.Size
                If aoOrderTradePlan(nOrder).nSymbolType = enuSymbolType.Forex Then
                    ' The net shown is the running total through this entry, not this entry's own
                    ' amount.
                    oLabel.Text = sCurrency & System.Math.Round(fNet, 5).ToString
                Else
                    oLabel.Text = sCurrency & System.Math.Round(fNet, 2).ToString
                End If
                Me.Controls.Add(oLabel)
            End If
        Next

        ' The last label created is the net cell, so its bottom is the bottom of the last drawn
        ' row.
        If oLabel Is Nothing Then
            Return 100
        Else
            Return oLabel.Top + oLabel.Height
        End If
    End Function
    ''' <summary>
    ''' Draws the active stops of one order starting at nHeight and returns the offset one row below
    ''' the last stop, or nHeight unchanged when nothing is shown.
    ''' </summary>
    Private Function SetStopInfo(ByVal oEntryOrder As CallaRo.COrderStrategy, ByVal oExitOrder As CallaRo.COrderStrategy, ByVal sCurrency As String, ByVal nHeight As Integer) As Integer
        Dim nIndex As Integer
        Dim nMaxHeight As Integer
        Dim bStopsActive As Boolean
        Dim oLabel As System.Windows.Forms.Label
        Dim oStopOrder As CallaRo.COrderStrategy
        If Not oEntryOrder Is Nothing Then
            If Not oExitOrder Is Nothing Then
                ' With both orders present, the entry order supplies the stops only when its
                ' signal entry and exit records are both at or after the exit order's; otherwise
                ' the exit order does. With one order present, that one is used.
                If oEntryOrder.nSigEntryRec >= oExitOrder.nSigEntryRec And oEntryOrder.nSigExitRec >= oExitOrder.nSigExitRec Then
                    oStopOrder = oEntryOrder
                Else
                    oStopOrder = oExitOrder
                End If
            Else
                oStopOrder = oEntryOrder
            End If
        Else
            oStopOrder = oExitOrder
        End If

        If oStopOrder.asStops Is Nothing OrElse oStopOrder.asStops.Length <= 0 Then
            Me.lblStopInfo.Visible = False
            Me.lblStop.Visible = False
            Me.lblStopLevel.Visible = False
            Return nHeight
        End If
        ' The flags are ORed, so one active stop is enough to show the section.
        For nIndex = 0 To oStopOrder.abStopActive.Length - 1
            bStopsActive = bStopsActive Or oStopOrder.abStopActive(nIndex)
        Next
        If Not bStopsActive Then
            Me.lblStopInfo.Visible = False
            Me.lblStop.Visible = False
            Me.lblStopLevel.Visible = False
            Return nHeight
        End If
        ' Every step is the stop header height; with nHeight 200 and height 15 the title sits at
        ' 215, column headers at 230, two active stops at 245 and 260, and 275 is returned.
        nMaxHeight = Me.lblStop.Height
        nHeight = nHeight + nMaxHeight
        Me.lblStopInfo.Top = nHeight
        nHeight = nHeight + nMaxHeight
        Me.lblStop.Top = nHeight
        Me.lblStopLevel.Top = nHeight

        For nIndex = 0 To oStopOrder.asStops.Length - 1
            ' abStopActive and afStopLevels are indexed by the same position as asStops, so both
            ' need at least as many entries.
            If oStopOrder.abStopActive(nIndex) Then
                nHeight = nHeight + nMaxHeight
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblStop.Left
                oLabel.Top = nHeight

                oLabel.Size = Me.lblStop.Size
                oLabel.Text = oStopOrder.asStops(nIndex)
                Me.Controls.Add(oLabel)
                oLabel = New System.Windows.Forms.Label
                oLabel.Font = Me.lblAdvisor.Font
                oLabel.Left = Me.lblStopLevel.Left

                oLabel.Top = nHeight
                oLabel.Size = Me.lblStopLevel.Size
                ' A zero level is shown as "N/A" rather than a price.
                If oStopOrder.afStopLevels(nIndex) <> 0 Then
                    oLabel.Text = sCurrency & oStopOrder.afStopLevels(nIndex).ToString
                Else
                    oLabel.Text = modLocalize.TL("N/A")
                End If
                Me.Controls.Add(oLabel)
            End If
        Next
        Return nHeight + nMaxHeight
    End Function
    ''' <summary>
    ''' Sets the label's height to the number of lines its text wraps to within fAreaWidth, measured
    ''' with the label's font, times the height of one measured line. Words break at spaces, CRLF
    ''' starts a new line, and a word wider than the area is broken between characters.
    ''' </summary>
    Private Sub AdjustLabelHeight(ByVal fAreaWidth As Single, ByVal oLabel As System.Windows.Forms.Label)
        Dim oGraph As System.Drawing.Graphics
        Dim nCount As Integer
        Dim sString As String
        Dim sTestString As String
        Dim sWord As String
        Dim sTempLine As String
        Dim nPhrase As Integer
        Dim nLinebreak As Integer
        Dim oSizeTest As System.Drawing.SizeF
        Dim asLine(0) As String

        oGraph = Me.CreateGraphics()
        sString = oLabel.Text
        sTestString = ""
        sWord = ""
        sTempLine = ""
        nCount = 1

        '	Initialize the phrase indices.
        nPhrase = 0
        nLinebreak = 0
        '	Check for an empty string.
        If Len(oLabel.Text) = 0 Then
            '		Set the labels height to 0 and dispose the graphics.
            oLabel.Height = 0
            oGraph.Dispose()
            Exit Sub
        End If
        '	Determine the space between two text rows with the label's font.
        oSizeTest = oGraph.MeasureString("TEST STRING", oLabel.Font)
        '	Calculate the number of words and words divided by linebreaks.
        While sString <> ""
            '		Put empty string in sWord to after adding it to sTestString, the
            '		next loop to know that a new word is being collected.
            sWord = ""
            ' InStr is 1-based and returns 0 when not found, so 0 means there is no further space
            ' or line break.
            nPhrase = InStr(sString, " ")
            nLinebreak = InStr(sString, vbCrLf)
            ' The next word runs up to and including the next space, unless a line break comes
            ' first; measurements use RTrim so the trailing space never counts toward width.
            If nPhrase <> 0 And (nPhrase < nLinebreak Or nLinebreak = 0) Then
                sWord = Mid(sString, 1, nPhrase)
                sString = Mid(sString, nPhrase + 1)
            ElseIf nLinebreak <> 0 And (nLinebreak < nPhrase Or nPhrase = 0) Then
                nCount = nCount + 1
                ReDim Preserve asLine(asLine.GetLength(0))
                asLine(asLine.GetLength(0) - 1) = sTestString
                If oGraph.MeasureString(sTestString & Mid(sString, 1, nLinebreak - 1), oLabel.Font).Width > fAreaWidth Then
                    nCount = nCount + 1
                End If
                sTestString = ""
                sWord = ""
                ' Skipping two characters steps over both the CR and the LF.
                sString = Mid(sString, nLinebreak + 2)
            Else
                ' Without a space or line break left, the rest of the text is the final word.
                sWord = sString
                sString = ""
            End If
            If oGraph.MeasureString(RTrim(sTestString & sWord), oLabel.Font).Width <= fAreaWidth Then
                sTestString = sTestString & sWord
            Else
                ' A word wider than the area alone is built character by character; each overflow
                ' counts a line and starts the next piece with the overflowing character, and the
                ' last piece becomes the current line.
                If oGraph.MeasureString(RTrim(sWord), oLabel.Font).Width > fAreaWidth Then
                    sTempLine = ""
                    For i As Integer = 0 To sWord.Length - 1
                        sTempLine = sTempLine & sWord.Chars(i)
                        If oGraph.MeasureString(RTrim(sTempLine), oLabel.Font).Width > fAreaWidth Then
                            ReDim Preserve asLine(asLine.GetLength(0))
                            asLine(asLine.GetLength(0) - 1) = Mid(sTempLine, 1, Len(sTempLine) - 1)
                            nCount = nCount + 1
                            sTempLine = sWord.Chars(i)
                        End If
                    Next
                    sTestString = sTempLine
                Else
                    ' Otherwise the word starts a new line.
                    ReDim Preserve asLine(asLine.GetLength(0))
                    asLine(asLine.GetLength(0) - 1) = sTestString
                    nCount = nCount + 1
                    sTestString = sWord
                End If
            End If
        End While
        ' For example, three counted lines with a 13 pixel line height give a 39 pixel label.
        oLabel.Height = nCount * oSizeTest.Height

        'To avoid a resource leak, the graphics object is disposed.
        oGraph.Dispose()
    End Sub

End Class
