' Drives a window that analyzes a trained long-side and/or short-side neural network input by
' input, so that weak inputs can be grayed out and then removed from the network and its database.
' Initialize must run first: it stores the paths, networks and input collection, restores saved
' settings and builds the score-threshold controls, after which the plot combo, option buttons and
' editor selection all route through ShowPlot. InitSampleData loads sample rows lazily,
' DisplayStats turns them into per-input score ranges, and GetInputListByParams compares those
' ranges with the three thresholds to choose inputs. Removal drops or reshapes the side's database
' tables, marks that side reset and reloads statistics through InitStats, while GetValues and
' NNReset hand the results back to the caller.
Option Strict On

Imports CallaRo.modLocalize
Imports CallaRo.modMain
Imports BraveLor
Imports EvmeRen.modReportUtils
Imports EvmeRen
Imports PelviLix
Imports PelviLix.modMiningUtils
Imports PelviLix.modDBUtils
Imports PrilaVikStoreAPI
Imports DaldeVex.modGAUtils
Imports PelviLix.modAITypes
Imports PelviLix.modMath
Imports NSNeuralNetworkSolver
Imports NSNeuralNetworkSolver.CNeuralNetwork
Imports dao
Imports System.IO

Friend Class frmBlockScoreAnalysis
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Plot names are added to cmbPlot through TL and matched against the selected item's text in
    ''' cmbPlot_SelectedIndexChanged and ShowPlot; RANGE and SENSITIVITY are offered for ordinary
    ''' networks, REGRESSION only when the network is in data-mining mode.
    ''' </summary>
    Private Const RANGE As String = "Network Range"
    Private Const SENSITIVITY As String = "Input Sensitivity"
    Private Const REGRESSION As String = "Data Mining"

    ''' <summary>
    ''' INI section holding the sample count, the chosen side and the three score thresholds; they
    ''' are loaded in Initialize and InitScrolls and saved when the Close button is pressed.
    ''' </summary>
    Private Const SECTION As String = "NNAnalysis"

    'Path to the database and unique ID for this particular solver.
    Private msUniqueID As String
    Private msPath As String

    ''' <summary>
    ''' Input definitions as a one-based VB Collection; RemoveInputList refreshes it from the editor
    ''' after inputs are removed.
    ''' </summary>
    Private mcolInputs As Collection
    ''' <summary>
    ''' Snapshot of mcolInputs with the same one-based numbering, so element 0 stays empty; rebuilt
    ''' by Initialize and InitStats and used to map input numbers to database column positions.
    ''' </summary>
    Private matInputs() As TypeInput

    Private mafLongMinScore() As Single 'The lowest score obtained by long samples for each input.
    Private mafLongMaxScore() As Single 'The highest score obtained by long samples for each input.
    Private mafShortMinScore() As Single 'The lowest score obtained by short samples for each input.
    Private mafShortMaxScore() As Single 'The highest score obtained by short samples for each input.

    ''' <summary>
    ''' Rows are indexed (sample, network column), and the columns hold only the inputs that belong
    ''' to that side, in collection order.
    ''' </summary>
    Private mafSamplesLong(,) As Single 'The optimized data to be used for long network analysis.
    Private mafSamplesShort(,) As Single 'The optimized data to be used for short network analysis.

    Private mafTargetLong() As Single 'The optimized data to be used for long network analysis.
    Private mafTargetShort() As Single 'The optimized data to be used for short network analysis.

    ''' <summary>
    ''' Either network may be Nothing when the caller supplied no data for that side; code that
    ''' picks a network by mbShowLong relies on the shown side's network being present.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' Number of usable rows in the sample arrays after resizing; the sample loops run from 0 to
    ''' this count minus one.
    ''' </summary>
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer

    ''' <summary>
    ''' Set once Analyze All has filled the score ranges for every input of that side;
    ''' GetInputListByParams returns Nothing until then, and input removal clears the flag again.
    ''' </summary>
    Private mbLongAnalyzed As Boolean
    Private mbShortAnalyzed As Boolean

    ''' <summary>
    ''' True when that side has no network to analyze, either because no data was supplied or
    ''' because the user reset it; InitSampleData and DisplayStats refuse to run for a reset side.
    ''' </summary>
    Private mbLongReset As Boolean
    Private mbShortReset As Boolean

    ''' <summary>
    ''' Selects the side that every analysis, plot and removal acts on; kept in step with optLongs.
    ''' </summary>
    Private mbShowLong As Boolean
    Private mbShowRegression As Boolean

    ''' <summary>
    ''' Becomes True after sample data has been loaded, or immediately in data-mining mode;
    ''' switching sides only reapplies thresholds and replots once it is set.
    ''' </summary>
    Private mbInitialized As Boolean

    Private msVBABaseName As String
    Private mbPercentFitness As Boolean

    Private ctlCurvePlot1 As New ctlCurvePlot
    Private ctlHistoPlot1 As New ctlHistogramPlot

    Private WithEvents ctlAIEditor1 As New ctlAIEditor
    Private WithEvents ctlAIStats1 As New ctlAIStats

    Private maoName() As Label 'Contains the label for the range elements.
    Private maoValueRange() As ScrollBar 'Contains the a means of adjusting the range elements.
    Private maoRangeEdit() As TextBox 'Contains the edit boxs for the range element.
    ''' <summary>
    ''' Maps each control row (the value stored in its Tag) to a threshold: 0 is the minimum score,
    ''' 1 the maximum score and 2 the score range.
    ''' </summary>
    Private manRangeParam() As Integer

    ''' <summary>
    ''' Sample count produced by the last load for each side; InitSampleData reloads a side only
    ''' when the requested count differs from this value.
    ''' </summary>
    Private mnLastLongSamples As Integer
    Private mnLastShortSamples As Integer

    ''' <summary>
    ''' Symbol, date range and individual used to select the network's data and statistics from the
    ''' database.
    ''' </summary>
    Private msSymbol As String
    Private mdStartDate As Date
    Private mdEndDate As Date
    Private mnIndividual As Integer
    Private mbResearch As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Must be called before the form is shown. The score arrays get Count+1 elements so they can
    ''' be indexed directly by one-based input number. A side is active when it has data or
    ''' regression results; an inactive side has its option button disabled and its reset flag set,
    ''' so analysis refuses it. The window title gains the symbol, the individual shown one-based
    ''' and the end date, taken from the long network, or from the short one when there is no long
    ''' side.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal colInputs As Collection, ByVal sPath As String, ByVal sUniqueID As String, ByVal sVBABaseName As String, ByVal bLongData As Boolean, ByVal bShortData As Boolean, ByVal bLongReg As Boolean, ByVal bShortReg As Boolean, ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal bShowLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bResearch As Boolean)

        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = sVBABaseName
        mbShowLong = bShowLong
        mcolInputs = colInputs
        msSymbol = sSymbol
        mdStartDate = dStartDate
        mdEndDate = dEndDate
        mnIndividual = nIndividual
        mbResearch = bResearch

        ' The rescaled data dump is offered only in research mode.
        cmdCreateDataDump.Visible = bResearch

        ReDim matInputs(mcolInputs.Count)
        For n As Integer = 1 To mcolInputs.Count
            matInputs(n) = CType(mcolInputs.Item(n), TypeInput)
        Next

        ReDim mafLongMinScore(colInputs.Count)
        ReDim mafLongMaxScore(colInputs.Count)
        ReDim mafShortMinScore(colInputs.Count)
        ReDim mafShortMaxScore(colInputs.Count)

        'Long Network.
        If bLongData Or bLongReg Then
            moLongNN = oLongNN
            If Not moLongNN.Global Then Me.Text = Me.Text & " - Symbol: " & sSymbol
            If moLongNN.Cluster Then Me.Text = Me.Text & " - Individual: " & CStr(nIndividual + 1)
            If moLongNN.Dynamic Then Me.Text = Me.Text & " - End Date: " & CStr(dEndDate)
            If bLongReg Then
                If moLongNN.Discretize Then mbShowRegression = True

            End If
        Else
            Me.optLongs.Enabled = False
        End If

        'Short Network.
        If bShortData Or bShortReg Then
            moShortNN = oShortNN

            ' Title details come from the short network only when the long side is absent, so they
            ' are never appended twice.
            If Not bLongData And Not bLongReg Then
                If Not moShortNN.Global Then Me.Text = Me.Text & " - Symbol: " & sSymbol
                If moShortNN.Cluster Then Me.Text = Me.Text & " - Individual: " & CStr(nIndividual + 1)
                If moShortNN.Dynamic Then Me.Text = Me.Text & " - End Date: " & CStr(dEndDate)
                If bShortReg Then
                    If moShortNN.Discretize Then mbShowRegression = True

                End If
            End If

        Else
            Me.optShorts.Enabled = False
        End If

        Dim oINI As New CIni(msPath, msUniqueID)
        ' A saved ShowLong preference overrides the caller's bShowLong, and the sample count
        ' defaults to 1000 when nothing has been saved.
        txtNumSamples.Text = CStr(oINI.LoadData(SECTION, "NumSamples", 1000))
        mbShowLong = oINI.LoadData(SECTION, "ShowLong", bShowLong)
        oINI.Dispose()

        ' When both sides are active the long option wins; the two checks below force the only
        ' available side and mark the other side as reset.
        optLongs.Checked = (bLongData Or bLongReg)

        If Not bShortData And Not bShortReg Then
            optLongs.Checked = True
            mbShortReset = True
        End If

        If Not bLongData And Not bLongReg Then
            optShorts.Checked = True
            mbLongReset = True
        End If

        ' The editor is bound to the shown side and receives that side's reset flag; copy and
        ' paste starts off and is later enabled only when both sides are reset.
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, enuAIType.Neural, False, True, mbShowLong, CBool(IIf(mbShowLong, mbLongReset, mbShortReset)), False, Nothing, Nothing)
        ctlAIEditor1.EnableCopyPaste = False
        ctlAIStats1.Initialize()
        ' Selecting the first plot inside InitPlotList fires cmbPlot_SelectedIndexChanged, so a
        ' first plot is drawn here while the score arrays are still all zero.
        InitPlotList()
        InitScrolls()

        ' Data-mining networks need no sample loading, so the form counts as initialized straight
        ' away; otherwise it waits for InitSampleData. When the long network is missing, the short
        ' one is assumed to be present.
        If moLongNN IsNot Nothing Then
            If moLongNN.DataMining Then
                mbInitialized = True
            End If
        Else
            If moShortNN.DataMining Then
                mbInitialized = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called after inputs are removed. It rebuilds the input snapshot and empty score arrays,
    ''' clears both analyzed flags, and reloads each present network's input count, input-type array
    ''' and stored statistics from the database, so that ShowPlot reflects the reduced input set.
    ''' Path is assigned before LoadNetworkStatistics, which receives the long/short flag together
    ''' with the symbol, end date and individual kept from Initialize.
    ''' </summary>
    Private Sub InitStats()

        ReDim matInputs(mcolInputs.Count)
        For n As Integer = 1 To mcolInputs.Count
            matInputs(n) = CType(mcolInputs.Item(n), TypeInput)
        Next

        ReDim mafLongMinScore(mcolInputs.Count)
        ReDim mafLongMaxScore(mcolInputs.Count)
        ReDim mafShortMinScore(mcolInputs.Count)
        ReDim mafShortMaxScore(mcolInputs.Count)
        mbLongAnalyzed = False
        mbShortAnalyzed = False

        ' Jet OLEDB connection to the database file at msPath; it is opened once for both networks
        ' and closed at the end.
        Dim oDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oDB.Open()

        If moLongNN IsNot Nothing Then
            moLongNN.Path = msPath
            ' Only inputs of this side are counted, because CountInputs is given the side flag.
            moLongNN.Inputs = CShort(CountInputs(mcolInputs, True))
            moLongNN.SetBinArray(GetInputTypes(mcolInputs, True))
            moLongNN.LoadNetworkStatistics(oDB, True, msUniqueID, msSymbol, mdEndDate, mnIndividual)
        End If

        If moShortNN IsNot Nothing Then
            moShortNN.Path = msPath
            moShortNN.Inputs = CShort(CountInputs(mcolInputs, False))
            moShortNN.SetBinArray(GetInputTypes(mcolInputs, False))
            moShortNN.LoadNetworkStatistics(oDB, False, msUniqueID, msSymbol, mdEndDate, mnIndividual)
        End If

        oDB.Close()
        oDB.Dispose()
    End Sub

    ''' <summary>
    ''' Builds three rows of label, edit box and horizontal scroll bar inside fraParameters for the
    ''' minimum-score, maximum-score and score-range thresholds, seeded from the INI with defaults
    ''' 40, 60 and 20. Each edit box and scroll bar carries its row number in Tag, which the shared
    ''' handlers use to find the partner control and the manRangeParam entry.
    ''' </summary>
    Private Sub InitScrolls()

        Dim x, y As Integer
        Dim TheTop As Integer
        Dim arrRangeName() As String = {"Minimum Score <", "Maximum Score >", "Score Range >"}

        Dim oINI As New CIni(msPath, msUniqueID)
        Dim anParamInit(2) As Integer
        anParamInit(0) = oINI.LoadData(SECTION, "LowScore", 40)
        anParamInit(1) = oINI.LoadData(SECTION, "HighScore", 60)
        anParamInit(2) = oINI.LoadData(SECTION, "DeltaScore", 20)
        oINI.Dispose()

        ' The arrays start empty and grow by one element per row through ReDim Preserve.
        ReDim maoName(-1)
        ReDim maoValueRange(-1)
        ReDim maoRangeEdit(-1)
        ReDim manRangeParam(-1)

        'Initialize the scroll bars to represent the data present in each
        'range element.  Create, size and position the controls.
        Dim nIndex As Integer = 0
        ' Runs exactly three times, for nIndex 0, 1 and 2, matching arrRangeName and anParamInit.
        Do
            ReDim Preserve maoName(maoName.Length)
            maoName(maoName.Length - 1) = New Label
            maoName(maoName.Length - 1).Text = arrRangeName(nIndex)
            maoName(maoName.Length - 1).Parent = fraParameters

            ReDim Preserve maoRangeEdit(maoRangeEdit.Length)
            maoRangeEdit(maoRangeEdit.Length - 1) = New TextBox
            With maoRangeEdit(maoRangeEdit.Length - 1)
                .Parent = Me.fraParameters
                .Tag = maoRangeEdit.Length - 1
                .Text = CStr(anParamInit(nIndex))
                AddHandler .Leave, AddressOf ParamEditValue_Leave
            End With

            ReDim Preserve maoValueRange(maoValueRange.Length)
            maoValueRange(maoValueRange.Length - 1) = New HScrollBar
            With maoValueRange(maoValueRange.Length - 1)
                ' The scroll range of 0 to 100 in steps of 1 matches the percentage scale of the
                ' scores computed in DisplayStats. Value is set before AddHandler, so building the
                ' control does not fire ParamValue_Changed.
                .SmallChange = 1
                .LargeChange = 1
                .Minimum = 0
                .Maximum = 100
                .Tag = maoValueRange.Length - 1
                .Parent = Me.fraParameters
                .Value = anParamInit(nIndex)
                AddHandler .ValueChanged, AddressOf ParamValue_Changed
            End With

            ReDim Preserve manRangeParam(manRangeParam.Length)
            manRangeParam(manRangeParam.Length - 1) = nIndex

            nIndex += 1
        Loop Until nIndex > 2

        ' The scroll bar width leaves 160 pixels of the frame for margins and then 35 more for the
        ' edit box; for example, a 500-pixel frame gives 340 - 35 = 305 pixels.
        x = fraParameters.Width - 140 - 20
        y = 20

        ' Rows start 15 pixels down and sit 25 pixels apart, so after three rows TheTop is 90 and
        ' the frame becomes 95 pixels high.
        TheTop = 15

        'Position the range controls.
        For nIndex = 0 To maoName.Length - 1
            maoName(nIndex).Left = 10
            maoName(nIndex).Top = TheTop + 5
            maoName(nIndex).Height = 15
            maoName(nIndex).Width = 140
            maoName(nIndex).Show()

            maoValueRange(nIndex).Left = 185
            maoValueRange(nIndex).Top = TheTop
            maoValueRange(nIndex).Height = 20
            maoValueRange(nIndex).Width = x - 35
            maoValueRange(nIndex).Show()

            maoRangeEdit(nIndex).Left = 150
            maoRangeEdit(nIndex).Top = TheTop
            maoRangeEdit(nIndex).Height = 20
            maoRangeEdit(nIndex).Width = 35
            maoRangeEdit(nIndex).Show()

            y = 20
            TheTop = TheTop + y + 5
        Next

        fraParameters.Visible = True
        fraParameters.Height = TheTop + 5

        'Size the form correctly.
        y = fraParameters.Top + fraParameters.Height
        ' The form's height is set so that its bottom matches the frame's bottom.
        Me.Height = y

    End Sub

    ''' <summary>
    ''' Loads and prepares sample rows for the shown side only. For a reset side it warns the user
    ''' and returns False, the function's default value, with that side's sample count set to zero.
    ''' Otherwise, when the requested count differs from the last loaded count, it sizes the arrays
    ''' to the full data set, fills them with GetDataSet, rescales them in place and resizes them to
    ''' nNumSamples with ResizeDataSet, writing the result back into the same arrays. It returns
    ''' True after marking the form initialized.
    ''' </summary>
    Private Function InitSampleData(ByVal nNumSamples As Integer) As Boolean

        goMouse.Busy()

        Dim nLongSamples As Integer
        Dim nShortSamples As Integer
        Dim anIndexes() As Integer
        Dim adDates() As Date
        Dim asSymbols() As String

        If mbShowLong Then
            If mbLongReset Then
                mnLongSamples = 0
                MsgBox(TL("There is no Long Network to analyze."), vbExclamation, "NN Post-Training Analysis")
                goMouse.Done()
                Exit Function
            End If

            If mnLastLongSamples <> nNumSamples Then
                nLongSamples = moLongNN.GetDataSetSize(msUniqueID, True, msSymbol, mdStartDate, mdEndDate)
                ' The arrays are sized for the full data set before GetDataSet fills them.
                ReDim mafSamplesLong(nLongSamples - 1, moLongNN.Inputs - 1)
                ReDim mafTargetLong(nLongSamples - 1)

                sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Long Network.")
                ' GetDataSet's returned count is reduced by one to give the row count used from
                ' here on, and that count is also stored on the network as Longs.
                mnLongSamples = moLongNN.GetDataSet(msUniqueID, moLongNN.Inputs, mafSamplesLong, mafTargetLong, anIndexes, adDates, asSymbols, True, msSymbol, mdStartDate, mdEndDate) - 1
                moLongNN.Longs = mnLongSamples
                moLongNN.RescaleDataSet(moLongNN.Inputs, mafSamplesLong, mafTargetLong, Nothing, Nothing, Nothing, Nothing, mnLongSamples, GetSignalTypes(mcolInputs), True)

                If mbShowLong Then
                    sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Long Network.")
                    mnLongSamples = moLongNN.ResizeDataSet(moLongNN.Inputs, mafSamplesLong, mafTargetLong, mafSamplesLong, mafTargetLong, mnLongSamples, nNumSamples)
                End If

                ' The cache key is the count left after resizing, not nNumSamples itself, so the
                ' comparison above matches only when the resize returned the requested number.
                mnLastLongSamples = mnLongSamples

            End If


        Else 'Short Network
            If mbShortReset Then
                mnShortSamples = 0
                MsgBox(TL("There is no Short Network to analyze."), vbExclamation, "NN Post-Training Analysis")
                goMouse.Done()
                Exit Function
            End If

            If mnLastShortSamples <> nNumSamples Then
                nShortSamples = moShortNN.GetDataSetSize(msUniqueID, False, msSymbol, mdStartDate, mdEndDate)
                ReDim mafSamplesShort(nShortSamples - 1, moShortNN.Inputs - 1)
                ReDim mafTargetShort(nShortSamples - 1)

                sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Short Network.")
                mnShortSamples = moShortNN.GetDataSet(msUniqueID, moShortNN.Inputs, mafSamplesShort, mafTargetShort, anIndexes, adDates, asSymbols, False, msSymbol, mdStartDate, mdEndDate) - 1
                moShortNN.Shorts = mnShortSamples
                moShortNN.RescaleDataSet(moShortNN.Inputs, mafSamplesShort, mafTargetShort, Nothing, Nothing, Nothing, Nothing, mnShortSamples, GetSignalTypes(mcolInputs), True)

                If Not mbShowLong Then
                    sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Short Network.")
                    mnShortSamples = moShortNN.ResizeDataSet(moShortNN.Inputs, mafSamplesShort, mafTargetShort, mafSamplesShort, mafTargetShort, mnShortSamples, nNumSamples)
                End If

                mnLastShortSamples = mnShortSamples

            End If
        End If

        sbMainStatus.Panels(0).Text = TL("Ready.")
        mbInitialized = True
        goMouse.Done()

        Return True

    End Function

    ''' <summary>
    ''' Fills the plot list from whichever network exists, preferring the long one. A data-mining
    ''' network gets only the regression plot and has Analyze All disabled; other networks get the
    ''' range and sensitivity plots. Selecting index 0 fires cmbPlot_SelectedIndexChanged, which
    ''' draws the first plot.
    ''' </summary>
    Private Sub InitPlotList()

        Dim oNN As CNeuralNetwork

        If moLongNN IsNot Nothing Then
            oNN = moLongNN
        Else
            oNN = moShortNN
        End If

        ' There is nothing to list when neither network was supplied.
        If oNN Is Nothing Then Exit Sub
        cmbPlot.Items.Clear()

        If Not oNN.DataMining Then
            cmbPlot.Items.Add(TL(RANGE))
            cmbPlot.Items.Add(TL(SENSITIVITY))
        End If

        If oNN.DataMining Then
            cmbPlot.Items.Add(TL(REGRESSION))
            cmdAnalyzeAll.Enabled = False
        End If

        cmbPlot.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Override that sets the localized caption of the close button and the tooltips through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        cmdClose.Text = TL("&Close")

        ToolTip1.SetToolTip(cmdClose, TL("Close the NN Post-Training Analyzer."))
        ToolTip1.SetToolTip(cmbPlot, TL("Choose which plot to display."))

    End Sub

    ''' <summary>
    ''' Sizes each custom control from its placeholder label on the form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()

        ctlCurvePlot1.SetControlSize(Me.lblctlCurvePlot1)
        ctlHistoPlot1.SetControlSize(Me.lblctlHistoPlot1)
        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlAIStats1.SetControlSize(lblctlAIStats)

    End Sub

    ''' <summary>
    ''' Scroll bar handler. It copies the new whole value into the matching edit box, found through
    ''' Tag, and refreshes that box at once, then regrays inputs through ApplyParameters.
    ''' ApplyParameters reads the thresholds from the edit boxes, not from the scroll bars.
    ''' </summary>
    Private Sub ParamValue_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        If TypeOf sender Is HScrollBar Then
            Dim nIndex As Integer = CInt(CType(sender, HScrollBar).Tag)
            Dim nParam As Integer = manRangeParam(nIndex)

            Dim fValue As Single = CType(sender, HScrollBar).Value
            maoRangeEdit(nIndex).Text = Format(fValue, "0")
            maoRangeEdit(nIndex).Refresh()

        End If

        ApplyParameters()

    End Sub

    ''' <summary>
    ''' Edit box handler that runs when focus leaves the field. Non-numeric text is rejected with a
    ''' message and the scroll position is left unchanged; otherwise the scroll bar moves to the
    ''' value clamped to 0..100 and the thresholds are reapplied. The edit box keeps the typed text,
    ''' so a typed 150 leaves the bar at 100 while GetInputListByParams still uses 150.
    ''' </summary>
    Private Sub ParamEditValue_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim nIndex, nParam As Integer
        Dim fValue As Single
        Dim sValue As String
        Dim arrRangeName() As String = {"Minimum Score", "Maximum Score", "Score Range"}

        If TypeOf sender Is TextBox Then
            nIndex = CInt(CType(sender, TextBox).Tag)
            nParam = manRangeParam(nIndex)

            sValue = CType(sender, TextBox).Text
        Else
            Throw New NotImplementedException("Parameter type not implemeneted.")
        End If

        If Not IsNumeric(sValue) Then
            MsgBox(TL("Please enter a valid number for '%1'.", arrRangeName(nParam)), MsgBoxStyle.Exclamation, "NN Post-Training Analysis")
            Exit Sub
        End If

        fValue = Single.Parse(sValue)

        ' The scroll handler is detached while the bar moves, so it neither overwrites the edit
        ' box with the clamped value nor runs ApplyParameters a second time.
        RemoveHandler maoValueRange(nIndex).ValueChanged, AddressOf ParamValue_Changed

        ' A fractional entry is rounded to a whole value before it is clamped to the bar's 0..100
        ' range.
        Dim nValue As Integer = CInt(fValue)

        If nValue < maoValueRange(nIndex).Minimum Then
            maoValueRange(nIndex).Value = maoValueRange(nIndex).Minimum
        ElseIf nValue > maoValueRange(nIndex).Maximum Then
            maoValueRange(nIndex).Value = maoValueRange(nIndex).Maximum
        Else
            maoValueRange(nIndex).Value = nValue
        End If

        AddHandler maoValueRange(nIndex).ValueChanged, AddressOf ParamValue_Changed

        ApplyParameters()

    End Sub

    ''' <summary>
    ''' Handles the Close button. It refuses to close while the sample count is invalid, then saves
    ''' the shown side, the sample count and each threshold whose edit box holds a number before
    ''' closing. An empty sample box saves 100000, the default supplied by ValidateNumSamples.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim oINI As CIni

        Dim nNumSamples As Integer

        If Not ValidateNumSamples(nNumSamples) Then Exit Sub

        oINI = New CIni(msPath, msUniqueID)
        oINI.SaveData(SECTION, "ShowLong", mbShowLong)
        oINI.SaveData(SECTION, "NumSamples", nNumSamples)


        'Save the information gathered from the pruning parameters section of the window.
        If IsNumeric(maoRangeEdit(0).Text) Then
            oINI.SaveData(SECTION, "LowScore", NumericToUS(CInt(maoRangeEdit(0).Text)))
        End If

        If IsNumeric(maoRangeEdit(1).Text) Then
            oINI.SaveData(SECTION, "HighScore", NumericToUS(CInt(maoRangeEdit(1).Text)))
        End If

        If IsNumeric(maoRangeEdit(2).Text) Then
            oINI.SaveData(SECTION, "DeltaScore", NumericToUS(CInt(maoRangeEdit(2).Text)))
        End If

        oINI.Dispose()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Shared handler for both option buttons. Switching sides raises CheckedChanged on each
    ''' button, and the early exit drops the call in which mbShowLong already matches.
    ''' </summary>
    Private Sub optShowLongs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optShorts.CheckedChanged, optLongs.CheckedChanged

        If mbShowLong = optLongs.Checked Then Exit Sub
        mbShowLong = optLongs.Checked

        ' The editor is rebound to the newly shown side and that side's reset flag; copy and paste
        ' is allowed only when both sides are reset.
        ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, enuAIType.Neural, False, True, mbShowLong, CBool(IIf(mbShowLong, mbLongReset, mbShortReset)), False, Nothing, Nothing)
        ctlAIEditor1.EnableCopyPaste = (mbLongReset And mbShortReset)

        If mbInitialized Then
            ApplyParameters()
            ' ShowPlot is called explicitly because setting SelectedIndex to the value it already
            ' holds raises no change event.
            cmbPlot.SelectedIndex = 0
            ShowPlot()
        End If

    End Sub

    ''' <summary>
    ''' Update is disabled for the range plot, which Analyze All fills, and Analyze All is disabled
    ''' for the regression plot, which uses stored statistics instead of samples.
    ''' </summary>
    Private Sub cmbPlot_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPlot.SelectedIndexChanged

        cmdUpdate.Enabled = (cmbPlot.SelectedItem.ToString <> RANGE)
        cmdAnalyzeAll.Enabled = (cmbPlot.SelectedItem.ToString <> REGRESSION)
        ShowPlot()

    End Sub

    ''' <summary>
    ''' Needs exactly one selected input. In data-mining mode it only replots from the stored
    ''' statistics. Otherwise it loads samples, then computes and plots the selected input's score
    ''' curve, which also records that input's score range, and regrays the inputs.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click

        Dim nNumSamples As Integer
        Dim arrSelectedRows() As Integer
        Dim bBooleanSelected, bTextSelected As Boolean

        If ctlAIEditor1.tdbAIEditor.SelectedRows.Count() <> 1 Then
            MsgBox(TL("Select one input to analyze!"), MsgBoxStyle.Exclamation, TL("NN Post-Training Analysis"))
            Exit Sub
        End If

        Dim bDataMining As Boolean

        If mbShowLong Then
            bDataMining = moLongNN.DataMining
        Else
            bDataMining = moShortNN.DataMining
        End If

        If bDataMining Then
            ShowPlot()
        Else
            If Not ValidateNumSamples(nNumSamples) Then Exit Sub

            If InitSampleData(nNumSamples) Then
                arrSelectedRows = ctlAIEditor1.GetSelection(bBooleanSelected, bTextSelected)
                DisplayStats(arrSelectedRows(0), True)
                ApplyParameters()
            End If
        End If

    End Sub

    ''' <summary>
    ''' After resetting that side's score arrays, runs DisplayStats without plotting for every input
    ''' of the shown side, then marks the side analyzed so the thresholds take effect, regrays
    ''' inputs and redraws. With n samples each input costs n×n network runs, so 1,000 samples and
    ''' 10 inputs make 10,000,000 runs.
    ''' </summary>
    Private Sub cmdAnalyzeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalyzeAll.Click
        Dim nNumSamples As Integer
        Dim matInput As TypeInput

        If Not ValidateNumSamples(nNumSamples) Then Exit Sub

        If InitSampleData(nNumSamples) Then
            If mbShowLong Then
                ReDim mafLongMinScore(mcolInputs.Count)
                ReDim mafLongMaxScore(mcolInputs.Count)
            Else
                ReDim mafShortMinScore(mcolInputs.Count)
                ReDim mafShortMaxScore(mcolInputs.Count)
            End If

            For n As Integer = 1 To mcolInputs.Count
                matInput = CType(mcolInputs.Item(n), TypeInput)
                ' Side filter: the long side takes every input not marked Short and the short side
                ' every input not marked Long, so inputs of any other signal type belong to both
                ' sides.
                If CBool(IIf(mbShowLong, matInput.nSignal <> enuAISignalType.Short, matInput.nSignal <> enuAISignalType.Long)) Then
                    DisplayStats(n, False)
                End If
            Next

            If mbShowLong Then
                mbLongAnalyzed = True
            Else
                mbShortAnalyzed = True
            End If

            ApplyParameters()
            ShowPlot()
        End If

    End Sub

    ''' <summary>
    ''' Research-only dump: it requests 100,000,000 samples from InitSampleData, then writes the
    ''' shown side's rows to a database table.
    ''' </summary>
    Private Sub cmdCreateDataDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateDataDump.Click

        If InitSampleData(100000000) Then
            CreateRescaledDataTable()
        End If

    End Sub

    ''' <summary>
    ''' Writes one row per loaded sample of the shown side into msUniqueID plus _RescaledData-L or
    ''' _RescaledData-S, recreating the table on every run. Each row holds a record number, the
    ''' target in both the rescaled and the back-transformed scale, the network's prediction in both
    ''' scales, and every rescaled input. The network is run twice per row, once for each prediction
    ''' scale.
    ''' </summary>
    Private Sub CreateRescaledDataTable()

        goMouse.Busy()

        Dim sSQL1 As String
        Dim sSQL2 As String
        Dim nIndex1, nIndex2 As Integer
        Dim sTable As String
        Dim oDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        sTable = msUniqueID & CStr(IIf(mbShowLong, "_RescaledData-L", "_RescaledData-S"))
        Dim nInputs As Integer, nSamples As Integer
        Dim fRescaledTarget As Single, fActualTarget As Single, fPredictedRescaledTarget As Single, fPredictedTarget As Single
        Dim afInputSample() As Single

        If mbShowLong Then
            nInputs = moLongNN.Inputs
            nSamples = mnLongSamples
        Else
            nInputs = moShortNN.Inputs
            nSamples = mnShortSamples
        End If

        'Create the table to which data will be added.
        sSQL1 = "CREATE TABLE [" & sTable
        ' Adds one FLOAT column per network input, RescaledInput1 up to RescaledInputN, with Rec
        ' as the primary key.
        sSQL1 = sSQL1 & "] ([Rec]                  INT NOT NULL, " & _
                        "[RescaledTarget]       FLOAT NOT NULL, [Target]                FLOAT NOT NULL, " & _
                        "[PredictedRescaledTarget] FLOAT NOT NULL, [PredictedTarget]        FLOAT NOT NULL, "

        For nIndex2 = 1 To nInputs
            sSQL1 = sSQL1 & "[RescaledInput" & CStr(nIndex2) & "]   FLOAT NOT NULL, "
        Next

        sSQL1 = sSQL1 & "Primary Key ([Rec]))"
        oDB.Open()

        ' Any earlier dump with the same name is dropped so that the CREATE TABLE succeeds.
        If oDB.TableExists(sTable) Then
            oDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If

        oDB.ExecuteNonQuery(sSQL1)

        'Insert data into the table.
        sSQL1 = "INSERT INTO [" & sTable & "]"
        sSQL1 = sSQL1 & " ([Rec], [RescaledTarget], [Target], [PredictedRescaledTarget], [PredictedTarget]"

        For nIndex2 = 1 To nInputs
            sSQL1 = sSQL1 & ", [RescaledInput" & CStr(nIndex2) & "]"
        Next

        ReDim afInputSample(nInputs - 1)
        ' The value list opens with a quote here; each target field below is closed and reopened
        ' with quote-comma-quote, while the input values are appended without quotes.
        sSQL1 = sSQL1 & ") VALUES ('"

        For nIndex1 = 0 To nSamples - 1
            ' Rec is the zero-based sample index plus one, so the keys run from 1 to nSamples.
            sSQL2 = sSQL1 & CStr(nIndex1 + 1) & "', '"

            For nIndex2 = 0 To nInputs - 1
                If mbShowLong Then
                    afInputSample(nIndex2) = mafSamplesLong(nIndex1, nIndex2)
                Else
                    afInputSample(nIndex2) = mafSamplesShort(nIndex1, nIndex2)
                End If
            Next

            If mbShowLong Then
                fRescaledTarget = mafTargetLong(nIndex1)
            Else
                fRescaledTarget = mafTargetShort(nIndex1)
            End If

            ' The target values are converted with CStr, which follows the current culture,
            ' whereas the inputs below go through NumericToUS.
            sSQL2 = sSQL2 & CStr(fRescaledTarget) & "', '"

            If mbShowLong Then
                ' In DisplayStats the second argument of InvRescale is a zero-based input column;
                ' here the input count is passed, which is the position just past the last input.
                fActualTarget = moLongNN.InvRescale(mafTargetLong(nIndex1), moLongNN.Inputs)
            Else
                fActualTarget = moShortNN.InvRescale(mafTargetShort(nIndex1), moShortNN.Inputs)
            End If

            sSQL2 = sSQL2 & CStr(fActualTarget) & "', '"

            If mbShowLong Then
                fPredictedRescaledTarget = CSng(moLongNN.RunNetwork(afInputSample))
            Else
                fPredictedRescaledTarget = CSng(moShortNN.RunNetwork(afInputSample))
            End If

            sSQL2 = sSQL2 & CStr(fPredictedRescaledTarget) & "', '"

            If mbShowLong Then
                fPredictedTarget = moLongNN.InvRescale(moLongNN.RunNetwork(afInputSample), moLongNN.Inputs)
            Else
                fPredictedTarget = moShortNN.InvRescale(moShortNN.RunNetwork(afInputSample), moShortNN.Inputs)
            End If

            sSQL2 = sSQL2 & CStr(fPredictedTarget) & "'"

            For nIndex2 = 0 To nInputs - 1
                sSQL2 = sSQL2 & ", " & NumericToUS(afInputSample(nIndex2))
            Next

            sSQL2 = sSQL2 & ")"
            oDB.ExecuteNonQuery(sSQL2)


        Next

        oDB.Close()
        oDB = Nothing

        goMouse.Done()

    End Sub

    ''' <summary>
    ''' Validates when focus leaves the box so an invalid sample count is reported at once; the
    ''' parsed value is discarded.
    ''' </summary>
    Private Sub txtNumSamples_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumSamples.Leave

        Dim nNumSamples As Integer

        If Not ValidateNumSamples(nNumSamples) Then Exit Sub

    End Sub

    ''' <summary>
    ''' Changing the editor's selection redraws the current plot for the newly selected input.
    ''' </summary>
    Private Sub ctlAIEditor1_SelectedInputChanged() Handles ctlAIEditor1.SelectedInputChanged

        ShowPlot()

    End Sub

    ''' <summary>
    ''' Handles the editor's remove request for the shown side. A side that is already reset only
    ''' drops the selected inputs from the editor. Otherwise the inputs come from the editor
    ''' selection when no analysis has run, or from the threshold test when it has, and after
    ''' confirmation the side is marked reset and its score ranges are discarded. With no inputs the
    ''' side's network is deleted; with inputs the trained tables are dropped and the data and
    ''' statistics tables are compacted column by column.
    ''' </summary>
    Private Sub ctlAIEditor1_RemoveListOfInputs() Handles ctlAIEditor1.RemoveListOfInputs

        Dim eMsg As MsgBoxResult
        Dim sInputs As String = vbNullString
        Dim sMsg As String
        Dim nIndex1, nIndex2 As Integer
        Dim anInputList() As Integer
        Dim nNumInputs As Integer

        Dim sSQL As String
        Dim oDB As CADOConnection
        Dim sDataTable As String, sInputHiddenTable As String
        Dim sHiddenHiddenTable As String, sHiddenOutputTable As String
        Dim sGridTable As String, sCertaintyTable As String
        Dim sStatsName As String
        Dim sSuffix As String
        Dim bBooleanSelected, bTextSelected As Boolean

        'Check if there is an InputList to remove.
        If CBool(IIf(mbShowLong, mbLongReset, mbShortReset)) Then
            ' A reset side has nothing left to edit in the database, so only the editor is
            ' updated.
            RemoveInputList(ctlAIEditor1.GetSelection(bBooleanSelected, bTextSelected))
            Exit Sub
        End If

        'Display a confirmation message depending on whether Data Mining or Post-Training Analysis was run.
        If Not CBool(IIf(mbShowLong, mbLongAnalyzed, mbShortAnalyzed)) Then
            Dim oNN As CNeuralNetwork = CType(IIf(mbShowLong, moLongNN, moShortNN), CNeuralNetwork)
            anInputList = ctlAIEditor1.GetSelection(bBooleanSelected, bTextSelected)
            ' An empty selection still resets the network; the message adds a warning line unless
            ' the network is in data-mining mode.
            If anInputList Is Nothing OrElse anInputList.Length = 0 Then
                sMsg = TL(CStr(IIf(oNN.DataMining, "", "Post-Training Analysis was not yet run on the %1 Network." & vbNewLine)) & _
                    "Are you sure you want to reset the Network without removing any Inputs?", CStr(IIf(mbShowLong, "Long", "Short")))
            Else
                'Construct the list of inputs to be removed.
                nNumInputs = anInputList.Length
                For nIndex2 = 0 To nNumInputs - 1
                    sInputs = sInputs & CStr(anInputList(nIndex2)) & ", "
                Next
                ' The trailing separator is removed, so a selection of 2 and 7 gives "2, 7".
                If sInputs.EndsWith(", ") Then sInputs = sInputs.Substring(0, sInputs.Length - 2)

                sMsg = TL(CStr(IIf(oNN.DataMining, "", "Post-Training Analysis was not yet run on the %1 Network." & vbNewLine)) & _
                    "Are you sure you want to reset the Network and remove the following input" & CStr(IIf(nNumInputs > 1, "s: ", ": ")) & sInputs & "?", CStr(IIf(mbShowLong, "Long", "Short")))
            End If
        Else 'Post-Training Analysis was run for the selected network.
            ' After analysis, the inputs are chosen by the thresholds instead of the editor
            ' selection; Nothing means that no input failed them.
            anInputList = GetInputListByParams()
            If anInputList Is Nothing Then
                sMsg = TL("Are you sure you want to reset the %1 Network without removing any Inputs?", CStr(IIf(mbShowLong, "Long", "Short")))
            Else

                'Construct the list of inputs to be removed.
                nNumInputs = anInputList.Length
                For nIndex2 = 0 To nNumInputs - 1
                    sInputs = sInputs & CStr(anInputList(nIndex2)) & ", "
                Next
                If sInputs.EndsWith(", ") Then sInputs = sInputs.Substring(0, sInputs.Length - 2)
                sMsg = TL("You are about to remove the following input" & CStr(IIf(nNumInputs > 1, "s: ", ": ")) & sInputs & ", and reset the %1 Network." & vbNewLine & "Do you want to proceed?", CStr(IIf(mbShowLong, "Long", "Short")))

            End If
        End If

        eMsg = MsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, TL("NN Post-Training Analysis"))
        ' Declining leaves the networks, tables and flags untouched.
        If eMsg <> MsgBoxResult.Yes Then Exit Sub


        If mbShowLong Then
            mbLongReset = True

            ' The score ranges are discarded here; InitStats later re-creates them at full size.
            mafLongMinScore = Nothing
            mafLongMaxScore = Nothing

        Else
            mbShortReset = True

            mafShortMinScore = Nothing
            mafShortMaxScore = Nothing

        End If

        ' When there is no input to remove, the side's whole network is deleted through
        ' CNeuralNetwork.DeleteNetwork instead of editing tables.
        If anInputList Is Nothing Then
            If mbShowLong Then
                CNeuralNetwork.DeleteNetwork(msPath, msUniqueID, True, False)
            Else
                CNeuralNetwork.DeleteNetwork(msPath, msUniqueID, False, False)
            End If
        Else
            ' Table names are the unique ID plus a fixed part and an -L or -S suffix; the
            ' statistics tables are numbered per input, as msUniqueID_Stats followed by the column
            ' number and the suffix.
            sDataTable = msUniqueID & CStr(IIf(mbShowLong, "_Data-L", "_Data-S"))
            sInputHiddenTable = msUniqueID & CStr(IIf(mbShowLong, "_Winputhidden-L", "_Winputhidden-S"))
            sHiddenHiddenTable = msUniqueID & CStr(IIf(mbShowLong, "_Whiddenhidden-L", "_Whiddenhidden-S"))
            sHiddenOutputTable = msUniqueID & CStr(IIf(mbShowLong, "_Whiddenoutput-L", "_Whiddenoutput-S"))
            sGridTable = msUniqueID & CStr(IIf(mbShowLong, "_Grid-L", "_Grid-S"))
            sCertaintyTable = msUniqueID & CStr(IIf(mbShowLong, "_Certainty-L", "_Certainty-S"))
            sStatsName = msUniqueID & "_Stats"
            sSuffix = CStr(IIf(mbShowLong, "-L", "-S"))

            ' nInput starts as GetInputIndex's result for the last input number and is lowered by
            ' one after each removal, so it follows the number of the last Input column left in
            ' the data table.
            Dim nInput As Integer = GetInputIndex(matInputs, matInputs.Length - 1, mbShowLong)
            Dim nRemoveInput As Integer
            Dim bTable3Exists As Boolean, bTable4Exists As Boolean
            Dim nDbIndex As Integer
            Dim nColumn As Integer

            'Remove the inputs in the anInputList.
            For nIndex1 = 0 To anInputList.Length - 1

                nRemoveInput = anInputList(nIndex1) ' Input to remove.
                ' A fresh connection is opened for each removed input and closed at the end of
                ' that iteration.
                oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oDB.Open()

                ' Whether the grid table exists is read before it is dropped below.
                bTable3Exists = oDB.TableExists(sDataTable)
                bTable4Exists = oDB.TableExists(sGridTable)

                ' The trained weight tables and the certainty table are dropped; after the first
                ' pass they are gone, so TableExists skips them on later passes.
                If oDB.TableExists(sInputHiddenTable) Then  'Remove the input-hidden weights table.
                    sSQL = "DROP TABLE [" & sInputHiddenTable & "]"
                    oDB.ExecuteNonQuery(sSQL)
                End If

                If oDB.TableExists(sHiddenHiddenTable) Then  'Remove the hidden-hidden weights table.
                    sSQL = "DROP TABLE [" & sHiddenHiddenTable & "]"
                    oDB.ExecuteNonQuery(sSQL)
                End If

                If oDB.TableExists(sHiddenOutputTable) Then  'Remove the hidden-output weights table.
                    sSQL = "DROP TABLE [" & sHiddenOutputTable & "]"
                    oDB.ExecuteNonQuery(sSQL)
                End If

                If oDB.TableExists(sCertaintyTable) Then  'Remove the certainty table.
                    sSQL = "DROP TABLE [" & sCertaintyTable & "]"
                    oDB.ExecuteNonQuery(sSQL)
                End If

                If bTable4Exists Then  'Remove the grid table.
                    sSQL = "DROP TABLE [" & sGridTable & "]"
                    oDB.ExecuteNonQuery(sSQL)
                End If

                ' Columns are shifted only while more than one input column remains.
                If nInput > 1 Then
                    ' Zero-based column of the input, lowered once for each input removed earlier
                    ' that has a smaller number, because that earlier removal already moved the
                    ' later columns down; for example, removing 3 and then 5 lowers the position
                    ' of 5 by one.
                    nDbIndex = GetInputIndex(matInputs, nRemoveInput, mbShowLong) - 1
                    For nIndex2 = 0 To nIndex1 - 1
                        If anInputList(nIndex2) < nRemoveInput Then nDbIndex = nDbIndex - 1
                    Next

                    If bTable3Exists Then
                        ' Each column from the removed one onward takes the next column's values,
                        ' then the duplicated last column is dropped. With 5 columns and Input2
                        ' removed (nDbIndex 1), Input2..Input4 receive Input3..Input5 and Input5
                        ' is dropped.
                        For nColumn = nDbIndex + 1 To nInput - 1
                            sSQL = "UPDATE [" & sDataTable & "] SET [Input" & CStr(nColumn) & "] = [Input" & CStr(nColumn + 1) & "]"
                            oDB.ExecuteNonQuery(sSQL)
                        Next

                        sSQL = "ALTER TABLE [" & sDataTable & "] DROP [Input" & CStr(nInput) & "]"
                        oDB.ExecuteNonQuery(sSQL)
                    End If


                    ' Per-input statistics tables are renumbered the same way, guarded by the
                    ' existence of the un-numbered _Stats table. The removed input's table is
                    ' dropped, then each later table is copied one number down and its old copy
                    ' dropped; with nInput 5 and nDbIndex 1, Stats2 is dropped and 3, 4 and 5 move
                    ' to 2, 3 and 4.
                    If oDB.TableExists(sStatsName) Then
                        sSQL = "DROP TABLE [" & sStatsName & CStr(nDbIndex + 1) & sSuffix & "]"
                        oDB.ExecuteNonQuery(sSQL)

                        For nColumn = nDbIndex + 2 To nInput
                            oDB.CopyTable(msPath, sStatsName & CStr(nColumn) & sSuffix, sStatsName & CStr(nColumn - 1) & sSuffix)
                            sSQL = "DROP TABLE [" & sStatsName & CStr(nColumn) & sSuffix & "]"
                            oDB.ExecuteNonQuery(sSQL)
                        Next

                    End If

                    If mbShowLong Then
                        ' The network's input count follows the data table's width so that later
                        ' reads match it.
                        moLongNN.Inputs = CShort(moLongNN.Inputs - 1)
                    Else
                        moShortNN.Inputs = CShort(moShortNN.Inputs - 1)
                    End If

                End If

                oDB.Close()
                oDB.Dispose()

                ' Decremented even when no columns were shifted, so it matches the column count at
                ' the next iteration.
                nInput = nInput - 1

            Next

        End If

        If mbShowLong Then
            mbLongAnalyzed = False
        Else
            mbShortAnalyzed = False
        End If

        If moLongNN IsNot Nothing Then moLongNN.DataMining = True
        If moShortNN IsNot Nothing Then moShortNN.DataMining = True

        ' The same list, which may be Nothing, drops the inputs from the editor and refreshes
        ' mcolInputs before InitStats rebuilds matInputs from it; ShowPlot then redraws with the
        ' reloaded statistics.
        RemoveInputList(anInputList)

        InitStats()
        ShowPlot()

    End Sub

    ''' <summary>
    ''' Computes a sensitivity curve for one input, given by its one-based number, on the shown
    ''' side. For each sample s it averages the network output over all samples while holding this
    ''' input at its value in s, scaled to 0..100; the lowest and highest of these averages become
    ''' the input's score range that the thresholds test. When bPlot is set, the averages, each
    ''' lowered by half a standard deviation, are plotted against the input's real value in
    ''' ascending order.
    ''' </summary>
    Private Sub DisplayStats(ByVal nInput As Integer, ByVal bPlot As Boolean)

        ' A reset side has no network to run, so nothing is computed.
        If CBool(IIf(mbShowLong, mbLongReset, mbShortReset)) Then Exit Sub

        goMouse.Busy()

        Dim nNumSamples As Integer
        Dim nSample As Integer
        Dim matInput As TypeInput
        Dim nCurrentSample As Integer
        Dim nNetIndex As Integer
        Dim nSample2 As Integer
        Dim afAvg() As Single
        Dim afOriginalTarget() As Single
        Dim afOutput() As Single
        Dim afAvgOutputBackup() As Single

        Dim afTmpInput() As Single
        Dim afStdDev() As Single
        Dim afTemp() As Single
        Dim SortArray As Double

        nNumSamples = CInt(IIf(mbShowLong, mnLongSamples, mnShortSamples))
        Dim oNN As CNeuralNetwork = CType(IIf(mbShowLong, moLongNN, moShortNN), CNeuralNetwork)
        ' The shown side's sample matrix, indexed (sample, network column).
        Dim mafSamples(,) As Single = CType(IIf(mbShowLong, mafSamplesLong, mafSamplesShort), Single(,))
        ReDim afTmpInput(oNN.Inputs - 1)
        ReDim afAvg(nNumSamples - 1)
        ReDim afOutput(nNumSamples - 1)
        ReDim afOriginalTarget(nNumSamples - 1)
        ReDim afAvgOutputBackup(nNumSamples - 1)
        ReDim afStdDev(nNumSamples - 1)

        ' The start values of 100 and 0 let the first average within 0..100 replace both.
        If mbShowLong Then
            mafLongMinScore(nInput) = 100
            mafLongMaxScore(nInput) = 0
        Else
            mafShortMinScore(nInput) = 100
            mafShortMaxScore(nInput) = 0
        End If


        For nSample = 0 To nNumSamples - 1
            goProcess.DoEvents(True)
            sbMainStatus.Panels(0).Text = TL("Analyzing Data Samples for %1 Network: %2 of %3. Input: %4.", CStr(IIf(mbShowLong, "Long", "Short")), nSample + 1, nNumSamples, nInput)

            ' This inner loop is the n×n part: every sample is paired with every other one, so
            ' 1,000 samples mean 1,000,000 network runs for this input.
            For nSample2 = 0 To nNumSamples - 1
                nNetIndex = 0

                For n As Integer = 1 To mcolInputs.Count
                    matInput = CType(mcolInputs.Item(n), TypeInput)

                    If CBool(IIf(mbShowLong, matInput.nSignal <> enuAISignalType.Short, matInput.nSignal <> enuAISignalType.Long)) Then
                        ' Only the analyzed input, matched by its collection number n, takes its
                        ' value from the outer sample; all other inputs come from the inner
                        ' sample. nNetIndex counts only this side's inputs, matching the columns
                        ' of the sample matrix.
                        nCurrentSample = CInt(IIf(n = nInput, nSample, nSample2))
                        afTmpInput(nNetIndex) = mafSamples(nCurrentSample, nNetIndex)
                        nNetIndex = nNetIndex + 1
                    End If
                Next

                afOutput(nSample2) = CSng(oNN.RunNetwork(afTmpInput))
                afAvg(nSample) = afAvg(nSample) + afOutput(nSample2)
            Next

            ' The mean output over all pairings, expressed as a percentage; outputs summing to 420
            ' over 1,000 samples give 0.42 × 100 = 42.
            afAvg(nSample) = afAvg(nSample) / nNumSamples * 100

            'Save the range.
            If mbShowLong Then
                If afAvg(nSample) < mafLongMinScore(nInput) Then mafLongMinScore(nInput) = afAvg(nSample)
                If afAvg(nSample) > mafLongMaxScore(nInput) Then mafLongMaxScore(nInput) = afAvg(nSample)
            Else
                If afAvg(nSample) < mafShortMinScore(nInput) Then mafShortMinScore(nInput) = afAvg(nSample)
                If afAvg(nSample) > mafShortMaxScore(nInput) Then mafShortMaxScore(nInput) = afAvg(nSample)
            End If

            For nSample2 = 0 To nNumSamples - 1
                ' Spread of the percentage outputs around that mean: the square root of the mean
                ' squared deviation is halved, so a deviation of 10 becomes 5.
                afStdDev(nSample) = afStdDev(nSample) + CSng(((afOutput(nSample2) * 100) - afAvg(nSample)) ^ 2)
            Next

            afStdDev(nSample) = CSng((afStdDev(nSample) / nNumSamples) ^ 0.5) / 2

            ' The x value is the analyzed input's own value in sample s, converted back from its
            ' rescaled form; GetNetworkIndex gives the input's one-based network position, hence
            ' the minus one.
            afOriginalTarget(nSample) = oNN.InvRescale(mafSamples(nSample, GetNetworkIndex(nInput) - 1), GetNetworkIndex(nInput) - 1)

            ' The plotted lower curve is the average minus half a standard deviation.
            afAvgOutputBackup(nSample) = afAvg(nSample) - afStdDev(nSample)

        Next

        ' afTemp refers to the same array as afAvg, because arrays are reference types, so the
        ' sort below reorders afAvg as well.
        afTemp = afAvg

        ' Exchange sort on the input's real value, carrying both curves along so each point keeps
        ' its x value; its cost grows with the square of the sample count.
        For nSample = 0 To nNumSamples - 1
            For nSample2 = nSample + 1 To nNumSamples - 1
                If afOriginalTarget(nSample) > afOriginalTarget(nSample2) Then
                    SortArray = afTemp(nSample2)
                    afTemp(nSample2) = afTemp(nSample)
                    afTemp(nSample) = CSng(SortArray)

                    SortArray = afAvgOutputBackup(nSample2)
                    afAvgOutputBackup(nSample2) = afAvgOutputBackup(nSample)
                    afAvgOutputBackup(nSample) = CSng(SortArray)

                    SortArray = afOriginalTarget(nSample2)
                    afOriginalTarget(nSample2) = afOriginalTarget(nSample)
                    afOriginalTarget(nSample) = CSng(SortArray)

                End If
            Next
        Next

        sbMainStatus.Panels(0).Text = TL("Done.")

        If bPlot Then
            If mbShowLong Then
                ' The long and short calls fill different argument slots of the plot: long data
                ' takes the first curve pair, and short data takes the second pair with the long
                ' count set to 0.
                ctlCurvePlot1.Initialize(TL("Avg Score: Input " & nInput), "", TL("Input Range"), 99, True, mnLongSamples, afOriginalTarget, afAvgOutputBackup, afTemp, 0, Nothing, Nothing, True)
            Else
                ctlCurvePlot1.Initialize(TL("Avg Score: Input " & nInput), "", TL("Input Range"), 99, True, 0, afOriginalTarget, Nothing, Nothing, mnShortSamples, afAvgOutputBackup, afTemp, True)
            End If

            ctlCurvePlot1.Refresh()
        End If

        goMouse.Done()

    End Sub

    ''' <summary>
    ''' Redraws the chosen plot for the shown side. The range plot shows every input's score range
    ''' as a histogram. The sensitivity plot recomputes and draws the DisplayStats curve for the
    ''' selected input, and the regression plot draws the stored per-bin averages of that input.
    ''' </summary>
    Private Sub ShowPlot()

        Dim nInput As Integer
        Dim atStats As tVariableStatistics
        Dim bSelected, bTextSelected As Boolean
        Dim anSelectedRows As Integer()
        Dim nPlotIndex As Integer
        Dim oMDITestNN As CNeuralNetwork
        Dim nType As Integer

        'Set Input.
        nInput = -1
        ' nInput stays -1 unless exactly one row is selected, and the plot branches show a prompt
        ' in that case; in data-mining mode the selected row's stored statistics are also shown in
        ' the stats panel and kept for the regression plot.
        If ctlAIEditor1.tdbAIEditor.SelectedRows.Count() = 1 Then
            anSelectedRows = ctlAIEditor1.GetSelection(bSelected, bTextSelected)
            nInput = anSelectedRows(0)

            oMDITestNN = CType(IIf(mbShowLong, moLongNN, moShortNN), CNeuralNetwork)

            nType = CType(mcolInputs.Item(nInput), TypeInput).nType

            ' nPlotIndex is the grid row position, which indexes matVariableStats, whereas nInput
            ' is the input's own number used to read the collection.
            nPlotIndex = ctlAIEditor1.tdbAIEditor.SelectedRows(0)

            If oMDITestNN.DataMining Then
                atStats = oMDITestNN.matVariableStats(nPlotIndex)
                ctlAIStats1.DisplayGridStats(atStats, nType)
            End If

        End If

        Select Case cmbPlot.SelectedItem.ToString
            Case RANGE
                ctlCurvePlot1.Hide()
                ctlHistoPlot1.Show()

                If mbShowLong Then
                    ctlHistoPlot1.Initialize(TL("Score Range"), "", TL("Inputs"), mafLongMinScore, mafLongMaxScore, True, False, 0, False, False, 100, 100, 0, 0, True, False)
                Else
                    ctlHistoPlot1.Initialize(TL("Score Range"), "", TL("Inputs"), mafShortMinScore, mafShortMaxScore, False, False, 0, False, False, 100, 100, 0, 0, True, False)
                End If

                ctlHistoPlot1.Refresh()
            Case SENSITIVITY ' Plot Input Range

                ' Every selection or side change under the sensitivity plot reruns the full n×n
                ' computation in DisplayStats.
                If nInput > 0 Then
                    ctlHistoPlot1.CenterLabel = False
                    ctlHistoPlot1.Clear = False
                    DisplayStats(nInput, True)
                Else
                    ctlHistoPlot1.CenterLabel = True
                    ctlHistoPlot1.LabelMessage = "Select an Input"
                    ctlHistoPlot1.Clear = True
                End If

                ctlHistoPlot1.Hide()
                ctlCurvePlot1.Show()
            Case REGRESSION

                ctlCurvePlot1.Hide()
                ctlHistoPlot1.Show()

                ctlHistoPlot1.Clear = False

                If nInput > 0 Then
                    ctlHistoPlot1.CenterLabel = False

                    'Show the histogram.
                    Dim afGammaGrid(atStats.afAvg.Length) As Single

                    ' The averages are copied one position up into an array that is one element
                    ' longer, leaving element 0 at zero, so the plot receives them from index 1 in
                    ' the same one-based layout as the score arrays.
                    Dim fTmpMin As Single = Single.PositiveInfinity, fTmpMax As Single = Single.NegativeInfinity
                    For nCounter As Integer = 0 To atStats.afAvg.Length - 1
                        afGammaGrid(nCounter + 1) = atStats.afAvg(nCounter)
                        fTmpMin = Math.Min(fTmpMin, afGammaGrid(nCounter + 1))
                        fTmpMax = Math.Max(fTmpMax, afGammaGrid(nCounter + 1))
                    Next

                    ' A zero maximum is replaced by 0.0001, so the maximum passed to the plot is
                    ' never zero.
                    If fTmpMax = 0 Then fTmpMax = 0.0001

                    ctlHistoPlot1.Initialize("Average Target", "Average Target", TL("Input " & nInput), afGammaGrid, afGammaGrid, mbShowLong, False, nType, True, True, fTmpMax, fTmpMax, fTmpMin, fTmpMin, False, False)

                Else
                    ctlHistoPlot1.CenterLabel = True
                    ctlHistoPlot1.LabelMessage = "Select an Input"
                    ctlHistoPlot1.Clear = True
                End If

                ctlHistoPlot1.Refresh()
        End Select

    End Sub

    ''' <summary>
    ''' Grays out in the editor the inputs that fail the current thresholds; the list passed is
    ''' Nothing when no input fails or the side has not been analyzed yet.
    ''' </summary>
    Private Sub ApplyParameters()
        Dim anInputList() As Integer

        anInputList = GetInputListByParams()
        ctlAIEditor1.GrayOutInputs(anInputList)

    End Sub

    ''' <summary>
    ''' Returns the one-based numbers of the shown side's inputs whose score range fails any
    ''' threshold: a minimum above the minimum score, a maximum below the maximum score, or a
    ''' maximum minus minimum below the score range. It returns Nothing before Analyze All has run,
    ''' when an edit box is not numeric, or when no input fails. With the defaults 40/60/20, a range
    ''' of 45..70 fails (45 &gt; 40), 35..55 fails (55 &lt; 60), and 30..65 passes.
    ''' </summary>
    Private Function GetInputListByParams() As Integer()

        Dim anInputList() As Integer = Nothing
        Dim nMinScore, nMaxScore, nDelta As Integer
        Dim nInput, nIndex As Integer
        Dim afMin() As Single, afMax() As Single
        Dim matInput As TypeInput

        If Not CBool(IIf(mbShowLong, mbLongAnalyzed, mbShortAnalyzed)) Then Return Nothing
        If Not IsNumeric(maoRangeEdit(0).Text) Then Return Nothing
        nMinScore = CInt(maoRangeEdit(0).Text)
        If Not IsNumeric(maoRangeEdit(1).Text) Then Return Nothing
        nMaxScore = CInt(maoRangeEdit(1).Text)
        If Not IsNumeric(maoRangeEdit(2).Text) Then Return Nothing
        nDelta = CInt(maoRangeEdit(2).Text)

        afMin = CType(IIf(mbShowLong, mafLongMinScore, mafShortMinScore), Single())
        afMax = CType(IIf(mbShowLong, mafLongMaxScore, mafShortMaxScore), Single())

        For nInput = 1 To mcolInputs.Count
            matInput = CType(mcolInputs.Item(nInput), TypeInput)
            If CBool(IIf(mbShowLong, matInput.nSignal <> enuAISignalType.Short, matInput.nSignal <> enuAISignalType.Long)) Then
                If afMin(nInput) > nMinScore OrElse afMax(nInput) < nMaxScore OrElse afMax(nInput) - afMin(nInput) < nDelta Then
                    ' The result grows one element at a time, so it has no unused slots.
                    ReDim Preserve anInputList(nIndex)
                    anInputList(nIndex) = nInput
                    nIndex = nIndex + 1
                End If
            End If
        Next

        Return anInputList

    End Function

    ''' <summary>
    ''' Maps a one-based input number to its one-based position among the shown side's inputs,
    ''' counting that side's inputs in collection order and stopping at the first input whose number
    ''' reaches nIndex. With inputs 1 Long, 2 Short and 3 Long and the long side shown, input 3 maps
    ''' to 2. An input of the other side maps to the number of side inputs before it, and 0 is
    ''' returned when no number reaches nIndex.
    ''' </summary>
    Private Function GetNetworkIndex(ByVal nIndex As Integer) As Integer
        Dim matInput As TypeInput
        Dim nCurrentIndex As Integer

        For nInput As Integer = 1 To mcolInputs.Count
            matInput = CType(mcolInputs.Item(nInput), TypeInput)
            If CBool(IIf(mbShowLong, matInput.nSignal <> enuAISignalType.Short, matInput.nSignal <> enuAISignalType.Long)) Then
                If matInput.nNumber > nIndex Then Return nCurrentIndex

                nCurrentIndex = nCurrentIndex + 1

            End If

            If matInput.nNumber >= nIndex Then Return nCurrentIndex

        Next

    End Function

    ''' <summary>
    ''' Reads the sample count from txtNumSamples into nNumSamples. Empty text means 100000, and
    ''' non-numeric or non-positive text is rejected with a message and returns False. CInt rounds
    ''' halves to the nearest even number, so 2.5 yields 2.
    ''' </summary>
    Private Function ValidateNumSamples(ByRef nNumSamples As Integer) As Boolean

        Dim sTitle As String = TL("NN Post-Training Analysis")

        If txtNumSamples.Text.Length = 0 Then
            nNumSamples = 100000
            Return True
        End If
        If Not IsNumeric(txtNumSamples.Text) OrElse CSng(txtNumSamples.Text) <= 0 Then
            MsgBox(TL("The 'Number of Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, sTitle)
            Return False
        Else
            nNumSamples = CInt(txtNumSamples.Text)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Removes the inputs from the editor for the shown side, then copies the editor's inputs back
    ''' into mcolInputs and rebinds the editor to that collection, so the form's input list matches
    ''' what is displayed.
    ''' </summary>
    Private Sub RemoveInputList(ByVal anInputList() As Integer)

        ctlAIEditor1.RemoveInputs(anInputList, mbShowLong)
        ctlAIEditor1.GetValues(mcolInputs)
        ctlAIEditor1.InitData(mcolInputs, mbShowLong)

    End Sub

    ''' <summary>
    ''' Hands the edited inputs back to the caller and replaces the caller's networks only with the
    ''' ones this form holds; for a side that was never set, the caller's reference is left
    ''' unchanged.
    ''' </summary>
    Public Overloads Sub GetValues(ByRef colInputs As Collection, ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork)

        ctlAIEditor1.GetValues(colInputs)
        If moLongNN IsNot Nothing Then oLongNN = moLongNN
        If moShortNN IsNot Nothing Then oShortNN = moShortNN

    End Sub

    ''' <summary>
    ''' Default property: passing True tells the caller whether the long side was reset, either
    ''' because it had no network or because inputs were removed; passing False does the same for
    ''' the short side.
    ''' </summary>
    Default Friend ReadOnly Property NNReset(ByVal bLong As Boolean) As Boolean
        Get
            If bLong Then
                Return mbLongReset
            Else
                Return mbShortReset
            End If

        End Get

    End Property

End Class
