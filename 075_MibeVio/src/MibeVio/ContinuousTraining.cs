/*
 * Two in-memory helpers: a cache of CNSDPBase objects keyed by symbol, periodicity and
 * compression, and a record holding a named filter's date range, index range and one boolean per
 * filter date.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using CallaRo;

namespace MibeVio
{
	internal class DPCache
	{
		private Dictionary<string, CNSDPBase> m_dpCache;
		private ReaderWriterLockSlim m_lockCache;

		public DPCache()
		{
			m_dpCache = new Dictionary<string, CNSDPBase>(StringComparer.CurrentCultureIgnoreCase);
			m_lockCache = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
		}

		public void AddDP(string profile, CNSDPBase dp)
		{
			// Key format, e.g. symbol "MSFT", periodicity stored as int 3 and compression 1 give
			// "MSFT;3;1". GetDP builds the same format, so the two must change together. Case is
			// ignored under the current culture.
			string key = dp.Symbol + ";" + (int)dp.Periodicity + ";" + dp.Compression;
			//
			if (m_dpCache.ContainsKey(key)) m_dpCache.Remove(key);
			// Removing first makes AddDP replace an existing entry; Dictionary.Add alone would
			// throw on a duplicate key.
			m_dpCache.Add(key, dp);
		}

		public CNSDPBase GetDP(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression)
		{
			CNSDPBase dp;
			string key = symbol + ";" + (int)periodicity + ";" + compression;
			//
			if (!m_dpCache.TryGetValue(key, out dp))
			{
				// No entry for the key gives null rather than an exception.
				return null;
			}
			return dp;
		}
	}

	internal class UserFilter
	{
		public string Name;
		public string Strategy;
		public int GABlockId;
		public int Direction;
		public DateTime LastUpdated;
		public DateTime FirstDate;
		public DateTime LastDate;
		public int FirstIndex;
		public int LastIndex;
		public DateTime[] FilterDates;
		public bool[] FilterData;

		public UserFilter(string name, string strategy, int gaBlockId, int direction, DateTime lastUpdated, DateTime firstDate, DateTime lastDate, int firstIndex, int lastIndex, DateTime[] filterDates, bool[] filterData)
		{
			Name = name;
			Strategy = strategy;
			GABlockId = gaBlockId;
			Direction = direction;
			LastUpdated = lastUpdated;
			FirstDate = firstDate;
			LastDate = lastDate;
			FirstIndex = firstIndex;
			LastIndex = lastIndex;
			FilterDates = filterDates;
			FilterData = filterData;
		}

		public bool MatchesData(DateTime firstDate, DateTime lastDate, int firstIndex, int lastIndex)
		{
			// Only the four bounds are compared, exactly. FilterDates and FilterData are not
			// looked at.
			return firstDate == FirstDate && lastDate == LastDate && firstIndex == FirstIndex && lastIndex == LastIndex;
		}
	}
}
