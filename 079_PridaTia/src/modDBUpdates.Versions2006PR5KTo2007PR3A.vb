Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports CallaRo
Imports BelleTec
Imports PelviLix.modDBUtils
Imports PelviLix.modFileAttributes
Imports PelviLix.modStringUtils
Imports LanbeRa
Imports QuariRex
Imports EvmeRen
Imports NSEditor
Imports C1.Win.C1TrueDBGrid
Imports dao

Partial Module modDBUpdates

    ''' <summary>
    ''' Reads one condition in the 5K layout. The layout holds the type and virtual type, then an
    ''' entry order for entry types, then a stop record for real exit types, then the trailing state
    ''' fields. Unlike the 2007 PR2C reader, this layout has no rule string at the end.
    ''' </summary>
    Private Sub TradeConditionFromBinary5K(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)

        Dim oSDKStops As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.TradePlanStop)
        Dim sStopName As String
        Dim sParameterName As String
        Dim lLen As Integer
        Dim lTotNumParams As Integer
        Dim lNumParam As Integer
        Dim dValue As Single

        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeOptional Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
            ' The entry order is read before any stop data because that is the order of the
            ' stream. Item(0) refers to this order only if the collection was empty before the
            ' Add.
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary5K(oReader, oTradeCondition.Orders.Item(0))
        End If

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.ExitTrade Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
            ' Only real conditions carry a stop record. For any other VirtualType the stream goes
            ' straight to the trailing state fields.
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.RealCondition Then
                'need to read stop reguardless to move file pointer foward
                lLen = oReader.ReadByte()
                ' The name length is a single byte, so a name holds at most 255 characters.
                ' ReadChars counts characters, not bytes, so the stream advances by the encoded
                ' byte length of those characters.
                sStopName = New String(oReader.ReadChars(lLen))
                lTotNumParams = oReader.ReadInt32()
                If oSDKStops.ContainsKey(sStopName) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(oSDKStops.Item(sStopName))
                End If
                If Not oTradeCondition.Stop Is Nothing AndAlso CType(oTradeCondition.Stop, CPlottableBase).Compiled = True Then
                    ' Parameters are matched by position. The stored name at index n must equal
                    ' the stop's parameter name at index n, ignoring case; otherwise the stored
                    ' value is dropped and the stop keeps its own.
                    For lNumParam = 0 To lTotNumParams - 1
                        lLen = oReader.ReadByte()
                        sParameterName = New String(oReader.ReadChars(lLen))
                        ' Parameter values are stored as 4-byte Singles, so values are kept at
                        ' Single precision.
                        dValue = oReader.ReadSingle
                        If StrComp(sParameterName, CType(oTradeCondition.Stop, CPlottableBase).ParameterName(lNumParam), CompareMethod.Text) = 0 Then
                            CType(oTradeCondition.Stop, CPlottableBase).ParameterValue(lNumParam) = dValue
                        End If
                    Next lNumParam
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                Else 'if not compiled, get rid of it
                    oTradeCondition.Stop = Nothing
                    ' Dropping the stop downgrades the condition. A combined enter and exit
                    ' condition keeps its entry order as EnterTradeOptional. An exit-only
                    ' condition becomes NoCondition, which the step writers leave out of the saved
                    ' data.
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeOptional
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.NoCondition
                    End If
                    ' Each parameter record (a byte length, the characters and a Single) must
                    ' still be consumed, along with the trailing Boolean and Int16. Otherwise the
                    ' fields read after the stop no longer line up. The values are discarded.
                    For lNumParam = 0 To lTotNumParams - 1
                        lLen = oReader.ReadByte()
                        sParameterName = New String(oReader.ReadChars(lLen))
                        dValue = oReader.ReadSingle
                    Next lNumParam
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If

        ' These trailing fields are present for every condition type, whether or not an order or a
        ' stop was read.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

    End Sub

    ''' <summary>
    ''' Reads one order record. The discarded reads are fields the order object does not keep. Each
    ''' must still be consumed at its exact size, one Int32 and four Doubles here, or every later
    ''' field shifts.
    ''' </summary>
    Private Sub OrderDetailsFromBinary5K(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        'will always succeed with properly formatted data
        oTradePlanOrder.OrderSubmitted = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderFilled = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderError = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderRoute = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderToken = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderNumber = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderEvent = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderAction = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderType = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderTIF = CShort(oBin.ReadInt16)
        oTradePlanOrder.TimeLimit = CInt(oBin.ReadInt32)
        oTradePlanOrder.Quantity = CSng(oBin.ReadSingle)
        oTradePlanOrder.QuantityPercent = CSng(oBin.ReadSingle)
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = CDbl(oBin.ReadDouble)
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = CDbl(oBin.ReadDouble)
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = CShort(oBin.ReadInt16)
        oTradePlanOrder.StopOffsetUnit = CShort(oBin.ReadInt16)
        ' Dates are stored as OLE Automation doubles: 0 is midnight 1899-12-30, and 1.5 is noon
        ' the following day. A value outside the range FromOADate accepts raises an exception and
        ' stops the update.
        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.ExecutedPrice = CDbl(oBin.ReadDouble)

        ' The comparison ignores case, so any capitalization of this route name is stored as
        ' Default.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    '****************** UpdateTo2007PR2C ***************************************
    ' Description:    This function will attempt to update to the 2007 PR2C
    '                   version of the database
    ' Parameters:     oDatabase - The database to update
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/06/06            Added support for selective trading
    '***************************************************************************
    Private Sub UpdateTo2007PR2C(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)

        Dim oTradePlanTable As dao.TableDef
        Dim oIndex As dao.Index
        Dim sSql As String
        sVersion = "2007 PR2C"

        oTradePlanTable = oDatabase.TableDefs.Item("TradePlans")
        ' Every index is dropped, including the old primary key, because a table holds only one
        ' primary key and a new one is added below.
        For Each oIndex In oTradePlanTable.Indexes
            sSql = "Drop Index [" & oIndex.Name & "] On [TradePlans]"
            oDatabase.Execute(sSql)
        Next oIndex

        ' The new columns must exist before the rows are rewritten, since the conversion that
        ' follows fills StartDate and Active on each row.
        sSql = "Alter Table [TradePlans] " & _
                    "Add [StartDate] DATE NOT NULL, " & _
                    "    [Active] BIT NOT NULL"
        oDatabase.Execute(sSql)

        UpdateActivePlans2007PR2C(oDatabase, oOTUtility)

        ' The key includes StartDate, so it is added only after the readable rows have been given
        ' a value for it.
        sSql = "Alter Table [TradePlans] " & _
                    "Add Primary Key ([Brokerage], [Symbol], [Country], [Exchange], [SymbolType], " & _
                     "[Periodicity], [Compression], [AccountName], [StartDate]) PrimaryKey"
        oDatabase.Execute(sSql)


        ' The version is recorded last, so it changes only if every earlier step finished without
        ' raising an exception.
        sSql = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSql)

        goProcess.ProcessMajor = ""

    End Sub

    '****************** UpdateActivePlans2007PR2C **********************************
    ' Description:    This procedure will update the format of the binary trade
    '                   plans in the database
    ' Parameters:     oDatabase - The database to use
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub UpdateActivePlans2007PR2C(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)

        Dim oTradePlans As SortedList = New SortedList
        Dim oRS As dao.Recordset
        Dim sSql As String
        Dim oReader As BinaryReader
        Dim oTradePlan As ITradePlan

        Dim sAccountName As String = ""
        Dim sSymbol As String = ""
        Dim sCountry As String = ""
        Dim sExchange As String = ""
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        sSql = "Select * From [TradePlans]"
        ' A dynaset is opened so that each row can be edited in place while the set is walked.
        oRS = oDatabase.OpenRecordset(sSql, RecordsetTypeEnum.dbOpenDynaset)
        Do Until oRS.EOF
            ' CStr, CInt and CShort raise an exception on a Null column value, so a Null in any of
            ' these columns stops the conversion.
            sAccountName = CStr(oRS.Fields("AccountName").Value)
            sSymbol = CStr(oRS.Fields("Symbol").Value)
            sCountry = CStr(oRS.Fields("Country").Value)
            sExchange = CStr(oRS.Fields("Exchange").Value)
            nSymbolType = CInt(oRS.Fields("SymbolType").Value)
            nPeriodicity = CInt(oRS.Fields("Periodicity").Value)
            nCompression = CShort(oRS.Fields("Compression").Value)
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))

            ' Rows whose binary data yields no reader are left unedited, so their StartDate and
            ' Active values are not set here.
            If Not oReader Is Nothing Then
                oTradePlan = New CTradePlan
                TradePlanFromBinary2007PR2C(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, _
                                            nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
                ' The old data is fully parsed and the reader closed before the same field is
                ' overwritten with the new layout.
                oReader.Close()

                oRS.Edit()
                TradePlanToBinary2007PR2C(oTradePlan, oRS.Fields("TradePlanData"))
                ' Every converted row gets the time of this run as its StartDate, not a date taken
                ' from the plan data.
                oRS.Fields("StartDate").Value = DateFormatToUS(Now)
                oRS.Fields("Active").Value = True

                oRS.Update()
            End If
            oRS.MoveNext()
        Loop

        oRS.Close()

    End Sub

    '****************** TradePlanFromBinary2007PR2C ******************************
    ' Description:    This function will load a trade plan from binary
    ' Parameters:     sAccountName - The name of the account for this trade plan
    '                 sSymbol - The symbol for this trade plan
    '                 sCountry - The country code for this trade plan
    '                 sExchange - The exchange for this trade plan
    '                 nSymbolType - The symbol type for this trade plan
    '                 nPeriodicity - The periodicity for this trade plan
    '                 nCompression - The compression for this trade plan
    '                 oOTUtility - The OTUtility object for this process
    '                 oReader - The binary reader to use
    '                 oTradePlan - The trade plan to update
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub TradePlanFromBinary2007PR2C(ByVal sAccountName As String, _
                                ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal oReader As BinaryReader, _
                                ByRef oTradePlan As ITradePlan)

        Dim oTradeStep As ITradeStep
        Dim nNumSteps As Integer
        Dim nStep As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        ' ReadString expects the 7-bit encoded length prefix that BinaryWriter.Write(String)
        ' produces, unlike the single-byte length used for stop and parameter names.
        oTradePlan.TradePlanBase = oReader.ReadString()
        oTradePlan.Started = oReader.ReadBoolean()
        oTradePlan.CurrentStep = CInt(oReader.ReadInt32())
        oTradePlan.PreviousStep = CInt(oReader.ReadInt32())

        oTradePlan.InitialQuantity = oReader.ReadSingle()
        nNumSteps = oReader.ReadInt32()
        ' Steps are added in stream order. A count of zero or less reads no steps, and the writer
        ' then fails on the missing first step.
        For nStep = 0 To nNumSteps - 1
            oTradeStep = New CTradeStep
            TradeStepFromBinary2007PR2C(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next nStep

    End Sub

    '****************** TradePlanToBinary2007PR2C *******************************
    ' Description:    This procedure will save the binary portion of the trade
    '                   plan to the database
    ' Parameters:     oTradePlan - The trade plan to save
    '                 oField - The field in which to save the data
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub TradePlanToBinary2007PR2C(ByRef oTradePlan As ITradePlan, ByVal oField As dao.Field)
        Dim oTradeStep As ITradeStep
        Dim oMemStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oMemStream)

        ' The field order written here must match what the next reader expects: a length-prefixed
        ' string, three Booleans, two OLE Automation dates, two Int32 step numbers, a Single
        ' quantity and an Int32 step count.
        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(oTradePlan.Started)

        oWriter.Write(True) 'Active

        oWriter.Write(False) 'Selected

        ' The plan must have at least one step. Steps.Item(0) fails on an empty step list, and a
        ' stored step count of zero or less leaves the list empty because the read loop runs zero
        ' times. The first step's start date is written as the plan's start date.
        oWriter.Write(oTradePlan.Steps.Item(0).StartDate.ToOADate())
        ' For every plan, a fixed date built from a constant tick count is written as the plan's
        ' completed date. Nothing from the old data goes into this slot.
        oWriter.Write((New DateTime(621355968000000000L)).ToOADate())

        oWriter.Write(CInt(oTradePlan.CurrentStep))
        oWriter.Write(CInt(oTradePlan.PreviousStep))

        oWriter.Write(oTradePlan.InitialQuantity)

        oWriter.Write(oTradePlan.Steps.Count)

        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary2007PR2C(oTradeStep, oWriter)
        Next oTradeStep

        ' The writer is closed only after the stream has been appended, because closing the
        ' BinaryWriter also closes the MemoryStream it wraps.
        CDBUtils.AppendBinaryData(oMemStream, oField)
        oWriter.Close()

    End Sub

    '****************** TradeStepFromBinary2007PR2C ******************************
    ' Description:    This procedure will load a TradeStep from a binary stream
    ' Parameters:     oReader - The BinaryReader to use
    '                 oOTUtility - The OTUtility object for this process
    '                 oTradeStep - The TradeStep object to populate
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub TradeStepFromBinary2007PR2C(ByVal oReader As BinaryReader, _
                                    ByVal oOTUtility As IOTUtility, _
                                    ByRef oTradeStep As ITradeStep)
        Dim oTradeCondition As ITradeCondition
        Dim nNumConditions As Integer
        Dim nCondition As Integer

        oReader.ReadSingle()    'Old initial quantity
        oReader.ReadBoolean()   'Selected
        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = DateTime.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = DateTime.FromOADate(oReader.ReadDouble())

        nNumConditions = oReader.ReadInt32()
        ' Each condition is read in full and appended in stream order. A condition read with the
        ' wrong size shifts every later condition and step.
        For nCondition = 0 To nNumConditions - 1
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2007PR2C(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next nCondition

    End Sub

    '****************** TradeStepToBinary2007PR2C *******************************
    ' Description:    This procedure will save a TradeStep in the database
    ' Parameters:     oTradeStep - The TradePlanStep
    '                 oWriter - The binary writer to use
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/02/06            Added suppport for selective trading
    '***************************************************************************
    Private Sub TradeStepToBinary2007PR2C(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        Dim oTradeCondition As ITradeCondition
        Dim nNumConditions As Integer = 0

        ' Zero and False fill the two slots the step reader discards, so the step layout keeps its
        ' size.
        oWriter.Write(CSng(0)) 'Old Initial Quantity
        oWriter.Write(CBool(False)) 'Selected
        oWriter.Write(CBool(oTradeStep.Started))
        oWriter.Write(CBool(oTradeStep.Completed))
        ' StartDate and CompletedDate are written as OLE Automation doubles, matching the
        ' FromOADate reads in the step reader.
        oWriter.Write(CDate(oTradeStep.StartDate).ToOADate())
        oWriter.Write(CDate(oTradeStep.CompletedDate).ToOADate())

        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.NoCondition Then
                nNumConditions += 1
            End If
        Next oTradeCondition
        ' The count comes before the conditions in the stream, so it is computed first using the
        ' same NoCondition filter as the loop below. If the two filters differ, a reader takes the
        ' wrong number of condition records and misreads the rest of the plan.
        oWriter.Write(nNumConditions)
        For Each oTradeCondition In oTradeStep.Conditions

            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.NoCondition Then
                'to prevent old client from loading these conditions
                TradeConditionToBinary2007PR2C(oTradeCondition, oWriter)
            End If
        Next oTradeCondition

    End Sub

    Private Sub TradeConditionFromBinary2007PR2C(ByVal oReader As BinaryReader, _
                                        ByVal oOTUtility As IOTUtility, _
                                        ByRef oTradeCondition As ITradeCondition)

        Dim oSDKStops As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.TradePlanStop)
        Dim sStopName As String
        Dim sParameterName As String
        Dim lLen As Integer
        Dim lTotNumParams As Integer
        Dim lNumParam As Integer
        Dim dValue As Single

        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeOptional Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary2007PR2C(oReader, oTradeCondition.Orders.Item(0))
        End If

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.ExitTrade Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.RealCondition Then
                'need to read stop reguardless to move file pointer foward
                lLen = oReader.ReadByte()
                sStopName = New String(oReader.ReadChars(lLen))
                lTotNumParams = oReader.ReadInt32()
                If oSDKStops.ContainsKey(sStopName) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(oSDKStops.Item(sStopName))
                End If
                If Not oTradeCondition.Stop Is Nothing AndAlso CType(oTradeCondition.Stop, CPlottableBase).Compiled = True Then
                    For lNumParam = 0 To lTotNumParams - 1
                        lLen = oReader.ReadByte()
                        sParameterName = New String(oReader.ReadChars(lLen))
                        dValue = oReader.ReadSingle
                        If StrComp(sParameterName, CType(oTradeCondition.Stop, CPlottableBase).ParameterName(lNumParam), CompareMethod.Text) = 0 Then
                            CType(oTradeCondition.Stop, CPlottableBase).ParameterValue(lNumParam) = dValue
                        End If
                    Next lNumParam
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                Else 'if not compiled, get rid of it
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeAndExitTradeOrClause Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.EnterTradeOptional
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.NoCondition
                    End If
                    ' Each discarded parameter record and the trailing Boolean and Int16 are read
                    ' only to keep the stream position aligned.
                    For lNumParam = 0 To lTotNumParams - 1
                        lLen = oReader.ReadByte()
                        sParameterName = New String(oReader.ReadChars(lLen))
                        dValue = oReader.ReadSingle
                    Next lNumParam
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If

        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        ' This trailing rule string is the only difference from the 5K condition layout, which
        ' ends at NextStep.
        oTradeCondition.VBARule = oReader.ReadString
    End Sub

    ''' <summary>
    ''' The order layout is the same as OrderDetailsFromBinary5K, including the discarded Int32 and
    ''' four Doubles.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2007PR2C(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        'will always succeed with properly formatted data
        oTradePlanOrder.OrderSubmitted = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderFilled = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderError = CBool(oBin.ReadBoolean)
        oTradePlanOrder.OrderRoute = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderToken = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderNumber = CStr(CBinaryUtils.StringFromBinary(oBin))
        oTradePlanOrder.OrderEvent = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderAction = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderType = CShort(oBin.ReadInt16)
        oTradePlanOrder.OrderTIF = CShort(oBin.ReadInt16)
        oTradePlanOrder.TimeLimit = CInt(oBin.ReadInt32)
        oTradePlanOrder.Quantity = CSng(oBin.ReadSingle)
        oTradePlanOrder.QuantityPercent = CSng(oBin.ReadSingle)
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = CDbl(oBin.ReadDouble)
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = CDbl(oBin.ReadDouble)
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = CShort(oBin.ReadInt16)
        oTradePlanOrder.StopOffsetUnit = CShort(oBin.ReadInt16)
        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.ExecutedPrice = CDbl(oBin.ReadDouble)

        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    '****************** UpdateTo2007PR3A ***************************************
    ' Description:    This function will attempt to update to the 2007 pr3a
    '                 version of the database
    ' Parameters:     oDatabase - The database to update
    '                 oOTUtility - The OTUtility function for this process
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective changes
    '***************************************************************************
    Private Sub UpdateTo2007PR3A(ByVal oDatabase As dao.Database, _
                            ByVal oOTUtility As IOTUtility, _
                            ByRef sVersion As String)

        ' No schema change is made for this version. Only the stored binary data is rewritten
        ' before the version number is recorded.
        sVersion = "2007 PR3A"
        UpdateActivePlans2007PR3A(oDatabase, oOTUtility)

        Dim sSql As String = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSql)

        goProcess.ProcessMajor = ""

    End Sub

    '****************** UpdateActivePlans2007PR3A **********************************
    ' Description:    This procedure will update the format of the binary trade
    '                 plans in the database
    ' Parameters:     oDatabase - The database to use
    '                 oOTUtility - The OTUtility object for this process
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub UpdateActivePlans2007PR3A(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)

        Dim oTradePlans As SortedList = New SortedList
        Dim oRS As dao.Recordset
        Dim sSql As String
        Dim oReader As BinaryReader
        Dim oTradePlan As ITradePlan

        Dim sAccountName As String = ""
        Dim sSymbol As String = ""
        Dim sCountry As String = ""
        Dim sExchange As String = ""
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        sSql = "Select * From [TradePlans]"
        oRS = oDatabase.OpenRecordset(sSql, RecordsetTypeEnum.dbOpenDynaset)
        Do Until oRS.EOF
            sAccountName = CStr(oRS.Fields("AccountName").Value)
            sSymbol = CStr(oRS.Fields("Symbol").Value)
            sCountry = CStr(oRS.Fields("Country").Value)
            sExchange = CStr(oRS.Fields("Exchange").Value)
            nSymbolType = CInt(oRS.Fields("SymbolType").Value)
            nPeriodicity = CInt(oRS.Fields("Periodicity").Value)
            nCompression = CShort(oRS.Fields("Compression").Value)
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))

            If Not oReader Is Nothing Then
                oTradePlan = New CTradePlan
                TradePlanFromBinary2007PR3A(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, _
                                            nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
                oReader.Close()

                oRS.Edit()
                TradePlanToBinary2007PR3A(oTradePlan, oRS.Fields("TradePlanData"))
                oRS.Update()
            End If
            oRS.MoveNext()
        Loop

        oRS.Close()

    End Sub

    '****************** TradePlanFromBinary2007PR3A ******************************
    ' Description:    This function will load a trade plan from binary
    ' Parameters:     sAccountName - The name of the account for this trade plan
    '                 sSymbol - The symbol for this trade plan
    '                 sCountry - The country code for this trade plan
    '                 sExchange - The exchange for this trade plan
    '                 nSymbolType - The symbol type for this trade plan
    '                 nPeriodicity - The periodicity for this trade plan
    '                 nCompression - The compression for this trade plan
    '                 oOTUtility - The OTUtility object for this process
    '                 oReader - The binary reader to use
    '                 oTradePlan - The trade plan to update
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub TradePlanFromBinary2007PR3A(ByVal sAccountName As String, _
                                ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal oReader As BinaryReader, _
                                ByRef oTradePlan As ITradePlan)

        Dim oTradeStep As ITradeStep
        Dim nNumSteps As Integer
        Dim nStep As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        ' The read order must match the layout TradePlanToBinary2007PR2C writes: a string, three
        ' Booleans, two dates, two Int32 values, a Single and the step count.
        oTradePlan.TradePlanBase = oReader.ReadString()
        oTradePlan.Started = oReader.ReadBoolean()
        oReader.ReadBoolean()   'Active
        oReader.ReadBoolean()   'Selected
        oTradePlan.StartDate = DateTime.FromOADate(oReader.ReadDouble())
        oTradePlan.CompletedDate = DateTime.FromOADate(oReader.ReadDouble())
        oTradePlan.CurrentStep = oReader.ReadInt32()
        oTradePlan.PreviousStep = oReader.ReadInt32()

        oTradePlan.InitialQuantity = oReader.ReadSingle()
        nNumSteps = oReader.ReadInt32()
        For nStep = 0 To nNumSteps - 1
            oTradeStep = New CTradeStep
            TradeStepFromBinary2007PR3A(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next nStep

    End Sub

    '****************** TradePlanToBinary2007PR3A *******************************
    ' Description:    This procedure will save the binary portion of the trade
    '                 plan to the database
    ' Parameters:     oTradePlan - The trade plan to save
    '                 oField - The field in which to save the data
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added support for selective trading
    '***************************************************************************
    Private Sub TradePlanToBinary2007PR3A(ByRef oTradePlan As ITradePlan, ByVal oField As dao.Field)
        Dim oTradeStep As ITradeStep
        Dim oMemStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oMemStream)

        ' This layout adds one Double after the quantity, which TradePlanToBinary2007PR2C does not
        ' write. Any reader of this format must consume those 8 bytes before the step count.
        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(oTradePlan.Started)

        oWriter.Write(True) 'Active

        oWriter.Write(False) 'Selected

        ' As in the 2007 PR2C writer, the first step's start date becomes the plan's start date,
        ' which needs at least one step.
        oWriter.Write(oTradePlan.Steps.Item(0).StartDate.ToOADate())
        oWriter.Write((New DateTime(621355968000000000L)).ToOADate())

        oWriter.Write(CInt(oTradePlan.CurrentStep))
        oWriter.Write(CInt(oTradePlan.PreviousStep))

        oWriter.Write(CSng(oTradePlan.InitialQuantity))
        oWriter.Write(CDbl(0)) 'MinTriggerInterval value - no longer used

        oWriter.Write(oTradePlan.Steps.Count)

        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary2007PR3A(oTradeStep, oWriter)
        Next oTradeStep

        ' The stream must be appended before the writer is closed, since closing the writer also
        ' closes the stream.
        CDBUtils.AppendBinaryData(oMemStream, oField)
        oWriter.Close()

    End Sub

    '****************** TradeStepFromBinary2007PR3A ******************************
    ' Description:    This procedure will load a TradeStep from a binary stream
    ' Parameters:     oReader - The BinaryReader to use
    '                 oOTUtility - The OTUtility object for this process
    '                 oTradeStep - The TradeStep object to populate
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/03/06            Added suppport for selective trading
    '***************************************************************************
    Private Sub TradeStepFromBinary2007PR3A(ByVal oReader As BinaryReader, _
                                    ByVal oOTUtility As IOTUtility, _
                                    ByRef oTradeStep As ITradeStep)

        Dim oTradeCondition As ITradeCondition
        Dim nNumConditions As Integer
        Dim nCondition As Integer

        oReader.ReadSingle()    'Old initial quantity
        oReader.ReadBoolean()   'Selected
        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = DateTime.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = DateTime.FromOADate(oReader.ReadDouble())

        nNumConditions = oReader.ReadInt32()
        For nCondition = 0 To nNumConditions - 1
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2007PR3A(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next nCondition

    End Sub

    '****************** TradeStepToBinary2007PR3A *******************************
    ' Description:    This procedure will save a TradeStep in the database
    ' Parameters:     oTradeStep - The TradePlanStep
    '                 oWriter - The binary writer to use
    ' Returns:        None
    ' Throws:         None
    ' Revision Date    Revision Description
    ' 11/02/06            Added suppport for selective trading
    '***************************************************************************
    Private Sub TradeStepToBinary2007PR3A(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        Dim oTradeCondition As ITradeCondition
        Dim nNumConditions As Integer = 0

        oWriter.Write(CSng(0)) 'Old Initial Quantity
        oWriter.Write(CBool(False)) 'Selected
        oWriter.Write(CBool(oTradeStep.Started))
        oWriter.Write(CBool(oTradeStep.Completed))
        oWriter.Write(CDate(oTradeStep.StartDate).ToOADate())
        oWriter.Write(CDate(oTradeStep.CompletedDate).ToOADate())

        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.NoCondition Then
                nNumConditions += 1
            End If
        Next oTradeCondition
        ' The count must be computed with the same filter as the writing loop below, because it
        ' tells the reader how many condition records follow.
        oWriter.Write(nNumConditions)
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.NoCondition Then
                'to prevent old client from loading these conditions
                TradeConditionToBinary2007PR3A(oTradeCondition, oWriter)
            End If
        Next oTradeCondition

    End Sub

End Module
