/*
 * Stores and reloads training data as CSV files under the user application folder, in one folder
 * per profile and long periodicity description. ResetTrainingData empties that folder and writes a
 * header-only symbol list. SaveHistory then writes one price file per symbol and appends the
 * symbol to the list once, and GetSymbols and GetHistory read both back. SaveUserFilter and
 * GetUserFilters round-trip filter series whose strategy, name, block id and direction are encoded
 * in the file name. GetUserFiltersCombined merges the filters that fit a given history. A single
 * shared instance is exposed through Instance.
 */
using System;
using System.Collections.Generic;
using System.IO;

using CallaRo;
using PelviLix;

namespace MibeVio
{
    internal class TrainingDataMgr : IDataProvider
    {
        /// <summary>
        /// Backing store for AddDPToCache and GetDPFromCache; no other method here touches it.
        /// </summary>
        private DPCache m_dpCache;

        /// <summary>
        /// Keys of symbols already appended to SymbolList.CSV by this instance, compared
        /// case-insensitively, so repeated SaveHistory calls add each symbol's row only once.
        /// </summary>
        private HashSet<string> m_cachedSymbolInfo;

        /// <summary>
        /// Protected, so outside code uses the static Instance; it creates the base Training\Data
        /// folder up front.
        /// </summary>
        protected TrainingDataMgr()
        {
            m_dpCache = new DPCache();
            m_cachedSymbolInfo = new HashSet<string>(StringComparer.CurrentCultureIgnoreCase);
            if (!Directory.Exists(modAppUtils.UserAppPath + @"\Training\Data")) Directory.CreateDirectory(modAppUtils.UserAppPath + @"\Training\Data");
        }

        /// <summary>
        /// Deletes the whole profile/periodicity folder, including every price file and the Filters
        /// subfolder, then recreates it with a SymbolList.CSV that holds only the header row.
        /// Clearing m_cachedSymbolInfo afterwards keeps the cache in step with the now-empty list,
        /// so the next SaveHistory for each symbol appends its row again.
        /// </summary>
        public void ResetTrainingData(string profile, string strategy, string periodicityDesc)
        {
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profile + @"\" + periodicityDesc;
            if (Directory.Exists(path))
            {
                Directory.Delete(path, true);
            }
            Directory.CreateDirectory(path);
            string symListPath = path + @"\SymbolList.CSV";
            using (StreamWriter writer = new StreamWriter(symListPath, false))
            {
                writer.WriteLine("Symbol,Country,SymbolType,StartDate,EndDate,NumRec,Benchmark");
            }
            m_cachedSymbolInfo.Clear();
        }

        /// <summary>
        /// Reads SymbolList.CSV for the profile and periodicity, skipping the header and blank
        /// lines; each row follows the header written by ResetTrainingData. Column 2 is parsed as
        /// the integer value of the symbol type, and column 6 becomes the benchmark flag when it is
        /// not zero. A missing list file makes the StreamReader constructor throw, and a short or
        /// non-numeric row throws while parsing.
        /// </summary>
        public List<SymbolInfo> GetSymbols(string profileName, string profilePath, enuPeriodicity periodicity, short compression)
        {
            // Periodicity and compression are passed twice and the long description form is
            // chosen; the other methods here build the folder name the same way, so files written
            // by one are found by the others.
            string periodicityDesc = CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profileName + @"\" + periodicityDesc;
            List<SymbolInfo> symbols = new List<SymbolInfo>();
            string symListPath = path + @"\SymbolList.CSV";
            using (StreamReader reader = new StreamReader(symListPath))
            {
                reader.ReadLine();
                while (!reader.EndOfStream)
                {
                    string[] tokens;
                    string line = reader.ReadLine();
                    if (line == string.Empty)
                    {
                        continue;
                    }
                    tokens = line.Split(',');
                    symbols.Add(new SymbolInfo(new Symbol(tokens[0], tokens[1], (enuSymbolType)int.Parse(tokens[2])), modDBUtils.DateStringToUS(tokens[3]), modDBUtils.DateStringToUS(tokens[4]), 
                        int.Parse(tokens[5]), int.Parse(tokens[6]) != 0));
                }
            }
            return symbols;
        }

