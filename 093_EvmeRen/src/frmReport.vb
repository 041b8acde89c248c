' Shows a Crystal report in a viewer and, when sort fields are supplied, re-sorts it from a field
' list and a direction list. Initialize fills both lists, selects their first entries and only
' then attaches the change handlers, so filling them never triggers DoSort. Load and Closing
' restore and save window state and position under a key built from the form name and
' TranslateReportType. Load reads mnReportType, so Initialize must run before the form is shown or
' the default report type's key is used.
Option Strict On
Imports CallaRo
Imports CallaRo.enuReportTypes
Imports CallaRo.modLocalize
Public Class frmReport
    Inherits CallaRo.frmBase

#Region " Declarations "

    ''' <summary>
    ''' Store file, table and item names used to persist window state; the file sits in the user
    ''' application folder.
    ''' </summary>
    Private INI_DB As String = "OT.otd"
    Private INI_TABLE As String = "INI"
    Private INI_ITEM_WINDOW_STATE As String = "WindowState"

    ''' <summary>
    ''' Compared with lstDirection.SelectedIndex, so the first direction entry sorts ascending and
    ''' any other index sorts descending.
    ''' </summary>
    Private SORT_ASCENDING As Integer = 0
    Private SORT_DESCENDING As Integer = 1

    Private msINI_PATH As String = PelviLix.modAppUtils.UserAppPath & "\" & INI_DB


    ''' <summary>
    ''' Set only by Initialize; it picks the persistence key, whether drilldown is allowed, and the
    ''' TradeReport sort-key substitution.
    ''' </summary>
    Private mnReportType As CallaRo.enuReportTypes

    ' This is a list of field names to display along with a list of database validation fields
    Private mcolSortFields As SortedList

