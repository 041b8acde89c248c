/*
 * Loads one profile file, which is read both as an ini store and as a JET database, and keeps its
 * strategies by name alongside a strategy manager that holds the loaded strategy objects. The
 * constructor opens the ini, loads the profile object's settings and adds each period in use from
 * the database. AddStrategy registers strategies, LoadStrategies loads them and marks the profile
 * as GA when any has GA signal blocks, and LoadSettings must come after it for signals accuracy to
 * reach those blocks. Most other members read or write ini keys on every access, and several apply
 * a setting to every strategy the manager resolves by name.
 */
using CallaRo;
using DaldeVex;
using System;
using PelviLix;
using NSVotingEngine;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Linq;

namespace MibeVio
{
    public class Profile : IDisposable
    {
        string m_name;
        string m_path;
        bool m_hasExits;
        bool m_GAProfile;
        bool m_GAFirstVersion;
        /// <summary>
        /// Keyed by strategy name, compared case-insensitively in the current culture, so names
        /// differing only in case collide.
        /// </summary>
        Dictionary<string, Strategy> m_strategies;
        HashSet<string> m_enabledStrategies;
        CIni m_profileIni;
        CProfile m_profileObj;
        NSVotingEngine.CStrategyManager m_strategyManager;
        /// <summary>
        /// Cached copy of the stored accuracy, set only by LoadSettings and SaveSignalsAccuracy.
        /// </summary>
        int m_signalsAccuracy;

        public Profile(string name, string path)
        {
            m_name = name;
            m_path = path;
            // Always true: nothing else writes it.
            m_hasExits = true;
            m_strategies = new Dictionary<string, Strategy>(StringComparer.CurrentCultureIgnoreCase);
            m_enabledStrategies = new HashSet<string>();
            m_profileIni = new CIni(path, "Ini");
            // A missing version key reads as 0 and so counts as a first version, as do versions 1
            // and 2; SetSignalsAccuracy then skips the GA blocks.
            m_GAFirstVersion = m_profileIni.LoadData("Norverix", "Version", 0) <= 2;

            m_profileObj = new CProfile();
            m_profileObj.Name = System.IO.Path.GetFileNameWithoutExtension(path);
            m_profileObj.SetProfileIni(m_profileIni);
            m_profileObj.LoadAnalysisSettings();
            m_profileObj.LoadTestSettings();
            m_profileObj.LoadPeriods(false);

            m_strategyManager = new CStrategyManager();
            // The profile path is also opened as a JET database to read its period table.
            using (CADOConnection dbCon = new CADOConnection(CADOConnection.FormatDSNJET(path)))
            {
                dbCon.Open();
                string query = "SELECT * FROM [PeriodSettings] WHERE [Use] <> 0";
                using (DataTable dtCurPeriods = dbCon.GetDataTable(query, "PeriodSettings"))
                {
                    // Each row with a non-zero Use flag becomes a period; Field<Int16> throws if
                    // Periodicity or Compression is null or not a 16-bit integer.
                    foreach (DataRow row in dtCurPeriods.Rows)
                        m_strategyManager.AddPeriod(new CPeriod((enuPeriodicity)row.Field<Int16>("Periodicity"),
                            row.Field<Int16>("Compression")));
                }
            }
        }

        public void LoadSettings(int defaultSignalsAccuracy)
        {
            // The key carries a trailing space, as does the one SaveSignalsAccuracy writes, so
            // both must stay identical. SignalsAccuracySet holds the value last applied to the GA
            // blocks, -1 if never, so a changed stored value is reapplied: stored 70 and applied
            // 65 gives SetSignalsAccuracy(70). That call does nothing unless LoadStrategies has
            // already marked a GA profile.
            m_signalsAccuracy = m_profileIni.LoadData("BrivaNo", "SignalsAccuracy ", defaultSignalsAccuracy);
            int signalsAccuracySet = m_profileIni.LoadData("BrivaNo", "SignalsAccuracySet", -1);
            if (signalsAccuracySet != m_signalsAccuracy)
            {
                SetSignalsAccuracy(m_signalsAccuracy);
            }
        }

