Option Strict On

Imports CallaRo
Imports CallaRo.modOTError
Imports PelviLix.LogTimer
Imports PelviLix.modUtilityMain
Imports PelviLix.modDBUtils
Imports VeltaDor
Imports PrilaVik.modPrilaVikStorage
Imports NSEditor
Imports dao
Imports System.Management

Partial Public Class CClientDatabase
    Implements IDisposable

    'The delegate classes for the progress and isCancelled methods in the message thread


    '////////////////////////////////////////////////////////////////////////////////
    '// Package level functions
    '// Currently used to access GetData functions while
    '// these FCs are refitted to read data directly from the DB.
    '////////////////////////////////////////////////////////////////////////////////

    Public Sub GetSymbolListFullSQL(ByVal sSQL As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Int32)
        nNumSymbols = 0
        ReDim atSymbols(-1)

        Dim oRS As System.Data.OleDb.OleDbDataReader = Me.moDB.GetDataReader(sSQL)
        Try
            Dim nSymbolCol As Int32 = oRS.GetOrdinal("Symbol")
            Dim nTypeCol As Int32 = oRS.GetOrdinal("Type")
            Dim nExchangeCol As Int32 = oRS.GetOrdinal("Exchange")
            Dim nCountryCol As Int32 = oRS.GetOrdinal("Country")
            Dim nNameCol As Int32 = oRS.GetOrdinal("Name")
            Dim nSectorCol As Int32
            Dim nGroupCol As Int32
            Dim nSubGroupCol As Int32
            Dim nClassCol As Int32

            If (mnType = enuSymbolType.Security) Then
                nClassCol = oRS.GetOrdinal("Classification")
                oRS.GetOrdinal("OmniDataClass")
                If (goGlobals.ZacksGroupData) Then
                    nSectorCol = oRS.GetOrdinal("ZGSector")
                    nGroupCol = oRS.GetOrdinal("ZGGroup")
                    nSubGroupCol = oRS.GetOrdinal("ZGSubGroup")
                Else
                    nSectorCol = oRS.GetOrdinal("MGSECT")
                    nGroupCol = oRS.GetOrdinal("MG_IG2")
                    nSubGroupCol = oRS.GetOrdinal("MG_IG3")
                End If
            End If

            Dim nMGValue As Object
            Const nBumpAmount As Int32 = 1024
            Do While oRS.Read()
                If (nNumSymbols >= atSymbols.Length) Then
                    ReDim Preserve atSymbols(nNumSymbols + nBumpAmount)
                End If
                atSymbols(nNumSymbols).sSymbol = oRS.GetString(nSymbolCol)
                atSymbols(nNumSymbols).sCountry = oRS.GetString(nCountryCol)
                atSymbols(nNumSymbols).nType = CType(oRS.GetInt16(nTypeCol), enuSymbolType)
                atSymbols(nNumSymbols).sExchange = oRS.GetString(nExchangeCol)
                atSymbols(nNumSymbols).sName = oRS.GetString(nNameCol)
                atSymbols(nNumSymbols).sSector = ""
                atSymbols(nNumSymbols).sGroup = ""
                atSymbols(nNumSymbols).sSubGroup = ""
                atSymbols(nNumSymbols).nClass = enuSymbolClass.Undefined

                If (mnType = enuSymbolType.Security) Then
                    atSymbols(nNumSymbols).nClass = enuSymbolClass.SectorFund
                    If (Not oRS.IsDBNull(nClassCol)) Then
                        atSymbols(nNumSymbols).nClass = TypeSymbol.SymbolClassEnum(oRS.GetString(nClassCol))
                    End If

                    If (goGlobals.ZacksGroupData) Then
                        'sector
                        nMGValue = oRS.GetValue(nSectorCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sSector = "ZG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If

                        'group
                        nMGValue = oRS.GetValue(nGroupCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sGroup = "ZG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If

                        'subgroup
                        nMGValue = oRS.GetValue(nSubGroupCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sSubGroup = "ZG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If
                    Else
                        'sector
                        nMGValue = oRS.GetValue(nSectorCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sSector = "MG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If

                        'group
                        nMGValue = oRS.GetValue(nGroupCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sGroup = "MG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If

                        'subgroup
                        nMGValue = oRS.GetValue(nSubGroupCol)
                        If (Not IsDBNull(nMGValue)) Then
                            If (CType(nMGValue, Int32) > 0) Then
                                atSymbols(nNumSymbols).sSubGroup = "MG" & CType(nMGValue, Int32).ToString()
                            End If
                        End If
                    End If
                End If

                nNumSymbols += 1
            Loop

            If (atSymbols.Length <> nNumSymbols) Then
                ReDim Preserve atSymbols(nNumSymbols - 1)
            End If
        Finally
            oRS.Close()
        End Try
    End Sub

    Public Sub GetHistoryInfoSQL(ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Int32)
        Const nBumpAmount As Int32 = 1024

        nNumSymbols = 0
        ReDim atSymbols(-1)

        Dim sSQL As String = "SELECT Symbol, Country, Type, Exchange, StartDate, EndDate"
        sSQL &= " FROM [Symbols]"

        If (sFilter.Length <> 0) Then
            sSQL &= " WHERE (" & sFilter & ")"
            If (bActiveOnly) Then
                sSQL &= " AND (Status='A')"
            End If
        ElseIf (bActiveOnly) Then
            sSQL &= " WHERE (Status='A')"
        End If

        Dim oRS As System.Data.OleDb.OleDbDataReader = Me.moDB.GetDataReader(sSQL)
        Try
            Dim nSymbolCol As Int32 = oRS.GetOrdinal("Symbol")
            Dim nTypeCol As Int32 = oRS.GetOrdinal("Type")
            Dim nExchangeCol As Int32 = oRS.GetOrdinal("Exchange")
            Dim nCountryCol As Int32 = oRS.GetOrdinal("Country")
            Dim nStartDateCol As Int32 = oRS.GetOrdinal("StartDate")
            Dim nEndDateCol As Int32 = oRS.GetOrdinal("EndDate")

            Do While oRS.Read()
                If (nNumSymbols >= atSymbols.Length) Then
                    ReDim Preserve atSymbols(nNumSymbols + nBumpAmount)
                End If
                atSymbols(nNumSymbols).tSymbol.sSymbol = oRS.GetString(nSymbolCol)
                atSymbols(nNumSymbols).tSymbol.sCountry = oRS.GetString(nCountryCol)
                atSymbols(nNumSymbols).tSymbol.nType = CType(oRS.GetInt16(nTypeCol), enuSymbolType)
                atSymbols(nNumSymbols).tSymbol.sExchange = oRS.GetString(nExchangeCol)
                atSymbols(nNumSymbols).dStartDate = DateScreenForNull(oRS, nStartDateCol, DateTime.MinValue)
                atSymbols(nNumSymbols).dEndDate = DateScreenForNull(oRS, nEndDateCol, DateTime.MinValue)

                nNumSymbols += 1
            Loop

            If (atSymbols.Length <> nNumSymbols) Then
                ReDim Preserve atSymbols(nNumSymbols - 1)
            End If
        Finally
            oRS.Close()
        End Try
    End Sub

    Public Sub GetNumberOfSymbols(ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef nNumSymbols As Int32)
        nNumSymbols = 0

        Dim sSQL As String = "SELECT count(*) FROM [Symbols]"
        If (sFilter.Length <> 0) Then
            sSQL &= " WHERE (" & sFilter & ")"
            If (bActiveOnly) Then
                sSQL &= " AND (Status='A')"
            End If
        ElseIf (bActiveOnly) Then
            sSQL &= " WHERE (Status='A')"
        End If

        Dim oRS As System.Data.OleDb.OleDbDataReader = Me.moDB.GetDataReader(sSQL)
        Try
            If (oRS.Read()) Then nNumSymbols = oRS.GetInt32(0)
        Finally
            oRS.Close()
        End Try
    End Sub

    Public Sub GetSymbolListDAO(ByVal sFilter As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Int32)
        Const nBumpAmount As Int32 = 2048

        nNumSymbols = 0
        ReDim atSymbols(-1)

        Dim sSQL As String
        If (mnType = enuSymbolType.Security) Then
            If (goGlobals.ZacksGroupData) Then
                sSQL = "SELECT Symbol, Country, Type, Exchange, ZGSector, ZGGroup, ZGSubgroup"
            Else
                sSQL = "SELECT Symbol, Country, Type, Exchange, MGSECT, MG_IG2, MG_IG3"
            End If
        Else
            sSQL = "SELECT Symbol, Country, Type, Exchange"
        End If
        sSQL &= " FROM [Symbols] WHERE (" & sFilter & ") AND (Status='A')"

        Dim oRS As Recordset = moDBDAO.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
        Try
            ReDim atSymbols(oRS.RecordCount - 1)
            Do While (oRS.EOF = False)
                If (nNumSymbols >= atSymbols.Length) Then
                    ReDim Preserve atSymbols(nNumSymbols + nBumpAmount)
                End If
                atSymbols(nNumSymbols).sSymbol = CStr(oRS.Fields("Symbol").Value)
                atSymbols(nNumSymbols).sCountry = CStr(oRS.Fields("Country").Value)
                atSymbols(nNumSymbols).nType = CType(oRS.Fields("Type").Value, enuSymbolType)
                atSymbols(nNumSymbols).sExchange = CStr(ScreenForNull(oRS.Fields("Exchange").Value, ""))
                atSymbols(nNumSymbols).sName = ""

                If (mnType = enuSymbolType.Security) Then
                    If (goGlobals.ZacksGroupData) Then
                        'get the sector/group/subgroup ids
                        'sector
                        atSymbols(nNumSymbols).sSector = CStr(ScreenForNull(oRS.Fields("ZGSector").Value, ""))
                        If (atSymbols(nNumSymbols).sSector.Length > 0) Then
                            atSymbols(nNumSymbols).sSector = "ZG" & atSymbols(nNumSymbols).sSector
                        End If

                        'group
                        atSymbols(nNumSymbols).sGroup = CStr(ScreenForNull(oRS.Fields("ZGGroup").Value, ""))
                        If (atSymbols(nNumSymbols).sGroup.Length > 0) Then
                            atSymbols(nNumSymbols).sGroup = "ZG" & atSymbols(nNumSymbols).sGroup
                        End If

                        'subgroup
                        atSymbols(nNumSymbols).sSubGroup = CStr(ScreenForNull(oRS.Fields("ZGSubgroup").Value, ""))
                        If (atSymbols(nNumSymbols).sSubGroup.Length > 0) Then
                            atSymbols(nNumSymbols).sSubGroup = "ZG" & atSymbols(nNumSymbols).sSubGroup
                        End If
                    Else
                        'get the sector/group/subgroup ids
                        'sector
                        atSymbols(nNumSymbols).sSector = CStr(ScreenForNull(oRS.Fields("MGSECT").Value, ""))
                        If (atSymbols(nNumSymbols).sSector.Length > 0) Then
                            atSymbols(nNumSymbols).sSector = "MG" & atSymbols(nNumSymbols).sSector
                        End If

                        'group
                        atSymbols(nNumSymbols).sGroup = CStr(ScreenForNull(oRS.Fields("MG_IG2").Value, ""))
                        If (atSymbols(nNumSymbols).sGroup.Length > 0) Then
                            atSymbols(nNumSymbols).sGroup = "MG" & atSymbols(nNumSymbols).sGroup
                        End If

                        'subgroup
                        atSymbols(nNumSymbols).sSubGroup = CStr(ScreenForNull(oRS.Fields("MG_IG3").Value, ""))
                        If (atSymbols(nNumSymbols).sSubGroup.Length > 0) Then
                            atSymbols(nNumSymbols).sSubGroup = "MG" & atSymbols(nNumSymbols).sSubGroup
                        End If
                    End If
                End If

                nNumSymbols += 1
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try

        If (atSymbols.Length <> nNumSymbols) Then
            ReDim Preserve atSymbols(nNumSymbols - 1)
        End If

    End Sub

#Region "Table Data"

    Public Sub UpdateTableDataDAO(ByVal sInfoFile As String, ByVal sTableName As String, ByVal bResetPrevValues As Boolean, ByRef colFieldsUpdated As System.Collections.Specialized.StringCollection)
        Dim oDBE As New dao.DBEngineClass
        Dim oDB As dao.Database
        Dim oReader As System.IO.StreamReader
        Dim sBuffer As String
        Dim sLines() As String
        Dim sFields() As String
        Dim sFieldNames() As String
        Dim sFieldTypes() As String
        Dim sLine() As String
        Dim sOperation As String
        Dim sSymbol As String
        Dim sFieldVal As String
        Dim bSymbolFound As Boolean
        Dim vFieldVal As Object = Nothing
        Dim nVersionField As Version
        Dim i As Int32
        Dim k As Int32
        Dim nNumCharsInVal As Int32
        Dim oRS As Recordset
        Dim bValidFieldType As Boolean
        Dim sHeaderLine() As String

        oReader = New System.IO.StreamReader(sInfoFile, True)
        sBuffer = oReader.ReadToEnd()
        oReader.Close()
        If (sBuffer Is Nothing) Then
            Throw New ApplicationException("Empty Fundamentals file.")
        Else
            sLines = Split(sBuffer, vbNewLine)
        End If

        sBuffer = sLines(0)
        sFields = sBuffer.Split(CChar("="))
        nVersionField = New Version(sFields(1))
        If (nVersionField.CompareTo(moVersionDBU) > 0) Then
            Throw New ApplicationException("Invalid version. Fundamentals file not processed.")
        End If

        sBuffer = sLines(1)
        If (sBuffer Is Nothing) Then
            Throw New ApplicationException("Header missing. Possible corrupted Fundamentals file.")
        Else
            sFields = sBuffer.Split(macLineSeps)
        End If
        ReDim sFieldNames(sFields.Length - 1)
        ReDim sFieldTypes(sFields.Length - 1)
        For i = 2 To sFields.Length - 1
            'symbol is at location 0
            'operation is at location 1
            'for updating company table
            '[2] is assumed to be name
            sHeaderLine = sFields(i).Split(macFieldSeps)
            sFieldNames(i) = sHeaderLine(0)
            sFieldTypes(i) = sHeaderLine(1)
        Next

        oDB = oDBE.OpenDatabase(Me.msDbPath, False)
        oRS = Nothing

        Try
            If (bResetPrevValues) Then
                ResetFieldValues(oDB, sTableName, sFieldNames, 2, sFieldNames.Length - 2)
            End If
            oRS = oDB.OpenRecordset(sTableName, RecordsetTypeEnum.dbOpenTable)
            oRS.Index = "PrimaryKey"

            For i = 2 To sLines.Length - 1
                If ((Not mdelIsCancelled Is Nothing) AndAlso mdelIsCancelled()) Then Exit Sub
                sBuffer = sLines(i)
                If (i Mod 100 = 0) Then mdelProgress(CInt(i / sLines.Length * 100))
                If (sBuffer.Length <> 0) Then
                    sLine = sBuffer.Split(CType(macLineSeps, Char()))

                    If (sLine.Length < 3) Then
                        Throw New System.ApplicationException(String.Format("Line {0}: Not enough fields provided. Possible corrupted Fundamentals file.", i))
                    End If

                    sOperation = sLine(0).Trim().ToUpper()
                    sSymbol = sLine(1).Trim()
                    oRS.Seek("=", sSymbol)
                    bSymbolFound = (oRS.NoMatch = False)
                    'Perform operation U = update

                    If (sOperation = "U") Then
                        If (bSymbolFound = False) Then
                            'Skip to next record if symbol not found
                            'Log a trace message without throwing exception
                            NSTraceInfo("UpdateFundamentalInfo", "{0}: Update operation with a non-existing symbol. Symbol not updated.", sSymbol)
                        Else
                            oRS.Edit()
                            For k = 2 To Math.Min(sFields.Length, sLine.Length) - 1
                                sFieldVal = String.Empty
                                If (sLine(k).Length > 0) Then
                                    'Logic for setting a field: Against known types
                                    'the expected values.
                                    bValidFieldType = True
                                    Select Case sFieldTypes(k).ToUpper()
                                        Case "S", "M"
                                            If (sLine(k)(0) = ControlChars.Quote) Then
                                                'Remove quotes (for strings only)
                                                'Mimic the Split() function in VB.NET.
                                                'This is necessary because Split() does not handle well enclosing quotes
                                                For nNumCharsInVal = 0 To sLine(k).Length - 1
                                                    If (sLine(k)(nNumCharsInVal) <> ControlChars.Quote) Then
                                                        sFieldVal &= sLine(k)(nNumCharsInVal)
                                                    End If
                                                Next
                                                vFieldVal = sFieldVal
                                            Else
                                                vFieldVal = sLine(k).Trim()
                                            End If
                                        Case "D"
                                            vFieldVal = DateStringToUS(sLine(k).Trim())
                                        Case "B"
                                            If (sLine(k)(0) = "0"c OrElse Char.ToUpper(sLine(k)(0)) = "F"c) Then
                                                vFieldVal = False
                                            Else
                                                vFieldVal = True
                                            End If
                                        Case "F"
                                            vFieldVal = Single.Parse(sLine(k), Globalization.NumberStyles.Any, moUSCulture)
                                        Case "I"
                                            vFieldVal = Int32.Parse(sLine(k), Globalization.NumberStyles.Any, moUSCulture)
                                        Case "N"
                                            vFieldVal = Double.Parse(sLine(k), Globalization.NumberStyles.Any, moUSCulture)
                                        Case Else
                                            Log("Invalid field type specified: " & sFields(k))
                                            bValidFieldType = False
                                    End Select
                                    If (bValidFieldType) Then
                                        oRS.Fields(sFieldNames(k)).Value = vFieldVal
                                        If (colFieldsUpdated.Contains(sFieldNames(k)) = False) Then
                                            colFieldsUpdated.Add(sFieldNames(k))
                                        End If
                                    End If
                                End If
                            Next 'Updating fields
                            oRS.Update(, False)
                        End If   'rs.NoMatch
                    Else    'sOperation
                        'Invalid operation. Possible corrupt Fundamentals file.
                        Throw New System.ApplicationException(String.Format("Invalid operation ({0}). Possible corrupt Fundamentals file.", sOperation))
                    End If   'sOperation
                End If 'sLine.Length
            Next
        Finally
            If (oRS IsNot Nothing) Then oRS.Close()
            oRS = Nothing
            oDB.Close()
            oDB = Nothing
        End Try
    End Sub

#End Region
End Class
