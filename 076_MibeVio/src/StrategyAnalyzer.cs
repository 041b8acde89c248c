/*
 * Keeps a process-wide registry of loaded profiles and routes analysis and strategy queries to
 * each profile's strategy manager. AddProfile builds or reuses a profile, reads the enabled
 * strategies from the profile database, checks each strategy's file and license, and then loads
 * them. Analyze and AddProfile both publish the profile's objects through the module-level statics
 * in modUtilityMain for the duration of the call and reset them to null in finally blocks, whether
 * the call returns or throws. Every other query looks the profile up by name and returns a neutral
 * value (null, false, MinValue or NONE) when it is not registered.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using NSLicenseManager;
using PrilaVik;
using PelviLix;
using CallaRo;
using NSVotingEngine;
using PridaTia;
using DaldeVex;

namespace MibeVio
{
    /// <summary>
    /// Reached through the static Instance, because the constructor is private.
    /// </summary>
    public class StrategyAnalyzer : IStrategyAnalyzer
    {
        // ================================================
        // Properties
        // ================================================
        /// <summary>
        /// Create singleton instance
        /// </summary>
        public static StrategyAnalyzer Instance = new StrategyAnalyzer();

        /// <summary>
        /// Profiles by file name without extension; each Profile is disposed when it leaves the
        /// registry through Reset or RemoveProfile.
        /// </summary>
        private Dictionary<string, Profile> m_profiles;

        /// <summary>
        /// Constructor.
        /// </summary>
        private StrategyAnalyzer()
        {
            // Keys compare case-insensitively under the current culture, so "Growth" and "GROWTH"
            // refer to the same profile in every lookup, removal and rename below.
            m_profiles = new Dictionary<string, Profile>(StringComparer.CurrentCultureIgnoreCase);
        }

        /// <summary>
        /// Called to Initialize the StrategyAnalyzer object
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// Called to Terminate the Strategy Analyzer object.
        /// </summary>
        public void Terminate()
        {
            // Terminating disposes every profile and empties the registry.
            Reset();
        }

        /// <summary>
        /// Gets the list of profiles.
        /// </summary>
        /// <returns>List of profiles</returns>
        public List<Profile> Profiles
        {
            get
            {
                // ToList returns a new list, so callers can change it without touching the
                // registry, but the Profile objects in it are the live ones.
                return m_profiles.Values.ToList();
            }
        }

        /// <summary>
        /// Gets the list of profile names.
        /// </summary>
        /// <returns>List of profile names</returns>
        public List<string> ProfileNames
        {
            get
            {
                return m_profiles.Keys.ToList();
            }
        }

        /// <summary>
        /// Reset the profiles.
        /// </summary>
        public void Reset()
        {
            // Each profile is disposed before the dictionary is cleared, so no entry is dropped
            // without disposal.
            foreach (Profile p in m_profiles.Values)
            {
                p.Dispose();
            }

            m_profiles.Clear();
        }

        /// <summary>
        /// Add profile with path
        /// </summary>
        /// <param name="profilePath">Profile path</param>
        /// <returns>New or existing profile</returns>
        public Profile AddProfile(string profilePath)
        {
            // The key is the file name without folder or extension, for example
            // "Profiles\Growth.db" gives "Growth"; two paths with the same file name therefore
            // share one profile.
            string profileName = Path.GetFileNameWithoutExtension(profilePath);
            Profile profile;

            // An existing profile is reused rather than recreated, but the strategy scan below
            // still runs for it on every call.
            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                profile = new Profile(profileName, profilePath);

                m_profiles.Add(profileName, profile);
            }

            // The profile's ini and strategy manager are exposed through module-level statics
            // until the finally block resets them to null.
            modUtilityMain.goProfileIni = profile.ProfileIni;
            modUtilityMain.goVote = profile.StrategyManager;
            // SecurityProtocol is process-wide, so this enables TLS 1.0, 1.1 and 1.2 for all later
            // web requests in the process, and it is set again on each call.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            LicenseManager licenseManager;
            // Declared outside the loop and passed by ref, so ProductNameByPath refills these for
            // each strategy row.
            int productId = 0;
            string productVersion = string.Empty;

            try
            {
                // The profile path is opened as a JET data source; the connection is disposed even
                // if reading fails.
                using (CADOConnection aConnection = new CADOConnection(CADOConnection.FormatDSNJET(profilePath)))
                {
                    aConnection.Open();

                    // Only rows in the Strategies section whose DataBoolean is non-zero are
                    // returned, so strategies flagged off in the database are never added.
                    string sqlStatement = "SELECT [Item] As [Strategy] FROM [Ini] WHERE [Section] = 'Strategies' AND [DataBoolean] <> 0";

                    using (var dataTable = aConnection.GetDataTable(sqlStatement, "Ini"))
                    {
                        foreach (DataRow row in dataTable.Rows)
                        {
                            // Strategy files are looked up under the user app folder as
                            // Strategies\<name>.ots; rows with no such file are skipped without a
                            // log entry.
                            string strategyPath = modAppUtils.UserAppPath + "\\Strategies\\" + row.Field<string>("Strategy") + ".ots";
                            bool hasLicense = false;

                            if (File.Exists(strategyPath))
                            {
                                licenseManager = new LicenseManager();
                                // ProductNameByPath is given the profile path, not the strategy
                                // path, so each row repeats the same lookup.
                                hasLicense = licenseManager.ProductNameByPath(profilePath, ref productId, ref productVersion);

                                // A strategy is added when no product is found or when the key
                                // check passes; only a found product with a failing key check is
                                // logged and skipped.
                                if (!hasLicense || licenseManager.CheckLicenseKey(productId, productVersion))
                                {
                                    // The third argument is read from the EnabledStrategies
                                    // section of the profile ini, defaulting to true when the
                                    // entry is missing.
                                    profile.AddStrategy(row.Field<string>("Strategy"), strategyPath, profile.ProfileIni.LoadData("EnabledStrategies", row.Field<string>("Strategy"), true));
                                }
                                else
                                {
                                    modOTError.Log("Strategy {0} not loaded.  License key not valid.", Path.GetFileNameWithoutExtension(strategyPath));
                                }
                            }
                        }
                    }
                }

                // Runs once, after every qualifying strategy has been added.
                profile.LoadStrategies();

                // Because of ToUpper, any casing of the prefix qualifies, for example "Ft Patterns
                // Weekly".
                if (profile.Name.ToUpper().StartsWith("FT PATTERNS"))
                {
                    profile.EnableSystemsByTerm();
                }

                // The profile is returned even when no strategy passed the checks; if the database
                // step throws, the exception propagates and the profile stays registered.
                return profile;
            }
            finally
            {
                modUtilityMain.goProfileIni = null;
                modUtilityMain.goVote = null;
            }
        }

        /// <summary>
        /// Remove profile with name
        /// </summary>
        /// <param name="profileName">Profile name</param>
        public void RemoveProfile(string profileName)
        {
            // An unknown name does nothing; a known profile is disposed before its key is removed.
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                // false
            }
            else
            {
                profile.Dispose();
                m_profiles.Remove(profileName);
            }
        }

        /// <summary>
        /// Rename profile
        /// </summary>
        /// <param name="oldProfileName">Old profile name</param>
        /// <param name="newProfileName">New profile name</param>
        public void RenameProfile(string oldProfileName, string newProfileName)
        {
            // The same Profile object is moved to the new key with its Name updated, so references
            // to it that callers already hold stay valid; an unknown old name does nothing.
            Profile profile;

            if (!m_profiles.TryGetValue(oldProfileName, out profile))
            {
                // false
            }
            else
            {
                m_profiles.Remove(oldProfileName);
                profile.Name = newProfileName;
                m_profiles.Add(newProfileName, profile);
            }
        }

        /// <summary>
        /// Important that VB initialize strategies in this object prior
        /// to this call.  Not at all happy with the way this works.
        /// </summary>
        /// <param name="profilePath"></param>
        public void EndAddStrategiesOld(string profilePath)
        {
            // The profile is found by the file name of profilePath, as in AddProfile, and its
            // strategy manager reloads in Analysis mode.
            string profileName = Path.GetFileNameWithoutExtension(profilePath);
            Profile profile;
  
            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                // false
            }
            else
            {
                profile.StrategyManager.LoadStrategies(profilePath, enuProfileMode.Analysis, null, false);
            }
        }

        /// <summary>
        /// Has this profile been added to the strategy analyzer
        /// </summary>
        /// <param name="profileName">Name of the profile</param>
        /// <returns>true if profile exists</returns>
        public bool ProfileExists(string profileName)
        {
            // Matches names case-insensitively, as the dictionary comparer does.
            return m_profiles.ContainsKey(profileName);
        }

        /// <summary>
        /// Attempt to get a profile
        /// </summary>
        /// <param name="profileName">profile to search for</param>
        /// <param name="profile">profile</param>
        /// <returns>true if profile eixists</returns>
        public bool TryGetProfile(string profileName, out Profile profile)
        {
            return m_profiles.TryGetValue(profileName, out profile);
        }

        /// <summary>
        /// Get the whole name of the strategy from the partial name
        /// </summary>
        /// <param name="profileName">the profile name</param>
        /// <param name="strategy">partial name of strategy</param>
        /// <param name="fullStrategy">whole name of strategy</param>
        /// <returns></returns>
        public bool ProfileStrategyExists(string profileName, string strategy, out string fullStrategy)
        {
            // fullStrategy stays empty whenever the method returns false.
            fullStrategy = string.Empty;
            Profile profile;

            if (m_profiles.TryGetValue(profileName, out profile))
            {
                // An exact key match is tried first and returned as given.
                if (profile.Strategies.ContainsKey(strategy))
                {
                    fullStrategy = strategy;
                    return true;
                }
                else
                {
                    int sysUniqueID;

                    // A prefix search only runs for text that parses as an integer; for example
                    // "12" matches "12 Breakout", while a non-numeric partial name never matches.
                    if (int.TryParse(strategy, out sysUniqueID))
                    {
                        // The first strategy in the order Strategies.Values yields wins, so "12"
                        // could also match a name beginning "123".
                        foreach (Strategy strat in profile.Strategies.Values)
                        {
                            if (strat.Name.StartsWith(strategy))
                            {
                                fullStrategy = strat.Name;
                                return true;
                            }
                        }
                    }

                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Analyze data, using a blank strategy name means analyze all strategies
        /// </summary>
        /// <param name="profileName">profile name</param>
        /// <param name="strategy">strategy name</param>
        /// <param name="enabledStrategies">indicates whether or not strategies are enabled</param>
        /// <param name="dp">data</param>
        /// <param name="trainingPass">the pass</param>
        /// <param name="analyzeSettings">analysis settings</param>
        public CVotingSignalsBase Analyze(string profileName, string strategy, HashSet<string> enabledStrategies, CNSDPBase dp,
            enuNeuralNetworkPass trainingPass, TypeAnalyzeSettings analyzeSettings)
        {
            // Both signal references start null and are filled through ref by the strategy
            // manager.
            CVotingSignalsBase signals = null;
            CVotingSignalsBase signalsSource = null;
            Profile profile;
            CSymbol symObj = new CSymbol();

            // An unknown profile returns null without touching the module-level statics.
            if (m_profiles.TryGetValue(profileName, out profile))
            {
                // The statics are set before the analysis and reset to null in the finally block,
                // so anything the analysis calls sees this profile only during the call.
                modUtilityMain.goProfile = profile.ProfileObj;
                modUtilityMain.goProfileIni = profile.ProfileIni;
                modUtilityMain.goVote = profile.StrategyManager;
                analyzeSettings.nPass = trainingPass;

                try
                {
                    // Analysis is always restricted to enabled strategies, with the list set
                    // below.
                    analyzeSettings.nAnalyzedStrategies = enuAnalyzedStrategies.Enabled;

                    // A named strategy is analyzed alone; enabledStrategies is only read when
                    // strategy is empty.
                    if (strategy != string.Empty)
                    {
                        analyzeSettings.asStrategies = new string[] { strategy };
                    }
                    else
                    {
                        // Names not present in the profile are dropped, for example {A, B, Z}
                        // against a profile holding A and B gives [A, B].
                        List<string> strategies = new List<string>();

                        foreach (string enabledStrategy in enabledStrategies)
                        {
                            if (profile.Strategies.ContainsKey(enabledStrategy))
                            {
                                strategies.Add(enabledStrategy);
                            }
                        }

                        analyzeSettings.asStrategies = strategies.ToArray();
                    }

                    // The training, validation and test passes ignore dp and pass Daily with
                    // compression 1; every other pass reads its bars from dp, so dp must not be
                    // null there.
                    switch (trainingPass)
                    {
                        case enuNeuralNetworkPass.Training:
                        case enuNeuralNetworkPass.Validate:
                        case enuNeuralNetworkPass.Test:
                            {
                                // Get the data from profile.db
                                profile.StrategyManager.Analyze(null, enuPeriodicity.Daily, 1, 0, 0, false, ref analyzeSettings, symObj, null, ref signals, ref signalsSource);

                                // In these passes the full signal set is returned even when a
                                // single strategy was named.
                                return signals;
                            }

                        // The range passed is 0 to dp.NumRec, so every record in dp is analyzed.
                        default:
                            {
                                analyzeSettings.nPass = trainingPass;

                                // Initialize the symbol object on the dp
                                symObj.Initialize(dp.Symbol, dp.Country, dp.Exchange, dp.SymbolType, "StrategyAnalyzer");

                                // Get the data from the dp
                                profile.StrategyManager.Analyze(dp, dp.Periodicity, dp.Compression, 0, dp.NumRec, false, ref analyzeSettings, symObj, null, ref signals, ref signalsSource);

                                // For a named strategy, only that strategy's part of the result is
                                // returned.
                                if (strategy != string.Empty)
                                {
                                    signals = signals.GetStrategySignals(strategy);
                                }

                                return signals;
                            }
                    }
                }
                finally
                {
                    modUtilityMain.goProfile = null;
                    modUtilityMain.goProfileIni = null;
                    modUtilityMain.goVote = null;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns DateTime.MinValue for an unknown profile.
        /// </summary>
        public DateTime ProfileLastTrained(string profileName)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return DateTime.MinValue;
            }

            return profile.LastTrained();
        }

        /// <summary>
        /// samplesCollected is reset first so it is false for an unknown profile; the sample counts
        /// from the profile are discarded.
        /// </summary>
        public bool KBExists(string profileName, out bool samplesCollected, bool setReRun)
        {
            samplesCollected = false;
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return false;
            }

            int samples, incompleteSamples;

            return profile.KBExists(out samplesCollected, out samples, out incompleteSamples, setReRun);
        }

        /// <summary>
        /// Reset the genetic algorithm settings
        /// </summary>
        /// <param name="profileName"></param>
        /// <param name="strategyName"></param>
        public void ResetGA(string profileName, string strategyName)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return;
            }

            // An empty strategyName resets every strategy; otherwise string.Compare selects a
            // case-sensitive match, unlike the case-insensitive profile lookup.
            foreach (Strategy strategy in profile.Strategies.Values)
            {
                // If a specific strategy was not specified, do all
                if (strategyName != string.Empty && string.Compare(strategy.Name, strategyName) != 0)
                {
                    continue;
                }

                // Get a CStrategyMain object
                CStrategyMain sysMain = (CStrategyMain)profile.StrategyManager.GetStrategyByUniqueId(strategy.Name);

                // Strategies the manager does not find by this name are skipped.
                if (sysMain == null)
                {
                    continue;
                }

                sysMain.ResetGAData();
            }
        }

        /// <summary>
        /// Returns enuAITrain.NONE for an unknown profile.
        /// </summary>
        public enuAITrain TrainableStatus(string profileName)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return enuAITrain.NONE;
            }

            return profile.StrategyManager.Trainable;
        }

        /// <summary>
        /// Get the TradePlanBlock object for this strategy
        /// </summary>
        /// <param name="profileName">name of profile</param>
        /// <param name="strategyName">name of strategy</param>
        /// <returns>TradePlanBlock, or null</returns>
        public CBlockTradePlans GetStrategyTradePlanBlock(string profileName, string strategyName)
        {
            // Returns null both for an unknown profile and for a strategy that the manager does
            // not find.
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return null;
            }

            // Get a CStrategyMain object
            CStrategyMain sysMain = (CStrategyMain)profile.StrategyManager.GetStrategyByUniqueId(strategyName);

            if (sysMain == null)
            {
                return null;
            }

            return sysMain.GetTradePlansBlock();
        }

        /// <summary>
        /// Returns null for an unknown profile.
        /// </summary>
        public CStrategyManager GetStrategyManager(string profileName)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return null;
            }

            return profile.StrategyManager;
        }

        /// <summary>
        /// Casting a null result gives null, so a missing strategy also yields null; an object of
        /// another type makes the cast throw.
        /// </summary>
        public CStrategyMain GetStrategyMain(string profileName, string strategy)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return null;
            }

            return (CStrategyMain)profile.StrategyManager.GetStrategyByUniqueId(strategy);
        }

        /// <summary>
        /// Returns null when either the profile or the strategy is missing, so callers must check
        /// the result before iterating it.
        /// </summary>
        public List<CBlockGASignals> GetStrategyGASignalsBlocks(string profileName, string strategyName)
        {
            Profile profile;

            if (!m_profiles.TryGetValue(profileName, out profile))
            {
                return null;
            }

            CStrategyMain sysMain = (CStrategyMain)profile.StrategyManager.GetStrategyByUniqueId(strategyName);

            if (sysMain == null)
            {
                return null;
            }

            return sysMain.GetGASignalsBlocks();
        }
    }
}