        public void LoadStrategies()
        {
            // Strategies are then looked up by name as unique id and names missing from the
            // manager are skipped; the search stops at the first strategy with at least one GA
            // signals block.
            m_strategyManager.LoadStrategies(m_path, enuProfileMode.Runtime, null, false);

            m_GAProfile = false;
            foreach (Strategy strategy in m_strategies.Values)
            {
                CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                if (strategyMain == null)
                    continue;

                List<NSVotingEngine.CBlockGASignals> GAsignalsBlocks = strategyMain.GetGASignalsBlocks();
                if (GAsignalsBlocks.Count > 0)
                {
                    m_GAProfile = true;
                    break;
                }
            }
        }

        public string Name
        {
            get{return m_name;}
            set { m_name = value; }
        }
        public string Path
        {
            get { return m_path; }
            set { m_path = value; }
        }
        public Boolean HasExits
        {
            get { return m_hasExits; }
        }
        public bool GAProfile
        {
            get { return m_GAProfile;  }
        }
        public bool GAFirstVersion
        {
            get { return m_GAFirstVersion; }
        }
        public CProfile ProfileObj
        {
            get { return m_profileObj; }
        }
        public CIni ProfileIni
        {
            get { return m_profileIni; }
        }
        public CStrategyManager StrategyManager
        {
            get { return m_strategyManager; }
        }

        public Dictionary<string,Strategy> Strategies
        {
            get { return m_strategies; }
        }

        /// <summary>
        /// Read from and written to the ini on every access; nothing is cached, and a missing key
        /// reads as 0.
        /// </summary>
        public float TrainingHitRate
        {
            get 
            {
                return m_profileIni.LoadData("Training", "HitRate", (float)0); 
            }
            set
            {
                m_profileIni.SaveData("Training", "HitRate", value);
            }
        }
        public string TrainingHitRateString
        {
            get
            {
                float hitRate = TrainingHitRate;
                // 0 stands for no result, since a missing key reads as 0. Math.Round uses banker's
                // rounding, so 62.5 gives "62%" and 63.6 gives "64%"; the number is formatted with
                // the current culture.
                if (hitRate == 0)
                    return "NA";
                return "" + Math.Round(hitRate, 0) + "%";
            }
        }

        public int GATotalIterations
        {
            get
            {
                return m_profileIni.LoadData("Training", "TotalIterations", (int)0);
            }
            set
            {
                m_profileIni.SaveData("Training", "TotalIterations", value);
            }
        }

        public float TrainingAvgPPT
        {
            get
            {
                return m_profileIni.LoadData("Training", "AvgPPT", (float)0);
            }
            set
            {
                m_profileIni.SaveData("Training", "AvgPPT", value);
            }
        }
        public string TrainingAvgPPTString
        {
            get
            {
                float avgPPT = TrainingAvgPPT;
                if (avgPPT == 0)
                    return "NA";
                // Rounded to one decimal with banker's rounding: 1.25 gives "1.2%"; 0 or a missing
                // key gives "NA".
                return "" + Math.Round(avgPPT, 1) + "%";
            }
        }

        /// <summary>
        /// Returns the latest of the training time and ini time reported by any GA block of any
        /// resolved strategy, or DateTime.MinValue when there are none.
        /// </summary>
        public DateTime LastTrained()
        {
            DateTime lastTrainingTime = DateTime.MinValue;
            DateTime curTrainingTime = DateTime.MinValue;
            DateTime iniTime = DateTime.MinValue;
            List<NSVotingEngine.CBlockGASignals> GAsignalsBlocks;
            foreach (Strategy strategy in m_strategies.Values)
            {
                CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                if (strategyMain == null)
                    continue;

                GAsignalsBlocks = strategyMain.GetGASignalsBlocks();
                foreach(CBlockGASignals block in GAsignalsBlocks)
                {
                    block.GetGAInfo(strategy.Path, ref curTrainingTime, ref iniTime);
                    if (curTrainingTime > lastTrainingTime)
                        lastTrainingTime = curTrainingTime;
                    if (iniTime > lastTrainingTime)
                        lastTrainingTime = iniTime;
                }
            }
            return lastTrainingTime;
        }

