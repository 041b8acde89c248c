' Stores one trade plan template per strategy as a serialized blob in a two-column table named
' after the strategy's unique ID with a _Data suffix, and reads it back. Loading creates the table
' if it is absent, checks its schema, reads the blob, deserializes it through the trade plan
' manager and compiles it. When nothing usable is stored, it falls back to a default template
' named in an INI file. Saving clears the table, serializes the template and inserts one row in a
' transaction. CheckVersion walks a version string kept in the INI through a chain of upgrade
' steps, each of which rewrites the stored row, either by decoding an older blob layout or by
' looking the template up by name.
Option Strict On
Option Explicit On

Imports System.IO
Imports CallaRo
Imports PelviLix.modFileIO
Imports BraveLor
Imports PelviLix.modMath
Imports PelviLix
Imports CALMEVIA.modVBAUtility
Imports System.Data.OleDb

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' Do the necessary preparation for VBA stops, such as Parameter Set Loading and enum and UnitOverride.
    ''' Always call this before opening editor / executing in the trade plan manager.
    ''' </summary>
    ''' <param name="oTradePlan"></param>
    ''' <remarks></remarks>
    Friend Sub PrepareVBAStops(ByVal oTradePlan As ITradePlan)
        If oTradePlan Is Nothing Then Return

        ' Walks every condition of every step. Only market-order and stop-order conditions whose
        ' stop is a compiled CVBAStop get the saved settings from StopInfo pushed onto the live
        ' stop object.
        For Each oStep As ITradeStep In oTradePlan.Steps
            For Each oCondition As ITradeCondition In oStep.Conditions
                If oCondition.ConditionType = ITradeCondition.enuConditionType.kMarketOrder Or _
                    oCondition.ConditionType = ITradeCondition.enuConditionType.kStopOrder Then
                    If Not oCondition.Stop Is Nothing AndAlso TypeOf oCondition.Stop Is CALMEVIA.CVBAStop AndAlso CType(oCondition.Stop, CALMEVIA.CVBAStop).Compiled Then
                        ' Parameter values are copied only when the stop's parameter count equals
                        ' the saved count, and then only at indexes whose names match ignoring
                        ' case. Example: saved names Len, Mult, X against stop names len, MULT, Y
                        ' copies indexes 0 and 1 and leaves index 2 at the stop's own value. A
                        ' saved count of 3 against 4 copies none.
                        If oCondition.Stop.NumParameters = oCondition.StopInfo.nNumParams Then
                            For nCtr As Integer = 0 To oCondition.StopInfo.nNumParams - 1
                                If StrComp(oCondition.StopInfo.asParamNames(nCtr), oCondition.Stop.ParameterName(nCtr), vbTextCompare) = 0 Then
                                    oCondition.Stop.ParameterValue(nCtr) = oCondition.StopInfo.afParamValues(nCtr)
                                End If
                            Next
                        End If
                        ' These three settings are applied even when the parameter counts differ,
                        ' so a changed script still gets the saved entry calculation, close price
                        ' flag and unit.
                        oCondition.Stop.EntryCalcOption = oCondition.StopInfo.nEntryCalcOption
                        oCondition.Stop.UseClosePrice = oCondition.StopInfo.bUseClosePrice
                        oCondition.Stop.Unit = oCondition.StopInfo.nUnit
                    End If
                End If
            Next oCondition
        Next oStep
    End Sub

    'Creates the trade plan table and the specified ID if it doesn't exist
    Friend Function CreateTradePlanTable(ByVal sUniqueID As String, ByVal oConn As CADOConnection) As Boolean

        ' Returns True only when it has just created the table. When the table already exists, the
        ' function falls through and returns the default False.
        If oConn.TableExists(sUniqueID & "_Data") = False Then
            Dim sSQL As String
            If oConn.TableExists(sUniqueID & "_Data") Then
                sSQL = "Drop Table [" & sUniqueID & "_Data]"
                oConn.ExecuteNonQuery(sSQL)
            End If

            ' TemplateBase is the primary key, so each template name can appear at most once.
            ' ValidateTradePlanTables later checks for exactly these two columns and this key.
            sSQL = "CREATE TABLE [" & sUniqueID & "_Data] " & _
                   "([TemplateBase]  TEXT(255) NOT NULL, " & _
                   " [TradePlanData] IMAGE, " & _
                   "Primary Key ([TemplateBase]))"
            oConn.ExecuteNonQuery(sSQL)
            CreateTradePlanTable = True
        End If


    End Function

    ''' <summary>
    ''' Replaces the whole table contents with at most one row for the template. The delete runs
    ''' before serialization, so a Nothing template or one without a name leaves the table empty
    ''' rather than keeping the old row.
    ''' </summary>
    Friend Sub SaveTemplateData(ByVal oConn As CADOConnection, ByVal oTemplate As ITradePlanTemplate, ByVal sUniqueID As String)
        ClearPlans(oConn, sUniqueID)
        Dim aTradePlanData() As Byte = Nothing

        TemplateToBinary(oTemplate, aTradePlanData)

        If aTradePlanData Is Nothing OrElse oTemplate.TemplateName Is Nothing Then Exit Sub

        ' OLE DB matches parameters by position rather than by name, so the Add calls below must
        ' stay in the same order as the Values list.
        Dim sSQL As String = "Insert Into [" & sUniqueID & "_Data] " & _
                               "([TemplateBase], [TradePlanData]) " & _
                               "Values(@TemplateBase, @TradePlanData)"
        Dim oCmd As New OleDb.OleDbCommand(sSQL, oConn.Connection)
        oCmd.Parameters.Add("@TemplateBase", OleDbType.WChar, 255, "TemplateBase")
        ' The binary parameter's size is set to the exact array length so that the whole blob is
        ' sent.
        oCmd.Parameters.Add("@TradePlanData", OleDbType.Binary, aTradePlanData.Length, "TradePlanData")

        oCmd.Parameters("@TemplateBase").Value = oTemplate.TemplateName
        oCmd.Parameters("@TradePlanData").Value = aTradePlanData

        ' The insert runs inside a transaction begun on the shared connection and committed right
        ' after the single statement.
        oCmd.Transaction = oConn.Connection.BeginTransaction
        oCmd.ExecuteNonQuery()
        oCmd.Transaction.Commit()
        oCmd.Dispose()

    End Sub

    ''' <summary>
    ''' Stores a clone of the given template in moTemplate and records in mbTemplateValid whether
    ''' the original passes strategy validation. The flag is reset first, so a Nothing template or a
    ''' failed validation leaves it False. The validation error code and message are discarded.
    ''' </summary>
    Friend Sub TemplateValid(ByVal oBaseTemplate As ITradePlanTemplate)
        moTemplate = moTradePlanMgr.CloneTemplate(oBaseTemplate)
        Dim eValidationError As ITradePlan.enuValidationError
        Dim sValidationMessage As String = Nothing
        mbTemplateValid = False
        If Not oBaseTemplate Is Nothing AndAlso _
            oBaseTemplate.ValidateForStrategies(eValidationError, sValidationMessage) = True Then mbTemplateValid = True
    End Sub

    ''' <summary>
    ''' Returns the stored template. When the blob is missing or TemplateFromBinary yields Nothing,
    ''' it returns the default template instead, or Nothing when the default cannot be found either.
    ''' </summary>
    Friend Function LoadTemplateData(ByVal oTradePlanMgr As ITradePlanManager, ByVal sStrategyDisplayName As String, ByVal sUniqueID As String, ByVal oConn As CADOConnection) As ITradePlanTemplate
        LoadTemplateData = Nothing
        Dim sError As String = Nothing
        Dim bNewTable As Boolean
        Dim aTradePlanData() As Byte = Nothing

        ' The table must exist before the schema check and the read, because both query it
        ' directly.
        bNewTable = CreateTradePlanTable(sUniqueID, oConn)

        'Validates all tables
        ValidateTradePlanTables(sUniqueID, oConn)

        ' Only the blob is wanted here, so the template name output is passed Nothing and
        ' discarded.
        LoadTradePlanData(sUniqueID, oConn, Nothing, aTradePlanData)

        LoadTemplateData = TemplateFromBinary(sUniqueID, oTradePlanMgr, sStrategyDisplayName, aTradePlanData)

        If LoadTemplateData Is Nothing Then
            ' The default template name comes from the DefaultPlan key in this block's section of
            ' the brokerage INI, falling back to the manager's own default when the key is absent.
            Dim oIni As New CIni(UserAppPath & "\Brokerage\Brokerage.otd", "INI")
            Dim sDefTemplate As String = oIni.LoadData(BLOCK_NAME, "DefaultPlan", modMain.goTradePlanManager.DefaultTemplate)
            oIni.Dispose()

            ' The fallback template is returned but not written to the table here. It is stored
            ' only if SaveTemplateData is called later.
            LoadTemplateData = oTradePlanMgr.TradePlanTemplate(sDefTemplate)

            If LoadTemplateData Is Nothing Then
                MsgBox(TL("Default trade plan template - %1 - not found.", sDefTemplate), MsgBoxStyle.Exclamation, TL("Missing Default Trade Plan Template"))
                Exit Function
            End If

            'If the trade plan cannot be compiled, that's ok
            If CompileTemplate(sStrategyDisplayName, sUniqueID, LoadTemplateData, sError) = False Then
                MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Exclamation, TL("VBA Compiler Error"))
            End If

        End If

    End Function

    ''' <summary>
    ''' Deserializes through the manager and compiles the result. An empty or Nothing array returns
    ''' Nothing without compiling or showing anything. A compile failure only shows a message, and
    ''' the template is still returned.
    ''' </summary>
    Friend Function TemplateFromBinary(ByVal sUniqueID As String, ByVal oTradePlanMgr As ITradePlanManager, ByVal sStrategyDisplayName As String, ByVal anTradePlanData() As Byte) As ITradePlanTemplate
        TemplateFromBinary = Nothing
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim sError As String = Nothing

        If Not anTradePlanData Is Nothing AndAlso anTradePlanData.Length > 0 Then
            oMem = New MemoryStream(anTradePlanData)
            oReader = New BinaryReader(oMem)
            TemplateFromBinary = oTradePlanMgr.TemplateFromBinary(oReader)
            ' Closing the reader also closes the underlying memory stream.
            oReader.Close()

            'If the trade plan cannot be compiled, that's ok
            If CompileTemplate(sStrategyDisplayName, sUniqueID, TemplateFromBinary, sError) = False Then
                MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, TL("VBA Compiler Error"))
            End If
        End If

    End Function


    ''' <summary>
    ''' Serializes the template through its own ToBinary into a memory stream, then copies the
    ''' result into a fresh array. A Nothing template yields a Nothing array, which makes
    ''' SaveTemplateData exit after it has already cleared the table.
    ''' </summary>
    Friend Sub TemplateToBinary(ByVal oTemplate As ITradePlanTemplate, ByRef anTradePlanData() As Byte)
        If oTemplate Is Nothing Then
            anTradePlanData = Nothing
        Else
            Dim oMem As New MemoryStream
            Dim oWriter As New BinaryWriter(oMem)
            oTemplate.ToBinary(oWriter)
            ReDim anTradePlanData(CInt(oMem.Length))
            ' GetBuffer returns the stream's internal buffer, which can be longer than the data
            ' written, so only oMem.Length bytes are copied.
            Array.Copy(oMem.GetBuffer, anTradePlanData, oMem.Length)
            oWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first row of the table. The name output is set only when the blob column is
    ''' not null, so callers that start with Nothing keep Nothing for an empty table or a null blob.
    ''' </summary>
    Private Sub LoadTradePlanData(ByVal sUniqueID As String, ByVal oConn As CADOConnection, ByRef sTemplateBase As String, ByRef anTradePlanData() As Byte)

        anTradePlanData = Nothing
        Dim sSQL As String = "Select [TradePlanData], [TemplateBase] From [" & sUniqueID & "_Data]"
        Dim dr As OleDbDataReader = oConn.GetDataReaderEx(sSQL)

        If dr.HasRows Then
            Dim lLen As Integer
            Dim lInitPos As Integer
            Dim lIdx As Integer

            dr.Read()
            If Convert.IsDBNull(dr("TradePlanData")) = False Then
                Dim anTempTPData(1024) As Byte
                ' The blob is pulled with GetBytes in chunks of up to 1024 bytes, and the result
                ' array grows to the running total each time. Example: a 2500-byte blob reads
                ' 1024, 1024 and 452 bytes, with lInitPos at 1024, 2048 and 2500. Each chunk is
                ' copied to start at lInitPos minus its length, and a fourth read returns 0, which
                ' ends the loop.
                lLen = CInt(dr.GetBytes(0, lInitPos, anTempTPData, lIdx, 1024))
                lInitPos += lLen
                While lLen > 0
                    ReDim Preserve anTradePlanData(lInitPos)
                    Array.Copy(anTempTPData, 0, anTradePlanData, lInitPos - lLen, lLen)
                    ReDim anTempTPData(1024)
                    ' Later reads always fill the fresh scratch array from offset 0, while
                    ' lInitPos advances the read position within the field.
                    lLen = CInt(dr.GetBytes(0, lInitPos, anTempTPData, 0, 1024))
                    lInitPos += lLen
                End While
                sTemplateBase = CStr(dr("TemplateBase"))
            End If
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' The four checks are combined with the non-short-circuit And, so every check runs. Any
    ''' failure raises an error, which aborts LoadTemplateData before the table is read.
    ''' </summary>
    Private Sub ValidateTradePlanTables(ByVal sUniqueID As String, ByVal oConn As CADOConnection)
        Dim bResult As Boolean

        ' TemplateBase must be a 255-character wide text column and TradePlanData a binary column,
        ' matching CreateTradePlanTable. The table must also have exactly these two fields, with
        ' TemplateBase as the primary key.
        bResult = oConn.FieldTypeCheck(sUniqueID & "_Data", "TemplateBase", OleDbType.WChar, 255, True, False, Nothing) And _
                  oConn.FieldTypeCheck(sUniqueID & "_Data", "TradePlanData", OleDbType.Binary, 0, False, False, Nothing)
        bResult = bResult And _
                        oConn.PrimaryKeyCheck(sUniqueID & "_Data", "TemplateBase")
        bResult = bResult And _
                        oConn.NumFieldCheck(sUniqueID & "_Data", 2)

        If bResult = False Then
            Err.Raise(-1, "CBlockTradePlans.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row, so that the single row SaveTemplateData inserts is the only one in the
    ''' table.
    ''' </summary>
    Private Sub ClearPlans(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        Dim sSQL As String = "Delete FROM [" & sUniqueID & "_Data]"
        oConn.ExecuteNonQuery(sSQL)
    End Sub


    ''' <summary>
    ''' Upgrades the stored data step by step from the version recorded in the INI General section.
    ''' Each If tests the version left by the block before it. Each step saves its resulting version
    ''' straight away, so a later call starts from the last step that finished.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        UpdateVersion(oIni)
        Dim sVersion As String = oIni.LoadData("General", "StrategyVersion", "")
        ' 2018 PR2S2 is the version at which no upgrade work is needed.
        If StrComp(sVersion, "2018 PR2S2", vbTextCompare) = 0 Then Exit Sub

        ' A 2005 R1 strategy with no legacy _TradePlans table has nothing to convert, so it is
        ' marked 2018 PR2S2 and the rest of the chain is skipped.
        If StrComp(sVersion, "2005 R1", vbTextCompare) = 0 Then
            If oConn.TableExists(msUniqueID & "_TradePlans") Then
                ' Every upgrade step in this file sets sVersion to 2018 PR2S2 when it finishes.
                ' After any of them runs, the later version comparisons no longer match, and 2018
                ' PR2S2 is what gets saved.
                UpdateTo2006PR4K(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            Else   'No tasks, clean up things
                oIni.SaveData("General", "StrategyVersion", "2018 PR2S2")
                Exit Sub    'No tasks in this strategy, so skip the tasks check.
            End If
        End If

        If StrComp(sVersion, "2006 PR4K", vbTextCompare) = 0 Then
            UpdateTo2006PR5K(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2006 PR5K", vbTextCompare) = 0 Then
            UpdateTo2007PR2C(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If StrComp(sVersion, "2007 PR2C", vbTextCompare) = 0 Then
            UpdateTo2007PR3A(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'Changes to the binary format for task binary.
        If StrComp(sVersion, "2007 PR3A", vbTextCompare) = 0 Then
            UpdateTo2007PR3D(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        'Changes to the number of points and augmentation.
        If StrComp(sVersion, "2007 PR3D", vbTextCompare) = 0 Then
            UpdateTo2007PR3E(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'Changes to DTR
        If StrComp(sVersion, "2007 PR3E", vbTextCompare) = 0 Then
            UpdateTo2007PR3I(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'Changes to shares traded.
        If StrComp(sVersion, "2007 PR3I", vbTextCompare) = 0 Then
            UpdateTo2007PR3K(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3G changes
        If StrComp(sVersion, "2007 PR3K", vbTextCompare) = 0 Then
            UpdateTo2010PR3G(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3H changes
        If StrComp(sVersion, "2010 PR3G", vbTextCompare) = 0 Then
            UpdateTo2010PR3H(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3I changes
        If StrComp(sVersion, "2010 PR3H", vbTextCompare) = 0 Then
            UpdateTo2010PR3I(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3K changes
        If StrComp(sVersion, "2010 PR3I", vbTextCompare) = 0 Then
            UpdateTo2010PR3K(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3L changes
        If StrComp(sVersion, "2010 PR3K", vbTextCompare) = 0 Then
            UpdateTo2010PR3L(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3L changes
        If StrComp(sVersion, "2010 PR3L", vbTextCompare) = 0 Then
            UpdateTo2011PR3L(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3X changes
        If StrComp(sVersion, "2011 PR3L", vbTextCompare) = 0 Then
            UpdateTo2011PR3X(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR2G changes
        If StrComp(sVersion, "2011 PR3X", vbTextCompare) = 0 Then
            UpdateTo2013PR2G(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3A changes
        If StrComp(sVersion, "2013 PR2G", vbTextCompare) = 0 Then
            UpdateTo2016PR3A(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'PR3D changes
        If StrComp(sVersion, "2016 PR3A", vbTextCompare) = 0 Then
            UpdateTo2016PR3D(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2016 PR3D", vbTextCompare) = 0 Then
            ' 2016 PR3D moves to 2018 R1 with no data change, and the next block then sees 2018 R1
            ' within the same call. Example: a stored 2016 PR3D is saved as 2018 R1 and then
            ' passed straight on to UpdateTo2018PR2D.
            sVersion = "2018 R1"   'No data changes necessary for this patch
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        'Changes to the VBA Summary
        If StrComp(sVersion, "2018 R1", vbTextCompare) = 0 Then
            UpdateTo2018PR2D(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    ''' <summary>
    ''' Converts the legacy _TradePlans table. It reads the name of an enabled template, drops the
    ''' old table, creates the _Data table and saves the manager's current copy of that template
    ''' into it. Only the first enabled row returned is used.
    ''' </summary>
    Private Sub UpdateTo2006PR4K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim dr As OleDbDataReader
        Dim sSQL As String
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_TradePlans") Then
            sSQL = "Select [Template] " & _
                   "FROM [" & msUniqueID & "_TradePlans] " & _
                   "WHERE [Enabled] = True"
            dr = oConn.GetDataReader(sSQL)

            If dr.HasRows Then
                dr.Read()
                sTemplateName = CStr(dr("Template"))
            End If

            dr.Close()

            ' The old table is dropped only after the reader is closed. If no enabled row exists,
            ' the new table stays empty.
            sSQL = "Drop Table [" & msUniqueID & "_TradePlans]"
            oConn.ExecuteNonQuery(sSQL)

            CreateTradePlanTable(msUniqueID, oConn)

            If Not sTemplateName Is Nothing AndAlso sTemplateName.Length > 0 Then
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            End If
        End If
        ' Setting 2018 PR2S2 here is what ends the version chain in CheckVersion.
        sVersion = "2018 PR2S2"
    End Sub
    ''' <summary>
    ''' Rewrites the stored row from the manager's current template of the same name, so the blob
    ''' takes the current binary layout. If the manager no longer has that template, the table is
    ''' emptied.
    ''' </summary>
    Private Sub UpdateTo2006PR5K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            ' Only the name is needed here, so the blob output is passed Nothing.
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, Nothing)
            oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
            If Not oTemplate Is Nothing Then
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If
        sVersion = "2018 PR2S2"
    End Sub
    ''' <summary>
    ''' Performs the same re-save by name as UpdateTo2006PR5K.
    ''' </summary>
    Private Sub UpdateTo2007PR2C(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, Nothing)
            oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
            If Not oTemplate Is Nothing Then
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If
        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Blobs stored at 2007 PR2C hold a bare trade plan rather than a template. The plan is decoded
    ''' in that older layout and wrapped in a new template whose long plan is the decoded plan and
    ''' whose short plan is a clone of it. The name comes from the TemplateBase column. With no
    ''' blob, the template is re-saved by name, or the table is cleared if the name is unknown.
    ''' </summary>
    Private Sub UpdateTo2007PR3A(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oTradePlan As ITradePlan
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                'Trade plans were saved in there own binary format, which was converted to a template 
                ' and does not exist in this format in 2007 PR3A.
                oTradePlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR2C")

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = sTemplateName
                oTemplate.LongPlan = oTradePlan
                ' Cloning gives the short side its own object instead of sharing the long plan's
                ' instance.
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"
    End Sub
    ''' <summary>
    ''' Does the same wrapping as UpdateTo2007PR3A, but decodes the bare plan in the 2007 PR3A
    ''' layout.
    ''' </summary>
    Private Sub UpdateTo2007PR3D(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oTradePlan As ITradePlan
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                'Trade plans were saved in there own binary format, which was converted to a template 
                ' and does not exist in this format in 2007 PR3A.
                oTradePlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3A")

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = sTemplateName
                oTemplate.LongPlan = oTradePlan
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)

                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub
    ''' <summary>
    ''' From 2007 PR3D on, the blob is a template: a name string followed by the long plan and then
    ''' the short plan, read in that order from one reader. Here the name is taken from the blob,
    ''' not from the TemplateBase column.
    ''' </summary>
    Private Sub UpdateTo2007PR3E(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                ' The read order must match the write order. Reading a plan before the name would
                ' misalign every later field.
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub
    ''' <summary>
    ''' Uses the same template layout as UpdateTo2007PR3E, with the plans decoded in the 2007 PR3E
    ''' format.
    ''' </summary>
    Private Sub UpdateTo2007PR3I(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub
    ''' <summary>
    ''' Uses the same template layout as UpdateTo2007PR3E, with the plans decoded in the 2007 PR3I
    ''' format.
    ''' </summary>
    Private Sub UpdateTo2007PR3K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub

    ''' <summary>
    ''' Uses the same template layout, with the plans in 2007 PR3K format. The unique ID comes in as
    ''' a parameter instead of from msUniqueID.
    ''' </summary>
    Friend Sub UpdateTo2010PR3G(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(sUniqueID & "_Data") = True Then
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                'Moved up to different area when version number is written.
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub
    ''' <summary>
    ''' The 2010 PR3G blob has no target field, so Target is set to stock before the name and the
    ''' plans are read.
    ''' </summary>
    Friend Sub UpdateTo2010PR3H(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(sUniqueID & "_Data") = True Then
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                'Moved up to different area when version number is written.
                oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.kStock
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub

    ''' <summary>
    ''' From 2010 PR3H on, the blob starts with two 16-bit integers, the target and then the options
    ''' class, followed by the name and the two plans.
    ''' </summary>
    Friend Sub UpdateTo2010PR3I(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(sUniqueID & "_Data") = True Then
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                'Moved up to different area when version number is written.
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")
                ' The template's target is copied onto both decoded plans so that they agree with
                ' the template.
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub

    ''' <summary>
    ''' Uses the same layout as UpdateTo2010PR3I, with the plans decoded in the 2010 PR3I format.
    ''' </summary>
    Friend Sub UpdateTo2010PR3K(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oMem As MemoryStream
        Dim oReader As BinaryReader
        Dim anTP() As Byte = Nothing
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(sUniqueID & "_Data") = True Then
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, anTP)
            If Not anTP Is Nothing AndAlso anTP.Length > 0 Then

                oMem = New MemoryStream(anTP)
                oReader = New BinaryReader(oMem)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2018 PR2S2"

    End Sub


End Class
