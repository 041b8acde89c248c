/*
 * Implements the host-side IOTSignalWatch interface, and every member is an explicit
 * implementation, so it is reachable only through an IOTSignalWatch reference. The few members
 * that return real data forward to shared sources: AppPath and the plug-in lookup use
 * modAppUtils.AppPath, CreatePlottable goes through CVotingEngineLib, and GetAllStops queries the
 * voting engine held by the SignalsEngine singleton. Other members return fixed answers, such as a
 * constant Mode, true from ChangeGraph and ResetOpenPositions, and a fresh MainWindowInfo. The
 * notification subscribe and unsubscribe calls and the broker events do nothing. Strategy is a
 * separate small holder of a name, a path and an enabled flag.
 */
namespace MibeVio
{
    using System;
    using System.IO;
    using CallaRo;
    using PridaTia;
    using NSIndicators;
    using PrilaVik;

    /// <summary>
    /// Declares no fields, so one instance holds no state of its own and behaves the same as any
    /// other. Any data it returns comes from static or singleton sources, which means callers see
    /// no difference between sharing one instance and creating several.
    /// </summary>
    public class SignalWatch : CallaRo.IOTSignalWatch
    {

        #region IOTSignalWatch Members

        bool IOTSignalWatch.AddChart(string sPageName, string sSymbol, enuPeriodicity nPeriodicity, short nCompression, short nChartWidth, short nChartHeight, int nNumBars)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.AddGraph(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, CallaRo.IOTGraph oGraph)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.AddSignalToChart(string sSymbol, enuPeriodicity nPeriodicity, short nCompression, DateTime dSigDate, enuSignals nSignal)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.AddSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Forwards to the static modAppUtils.AppPath on every read, so any change to that value
        /// shows up here at once. CreatePlottable builds its plug-in paths from the same value.
        /// </summary>
        string IOTSignalWatch.AppPath
        {
            get { return PelviLix.modAppUtils.AppPath; }
        }

        /// <summary>
        /// Does nothing when the broker connection drops, so a caller can raise this event without
        /// any change of state here.
        /// </summary>
        void IOTSignalWatch.BrokerDisconnected()
        {
        }

        /// <summary>
        /// Does nothing when the broker connects again, which matches the disconnect handler above.
        /// </summary>
        void IOTSignalWatch.BrokerReconnected()
        {
        }
        /// <summary>
        /// Returns at once, so a cancel request leaves any running work untouched.
        /// </summary>
        void IOTSignalWatch.CancelProcess()
        {
        }

        /// <summary>
        /// Returns true without looking at any argument, so the caller always sees the graph change
        /// reported as a success.
        /// </summary>
        bool IOTSignalWatch.ChangeGraph(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, IOTGraph oGraph)
        {
            return true;
        }

        short IOTSignalWatch.ChartBars
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        DateTime IOTSignalWatch.ChartDate
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        void IOTSignalWatch.CloseCharts()
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.CloseOT()
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.CloseProfile()
        {
            throw new NotImplementedException();
        }

        int IOTSignalWatch.CommandCount
        {
            get { throw new NotImplementedException(); }
        }

        short IOTSignalWatch.Compression
        {
            get { throw new NotImplementedException(); }
        }

        void IOTSignalWatch.CreateListSymbolsTable(string sTableName, string sListName, enuPeriodicity nPeriodicity, short nCompression)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.CreatePage(string sPageName)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Asks the voting engine library for a plottable object by prog ID. The file stem is the
        /// text before the first dot, for example "Foo.Bar" gives "Foo". If sProgID has no dot,
        /// IndexOf returns -1 and Substring(0, -1) throws ArgumentOutOfRangeException before any
        /// object is created.
        /// </summary>
        INSPlottable IOTSignalWatch.CreatePlottable(string sProgID)
        {
            string sFile = sProgID.Substring(0, sProgID.IndexOf('.'));

            string sDLLFile = PelviLix.modAppUtils.AppPath + @"\Dlls\" + sFile + ".dll";
            if (!File.Exists(sDLLFile))
                sDLLFile = PelviLix.modAppUtils.AppPath + @"\Plugins\" + sFile + ".nsl.dll";
            // Passes the full prog ID, not the file stem, to CreatePlottableObject, so the object
            // this method returns depends only on sProgID.
            return NSVotingEngine.CVotingEngineLib.CreatePlottableObject(sProgID);
        }

