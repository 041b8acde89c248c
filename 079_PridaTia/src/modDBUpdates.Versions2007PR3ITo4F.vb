' Upgrades a DAO database one version at a time and converts the TradePlanData blobs in the
' TradePlans table from one binary layout to the next. Each layout has a chain of readers and
' writers that walks plan, then steps, then conditions, then order details. Every level is
' prefixed by a count, so a reader must consume exactly the fields, widths and order its writer
' produced. The PR3K step reads each stored blob with the PR3I readers, rebuilds CTradePlan,
' CTradeStep, CTradeCondition and CTradePlanOrder objects, and writes them back with the PR3K
' writers. Each UpdateTo step sets the caller's version string by reference and then stores it in
' the Version table.
#Region "Imports"

Imports CallaRo
Imports CallaRo.ITradeCondition
Imports CallaRo.IOrder
Imports CallaRo.IOTUtility
Imports CallaRo.modMain

Imports PelviLix
Imports PelviLix.modDBUtils
Imports QuariRex.modBrokerageUtils
Imports QuariRex.CDBUtils
Imports QuariRex.CBinaryUtils
Imports LanbeRa

Imports VB = Microsoft.VisualBasic
Imports VBA = Microsoft.VisualBasic.Strings
Imports System.IO

#End Region 'Imports

Partial Module modDBUpdates

