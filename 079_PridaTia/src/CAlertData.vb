Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix

''' <summary>
''' The alert manager's store: one row of the Alerts table per alert, in the database whose path the
''' manager is given (made where it is missing), its AlertID the table's counter. The table is made
''' where it is missing, with a column for each IAlert property (the old portfolio table's names
''' where ImportAlerts reads them: Direction_Below, WAV Path). The class was in no folder and is
''' written for this project from CAlertManager's calls.
''' </summary>
Friend Class CAlertData
    Implements IDisposable

    Private Const ALERTS_TABLE As String = "Alerts"

    Private moDB As dao.Database

    Friend Sub New(ByVal sDBPath As String)
        ' The database is made where it is missing, as CIni makes a settings database
        If IO.File.Exists(sDBPath) Then
            moDB = modUtility.goDBEngine.OpenDatabase(sDBPath)
        Else
            moDB = modUtility.goDBEngine.CreateDatabase(sDBPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        End If
        If Not QuariRex.CDBUtils.TableExists(moDB, ALERTS_TABLE) Then
            moDB.Execute("CREATE TABLE [Alerts] ([AlertID] COUNTER PRIMARY KEY, [Symbol] TEXT(255), [Country] TEXT(50), [Exchange] TEXT(50), " &
                         "[SymbolType] LONG, [Periodicity] LONG, [Compression] SHORT, [Limit] SINGLE, [Direction_Below] BIT, [RTField] LONG, " &
                         "[Status] LONG, [GTC] BIT, [Timeout] LONG, [ShowChart] BIT, [DateCreated] DATETIME, [AlertType] LONG, [WAV Path] TEXT(255), " &
                         "[PlayTimes] LONG, [DateHit] DATETIME, [RTValueHit] SINGLE, [Trendline] BIT, [TrendlineDate1] DATETIME, " &
                         "[TrendlineDate2] DATETIME, [TrendlinePrice1] SINGLE, [TrendlinePrice2] SINGLE, [AlertSignalType] LONG, " &
                         "[AlertSignalDirection] LONG, [AlertAlwaysActive] BIT, [AlertPatterns] MEMO, [Strategy] TEXT(255), " &
                         "[LongIndicator] MEMO, [ShortIndicator] MEMO)")
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If moDB IsNot Nothing Then moDB.Close()
        moDB = Nothing
    End Sub

    ''' <summary>
    ''' Expired alerts are dropped before the manager loads the rest.
    ''' </summary>
    Friend Sub CleanupAlerts()
        moDB.Execute("DELETE FROM [Alerts] WHERE [Status] = " & CInt(IAlertManager.enuAlertStatus.Alert_Expired))
    End Sub

    ''' <summary>
    ''' Every stored alert, in the order of its ID; False where there is none.
    ''' </summary>
    Friend Function LoadAlerts(ByRef colAlerts As ArrayList) As Boolean
        Dim oRS As dao.Recordset = moDB.OpenRecordset("SELECT * FROM [Alerts] ORDER BY [AlertID]", dao.RecordsetTypeEnum.dbOpenSnapshot)
        colAlerts = New ArrayList
        While Not oRS.EOF
            Dim oAlert As IAlert = New CVTAlert
            oAlert.AlertID = oRS.Fields("AlertID").Value
            ReadFields(oRS, oAlert)
            colAlerts.Add(oAlert)
            oRS.MoveNext()
        End While
        oRS.Close()
        Return colAlerts.Count > 0
    End Function

    ''' <summary>
    ''' Stores a new alert and gives it the ID the table counted.
    ''' </summary>
    Friend Function AddAlert(ByVal oAlert As IAlert) As Boolean
        Dim oRS As dao.Recordset = moDB.OpenRecordset(ALERTS_TABLE, dao.RecordsetTypeEnum.dbOpenDynaset)
        oRS.AddNew()
        WriteFields(oRS, oAlert)
        oRS.Update()
        oRS.Bookmark = oRS.LastModified
        oAlert.AlertID = oRS.Fields("AlertID").Value
        oRS.Close()
        Return True
    End Function

    Friend Sub UpdateAlert(ByVal oAlert As IAlert)
        Dim oRS As dao.Recordset = moDB.OpenRecordset("SELECT * FROM [Alerts] WHERE [AlertID] = " & oAlert.AlertID, dao.RecordsetTypeEnum.dbOpenDynaset)
        If Not oRS.EOF Then
            oRS.Edit()
            WriteFields(oRS, oAlert)
            oRS.Update()
        End If
        oRS.Close()
    End Sub

    Friend Sub RemoveAlert(ByVal nAlertID As Integer)
        moDB.Execute("DELETE FROM [Alerts] WHERE [AlertID] = " & nAlertID)
    End Sub

    Private Shared Sub WriteFields(ByVal oRS As dao.Recordset, ByVal oAlert As IAlert)
        With oAlert
            oRS.Fields("Symbol").Value = .Symbol
            oRS.Fields("Country").Value = .Country
            oRS.Fields("Exchange").Value = .Exchange
            oRS.Fields("SymbolType").Value = CInt(.SymbolType)
            oRS.Fields("Periodicity").Value = CInt(.Periodicity)
            oRS.Fields("Compression").Value = .Compression
            oRS.Fields("Limit").Value = .Limit
            oRS.Fields("Direction_Below").Value = .DirectionBelow
            oRS.Fields("RTField").Value = CInt(.RTField)
            oRS.Fields("Status").Value = CInt(.Status)
            oRS.Fields("GTC").Value = .GTC
            oRS.Fields("Timeout").Value = .Timeout
            oRS.Fields("ShowChart").Value = .ShowChart
            oRS.Fields("DateCreated").Value = .DateCreated
            oRS.Fields("AlertType").Value = .AlertType
            oRS.Fields("WAV Path").Value = .WAVPath
            oRS.Fields("PlayTimes").Value = .PlayTimes
            oRS.Fields("DateHit").Value = .DateHit
            oRS.Fields("RTValueHit").Value = .RTValueHit
            oRS.Fields("Trendline").Value = .Trendline
            oRS.Fields("TrendlineDate1").Value = .TrendlineDate1
            oRS.Fields("TrendlineDate2").Value = .TrendlineDate2
            oRS.Fields("TrendlinePrice1").Value = .TrendlinePrice1
            oRS.Fields("TrendlinePrice2").Value = .TrendlinePrice2
            oRS.Fields("AlertSignalType").Value = .AlertSignalType
            oRS.Fields("AlertSignalDirection").Value = CInt(.AlertSignalDirection)
            oRS.Fields("AlertAlwaysActive").Value = .AlertAlwaysActive
            oRS.Fields("AlertPatterns").Value = If(.AlertPatterns Is Nothing, "", String.Join(vbTab, .AlertPatterns))
            oRS.Fields("Strategy").Value = .Strategy
            oRS.Fields("LongIndicator").Value = .LongIndicator
            oRS.Fields("ShortIndicator").Value = .ShortIndicator
        End With
    End Sub

    Private Shared Sub ReadFields(ByVal oRS As dao.Recordset, ByVal oAlert As IAlert)
        With oAlert
            .Symbol = modDBUtils.ScreenForNull(oRS.Fields("Symbol").Value, "")
            .Country = modDBUtils.ScreenForNull(oRS.Fields("Country").Value, "")
            .Exchange = modDBUtils.ScreenForNull(oRS.Fields("Exchange").Value, "")
            .SymbolType = modDBUtils.ScreenForNull(oRS.Fields("SymbolType").Value, 0)
            .Periodicity = modDBUtils.ScreenForNull(oRS.Fields("Periodicity").Value, 0)
            .Compression = modDBUtils.ScreenForNull(oRS.Fields("Compression").Value, 0S)
            .Limit = modDBUtils.ScreenForNull(oRS.Fields("Limit").Value, 0.0F)
            .DirectionBelow = modDBUtils.ScreenForNull(oRS.Fields("Direction_Below").Value, False)
            .RTField = modDBUtils.ScreenForNull(oRS.Fields("RTField").Value, 0)
            .Status = modDBUtils.ScreenForNull(oRS.Fields("Status").Value, 0)
            .GTC = modDBUtils.ScreenForNull(oRS.Fields("GTC").Value, False)
            .Timeout = modDBUtils.ScreenForNull(oRS.Fields("Timeout").Value, 0)
            .ShowChart = modDBUtils.ScreenForNull(oRS.Fields("ShowChart").Value, False)
            .DateCreated = modDBUtils.ScreenForNull(oRS.Fields("DateCreated").Value, #1/1/1970#)
            .AlertType = modDBUtils.ScreenForNull(oRS.Fields("AlertType").Value, 0)
            .WAVPath = modDBUtils.ScreenForNull(oRS.Fields("WAV Path").Value, "")
            .PlayTimes = modDBUtils.ScreenForNull(oRS.Fields("PlayTimes").Value, 0)
            .DateHit = modDBUtils.ScreenForNull(oRS.Fields("DateHit").Value, #1/1/1970#)
            .RTValueHit = modDBUtils.ScreenForNull(oRS.Fields("RTValueHit").Value, 0.0F)
            .Trendline = modDBUtils.ScreenForNull(oRS.Fields("Trendline").Value, False)
            .TrendlineDate1 = modDBUtils.ScreenForNull(oRS.Fields("TrendlineDate1").Value, #1/1/1970#)
            .TrendlineDate2 = modDBUtils.ScreenForNull(oRS.Fields("TrendlineDate2").Value, #1/1/1970#)
            .TrendlinePrice1 = modDBUtils.ScreenForNull(oRS.Fields("TrendlinePrice1").Value, 0.0F)
            .TrendlinePrice2 = modDBUtils.ScreenForNull(oRS.Fields("TrendlinePrice2").Value, 0.0F)
            .AlertSignalType = modDBUtils.ScreenForNull(oRS.Fields("AlertSignalType").Value, 0)
            .AlertSignalDirection = modDBUtils.ScreenForNull(oRS.Fields("AlertSignalDirection").Value, 0)
            .AlertAlwaysActive = modDBUtils.ScreenForNull(oRS.Fields("AlertAlwaysActive").Value, False)
            Dim sPatterns As String = modDBUtils.ScreenForNull(oRS.Fields("AlertPatterns").Value, "")
            .AlertPatterns = If(sPatterns = "", Nothing, sPatterns.Split(CChar(vbTab)))
            .Strategy = modDBUtils.ScreenForNull(oRS.Fields("Strategy").Value, "")
            .LongIndicator = modDBUtils.ScreenForNull(oRS.Fields("LongIndicator").Value, "")
            .ShortIndicator = modDBUtils.ScreenForNull(oRS.Fields("ShortIndicator").Value, "")
        End With
    End Sub

End Class