        /// <summary>
        /// Rewrites the symbol's price file from scratch with rows firstIndex through lastIndex
        /// inclusive; with firstIndex 10 and lastIndex 19 it writes 10 rows after the header. If
        /// firstIndex is greater than lastIndex, only the header is written and the symbol list is
        /// left unchanged.
        /// </summary>
        public void SaveHistory(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex,
            DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, bool benchMarkSymbol)
        {
            string periodicityDesc = CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profile + @"\" + periodicityDesc;
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            string csvPath = path + @"\" + symbol + ".CSV";
            using (StreamWriter writer = new StreamWriter(csvPath, false))
            {
                writer.WriteLine("DATETIME,OPEN,HIGH,LOW,CLOSE,VOLUME");
                for (int i = firstIndex; i <= lastIndex; ++i)
                {
                    string line = string.Format("{0},{1},{2},{3},{4},{5}", modDBUtils.DateFormatToUS(dates[i]),
                        modDBUtils.NumericToUS(open[i]), modDBUtils.NumericToUS(high[i]), modDBUtils.NumericToUS(low[i]), modDBUtils.NumericToUS(close[i]), modDBUtils.NumericToUS(volume[i]));
                    writer.WriteLine(line);
                }
            }
            // Only a non-empty range is listed, with its first and last dates and its row count,
            // and each cache key is appended at most once per instance.
            if (lastIndex - firstIndex + 1 > 0)
            {
                // Country is not part of the key, so two calls that differ only in country share
                // one list row.
                string cacheKey = profile + ";" + symbol + ";" + (int)symbolType + ";" + (int)periodicity + ";" + compression;
                if (!m_cachedSymbolInfo.Contains(cacheKey))
                {
                    m_cachedSymbolInfo.Add(cacheKey);
                    string symListPath = path + @"\SymbolList.CSV";
                    using (StreamWriter writer = new StreamWriter(symListPath, true))
                    {
                        writer.WriteLine("{0},{1},{2},{3},{4},{5},{6}", symbol, country, (int)symbolType, modDBUtils.DateFormatToUS(dates[firstIndex]), modDBUtils.DateFormatToUS(dates[lastIndex]), lastIndex - firstIndex + 1, benchMarkSymbol ? 1 : 0);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the number of data rows read and fills the six arrays in file order. On a
        /// missing folder, a missing file or a header-only file it returns 0 and leaves every array
        /// null.
        /// </summary>
        public int GetHistory(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression, int numRecsToGet, out DateTime[] dates, 
            out float[] open, out float[] high, out float[] low, out float[] close, out float[] volume)
        {
            int numRecs = 0;
            dates = null;
            open = null;
            high = null;
            low = null;
            close = null;
            volume = null;
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profile + @"\" + CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
            if (!Directory.Exists(path)) return 0;
            string csvPath = path + @"\" + symbol + ".CSV";
            if (!File.Exists(csvPath)) return 0;
            using (StreamReader reader = new StreamReader(csvPath))
            {
                string[] lb = new string[] { Environment.NewLine };
                // Splits only on the line ending StreamWriter.WriteLine writes (CRLF on Windows).
                // Blank lines are dropped.
                string[] lines = reader.ReadToEnd().Split(lb, StringSplitOptions.RemoveEmptyEntries);
                // One line means only the header; with a header and three rows, lines.Length is 4
                // and numRecs becomes 3.
                if (lines.Length <= 1) return 0;
                numRecs = lines.Length - 1;
                dates = new DateTime[numRecs];
                open = new float[numRecs];
                high = new float[numRecs];
                low = new float[numRecs];
                close = new float[numRecs];
                volume = new float[numRecs];
                string[] tokens;
                for (int i = 0; i < numRecs; ++i)
                {
                    // Offset by one to skip the header line; each row needs at least six
                    // comma-separated fields or the indexing below throws.
                    tokens = lines[i + 1].Split(',');
                    dates[i] = modDBUtils.DateStringToUS(tokens[0]);
                    open[i] = modDBUtils.StringToNumericUS(tokens[1]);
                    high[i] = modDBUtils.StringToNumericUS(tokens[2]);
                    low[i] = modDBUtils.StringToNumericUS(tokens[3]);
                    close[i] = modDBUtils.StringToNumericUS(tokens[4]);
                    volume[i] = modDBUtils.StringToNumericUS(tokens[5]);
                }
            }
            return numRecs;
        }

        /// <summary>
        /// Writes one filter series to the Filters subfolder, overwriting any earlier file of the
        /// same name. The name carries what GetUserFilters parses back: symbol ABC, strategy Trend,
        /// filter Vol, block 3 and direction -1 give ABC_Trend_Filter_(Vol)_3_S.CSV, since zero
        /// maps to B, positive to L and negative to S.
        /// </summary>
        public void SaveUserFilter(string profile, string strategy, string filterName, int gaBlockId, int direction, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression, 
            int firstIndex, int lastIndex, DateTime[] dates, float[] filterData)
        {
            string periodicityDesc = CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profile + @"\" + periodicityDesc + @"\Filters";
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            string csvPath = path + @"\" + symbol + "_" + strategy + "_Filter_(" + filterName + ")_" + gaBlockId.ToString() + "_" + (direction == 0 ? "B" : (direction > 0 ? "L" : "S")) + ".CSV";
            using (StreamWriter writer = new StreamWriter(csvPath, false))
            {
                writer.WriteLine("DATETIME,VALUE");
                for (int i = firstIndex; i <= lastIndex; ++i)
                {
                    string line = string.Format("{0},{1}", modDBUtils.DateFormatToUS(dates[i]),
                        filterData[i]);
                    writer.WriteLine(line);
                }
            }
        }

        /// <summary>
        /// Loads every filter file for the symbol, rebuilding strategy, name, block id and
        /// direction from the file name and reading each value as true when it is not zero. Files
        /// whose name lacks the marker or has an empty name in parentheses, and files with no data
        /// rows, are skipped; a missing Filters folder yields an empty list.
        /// </summary>
        public List<UserFilter> GetUserFilters(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression)
        {
            List<UserFilter> userFilters = new List<UserFilter>();
            string periodicityDesc = CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
            string path = modAppUtils.UserAppPath + @"\Training\Data\" + profile + @"\" + periodicityDesc + @"\Filters";
            if (!Directory.Exists(path))
            {
                return userFilters;
            }
            int numRecs = 0;
            DateTime[] dates = null;
            bool[] data = null;

            string[] filterPaths = Directory.GetFiles(path, symbol + "_*_Filter_*.csv");
            foreach (string filterPath in filterPaths)
            {
                string filterFileName = Path.GetFileNameWithoutExtension(filterPath);
                // The index must be greater than zero, so at least one character has to come
                // before the marker.
                int filterIndex = filterFileName.IndexOf("_Filter_(", 0, StringComparison.CurrentCultureIgnoreCase);
                if (filterIndex <= 0)
                {
                    continue;
                }
                string leftPart = filterFileName.Substring(filterIndex + "_Filter_(".Length);
                int endIndex = leftPart.IndexOf(")");
                if (endIndex <= 0)
                {
                    continue;
                }
                // Token 1 of an underscore split is the strategy only when the symbol has no
                // underscore; ABC_Trend_Filter_(Vol)_3_S yields Trend.
                string strategy = filterFileName.Split('_')[1];
                string name = leftPart.Substring(0, endIndex);
                // Skips the closing parenthesis and the underscore after it: from "Vol)_3_S" this
                // leaves "3_S", which splits into block id 3 and direction S.
                string[] gaBlockAndDir = leftPart.Substring(endIndex + 2).Split('_');
                DateTime firstDate = DateTime.MinValue;
                DateTime lastDate = DateTime.MaxValue;
                numRecs = 0;
                using (StreamReader reader = new StreamReader(filterPath))
                {
                    string[] lb = new string[] { Environment.NewLine };
                    string[] lines = reader.ReadToEnd().Split(lb, StringSplitOptions.RemoveEmptyEntries);
                    if (lines.Length <= 1)
                    {
                        // Continuing from inside the using block still disposes the reader before
                        // the next file.
                        continue;
                    }
                    numRecs = lines.Length - 1;
                    dates = new DateTime[numRecs];
                    data = new bool[numRecs];
                    string[] tokens;
                    for (int i = 0; i < numRecs; ++i)
                    {
                        tokens = lines[i + 1].Split(',');
                        dates[i] = modDBUtils.DateStringToUS(tokens[0]);
                        if (i == 0) firstDate = dates[i];
                        if (i == (numRecs - 1)) lastDate = dates[i];                        
                        data[i] = modDBUtils.StringToNumericUS(tokens[1]) != 0f;
                    }
                }
                if (numRecs > 0)
                {
                    // The direction letter maps back as L to 1, S to -1 and anything else to 0.
                    // The filter spans indexes 0 to numRecs - 1, and the current time is passed
                    // in.
                    userFilters.Add(new UserFilter(name, strategy, int.Parse(gaBlockAndDir[0]), gaBlockAndDir[1] == "L" ? 1 : (gaBlockAndDir[1] == "S" ? -1 : 0), DateTime.Now, 
                                                firstDate, lastDate, 0, numRecs - 1, dates, data));
                }
            }
            return userFilters;
        }

        /// <summary>
        /// Returns null when no filter files exist. Otherwise it keeps only filters whose length
        /// equals numRecs and whose first and last dates equal firstDate and lastDate, so they line
        /// up index by index with the history; the result can still be empty when every filter is
        /// skipped.
        /// </summary>
        public Dictionary<string, CGAUserFilter> GetUserFiltersCombined(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression, DateTime firstDate, DateTime lastDate, int numRecs)
        {
            List<UserFilter> userFilters = GetUserFilters(profile, symbol, country, symbolType, periodicity, compression);
            if (userFilters.Count == 0)
            {
                return null;
            }
            Dictionary<string, CGAUserFilter> gaUserFilters = new Dictionary<string, CGAUserFilter>(StringComparer.CurrentCultureIgnoreCase);
            CGAUserFilter gaUserFilter;
            foreach (UserFilter userFilter in userFilters)
            {
                if (userFilter.FilterData.Length != numRecs || userFilter.FilterDates.Length != numRecs)
                {
                    continue;
                }
                if (userFilter.FilterDates[userFilter.FirstIndex] != firstDate || userFilter.FilterDates[userFilter.LastIndex] != lastDate)
                {
                    continue;
                }
                // Filters sharing strategy, block id and direction merge into one entry under a
                // case-insensitive key, and that entry keeps the first filter's name.
                string key = userFilter.Strategy + ";" + userFilter.GABlockId + ";" + userFilter.Direction;
                if (!gaUserFilters.TryGetValue(key, out gaUserFilter))
                {
                    gaUserFilter = new CGAUserFilter();
                    gaUserFilter.Name = userFilter.Name;
                    gaUserFilters.Add(key, gaUserFilter);
                    gaUserFilter.Strategy = userFilter.Strategy;
                    gaUserFilter.GABlockId = userFilter.GABlockId;
                    gaUserFilter.Direction = userFilter.Direction;
                    // Cloned, so the OR merge below never writes into the UserFilter's own arrays.
                    gaUserFilter.Dates = (DateTime[])userFilter.FilterDates.Clone();
                    gaUserFilter.Values = (bool[])userFilter.FilterData.Clone();
                }
                else
                {
                    // Element-wise OR: [true,false,false] merged with [false,false,true] gives
                    // [true,false,true]; both lengths were already checked against numRecs.
                    for (int i = 0; i < userFilter.FilterData.Length; ++i)
                    {
                        gaUserFilter.Values[i] = gaUserFilter.Values[i] || userFilter.FilterData[i];
                    }
                }
            }
            return gaUserFilters;
        }

        public void AddDPToCache(string profile, CNSDPBase dp)
        {
            m_dpCache.AddDP(profile, dp);
        }

        public CNSDPBase GetDPFromCache(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression)
        {
            return m_dpCache.GetDP(profile, symbol, country, symbolType, periodicity, compression);
        }

        /// <summary>
        /// Created at type initialization, which runs the constructor and so creates the data
        /// folder.
        /// </summary>
        public static new TrainingDataMgr Instance = new TrainingDataMgr();
    }
}
