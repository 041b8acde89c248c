' A user control that shows per-bin statistics in a read-only grid. Initialize must run first: it
' builds the table schema, locks the grid columns, wraps the grid in a PelviLix.CGrid and binds a
' DataView over the table. DisplayGridStats then rebuilds the rows from a tVariableStatistics
' value, one row per bin. How bins are labelled, and which columns show, depends on the input type
' passed in.
Imports CallaRo.modLocalize
Friend Class ctlAIStats
    Inherits CallaRo.ctlBase

    ''' <summary>
    ''' Holds the column schema; its rows are cleared and refilled on every DisplayGridStats call.
    ''' </summary>
    Private mdtStatistics As System.Data.DataTable
    ''' <summary>
    ''' The grid is bound to this view, and new rows are added through it so they appear in the grid
    ''' at once.
    ''' </summary>
    Private mdvStatistics As DataView
    Private WithEvents moGridStatistics As PelviLix.CGrid

    Protected Overrides Sub TranslateForm()
        ToolTip1.SetToolTip(tdbStatistics, TL("View the Data Mining Statistics."))
    End Sub

    ''' <summary>
    ''' The order matters: the table must exist before BindDataTables wraps it in a view, and
    ''' DisplayGridStats uses both the table and the view.
    ''' </summary>
    Friend Sub Initialize()
        InitializeDataTable()
        InitGrid()
        BindDataTables()
    End Sub

    ''' <summary>
    ''' InitGrid and DisplayGridStats look columns up by these exact names, so renaming one here
    ''' means renaming it there too.
    ''' </summary>
    Private Sub InitializeDataTable()
        mdtStatistics = New DataTable()
        mdtStatistics.Columns.Add("Bin Value", Type.GetType("System.String"))
        mdtStatistics.Columns.Add("Low Value", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("High Value", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Median", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Avg Target", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Max Target", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Min Target", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Upper Quartile", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Lower Quartile", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("St Dev", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Samples", Type.GetType("System.Int32"))
    End Sub

    Private Sub InitGrid()
        ' Locking every column keeps users from editing the statistics.
        tdbStatistics.Splits(0).DisplayColumns.Item("Bin Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Low Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("High Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Median").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Avg Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Max Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Min Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Upper Quartile").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Lower Quartile").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("St Dev").Locked = True
        tdbStatistics.Splits(0).DisplayColumns.Item("Samples").Locked = True

        moGridStatistics = New PelviLix.CGrid(tdbStatistics, PelviLix.CGrid.enuMultiSelect.None, False)
        tdbStatistics.AllowRowSelect = True 'make sure to put the highlight for sorting all the way across
    End Sub
    Private Sub BindDataTables()
        mdvStatistics = New DataView(mdtStatistics)
        tdbStatistics.SetDataBinding(mdvStatistics, "", True)
    End Sub
    ''' <summary>
    ''' Fills one grid row per bin, taking each value from the same index in the statistics arrays.
    ''' </summary>
    Friend Sub DisplayGridStats(tVariableStats As PelviLix.modMiningUtils.tVariableStatistics, ByVal nInputType As Integer)
        Dim nRow As Integer
        Dim oRow As DataRowView
        Dim nCount As Integer

        'Discovery Bin Table
        mdtStatistics.Clear()
        'make sure enough samples
        If tVariableStats.afBinLow Is Nothing Then Exit Sub
        ' The table is cleared before these checks, so a missing or empty afBinLow leaves the grid
        ' empty rather than showing stale stats.
        If tVariableStats.afBinLow.Length <= 0 Then Exit Sub
        ' afBinLow sets the row count, so every other array read below needs at least this many
        ' entries.
        nCount = tVariableStats.afBinLow.Length

        For nRow = 0 To nCount - 1
            'fill the grid
            oRow = mdvStatistics.AddNew
            ' Type 1 labels row 0 "False" and all later rows "True". Type 2 labels rows 0, 1 and 2
            ' and later as "No Signal", "Long" and "Short". Neither type fills Low or High Value.
            If nInputType = 1 Then
                If nRow = 0 Then
                    oRow.Item("Bin Value") = "False"
                Else
                    oRow.Item("Bin Value") = "True"
                End If
            ElseIf nInputType = 2 Then
                If nRow = 0 Then
                    oRow.Item("Bin Value") = "No Signal"
                ElseIf nRow = 1 Then
                    oRow.Item("Bin Value") = "Long"
                Else
                    oRow.Item("Bin Value") = "Short"
                End If
            Else
                ' Bins are numbered from 1 and stored as text. For example, three bins show "1",
                ' "2" and "3", each with its own low and high bounds.
                oRow.Item("Bin Value") = nRow + 1
                oRow.Item("Low Value") = tVariableStats.afBinLow(nRow)
                oRow.Item("High Value") = tVariableStats.afBinHigh(nRow)
            End If
            oRow.Item("Median") = tVariableStats.afMedian(nRow)
            oRow.Item("Avg Target") = tVariableStats.afAvg(nRow)
            oRow.Item("Max Target") = tVariableStats.afMax(nRow)
            oRow.Item("Min Target") = tVariableStats.afMin(nRow)
            oRow.Item("Upper Quartile") = tVariableStats.afQuartileUp(nRow)
            oRow.Item("Lower Quartile") = tVariableStats.afQuartileDown(nRow)
            oRow.Item("St Dev") = tVariableStats.afStDev(nRow)
            oRow.Item("Samples") = tVariableStats.anSamples(nRow)
            ' Commits the row added with AddNew into mdtStatistics.
            oRow.EndEdit()
        Next

        ' Low, High and Median show only for types above 2. Median is still filled for types 1 and
        ' 2, but it stays hidden.
        tdbStatistics.Splits(0).DisplayColumns.Item("Low Value").Visible = nInputType > 2
        tdbStatistics.Splits(0).DisplayColumns.Item("High Value").Visible = nInputType > 2
        tdbStatistics.Splits(0).DisplayColumns.Item("Median").Visible = nInputType > 2
    End Sub
End Class
