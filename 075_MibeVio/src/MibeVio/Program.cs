using System;
using System.IO;
using System.Text;
using System.Threading;

using CallaRo;
using PelviLix;

namespace MibeVio
{
    /// <summary>
    /// The engine process BrivaNo.exe: its start, which the folder lacks, written for this project from its
    /// callers. It reads its settings (UserAppPath\BrivaNo.INI), sets up what the host program set up for the
    /// engine (globals, progress, the trade-period manager on AppPath\Database\ExchangeInfo.otd), starts the
    /// engine's services (the service for PelriTec.dll, the REST endpoint of BrivaNo.exe.config),
    /// then the signals engine, and runs until it is asked to end (Ctrl+C or SIGINT).
    /// </summary>
    public static class Program
    {
        private static enuNorverixStatus m_status = enuNorverixStatus.enuNotReady;
        private static readonly Random m_random = new Random();
        private static readonly CPelriTec m_logger = new CPelriTec();
        private static DateTime m_lastLogSubmitted = DateTime.MinValue;
        private const string LOG_FILE = "BrivaNo.log";
        private static readonly string m_iniFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Norverix\\Norverix.INI";

        public static int CustomerNumber { get; private set; }

        [STAThread]
        public static void Main(string[] args)
        {
            modAppUtils.AppPath = AppDomain.CurrentDomain.BaseDirectory;
            modAppUtils.UserAppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Norverix\\AI Engine\\";
            // The user's folders, as the engine's installer made them
            foreach (string folder in new[] { "Logs", "Database", "Profiles", "Strategies" })
                Directory.CreateDirectory(modAppUtils.UserAppPath + folder);
            modOTError.InitError(modAppUtils.UserAppPath, "\\Logs\\" + LOG_FILE);
            EngineSettings.SettingsFileName = modAppUtils.UserAppPath + "BrivaNo.INI";
            EngineSettings.Load();
            CustomerNumber = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(m_iniFile, "Settings", "CustNum", "0"));

            modUtilityMain.goGlobals = new CGlobals();
            modUtilityMain.goGlobals.Utility = new CUtility();
            CBusy busy = new CBusy();
            modMain.goMouse = busy;
            modMain.goProcess = busy;
            // The default exchange is the start's, US / BARS: a session each week day (the clients hand the bars)
            TalleVan.CTradePeriodMgr tradePeriodMgr = new TalleVan.CTradePeriodMgr() { DefaultCountry = "US", DefaultExchange = "BARS" };
            tradePeriodMgr.InitializeADO(modAppUtils.AppPath + "Database\\ExchangeInfo.otd");
            modUtilityMain.goTradePeriodMgr = tradePeriodMgr;

            MibeVioServerHost.Instance.Start();
            MibeVioServerHost.Instance.Initialize();
            Console.WriteLine("BrivaNo: services started");
            try
            {
                SignalsEngine.Instance.Initialize(LOG_FILE, EngineSettings.UseOmniData, null);
                m_status = enuNorverixStatus.enuReady;
            }
            catch (Exception ex)
            {
                LogAndSubmitException(ex, enuProductId.enuUnknown);
                m_status = enuNorverixStatus.enuInitializationError;
            }
            Console.WriteLine("BrivaNo: " + m_status);

            ManualResetEvent endRequested = new ManualResetEvent(false);
            Console.CancelKeyPress += (sender, e) => { e.Cancel = true; endRequested.Set(); };
            endRequested.WaitOne();

            MibeVioServerHost.Instance.Stop();
            SignalsEngine.Instance.Terminate();
            Console.WriteLine("BrivaNo: ended");
        }

        public static enuNorverixStatus GetStatus()
        {
            return m_status;
        }

        public static int RandomNumber(int min, int max)
        {
            lock (m_random)
                return m_random.Next(min, max);
        }

        public static void LogAndSubmitException(Exception ex, enuProductId productId)
        {
            m_logger.LogAndSubmitException(ex, productId, LOG_FILE, ref m_lastLogSubmitted);
        }

        /// <summary>A new customer record for the product (PelriTec's), kept in Norverix.INI</summary>
        public static void SetCustomerProductInfo(enuProductId productId, StringBuilder log)
        {
            CustomerNumber = CPelriTec.CreateCustomerRecord(productId, log);
            modOTError.Log(log.ToString());
            CIni.SaveStringToIni(m_iniFile, "Settings", "CustNum", modDBUtils.NumericToUS(CustomerNumber));
        }

        /// <summary>A client's session, logged with the vendor's web service; its ID, or none where it is not reached</summary>
        public static string LogConnect(enuProductId productId)
        {
            try
            {
                using (VeltaDor.CWebComm webComm = new VeltaDor.CWebComm())
                    return webComm.LogStartApp(CustomerNumber, "BrivaNo", System.Windows.Forms.Application.ProductVersion, productId.ToString().Substring(3));
            }
            catch (Exception ex)
            {
                modOTError.LogException(ex, false);
                return string.Empty;
            }
        }

        public static void LogDisconnect(string sessionId, enuProductId productId)
        {
            try
            {
                using (VeltaDor.CWebComm webComm = new VeltaDor.CWebComm())
                    webComm.LogStopApp(sessionId);
            }
            catch (Exception ex)
            {
                modOTError.LogException(ex, false);
            }
        }
    }
}
