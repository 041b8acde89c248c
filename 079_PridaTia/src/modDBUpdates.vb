' Upgrades a DAO database one version at a time, from whatever string the Version table holds up
' to the newest step in the chain. UpdateDB reads the version once and then walks an ordered
' series of If checks. Each upgrade step takes sVersion ByRef and overwrites it, so the If right
' after it matches and the next step runs in the same call. Each step shown follows one pattern:
' it sets goProcess.ProcessMajor, converts data, writes the new number into the Version table, and
' then clears the status. The 2006 PR2A step decodes each stored trade plan blob in the old binary
' layout and writes it back in the new one, for both the Templates and the TradePlans tables.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports BelleTec
Imports QuariRex
Imports EvmeRen
Imports LanbeRa
Imports PelviLix
Imports System.Collections.Generic
Imports System.IO

Partial Friend Module modDBUpdates

    Private Const PRIMARY_KEY As String = "PrimaryKey"

    ''' <summary>
    ''' Runs every upgrade step needed to bring oDatabase forward from its stored version. The If
    ''' lines must stay in version order, because each one can only match a value set by a step
    ''' above it. A version string that no line recognises, including an empty one, matches nothing,
    ''' and the sub returns without changing anything.
    ''' </summary>
    Friend Sub UpdateDB(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)

        ' The Version table is created first because GetVersionNumber reads from it on the next
        ' line.
        If TableExists(oDatabase, "Version") = False Then AddVersionTable(oDatabase)

        ' This is the only read from the database; from here on the chain is driven by sVersion,
        ' which the steps change ByRef. All comparisons use CompareMethod.Text, so case is
        ' ignored.
        Dim sVersion As String = GetVersionNumber(oDatabase)
        ' A database already at this version needs no work, so none of the checks below are
        ' evaluated.
        If StrComp(sVersion, "2018 PR2S2", CompareMethod.Text) = 0 Then Exit Sub
        If StrComp(sVersion, "2006", CompareMethod.Text) = 0 Then UpdateTo2006PR2A(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR2A", CompareMethod.Text) = 0 Then UpdateTo2006PR2C(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR2C", CompareMethod.Text) = 0 Then UpdateTo2006PR3D(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR3D", CompareMethod.Text) = 0 Then UpdateTo2006PR3G(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR3G", CompareMethod.Text) = 0 Then UpdateTo2006PR4A(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR4A", CompareMethod.Text) = 0 Then UpdateTo2006PR4B(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR4B", CompareMethod.Text) = 0 Then UpdateTo2006PR4C(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR4C", CompareMethod.Text) = 0 Then UpdateTo2006PR4G(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR4G", CompareMethod.Text) = 0 Then UpdateTo2006PR5A(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR5A", CompareMethod.Text) = 0 Then UpdateTo2006PR5B(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR5B", CompareMethod.Text) = 0 Then UpdateTo2006PR5D(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR5D", CompareMethod.Text) = 0 Then UpdateTo2006PR5H(oDatabase, sVersion)
        If StrComp(sVersion, "2006 PR5H", CompareMethod.Text) = 0 Then UpdateTo2006PR5K(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2006 PR5K", CompareMethod.Text) = 0 Then UpdateTo2007PR2C(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2007 PR2C", CompareMethod.Text) = 0 Then UpdateTo2007PR3A(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2007 PR3A", CompareMethod.Text) = 0 Then UpdateTo2007PR3B(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR3B", CompareMethod.Text) = 0 Then UpdateTo2007PR3D(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR3D", CompareMethod.Text) = 0 Then UpdateTo2007PR3E(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2007 PR3E", CompareMethod.Text) = 0 Then UpdateTo2007PR3G(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR3G", CompareMethod.Text) = 0 Then UpdateTo2007PR3I(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2007 PR3I", CompareMethod.Text) = 0 Then UpdateTo2007PR3J(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR3J", CompareMethod.Text) = 0 Then UpdateTo2007PR3K(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2007 PR3K", CompareMethod.Text) = 0 Then UpdateTo2007PR4F(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR4F", CompareMethod.Text) = 0 Then UpdateTo2007PR4H(oDatabase, sVersion)
        ' Two stored versions lead into the same step, so a database at "2007 PR4I" joins the
        ' chain here.
        If StrComp(sVersion, "2007 PR4H", CompareMethod.Text) = 0 _
        Or StrComp(sVersion, "2007 PR4I", CompareMethod.Text) = 0 Then UpdateTo2007PR4M(oDatabase, sVersion)
        If StrComp(sVersion, "2007 PR4M", CompareMethod.Text) = 0 Then UpdateTo2008PR1A(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR1A", CompareMethod.Text) = 0 Then UpdateTo2008PR2A(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR2A", CompareMethod.Text) = 0 Then UpdateTo2008PR2B(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR2B", CompareMethod.Text) = 0 Then UpdateTo2008PR2E(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR2E", CompareMethod.Text) = 0 Then UpdateTo2008PR3D(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR3D", CompareMethod.Text) = 0 Then UpdateTo2008PR3M(oDatabase, sVersion)
        If StrComp(sVersion, "2008 PR3M", CompareMethod.Text) = 0 Then UpdateTo2009R1(oDatabase, sVersion)
        If StrComp(sVersion, "2009 R1", CompareMethod.Text) = 0 Then UpdateTo2009PR2D(oDatabase, sVersion)
        If StrComp(sVersion, "2009 PR2D", CompareMethod.Text) = 0 Then UpdateTo2010PR2B(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR2B", CompareMethod.Text) = 0 Then UpdateTo2010PR3A(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3A", CompareMethod.Text) = 0 Then UpdateTo2010PR3G(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2010 PR3G", CompareMethod.Text) = 0 Then UpdateTo2010PR3H(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2010 PR3H", CompareMethod.Text) = 0 Then UpdateTo2010PR3I(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2010 PR3I", CompareMethod.Text) = 0 Then UpdateTo2010PR3J(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3J", CompareMethod.Text) = 0 Then UpdateTo2010PR3K(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2010 PR3K", CompareMethod.Text) = 0 Then UpdateTo2010PR3L(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2010 PR3L", CompareMethod.Text) = 0 Then UpdateTo2010PR3M(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3M", CompareMethod.Text) = 0 Then UpdateTo2010PR3N(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3N", CompareMethod.Text) = 0 Then UpdateTo2010PR3O(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3O", CompareMethod.Text) = 0 Then UpdateTo2010PR3P(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3P", CompareMethod.Text) = 0 Then UpdateTo2010PR3Q(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3Q", CompareMethod.Text) = 0 Then UpdateTo2010PR3X(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3X", CompareMethod.Text) = 0 Then UpdateTo2010PR3Y(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR3Y", CompareMethod.Text) = 0 Then UpdateTo2010PR5F(oDatabase, sVersion)
        If StrComp(sVersion, "2010 PR5F", CompareMethod.Text) = 0 Then UpdateTo2011R1(oDatabase, sVersion)
        If StrComp(sVersion, "2011 R1", CompareMethod.Text) = 0 Then UpdateTo2011PR2K(oDatabase, sVersion)
        ' "2011 PR2J" is accepted only as a stored starting value, alongside "2011 PR2K", and both
        ' continue through the same step.
        If StrComp(sVersion, "2011 PR2J", CompareMethod.Text) = 0 OrElse StrComp(sVersion, "2011 PR2K", CompareMethod.Text) = 0 Then UpdateTo2011PR3A(oDatabase, sVersion)
        If StrComp(sVersion, "2011 PR3A", CompareMethod.Text) = 0 Then UpdateTo2011PR3L(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2011 PR3L", CompareMethod.Text) = 0 Then UpdateTo2011PR3X(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2011 PR3X", CompareMethod.Text) = 0 Then UpdateTo2011PR3Y(oDatabase, sVersion)
        If StrComp(sVersion, "2011 PR3Y", CompareMethod.Text) = 0 Then UpdateTo2012R1A(oDatabase, sVersion)
        If StrComp(sVersion, "2012 R1A", CompareMethod.Text) = 0 Then UpdateTo2012R2E(oDatabase, sVersion)
        If StrComp(sVersion, "2012 PR2E", CompareMethod.Text) = 0 Then UpdateTo2013R2G(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2013 PR2G", CompareMethod.Text) = 0 Then UpdateTo2016R1(oDatabase, sVersion)
        If StrComp(sVersion, "2016 R1", CompareMethod.Text) = 0 Then UpdateTo2016PR3A(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2016 PR3A", CompareMethod.Text) = 0 Then UpdateTo2016PR3D(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2016 PR3D", CompareMethod.Text) = 0 Then UpdateTo2018R1(oDatabase, sVersion)
        If StrComp(sVersion, "2018 R1", CompareMethod.Text) = 0 Then UpdateTo2018PR2D(oDatabase, oOTUtility, sVersion)
        If StrComp(sVersion, "2018 PR2D", CompareMethod.Text) = 0 Then UpdateTo2018PR2S(oDatabase, sVersion)
        ' Both "2018 PR2D" and "2018 PR2S1" go through UpdateTo2018PR2S.
        If StrComp(sVersion, "2018 PR2S1", CompareMethod.Text) = 0 Then UpdateTo2018PR2S(oDatabase, sVersion)

    End Sub

#Region "2006 PR2A"

    ''' <summary>
    ''' sVersion is changed before any conversion runs, so the caller sees the new value as soon as
    ''' this sub returns. The Version row is only written after both the template and the trade plan
    ''' rewrites have finished.
    ''' </summary>
    Private Sub UpdateTo2006PR2A(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Trade Plans.")
        sVersion = "2006 PR2A"
        UpdateTemplates2A(oDatabase, oOTUtility)
        UpdateTradePlans2A(oDatabase, oOTUtility)
        ' The UPDATE has no WHERE clause, so every row in [Version] gets the new number. The value
        ' goes through SQLFixup because it is concatenated into the SQL text.
        Dim sSQL As String = "Update [Version] Set [Number] = '" & modDBUtils.SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)
        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Rewrites the TradePlanData blob of every row in [Templates] from the old layout to the new
    ''' one. Templates carry no account or symbol columns, so fixed placeholder identity values are
    ''' passed instead. TradePlanToBinary2A never writes those identity fields, so they do not reach
    ''' the stored bytes.
    ''' </summary>
    Private Sub UpdateTemplates2A(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)

        Dim sSQL As String = "Select [TradePlanData] From [Templates]"
        ' A dynaset is opened because the loop edits each row in place with Edit and Update.
        Dim oRS As dao.Recordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        With oRS

            Do While Not .EOF
                Dim oTradePlan As New CTradePlan
                Dim bin As BinaryReader = CDBUtils.ReadBinaryData(.Fields("TradePlanData"))
                ' The placeholders are empty strings, symbol type -1, periodicity 255 cast to
                ' enuPeriodicity, and compression 0.
                TradePlanFromBinary2A("", "", "", "", -1, CType(255, enuPeriodicity), 0, oOTUtility, oTradePlan, bin)

                Dim oMemoryStream As New MemoryStream
                Dim bout As New BinaryWriter(oMemoryStream)
                TradePlanToBinary2A(oTradePlan, bout)
                ' Edit must come before the field is written, and Update commits the new bytes to
                ' the current row. Only then is the reader over the old bytes closed.
                .Edit()
                CDBUtils.AppendBinaryData(oMemoryStream, .Fields("TradePlanData"))
                .Update()
                bin.Close()
                bin = Nothing
                oTradePlan = Nothing
                bout.Close()
                bout = Nothing
                oMemoryStream = Nothing

                .MoveNext()
            Loop
            .Close()
        End With

    End Sub

    ''' <summary>
    ''' Does the same rewrite as UpdateTemplates2A for [TradePlans], except that the identity values
    ''' come from each row's own columns instead of placeholders.
    ''' </summary>
    Private Sub UpdateTradePlans2A(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility)

        Dim sSQL As String = "Select [AccountNumber], [Symbol], [Country], [Exchange], [SymbolType], " & _
                             "       [Periodicity], [Compression], [TradePlanData] From [TradePlans]"
        Dim oRS As dao.Recordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        With oRS
            Dim sAccountNumber As String
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As enuSymbolType
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short

            Do While Not .EOF
                ' CStr, CType and CShort cannot convert a Null field value, so each of these
                ' columns must hold a value in every row for the conversion to succeed.
                sAccountNumber = CStr(CType(.Fields("AccountNumber"), dao._Field).Value)
                sSymbol = CStr(CType(.Fields("Symbol"), dao._Field).Value)
                sCountry = CStr(CType(.Fields("Country"), dao._Field).Value)
                sExchange = CStr(CType(.Fields("Exchange"), dao._Field).Value)
                nSymbolType = CType(CType(.Fields("SymbolType"), dao._Field).Value, enuSymbolType)
                nPeriodicity = CType(CType(.Fields("Periodicity"), dao._Field).Value, enuPeriodicity)
                nCompression = CShort(CType(.Fields("Compression"), dao._Field).Value)

                Dim bin As BinaryReader = CDBUtils.ReadBinaryData(.Fields("TradePlanData"))
                Dim oTradePlan As New CTradePlan
                TradePlanFromBinary2A(sAccountNumber, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oTradePlan, bin)

                Dim oMemoryStream As New MemoryStream
                Dim bout As New BinaryWriter(oMemoryStream)
                TradePlanToBinary2A(oTradePlan, bout)
                .Edit()
                CDBUtils.AppendBinaryData(oMemoryStream, .Fields("TradePlanData"))
                .Update()
                bin.Close()
                bin = Nothing
                oTradePlan = Nothing
                bout.Close()
                bout = Nothing
                oMemoryStream = Nothing

                .MoveNext()
            Loop
            .Close()
        End With

    End Sub

    ''' <summary>
    ''' Writes the new plan layout. The header fields are written in the same order
    ''' TradePlanFromBinary2A reads them: Started, CurrentStep, PreviousStep, InitialQuantity. The
    ''' step count follows, then each step in list order.
    ''' </summary>
    Private Sub TradePlanToBinary2A(ByVal oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)

        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' The count is written ahead of the steps so that the reader knows how many step records
        ' follow.
        oWriter.Write(oTradePlan.Steps.Count)
        For Each oTradeStep As CTradeStep In oTradePlan.Steps
            TradeStepToBinary2A(oTradeStep, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Copies the identity arguments onto the plan and then reads the old layout from oReader. The
    ''' layout is a Boolean, two Int32 values, a Single, an Int32 step count, and that many step
    ''' records. Every read advances the stream, so the order here must match the writer exactly.
    ''' </summary>
    Private Sub TradePlanFromBinary2A(ByVal sAccountNumber As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                      ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, _
                                      ByVal oOTUtility As IOTUtility, ByVal oTradePlan As ITradePlan, ByVal oReader As BinaryReader)

        oTradePlan.AccountName = sAccountNumber
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        Dim nCount As Integer = oReader.ReadInt32
        ' A count of zero, or a negative count, runs the loop zero times and leaves the plan with
        ' no steps.
        For nIndex As Integer = 0 To nCount - 1
            Dim oTradeStep As CTradeStep = New CTradeStep
            TradeStepFromBinary2A(oTradeStep, oReader, oOTUtility)
            oTradePlan.AddTradeStep(oTradeStep)
        Next

    End Sub

    ''' <summary>
    ''' The two retired fields are still written as 0 and False so the step record keeps its old
    ''' shape. Dates are stored as OLE Automation doubles, and the condition count is written ahead
    ''' of the conditions.
    ''' </summary>
    Private Sub TradeStepToBinary2A(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)

        oWriter.Write(0.0!)  'Previously QuantityInCurrency
        oWriter.Write(False)  'Previously QuantityInPercent
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        oWriter.Write(oTradeStep.Conditions.Count)
        For Each oTradeCondition As CTradeCondition In oTradeStep.Conditions
            TradeConditionToBinary2A(oTradeCondition, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' The retired Single and Boolean are read and thrown away; skipping these reads would shift
    ''' every field after them. A step with a count of 0 gets no conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2A(ByVal oTradeStep As ITradeStep, ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility)

        oReader.ReadSingle()  'Previously QuantityInCurrency
        oReader.ReadBoolean()  'Previously QuantityInPercent
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        Dim nCount As Integer = oReader.ReadInt32
        For nIndex As Integer = 0 To nCount - 1
            Dim oTradeCondition As CTradeCondition = New CTradeCondition
            TradeConditionFromBinary2A(oTradeCondition, oReader, oOTUtility)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next

    End Sub

    ''' <summary>
    ''' Reads one condition. It starts with two Int16 values, the condition type and the virtual
    ''' type. An Entry or Exit condition then carries one order block. A Filter or Exit condition
    ''' whose virtual type is Stop then carries a stop block. The five trailing fields follow for
    ''' every condition, so an Exit stop condition holds an order block, then a stop block, then the
    ''' trailing fields.
    ''' </summary>
    Private Sub TradeConditionFromBinary2A(ByVal oTradeCondition As ITradeCondition, ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility)

        ' Stored stop keys are looked up in this SDK collection, and the matching value is passed
        ' to CreateStop.
        Dim oStops As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.eStops)
        oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.eEntry _
        Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.eExit Then
            ' Orders(0) is the order just added, because the condition is created new by
            ' TradeStepFromBinary2A and starts with no orders.
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary2A(oReader, oTradeCondition.Orders(0))
        End If
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.eFilter _
        Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.eExit Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.eStop Then
                Dim nLen As Integer
                Dim sKey As String
                Dim sName As String
                Dim nCount As Integer
                Dim nValue As Single

                ' The key is stored with a one-byte length prefix, so it can be at most 255
                ' characters. ReadChars counts characters in the reader's encoding, not raw bytes.
                nLen = oReader.ReadByte
                sKey = New String(oReader.ReadChars(nLen))
                nCount = oReader.ReadInt32
                oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oStops(sKey)))
                If Not oTradeCondition.Stop Is Nothing Then
                    With oTradeCondition.Stop
                        ' Every stored parameter is read whether or not it is applied, which keeps
                        ' the stream aligned.
                        For nIndex As Integer = 0 To nCount - 1
                            nLen = oReader.ReadByte
                            sName = New String(oReader.ReadChars(nLen))
                            nValue = oReader.ReadSingle
                            ' A stored value is applied only when its name matches, ignoring case,
                            ' the stop's parameter name at the same index. For example, if the
                            ' stored pairs are ("Period", 14) and ("Factor", 2) and the stop's
                            ' parameter 1 is named "Multiplier", Period gets 14 and the 2 is read
                            ' but dropped.
                            If StrComp(sName, CType(oTradeCondition.Stop, CPlottableBase).ParameterName(nIndex), CompareMethod.Text) = 0 Then CType(oTradeCondition.Stop, CPlottableBase).ParameterValue(nIndex) = nValue
                        Next
                        ' These two fields follow the parameter list and are read only after all
                        ' the parameters have been consumed.
                        .UseClosePrice = oReader.ReadBoolean
                        .Unit = CType(oReader.ReadInt16, enuPriceUnit)
                    End With
                Else
                    ' The stop data is still read so the stream stays aligned.
                    For nIndex As Integer = 0 To nCount - 1
                        nLen = oReader.ReadByte
                        oReader.ReadChars(nLen)
                        oReader.ReadSingle()
                    Next
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If
        ' These five fields close every condition record, whatever its type.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble()
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

    End Sub

    ''' <summary>
    ''' Reads one old order block. It holds three Booleans, three strings in CBinaryUtils format,
    ''' four Int16 enum values, two Singles, an Int32, six Doubles and two Int16 values, then two OA
    ''' dates and two Doubles. The values read without being assigned are discarded, but those reads
    ''' must stay so the later fields line up.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2A(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean

        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)

        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)

        oTradePlanOrder.Quantity = CType(oBin.ReadSingle, Single)
        oTradePlanOrder.QuantityPercent = CType(oBin.ReadSingle, Single)
        ' This Int32 is read and discarded; it lies between QuantityPercent and LimitOffset.
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = CType(oBin.ReadDouble, Double)
        ' The Double after LimitOffset is read and discarded.
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = CType(oBin.ReadDouble, Double)
        ' Three more Doubles after StopOffset are read and discarded before the offset direction
        ' and unit.
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)

        ' Both dates are stored as OLE Automation doubles, like the step dates.
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble()
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
        ' The route name "Dalriza" is replaced with "Default", ignoring case.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"

    End Sub

#End Region

#Region "2006 PR2C"

    ''' <summary>
    ''' Follows the same pattern as UpdateTo2006PR2A. Orders are updated first, then positions, and
    ''' the linking step runs only after both have been converted. The new version is recorded only
    ''' when all three steps have finished.
    ''' </summary>
    Private Sub UpdateTo2006PR2C(ByVal oDatabase As dao.Database, ByRef sVersion As String)

        goProcess.ProcessMajor = TL("Updating Orders and Positions Structure.")
        sVersion = "2006 PR2C"
        UpdateOrders2C(oDatabase)
        UpdatePositions2C(oDatabase)
        LinkOrdersPositions2C(oDatabase)
        ' As in the PR2A step, every row of [Version] is set, and the value goes through SQLFixup
        ' before being concatenated into the SQL text.
        Dim sSQL As String = "Update [Version] Set [Number] = '" & modDBUtils.SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)
        goProcess.ProcessMajor = ""

    End Sub

#End Region

End Module
