' Steps a DAO database forward through three migrations: adding Periodicity and Compression
' columns to the order and position tables and copying each trade plan's values onto its matching
' open orders and positions; renaming brokerage values and pruning historical orders for 2006
' PR3D; and, for 2006 PR3G, reworking positions per brokerage and moving every trade-plan template
' out of the Templates table into its own .ott database file. The PR3D and PR3G routines take the
' version string ByRef, set it, and write it to the Version table as their last SQL step. They
' show progress text through goProcess.ProcessMajor and clear it when they finish. Templates
' travel as a binary blob: LoadTemplate3G reads one through TradePlanFromBinary3G,
' TradeStepFromBinary3G and TradeConditionFromBinary3G, and TradePlanToFile3G writes it through
' TradePlanToBinary3G and TradeStepToBinary3G, so the reader and writer field orders must stay in
' step.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports stdole
Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.modLogger
Imports CallaRo.IOTUtility
Imports PelviLix.modUtility
Imports PelviLix.modAppUtils
Imports PelviLix.CGeneralPreferences
Imports PelviLix.CMRU
Imports PelviLix.modREGUtils
Imports PelviLix.CColumnLayouts
Imports PelviLix.CColumnLayout
Imports PelviLix.CColumnLayoutColumn
Imports PelviLix.modMON
Imports PelviLix.modDBUtils
Imports PelviLix.modFormUtils.VBDoEvents
Imports PelviLix.CTimer
Imports PelviLix.CAccount2
Imports PelviLix.CGeneralPreference
Imports PelviLix.CColumnLayout2
Imports BelleTec
Imports QuariRex
Imports NSEditor.CEditTradePlan2
Imports NSEditor.CEditOrder
Imports NSEditor.CEditOrder.COrderDefaults
Imports EvmeRen.CReports
Imports EvmeRen.CReport
Imports BelleTec.CGameMode2
Imports LanbeRa.CStop
Imports LanbeRa.CStop.CVirtualStop
Imports LanbeRa.CTradeCondition
Imports PelviLix.CBasicDataManager
Imports LanbeRa.CStop.CTrailStop
Imports LanbeRa.CStop.CTrailStop.CTrailStopLevels
Imports PelviLix.CThrottle
Imports PelviLix.CExchangeRates
Imports LanbeRa.CTradePlans
Imports LanbeRa.CTradePlan
Imports LanbeRa.CTradeStep
Imports PelviLix.CPerformanceMetrics
Imports PelviLix.HashCode
Imports System.IO
Imports System.Collections.Generic

