' Upgrades a DAO database through two schema versions, rewriting the binary blobs stored in its
' rows along the way. UpdateTo2010PR3J adds an ID column to the position tables. It then
' re-encodes every position, order and confirmation blob by reading the old layout and writing the
' new one. After that it drops all indexes and the per-symbol columns, rebuilds composite primary
' keys and stamps the Version table. UpdateTo2010PR3K re-encodes each trade plan blob through the
' PR3K plan, step and condition readers, prunes the Ini table and stamps the version. The order
' inside each step matters: IDs are filled before the primary keys that include them are created,
' and indexes are dropped before the columns they may cover.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo
Imports QuariRex
Imports QuariRex.CBinaryUtils
Imports QuariRex.CDBUtils
Imports QuariRex.CBrokerUtils
Imports PelviLix.modDBUtils
Imports LanbeRa

Partial Module modDBUpdates
    '************************************************************************************
    'Update to 2010 PR3J
    '************************************************************************************
    Private Sub UpdateTo2010PR3J(oDatabase As dao.Database, ByRef sVersion As String)
        Dim sSQL As String
        Dim oTableDef As dao.TableDef

        ' ProcessMajor is set to the translated caption here and reset to an empty string at the
        ' end of this method.
        goProcess.ProcessMajor = TL("Updating Positions and Orders Structure.")

        ' sVersion is ByRef, so the caller sees the new version; the same value is written into
        ' the Version table at the end.
        sVersion = "2010 PR3J"

        ' Refreshing makes the TableDefs collection reflect the schema as left by earlier update
        ' steps before fields are added.
        oDatabase.TableDefs.Refresh()
        oTableDef = oDatabase.TableDefs("HistoricalPositions")
        ' The new ID column starts empty; UpdatePositions2010PR3J fills it row by row, and it
        ' later becomes part of the primary key.
        CreateDBField(oTableDef, "ID", dao.DataTypeEnum.dbText, False, "")
        SetDBFieldDescription(oTableDef.Fields("ID"), "The Unique ID of the position.")
        oTableDef = oDatabase.TableDefs("OpenPositions")
        CreateDBField(oTableDef, "ID", dao.DataTypeEnum.dbText, False, "")
        SetDBFieldDescription(oTableDef.Fields("ID"), "The Unique ID of the position.")

        ' Each pair covers the open and historical tables. All six passes must run before the
        ' column drops and key creation below, because they read only the blobs and must populate
        ' ID first.
        UpdatePositions2010PR3J(oDatabase, False)
        UpdatePositions2010PR3J(oDatabase, True)
        UpdateOrders2010PR3J(oDatabase, False)
        UpdateOrders2010PR3J(oDatabase, True)
        UpdateConfirmations2010PR3J(oDatabase, False)
        UpdateConfirmations2010PR3J(oDatabase, True)

        ' Every existing index on the four tables is dropped, so no index still references a
        ' column dropped below, and the new primary keys replace them.
        Dim oIndex As dao.Index
        With oDatabase.TableDefs("HistoricalPositions")
            For Each oIndex In .Indexes
                sSQL = "Drop Index " & oIndex.Name & " On [HistoricalPositions]"
                oDatabase.Execute(sSQL)
            Next
        End With
        With oDatabase.TableDefs("OpenPositions")
            For Each oIndex In .Indexes
                sSQL = "Drop Index " & oIndex.Name & " On [OpenPositions]"
                oDatabase.Execute(sSQL)
            Next
        End With
        With oDatabase.TableDefs("HistoricalOrders")
            For Each oIndex In .Indexes
                sSQL = "Drop Index " & oIndex.Name & " On [HistoricalOrders]"
                oDatabase.Execute(sSQL)
            Next
        End With
        With oDatabase.TableDefs("OpenOrders")
            For Each oIndex In .Indexes
                sSQL = "Drop Index " & oIndex.Name & " On [OpenOrders]"
                oDatabase.Execute(sSQL)
            Next
        End With

        ' The dropped column lists differ per table: only HistoricalPositions loses EntryDate, and
        ' only HistoricalOrders loses Event.
        sSQL = "Alter Table [HistoricalPositions] Drop [Symbol], [Country], [Exchange], [SymbolType], [EntryDate], [Periodicity], [Compression]"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [OpenPositions] Drop [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression]"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [HistoricalOrders] Drop [Symbol], [Country], [Exchange], [SymbolType], [Date], [Event], [Periodicity], [Compression]"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [OpenOrders] Drop [Symbol], [Country], [Exchange], [SymbolType], [Date], [Periodicity], [Compression]"
        oDatabase.Execute(sSQL)

        ' Adding the primary key fails if two rows share the same Brokerage, ID and AccountName,
        ' so the IDs written by the position pass must be distinct within each brokerage and
        ' account.
        sSQL = "Alter Table [HistoricalPositions] Add Primary Key ([Brokerage], [ID], [AccountName]) PrimaryKey"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [OpenPositions] Add Primary Key ([Brokerage], [ID], [AccountName]) PrimaryKey"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [HistoricalOrders] Add Primary Key ([Brokerage], [OrderNumber], [AccountName]) PrimaryKey"
        oDatabase.Execute(sSQL)
        sSQL = "Alter Table [OpenOrders] Add Primary Key ([Brokerage], [OrderNumber], [AccountName]) PrimaryKey"
        oDatabase.Execute(sSQL)

        ' The Update has no Where clause, so every row of Version gets the new number; SQLFixup is
        ' applied to the value before it is embedded in the quoted literal.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' Converts each row's old-format position blob into the position-manager format. Each row
    ''' becomes a manager holding exactly one position, and the manager's ID is copied into the ID
    ''' column created by the caller. A dynaset is opened because the rows are edited in place.
    ''' </summary>
    Private Sub UpdatePositions2010PR3J(oDatabase As dao.Database, bHistorical As Boolean)
        Dim oPosition As IPosition
        Dim oPositionMgr As IPositionManager
        Dim oStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim oReader As BinaryReader
        Dim oRst As dao.Recordset
        Dim sSQL As String
        Dim sTable As String

        If bHistorical = True Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If
        sSQL = "Select [ID], [PositionData] From [" & sTable & "]"
        oRst = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Do While oRst.EOF = False
            oReader = ReadBinaryData(oRst.Fields("PositionData"))
            oPosition = PositionFromBinary2010PR3J(oReader)
            oReader.Close()
            oReader = Nothing
            ' CreatePosition builds a manager from the decoded position, and the position is then
            ' added to it, so the manager written below holds this single position.
            oPositionMgr = CreatePosition(oPosition)
            oPositionMgr.AddPosition(oPosition)
            oStream = New MemoryStream
            oWriter = New BinaryWriter(oStream)
            ' The manager is serialized into the memory stream first; the stream's contents are
            ' then handed to AppendBinaryData inside the Edit/Update pair together with the new
            ' ID.
            PositionManagerToBinary20103J(oPositionMgr, oWriter)
            oRst.Edit()
            oRst.Fields("ID").Value = oPositionMgr.ID
            AppendBinaryData(oStream, oRst.Fields("PositionData"))
            oRst.Update()
            ' Closing the BinaryWriter also closes the underlying MemoryStream, so this has to
            ' come after AppendBinaryData has used the stream.
            oWriter.Close()
            oStream = Nothing
            oWriter = Nothing
            oRst.MoveNext()
        Loop
        oRst.Close()
        oRst = Nothing
    End Sub
    Private Function PositionFromBinary2010PR3J(oReader As BinaryReader) As IPosition
        ' **DESCRIPTION:
        ' Extracts position detail from binary stream.

        ' **PARAMETERS:
        ' oReader - Binary reader
        ' Returns the position

        Dim nOtherIndex As Integer
        ' The old layout is read strictly in order, and every field must be consumed even if it is
        ' no longer kept, or all later reads drift out of alignment.
        Dim nIndex As Int32
        Dim nPosTranCount As Integer
        Dim oPosTran As IPosition.TypePositionTransaction

        Dim oPosition As IPosition = New CPosition

        ' The leading Int16 version number is read only to advance the stream; its value is not
        ' used.
        nOtherIndex = oReader.ReadInt16     ' Version

        oPosition.AccountName = StringFromBinary(oReader)
        oPosition.Symbol = StringFromBinary(oReader)
        oPosition.Country = StringFromBinary(oReader)
        oPosition.Exchange = StringFromBinary(oReader)
        oPosition.SymbolType = oReader.ReadInt16

        ' The old layout has no underlyer fields, so the underlyer identity is copied from the
        ' position's own symbol, country, exchange and type.
        oPosition.UnderlyerSymbol = oPosition.Symbol                        ' 2010PR3F
        oPosition.UnderlyerCountry = oPosition.Country                      ' 2010PR3F
        oPosition.UnderlyerExchange = oPosition.Exchange                    ' 2010PR3F
        oPosition.UnderlyerSymbolType = oPosition.SymbolType                ' 2010PR3F

        oPosition.Periodicity = oReader.ReadInt16
        oPosition.Compression = oReader.ReadInt16

        ' <-- Removed from struct 2010PR3J
        oPosition.BarEntryDate = Date.FromOADate(oReader.ReadDouble)
        ' Both bar dates are stored as OLE Automation doubles and are still read here so the entry
        ' and exit dates that follow are found at the right offset.
        oPosition.BarExitDate = Date.FromOADate(oReader.ReadDouble)
        ' -->

        oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble)
        oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble)

        oPosition.CloseableQuantity = oReader.ReadSingle
        oPosition.PendingBuyQuantity = oReader.ReadSingle
        oPosition.PendingSellQuantity = oReader.ReadSingle

        ' The aggregate is derived, not read; for example, 100 closeable plus 20 pending buy minus
        ' 50 pending sell gives 70.
        oPosition.AggregateQuantity = oPosition.CloseableQuantity + oPosition.PendingBuyQuantity - oPosition.PendingSellQuantity       ' 2010PR3F

        ' <-- Changed in struct 2010PR3J
        oPosition.PriceFactor = oReader.ReadDouble

        oPosition.Margin = oReader.ReadDouble

        oPosition.EntryPrice = oReader.ReadDouble
        oPosition.ExitPrice = oReader.ReadDouble

        oPosition.CurrentPL = oReader.ReadDouble
        oPosition.RealizedPL = oReader.ReadDouble
        oPosition.CurrentCommission = oReader.ReadDouble

        oPosition.LastPrice = oReader.ReadDouble
        oPosition.Advisor = oReader.ReadInt32
        oPosition.Memo = StringFromBinary(oReader)

        ' The transaction list is an Int32 count followed by that many records, each made of a
        ' string, an OA date double, two Int16 codes, a Single quantity and three doubles for
        ' price, commission and amount.
        nPosTranCount = oReader.ReadInt32   ' 2010PR3F
        For nIndex = 0 To nPosTranCount - 1 ' 2010PR3F
            oPosTran.sOrderNumber = StringFromBinary(oReader)
            oPosTran.dTransDate = DateTime.FromOADate(oReader.ReadDouble)
            oPosTran.nOrderAction = oReader.ReadInt16
            oPosTran.nOrderType = oReader.ReadInt16
            oPosTran.fQuantity = oReader.ReadSingle
            oPosTran.dPrice = oReader.ReadDouble
            oPosTran.dCommission = oReader.ReadDouble
            oPosTran.dAmount = oReader.ReadDouble
            ' The same structure variable is reused on every iteration. Each record is passed to
            ' AddTransaction with False for the flag argument and dFees, which is not part of the
            ' stored record.
            oPosition.AddTransaction(oPosTran.sOrderNumber, oPosTran.dTransDate, oPosTran.nOrderAction, oPosTran.nOrderType, False, oPosTran.fQuantity, oPosTran.dPrice, oPosTran.dCommission, oPosTran.dFees, oPosTran.dAmount)    ' 2010PR3F
        Next                                ' 2010PR3F

        ' Only contract-type positions carry a trailing option block, which COption.FromBinary
        ' consumes from the same reader.
        If oPosition.SymbolType = enuSymbolType.ssContract Then
            oPosition.OptionContract = New COption
            oPosition.OptionContract.FromBinary(oReader)
        End If

        Return oPosition

    End Function
    Private Sub PositionManagerToBinary20103J(oPositionMgr As IPositionManager, oWriter As BinaryWriter)
        ' **DESCRIPTION:
        ' Dumps position collection object to binary stream.

        ' **PARAMETERS:
        ' oPositionMgr - Position manager
        ' oWriter - Binary stream

        Dim nIndex As Int32
        Dim oPositions As List(Of IPosition)

        ' The manager format is ID, account, symbol, country and exchange as strings, then the
        ' symbol type as Int16, then an Int32 position count and each position in list order.
        StringToBinary(oPositionMgr.ID, oWriter)
        StringToBinary(oPositionMgr.AccountName, oWriter)
        StringToBinary(oPositionMgr.Symbol, oWriter)
        StringToBinary(oPositionMgr.Country, oWriter)
        StringToBinary(oPositionMgr.Exchange, oWriter)
        ' CShort forces a two-byte write so the field matches the Int16 reads used for symbol
        ' types elsewhere.
        oWriter.Write(CShort(oPositionMgr.SymbolType))

        oPositions = oPositionMgr.Positions
        ' Count is an Integer, so this writes a four-byte count that an Int32 read can recover.
        oWriter.Write(oPositions.Count)
        For nIndex = 0 To oPositions.Count - 1
            PositionToBinary2010PR3J(oPositions(nIndex), oWriter)
        Next

    End Sub
    ''' <summary>
    ''' Re-encodes every order blob in the open or historical confirmation table, using the same
    ''' steps as UpdateOrders2010PR3J; only OrderData is selected and rewritten.
    ''' </summary>
    Private Sub UpdateConfirmations2010PR3J(oDatabase As dao.Database, bHistorical As Boolean)
        Dim oOrder As IOrder
        Dim oAccount As IAccount
        Dim sSQL As String
        Dim sTable As String
        Dim oRst As dao.Recordset
        Dim oStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim oReader As BinaryReader

        If bHistorical = True Then
            sTable = "HistoricalConfirmations"
        Else
            sTable = "OpenConfirmations"
        End If
        sSQL = "Select [OrderData] From [" & sTable & "] "
        oRst = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Do While oRst.EOF = False
            oReader = ReadBinaryData(oRst.Fields("OrderData"))
            oOrder = OrderFromBinary2010PR3J(oReader, oAccount)
            oReader.Close()
            oReader = Nothing
            ' The bar dates just read from the blob are overwritten with the order and execution
            ' dates before the order is written back in the new layout.
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate
            oStream = New MemoryStream
            oWriter = New BinaryWriter(oStream)
            OrderToBinary2010PR3J(oOrder, oAccount, oWriter)
            oRst.Edit()
            AppendBinaryData(oStream, oRst.Fields("OrderData"))
            oRst.Update()
            oWriter.Close()
            oStream = Nothing
            oWriter = Nothing
            oRst.MoveNext()
        Loop
        oRst.Close()
        oRst = Nothing
    End Sub
    ''' <summary>
    ''' Re-encodes every order blob in the open or historical orders table. Each row is decoded with
    ''' OrderFromBinary2010PR3J, its bar dates are reset from the order dates, and it is written
    ''' back through OrderToBinary2010PR3J.
    ''' </summary>
    Private Sub UpdateOrders2010PR3J(oDatabase As dao.Database, bHistorical As Boolean)
        Dim oOrder As IOrder
        Dim oAccount As IAccount
        Dim sSQL As String
        Dim sTable As String
        Dim oRst As dao.Recordset
        Dim oStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim oReader As BinaryReader

        If bHistorical = True Then
            sTable = "HistoricalOrders"
        Else
            sTable = "OpenOrders"
        End If
        sSQL = "Select [OrderData] From [" & sTable & "] "
        oRst = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Do While oRst.EOF = False
            oReader = ReadBinaryData(oRst.Fields("OrderData"))
            oOrder = OrderFromBinary2010PR3J(oReader, oAccount)
            oReader.Close()
            oReader = Nothing
            ' For example, an order with OrderDate 10:00 and ExecutionDate 10:05 leaves here with
            ' BarSubmittedDate 10:00 and BarExecutedDate 10:05, whatever bar dates the old blob
            ' held.
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate
            oStream = New MemoryStream
            oWriter = New BinaryWriter(oStream)
            OrderToBinary2010PR3J(oOrder, oAccount, oWriter)
            oRst.Edit()
            AppendBinaryData(oStream, oRst.Fields("OrderData"))
            oRst.Update()
            oWriter.Close()
            oStream = Nothing
            oWriter = Nothing
            oRst.MoveNext()
        Loop
        oRst.Close()
        oRst = Nothing
    End Sub
    ''' <summary>
    ''' Decodes the old order layout in fixed order. Unlike the position layout, it has no leading
    ''' version number. Underlyer fields are filled from the order's own symbol identity.
    ''' </summary>
    Private Function OrderFromBinary2010PR3J(oReader As BinaryReader, ByRef oAccount As IAccount) As IOrder
        ' **DESCRIPTION:
        ' Extracts order details from binary stream.

        ' **PARAMETERS:
        ' oReader - Binary reader
        ' Returns the order

        Dim oOrder As IOrder = New COrder

        oOrder.AccountName = StringFromBinary(oReader)
        oOrder.Symbol = StringFromBinary(oReader)
        oOrder.Country = StringFromBinary(oReader)
        oOrder.Exchange = StringFromBinary(oReader)
        oOrder.SymbolType = oReader.ReadInt16

        oOrder.UnderlyerSymbol = oOrder.Symbol                              ' 2010PR3F
        oOrder.UnderlyerCountry = oOrder.Country                            ' 2010PR3F
        oOrder.UnderlyerExchange = oOrder.Exchange                          ' 2010PR3F
        oOrder.UnderlyerSymbolType = oOrder.SymbolType                      ' 2010PR3F

        oOrder.Periodicity = oReader.ReadInt16
        oOrder.Compression = oReader.ReadInt16

        ' OrderNumber is the value that the new HistoricalOrders and OpenOrders primary keys are
        ' built on.
        oOrder.OrderNumber = StringFromBinary(oReader)
        oOrder.Token = StringFromBinary(oReader)        ' 2010PR3F
        oOrder.Message = StringFromBinary(oReader)
        oOrder.Route = StringFromBinary(oReader)
        oOrder.OrderClass = oReader.ReadInt16
        oOrder.OrderAction = oReader.ReadInt16
        oOrder.OrderType = oReader.ReadInt16
        oOrder.OrderEvent = oReader.ReadInt16
        oOrder.TimeInForce = oReader.ReadInt16
        oOrder.TimeLimit = oReader.ReadInt32

        ' Booleans occupy one byte each in the stream, so the Acknowledged and Submitted flags
        ' must be read with ReadBoolean to keep later offsets right.
        oOrder.Acknowledged = oReader.ReadBoolean

        ' <-- Removed from structure 2010PR3J
        oOrder.BarExecutedDate = Date.FromOADate(oReader.ReadDouble)
        ' These bar dates are still consumed to keep alignment, but both callers replace them with
        ' OrderDate and ExecutionDate straight afterwards.
        oOrder.BarSubmittedDate = Date.FromOADate(oReader.ReadDouble)
        ' -->
        oOrder.OrderDate = Date.FromOADate(oReader.ReadDouble)
        oOrder.ExecutionDate = Date.FromOADate(oReader.ReadDouble)
        oOrder.OrderAtTime = Date.FromOADate(oReader.ReadDouble)

        oOrder.ExecutionPrice = oReader.ReadDouble

        ' <-- Changed in structure 2010PR3J
        oOrder.PriceFactor = oReader.ReadDouble

        oOrder.Margin = oReader.ReadDouble

        oOrder.LastPrice = oReader.ReadDouble
        oOrder.LimitPrice = oReader.ReadDouble
        oOrder.StopPrice = oReader.ReadDouble

        oOrder.Quantity = oReader.ReadSingle
        oOrder.QuantityFilled = oReader.ReadSingle

        oOrder.Commission = oReader.ReadDouble

        oOrder.Submitted = oReader.ReadBoolean

        ' As with positions, contract orders end with an option block read by COption.FromBinary;
        ' other symbol types end after Submitted.
        If oOrder.SymbolType = enuSymbolType.ssContract Then
            oOrder.OptionContract = New COption
            oOrder.OptionContract.FromBinary(oReader)
        End If

        Return oOrder

    End Function
    '************************************************************************************
    'Update to 2010 PR3K
    '************************************************************************************
    Private Sub UpdateTo2010PR3K(oDatabase As dao.Database, oOTUtility As IOTUtility, ByRef sVersion As String)
        ' Unlike the PR3J step, this step changes no table structure; it only rewrites trade plan
        ' blobs and prunes the Ini table.
        Dim sSQL As String

        sVersion = "2010 PR3K"

        'Changes:
        ' 1. Update Trade Plans (Add Broker Stop)
        ' 2. Updated TradePlan structure to include InitialQuantity

        UpdateActivePlans2010PR3K(oDatabase, oOTUtility)

        ' Every Ini row outside the three named sections is deleted, so settings stored under any
        ' other section do not survive this upgrade.
        sSQL = "Delete From [Ini] Where [Section] <> 'Brokerage Settings' And [Section] <> 'TradePlans' And [Section] <> 'Default'"
        oDatabase.Execute(sSQL)

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        ' ProcessMajor is reset here even though this method never sets it.
        goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' Rewrites every trade plan blob in the TradePlans table. The plan's account and symbol
    ''' identity come from the row's columns rather than the blob, and these are passed into the
    ''' reader along with the blob contents.
    ''' </summary>
    Private Sub UpdateActivePlans2010PR3K(oDatabase As dao.Database, oOTUtility As IOTUtility)
        Dim oRst As dao.Recordset
        Dim sSQL As String
        Dim oTradePlan As ITradePlan
        Dim oReader As BinaryReader
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim slSymbolsPlans As New SortedList

        sSQL = "Select * From [TradePlans]"
        oRst = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Do While oRst.EOF = False
            sAccountName = oRst.Fields("AccountName").Value
            sSymbol = oRst.Fields("Symbol").Value
            sCountry = oRst.Fields("Country").Value
            sExchange = oRst.Fields("Exchange").Value
            nSymbolType = oRst.Fields("SymbolType").Value
            nPeriodicity = oRst.Fields("Periodicity").Value
            nCompression = oRst.Fields("Compression").Value
            oReader = ReadBinaryData(oRst.Fields("TradePlanData"))
            ' Rows whose blob yields no reader are left unchanged but still advanced past, so the
            ' loop always ends.
            If oReader Is Nothing = False Then
                oTradePlan = New CTradePlan
                TradePlanFromBinary2010PR3K(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
                oReader.Close()
                oRst.Edit()
                ' Passing True makes the writer store the re-encoded plan into the field inside
                ' the Edit/Update pair.
                TradePlanToBinary2010PR3K(oTradePlan, True, oRst.Fields("TradePlanData"))
                oRst.Update()
            End If
            oRst.MoveNext()
        Loop
        oRst.Close()

    End Sub
    ' Trade Plan structure 2010PR3K
    Friend Sub TradePlanFromBinary2010PR3K(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Int16, oOTUtility As IOTUtility, oReader As BinaryReader, ByRef oTradePlan As ITradePlan)
        ' **Description: Create new trade plan object from binary stream.
        ' **Arguments:
        '   oReader (BinaryReader) - Binary stream
        '   oTradePlan (CTradePlan) - New trade plan object

        Dim nStepCount As Integer
        ' Identity fields come from the caller, and the blob is read in order: template target,
        ' base, one skipped Boolean, state flags and dates, step indexes, initial quantity, then
        ' the steps.
        Dim nStepIndex As Integer
        Dim oTradeStep As ITradeStep

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        ' TradePlanBase uses BinaryReader.ReadString, which expects the length-prefixed string
        ' format BinaryWriter.Write(String) produces, unlike the one-byte-length names inside
        ' conditions.
        oTradePlan.TemplateTarget = oReader.ReadInt16   ' 2010PR3K
        oTradePlan.TradePlanBase = oReader.ReadString   ' 2010PR3K

        ' This Boolean is read and discarded so that Started is found at the next byte.
        oReader.ReadBoolean()

        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32

        oTradePlan.InitialQuantity = oReader.ReadSingle     ' 2010PR3K

        ' The step count is an Int32; zero or a negative value adds no steps.
        nStepCount = oReader.ReadInt32
        For nStepIndex = 0 To nStepCount - 1
            oTradeStep = New CTradeStep
            TradeStepFromBinary2010PR3K(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next

    End Sub
    ''' <summary>
    ''' With bAppendData False the plan is still serialized into a memory stream, but nothing is
    ''' stored in the field; the writer and its stream are closed in both cases.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3K(ByRef oTradePlan As ITradePlan, bAppendData As Boolean, oField As dao.Field)
        ' **Description: Converts a trade plan object to binary.  This structure stores the UDT string names, and parameters
        '   that do not receive a name, as a fixed length string.  During scanning, when possible, we resolve the UDT name to 
        '   an ID and corresponding compiled primative (or compiled CalcInstance).
        ' **Arguments: oField - Database field

        Dim oStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oStream)

        TradePlanToBinary2010PR3K(oTradePlan, oWriter)
        If bAppendData = True Then
            AppendBinaryData(oStream, oField)
        End If
        oWriter.Close()
    End Sub
    ' Trade step structure 2010PR3K
    Private Sub TradeStepFromBinary2010PR3K(oReader As BinaryReader, oOTUtility As IOTUtility, ByRef oTradeStep As ITradeStep)
        ' **Description: Reads a trade step object from binary stream.
        ' **Arguments:
        '   oReader (BinaryReader) - Binary stream
        '   oTradeStep (CTradeStep) - New trade step object

        Dim nCount As Integer
        ' A step is two Booleans, two OA date doubles, an Int32 condition count and then that many
        ' conditions.
        Dim nIndex As Integer

        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

        Dim oTradeCondition As ITradeCondition

        nCount = oReader.ReadInt32
        For nIndex = 0 To nCount - 1
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3K(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next

    End Sub
    ''' <summary>
    ''' Writes the same step layout that TradeStepFromBinary2010PR3K reads. Disabled conditions are
    ''' left out, so a condition that the reader demoted to tcDisabled disappears on the next save.
    ''' </summary>
    Private Sub TradeStepToBinary2010PR3K(oTradeStep As ITradeStep, oWriter As BinaryWriter)
        ' **Description: Writes a trade step object to binary stream.  Stores only the UDT names and string parameters.
        ' **Arguments:
        '   oWriter (BinaryWriter) - Binary stream

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        Dim oTradeCondition As ITradeCondition
        Dim nCount As Integer = 0

        ' The count is written before the records, so a first pass counts the conditions that will
        ' be written. For example, three conditions with one disabled write a count of 2 followed
        ' by two records.
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.tcDisabled Then nCount += 1
        Next oTradeCondition
        oWriter.Write(nCount)
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcDisabled Then Continue For
            TradeConditionToBinary2010PR3K(oTradeCondition, oWriter)
        Next oTradeCondition

    End Sub
    ' Trade condition structure 2010PR3K
    Private Sub TradeConditionFromBinary2010PR3K(oReader As BinaryReader, oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)
        ' **Description: Reads a trade condition object from binary stream.
        ' **Arguments:
        '   oReader (BinaryReader) - Binary stream
        '   oTradeCondition (CTradeCondition) - New trade condition object

        Dim nIndex As Integer
        ' A condition is type and virtual type as Int16, a skipped Int32, an optional order list,
        ' an optional stop block, then a fixed trailer read for every type.
        Dim sName As String
        Dim sParamName As String

        ' The list is keyed by stop short name, and the matching value is passed to CreateStop
        ' when a stored stop name is found in it.
        Dim oSDKlist As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.tlStopsShortName)

        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16     ' 2010PR3J

        ' This Int32 is read only to advance past it; nothing keeps its value.
        oReader.ReadInt32()  ' Trigger Order ID                         ' 2012.01.22

        ' Broker conditions carry an order list just as order-entry conditions do, stored as an
        ' Int32 count followed by order details.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcOrderEntry Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcBroker Then      ' 2012.01.12: Broker implies order entry
            Dim oOrder As ITradePlanOrder
            Dim nOrderCount As Int32


            nOrderCount = oReader.ReadInt32
            For nIndex = 0 To nOrderCount - 1
                oOrder = New CTradePlanOrder
                OrderDetailsFromBinary2010PR3K(oReader, oOrder)
                oTradeCondition.Orders.Add(oOrder)
            Next
        End If

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcTradeManagement Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcBroker Then          ' 2012.01.12: Broker implies trade management

            ' Only conditions with no virtual type carry a stop block; any other virtual type goes
            ' straight to the trailer.
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.viNone Then ' 2010PR3J

                Dim nlen As Int32
                Dim nCount2 As Int32
                Dim fValue As Single

                ' Names in the stop block are a single length byte followed by that many
                ' characters, so a stored name holds at most 255 characters.
                nlen = oReader.ReadByte         ' 2010PR3H
                sName = New String(oReader.ReadChars(nlen))     ' 2010PR3H
                nCount2 = oReader.ReadInt32

                ' A name that is not in the SDK list creates no stop here, so such a condition
                ' ends up in the demotion branch below.
                If oSDKlist.ContainsKey(sName) = True Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKlist.Item(sName)))        ' 2010PR3J
                End If

                ' Stored parameters are applied by position. A value is kept only when its stored
                ' name matches the stop's parameter name at the same index, ignoring case;
                ' mismatched values are read and dropped.
                If oTradeCondition.Stop Is Nothing = False AndAlso oTradeCondition.Stop.Compiled = True Then
                    For nIndex = 0 To nCount2 - 1
                        nlen = oReader.ReadByte         ' 2010PR3H
                        sParamName = New String(oReader.ReadChars(nlen))         ' 2010PR3H
                        fValue = oReader.ReadSingle
                        If StrComp(sParamName, oTradeCondition.Stop.ParameterName(nIndex), vbTextCompare) = 0 Then
                            oTradeCondition.Stop.ParameterValue(nIndex) = fValue
                        End If
                    Next
                    ' These three fields follow the parameters only when a compiled stop was
                    ' created; the other branch skips the same Int32, Boolean and Int16 widths.
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32        ' 2010PR3J
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean        ' 2010PR3J
                    oTradeCondition.Stop.Unit = oReader.ReadInt16        ' 2010PR3J
                Else
                    ' Without a usable compiled stop, a broker condition keeps its orders as a
                    ' plain order-entry condition, and a trade-management condition becomes
                    ' disabled.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcBroker Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcOrderEntry
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.tcDisabled
                    End If
                    ' Bypass parameter values
                    For nIndex = 0 To nCount2 - 1
                        ' Parameter names and values are still consumed here so the reader stays
                        ' aligned for the trailer.
                        nlen = oReader.ReadByte         ' 2010PR3H
                        sParamName = New String(oReader.ReadChars(nlen))         ' 2010PR3H
                        fValue = oReader.ReadSingle
                    Next
                    ' These reads mirror EntryCalcOption, UseClosePrice and Unit so the trailer
                    ' starts at the same offset in both branches.
                    oReader.ReadInt32()       ' 2017.06.26
                    oReader.ReadBoolean()     ' 2017.06.26
                    oReader.ReadInt16()       ' 2017.06.26
                End If


            End If
        End If
        ' 2012.01.12 VBA relocated outside of tradeManagement scope

        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        ' The trailer starting with ModifiedEntry is read for every condition type, whichever of
        ' the blocks above were present.
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        ' VBARule is length-prefixed like TradePlanBase and is followed by two one-byte flags that
        ' end the condition.
        oTradeCondition.VBARule = oReader.ReadString   ' 2010PR3K

        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean     ' 2016.04.17
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean     ' 2016.04.17

    End Sub

End Module