        /// <summary>
        /// Returns true if any GA block reports a knowledge base, and sets samplesCollected if any
        /// block has samples. The long minimum covers only blocks running for LongTerm or All, the
        /// short one only ShortTerm or All, and each stays Int32.MaxValue with no such block: an
        /// All block at 80 long and 40 short plus a LongTerm block at 120 gives 80 and 40.
        /// </summary>
        public bool KBExists(out bool samplesCollected, out int minCurIterationsLong, out int minCurIterationsShort, bool setReRun)
        {
            bool result = false;
            samplesCollected = false;
            minCurIterationsLong = Int32.MaxValue;
            minCurIterationsShort = Int32.MaxValue;
            List<NSVotingEngine.CBlockGASignals> GAsignalsBlocks;

            int curIterationsLong = 0;
            int curIterationsShort = 0;
            foreach (Strategy strategy in m_strategies.Values)
            {
                CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                if (strategyMain == null)
                    continue;

                GAsignalsBlocks = strategyMain.GetGASignalsBlocks();
                foreach (CBlockGASignals block in GAsignalsBlocks)
                {
                    bool samplesCollected1 = false;
                    bool res = block.KBExists(ref samplesCollected1, ref curIterationsLong, ref curIterationsShort);
                    if (block.RunFor == CGeneticAlgorithm.enuRunFor.LongTerm || block.RunFor == CGeneticAlgorithm.enuRunFor.All)
                    {
                        if (curIterationsLong < minCurIterationsLong)
                            minCurIterationsLong = curIterationsLong;
                    }
                    if (block.RunFor == CGeneticAlgorithm.enuRunFor.ShortTerm || block.RunFor == CGeneticAlgorithm.enuRunFor.All)
                    {
                        if (curIterationsShort < minCurIterationsShort)
                            minCurIterationsShort = curIterationsShort;
                    }

                    result |= res;
                    samplesCollected |= samplesCollected1;
                    // With setReRun, only blocks having both a knowledge base and samples get the
                    // rerun flag.
                    if (setReRun && res && samplesCollected1)
                    {
                        block.SetRerunFlag(true);
                    }
                }
            }
            return result;
        }

        public void AddStrategy(string strategyName, string strategyPath, bool enabled)
        {
            lock (m_strategies)
            {
                Strategy newStrategy = new Strategy(strategyName, strategyPath);
                newStrategy.Enabled = enabled;
                // Dictionary.Add throws ArgumentException for a name already present, ignoring
                // case, and the strategy then never reaches the manager.
                m_strategies.Add(strategyName, newStrategy);
            }

            // The manager add runs outside the lock.
            m_strategyManager.AddStrategy(strategyPath, false);
        }

        public HashSet<string> GetEnabledStrategies()
        {
            // Returns a new set, compared ordinally and ignoring case, so callers may change it
            // without touching the profile.
            HashSet<string> enabledStrategies = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (Strategy strategy in m_strategies.Values)
            {
                if (strategy.Enabled) 
                {
                    enabledStrategies.Add(strategy.Name);
                }
            }
            return enabledStrategies;
        }

        public void EnableStrategy(string strategyName, bool enable)
        {
            lock (m_strategies)
            {
                Strategy strategy;
                // An unknown name returns early and nothing is written; otherwise the flag is
                // saved in the EnabledStrategies section under the strategy name.
                if (!m_strategies.TryGetValue(strategyName, out strategy))
                {
                    // Strategy not in profile
                    return;
                }

                strategy.Enabled = enable;
            }
            m_profileIni.SaveData("EnabledStrategies", strategyName, enable);
        }
        
        public int GetSignalsDirection()
        {
            int direction = m_profileIni.LoadData("Signals", "Direction", (int)99999);
            // 99999 marks a missing key; the direction is then derived and saved, so later calls
            // return the stored value without looking at the strategies again.
            if (direction == 99999)
            {
                int totalStrategies = 0;
                int longStrategies = 0;
                int shortStrategies = 0;
                int doubleStrategies = 0;

                foreach (Strategy strategy in m_strategies.Values)
                {
                    CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                    if (strategyMain == null)
                        continue;

                    CallaRo.ITradePlan.enuEntryType entryType = strategyMain.GetTradePlansBlock().GetEntryType();
                    switch (entryType)
                    {
                        case ITradePlan.enuEntryType.OpenLongOnly: longStrategies++; break;
                        case ITradePlan.enuEntryType.OpenShortOnly: shortStrategies++; break;
                        case ITradePlan.enuEntryType.OpenLongAndOpenShort: doubleStrategies++; break;

                    }
                    totalStrategies++;
                }
                // 1 when every resolved strategy opens longs only, -1 when every one opens shorts
                // only, otherwise 0: two long-only and one opening both gives 0. With no resolved
                // strategies both counts are 0, so the result is 1.
                if (totalStrategies == longStrategies)
                    direction = 1;
                else if (totalStrategies == shortStrategies)
                    direction = -1;
                else
                    direction = 0;

                m_profileIni.SaveData("Signals", "Direction", direction);
            }
            return direction;
        }
        public void SetSignalsDirection(int signalsDirection)
        {
            lock (m_strategies)
            {
                // 1 maps to long only, -1 to short only, and any other value to both.
                CallaRo.ITradePlan.enuEntryType entryType =
                    ( signalsDirection == 1 ? CallaRo.ITradePlan.enuEntryType.OpenLongOnly :
                        (signalsDirection == -1 ? CallaRo.ITradePlan.enuEntryType.OpenShortOnly : 
                            CallaRo.ITradePlan.enuEntryType.OpenLongAndOpenShort ));
                foreach (Strategy strategy in m_strategies.Values)
                {
                    CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                    if (strategyMain == null)
                        continue;

                    strategyMain.GetTradePlansBlock().SetEntryType(entryType);
                }
            }
            // Once saved, GetSignalsDirection returns this value instead of deriving one.
            m_profileIni.SaveData("Signals", "Direction", signalsDirection);

        }

