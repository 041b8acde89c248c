' Shows one consensus-matrix probe in detail: a header with a signal icon, the score, the
' predicted and actual values and the target settings, plus a grid with one row per input that
' applies to the probe's direction. The constructor must run its steps in a fixed order: create
' the table, set up owner-draw columns and icons, bind a sorted view, fill rows through that view,
' then fill the labels. Rows are filled by walking mcolInputs while a separate counter indexes
' moProbe.AIResults and the matrix coefficients. That counter advances only for inputs that pass
' the direction filter. The report button sends every probe value and condition flag to the
' matrix, and the owner-draw handler replaces "Long"/"Short" cell text with icons.
Imports C1.Win.C1TrueDB
Imports C1.Win.C1Chart
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing
Imports CallaRo.modLocalize
Imports CallaRo.CCorrelationTable
Imports CallaRo.modIndicators
Imports CallaRo.modTechnicsSL
Imports System.Runtime.InteropServices
Imports CallaRo
Imports PelviLix.CAIProbe
Imports PelviLix.modAITypes
Imports NSIndicators.modIndicatorStms
Imports NSConsensusMatrixSolver


Friend Class frmBlockConsensusProbe
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Loaded once in SetupGridDrawing and reused by tdbInputs_OwnerDrawCell for every cell whose
    ''' text is "Long" or "Short".
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image

    ''' <summary>
    ''' moProbe supplies the per-input values and the direction, moMatrix turns them into
    ''' coefficients and reports, and msUniqueID is used only when the sample report is requested.
    ''' </summary>
    Private moProbe As PelviLix.CAIProbe
    Private moMatrix As CMatrix
    Private msUniqueID As String

    Private mdtInputs As DataTable
    Private mdvInputs As DataView
    ''' <summary>
    ''' A VB Collection, so its items are 1-based while the loop counter in SetupInputs starts at 0.
    ''' </summary>
    Private mcolInputs As Collection

