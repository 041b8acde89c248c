/*
 * Serves price bars and fundamentals to the signals engine through the IOTDPMgr interface, using
 * the single shared Instance. Initialize must run first, because it sets the provider and creates
 * the symbol cache. GetDPEx looks in the provider's cache first. When that misses and Omni data is
 * on, it loads daily bars through the Omni loader, stores the arrays under a symbol, periodicity
 * and compression key, and builds a CDP from them with CreateDPFromArrays. GetFundamentalsSingle
 * trims the symbol the same way, or returns filler values when Omni is off. Several interface
 * members throw NotImplementedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CallaRo;
using NSVotingEngine;
using PelviLix;

namespace MibeVio
{
    /// <summary>
    /// The constructor is protected, so code outside the class and its subclasses works through the
    /// static Instance.
    /// </summary>
    public class OTDataMgr : IOTDPMgr
    {
        // -- Data ---------------------------------------------------

        public static OTDataMgr Instance = new OTDataMgr();

        /// <summary>
        /// Keys are symbol;(int)periodicity;compression, compared ignoring case. Entries with zero
        /// records are kept so that a failed load is not tried again.
        /// </summary>
        public Dictionary<string, DataArrays> m_cachedSymbols;
        /// <summary>
        /// Created only when Initialize is called with useOmniData true, and used only while
        /// m_useOmniData holds.
        /// </summary>
        private ICyleZa m_lsOmniData;
        private bool m_useOmniData;

        // -- Creation and Initialization ----------------------------

        protected OTDataMgr()
        {
        }

        /// <summary>
        /// GetDPEx calls GetDPFromCache on this, so it must be set before any lookup.
        /// </summary>
        public IDataProvider DataProvider { get; set; }

        /// <summary>
        /// Calling this again replaces the provider and throws away the whole symbol cache.
        /// </summary>
        public void Initialize(IDataProvider dataProvider, bool useOmniData)
        {
            DataProvider = dataProvider;
            // CurrentCultureIgnoreCase makes "abc;…" and "ABC;…" hit the same entry.
            m_cachedSymbols = new Dictionary<string, DataArrays>(StringComparer.CurrentCultureIgnoreCase);
            m_useOmniData = useOmniData;
            if (m_useOmniData)
            {
                // The loader is built and initialized here, once for each Initialize call.
                m_lsOmniData = new PrilaVik.CLSNSData();
                m_lsOmniData.Initialize();
            }
        }

        /// <summary>
        /// GetTradePeriod passes calls straight to this, so it must be assigned before
        /// GetTradePeriod is called.
        /// </summary>
        public ITradePeriodMgr TradePeriodMgr { get; set; }

        // -- Methods ------------------------------------------------

        public static CDP CreateDPFromArrays(string symbol, enuPeriodicity periodicity, short compression, int numRecs, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume)
        {
            // The base and the second period both use the requested periodicity and compression.
            var period = new CPeriod(periodicity, compression, periodicity, compression, string.Empty);
            var dp = new CDP();
            // The country, exchange, symbol type and data manager are fixed as "US", "FOREX",
            // stock and Instance, whatever the source of the bars.
            dp.Initialize(symbol, "US", "FOREX", enuSymbolType.SYMBOL_STOCK, 0, period, SignalsEngine.Instance.TradePeriod(periodicity, compression), Instance, null, null, false);
            dp.InitialSize = numRecs;

            // Zero-filled series of the same length, passed where AddBarsToDP takes one more ref
            // array.
            var unused = new float[numRecs];
            dp.AddBarsToDP(numRecs, ref open, ref high, ref low, ref close, ref volume, ref dates, ref unused, true, true);

            // Profit data is linked both ways, to the DP and from it, before UpdateCalculations(0)
            // runs over the new bars.
            var profileData = new CProfitData();
            profileData.SetProfitData(null, dp);
            dp.ProfitData = profileData;
            dp.UpdateCalculations(0);
            return dp;
        }

        IOTDP IOTDPMgr.CreateDP(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, IPeriod oTimeframe)
        {
            throw new NotImplementedException();
        }
        void IOTDPMgr.FreeDataReference(IOTRTData oRTData)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// nType is ignored. An empty country becomes "US" (null passes through unchanged), and
        /// SYMBOL_NONE becomes SYMBOL_STOCK.
        /// </summary>
        void IOTDPMgr.GetConfirmingSymbolOT(enuDPConfirmation nType, string sDPSymbol, string sDPCountry, string sDPExchange, enuSymbolType nDPSymbolType, ref string sSymbol, ref string sCountry, ref string sExchange, ref enuSymbolType nSymbolType)
        {
            sSymbol = sDPSymbol;
            sCountry = sDPCountry == string.Empty ? "US" : sDPCountry;
            sExchange = sDPExchange;
            nSymbolType = (nDPSymbolType == enuSymbolType.SYMBOL_NONE) ? enuSymbolType.SYMBOL_STOCK : nDPSymbolType;
        }

        /// <summary>
        /// Returns the provider's cached DP when it has bars. Otherwise, with Omni on, it returns a
        /// CDP from the symbol cache or from a fresh daily load, or null.
        /// </summary>
        public IOTDP GetDPEx(string symbol, string country, string exchange, enuSymbolType symbolType, ref tSymbol tDPSymbol, enuPeriodicity periodicity, short compression, bool bUselDP)
        {
            int numRec = 0;
            DateTime[] adDate = null;
            float[] adOpen = null;
            float[] adHigh = null;
            float[] adLow = null;
            float[] adClose = null;
            float[] adVolume = null;

            var oDPBase = DataProvider.GetDPFromCache(string.Empty, symbol, country, symbolType, periodicity, compression);
            // A cached DP with NumRec 0 is treated the same as no DP at all.
            if (oDPBase == null || oDPBase.NumRec == 0)
            {
                if (!m_useOmniData)
                    return null;

                // Try to load it from data via Omni
                string key = (symbol + ";" + (int)periodicity + ";" + compression);
                DataArrays da;
                if (m_cachedSymbols.TryGetValue(key, out da))
                {
                    // A cached empty result short-circuits without calling the loader again.
                    if (da.NumRecs == 0)
                        return null;

                    return CreateDPFromArrays(symbol, periodicity, compression, da.NumRecs, da.Date, da.Open, da.High, da.Low, da.Close, da.Volume);
                }

                // Only daily bars are loaded from Omni. Any other periodicity that misses both
                // caches gives null and is not cached.
                if (periodicity != enuPeriodicity.PERIODICITY_DAILY)
                    return null;

                float[] unused = null;
                var startDate = DateTime.MinValue;
                var loadedStartDate = DateTime.MinValue;
                if (country == null || country == string.Empty) country = "US";
                if (symbolType == enuSymbolType.SYMBOL_NONE)
                {
                    // With no type given, a leading "$" marks an index, and anything else is
                    // treated as a stock.
                    symbolType = symbol.StartsWith("$") ? enuSymbolType.SYMBOL_INDEX : enuSymbolType.SYMBOL_STOCK;
                }
                string useSymbol;
                int p = symbol.IndexOf(".");
                // For example, the US stock "BRK.B" loads as "BRK". A leading dot (p = 0) or a
                // non-US or non-stock symbol keeps the full text.
                if (symbolType == enuSymbolType.SYMBOL_STOCK && country == "US" && p > 0)
                    useSymbol = symbol.Substring(0, p);
                else
                    useSymbol = symbol;

                // Asks for up to Int32.MaxValue bars ending at DateTime.Now. The arrays come back
                // through the ref parameters.
                numRec = m_lsOmniData.LoadData(useSymbol, country, string.Empty, symbolType, string.Empty, enuProfileMode.PROFILE_MODE_OLD,
                    Int32.MaxValue, DateTime.Now, periodicity, compression, ref adDate, ref adOpen, ref adHigh, ref adLow, ref adClose, ref adVolume,
                    ref unused, ref startDate, ref loadedStartDate);
                da = new DataArrays(symbol, numRec, adOpen, adHigh, adLow, adClose, adVolume);
                da.Date = adDate;
                // The arrays are cached before the count is checked, so a zero or negative load is
                // remembered. The TryGetValue above keeps Add from meeting a duplicate key.
                m_cachedSymbols.Add(key, da);
                if (numRec <= 0)
                    return null;
                return CreateDPFromArrays(symbol, periodicity, compression, numRec, adDate, adOpen, adHigh, adLow, adClose, adVolume);
            }
            // The cached DP must also implement IOTDP, or this cast throws.
            return (IOTDP)oDPBase;
        }

        /// <summary>
        /// bKeepReference is not used, and the call reduces to GetDPEx.
        /// </summary>
        public IOTDP GetDPExEx(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, ref tSymbol tDPSymbol, enuPeriodicity nPeriodicity, short nCompression, bool bUselDP, bool bKeepReference)
        {
            return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, ref tDPSymbol, nPeriodicity, nCompression, bUselDP);
        }

        IOTDP IOTDPMgr.GetDataReference(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, ref tSymbol tDPSymbol, enuPeriodicity nPeriodicity, short nCompression, bool bUselDP, ref IOTRTData oRTData)
        {
            throw new NotImplementedException();
        }

        DateTime[] IOTDPMgr.GetFundamentalsDate(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, enuFundamentalHistoricalField nFundamental, DateTime[] adDates, int nNumRec)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// With Omni on, the symbol is trimmed as in GetDPEx and the query goes to goOmniScans.
        /// </summary>
        float[] IOTDPMgr.GetFundamentalsSingle(string symbol, string country, string exchange, enuSymbolType symbolType, enuFundamentalHistoricalField fundamental, DateTime[] dates, int numRec)
        {
            if (m_useOmniData)
            {
                string useSymbol;
                int p = symbol.IndexOf(".");
                if (symbolType == enuSymbolType.SYMBOL_STOCK && country == "US" && p > 0)
                    useSymbol = symbol.Substring(0, p);
                else
                    useSymbol = symbol;
                return modUtilityMain.goOmniScans.GetFundamentalsSingle(useSymbol, country, exchange, symbolType, fundamental, dates, numRec);
            }

            // Without Omni, the result is numRec zeros. FHF_ROA alone is filled with -1 instead.
            float[] fundamental1 = new float[numRec];
            if (fundamental == enuFundamentalHistoricalField.FHF_ROA)
            {
                for (int b = 0; b < numRec; b++) fundamental1[b] = -1;
            }
            return fundamental1;
        }

        /// <summary>
        /// Builds a new CSymbol from the DP's symbol, country, exchange and type on every call, so
        /// nothing is cached.
        /// </summary>
        LandeBex IOTDPMgr.GetSymbolObject(IOTDP dp)
        {
            LandeBex i_xSymbol = new CSymbol();
            i_xSymbol.Initialize(dp.Symbol, dp.Country, dp.Exchange, dp.SymbolType, "IOTDPMgr.GetSymbolObject");
            return i_xSymbol;
        }

        INSTradePeriodPC IOTDPMgr.GetTradePeriod(string sSymbol, string sCountry, string sExchange, enuPeriodicity nPeriodicity, short nCompression)
        {
            return TradePeriodMgr.GetReference(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, enuNSTimeZone.All, null);
        }

        bool IOTDPMgr.InList(string sList, string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            throw new NotImplementedException();
        }

        bool IOTDPMgr.ResolveSymbol(ref tSymbol tSymbolToResolve, ref tSymbol tRefSymbol, ref tSymbol tSymbolResolved)
        {
            throw new NotImplementedException();
        }
    }
}