        public int SignalsAccuracy
        {
            get{return m_signalsAccuracy;}
        }
        /// <summary>
        /// Updates the cache, persists under the trailing-space key that LoadSettings reads, then
        /// applies the value to the GA blocks.
        /// </summary>
        public void SaveSignalsAccuracy(int signalsAccuracy)
        {
            m_signalsAccuracy = signalsAccuracy;
            m_profileIni.SaveData("BrivaNo", "SignalsAccuracy ", signalsAccuracy);
            SetSignalsAccuracy(signalsAccuracy);
        }
        public void SetSignalsAccuracy(int signalsAccuracy)
        {
            // For a non-GA or first-version profile nothing is applied or recorded, so
            // SignalsAccuracySet keeps its old value and LoadSettings tries again on the next
            // load.
            if (!m_GAProfile || m_GAFirstVersion)
                return;

            List<NSVotingEngine.CBlockGASignals> GAsignalsBlocks;
            foreach (Strategy strategy in m_strategies.Values)
            {
                CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                if (strategyMain == null)
                    continue;

                GAsignalsBlocks = strategyMain.GetGASignalsBlocks();
                foreach (CBlockGASignals block in GAsignalsBlocks)
                {
                    block.SetCustomMinHitRate(signalsAccuracy);
                }
            }
            // Records the applied value so LoadSettings can tell whether the stored accuracy still
            // needs applying.
            m_profileIni.SaveData("BrivaNo", "SignalsAccuracySet", signalsAccuracy);
        }

        /// <summary>
        /// Turns the floating forward test on and the floating backtest off and writes the fixed
        /// start and end dates, then reloads test settings so the profile object picks up the new
        /// values.
        /// </summary>
        public void SetTrainingPeriod(DateTime startDate, DateTime endDate)
        {
            m_profileIni.SaveData("Time Periods", "FloatingForwardTest", true);
            m_profileIni.SaveData("Time Periods", "FloatingBacktest", false);
            m_profileIni.SaveData("Time Periods", "FixedStartDate", startDate);
            m_profileIni.SaveData("Time Periods", "FixedEndDate", endDate);

            m_profileObj.LoadTestSettings();
        }

        public double GetStrategyHR(string strategy)
        {
            // Stats live in the section named by the strategy plus "_Stats"; a missing value reads
            // as 0 and the result is rounded to two decimals.
            return Math.Round(m_profileIni.LoadData(strategy + "_Stats", "HR", (double)0), 2);
        }
        public void SetStrategyHR(string strategy, double hr)
        {
            m_profileIni.SaveData(strategy + "_Stats", "HR", hr);
        }
        public string GetStrategyHRString(string strategy)
        {
            // Unlike GetStrategyHR this reads the unrounded value; 0 gives "NA", otherwise a whole
            // percent with banker's rounding.
            double hr = m_profileIni.LoadData(strategy + "_Stats", "HR", (double)0);
            if (hr == 0)
                return "NA";
            return "" + Math.Round(hr, 0) + "%";
        }
        public double GetStrategyPPT(string strategy)
        {
            return Math.Round(m_profileIni.LoadData(strategy + "_Stats", "PPT", (double)0), 2);
        }
        public string GetStrategyPPTString(string strategy)
        {
            double ppt = m_profileIni.LoadData(strategy + "_Stats", "PPT", (double)0);
            if (ppt == 0)
                return "NA";
            return "" + Math.Round(ppt, 1) + "%";
        }
        public void SetStrategyPPT(string strategy, double ppt)
        {
            m_profileIni.SaveData(strategy + "_Stats", "PPT", ppt);
        }

