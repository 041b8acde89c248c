' Keeps a strategy's stop, stop-parameter, entry-parameter and re-entry-parameter tables in the
' database and turns the stored rows into live stop objects. All four tables are named by
' prefixing msUniqueID. ValidateTables and the Create*Table methods define one schema. UpdateStops
' reconciles the stored stops with gcolAllStops and reports whether any stop's parameters changed.
' LoadStops reads the tables into mdtStops, mdtParameters, mdtEntryParameters and
' mdtReEntryParameters and links stops to their parameters in mdsData. LoadStops must run before
' InitStops, which builds mcolStops from those rows and sets mbMechanicalExits and
' mbReversingSignals.
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms
Imports CallaRo
Imports CallaRo.INSIndicators
Imports enuEntryCalcOptions = CallaRo.INorriVo.enuEntryCalcOptions
Imports NorriVo
Imports PelviLix
Imports PelviLix.CADOConnection.CTableIndexes

Partial Public Class CBlockStops
	Inherits CStrategyBlockBase
    Implements IDisposable
    Implements Runtime.Serialization.ISerializable

#Region "Member variables"


#End Region    'Member Variables

#Region "Database Methods"

    ''' <summary>
    ''' Checks every column's type, the primary key and the exact column count of all four tables.
    ''' VB's And does not short-circuit, so every check runs even after one has failed. Only the
    ''' combined result decides whether error -1 is raised.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        'Changed string size to WChar, 255
        Dim bTestPassed As Boolean
        ' These six columns mirror CreateStopsTable; a column added to one of the two must be
        ' added to the other.
        bTestPassed = oConn.FieldTypeCheck(msUniqueID & "_Stops", "Stop", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Stops", "Enabled", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Stops", "Optimize", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Stops", "Unit", OleDb.OleDbType.Integer, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Stops", "ClosePrices", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Stops", "EntryCalcOption", OleDb.OleDbType.Integer, 0, True, False)
        ' The key is the stop name alone, so a strategy holds at most one row per stop.
        bTestPassed = bTestPassed And oConn.PrimaryKeyCheck(msUniqueID & "_Stops", "Stop")
        ' The count must be exactly 6, so an extra column in the database fails validation even if
        ' all the expected columns are correct.
        bTestPassed = bTestPassed And oConn.NumFieldCheck(msUniqueID & "_Stops", 6)

        bTestPassed = bTestPassed And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Stop", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Parameter", OleDb.OleDbType.Integer, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "ParameterName", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Optimize", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MinValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MaxValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Increment", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_Parameters", "DefaultValue", OleDb.OleDbType.Single, 0, True, False)
        ' The composite key allows one row per (stop, parameter index) pair.
        bTestPassed = bTestPassed And oConn.PrimaryKeyCheck(msUniqueID & "_Parameters", "Stop", "Parameter")
        bTestPassed = bTestPassed And oConn.NumFieldCheck(msUniqueID & "_Parameters", 8)

        ' The entry and re-entry tables share the 8-column parameter layout of the Parameters
        ' table and differ only in the name of the first key column.
        bTestPassed = bTestPassed And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "EntryRule", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Parameter", OleDb.OleDbType.Integer, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "ParameterName", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Optimize", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "MinValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "MaxValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Increment", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "DefaultValue", OleDb.OleDbType.Single, 0, True, False)
        bTestPassed = bTestPassed And oConn.PrimaryKeyCheck(msUniqueID & "_EntryParameters", "EntryRule", "Parameter")
        bTestPassed = bTestPassed And oConn.NumFieldCheck(msUniqueID & "_EntryParameters", 8)

        bTestPassed = bTestPassed And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ReEntryRule", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Parameter", OleDb.OleDbType.Integer, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ParameterName", OleDb.OleDbType.WChar, 255, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Optimize", OleDb.OleDbType.Boolean, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MinValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MaxValue", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Increment", OleDb.OleDbType.Single, 0, True, False) And _
            oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "DefaultValue", OleDb.OleDbType.Single, 0, True, False)
        bTestPassed = bTestPassed And oConn.PrimaryKeyCheck(msUniqueID & "_ReEntryParameters", "ReEntryRule", "Parameter")
        bTestPassed = bTestPassed And oConn.NumFieldCheck(msUniqueID & "_ReEntryParameters", 8)

        ' A single failed check anywhere makes the whole strategy unloadable.
        If Not bTestPassed Then
            Err.Raise(-1, "CSystemTestingBlock.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' TEXT(255) and BIT/INT here correspond to the WChar 255, Boolean and Integer checks in
    ''' ValidateTables.
    ''' </summary>
    Private Sub CreateStopsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String
        sSQL = "CREATE TABLE [" & msUniqueID & "_Stops] (" & _
                    "[Stop]             TEXT(255) NOT NULL, " & _
                    "[Enabled]           BIT NOT NULL, " & _
                    "[Optimize]          BIT NOT NULL, " & _
                    "[Unit]              INT NOT NULL, " & _
                    "[ClosePrices]       BIT NOT NULL, " & _
                    "[EntryCalcOption]   INT NOT NULL, " & _
                    "Primary Key ([Stop]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Parameter rows are tied to a stop only by the Stop text column; LoadStops relates them to
    ''' the Stops table through that column.
    ''' </summary>
    Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
        Dim sSQL As String
        sSQL = "CREATE TABLE [" & msUniqueID & "_Parameters] (" & _
                    "[Stop]             TEXT(255) NOT NULL, " & _
                    "[Parameter]         INT NOT NULL, " & _
                    "[ParameterName]     TEXT(255) NOT NULL, " & _
                    "[Optimize]          BIT NOT NULL, " & _
                    "[MinValue]          SINGLE NOT NULL, " & _
                    "[MaxValue]          SINGLE NOT NULL, " & _
                    "[Increment]         SINGLE NOT NULL, " & _
                    "[DefaultValue]      SINGLE NOT NULL, " & _
                    "Primary Key ([Stop], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' The same layout as the Parameters table, keyed by entry rule name and parameter index.
    ''' </summary>
    Private Sub CreateEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sSQL As String
        sSQL = "CREATE TABLE [" & msUniqueID & "_EntryParameters] (" & _
                    "[EntryRule]        TEXT(255) NOT NULL, " & _
                    "[Parameter]         INT NOT NULL, " & _
                    "[ParameterName]     TEXT(255) NOT NULL, " & _
                    "[Optimize]          BIT NOT NULL, " & _
                    "[MinValue]          SINGLE NOT NULL, " & _
                    "[MaxValue]          SINGLE NOT NULL, " & _
                    "[Increment]         SINGLE NOT NULL, " & _
                    "[DefaultValue]      SINGLE NOT NULL, " & _
                    "Primary Key ([EntryRule], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' The same layout again, keyed by re-entry rule name and parameter index.
    ''' </summary>
    Private Sub CreateReEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sSQL As String
        sSQL = "CREATE TABLE [" & msUniqueID & "_ReEntryParameters] (" & _
                    "[ReEntryRule]      TEXT(255) NOT NULL, " & _
                    "[Parameter]         INT NOT NULL, " & _
                    "[ParameterName]     TEXT(255) NOT NULL, " & _
                    "[Optimize]          BIT NOT NULL, " & _
                    "[MinValue]          SINGLE NOT NULL, " & _
                    "[MaxValue]          SINGLE NOT NULL, " & _
                    "[Increment]         SINGLE NOT NULL, " & _
                    "[DefaultValue]      SINGLE NOT NULL, " & _
                    "Primary Key ([ReEntryRule], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Returns True when an enabled stop was deleted, when orphaned parameter rows were removed, or
    ''' when a compiled stop's parameter rows were rebuilt. On a new strategy it seeds the entry and
    ''' re-entry tables and inserts every stop. Otherwise it prunes stops no longer in gcolAllStops,
    ''' repairs parameter counts, then adds stops not yet stored.
    ''' </summary>
    Private Function UpdateStops(ByVal oConnection As CADOConnection, ByVal bNewlyCreating As Boolean) As Boolean
        Dim dtStops As DataTable              'Stops table
        Dim dvStops As DataView
        Dim dvStopParams As DataView

        'Redesigned this subroutine because it was too slow
        Dim rsStops As OleDb.OleDbDataReader
        Dim oStop As CStopBase
        Dim bNewlyAdd As Boolean
        Dim sMsg As String
        Dim sKey As String
        Dim sValue As String
        Dim i As Integer
        Dim nIndex As Integer
        Dim bParamsChanged As Boolean

        'if we're not newly creating...
        If Not bNewlyCreating Then
            'Delete any stops in the database that aren't in gcolAllStops
            rsStops = oConnection.GetDataReader("SELECT [Stop], Enabled FROM [" & msUniqueID & "_Stops] ORDER BY Stop ASC")
            ' Walks every stored stop in name order and removes any whose name is not a key of
            ' gcolAllStops, together with that stop's parameter rows.
            While rsStops.Read()
                sKey = rsStops.GetString(0)
                ' Deleting a disabled stop removes its rows but does not count as a parameter
                ' change.
                If Not gcolAllStops.ContainsKey(sKey) Then
                    'if deleting an enabled stop
                    If rsStops.GetBoolean(1) Then bParamsChanged = True
                    modOTError.Log("Deleting stop: '" & sKey & "'")
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Stops] WHERE [Stop]='" & modDBUtils.SQLFixup(sKey) & "'")
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Parameters] WHERE [Stop]='" & modDBUtils.SQLFixup(sKey) & "'")
                End If
            End While
            rsStops.Close()
            rsStops = Nothing

            'Clean up the parameters table of any rows with invalid stop names
            nIndex = oConnection.ExecuteNonQuery("DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Stop] NOT IN (SELECT [Stop] FROM [" & msUniqueID & "_Stops])")
            
            'do not remove anything here. let it happen later in the cycle regardless.
            If nIndex > 0 Then
                ' ExecuteNonQuery returns the number of rows deleted, so any parameter row without
                ' a matching stop row marks the parameters as changed.
                bParamsChanged = True
            End If
        Else
            ' A new strategy gets its entry and re-entry tables filled before any stops are
            ' inserted.
            AddRulesToTables(oConnection) 'Populate the entry rules tables
        End If

        'Open recordsets
        dtStops = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Stop ASC", msUniqueID & "_Stops")

        ' sort on the keys.
        dvStops = New DataView(dtStops)
        ' The sort on Stop is what lets dvStops.Find below look up a row by stop name.
        dvStops.Sort = "Stop"
        dvStops.RowStateFilter = DataViewRowState.CurrentRows
        ' This view is re-filtered to one stop at a time inside the repair loop.
        dvStopParams = oConnection.GetDataView("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Stop ASC", msUniqueID & "_Parameters")

        'Update existing stops, add missing stops
        If Not bNewlyCreating Then
            'repair a mismatch between parameter counts for stops in the database
            'and stops in the dll. This could be caused by add/remove of parameters.  
            For i = 0 To dtStops.Rows.Count - 1
                ' The stale stops were deleted above, so every name read here came from
                ' gcolAllStops.
                sKey = CStr(dtStops.Rows(i)("Stop"))

                ' The value stored under a stop name is the identifier CreateStopObject needs.
                sValue = CStr(gcolAllStops.Item(sKey))

                ' use the index for the stop name.
                oStop = CVotingEngineLib.CreateStopObject(sValue)

                ' find the parameters for the stop.
                dvStopParams.RowFilter = "Stop='" & modDBUtils.SQLFixup(sKey) & "'"

                ' count should match number of parameters in stop.
                ' but in some cases, it has not been compiled so we can't just check the stop parameter count.
                If dvStopParams.Count <> oStop.NumParameters Then
                    ' Only a compiled stop's parameter count is treated as reliable. For example,
                    ' 2 stored rows against a compiled stop that reports 3 parameters triggers a
                    ' rebuild, while an uncompiled stop is left as stored.
                    If oStop.Compiled Then
                        ' mismatch. Remove both stop and parameters and readd everything....
                        bParamsChanged = True
                        sMsg = modLocalize.TL("Mismatch between number of parameters (%1) in table, and in the stop (%2). Re-adding parameters for: %3", dvStopParams.Count, oStop.NumParameters, sKey)
                        modOTError.Log(sMsg)
                        ' Only the parameter rows are rebuilt, because AddStopParametersToTable
                        ' deletes this stop's rows and inserts NumParameters fresh ones. The
                        ' stop's own row, including Enabled, stays as it was.
                        AddStopParametersToTable(oConnection, oStop, sKey)
                    End If
                End If

                ' Each stop object is created just to read its metadata and is disposed on every
                ' pass.
                oStop.Dispose()
            Next
        End If

        'Add new stops
        For i = 0 To gcolAllStops.Count - 1
            ' gcolAllStops is read by position here: GetKey gives the stop name and GetByIndex
            ' gives the value passed to CreateStopObject.
            sKey = CStr(gcolAllStops.GetKey(i))
            sValue = CStr(gcolAllStops.GetByIndex(i))

            oStop = CVotingEngineLib.CreateStopObject(sValue)
            'test for fixed loss existence
            If bNewlyCreating Then
                'if we're adding a new fixed loss stop to an existing strategy, enable it
                bNewlyAdd = bNewlyCreating And (StrComp(oStop.Name, "Fixed Loss Stop", CompareMethod.Text) = 0 Or StrComp(oStop.Name, "Eights Stop", CompareMethod.Text) = 0)
                ' On a new strategy only the stops named Fixed Loss Stop or Eights Stop (compared
                ' case-insensitively) are inserted enabled; every other stop starts disabled.
                AddStopToTable(oConnection, oStop, bNewlyAdd)
                ' The parameters are written under oStop.Name, so the object's Name is expected to
                ' equal its gcolAllStops key, the name that Find and the stored rows use.
                AddStopParametersToTable(oConnection, oStop, oStop.Name)
                'changed search method
            Else
                ' Find returns -1 when no stored row has this Stop value; stops that are already
                ' stored are not changed by this loop.
                nIndex = dvStops.Find(sKey)
                If nIndex < 0 Then
                    'We found a new stop
                    AddStopToTable(oConnection, oStop, bNewlyCreating)
                    AddStopParametersToTable(oConnection, oStop, oStop.Name)
                End If
            End If

            oStop.Dispose()
        Next i

        'cleanup
        dtStops.Clear()
        ' dtStops was taken before the insertions above, so it holds none of the newly added stops
        ' and is simply discarded.
        dtStops.Dispose()
        dtStops = Nothing

        dvStops.Dispose()
        dvStops = Nothing
        dvStopParams.Dispose()
        dvStopParams = Nothing

        ' The caller sees True only for the changes flagged above; newly added stops do not set
        ' it, because they are stored disabled on an existing strategy.
        UpdateStops = bParamsChanged
    End Function

    ''' <summary>
    ''' Deleting before inserting replaces any existing row for this stop name, so the primary key
    ''' is never violated. Optimize is always written as 0. Unit and EntryCalcOption are stored as
    ''' the integer values of their enums.
    ''' </summary>
    Private Sub AddStopToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, ByVal bEnable As Boolean)
        Dim sSQL As String

        ' Stop names are embedded in SQL string literals, so they go through SQLFixup every time.
        sSQL = "DELETE FROM [" & msUniqueID & "_Stops] WHERE [Stop]='" & modDBUtils.SQLFixup(oStop.Name) & "'"
        oConnection.ExecuteNonQuery(sSQL)
        sSQL = "INSERT INTO [" & msUniqueID & "_Stops] ([Stop], [Enabled], [Optimize], [Unit], [EntryCalcOption]) " & _
            "VALUES ('" & modDBUtils.SQLFixup(oStop.Name) & "', " & CStr(IIf(bEnable, "1", "0")) & ", 0, " & CInt(oStop.Unit).ToString & ", " & CInt(oStop.EntryCalcOption).ToString & ")"
        oConnection.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Each called method first empties its own table, so repeated calls replace the seeded rows
    ''' rather than duplicating them.
    ''' </summary>
    Private Sub AddRulesToTables(ByVal oConnection As CADOConnection)
        AddEntryRulesToTables(oConnection)
        AddReEntryRulesToTables(oConnection)
    End Sub


    'Adding entry and re-entry rules required by all active entries doesn't make sense. What if
    ' you want a strategy with a multiple entries on successive days? (too many parameters, like 180 or
    ' more) or N entries (reduces efficiency) or no successive day entries (without re-entries).

    'Instead, we add only some easy stuff to get started.
    Private Sub AddEntryRulesToTables(ByVal oConnection As CADOConnection)
        ' Fills the entry table with a starter set of rows. Two TimeBoundary rows take indices 0
        ' and 1. The Highest High Price indicator's parameters follow from index 2, and a Time
        ' Limit row comes last. For an indicator with 2 parameters the rows are 0, 1, 2, 3, then
        ' Time Limit at 4.
        Dim oStop As CIndicatorBase
        Dim i As Integer
        Dim sSQL As String
        Dim sIndicatorID As String

        ' gcolAllIndicators maps an indicator name to the identifier CreateIndicatorObject
        ' accepts.
        sIndicatorID = CStr(gcolAllIndicators.Item("Highest High Price"))
        oStop = CVotingEngineLib.CreateIndicatorObject(sIndicatorID)

        ' DELETE * is the Jet/Access form of deleting all rows; the whole table is rebuilt below.
        sSQL = "DELETE * FROM [" & msUniqueID & "_EntryParameters]"
        oConnection.ExecuteNonQuery(sSQL)

        'Add TimeBoundaries.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] " & _
                "([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & 0 & ", '" & modDBUtils.SQLFixup("Minutes After Open") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(90) & ", " & _
                modDBUtils.NumericToUS(10) & ", " & _
                modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)
        ' Both TimeBoundary rows share the range 0 to 90, step 10, default 0, and are not
        ' optimized. Concatenating the Boolean False writes the word False into the SQL text.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] " & _
                "([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & 1 & ", '" & modDBUtils.SQLFixup("Minutes Before Close") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(90) & ", " & _
                modDBUtils.NumericToUS(10) & ", " & _
                modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        'Add Indicator-specific parameters
        For i = 0 To oStop.NumParameters - 1
            ' Indicator parameters are shifted by 2 so they follow the two TimeBoundary indices.
            sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] " & _
                    "([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                    "VALUES ('" & modDBUtils.SQLFixup(oStop.Name) & "', " & _
                    (i + 2) & ", '" & _
                    modDBUtils.SQLFixup(oStop.ParameterName(i)) & "', " & _
                    oStop.ParameterOptimized(i) & ", " & _
                    modDBUtils.NumericToUS(oStop.ParameterMinValue(i)) & ", " & _
                    modDBUtils.NumericToUS(oStop.ParameterMaxValue(i)) & ", " & _
                    modDBUtils.NumericToUS(oStop.ParameterIncrementValue(i)) & ", " & _
                    modDBUtils.NumericToUS(oStop.ParameterFixedValue(i)) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next i
        ' After the For loop completes, i equals NumParameters, so i + 2 puts Time Limit right
        ' after the last indicator parameter. Its range is 0 to 5, step 1, default 5.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] " & _
                "([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup(oStop.Name) & "', " & _
                (i + 2) & ", '" & _
                modDBUtils.SQLFixup("Time Limit") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(5) & ", " & _
                modDBUtils.NumericToUS(1) & ", " & _
                modDBUtils.NumericToUS(5) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        ' The indicator object is needed only for its parameter metadata.
        oStop.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces the re-entry table with three ReEntry rows. N-Times has index 0, range 0 to 3, step
    ''' 1, default 1. Max Loss has index 1, range 1 to 5, step 1, default 1. Time Limit has index 2,
    ''' range 0 to 5, step 1, default 0. None of them is optimized.
    ''' </summary>
    Private Sub AddReEntryRulesToTables(ByVal oConnection As CADOConnection)
        Dim sSQL As String

        sSQL = "DELETE * FROM [" & msUniqueID & "_ReEntryParameters]"
        oConnection.ExecuteNonQuery(sSQL)

        ' increase default n-times to 3
        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] " & _
                "([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup("ReEntry") & "', " & 0 & ", '" & modDBUtils.SQLFixup("N-Times") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(3) & ", " & _
                modDBUtils.NumericToUS(1) & ", " & _
                modDBUtils.NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sSQL)


        ' add max loss
        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] " & _
                "([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup("ReEntry") & "', " & 1 & ", '" & modDBUtils.SQLFixup("Max Loss") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(1) & ", " & _
                modDBUtils.NumericToUS(5) & ", " & _
                modDBUtils.NumericToUS(1) & ", " & _
                modDBUtils.NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        ' move timelimit to 2
        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] " & _
                "([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup("ReEntry") & "', " & 2 & ", '" & modDBUtils.SQLFixup("Time Limit") & "', " & _
                False & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(5) & ", " & _
                modDBUtils.NumericToUS(1) & ", " & _
                modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Deletes all rows stored under sName and inserts one row per parameter with indices 0 to
    ''' NumParameters-1. Afterwards the row count equals NumParameters, which is the count
    ''' UpdateStops compares against. A stop with no parameters simply loses its rows.
    ''' </summary>
    Private Sub AddStopParametersToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, sName As String)
        Dim sSQL As String
        Dim nParam As Integer

        sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Stop]='" & modDBUtils.SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        ' The name, optimize flag, range, increment and default for each row come from the stop
        ' object's own parameter metadata.
        For nParam = 0 To oStop.NumParameters - 1
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] " & _
                "([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & modDBUtils.SQLFixup(sName) & "', " & _
                nParam & ", '" & _
                modDBUtils.SQLFixup(oStop.ParameterName(nParam)) & "', " & _
                oStop.ParameterOptimized(nParam) & ", " & _
                modDBUtils.NumericToUS(oStop.ParameterMinValue(nParam)) & ", " & _
                modDBUtils.NumericToUS(oStop.ParameterMaxValue(nParam)) & ", " & _
                modDBUtils.NumericToUS(oStop.ParameterIncrementValue(nParam)) & ", " & _
                modDBUtils.NumericToUS(oStop.ParameterFixedValue(nParam)) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next nParam
    End Sub

    ''' <summary>
    ''' Disposes any previously loaded tables, then reloads all four tables. Stops are ordered by
    ''' Enabled, then name, so disabled stops come first. Parameters are sorted by stop, then index,
    ''' because InitStopParameters reads child rows by position as parameter index. Entry parameters
    ''' are ordered by index only. The relation named Parameters is what InitStop uses through
    ''' GetChildRows.
    ''' </summary>
    Private Sub LoadStops(ByVal oConnection As CADOConnection)
        'Load stops from the database.

        'Get rid of the existing tables
        If mdtStops IsNot Nothing Then mdtStops.Dispose()
        ' The DataSet is disposed along with the tables it relates, because ConnectTables builds a
        ' new one on every load.
        If mdtParameters IsNot Nothing Then mdtParameters.Dispose()
        If mdsData IsNot Nothing Then mdsData.Dispose()
        If mdtEntryParameters IsNot Nothing Then mdtEntryParameters.Dispose()
        If mdtReEntryParameters IsNot Nothing Then mdtReEntryParameters.Dispose()

        'Load the stops
        mdtStops = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Enabled ASC, Stop ASC", msUniqueID & "_Stops")

        'Load the parameters
        mdtParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Stop ASC, Parameter ASC", msUniqueID & "_Parameters")

        'Connect stops to their parameters
        mdsData = CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        'Load the entry parameters
        mdtEntryParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Parameter ASC", msUniqueID & "_EntryParameters")
        'Load the re-entry parameters
        mdtReEntryParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY ReEntryRule ASC, Parameter ASC", msUniqueID & "_ReEntryParameters")
    End Sub

