/*
 * Starts and stops the shared engines behind signal generation through a single static instance.
 * Initialize builds the voting, pattern and broker engine libraries, the VBA engine and strategy
 * analyzer, and the global pattern and broker managers, hands the broker manager's trade plan and
 * fulcrum managers to the voting engine, then adds every licensed profile file to the strategy
 * analyzer, advancing an optional progress form along the way. Terminate disposes those parts, and
 * the remaining members expose the voting engine and trade periods, with the daily period cached.
 */
using CallaRo;
using NSVotingEngine;
using NSLicenseManager;
using System;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using PelviLix;
using JalmeRo;
using GartaRa;
using PridaTia;
using System.Net;

namespace MibeVio
{
    public class SignalsEngine
    {
        /// <summary>
        /// Single shared instance; the protected constructor keeps code outside subclasses from
        /// making more.
        /// </summary>
        public static SignalsEngine Instance = new SignalsEngine();

        /// <summary>
        /// Set only at the end of a successful Initialize and cleared by Terminate.
        /// </summary>
        bool m_initialized;
        CVotingEngineLib m_votingEngineLib;
        CPatternEngineLib m_pattermibeVioLib;
        CBrokerEngineLib m_brokerEngineLib;
        NSVotingEngine.CSecurity m_securityVotingEngine;
        JalmeRo.CSecurity m_securityPattermibeVio;
        PridaTia.CSecurity m_securityBrokerageEngine;
        SignalWatch m_signalWatch;
        BrokerNotify m_brokerNotify;
        INSTradePeriodPC m_dailyTP;


        protected SignalsEngine()
        {
        }
        
