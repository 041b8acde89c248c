' Upgrades a DAO brokerage database one release at a time. Each UpdateTo routine sets sVersion,
' changes tables, columns or stored binary data, and then writes that version string to the
' [Version] table as its last step, so a failure part way leaves the older version number in
' place. Several routines show progress by setting goProcess.ProcessMajor at the start and
' clearing it at the end. The position upgrades read each PositionData blob with a reader for an
' older binary layout and write it back in a newer layout. UpdateTo2008PR2B and UpdateTo2008PR3M
' add columns to the Fulcrums table that UpdateTo2008PR1A creates, so they need that routine to
' have run first.
Imports System.IO

Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.modMain
Imports PelviLix.modDBUtils
Imports QuariRex
Imports QuariRex.CDBUtils

Partial Module modDBUpdates

#Region "Database Update To 2007PR4H"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2007 PR4H format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2007PR4H(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        ' Holds one key for each trade plan group already kept. Because rows arrive newest first,
        ' the first row seen for a key is the one that survives and every older duplicate is
        ' deleted.
        Dim vColl As New Specialized.StringCollection

        sVersion = "2007 PR4H"

        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim dDate As Date
        Dim nCompression As Short

        Dim sQuery As String
        Dim sKey As String

        Dim sBroker As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim sAccount As String

        Dim oTable As dao.TableDef
        Dim oIndex As dao.Index
        Dim oRecordset As dao.Recordset

        ' Inactive plans are removed first so that only active rows remain. Without this, an
        ' inactive row that shares the eight key columns with an active one would make the primary
        ' key added at the end of this routine fail.
        sQuery = "Delete From [TradePlans] Where [Active] = 0"
        oDatabase.Execute(sQuery)

        ' The descending StartDate order means the first row met for each key is the most recent
        ' plan, and that row is the one that is kept.
        sQuery = "Select * From [TradePlans] Where [Active] = -1 Order By [StartDate] Desc"

        oRecordset = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)

        Do Until oRecordset.EOF

            sBroker = oRecordset.Fields("Brokerage").Value
            sSymbol = oRecordset.Fields("Symbol").Value
            sCountry = oRecordset.Fields("Country").Value
            sExchange = oRecordset.Fields("Exchange").Value
            nSymbolType = oRecordset.Fields("SymbolType").Value
            nPeriodicity = oRecordset.Fields("Periodicity").Value
            nCompression = oRecordset.Fields("Compression").Value
            sAccount = oRecordset.Fields("AccountName").Value
            dDate = oRecordset.Fields("StartDate").Value

            ' Joins the eight columns that become the new primary key, with semicolons between
            ' them. For example, broker Paper, symbol ABC, country US, exchange NYSE and the
            ' numbers 1, 2 and 1 with account Main give "Paper;ABC;US;NYSE;1;2;1;Main".
            sKey = sBroker & ";" & sSymbol & ";" & sCountry & ";" & sExchange & ";" & _
                   CType(nSymbolType, Integer) & ";" & _
                   CType(nPeriodicity, Integer) & ";" & _
                   CType(nCompression, Integer) & ";" & _
                   sAccount

            ' A key not yet seen marks the newest row of its group. Later rows with the same key
            ' are skipped, because the delete below has already removed them.
            If Not vColl.Contains(sKey) Then

                ' Deletes every row of the group except the one with this row's StartDate.
                ' SQLFixup prepares the text values for the literal SQL, and the date is written
                ' as a #...# literal, which Jet reads in US month/day order.
                sQuery = "Delete From [TradePlans]" & _
                         " Where [Brokerage] = '" & SQLFixup(sBroker) & "' AND" & _
                         "       [Symbol] = '" & SQLFixup(sSymbol) & "' AND" & _
                         "       [Country] = '" & SQLFixup(sCountry) & "' AND" & _
                         "       [Exchange] = '" & SQLFixup(sExchange) & "' AND" & _
                         "       [SymbolType] = " & CType(nSymbolType, Integer) & " AND" & _
                         "       [Periodicity] = " & CType(nPeriodicity, Integer) & " AND" & _
                         "       [Compression] = " & CType(nCompression, Integer) & " AND" & _
                         "       [AccountName] = '" & SQLFixup(sAccount) & "' AND" & _
                         "       [StartDate] <> #" & DateFormatToUS(dDate) & "#"

                oDatabase.Execute(sQuery)

                vColl.Add(sKey)

            End If

            oRecordset.MoveNext()

        Loop

        oRecordset.Close()

        ' All indexes must go before StartDate can be dropped, and the old primary key must go
        ' before a new one can be added.
        oTable = oDatabase.TableDefs("TradePlans")

        ' Get a fresh index collection
        oTable.Indexes.Refresh()

        ' The index names are copied to a separate collection first, because dropping indexes
        ' while enumerating oTable.Indexes would change the collection being walked.
        Dim vIndexNames As New Specialized.StringCollection
        For Each oIndex In oTable.Indexes
            vIndexNames.Add(oIndex.Name)
        Next

        For Each sIndexName As String In vIndexNames

            sQuery = "Drop Index [" & sIndexName & "] On [TradePlans]"
            oDatabase.Execute(sQuery)

            ' Get a fresh index collection
            oTable.Indexes.Refresh()

        Next

        ' Once duplicates are gone and StartDate is dropped, the remaining eight columns are
        ' unique per row. The new primary key, named PrimaryKey, is built over those columns.
        sQuery = "Alter Table [TradePlans] Drop [StartDate]"
        oDatabase.Execute(sQuery)

        sQuery = "Alter Table [TradePlans] Add Primary Key ([Brokerage], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [AccountName]) PrimaryKey"
        oDatabase.Execute(sQuery)

        '----------

        ' Update database version
        sQuery = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sQuery)

    End Sub