#End Region 'Database Methods


    ''' <summary>
    ''' Disposes the stop objects from any earlier call, then rebuilds mcolStops keyed by stop name.
    ''' Unless exits run as a market reversal, it creates one object per enabled stop row known to
    ''' gcolAllStops. In market-reversal mode it creates only a Next Pivot Point stop with fixed
    ''' settings, regardless of the stored rows.
    ''' </summary>
    Private Sub InitStops()
        'Load the stops.
        Dim oStopInfo As TypeStopInfo         'Current stop info
        Dim oStop As CStopBase               'Stop object.
        Dim sStop As String
        Dim sStopProgID As String
        Dim i As Integer

        ' Each TypeStopInfo owns its stop object, which must be disposed before the list is
        ' replaced.
        If mcolStops IsNot Nothing Then
            For Each oStopInfo In mcolStops.Values
                oStopInfo.oStop.Dispose()
            Next oStopInfo
        End If
        ' Starts True and is cleared only when a Next Pivot Point stop is created, in either
        ' branch.
        mbMechanicalExits = True
        If mtExitExecution.mnExecution <> enumExitExecution.enuMarketReversal Then
            ' The argument is only the initial capacity; the list holds only the enabled stops
            ' added below.
            mcolStops = New SortedList(mdtStops.Rows.Count + 2)

            'Create stop objects.
            For i = 0 To mdtStops.Rows.Count - 1
                ' Disabled rows are skipped entirely, so mcolStops never holds a disabled stop in
                ' this branch.
                If CBool(mdtStops.Rows(i).Item("Enabled")) Then
                    sStop = CStr(mdtStops.Rows(i).Item("Stop"))
                    ' A stored stop whose name is missing from gcolAllStops is skipped without any
                    ' message.
                    If gcolAllStops.Contains(sStop) Then
                        sStopProgID = CStr(gcolAllStops.Item(sStop))
                        InitStop(mdtStops.Rows(i), sStopProgID, oStop, oStopInfo)
                        ' SortedList.Add throws ArgumentException if two stop objects report the
                        ' same Name.
                        mcolStops.Add(oStop.Name, oStopInfo)
                        If TypeOf oStop Is CStops_NextPivotPoint Then mbMechanicalExits = False
                    Else
                    End If
                End If
            Next i

            'Identify reversing signals stop.
            oStopInfo = CType(mcolStops.Item("Reversing Signals"), TypeStopInfo)
            ' Only enabled stops are in the list, so this is True whenever the Reversing Signals
            ' row is enabled and its name is known to gcolAllStops.
            mbReversingSignals = oStopInfo.bEnabled
        Else    'enuMarketReversal
            ' At most one stop is added in this branch.
            mcolStops = New SortedList(2)

            'Create the next pivot point stop.
            sStop = "Next Pivot Point"
            ' If Next Pivot Point is not registered, mcolStops stays empty, mbMechanicalExits
            ' stays True and reversing signals are still turned on below.
            If gcolAllStops.Contains(sStop) Then
                sStopProgID = CStr(gcolAllStops.Item(sStop))
                oStop = CVotingEngineLib.CreateStopObject(sStopProgID)
                oStop.Unit = enuPriceUnit.Price
                oStop.EntryCalcOption = enuEntryCalcOptions.enuEntry
                oStop.UseClosePrice = True  'Always use close prices for pivot points.
                oStopInfo = New TypeStopInfo(oStop)
                oStopInfo.bEnabled = True
                oStopInfo.bOptimize = False
                mcolStops.Add(oStop.Name, oStopInfo)
                mbMechanicalExits = False
            Else
            End If
            ' In market-reversal mode reversing signals are always on, whatever the stored
            ' Reversing Signals row says.
            mbReversingSignals = True
        End If
    End Sub

    ''' <summary>
    ''' Returns both the new stop object and its TypeStopInfo through ByRef. Unit, EntryCalcOption
    ''' and ClosePrices are read from the stop row and applied to the object before it is wrapped.
    ''' </summary>
    Private Sub InitStop(ByVal drStop As DataRow, ByVal sProgID As String, ByRef oStop As CStopBase, ByRef oStopInfo As TypeStopInfo)
        'Initialize the stop.
        'changed signature to return info object
        oStop = CVotingEngineLib.CreateStopObject(sProgID)
        oStop.Unit = CType(drStop.Item("Unit"), enuPriceUnit)
        oStop.EntryCalcOption = CType(drStop("EntryCalcOption"), enuEntryCalcOptions)
        oStop.UseClosePrice = CBool(drStop("ClosePrices"))

        oStopInfo = New TypeStopInfo(oStop)
        oStopInfo.bEnabled = CBool(drStop("Enabled"))
        oStopInfo.bOptimize = CBool(drStop("Optimize"))
        ' The relation name must match the one given to ConnectTables in LoadStops; otherwise no
        ' child rows can be found.
        InitStopParameters(oStopInfo, drStop.GetChildRows("Parameters"))
    End Sub

    ''' <summary>
    ''' Sizes every array to the stop's NumParameters and fills them from the child rows by
    ''' position. With 0 parameters the arrays are empty and the loop does not run. If there are
    ''' fewer rows than parameters, oRows(nParam) throws IndexOutOfRangeException. afOptParam is
    ''' sized here but not filled.
    ''' </summary>
    Private Sub InitStopParameters(ByRef oStopInfo As TypeStopInfo, ByVal oRows() As DataRow)
        'Initialize the stop parameters.
        Dim nParam As Int32
        Dim nCount As Int32

        nCount = oStopInfo.oStop.NumParameters
        ReDim oStopInfo.abOptimize(nCount - 1)
        ReDim oStopInfo.afDefParam(nCount - 1)
        ReDim oStopInfo.afOptParam(nCount - 1)
        ReDim oStopInfo.afMinParam(nCount - 1)
        ReDim oStopInfo.afMaxParam(nCount - 1)
        ReDim oStopInfo.afIncParam(nCount - 1)
        For nParam = 0 To nCount - 1
            ' Row position nParam is taken as parameter index nParam.
            oStopInfo.abOptimize(nParam) = CBool(oRows(nParam).Item("Optimize"))
            oStopInfo.afDefParam(nParam) = CSng(oRows(nParam).Item("DefaultValue"))
            oStopInfo.afMinParam(nParam) = CSng(oRows(nParam).Item("MinValue"))
            oStopInfo.afMaxParam(nParam) = CSng(oRows(nParam).Item("MaxValue"))
            oStopInfo.afIncParam(nParam) = CSng(oRows(nParam).Item("Increment"))
        Next nParam
    End Sub

End Class