        bool IOTSignalWatch.CurrentOrderDetails(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, ref DateTime dSignalDate, ref DateTime dEntryDate, ref int nAdvisor, ref string sClosestStop, ref float fClosestStopLevel, ref string sChartTemplate)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.DeleteGraph(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, IOTGraph oGraph)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.DeleteListSymbolsTable(string sTableName)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.DeletePage(string sPageName)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.DisableFLFilter(int nNumProfiles, ref string[] asProfiles)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.DoBrokerageAgreementCheck()
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.EliteConnectionUpdate(bool bConnected)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.EnableFLFilter(int nNumProfiles, ref string[] asProfiles)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.EnableTrendlineAlert(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, int lAlertID, bool bEnable, short nAlertLine)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.FLList
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        bool IOTSignalWatch.FLListExists(string sList, bool bEnabledOnly)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.FLSort
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        bool IOTSignalWatch.FLVisible
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        void IOTSignalWatch.FreeDataReference(IOTRTData oData, IOTDataNotify oNotify)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.FreeDataReferenceEx(IOTRTData oData, IOTDataNotify oNotify, IOTDataNotifyTicks oNotifyTicks)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.GameProfileName
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Fills asNames and asProgIDs from the SDK prog IDs known to the SignalsEngine singleton's
        /// voting engine. It returns the number of names, which gives the caller the count for both
        /// arrays.
        /// </summary>
        int IOTSignalWatch.GetAllStops(ref string[] asNames, ref string[] asProgIDs)
        {
            // These six arrays exist only because GetSDKProgIDs takes them by ref. Whatever the
            // engine writes into them is thrown away when the method returns.
            string[] asVersions = null;
            string[] asVendors = null;
            string[] asDescriptions = null;
            string[] asTips = null;
            string[] asCategories = null;
            string[] asModeTypes = null;
            // Passes the caller's asProgIDs and asNames straight through, so the engine's results
            // land directly in the caller's variables and nothing is copied here.
            SignalsEngine.Instance.VotingEngine.GetSDKProgIDs(ref asVersions, ref asVendors, ref asProgIDs, ref asNames, ref asDescriptions, ref asTips, ref asCategories, ref asModeTypes);
            // The count comes from asNames alone. If the engine leaves asNames null, reading
            // Length throws NullReferenceException instead of returning zero.
            return asNames.Length;
        }

        bool IOTSignalWatch.GetAnalyzeSettings(enuPeriodicity nPeriodicity, short nCompression, ref TypeAnalyzeSettings tSettings)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetCurrentSignalsAndPatterns(ref tSymbol[] atSymbolsLong, ref enuSignals[] anSignalsLong, ref enuPatternDirection[] anPatternsLong, ref string[] asStrategiesLong, ref tSymbol[] atSymbolsShort, ref enuSignals[] anSignalsShort, ref enuPatternDirection[] anPatternsShort, ref string[] asStrategiesShort, ref bool bUseSecondList)
        {
            throw new NotImplementedException();
        }

        IOTRTData IOTSignalWatch.GetDataReference(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, IOTDataNotify oNotify)
        {
            throw new NotImplementedException();
        }

        IOTRTData IOTSignalWatch.GetDataReferenceEx(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, CallaRo.IOTDataNotify oNotify, CallaRo.IOTDataNotifyTicks oNotifyTicks)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetFLLists(bool bEnabledOnly, ref int lNumLists, ref string[] asLists)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.GetFLQuery(string sList)
        {
            throw new NotImplementedException();
        }

        IOTGraph IOTSignalWatch.GetGraph(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, enuGraphType nGraphType, int nTag)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetListSymbols(string sList, bool bFilter, ref tSymbol[] atSymbols, ref int nNumSymbols)
        {
            throw new NotImplementedException();
        }

        DateTime IOTSignalWatch.GetMarketDate(INSTradePeriodPC oTP)
        {
            throw new NotImplementedException();
        }

