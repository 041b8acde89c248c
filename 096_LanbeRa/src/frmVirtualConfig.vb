' Lets the user choose which virtual stops are shown in the trade editors, keeping one Show flag
' per stop in the brokerage INI table. Initialize must run before the form is shown. It stores the
' chart handle that Load uses to parent the window. It also fills a table of stop names and flags
' from the INI and binds a name-sorted view of that table to the grid. The checkbox changes only
' the view's row filter, while saving writes back every table row, including rows the filter
' hides.
Imports System.ComponentModel
Imports PelviLix
Imports PelviLix.modColors
Imports PelviLix.modFormatting
Imports PelviLix.modLogging
Imports CallaRo.modLocalize
Imports CallaRo.modMain
Imports QuariRex

Public Class frmVirtualConfig
    ''' <summary>
    ''' Backing table of StopName and Show rows; the grid edits it through mdvVirtuals, and
    ''' SaveShowSettings reads it directly.
    ''' </summary>
    Private mdtVirtuals As DataTable
    Private mdvVirtuals As DataView
    Private moGridVirtuals As CGrid
    ''' <summary>
    ''' Window handle from Initialize that Load makes this form's parent; it stays zero if
    ''' Initialize has not run.
    ''' </summary>
    Private mnChartHandle As Integer

    Protected Overrides Sub TranslateForm()
        Text = TL("Configure Virtuals")

        lblAbout.Text = TL("Configure the virtual stops to be shown in the " &
                           "various trade editors throughout the software.")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")
        ttMain.SetToolTip(cmdCancel, TL("Cancel changes."))
        ttMain.SetToolTip(cmdSave, TL("Save changes."))
    End Sub

    Private Sub frmVirtualConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim oINI As CIni

        oINI = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

        ' Set self as parent
        CFormUtils.SetParentWindow(mnChartHandle, Me.Handle.ToInt32())

        ' Restore form position
        oINI.RestoreFormPosition(Me, Location, Size)

        ' Cleanup
        oINI.Dispose()
    End Sub

    Private Sub frmVirtualConfig_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim oINI As CIni

        ' Save window's position
        oINI = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

        ' Save window's position
        oINI.SaveFormPosition(Me)

        ' Cleanup
        oINI.Dispose()
    End Sub

    Private Sub chkVirtualsShow_CheckedChanged(sender As Object, e As EventArgs) Handles chkVirtualsShow.CheckedChanged
        ' Checked limits the view to stops whose Show flag is True, and an empty filter shows
        ' every row; the view is created in Initialize, so this relies on that having run.
        If chkVirtualsShow.Checked Then
            chkVirtualsShow.Text = TL("Show All")
            mdvVirtuals.RowFilter = "[Show] = True"
        Else
            chkVirtualsShow.Text = TL("Show Selected")
            mdvVirtuals.RowFilter = ""
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        ' Busy and Done are both guarded against a missing goMouse, and Finally restores it even
        ' if saving throws, though the form then does not close.
        If goMouse IsNot Nothing Then goMouse.Busy()

        Try
            SaveShowSettings()
        Finally
            If goMouse IsNot Nothing Then goMouse.Done()
        End Try

        Close()
    End Sub

    Public Sub Initialize(colStops As SortedList, nChartHandle As Integer)
        Dim oIni As CIni
        Dim sName As String
        Dim moRow As DataRow

        oIni = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

        mnChartHandle = nChartHandle

        ' Fill table with all stops
        mdtVirtuals = New DataTable("Stops")
        mdtVirtuals.Columns.Add(New DataColumn("StopName", Type.GetType("System.String")))
        mdtVirtuals.Columns.Add(New DataColumn("Show", Type.GetType("System.Boolean")))

        ' Fill data view
        mdvVirtuals = New DataView(mdtVirtuals)
        mdvVirtuals.Sort = "[StopName] Asc"

        ' Fill datatable rows
        For Each sName In colStops.Keys
            ' Skip reversing signals
            If StrComp(sName, "Reversing Signals", vbTextCompare) = 0 Then Continue For

            moRow = mdtVirtuals.NewRow()
            moRow("StopName") = sName
            ' The section is "Virtuals_" plus the stop name, so a stop named "Trailing" reads
            ' section "Virtuals_Trailing" with key "Show", defaulting to True when nothing is
            ' stored.
            moRow("Show") = oIni.LoadData(String.Format("{0}_{1}", "Virtuals", sName), "Show", True)
            mdtVirtuals.Rows.Add(moRow)
        Next sName

        InitVirtualsGrid(oIni)

        ' Select first row
        moGridVirtuals.SelectRow(0)

        ' Cleanup
        oIni.Dispose()
    End Sub

    Private Sub InitVirtualsGrid(oINI As CIni)
        Dim aColWidths() As Integer = {214, 37}

        ' Set the column widths
        CGrid.InitGrid(tdbVirtuals)
        CGrid.LoadGrid(oINI, tdbVirtuals, aColWidths)
        moGridVirtuals = New CGrid(tdbVirtuals, CGrid.enuMultiSelect.Single, False)
        tdbVirtuals.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbVirtuals.AllowColSelect = False
        tdbVirtuals.Splits(0).DisplayColumns("Stop").Locked = True

        tdbVirtuals.SetDataBinding(mdvVirtuals, "", True)
    End Sub

    Private Sub SaveShowSettings()
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
        Dim nRowIndex As Integer
        Dim sName As String
        Dim bShow As Boolean

        For nRowIndex = 0 To mdtVirtuals.Rows.Count - 1
            sName = CStr(mdtVirtuals.Rows(nRowIndex)("StopName"))
            bShow = CBool(mdtVirtuals.Rows(nRowIndex)("Show"))

            oIni.SaveData(String.Format("{0}_{1}", "Virtuals", sName), "Show", bShow)
        Next nRowIndex

        ' Cleanup
        oIni.Dispose()
    End Sub

End Class