#End Region

    Private Sub frmReport_Load(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oReportType As String
        Dim oWindowState As FormWindowState
        Dim oIni As PelviLix.CIni

        ' Restore window size and position
        oIni = New PelviLix.CIni(msINI_PATH, INI_TABLE)
        ' Load program-specific window state
        oReportType = Me.Name & "_" & TranslateReportType(mnReportType)
        ' Falls back to Maximized when nothing is stored; Closing writes the state as an integer,
        ' hence the conversion back.
        oWindowState = CType(oIni.LoadData(oReportType, _
                                    "WindowState", FormWindowState.Maximized), _
                                        FormWindowState)
        ' Only a saved Normal state restores the stored location and size; any other value opens
        ' maximized.
        If oWindowState = FormWindowState.Normal Then
            oIni.RestoreFormPosition(Me, oReportType, Me.Location, Me.Size)
            oIni.Dispose()
            Me.WindowState = oWindowState
        Else
            Me.WindowState = FormWindowState.Maximized
        End If
        oIni.Dispose()
    End Sub


    Private Sub frmReport_Closing(ByVal sender As Object, _
                                  ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim oReportType As String
        Dim oIni As PelviLix.CIni

        ' Save window size and position
        oIni = New PelviLix.CIni(msINI_PATH, INI_TABLE)

        oReportType = Me.Name & "_" & TranslateReportType(mnReportType)

        ' A minimized window is not saved, so the previously stored state and position are kept.
        If Me.WindowState <> FormWindowState.Minimized Then
            oIni.SaveData(oReportType, INI_ITEM_WINDOW_STATE, CInt(Me.WindowState))
            oIni.SaveFormPosition(Me, oReportType)
        End If
        oIni.Dispose()
    End Sub

    Private Sub lstSortFields_SelectedIndexChanged(ByVal sender As Object, _
                                          ByVal e As System.EventArgs)
        DoSort()
    End Sub

    Private Sub lstDirection_SelectedIndexChanged(ByVal sender As Object, _
                                          ByVal e As System.EventArgs)
        DoSort()
    End Sub

    Public Sub Initialize(ByVal nReportType As CallaRo.enuReportTypes, _
                        ByVal oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, _
                        ByVal sReportTitle As String, _
                        ByVal colSortFields As SortedList)
        Dim s As String

        Me.Text = TL("Viewing ") & sReportTitle
        mcolSortFields = colSortFields
        ' Values are added in key order, so list index i matches mcolSortFields.GetKey(i) in
        ' DoSort.
        If Not mcolSortFields Is Nothing AndAlso _
           mcolSortFields.Count > 0 Then
            ' Load sort fields
            For Each s In mcolSortFields.Values
                Me.lstSortFields.Items.Add(s)
            Next
            ' Selecting the first entries happens before the handlers are attached, so the initial
            ' selection does not sort; lstDirection must already hold its items.
            Me.lstSortFields.SelectedIndex = 0
            Me.lstDirection.SelectedIndex = 0
            AddHandler lstSortFields.SelectedIndexChanged, AddressOf lstSortFields_SelectedIndexChanged
            AddHandler lstDirection.SelectedIndexChanged, AddressOf lstDirection_SelectedIndexChanged
        Else
            ' There are no sort fields - resize report to take up entire frame
            Me.crvReport.Dock = DockStyle.Fill
        End If

        mnReportType = nReportType
        Me.crvReport.ReportSource = oReport

        ' Drilldown is not enabled for these report types
        Me.crvReport.EnableDrillDown = Not (mnReportType = enuReportTypes.StrategyPerformanceSummary Or mnReportType = enuReportTypes.StrategyPortfolioSimulation)

    End Sub

    ''' <summary>
    ''' Maps a report type to a stable settings key, e.g. StrategyPerformance on a form named
    ''' frmReport gives "frmReport_StrategyPerformanceDetail". Both closed-position types share one
    ''' key and therefore one saved window layout, and every unlisted type shares "UnknownReport".
    ''' </summary>
    Private Shared Function TranslateReportType(ByVal nReportType As CallaRo.enuReportTypes) As String

        Select Case nReportType
            Case enuReportTypes.GARuleSummary
                Return "GARuleSummary"
            Case enuReportTypes.StrategyPerformanceSummary
                Return "StrategyPerformanceSummary"
            Case enuReportTypes.StrategyPerformance
                Return "StrategyPerformanceDetail"
            Case enuReportTypes.StrategyPortfolioSimulation
                Return "StrategyPortfolioSimulation"

            Case enuReportTypes.SymbolPerformanceSummary
                Return "SymbolPerformanceSummary"
            Case enuReportTypes.SymbolPerformance
                Return "SymbolPerformanceDetail"
            Case enuReportTypes.SymbolPortfolioSimulation
                Return "SymbolPortfolioSimulation"

            Case enuReportTypes.SystemsPerformance
                Return "SystemsPerformance"
            Case enuReportTypes.SystemsSummary
                Return "SystemsSummary"

            Case enuReportTypes.VoteLineReport
                Return "VoteLineReport"
            Case enuReportTypes.VoteLineSummary
                Return "VoteLineSummary"

            Case enuReportTypes.PortfolioAccountSummary
                Return "PortfolioAccountSummary"
            Case enuReportTypes.PortfolioOrdersPending
                Return "PortfolioOrdersPending"
            Case enuReportTypes.PortfolioOpenPositions
                Return "PortfolioOpenPositions"

            Case enuReportTypes.PortfolioClosedPositionsDetail
                Return "PortfolioClosedPositions"
            Case enuReportTypes.PortfolioClosedPositionsSummary
                Return "PortfolioClosedPositions"

            Case enuReportTypes.ScheduleD
                Return "PortfolioScheduleD"

            Case enuReportTypes.TradeReport
                Return "Equity Trade Report"

            Case enuReportTypes.TradeStatistics
                Return "Equity Trades Statistics Report"

            Case enuReportTypes.ConsensusReport
                Return "Consensus Report"
            Case enuReportTypes.PatternReport
                Return "Pattern Report"
            Case Else
                Return "UnknownReport"
        End Select

    End Function

    Private Sub DoSort()

        Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oParams As CrystalDecisions.Shared.ParameterFields
        Dim oParamField As CrystalDecisions.Shared.ParameterField
        Dim nDirection As Integer
        Dim sKey As String

        ' Nothing selected, so there is no key to sort by.
        If lstSortFields.SelectedIndex < 0 Then Exit Sub


        ' Index-to-key lookup relies on the sorted order: with keys "EntryDate" and "Symbol",
        ' selecting index 1 yields "Symbol".
        sKey = CStr(mcolSortFields.GetKey(lstSortFields.SelectedIndex))
        nDirection = lstDirection.SelectedIndex

        oReport = CType(Me.crvReport.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)

        If mnReportType = enuReportTypes.TradeReport Then
            If sKey = "EntryDate" Then ' could take view several seconds to finish
                sKey = "TradeID"
            End If
        End If

        ' Only the report's first sort field is replaced; the key must name a column of the first
        ' database table.
        oReport.DataDefinition.SortFields(0).Field = _
                oReport.Database.Tables(0).Fields(sKey)


        If nDirection = SORT_ASCENDING Then
            oReport.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
        Else
            oReport.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
        End If

        ' Hidden parameters need to be re-set
        oParams = oReport.ParameterFields

        oReport.Refresh()

        For Each oParamField In oParams
            oReport.SetParameterValue(oParamField.Name, oParamField.CurrentValues)
        Next

        ' Reassigning the source makes the viewer show the re-sorted report.
        Me.crvReport.ReportSource = oReport

    End Sub


    ''' <summary>
    ''' Passes the current caption through TL and sets the viewer's tooltip text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL(Me.Text)
        ToolTip1.SetToolTip(crvReport, TL("Report document."))


    End Sub

End Class