#Region "Shared Functions"

    ''' <summary>
    ''' Fills the caller's plan from a PR3I blob. The reader must sit at the start of the blob, and
    ''' a wrong width anywhere shifts every later field. The layout is: string, ignored Boolean, two
    ''' Booleans, two OLE-date Doubles, two Int32, a Single, an ignored Double, an Int32 step count,
    ''' and then the steps.
    ''' </summary>
    Private Sub TradePlanFromBinary2007PR3I(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                        ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader, _
                                        ByRef oTradePlan As ITradePlan)

        Dim oTradeStep As ITradeStep
        Dim nNumberIterations As Integer
        Dim i As Integer

        ' Identity and chart settings come from the parameters, not from the blob, so the blob
        ' begins directly with TradePlanBase.
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        ' ReadString expects the length-prefixed form that BinaryWriter.Write(String) produces,
        ' and that is what the matching writer emits here.
        oTradePlan.TradePlanBase = oReader.ReadString()

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadBoolean()
        'ENDHACK

        oTradePlan.Started = oReader.ReadBoolean()
        oTradePlan.Completed = oReader.ReadBoolean()
        ' Dates are stored as OLE Automation Doubles. DateTime.FromOADate throws for values
        ' outside its valid range, and zero maps to the OLE base date.
        oTradePlan.StartDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        ' InitialQuantity is a 4-byte Single, and the writer must match that width.
        oTradePlan.InitialQuantity = oReader.ReadSingle

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadDouble()
        'ENDHACK

        nNumberIterations = oReader.ReadInt32 - 1
        ' The stored count is turned into an upper bound. A count of 3 gives 2, so i runs 0..2. A
        ' count of 0 gives -1, so the loop body never runs and the plan gets no steps.
        For i = 0 To nNumberIterations
            oTradeStep = New CTradeStep
            ' Each step consumes its own variable-length section, including its conditions, so
            ' steps can only be read in sequence.
            TradeStepFromBinary2007PR3I(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next i

    End Sub

    ''' <summary>
    ''' Serializes into a MemoryStream and copies the bytes to the field only when bAppendData is
    ''' True. When it is False, the work is thrown away.
    ''' </summary>
    Private Sub TradePlanToBinary2007PR3I(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)
        Dim oBin As New MemoryStream
        Dim oWriter As New BinaryWriter(oBin)

        'Serialize to BLOB
        TradePlanToBinary2007PR3I(oTradePlan, oWriter)

        'Write to database
        If bAppendData Then
            AppendBinaryData(oBin, oField)
        End If

        ' Closing the BinaryWriter also closes the MemoryStream under it, so this has to come
        ' after AppendBinaryData has used the stream.
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Emits the plan in exactly the order the FromBinary readers consume it. Constant placeholders
    ''' fill the retired slots so the field positions stay the same.
    ''' </summary>
    Private Sub TradePlanToBinary2007PR3I(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        Dim oTradeStep As ITradeStep

        ' BinaryWriter.Write(String) throws on Nothing, so TradePlanBase must be set before a plan
        ' is saved.
        oWriter.Write(oTradePlan.TradePlanBase)

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(False)
        'ENDHACK

        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(CDbl(0))
        'ENDHACK

        oWriter.Write(oTradePlan.Steps.Count)
        ' Unlike conditions, every step is written, so the Steps.Count written just before matches
        ' the number of step records.
        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary2007PR3I(oTradeStep, oWriter)
        Next


    End Sub

    ''' <summary>
    ''' Reads one PR3I step. It skips a Single and a Boolean, then reads two Booleans and two
    ''' OLE-date Doubles, then an Int32 condition count followed by that many conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2007PR3I(ByVal oReader As BinaryReader, _
                                        ByVal oOTUtility As IOTUtility, _
                                        ByRef oTradeStep As ITradeStep)
        Dim oTradeCondition As ITradeCondition
        Dim nNumberIterations As Integer
        Dim i As Integer

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadSingle()
        oReader.ReadBoolean()
        'ENDHACK

        oTradeStep.Started = oReader.ReadBoolean()
        ' Same two-Boolean, two-date pattern as the plan level, so a step record always has a
        ' fixed-size header of 4+1+1+1+8+8 bytes before its count.
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = DateTime.FromOADate(oReader.ReadDouble)

        ' Same count-minus-one idiom as the plan reader: a stored 0 reads no conditions.
        nNumberIterations = oReader.ReadInt32 - 1
        For i = 0 To nNumberIterations
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2007PR3I(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next i

    End Sub

    ''' <summary>
    ''' Writes one step. The conditions are walked twice so that the prefix equals the number of
    ''' records actually written.
    ''' </summary>
    Private Sub TradeStepToBinary2007PR3I(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        Dim oTradeCondition As ITradeCondition
        Dim nConditionCount As Integer = 0

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(CSng(0))
        oWriter.Write(False)
        'ENDHACK

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        For Each oTradeCondition In oTradeStep.Conditions
            ' First pass counts the conditions that will be written. For example, conditions of
            ' type ORDER, NONE and STOP give a count of 2.
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.CONDTYPE_NONE Then nConditionCount += 1
        Next
        oWriter.Write(nConditionCount)
        For Each oTradeCondition In oTradeStep.Conditions
            ' Second pass applies the same filter, so the NONE condition from the example is
            ' dropped and exactly 2 records follow the count. This is also how conditions
            ' downgraded to NONE by the readers disappear from the rewritten blob.
            If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.CONDTYPE_NONE Then Continue For

            TradeConditionToBinary2007PR3I(oTradeCondition, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one PR3I condition. The order block and stop block are each present or absent
    ''' depending on the ConditionType just read, so the type decides how many bytes follow.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3I(ByVal oReader As BinaryReader, _
                                    ByVal oOTUtility As IOTUtility, _
                                    ByRef oTradeCondition As ITradeCondition)

        ' The Stops collection maps a stored stop name to the value passed to CreateStop. It is
        ' fetched again for every condition read.
        Dim oStopCollection As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops)
        Dim sStopName As String
        Dim sStopParmName As String
        Dim nStopNumberChars As Integer
        Dim nNumberParms As Integer
        Dim nStopParmLoop As Integer
        Dim fStopParmValue As Single

        ' ConditionType and VirtualType are Int16 values on disk, which is why the later tests
        ' compare them with CShort of the enum.
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadBoolean()
        'ENDHACK

        If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_ORDER) Or _
           oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then

            ' Order bytes exist only for ORDER and BOTH. Index 0 is the order just added, because
            ' the callers in this module pass in a freshly built CTradeCondition.
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary2007PR3I(oReader, oTradeCondition.Orders()(0))
        End If

        ' Stop bytes exist only for STOP or BOTH and only when VirtualType is VIRTUAL_NONE. A
        ' virtual-stop condition has no stop section at all and goes straight to the common tail.
        If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_STOP) Or _
           oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then

            'No virtual stops
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.VIRTUAL_NONE Then
                ' The stop name length is a single byte, so stored names hold at most 255
                ' characters. ReadChars counts characters in the reader's encoding, not bytes.
                nStopNumberChars = oReader.ReadByte
                sStopName = New String(oReader.ReadChars(nStopNumberChars))

                nNumberParms = oReader.ReadInt32

                ' An unknown name leaves Stop unset, which sends the condition to the fallback
                ' branch below.
                If oStopCollection.ContainsKey(sStopName) Then oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oStopCollection(sStopName)))

                'Read in parm values
                If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then

                    ' Parameters are matched by position. The stored count, not the stop's own
                    ' parameter count, drives the loop, because every stored parameter must be
                    ' consumed.
                    For nStopParmLoop = 0 To nNumberParms - 1

                        nStopNumberChars = oReader.ReadByte
                        sStopParmName = New String(oReader.ReadChars(nStopNumberChars))
                        fStopParmValue = oReader.ReadSingle

                        ' vbFalse is 0 and StrComp returns 0 for equal text, so the value is
                        ' applied only when the stored name equals the stop's parameter name at
                        ' the same index, ignoring case. On a mismatch, the value is still read
                        ' but discarded.
                        If StrComp(sStopParmName, oTradeCondition.Stop.ParameterName(nStopParmLoop), CompareMethod.Text) = vbFalse Then
                            oTradeCondition.Stop.ParameterValue(nStopParmLoop) = fStopParmValue
                        End If

                    Next

                    ' The PR3I stop trailer is just a Boolean followed by an Int16, 3 bytes in
                    ' all. It has no EntryCalcOption field.
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16

                Else

                    ' The fallback drops the stop. BOTH becomes ORDER, keeping the order already
                    ' read, and STOP becomes NONE, which the step writer then leaves out of the
                    ' output.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then
                        oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_ORDER)

                    Else
                        oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_NONE)

                    End If

                    'Trash the parm values and misc data
                    For nStopParmLoop = 0 To nNumberParms - 1
                        ' The parameter records are skipped but still consumed so the reader stays
                        ' aligned for the common tail.
                        nStopNumberChars = oReader.ReadByte
                        oReader.ReadChars(nStopNumberChars)
                        oReader.ReadSingle()
                    Next

                    ' Skips the same 3-byte trailer the successful branch reads.
                    oReader.ReadBoolean()
                    oReader.ReadInt16()

                End If

            End If
        End If

        ' The common tail follows for every condition, whatever its type: a Double, two OLE dates,
        ' two Booleans, an Int32 next step, the rule string, and a final Boolean.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble()
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

        ' VBARule uses the BinaryWriter length-prefixed string form, unlike the order strings,
        ' which go through StringFromBinary.
        oTradeCondition.VBARule = oReader.ReadString

        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' Reads one order record. It starts with three status Booleans and three strings, then four
    ''' Int16 codes, two Int32, and two Singles. After that comes a mostly retired block in which
    ''' only four values are kept, followed by two dates and two prices.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2007PR3I(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean()
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean()
        oTradePlanOrder.OrderError = oBin.ReadBoolean()
        oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = oBin.ReadInt16()
        oTradePlanOrder.OrderAction = oBin.ReadInt16()
        oTradePlanOrder.OrderType = oBin.ReadInt16()
        oTradePlanOrder.OrderTIF = oBin.ReadInt16()
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32()
        oTradePlanOrder.TimeLimit = oBin.ReadInt32()
        oTradePlanOrder.Quantity = oBin.ReadSingle()
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle()

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oBin.ReadInt32()
        ' The positions in the retired block are fixed: Int32, LimitOffset, Double, StopOffset,
        ' three Doubles, four kept Int16 fields, then six skipped Int16. That totals 4+56+20 = 80
        ' bytes.
        oTradePlanOrder.LimitOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16()
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16()
        oTradePlanOrder.LimitOffsetDirection = oBin.ReadInt16()
        oTradePlanOrder.LimitOffsetUnit = oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        'ENDHACK

        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble())
        ' DateExecuted is converted with FromOADate like DateSubmitted, so out-of-range Doubles
        ' throw here as well.
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble()
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble()

        'Changed the legacy route name to Default for vba calls to work
        If VB.StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"

    End Sub