#End Region

#Region "Database Update To 2007PR4M"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2007 PR4M format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2007PR4M(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        ' TL supplies the progress text, which stays visible until it is cleared after the version
        ' is written.
        goProcess.ProcessMajor = TL("Updating Orders and Positions Structure.")

        sVersion = "2007 PR4M"

        '----------

        ' Positions

        ' Changed Account and Symbol types to Strings from ints
        ' Removed notion of leverage positions
        '  Changed position short/long and leverage short/long
        '   Into position sides
        '  Position structures of formats 4C-4M

        UpdatePositions4M(oDatabase, "Paper", False)
        ' Each call converts one broker's rows in either the open or the historical positions
        ' table. For MB Trading, only the open positions table is converted.
        UpdatePositions4M(oDatabase, "Paper", True)
        UpdatePositions4M(oDatabase, "Paper-LabMode", False)
        UpdatePositions4M(oDatabase, "Paper-LabMode", True)
        UpdatePositions4M(oDatabase, "Paper-GameMode", False)
        UpdatePositions4M(oDatabase, "Paper-GameMode", True)
        UpdatePositions4M(oDatabase, "MB Trading", False)

        '----------

        ' Update database version
        Dim sQuery As String = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sQuery)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Rewrites every PositionData blob of one broker in one table. Each blob is parsed with the 4M
    ''' layout by PositionFromBinary4M and written back with IPosition.ToBinary, in place, in the
    ''' same row.
    ''' </summary>
    Private Sub UpdatePositions4M(ByVal oDatabase As dao.Database, ByVal sBroker As String, ByVal bHistorical As Boolean)

        Dim sTable As String
        If bHistorical Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If

        Dim sQuery As String
        sQuery = "Select [PositionData] From [" & sTable & "]" & _
                 " Where [Brokerage] = '" & SQLFixup(sBroker) & "'"

        Dim oRecordset As dao.Recordset
        ' A dynaset is opened so that each row can be edited and updated in place as the loop
        ' reaches it.
        oRecordset = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do Until oRecordset.EOF

            Dim oReader As BinaryReader
            oReader = CDBUtils.ReadBinaryData(oRecordset.Fields("PositionData"))
            Dim pPosition As IPosition = PositionFromBinary4M(oReader)
            ' The reader over the old bytes is closed before the new bytes are written into the
            ' same field.
            oReader.Close()
            oReader = Nothing

            Dim oStream As New MemoryStream
            Dim oWriter As New BinaryWriter(oStream)
            pPosition.ToBinary(oWriter)

            ' The whole serialized stream is handed to AppendBinaryData between Edit and Update,
            ' so the new bytes are saved with this row's Update.
            oRecordset.Edit()
            CDBUtils.AppendBinaryData(oStream, oRecordset.Fields("PositionData"))
            oRecordset.Update()

            oWriter.Close()

            oStream = Nothing
            oWriter = Nothing

            oRecordset.MoveNext()

        Loop

        oRecordset.Close()

        oRecordset = Nothing

    End Sub

    ''' <summary>
    ''' Reads fields in the exact order of the 4M layout, and each read advances the reader. Reading
    ''' one field too many or too few shifts every value after it. Strings go through
    ''' CBinaryUtils.StringFromBinary, and dates are stored as OLE Automation doubles.
    ''' </summary>
    Private Function PositionFromBinary4M(ByVal oReader As BinaryReader) As IPosition

        Dim pPosition As IPosition = New CPosition

        pPosition.AccountName = CBinaryUtils.StringFromBinary(oReader)
        pPosition.Symbol = CBinaryUtils.StringFromBinary(oReader)
        pPosition.Country = CBinaryUtils.StringFromBinary(oReader)
        pPosition.Exchange = CBinaryUtils.StringFromBinary(oReader)
        pPosition.SymbolType = oReader.ReadInt16
        pPosition.Periodicity = oReader.ReadInt16
        pPosition.Compression = oReader.ReadInt16

        pPosition.BarEntryDate = Date.FromOADate(oReader.ReadDouble)
        pPosition.BarExitDate = Date.FromOADate(oReader.ReadDouble)

        pPosition.EntryDate = Date.FromOADate(oReader.ReadDouble)
        pPosition.ExitDate = Date.FromOADate(oReader.ReadDouble)

        pPosition.CloseableQuantity = oReader.ReadSingle
        pPosition.PendingBuyQuantity = oReader.ReadSingle
        pPosition.PendingSellQuantity = oReader.ReadSingle

        ' AggregateQuantity is not stored in this layout and is derived here. For example,
        ' closeable 100 plus pending buy 20 minus pending sell 50 gives 70.
        pPosition.AggregateQuantity = pPosition.CloseableQuantity + pPosition.PendingBuyQuantity - pPosition.PendingSellQuantity

        pPosition.PriceFactor = oReader.ReadDouble
        pPosition.Margin = oReader.ReadDouble

        pPosition.EntryPrice = oReader.ReadDouble
        pPosition.ExitPrice = oReader.ReadDouble
        ' This double is read and discarded only to keep the reader aligned with CurrentPL and the
        ' fields after it.
        oReader.ReadDouble()
        pPosition.CurrentPL = oReader.ReadDouble
        pPosition.RealizedPL = oReader.ReadDouble

        pPosition.CurrentCommission = oReader.ReadDouble
        pPosition.LastPrice = oReader.ReadDouble

        pPosition.Memo = CBinaryUtils.StringFromBinary(oReader)

        Dim nLoop As Integer
        ' The transaction count is an Int32 prefix. When it is zero, the loop runs from 0 to -1
        ' and adds no transactions.
        Dim nCount As Integer = oReader.ReadInt32

        ' uTrans is reused for every transaction. dFees is never read from this layout or assigned
        ' here, so the value passed for it is whatever uTrans already holds.
        Dim uTrans As IPosition.TypePositionTransaction

        For nLoop = 0 To nCount - 1

            uTrans.dTransDate = Date.FromOADate(oReader.ReadDouble)
            uTrans.nOrderAction = oReader.ReadInt16
            uTrans.nOrderType = oReader.ReadInt16
            uTrans.fQuantity = oReader.ReadSingle
            uTrans.dPrice = oReader.ReadDouble
            uTrans.dCommission = oReader.ReadDouble
            uTrans.dAmount = oReader.ReadDouble

            pPosition.AddTransaction("", uTrans.dTransDate, uTrans.nOrderAction, uTrans.nOrderType, False, uTrans.fQuantity, uTrans.dPrice, uTrans.dCommission, uTrans.dFees, uTrans.dAmount)

        Next nLoop

        Return pPosition

    End Function