        public void Initialize(string logFileName, bool useOmniData, frmProgress progressForm)
        {
            // A second call throws; Terminate must run before initializing again.
            if (Initialized)
                throw new Exception("Signals Engine already initialized.");

            // Optimize startup performance 
            m_dailyTP = modUtilityMain.goTradePeriodMgr[enuPeriodicity.day, 1];
            // One progress step per stage and one per profile file: with three profiles the form
            // receives 1 through 8.
            int progress = 1;
            if (progressForm != null)
                progressForm.UpdateProgress(progress++);
            
            m_securityVotingEngine = new NSVotingEngine.CSecurity();
            m_securityPattermibeVio = new JalmeRo.CSecurity();
            m_securityBrokerageEngine = new PridaTia.CSecurity();

            m_votingEngineLib = new CVotingEngineLib();
            m_brokerEngineLib = new CBrokerEngineLib();
            m_pattermibeVioLib = new CPatternEngineLib();

            m_signalWatch = new SignalWatch();
            m_brokerNotify = new BrokerNotify();

            modOTError.Log("Initializing VBA engine...");
            VBAIDEManager.Instance.Initialize(modAppUtils.UserAppPath, true, true);
            StrategyAnalyzer.Instance.Initialize();
            if (progressForm != null)
                progressForm.UpdateProgress(progress++);

            modOTError.Log("Initializing Voting engine...");
            // Initialize the voting engine component and COM data providers.
            m_votingEngineLib.InitError(modAppUtils.UserAppPath, @"\Logs\" + logFileName);
            m_votingEngineLib.Initialize();
            m_votingEngineLib.InitVotingEngine(modAppUtils.UserAppPath);
            // Wait for the voting engine and all of its dependent objects to complete initialization.
            string errorString = m_votingEngineLib.WaitInitVotingEngine();
            // Blocks until the voting engine finishes starting; a non-empty error string aborts
            // Initialize with m_initialized still false and the objects created so far left in
            // place.
            if (errorString != null && errorString != String.Empty)
                throw new System.ApplicationException(errorString);

            // The broker and pattern libraries log to the same file as the voting engine.
            m_brokerEngineLib.InitError(modAppUtils.UserAppPath, @"\Logs\" + logFileName);
            m_pattermibeVioLib.InitError(modAppUtils.UserAppPath, @"\Logs\" + logFileName);

            modOTError.Log("Initializing Patterns engine...");
            JalmeRo.modMain.goPatternMgr = new CPatternManager();
            JalmeRo.modMain.goPatternMgr.Initialize();
            JalmeRo.modMain.goPatternMgr.LoadSettings(modAppUtils.UserAppPath + @"\Database\PatternSettings.otd");
            if (progressForm != null)
                progressForm.UpdateProgress(progress++);

            modOTError.Log("Initializing Broker Manager...");
            modUtilityMain.goBrokerManager = new CBrokerManager();
            // The broker manager takes the signal watch and broker notify objects; the voting
            // engine then takes its trade plan and fulcrum managers, so it must exist first.
            modUtilityMain.goBrokerManager.Initialize(m_signalWatch, null, null, null, null, null, null, m_brokerNotify, 0);

            m_votingEngineLib.SetTradePlanManager(modUtilityMain.goBrokerManager.GlobalTradePlanManager);
            m_votingEngineLib.SetFulcrumManager(modUtilityMain.goBrokerManager.GlobalFulcrumManager);
            if (progressForm != null)
                progressForm.UpdateProgress(progress++);

            // To use the Transport Layer Security protocols when (making web requests)
            // ServicePointManager class defines the policies that will be used for all web connections from this client
            ServicePointManager.SecurityProtocol = (SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12);

            NSLicenseManager.LicenseManager licenseManager;
            string productKey = string.Empty;
            int productId = 0;
            Stopwatch profileTime;
            bool checkProfileKey = false;
            modOTError.Log("Initializing Strategy Manager...");
            StrategyAnalyzer.Instance.Reset();
            // Directory.GetFiles throws if the Profiles folder is missing, ending Initialize
            // before m_initialized is set.
            foreach (string profileFile in Directory.GetFiles(modAppUtils.UserAppPath + @"\Profiles", "*.otp"))
            {
                if (progressForm != null)
                    progressForm.UpdateProgress(progress++);
                licenseManager = new NSLicenseManager.LicenseManager();
                checkProfileKey = licenseManager.ProductNameByPath(profileFile, ref productId, ref productKey);
                // A file with no product key tied to its path loads without a check; otherwise
                // only a valid key loads it. Load time is logged in whole seconds.
                if (!checkProfileKey || licenseManager.CheckLicenseKey(productId, productKey))
                {
                    profileTime = Stopwatch.StartNew();
                    StrategyAnalyzer.Instance.AddProfile(profileFile);
                    profileTime.Stop();
                    modOTError.Log("Loading {0} profile took {1} sec.", Path.GetFileNameWithoutExtension(profileFile),
                        Math.Round(profileTime.Elapsed.TotalSeconds,0));
                }
                else
                {
                    modOTError.Log("Profile {0} not loaded.  License key not valid.", Path.GetFileNameWithoutExtension(profileFile));
                }
            }            
            if (progressForm != null)
                progressForm.UpdateProgress(progress++);

            modOTError.Log(@"Signals engine successfully initialized.");
            m_initialized = true;
        }
        

        public void Terminate()
        {
            // Does nothing unless initialized. The finally clears the flag even if a disposal
            // throws; the exception still propagates and the remaining parts are not disposed.
            if (!Initialized)
                return;
            try
            {
                (((System.IDisposable)(modUtilityMain.goBrokerManager))).Dispose();

                StrategyAnalyzer.Instance.Terminate();
                ((IDisposable)(JalmeRo.modMain.goPatternMgr)).Dispose();
                
                m_votingEngineLib.Dispose();
                VBAIDEManager.Instance.Terminate();
            }
            finally
            {
                m_initialized = false;
            }
        }

        /// <summary>
        /// For each system, indicator and signal key from the SDK collections, creates the
        /// plottable, runs it against a copy of dp, and compares open, high, low, close and volume
        /// of the copy with dp record by record, stopping at the first differing record. A key
        /// whose run throws is skipped; dp itself is never passed to a run.
        /// </summary>
        public void TestIndSysStops(CDP dp)
        {
            SortedList indicators = null, signals = null, systems = null;
            m_votingEngineLib.GetSDKCollections(ref indicators, ref systems, ref signals);
            CIndicatorBase indicator;
            CSystemBase sys;
            CStopBase stop;
            CIndicatorLibBase indLib = new CIndicatorLib();
            bool isStop = false;
            float[] x = null;
            float[] y = null;
            // The SortedList values are the plottable keys; x and y are reused across systems.
            foreach (string key in systems.Values)
            {
                sys = (CSystemBase)CallaRo.modMain.gdelCreatePlottable(key);
                CDP tempDP = (CDP)dp.Copy();
                CStopBase stopTemp = null;
                bool isStopTemp = false;
                try
                {
                    sys.GetEntryFilterData(tempDP, indLib, ref stopTemp, ref x, ref y, ref isStopTemp);
                }
                catch (Exception)
                {
                    continue;
                }
                bool dpChanged = false;
                for (int i = 0; i < dp.NumRec; i++)
                {
                    if (dp.get_Open(i) != tempDP.get_Open(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_High(i) != tempDP.get_High(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Low(i) != tempDP.get_Low(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Close(i) != tempDP.get_Close(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Volume(i) != tempDP.get_Volume(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dpChanged)
                        break;
                }
            }

            foreach (string key in indicators.Values)
            {
                indicator = (CIndicatorBase)CallaRo.modMain.gdelCreatePlottable(key);
                CDP tempDP = (CDP)dp.Copy();
                bool isStopTemp = false;
                float[] xTemp = null, yTemp = null;
                try
                {
                    indicator.GetEntryFilterData(tempDP, indLib, ref xTemp, ref yTemp, ref isStopTemp);
                }
                catch (Exception)
                {
                    continue;
                }
                bool dpChanged = false;
                for (int i = 0; i < dp.NumRec; i++)
                {
                    if (dp.get_Open(i) != tempDP.get_Open(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_High(i) != tempDP.get_High(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Low(i) != tempDP.get_Low(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Close(i) != tempDP.get_Close(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Volume(i) != tempDP.get_Volume(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dpChanged)
                        break;
                }
            }
            
            foreach (string key in signals.Values)
            {
                // Signal keys are created as systems and asked for signals over every record of
                // the copy, 0 to NumRec - 1.
                sys = (CSystemBase)CallaRo.modMain.gdelCreatePlottable(key);
                CDP tempDP = (CDP)dp.Copy();
                try
                {
                    CSignalsBase sig = new CSignals();
                    sys.CreateSignals(0, tempDP.NumRec-1, tempDP, sig, indLib);
                }
                catch (Exception)
                {
                    continue;
                }
                bool dpChanged = false;
                for (int i = 0; i < dp.NumRec; i++)
                {
                    if (dp.get_Open(i) != tempDP.get_Open(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_High(i) != tempDP.get_High(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Low(i) != tempDP.get_Low(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Close(i) != tempDP.get_Close(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dp.get_Volume(i) != tempDP.get_Volume(i))
                    {
                        dpChanged = true; ;
                    }
                    if (dpChanged)
                        break;
                }
            }
        }

        public bool Initialized
        {
            get { return m_initialized; }
        }
        public CVotingEngineLib VotingEngine
        {
            get { return m_votingEngineLib; }
        }
        /// <summary>
        /// Returns the same object as VotingEngine.
        /// </summary>
        public CVotingEngineLib VotingEngineLib
        {
            get { return m_votingEngineLib; }
        }
        public ITradePeriodMgr TradePeriodMgr
        {
            get { return modUtilityMain.goTradePeriodMgr; }
        }
        public INSTradePeriodPC DailyTP
        {
            get { return m_dailyTP; }
        }
        public INSTradePeriodPC TradePeriod(enuPeriodicity periodicity, Int16 compression)
        {
            // Daily with compression 1 comes from the cached period, anything else from the global
            // trade period manager on each call; before Initialize the cached one is null.
            if (periodicity == enuPeriodicity.day && compression == 1)
                return m_dailyTP;
            else
                return modUtilityMain.goTradePeriodMgr[periodicity, compression];
        }
    }
}
