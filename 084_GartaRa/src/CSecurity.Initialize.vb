' Runs a feature-authorization pass for this class. It first registers a long list of feature ids
' through InitializeSystem. Then it asks the application about each feature in turn: it fills a
' shared 128-byte buffer from Rnd, wraps the buffer in a new CSecurityDescriptor, raises that
' feature's Authorize event with both, and copies the descriptor's Authorized value into a
' class-level Boolean. Four NSP features go through their own InitializeNSP methods instead, which
' are called between the FulcrumBlock and HotStrategyFinder checks. The registrations, the reset
' mabSystemAuthorized array and every flag are shared class state, and mbInitialized is written
' only after all other steps have run.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.Reflection
Imports PelviLix.Generic
Imports PelviLix
Imports CallaRo
Partial Public Class CSecurity

    ''' <summary>
    ''' Registers each licensable feature, then raises one Authorize event per feature and stores
    ''' the handler's answer in that feature's flag. Each event gets 128 freshly filled bytes and
    ''' its own CSecurityDescriptor. Calling this again repeats the whole sequence and overwrites
    ''' every flag.
    ''' </summary>
    Friend Sub Initialize()
        ' abTemp is the one buffer used for every check. It is sized once below, and the same
        ' array object is then refilled between events rather than reallocated, so every handler
        ' receives the same reference.
        Dim abTemp() As Byte
        ' objDescExt holds only the descriptor for the check in progress. Each New replaces it, so
        ' the previous descriptor is no longer referenced here once its Authorized value has been
        ' copied into a flag.
        Dim objDescExt As PelviLix.CSecurityDescriptor
        ' iLoop indexes every fill loop in the method. Each loop restarts it at 0, so nothing
        ' depends on the value it has between checks.
        Dim iLoop As Integer

        ' 127 is the upper bound, so the buffer holds 128 bytes. The fill loops run to
        ' abTemp.Length - 1 and follow any change in size.
        ReDim abTemp(127)
        ' ReDim without Preserve discards any earlier contents, so each call to Initialize starts
        ' over with a single element. Element 0 is set True before any feature is registered.
        ReDim mabSystemAuthorized(0)
        ' InitializeSystem is called only after this reset. Whatever the registrations below add
        ' to mabSystemAuthorized therefore always starts from this one-element array, even when
        ' Initialize runs a second time.
        mabSystemAuthorized(0) = True

        ' Every feature is registered here before any Authorize event is raised below. The
        ' trailing comments give the enum values, and going by them the list is not contiguous, so
        ' a new feature has to be added with its own call.
        InitializeSystem(PelviLix.EAuthorizedFeatures.MarketModule) ' #200
        ' The sixteen features from MarketModule through PairsModule are only registered. No
        ' Authorize event for any of them is raised later in this method, so none of them gets a
        ' flag written here.
        InitializeSystem(PelviLix.EAuthorizedFeatures.DayModule) ' #201
        InitializeSystem(PelviLix.EAuthorizedFeatures.IntradayModule) ' #202
        InitializeSystem(PelviLix.EAuthorizedFeatures.StocksModule) ' #203
        InitializeSystem(PelviLix.EAuthorizedFeatures.DraggingModule) ' #204
        InitializeSystem(PelviLix.EAuthorizedFeatures.PatternsModule) ' #205
        InitializeSystem(PelviLix.EAuthorizedFeatures.TimeBoxes2Module) ' #206
        InitializeSystem(PelviLix.EAuthorizedFeatures.FuturesModule) ' #207
        InitializeSystem(PelviLix.EAuthorizedFeatures.MultiSymbolModule) ' #208
        InitializeSystem(PelviLix.EAuthorizedFeatures.StateBuilderModule) ' #209
        InitializeSystem(PelviLix.EAuthorizedFeatures.ChannelBuilderModule) ' #210
        InitializeSystem(PelviLix.EAuthorizedFeatures.ExpectationModule) ' #211
        InitializeSystem(PelviLix.EAuthorizedFeatures.Sessions) ' #212
        InitializeSystem(PelviLix.EAuthorizedFeatures.EMSXClientModule) ' #213
        InitializeSystem(PelviLix.EAuthorizedFeatures.IndiServerModule) ' #214
        InitializeSystem(PelviLix.EAuthorizedFeatures.PairsModule) ' #215
        ' From here the trailing comments switch from "#" to "=", and 216 is absent between
        ' PairsModule (215) and NSP31 (217). NSP31, NSP33, NSP35 and NSP41 are handled later by
        ' their own InitializeNSP methods, while NSP32 and NSP34 are only registered.
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP31) ' =217
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP32) ' =218
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP33) ' =219
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP34) ' =220
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP35) ' =221
        InitializeSystem(PelviLix.EAuthorizedFeatures.NSP41) ' =222
        ' StrategyWizard (223) is only registered. The events below ask about StrategyWizard3,
        ' StrategyWizard4 and StrategyWizard5, but not about this one.
        InitializeSystem(PelviLix.EAuthorizedFeatures.StrategyWizard) ' =223
        InitializeSystem(PelviLix.EAuthorizedFeatures.HotStrategyFinder) ' =224
        InitializeSystem(PelviLix.EAuthorizedFeatures.ITS) ' =225
        InitializeSystem(PelviLix.EAuthorizedFeatures.ATM3) ' =226
        InitializeSystem(PelviLix.EAuthorizedFeatures.Seasonality) ' =227
        InitializeSystem(PelviLix.EAuthorizedFeatures.MoneyZone) ' =228
        InitializeSystem(PelviLix.EAuthorizedFeatures.MoneyZone2) ' =229
        InitializeSystem(PelviLix.EAuthorizedFeatures.OmniFunds) ' =230
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeEqualizer) ' =231
        InitializeSystem(PelviLix.EAuthorizedFeatures.OptionsModule) ' =232
        InitializeSystem(PelviLix.EAuthorizedFeatures.OptionsModule2) ' =233
        InitializeSystem(PelviLix.EAuthorizedFeatures.OptionsModule3) ' =234
        InitializeSystem(PelviLix.EAuthorizedFeatures.OptionsModule4) ' =235
        InitializeSystem(PelviLix.EAuthorizedFeatures.OptionsModule5) ' =236
        InitializeSystem(PelviLix.EAuthorizedFeatures.DalrizaInternal) ' =237
        InitializeSystem(PelviLix.EAuthorizedFeatures.PairTrader) ' =238
        InitializeSystem(PelviLix.EAuthorizedFeatures.DynamicTarget) ' =239
        InitializeSystem(PelviLix.EAuthorizedFeatures.ProfitView) ' =240
        InitializeSystem(PelviLix.EAuthorizedFeatures.RTM7) ' =241
        InitializeSystem(PelviLix.EAuthorizedFeatures.RTX3) ' =242
        InitializeSystem(PelviLix.EAuthorizedFeatures.Seasonality2) ' =243
        InitializeSystem(PelviLix.EAuthorizedFeatures.StrategyWizard3) ' =244
        InitializeSystem(PelviLix.EAuthorizedFeatures.StrategyWizard4) ' =245
        InitializeSystem(PelviLix.EAuthorizedFeatures.StrategyWizard5) ' =246
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeThrottle) ' =247
        InitializeSystem(PelviLix.EAuthorizedFeatures.MVX15) ' =248
        InitializeSystem(PelviLix.EAuthorizedFeatures.XLS19) ' =249
        InitializeSystem(PelviLix.EAuthorizedFeatures.ConnorsRSI) ' =250
        InitializeSystem(PelviLix.EAuthorizedFeatures.MarketVision) ' =251
        InitializeSystem(PelviLix.EAuthorizedFeatures.AllIndicators) ' =252
        ' These six are passed as literal values rather than enum members. Going by the trailing
        ' comments, they fill the range between AllIndicators (252) and ActiveDays (259).
        InitializeSystem(253)
        ' Passing a bare Integer compiles because Option Strict Off allows implicit narrowing
        ' conversions. Under Option Strict On, a conversion such as Integer to an enum type would
        ' need an explicit conversion.
        InitializeSystem(254)
        InitializeSystem(255)
        InitializeSystem(256)
        InitializeSystem(257)
        ' None of the values from 253 to 258 has an Authorize event later in this method, so
        ' registration is the only thing this method does for them.
        InitializeSystem(258)
        ' ActiveDays is only registered. Recurring, the next line, is the last feature asked by
        ' event, at the very end of the method.
        InitializeSystem(PelviLix.EAuthorizedFeatures.ActiveDays) ' =259
        InitializeSystem(PelviLix.EAuthorizedFeatures.Recurring) ' =260
        ' Going by the trailing comments, 261 to 265 and 267 are not registered, so the values
        ' jump from Recurring (260) to TradeProcessorClient (266) and then to StrategyBuilder
        ' (268).
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeProcessorClient) ' =266
        InitializeSystem(PelviLix.EAuthorizedFeatures.StrategyBuilder) ' =268
        InitializeSystem(PelviLix.EAuthorizedFeatures.PatternRecognition) ' =269
        InitializeSystem(PelviLix.EAuthorizedFeatures.CPRM3) ' =270
        InitializeSystem(PelviLix.EAuthorizedFeatures.CPRM4) ' =271
        InitializeSystem(PelviLix.EAuthorizedFeatures.CPRM5) ' =272
        InitializeSystem(PelviLix.EAuthorizedFeatures.AdvancedCycleTrader) ' =273
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM2Stocks) ' =274
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM2Futures) ' =275
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM2Funds) ' =276
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM3Stocks) ' =277
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM3Futures) ' =278
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM3Funds) ' =279
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM4Stocks) ' =280
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM4Futures) ' =281
        InitializeSystem(PelviLix.EAuthorizedFeatures.ARM4Funds) ' =282
        InitializeSystem(PelviLix.EAuthorizedFeatures.XPress) ' =283
        InitializeSystem(PelviLix.EAuthorizedFeatures.XPS) ' =284
        ' Futures (285) and FuturesModule (207) are separate registrations. Only Futures has an
        ' event below, AuthorizeFutures, which writes mbAuthorizedFutures.
        InitializeSystem(PelviLix.EAuthorizedFeatures.Futures) ' =285
        InitializeSystem(PelviLix.EAuthorizedFeatures.RT) ' =286
        InitializeSystem(PelviLix.EAuthorizedFeatures.PRO) ' =287
        InitializeSystem(PelviLix.EAuthorizedFeatures.GXTrader) ' =288
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeKing) ' =289
        InitializeSystem(PelviLix.EAuthorizedFeatures.GroupTrader) ' =290
        InitializeSystem(PelviLix.EAuthorizedFeatures.GroupTrader3) ' =291
        InitializeSystem(PelviLix.EAuthorizedFeatures.GroupTrader4) ' =292
        InitializeSystem(PelviLix.EAuthorizedFeatures.Brokerage) ' =293
        ' No event named after TradeCalculator is raised below. The nearest is
        ' AuthorizeFuturesTradeCalculator, which writes mbAuthorizedFuturesTradeCalculator and
        ' sits between Brokerage and TradeScope, the same neighbours this registration has.
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeCalculator) ' =294
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeScope) ' =295
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeScope2) ' =296
        ' Registration ends here, and the events below do not follow this order or these values.
        ' StrategyBuilder (268) is asked first, and the lower-numbered features from
        ' HotStrategyFinder (224) through AllIndicators (252) are asked only after the NSP methods
        ' have run.
        InitializeSystem(PelviLix.EAuthorizedFeatures.TradeAdvancedChartTypes) ' =297

        ' check to see if the security strategy builder module is present
        ' I don't want to check for the assembly, since this would add yet another
        ' dependancy. I don't need a suspicious file name popping up on customers !!!
        For iLoop = 0 To abTemp.Length - 1
            ' Rnd returns a Single from 0 up to but not including 1, so 255 * Rnd() stays below
            ' 255. CByte then rounds to the nearest whole number, so 0.999 gives 254.745, which
            ' becomes 255. Every result fits in a Byte, and this conversion never overflows.
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop

        ' A new descriptor is built for every feature so that an Authorized value set for one
        ' feature cannot carry over into the next feature's flag.
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)

        ' Handlers run on this thread, one after another in the order they were attached. The flag
        ' is read as soon as RaiseEvent returns, so a handler has to set Authorized before it
        ' returns. An answer set later from another thread or callback is never seen.
        RaiseEvent AuthorizeStrategyBuilder(abTemp, objDescExt)
        ' If no handler is attached to the event, RaiseEvent does nothing and the flag takes
        ' whatever Authorized value the new descriptor starts with.
        mbAuthorizedStrategyBuilder = objDescExt.Authorized

        ' The same abTemp array is refilled in place before each event. A handler that keeps a
        ' reference to it will find its bytes overwritten by the next feature's check, so it must
        ' copy them if it needs them after returning.
        For iLoop = 0 To abTemp.Length - 1
            ' CByte rounds halves to even. Rnd = 0.5 gives 127.5, which becomes 128, and Rnd =
            ' 0.001 gives 0.255, which becomes 0. Only Rnd below about 0.00196 yields 0 and only
            ' Rnd above about 0.99804 yields 255. So 0 and 255 each come up about half as often as
            ' any byte from 1 to 254, whose band is 1/255, or about 0.0039, wide.
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        ' The fill has to come before New so that the constructor and the handler see the same
        ' bytes. If the two steps were swapped, the descriptor would be built from the previous
        ' feature's bytes.
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizePatternRecognition(abTemp, objDescExt)
        ' The PatternRecognition answer is stored in mbAuthorizedPatterns.
        mbAuthorizedPatterns = objDescExt.Authorized
        ' Every fill loop advances the single Rnd sequence, so each feature's 128 bytes differ
        ' from the previous feature's. No Randomize call is made here, so where the sequence
        ' starts depends on any seeding done earlier in the process. Without such seeding, Rnd
        ' repeats the same values on each run.
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeCPRM3(abTemp, objDescExt)
        ' Each flag is written only after its own RaiseEvent returns. If a handler throws, the
        ' flags already assigned in this call keep their new values, and every later flag keeps
        ' whatever it held before Initialize was entered.
        mbAuthorizedCPRM3 = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeCPRM4(abTemp, objDescExt)
        mbAuthorizedCPRM4 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeCPRM5(abTemp, objDescExt)
        mbAuthorizedCPRM5 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeAdvancedCycleTrader(abTemp, objDescExt)
        ' AdvancedCycleTrader and the ARM groups that follow each get a fresh buffer and
        ' descriptor. An answer given for one of them has no effect on the others.
        mbAuthorizedAdvancedCycleTrader = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM2Stocks(abTemp, objDescExt)
        mbAuthorizedARM2Stocks = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM2Futures(abTemp, objDescExt)
        mbAuthorizedARM2Futures = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM2Funds(abTemp, objDescExt)
        mbAuthorizedARM2Funds = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM3Stocks(abTemp, objDescExt)
        ' ARM2, ARM3 and ARM4 are asked separately for Stocks, Futures and Funds. That gives nine
        ' independent flags, and no combined flag is derived from them here.
        mbAuthorizedARM3Stocks = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM3Futures(abTemp, objDescExt)
        mbAuthorizedARM3Futures = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM3Funds(abTemp, objDescExt)
        mbAuthorizedARM3Funds = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM4Stocks(abTemp, objDescExt)
        mbAuthorizedARM4Stocks = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM4Futures(abTemp, objDescExt)
        mbAuthorizedARM4Futures = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeARM4Funds(abTemp, objDescExt)
        mbAuthorizedARM4Funds = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        ' XPress and XPS raise different events and write different flags, so True for one implies
        ' nothing about the other.
        RaiseEvent AuthorizeXPress(abTemp, objDescExt)
        ' The XPress answer goes to mbOTXpress, and the XPS answer just below goes to mbXPS. These
        ' two flags do not follow the mbAuthorized naming used by the rest.
        mbOTXpress = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeXPS(abTemp, objDescExt)
        mbXPS = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeFutures(abTemp, objDescExt)
        mbAuthorizedFutures = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeRT(abTemp, objDescExt)
        mbAuthorizedRT = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizePRO(abTemp, objDescExt)
        ' RT and PRO each get their own flag. Nothing in this method ties either one to Futures or
        ' to any other flag.
        mbAuthorizedPRO = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeGXTrader(abTemp, objDescExt)
        mbAuthorizedGXTrader = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeKing(abTemp, objDescExt)
        mbAuthorizedTradeKing = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeGroupTrader(abTemp, objDescExt)
        ' GroupTrader, GroupTrader3 and GroupTrader4 are three independent checks. A True for a
        ' higher number does not set the lower ones.
        mbAuthorizedGroupTrader = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeGroupTrader3(abTemp, objDescExt)
        mbAuthorizedGroupTrader3 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeGroupTrader4(abTemp, objDescExt)
        mbAuthorizedGroupTrader4 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeBrokerage(abTemp, objDescExt)
        mbAuthorizedBrokerage = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeFuturesTradeCalculator(abTemp, objDescExt)
        ' This is the answer that lines up by position with the TradeCalculator registration. Code
        ' that needs it must read mbAuthorizedFuturesTradeCalculator.
        mbAuthorizedFuturesTradeCalculator = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeScope(abTemp, objDescExt)
        mbAuthorizedTradeScope = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeScope2(abTemp, objDescExt)
        mbAuthorizedTradeScope2 = objDescExt.Authorized


        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeAdvancedChartTypes(abTemp, objDescExt)
        ' The flag here has an extra "On" that the event name lacks, so code that needs this
        ' answer has to use the name mbAuthorizedTradeOnAdvancedChartTypes.
        mbAuthorizedTradeOnAdvancedChartTypes = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeProcessorClient(abTemp, objDescExt)
        ' TradeProcessorClient is asked here, after the TradeScope group, although it is
        ' registered right after Recurring. Its server counterpart follows and has no
        ' registration.
        mbAuthorizedTradeProcessorClient = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        ' The features from here through FulcrumBlock are asked by event only and have no
        ' InitializeSystem registration above.
        RaiseEvent AuthorizeTradeProcessorServer(abTemp, objDescExt)
        mbAuthorizedTradeProcessorServer = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeEliteTrader(abTemp, objDescExt)
        mbAuthorizedEliteTrader = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeETFTrader(abTemp, objDescExt)
        ' The flag is spelled mbAuthorizedETFrader, one letter short of the event name. Code that
        ' reads the ETFTrader answer must use that spelling.
        mbAuthorizedETFrader = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeFOLIOfn(abTemp, objDescExt)
        mbAuthorizedFOLIOfn = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeFulcrum(abTemp, objDescExt)
        ' Fulcrum and FulcrumBlock are separate events with separate flags. Whatever a handler
        ' answers for one leaves the other untouched.
        mbAuthorizedFulcrum = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeFulcrumBlock(abTemp, objDescExt)
        mbAuthorizedFulcrumBlock = objDescExt.Authorized


        ' These four methods take no arguments, so this method's abTemp and objDescExt are not
        ' handed to them. They run after FulcrumBlock and before HotStrategyFinder. If one of them
        ' throws, HotStrategyFinder and every check after it keep their previous flag values.
        InitializeNSP31()
        InitializeNSP33()
        InitializeNSP35()
        ' NSP32 and NSP34 get neither a method call nor an event in this method, only the
        ' registrations above.
        InitializeNSP41()


        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeHotStrategyFinder(abTemp, objDescExt)
        ' This check and the rest down to AllIndicators follow the registration order from 224 to
        ' 252, except for the NSP features handled just above.
        mbAuthorizedHotStrategyFinder = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeITS(abTemp, objDescExt)
        mbAuthorizedITS = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeATM3(abTemp, objDescExt)
        mbAuthorizedATM3 = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeSeasonality(abTemp, objDescExt)
        ' Seasonality and Seasonality2 are separate checks. Seasonality2 is asked much later,
        ' after RTX3, and its answer is stored on its own.
        mbAuthorizedSeasonality = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeMoneyZone(abTemp, objDescExt)
        mbAuthorizedMoneyZone = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeMoneyZone2(abTemp, objDescExt)
        ' MoneyZone and MoneyZone2 answers are stored apart. Neither flag is derived from the
        ' other.
        mbAuthorizedMoneyZone2 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOmniFunds(abTemp, objDescExt)
        mbAuthorizedOmniFunds = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeEqualizer(abTemp, objDescExt)
        mbAuthorizedTradeEqualizer = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOptionsModule(abTemp, objDescExt)
        ' The five options-module checks each raise their own event. The first one writes
        ' mbAuthorizedOptionsModule with no number, and the other four carry their number in both
        ' the event and the flag name.
        mbAuthorizedOptionsModule = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOptionsModule2(abTemp, objDescExt)
        mbAuthorizedOptionsModule2 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOptionsModule3(abTemp, objDescExt)
        mbAuthorizedOptionsModule3 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOptionsModule4(abTemp, objDescExt)
        mbAuthorizedOptionsModule4 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeOptionsModule5(abTemp, objDescExt)
        mbAuthorizedOptionsModule5 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeDalrizaInternal(abTemp, objDescExt)
        ' DalrizaInternal is asked the same way as every other feature. Nothing in this method
        ' treats it differently from the customer-facing features.
        mbAuthorizedDalrizaInternal = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizePairTrader(abTemp, objDescExt)
        mbAuthorizedPairTrader = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeDynamicTarget(abTemp, objDescExt)
        mbAuthorizedDynamicTarget = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeProfitView(abTemp, objDescExt)
        mbAuthorizedProfitView = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeRTM7(abTemp, objDescExt)
        mbAuthorizedRTM7 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeRTX3(abTemp, objDescExt)
        mbAuthorizedRTX3 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeSeasonality2(abTemp, objDescExt)
        mbAuthorizedSeasonality2 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeStrategyWizard3(abTemp, objDescExt)
        ' StrategyWizard3, StrategyWizard4 and StrategyWizard5 each get a flag. The unnumbered
        ' StrategyWizard registered above has none in this method.
        mbAuthorizedStrategyWizard3 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeStrategyWizard4(abTemp, objDescExt)
        mbAuthorizedStrategyWizard4 = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeStrategyWizard5(abTemp, objDescExt)
        mbAuthorizedStrategyWizard5 = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeTradeThrottle(abTemp, objDescExt)
        mbAuthorizedTradeThrottle = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeMVX15(abTemp, objDescExt)
        ' MVX15, XLS19, ConnorsRSI and MarketVision are asked one by one in the same order as
        ' their registrations from 248 to 251.
        mbAuthorizedMVX15 = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeXLS19(abTemp, objDescExt)
        mbAuthorizedXLS19 = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeConnorsRSI(abTemp, objDescExt)
        mbAuthorizedConnorsRSI = objDescExt.Authorized
        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeMarketVision(abTemp, objDescExt)
        mbAuthorizedMarketVision = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeAllIndicators(abTemp, objDescExt)
        ' AllIndicators is a single flag. It does not change ConnorsRSI, MarketVision or any other
        ' individual flag set above.
        mbAuthorizedAllIndicators = objDescExt.Authorized

        For iLoop = 0 To abTemp.Length - 1
            abTemp(iLoop) = CByte(255 * Rnd())
        Next iLoop
        objDescExt = New PelviLix.CSecurityDescriptor(abTemp)
        RaiseEvent AuthorizeRecurring(abTemp, objDescExt)
        ' Recurring is the last event before the completion marker. Adding a feature after it
        ' still puts the new check ahead of mbInitialized, so that flag continues to mean every
        ' check has run.
        mbAuthorizedRecurring = objDescExt.Authorized

        ' This is set only after every feature flag has been assigned. If a handler throws, the
        ' exception leaves Initialize before this line, and this call does not set mbInitialized.
        mbInitialized = True
    End Sub

End Class
