using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

using Microsoft.Win32;

using CallaRo;
using PrilaVik;
using PelviLix;
using VeltaDor;

namespace MibeVio
{
    //##################################################################################################################
    //
    //  Public types
    //
    //##################################################################################################################
    
    #region Public Interface

    //##################################################################################################################
    //  IPelriTec
    //##################################################################################################################
    [ComVisible(true)]
    [Guid("0395FE37-5F32-4623-9678-CAD823470ED1")]
    public interface IPelriTec
    {
        //--------------------------------------------------------------------------------------------------------------
        //  Initialize
        //--------------------------------------------------------------------------------------------------------------
        bool Initialize (
            enuProductId productId, 
            ref bool processNotAllowed
            );
        
        int Connect(
            enuProductId productId,
            string productVersion,
            int apiWindowHandle
            );

        void Terminate(
            int clientId
            );

        int GetEngineStatus(
            int clientId
            );

        int GetProfiles(
            int clientId,
            out string[] profiles
            );

        int GetStrategies(
            int clientId,
            out string[] strategies
            );

        // get signal data
        int GetSignals(               // return status - 0=success, 
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,              // Data compression factor
            int firstIndex,           // First bar to process, index of dates/open/high/low/close/volume (0-based, and is used to calc forOutput)
            int lastIndex,            // Last bar to process.
            bool forceRefresh,        // True to force a re-calculation of all data signal data
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume,           // OPTIONAL List of volume data for the entire symbol
            ref float[] values        // RESULT - OVARIABLE SIZED array of signable prices for 'forOutput' bars
            );            
        
        float[] GetStatistic(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec,               // Number of records to process
            int statId                // 0 = EvenBars, 1 = RetestBars, 2 = SignalCount, 3 = Cycles
            );

        float[] GetStop(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec,               // Number of records to process
            int stopStatId            // StopIndex OR -1 for none
            );
        
        int[] GetSignalsSource(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            );
        
        int[] GetSignalsFilter(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            );
        
        int[] GetPatternsBarsBack(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            );

        int[] GetPatternsBarsShading(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            );

        // using symbol
        void UsingSymbol(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01"
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor        
            int firstIndex,           // First bar to process
            int lastIndex,            // Last bar to process
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume,           // OPTIONAL List of volume data for the entire symbol
            bool useForTraining
            );
        
        // train using a single symbol
        void TrainData(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int firstIndex,           // First bar to process
            int lastIndex,            // Last bar to process
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume
            );

        // using external filters
        void UserFilter(
            int clientId,
            string filterName,          // Filter Name
            string symbol,              // Symbol, ex. "MSFT"
            string profile,             // Profile Name, ex. "Profile 1"
            string strategy,            // Strategy, exj "Strategy 01". 
            int gaBlockId,              // The block id we replace with the new filterData
            int direction,              // direction of trade, -1 or 1
            enuPeriodicity periodicity,       // Data periodicity
            short compression,          // Data compression factor
            int firstIndex,             // First bar to process
            int lastIndex,              // Last bar to process
            DateTime[] dates,   // OPTIONAL List of dates for the training symbol
            float[] filterData,       // OPTIONAL  List of filter data for the entire symbol
            bool useForTraining
            );

        // update customer number
        void SetCustomerInfo (
            enuProductId productId
            );
    }
    
    #endregion

    //##################################################################################################################
    //
    //  CPelriTec
    //
    //##################################################################################################################

    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [Guid("0395FE37-5F32-4623-9678-CAD823470ED1")]
    public class CPelriTec : IPelriTec
    {
        //--------------------------------------------------------------------------------------------------------------
        public CPelriTec()
        {
        }

