Option Strict Off

Imports System.Data.OleDb
Imports CallaRo
Imports PelviLix

<Microsoft.VisualBasic.ComClass("F5A708AC-5F04-4F17-A23E-8EED1C7CA37B", "20D95A7B-8AC5-4056-81C1-C58DBABD041A")> _
Partial Public Class CTradePeriodMgr
    Implements PelviLix.ITradePeriodMgr

    'The following class enables Code Routines to use the CTradePeriodMgr
    ' as a ITradePeriodMgr interface

    ' GetReference takes the following parameters:
    '   sSymbol - Symbol, Valid Yahoo! symbols ("S&P500" "S&P 500" "S & P 500"
    '     "S%26P500" "Yahoo%21" "Red+Hat" "GOOG-IN" "!DJU" "^DJU" "OEX=F" "IBM+S", etc.)
    '   Country - Country of the Exchange
    '     Exchange - Exchange where the security is traded.
    ' nPeriodicity - Periodicity of the series
    '   nCompression - Periodicity multiple
    '     nTimeZone - Time Zone ID used.
    '       oNotify - Object that implements the ITradePeriodNotify interface,
    '         this object will receive any notification from the TradePeriodMgr object

    ' Returns: ITradePeriodPC Object

    Private mbExchangeTimeZone As Boolean = False

    ''' <summary>
    ''' Cache of period/compression objects keyed by the strings KeyPC builds; it is created with a
    ''' case-insensitive comparer during initialization and set to Nothing by Terminate, so
    ''' GetReferenceEx, Reset, Refresh and the date helpers need a successful InitializeADO first.
    ''' </summary>
    Private mcolTradePeriodsPC As System.Collections.Generic.SortedList(Of String, CTradePeriodPCBase)

    ''' <summary>
    ''' Only the time zone manager is created here and the connection is cleared; no exchange data
    ''' exists until InitializeADO loads it.
    ''' </summary>
    Public Sub New()
        goTZManager = New CTimeZonesManager
        gdbExchanges = Nothing
    End Sub

    ''' <summary>
    ''' Reset puts this flag back to False, while MarketDate keeps its value.
    ''' </summary>
    Public Property FixedMarketDate() As Boolean Implements PelviLix.ITradePeriodMgr.FixedMarketDate
        Get
            Return gbFixedMarketDate
        End Get
        Set(ByVal Value As Boolean)
            gbFixedMarketDate = Value
        End Set
    End Property

    Public Property [MarketDate]() As Date Implements PelviLix.ITradePeriodMgr.MarketDate
        Get
            Return gdMarketDate
        End Get
        Set(ByVal Value As Date)
            gdMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the manager created in the constructor, which InitializeInternal later connects to
    ''' the exchange database.
    ''' </summary>
    Public ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr Implements PelviLix.ITradePeriodMgr.TimeZoneMgr
        Get
            Return goTZManager
        End Get
    End Property

    Public Property SymbolsDBCountry() As String Implements PelviLix.ITradePeriodMgr.SymbolsDBCountry
        Get
            Return msSymbolsDBCountry
        End Get
        Set(ByVal Value As String)
            msSymbolsDBCountry = Value
        End Set
    End Property

    Public Property [DefaultCountry]() As String Implements PelviLix.ITradePeriodMgr.DefaultCountry
        Get
            Return msDefCountry
        End Get
        Set(ByVal Value As String)
            msDefCountry = Value
        End Set
    End Property

    Public Property [DefaultExchange]() As String Implements PelviLix.ITradePeriodMgr.DefaultExchange
        Get
            Return msDefExchange
        End Get
        Set(ByVal Value As String)
            msDefExchange = Value
        End Set
    End Property

    ''' <summary>
    ''' Linear, case-insensitive scan of the loaded trade periods; the first period whose exchange
    ''' name matches wins, so an exchange listed under two countries reports the one whose key sorts
    ''' first, and an unknown exchange gives an empty string.
    ''' </summary>
    Public Function GetExchangeCountry(ByVal sExchange As String) As String Implements PelviLix.ITradePeriodMgr.GetExchangeCountry
        Dim oTP As CTradePeriod

        For Each oTP In mcolTradePeriods.Values
            If String.Compare(oTP.Exchange, sExchange, True) = 0 Then
                Return oTP.Country
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Holds the path passed to InitializeADO; FixErrors also reads this file's last-write time to
    ''' decide whether its repairs can be skipped.
    ''' </summary>
    Public ReadOnly Property ExchageFile() As String
        Get
            Return msExchageFile
        End Get
    End Property

    Public ReadOnly Property SystemTimeZone() As enuNSTimeZone Implements PelviLix.ITradePeriodMgr.SystemTimeZone
        Get
            Return goTZManager.SystemTimeZone
        End Get
    End Property

    Public Property UseExchangeTimeZone() As Boolean Implements PelviLix.ITradePeriodMgr.UseExchangeTimeZone
        Get
            Return mbExchangeTimeZone
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value does nothing; a real change triggers a full Refresh only
            ' after initialization has succeeded, so before that only the flag is stored.
            If mbExchangeTimeZone <> Value Then
                mbExchangeTimeZone = Value
                If mbInitialized Then
                    Refresh()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Calculated periodicities cannot stand on their own, so a base is chosen: the profile's base
    ''' period when one is defined, otherwise closing data with compression 1; any other periodicity
    ''' is its own base, and in every case the default country and exchange are used.
    ''' </summary>
    Public ReadOnly Property [DefaultTP](ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements PelviLix.ITradePeriodMgr.DefaultTP
        Get
            If CPeriod.IsCalculated(nPeriodicity) Then
                Dim oPeriod As CPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)
                If oPeriod Is Nothing Then
                    Return GetTradePeriodPC(msDefCountry, msDefExchange, nPeriodicity, nCompression, enuPeriodicity.cnsNPClosingData, 1)
                Else
                    Return GetTradePeriodPC(msDefCountry, msDefExchange, nPeriodicity, nCompression, oPeriod.BasePeriodicity, oPeriod.BaseCompression)
                End If
            Else
                Return GetTradePeriodPC(msDefCountry, msDefExchange, nPeriodicity, nCompression, nPeriodicity, nCompression)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Filled by LoadCurrencySymbols during initialization and rebuilt on every call to it.
    ''' </summary>
    Public ReadOnly Property CurrencySymbols() As INSCollection Implements PelviLix.ITradePeriodMgr.CurrencySymbols
        Get
            Return mcolCurrencySymbols
        End Get
    End Property

    Public ReadOnly Property BASETBOOFFSET() As Integer
        Get
            Return 500000
        End Get
    End Property

    Public Sub InitializeADO(ByVal sExcInfoDb As String) Implements PelviLix.ITradePeriodMgr.InitializeADO
        ' Terminate runs first so a second initialization closes the previous connection and
        ' settings file and drops both collections before anything is reloaded.
        Terminate()
        InitializeInternal(sExcInfoDb)
    End Sub

    Public Sub InitializeADO(ByVal sSettingsFile As String, ByVal sExcInfoDb As String) Implements PelviLix.ITradePeriodMgr.InitializeADO
        ' The settings file must be stored before initialization, because InitializeInternal opens
        ' it and FixErrors uses it to remember when its repairs last ran.
        gsSettingsFile = sSettingsFile
        InitializeADO(sExcInfoDb)
    End Sub

    ''' <summary>
    ''' Each resource is tested before it is released, so this can run before initialization or
    ''' several times in a row; cached period/compression objects are only dropped here, without
    ''' Destroy or Terminate being called on them.
    ''' </summary>
    Public Sub Terminate() Implements PelviLix.ITradePeriodMgr.Terminate
        If gdbExchanges IsNot Nothing Then
            gdbExchanges.Close()
            gdbExchanges = Nothing
        End If

        If goIni IsNot Nothing Then
            goIni.Dispose()
            goIni = Nothing
        End If

        mcolTradePeriods = Nothing
        mcolTradePeriodsPC = Nothing

        mbInitialized = False
    End Sub

    ''' <summary>
    ''' Opens the user database through DAO with the exclusive option and walks it through the known
    ''' schema conversions, returning True when any conversion ran or when the install database
    ''' carries a higher content number; on failure the result stays False.
    ''' </summary>
    Public Function CheckDatabaseVersion(ByVal sUserDb As String, ByVal sInstallDb As String) As Boolean Implements PelviLix.ITradePeriodMgr.CheckDatabaseVersion
        Dim bExchangeInfoDbConverted As Boolean
        Dim ws As DAO.DBEngine
        Dim db As DAO.Database
        Dim dbInstall As DAO.Database
        Dim sVersion As String

        ws = New DAO.DBEngine
        Try
            ' The progress text is set for the duration of the conversion and cleared to empty
            ' once both databases are closed.
            goProcess.ProcessMajor = "Converting ExchangeInfo database..."

            'Need to Open the DB to Viva the file because
            'I'll use the same approach than Viva later
            db = ws.OpenDatabase(sUserDb, True)
            bExchangeInfoDbConverted = False

            ' The version tests are separate Ifs rather than ElseIf, and each step stores the
            ' version it produced, so a database at the oldest recognised version passes all three
            ' tests in one call and ends at the newest; a database already at the newest version
            ' skips every step.
            sVersion = GetVersionNumber(db)

            'Try to upgrade it if necessary
            If UCase(sVersion) = DBExInfoVersion2007PR4D Then
                ConvertExchangeInfoDB2007PR4DTo2008PR2D(db)
                bExchangeInfoDbConverted = True
                sVersion = DBExInfoVersion2008PR2D
                SetVersionNumber(db, sVersion)
            End If

            If UCase(sVersion) = DBExInfoVersion2008PR2D Then
                ConvertExchangeInfoDB2008PR2DTo2008PR3C(db)
                bExchangeInfoDbConverted = True
                sVersion = DBExInfoVersion2008PR3C
                SetVersionNumber(db, sVersion)
            End If

            If UCase(sVersion) = DBExInfoVersion2008PR3C Then
                ConvertExchangeInfoDB2008PR3CTo2008PR3E(db)
                bExchangeInfoDbConverted = True
                sVersion = "OT2008 PR3E"
                SetVersionNumber(db, sVersion)
            End If

            ' When no conversion ran, the install copy is opened only to compare content numbers;
            ' for example, install content 7 against user content 5 returns True even though
            ' nothing in the user database was changed here.
            If Not bExchangeInfoDbConverted Then
                dbInstall = ws.OpenDatabase(sInstallDb)
                bExchangeInfoDbConverted = GetContentNumber(dbInstall) > GetContentNumber(db)
                dbInstall.Close()
                dbInstall = Nothing
            End If

            db.Close()
            db = Nothing
            goProcess.ProcessMajor = ""

            CheckDatabaseVersion = bExchangeInfoDbConverted
        Catch e As Exception
            ' This error number is the one the code treats as a locked database: the user is told,
            ' the event is logged and the application is asked to exit, after which execution
            ' still continues through the logging and closing below.
            If Err.Number = 3045 Then
                MsgBox("The ExchangeInfo database cannot be opened. You might be running another copy" & vbNewLine & _
                      " of BrivaNo. Please shutdown the other application and try again.", MsgBoxStyle.Exclamation, "The ExchangeInfo database is locked")
                Log("ExchangeInfo database is in use. Exiting ...")
                System.Windows.Forms.Application.Exit()
            End If
            LogError(e, Err.Number, Err.Description, False)
            If dbInstall IsNot Nothing Then dbInstall.Close()
            If db IsNot Nothing Then db.Close()
        End Try
    End Function

    ''' <summary>
    ''' Every cached object is reset in place and stays in the cache; only the fixed-market-date
    ''' flag is cleared here.
    ''' </summary>
    Public Sub Reset() Implements PelviLix.ITradePeriodMgr.Reset
        For Each oTp As CTradePeriodPCBase In mcolTradePeriodsPC.Values
            oTp.Reset()
        Next

        gbFixedMarketDate = False
    End Sub

    Friend Function TradePeriodExists(ByVal sCountry As String, _
                                       ByVal sExchange As String) As Boolean
        ' The key is matched through the collection's case-insensitive comparer, so "xx;abc" and
        ' "XX;ABC" find the same entry.
        TradePeriodExists = mcolTradePeriods.Contains(Key(sCountry, sExchange))
    End Function

    ''' <summary>
    ''' Removes the one entry and reloads only that country and exchange through the filtered load,
    ''' which adds it back when its rows are valid; cached period/compression objects built on the
    ''' old period are not refreshed by this call.
    ''' </summary>
    Friend Sub LoadTradingPeriod(ByVal sCountry As String, _
                                 ByVal sExchange As String)
        Dim sKey As String

        sKey = Key(sCountry, sExchange)

        If mcolTradePeriods.Contains(sKey) Then
            mcolTradePeriods.Remove(sKey)
        End If

        LoadTradingPeriods(sCountry, sExchange)
    End Sub

    Public Function [GetReference](ByVal sSymbol As String, _
                                   ByVal sCountry As String, _
                                   ByVal sExchange As String, _
                                   ByVal nPeriodicity As enuPeriodicity, _
                                   ByVal nCompression As Short, _
                                   ByVal nTimeZone As enuNSTimeZone, _
                                   ByVal oNotify As PelviLix.ITradePeriodNotify) As INSTradePeriodPC Implements PelviLix.ITradePeriodMgr.GetReference
        ' The short form asks for no base periodicity, offset 0, no offset periodicity and
        ' holidays not ignored.
        Return GetReferenceEx(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 0, nTimeZone, 0, cnsNPNone, False, oNotify)
    End Function

    'GetReferenceEx takes the following parameters:
    '   sSymbol - Symbol, Valid Yahoo! symbols ("S&P500" "S&P 500" "S & P 500"
    '     "S%26P500" "Yahoo%21" "Red+Hat" "GOOG-IN" "!DJU" "^DJU" "OEX=F" "IBM+S", etc.)
    '   Country - Country of the Exchange
    '     Exchange - Exchange where the security is traded.
    ' nPeriodicity - Periodicity of the series
    '   nCompression - Periodicity multiple
    ' nBasePeriodicity - Periodicity to be used as base data for calculating PC
    '   nBaseCompression - Base periodicity multiple
    '     nTimeZone - Time Zone ID used.
    ' nOffset - Offset value, in base data periodicity (bars after t day for EOD data).
    ' Not implemented yet:
    ' nOffsetPeriodicity - Periodicity at which the offset is expressed. Offset periodicity.
    ' Offset periodicity must be higher than periodicity. Compression must be 1.
    ' bIgnoreHoliday - Ignore Holidays, weekends, etc. in calulating offset.
    '       oNotify - Object that implements the ITradePeriodNotify interface,
    '         this object will receive any notification from the TradePeriodMgr object
    Public Function GetReferenceEx(ByVal sSymbol As String, _
                                   ByVal sCountry As String, _
                                   ByVal sExchange As String, _
                                   ByVal nPeriodicity As enuPeriodicity, _
                                   ByVal nCompression As Short, _
                                   ByVal nBasePeriodicity As enuPeriodicity, _
                                   ByVal nBaseCompression As Short, _
                                   ByVal nTimeZone As enuNSTimeZone, _
                                   ByVal nOffset As Integer, _
                                   ByVal nOffsetPeriodicity As enuPeriodicity, _
                                   ByVal bIgnoreHolidays As Boolean, _
                                   ByVal oNotify As PelviLix.ITradePeriodNotify) As INSTradePeriodPC Implements PelviLix.ITradePeriodMgr.GetReferenceEx
        Dim sKey As String
        Dim sKeyPC As String
        Dim oTP As CTradePeriod
        Dim oTPPC As CTradePeriodPCBase
        Dim nIndex As Integer

        ' An empty country or exchange is only logged; the lookup continues with the values given
        ' and reaches the default exchange only when no matching trade period is found.
        If (Len(sCountry) = 0 Or Len(sExchange) = 0) Then
            Log("CTradePeriodMgr.GetReference: Invalid exchange/country requested. Default country/exchange will be used.")
        End If

        ' Compression must be at least 1 and the periodicity must be time-based or non-time-based;
        ' this raise happens before On Error is set, so it reaches the caller as raised instead of
        ' being wrapped below.
        If nCompression <= 0 Or (Not CPeriod.IsTimeBased(nPeriodicity) And Not CPeriod.IsNonTimeBased(nPeriodicity)) Then
            Err.Raise(HResultEnum.hrInvalidPC, "CTradePeriodMgr.GetReference", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End If

        'Try to get it from the PC collection
        sKeyPC = KeyPC(sSymbol, sCountry, sExchange, nPeriodicity, _
                       nCompression, nBasePeriodicity, nBaseCompression, _
                        nTimeZone, nOffset, nOffsetPeriodicity, bIgnoreHolidays)
        ' From here on any runtime error jumps to PCError, where it is logged and rethrown wrapped
        ' in an ApplicationException.
        On Error GoTo PCError
        ' A cache hit returns the same shared object to every caller with an identical key; only
        ' its reference count and notify list change.
        If mcolTradePeriodsPC.ContainsKey(sKeyPC) Then
            oTPPC = mcolTradePeriodsPC.Item(sKeyPC)
        Else

            'Need to create a new PC Trade Period.
            'Try to get the base Trade Period from the TP collection
            sKey = Key(sCountry, sExchange)
            If mcolTradePeriods.Contains(sKey) Then
                oTP = mcolTradePeriods.Item(sKey)
            Else
                ' Exchange names with a hyphen fall back to the part before it: for "ABC-2" InStr
                ' returns 4 and the key becomes "Country;ABC"; a leading hyphen (InStr returns 1)
                ' gives no fallback.
                nIndex = InStr(1, sExchange, "-")
                If nIndex > 1 Then
                    sKey = Key(sCountry, Left(sExchange, nIndex - 1))
                    If mcolTradePeriods.Contains(sKey) Then
                        oTP = mcolTradePeriods.Item(sKey)
                    End If
                End If
            End If

            If oTP IsNot Nothing Then
                'This Base TP may not be in the proper time zone format
                If oTP.CalculatedTimeZone <> nTimeZone Then
                    oTP = oTP.GetForTimezone(nTimeZone)
                End If

                ' The object type follows the requested periodicity: time-based requests get
                ' CTradePeriodPC, all others CTradePeriodPCNT.
                If CPeriod.IsTimeBased(nPeriodicity) Then
                    oTPPC = New CTradePeriodPC
                Else
                    oTPPC = New CTradePeriodPCNT
                End If

                ' The offset options are assigned ahead of Initialize, so they are already in
                ' place while the object is built from the base period.
                oTPPC.Offset = nOffset
                oTPPC.OffsetPeriodicity = nOffsetPeriodicity
                oTPPC.IgnoreHolidays = bIgnoreHolidays

                oTPPC.Initialize(oTP, nPeriodicity, nCompression, _
                                 nBasePeriodicity, nBaseCompression)
                ' The new object is stored under the full key, so a later request with the same
                ' arguments reuses it; for non-time-based periodicities the key includes the
                ' symbol, giving each symbol its own object.
                mcolTradePeriodsPC.Add(sKeyPC, oTPPC)
            Else
                Log("CTradePeriodMgr.GetReference: Trade period not found: " & sCountry & ", " & sExchange)
                ' When neither the exchange nor its hyphen prefix is loaded, the default
                ' exchange's object is used; it is cached under the key GetTradePeriodPC builds,
                ' not under this request's key.
                oTPPC = CType(Me.DefaultTP(nPeriodicity, nCompression), CTradePeriodPC)
            End If
        End If

        ' Every successful call adds one reference, so each GetReference or GetReferenceEx needs a
        ' matching FreeReference for the count to reach zero.
        oTPPC.AddReference(oNotify)
        Return oTPPC

PCError:
        ' Logs the current error and wraps its exception as the inner exception of the
        ' ApplicationException.
        Log(Err)
        Throw New System.ApplicationException("Unable to create trade period.", Err.GetException)
    End Function

    Public Sub FreeReference(ByVal oTradePeriodPC As INSTradePeriodPC, _
                                ByVal oNotify As PelviLix.ITradePeriodNotify) Implements PelviLix.ITradePeriodMgr.FreeReference
        Dim sKeyPC As String
        Dim oTPPC As CTradePeriodPCBase
        Dim nIndex As Integer

        oTPPC = oTradePeriodPC
        oTPPC.FreeReference(oNotify)
        ' A count below one means no caller still holds the object, so it leaves the cache and is
        ' destroyed; while callers remain it stays shared.
        If oTPPC.ReferenceCount < 1 Then
            ' The key is taken from the cache entry that holds this object, since the
            ' object's own properties need not match the key it was stored under.
            nIndex = mcolTradePeriodsPC.IndexOfValue(oTPPC)
            If nIndex >= 0 Then
                sKeyPC = mcolTradePeriodsPC.Keys(nIndex)
                mcolTradePeriodsPC.Remove(sKeyPC)
            End If
            ' Destroy runs whether or not the object was found in the cache.
            oTPPC.Destroy()
        End If
    End Sub

    Public Function MakeTradeDate(ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal dDate As Date, _
                          ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short) As Date Implements PelviLix.ITradePeriodMgr.MakeTradeDate
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        If oPC Is Nothing Then
            ' Without a trade period the result is the OLE automation zero date.
            MakeTradeDate = Date.FromOADate(0)
        Else
            MakeTradeDate = oPC.MakeTradeDate(dDate)
        End If
    End Function

    Public Function ConvertTBOToDate(ByVal sCountry As String, _
                                      ByVal sExchange As String, _
                                      ByVal lTBO As Integer, _
                                      ByVal nPeriodicity As enuPeriodicity, _
                                      ByVal nCompression As Short) As Date Implements PelviLix.ITradePeriodMgr.ConvertTBOToDate
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        If oPC Is Nothing Then
            ConvertTBOToDate = Date.FromOADate(0)
        Else
            ConvertTBOToDate = oPC.ConvertTBOToDate(lTBO)
        End If
    End Function

    Public Function ConvertDateToTBO(ByVal sCountry As String, _
                                      ByVal sExchange As String, _
                                      ByVal dDate As Date, _
                                      ByVal nPeriodicity As enuPeriodicity, _
                                      ByVal nCompression As Short) As Integer Implements PelviLix.ITradePeriodMgr.ConvertDateToTBO
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        If oPC Is Nothing Then
            ' -1 is the result when no trade period object is available.
            ConvertDateToTBO = -1
        Else
            ConvertDateToTBO = oPC.ConvertDateToTBO(dDate)
        End If
    End Function

    Public Function DateBarsAfter(ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal dDate As Date, _
                                  ByVal lNumBars As Integer, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short) As Date Implements PelviLix.ITradePeriodMgr.DateBarsAfter
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        If oPC Is Nothing Then
            DateBarsAfter = Date.FromOADate(0)
        Else
            DateBarsAfter = oPC.DateBarsAfter(dDate, lNumBars)
        End If
    End Function

    Public Function NumTradeBarsBetween(ByVal sCountry As String, _
                                         ByVal sExchange As String, _
                                         ByVal dDate1 As Date, _
                                         ByVal dDate2 As Date, _
                                         ByVal nPeriodicity As enuPeriodicity, _
                                         ByVal nCompression As Short) As Integer Implements PelviLix.ITradePeriodMgr.NumTradeBarsBetween
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        If oPC Is Nothing Then
            ' -1 is the result when no trade period object is available; otherwise the object
            ' counts the bars between the two dates.
            NumTradeBarsBetween = -1
        Else
            NumTradeBarsBetween = oPC.NumTradeBarsBetween(dDate1, dDate2)
        End If
    End Function

    Public Function IsValidDate(ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal dDate As Date, _
                             ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short) As Boolean Implements PelviLix.ITradePeriodMgr.IsValidDate
        Dim oPC As INSTradePeriodPC

        'Try to get the Trading Period
        oPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, cnsNPNone, 1)
        ' Without a trade period object every date is reported invalid.
        If oPC Is Nothing Then
            IsValidDate = False
        Else
            IsValidDate = oPC.IsValidDate(dDate)
        End If
    End Function

    Public Function ConvertDate(ByVal dDate As Date, _
                                ByVal nTZFrom As enuNSTimeZone, _
                                ByVal nTZTo As enuNSTimeZone, _
                                ByVal bUseDST As Boolean) As Date Implements PelviLix.ITradePeriodMgr.ConvertDate
        ' Passes the conversion straight to the time zone manager with the caller's
        ' daylight-saving choice.
        ConvertDate = goTZManager.ConvertDate(dDate, nTZFrom, nTZTo, bUseDST)
    End Function

    Public Sub FillControl(ByVal oControl As Object, ByVal eTZSelect As enuNSTimeZone) Implements PelviLix.ITradePeriodMgr.FillControl
        ' Lets the time zone manager fill the given control and select the requested zone.
        goTZManager.FillControl(oControl, eTZSelect)
    End Sub

    ''' <summary>
    ''' Maps a whole-hour offset from GMT to one representative zone, from -12 through +13; for
    ''' example -5 gives Eastern and +1 gives Berlin, and any other value returns -1 converted to
    ''' the enum. FixErrors uses this for rows missing a zone id.
    ''' </summary>
    Public Function DefaultTimeZoneId(ByVal nDiffGmt As Short) As enuNSTimeZone Implements PelviLix.ITradePeriodMgr.DefaultTimeZoneId
        Select Case nDiffGmt
            Case -12
                Return enuNSTimeZone.cnsTZEniwetok
            Case -11
                Return enuNSTimeZone.cnsTZMidwayIsland
            Case -10
                Return enuNSTimeZone.cnsTZHawaii
            Case -9
                Return enuNSTimeZone.cnsTZAlaska
            Case -8
                Return enuNSTimeZone.cnsTZPacificTime
            Case -7
                Return enuNSTimeZone.cnsTZMountainTime
            Case -6
                Return enuNSTimeZone.cnsTZCentralTime
            Case -5
                Return enuNSTimeZone.cnsTZEasternTime
            Case -4
                Return enuNSTimeZone.cnsTZAtlanticTime
            Case -3
                Return enuNSTimeZone.cnsTZBrazilia
            Case -2
                Return enuNSTimeZone.cnsTZMidAtlantic
            Case -1
                Return enuNSTimeZone.cnsTZCapeVerde
            Case 0
                Return enuNSTimeZone.cnsTZGreenwichMeanTime
            Case 1
                Return enuNSTimeZone.cnsTZBerlin
            Case 2
                Return enuNSTimeZone.enuTZGTB
            Case 3
                Return enuNSTimeZone.cnsTZMoscow
            Case 4
                Return enuNSTimeZone.enuTZArabian
            Case 5
                Return enuNSTimeZone.enuTZWestAsia
            Case 6
                Return enuNSTimeZone.enuTZCentralAsia
            Case 7
                Return enuNSTimeZone.cnsTZBangkok
            Case 8
                Return enuNSTimeZone.cnsTZBeijing
            Case 9
                Return enuNSTimeZone.cnsTZTokyo
            Case 10
                Return enuNSTimeZone.cnsTZSydney
            Case 11
                Return enuNSTimeZone.cnsTZMagadan
            Case 12
                Return enuNSTimeZone.cnsTZWellington
            Case 13
                Return enuNSTimeZone.cnsTZGMTOffset13
            Case Else
                Return -1
        End Select
    End Function

    Private Function Key(ByVal sCountry As String, _
                         ByVal sExchange As String) As String
        ' Joins country and exchange with a semicolon, so "XX" and "ABC" give "XX;ABC"; every
        ' lookup in the trade period collection uses this form.
        Key = sCountry & ";" & sExchange
    End Function


    'Format "<Country>;<Exchange>;<Periodicity:Int16>;<Comperssion:Int16>;<TimeZone:Int16>;<Offset:Int16>;<OffsetPeriodicity:Int16>;<IgnoreHolidays:Boolean>
    Private Function KeyPC(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                             ByVal sExchange As String, _
                             ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short, _
                             ByVal nBasePeriodicity As enuPeriodicity, _
                             ByVal nBaseCompression As Short, _
                             ByVal nTimeZone As enuNSTimeZone, _
                             ByVal nOffset As Integer, _
                             ByVal nOffsetPeriodicity As enuPeriodicity, _
                             ByVal bIgnoreHolidays As Boolean) As String
        ' A blank symbol or a time-based periodicity yields the shorter key without symbol and
        ' base PC, so all such requests for one exchange, periodicity, compression, zone and
        ' offset share one object; otherwise the symbol and base come first. Enums join as numbers
        ' and the holiday flag as 1 or 0, giving for example
        ' "XX;ABC;<periodicity>;5;<zone>;0;<offset periodicity>;1".
        If sSymbol Is Nothing OrElse sSymbol.Trim.Length = 0 OrElse CPeriod.IsTimeBased(nPeriodicity) Then
            KeyPC = sCountry & ";" & sExchange & ";" & nPeriodicity & ";" & nCompression & ";" & nTimeZone & ";" & nOffset & ";" & nOffsetPeriodicity & ";" & TIIf(bIgnoreHolidays, 1, 0)
        Else
            KeyPC = sSymbol & ";" & sCountry & ";" & sExchange & ";" & nPeriodicity & ";" & nCompression & ";" & nBasePeriodicity & ";" & nBaseCompression & ";" & nTimeZone & ";" & nOffset & ";" & nOffsetPeriodicity & ";" & TIIf(bIgnoreHolidays, 1, 0)
        End If
    End Function

    Private Function GetTradePeriodPC(ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nPeriodicity As enuPeriodicity, _
                                        ByVal nCompression As Short, _
                                        ByVal nBasePeriodicity As enuPeriodicity, _
                                        ByVal nBaseCompression As Short) As INSTradePeriodPC
        Dim oTPPC As CTradePeriodPC
        Dim sKey As String
        Dim sKeyPC As String
        Dim oTP As CTradePeriod
        Dim nIndex As Integer = -1

        ' A calculated periodicity is replaced by its base, which must be given and time-based;
        ' for example a calculated request with a daily/1 base is served by the daily/1 object,
        ' and a missing or non-time-based base throws.
        If CPeriod.IsCalculated(nPeriodicity) Then
            If nBasePeriodicity = cnsNPNone OrElse CPeriod.IsNonTimeBased(nBasePeriodicity) Then
                Throw New System.ApplicationException("Invalid base PC: " & nBasePeriodicity.ToString)
            Else
                nPeriodicity = nBasePeriodicity
                nCompression = nBaseCompression
            End If
        End If

        'The TP could be delegated to the base TP
        sKeyPC = KeyPC(Nothing, sCountry, sExchange, nPeriodicity, _
                        nCompression, nBasePeriodicity, nBaseCompression, _
                        0, 0, cnsNPNone, False)
        If mcolTradePeriodsPC.ContainsKey(sKeyPC) Then
            Return mcolTradePeriodsPC.Item(sKeyPC)
        Else

            'Try to get the base Trade Period from the TP collection
            'First Try to find the Exchange that was request
            sKey = Key(sCountry, sExchange)
            If mcolTradePeriods.Contains(sKey) Then
                oTP = mcolTradePeriods.Item(sKey)
            Else
                ' Same hyphen-prefix fallback as GetReferenceEx: "ABC-2" is looked up as "ABC".
                nIndex = InStr(1, sExchange, "-")
                If nIndex > 1 Then
                    sKey = Key(sCountry, Left(sExchange, nIndex - 1))
                    If mcolTradePeriods.Contains(sKey) Then
                        oTP = mcolTradePeriods.Item(sKey)
                    End If
                End If
            End If

            'If not found, use the default
            If oTP Is Nothing Then
                ' The default exchange is the last resort; LoadTradingPeriods moves the default to
                ' a loaded exchange when the configured one is missing, so this lookup normally
                ' succeeds.
                sKey = Key(msDefCountry, msDefExchange)
                oTP = mcolTradePeriods.Item(sKey)
            End If

            ' This path always builds a CTradePeriodPC, whatever the periodicity, and adds no
            ' reference to it.
            oTPPC = New CTradePeriodPC
            oTPPC.Initialize(oTP, nPeriodicity, nCompression, _
                                nBasePeriodicity, nBaseCompression)
            mcolTradePeriodsPC.Add(sKeyPC, oTPPC)

            Return oTPPC
        End If
    End Function

    ''' <summary>
    ''' Compares each column name of the reader with the requested field ignoring case and returns
    ''' True at the first match; with no match the function ends with its default False.
    ''' </summary>
    Private Function IsFieldExist(ByVal rs As OleDbDataReader, _
                                  ByVal sField As String) As Boolean
        Dim nCounter As Integer
        Dim sName As String

        For nCounter = 0 To rs.FieldCount - 1
            sName = rs.GetName(nCounter)
            If String.Compare(sName, sField, True) = 0 Then
                Return True
            End If
        Next
    End Function

    Public Function IsTableFieldExist(ByVal sTable As String, _
                                      ByVal sField As String) As Boolean
        ' Asks the connection whether the table has the column.
        IsTableFieldExist = gdbExchanges.FieldExists(sTable, sField)
    End Function

    Private Sub DBAddFieldPriceModifier()
        Dim sSQL As String

        ' The column is added only when absent, so repeated calls leave an existing column alone;
        ' rows that receive a NULL here are read as a price modifier of 1 by LoadTradingPeriods.
        If Not IsTableFieldExist("ExchangeInfo", "PriceModifier") Then
            sSQL = "ALTER TABLE ExchangeInfo" & _
                   " ADD PriceModifier Double"
            gdbExchanges.ExecuteNonQuery(sSQL)
        End If
    End Sub

    Private Sub LoadTradingPeriods(ByVal sFilterCountry As String, _
                                   ByVal sFilterExchange As String)
        Dim oTP As CTradePeriod = Nothing
        Dim sCountry As String
        Dim sExchange As String
        Dim dTickSize As Double
        Dim dPriceModifier As Double
        Dim nCounter As Integer
        Dim nSessions As Integer
        Dim sKey As String
        Dim nError As Integer
        Dim bErrorShow As Boolean
        Dim bSessionChanged As Boolean = Nothing
        Dim sSQL As String
        Dim StartTime As Date
        Dim EndTime As Date
        Dim rsT As OleDbDataReader
        Dim rsH As OleDbDataReader
        Dim rsE As OleDbDataReader
        Dim nDBIWeekend As enuDailyBarsInWeekend
        Dim bEOF As Boolean = Nothing
        Dim bExcFilter As Boolean
        Dim nCountryOrd As Integer
        Dim nExchangeOrd As Integer
        Dim nTICKSIZEOrd As Integer
        Dim nPRICEMODIFIEROrd As Integer
        Dim nDailyBarsInWeekendOrd As Integer
        Dim nNumberOfSessionsOrd As Integer
        Dim nStartTimeOrd As Integer
        Dim nEndTimeOrd As Integer
        Dim nTimeZoneId As enuNSTimeZone
        Dim nTimeZoneIdOrd As Integer
        Dim sExchangeWOS As String
        Dim sPattern As String
        Dim bFound As Boolean
        Dim nPos As Integer

        ' Filtering needs both values; an empty country or exchange means a full load.
        bExcFilter = sFilterCountry <> String.Empty AndAlso sFilterExchange <> String.Empty

        'Do not clear the collection when filtered for a given
        'CE/CT
        If Not bExcFilter Then
            ' A full load starts from a new case-insensitive sorted list with room for 50 entries;
            ' a filtered load keeps every other exchange and only replaces the filtered one.
            mcolTradePeriods = New SortedList(New CaseInsensitiveComparer, 50)
        End If

        'First try to get the Time Zone from the ExchangeInfo table,
        'if it fails, try from the Exchanges table
        sSQL = "SELECT *" & _
                ", [ExchangeInfo].Country AS TPCountry" & _
                ", ExchangeInfo.[Name] AS TPExchange" & _
                " FROM ExchangeInfo" & _
                " INNER JOIN Exchanges" & _
                " ON (ExchangeInfo.Country = Exchanges.Country and ExchangeInfo.Name = Exchanges.Name) "

        ' Filter values pass through SQLFixup before being placed inside the quoted literals.
        If bExcFilter Then
            sSQL = sSQL & String.Format(" WHERE [ExchangeInfo].Country = '{0}' AND ExchangeInfo.[Name] = '{1}'", SQLFixup(sFilterCountry), SQLFixup(sFilterExchange))
        End If

        ' The ordering keeps all session rows of one exchange together and in start-time order;
        ' the loop below detects a new exchange only by a change of country or name between
        ' neighbouring rows.
        sSQL = sSQL & " ORDER BY ExchangeInfo.Country ASC, ExchangeInfo.Name ASC, Exchanges.[Start Time] ASC"
        rsE = gdbExchanges.GetDataReaderEx(sSQL)
        ' With no rows the method returns here, before the default-exchange check and the holiday
        ' load, leaving an empty collection after a full load or an unchanged one after a filtered
        ' load.
        If Not rsE.Read Then
            rsE.Close()
            Exit Sub
        End If

        ' Ordinals are resolved once and reused for every row; the TPCountry and TPExchange
        ' aliases single out ExchangeInfo's values from the same-named Exchanges columns in the
        ' joined SELECT *.
        nCountryOrd = rsE.GetOrdinal("TPCountry")
        nExchangeOrd = rsE.GetOrdinal("TPExchange")
        nTICKSIZEOrd = rsE.GetOrdinal("TickSize")
        nTimeZoneIdOrd = rsE.GetOrdinal("TimeZoneId")
        nDailyBarsInWeekendOrd = rsE.GetOrdinal("DailyBarsInWeekend")
        nNumberOfSessionsOrd = rsE.GetOrdinal("NumberOfSessions")
        nStartTimeOrd = rsE.GetOrdinal("Start Time")
        nEndTimeOrd = rsE.GetOrdinal("End Time")

        ' The first row seeds the accumulator; NULL values fall back to tick size 0, price
        ' modifier 1, Eastern time, weekend setting 0 and 0 sessions.
        sCountry = StringScreenForNull(rsE, nCountryOrd, "")
        sExchange = StringScreenForNull(rsE, nExchangeOrd, "")
        dTickSize = DoubleScreenForNull(rsE, nTICKSIZEOrd, 0)
        nPRICEMODIFIEROrd = rsE.GetOrdinal("PriceModifier")
        dPriceModifier = DoubleScreenForNull(rsE, nPRICEMODIFIEROrd, 1)
        nTimeZoneId = Int16ScreenForNull(rsE, nTimeZoneIdOrd, CShort(enuNSTimeZone.cnsTZEasternTime))
        nDBIWeekend = CType(Int16ScreenForNull(rsE, nDailyBarsInWeekendOrd, 0), enuDailyBarsInWeekend)
        nSessions = Int16ScreenForNull(rsE, nNumberOfSessionsOrd, 0)
        oTP = New CTradePeriod
        oTP.TimeZone = CType(goTZManager.TimeZone(nTimeZoneId), CTimeZone)
        ' CalculatedTimeZone starts as the period's own zone; GetReferenceEx compares it with the
        ' requested zone.
        oTP.CalculatedTimeZone = oTP.TimeZone.Id
        oTP.DailyBarsInWeekend = nDBIWeekend

        ' Each pass adds the current row's session and then reads the next row to learn whether
        ' the exchange changed; the period is stored when it does or when the rows run out, so the
        ' last exchange is still stored after the final read.
        Do Until bEOF
            StartTime = DateScreenForNull(rsE, nStartTimeOrd, #1/1/1970#)
            EndTime = DateScreenForNull(rsE, nEndTimeOrd, #1/1/1970#)
            ' Rows whose start or end time is NULL come back as the sentinel date and add no
            ' session, although they still count toward the row total used below.
            If (StartTime = #1/1/1970# Or EndTime = #1/1/1970#) Then
                'Empty time, do not add it
            Else
                oTP.AddSession(StartTime, EndTime)
            End If

            ' The reader is advanced before storing, so when an exchange ends the reader already
            ' sits on the next exchange's first row, which the block at the end of the pass reads
            ' to start the next period.
            bEOF = Not rsE.Read
            If bEOF Then
                bSessionChanged = True
            Else
                bSessionChanged = (sCountry <> StringScreenForNull(rsE, nCountryOrd, "") Or sExchange <> StringScreenForNull(rsE, nExchangeOrd, ""))
            End If

            If bSessionChanged Then
                ' An exchange with blank country and name gets error 4 and is never stored.
                If Len(Trim(sCountry & sExchange)) = 0 Then
                    nError = 4
                    bErrorShow = bErrorShow Or (nError <> 0)
                Else
                    ' A session count that differs from NumberOfSessions is tolerated when
                    ' Validate finds nothing wrong: the code becomes 3, the period is still stored
                    ' and only a log line is written.
                    If oTP.NumSessions <> nSessions Then

                        'The number of sessions of the trade period does not match the imported
                        'value.
                        nError = oTP.Validate
                        ' The error flag is updated from Validate's own result before 3 is
                        ' substituted, so a count mismatch alone never triggers the message box at
                        ' the end.
                        bErrorShow = bErrorShow Or (nError <> 0)
                        If nError = 0 Then
                            nError = 3
                        End If

                        'If most of the times it is possible to fix this
                        'failure by update the field ExchangeInfo.NumberOfSessions
                        'with the actual value, so we'll do that here and log the action.
                        Dim nActualSession As Integer
                        bFound = True
                        sSQL = _
                            String.Format( _
                                "SELECT Count(Name) " & _
                                "FROM [Exchanges] WHERE [Country] = '{0}' AND [Name]='{1}'", _
                                SQLFixup(sCountry), _
                                SQLFixup(sExchange))
                        ' The stored count is replaced by the number of Exchanges rows for the
                        ' exchange; for example NumberOfSessions 2 with three session rows gives
                        ' NumSessions 3, error 3, and the column is set to 3 so the next load
                        ' matches.
                        nActualSession = ScreenForNull(gdbExchanges.ExecuteScalar(sSQL), 0)
                        sSQL = _
                            String.Format( _
                                "UPDATE [ExchangeInfo] SET [NumberOfSessions] = {0} " & _
                                "WHERE [Country] = '{1}' AND [Name]='{2}'", _
                                nActualSession, _
                                SQLFixup(sCountry), _
                                SQLFixup(sExchange))
                        gdbExchanges.ExecuteNonQuery(sSQL)
                    Else

                        'The number of sessions and sessions matches. But
                        'we should check that each session is valid.
                        nError = oTP.Validate
                        bErrorShow = bErrorShow Or (nError <> 0)
                    End If
                End If

                ' Codes 0 and 3 store the period; 1 (invalid times), 2 (overlap), 4 (blank keys)
                ' and anything else only log, and the period built for that exchange is dropped.
                Select Case nError
                    Case 0, 3
                        With oTP
                            'Everything ok, add trading period
                            .Country = sCountry
                            .Exchange = sExchange
                            .TickSize = dTickSize
                            .PriceModifier = dPriceModifier
                            sKey = Key(.Country, .Exchange)
                            ' A filtered load removes any older entry first, since Add on the
                            ' sorted list would throw on an existing key.
                            If bExcFilter Then
                                'removes the key if it exists,
                                'this prevents duplicated entries
                                If mcolTradePeriods.Contains(sKey) Then
                                    mcolTradePeriods.Remove(sKey)
                                End If
                            End If

                            mcolTradePeriods.Add(sKey, oTP)

                            If nError = 3 Then
                                Log("TradeSession Error - " & sCountry & ":" & sExchange & ": number of sessions differs from actual defined sessions.")
                            End If
                        End With

                    Case 1
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " has at least one session with invalid times.")

                    Case 2
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " has overlapping sessions.")

                    Case 4
                        Log("TradeSession Error -  Country and Exchange fields are empty.")

                    Case Else
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " Unexpected Error.")

                End Select

                ' The new period is built from the row already read by the look-ahead, so no row
                ' is skipped between exchanges.
                If Not bEOF Then
                    sCountry = StringScreenForNull(rsE, nCountryOrd, "")
                    sExchange = StringScreenForNull(rsE, nExchangeOrd, "")
                    dTickSize = DoubleScreenForNull(rsE, nTICKSIZEOrd, 0)

                    nPRICEMODIFIEROrd = rsE.GetOrdinal("PriceModifier")
                    dPriceModifier = DoubleScreenForNull(rsE, nPRICEMODIFIEROrd, 1)
                    nTimeZoneId = Int16ScreenForNull(rsE, nTimeZoneIdOrd, CShort(enuNSTimeZone.cnsTZEasternTime))
                    nDBIWeekend = CType(Int16ScreenForNull(rsE, nDailyBarsInWeekendOrd, 0), enuDailyBarsInWeekend)
                    nSessions = Int16ScreenForNull(rsE, nNumberOfSessionsOrd, 0)
                    oTP = New CTradePeriod
                    oTP.PriceModifier = dPriceModifier
                    oTP.TimeZone = CType(goTZManager.TimeZone(nTimeZoneId), CTimeZone)
                    oTP.CalculatedTimeZone = oTP.TimeZone.Id
                    oTP.DailyBarsInWeekend = nDBIWeekend
                End If
            End If
        Loop

        ' When the configured default is not loaded, the first ExchangeInfo row with the default's
        ' exchange name supplies the country; failing that, the row with the lowest
        ' IndexOfTradeSession supplies both; for example default "ZZ;ABC" with ABC stored under
        ' "YY" becomes "YY;ABC".
        If Not mcolTradePeriods.Contains(Key(msDefCountry, msDefExchange)) Then
            bErrorShow = True
            Log("TradeSession Error: Default exchange is invalid (" & msDefCountry & ":" & msDefExchange & ")")
            sSQL = "SELECT * FROM ExchangeInfo WHERE Name='" & _
                  SQLFixup(msDefExchange) & "'"

            rsT = gdbExchanges.GetDataReaderEx(sSQL)
            If Not rsT.Read Then
                sSQL = "SELECT * FROM ExchangeInfo ORDER By IndexOfTradeSession ASC"
                rsT.Close()
                rsT = gdbExchanges.GetDataReaderEx(sSQL)
                If rsT.Read Then
                    msDefCountry = rsT.GetString(rsT.GetOrdinal("Country"))
                    msDefExchange = rsT.GetString(rsT.GetOrdinal("Name"))
                End If

                rsT.Close()
            Else
                msDefCountry = rsT.GetString(rsT.GetOrdinal("Country"))
                rsT.Close()
            End If

            ' If the chosen default is still not loaded, the first entry of the sorted collection,
            ' by case-insensitive key order, becomes the default.
            If mcolTradePeriods.Contains(Key(msDefCountry, msDefExchange)) = False Then
                'Try set the first
                oTP = mcolTradePeriods.GetByIndex(0)
                msDefCountry = oTP.Country
                msDefExchange = oTP.Exchange
            End If
            Log("TradeSession Error: Default exchange set too: " & msDefCountry & ", " & msDefExchange)
        End If

        ' The exchange reader stays open until the default check is done; that check uses its own
        ' reader.
        rsE.Close()

        'Create the Holidays, ignore the ones not in the system
        sSQL = "SELECT * FROM Holidays "

        ' In filtered mode the holiday query matches the exchange text exactly, so only holiday
        ' rows stored under that very name are read.
        If bExcFilter Then
            sSQL = sSQL & String.Format(" WHERE Country = '{0}' AND Exchange = '{1}'", SQLFixup(sFilterCountry), SQLFixup(sFilterExchange))
        End If

        ' Holidays are read grouped by country and exchange and in start-time order within each
        ' group.
        sSQL = sSQL & " ORDER BY Country ASC, Exchange ASC, [Start Time] ASC"
        rsH = gdbExchanges.GetDataReaderEx(sSQL)
        nCountryOrd = rsH.GetOrdinal("Country")
        nExchangeOrd = rsH.GetOrdinal("Exchange")
        nStartTimeOrd = rsH.GetOrdinal("Start Time")
        nEndTimeOrd = rsH.GetOrdinal("End Time")
        Do While rsH.Read()
            sCountry = StringScreenForNull(rsH, nCountryOrd, "")
            sExchange = StringScreenForNull(rsH, nExchangeOrd, "")


            StartTime = DateScreenForNull(rsH, nStartTimeOrd, #1/1/1970#)
            EndTime = DateScreenForNull(rsH, nEndTimeOrd, #1/1/1970#)
            ' Holidays with a NULL start or end time are skipped.
            If (StartTime = #1/1/1970# Or EndTime = #1/1/1970#) Then
                Continue Do
            End If
            'Look for "Exchange*" holiday trading periods

            If sExchange.Substring(sExchange.Length - 1, 1) = "*" Then
                'Yes, add this holiday to all the sessions
                'that match this holiday
                sExchangeWOS = sExchange.Substring(0, sExchange.Length - 1)

                ' A trailing "*" makes the holiday apply by prefix: for "ABC*" the prefix is
                ' "ABC", and every loaded period in the same country (ignoring case) whose
                ' exchange starts with it, such as "ABC", "ABC-2" or "ABCD", receives the holiday.
                For Each oTP In mcolTradePeriods.Values
                    'If a filter is active, check if this
                    'TP matches before trying to add it holidys
                    'to save time
                    If Not bExcFilter OrElse (String.Compare(oTP.Country, sFilterCountry, True) = 0 AndAlso String.Compare(oTP.Exchange, sFilterExchange, True) = 0) Then
                        ' An exchange shorter than the prefix gets an empty pattern, which cannot
                        ' equal a non-empty prefix, so it is left out.
                        If oTP.Exchange.Length < sExchangeWOS.Length Then
                            sPattern = ""
                        Else
                            sPattern = oTP.Exchange.Substring(0, sExchangeWOS.Length)
                        End If

                        If StrComp(oTP.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                           StrComp(sExchangeWOS, sPattern, CompareMethod.Text) = 0 Then
                            oTP.AddHoliday(StartTime, EndTime)
                        End If
                    End If
                Next
            Else
                'Add holiday only to a given Country/Exchange
                sKey = Key(sCountry, sExchange)

                ' A holiday without the wildcard goes only to the exact country and exchange, and
                ' only when that period is loaded.
                If mcolTradePeriods.Contains(sKey) Then
                    oTP = mcolTradePeriods.Item(sKey)
                    oTP.AddHoliday(StartTime, EndTime)
                End If
            End If
        Loop

        ' Session processing runs after every session and holiday has been added; in filtered mode
        ' only the reloaded period is processed.
        For Each oTP In mcolTradePeriods.Values
            'If a filter is active, check if this
            'TP matches before validting the sessions
            'to save time
            If Not bExcFilter OrElse (String.Compare(oTP.Country, sFilterCountry, True) = 0 AndAlso String.Compare(oTP.Exchange, sFilterExchange, True) = 0) Then
                oTP.ProcessSessions(enuNSTimeZone.cnsTZSystemTime)
            End If
        Next

        rsH.Close()

        ' All problems from the load are summarised in one message box; the details are in the
        ' log.
        If bErrorShow Then
            MsgBox("Trade Session Error: Errors occured while loading the Exchange's Trading Sessions." & vbNewLine & "Check the application logfile for specific information.", MsgBoxStyle.Critical, "Exchange Manager")
        End If
    End Sub

    Private Sub LoadCurrencySymbols()
        Dim rs As OleDbDataReader
        Dim sSQL As String
        Dim sSymbol As String
        Dim sName As String
        Dim nSymbol As Integer
        Dim nName As Integer

        sSQL = "SELECT * FROM [CurrencySymbols]"
        ' The collection is rebuilt on every call, so symbols removed from the table disappear.
        mcolCurrencySymbols = New CNSCollection
        rs = gdbExchanges.GetDataReaderEx(sSQL)
        nSymbol = rs.GetOrdinal("Symbol")
        nName = rs.GetOrdinal("Name")
        Do While rs.Read()
            sSymbol = StringScreenForNull(rs, nSymbol, "")
            sName = StringScreenForNull(rs, nName, "")

            ' Rows missing either the symbol or the name are skipped.
            If sSymbol <> "" And sName <> "" Then
                mcolCurrencySymbols.Add(sSymbol, sName)
            End If
        Loop
        rs.Close()
    End Sub

    Private Sub Refresh()
        Dim oTPPC As CTradePeriodPCBase
        Dim sKey As String

        ' All cached objects are terminated before the reload and then refreshed against the newly
        ' loaded periods.
        For Each oTPPC In mcolTradePeriodsPC.Values
            oTPPC.Terminate()
        Next

        LoadTradingPeriods(String.Empty, String.Empty)

        For Each oTPPC In mcolTradePeriodsPC.Values
            ' Each cached object finds its new period through its own Country and Exchange; an
            ' object whose exchange did not reload receives no Refresh call.
            sKey = Key(oTPPC.Country, oTPPC.Exchange)
            If mcolTradePeriods.Contains(sKey) Then
                oTPPC.Refresh(mcolTradePeriods.Item(sKey))
            End If
        Next
    End Sub

    Public Sub DoExchangeSettings(ByVal bEditSymbolsDBCountry As Boolean) Implements PelviLix.ITradePeriodMgr.DoExchangeSettings
        ' The dialog is modal and receives this manager, so its edits work against the same loaded
        ' data; it is disposed once closed.
        Dim oFrm As frmExchangeEdit = New frmExchangeEdit
        oFrm.Initialize(Me, bEditSymbolsDBCountry)
        oFrm.ShowDialog()
        oFrm.Dispose()
    End Sub

    Public Sub DoHolidaySettings() Implements PelviLix.ITradePeriodMgr.DoHolidaySettings
        ' Same modal pattern as the exchange dialog, for holidays.
        Dim oFrm As frmExchangeHolidayEdit = New frmExchangeHolidayEdit
        oFrm.Initialize(Me)
        oFrm.ShowDialog()
        oFrm.Dispose()
    End Sub

    Public Function DoExchangeSelect(ByRef sCountry As String, ByRef sExchange As String) As Boolean
        Dim oFrm As frmExchangeSelect = New frmExchangeSelect

        ' The ByRef arguments are overwritten only when the dialog returns OK, and the result is
        ' True only when both selected values are non-empty.
        If oFrm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            sCountry = oFrm.Country
            sExchange = oFrm.Exchange
            Return sCountry <> "" And sExchange <> ""
        Else
            Return False
        End If
    End Function

    Private Sub InitializeInternal(ByVal sExchangeFile As String)
        Dim nStep As Short

        ' The order of steps matters: the settings file is opened before FixErrors uses it, the
        ' file path is stored before FixErrors reads its timestamp, the connection is opened
        ' before the time zone manager and the loaders use it, and time zones load before trade
        ' periods look them up.
        Try
            If Not String.IsNullOrEmpty(gsSettingsFile) Then
                goIni = New CIni(gsSettingsFile, "Ini")
            End If

            ' nStep records how far initialization got; the last value set before a failure goes
            ' into the log message.
            nStep = 1
            nStep = 2
            msExchageFile = sExchangeFile
            gdbExchanges = New CADOConnection
            gdbExchanges.Open(CADOConnection.FormatDSNJET(sExchangeFile))

            nStep = 3
            goTZManager.InitializeADO(gdbExchanges, sExchangeFile)

            nStep = 4
            FixErrors()

            'Load System TimeZone Info
            nStep = 5
            goSystemTimeZone = CType(goTZManager.TimeZone(enuNSTimeZone.cnsTZSystemTime), CTimeZone)

            nStep = 6
            nStep = 7
            'Create PC Trading Periods object
            mcolTradePeriodsPC = New System.Collections.Generic.SortedList(Of String, CTradePeriodPCBase)(16, StringComparer.CurrentCultureIgnoreCase)
            LoadTradingPeriods(String.Empty, String.Empty)

            nStep = 8
            LoadCurrencySymbols()

            ' The flag is set only when every step succeeded; a failure is logged and swallowed,
            ' leaving the flag False.
            mbInitialized = True
        Catch e As Exception
            Log("CTradePeriodMgr.InitializeInternal: Step=" & nStep & ", Error=" & e.Message)
            LogError(e, Err.Number, Err.Description, False)

        End Try
    End Sub

    'This will fix the anomolies so far detected in the Trading Sessions
    'database:
    Private Sub FixErrors()
        Dim bFound As Boolean
        Dim nIndex As Integer
        Dim rsE As OleDbDataReader
        Dim sSQL As String
        Dim sCountry As String
        Dim sExchange As String
        Dim sLastTP As String
        Dim nTimeZoneId As Short
        Dim sMsg As String
        Dim dLastWriteTime As Date
        Dim dLastExcTled As Date

        ' With a settings file, the repairs are skipped when the stored timestamp is within one
        ' second of the file's current last-write time; for example stored 10:00:00.4 and file
        ' 10:00:00.9 differ by 0.5 s, so nothing runs. A missing entry reads as Date.MinValue,
        ' which never matches, and without a settings file the repairs always run.
        If goIni IsNot Nothing Then
            'Do not run this code if the errors were fixed before and the file
            'has not changed.
            dLastExcTled = goIni.LoadData("ExchangeInfo", "ErrorsFixed", Date.MinValue)
            dLastWriteTime = New System.IO.FileInfo(msExchageFile).LastWriteTime
            If Math.Abs(dLastExcTled.Subtract(dLastWriteTime).TotalSeconds) < 1 Then
                Exit Sub
            End If
        End If

        'Fix IndexOfTradeSession duplicated
        'This problem was corrected in version 2008-06
        sSQL = "SELECT IndexOfTradeSession FROM ExchangeInfo ORDER BY IndexOfTradeSession ASC"
        ' With the values sorted, duplicates sit next to each other, so each value is compared
        ' only with the one before it; for 3, 4, 4 the third row sets bFound. An empty table
        ' leaves bFound False and nIndex at -1.
        rsE = gdbExchanges.GetDataReaderEx(sSQL)
        Try
            bFound = False
            nIndex = -1
            If rsE.Read Then
                Dim nColumn As Integer = rsE.GetOrdinal("IndexOfTradeSession")
                nIndex = rsE.GetInt16(nColumn)
                Do While rsE.Read
                    If rsE.GetInt16(nColumn) = nIndex Then
                        bFound = True
                        Exit Do
                    Else
                        nIndex = rsE.GetInt16(nColumn)
                    End If
                Loop
            End If
        Finally
            rsE.Close()
        End Try

        ' This update copies Country and Name from ExchangeInfo onto the Exchanges rows sharing
        ' the same IndexOfTradeSession, and it runs when the scan found no repeated index.
        If Not bFound Then
            'Fix this problem by dropping the index from the Exchanges table
            'and set the value from ExchangeInfo
            sSQL = "UPDATE Exchanges, ExchangeInfo SET Exchanges.Country = ExchangeInfo.Country, Exchanges.Name = ExchangeInfo.Name" & _
                   " WHERE (Exchanges.IndexOfTradeSession = ExchangeInfo.IndexOfTradeSession)"
            gdbExchanges.ExecuteNonQuery(sSQL)
        End If

        'Look for missing time zone
        sSQL = "SELECT * FROM [ExchangeInfo] WHERE TimeZoneId IS NULL OR [TimeZoneId]=" & CStr(-1)
        ' Rows lacking a zone id take one derived from their whole-hour "Time Zone" column: a NULL
        ' offset reads as -5, DefaultTimeZoneId maps it, and every row with that same offset is
        ' updated, so an offset of 1 becomes the Berlin id.
        rsE = gdbExchanges.GetDataReader(sSQL)
        Try
            nIndex = rsE.GetOrdinal("Time Zone")
            Do While rsE.Read()
                nTimeZoneId = Int16ScreenForNull(rsE, nIndex, -5)
                sSQL = String.Format("UPDATE [ExchangeInfo] SET [TimeZoneId] = {0} WHERE [Time Zone]={1}", CInt(DefaultTimeZoneId(nTimeZoneId)), CInt(nTimeZoneId))
                gdbExchanges.ExecuteNonQuery(sSQL)
            Loop
        Finally
            rsE.Close()
        End Try


        'Fix TradeSessions without exchanges
        sSQL = "SELECT DISTINCT Country, Name FROM Exchanges WHERE (Country + Name) NOT IN (SELECT (Country + Name) FROM ExchangeInfo)" & _
               " ORDER BY Country ASC, Name ASC"
        rsE = gdbExchanges.GetDataReader(sSQL)
        Try
            sMsg = ""
            Dim nCountry As Integer = rsE.GetOrdinal("Country")
            Dim nExchange As Integer = rsE.GetOrdinal("Name")
            Do While rsE.Read
                sCountry = rsE.GetString(nCountry)
                sExchange = rsE.GetString(nExchange)
                sCountry = sCountry & ":" & sExchange
                ' sLastTP starts unset and StrComp treats it as empty, so the first pair always
                ' differs; each later pair is compared with the previous one ignoring case.
                If StrComp(sCountry, sLastTP, CompareMethod.Text) <> 0 Then
                    'delete this trading sessions
                    sMsg &= sCountry & vbNewLine
                    sLastTP = sCountry
                    sSQL = String.Format("DELETE FROM [Exchanges] WHERE [Country]='{0}' AND [Name]='{1}'", SQLFixup(rsE.GetString(nCountry)), SQLFixup(rsE.GetString(nExchange)))
                    gdbExchanges.ExecuteNonQuery(sSQL)
                End If
            Loop
        Finally
            rsE.Close()
        End Try

        ' The log lists every deleted pair; the message box only announces that records were
        ' removed.
        If sMsg.Length > 0 Then
            Log("Trade Session Error: Found trading session records that doesn't have any corresponding exchange record." & vbNewLine & _
                sMsg & vbNewLine & _
                "These records will be deleted to ensure the correct functionality of the application.")
            MsgBox("Trade Session Error: Found trading session records that doesn't have any corresponding exchange record." & vbNewLine & _
                "These records will be deleted to ensure the correct functionality of the application.", MsgBoxStyle.Exclamation, "Exchange Manager")
        End If

        'Fix Holidays without exchanges
        sSQL = "SELECT DISTINCT Country, Exchange FROM Holidays WHERE Country <> '*' AND Exchange <> '*' AND (Country + Exchange) NOT IN (SELECT (Country + Name) FROM ExchangeInfo)" & _
                " ORDER BY Country ASC, Exchange ASC"
        rsE = gdbExchanges.GetDataReader(sSQL)
        Try
            'Should check the "*"
            sLastTP = ""
            Dim nCountry As Integer = rsE.GetOrdinal("Country")
            Dim nExchange As Integer = rsE.GetOrdinal("Exchange")
            Do While rsE.Read
                sCountry = rsE.GetString(nCountry)
                sExchange = rsE.GetString(nExchange)
                sCountry = sCountry & ":" & sExchange
                If Not sCountry.Contains("*") Then
                    If StrComp(sCountry, sLastTP, CompareMethod.Text) <> 0 Then
                        'delete this Holiday
                        sLastTP = sCountry
                        sSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='{0}' AND [Exchange]='{1}'", SQLFixup(rsE.GetString(nCountry)), SQLFixup(rsE.GetString(nExchange)))
                        'This statement may fail, because are insert into Holidays the 'Exchange*' fields
                        gdbExchanges.ExecuteNonQuery(sSQL)
                    End If
                End If
            Loop
        Finally
            rsE.Close()
        End Try

        ' The timestamp is read again after the repairs, so the file's own changes from this run
        ' do not make the next start repeat them.
        If goIni IsNot Nothing Then
            'Save any change made to the tables.
            dLastWriteTime = New System.IO.FileInfo(msExchageFile).LastWriteTime
            goIni.SaveData("ExchangeInfo", "ErrorsFixed", dLastWriteTime)
        End If
    End Sub

    Public Function [MaxTBOSize](ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements PelviLix.ITradePeriodMgr.MaxTBOSize
        ' Delegates to the shared utility with the same periodicity and compression.
        Return modTradePeriodUtils.MaxTBOSize(nPeriodicity, nCompression)
    End Function

    Public ReadOnly Property ExchangesList() As INSCollection Implements PelviLix.ITradePeriodMgr.ExchangesList
        Get
            Dim col As CNSCollection
            Dim oTP As CTradePeriod
            Dim rsE As OleDb.OleDbDataReader
            Dim sSQL As String
            Dim oEx As CADOConnection

            col = New CNSCollection
            ' Before any load this opens a separate connection to the symbol directory's exchange
            ' database and lists names in IndexOfTradeSession order; after a load the names come
            ' from memory in key order.
            If mcolTradePeriods Is Nothing Then
                'Then return all
                oEx = New CADOConnection
                oEx.Open(CADOConnection.FormatDSNJET(goGlobals.SymbolDir & "\ExchangeInfo.otd"))
                Try
                    sSQL = "SELECT * FROM [ExchangeInfo] ORDER BY [IndexOfTradeSession] ASC"
                    rsE = oEx.GetDataReaderEx(sSQL)
                    Try
                        Do While rsE.Read()
                            col.Add(rsE.GetString(rsE.GetOrdinal("Name")), rsE.GetString(rsE.GetOrdinal("Name")))
                        Loop
                    Finally
                        rsE.Close()
                    End Try
                Finally
                    oEx.Close()
                End Try
            Else
                For Each oTP In mcolTradePeriods.Values
                    col.Add(oTP.Exchange, oTP.Exchange)
                Next
            End If

            Return col
        End Get
    End Property

    Public ReadOnly Property CountriesList() As INSCollection Implements PelviLix.ITradePeriodMgr.CountriesList
        Get
            Dim col As CNSCollection
            Dim oTP As CTradePeriod
            Dim rsE As OleDb.OleDbDataReader
            Dim sSQL As String
            Dim oEx As CADOConnection
            Dim sCountry As String

            col = New CNSCollection
            ' Countries are uppercased before the duplicate check, so "xx" and "XX" appear once;
            ' the source follows the same rule as ExchangesList.
            If mcolTradePeriods Is Nothing Then
                'Then return all
                oEx = New CADOConnection
                oEx.Open(CADOConnection.FormatDSNJET(goGlobals.SymbolDir & "\ExchangeInfo.otd"))
                Try
                    sSQL = "SELECT [Country] FROM [ExchangeInfo] ORDER BY [IndexOfTradeSession] ASC"
                    rsE = oEx.GetDataReaderEx(sSQL)
                    Try
                        Do While rsE.Read()
                            sCountry = rsE.GetString(rsE.GetOrdinal("Country")).ToUpper
                            If Not col.Contains(sCountry) Then
                                col.Add(sCountry, sCountry)
                            End If
                        Loop
                    Finally
                        rsE.Close()
                    End Try
                Finally
                    oEx.Close()
                End Try
            Else
                For Each oTP In mcolTradePeriods.Values
                    sCountry = oTP.Country.ToUpper
                    If Not col.Contains(sCountry) Then
                        col.Add(sCountry, sCountry)
                    End If
                Next
            End If

            Return col
        End Get
    End Property

    ''' <summary>
    ''' Country and names, format: Country|Name
    ''' </summary>
    Public ReadOnly Property ExchangesCountriesList() As System.Collections.Generic.IList(Of String)
        Get
            Dim col As System.Collections.Generic.List(Of String)
            Dim oTP As CTradePeriod
            Dim rsE As OleDb.OleDbDataReader
            Dim sSQL As String
            Dim oEx As CADOConnection
            Dim sFile As String

            col = New System.Collections.Generic.List(Of String)
            ' Entries have the form "Country|Name"; before a load the symbol directory's database
            ' is read, or the install copy under the application path when that file is missing,
            ' sorted by name; after a load the order is by key.
            If mcolTradePeriods Is Nothing Then
                'Then return all
                oEx = New CADOConnection
                sFile = goGlobals.SymbolDir & "\ExchangeInfo.otd"
                If Not System.IO.File.Exists(sFile) Then
                    sFile = AppPath & "\Database\ExchangeInfo_Install.otd"
                End If
                oEx.Open(CADOConnection.FormatDSNJET(sFile))
                Try
                    sSQL = "SELECT Country, Name FROM [ExchangeInfo] ORDER BY [Name] ASC"
                    rsE = oEx.GetDataReaderEx(sSQL)
                    Try
                        Do While rsE.Read()
                            col.Add(rsE.GetString(rsE.GetOrdinal("Country")) & "|" & _
                                    rsE.GetString(rsE.GetOrdinal("Name")))
                        Loop
                    Finally
                        rsE.Close()
                    End Try
                Finally
                    oEx.Close()
                End Try
            Else
                For Each oTP In mcolTradePeriods.Values
                    col.Add(oTP.Country & "|" & oTP.Exchange)
                Next
            End If

            Return col
        End Get
    End Property

    Public Function [ExchangesForCountry](ByVal sCountry As String) As System.Collections.Generic.IList(Of String)
        Dim col As System.Collections.Generic.List(Of String)
        Dim oTP As CTradePeriod
        Dim rsE As OleDb.OleDbDataReader
        Dim sSQL As String
        Dim oEx As CADOConnection
        Dim sFile As String

        col = New System.Collections.Generic.List(Of String)
        ' From the database the country match is left to the query; in memory the comparison
        ' ignores case. Column 0 is Name, the only selected column.
        If mcolTradePeriods Is Nothing Then
            'Then return all
            oEx = New CADOConnection
            sFile = goGlobals.SymbolDir & "\ExchangeInfo.otd"
            If Not System.IO.File.Exists(sFile) Then
                sFile = AppPath & "\Database\ExchangeInfo_Install.otd"
            End If
            oEx.Open(CADOConnection.FormatDSNJET(sFile))
            Try
                sSQL = "SELECT Name FROM [ExchangeInfo] WHERE Country='" & SQLFixup(sCountry) & "' ORDER BY [Name] ASC"
                rsE = oEx.GetDataReaderEx(sSQL)
                Try
                    Do While rsE.Read()
                        col.Add(rsE.GetString(0))
                    Loop
                Finally
                    rsE.Close()
                End Try
            Finally
                oEx.Close()
            End Try
        Else
            For Each oTP In mcolTradePeriods.Values
                If String.Compare(oTP.Country, sCountry, True) = 0 Then
                    col.Add(oTP.Exchange)
                End If
            Next
        End If

        Return col
    End Function

    Public Sub ConvertExchangeInfoDB2007PR4DTo2008PR2D( _
            ByVal db As DAO.Database)
        Dim sSQL As String
        ' Flags the listed IndexOfTradeSession range as system rows, removes their sessions and
        ' adds the price modifier column, which also stamps the next version; CheckDatabaseVersion
        ' stamps it again afterwards.
        sSQL = "UPDATE [ExchangeInfo] SET NirvSys = True WHERE [IndexOfTradeSession] >= 143 AND [IndexOfTradeSession] <= 169"
        db.Execute(sSQL)
        sSQL = "DELETE FROM [Exchanges] WHERE [IndexOfTradeSession] >= 143 AND [IndexOfTradeSession] <= 169"
        db.Execute(sSQL)
        DAOAddFieldPriceModifier(db)
    End Sub

    Public Sub ConvertExchangeInfoDB2008PR2DTo2008PR3C( _
            ByVal db As DAO.Database)
        Dim sSQL As String

        'Delete the ExchangeInfo.mdb data that is just confuses users.
        '1.- Remove holidays
        sSQL = "DELETE FROM [Holidays] WHERE [NirvSys] = True OR ([Country] = 'US' AND ([Exchange] = '*' OR [Exchange] IN (SELECT [Name] As [Exchange] FROM [ExchangeInfo] WHERE [Country]='US' AND [NirvSys]=True)))"
        db.Execute(sSQL)

        '2.- Remove single exchanges for the US system
        sSQL = "DELETE FROM [ExchangeInfo] WHERE [Country] = 'US' AND (([IndexOfTradeSession] IN (15,16,17,46,47,48)) OR ([IndexOfTradeSession] >= 77 AND [IndexOfTradeSession] <= 103) OR ([IndexOfTradeSession] >= 117 AND [IndexOfTradeSession] <= 139) OR ([IndexOfTradeSession] >= 144 AND [IndexOfTradeSession] <= 169))"
        db.Execute(sSQL)
        ' Session rows whose concatenated country and name no longer appear in ExchangeInfo are
        ' removed after the exchanges they belonged to.
        sSQL = "DELETE FROM [Exchanges] WHERE [Country]+[Name] NOT IN (SELECT [Country]+[Name] FROM [ExchangeInfo])"
        db.Execute(sSQL)
    End Sub

    Public Sub ConvertExchangeInfoDB2008PR3CTo2008PR3E( _
          ByVal db As DAO.Database)
        'Delete all system-provided entities
        Dim sSQL As String

        'Delete the ExchangeInfo.mdb data that is just confuses users.
        '1.- Remove holidays
        sSQL = "DELETE FROM [Holidays] WHERE [NirvSys] = True OR ([Country] = 'US' AND ([Exchange] = '*' OR [Exchange] IN (SELECT [Name] As [Exchange] FROM [ExchangeInfo] WHERE [Country]='US' AND [NirvSys]=True)))"
        db.Execute(sSQL)

        '2.- Remove single exchanges for the US system
        sSQL = "DELETE FROM [ExchangeInfo] WHERE [Country] = 'US' AND (([IndexOfTradeSession] >= 5 AND [IndexOfTradeSession] <= 54) OR ([IndexOfTradeSession] >= 119 AND [IndexOfTradeSession] <= 152))"
        db.Execute(sSQL)
        sSQL = "DELETE FROM [Exchanges] WHERE [Country]+[Name] NOT IN (SELECT [Country]+[Name] FROM [ExchangeInfo])"
        db.Execute(sSQL)
    End Sub

    Private Function DAOAddFieldPriceModifier( _
                ByVal oDB As DAO.Database) As Boolean
        Dim oTableDef As DAO.TableDef
        Dim oRS As DAO.Recordset

        ' Returns False and changes nothing when the column already exists; otherwise it adds a
        ' Double column, sets every row to 1 through a table recordset, stamps the version and
        ' returns True.
        If DAOFieldExists(oDB, "ExchangeInfo", "PriceModifier") Then
            DAOAddFieldPriceModifier = False
        Else
            oTableDef = oDB.TableDefs("ExchangeInfo")
            CreateDBField(oTableDef, "PriceModifier", DAO.DataTypeEnum.dbDouble, False, 1)
            oTableDef = Nothing

            oRS = oDB.OpenRecordset("ExchangeInfo", DAO.RecordsetTypeEnum.dbOpenTable)
            Try
                ' On an empty table both EOF and BOF are true, so the loop body never runs.
                Do Until oRS.EOF Or oRS.BOF
                    oRS.Edit()
                    oRS.Fields("PriceModifier").Value = 1
                    oRS.Update()
                    oRS.MoveNext()
                Loop
            Finally
                oRS.Close()
            End Try

            SetVersionNumber(oDB, DBExInfoVersion2008PR2D)
            DAOAddFieldPriceModifier = True
        End If
    End Function

    Private Sub DuplicateHolidaysForFutures()
        'Create the Holidays for each futures contract based
        'on the data from the CME Group exchange.
        Dim dStartTime1 As Date
        Dim dEndTime1 As Date
        Dim dStartTime2 As Date
        Dim dEndTime2 As Date
        Dim dStartTime3 As Date
        Dim dEndTime3 As Date

        Dim sSQL As String
        Dim dtH As DataTable
        Dim dtI As DataTable
        Dim drI As DataRow
        Dim drH As DataRow
        Dim nret As Integer

        ' Uses the holidays of one fixed source exchange as the template for every US futures or
        ' commodity exchange other than one excluded name.
        dtH = gdbExchanges.GetDataTable("SELECT * FROM [Holidays] WHERE [Exchange]='NASDAQ_ALL'", "ExchangeInfo")
        Try
            'Create the holidays for each new future contract
            sSQL = "SELECT * FROM [ExchangeInfo] WHERE [Country]='US' AND ([Type] LIKE '%future%' OR [Type] LIKE '%commod%') AND [Name] <> 'FOREX'"
            dtI = gdbExchanges.GetDataTable(sSQL, "Holidays")
            Try
                'First delete all holidays
                For Each drI In dtI.Rows
                    ' Each target exchange loses all its US holidays before the template is
                    ' inserted again, so repeated runs do not duplicate rows.
                    sSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='US' AND [Exchange]='{0}'", drI("Name"))
                    nret = gdbExchanges.ExecuteNonQuery(sSQL)
                    'Re add them
                    For Each drH In dtH.Rows
                        ' Each stored UTC time is turned into Eastern local time and then, with
                        ' that same wall-clock reading taken as the target zone's local time, back
                        ' to UTC; the third value is the one inserted, so a 09:30 Eastern holiday
                        ' start becomes 09:30 local at the target exchange.
                        dStartTime1 = goTZManager.ConvertDateFromUTC(CDate(drH("Start Time")), enuNSTimeZone.cnsTZEasternTime, False)
                        dStartTime2 = goTZManager.ConvertDate(dStartTime1, enuNSTimeZone.cnsTZEasternTime, drI("TimeZoneId"), False)
                        dStartTime3 = goTZManager.ConvertDateToUTC(dStartTime1, drI("TimeZoneId"), False)

                        dEndTime1 = goTZManager.ConvertDateFromUTC(CDate(drH("End Time")), enuNSTimeZone.cnsTZEasternTime, False)
                        dEndTime2 = goTZManager.ConvertDate(dEndTime1, enuNSTimeZone.cnsTZEasternTime, drI("TimeZoneId"), False)
                        dEndTime3 = goTZManager.ConvertDateToUTC(dEndTime1, drI("TimeZoneId"), False)

                        ' Dates are written in US format inside quoted literals, and -1 stores
                        ' True in the system flag column.
                        sSQL = String.Format( _
                                    "INSERT INTO [Holidays] ([Country],[Exchange],[Start Time],[End Time],[NirvSys])" & _
                                    " VALUES('{0}','{1}','{2}','{3}',-1)", _
                                    drI("Country"), drI("Name"), _
                                    DateFormatToUS(dStartTime3), _
                                    DateFormatToUS(dEndTime3))

                        nret = gdbExchanges.ExecuteNonQuery(sSQL)
                    Next
                Next
            Finally
                dtI.Dispose()
            End Try
        Finally
            dtH.Dispose()
        End Try
    End Sub

End Class