#Region " Dark Magic "

    Friend Sub New(ByVal nSignal As enuSignals, _
                     ByVal nScore As Integer, _
                     ByVal colInputs As Collection, _
                     ByVal sNNInfo As String, _
                     ByVal nTargetType As CMatrix.enuTargetType, _
                     ByVal oStopNBar As CStopBase, _
                     ByVal oStopNPP As CStopBase, _
                     ByVal oProbe As PelviLix.CAIProbe, _
                     ByVal fPrediction As Single, _
                     ByVal fActualValue As Single, _
                     ByVal nActualScore As Integer, _
                     ByVal oMatrix As CMatrix, _
                     ByVal sUniqueID As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mcolInputs = colInputs
        moProbe = oProbe
        moMatrix = oMatrix
        msUniqueID = sUniqueID

        ' SetupInputs adds rows through mdvInputs, so the table and the view must both exist
        ' before it runs.
        InitializeDataTable()

        SetupGridDrawing()

        BindDataTables()

        SetupInputs()

        SetupTarget(nTargetType, oStopNBar, oStopNPP)

        lblInformation.Text = sNNInfo

        Dim oRes As New NSVotingEngineResource.VotingEngineResource

        Dim oStream As IO.Stream
        ' Any signal other than LONG or SHORT gets the X icon. The stream is decoded only after
        ' the labels are filled.
        Select Case nSignal
            Case enuSignals.LONG
                oStream = oRes.GetType.Assembly.GetManifestResourceStream _
                    ("NSVotingEngineResource.Long.ico")
            Case enuSignals.SHORT
                oStream = oRes.GetType.Assembly.GetManifestResourceStream _
                    ("NSVotingEngineResource.Short.ico")
            Case Else
                oStream = oRes.GetType.Assembly.GetManifestResourceStream _
                    ("NSVotingEngineResource.X.ico")
        End Select

        lblCutOff.Text = TL("Score: " & CStr(nScore))
        lblPrediction.Text = TL("Predicted Value: " & Round(fPrediction, 5))
        ' A NaN actual value means the outcome is not known, so nActualScore is ignored and all
        ' three outcome labels say "Not Available".
        If Single.IsNaN(fActualValue) Then
            lblActual.Text = TL("Actual Value: " & "Not Available")
            lblError.Text = TL("Score Error: " & "Not Available")
            lblActualScore.Text = TL("Actual Score: " & "Not Available")
        Else
            lblActual.Text = TL("Actual Value: " & Round(fActualValue, 5))
            ' For example, nScore 40 and nActualScore 50 give |(50 - 40) / 40| * 100 = 25, shown
            ' as "25 %". VB's / works in Double here, so a zero nScore yields infinity or NaN
            ' rather than an exception.
            lblError.Text = TL("Score Error: " & Round(Abs(((nActualScore - nScore) / nScore) * 100), 2) & " %")
            lblActualScore.Text = TL("Actual Score: " & nActualScore)
        End If

        picFilterSignal.Image = Image.FromStream(oStream)

    End Sub


    Private Sub InitializeDataTable()

        mdtInputs = New DataTable

        ' Number is numeric, so the view's sort at BindDataTables orders rows 1, 2, 10 rather than
        ' by text.
        mdtInputs.Columns.Add("Number", Type.GetType("System.Int16"))
        mdtInputs.Columns.Add("Variable", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Timeframe", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
        mdtInputs.Columns.Add("Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Bin Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Low Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("High Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Score", Type.GetType("System.Single"))

    End Sub


    Private Sub SetupGridDrawing()

        Dim oRes As New NSVotingEngineResource.VotingEngineResource

        ' we want to draw the buy/sell to the grids,
        ' so make the cells 'owner draw'
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True
        ' These four columns can hold "Long"/"Short": inputs that are not statistics copy the
        ' result text into the bin columns, so each of them needs the icon drawing.
        tdbInputs.Splits(0).DisplayColumns("Bin Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("Low Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("High Value").OwnerDraw = True

        ' store the icons when we setup
        Dim oRet As IO.Stream
        oRet = oRes.GetType.Assembly.GetManifestResourceStream _
            ("NSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(oRet)
        oRet = oRes.GetType.Assembly.GetManifestResourceStream _
            ("NSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(oRet)

    End Sub

    Private Sub BindDataTables()

        mdvInputs = New DataView(mdtInputs)
        ' Rows appear in input-number order whatever order SetupInputs adds them in.
        mdvInputs.Sort = "Number"
        tdbInputs.SetDataBinding(mdvInputs, "", True)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Setup the inputs on the spreadsheet.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub SetupInputs()

        Dim sResult, sCondition As String
        Dim nInput, nValue, nAINumber, nAIResult As Integer
        Dim oInput As TypeInput
        Dim oRow As DataRowView
        Dim nBinNumber As Integer
        Dim nLow, nHigh As Single
        Dim nScore As Single
        Dim nRescaled As Single
        Dim nAIValue As Single
        Dim sTimeframe As String

        ' nAINumber counts only the inputs that pass the direction filter. It indexes both
        ' AIResults and the matrix coefficients, so it must advance only inside the If block.
        nAINumber = 0
        ' we need to loop through ALL available inputs and process
        For nInput = 0 To mcolInputs.Count - 1
            ' The collection is 1-based, hence the + 1.
            oInput = mcolInputs.Item(nInput + 1)

            ' if not current consensus value
            ' then carry on... ignore long value for short trades and vice versa
            If (moProbe.LongSig And oInput.nSignal <> enuAISignalType.SHORT) Or _
               (Not moProbe.LongSig And oInput.nSignal <> enuAISignalType.LONG) Then

                ' Reached only for inputs that fit the probe's direction. A long probe skips SHORT
                ' inputs and a short probe skips LONG inputs, and a skipped input consumes no
                ' AIResults entry.
                sResult = ""

                ' get the result
                nAIValue = moProbe.AIResults(nAINumber).Value

                ' convert the result
                nAIResult = 0
                ' NaN, infinities and values outside the Integer range leave nAIResult at 0. That
                ' reads as "False" or "No Signal" below.
                If Not Single.IsNaN(nAIValue) Then
                    If nAIValue > Integer.MinValue And nAIValue < Integer.MaxValue Then
                        ' CInt rounds halves to even, so 1.5 becomes 2 and 2.5 also becomes 2.
                        nAIResult = CInt(nAIValue)
                    End If
                End If

                ' BoolOperator is checked before SystemBased. A boolean value other than 0 or 1,
                ' or a system value other than 0, 1 or 2, leaves sResult empty.
                If moProbe.AIResults(nAINumber).BoolOperator Then
                    If nAIResult = 0 Then
                        sResult = "False"
                    ElseIf nAIResult = 1 Then
                        sResult = "True"
                    End If
                ElseIf moProbe.AIResults(nAINumber).SystemBased Then
                    If nAIResult = 1 Then
                        sResult = "Long"
                    ElseIf nAIResult = 2 Then
                        sResult = "Short"
                    ElseIf nAIResult = 0 Then
                        sResult = "No Signal"
                    End If
                Else
                    ' Plain numeric inputs show the raw Single, not the rounded nAIResult.
                    sResult = CStr(nAIValue)
                End If  ' bool or system

                ' setup a datarow
                oRow = mdvInputs.AddNew

                ' setup the cells
                oRow("Number") = oInput.nNumber
                oRow("Variable") = oInput.sFormula
                oRow("Condition") = oInput.sCondition
                oRow("Symbol") = oInput.sSymbol
                ' A timeframe of 3 gives "Current + 3", -2 gives "Current - 2", and 0 gives just
                ' "Current".
                sTimeframe = "Current"
                If oInput.nTimeframe > 0 Then
                    sTimeframe = sTimeframe & " + " & oInput.nTimeframe.ToString
                End If
                If oInput.nTimeframe < 0 Then
                    sTimeframe = sTimeframe & " - " & Math.Abs(oInput.nTimeframe).ToString
                End If
                oRow("Timeframe") = sTimeframe
                oRow("Dynamic") = oInput.bDynamic
                oRow("Result") = sResult
                oRow("Condition Result") = CStr(IIf(moProbe.AIResults(nAINumber).ConditionResult, "True", "False"))
                ' Receives the raw AIResults value, not nAIResult. nLow, nHigh and nBinNumber are
                ' passed in here and are only displayed for the InstantMaxMin and InstantMinMax
                ' types below.
                nScore = moMatrix.GetCoefficient(nAINumber, moProbe.AIResults(nAINumber).Value, nLow, nHigh, nBinNumber)
                nRescaled = moMatrix.RescaleScore(nScore)

                ' bin values cant be obtained if they
                ' it isnt any kind of statistic!
                If oInput.nType <> enuAIMeasurementType.InstantMaxMin And _
                   oInput.nType <> enuAIMeasurementType.InstantMinMax Then

                    ' Inputs that are not statistics have no bin range, so the result text fills
                    ' all three cells; "Long"/"Short" there is then drawn as an icon.
                    oRow("Bin Value") = sResult
                    oRow("Low Value") = sResult
                    oRow("High Value") = sResult
                Else

                    ' bin stuff
                    oRow("Bin Value") = CStr(nBinNumber)
                    oRow("Low Value") = CStr(nLow)
                    oRow("High Value") = CStr(nHigh)
                End If
                ' score value
                oRow("Score") = CStr(nRescaled)

                ' Commits the row begun by AddNew into mdtInputs so the grid shows it.
                oRow.EndEdit()

                nAINumber += 1
            End If
        Next nInput

    End Sub


    Private Sub SetupTarget(ByVal nTargetType As CMatrix.enuTargetType, _
                            ByVal oStopNBar As CStopBase, _
                            ByVal oStopNPP As CStopBase)

        ' calculation
        Select Case nTargetType
            ' A target type not listed here leaves lblCalculation with whatever text it already
            ' had.
            Case CMatrix.enuTargetType.ProfitPerTrade
                lblCalculation.Text = TL("Calculation: Profit per Trade")
            Case CMatrix.enuTargetType.APR
                lblCalculation.Text = TL("Calculation: APR")
            Case CMatrix.enuTargetType.Direction
                lblCalculation.Text = TL("Calculation: Direction")
            Case CMatrix.enuTargetType.SignalToNoise
                lblCalculation.Text = TL("Calculation: Signal To Noise Ratio")
            Case CMatrix.enuTargetType.Excursion
                lblCalculation.Text = TL("Calculation: Excursion")
            Case CMatrix.enuTargetType.Wilders
                lblCalculation.Text = TL("Calculation: Wilders Risk")
            Case CMatrix.enuTargetType.OmniLanguage
                lblCalculation.Text = TL("Calculation: OmniLanguage Formula")
        End Select

        ' we need to tell the user what kind of object it is predicting
        If oStopNBar.Enabled Then
            ' The N-bars stop takes precedence over the pivot-point stop when both are enabled.
            ' Its first parameter is shown as the bar count.
            lblTarget.Text = TL("Target: N-bars")
            lblTargetInfo.Text = TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)
        ElseIf oStopNPP.Enabled Then
            lblTarget.Text = TL("Target: Next Pivot Point")
            Select Case oStopNPP.Term
                Case enuTerm.SHORT
                    lblTargetInfo.Text = "Term: Short"
                Case enuTerm.MEDIUM
                    lblTargetInfo.Text = "Term: Medium"
                Case enuTerm.LONG
                    lblTargetInfo.Text = "Term: Long"
            End Select
        Else
            ' With neither stop enabled, the prediction targets the strategy's own exits, and the
            ' info label is cleared.
            lblTarget.Text = TL("Target: Srategy's Exits")
            lblTargetInfo.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Supplies the localized captions for the frames and the OK button through the base form's
    ''' translation hook.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraNNScore.Text = TL("Consensus Score")
        fraInformation.Text = TL("Consensus Matrix Information")

        cmdOK.Text = TL("&OK")

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdOK.Click

        ' close the form
        Me.Close()

    End Sub

    Private Sub cmdReport_Click(sender As Object, e As EventArgs) Handles cmdReport.Click
        Dim nAIValue() As Single
        Dim bCondition() As Boolean
        Dim nAI As Integer

        ' Sized to every AIResults entry rather than only the displayed rows, so index i still
        ' matches result i when passed to the matrix.
        ReDim nAIValue(moProbe.AIResults.Count - 1)
        ReDim bCondition(moProbe.AIResults.Count - 1)

        For nAI = 0 To moProbe.AIResults.Count - 1
            nAIValue(nAI) = moProbe.AIResults(nAI).Value
            bCondition(nAI) = moProbe.AIResults(nAI).ConditionResult
        Next

        ' The probe's direction is passed along with the values so the report can use the same
        ' long/short context as the grid.
        moMatrix.DisplaySampleReport(msUniqueID, nAIValue, bCondition, moProbe.LongSig)
    End Sub

    Private Sub tdbInputs_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbInputs.OwnerDrawCell

        ' the spreadsheet will draw the image,
        ' but we need to clear out the text, and thats about it...
        Dim oBrush As New SolidBrush(e.Style.BackColor)

        ' Every owner-drawn cell is first painted with its background colour, which wipes the
        ' text. Only "Long" and "Short" then get an icon and set Handled; other text is left to
        ' the grid's own drawing.
        e.Graphics.FillRectangle(oBrush, _
        e.CellRect.Left, e.CellRect.Top, _
        e.CellRect.Width, e.CellRect.Height)

        If e.Text = "Long" Then
            e.Handled = True
            e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
        ElseIf e.Text = "Short" Then
            e.Handled = True
            e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
        End If

        ' A new brush is created for each cell drawn, so it is released here on every call.
        oBrush.Dispose()

    End Sub

#End Region

End Class