Partial Module modDBUpdates
    ' --------------------------------------------------------
    ' Update Routines for versions 2006 PR3C to ...
    ' --------------------------------------------------------
    Private Sub UpdateOrders2C(ByVal oDatabase As dao.Database)
        ' Adds Periodicity and Compression to both order tables and gives them descriptions;
        ' LinkOrdersPositions2C writes these columns in OpenOrders, so it depends on them
        ' existing.
        Dim oTableDef As dao.TableDef
        Dim sSQL As String


        oTableDef = oDatabase.TableDefs("HistoricalOrders")

        CreateDBField(oTableDef, "Periodicity", dao.DataTypeEnum.dbInteger, True, enuPeriodicity.Undefined)
        CreateDBField(oTableDef, "Compression", dao.DataTypeEnum.dbInteger, True, 0)

        SetDBFieldDescription(oTableDef.Fields("Periodicity"), "Periodicity of the order.")
        SetDBFieldDescription(oTableDef.Fields("Compression"), "Compression of the order.")

        ' With no Where clause this writes Undefined and 0 into every existing row, so rows that
        ' predate the columns hold these values rather than whatever the new column started with.
        sSQL = "Update [HistoricalOrders] Set " & _
                    "[Periodicity] = " & CStr(enuPeriodicity.Undefined) & ", " & _
                    "    [Compression] = " & CStr(0)

        oDatabase.Execute(sSQL)

        oTableDef = Nothing
        ' Repeats the column creation, descriptions and blanket fill for the open-order table.
        oTableDef = oDatabase.TableDefs("OpenOrders")

        CreateDBField(oTableDef, "Periodicity", dao.DataTypeEnum.dbInteger, True, enuPeriodicity.Undefined)
        CreateDBField(oTableDef, "Compression", dao.DataTypeEnum.dbInteger, True, 0)

        SetDBFieldDescription(oTableDef.Fields("Periodicity"), "Periodicity of the order.")
        SetDBFieldDescription(oTableDef.Fields("Compression"), "Compression of the order.")

        sSQL = "Update [OpenOrders] Set " & _
                    "[Periodicity] = " & CStr(enuPeriodicity.Undefined) & ", " & _
                    "    [Compression] = " & CStr(0)

        oDatabase.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Mirrors UpdateOrders2C for the historical and open position tables, with the same blanket
    ''' Undefined/0 fill of existing rows.
    ''' </summary>
    Private Sub UpdatePositions2C(ByVal oDatabase As dao.Database)
        Dim oTableDef As dao.TableDef
        Dim sSQL As String


        oTableDef = oDatabase.TableDefs("HistoricalPositions")

        CreateDBField(oTableDef, "Periodicity", dao.DataTypeEnum.dbInteger, True, enuPeriodicity.Undefined)
        CreateDBField(oTableDef, "Compression", dao.DataTypeEnum.dbInteger, True, 0)

        SetDBFieldDescription(oTableDef.Fields("Periodicity"), "Periodicity of the position.")
        SetDBFieldDescription(oTableDef.Fields("Compression"), "Compression of the position.")

        sSQL = "Update [HistoricalPositions] Set " & _
                    "[Periodicity] = " & CStr(enuPeriodicity.Undefined) & ", " & _
                    "    [Compression] = " & CStr(0)

        oDatabase.Execute(sSQL)

        oTableDef = Nothing
        oTableDef = oDatabase.TableDefs("OpenPositions")

        CreateDBField(oTableDef, "Periodicity", dao.DataTypeEnum.dbInteger, True, enuPeriodicity.Undefined)
        CreateDBField(oTableDef, "Compression", dao.DataTypeEnum.dbInteger, True, 0)

        SetDBFieldDescription(oTableDef.Fields("Periodicity"), "Periodicity of the position.")
        SetDBFieldDescription(oTableDef.Fields("Compression"), "Compression of the position.")

        sSQL = "Update [OpenPositions] Set " & _
                    "[Periodicity] = " & CStr(enuPeriodicity.Undefined) & ", " & _
                    "    [Compression] = " & CStr(0)

        oDatabase.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Copies each trade plan's Periodicity and Compression onto the open orders and open positions
    ''' that share its Brokerage, AccountNumber, Symbol, Country, Exchange and SymbolType.
    ''' </summary>
    Private Sub LinkOrdersPositions2C(ByVal oDatabase As dao.Database)
        Dim oRecordset As dao.Recordset
        Dim sSQL, sBrokerage, sAccountNumber, sSymbol, sCountry, sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        sSQL = "Select * From [TradePlans]"
        ' Opens a dynaset over every plan; an empty table means the loop never runs and nothing is
        ' updated.
        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRecordset.EOF
            ' Null fields become '' or Undefined/0, so a plan with a Null Brokerage matches rows
            ' whose Brokerage is the empty string, never rows whose Brokerage is Null, since an
            ' SQL '=' against Null is never true.
            sBrokerage = ScreenForNull((oRecordset.Fields("Brokerage").Value), "")
            sAccountNumber = ScreenForNull((oRecordset.Fields("AccountNumber").Value), "")
            sSymbol = ScreenForNull((oRecordset.Fields("Symbol").Value), "")
            sCountry = ScreenForNull((oRecordset.Fields("Country").Value), "")
            sExchange = ScreenForNull((oRecordset.Fields("Exchange").Value), "")
            nSymbolType = ScreenForNull((oRecordset.Fields("SymbolType").Value), enuSymbolType.Undefined)
            nPeriodicity = ScreenForNull((oRecordset.Fields("Periodicity").Value), enuPeriodicity.Undefined)
            nCompression = ScreenForNull((oRecordset.Fields("Compression").Value), 0)

            ' Each plan issues one Update per table; if two plans share the same six key values,
            ' the plan read last decides the stored Periodicity and Compression.
            UpdateOpenOrdersPR2C(oDatabase, sBrokerage, sAccountNumber, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
            UpdateOpenPositionsPR2C(oDatabase, sBrokerage, sAccountNumber, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            oRecordset.MoveNext()
        Loop

        oRecordset.Close()
        oRecordset = Nothing
    End Sub


    ''' <summary>
    ''' Builds a single Update keyed on the six identity columns; text values go through SQLFixup
    ''' before being quoted, and the enum values are inlined as numbers with CStr. Example: a plan
    ''' with Compression 5 sets Compression to 5 on every matching open order.
    ''' </summary>
    Private Sub UpdateOpenOrdersPR2C(ByVal oDatabase As dao.Database, ByVal sBrokerage As String, ByVal sAccountNumber As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sSQL As String
        sSQL = "Update [OpenOrders] Set " & _
                    "[Periodicity] = " & CStr(nPeriodicity) & ", " & _
                    "[Compression] = " & CStr(nCompression) & " Where " & _
                    "[Brokerage] = '" & SQLFixup(sBrokerage) & "' AND " & _
                    "      [AccountNumber] = '" & SQLFixup(sAccountNumber) & "' AND " & _
                    "      [Symbol] = '" & SQLFixup(sSymbol) & "' AND " & _
                    "      [Country] = '" & SQLFixup(sCountry) & "' AND " & _
                    "      [Exchange] = '" & SQLFixup(sExchange) & "' AND " & _
                    "      [SymbolType] = " & CStr(nSymbolType)
        oDatabase.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Same keyed Update as UpdateOpenOrdersPR2C, aimed at OpenPositions; the two Where clauses
    ''' must stay identical so the orders and positions of one plan receive the same values.
    ''' </summary>
    Private Sub UpdateOpenPositionsPR2C(ByVal oDatabase As dao.Database, ByVal sBrokerage As String, ByVal sAccountNumber As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sSQL As String
        sSQL = "Update [OpenPositions] Set " & _
                    "[Periodicity] = " & CStr(nPeriodicity) & ", " & _
                    "[Compression] = " & CStr(nCompression) & " Where " & _
                    "[Brokerage] = '" & SQLFixup(sBrokerage) & "' AND " & _
                    "      [AccountNumber] = '" & SQLFixup(sAccountNumber) & "' AND " & _
                    "      [Symbol] = '" & SQLFixup(sSymbol) & "' AND " & _
                    "      [Country] = '" & SQLFixup(sCountry) & "' AND " & _
                    "      [Exchange] = '" & SQLFixup(sExchange) & "' AND " & _
                    "      [SymbolType] = " & CStr(nSymbolType)
        oDatabase.Execute(sSQL)
    End Sub

    ' --------------------------------------------------------
    ' Update Routines for versions 2006 PR3C to 2006 PR3D
    ' --------------------------------------------------------
    Private Sub UpdateTo2006PR3D(ByVal oDatabase As dao.Database, ByRef sVersion As String)
        ' Renames a base brokerage value and its -GameMode and -LabMode variants to Paper,
        ' Paper-GameMode and Paper-LabMode across six tables, resets the default broker and prunes
        ' historical orders.
        Dim sSQL As String

        goProcess.ProcessMajor = TL("Updating Orders and Positions Structure.")

        ' The caller's variable takes the new version here, before any SQL runs; the Version table
        ' is updated only at the end.
        sVersion = "2006 PR3D"

        ' Each Where clause tests equality, so the plain name and its -GameMode and -LabMode forms
        ' match separately and the order of these statements does not matter.
        sSQL = "Update [Accounts] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [Accounts] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [Accounts] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalOrders] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalOrders] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalOrders] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalPositions] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalPositions] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [HistoricalPositions] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenOrders] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenOrders] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenOrders] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenPositions] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenPositions] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [OpenPositions] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        ' TradePlans carries the same Brokerage key that LinkOrdersPositions2C matches on, so it
        ' is renamed along with the order and position tables to keep those keys equal.
        sSQL = "Update [TradePlans] Set " & _
                "[Brokerage] = 'Paper'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [TradePlans] Set " & _
                "[Brokerage] = 'Paper-GameMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-GameMode'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [TradePlans] Set " & _
                "[Brokerage] = 'Paper-LabMode'" & _
                " Where " & _
                "[Brokerage] = 'Dalriza-LabMode'"
        oDatabase.Execute(sSQL)

        ' Points the INI row whose Item is 'Default Broker' at Paper; if no such row exists, the
        ' Update changes nothing.
        sSQL = "Update [INI] Set " & _
                "[DataString] = 'Paper'" & _
                " Where " & _
                "[Item] = 'Default Broker'"
        oDatabase.Execute(sSQL)

        ' Keeps only historical orders whose Event is FirstMark, ExitPosition or FirstMarkExit and
        ' deletes every other event value. Rows with a Null Event also survive, because each <>
        ' comparison against Null is not true.
        sSQL = "Delete From [HistoricalOrders] Where " & _
                        "[Event] <> " & CStr(enuTradeEvent.FirstMark) & " AND " & _
                        "      [Event] <> " & CStr(enuTradeEvent.ExitPosition) & " AND " & _
                        "      [Event] <> " & CStr(enuTradeEvent.FirstMarkExit)

        oDatabase.Execute(sSQL)

        ' Written last, so the stored version advances only once every earlier statement has run
        ' without raising.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        ' Clears the progress text set at the start of the routine.
        goProcess.ProcessMajor = ""

    End Sub

    ' --------------------------------------------------------
    ' Update Routines for versions 2006 PR3F to ...
    ' --------------------------------------------------------
    Private Sub UpdateTo2006PR3G(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)

        ' Runs UpdatePositions3G for each Paper brokerage, then exports every row of Templates to
        ' its own .ott file under the user's TradePlans folder, and finally drops the table.
        Dim sSQL As String
        Dim nTemplateCount As Integer
        Dim nTableCounter As Integer
        Dim asTemplateNames As String()
        Dim oTemplate As CallaRo.ITradePlan
        Dim oFolder As DirectoryInfo

        oFolder = New DirectoryInfo(UserAppPath & "\TradePlans\")

        goProcess.ProcessMajor = TL("Updating Positions Structure.")

        sVersion = "2006 PR3G"

        '2006PR3G makes sure that each Opentick position has a unique order ID, even if
        'several positions share the same symbol/account name.
        UpdatePositions3G(oDatabase, "Paper", False)
        ' Each brokerage is processed twice, first with False and then with True.
        UpdatePositions3G(oDatabase, "Paper", True)

        UpdatePositions3G(oDatabase, "Paper-LabMode", False)
        UpdatePositions3G(oDatabase, "Paper-LabMode", True)

        UpdatePositions3G(oDatabase, "Paper-GameMode", False)
        UpdatePositions3G(oDatabase, "Paper-GameMode", True)

        goProcess.ProcessMajor = TL("Updating Trade Plans Structure")

        ' The TradePlans folder must exist before TradePlanToFile3G creates database files inside
        ' it.
        If Not (oFolder.Exists) Then oFolder.Create()

        ' GetTemplateNames3G fills asTemplateNames; with no templates the array stays Nothing and
        ' the count is 0, so the loop below does not run and never indexes the array.
        nTemplateCount = GetTemplateNames3G(oDatabase, asTemplateNames)


        For nTableCounter = 0 To nTemplateCount - 1
            ' The template is loaded under its name exactly as stored, because LoadTemplate3G
            ' looks it up by that name; only afterwards is the name rewritten for use as a file
            ' name.
            oTemplate = LoadTemplate3G(oDatabase, oOTUtility, asTemplateNames(nTableCounter))
            asTemplateNames(nTableCounter) = FileNameFixup(asTemplateNames(nTableCounter))

            ' SafeTableName is applied on top of FileNameFixup, and the result becomes the base
            ' name of the .ott file.
            asTemplateNames(nTableCounter) = SafeTableName(asTemplateNames(nTableCounter))

            ' A template whose row gives no reader comes back as Nothing and gets no file; its row
            ' still disappears when the table is dropped below.
            If Not oTemplate Is Nothing Then TradePlanToFile3G(oTemplate, (asTemplateNames(nTableCounter)))
        Next

        ' After the drop, templates exist only as .ott files.
        sSQL = "Drop Table [Templates]"
        oDatabase.Execute(sSQL)

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Writes one trade plan into a new Jet database named after the template: a single
    ''' TemplateData table with one IMAGE (long binary) column, holding one row of serialized plan
    ''' data.
    ''' </summary>
    Private Sub TradePlanToFile3G(ByVal oTradePlan As CallaRo.ITradePlan, ByVal sTemplateName As String)
        Dim oFile As FileInfo
        Dim oStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim oTemplateDB As dao.Database
        Dim oRSTemplateData As dao.Recordset
        Dim sSQL As String

        oFile = New FileInfo(UserAppPath & "\TradePlans\" & sTemplateName & ".ott")
        ' An existing file of the same name is deleted first, because DAO CreateDatabase will not
        ' overwrite an existing file.
        If (oFile.Exists) Then oFile.Delete()

        ' The second argument is the locale string that CreateDatabase requires.
        oTemplateDB = goDBEngine.CreateDatabase(UserAppPath & "\TradePlans\" & sTemplateName & ".ott", ";LANGID=0x0409;CP=1252;COUNTRY=0")

        sSQL = "CREATE TABLE [TemplateData] ([TradePlanData] IMAGE)"
        oTemplateDB.Execute(sSQL)

        sSQL = "Select * From [TemplateData]"
        oRSTemplateData = oTemplateDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        oStream = New MemoryStream()
        oWriter = New BinaryWriter(oStream)
        ' The whole plan is serialized into memory before the row is added, so the blob is
        ' complete when AppendBinaryData copies it into the field.
        TradePlanToBinary3G(oWriter, oTradePlan)

        oRSTemplateData.AddNew()
        CDBUtils.AppendBinaryData(oStream, oRSTemplateData.Fields("TradePlanData"))
        ' Update commits the new row; without it, the pending AddNew row would be discarded when
        ' the recordset closes.
        oRSTemplateData.Update()

        ' Closing the writer also closes the MemoryStream it wraps, so this happens only after the
        ' stream has been copied into the field.
        oWriter.Close()
        oRSTemplateData.Close()
        oTemplateDB.Close()

    End Sub

    ' Returns the number of recods in table
    Private Function GetTemplateNames3G(ByVal oDatabase As dao.Database, ByRef asTemplates As String()) As Integer
        ' Collects every Name in Templates into asTemplates, growing the array by one per row with
        ' ReDim Preserve. Example: three rows give indexes 0 to 2 and a return value of 3; an
        ' empty table leaves asTemplates untouched and returns 0.
        Dim sSQL As String
        Dim oRSTemplates As dao.Recordset
        Dim nCount As Integer

        sSQL = "Select [Name] From [Templates]"
        oRSTemplates = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRSTemplates.EOF
            ReDim Preserve asTemplates(nCount)
            asTemplates(nCount) = oRSTemplates.Fields("Name").Value
            nCount = nCount + 1
            oRSTemplates.MoveNext()
        Loop

        oRSTemplates.Close()
        Return nCount
    End Function

    ''' <summary>
    ''' Loads one template's blob by name and rebuilds it as a CTradePlan; it returns Nothing when
    ''' no row matches or the blob yields no reader.
    ''' </summary>
    Private Function LoadTemplate3G(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByVal sTemplateName As String) As CallaRo.ITradePlan
        Dim oRSTemplates As dao.Recordset
        Dim oReader As BinaryReader = Nothing
        Dim sSQL As String
        Dim oTradePlan As CallaRo.ITradePlan = Nothing

        sSQL = "Select [TradePlanData] From [Templates] Where [Name] = '" & SQLFixup(sTemplateName) & "'"

        oRSTemplates = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' If several rows share the name, only the first row's data is read.
        If Not oRSTemplates.EOF Then
            oReader = CDBUtils.ReadBinaryData(oRSTemplates.Fields("TradePlanData"))
        End If

        oRSTemplates.Close()

        'If the reader is nothing then the treePlan template does not have any properties.
        If Not oReader Is Nothing Then
            oTradePlan = New LanbeRa.CTradePlan()
            ' Templates are not tied to an account or instrument, so blank text, an Undefined
            ' symbol type, Unknown periodicity and zero compression are passed in; only the
            ' serialized fields come from the blob.
            TradePlanFromBinary3G("", "", "", "", enuSymbolType.Undefined, enuPeriodicity.Unknown, 0, _
                            oOTUtility, oReader, oTradePlan)
            ' The reader is closed here, after deserialization, on the path that created the plan.
            oReader.Close()
        End If
        Return oTradePlan

    End Function


    ' --------------------------------------------------------
    ' Serialization Routines for TradePlans for versions 2006 PR2D to ...
    ' --------------------------------------------------------

    Private Sub TradePlanToBinary3G(ByVal oWriter As BinaryWriter, ByVal oTradePlan As CallaRo.ITradePlan)
        ' Writes the plan header in the order TradePlanFromBinary3G reads it: Started,
        ' CurrentStep, PreviousStep, InitialQuantity, then the step count followed by each step.
        ' The reader takes these as Boolean, Int32, Int32, Single and Int32, so changing a
        ' property's type here would shift every later field.
        Dim oTradeStep As CallaRo.ITradeStep

        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        'Added for 2006PR2D
        oWriter.Write(oTradePlan.Steps.Count)
        ' Steps are written in collection order, and the reader appends them with AddTradeStep in
        ' that same order.
        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary3G(oWriter, oTradeStep)
        Next

    End Sub

    ''' <summary>
    ''' Each step starts with a placeholder Single 0 and a Boolean False, which
    ''' TradeStepFromBinary3G reads and discards. Then come Started, Completed, the two dates as OLE
    ''' Automation doubles, and the count and bodies of its conditions.
    ''' </summary>
    Private Sub TradeStepToBinary3G(ByVal oWriter As BinaryWriter, ByVal oTradeStep As CallaRo.ITradeStep)
        Dim oTradeCondition As CallaRo.ITradeCondition
        '        added for 2006PR3G
        oWriter.Write(0.0!)
        '        added for 2006PR3G
        oWriter.Write(False)

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' Conditions of type NoCondition are neither counted nor written, so the count always
        ' equals the number of records that follow. Example: four conditions, one of them
        ' NoCondition, write a count of 3 and three records.
        Dim nConditionCount As Integer = 0
        For Each oTradeCondition In oTradeStep.Conditions
            If Not oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.NoCondition Then nConditionCount = nConditionCount + 1
        Next
        oWriter.Write(nConditionCount)

        ' A second pass over the same collection is needed because the count has to precede the
        ' records in the stream, so it is computed first.
        For Each oTradeCondition In oTradeStep.Conditions
            'removeno stops for 2006PR3G
            'the reason we won't remove these conditions from the saved list is because
            'they'll be used to update the track grid.
            If Not oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.NoCondition Then
                TradeConditionToBinary3G(oWriter, oTradeCondition)
            End If
        Next


    End Sub


    ' --------------------------------------------------------
    ' Deserialization Routines for TradePlans for versions 2006 PR2D to PR3F
    ' --------------------------------------------------------

    Private Sub TradePlanFromBinary3G(ByVal sAccountName As String, _
                                ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal oReader As BinaryReader, _
                                ByRef oTradePlan As CallaRo.ITradePlan)

        ' Fills the identity properties from the arguments, then reads the header written by
        ' TradePlanToBinary3G and rebuilds each step.
        Dim oTradeStep As CallaRo.ITradeStep
        Dim nTradeStepCount As Integer
        Dim nStepCounter As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.Started = oReader.ReadBoolean()
        oTradePlan.CurrentStep = oReader.ReadInt32()
        oTradePlan.PreviousStep = oReader.ReadInt32()
        oTradePlan.InitialQuantity = oReader.ReadSingle()

        'Added for 2006PR2D.
        nTradeStepCount = oReader.ReadInt32

        ' A count of 0 adds no steps. Each step is a new CTradeStep filled by
        ' TradeStepFromBinary3G before it is attached, so a read that throws partway through
        ' leaves that step unattached.
        For nStepCounter = 0 To nTradeStepCount - 1
            oTradeStep = New LanbeRa.CTradeStep()
            TradeStepFromBinary3G(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next
    End Sub

    ''' <summary>
    ''' Reads one step in the layout TradeStepToBinary3G writes: the skipped Single and Boolean,
    ''' Started, Completed, two OA-date doubles, a condition count and that many conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary3G(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeStep As CallaRo.ITradeStep)
        Dim oTradeCondition As CallaRo.ITradeCondition
        Dim nTradeConditionCount As Integer
        Dim nStepCounter As Integer

        'added for 2006PR3G
        Call oReader.ReadSingle()

        'added for 2006PR3G
        Call oReader.ReadBoolean()

        ' The two placeholder values above are read only to advance the stream; without those
        ' reads, Started would take the placeholder's bytes.
        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

        'Added for 2006PR2D
        nTradeConditionCount = oReader.ReadInt32
        ' Each condition is a new CTradeCondition, added to Conditions after
        ' TradeConditionFromBinary3G has consumed its bytes, including conditions whose type that
        ' routine rewrites to NoCondition.
        For nStepCounter = 0 To nTradeConditionCount - 1
            oTradeCondition = New LanbeRa.CTradeCondition
            TradeConditionFromBinary3G(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next


    End Sub

    ''' <summary>
    ''' Reads one condition: two Int16 type fields, an order record for start and exit conditions, a
    ''' stop record for stop and exit conditions of NoVirtualType, and then a fixed tail of entry
    ''' value, two dates, two flags and the next-step index. Each branch consumes the same bytes
    ''' whatever it keeps, so the stream stays aligned for the next condition.
    ''' </summary>
    Private Sub TradeConditionFromBinary3G(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeCondition As CallaRo.ITradeCondition)
        Dim sSymbol As String
        Dim sParName As String
        Dim nNameLen As Integer
        Dim nParCount As Integer
        Dim nParCounter As Integer
        Dim nParValue As Single

        Dim oSDKCollection As SortedList

        ' Maps stop names read from the stream to the value CreateStop needs; a name missing from
        ' this list sends the condition into the fallback branch below.
        oSDKCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.scOnNumericParameters)

        ' Option Strict Off lets the Int16 values be assigned straight to the enum-typed
        ' properties.
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.StartCondition Or _
          oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.ExitCondition Then

            ' --------------------------------------------------------------------
            ' Specifically, the following line adds a Transaction to the List.
            ' --------------------------------------------------------------------
            oTradeCondition.Orders.Add(New LanbeRa.CTradePlanOrder)
            ' Item(0) is the order added on the previous line only when Orders starts empty.
            OrderDetailsFromBinary3G(oReader, oTradeCondition.Orders.Item(0))
        End If

        ' An exit condition passes both tests, so it reads an order record first and then, if it
        ' has no virtual type, a stop record.
        If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.StopCondition Or _
           oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.ExitCondition Then

            'DigitalStops are not saved in 2006 PR3G. However, they are still read here to prevent any unhandled
            'exceptions during backwards compatibility code.
            If oTradeCondition.VirtualType = CallaRo.ITradeCondition.enuVirtualType.NoVirtualType Then

                'Added to show that we are reading a virtual condition.

                nNameLen = CInt(oReader.ReadByte)
                ' Stop and parameter names are stored as a one-byte length followed by that many
                ' characters, which caps a name at 255 characters.
                sSymbol = CStr(oReader.ReadChars(nNameLen))

                ' The parameter count is read before the lookup because both branches need it to
                ' know how many name/value entries follow.
                nParCount = oReader.ReadInt32
                If oSDKCollection.ContainsKey(sSymbol) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKCollection.Item(sSymbol)))
                    ' --------------------------------------------------------------------
                    ' Note: the order of the parameters is always the same.
                    ' --------------------------------------------------------------------
                    For nParCounter = 0 To nParCount - 1
                        nNameLen = CInt(oReader.ReadByte)
                        sParName = CStr(oReader.ReadChars(nNameLen))
                        nParValue = oReader.ReadSingle
                        ' Values are applied by position: a stored name that matches, ignoring
                        ' case, the stop's parameter at the same index sets that parameter;
                        ' otherwise the value is read and dropped. Example: with three stored
                        ' parameters where only the second name differs, indexes 0 and 2 are set
                        ' and index 1 keeps the stop's own value.
                        If StrComp(sParName, oTradeCondition.Stop.ParameterName(nParCounter), vbTextCompare) = 0 Then
                            oTradeCondition.Stop.ParameterValue(nParCounter) = nParValue
                        End If
                    Next

                    ' UseClosePrice and an Int16 Unit close the stop record.
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = CInt(oReader.ReadInt16)

                Else

                    'change start-stops into starts and exit-stops into exits in 2006PR3G.
                    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.ExitCondition Then
                        ' With an unknown stop name the condition is downgraded: an exit becomes a
                        ' start condition and a plain stop becomes NoCondition, which
                        ' TradeStepToBinary3G later skips.
                        oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.StartCondition
                    Else
                        oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.NoCondition
                    End If

                    ' The rest of the stop record is still read and discarded, so the tail fields
                    ' below start at the right byte.
                    For nParCounter = 0 To nParCount - 1
                        nNameLen = CInt(oReader.ReadByte)
                        oReader.ReadChars(nNameLen)
                        oReader.ReadSingle()
                    Next

                    oReader.ReadBoolean()
                    oReader.ReadInt16()

                End If

            End If
        End If

        ' This tail is read for every condition type, including those with neither an order nor a
        ' stop record. Example: a StartCondition goes straight from its order details to these six
        ' fields.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble()
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble())
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble())
        oTradeCondition.ConditionMet = oReader.ReadBoolean()
        oTradeCondition.Satisfied = oReader.ReadBoolean()

        ' NextStep is taken as a raw Int32; nothing here checks it against the plan's step count.
        oTradeCondition.NextStep = oReader.ReadInt32()

    End Sub
End Module
