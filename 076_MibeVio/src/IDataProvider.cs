/*
 * Declares what a data source must supply: the symbols of a profile, price history returned
 * through parallel out arrays, and a per-profile cache of data objects that can be looked up or
 * added to.
 */
using System;
using System.Collections.Generic;
using CallaRo;
using CALMEVIA;

namespace MibeVio
{
    public interface IDataProvider
    {
        List<SymbolInfo> GetSymbols(string profileName, string profilePath, enuPeriodicity periodicity, short compression);

        int GetHistory(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression,
			int numRecsToGet, out DateTime[] date, out float[] open, out float[] high, out float[] low, out float[] close, out float[] volume);

        CNSDPBase GetDPFromCache(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression);

        void AddDPToCache(string profile, CNSDPBase dp);
    }
}
