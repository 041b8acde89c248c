' Lets the user pick a voting system, or one of its measurements written as key.measurement, edit
' its parameters in a grid, and set a tolerance and a symbol. A caller first calls one of the
' Initialize overloads, which build the parameter table and fill the system list, then shows the
' form and, after OK, calls GetValues. Changing the list selection rebuilds the grid from a fresh
' system object's defaults, and the grid checks each edit. GetValues turns the grid into one or
' more system objects, expanding low:high:step entries into every combination when ranges are
' allowed.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports PrilaVikStoreAPI
Imports CallaRo

Friend Class frmAISystemSelection
    Inherits CallaRo.frmBase

#Region "Local declarations"

    ''' <summary>
    ''' Backs the grid; its rows are in the selected system's parameter order, which GetValues
    ''' relies on when it reads rows by index.
    ''' </summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Holds the symbol between the symbol dialog and GetValues; GetValues hands back Nothing as an
    ''' empty string.
    ''' </summary>
    Private msSymbol As String

    ''' <summary>
    ''' When True, a Value cell may hold low:high:step instead of a single number.
    ''' </summary>
    Private mbAllowRange As Boolean

#End Region

    ' Translates values on the Form.
    Protected Overrides Sub TranslateForm()

        ' Each caption and tooltip goes through TL, so the shown text follows the current
        ' translation.
        lblSystem.Text = TL("System:")
        lblTolerance.Text = TL("Tolerance:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbSystems, TL("Select a system."))
        ToolTip1.SetToolTip(txtTolerance, TL("Set a tolerance for the system."))
        ToolTip1.SetToolTip(tdbParameters, TL("Edit system parameters."))

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Only a valid tolerance closes the form with OK; otherwise the message is shown and the
        ' form stays open.
        If ValidateInput() = True Then

            ' OK
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Closes without setting DialogResult to OK, so a caller that checks for OK treats this as
    ''' cancelled.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' close the form 
        Me.Close()

    End Sub

    Private Sub cmbSystems_SelectedValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbSystems.SelectedValueChanged

        ' Also fires when InitializeSystems selects the first entry, so the grid is filled before
        ' the user acts.
        DisplayParameters((cmbSystems.Text))

    End Sub

    Private Sub tdbParameters_BeforeColUpdate(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Dim sColumnName As String

        sColumnName = eventArgs.Column.DataColumn.DataField

        Dim lID As Integer
        Dim sText As String
        Dim sParts() As String
        Dim bIsError As Boolean

        sText = tdbParameters.Columns(eventArgs.ColIndex).Text

        ' With ranges allowed, a colon after the first character marks a range that must have
        ' exactly three numeric parts, e.g. "1:2:0.5". A leading colon as in ":1:2" falls to the
        ' single-number check and fails.
        If mbAllowRange = True Then
            ' Check if we have a range:
            If sText.IndexOf(":"c) > 0 Then
                sParts = sText.Split(":"c)
                If sParts.Length <> 3 Then
                    bIsError = True
                End If
                If Not bIsError Then
                    For lID = 0 To sParts.Length - 1
                        If Not IsNumeric(sParts(lID).Trim()) Then
                            bIsError = True
                            Exit For
                        End If
                    Next
                End If
            Else
                bIsError = Not IsNumeric(sText.Trim())
            End If
        Else
            ' Without ranges the text must pass the grid helper's check as a Single value.
            bIsError = Not PelviLix.CGrid.ValidateGridData(eventArgs, GetType(Single), sText)
        End If

        ' Reset old value if we have invalid data:
        If bIsError = True Then
            ' The edit is not cancelled; the cell text is put back to its old value, so the bad
            ' entry is dropped.
            tdbParameters.Columns(eventArgs.ColIndex).Text = CStr(eventArgs.OldValue)
        End If

    End Sub

    Private Sub cmdSymbol_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSymbol.Click

        Dim ofrmSymbolInput As CALMEVIA.frmSymbolsInput

        ' Opens the symbol dialog preset with the current symbol; the new symbol is kept only when
        ' the dialog returns OK.
        ofrmSymbolInput = New CALMEVIA.frmSymbolsInput(msSymbol)

        If ofrmSymbolInput.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            msSymbol = ofrmSymbolInput.Symbol
        End If
        ofrmSymbolInput.Close()
        ofrmSymbolInput.Dispose()

    End Sub

    ' Initialization for a new system parameter.
    Public Sub Initialize(ByVal bAllowRange As Boolean)

        ' The table must exist before InitializeSystems runs, because selecting the first system
        ' runs DisplayParameters, which binds and fills it.
        InitializeDataTable()
        InitializeSystems()

        mbAllowRange = bAllowRange

    End Sub

    ' Initialization for an existing system parameter.
    Public Sub Initialize(ByVal sSystem As String, ByVal oSystem As CallaRo.CSystemBase, ByVal nTolerance As Integer,
                          ByVal sSymbol As String, ByVal bAllowRange As Boolean)
        Dim i As Integer
        Dim fr As DataRowView
        Dim fo As DataView

        InitializeDataTable()
        InitializeSystems()

        ' Setting the text may select the system and load its defaults; the table is then cleared
        ' and refilled with the given system's values.
        cmbSystems.Text = sSystem

        mdtParameters.Clear()

        fo = New DataView(mdtParameters)
        tdbParameters.SetDataBinding(fo, "", True)

        ' Update data grid:
        For i = 0 To oSystem.NumParameters - 1
            ' Rows are added in parameter index order, matching the index-based reads in
            ' GetValues.
            fr = fo.AddNew
            fr.Item("Parameter") = oSystem.ParameterName(i)
            fr.Item("Value") = oSystem.ParameterValue(i)
            fr.EndEdit()
        Next

        txtTolerance.Text = CStr(nTolerance)
        msSymbol = sSymbol

        mbAllowRange = bAllowRange

    End Sub

    Private Sub InitializeSystems()
        Dim i As Integer, ii As Integer
        Dim oItem As CallaRo.CSystemBase
        Dim sProgID, sKey As String

        cmbSystems.Items.Clear()

        ' Each system adds its own key plus one key.measurement entry per measurement, so a system
        ' with two measurements adds three items.
        For i = 0 To gcolAllSystems.Count - 1

            sKey = CStr(gcolAllSystems.GetKey(i))
            sProgID = CStr(gcolAllSystems.Item((sKey)))

            ' The object is created only to read its measurement names.
            oItem = CVotingEngineLib.CreateSystemObject(sProgID)
            cmbSystems.Items.Add(sKey)

            For ii = 0 To oItem.NumMeasurements - 1
                cmbSystems.Items.Add(sKey & "." & oItem.MeasurementName(ii))
            Next ii

        Next i

        If cmbSystems.Items.Count > 0 Then
            cmbSystems.SelectedIndex = 0
        End If

    End Sub

    ' Define the table structure, consisting of a parameter and value.
    Private Sub InitializeDataTable()
        Dim ID() As DataColumn = New DataColumn(0) {}

        ' Locks the Parameter column so that only Value can be edited.
        tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True

        mdtParameters = New System.Data.DataTable("Parameters")
        mdtParameters.Columns.Add("Parameter", System.Type.GetType("System.String"))
        mdtParameters.Columns.Add("Value", System.Type.GetType("System.String"))

    End Sub

    Public Sub GetValues(ByRef sSystem As String, ByRef aoSystems As CallaRo.CSystemBase(), ByRef nTolerance As Integer,
                         ByRef sSymbol As String)
        Dim i As Integer
        Dim ID As Integer
        Dim nPos As Integer
        Dim nIndex As Integer
        Dim sValue As String
        Dim sValues() As String
        Dim afLow() As Single
        Dim afHigh() As Single
        Dim afInc() As Single
        Dim afCurrent() As Single
        Dim abRange() As Boolean
        Dim bIsRange As Boolean
        Dim fValue As Single
        Dim oTempSystem As CallaRo.CSystemBase
        Dim oSystem As CallaRo.CSystemBase
        Dim aoTempSystems() As CallaRo.CSystemBase
        Dim fvData As New DataView(mdtParameters)

        sSystem = cmbSystems.Text
        ' Blank tolerance text, which ValidateInput lets through, counts as 0.
        If Len(Trim(txtTolerance.Text)) > 0 Then nTolerance = CInt(txtTolerance.Text) Else nTolerance = 0

        If msSymbol Is Nothing Then
            sSymbol = ""
        Else
            sSymbol = msSymbol
        End If

        ' A fresh object is created for the chosen name; row i of the table is taken as its
        ' parameter i.
        oSystem = CVotingEngineLib.CreateSystemObject(GetProgID(sSystem))

        ReDim afLow(oSystem.NumParameters - 1)
        ReDim afHigh(oSystem.NumParameters - 1)
        ReDim afInc(oSystem.NumParameters - 1)
        ReDim afCurrent(oSystem.NumParameters - 1)
        ReDim abRange(oSystem.NumParameters - 1)

        For i = 0 To oSystem.NumParameters - 1
            sValue = mdtParameters.Rows(i).Item("Value").ToString

            ' A value like "1:3:1" becomes a range that starts at its low end; a colon value with
            ' fewer than three parts is read as a plain number.
            If mbAllowRange = True AndAlso sValue.IndexOf(":"c) > 0 Then
                sValues = sValue.Split(":"c)
                If sValues.Length > 2 Then
                    bIsRange = True
                    abRange(i) = True
                    afLow(i) = CSng(sValues(0))
                    afHigh(i) = CSng(sValues(1))
                    afInc(i) = CSng(sValues(2))
                    afCurrent(i) = afLow(i)
                Else
                    abRange(i) = False
                    afCurrent(i) = CSng(sValue)
                End If
            Else
                abRange(i) = False
                afCurrent(i) = CSng(mdtParameters.Rows(i).Item("Value"))
            End If

            ' Range parameters start at their low value, so oSystem is the first combination.
            oSystem.ParameterValue(i) = afCurrent(i)
        Next i

        ' Each outer pass expands the first still-open range: every system built so far is copied
        ' once per step value, so ranges multiply. Example: "1:2:0.5" on one parameter and "0:1:1"
        ' on another give 3 systems, then 3 × 2 = 6.
        If bIsRange = True Then

            ReDim aoSystems(0)
            aoSystems(0) = oSystem

            Do
                For ID = 0 To oSystem.NumParameters - 1
                    ' aoTempSystems is rebuilt from index 0 on each pass, holding the copies made
                    ' for this range only.
                    nIndex = 0
                    If abRange(ID) = True Then

                        For nPos = 0 To aoSystems.Length - 1

                            fValue = afCurrent(ID)
                            Do
                                ' Each copy takes the step value for parameter ID and every other
                                ' value from the system it expands.
                                oTempSystem = CVotingEngineLib.CreateSystemObject(GetProgID(sSystem))
                                For i = 0 To aoSystems(nPos).NumParameters - 1
                                    If ID = i Then
                                        oTempSystem.ParameterValue(i) = fValue
                                    Else
                                        oTempSystem.ParameterValue(i) = aoSystems(nPos).ParameterValue(i)
                                    End If
                                Next

                                ' Grows one slot at a time, so its final length equals the number
                                ' of copies made in this pass.
                                ReDim Preserve aoTempSystems(nIndex)
                                aoTempSystems(nIndex) = oTempSystem

                                nIndex = nIndex + 1

                                ' Just to prevent the user from going crazy
                                If nIndex > 100 Then
                                    ' Once a pass reaches 101 systems, the ones built so far are
                                    ' returned and any remaining ranges stay unexpanded.
                                    aoSystems = aoTempSystems
                                    Exit Sub
                                End If

                                ' Adding in Decimal keeps steps like 0.1 from piling up Single
                                ' rounding before the test against the high value. Do...Loop While
                                ' runs the body once, so a range whose low exceeds its high still
                                ' yields its low value.
                                fValue = CSng(CDec(fValue) + CDec(afInc(ID)))
                            Loop While fValue <= afHigh(ID)

                        Next nPos

                        ' Exit the for loop when we've found a range value.
                        abRange(ID) = False
                        ' Marks this range as done and stops the scan, so each outer pass expands
                        ' exactly one range.
                        Exit For

                    End If
                Next ID

                ' Reset the flag, then check
                ' if there are any more ranges that need to be set.
                bIsRange = False

                ' Check for open ranges:
                For ID = 0 To oSystem.NumParameters - 1
                    ' The outer loop repeats while any range is still open.
                    bIsRange = bIsRange OrElse abRange(ID)
                Next ID

                ' Always set aoSystems to the lastly created data.
                aoSystems = aoTempSystems
            Loop While bIsRange = True
        Else
            ' Normal operation, resize to a single element and set it.
            ReDim Preserve aoSystems(0)
            ' Without ranges the caller gets a single system holding the grid values.
            aoSystems(0) = oSystem

        End If

    End Sub

    Private Function ValidateInput() As Boolean

        If Len(Trim(txtTolerance.Text)) > 0 Then
            ' A blank tolerance passes; a non-numeric or negative one shows a message and returns
            ' the default False.
            If Not IsNumeric(Trim(txtTolerance.Text)) OrElse CInt(txtTolerance.Text) < 0 Then
                MsgBox(TL("The tolerance value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        Return True

    End Function

    Private Sub DisplayParameters(ByVal sName As String)
        Dim sProgID As String
        Dim oSystem As CallaRo.CSystemBase
        Dim fi As Integer
        Dim fr As DataRowView
        Dim fo As DataView = New DataView(mdtParameters)

        ' An empty name leaves the current grid as it is.
        If Len(sName) = 0 Then
            Exit Sub
        End If

        ' Rebinds to a new view of the same table before it is cleared and refilled.
        tdbParameters.SetDataBinding(fo, "", True)

        sProgID = GetProgID(sName)
        oSystem = CVotingEngineLib.CreateSystemObject(sProgID)

        ' Forget all old parameters
        mdtParameters.Clear()

        ' Fill grid with new values
        For fi = 0 To oSystem.NumParameters - 1
            fr = fo.AddNew
            fr.Item("Parameter") = oSystem.ParameterName(fi)
            fr.Item("Value") = oSystem.ParameterValue(fi)
            fr.EndEdit()
        Next fi

    End Sub

    Private Function GetProgID(ByVal sName As String) As String
        Dim fi As Integer
        Dim sProgID As String = Nothing

        ' Simple cases
        If gcolAllSystems.Contains(sName) Then
            ' A plain system key maps straight to its prog ID.
            Return CStr(gcolAllSystems.Item(sName))
        Else
            ' We assume that it is an item-item connection. That is, item.itemname
            For fi = 0 To gcolAllSystems.Count - 1
                Dim sSystem As String = CStr(gcolAllSystems.GetKey(fi))
                Dim sMeasurement As String = sName
                Dim sItem As String = Nothing

                ' For names like key.measurement, IsMeasurement is asked for each system key; on a
                ' match the collection is indexed by the value in sProgID after the call.
                If IsMeasurement(sSystem, sMeasurement, sProgID, sItem) Then
                    Return CStr(gcolAllSystems.Item(sProgID))
                End If
            Next fi

            ' A name that matches nothing gives Nothing, which callers pass on to
            ' CreateSystemObject.
            Return Nothing
        End If

    End Function

End Class
