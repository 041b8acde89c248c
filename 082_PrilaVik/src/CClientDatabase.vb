' Wraps one client database file, reaching it through an OLE DB connection and a DAO database
' opened side by side on the same path. Open connects both, checks the version, and loads the
' in-memory symbol objects either on the calling thread or on a thread-pool worker; SymbolsTable
' and CloseDatabases wait for that load before touching the cache. Settings come from an Ini store
' on the same path, whose "DBInfo" and "Entitlements" sections back most date and flag properties.
' Several of these properties treat 1/1/1900 as "unset" and fall back to LastHistDate. Symbol
' queries either run SQL against the Symbols table or filter the cached symbols table.
Imports System.Data.SqlClient
Imports PelviLix
Imports CallaRo
Imports System.Threading
Imports PelviLix.modApplication
Imports PelviLix.modFile
Imports System.Linq
Imports System.Globalization
Imports dao
Imports System.Data
Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib.Zip
Imports PrilaVik.CClientDatabase.ENuReportPageSize
Imports PelviLix.CIni

Partial Public Class CClientDatabase
    Implements IDisposable

    ''' <summary>
    ''' Six column names separated by the same "|" character that macLineSeps holds.
    ''' </summary>
    Private Const DBU_SCRIPT_HEADER As String = "Operation|Table|Column|Data Type|Length|Modifier"
    ''' <summary>
    ''' Shared and public, so changing an element of either array affects every instance and every
    ''' caller.
    ''' </summary>
    Public Shared macFieldSeps As Char() = ":".ToCharArray()
    Public Shared macLineSeps As Char() = "|".ToCharArray()

    ''' <summary>
    ''' Version compares major and then minor, so 2010.5 (moVersion_12B) sorts after 2010.4 and
    ''' before 2011.1.
    ''' </summary>
    Private moVersion_1 As New Version("2006.1")
    Private moVersion_2 As New Version("2006.2")
    Private moVersion_3 As New Version("2006.3")
    Private moVersion_4 As New Version("2006.4")
    Private moVersion_5 As New Version("2006.5")
    Private moVersion_6 As New Version("2006.6")
    Private moVersion_7 As New Version("2006.7")
    Private moVersion_8 As New Version("2008.1")
    Private moVersion_9 As New Version("2010.1")
    Private moVersion_10 As New Version("2010.2")
    Private moVersion_11 As New Version("2010.3")
    Private moVersion_12 As New Version("2010.4")
    Private moVersion_12B As New Version("2010.5")
    Private moVersion_14 As New Version("2011.1")
    Private moVersion_15 As New Version("2011.2")
    Private moVersion_16 As New Version("2013.1")
    Private moVersion_17 As New Version("2014.1")
    Private moVersion_18 As New Version("2014.2")
    Private moVersion_19 As New Version("2014.3")
    Private moVersion_20 As New Version("2015.1")
    Private moVersion_21 As New Version("2015.2")
    Private moVersion_22 As New Version("2017.1")
    Private moVersion_23 As New Version("2019.1")
    Private moVersion_24 As New Version("2019.2")
    Private moVersion_25 As New Version("2019.3")
    Private moVersion_26 As New Version("2019.4")
    Private moVersion_27 As New Version("2019.5")

    ''' <summary>
    ''' Shared, unlike the per-instance markers above, so every instance uses one copy.
    ''' </summary>
    Private Shared moVersionDBU As New Version("2005.1")
    Private Shared moVersionSQL As New Version("2006.1")
    Private Shared moVersionGenericUpdate As New Version("2010.1")
    Private moDBVersion As Version
    Private moOSVersion_1 As New Version("2006.1")
    Private moOSVersion As Version

    Private msCountry As String
    Private mnType As CallaRo.enuSymbolType
    Private msDbPath As String
    Private mbSymbols As Boolean
    ''' <summary>
    ''' Both connections point at msDbPath: moDB serves the SQL helpers and table checks, and
    ''' moDBDAO serves Execute and the DAO table check.
    ''' </summary>
    Private moDB As CADOConnection
    Private moDBUpd As CADOConnection
    Private moDBDAO As dao.Database
    Private moDBDAOUpd As dao.Database
    Private mrsSymbolsUpd As Recordset
    ''' <summary>
    ''' Cached from the Ini on OpenDatabases; the LastHistDate setter updates this field and the
    ''' stored value together.
    ''' </summary>
    Private mdLastHistDate As DateTime
    Private mbSetForPartialDownload As Boolean

    Private mdtSymbols As DataTable
    Private moIni As PelviLix.CIni
    ''' <summary>
    ''' Shared delegates, so InitializeStatus on any instance replaces them for all instances.
    ''' </summary>
    Private Shared mdelProgress As modPrilaVikStorage.DelegateProgress
    Private Shared mdelStatus As modPrilaVikStorage.DelegateStatus
    Private Shared mdelIsCancelled As modPrilaVikStorage.DelegateIsCancelled
    Private mnFundsGroups As modGeneral.enuFundsGroups
    Private moUSCulture As CultureInfo

    ''' <summary>
    ''' When set, Open and the deferred worker skip OpenObjects but still mark the load as done.
    ''' </summary>
    Private mbObjectsReleased As Boolean
    Friend mbDeferLoadDone As Boolean
    ''' <summary>
    ''' Starts at DateTime.MinValue, so the first ExecuteScalar or ExecuteNonQuery always reopens
    ''' moDB.
    ''' </summary>
    Private mdLastDBReOpen As DateTime