        CSFData IOTSignalWatch.GetParameterList()
        {
            throw new NotImplementedException();
        }

        CSFData IOTSignalWatch.GetPerformanceDetailReport(string sStrategy)
        {
            throw new NotImplementedException();
        }

        string[] IOTSignalWatch.GetProfileEnabledStrategies(string sProfile)
        {
            throw new NotImplementedException();
        }

        string[] IOTSignalWatch.GetProfileLists(string sProfile)
        {
            throw new NotImplementedException();
        }

        int IOTSignalWatch.GetProfileTimeframes(string sProfile, ref enuPeriodicity[] anPeriodicity, ref int[] anCompression, ref bool[] abAnalysis)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.GetRTField(string sSymbol, enuField nFieldID)
        {
            throw new NotImplementedException();
        }

        int IOTSignalWatch.GetSimulationOrdersFromPortfolio(string sAccountName, ref CEquityOrder[] aoOrders)
        {
            throw new NotImplementedException();
        }

        LandeBex IOTSignalWatch.GetSymbol(string sSymbol, string sCountry)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.GetSymbolInfo(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, ref TypeSymbolInfo tSymbolInfo)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetWebINIFile(bool bRetry)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.ImportList(string sProfile, string sListName)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.ImportMySymbols(string sProfile)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.InList(string sListName, string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            throw new NotImplementedException();
        }

        INSIndicatorLib IOTSignalWatch.IndicatorLib()
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.Initialized
        {
            get { throw new NotImplementedException(); }
        }

        bool IOTSignalWatch.IsCharted(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression)
        {
            throw new NotImplementedException();
        }

        int IOTSignalWatch.LoadedPCs(ref enuPeriodicity[] anPeriodicities, ref short[] anCompressions)
        {

            throw new NotImplementedException();
        }

        void IOTSignalWatch.MainChartDetails(ref IWindowInfo oWindow)
        {
            throw new NotImplementedException();
        }

        int IOTSignalWatch.MainHandle()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Replaces the caller's reference with a new MainWindowInfo on every call, so whatever
        /// object was passed in is dropped and never read.
        /// </summary>
        void IOTSignalWatch.MainWindowDetails(ref IWindowInfo oWindow)
        {
            oWindow = new MainWindowInfo();
        }

        DateTime IOTSignalWatch.MakeTradeDate(DateTime dDate)
        {
            throw new NotImplementedException();
        }

        enuMode IOTSignalWatch.Mode
        {
            // The getter always reports enuMode.nmOneEigthCore, whatever the caller expects.
            get
            {
                return enuMode.nmOneEigthCore;

            }
            // The setter throws, so the constant mode above cannot be changed through the
            // interface.
            set
            {
                throw new NotImplementedException();
            }
        }

        string IOTSignalWatch.NewLabProfileName
        {
            get { throw new NotImplementedException(); }
        }

        DateTime IOTSignalWatch.NextTradeDate(DateTime dDate)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Ignores bEnable, so turning notification alerts on or off has no effect here.
        /// </summary>
        void IOTSignalWatch.NotificationsAlert(bool bEnable)
        {
        }

        bool IOTSignalWatch.OpenProfile(string sProfileName, bool bBypassQueue, bool bSuppressWarnings, bool bAskAutoTrade)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.PerformDalrizaSubCheck()
        {
            throw new NotImplementedException();
        }

        enuPeriodicity IOTSignalWatch.Periodicity
        {
            get { throw new NotImplementedException(); }
        }

        void IOTSignalWatch.PeriodicityCompression(enuPeriodicity nPeriodicity, short nCompression)
        {
            throw new NotImplementedException();
        }

        DateTime IOTSignalWatch.PrevTradeDate(DateTime dDate)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.ProcessIsCancellable()
        {
            throw new NotImplementedException();
        }

        DateTime IOTSignalWatch.ProfileDate
        {
            get { throw new NotImplementedException(); }
        }

        string IOTSignalWatch.ProfileName
        {
            get { throw new NotImplementedException(); }
        }

