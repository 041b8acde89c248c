/*
 * Runs genetic-algorithm training for one profile over the symbols an IDataProvider lists. It then
 * reruns analysis to save orders and records hit-rate and profit statistics on the profile. Train
 * swaps in the given data provider, caches benchmark histories and calls TrainOnce one or more
 * times. TrainOnce drives the analyzer's init, per-symbol begin, end and train passes and returns
 * each symbol's data with its merged filters, which Train then analyzes against a rebuilt results
 * database. Progress and cancellation go through the shared modMain.goProcess, and the finally
 * blocks restore the provider and call trainingComplete.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using CallaRo;
using NSVotingEngine;

namespace MibeVio
{
    internal class TrainingMgr
    {
        /// <summary>
        /// Keeps a symbol's data object together with the filters merged for it in TrainOnce, so
        /// the statistics pass reuses them without reading files again.
        /// </summary>
        private class DPFilterPair
        {
            public CDP DP;
            public Dictionary<string, CGAUserFilter> UserGAFilters;
            public DPFilterPair(CDP dp, Dictionary<string, CGAUserFilter> userGAFilters)
            {
                DP = dp;
                UserGAFilters = userGAFilters;
            }
        }

        protected TrainingMgr()
        {
        }

        /// <summary>
        /// Phases run in a fixed order: benchmark loading, one or more TrainOnce passes, then
        /// per-symbol analysis and statistics. Leaving by return or by exception still restores the
        /// data provider and calls trainingComplete.
        /// </summary>
        public void Train(IStrategyAnalyzer strategyAnalyzer, IDataProvider dataProvider, string profileName, HashSet<string> strategiesToTrain, enuPeriodicity periodicity, short compression, int numBars, bool continuousTraining, Control parentControl, Label lblStatus, Action trainingComplete)
        {
            CDP dp;
            DateTime[] dates = null;
            float[] open = null;
            float[] high = null;
            float[] low = null;
            float[] close = null;
            float[] volume = null;
            int numRecs;
            TypeAnalyzeSettings analyzeSettings;
            analyzeSettings = default(TypeAnalyzeSettings);
            List<DPFilterPair> symbolsToAnalyze = null;
            // Saved so the outer finally can put the global provider back after it is replaced
            // with dataProvider below.
            IDataProvider origDP = OTDataMgr.Instance.DataProvider;
            lblStatus.Visible = true;
            lblStatus.Text = "BrivaNo is currently calculating\nall indicator values for:\n\n" + profileName;
            try
            {
                Profile profile;
                StrategyAnalyzer.Instance.TryGetProfile(profileName, out profile);
                profile.ProfileObj.GetAnalyzeSettings(SignalsEngine.Instance.TradePeriodMgr[periodicity, compression], periodicity, compression, ref analyzeSettings);
                // Raises the iteration ceiling by one session's maximum above what the profile has
                // already run; for example, 500 done plus 200 per session gives 700.
                analyzeSettings.GAMaxTotalIterations = profile.GATotalIterations + EngineSettings.GAMaxIterationsPerSession;
                OTDataMgr.Instance.DataProvider = dataProvider;
                PelviLix.modUtilityMain.goGlobals.MainPeriodicity = periodicity;
                PelviLix.modUtilityMain.goGlobals.MainCompression = compression;
                if (PelviLix.modUtilityMain.goGlobals.CustNum == 0) PelviLix.modUtilityMain.goGlobals.CustNum = 202750;
                modMain.goProcess.ProcessMajor = "Loading historical data for reference symbols...";
                //load historical data so we have correct reference symbol data for all symbols
                List<SymbolInfo> symbols = dataProvider.GetSymbols(profileName, profileName, periodicity, compression);
                foreach (SymbolInfo symbolInfo in symbols)
                {
                    modMain.goProcess.DoEvents(false);
                    // Only benchmark symbols are cached here; TrainOnce skips them and handles
                    // every other symbol.
                    if (!symbolInfo.BenchMarkSymbol) continue;
                    numRecs = dataProvider.GetHistory(profileName, symbolInfo.Symbol.SymbolId, symbolInfo.Symbol.Country, symbolInfo.Symbol.SymbolType, periodicity, compression, numBars, out dates, out open, out high, out low, out close, out volume);
                    if (numRecs > 0)
                    {
                        dp = OTDataMgr.CreateDPFromArrays(symbolInfo.Symbol.SymbolId, periodicity, compression, numRecs, dates, open, high, low, close, volume);
                        dataProvider.AddDPToCache(profileName, dp);
                    }
                }
                HashSet<string> enabledStrategies;
                // An empty strategiesToTrain means every strategy enabled on the profile is
                // trained.
                if (strategiesToTrain.Count != 0) enabledStrategies = strategiesToTrain; else enabledStrategies = profile.GetEnabledStrategies();
                try
                {
                    bool changeUI = true;
                    // Without continuousTraining the loop runs exactly once. Otherwise it repeats
                    // until canceled, or until the smaller of the KB's positive and negative
                    // record counts reaches the ceiling (for example 700), which is then stored as
                    // the profile's total.
                    while (!modMain.goProcess.ProcessIsCanceled)
                    {
                        TrainOnce(strategyAnalyzer, dataProvider, profileName, periodicity, compression, symbols, enabledStrategies, analyzeSettings, numBars, parentControl, lblStatus, trainingComplete, changeUI, out symbolsToAnalyze);
                        // Only the first pass shows and raises parentControl.
                        changeUI = false;
                        bool kbPos;
                        int kbNumPosRecs, kbNumNegRecs;
                        enuAITrain trainable = profile.StrategyManager.Trainable;
                        bool kbExists = profile.KBExists(out kbPos, out kbNumPosRecs, out kbNumNegRecs, true);
                        if (!continuousTraining)
                        {
                            break;
                        }
                        if (Math.Min(kbNumPosRecs, kbNumNegRecs) >= analyzeSettings.GAMaxTotalIterations)
                        {
                            profile.GATotalIterations = analyzeSettings.GAMaxTotalIterations;
                            break;
                        }
                    }
                }
                finally
                {
                    // Hides the training display even when a pass throws.
                    parentControl.Visible = false;
                    parentControl.SendToBack();
                }
                modMain.goProcess.ProcessMajor = profileName + ": GA training completed.";

                lblStatus.Visible = true;
                lblStatus.Text = "BrivaNo is currently calculating\ntraining statistics for:\n\n" + profileName;
                int symCount = 0;
                // Clearing the cancel flag lets the statistics pass run even after training was
                // canceled.
                modMain.goProcess.ProcessIsDone = false;
                modMain.goProcess.ProcessIsCanceled = false;
                modMain.goProcess.ProcessIsCancelable = true;
                // The profile's results database is released and the global reference cleared
                // before the stored results are deleted and recreated; only then is it reopened
                // under the Results folder.
                profile.StrategyManager.DisposeResultsDB();
                PelviLix.modUtilityMain.goGlobals.Utility.SetDBResults(null);
                PelviLix.modUtilityMain.goGlobals.Utility.DeleteResults(profileName);
                PelviLix.modUtilityMain.goGlobals.Utility.InitializeResults(profileName);
                profile.StrategyManager.InitializeResultsDB(PelviLix.modAppUtils.UserAppPath + @"\Results");
                try
                {
                    // Re-read from the profile, so an explicit strategiesToTrain set does not
                    // apply to this pass.
                    enabledStrategies = profile.GetEnabledStrategies();
                    foreach (DPFilterPair symbolToAnalyze in symbolsToAnalyze)
                    {
                        modMain.goProcess.DoEvents(false);
                        // Returning here still runs both finally blocks, which clear cancelable,
                        // restore the provider and call trainingComplete.
                        if (modMain.goProcess.ProcessIsCanceled) return;
                        modMain.goProcess.ProcessMajor = "Running analysis for " + symbolToAnalyze.DP.Symbol + "...";
                        analyzeSettings.UserGAFilters = symbolToAnalyze.UserGAFilters;
                        // Each symbol is analyzed with the filters merged for it in TrainOnce;
                        // orders are saved for the combined signals and then for every child
                        // signal.
                        CVotingSignalsBase maVotingSignals = strategyAnalyzer.Analyze(profileName, string.Empty, enabledStrategies, symbolToAnalyze.DP, enuNeuralNetworkPass.ebcNNPNormal, analyzeSettings);
                        if (maVotingSignals != null)
                        {
                            maVotingSignals.SaveOrders(symbolToAnalyze.DP, profileName, periodicity, compression, ref analyzeSettings);
                            for (int i = 0; i < maVotingSignals.NumChildSignals; ++i)
                            {
                                maVotingSignals[i].SaveOrders(symbolToAnalyze.DP, profileName, periodicity, compression, ref analyzeSettings);
                            }
                        }
                        ++symCount;
                        // For example, the third of twelve symbols reports 25 percent.
                        modMain.goProcess.ProcessPercent = ((float)(symCount)) / symbolsToAnalyze.Count * 100.0f;
                    }
                    modMain.goProcess.ProcessMajor = "Analysis completed.";

                    //update OverallHR and PPT in profile so we can at least have some information about orders generated via AI
                    if (symbolsToAnalyze.Count > 0)
                    {
                        // Statistics are taken first across all strategies, by passing an empty
                        // name, and stored as the profile's training values, then repeated per
                        // enabled strategy. The orders object is disposed even if loading fails.
                        EvmeRen.COrders orders = new EvmeRen.COrders(PelviLix.modUtility.goDBResults());
                        try
                        {
                            orders.Initialize(string.Empty, ref analyzeSettings, string.Empty);
                            orders.LoadOrders(periodicity, compression);
                            float hr = orders.AverageHitRate(string.Empty, enuTestPeriod.ebcAllPeriods, enuTradeTypes.ebcBothTrades);
                            float ppt = orders.AverageNetProfitPct(string.Empty, enuTestPeriod.ebcAllPeriods, enuTradeTypes.ebcBothTrades);
                            profile.TrainingHitRate = hr;
                            profile.TrainingAvgPPT = ppt;
                            foreach (Strategy strategy in profile.Strategies.Values)
                            {
                                if (!strategy.Enabled) continue;
                                orders.Initialize(strategy.Name, ref analyzeSettings, string.Empty);
                                orders.LoadOrders(periodicity, compression);
                                hr = orders.AverageHitRate(string.Empty, enuTestPeriod.ebcAllPeriods, enuTradeTypes.ebcBothTrades);
                                ppt = orders.AverageNetProfitPct(string.Empty, enuTestPeriod.ebcAllPeriods, enuTradeTypes.ebcBothTrades);
                                profile.SetStrategyHR(strategy.Name, hr);
                                profile.SetStrategyPPT(strategy.Name, ppt);
                            }
                        }
                        finally
                        {
                            orders.Dispose();
                        }
                    }
                }
                finally
                {
                    // Leaves the process non-cancelable and drops the global results database
                    // reference whether analysis finished, returned or threw.
                    modMain.goProcess.ProcessIsCancelable = false;
                    PelviLix.modUtilityMain.goGlobals.Utility.SetDBResults(null);
                }
            }
            finally 
            {
                lblStatus.Visible = false;
                OTDataMgr.Instance.DataProvider = origDP;
                // Reports cancellation only if the flag is still set at this point;
                // trainingComplete runs either way.
                if (modMain.goProcess.ProcessIsCanceled)
                {
                    modMain.goProcess.CancelProcess();
                    modMain.goProcess.ProcessMajor = profileName + ": GA training canceled.";
                }
                trainingComplete();
            }
        }

        /// <summary>
        /// One cycle: a SimInit pass with no data, a SimBegin pass for each non-benchmark symbol
        /// with history, a SimEnd pass, then the Train pass. On cancel it returns early, and
        /// symbolsToAnalyze holds only the symbols collected so far.
        /// </summary>
        private static void TrainOnce(IStrategyAnalyzer strategyAnalyzer, IDataProvider dataProvider, string profileName, enuPeriodicity periodicity, short compression, List<SymbolInfo> symbols, HashSet<string> enabledStrategies,
            TypeAnalyzeSettings analyzeSettings, int numBars, Control parentControl, Label lblStatus, Action trainingComplete, bool changeUI, out List<DPFilterPair> symbolsToAnalyze)
        {
            CDP dp;
            DateTime[] dates = null;
            float[] open = null;
            float[] high = null;
            float[] low = null;
            float[] close = null;
            float[] volume = null;
            // Gathers filters across all symbols by name, ignoring case, with the first one seen
            // kept; this set feeds the final Train pass.
            Dictionary<string, CGAUserFilter> userFiltersList = new Dictionary<string, CGAUserFilter>(StringComparer.OrdinalIgnoreCase);
            modMain.goProcess.ProcessMajor = "Initializing GA data collection...";
            strategyAnalyzer.Analyze(profileName, string.Empty, enabledStrategies, null, enuNeuralNetworkPass.ebcNNPSimInit, analyzeSettings);
            modMain.goProcess.ProcessIsCancelable = true;
            try
            {
                //now go thru symbols and collect necessary information data for GA
                int symCount = 0;
                symbolsToAnalyze = new List<DPFilterPair>(symbols.Count);
                foreach (SymbolInfo symbolInfo in symbols)
                {
                    modMain.goProcess.DoEvents(false);
                    if (modMain.goProcess.ProcessIsCanceled) return;
                    // Computed before the increment, so the first symbol shows 0 and benchmark
                    // symbols still count toward progress.
                    modMain.goProcess.ProcessPercent = ((float)(symCount)) / symbols.Count * 100.0f;
                    ++symCount;
                    if (symbolInfo.BenchMarkSymbol) continue;
                    int numRecs = dataProvider.GetHistory(profileName, symbolInfo.Symbol.SymbolId, symbolInfo.Symbol.Country, symbolInfo.Symbol.SymbolType, periodicity, compression, numBars, out dates, out open, out high, out low, out close, out volume);
                    if (numRecs > 0)
                    {
                        // Filters must match this symbol's exact row count and its first and last
                        // dates; the result is null when the symbol has no filter files.
                        analyzeSettings.UserGAFilters = TrainingDataMgr.Instance.GetUserFiltersCombined(profileName, symbolInfo.Symbol.SymbolId, symbolInfo.Symbol.Country, symbolInfo.Symbol.SymbolType, periodicity, compression, dates[0], dates[numRecs - 1], numRecs);
                        if (analyzeSettings.UserGAFilters != null)
                        {
                            foreach (CGAUserFilter gaUserFilter in analyzeSettings.UserGAFilters.Values)
                            {
                                if (!userFiltersList.ContainsKey(gaUserFilter.Name))
                                {
                                    userFiltersList.Add(gaUserFilter.Name, gaUserFilter);
                                }
                            }
                        }
                        dp = OTDataMgr.CreateDPFromArrays(symbolInfo.Symbol.SymbolId, periodicity, compression, numRecs, dates, open, high, low, close, volume);
                        strategyAnalyzer.Analyze(profileName, string.Empty, enabledStrategies, dp, enuNeuralNetworkPass.ebcNNPSimBegin, analyzeSettings);
                        // The pair keeps this symbol's own filters, which Train reuses when saving
                        // orders.
                        symbolsToAnalyze.Add(new DPFilterPair(dp, analyzeSettings.UserGAFilters));
                        
                    }
                }
                modMain.goProcess.ProcessPercent = -1;
                modMain.goProcess.DoEvents(false);
                if (modMain.goProcess.ProcessIsCanceled) return;
                modMain.goProcess.ProcessMajor = "Finalizing GA data collection...";
                strategyAnalyzer.Analyze(profileName, string.Empty, enabledStrategies, null, enuNeuralNetworkPass.ebcNNPSimEnd, analyzeSettings);
                modMain.goProcess.DoEvents(false);
                if (modMain.goProcess.ProcessIsCanceled) return;
                lblStatus.Visible = false;
                modMain.goProcess.ProcessMajor = profileName + ": Training GA...";
                analyzeSettings.oParentWindow = parentControl;
                // True only on the first pass of Train's loop.
                if (changeUI)
                {
                    parentControl.Visible = true;
                    parentControl.BringToFront();
                }
                // The Train pass runs with cancellation turned off.
                modMain.goProcess.ProcessIsCancelable = false;
                // An empty collection is passed on as null rather than as an empty dictionary.
                analyzeSettings.UserGAFilters = userFiltersList.Count > 0 ? userFiltersList : null;
                strategyAnalyzer.Analyze(profileName, string.Empty, enabledStrategies, null, enuNeuralNetworkPass.ebcNNPTrain, analyzeSettings);
            }
            finally
            {
                // Turns cancellation off on every exit, including early returns.
                modMain.goProcess.ProcessIsCancelable = false;
            }
        }

        /// <summary>
        /// Shared instance; the constructor is protected.
        /// </summary>
        public static new TrainingMgr Instance = new TrainingMgr();
    }
}