#End Region

#Region "Database Update To 2008PR1A"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR1A format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR1A(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Brokerage Database Structure.")

        sVersion = "2008 PR1A"

        Dim sCmd As String

        ' Create Fulcrums table

        sCmd = "CREATE TABLE [Fulcrums] " & _
               "([FulcrumID]                COUNTER, " & _
               " [State]                    Int NOT NULL, " & _
               " [ArmedCondition]           Int NOT NULL, " & _
               " [ATRPeriods]               Int NOT NULL, " & _
               " [Broker]                   TEXT(255) NOT NULL, " & _
               " [Symbol]                   TEXT(50) NOT NULL, " & _
               " [Country]                  TEXT(50) NOT NULL, " & _
               " [Exchange]                 TEXT(50) NOT NULL, " & _
               " [SymbolType]               Int NOT NULL, " & _
               " [Periodicity]              Int NOT NULL, " & _
               " [Compression]              Int NOT NULL, " & _
               " [AccountName]              TEXT(255) NOT NULL, " & _
               " [AlwaysActive]             BIT NOT NULL, " & _
               " [Date1]                    Date NOT NULL, " & _
               " [Date2]                    Date NOT NULL, " & _
               " [DateActivated]            Date NOT NULL, " & _
               " [DateExpired]              Date NOT NULL, " & _
               " [FulcrumCushionActive]     BIT NOT NULL, " & _
               " [FulcrumCushion]           SINGLE NOT NULL, " & _
               " [FulcrumCushionUnit]       Int NOT NULL, " & _
               " [FulcrumUpperCushionLevel] SINGLE NOT NULL, " & _
               " [FulcrumLowerCushionLevel] SINGLE NOT NULL, " & _
               " [FulcrumLevel]             SINGLE NOT NULL, " & _
               " [PeriodsActive]            Int NOT NULL, " & _
               " [PeriodsRemaining]         Int NOT NULL, " & _
               " [Price1]                   SINGLE NOT NULL, " & _
               " [Price2]                   SINGLE NOT NULL, " & _
               " [InitialQuantity]          SINGLE NOT NULL, " & _
               " [TradeCondition]           Int NOT NULL, " & _
               " [TradePlan]                TEXT(255) NOT NULL, " & _
               " [TradeRule]                Int NOT NULL, " & _
               " [TradingCushionActive]     BIT NOT NULL, " & _
               " [TradingCushion]           SINGLE NOT NULL, " & _
               " [TradingCushionUnit]       Int NOT NULL, " & _
               " [TradingUpperCushionLevel] SINGLE NOT NULL, " & _
               " [TradingLowerCushionLevel] SINGLE NOT NULL, " & _
               " [ReActivateCount]          Int NOT NULL, " & _
               "Primary Key ([FulcrumID]))"

        ' CREATE TABLE fails if a Fulcrums table already exists, so this step can succeed only
        ' once per database. FulcrumID is a COUNTER (Jet autonumber) column and serves as the
        ' primary key.
        oDatabase.Execute(sCmd)

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2008PR2A"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR2A format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR2A(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Broker Settings Structure.")

        sVersion = "2008 PR2A"

        Dim oDef As dao.TableDef
        Dim sCmd As String

        ' The TableDefs collection is refreshed so that it reflects tables and columns changed by
        ' earlier SQL statements before a TableDef is fetched from it.
        oDatabase.TableDefs.Refresh()

        '----------

        ' Update the Brokers table

        oDef = oDatabase.TableDefs("Brokers")

        ' The new column starts empty in existing rows, so the update below sets it to 200 for
        ' every broker row already present.
        CreateDBField(oDef, "MaxLeverage", dao.DataTypeEnum.dbSingle, True, "")

        SetDBFieldDescription(oDef.Fields("MaxLeverage"), "Maximum leverage that can be used by open positions.")

        sCmd = "Update [Brokers] Set [MaxLeverage] = 200"
        oDatabase.Execute(sCmd)

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2008PR2B"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR2B format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR2B(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Fulcrums Structure.")

        sVersion = "2008 PR2B"

        Dim oDef As dao.TableDef
        Dim sCmd As String

        oDatabase.TableDefs.Refresh()

        '----------

        ' Update the Fulcrums table

        oDef = oDatabase.TableDefs("Fulcrums")

        ' Every existing fulcrum receives ArmedRule 0 from the update below, so no row is left
        ' without a value in the new column.
        CreateDBField(oDef, "ArmedRule", dao.DataTypeEnum.dbInteger, True, "")

        SetDBFieldDescription(oDef.Fields("ArmedRule"), "Rule that must be met before fulcrum is armed.")

        sCmd = "Update [Fulcrums] Set [ArmedRule] = 0"
        oDatabase.Execute(sCmd)

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2008PR2E"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR2E format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR2E(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Paper Accounts.")

        sVersion = "2008 PR2E"

        Dim sCmd As String
        Dim oLabSet As dao.Recordset
        Dim oSimulationSet As dao.Recordset

        ' Only the first Paper-LabMode account, if any, is used. When none exists, no account is
        ' added and only the version is written.
        sCmd = "Select [AccountData] From [Accounts] Where [Brokerage] = 'Paper-LabMode'"
        oLabSet = oDatabase.OpenRecordset(sCmd, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)

        If Not oLabSet.EOF Then

            Dim oReader As BinaryReader = CDBUtils.ReadBinaryData(oLabSet.Fields("AccountData"))

            ' The lab account is deserialized, renamed and serialized again. It is then inserted
            ' as a new Accounts row whose Brokerage and AccountName both hold the new name, and
            ' the original lab row is left unchanged.
            Dim pAccount As IAccount = New CAccount
            pAccount.FromBinary(oReader)

            pAccount.AccountName = "SimulationMode"
            ' AccountNumber is given the same value as AccountName, "SimulationMode".
            pAccount.AccountNumber = pAccount.AccountName

            Dim oStream As New MemoryStream
            Dim oWriter As New BinaryWriter(oStream)
            pAccount.ToBinary(oWriter)

            sCmd = "Select * From [Accounts]"
            ' The whole Accounts table is opened as a dynaset only so that AddNew can append the
            ' copied account.
            oSimulationSet = oDatabase.OpenRecordset(sCmd, dao.RecordsetTypeEnum.dbOpenDynaset)

            With oSimulationSet
                .AddNew()
                .Fields("Brokerage").Value = pAccount.AccountName
                .Fields("AccountName").Value = pAccount.AccountName
                CDBUtils.AppendBinaryData(oStream, .Fields("AccountData"))
                .Update()
                .Close()
            End With

            oSimulationSet = Nothing

        End If

        oLabSet.Close()

        oLabSet = Nothing

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2008PR3D"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR3D format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR3D(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        ' The settings store is opened on the brokerage database path with INITableName. Two
        ' sections are deleted, and the store is disposed before the DAO schema work begins.
        Dim pIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, INITableName)

        goProcess.ProcessMajor = TL("Updating Broker Settings Structure.")

        sVersion = "2008 PR3D"

        pIni.DeleteSection("frmBrokerageSettings")
        pIni.DeleteSection("tdbBrokers_Width")

        pIni.Dispose()

        Dim oDef As dao.TableDef
        Dim sCmd As String

        oDatabase.TableDefs.Refresh()

        '----------

        ' Update the Brokers table

        oDef = oDatabase.TableDefs("Brokers")

        ' Both new text columns are then set to 'Default' for every existing broker row by the two
        ' updates below.
        CreateDBField(oDef, "ForexSpotCode", dao.DataTypeEnum.dbText, True, "")
        CreateDBField(oDef, "ForexContributor", dao.DataTypeEnum.dbText, True, "")

        SetDBFieldDescription(oDef.Fields("ForexSpotCode"), "Default forex spot code for the broker.")
        SetDBFieldDescription(oDef.Fields("ForexContributor"), "Default forex contributor for the broker.")

        sCmd = "Update [Brokers] Set [ForexSpotCode] = 'Default'"
        oDatabase.Execute(sCmd)

        sCmd = "Update [Brokers] Set [ForexContributor] = 'Default'"
        oDatabase.Execute(sCmd)

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2008PR3M"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2008 PR3M format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2008PR3M(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Fulcrums Structure.")

        sVersion = "2008 PR3M"

        Dim oDef As dao.TableDef
        Dim sCmd As String

        oDatabase.TableDefs.Refresh()

        '----------

        ' Update the Fulcrums table

        oDef = oDatabase.TableDefs("Fulcrums")

        ' Existing fulcrums are set to False for the new flag by the update below.
        CreateDBField(oDef, "ArmWithinZone", dao.DataTypeEnum.dbBoolean, False, "")

        SetDBFieldDescription(oDef.Fields("ArmWithinZone"), "Flag that tells if to we should arm if the price is within the zone.")

        sCmd = "Update [Fulcrums] Set [ArmWithinZone] = False"
        oDatabase.Execute(sCmd)

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2009R1"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2009 R1 format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2009R1(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Paper Accounts.")

        sVersion = "2009 R1"

        Dim sCmd As String
        Dim oLabSet As dao.Recordset
        Dim oSimulationSet As dao.Recordset

        ' Follows the same copy steps as UpdateTo2008PR2E, but names the new account "Simulation"
        ' and resets its money figures before saving it.
        sCmd = "Select [AccountData] From [Accounts] Where [Brokerage] = 'Paper-LabMode'"
        oLabSet = oDatabase.OpenRecordset(sCmd, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)

        If Not oLabSet.EOF Then

            Dim oReader As BinaryReader = CDBUtils.ReadBinaryData(oLabSet.Fields("AccountData"))

            Dim pAccount As IAccount = New CAccount
            pAccount.FromBinary(oReader)

            pAccount.AccountName = "Simulation"
            pAccount.AccountNumber = pAccount.AccountName

            ' Opening balance, cash and equity all start at 50000. Buying power is set to 100000,
            ' which is twice the equity.
            pAccount.OpeningBalance = 50000
            pAccount.CurrentCash = 50000
            pAccount.CurrentEquity = 50000
            pAccount.CurrentBP = 100000

            ' The first transaction's amount is set to match the new opening balance of 50000.
            ' This requires the lab account to hold at least one transaction, because index 0 must
            ' exist.
            pAccount.Transactions(0).dAmount = 50000

            Dim oStream As New MemoryStream
            Dim oWriter As New BinaryWriter(oStream)
            pAccount.ToBinary(oWriter)

            sCmd = "Select * From [Accounts]"
            oSimulationSet = oDatabase.OpenRecordset(sCmd, dao.RecordsetTypeEnum.dbOpenDynaset)

            With oSimulationSet
                .AddNew()
                .Fields("Brokerage").Value = pAccount.AccountName
                .Fields("AccountName").Value = pAccount.AccountName
                CDBUtils.AppendBinaryData(oStream, .Fields("AccountData"))
                .Update()
                .Close()
            End With

            oSimulationSet = Nothing

        End If

        oLabSet.Close()

        oLabSet = Nothing

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2009PR2D"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2009 PR2D format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2009PR2D(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Database.")

        sVersion = "2009 PR2D"

        Dim sCmd As String

        sCmd = "CREATE TABLE [TPServerTrades] " & _
               "([TPKey]                    TEXT(255) NOT NULL, " & _
               " [CustNum]                  INT NOT NULL, " & _
               " [ClientOrderToken]         TEXT(255) NOT NULL, " & _
               " [ClientExecutedDate]       DATE NOT NULL, " & _
               " [ClientSymbol]             TEXT(255) NOT NULL, " & _
               " [ClientExchange]           TEXT(255) NOT NULL, " & _
               " [ClientSymbolType]         INT NOT NULL, " & _
               " [ClientQuantity]           INT NOT NULL, " & _
               " [ClientFillPrice]          FLOAT NOT NULL, " & _
               " [ClientOrderDescription]   TEXT(255) NOT NULL, " & _
               " [UserName]                 TEXT(255) NOT NULL, " & _
               " [MachineName]              TEXT(255) NOT NULL, " & _
               " [ServerOrderToken]         TEXT(255) NOT NULL, " & _
               " [ServerQuantity]           INT NOT NULL, " & _
               " [ServerExecutedDate]       DATE, " & _
               " [ServerFillPrice]          FLOAT, " & _
               "Primary Key ([TPKey], [CustNum], [ClientOrderToken]))"

        ' dbFailOnError makes Jet raise an error if the statement fails. The primary key spans
        ' TPKey, CustNum and ClientOrderToken. ServerExecutedDate and ServerFillPrice are the only
        ' columns declared without NOT NULL, so they may be empty.
        oDatabase.Execute(sCmd, dao.RecordsetOptionEnum.dbFailOnError)

        '----------

        ' Update database version
        sCmd = "UPDATE [Version] SET [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2010PR2B"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2010 PR2B format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2010PR2B(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Trade Plans Structure.")

        sVersion = "2010 PR2B"

        Dim oDef As dao.TableDef
        Dim sCmd As String

        oDatabase.TableDefs.Refresh()

        '----------

        ' Update the trade plan

        oDef = oDatabase.TableDefs("TradePlans")

        ' The new Long column is then set to -1 for every existing trade plan by the update below.
        CreateDBField(oDef, "TradePlanID", dao.DataTypeEnum.dbLong, True, -1)

        SetDBFieldDescription(oDef.Fields("TradePlanID"), "The Trade Plan ID used for trade server communication.")

        sCmd = "Update [TradePlans] Set [TradePlanID] = -1"
        oDatabase.Execute(sCmd)

        '----------

        ' Update database version
        sCmd = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sCmd)

        goProcess.ProcessMajor = ""

    End Sub