#End Region 'Shared Functions

#Region "2007 PR3J"

    ''' <summary>
    ''' Sets the version, prunes rows from the INI table, and then records the new version.
    ''' </summary>
    Private Sub UpdateTo2007PR3J(ByVal oDatabase As dao.Database, ByRef sVersion As String)
        Dim sSQL As String

        ' Because sVersion is ByRef, the caller's variable already holds the new version before
        ' any SQL runs, even if a later Execute fails.
        sVersion = "2007 PR3J"

        'Drop all sections in the INI table not in the plan, excluding version
        '   (since we could be running 2007 PR4A) and TradePlans DefaultPlan
        sSQL = "Delete From [INI] Where ([Section] <> 'Brokerage Settings' And [Item] <> 'Default Broker') AND ([Section] <> 'Default' And [Item] <> 'Version') AND ([Section] <> 'TradePlans' And [Item] <> 'DefaultPlan')"
        ' The delete runs before the Version row is updated, so if it raises an error, the stored
        ' version stays at its old value.
        oDatabase.Execute(sSQL)

        ' The version text goes through SQLFixup before being embedded inside single quotes. The
        ' update has no WHERE clause, so every row of Version gets the number.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        ' Clears goProcess.ProcessMajor once the step is finished.
        goProcess.ProcessMajor = ""

    End Sub

#End Region 'PR3J

#Region "2007 PR3K"

    ''' <summary>
    ''' Converts every stored plan blob to the PR3K layout, then records the version.
    ''' </summary>
    Private Sub UpdateTo2007PR3K(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
        Dim sSQL As String

        sVersion = "2007 PR3K"

        ' Conversion runs before the Version row is written, so a failure part-way through leaves
        ' the database marked with the old version.
        UpdateActivePlans2007PR3K(oDatabase, oOTUtility)

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Rewrites every row of TradePlans by reading its TradePlanData with the PR3I reader and
    ''' writing it back with the PR3K writer. On the way, conditions whose stop cannot be created
    ''' are downgraded or dropped, and the legacy route name is replaced. The plan's account and
    ''' symbol fields come from the row, not the blob.
    ''' </summary>
    Private Sub UpdateActivePlans2007PR3K(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)
        Dim oRS As dao.Recordset
        Dim oBin As BinaryReader
        Dim sSQL As String
        Dim oTradePlan As ITradePlan
        Dim oStops As New SortedList

        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        'Update TradeStepData
        sSQL = "Select * From [TradePlans]"
        ' A dynaset is opened so each row can be edited in place through Edit and Update while
        ' iterating.
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRS.EOF
            ' CStr throws on a DBNull field, so every one of these columns must be non-null for
            ' the loop to get past a row.
            sAccountName = CStr(oRS.Fields("AccountName").Value)
            sSymbol = CStr(oRS.Fields("Symbol").Value)
            sCountry = CStr(oRS.Fields("Country").Value)
            sExchange = CStr(oRS.Fields("Exchange").Value)
            nSymbolType = CType(oRS.Fields("SymbolType").Value, enuSymbolType)
            nPeriodicity = CType(oRS.Fields("Periodicity").Value, enuPeriodicity)
            nCompression = CShort(oRS.Fields("Compression").Value)

            ' When ReadBinaryData gives Nothing, the row is left unchanged and the loop just moves
            ' on.
            oBin = ReadBinaryData(oRS.Fields("TradePlanData"))
            If Not oBin Is Nothing Then

                oTradePlan = New CTradePlan
                ' The stored blobs are still in the old layout, so the PR3I reader is used here
                ' even though the PR3K writer is used below.
                TradePlanFromBinary2007PR3I(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oBin, oTradePlan)
                ' The reader is closed before the same field is overwritten.
                oBin.Close()

                ' Edit must precede changing the field, and Update commits the new bytes for this
                ' row.
                oRS.Edit()
                ' bAppendData is True so the serialized bytes actually reach TradePlanData.
                ' Conditions downgraded to NONE while reading are omitted from what is written.
                TradePlanToBinary2007PR3K(oTradePlan, True, oRS.Fields("TradePlanData"))
                oRS.Update(dao.UpdateTypeEnum.dbUpdateRegular, False)

            End If

            ' MoveNext sits outside the If, so rows with no blob still advance the recordset and
            ' the loop ends.
            oRS.MoveNext()

        Loop

        oRS.Close()

    End Sub

    ''' <summary>
    ''' At plan and step level the PR3K reader matches PR3I byte for byte. The layouts differ only
    ''' in the stop trailer of a condition.
    ''' </summary>
    Private Sub TradePlanFromBinary2007PR3K(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                        ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader, _
                                        ByRef oTradePlan As ITradePlan)

        Dim oTradeStep As ITradeStep
        Dim nNumberIterations As Integer
        Dim i As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.TradePlanBase = oReader.ReadString()

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadBoolean()
        'ENDHACK

        oTradePlan.Started = oReader.ReadBoolean()
        oTradePlan.Completed = oReader.ReadBoolean()
        oTradePlan.StartDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadDouble()
        'ENDHACK

        nNumberIterations = oReader.ReadInt32 - 1
        For i = 0 To nNumberIterations
            oTradeStep = New CTradeStep
            ' Delegates to the PR3K step reader so that the PR3K condition layout is used below.
            TradeStepFromBinary2007PR3K(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next i

    End Sub

    ''' <summary>
    ''' Same stream and field handling as the PR3I overload: append only when requested, then close.
    ''' </summary>
    Private Sub TradePlanToBinary2007PR3K(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)
        Dim oBin As New MemoryStream
        Dim oWriter As New BinaryWriter(oBin)

        'Serialize to BLOB
        TradePlanToBinary2007PR3K(oTradePlan, oWriter)

        'Write to database
        If bAppendData Then
            AppendBinaryData(oBin, oField)
        End If

        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Emits the same plan header as the PR3I writer, so a plan with no stop conditions produces
    ''' identical bytes in either layout.
    ''' </summary>
    Private Sub TradePlanToBinary2007PR3K(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        Dim oTradeStep As ITradeStep

        oWriter.Write(oTradePlan.TradePlanBase)

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(False)
        'ENDHACK

        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(CDbl(0))
        'ENDHACK

        oWriter.Write(oTradePlan.Steps.Count)
        For Each oTradeStep In oTradePlan.Steps
            ' Each step goes through the PR3K step writer, which in turn uses the PR3K condition
            ' writer.
            TradeStepToBinary2007PR3K(oTradeStep, oWriter)
        Next


    End Sub

    ''' <summary>
    ''' Reads one PR3K step with the same header layout as PR3I, then reads PR3K conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2007PR3K(ByVal oReader As BinaryReader, _
                                        ByVal oOTUtility As IOTUtility, _
                                        ByRef oTradeStep As ITradeStep)
        Dim oTradeCondition As ITradeCondition
        Dim nNumberIterations As Integer
        Dim i As Integer

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadSingle()
        oReader.ReadBoolean()
        'ENDHACK

        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = DateTime.FromOADate(oReader.ReadDouble)

        nNumberIterations = oReader.ReadInt32 - 1
        For i = 0 To nNumberIterations
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2007PR3K(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next i

    End Sub

    ''' <summary>
    ''' Writes one PR3K step, filtering out NONE conditions with the same count-then-write passes as
    ''' the PR3I writer.
    ''' </summary>
    Private Sub TradeStepToBinary2007PR3K(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        Dim oTradeCondition As ITradeCondition
        Dim nConditionCount As Integer = 0

        'HACK This section is deprecated, but we need to write something
        oWriter.Write(CSng(0))
        oWriter.Write(False)
        'ENDHACK

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.CONDTYPE_NONE Then nConditionCount += 1
        Next
        oWriter.Write(nConditionCount)
        For Each oTradeCondition In oTradeStep.Conditions
            ' Must use the same filter as the counting loop above, or the prefix and the number of
            ' records written would disagree.
            If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.CONDTYPE_NONE Then Continue For

            TradeConditionToBinary2007PR3K(oTradeCondition, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one PR3K condition. It is identical to the PR3I reader except that the stop trailer
    ''' has an extra Int32 before UseClosePrice.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3K(ByVal oReader As BinaryReader, _
                                    ByVal oOTUtility As IOTUtility, _
                                    ByRef oTradeCondition As ITradeCondition)

        Dim oStopCollection As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops)
        Dim sStopName As String
        Dim sStopParmName As String
        Dim nStopNumberChars As Integer
        Dim nNumberParms As Integer
        Dim nStopParmLoop As Integer
        Dim fStopParmValue As Single

        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oReader.ReadBoolean()
        'ENDHACK

        If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_ORDER) Or _
           oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then

            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary2007PR3K(oReader, oTradeCondition.Orders()(0))
        End If

        If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_STOP) Or _
           oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then

            'No virtual stops
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.VIRTUAL_NONE Then
                nStopNumberChars = oReader.ReadByte
                sStopName = New String(oReader.ReadChars(nStopNumberChars))

                nNumberParms = oReader.ReadInt32

                ' As in PR3I, a stop name that is not in the collection leaves Stop unset and
                ' leads to the fallback branch.
                If oStopCollection.ContainsKey(sStopName) Then oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oStopCollection(sStopName)))

                'Read in parm values
                If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then

                    For nStopParmLoop = 0 To nNumberParms - 1

                        nStopNumberChars = oReader.ReadByte
                        sStopParmName = New String(oReader.ReadChars(nStopNumberChars))
                        fStopParmValue = oReader.ReadSingle

                        ' Same positional, case-insensitive match as PR3I: a stored value is
                        ' applied only when the names agree at that index.
                        If StrComp(sStopParmName, oTradeCondition.Stop.ParameterName(nStopParmLoop), CompareMethod.Text) = vbFalse Then
                            oTradeCondition.Stop.ParameterValue(nStopParmLoop) = fStopParmValue
                        End If

                    Next

                    ' The PR3K trailer is Int32 EntryCalcOption, Boolean UseClosePrice and Int16
                    ' Unit, 7 bytes against PR3I's 3. Reading a PR3I blob here would take
                    ' UseClosePrice, Unit and the next byte as this Int32 and misalign everything
                    ' after it.
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16

                Else

                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_BOTH) Then
                        oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_ORDER)

                    Else
                        oTradeCondition.ConditionType = CShort(ITradeCondition.enuConditionType.CONDTYPE_NONE)

                    End If

                    'Trash the parm values and misc data
                    For nStopParmLoop = 0 To nNumberParms - 1
                        nStopNumberChars = oReader.ReadByte
                        oReader.ReadChars(nStopNumberChars)
                        oReader.ReadSingle()
                    Next

                    ' Skips the full 7-byte PR3K trailer when the stop could not be created,
                    ' keeping the reader aligned for the common tail.
                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()

                End If

            End If
        End If

        ' The common tail is the same as in PR3I.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble()
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

        oTradeCondition.VBARule = oReader.ReadString

        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' The order record layout did not change between PR3I and PR3K, so this reads exactly the same
    ''' 80-byte retired block and field order.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2007PR3K(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean()
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean()
        oTradePlanOrder.OrderError = oBin.ReadBoolean()
        oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = oBin.ReadInt16()
        oTradePlanOrder.OrderAction = oBin.ReadInt16()
        oTradePlanOrder.OrderType = oBin.ReadInt16()
        oTradePlanOrder.OrderTIF = oBin.ReadInt16()
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32()
        oTradePlanOrder.TimeLimit = oBin.ReadInt32()
        oTradePlanOrder.Quantity = oBin.ReadSingle()
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle()

        'HACK This section is deprecated, but we need to read it anyway to "eat" the data
        oBin.ReadInt32()
        ' LimitOffset and StopOffset are the only Doubles kept from the retired block. The others
        ' are read only to advance the stream.
        oTradePlanOrder.LimitOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16()
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16()
        oTradePlanOrder.LimitOffsetDirection = oBin.ReadInt16()
        oTradePlanOrder.LimitOffsetUnit = oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        'ENDHACK

        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble()
        ' ExecutedPrice is the last field of the order record. The condition reader goes straight
        ' on to the stop section or the common tail after it.
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble()

        'Changed the legacy route name to Default for vba calls to work
        If VB.StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"

    End Sub

#End Region 'PR3K

#Region "2007 PR4F"

    ''' <summary>
    ''' Runs the same INI pruning and version update as the PR3J step. Unlike PR3J and PR3K, it does
    ''' not clear goProcess.ProcessMajor.
    ''' </summary>
    Private Sub UpdateTo2007PR4F(ByVal oDatabase As dao.Database, ByRef sVersion As String)
        Dim sSQL As String

        sVersion = "2007 PR4F"

        'Drop all sections in the INI table not in the plan, excluding version
        '   (since we could be running 2007 PR4A) and TradePlans DefaultPlan
        sSQL = "Delete From [INI] Where ([Section] <> 'Brokerage Settings' And [Item] <> 'Default Broker') AND ([Section] <> 'Default' And [Item] <> 'Version') AND ([Section] <> 'TradePlans' And [Item] <> 'DefaultPlan')"
        ' Executes before the version is written, so an error here leaves the stored version
        ' unchanged.
        oDatabase.Execute(sSQL)

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        ' Records the new version through SQLFixup, on every row of Version, as in the earlier
        ' steps.
        oDatabase.Execute(sSQL)

    End Sub

#End Region 'PR4F

End Module