        //--------------------------------------------------------------------------------------------------------------
        //  Public functions
        //--------------------------------------------------------------------------------------------------------------
        public bool Initialize(enuProductId productId, ref bool processNotAllowed)
        {
            try
            {
                // The flag is cleared first, so a failed or rejected initialization leaves the
                // status reported as enuNotReady.
                m_initialized = false;

                // security protocol: need TLS1.2 to use VeltaDor communication library
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

                //  get the app path
                modAppUtils.UserAppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Norverix\\AI Engine\\";
                if (!Directory.Exists(modAppUtils.UserAppPath + "Logs"))
                    Directory.CreateDirectory(modAppUtils.UserAppPath + "Logs");

                string appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                // The search starts one character before the end, so a trailing separator would be
                // skipped, and the last folder is cut off. For example, "C:\App\Bin" becomes
                // "C:\App". When index is 0 or -1 the path is kept as it is. (The folder's separator:
                // the path that GetDirectoryName gives has the system's.)
                int index = appPath.LastIndexOf(Path.DirectorySeparatorChar, appPath.Length - 2);
                if (index > 0)
                    appPath = appPath.Substring(0, index);

                // AppPath ends with a backslash. Callers still add "\\Profiles" and similar, which
                // gives a doubled separator that Windows path APIs accept.
                modAppUtils.AppPath = appPath + "\\";

                //  save product Id and set CustNum / CustInfo
                SetCustomerInfo(productId);

                //  error handling
                InitializeError(productId);

                //  initialize the client data
                m_clientDataLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
                m_clientData = new Dictionary<int, ClientData>();

                // Initialize only when called from one of the supported host processes.
                string processName = Process.GetCurrentProcess().ProcessName;
                // The host check is case-insensitive. Initialization goes ahead only when the
                // current process name is MSWin, terminal, terminal64, metatester or metatester64.
                // Any other host gets processNotAllowed = true, no engine is launched, and
                // m_initialized stays false, so every later status query reports enuNotReady.
                if (!(String.Compare(processName, "MSWin", true) != 0 &&
                    String.Compare(processName, "terminal", true) != 0 &&
                    String.Compare(processName, "terminal64", true) != 0 &&
                    String.Compare(processName, "metatester", true) != 0) ||
                    String.Compare(processName, "metatester64", true) == 0)
                {
                    // processNotAllowed is a ref parameter that reports to the host why false was
                    // returned. It is set on both branches of the check.
                    processNotAllowed = false;

                    //  start the MibeVio process
                    LaunchMibeVioProcess();

                    m_initialized = true;
                    return true;
                }
                else
                {
                    processNotAllowed = true;
                    modOTError.Log("PelriTec called from a different process ({0}), skipped initialization.", processName);
                    return false;
                }
            }
            catch (Exception e)
            {
                // Initialize logs the full exception text, including the stack, while most other
                // entry points pass only e.Message.
                DisplayError(e.ToString());
                LogAndSubmitException(e, productId, m_logFileName, ref m_lastLogSubmitted);
                return false;
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public int Connect(
            enuProductId productId,
            string productVersion,
            int apiWindowHandle
            )
        {
            //  If an error occurs, return 0, otherwise return a client id (always > 0)
            try
            {
                // The window handle is stored before any connection attempt, because
                // ConnectToMibeVioProcess passes it to the server on every try.
                m_apiWindowHandle = apiWindowHandle;

                //  Get the current status of the MibeVio process.  If the engine is running and ready, make a
                //  rpc connection.
                enuNorverixStatus status = GetEngineStatusInternal(0);

                if (status != enuNorverixStatus.enuReady)
                {
                    // Substring(3) removes the "enu" prefix of the enum name, so enuOmniTrader is
                    // logged as "OmniTrader".
                    modOTError.Log("Connect called for {0}, Version {1} but AI Engine is not ready, Status={2}", productId.ToString().Substring(3), productVersion, status);
                    return 0; // can't make the connection
                }

                //  make a remote connection to the MibeVioServer
                int clientId = ConnectToMibeVioProcess(0, productId, productVersion, 10);
                // 0 means the engine was not ready. Only positive ids are recorded and handed
                // back.
                if (clientId > 0)
                {
                    // Dictionary.Add throws on an id that is already present. That exception lands
                    // in the catch below, and Connect returns 0 even though the server connection
                    // was made.
                    if (!m_clientDataLock.TryEnterWriteLock(LOCK_TIMEOUT))
                        throw new Exception("Connect: Failed to enter client data lock");
                    try
                    {
                        m_clientData.Add(clientId, new ClientData(clientId, productId, productVersion));
                    }
                    finally
                    {
                        m_clientDataLock.ExitWriteLock();
                    }

                    // need to initialize Cust# if it wasn't set already during the Initialize call
                    if (m_custNum == 0)
                    {
                        string iniFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Norverix\\Norverix.INI";
                        // A missing key falls back to "0", so m_custNum can stay 0 after this
                        // reload.
                        m_custNum = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(iniFile, "Settings", "CustNum", "0")); 
                        modOTError.Log("WARNING: Customer number was not set during the PelriTec initialization, reloaded it now (Cust# {0})", m_custNum);
                    }
                }
                return clientId;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, productId, m_logFileName, ref m_lastLogSubmitted);
                return 0; // can't make the connection
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public void Terminate(
            int clientId
            )
        {
            try
            {
                //  Disconnect from the MibeVioServer
                if (m_processAPI != null)
                {
                    m_processAPI.Disconnect(clientId);
                    // Clearing the field makes the next status query open a temporary channel, and
                    // the next data call reconnect.
                    m_processAPI = null;
                }

            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public int GetEngineStatus(
            int clientId
            )
        {
            // All failures are turned into status values by GetEngineStatusInternal, so this
            // method does not throw.
            return (int)GetEngineStatusInternal(clientId);
            
        }

        //--------------------------------------------------------------------------------------------------------------
        public int GetProfiles(
            int clientId,
            out string[] profiles
            )
        {
            try
            {
                //  refresh the profile list from disk
                string[] profileFiles = Directory.GetFiles(modAppUtils.AppPath + "\\Profiles", "*.otp");
                // No files gives a null array, not an empty one, together with a count of 0.
                if (profileFiles.Length == 0)
                {
                    profiles = null;
                    return 0;
                }

                profiles = new string[profileFiles.Length];
                for (int i = 0; i < profileFiles.Length; ++i)
                {
                    profiles[i] = Path.GetFileNameWithoutExtension(profileFiles[i]);
                }
                return profiles.Length;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                profiles = null;
                return 0;
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public int GetStrategies(
            int clientId,
            out string[] strategies
            )
        {
            try
            {
                //  refresh the strategy list from disk
                string[] strategyFiles = Directory.GetFiles(modAppUtils.AppPath + "\\Strategies", "*.ots");
                if (strategyFiles.Length == 0)
                {
                    strategies = null;
                    return 0;
                }

                strategies = new string[strategyFiles.Length];
                for (int i = 0; i < strategyFiles.Length; ++i)
                {
                    strategies[i] = Path.GetFileNameWithoutExtension(strategyFiles[i]);
                }
                return strategies.Length;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                strategies = null;
                return 0;
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public int GetSignals(        // return status - 0=success, 
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int firstIndex,           // First bar to process, index of dates/open/high/low/close/volume (0-based, and is used to calc forOutput)
            int lastIndex,            // Last bar to process.
            bool forceRefresh,        // True to force a re-calculation of all data signal data
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume,           // OPTIONAL List of volume data for the entire symbol
            ref float[] values        // RESULT - OVARIABLE SIZED array of signable prices for 'forOutput' bars
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                // When the engine is not ready, the caller still gets one zero per requested bar.
                // For example, firstIndex 10 and lastIndex 19 give 10 zeros, and the status is 0.
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetSignals called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    values = new float[lastIndex - firstIndex + 1];
                    return 0; // success
                }

                int status1 = 0;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                // Up to three attempts are made, with a reconnect (two connect trials) after each
                // of the first two failures. The third failure is rethrown to the outer catch.
                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        // values is passed by ref, so the server's result array replaces the
                        // caller's array. Its size is set by the server.
                        status1 = m_processAPI.Server.GetSignals(clientId, symbol, profile, strategy, periodicity, compression, firstIndex, lastIndex, forceRefresh, dates, open, high, low, close, volume, ref values);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetSignals failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                    }
                }

                return status1;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                // The exception path returns 0, the same code as success, and leaves values as it
                // was at that point.
                return 0; // success
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public float[] GetStatistic(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec,               // Number of records to process
            int statId                // 0 = EvenBars, 1 = RetestBars, 2 = SignalCount, 3 = Cycles
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetStatistic called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // Not ready gives numRec zeros. The same sized zero array is returned on
                    // errors, so callers always get numRec entries unless the server returns a
                    // different size.
                    return new float[numRec];
                }

                float[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetStatistic(clientId, symbol, profile, strategy, periodicity, compression, numRec, statId);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetStatistic failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // After a failed attempt the result is reset to zeros of length numRec. A
                        // later success overwrites it.
                        result = new float[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new float[numRec];
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public float[] GetStop(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec,               // Number of records to process
            int stopStatId            // StopIndex OR -1 for none
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetStop called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // The same zero-filled length-numRec fallback as GetStatistic applies when the
                    // engine is not ready.
                    return new float[numRec];
                }

                float[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetStop(clientId, symbol, profile, strategy, periodicity, compression, numRec, stopStatId);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetStop failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // A failed attempt leaves a zero array of numRec entries until a later
                        // attempt succeeds.
                        result = new float[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new float[numRec];
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        public int[] GetSignalsSource(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetSignalsSource called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // Not ready gives numRec zeros, matching the error path below.
                    return new int[numRec];
                }

                int[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetSignalsSource(clientId, symbol, profile, strategy, periodicity, compression, numRec);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetSignalsSource failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // A failed attempt leaves numRec zeros in place until a retry succeeds.
                        result = new int[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new int[numRec];
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        public int[] GetSignalsFilter(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetSignalsFilter called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // Not ready gives numRec zeros, matching the error path below.
                    return new int[numRec];
                }

                int[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetSignalsFilter(clientId, symbol, profile, strategy, periodicity, compression, numRec);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetSignalsFilter failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // A failed attempt leaves numRec zeros in place until a retry succeeds.
                        result = new int[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new int[numRec];
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        public int[] GetPatternsBarsBack(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetPatternsBarsBack called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // Not ready gives numRec zeros, matching the error path below.
                    return new int[numRec];
                }

                int[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetPatternsBarsBack(clientId, symbol, profile, strategy, periodicity, compression, numRec);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetPatternsBarsBack failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // A failed attempt leaves numRec zeros in place until a retry succeeds.
                        result = new int[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new int[numRec];
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        public int[] GetPatternsBarsShading(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int numRec
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("GetPatternsBarsShading called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    // Not ready gives numRec zeros, matching the error path below.
                    return new int[numRec];
                }

                int[] result = null;

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        result = m_processAPI.Server.GetPatternsBarsShading(clientId, symbol, profile, strategy, periodicity, compression, numRec);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.GetPatternsBarsShading failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                        // A failed attempt leaves numRec zeros in place until a retry succeeds.
                        result = new int[numRec];
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                return new int[numRec];
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        public void UsingSymbol(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01"
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor        
            int firstIndex,           // First bar to process
            int lastIndex,            // Last bar to process
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume,           // OPTIONAL List of volume data for the entire symbol
            bool useForTraining
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                // When the engine is not ready nothing is sent and nothing is returned, so the
                // call is silently dropped apart from the log line.
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("UsingSymbol called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    return;
                }

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                // This uses the same three-attempt pattern as the data queries. A repeated call
                // after a partial server-side success is possible, because each retry resends
                // everything.
                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        m_processAPI.Server.UsingSymbol(clientId, symbol, profile, strategy, periodicity, compression, firstIndex, lastIndex,
                            dates, open, high, low, close, volume, useForTraining);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.UsingSignal failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                    }
                }
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        // train using a single symbol
        public void TrainData(
            int clientId,
            string symbol,            // Symbol ex. "MSFT"
            string profile,           // Profile Name ex. "Profile 1"
            string strategy,          // Strategy Name ex. "Strategy 01". 
            enuPeriodicity periodicity,     // Data periodicity
            short compression,        // Data compression factor
            int firstIndex,           // First bar to process
            int lastIndex,            // Last bar to process
            DateTime[] dates,         // OPTIONAL List of dates for the entire symbol
            float[] open,             // OPTIONAL List of open prices for the entire symbol
            float[] high,             // OPTIONAL List of high prices for the entire symbol
            float[] low,              // OPTIONAL List of low price for the entire symbol
            float[] close,            // OPTIONAL List of close prices for the entire symbol
            float[] volume            // OPTIONAL List of volume data for the entire symbol
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                // Training is skipped, with only a log entry, when the engine is not ready.
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("TrainData called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    return;
                }

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        // A retry resends the whole bar range after a reconnect.
                        m_processAPI.Server.TrainData(clientId, symbol, profile, strategy, periodicity, compression, firstIndex, lastIndex,
                            dates, open, high, low, close, volume);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.Train failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                    }
                }
            }
            catch (Exception e)
            {
                DisplayError(e.ToString());
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        public void UserFilter(
            int clientId,
            string filterName,          // Filter Name
            string symbol,              // Symbol, ex. "MSFT"
            string profile,             // Profile Name, ex. "Profile 1"
            string strategy,            // Strategy, exj "Strategy 01". 
            int gaBlockId,              // The block id we replace with the new filterData
            int direction,              // direction of trade, -1 or 1
            enuPeriodicity periodicity,       // Data periodicity
            short compression,          // Data compression factor
            int firstIndex,             // First bar to process
            int lastIndex,              // Last bar to process
            DateTime[] dates,   // OPTIONAL List of dates for the training symbol
            float[] filterData,       // OPTIONAL  List of filter data for the entire symbol
            bool useForTraining
            )
        {
            try
            {
                //  Get the current status of the MibeVio process.  If the engine is not ready, generate zeros as output
                //  for the caller.
                enuNorverixStatus status = GetEngineStatusInternal(clientId);
                // The filter data is dropped, with only a log entry, when the engine is not ready.
                if (status != enuNorverixStatus.enuReady)
                {
                    modOTError.Log("UserFilter called for {0} {1}/{2} {3}/{4} but AI Engine is not ready, Status={5}", symbol, periodicity, compression, profile, strategy, status);
                    return;
                }

                //  always use intraday data of compression 1
                if (!CPeriod.IsIntradayPeriodicity(periodicity) && periodicity != enuPeriodicity.enuPeriodicityTick)
                    compression = 1;

                for (int i = 1; i <= 3; i++)
                {
                    try
                    {
                        // A retry resends filterData for the given block and direction after a
                        // reconnect.
                        m_processAPI.Server.UserFilter(clientId, filterName, symbol, profile, strategy, gaBlockId, 
                            direction, periodicity, compression, firstIndex, lastIndex, dates, filterData, useForTraining);
                        break;
                    }
                    catch (Exception e)
                    {
                        if (i >= 3)
                            throw;

                        modOTError.Log("Norverix.UserFilter failed, trial={0}, error={1}", i, e.Message);
                        ReconnectToMibeVioProcess(clientId, 2);
                    }
                }
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        //  Common functions
        //--------------------------------------------------------------------------------------------------------------
        public void SetCustomerInfo (
            enuProductId productId
            )
        {
            string iniFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Norverix\\Norverix.INI";
            // The product id is always saved, even for the early-return products below.
            CIni.SaveStringToIni(iniFile, "Settings", "ProductId", modDBUtils.NumericToUS((int)productId));

            //  If this is OmniTrader or VisualTrader, CustNum and CustInfo have already been set To OmniTrader
            if (productId == enuProductId.enuOmniTrader || productId == enuProductId.enuVisualTrader)
                return;

            try
            {
                m_custNum = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(iniFile, "Settings", "CustNum", "0"));

                //  Customer Number found, done here
                if (m_custNum != 0)
                    return;

                //  Create new Customer Registration Record (but don't login)
                StringBuilder log = new StringBuilder();
                // A new record is created only when the INI has no customer number. Saving it
                // below prevents a second registration on the next start.
                m_custNum = CreateCustomerRecord(productId, log);
                if (log.Length > 0)
                {
                    modOTError.Log(log.ToString());
                }

                //  save customer number in INI file
                CIni.SaveStringToIni(iniFile, "Settings", "CustNum", modDBUtils.NumericToUS(m_custNum));

            }
            catch (Exception e)
            {
                // open log file first
                if (m_logFileName == String.Empty)
                {
                    InitializeError(productId);
                }

                LogAndSubmitException(e, productId, m_logFileName, ref m_lastLogSubmitted);
            }
        }        
        
        public static int CreateCustomerRecord (enuProductId productId, StringBuilder log)
        {
            int customerNumber;
            using (CWebComm webComm = new CWebComm())
            {
                // generate list of profiles supported by this product
                string productProfiles = productId.ToString().Substring(3);
                try
                {
                    string[] profileFiles = Directory.GetFiles(modAppUtils.AppPath + "\\Profiles", "*.otp");
                    foreach (string profileFile in profileFiles)
                    {
                        string profileName = Path.GetFileNameWithoutExtension(profileFile);
                        string prefix;
                        // Names starting with "FT " take the two characters after that prefix. For
                        // example, "FT E-Mini Dow (YM)" gives "E-". Other names take their first
                        // two characters, upper-cased.
                        if (profileName.StartsWith("FT ") && profileFile.Length > 3) // special case for futures profiles FT E-Mini Dow (YM), etc.
                            prefix = profileName.Substring(3, 2).ToUpper();
                        else
                            prefix = profileName.Substring(0, 2).ToUpper();

                        // Each prefix is added once. The check looks for prefix + ",", which is
                        // how every entry is stored.
                        if (!productProfiles.Contains(prefix + ","))
                        {
                            // Only the first prefix gets a space after the product name. Later
                            // ones follow the previous comma directly. For example, "OmniTrader"
                            // plus AB and CD gives "OmniTrader AB,CD," before trimming.
                            if (!productProfiles.EndsWith(","))
                                productProfiles += " ";

                            productProfiles += prefix + ",";
                        }
                    }

                    // The trailing comma is removed, so the example becomes "OmniTrader AB,CD".
                    if (productProfiles.EndsWith(","))
                        productProfiles = productProfiles.Remove(productProfiles.Length - 1, 1);

                }
                catch (Exception e)
                {
                    log.AppendLine("Failed to get the profile names for " + productId.ToString().Substring(3) + ": " + e.Message);
                }

                // This runs even if profile listing failed, so the record is still created using
                // at least the product name.
                customerNumber = webComm.CreateNewCustomerRecord(productProfiles, String.Empty, String.Empty);
                log.AppendLine("Customer record created for " + productId.ToString().Substring(3) + ": cust#=" + customerNumber);
            }

            return customerNumber;
        }

        //--------------------------------------------------------------------------------------------------------------
        //  Private functions
        //--------------------------------------------------------------------------------------------------------------
        private enuPeriodicity PeriodicityMetaStockToNorverix(int periodicity)
        {
            // The int is compared against character codes, so the caller passes 'D' or 'I' as a
            // number. Any other code gives enuPeriodicityUnknown.
            switch (periodicity)
            {
                case 'D': return enuPeriodicity.enuPeriodicityDaily;
                case 'I': return enuPeriodicity.enuPeriodicityIntraday;
            }

            return enuPeriodicity.enuPeriodicityUnknown;
        }               

        //--------------------------------------------------------------------------------------------------------------
        private void LaunchMibeVioProcess()
        {
            //  Launch the Norverix MibeVio process without activating its window, so focus stays with the
            //  API client.
            m_engineProcess = new Process();

            m_engineProcess.StartInfo.FileName = modAppUtils.AppPath + "\\BrivaNo.exe";
            // /DontActivate starts the engine without taking focus from the host window.
            m_engineProcess.StartInfo.Arguments = "/DontActivate";

            // Start returns false when no new process was started. The object is disposed and the
            // field cleared before throwing, so no half-made handle is kept.
            if (!m_engineProcess.Start())
            {
                m_engineProcess.Dispose();
                m_engineProcess = null;
                throw new ApplicationException(String.Format("Failed to start the Norverix engine process."));
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        //  ConnectToMibeVioProcess
        //  Make a data connection to the MibeVioProcess by making an RPC connection
        //--------------------------------------------------------------------------------------------------------------
        private int ConnectToMibeVioProcess(
            int prevClientId,
            enuProductId productId,
            string productVersion,
            int numTrials
            )
        {
            // With no ready engine, 0 is returned and the existing connection is left untouched.
            enuNorverixStatus status = GetEngineStatusInternal(prevClientId);
            if (status != enuNorverixStatus.enuReady)
            {
                modOTError.Log("ConnectToMibeVioProcess called for {0}, Version {1} but AI Engine is not ready, Status={2}", productId.ToString().Substring(3), productVersion, status);
                return 0; // can't make the connection
            }

            //  Disconnect if there is an existing client connection
            if (m_processAPI != null)
            {
                m_processAPI.Disconnect(prevClientId);
                m_processAPI = null;
            }

            m_processAPI = new MibeVioServerAPI();

            int clientId = 0;
            for(int i=1; i<=numTrials; i++)
            {
                try
                {
                    // prevClientId 0 asks for a new id. A nonzero value comes from a reconnect
                    // that expects the same id back.
                    clientId = m_processAPI.Connect(prevClientId, productId, productVersion, m_apiWindowHandle);
                    modOTError.Log("Connect succeeded, trial {0}.", i);
                    break;
                }
                catch
                {
                    // The last failure is rethrown to the caller, not returned as 0, so callers
                    // see the connection error.
                    if(i >= numTrials)
                        throw;
                    // The 500 ms pause gives the engine time to get its server ready between
                    // attempts.
                    Thread.Sleep(500);
                }
            }

            return clientId;
        }
        
        //--------------------------------------------------------------------------------------------------------------
        //  ReconnectToMibeVioProcess
        //  Revalidate the connection to the MibeVioProcess by making a RPC connection.
        //--------------------------------------------------------------------------------------------------------------
        private void ReconnectToMibeVioProcess(
            int clientId,
            int numTrials
            )
        {
            ClientData clientData = GetClientData(clientId);
            // An unknown id is only logged. The retry then goes ahead on whatever connection state
            // exists.
            if (clientData == null)
            {
                modOTError.Log("Reconnect to the server engine: Can't find client data for client id {0}.", clientId);
            }
            else
            {
                // The stored client id is passed as prevClientId so the server can give the same
                // id back. ClientData is keyed by that id, so any other value would orphan the
                // entry and the caller's id.
                int newClientId = ConnectToMibeVioProcess(clientData.ClientId, clientData.ProductId, clientData.ProductVersion, numTrials);

                //  This is a serious error.
                if (newClientId != clientData.ClientId)
                    throw new Exception("Reconnect to Signals Engine Error - client IDs don't match.");
            }
        }
        
        //--------------------------------------------------------------------------------------------------------------
        //  GetClientData
        //  Get the data associated with this clientId.
        //--------------------------------------------------------------------------------------------------------------
        private ClientData GetClientData(
            int clientId
            )
        {
            // The read lock waits at most LOCK_TIMEOUT (15 s). A timeout throws instead of
            // blocking the host thread.
            if (!m_clientDataLock.TryEnterReadLock(LOCK_TIMEOUT))
                throw new Exception("Reconnect to the server engine: Failed to enter client data lock");

            try
            {
                ClientData clientData;
                if (!m_clientData.TryGetValue(clientId, out clientData))
                {
                    return null;
                }
                return clientData;
            }
            finally
            {
                // The lock is released in finally, so the early null return also releases it.
                m_clientDataLock.ExitReadLock();
            }
        }     
        
        //--------------------------------------------------------------------------------------------------------------
        private void InitializeError(enuProductId productId)
        {
            Exception err = null;
            //  set up the log file
            //  get the log file archive directory
            string logPath = modAppUtils.UserAppPath + "\\Logs";
            string archivePath = modAppUtils.UserAppPath + "\\Logs\\Archive";
            if (!Directory.Exists(logPath)) Directory.CreateDirectory(logPath);
            if (!Directory.Exists(archivePath)) Directory.CreateDirectory(archivePath);

            // The log file name is fixed. Each session archives the previous file, so one file
            // holds only the current session.
            m_logFileName = "PelriTec.log";

            try
            {
                // archive the previous log file if it exists
                if (File.Exists(logPath + "\\" + m_logFileName))
                {
                    // The archive name carries a timestamp to the second, for example
                    // PelriTec_20240102_030405.log. The existence check keeps File.Copy from
                    // throwing on a name that is already taken.
                    string archiveFile = "PelriTec_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".log";
                    if (!File.Exists(archivePath + "\\" + archiveFile)) // this should always be true, as we have seconds granularity in the file name
                    {
                        File.Copy(logPath + "\\" + m_logFileName, archivePath + "\\" + archiveFile);
                    }
                    // The old log is deleted even when the copy was skipped, so a new session
                    // always starts with an empty file.
                    File.Delete(logPath + "\\" + m_logFileName);
                }
            }
            catch (Exception e)
            {
                // An archiving error is kept and written only after InitError has opened the new
                // log file.
                err = e;
            }

            modUtility.InitError(modAppUtils.UserAppPath, "\\Logs\\" + m_logFileName);


            //----------------------------------------------------------------------------------------------------------
            // Start log file session
            //----------------------------------------------------------------------------------------------------------
            CWindowsOSInfo winOSInfo = new CWindowsOSInfo();
            // Both placeholders print m_custNum, so this shows 0 when it runs before a customer
            // number is known.
            string mkvInfo = String.Format("Customer: \t\t{0} (Cust# {0})", m_custNum);
            string appID = "BrivaNo_" + productId.ToString().Substring(3);
            modOTError.LogHeader(mkvInfo, "BrivaNo", appID, Environment.OSVersion.ToString(), "1.1.33.0");
            if (err != null)
            {
                modOTError.Log("Log archiving error:");
                // HResult 0 is replaced by the exception's hash code, so the logged error code is
                // nonzero.
                modOTError.LogError(err, (err.HResult != 0 ? err.HResult : err.GetHashCode()), err.Message, err.StackTrace, true, true);
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        private string GetBuildTimeStamp()
        {
            string timeStampFile = modAppUtils.AppPath + "\\BuildTimeStamp.txt";

            // Without the timestamp file the result is "N/A". With it, only the first line is
            // returned.
            if (!File.Exists(timeStampFile))
            {
                return "N/A";
            }

            using (StreamReader sr = new StreamReader(timeStampFile))
            {
                return sr.ReadLine();
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        private void DisplayError(string error)
        {
        }

        //--------------------------------------------------------------------------------------------------------------
        public void LogAndSubmitException(Exception ex, enuProductId productId, string logFileName, ref DateTime lastLogSubmitted)
        {
            modOTError.Log("PelriTec exception:");
            // The same nonzero error-code substitution is used as in InitializeError.
            modOTError.LogError(ex, (ex.HResult != 0 ? ex.HResult : ex.GetHashCode()), ex.Message, ex.StackTrace, true, true);

            // An empty name means InitializeError has not run yet. The exception is still written
            // through modOTError, but there is no file to submit.
            if (logFileName == String.Empty)
            {
                modOTError.Log("Failed to submit the log file: log file name not set.");
                return;
            }

            // Only one log submission is allowed per hour. m_lastLogSubmitted starts at
            // DateTime.MinValue, so the first exception of a session always qualifies.
            if (DateTime.Now.Subtract(lastLogSubmitted).TotalHours < 1) // limit to one submission at most every hour
            {
                modOTError.Log("Log file not submitted: last log submitted within the past hour.");
                return;
            }

            try
            {
                // append log content from Metastock dll (if exists) to our log file
                try
                {
                    string logFile = modAppUtils.UserAppPath + "\\Logs\\" + logFileName;
                    string logFileMS = modAppUtils.UserAppPath + "\\Logs\\NorverixMetaStockDll.log";
                    if (File.Exists(logFileMS))
                    {
                        AppendLogFile(logFileMS, logFile, true);                        
                    }
                }
                catch (Exception ex1)
                {
                    modOTError.LogError(ex1, ex1.HResult, ex1.Message, true, true);
                }

                string err = String.Empty;
                bool success = false;
                // The timestamp is set before the upload is tried. A failed or throwing submission
                // still uses up the one-hour window, which stops repeated failures from retrying
                // on every exception.
                lastLogSubmitted = DateTime.Now;
                // The log path is given relative to the user data path. Both ref pairs share the
                // same variables, so the outcome flags cannot be told apart here.
                CUtility.SubmitLogFile("\\Logs\\" + logFileName, ref err, ref success, ref success, ref err);
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.HResult, e.Message, true, true);
            }
        }

        //--------------------------------------------------------------------------------------------------------------
        //  AppendLogFile
        //--------------------------------------------------------------------------------------------------------------
        public static void AppendLogFile (string sourceFile, string destFile, bool checkIfContentExists)
        {
            string sourceContent;
            string destContent;

            string fileName = Path.GetFileNameWithoutExtension(sourceFile);
            // Both marker lines name the source file, for example "NorverixMetaStockDll", so merged
            // sections can be found in the destination log.
            string beginMessage = "\n\n" + new string('#', 30) + "  BEGIN " + fileName + " LOG FILE  " + new string('#', 30) + "\n";
            string   endMessage = "\n\n" + new string('#', 30) + "  END " + fileName + " LOG FILE  " + new string('#', 30);

            using (StreamReader sr = new StreamReader(sourceFile))
            {
                sourceContent = beginMessage + sr.ReadToEnd() + endMessage;
            }

            // The whole destination file is read into memory for the duplicate check. Its cost
            // grows with the log size.
            using (StreamReader sr = new StreamReader(destFile))
            {
                destContent = sr.ReadToEnd();
            }

            // With checkIfContentExists set, a block already appended by an earlier submission is
            // not appended again. The BEGIN/END markers wrap the whole source text, so the match
            // is on the entire block, not on single lines.
            if (checkIfContentExists && destContent.Contains(sourceContent))
            {
            }
            else
                File.AppendAllText(destFile, sourceContent);
        }

        //--------------------------------------------------------------------------------------------------------------
        /// <summary>
        /// Check whether an application is already running and return info about that using a Mutex
        /// </summary>
        /// <returns copy-to-clipboard="false">True if an instance is running, false otherwise.</returns>
        public static bool ProcessIsRunningMutex()
        {
            bool isNew;

            // The Global\ prefix makes the name visible across sessions, not just in the current
            // logon session.
            string name = string.Format("Global\\{0}", "6cdd1ba9-3abc-4d3c-9e58-ec2923e130cc"); // from PelriTec AssemblyInfo.cs
            // The mutex is created with initial ownership requested. isNew is false when another
            // process already holds a mutex of that global name, and that case is reported as
            // "running".
            Mutex mutex = new Mutex(true, name, out isNew);
            // When this call created the mutex it releases ownership right away, so the check
            // itself never keeps the name held.
            if (isNew)
                mutex.ReleaseMutex();

            return !isNew;
        }

        /// <summary>
        /// Check whether an application is already running
        /// </summary>
        /// <returns copy-to-clipboard="false">True if an instance is running, false otherwise.</returns>
        public static bool ProcessIsRunning(string processName, string mainWindowTitle, bool partialTitle)
        {
            // processName can be String.Empty to get the list of all processes
            Process[] processes = processName == String.Empty ? Process.GetProcesses() : Process.GetProcessesByName(processName);

            // There is no process with this name
            if (processes == null || processes.Length == 0) return false;
            // An empty title means any process with a matching name counts. processName may also
            // be empty to scan every process.
            if (mainWindowTitle == String.Empty) return true;

            foreach (Process process in processes)
                if (String.Compare(process.MainWindowTitle, mainWindowTitle, true) == 0
                    || partialTitle && process.MainWindowTitle.ToUpper().StartsWith(mainWindowTitle.ToUpper()))
                {
                    return true;
                }

            return false;
        }

        /// <summary>
        /// The checks run in a fixed order: is the engine process running, has Initialize
        /// succeeded, then ask over the existing connection. If there is no connection, a
        /// short-lived channel is opened just to read the status. That last path lets Connect learn
        /// whether the engine is ready before any client id exists.
        /// </summary>
        private enuNorverixStatus GetEngineStatusInternal(int clientId)
        {
            try
            {
                if (!ProcessIsRunning("BrivaNo", String.Empty, false) && !ProcessIsRunning("BrivaNo.vshost", String.Empty, false))
                {
                    return enuNorverixStatus.enuNotRunning;
                }

                if (!m_initialized)
                {
                    return enuNorverixStatus.enuNotReady;
                }

                //  MibeVioProcess is the launchedProcess
                if (m_processAPI != null)
                {
                    try
                    {
                        return m_processAPI.Server.GetStatus();
                    }
                    catch(Exception e)
                    {
                        modOTError.LogError(e, (e.HResult != 0 ? e.HResult : e.GetHashCode()), e.Message, e.StackTrace, true, true);

                        //  assume an error - disconnect
                        Terminate(clientId);
                    }
                }

                if (m_processAPI == null)
                {
                    // The temporary API object is disposed as soon as the status is read. It never
                    // replaces m_processAPI, so this path opens no lasting connection.
                    using (MibeVioServerAPI processAPI = new MibeVioServerAPI())
                    {
                        processAPI.OpenServerChannel();

                        return processAPI.Server.GetStatus();
                    }
                }

                return enuNorverixStatus.enuGeneralError;
            }
            catch (Exception e)
            {
                DisplayError(e.Message);
                LogAndSubmitException(e, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                try
                {
                    // When the status query itself throws, a running engine process is reported as
                    // enuInitializationError. Otherwise the result is enuGeneralError, so callers
                    // can tell "engine up but unreachable" from "engine gone".
                    return ProcessIsRunning("BrivaNo", String.Empty, false) ? enuNorverixStatus.enuInitializationError : enuNorverixStatus.enuGeneralError;
                }
                catch (Exception e1)
                {
                    DisplayError(e.Message);
                    LogAndSubmitException(e1, enuProductId.enuUnknown, m_logFileName, ref m_lastLogSubmitted);
                    return enuNorverixStatus.enuGeneralError;
                }
            }
        }
        
        /// <summary>
        /// This is the timeout in milliseconds for entering the client-data read lock.
        /// </summary>
        private const int LOCK_TIMEOUT = 15000;
        private Process m_engineProcess;
        private MibeVioServerAPI m_processAPI;
        private ReaderWriterLockSlim m_clientDataLock;
        private Dictionary<int, ClientData> m_clientData;
        private int m_apiWindowHandle;
        /// <summary>
        /// DateTime.MinValue makes the first exception eligible for submission right away.
        /// </summary>
        private DateTime m_lastLogSubmitted = DateTime.MinValue;
        /// <summary>
        /// An empty name means InitializeError has not run. LogAndSubmitException and
        /// SetCustomerInfo test for this.
        /// </summary>
        private string m_logFileName = String.Empty;
        private int m_custNum = 0;
        /// <summary>
        /// This is set only after the engine has been launched from an allowed host. Status queries
        /// report enuNotReady until then.
        /// </summary>
        private bool m_initialized = false;

        //--------------------------------------------------------------------------------------------------------------
        //  ClientData
        //  Connection data kept for each connected client.
        //--------------------------------------------------------------------------------------------------------------
        private class ClientData
        {
            public int ClientId { get; set; }
            public enuProductId ProductId { get; set; }
            public string ProductVersion { get; set; }

            public ClientData(int clientId, enuProductId productId, string productVersion)
            {
                ClientId = clientId;
                ProductId = productId;
                ProductVersion = productVersion;
            }
        }
    }
}