        void IOTSignalWatch.RefreshBrokerList()
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.RefreshChart(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Refreshing all charts is a no-op, so it returns at once without an error.
        /// </summary>
        void IOTSignalWatch.RefreshCharts()
        {
        }

        bool IOTSignalWatch.RefreshList(string sListID)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.RefreshRowFL(string sSymbol)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.RemoveAllSymbols()
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.RemoveFulcrum(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, int lFulcrumID)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.RemoveTrendlineAlert(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, int lAlertID, bool bRemoveChart)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.ReplaceChart(string sSymbol, bool bRequireInProfile, bool bAddIfNotInProfile)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns true without touching any position, so callers always treat the reset as
        /// successful.
        /// </summary>
        bool IOTSignalWatch.ResetOpenPositions()
        {
            return true;
        }

        void IOTSignalWatch.RunAutoMode(int nNumProfiles, ref string[] asProfiles, IOTSignalWatch.enuCheckState nCollectData, IOTSignalWatch.enuCheckState nUpdatePortfolio, IOTSignalWatch.enuCheckState nAnalyze, IOTSignalWatch.enuCheckState nOptionAsNeeded)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SaveChart(string sPageName, string sSymbol, enuPeriodicity nPeriodicity, short nCompression, string sPath)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SaveStrategy(string sStrategy)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.SelectGraph(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuPeriodicity nPeriodicity, short nCompression, IOTGraph oGraph)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.SendEmail(int nCustNum, string sFrom, string sFromName, string sTo, string sToName, string sSubject, string sBody, bool bHighPriority)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetATMethodSignals(ref tSymbol[] atSymbols, ref enuSignals[] anSignals, ref int[] anShares, ref float[] afPercentage, ref string[] asStrategy)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.GetAutoTradeSignals(bool bUsingMethod, ref tSymbol[] atSymbols, ref enuSignals[] anSignals, ref string[] asStrategies)
        {
            throw new NotImplementedException();
        }

        INSVotingSignals IOTSignalWatch.GetVotingSignals(string sStrategy, string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.GetMyCDKeys(string sDalrizaID, string sPassword, ref bool bAnyNewKey, ref string sName, ref int lCustNum, ref bool bGXTrader, ref string sDalrizaPW)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.ProcessKey(string sKey, ref bool bNewKey)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// This public method is separate from the explicit IOTSignalWatch.GetMyCDKeys above. A
        /// call through a SignalWatch reference reaches this one, and a call through the interface
        /// reaches the explicit one.
        /// </summary>
        public bool GetMyCDKeys(string sDalrizaID, string sPassword, ref bool bAnyNewKey, ref string sName, ref int lCustNum, ref bool bGXTrader, ref string sDalrizaPW)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Like GetMyCDKeys, this public ProcessKey sits beside the explicit interface version, and
        /// which one runs depends on the static type of the reference used.
        /// </summary>
        public bool ProcessKey(string sKey, ref bool bNewKey)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Ignores sBroker, so picking a broker changes nothing here.
        /// </summary>
        void IOTSignalWatch.SetBroker(string sBroker)
        {
        }

        void IOTSignalWatch.SetDataService(string sServiceID, string sUserName, string sPassword, bool bEndOfDay, bool bIntraday, bool bRealtime, short nTab)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetDataSettings(IOTSignalWatch.enuCheckState nOnDemand, IOTSignalWatch.enuCheckState nAllowIntraday)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetEliteTraderConnection(bool bConnected)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.SetFieldLong(string sSymbol, string sCountry, string sField, int nValue)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetMarketDate(DateTime dMarketDate)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetMarketDateMode(bool bFixed)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetParameters(CSFData oData)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.SetupChart(string sFont, float fFontSize, enuChartType nChartType, enuChartColorScheme nColorScheme, int lWidth, int lHeight)
        {
            throw new NotImplementedException();
        }

        string IOTSignalWatch.Strategy
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Neither stores oNotifee nor assigns sHandle. The caller keeps whatever handle value it
        /// passed in, and no alerts will ever be delivered to that notifee.
        /// </summary>
        void IOTSignalWatch.SubscribeAlertNotification(IAlertNotify oNotifee, ref string sHandle)
        {
        }

        /// <summary>
        /// Same pattern as the alert subscription: nothing is recorded, and sHandle is left exactly
        /// as the caller passed it.
        /// </summary>
        void IOTSignalWatch.SubscribeAnalyzeNotification(INSAnalyzeNotify oNotifee, ref string sHandle)
        {
        }

        /// <summary>
        /// Broker event subscribers are not kept, so they never receive callbacks and their handle
        /// stays unchanged.
        /// </summary>
        void IOTSignalWatch.SubscribeBrokerNotification(IBrokerEventsNotify oNotifee, ref string sHandle)
        {
        }

        /// <summary>
        /// The fulcrum subscriber is not kept, so its handle stays as the caller passed it.
        /// </summary>
        void IOTSignalWatch.SubscribeFulcrumNotification(IFulcrumNotify oNotifee, ref string sHandle)
        {
        }

        /// <summary>
        /// Order event subscribers are dropped, and sHandle is not written.
        /// </summary>
        void IOTSignalWatch.SubscribeOrderNotification(IOrderEventsNotify oNotifee, ref string sHandle)
        {
        }

        /// <summary>
        /// Position event subscribers are dropped, and sHandle is not written.
        /// </summary>
        void IOTSignalWatch.SubscribePositionNotification(IPositionEventsNotify oNotifee, ref string sHandle)
        {
        }

        void IOTSignalWatch.SwitchSessionsView(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            throw new NotImplementedException();
        }

        bool IOTSignalWatch.SymbolExists(string sSymbol)
        {
            throw new NotImplementedException();
        }

        INSTimeZoneMgr IOTSignalWatch.TimeZoneMgr()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Since no subscription is ever stored, unsubscribing by any name, including an unknown
        /// one or an empty one, simply returns.
        /// </summary>
        void IOTSignalWatch.UnSubscribeAlertNotification(string sName)
        {
        }

        /// <summary>
        /// Accepts any handle and returns, which matches the analyze subscription that records
        /// nothing.
        /// </summary>
        void IOTSignalWatch.UnSubscribeAnalyzeNotification(string sHandle)
        {
        }

        /// <summary>
        /// Accepts any handle and returns, with nothing to remove.
        /// </summary>
        void IOTSignalWatch.UnSubscribeBrokerNotification(string sHandle)
        {
        }

        /// <summary>
        /// Accepts any name and returns, which matches the fulcrum subscription above.
        /// </summary>
        void IOTSignalWatch.UnSubscribeFulcrumNotification(string sName)
        {
        }

        /// <summary>
        /// Accepts any handle and returns, with nothing to remove.
        /// </summary>
        void IOTSignalWatch.UnSubscribeOrderNotification(string sHandle)
        {
        }

        /// <summary>
        /// Accepts any handle and returns, with nothing to remove.
        /// </summary>
        void IOTSignalWatch.UnSubscribePositionNotification(string sHandle)
        {
        }

        short IOTSignalWatch.Version
        {
            get { throw new NotImplementedException(); }
        }

        object IOTSignalWatch.this[string sSymbol, string sField]
        {
            get { throw new NotImplementedException(); }
        }

        string IOTSignalWatch.get_IniFile(string sFile, string sSection, string sItem)
        {
            throw new NotImplementedException();
        }

        DateTime IOTSignalWatch.get_LastDPDate(string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
        {
            throw new NotImplementedException();
        }

        void IOTSignalWatch.set_IniFile(string sFile, string sSection, string sItem, string Value)
        {
            throw new NotImplementedException();
        }

        #endregion
    }


    /// <summary>
    /// A plain mutable record that pairs a strategy name with a path and an on/off flag, and it
    /// does no validation of its own.
    /// </summary>
    public class Strategy
    {
        public string Name { get; set; }
        public string Path { get; set; }
        /// <summary>
        /// The constructor does not set this flag, so a new Strategy starts as disabled (false)
        /// until a caller sets Enabled.
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// Stores name and path exactly as given, with no check, so null or empty values are kept
        /// as they are.
        /// </summary>
        public Strategy(string name, string path)
        {
            Name = name;
            Path = path;
        }
    }
}