#Region "Constructor/Destructor"

    ''' <summary>
    ''' Opens synchronously: the constructor returns only after the symbol objects are loaded or
    ''' skipped.
    ''' </summary>
    Public Sub New(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDbPath As String, ByVal bSymbols As Boolean)

        msCountry = sCountry
        mnType = nType
        msDbPath = sDbPath
        ' useUserOverride False makes formatting ignore the user's regional overrides in the
        ' control panel.
        moUSCulture = New CultureInfo("EN-US", False)
        mbSymbols = bSymbols
        mnFundsGroups = modGeneral.enuFundsGroups.All

        Open(False)

    End Sub


    ''' <summary>
    ''' With bDeferOpenObjects True, the constructor returns before the symbol objects are loaded.
    ''' </summary>
    Public Sub New(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDbPath As String, ByVal bSymbols As Boolean, ByVal bDeferOpenObjects As Boolean)

        msCountry = sCountry
        mnType = nType
        msDbPath = sDbPath
        moUSCulture = New CultureInfo("EN-US", False)
        mbSymbols = bSymbols
        mnFundsGroups = modGeneral.enuFundsGroups.All

        Open(bDeferOpenObjects)

    End Sub

    Public Sub Open()

        Open(False)

    End Sub


    ''' <summary>
    ''' Order matters: connections and the Ini must exist before CheckVersion runs, and both run
    ''' before the objects load. When deferred, mbDeferLoadDone stays as it was until the worker
    ''' finishes.
    ''' </summary>
    Public Sub Open(ByVal bDefer As Boolean)

        OpenDatabases()
        CheckVersion()

        If bDefer Then
            OpenObjectsDeferred()
        Else
            ' Released objects are not reloaded, but the done flag is still set, so
            ' mbDeferLoadDone reads True on both branches.
            If Not mbObjectsReleased Then
                OpenObjects(False)
            End If
            mbDeferLoadDone = True
        End If

    End Sub


    Public Sub OpenObjectsDeferred()

        ' Returns at once; OpenObjectsDoIt then runs on a pool thread while the caller continues.
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf OpenObjectsDoIt))

    End Sub


    ''' <summary>
    ''' Worker body for the deferred load; it mirrors the non-deferred branch of Open.
    ''' </summary>
    Private Sub OpenObjectsDoIt(ByVal oState As Object)

        If Not mbObjectsReleased Then
            OpenObjects(False)
        End If
        mbDeferLoadDone = True

    End Sub

    Public Sub OpenDatabases()

        ' Reopening closes the existing connections first; any one of the three being set triggers
        ' the close.
        If (Not moDB Is Nothing) OrElse (Not moIni Is Nothing) OrElse (Not moDBDAO Is Nothing) Then
            CloseDatabases()
        End If

        ' Jet 4.0 OLE DB provider with Mode=Share Deny None, which lets the DAO handle opened next
        ' share the same file.
        moDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;" & _
            "Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msDbPath)
        moDB.Open()

        ' Second argument False opens the DAO database non-exclusively, alongside the OLE DB
        ' connection.
        moDBDAO = goDBEngine.OpenDatabase(msDbPath, False)

        moIni = New PelviLix.CIni(msDbPath, "Ini")
        ' When the keys are missing, the defaults are False and 1/1/1900.
        mbSetForPartialDownload = moIni.LoadData("DBInfo", "PartialBatchDownload", False)
        mdLastHistDate = moIni.LoadData("DBInfo", "LastHistDate", #1/1/1900#)

    End Sub

    ''' <summary>
    ''' Disposes the symbols cache, both connections and the Ini, setting each to Nothing so that a
    ''' later OpenDatabases starts clean.
    ''' </summary>
    Private Sub CloseDatabases()

        ' Waiting first keeps a deferred load from using mdtSymbols or the connections while they
        ' are being disposed.
        WaitOpenObjectsFinished()
        If Not mdtSymbols Is Nothing Then
            mdtSymbols.Dispose()
            mdtSymbols = Nothing
        End If
        If Not moDB Is Nothing Then
            moDB.Close()
            moDB = Nothing
        End If
        If Not moDBDAO Is Nothing Then
            moDBDAO.Close()
            moDBDAO = Nothing
        End If
        If Not moIni Is Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If

    End Sub

#End Region

#Region "Initialize"

    ''' <summary>
    ''' Stores the delegates in Shared fields, so they apply to every instance, not only this one.
    ''' </summary>
    Public Sub InitializeStatus(ByVal delStatus As modPrilaVikStorage.DelegateStatus, ByVal delProgress As modPrilaVikStorage.DelegateProgress, ByVal delIsCancelled As modPrilaVikStorage.DelegateIsCancelled)

        mdelStatus = delStatus
        mdelProgress = delProgress
        mdelIsCancelled = delIsCancelled

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property DBPath() As String
        Get
            Return msDbPath
        End Get
    End Property

    Public ReadOnly Property Settings() As PelviLix.CIni
        Get
            Return moIni
        End Get
    End Property

    Public ReadOnly Property SymbolsTable() As DataTable
        Get
            ' Blocks until the deferred load has finished, so callers never see a half-loaded
            ' table.
            WaitOpenObjectsFinished()
            Return mdtSymbols
        End Get
    End Property

    Public ReadOnly Property DatabaseVersion() As Version
        Get
            Return moDBVersion
        End Get
    End Property

    Public WriteOnly Property FundsGroups() As modGeneral.enuFundsGroups
        Set(ByVal value As modGeneral.enuFundsGroups)
            mnFundsGroups = value
        End Set
    End Property

    Public ReadOnly Property OmniScanVersion() As Version
        Get
            Return moOSVersion
        End Get
    End Property

    Public ReadOnly Property IsOriginalDatabase() As Boolean
        Get
            ' True only when all three dates fall on the same calendar day. For example,
            ' LastHistDate 3/5 with no stored LastHistUpdateDate (so it falls back to 3/5) and
            ' FundamentalsDate 3/5 gives True. An unset FundamentalsDate reads 1/1/1900, which
            ' gives False unless LastHistDate is also 1/1/1900.
            Return (LastHistDate.Date = LastHistUpdateDate.Date) AndAlso (LastHistDate.Date = FundamentalsDate.Date)
        End Get
    End Property

    Public ReadOnly Property IsFullHistoryDatabase() As Boolean
        Get
            ' A missing key counts as a full-history database.
            Return moIni.LoadData("DBInfo", "FullHistory", True)
        End Get
    End Property

    Public Property IsSetForPartialBatchDownload() As Boolean
        Get
            ' Partial batch download applies only to stock and commodity databases, and to the index's,
            ' the stock database's file. The setter still stores the flag for other types, but the
            ' getter reports False.
            If (mnType = enuSymbolType.Stock) OrElse (mnType = enuSymbolType.Index) OrElse (mnType = enuSymbolType.Commodity) Then
                ' Returns the cached field read at open, not a fresh Ini read.
                Return mbSetForPartialDownload
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The setter persists the value before updating the cached field.
            moIni.SaveData("DBInfo", "PartialBatchDownload", value)
            mbSetForPartialDownload = value
        End Set
    End Property

    Public Property OmniScansListsRestored() As Boolean
        Get
            Return moIni.LoadData("DBInfo", "OmniScansListsRestored", False)
        End Get
        Set(ByVal value As Boolean)
            moIni.SaveData("DBInfo", "OmniScansListsRestored", value)
        End Set
    End Property

    Public Property LastHistDate() As DateTime
        Get
            Return (mdLastHistDate)
        End Get
        Set(ByVal value As DateTime)
            mdLastHistDate = value
            moIni.SaveData("DBInfo", "LastHistDate", value)
        End Set
    End Property

    Public Property LastCompleteDate() As DateTime
        Get
            Dim dLastCompleteDate As DateTime = moIni.LoadData("DBInfo", "LastCompleteDate", #1/1/1900#)
            ' 1/1/1900 marks "never stored", so an explicitly stored 1/1/1900 also falls back to
            ' LastHistDate.
            If dLastCompleteDate = #1/1/1900# Then dLastCompleteDate = LastHistDate
            Return dLastCompleteDate
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "LastCompleteDate", value)
        End Set
    End Property

    Public Property LastUpdatedDate() As DateTime
        Get
            Dim dLastUpdatedDate As DateTime = moIni.LoadData("DBInfo", "LastUpdatedDate", #1/1/1900#)
            If dLastUpdatedDate = #1/1/1900# Then dLastUpdatedDate = LastHistDate
            Return dLastUpdatedDate
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "LastUpdatedDate", value)
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property, so db(True) reads the data-subscription date. It uses the same
    ''' keys as SubscriptionsLastUpdated but adds the LastHistDate fallback.
    ''' </summary>
    Default Public Property SubscriptionsLastUpdatedDate(ByVal bData As Boolean) As DateTime
        Get
            ' bData chooses between the "DataSubscriptionsLastUpdated" and
            ' "SubscriptionsLastUpdated" keys.
            Dim dSubscriptionsLastUpdated As DateTime = moIni.LoadData("DBInfo", CStr(IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated")), #1/1/1900#)
            If dSubscriptionsLastUpdated = #1/1/1900# Then dSubscriptionsLastUpdated = LastHistDate
            Return dSubscriptionsLastUpdated
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", CStr(IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated")), value)
        End Set
    End Property

    ''' <summary>
    ''' Has no fallback: an unset value reads as 1/1/1900, which IsOriginalDatabase relies on.
    ''' </summary>
    Public Property FundamentalsDate() As DateTime
        Get
            Return moIni.LoadData("DBInfo", "LastFundamentalCompleteDate", #1/1/1900#)
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "LastFundamentalCompleteDate", value)
        End Set
    End Property

    Public Property FundamentalsLastUpdated() As DateTime
        Get
            Return moIni.LoadData("DBInfo", "FundamentalsLastUpdated", #1/1/1900#)
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "FundamentalsLastUpdated", value)
        End Set
    End Property

    Public Property FundamentalsHistoryLastUpdated() As DateTime
        Get
            Return moIni.LoadData("DBInfo", "FundamentalsHistoryLastUpdated", #1/1/1900#)
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "FundamentalsHistoryLastUpdated", value)
        End Set
    End Property

    Public Property SubscriptionsDate(ByVal bData As Boolean) As DateTime
        Get
            Return moIni.LoadData("DBInfo", CStr(IIf(bData, "DataSubscriptionsDate", "SubscriptionsDate")), #1/1/1900#)
        End Get
        Set(ByVal dSubscriptionsDate As DateTime)
            moIni.SaveData("DBInfo", CStr(IIf(bData, "DataSubscriptionsDate", "SubscriptionsDate")), dSubscriptionsDate)
        End Set
    End Property

    ''' <summary>
    ''' Raw value without the LastHistDate fallback; an unset key returns 1/1/1900.
    ''' </summary>
    Public Property SubscriptionsLastUpdated(ByVal bData As Boolean) As DateTime
        Get
            Return moIni.LoadData("DBInfo", CStr(IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated")), #1/1/1900#)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As DateTime)
            moIni.SaveData("DBInfo", CStr(IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated")), dSubscriptionsLastUpdated)
        End Set
    End Property

    Public Property SubscriptionsLastUpdatedLocalTime() As DateTime
        Get
            ' The default is evaluated on every read. When this key is unset, the non-data
            ' SubscriptionsLastUpdated value is returned, and that is itself 1/1/1900 when unset.
            Return moIni.LoadData("DBInfo", "SubscriptionsLastUpdatedLocalTime", SubscriptionsLastUpdated(False))
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "SubscriptionsLastUpdatedLocalTime", value)
        End Set
    End Property


    Public Property SubscriptionDate(ByVal sSubscription As String) As DateTime
        Get
            ' The subscription name is used as the Ini section, so each subscription keeps its own
            ' MarketDate.
            Return moIni.LoadData(sSubscription, "MarketDate", #1/1/1900#)
        End Get
        Set(ByVal dSubscriptionsDate As DateTime)
            moIni.SaveData(sSubscription, "MarketDate", dSubscriptionsDate)
        End Set
    End Property


    Public Property SubscriptionLastUpdated(ByVal sSubscription As String) As DateTime
        Get
            Return moIni.LoadData(sSubscription, "LastUpdated", #1/1/1900#)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As DateTime)
            moIni.SaveData(sSubscription, "LastUpdated", dSubscriptionsLastUpdated)
        End Set
    End Property

    Public Property LastHistUpdateDate() As DateTime
        Get
            Dim dLastHistUpdateDate As DateTime = moIni.LoadData("DBInfo", "LastHistUpdateDate", #1/1/1900#)
            If dLastHistUpdateDate = #1/1/1900# Then dLastHistUpdateDate = LastHistDate
            Return dLastHistUpdateDate
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("DBInfo", "LastHistUpdateDate", value)
        End Set
    End Property

    Public Property JustSetForPartialDownload() As Boolean
        Get
            Return moIni.LoadData("DBInfo", "JustSetForPartialDownload", False)
        End Get
        Set(ByVal value As Boolean)
            moIni.SaveData("DBInfo", "JustSetForPartialDownload", value)
        End Set
    End Property

    Public Property IsEntitledForOmniScan(ByVal sProduct As String) As Boolean
        Get
            ' The product name is used as the key in the "Entitlements" section; a product never
            ' stored reads as not entitled.
            Dim bEntitled As Boolean = moIni.LoadData("Entitlements", sProduct, False)
            Return bEntitled
        End Get
        Set(ByVal bEntitled As Boolean)
            moIni.SaveData("Entitlements", sProduct, bEntitled)
        End Set
    End Property

    Public Property LastOmniScanEntitledDate() As DateTime
        Get
            Dim dLastOSEntitled As DateTime = moIni.LoadData("Entitlements", "LastOmniScanEntitled", #1/1/1900#)
            ' Falls back to LastHistDate, like the other "last" dates, when the key is unset.
            If dLastOSEntitled = #1/1/1900# Then dLastOSEntitled = Me.LastHistDate
            Return dLastOSEntitled
        End Get
        Set(ByVal value As DateTime)
            moIni.SaveData("Entitlements", "LastOmniScanEntitled", value)
        End Set
    End Property
#End Region

#Region "Symbols"

    ''' <summary>
    ''' Fills atSymbols with active symbols of type nType and sets nNumSymbols to their count. When
    ''' the funds group is AL or MZ, a fresh query on the first letter is used. Otherwise the cached
    ''' table is filtered, optionally down to ETFs by family and category. The array is sized to all
    ''' rows and then trimmed to the matches.
    ''' </summary>
    Public Sub GetFilteredSymbolList(ByVal nType As enuSymbolType, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
        Dim i As Integer
        Dim dt As DataTable
        Dim sSQL As String
        Dim nClass As enuSymbolClass
        Dim nFamily As Integer
        Dim nCategory As Integer

        nNumSymbols = 0

        ' Left([symbol],1) compares only the first character: "LMT" goes to AL because "L"<="L",
        ' and "MSFT" goes to MZ.
        If mnFundsGroups = modGeneral.enuFundsGroups.AL Then
            sSQL = "SELECT * FROM Symbols WHERE Left([symbol],1)<=""L"" Order By Symbol ASC"
        ElseIf mnFundsGroups = modGeneral.enuFundsGroups.MZ Then
            sSQL = "SELECT * FROM Symbols WHERE Left([symbol],1)>""L"" Order By Symbol ASC"
        End If

        If mnFundsGroups <> 0 Then
            dt = moDB.GetDataTable(sSQL, "Symbols")
            ReDim atSymbols(dt.Rows.Count - 1)
            For i = 0 To dt.Rows.Count - 1
                ' The type is written into the next free slot before the test, so a non-matching
                ' row only overwrites a slot that a later match reuses or the final trim drops.
                atSymbols(nNumSymbols).tSymbol.nType = CType(dt.Rows(i)("Type"), enuSymbolType)
                If atSymbols(nNumSymbols).tSymbol.nType = nType AndAlso CStr(dt.Rows(i)("Status")) = "A" Then
                    atSymbols(nNumSymbols).tSymbol.sSymbol = CStr(dt.Rows(i)("Symbol"))
                    atSymbols(nNumSymbols).tSymbol.sCountry = CStr(dt.Rows(i)("Country"))
                    atSymbols(nNumSymbols).tSymbol.sName = CStr(dt.Rows(i)("Name"))
                    atSymbols(nNumSymbols).tSymbol.sExchange = CStr(dt.Rows(i)("Exchange"))
                    atSymbols(nNumSymbols).dStartDate = CDate(ScreenForNull(dt.Rows(i)("StartDate"), #1/1/1900#))
                    atSymbols(nNumSymbols).dEndDate = CDate(ScreenForNull(dt.Rows(i)("EndDate"), #1/1/1900#))
                    nNumSymbols += 1
                End If
            Next
            ' With no matches, nNumSymbols is 0, and ReDim Preserve to -1 leaves a zero-length
            ' array.
            If nNumSymbols <> dt.Rows.Count Then
                ReDim Preserve atSymbols(nNumSymbols - 1)
            End If
        ElseIf CheckSymbolObjects() Then
            ReDim atSymbols(mdtSymbols.Rows.Count - 1)
            For i = 0 To mdtSymbols.Rows.Count - 1
                atSymbols(nNumSymbols).tSymbol.nType = CType(mdtSymbols.Rows(i)("Type"), enuSymbolType)
                If atSymbols(nNumSymbols).tSymbol.nType = nType AndAlso CStr(mdtSymbols.Rows(i)("Status")) = "A" Then
                    ' Class, family and category are read only for stock databases. Null values
                    ' default to the Stock class and 0, and outside stock databases the locals
                    ' keep their earlier values.
                    If mnType = enuSymbolType.Stock Then
                        nClass = CType(ScreenForNull(mdtSymbols.Rows(i)("OmniDataClass"), enuSymbolClass.Stock), enuSymbolClass)
                        nFamily = CInt(ScreenForNull(mdtSymbols.Rows(i)("FamilyID"), 0))
                        nCategory = CInt(ScreenForNull(mdtSymbols.Rows(i)("CategoryID"), 0))
                    End If
                    ' With bETFFilter off, every active symbol of the type passes. With it on, a
                    ' negative ID means "any": nFamilyID=-1 and nCategoryID=7 keeps ETFs in
                    ' category 7 from every family.
                    If Not bETFFilter OrElse (nClass = enuSymbolClass.ETF AndAlso (nFamilyID < 0 OrElse nFamily = nFamilyID) AndAlso (nCategoryID < 0 OrElse nCategory = nCategoryID)) Then
                        atSymbols(nNumSymbols).tSymbol.sSymbol = CStr(mdtSymbols.Rows(i)("Symbol"))
                        atSymbols(nNumSymbols).tSymbol.sCountry = CStr(mdtSymbols.Rows(i)("Country"))
                        atSymbols(nNumSymbols).tSymbol.sName = CStr(mdtSymbols.Rows(i)("Name"))
                        atSymbols(nNumSymbols).tSymbol.sExchange = CStr(mdtSymbols.Rows(i)("Exchange"))
                        atSymbols(nNumSymbols).dStartDate = CDate(ScreenForNull(mdtSymbols.Rows(i)("StartDate"), #1/1/1900#))
                        atSymbols(nNumSymbols).dEndDate = CDate(ScreenForNull(mdtSymbols.Rows(i)("EndDate"), #1/1/1900#))
                        ' Last close and volume default to 0 when the cached row holds null.
                        atSymbols(nNumSymbols).tLastBar.fClose = CSng(ScreenForNull(mdtSymbols.Rows(i)("Close"), 0.0))
                        atSymbols(nNumSymbols).tLastBar.fVolume = CSng(ScreenForNull(mdtSymbols.Rows(i)("Volume"), 0.0))
                        If mnType = enuSymbolType.Stock Then
                            atSymbols(nNumSymbols).sInverseSymbol = CStr(ScreenForNull(mdtSymbols.Rows(i)("InverseSymbol"), ""))
                            atSymbols(nNumSymbols).fBeta = CSng(ScreenForNull(mdtSymbols.Rows(i)("B36M"), 0.0))
                            ' Optionable is True only when the field is exactly "OP"; null becomes
                            ' "" and so False.
                            atSymbols(nNumSymbols).tSymbol.bOptionable = CStr(ScreenForNull(mdtSymbols.Rows(i)("Optionable"), "")) = "OP"
                        End If
                        nNumSymbols += 1
                    End If
                End If
            Next
            If nNumSymbols <> mdtSymbols.Rows.Count Then
                ReDim Preserve atSymbols(nNumSymbols - 1)
            End If
        End If

    End Sub

#End Region

#Region "SQL"

    ''' <summary>
    ''' Passes the query to moDB without the periodic reopen that ExecuteScalar and ExecuteNonQuery
    ''' perform.
    ''' </summary>
    Public Function GetDataReader(ByVal sSQL As String) As OleDbDataReader
        Return moDB.GetDataReader(sSQL)
    End Function

    Public Function GetDataReaderEx(ByVal sSQL As String) As OleDbDataReader
        Return moDB.GetDataReaderEx(sSQL)
    End Function

    Public Function ExecuteScalar(ByVal sSQL As String) As Object
        ' Closes and reopens the OLE DB connection when more than five minutes have passed since
        ' the last reopen, then runs the query on it.
        If Now.Subtract(mdLastDBReOpen).TotalMinutes > 5 Then
            mdLastDBReOpen = Now
            moDB.Close()
            moDB.Open()
        End If
        Return moDB.ExecuteScalar(sSQL)
    End Function

    Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
        If Now.Subtract(mdLastDBReOpen).TotalMinutes > 5 Then
            mdLastDBReOpen = Now
            moDB.Close()
            moDB.Open()
        End If
        Return moDB.ExecuteNonQuery(sSQL)
    End Function

    Public Function Execute(ByVal sSQL As String) As Integer
        ' Runs on the DAO handle, so RecordsAffected is read from that same Database right after
        ' Execute.
        moDBDAO.Execute(sSQL)
        Return moDBDAO.RecordsAffected
    End Function

#End Region

#Region "Fields"

    Public Function FieldExists(ByVal sField As String) As Boolean
        ' Checks only the Symbols table, whatever table the caller has in mind.
        Return moDB.FieldExists("Symbols", sField)
    End Function

    Public Function TableExists(ByVal sTable As String) As Boolean
        ' Prefers the OLE DB connection, falls back to DAO, and returns False once CloseDatabases
        ' has cleared both.
        If Not moDB Is Nothing Then
            Return moDB.TableExists(sTable)
        ElseIf Not moDBDAO Is Nothing Then
            Return DAOTableExists(moDBDAO, sTable)
        Else
            Return False
        End If
    End Function

#End Region

#Region "Symbol Lists"

    ''' <summary>
    ''' Builds a Symbols query and passes it to GetSymbolListFullSQL. Stock databases add the
    ''' classification columns. The user-list form LEFT JOINs ScanSymbols on symbol, country and
    ''' type, so every Symbols row is still kept.
    ''' </summary>
    Public Sub GetSymbolList(ByVal sFilter As String, ByVal bUserList As Boolean, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
        Dim sSQL As String

        If mnType = enuSymbolType.Stock Then
            If bUserList Then
                sSQL = "SELECT Symbols.Symbol, Symbols.Country, Name, Type, Exchange, Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubgroup FROM [Symbols] LEFT JOIN [ScanSymbols] ss ON Symbols.Symbol=ss.Symbol AND Symbols.Country=ss.Country AND Symbols.Type=ss.SymbolType"
            Else
                sSQL = "SELECT Symbol, Country, Name, Type, Exchange, Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubgroup FROM [Symbols]"
            End If
        Else
            sSQL = "SELECT Symbol, Country, Name, Type, Exchange FROM [Symbols]"
        End If

        ' sFilter must not be Nothing, since its Length is read. It is wrapped in parentheses so
        ' that an OR inside it cannot escape the Status test: "Exchange='N'" with bActiveOnly
        ' gives "WHERE (Exchange='N') AND (Status='A')".
        If sFilter.Length <> 0 Then
            sSQL = sSQL & " WHERE (" & sFilter & ")"
            If bActiveOnly Then
                sSQL &= " AND (Status='A')"
            End If
        ElseIf bActiveOnly Then
            sSQL &= " WHERE (Status='A')"
        End If

        GetSymbolListFullSQL(sSQL, atSymbols, nNumSymbols)

    End Sub

#End Region

End Class
