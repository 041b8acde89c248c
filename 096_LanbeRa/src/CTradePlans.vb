Imports System.IO

''' <summary>
''' The trade plans of one broker that CTradePlanManager runs: one active plan an account and
''' symbol, and the plans completed since the start. The active plans are kept in the brokerage
''' database's [TradePlans] table (a row a plan, its binary form in [TradePlanData], as 079's
''' database updates read it), written as CPositionDatabase writes its rows. The class was in no
''' folder; it is written for this project from the manager's needs and 079's table.
''' </summary>
Public Class CTradePlans

    Private Const TRADE_PLANS_TABLE As String = "TradePlans"
    Private Const QUERYDEF_DELETE As String = "TradePlans_DELETE"

    Private ReadOnly mcolPlans As New Dictionary(Of String, ITradePlan)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mlistCompleted As New List(Of ITradePlan)
    Private moBrokerageDB As dao.Database
    Private msBroker As String

    Friend Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = If(sBroker, "")
        moBrokerageDB = oBrokerageDB
        If moBrokerageDB IsNot Nothing Then
            EnsureTables(moBrokerageDB)
            SetupQueryDefs()
        End If
    End Sub

    ''' <summary>
    ''' The brokerage database that 081 ships holds neither the plans' table nor the fulcrums'
    ''' (079's database updates, which added them, are not built): they are made here, empty, where
    ''' missing, with the columns those updates leave ([Fulcrums] as CFulcrumData reads and writes
    ''' it).
    ''' </summary>
    Friend Shared Sub EnsureTables(ByVal oDB As dao.Database)
        If Not PelviLix.modDBUtils.DAOTableExists(oDB, TRADE_PLANS_TABLE) Then
            oDB.Execute("CREATE TABLE [TradePlans] ([Brokerage] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, " &
                        "[Symbol] TEXT(50) NOT NULL, [Country] TEXT(50) NOT NULL, [Exchange] TEXT(50) NOT NULL, [SymbolType] INT NOT NULL, " &
                        "[Periodicity] INT NOT NULL, [Compression] INT NOT NULL, [TPExchange] TEXT(50), [TradePlanData] IMAGE, " &
                        "[Active] BIT NOT NULL, [TradePlanID] LONG, " &
                        "PRIMARY KEY ([Brokerage], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [AccountName]))")
        End If
        If Not PelviLix.modDBUtils.DAOTableExists(oDB, "Fulcrums") Then
            oDB.Execute("CREATE TABLE [Fulcrums] ([FulcrumID] COUNTER, [State] INT NOT NULL, [ArmedCondition] INT NOT NULL, " &
                        "[ATRPeriods] INT NOT NULL, [Broker] TEXT(255) NOT NULL, [Symbol] TEXT(50) NOT NULL, [Country] TEXT(50) NOT NULL, " &
                        "[Exchange] TEXT(50) NOT NULL, [SymbolType] INT NOT NULL, [Periodicity] INT NOT NULL, [Compression] INT NOT NULL, " &
                        "[AccountName] TEXT(255) NOT NULL, [AlwaysActive] BIT NOT NULL, [Date1] DATE NOT NULL, [Date2] DATE NOT NULL, " &
                        "[DateActivated] DATE NOT NULL, [DateExpired] DATE NOT NULL, [FulcrumCushionActive] BIT NOT NULL, " &
                        "[FulcrumCushion] SINGLE NOT NULL, [FulcrumCushionUnit] INT NOT NULL, [FulcrumUpperCushionLevel] SINGLE NOT NULL, " &
                        "[FulcrumLowerCushionLevel] SINGLE NOT NULL, [FulcrumLevel] SINGLE NOT NULL, [PeriodsActive] INT NOT NULL, " &
                        "[PeriodsRemaining] INT NOT NULL, [Price1] SINGLE NOT NULL, [Price2] SINGLE NOT NULL, [InitialQuantity] SINGLE NOT NULL, " &
                        "[TradeCondition] INT NOT NULL, [TradePlan] TEXT(255) NOT NULL, [ArmedRule] INT NOT NULL, [TradeRule] INT NOT NULL, " &
                        "[TradingCushionActive] BIT NOT NULL, [TradingCushion] SINGLE NOT NULL, [TradingCushionUnit] INT NOT NULL, " &
                        "[TradingUpperCushionLevel] SINGLE NOT NULL, [TradingLowerCushionLevel] SINGLE NOT NULL, " &
                        "[ReActivateCount] INT NOT NULL, [ArmWithinZone] BIT NOT NULL, PRIMARY KEY ([FulcrumID]))")
        End If
    End Sub

    ''' <summary>The key of a plan: account and symbol.</summary>
    Friend Shared Function Key(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return String.Join("|", sAccount, sSymbol, sCountry, sExchange, CInt(nSymbolType).ToString)
    End Function

    Friend Shared Function Key(ByVal oTradePlan As ITradePlan) As String
        With oTradePlan
            Return Key(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Function

    Friend Function Item(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
        Dim oPlan As ITradePlan = Nothing
        mcolPlans.TryGetValue(Key(sAccount, sSymbol, sCountry, sExchange, nSymbolType), oPlan)
        Return oPlan
    End Function

    ''' <summary>The active plans, each once.</summary>
    Friend Function Plans() As List(Of ITradePlan)
        Return mcolPlans.Values.ToList
    End Function

    Friend Function Completed() As List(Of ITradePlan)
        Return mlistCompleted
    End Function

    ''' <summary>Makes the plan the active one of its account and symbol, and stores it.</summary>
    Friend Sub Add(ByVal oTradePlan As ITradePlan)
        mcolPlans(Key(oTradePlan)) = oTradePlan
        Save(oTradePlan)
    End Sub

    ''' <summary>Takes the plan out of the active ones (and the table); a completed plan is kept in the session's list.</summary>
    Friend Sub Remove(ByVal oTradePlan As ITradePlan)
        mcolPlans.Remove(Key(oTradePlan))
        If oTradePlan.Completed AndAlso Not mlistCompleted.Contains(oTradePlan) Then mlistCompleted.Add(oTradePlan)
        DeleteRow(oTradePlan)
    End Sub

    ''' <summary>The active plans of this broker from the table; a row that cannot be read is left out.</summary>
    Friend Sub Load(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
        Dim oQuery As dao.QueryDef
        Dim oRS As dao.Recordset
        Dim oReader As BinaryReader
        Dim oPlan As ITradePlan

        mcolPlans.Clear()
        If moBrokerageDB Is Nothing Then Exit Sub
        oQuery = moBrokerageDB.CreateQueryDef("", "Parameters [parBrokerage] Text; Select * From [" & TRADE_PLANS_TABLE & "] Where [Brokerage] = [parBrokerage]")
        oQuery.Parameters("parBrokerage").Value = msBroker
        oRS = oQuery.OpenRecordset(dao.RecordsetTypeEnum.dbOpenForwardOnly)
        Do While Not oRS.EOF
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
            If oReader IsNot Nothing Then
                Try
                    oPlan = New CTradePlan
                    oPlan.FromBinary(CStr(oRS.Fields("AccountName").Value), CStr(oRS.Fields("Symbol").Value), CStr(oRS.Fields("Country").Value), CStr(oRS.Fields("Exchange").Value),
                                     CType(oRS.Fields("SymbolType").Value, enuSymbolType), CType(oRS.Fields("Periodicity").Value, enuPeriodicity), CShort(oRS.Fields("Compression").Value),
                                     CStr(oRS.Fields("TPExchange").Value), colStops, oOTUtility, oReader)
                    mcolPlans(Key(oPlan)) = oPlan
                Catch ex As Exception
                    modOTError.LogException(ex)
                Finally
                    oReader.Close()
                End Try
            End If
            oRS.MoveNext()
        Loop
        oRS.Close()
    End Sub

    ''' <summary>Writes the plan's row anew.</summary>
    Friend Sub Save(ByVal oTradePlan As ITradePlan)
        Dim oRS As dao.Recordset
        Dim oStream As MemoryStream
        Dim oWriter As BinaryWriter

        If moBrokerageDB Is Nothing Then Exit Sub
        DeleteRow(oTradePlan)
        oRS = moBrokerageDB.OpenRecordset(TRADE_PLANS_TABLE, dao.RecordsetTypeEnum.dbOpenDynaset)
        oRS.AddNew()
        With oTradePlan
            oRS.Fields("Brokerage").Value = msBroker
            oRS.Fields("AccountName").Value = .AccountName
            oRS.Fields("Symbol").Value = .Symbol
            oRS.Fields("Country").Value = .Country
            oRS.Fields("Exchange").Value = .Exchange
            oRS.Fields("SymbolType").Value = CInt(.SymbolType)
            oRS.Fields("Periodicity").Value = CInt(.Periodicity)
            oRS.Fields("Compression").Value = CInt(.Compression)
            oRS.Fields("TPExchange").Value = If(.TPExchange, "")
            oRS.Fields("Active").Value = Not .Completed
            oRS.Fields("TradePlanID").Value = -1
        End With
        oStream = New MemoryStream
        oWriter = New BinaryWriter(oStream)
        oTradePlan.ToBinary(oWriter)
        CDBUtils.AppendBinaryData(oStream, oRS.Fields("TradePlanData"))
        oWriter.Close()
        oRS.Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
        oRS.Close()
        oTradePlan.UpdateInDB = False
    End Sub

    Private Sub DeleteRow(ByVal oTradePlan As ITradePlan)
        Dim oQuery As dao.QueryDef
        If moBrokerageDB Is Nothing Then Exit Sub
        oQuery = moBrokerageDB.QueryDefs.Item(QUERYDEF_DELETE)
        With oTradePlan
            oQuery.Parameters("parBrokerage").Value = msBroker
            oQuery.Parameters("parAccountName").Value = .AccountName
            oQuery.Parameters("parSymbol").Value = .Symbol
            oQuery.Parameters("parCountry").Value = .Country
            oQuery.Parameters("parExchange").Value = .Exchange
            oQuery.Parameters("parSymbolType").Value = CInt(.SymbolType)
        End With
        oQuery.Execute()
    End Sub

    Private Sub SetupQueryDefs()
        For nIndex As Integer = 0 To moBrokerageDB.QueryDefs.Count - 1
            If StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, QUERYDEF_DELETE, CompareMethod.Text) = 0 Then
                moBrokerageDB.QueryDefs.Delete(QUERYDEF_DELETE)
                Exit For
            End If
        Next
        moBrokerageDB.CreateQueryDef(QUERYDEF_DELETE, "Parameters [parBrokerage] Text, [parAccountName] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Long; " &
                                     "Delete From [" & TRADE_PLANS_TABLE & "] Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName] AND [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType];")
    End Sub

End Class
