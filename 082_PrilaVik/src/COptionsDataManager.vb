' Keeps a per-symbol cache of options data (option chains, pricing parameters and modeled
' volatility history), filled from local files and databases and refreshed from a download
' service. Callers take and release cached entries through reference counting, and every access to
' the cache goes through one non-recursive write lock. A refresh runs either synchronously, one at
' a time, or as thread-pool work that is coalesced per symbol and serialized by its own semaphore.
' Both paths download into a new object outside the lock, then merge it into the cached entry on
' the thread that built the manager, optionally saving the chain and optionable flag. A separate
' batch path downloads whole modeled-data files and reloads history for every cached symbol.
Imports System.Threading
Imports CallaRo
Imports PelviLix
Imports VeltaDor

''' <summary>
''' One instance owns the cache and its locks; merges requested from other threads are marshalled to
''' the constructing thread through Invoke, which waits until that thread processes window messages.
''' </summary>
Public Class COptionsDataManager
    Implements CallaRo.IOptionsDataManager

#Region "Member variables"
    Dim moDbVersionPrevVolume As New Version("2010.4")
    ''' <summary>
    ''' Lowest database version whose UnderlyingSymbols table is used; IsValidOptionableV2DB rejects
    ''' anything older, for example a 2010.4 database.
    ''' </summary>
    Dim moDbVersionUnderlying As New Version("2010.5")
    ''' <summary>
    ''' Minimum version that Initialize accepts; it refers to the same Version object as
    ''' moDbVersionUnderlying, so both checks use 2010.5.
    ''' </summary>
    Dim moDbVersionRequired As Version = moDbVersionUnderlying
    ''' <summary>
    ''' Keyed by symbol text alone, so one symbol listed under two countries or exchanges shares a
    ''' single entry; entries are added by LoadOptionable, GetOptionable and UpdateOptionableInCache
    ''' and removed only by UnloadOptionable.
    ''' </summary>
    Private maoOptionData As Dictionary(Of String, COptionable)
    ''' <summary>
    ''' Guards maoOptionData; every access in this class takes the write lock, even plain reads.
    ''' With the NoRecursion policy, a thread holding it must not call anything that enters it
    ''' again, or a LockRecursionException is thrown.
    ''' </summary>
    Private moOptionDataLock As ReaderWriterLockSlim
    ''' <summary>
    ''' Set only around UpdateOptionable; background updates started by BeginUpdateOptionable leave
    ''' it False.
    ''' </summary>
    Private mbBusy As Boolean
    ''' <summary>
    ''' Single permit that lets UpdateOptionable run one update at a time; callers that find it
    ''' taken return at once instead of waiting.
    ''' </summary>
    Private moSemaphore As Semaphore
    ''' <summary>
    ''' Separate single permit that makes background workers run one after another; because it is
    ''' distinct from moSemaphore, one synchronous and one background update can overlap.
    ''' </summary>
    Private moThreadSemaphore As Semaphore
    ''' <summary>
    ''' Hidden control whose handle is bound to the constructing thread; Invoke on it runs cache
    ''' merges on that thread.
    ''' </summary>
    Private moThreadSynch As Windows.Forms.UserControl
    ''' <summary>
    ''' Delegate instance handed to Control.Invoke, which takes a delegate and its arguments rather
    ''' than a method address.
    ''' </summary>
    Private moUpdateOptionableInCache As DelegateUpdateOptionable
    ''' <summary>
    ''' Pending background updates keyed by Key(). An entry lives from the first
    ''' BeginUpdateOptionable for that key until its worker finishes, and later requests join it.
    ''' Guarded by SyncLock on the dictionary itself.
    ''' </summary>
    Private moQueuedRequests As Dictionary(Of String, OptionableRequestInfo)

    ''' <summary>
    ''' Collects the async results of every caller waiting on one background update, so the worker
    ''' can attach errors to them and signal them all; guarded by SyncLock on the instance.
    ''' </summary>
    Private Class OptionableRequestInfo
        Public AsyncResults As New List(Of CUpdateOptionableAsyncResult)
    End Class

    ''' <summary>
    ''' Signature matches UpdateOptionableInCache so that method can be invoked through
    ''' moUpdateOptionableInCache.
    ''' </summary>
    Private Delegate Sub DelegateUpdateOptionable(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bSaveChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)
#End Region

#Region "IOptionsDataManager members"
    Public Sub New()
        maoOptionData = New Dictionary(Of String, COptionable)(100)
        moSemaphore = New Semaphore(1, 1)
        moThreadSemaphore = New Semaphore(1, 1)
        moQueuedRequests = New Dictionary(Of String, OptionableRequestInfo)

        moThreadSynch = New Windows.Forms.UserControl
        ' Forces the window handle to exist now. Without a handle, InvokeRequired reports False
        ' and Invoke cannot marshal, so this ties marshalling to the thread running the
        ' constructor.
        moThreadSynch.CreateControl()

        moUpdateOptionableInCache = New DelegateUpdateOptionable(AddressOf UpdateOptionableInCache)
        moOptionDataLock = New ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion)
    End Sub

    ''' <summary>
    ''' Initialize the class
    ''' </summary>
    ''' <param name="sDatabasePath">Path to the database</param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal sDatabasePath As String)
        Dim oOptDB As CClientDatabase
        Dim tSymbol As TypeSymbol

        ' Only checks and logs; nothing is stored, because later calls pick their database again
        ' on each use. Returns silently when security or the database catalog is absent, or when
        ' neither options module is authorized.
        If goSecurity Is Nothing = False Then
            If (goSecurity.AuthorizedOptionsModule Or goSecurity.AuthorizedOptionsModule2) Then
                If goDBCD Is Nothing = False Then
                    ' The V2 module needs the US optionable database; if it is absent, that is
                    ' logged and Initialize stops there.
                    If goSecurity.AuthorizedOptionsModule2 Then
                        oOptDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.OptionableSymbol2)

                        If oOptDB Is Nothing Then
                            modOTError.Log("Optionable V2 database not installed")
                            Exit Sub
                        End If

                        If oOptDB.DatabaseVersion < moDbVersionRequired Then
                            modOTError.Log("Incorrent version for Optionable V2 database: installed={0}, required={1}", oOptDB.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                            Exit Sub
                        End If
                    Else
                        oOptDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.OptionSymbol)
                        ' For the older module an absent options database is accepted without a
                        ' log entry; only an installed but older one is reported.
                        If oOptDB IsNot Nothing AndAlso oOptDB.DatabaseVersion < moDbVersionRequired Then
                            modOTError.Log("Incorrent version for options database: installed={0}, required={1}", oOptDB.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the marshalling control and clears the field; the Nothing check makes a second call
    ''' do nothing.
    ''' </summary>
    Public Sub Terminate()
        If moThreadSynch IsNot Nothing Then
            moThreadSynch.Dispose()
            moThreadSynch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Busy flag is TRUE when we are actively updating the option chain.
    ''' The OmniApplicationInit (or any long synchronous chain of code) will poll the
    ''' options data manager with this flag.  If it's busy, the program will lock out
    ''' other tasks until the option chain is completed.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property Busy() As Boolean Implements CallaRo.IOptionsDataManager.Busy
        Get
            Return mbBusy
        End Get
    End Property

    Public Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As CallaRo.IOptionable Implements CallaRo.IOptionsDataManager.LoadOptionable
        '**
        '* Loads an IOptionable from the options database.
        '**
        Dim oOptDB As CClientDatabase
        Dim oOptionable As COptionable
        Dim tSymbol As TypeSymbol

        ' Without entitlement or a database catalog, the caller gets a fresh empty optionable that
        ' is never added to the cache.
        If IsEntitledForOptions() = False Then
            Return New COptionable(sSymbol, sCountry, sExchange)
        End If

        If goDBCD Is Nothing Then
            Return New COptionable(sSymbol, sCountry, sExchange)
        End If

        ' Look for the optionable in the cache
        moOptionDataLock.EnterWriteLock()
        ' First cache check. A hit only increments RefCount, so every successful LoadOptionable
        ' must be matched by one UnloadOptionable.
        Try
            If maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                oOptionable.RefCount += 1
                Return oOptionable
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        ' On a miss the entry is built outside the lock, since the database query and file loads
        ' below can be slow and would otherwise block every other cache user.
        oOptionable = New COptionable(sSymbol, sCountry, sExchange)
        oOptionable.RefCount = 1

        ' The V2 module prefers the US optionable database and falls back to the per-country
        ' options database when that one fails IsValidOptionableV2DB.
        If goSecurity.AuthorizedOptionsModule2 Then
            oOptDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.OptionableSymbol2)
            If Not IsValidOptionableV2DB(oOptDB) Then
                oOptDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.OptionSymbol)
            End If
        Else
            oOptDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.OptionSymbol)
        End If

        ' SupportsOptions is read from the database only when the chosen database has the
        ' UnderlyingSymbols table; otherwise it is left for the inference below.
        If IsValidOptionableV2DB(oOptDB) Then
            oOptionable.SupportsOptions = IsOptionableSymbol(oOptDB, sSymbol, sCountry, sExchange, nSymbolType)
        End If

        ' The nSymbolType argument is not used here; the file type depends on which options module
        ' is authorized.
        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.OptionableSymbol2, enuSymbolType.OptionableSymbol))
        LoadOptionableChain(oOptionable, tSymbol)
        LoadOptionableHistory(oOptionable)

        ' A symbol not flagged in the database still counts as optionable if a saved chain loaded
        ' or its history start date differs from Date.MinValue.
        If oOptionable.SupportsOptions = False Then
            oOptionable.SupportsOptions = oOptionable.HasChain OrElse oOptionable.HistoryStartDate <> Date.MinValue
        End If

        ' Add this new data to the cache
        moOptionDataLock.EnterWriteLock()
        Try
            ' If another caller cached the symbol since the lookup above, that entry is used.
            Dim oCached As COptionable
            If maoOptionData.TryGetValue(sSymbol, oCached) Then
                oCached.RefCount += 1
                Return oCached
            End If
            ' Reached only when no other caller cached the symbol in the meantime, so the new
            ' entry starts cached with RefCount 1.
            maoOptionData.Add(sSymbol, oOptionable)
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        Return oOptionable
    End Function

    ''' <summary>
    ''' Drops one reference and returns the count left. At zero the entry leaves the cache, but only
    ''' if the cache still holds this very instance, so unloading a stale object never evicts a
    ''' newer entry for the same symbol.
    ''' </summary>
    Public Function UnloadOptionable(ByVal oOptionable As CallaRo.IOptionable) As Integer Implements CallaRo.IOptionsDataManager.UnloadOptionable
        Dim oOptData As COptionable

        ' CType throws if the argument is not a COptionable, so only objects handed out by this
        ' manager may be passed.
        oOptData = CType(oOptionable, COptionable)

        moOptionDataLock.EnterWriteLock()
        Try
            ' The decrement runs under the write lock, so it cannot interleave with the increments
            ' in LoadOptionable.
            oOptData.RefCount -= 1

            ' Example: two loads give RefCount 2. The first unload returns 1 and keeps the entry;
            ' the second returns 0 and evicts it.
            If oOptData.RefCount > 0 Then
                Return oOptData.RefCount
            End If

            ' We've removed the last reference to this data.
            ' Remove it from the cache
            Dim oCached As COptionable
            If maoOptionData.TryGetValue(oOptData.Symbol, oCached) AndAlso oCached Is oOptData Then
                maoOptionData.Remove(oOptData.Symbol)
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Synchronous update for one symbol. Returns False immediately, without waiting, when another
    ''' synchronous update holds moSemaphore; otherwise returns the result of
    ''' UpdateOptionableInternal.
    ''' </summary>
    Public Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean Implements CallaRo.IOptionsDataManager.UpdateOptionable
        Dim bResults As Boolean

        If moSemaphore.WaitOne(0, True) = False Then
            goOptionsDataTracing.TraceVerbose("{0}: Option chain not updated, found an existing update in progress.", sSymbol)
            Return False
        End If

        ' Busy is raised only after the permit is held and is cleared in Finally, so an exception
        ' still leaves it False.
        Me.mbBusy = True

        Try
            bResults = UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, bForce)
        Finally
            moSemaphore.Release()
            Me.mbBusy = False
        End Try

        Return bResults
    End Function

    Public Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean Implements IOptionsDataManager.UpdateOptionablePartial
        Throw New System.NotImplementedException("UpdateOptionablePartial is not implemented")
    End Function

    ''' <summary>
    ''' Returns the cached optionable for the symbol, adding an empty one when absent. Unlike
    ''' LoadOptionable it neither reads files nor changes RefCount, and it returns Nothing without
    ''' entitlement or a database catalog.
    ''' </summary>
    Friend Function GetOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
        Dim oOptionable As COptionable

        If IsEntitledForOptions() = False Then
            Return Nothing
        End If

        If goDBCD Is Nothing Then
            Return Nothing
        End If

        moOptionDataLock.EnterWriteLock()

        Try
            If Not maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                oOptionable = New COptionable(sSymbol, sCountry, sExchange)
                maoOptionData.Add(sSymbol, oOptionable)
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        Return oOptionable
    End Function

    ''' <summary>
    ''' Updates the IO option. 
    ''' </summary>
    ''' <param name="sSymbol">The s symbol.</param>
    ''' <param name="nSymbolType">Type of the N symbol.</param>
    ''' <param name="bForce">if set to <c>true</c> [b force].</param>
    ''' <returns></returns>
    Private Function UpdateOptionableInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
        Dim oWeb As CallaRo.IOmniDataDownload
        Dim tmHistory As Stopwatch
        Dim oOptionable As COptionable
        Dim id As DateAsInteger
        Dim tSymbol As TypeSymbol
        Dim dLastQuoteTime As Date
        Dim nDateOriginal As Integer
        Dim bSymbolUpdate As Boolean
        Dim tParamsCalls As TypeIVParamsDouble
        Dim tParamsPuts As TypeIVParamsDouble
        Dim fUnderlyingPrice As Single
        Dim fInterestRate As Single
        Dim oOptions As IList(Of IOptionContract)
        Dim oOption As COptionContract
        Dim mDayOfYear As Integer
        Dim nDaySum As Double
        Dim oOptDB As CClientDatabase

        ' Downloads a fresh chain and/or modeled history into a new, unshared optionable, then
        ' merges it into the cache. False means no entitlement or a failed chain download; True
        ' covers success, a skipped refresh and an empty chain.
        If IsEntitledForOptions() = False Then
            Return False
        End If

        moOptionDataLock.EnterWriteLock()
        Try
            ' Reads the cached entry's timestamps under the lock. A symbol not yet cached leaves
            ' dLastQuoteTime at its default and bSymbolUpdate False, and its new object is later
            ' added whole by UpdateOptionableInCache.
            If maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                nDaySum = Now.DayOfYear
                mDayOfYear = oOptionable.LastUpdated.DayOfYear

                ' Days are compared by day of year only. When the cached data is from another day,
                ' bSymbolUpdate is set, which later tells UpdateOptionableInCache to clear the old
                ' chain before merging.
                If (nDaySum = mDayOfYear) Then
                    ' Throttle: with OptionChainUpdateInterval at 300 and a last update 120
                    ' seconds ago, the call returns True without downloading; bForce skips this
                    ' check.
                    If Not bForce Then
                        ' If we just started up, just reload what we already have.
                        If Now.Subtract(oOptionable.LastUpdated).TotalSeconds < goGlobals.OptionChainUpdateInterval Then
                            goOptionsDataTracing.TraceVerbose("{0}: Option chain not updated, already updated at {1}.", sSymbol, oOptionable.LastUpdated)
                            Return True
                        End If
                    End If

                    ' Only a same-day entry passes its newest quote time to the download; on a new
                    ' day dLastQuoteTime stays at its default.
                    dLastQuoteTime = oOptionable.MostRecentQuoteTime
                Else
                    bSymbolUpdate = True
                End If
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        oWeb = goOmniDataDownload

        tmHistory = Stopwatch.StartNew()
        ' Results go into a new object rather than the cached one, so the network work below runs
        ' without holding the cache lock.
        oOptionable = New COptionable(sSymbol, sCountry, sExchange)

        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.OptionableSymbol2, enuSymbolType.OptionableSymbol))

        If bChain Then
            tmHistory.Restart()

            ' After this call, dLastQuoteTime, the call and put IV parameters, the underlying
            ' price and the interest rate hold what the download left in them; they are copied
            ' onto the new object below.
            oOptions = oWeb.DownloadOptionChain(sSymbol, sCountry, sExchange, tSymbol.nType, Now.Date, dLastQuoteTime, tParamsCalls, tParamsPuts, fUnderlyingPrice, fInterestRate)

            If oOptions Is Nothing Then
                goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionChain returned nothing.", sSymbol)
                Return False
            End If

            tmHistory.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionChain from the server took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)

            ' An empty chain ends the call with True before the modeled-data step, so no history
            ' is downloaded and the cache is left as it was.
            If oOptions.Count = 0 Then
                Return True
            End If

            tmHistory.Restart()

            ' Each contract's type is recomputed from its expiration date before validation, so
            ' IsValidOption sees the derived type; contracts it rejects are dropped.
            For Each oOption In oOptions
                oOption.Contract.Type = DetermineOptionType(oOption.Contract.ExpirationDate)
                If oOptionable.IsValidOption(oOption.Contract) Then
                    oOptionable.AddContract(oOption)
                End If
            Next

            tmHistory.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: Updating Optionable took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)

            If goOptionsDataTracing.TraceVerboseEnabled() Then
                goOptionsDataTracing.TraceVerbose("{0}: Option chain updated, {1} calls, {2} puts.", sSymbol, oOptionable.Chain(True).Count, oOptionable.Chain(False).Count)
            End If

            oOptionable.MostRecentQuoteTime = dLastQuoteTime
            oOptionable.CallParams = tParamsCalls
            oOptionable.PutParams = tParamsPuts
            oOptionable.UnderlyingPrice = fUnderlyingPrice
            oOptionable.InterestRate = fInterestRate
        End If

        If bModeledData Then
            tmHistory.Restart()

            ' A failed history download clears bModeledData, which turns off both the history copy
            ' and the chain save in the cache merge below.
            If DownloadOptionableHistory(oWeb, tSymbol) = False Then
                tmHistory.Stop()
                goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionableHistory failed.", sSymbol)
                bModeledData = False
            Else
                tmHistory.Stop()
                goOptionsDataTracing.TraceVerbose("{0}:DownloadOptionableHistory took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)

                tmHistory.Restart()
                LoadOptionableHistory(oOptionable)
                tmHistory.Stop()
                goOptionsDataTracing.TraceVerbose("{0}:LoadOptionableHistory took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)
            End If
        End If

        tmHistory.Restart()

        ' From a thread other than the owner, the merge is marshalled with Invoke, which blocks
        ' until the constructing thread runs it; on the owner thread it runs directly.
        ' bModeledData fills both the save-chain and history arguments, so the chain is written to
        ' disk only when modeled data was requested and downloaded.
        If moThreadSynch.InvokeRequired Then
            moThreadSynch.Invoke(moUpdateOptionableInCache, tSymbol, oOptionable, bChain, bModeledData, bModeledData, bSymbolUpdate)
            tmHistory.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: Updating Option Chain Data in cache INVOKE took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)
        Else
            UpdateOptionableInCache(tSymbol, oOptionable, bChain, bModeledData, bModeledData, bSymbolUpdate)
            tmHistory.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: Updating Option Chain Data in cache DIRECT took {1} ms.", sSymbol, tmHistory.ElapsedMilliseconds)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Merges a freshly built optionable into the cache and, when asked, persists it. A cached
    ''' entry is updated in place, so existing holders of that object see the new data; an uncached
    ''' symbol gets the new object itself.
    ''' </summary>
    Private Sub UpdateOptionableInCache(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bSaveChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)
        Dim oCache As COptionable
        Dim oContract As IOptionContract
        Dim tmHistory As Stopwatch
        Dim oOptDB As CClientDatabase

        moOptionDataLock.EnterWriteLock()
        Try
            If maoOptionData.TryGetValue(oOptionable.Symbol, oCache) Then
                If bChain Then
                    ' Set when the cached chain is from another day: the old contracts are cleared
                    ' first instead of being merged with the new ones.
                    If bForceUpdate Then
                        oCache.ClearChain()
                    End If

                    tmHistory = Stopwatch.StartNew()

                    ' Calls (Chain(True)) and then puts (Chain(False)) are merged contract by
                    ' contract through UpdateContract.
                    For Each oContract In oOptionable.Chain(True)
                        oCache.UpdateContract(oContract)
                    Next

                    For Each oContract In oOptionable.Chain(False)
                        oCache.UpdateContract(oContract)
                    Next

                    ' The quote time only moves forward: a cached 15:30 is kept over a downloaded
                    ' 15:10. The IV parameters, price and rate below are always overwritten.
                    If oOptionable.MostRecentQuoteTime > oCache.MostRecentQuoteTime Then
                        oCache.MostRecentQuoteTime = oOptionable.MostRecentQuoteTime
                    End If

                    oCache.CallParams = oOptionable.CallParams
                    oCache.PutParams = oOptionable.PutParams
                    oCache.UnderlyingPrice = oOptionable.UnderlyingPrice
                    oCache.InterestRate = oOptionable.InterestRate
                End If

                If bHistory Then
                    oOptionable.CopyHistoryTo(oCache)
                End If
            Else
                maoOptionData.Add(oOptionable.Symbol, oOptionable)
                oCache = oOptionable
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        ' These steps run after the lock is released; the LastUpdated set here is what the
        ' throttle in UpdateOptionableInternal compares against on the next call.
        If bChain Then
            oCache.LastUpdated = Now
            ' After a chain refresh, SupportsOptions follows the chain alone, replacing any
            ' database- or history-based value set by LoadOptionable.
            oCache.SupportsOptions = oCache.HasChain

            If goOptionsDataTracing.TraceVerboseEnabled() Then
                goOptionsDataTracing.TraceVerbose("{0}: Option chain CACHE updated, {1} calls, {2} puts.", oCache.Symbol, oCache.Chain(True).Count, oCache.Chain(False).Count)
            End If

            If bSaveChain Then
                ' The database choice mirrors LoadOptionable, except that the V2 lookup uses the
                ' symbol's own country instead of US.
                If goSecurity.AuthorizedOptionsModule2 Then
                    oOptDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.OptionableSymbol2)
                    If Not IsValidOptionableV2DB(oOptDB) Then
                        oOptDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.OptionSymbol)
                    End If
                Else
                    oOptDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.OptionSymbol)
                End If

                ' The optionable flag is written only to a database with the UnderlyingSymbols
                ' table, while the chain file is saved either way.
                If IsValidOptionableV2DB(oOptDB) Then
                    UpdateOptionableFlag(oOptDB, tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, oCache.SupportsOptions)
                End If

                SaveOptionableChain(oCache, tSymbol)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cached entry's LastUpdated, or Date.MinValue (what Nothing means for a Date)
    ''' when the symbol is not cached.
    ''' </summary>
    Public Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As Date Implements CallaRo.IOptionsDataManager.OptionableLastUpdated
        Dim oOptionData As COptionable

        moOptionDataLock.EnterWriteLock()
        Try
            If maoOptionData.TryGetValue(sSymbol, oOptionData) Then
                Return oOptionData.LastUpdated
            End If

            Return Nothing
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try
    End Function

    ''' <summary>
    ''' Starts or joins a background update and returns a result the caller can wait on or get a
    ''' callback from; returns Nothing without entitlement.
    ''' </summary>
    Public Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As CallaRo.IOptionsDataManager.UpdateOptionableAsyncCallback) As CallaRo.CUpdateOptionableAsyncResult Implements CallaRo.IOptionsDataManager.BeginUpdateOptionable
        Dim oResult As CUpdateOptionableAsyncResult, oQI As OptionableRequestInfo, sKey As String, bOnGoing As Boolean

        If IsEntitledForOptions() = False Then
            Return Nothing
        End If

        SyncLock moQueuedRequests
            ' Requests are coalesced on symbol, country, exchange and type. A second call for the
            ' same key while one is pending only adds its result; its own bChain and bModeledData
            ' are ignored, and the first request's flags apply.
            sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)

            If Not moQueuedRequests.TryGetValue(sKey, oQI) Then
                oQI = New OptionableRequestInfo
                moQueuedRequests.Add(sKey, oQI)
            Else
                bOnGoing = True
            End If

            oResult = New CUpdateOptionableAsyncResult(sSymbol, sCountry, sExchange, nSymbolType, oState, oCallback)

            SyncLock oQI
                oQI.AsyncResults.Add(oResult)
            End SyncLock

            ' Only the first request for a key queues a worker, always with force set to True, so
            ' background updates bypass the update-interval throttle.
            If Not bOnGoing Then
                Dim olParams() As Object

                ' Element order must match the unpacking in UpdateOptionableThread.
                olParams = New Object() {oQI, sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, True}

                ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionableThread, olParams)
            End If
        End SyncLock

        Return oResult
    End Function

    ''' <summary>
    ''' Blocks until the update completes. It does not throw, so a failure must be read from the
    ''' result's Exception property, which the worker sets before signalling.
    ''' </summary>
    Public Sub EndUpdateOptionable(ByVal oResult As System.IAsyncResult) Implements CallaRo.IOptionsDataManager.EndUpdateOptionable
        If oResult.IsCompleted Then
            ' Not waiting - we're done.
            Exit Sub
        End If

        ' Wait for completion.
        oResult.AsyncWaitHandle.WaitOne()
    End Sub

    Private Sub UpdateOptionableThread(ByVal oState As Object)
        Dim olParams() As Object, oQI As OptionableRequestInfo, sSymbol As String, sKey As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, bChain As Boolean, bHistory As Boolean, bForce As Boolean

        olParams = CType(oState, Object())

        oQI = CType(olParams(0), OptionableRequestInfo)
        sSymbol = CType(olParams(1), String)
        sCountry = CType(olParams(2), String)
        sExchange = CType(olParams(3), String)
        nSymbolType = CType(olParams(4), enuSymbolType)
        bChain = CType(olParams(5), Boolean)
        bHistory = CType(olParams(6), Boolean)
        bForce = CType(olParams(7), Boolean)

        Dim bAcquired As Boolean
        Try
            Try
                ' Background workers run one at a time; a worker that waits 30 seconds for its
                ' turn gives up, and the timeout is reported like any other failure.
                If moThreadSemaphore.WaitOne(30000, True) = False Then
                    Throw New ApplicationException(sSymbol & ": failed to update the optionable data: Timeout.")
                End If
                ' bAcquired ensures Finally releases only a permit this worker actually took, so a
                ' timeout never releases the semaphore an extra time.
                bAcquired = True

                If UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bHistory, bForce) = False Then
                    Throw New ApplicationException(sSymbol & ": failed to update the optionable data. Unknown error.")
                End If
            Catch ex As Exception
                ' The same exception is attached to every result waiting on this update.
                goOptionsDataTracing.TraceError(sSymbol & ": Update option data error - " & ex.Message)
                SyncLock oQI
                    For Each oAR In oQI.AsyncResults
                        oAR.Exception = ex
                    Next
                End SyncLock
            Finally
                If bAcquired Then moThreadSemaphore.Release()
            End Try

            ' The key is removed before results are signalled. BeginUpdateOptionable reaches this
            ' request info only through the dictionary and under the same lock, so once the key is
            ' removed no new result can join, and a later request starts a fresh update.
            SyncLock moQueuedRequests
                sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
                If moQueuedRequests.ContainsKey(sKey) Then
                    moQueuedRequests.Remove(sKey)
                End If
            End SyncLock

            ' Each waiter is released and then its callback runs, on this pool thread and while
            ' oQI is still locked.
            SyncLock oQI
                For Each oAR In oQI.AsyncResults
                    oAR.SignalCompletion()
                    oAR.InvokeCallback()
                Next
            End SyncLock
        Catch ex As Exception
            ' Anything thrown while removing the key or by a callback ends up here and is only
            ' logged, so the exception does not escape the pool thread.
            goOptionsDataTracing.TraceError(sSymbol & ": Update option data thread exception - " & ex.Message)
            modOTError.LogException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the cached optionable's data under the cache lock; an uncached symbol is ignored.
    ''' </summary>
    Public Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean) Implements CallaRo.IOptionsDataManager.Sort
        Dim oOptionData As COptionable

        moOptionDataLock.EnterWriteLock()
        Try
            If maoOptionData.TryGetValue(sSymbol, oOptionData) Then
                oOptionData.Sort(fStock, oComparer, bForceSort)
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Set after the first completed batch download in this session; later calls to
    ''' UpdateOptionsData skip the download unless forced.
    ''' </summary>
    Private mbDownloaded As Boolean
    ''' <summary>
    ''' Re-entry guard for UpdateOptionsData, cleared in its Finally block.
    ''' </summary>
    Private mbDownloading As Boolean

#End Region


#Region " IOptionsDataManager members "
    ''' <summary>
    ''' Batch-downloads the modeled options data files once per session, then reloads history into
    ''' every cached optionable. Returns False when re-entered, when unauthorized, when already done
    ''' without bForce, or when the data type is not installed; otherwise returns the batch
    ''' download's result.
    ''' </summary>
    Public Function UpdateOptionsData(ByVal hWndParent As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean Implements CallaRo.IOptionsDataManager.UpdateOptionsData
        Dim nTypes() As enuSymbolType
        Dim bFileExists() As Boolean
        Dim bStaleFiles() As Boolean
        Dim bSuccess As Boolean

        If mbDownloading = True Then
            ' Calling UpdateOptionsData we reopen the database,
            '  which refers to this same method, hence ending 
            '  up in an infinite reopen/sync loop. Ugh!
            Return False
        End If

        mbDownloading = True

        Try
            If goSecurity.AuthorizedOptionsModule = False And goSecurity.AuthorizedOptionsModule2 = False Then
                Return False
            End If

            If mbDownloaded Then
                If bForce = False Then
                    Return False
                End If
            End If

            ' One-element arrays: only one data type is downloaded, chosen by the authorized
            ' module.
            ReDim nTypes(0)
            ReDim bFileExists(0)
            ReDim bStaleFiles(0)

            If goSecurity.AuthorizedOptionsModule2 Then
                nTypes(0) = enuSymbolType.OptionableSymbol2
            Else
                nTypes(0) = enuSymbolType.OptionableSymbol
            End If

            ' Exit Function returns the default False; Finally still clears the flags.
            If goGlobals.goLSNSData.IsInstalled(nTypes(0), False) = False Then
                Exit Function
            End If

            modMain.goProcess.ProcessIsCancelable = True
            modMain.goProcess.ProcessMajor = TL("Downloading options modeled data...")

            goSignalWatch.GetWebINIFile(True)

            bSuccess = goGlobals.goOmniDataBatchDownload.DownloadBatch(hWndParent, Not bShowProgress, nTypes, 1, True, String.Empty, True, True, True, bFileExists, bStaleFiles)

            modMain.goProcess.ProcessMajor = TL("Reloading cached data...")

            ReloadHistory()

            modMain.goProcess.ProcessMajor = TL("Options modeled data update done.")

            ' The data is marked as downloaded even when the batch reports failure, so only a call
            ' with bForce retries it.
            mbDownloaded = True

            Return bSuccess
        Finally
            modMain.goProcess.ProcessIsCancelable = False
            mbDownloading = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the options into the optionable.
    ''' </summary>
    ''' <param name="oOptionable">The o optionable.</param>
    ''' <param name="tSymbol">The symbol.</param>
    ''' <returns></returns>
    Private Function LoadOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        Dim sName As String

        ' Reads the saved chain file into the optionable. Returns False, leaving the optionable
        ' untouched, when not entitled, when there is no updates database, or when the symbol's
        ' history folder does not exist.
        If IsEntitledForOptions() = False Then
            Return False
        End If

        If goDBUpdates Is Nothing Then
            Return False
        End If

        sName = goDBUpdates.GetHistoryPath(tSymbol)

        If Not System.IO.Directory.Exists(sName) Then
            Return False
        End If

        sName = goDBUpdates.GetInfoFileName(tSymbol)
        oOptionable.Load(sName)

        Return True
    End Function

    Private Function SaveOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        Dim sPath As String
        Dim sName As String

        ' Writes the optionable's chain to its info file, creating the history folder first if
        ' needed.
        If IsEntitledForOptions() = False Then
            Return False
        End If

        If goDBUpdates Is Nothing Then
            Return False
        End If

        sPath = goDBUpdates.GetHistoryPath(tSymbol)

        If Not System.IO.Directory.Exists(sPath) Then
            System.IO.Directory.CreateDirectory(sPath)
        End If

        sName = goDBUpdates.GetInfoFileName(tSymbol)

        oOptionable.Save(sName)

        Return True
    End Function

    ''' <summary>
    ''' Shared, so it never takes the cache lock and can be called by ReloadHistory while that lock
    ''' is held.
    ''' </summary>
    Friend Shared Function LoadOptionableHistory(ByVal oOptionable As COptionable) As Boolean
        Dim nBars As Integer, oBars() As TypeBar, i32Bars As DateAsInteger, tSymbol As TypeSymbol, tOpt As TypeOptionableHistoryRecord, i32 As Integer

        ' History is always read as the V2 symbol type, whichever module is authorized.
        tSymbol = New TypeSymbol(oOptionable.Symbol, oOptionable.Country, oOptionable.Exchange, enuSymbolType.OptionableSymbol2)

        ' Date.MaxValue and Integer.MaxValue request all bars up to the latest one; returns False,
        ' leaving the optionable as it was, when no history could be loaded.
        If LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, oBars, nBars) = False Then
            Return False
        End If

        oOptionable.BeginAddHistory()

        ' Each bar's interest rate and call and put IV fields are copied one to one into a history
        ' record and added between BeginAddHistory and EndAddHistory.
        For i32 = 0 To nBars - 1
            tOpt.Date = oBars(i32).dDate
            tOpt.fInterestRate = oBars(i32).tQuote.fIR
            tOpt.tParamsCalls.IVA = oBars(i32).tQuote.tIVCalls.fIVA
            tOpt.tParamsCalls.IVB = oBars(i32).tQuote.tIVCalls.fIVB
            tOpt.tParamsCalls.IVC = oBars(i32).tQuote.tIVCalls.fIVC
            tOpt.tParamsCalls.IVD = oBars(i32).tQuote.tIVCalls.fIVD
            tOpt.tParamsCalls.IVE = oBars(i32).tQuote.tIVCalls.fIVE
            tOpt.tParamsCalls.IVAvg = oBars(i32).tQuote.tIVCalls.fIVAvg
            tOpt.tParamsCalls.VolSum = oBars(i32).tQuote.tIVCalls.fVolSum
            tOpt.tParamsCalls.OISum = oBars(i32).tQuote.tIVCalls.fOISum
            tOpt.tParamsPuts.IVA = oBars(i32).tQuote.tIVPuts.fIVA
            tOpt.tParamsPuts.IVB = oBars(i32).tQuote.tIVPuts.fIVB
            tOpt.tParamsPuts.IVC = oBars(i32).tQuote.tIVPuts.fIVC
            tOpt.tParamsPuts.IVD = oBars(i32).tQuote.tIVPuts.fIVD
            tOpt.tParamsPuts.IVE = oBars(i32).tQuote.tIVPuts.fIVE
            tOpt.tParamsPuts.IVAvg = oBars(i32).tQuote.tIVPuts.fIVAvg
            tOpt.tParamsPuts.VolSum = oBars(i32).tQuote.tIVPuts.fVolSum
            tOpt.tParamsPuts.OISum = oBars(i32).tQuote.tIVPuts.fOISum

            oOptionable.AddHistoryRecord(tOpt)
        Next i32

        oOptionable.EndAddHistory()

        Return True
    End Function

    Private Function DownloadOptionableHistory(ByVal oConnection As IOmniDataDownload, ByVal tSymbol As TypeSymbol) As Boolean
        Dim dtLatest As Date, aoHistory() As TypeOptionableHistoryRecord, nHistories As Integer, i32 As Integer, ao() As TypeBar, bCached As Boolean

        ' With no history in either database the whole range is requested from 1/1/1900, and that
        ' date later also selects a fresh save over an incremental update.
        If goDBCD.HistoryExists(tSymbol) = False AndAlso goDBUpdates.HistoryExists(tSymbol) = False Then
            ' No history exists - get it all.
            dtLatest = #1/1/1900#
        Else
            ' Otherwise the download starts at the last stored bar date; if that date cannot be
            ' read, the call aborts without downloading.
            If DetermineSymbolEndDate(tSymbol, dtLatest, bCached) = False Then
                Return False
            End If
        End If

        If oConnection.DownloadOptionableHistory(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, dtLatest, Now, nHistories, aoHistory) = False Then
            Return False
        End If

        ' ReDim to nHistories - 1 gives an array of exactly nHistories bars; zero records gives an
        ' empty array.
        ReDim ao(nHistories - 1)

        ' This mapping is the reverse of the one in LoadOptionableHistory, so downloaded records
        ' round-trip through the bar format.
        For i32 = 0 To nHistories - 1
            ao(i32).dDate = aoHistory(i32).Date
            ao(i32).tQuote.fIR = aoHistory(i32).fInterestRate
            ao(i32).tQuote.tIVCalls.fIVA = aoHistory(i32).tParamsCalls.IVA
            ao(i32).tQuote.tIVCalls.fIVB = aoHistory(i32).tParamsCalls.IVB
            ao(i32).tQuote.tIVCalls.fIVC = aoHistory(i32).tParamsCalls.IVC
            ao(i32).tQuote.tIVCalls.fIVD = aoHistory(i32).tParamsCalls.IVD
            ao(i32).tQuote.tIVCalls.fIVE = aoHistory(i32).tParamsCalls.IVE
            ao(i32).tQuote.tIVCalls.fIVAvg = aoHistory(i32).tParamsCalls.IVAvg
            ao(i32).tQuote.tIVCalls.fVolSum = aoHistory(i32).tParamsCalls.VolSum
            ao(i32).tQuote.tIVCalls.fOISum = aoHistory(i32).tParamsCalls.OISum
            ao(i32).tQuote.tIVPuts.fIVA = aoHistory(i32).tParamsPuts.IVA
            ao(i32).tQuote.tIVPuts.fIVB = aoHistory(i32).tParamsPuts.IVB
            ao(i32).tQuote.tIVPuts.fIVC = aoHistory(i32).tParamsPuts.IVC
            ao(i32).tQuote.tIVPuts.fIVD = aoHistory(i32).tParamsPuts.IVD
            ao(i32).tQuote.tIVPuts.fIVE = aoHistory(i32).tParamsPuts.IVE
            ao(i32).tQuote.tIVPuts.fIVAvg = aoHistory(i32).tParamsPuts.IVAvg
            ao(i32).tQuote.tIVPuts.fVolSum = aoHistory(i32).tParamsPuts.VolSum
            ao(i32).tQuote.tIVPuts.fOISum = aoHistory(i32).tParamsPuts.OISum
        Next

        If dtLatest = #1/1/1900# Then
            SaveNewHistory(tSymbol, ao, nHistories, False)
        Else
            goDBUpdates.UpdateHistory(tSymbol, ao, nHistories, False)
        End If

        ' The same bars are also applied to the cached quotes and corrections.
        UpdateCachedQuotes(tSymbol, ao, nHistories)
        UpdateCachedCorrections(tSymbol, False, ao, nHistories)

        ' Remove the file request so we don't download it again
        goDBCD.DeleteFileRequest(tSymbol)

        Return True
    End Function

    ''' <summary>
    ''' Reload data from file for all optionables in the cache.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReloadHistory()
        Dim oOptionables As ICollection(Of COptionable)

        ' The write lock stays held while every cached optionable reloads from disk, so all cache
        ' users wait for the whole reload; LoadOptionableHistory is Shared and does not re-enter
        ' the lock.
        moOptionDataLock.EnterWriteLock()
        Try
            oOptionables = maoOptionData.Values
            For Each oOptionable In oOptionables
                LoadOptionableHistory(oOptionable)
            Next
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the newest stored bar date for the symbol, checking the in-memory cache, then the
    ''' updates database, then the base database. Returns False only when reading the history
    ''' throws.
    ''' </summary>
    Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As Date, ByRef bSymbolCached As Boolean) As Boolean
        Dim atHistory() As TypeBar, nBarCt As Integer

        bSymbolCached = False

        ' Each source is asked for one bar, and the last element of what comes back is taken as
        ' the end date.
        If LoadCachedHistory(tSymbol, Date.MaxValue, 1, atHistory, nBarCt) Then
            dEndDate = atHistory(nBarCt - 1).dDate
            bSymbolCached = True
        Else
            Try
                If goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, 1, atHistory, nBarCt) Then
                    ' Only the updates-database result is sorted before its last element is read.
                    Array.Sort(atHistory)
                    dEndDate = atHistory(nBarCt - 1).dDate
                ElseIf goDBCD.LoadHistory(tSymbol, Date.MaxValue, 1, atHistory, nBarCt) Then
                    dEndDate = atHistory(nBarCt - 1).dDate
                Else
                    ' When no history exists anywhere, the end date is left at the default Date
                    ' value and the method still returns True.
                    dEndDate = CDate(Nothing)
                End If
            Catch ex As Exception
                ' A read failure is passed to the database's decoding-exception handler together
                ' with the history file name, and the caller aborts its download.
                Dim sFile As String
                sFile = goDBUpdates.GetHistoryFileName(tSymbol)
                goDBCD.HandleDecodingException("CBatchDownload.DownloadSymbol", ex, tSymbol.sCountry, tSymbol.nType, sFile, enuFileType.enuHistory)
                Return False
            End Try
        End If

        Return True
    End Function

    Private Function IsOptionableSymbol(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As Boolean
        Dim sSQL As String, oResult As Object
        ' True only when a V2 database has a row whose Symbol matches and whose Optionable column
        ' is True; country, exchange and type are not part of the query.
        If IsValidOptionableV2DB(oDB) = False Then
            Return False
        End If

        ' The symbol passes through SQLFixup before it is placed in the query text.
        sSQL = String.Format("SELECT [Symbol] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}' AND [Optionable] = True", modDBUtils.SQLFixup(sSymbol))
        oResult = oDB.ExecuteScalar(sSQL)

        If oResult Is Nothing OrElse IsDBNull(oResult) Then
            Return False
        End If

        Return True
    End Function

    Private Sub UpdateOptionableFlag(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bOptionable As Boolean)
        Dim sSQL As String = String.Empty, oResult As Object

        ' Keeps the Optionable column in step with bOptionable. An existing row is updated only
        ' when its value differs, and a new row is inserted only when the symbol is optionable; an
        ' unknown symbol with bOptionable False writes nothing.
        If IsValidOptionableV2DB(oDB) Then
            ' Does this record exist in the database
            sSQL = String.Format("SELECT [Optionable] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}'", modDBUtils.SQLFixup(sSymbol))
            oResult = oDB.ExecuteScalar(sSQL)
            sSQL = String.Empty

            If oResult IsNot Nothing AndAlso IsDBNull(oResult) = False Then
                If bOptionable <> CBool(oResult) Then
                    sSQL = String.Format("UPDATE [UnderlyingSymbols] SET [Optionable] = {0} WHERE [Symbol] = '{1}'", IIf(bOptionable, "True", "False"), modDBUtils.SQLFixup(sSymbol))
                End If
            Else
                If bOptionable Then
                    sSQL = String.Format("INSERT INTO [UnderlyingSymbols] ([Symbol],[Country],[Exchange],[Type],[Optionable]) VALUES('{0}','{1}','{2}',{3},True)", modDBUtils.SQLFixup(sSymbol), modDBUtils.SQLFixup(sCountry), modDBUtils.SQLFixup(sExchange), CInt(nSymbolType))
                End If
            End If

            ' sSQL stays empty when no change is needed, and nothing is executed then.
            If sSQL <> String.Empty Then oDB.ExecuteNonQuery(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Builds the request key by joining symbol, country, exchange and type with semicolons;
    ''' BeginUpdateOptionable and UpdateOptionableThread both rely on it to find the same entry.
    ''' </summary>
    Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & nSymbolType
    End Function

    ''' <summary>
    ''' A database counts as V2 only if it is present, at least version 2010.5, and holds the
    ''' UnderlyingSymbols table; all three are checked before any query on that table.
    ''' </summary>
    Private Function IsValidOptionableV2DB(ByVal oDB As CClientDatabase) As Boolean
        If oDB Is Nothing OrElse oDB.DatabaseVersion < moDbVersionUnderlying OrElse oDB.TableExists("UnderlyingSymbols") = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' waits until the entitlement has been verified before it returns its value
    ''' if the check-entitlement procedure completes its job verifying the entitlement 
    ''' the Read lock is acquired by the thread
    ''' </summary>
    ''' <returns></returns>
    Private Function IsEntitledForOptions() As Boolean
        ' if goCheckEntitlementsLock is in Write mode
        ' then there is a thread running the method CheckEntitlements that is still updating the values
        ' we have to wait for it to finish
        goCheckEntitlementsLock.EnterWriteLock()
        ' The write lock is held only for this read, so the call mainly waits out a running
        ' entitlement check. LoadOptionable, GetOptionable, UpdateOptionableInternal,
        ' BeginUpdateOptionable and the chain file methods all call it first.
        Try
            ' because goCheckEntitlementsLock is not recursive the thread can not flag EntitlementsChecked = true
            ' unless is out of the Writing mode.
            Return goGlobals.EntitledForOptions
        Finally
            goCheckEntitlementsLock.ExitWriteLock()
        End Try
    End Function

#End Region
End Class