        public bool GetStrategyEnabledLongTerm(string strategy, bool defaultSetting)
        {
            // The section is the strategy plus "_Settings", or plus "_DefaultSettings" when
            // defaultSetting is true: "Alpha" gives "Alpha_DefaultSettings". A missing key means
            // enabled.
            return m_profileIni.LoadData(strategy + "_" + (defaultSetting ? "Default" : string.Empty) + "Settings", "LongTerm", (bool) true);
        }
        public bool GetStrategyEnabledMediumTerm(string strategy, bool defaultSetting)
        {
            return m_profileIni.LoadData(strategy + "_" + (defaultSetting ? "Default" : string.Empty) + "Settings", "MediumTerm", (bool)true);
        }
        public bool GetStrategyEnabledShortTerm(string strategy, bool defaultSetting)
        {
            return m_profileIni.LoadData(strategy + "_" + (defaultSetting ? "Default" : string.Empty)+"Settings", "ShortTerm", (bool)true);
        }
        public void SetStrategyEnabledLongTerm(string strategy, bool defaultSetting, bool enabled)
        {
            m_profileIni.SaveData(strategy + "_" + (defaultSetting ? "Default" : string.Empty) + "Settings", "LongTerm", enabled);
        }
        public void SetStrategyEnabledMediumTerm(string strategy, bool defaultSetting, bool enabled)
        {
            m_profileIni.SaveData(strategy + "_" + (defaultSetting ? "Default" : string.Empty) + "Settings", "MediumTerm", enabled);
        }
        public void SetStrategyEnabledShortTerm(string strategy, bool defaultSetting, bool enabled)
        {
            m_profileIni.SaveData(strategy + "_" + (defaultSetting ? "Default" : string.Empty) + "Settings", "ShortTerm", enabled);
        }
        public void EnableSystemsByTerm()
        {
            List<CBlockSystemTesting> syteemBlocks;
            foreach (Strategy strategy in m_strategies.Values)
            {
                CStrategyMain strategyMain = (CStrategyMain)m_strategyManager.GetStrategyByUniqueId(strategy.Name);
                if (strategyMain == null)
                    continue;

                syteemBlocks = strategyMain.GetSystemsBlocks();
                foreach (CBlockSystemTesting block in syteemBlocks)
                {
                    // Arguments go in short, medium, long order, and always come from the
                    // non-default settings.
                    block.EnableSystemsByTerm(GetStrategyEnabledShortTerm(strategy.Name, false),
                        GetStrategyEnabledMediumTerm(strategy.Name, false),
                        GetStrategyEnabledLongTerm(strategy.Name, false));
                }
            }
        }

        /// <summary>
        /// Copies values already rounded to two decimals to the new name; the old section is left
        /// in place.
        /// </summary>
        public void RenameStrategyStats(string oldStrategy, string newStrategy)
        {
            SetStrategyHR(newStrategy, GetStrategyHR(oldStrategy));
            SetStrategyPPT(newStrategy, GetStrategyPPT(oldStrategy));
        }

        /// <summary>
        /// The manager is reset before the ini and profile object are released; afterwards
        /// StrategyManager, ProfileObj and ProfileIni return null.
        /// </summary>
        public void Dispose()
        {
            if (m_strategyManager != null)
            {
                m_strategyManager.Reset();
                m_strategyManager = null;
            }
            DisposeDatabases();
        }
        /// <summary>
        /// Releases the profile object before the ini it was given; each is nulled, so a second
        /// call does nothing.
        /// </summary>
        public void DisposeDatabases()
        {
            if (m_profileObj != null)
            {
                m_profileObj.Dispose();
                m_profileObj = null;
            }
            if (m_profileIni != null)
            {
                m_profileIni.Dispose();
                m_profileIni = null;
            }
        }
        /// <summary>
        /// Reopens both over m_path; unlike the constructor it loads no analysis, test or period
        /// settings into the new profile object and leaves the strategy manager as it is.
        /// </summary>
        public void AcquireDatabases()
        {
            DisposeDatabases();
            m_profileIni = new CIni(m_path, "Ini");
            m_profileObj = new CProfile();
            m_profileObj.Name = System.IO.Path.GetFileNameWithoutExtension(m_path);
            m_profileObj.SetProfileIni(m_profileIni);
        }
    }
}