#End Region

#Region "Database Update To 2010PR3A"

    ''' <summary>
    ''' Makes changes to the database structure in the update 2010 PR3A format
    ''' </summary>
    ''' <param name="oDatabase">The brokerage database.</param>
    ''' <param name="sVersion">Receives the new version number.</param>
    Private Sub UpdateTo2010PR3A(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Positions Structure.")

        sVersion = "2010 PR3A"

        '----------

        ' Positions

        ' Removed property tax
        ' Positions structures of formats 4C-4S

        UpdatePositions2010PR3A(oDatabase, False)
        ' Both the open and the historical positions tables are converted, and for every broker,
        ' because this conversion applies no brokerage filter.
        UpdatePositions2010PR3A(oDatabase, True)

        '----------

        ' Update database version
        Dim sQuery As String = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sQuery)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Uses the same in-place loop as UpdatePositions4M, but covers every row of the chosen table.
    ''' Each blob is read with PositionFromBinary2010PR3A and written back with
    ''' PositionToBinary2010PR3A.
    ''' </summary>
    Private Sub UpdatePositions2010PR3A(ByVal oDatabase As dao.Database, ByVal bHistorical As Boolean)

        Dim sTable As String
        If bHistorical Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If

        Dim sQuery As String
        sQuery = "Select [PositionData] From [" & sTable & "]"

        Dim oRecordset As dao.Recordset
        oRecordset = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do Until oRecordset.EOF

            Dim oReader As BinaryReader
            oReader = CDBUtils.ReadBinaryData(oRecordset.Fields("PositionData"))
            Dim pPosition As IPosition = PositionFromBinary2010PR3A(oReader)
            oReader.Close()
            oReader = Nothing

            Dim oStream As New MemoryStream
            Dim oWriter As New BinaryWriter(oStream)
            PositionToBinary2010PR3A(pPosition, oWriter)

            oRecordset.Edit()
            CDBUtils.AppendBinaryData(oStream, oRecordset.Fields("PositionData"))
            oRecordset.Update()

            ' The writer is closed only after Update, because AppendBinaryData must read the
            ' stream first. Closing a BinaryWriter also closes the MemoryStream under it.
            oWriter.Close()

            oStream = Nothing
            oWriter = Nothing

            oRecordset.MoveNext()

        Loop

        oRecordset.Close()

        oRecordset = Nothing

    End Sub

#End Region

End Module
