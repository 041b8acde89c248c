/*
 * Runs the signal server that desktop and web clients connect to. MibeVioServerHost is a lazily
 * created singleton that opens a WCF ServiceHost around one MibeVioServer object, plus a
 * WebServiceHost whose MibeVioServerWeb parses string and stream arguments and makes the same
 * calls through MibeVioServerHost.Instance. Clients Connect to get an id, then send price bars
 * with UsingSymbol, TrainData, UserFilter or GetSignals. GetSignals runs the strategy analyzer and
 * caches per-bar codes, statistics, stops and pattern data in that client's ClientData, and
 * GetStatistic, GetStop and the pattern getters read them back by the same
 * symbol;profile;strategy;periodicity;compression key. A reader-writer lock guards the client map,
 * each ClientData has its own write lock, and a third lock lets only one Analyze run at a time
 * while m_runningClientId tells the IDataProvider methods whose cached bars to serve.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Threading;
using System.Windows.Forms;

using PelviLix;
using CallaRo;
using MibeVio;
using NSVotingEngine;


namespace MibeVio
{
    /// <summary>
    /// Owns the two WCF hosts. Start must run before any forwarding member: they read the
    /// MibeVioServer back from the client host's SingletonInstance, and apart from
    /// DisconnectAllClients, which checks for null, they throw a NullReferenceException before
    /// Start.
    /// </summary>
    public class MibeVioServerHost : IDisposable
    {
        #region Public members

        /// <summary>
        /// Created on first read of Instance; the web service class reaches the server only through
        /// it.
        /// </summary>
        private static MibeVioServerHost m_instance = null;

        /// <summary>
        /// Protected so outside code goes through Instance; the hosts are created later by Start,
        /// not here.
        /// </summary>
        protected MibeVioServerHost()
        {
        }

        public static MibeVioServerHost Instance
        {
            get
            {
                // The first caller of Instance creates the object; later reads return that same
                // object.
                if (m_instance == null)
                {
                    m_instance = new MibeVioServerHost();
                }
                return (m_instance);
            }
        }

        /// <summary>
        /// Passing an object instance to ServiceHost makes WCF use that one object for every call,
        /// which WCF accepts because MibeVioServer is marked InstanceContextMode.Single; the
        /// forwarding members below read it back through SingletonInstance.
        /// </summary>
        public void Start()
        {
            // Open the host for Windows clients: its endpoint (binary messages over TCP on this machine, 10MB
            // messages) is BrivaNo.exe.config's, for Mono's WCF has no named pipes (nor AddDefaultEndpoints).
            m_clientHost = new ServiceHost(new MibeVioServer(this));

            // A failure to open here propagates to the caller of Start, unlike the web host below,
            // whose failure is only logged and leaves the client host running.
            m_clientHost.Open();

            // Open a WebServices host for web clients (a web service host: Mono's plain ServiceHost with the web
            // binding leaves an ambient transaction on the thread, which every later database connection joins).
            try
            {
                // Given a type rather than an instance, the web host creates MibeVioServerWeb
                // itself; that class forwards every call through MibeVioServerHost.Instance to the
                // same MibeVioServer as the client host.
                m_webHost = new System.ServiceModel.Web.WebServiceHost(typeof(MibeVioServerWeb));
                m_webHost.Open();
            }
            catch (Exception ex)
            {
                // Logged under UNDEFINED because no client is involved yet; m_webHost stays
                // unopened, or null if its constructor threw.
                Program.LogAndSubmitException(ex, enuProductId.UNDEFINED);
            }
        }

        /// <summary>
        /// Clients are disconnected first, while the server object is still reachable, so each
        /// session gets its LogDisconnect before the hosts close. Each host is closed only when
        /// Opened or Opening. Any exception in the sequence is logged and not rethrown, and it
        /// skips the steps after it.
        /// </summary>
        public void Stop()
        {
            try
            {
                this.DisconnectAllClients();

                if (m_clientHost.State == CommunicationState.Opened ||
                    m_clientHost.State == CommunicationState.Opening)
                {
                    m_clientHost.Close();
                }

                if (m_webHost.State == CommunicationState.Opened ||
                    m_webHost.State == CommunicationState.Opening)
                {
                    m_webHost.Close();
                }
            }
            catch (Exception e) {
                modOTError.LogException(e, false);
            }
        }

        /// <summary>
        /// Explicit interface implementation, so callers need an IDisposable reference or a using
        /// block; Stop runs first so sessions are logged out before both hosts are disposed.
        /// </summary>
        void IDisposable.Dispose()
        {
            this.Stop();
            ((IDisposable)m_clientHost).Dispose();
            ((IDisposable)m_webHost).Dispose();
        }

        /// <summary>
        /// MUST BE CALLED RIGHT AFTER THE PRODUCT SETTINGS HAVE BEEN LOADED - DO NOT PUT IT IN CONSTRUCTOR AS THIS CLASS IS CONSTRUCTED
        /// BEFORE PRODUCT SETTINGS HAVE BEEN LOADED.
        /// </summary>
        public void Initialize()
        {
            // Needs Start to have run, because the data manager receives the running MibeVioServer
            // as its IDataProvider from the client host; before Start m_clientHost is null and
            // this line throws.
            OTDataMgr.Instance.Initialize(m_clientHost.SingletonInstance as IDataProvider, EngineSettings.UseOmniData);
        }

        /// <summary>
        /// The Training members read and clear the server-wide training state that TrainData
        /// records; they describe the last training batch, whichever client sent it.
        /// </summary>
        public bool TrainingRequestDetected
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingRequestDetected);
            }
        }

        public string TrainingProfile
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingProfile);
            }
        }

        public enuPeriodicity TrainingPeriodicity
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingPeriodicity);
            }
        }

        public short TrainingCompression
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingCompression);
            }
        }

        public DateTime TrainingStartDate
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingStartDate);
            }
        }

        public DateTime TrainingEndDate
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).TrainingEndDate);
            }
        }

        /// <summary>
        /// Clearing the profile and the last-call time makes TrainingRequestDetected false and
        /// stops UsingSymbol and UserFilter from saving training data until TrainData runs again.
        /// </summary>
        public void ResetTrainingFlags()
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).ResetTrainingFlags();
        }

        /// <summary>
        /// Names the client whose cached bars GetDPFromCache and AddDPToCache use; GetSignals sets
        /// it for the length of its Analyze call and then puts it back to 0.
        /// </summary>
        public int RunningClientID
        {
            get
            {
                return (((MibeVioServer)m_clientHost.SingletonInstance).RunningClientID);
            }
            set
            {
                ((MibeVioServer)m_clientHost.SingletonInstance).RunningClientID = value;
            }
        }

        /// <summary>
        /// Passing true also drops every client's cached price bars; false keeps them and clears
        /// only computed results and GA filters.
        /// </summary>
        public void ResetSignalsCache(bool resetCachedSymbols)
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).ResetSignalsCache(resetCachedSymbols);
        }

        /// <summary>
        /// Returns the new or reused client id, or 0 when connecting failed.
        /// </summary>
        public int Connect(int prevClientId, enuProductId productId, string productVersion, int clientWindowHandle)
        {
            return (((MibeVioServer)m_clientHost.SingletonInstance).Connect(prevClientId, productId, productVersion, clientWindowHandle));
        }


        public enuNorverixStatus GetStatus()
        {
            return (((MibeVioServer)m_clientHost.SingletonInstance).GetStatus());
        }

        public void Disconnect(int clientId)
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).Disconnect(clientId);
        }

        /// <summary>
        /// Unlike the other forwarders this one checks for a missing host or server, so Stop can
        /// run after a failed Start without a NullReferenceException here.
        /// </summary>
        public void DisconnectAllClients()
        {
            if (m_clientHost != null && m_clientHost.SingletonInstance != null)
            {
                ((MibeVioServer)m_clientHost.SingletonInstance).DisconnectAllClients();
            }
        }

        /// <summary>
        /// Returns the number of profile names and hands the array back through profiles.
        /// </summary>
        public int GetProfiles(ref string[] profiles)
        {
            return (((MibeVioServer)m_clientHost.SingletonInstance).GetProfiles(ref profiles));
        }

        /// <summary>
        /// Forwards unchanged; values receives one code per bar from firstIndex to lastIndex.
        /// </summary>
        public int GetSignals(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression,
                              int firstIndex, int lastIndex, bool forceRefresh, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, ref float[] values)
        {
            return (((MibeVioServer)m_clientHost.SingletonInstance).GetSignals(clientId, symbol, profile, strategy, periodicity, compression, firstIndex, lastIndex, forceRefresh,
                                                                                   dates, open, high, low, close, volume, ref values));
        }

        public void UsingSymbol(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex, DateTime[] dates,
                                float[] open, float[] high, float[] low, float[] close, float[] volume, bool useForTraining)
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).UsingSymbol(clientId, symbol, profile, strategy, periodicity, compression, firstIndex, lastIndex, dates,
                                                                            open, high, low, close, volume, useForTraining);
        }

        public void TrainData(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex, DateTime[] dates,
                              float[] open, float[] high, float[] low, float[] close, float[] volume)
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).TrainData(clientId, symbol, profile, strategy, periodicity, compression,
                                                                          firstIndex, lastIndex, dates, open, high, low, close, volume);
        }

        /// <summary>
        /// Posts the message number to every connected client that registered a window handle.
        /// </summary>
        public void BroadcastMessage(int message)
        {
            ((MibeVioServer)m_clientHost.SingletonInstance).BroadcastMessage(message);
        }

        #endregion


        #region Web engine server

        /// <summary>
        /// Web-facing adapter: every argument arrives as a string, and price bars as a text stream,
        /// is parsed with Int32.Parse or Int16.Parse and passed on to the host singleton. A
        /// malformed number throws FormatException out of the operation, because nothing in this
        /// class catches it. Results go back as strings, with arrays joined by '|'.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
        public class MibeVioServerWeb : IMibeVioServerWeb
        {
            public MibeVioServerHost Host { get; set; }


            public string Connect(string prevClientId, string productId, string productVersion)
            {
                // The window handle is always 0 for web clients, so BroadcastMessage never posts
                // to them; the id comes back as a decimal string, "0" meaning failure.
                return (MibeVioServerHost.Instance.Connect(Int32.Parse(prevClientId), (enuProductId)Int32.Parse(productId), productVersion, 0).ToString());
            }

            public string GetStatus()
            {
                // The status goes back as the enum's ToString text, normally the member name
                // rather than its number.
                return (MibeVioServerHost.Instance.GetStatus().ToString());
            }

            public void Disconnect(string clientId)
            {
                MibeVioServerHost.Instance.Disconnect(Int32.Parse(clientId));
            }

            /// <summary>
            /// Joins the names with '|' and no trailing separator: three profiles A, B and C give
            /// "A|B|C", and a count of 0, including a failure inside GetProfiles, gives an empty
            /// string.
            /// </summary>
            public string GetProfilesWeb()
            {
                string[] profiles = null;
                int result = MibeVioServerHost.Instance.GetProfiles(ref profiles);

                StringBuilder sProfiles = new StringBuilder();
                for (int i = 0; i < result; i++)
                {
                    sProfiles.Append(profiles[i]);
                    if (i < (result - 1)) sProfiles.Append("|");
                }

                return (sProfiles.ToString());
            }

            /// <summary>
            /// Parses the bars into arrays indexed from 0 to lastIndex, runs GetSignals and returns
            /// lastIndex + 1 pipe-separated fields, the first firstIndex of them empty.
            /// </summary>
            public string GetSignalsWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression,
                                        string firstIndex, string lastIndex, string forceRefresh, Stream priceData)
            {
                int first = Int32.Parse(firstIndex);
                int last = Int32.Parse(lastIndex);

                float[] values = null;
                DateTime[] dates;
                float[] open = null;
                float[] high = null;
                float[] low = null;
                float[] close = null;
                float[] volume = null;
                // ParsePriceData writes the stream's rows at positions firstIndex onward, so the
                // arrays line up with the bar indices GetSignals receives.
                ParsePriceData(priceData, first, last, out dates, out open, out high, out low, out close, out volume);

                // forceRefresh arrives as a number: any nonzero value forces a new analysis
                // instead of a cache hit.
                int result = MibeVioServerHost.Instance.GetSignals(Int32.Parse(clientId), symbol, profile, strategy, (enuPeriodicity)Int32.Parse(periodicity), Int16.Parse(compression), Int32.Parse(firstIndex), Int32.Parse(lastIndex), Int32.Parse(forceRefresh) != 0,
                                                                    dates, open, high, low, close, volume,
                                                                    ref values);

                // The capacity is only an initial size hint for the builder.
                StringBuilder sValues = new StringBuilder(last + 2);
                // One empty field per bar before firstIndex, so the web client can index the reply
                // by its own bar numbers.
                for (int i = 0; i < first; i++)
                {
                    sValues.Append("|");
                }

                // values holds one entry per requested bar, and a zero is written as an empty
                // field. Example: firstIndex 2, lastIndex 4 and values {1, 0, -2} give "||1||-2",
                // five fields for bars 0 to 4.
                for (int i = 0; i < last - first + 1; i++)
                {
                    if (values[i] != 0)
                    {
                        // float.ToString uses the server's current culture, so the decimal
                        // separator follows its regional settings.
                        sValues.Append(values[i].ToString());
                    }
                    if (i < (last - first)) sValues.Append("|");
                }

                return (sValues.ToString());
            }

            /// <summary>
            /// Same parsing as GetSignalsWeb; useForTraining is true for any nonzero number.
            /// </summary>
            public void UsingSymbolWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression,
                                       string firstIndex, string lastIndex, string useForTraining, Stream priceData)
            {
                int first = Int32.Parse(firstIndex);
                int last = Int32.Parse(lastIndex);

                DateTime[] dates;
                float[] open = null;
                float[] high = null;
                float[] low = null;
                float[] close = null;
                float[] volume = null;
                ParsePriceData(priceData, first, last, out dates, out open, out high, out low, out close, out volume);

                MibeVioServerHost.Instance.UsingSymbol(Int32.Parse(clientId), symbol, profile, strategy, (enuPeriodicity)Int32.Parse(periodicity), Int16.Parse(compression), Int32.Parse(firstIndex), Int32.Parse(lastIndex), dates,
                                                        open, high, low, close, volume, Int32.Parse(useForTraining) != 0);
            }

            /// <summary>
            /// Same stream format as the other web calls; the parsed bars go to TrainData, which
            /// adds them to the current training batch.
            /// </summary>
            public void TrainDataWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression,
                                     string firstIndex, string lastIndex, Stream priceData)
            {
                int first = Int32.Parse(firstIndex);
                int last = Int32.Parse(lastIndex);

                DateTime[] dates;
                float[] open = null;
                float[] high = null;
                float[] low = null;
                float[] close = null;
                float[] volume = null;
                ParsePriceData(priceData, first, last, out dates, out open, out high, out low, out close, out volume);

                MibeVioServerHost.Instance.TrainData(Int32.Parse(clientId), symbol, profile, strategy, (enuPeriodicity)Int32.Parse(periodicity), Int16.Parse(compression),
                                                      Int32.Parse(firstIndex), Int32.Parse(lastIndex), dates, open, high, low, close, volume);
            }

            /// <summary>
            /// Reads one bar per non-blank line, fields separated by '|': a date in yyyy.MM.dd
            /// HH:mm:ss form, then open, high, low, close and volume. The arrays are sized
            /// lastIndex + 1 and rows fill them from firstIndex upward, leaving earlier slots at
            /// their defaults. Example: firstIndex 3, lastIndex 5 and three rows fill slots 3 to 5
            /// and return 3; a fourth row would index slot 6 and throw IndexOutOfRangeException,
            /// and fewer rows leave the tail at zero.
            /// </summary>
            private int ParsePriceData(Stream priceData, int firstIndex, int lastIndex, out DateTime[] dates, out float[] open, out float[] high, out float[] low, out float[] close, out float[] volume)
            {
                dates = new DateTime[lastIndex + 1];
                open = new float[lastIndex + 1];
                high = new float[lastIndex + 1];
                low = new float[lastIndex + 1];
                close = new float[lastIndex + 1];
                volume = new float[lastIndex + 1];
                int index = firstIndex;

                // Disposing the reader also disposes the request stream.
                using (StreamReader reader = new StreamReader(priceData))
                {
                    char[] s = "\r\n".ToCharArray();

                    while (!reader.EndOfStream)
                    {
                        string line = reader.ReadLine().Trim();
                        // Blank lines and a line holding only a NUL character are skipped without
                        // using a slot.
                        if (line == string.Empty || line == '\0'.ToString())
                            continue;

                        // A row with fewer than six fields throws IndexOutOfRangeException; the
                        // prices are parsed with the current culture.
                        string[] tokens = line.Split('|');

                        // ParseExact needs exactly this layout; any other layout throws
                        // FormatException.
                        dates[index] = DateTime.ParseExact(tokens[0], "yyyy.MM.dd HH:mm:ss", null);
                        open[index] = Single.Parse(tokens[1]);
                        high[index] = Single.Parse(tokens[2]);
                        low[index] = Single.Parse(tokens[3]);
                        close[index] = Single.Parse(tokens[4]);
                        volume[index] = Single.Parse(tokens[5]);
                        index++;
                    }
                }

                return (index - firstIndex);
            }
        }
        #endregion


        #region MibeVio server

        /// <summary>
        /// The service implementation and the engine's IDataProvider in one object. All clients
        /// share this single instance, so per-client state lives in ClientData entries guarded by
        /// locks rather than in separate service instances.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
        public class MibeVioServer : IMibeVioServer, IDataProvider
        {
            /// <summary>
            /// Leaves m_server unset; CommonCostruct creates the collections and locks for either
            /// constructor.
            /// </summary>
            public MibeVioServer()
            {
                this.CommonCostruct();
            }

            public MibeVioServer(MibeVioServerHost server)
            {
                m_server = server;

                this.CommonCostruct();
            }


            #region Public members

            public int RunningClientID
            {
                get { return (m_runningClientId); }
                set { m_runningClientId = value; }
            }

            /// <summary>
            /// True only between 10 and 15 seconds after the last TrainData call, and only while a
            /// training profile is set. Example: with the last call at time T, a read at T+12 s
            /// returns true, while reads at T+8 s or T+16 s return false.
            /// </summary>
            public bool TrainingRequestDetected
            {
                get
                {
                    return (m_trainingProfile != string.Empty && m_lastTrainDataCall != DateTime.MinValue && DateTime.Now.Subtract(m_lastTrainDataCall).TotalSeconds > 10 && DateTime.Now.Subtract(m_lastTrainDataCall).TotalSeconds <= 15);
                }
            }

            public string TrainingProfile
            {
                get
                {
                    return (m_trainingProfile);
                }
            }

            public enuPeriodicity TrainingPeriodicity
            {
                get
                {
                    return (m_trainingPeriodicity);
                }
            }

            public short TrainingCompression
            {
                get
                {
                    return (m_trainingCompression);
                }
            }

            public DateTime TrainingStartDate
            {
                get
                {
                    return (m_trainDataStartDate);
                }
            }

            public DateTime TrainingEndDate
            {
                get
                {
                    return (m_trainDataEndDate);
                }
            }

            /// <summary>
            /// The training dates, periodicity and compression stay as they were; TrainData resets
            /// the dates itself when it starts a new batch.
            /// </summary>
            public void ResetTrainingFlags()
            {
                m_trainingProfile = string.Empty;
                m_lastTrainDataCall = DateTime.MinValue;
            }

            /// <summary>
            /// A read lock suffices on the client map because entries are only read; each
            /// ClientData.Reset takes that client's own write lock, so this waits up to 15 seconds
            /// per client for a call in progress. It must not run while the current thread holds a
            /// client's lock, because those locks refuse recursion.
            /// </summary>
            public void ResetSignalsCache(bool resetCachedSymbols)
            {
                if (!m_clientDataLock.TryEnterReadLock(MibeVioServer.LOCK_TIMEOUT))
                    throw new Exception("ResetSignalsCache: Failed to enter client data lock");
                try
                {
                    foreach (ClientData clientData in m_clientData.Values)
                    {
                        clientData.Reset(resetCachedSymbols);
                    }

                    // Forces a full collection after the caches are dropped, so the freed memory
                    // is reclaimed before the next analysis.
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                }
                finally
                {
                    m_clientDataLock.ExitReadLock();
                }
            }

            public enuNorverixStatus GetStatus()
            {
                return (Program.GetStatus());
            }

            /// <summary>
            /// Registers a client or re-attaches one: a nonzero prevClientId is reused as is, while
            /// 0 gets the next number from m_lastClientId. Every call starts a new logged session
            /// in SessionId. Any failure, including a lock timeout, is logged and returns 0, which
            /// callers treat as not connected; a successful Connect never hands out 0.
            /// </summary>
            public int Connect(int prevClientId, enuProductId productId, string productVersion, int clientWindowHandle)
            {
                try
                {
                    // Customer info is created on the first connection if it was not set at
                    // start-up.
                    if (Program.CustomerNumber == 0)
                    {
                        modOTError.Log("Customer number is not set in the Norverix process, trying to create it now.");
                        Program.SetCustomerProductInfo(productId, new StringBuilder());
                    }

                    int clientId;
                    if (prevClientId != 0)
                    {
                        clientId = prevClientId;
                    }
                    else
                    {
                        // Interlocked keeps ids distinct when clients connect at the same time;
                        // the first id handed out is 1.
                        clientId = Interlocked.Increment(ref m_lastClientId);
                    }

                    ClientData result;
                    if (!m_clientDataLock.TryEnterWriteLock(MibeVioServer.LOCK_TIMEOUT))
                        throw new Exception("Connect: Can't get a lock on the client data.");
                    try
                    {
                        // A reconnect with a known id keeps the existing ClientData, so its cached
                        // bars, signals and filters survive, along with the product and window
                        // handle given at its first connection.
                        if (!m_clientData.TryGetValue(clientId, out result))
                        {
                            result = new ClientData(clientId, productId, new IntPtr(clientWindowHandle));
                            m_clientData.Add(clientId, result);
                        }
                        // Assigned on every Connect, inside the write lock, whether the entry is
                        // new or reused.
                        result.SessionId = Program.LogConnect(productId);
                    }
                    finally
                    {
                        m_clientDataLock.ExitWriteLock();
                    }

                    return clientId;
                }
                catch (Exception e)
                {
                    Program.LogAndSubmitException(e, productId);
                    return 0;
                }
            }

            /// <summary>
            /// Removes the client and logs its session out; an unknown id does nothing. The product
            /// id is captured first so an exception can be reported against that client's product.
            /// </summary>
            public void Disconnect(int clientId)
            {
                enuProductId productid = enuProductId.UNDEFINED;

                try
                {
                    if (!m_clientDataLock.TryEnterWriteLock(MibeVioServer.LOCK_TIMEOUT))
                        throw new Exception("Disconnect: Can't get a lock on the client data.");
                    try
                    {
                        ClientData clientData;
                        if (m_clientData.TryGetValue(clientId, out clientData))
                        {
                            productid = clientData.ProductId;
                            m_clientData.Remove(clientId);

                            // Logout the client
                            if (clientData.SessionId != string.Empty)
                            {
                                Program.LogDisconnect(clientData.SessionId, clientData.ProductId);
                            }
                        }
                    }
                    finally
                    {
                        m_clientDataLock.ExitWriteLock();
                    }
                }
                catch (Exception e)
                {
                    Program.LogAndSubmitException(e, productid);
                }
            }

            /// <summary>
            /// Logs every session out under the write lock, reporting each failure separately so
            /// one failed logout does not stop the rest, then empties the map. Clients calling
            /// afterwards get a 'Can't find client data' exception until they Connect again.
            /// </summary>
            public void DisconnectAllClients()
            {
                try
                {
                    if (!m_clientDataLock.TryEnterWriteLock(MibeVioServer.LOCK_TIMEOUT))
                        throw new Exception("DisconnectAllClients: Can't get a lock on the client data.");
                    try
                    {
                        foreach (ClientData clientData in m_clientData.Values)
                        {
                            try
                            {
                                //Logout the client
                                if (clientData.SessionId != string.Empty)
                                {
                                    Program.LogDisconnect(clientData.SessionId, clientData.ProductId);
                                }
                            }
                            catch (Exception e)
                            {
                                Program.LogAndSubmitException(e, clientData.ProductId);
                            }
                        }

                        m_clientData.Clear();
                    }
                    finally
                    {
                        m_clientDataLock.ExitWriteLock();
                    }
                }
                catch (Exception e)
                {
                    Program.LogAndSubmitException(e, enuProductId.UNDEFINED);
                }
            }

            /// <summary>
            /// On failure returns 0 and leaves profiles as the caller passed it.
            /// </summary>
            public int GetProfiles(ref string[] profiles)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    profiles = StrategyAnalyzer.Instance.ProfileNames.ToArray();
                    return (profiles.Length);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (0);
                }
            }

            /// <summary>
            /// Computes per-bar signal codes for bars firstIndex to lastIndex. It frees caches when
            /// memory is low, finds the client, resolves profile and strategy, cuts the arrays to
            /// the requested range, and serves a still-fresh cached result. Otherwise it builds a
            /// data set, runs the analyzer under the global analyze lock and turns the orders into
            /// codes with ProcessStrategySignals, which also caches statistics, stops and pattern
            /// data. Returns the accepted trade count, or the cached NumSignals on a hit; every
            /// failure path returns 0 with values all zero.
            /// </summary>
            public int GetSignals(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression,
                                  int firstIndex, int lastIndex, bool forceRefresh, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, ref float[] values)
            {
                enuProductId productid = enuProductId.UNDEFINED;

                try
                {
                    int tradesSegmentsFound = 0;
                    TypeAnalyzeSettings analyzeSettings = default(TypeAnalyzeSettings);

                    // Runs before the client's own lock is taken: ResetSignalsCache takes every
                    // client's write lock, and those locks do not allow recursion.
                    if (RunningLowOnMemory("GetSignals"))
                    {
                        ResetSignalsCache(true);
                    }

                    ClientData clientData = GetClientData("GetSignals", clientId);
                    productid = clientData.ProductId;

                    // Allocated before any early return, so a missing profile or strategy still
                    // hands back a zeroed array of the right length.
                    values = new float[lastIndex - firstIndex + 1];

                    // A script-specific profile replaces the requested one; GetStatistic, GetStop
                    // and the other getters apply the same mapping, so their cache keys match the
                    // ones written here.
                    string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                    if (scriptedProfile != string.Empty)
                    {
                        profile = scriptedProfile;
                    }

                    Profile profileObj;
                    if (!StrategyAnalyzer.Instance.TryGetProfile(profile, out profileObj))
                    {
                        modOTError.Log("Signals: Profile {0} not found.",
                                       profile);
                        return (0);
                    }

                    string fullStrategyName = strategy;
                    HashSet<string> enabledStrategies = profileObj.GetEnabledStrategies();
                    // "ALL" in any case asks for the combined result of every enabled strategy and
                    // skips the single-strategy checks; fullStrategyName then stays as passed.
                    bool isMultiStrategySet = (string.Compare(strategy, "ALL", true) == 0);
                    if (!isMultiStrategySet)
                    {
                        // Resolves a short name to the profile's full strategy name, which is the
                        // form the enabled set contains.
                        if (!StrategyAnalyzer.Instance.ProfileStrategyExists(profile, strategy, out fullStrategyName))
                        {
                            modOTError.Log("Signals: Strategy {0} not found in profile {1}.",
                                           strategy, profile);
                            return (0);
                        }

                        if (!enabledStrategies.Contains(fullStrategyName))
                        {
                            modOTError.Log("Signals: Strategy {0} not enabled in profile {1}.",
                                           strategy, profile);
                            return (0);
                        }
                    }

                    strategy = fullStrategyName;

                    // The bars firstIndex to lastIndex are taken on their own: the data profile, the
                    // dates searched and the result arrays count from the first of them, as values does.
                    int rangeStart = firstIndex;
                    // Example: firstIndex 100 and lastIndex 199 on 250-bar arrays: each array
                    // becomes bars 100 to 199, lastIndex becomes 99 and firstIndex 0, while
                    // rangeStart keeps 100 for matching GA filters against the caller's bar
                    // numbers.
                    if (firstIndex > 0)
                    {
                        dates = dates.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        open = open.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        high = high.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        low = low.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        close = close.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        volume = volume.Skip(firstIndex).Take(lastIndex - firstIndex + 1).ToArray();
                        lastIndex -= firstIndex;
                        firstIndex = 0;
                    }

                    // These four values describe the request; they are passed to
                    // NeedsToReRunSignals and stored in the new cache entry.
                    DateTime firstDate = dates[firstIndex];
                    DateTime lastDate = dates[lastIndex];
                    float currentPrice = close[lastIndex];
                    float currentVolume = volume[lastIndex];

                    // From here this client's calls are serialized; other clients still run in
                    // parallel until the analyze lock below.
                    clientData.Lock("GetSignals");
                    try
                    {
                        // A name that starts with a number and a space is keyed by that number, so
                        // "12 Trend" and "12 Other" share a cache key; other names key as
                        // themselves. iStrategyId is 0 when the id is not numeric.
                        string strategyId = GetStrategyId(strategy);
                        int iStrategyId;
                        if (!Int32.TryParse(strategyId, out iStrategyId))
                            iStrategyId = 0;

                        // Cache key shared by the signals, statistics and stop dictionaries:
                        // symbol;profile;strategyId;periodicity number;compression.
                        string symbolStr = symbol + ";" + profile + ";" + strategyId + ";" + (int)periodicity + ";" + compression.ToString();

                        SignalInfo cachedSignals;
                        if (clientData.CachedSignals.TryGetValue(symbolStr, out cachedSignals))
                        {
                            // A hit is used only without forceRefresh and while
                            // NeedsToReRunSignals finds the same accuracy, range and dates and an
                            // age under its limit; otherwise the stale entry is dropped before
                            // recomputing.
                            if (!forceRefresh && !NeedsToReRunSignals(cachedSignals, profileObj.SignalsAccuracy, periodicity, compression, firstIndex, lastIndex, firstDate, lastDate, currentPrice, currentVolume))
                            {
                                // The range had to match for this hit, so the cached array has the
                                // requested length.
                                values = cachedSignals.Signals;
                                return (cachedSignals.NumSignals);
                            }
                            else
                            {
                                clientData.CachedSignals.Remove(symbolStr);
                            }
                        }

                        DateTime[] originalDates = null;
                        // The dump files are written from this copy, taken before the arrays are
                        // handed to CreateDPFromArrays.
                        if (EngineSettings.DumpTrades)
                        {
                            originalDates = new DateTime[dates.Length];
                            dates.CopyTo(originalDates, 0);
                        }

                        CDP dp = OTDataMgr.CreateDPFromArrays(symbol, periodicity, compression, lastIndex - firstIndex + 1, dates, open, high, low, close, volume);
                        // No data set means nothing to analyze; values stays all zero.
                        if (dp == null)
                        {
                            return (0);
                        }

                        // From here an empty strategy stands for ALL: Analyze receives it that
                        // way, and ProcessStrategySignals and FillAIStats test for string.Empty to
                        // switch to per-source handling.
                        if (String.Compare(strategy, "ALL", true) == 0) strategy = string.Empty;

                        // Only one Analyze runs at a time across all clients, and a wait longer
                        // than 15 seconds fails this request through the catch below with zero
                        // signals. m_runningClientId is set only while the lock is held, which
                        // lets GetDPFromCache and AddDPToCache find this client's cache.
                        if (!m_analyzeLock.TryEnterWriteLock(MibeVioServer.LOCK_TIMEOUT))
                            throw new Exception("GetSignals: Can't get a lock on the analyze process.");
                        m_runningClientId = clientId;
                        m_runningSymbol = symbol;
                        CVotingSignals votingSignals;

                        Stopwatch swPerfMonitor = null;
                        if (EngineSettings.Debug)
                        {
                            swPerfMonitor = Stopwatch.StartNew();
                        }

                        try
                        {
                            // Settings come from the profile for the trade period matching this
                            // periodicity and compression.
                            analyzeSettings = new TypeAnalyzeSettings();
                            profileObj.ProfileObj.GetAnalyzeSettings(SignalsEngine.Instance.TradePeriodMgr[(enuPeriodicity)periodicity, compression],
                                                                     (enuPeriodicity)periodicity, compression, ref analyzeSettings);

                            Dictionary<string, UserFilter> gaFilters;
                            // GA filters are stored per symbol, profile, periodicity and
                            // compression only, so filters for every strategy of the profile are
                            // considered here.
                            string symPeriodicityFilter = symbol + ";" + profile + ";" + (int)periodicity + ";" + compression;
                            // An empty filter dictionary counts as none, and UserGAFilters is then
                            // left as GetAnalyzeSettings set it.
                            if (clientData.CachedGAFilters.TryGetValue(symPeriodicityFilter, out gaFilters) && gaFilters.Count > 0)
                            {
                                analyzeSettings.UserGAFilters = new Dictionary<string, CGAUserFilter>(StringComparer.CurrentCultureIgnoreCase);
                                foreach (var userFilter in gaFilters.Values)
                                {
                                    // Filters are matched against the caller's original bar
                                    // numbers: after the rebasing above firstIndex is 0, so
                                    // rangeStart + firstIndex restores the start, 100 in the
                                    // example above.
                                    if (userFilter.MatchesData(firstDate, lastDate, rangeStart + firstIndex, rangeStart + lastIndex))
                                    {
                                        // Filters that differ only by name but share strategy, GA
                                        // block and direction collapse into one entry.
                                        string gaUserFilterDescr = userFilter.Strategy + ";" + userFilter.GABlockId + ";" + userFilter.Direction;

                                        CGAUserFilter gaUserFilter;
                                        if (!analyzeSettings.UserGAFilters.TryGetValue(gaUserFilterDescr, out gaUserFilter))
                                        {
                                            gaUserFilter = new CGAUserFilter();
                                            gaUserFilter.Name = userFilter.Name;

                                            analyzeSettings.UserGAFilters.Add(gaUserFilterDescr, gaUserFilter);
                                            gaUserFilter.Strategy = userFilter.Strategy;
                                            gaUserFilter.GABlockId = userFilter.GABlockId;
                                            gaUserFilter.Direction = userFilter.Direction;
                                            // The first matching filter's arrays are cloned, so
                                            // merging later filters into them leaves the cached
                                            // UserFilter unchanged.
                                            gaUserFilter.Dates = (DateTime[])userFilter.FilterDates.Clone();
                                            gaUserFilter.Values = (bool[])userFilter.FilterData.Clone();
                                        }
                                        else
                                        {
                                            // Later filters are ORed in bar by bar: {true, false,
                                            // false} with {false, false, true} gives {true, false,
                                            // true}. The loop runs over the later filter's length,
                                            // so its array must not be longer than the first
                                            // one's.
                                            for (int idata = 0; idata < userFilter.FilterData.Length; idata++)
                                            {
                                                gaUserFilter.Values[idata] = gaUserFilter.Values[idata] || userFilter.FilterData[idata];
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // A filter cut for a different range or dates is logged
                                        // and skipped rather than failing the request.
                                        modOTError.Log("BrivaNo: {0}-{1}, {2} {3}/{4} First={5}#{6}, Last={7}#{8} - user GA filter {9} doesn't match the data so it will be ignored.",
                                                       profile, strategy, symbol, periodicity, compression, firstIndex, dates[firstIndex], lastIndex, dates[lastIndex], userFilter.Name);
                                    }
                                }
                            }

                            // The profile's combined result is asked for this strategy's signals;
                            // for ALL the empty name is passed through.
                            votingSignals = (CVotingSignals)((CVotingResults)StrategyAnalyzer.Instance.Analyze(profile, strategy, enabledStrategies, dp, enuNeuralNetworkPass.Unknown, analyzeSettings)).GetStrategySignals(strategy);

                            if (EngineSettings.Debug)
                            {
                                modOTError.Log("BrivaNo: Analyze for {0}-{1}, {2} {3}/{4} First={5}#{6}, Last={7}#{8} took {9} sec", profile, strategy, symbol, periodicity, compression, firstIndex, dates[firstIndex], lastIndex, dates[lastIndex], Math.Round(swPerfMonitor.Elapsed.TotalSeconds, 2));
                            }
                        }
                        finally
                        {
                            // Reset in finally, so a failed Analyze does not leave the
                            // data-provider calls pointed at this client or the analyze lock held.
                            m_runningClientId = 0;
                            m_runningSymbol = string.Empty;
                            m_analyzeLock.ExitWriteLock();
                        }

                        // Fills values with codes and caches statistics, stops and pattern arrays
                        // for the main strategy; EngineSettings.DumpTrades decides whether dump
                        // files are written for it.
                        tradesSegmentsFound = ProcessStrategySignals(clientData, dp, votingSignals, analyzeSettings, profileObj, profile, profileObj.HasExits, strategy,
                                                                     strategyId, iStrategyId, symbol, periodicity, compression, firstIndex, lastIndex,
                                                                     firstDate, lastDate, currentPrice, currentVolume,
                                                                     dates, originalDates, open, high, low, close, volume, EngineSettings.DumpTrades, ref values);

                        // For ALL, each child strategy's results are also computed and cached
                        // under the child's own id, so the getters can be asked for a single
                        // strategy after an ALL request; the codes in childValues are not
                        // returned.
                        if (strategy == string.Empty)
                        {
                            for (int i = 0; i < votingSignals.NumChildSignals; i++)
                            {
                                CVotingSignals childVotingSignals = (CVotingSignals)votingSignals.get_ChildSignals(i);

                                string childStrategyId = GetStrategyId(childVotingSignals.UniqueId);
                                int iChildStrategyId;
                                if (!Int32.TryParse(childStrategyId, out iChildStrategyId))
                                    iChildStrategyId = 0;

                                float[] childValues = new float[lastIndex - firstIndex + 1];
                                ProcessStrategySignals(clientData, dp, childVotingSignals, analyzeSettings, profileObj, profile, profileObj.HasExits, childVotingSignals.UniqueId,
                                                       childStrategyId, iChildStrategyId, symbol, periodicity, compression, firstIndex, lastIndex,
                                                       firstDate, lastDate, currentPrice, currentVolume,
                                                       dates, originalDates, open, high, low, close, volume, false, ref childValues);
                            }
                        }
                    }
                    finally
                    {
                        // Unlock exits only a lock that this thread holds.
                        clientData.Unlock();
                    }

                    // Status shown to the user after a successful run.
                    modMain.goProcess.ProcessMajor = "Ready";

                    return (tradesSegmentsFound);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    modMain.goProcess.ProcessMajor = symbol + ": Errors occured.";

                    // A fresh zero array, so a partly filled values from the failed attempt never
                    // reaches the caller.
                    values = new float[lastIndex - firstIndex + 1];
                    return (0);
                }
            }

            /// <summary>
            /// Turns one strategy's orders into per-bar output and caches it. In values an accepted
            /// order writes +1 or -1 (long or short) at its entry bar, +2 or -2 at its exit bar
            /// unless the exit record has all five bits 16 to 256 in the vote table, and +4 or -4
            /// on the bars between when the profile has exits. It also builds statistic, stop and
            /// pattern arrays for the range, stores them under the signals' key, and returns the
            /// accepted order count.
            /// </summary>
            private int ProcessStrategySignals(ClientData clientData, CDP dp, CVotingSignals signals,
                                               TypeAnalyzeSettings analyzeSettings,
                                               Profile profileObj, string profile, bool profileHasExits,
                                               string strategy, string strategyIdString, int strategyId, string symbol, enuPeriodicity periodicity, short compression,
                                               int firstIndex, int lastIndex,
                                               DateTime firstDate, DateTime lastDate, float currentPrice, float currentVolume,
                                               DateTime[] dates, DateTime[] originalDates, float[] open, float[] high, float[] low, float[] close, float[] volume, bool dumpTrades,
                                               ref float[] values)
            {
                StreamWriter tradesFile = null;
                COrderStrategy[] orders = null;
                CAIProbe[] aiInfo = null;
                TypePatternSystemInfo aiPatternInfo;
                int numAIInfo = 0;
                int signalsFound = 0;
                try
                {
                    // Same key format as in GetSignals, but built from this strategy's id, so
                    // child strategies get their own entries.
                    string symbolStr = symbol + ";" + profile + ";" + strategyIdString + ";" + (int)periodicity + ";" + compression.ToString();

                    int numOrders = signals.GetOrders(periodicity, compression, ref orders);

                    if (strategy != string.Empty)
                    {
                        // AI probes are loaded here only for a named strategy; for ALL,
                        // FillAIStats loads them per source strategy.
                        numAIInfo = signals.GetSignalAIInfo(periodicity, compression, ref aiInfo);
                    }

                    int[] anVoteBits = null;
                    string[] asSignalsSource = null;
                    int[] anSourceRecs = null;
                    short[] anDummy = null;
                    int[] anVoteRecs = null;
                    TypePatternSystemInfo[] gPCInfo = null;
                    TypePatternSystemInfo[] gVoteInfo = null;

                    //Build the signal vote table for the strategy
                    signals.VotedSignalsRange(periodicity, compression, 0, dp.NumRec, ref anVoteBits, ref gPCInfo, ref anDummy, ref anDummy);
                    // VotedSignalsRange gives vote bits and pattern info (anVoteBits, gPCInfo) for
                    // every record of the data set; VotedSignals gives the records that have a
                    // source (anSourceRecs), which the binary searches below expect in ascending
                    // order.
                    signals.VotedSignals(periodicity, compression, ref anVoteRecs, ref anSourceRecs, ref gVoteInfo, ref anDummy, ref anDummy);

                    int numSources = 0;
                    if (strategy == string.Empty)
                    {
                        //Only needed for "ALL" strategy meta-signals
                        numSources = signals.VotedSignalsSource(periodicity, compression, ref asSignalsSource);
                    }

                    // Every result array has one slot per bar of the range; since GetSignals
                    // rebases to firstIndex 0, data-set record numbers index them directly.
                    float[] numHitsStat = new float[lastIndex - firstIndex + 1];
                    float[] hitRateStat = new float[lastIndex - firstIndex + 1];
                    float[] pptStat = new float[lastIndex - firstIndex + 1];
                    float[] gaFilterStat = new float[lastIndex - firstIndex + 1];
                    float[] profitStopIdStat = new float[lastIndex - firstIndex + 1];
                    float[] profitStopLevelStat = new float[lastIndex - firstIndex + 1];
                    float[] lossStopIdStat = new float[lastIndex - firstIndex + 1];
                    float[] lossStopLevelStat = new float[lastIndex - firstIndex + 1];
                    float[] trailingStopIdStat = new float[lastIndex - firstIndex + 1];
                    float[] trailingStopLevelStat = new float[lastIndex - firstIndex + 1];
                    float[] barsHeldStat = new float[lastIndex - firstIndex + 1];
                    int[] anSignalsSources = new int[lastIndex - firstIndex + 1];
                    int[] patternsBarsBack = new int[lastIndex - firstIndex + 1];
                    int[] patternsBarsShading = new int[lastIndex - firstIndex + 1];

                    float[] stopActive = new float[lastIndex - firstIndex + 1];
                    float[] stopIsProfit = new float[lastIndex - firstIndex + 1];
                    float[] stopIsLoss = new float[lastIndex - firstIndex + 1];
                    float[] stopProfitLevel = new float[lastIndex - firstIndex + 1];
                    float[] stopLossLevel = new float[lastIndex - firstIndex + 1];
                    float[] stopProfitName = new float[lastIndex - firstIndex + 1];
                    float[] stopLossName = new float[lastIndex - firstIndex + 1];

                    // Set when the last order is rejected, which blocks the exit-on-last-bar code
                    // after the loop.
                    bool lastOrderRejected = false;
                    string signalStrategy;
                    CVotingSignals strategySignals;

                    // With dumping on, a trades CSV named after the symbol and first and last
                    // dates, and a bars CSV, are created under the user's app folder;
                    // GetDumpFileName refuses names that would resolve outside those folders.
                    if (dumpTrades)
                    {
                        string tradesFileName = GetDumpFileName("TradesDump", "Trades_" +
                                                String.Format("{0}", symbol) +
                                                "_" +
                                                originalDates[firstIndex].ToString("yyyyMMdd;HHmm") +
                                                "-" +
                                                originalDates[lastIndex].ToString("yyyyMMdd;HHmm") +
                                                ".CSV");
                        tradesFile = new StreamWriter(tradesFileName, false);

                        string dataFileName = GetDumpFileName("DataDump",
                                              String.Format("{0}", symbol) +
                                              "_" +
                                              originalDates[lastIndex].ToString("yyyyMMdd;HHmm") +
                                              ".CSV");

                        using (StreamWriter file = new StreamWriter(dataFileName))
                        {
                            file.WriteLine("Date,Time,Open,High,Low,Close,Volume");
                            for (int i = firstIndex; i <= lastIndex; i++)
                            {
                                file.WriteLine(string.Format("{0},{1},{2},{3},{4},{5},{6}",
                                                             originalDates[i].ToString("MM/dd/yyyy"), originalDates[i].ToString("HH:mm:00"),
                                                             open[i], high[i], low[i], close[i], volume[i]));
                            }
                        }
                    }

                    if (numOrders > 0)
                    {
                        for (int index = 0; index < numOrders; index++)
                        {
                            // An order whose signal entry and signal exit are the same record is
                            // skipped.
                            if (orders[index].nSigEntryRec == orders[index].nSigExitRec)
                                continue;

                            // Order dates are located by exact BinarySearch in the ascending
                            // dates; a date not present gives a negative result and the order is
                            // skipped, as is one falling outside firstIndex to lastIndex.
                            int entryRec = Array.BinarySearch<DateTime>(dates, orders[index].SigEntryDate);
                            int exitRec = Array.BinarySearch<DateTime>(dates, orders[index].SigExitDate);
                            if (entryRec < 0 || exitRec < 0)
                                continue;

                            if (entryRec < firstIndex || entryRec > lastIndex || exitRec < firstIndex || exitRec > lastIndex)
                                continue;

                            if (dumpTrades)
                            {
                                tradesFile.WriteLine(string.Format("{0},{1},{2}", orders[index].bLong ? "LONG" : "SHORT", originalDates[entryRec], originalDates[exitRec]));
                            }

                            // Checks the AI hit rate and fills the statistic and source arrays;
                            // for ALL it also names the source strategy and its signals. The
                            // profile's accuracy is passed only when GAFirstVersion is set,
                            // otherwise 0, which lets every hit rate through.
                            if (!FillAIStats(strategy, strategyId, string.Empty, profileHasExits, profileObj.GAFirstVersion ? profileObj.SignalsAccuracy : 0,
                                             periodicity, compression,
                                             signals, orders[index].nSigEntryRec, entryRec, exitRec, numAIInfo, aiInfo,
                                             numSources, anSourceRecs, asSignalsSource, anSignalsSources, numHitsStat, hitRateStat, pptStat, gaFilterStat,
                                             out signalStrategy, out strategySignals))
                            {
                                // Remembered only for the last order, for the exit check after the
                                // loop.
                                lastOrderRejected = index == numOrders - 1;
                                continue;
                            }

                            // If the entry bar has no pattern system, the previous bar's pattern
                            // info is used when that bar has one.
                            aiPatternInfo = gPCInfo[entryRec];
                            if (entryRec > 0)
                            {
                                if (gPCInfo[entryRec].sSystem == null)
                                {
                                    if (gPCInfo[entryRec - 1].sSystem != null)
                                    {
                                        aiPatternInfo = gPCInfo[entryRec - 1];
                                    }
                                }
                            }

                            // A rejected pattern also clears any source ids FillAIStats wrote over
                            // the trade's bars.
                            if (!CheckPatternConstrains(profileObj, signalStrategy, aiPatternInfo))
                            {
                                for (int i = entryRec; i <= exitRec; i++)
                                {
                                    anSignalsSources[i] = 0;
                                } // for
                                lastOrderRejected = index == numOrders - 1;
                                continue;
                            }

                            // Entry code: +1 for long, -1 for short.
                            values[entryRec] = orders[index].IsLong ? +1 : -1;

                            // A same-bar exit keeps the entry code. The exit code is skipped when
                            // the vote bits at the order's signal exit record have all of 16, 32,
                            // 64, 128 and 256 set; the last such order may instead get ±3 after
                            // the loop.
                            if (exitRec > entryRec)
                            {
                                if ((anVoteBits[orders[index].nSigExitRec] & (16 + 32 + 64 + 128 + 256)) != (16 + 32 + 64 + 128 + 256))
                                {
                                    values[exitRec] = orders[index].IsLong ? +2 : -2;
                                }
                            }

                            // nStartRec 0 counts as no pattern. Example: an entry at bar 50 with a
                            // pattern starting at 42 gives patternsBarsBack 8, and bars 50 down to
                            // 42 are shaded with the entry's source id, stopping early at a bar
                            // that an earlier trade already shaded.
                            if (aiPatternInfo.nStartRec != 0)
                            {
                                patternsBarsBack[entryRec] = entryRec - aiPatternInfo.nStartRec;

                                for (int i = entryRec; i >= aiPatternInfo.nStartRec; i--)
                                {
                                    if (patternsBarsShading[i] != 0) break;
                                    patternsBarsShading[i] = anSignalsSources[entryRec];
                                }
                            }
                            else
                            {
                                patternsBarsBack[entryRec] = 0;
                                patternsBarsShading[entryRec] = 0;
                            }

                            // Only profiles with exits mark held bars: bars between entry and exit
                            // get ±4, the count of bars since entry, and the entry's
                            // patternsBarsBack.
                            if (profileHasExits)
                            {
                                barsHeldStat[entryRec] = 0;
                                for (int i = entryRec + 1; i <= exitRec - 1; i++)
                                {
                                    patternsBarsBack[i] = patternsBarsBack[entryRec];
                                    values[i] = orders[index].IsLong ? +4 : -4;
                                    barsHeldStat[i] = i - entryRec;
                                }
                                barsHeldStat[exitRec] = exitRec - entryRec;
                                patternsBarsBack[exitRec] = patternsBarsBack[entryRec];
                            }

                            // Trade-plan stops are plotted for the order's data-set entry and exit
                            // records and written into the stop arrays bar by bar.
                            CBlockTradePlans tpBlock = StrategyAnalyzer.Instance.GetStrategyTradePlanBlock(profile, signalStrategy);
                            if (tpBlock != null)
                            {
                                AddTradePlanStopInfoToCache(signalStrategy, clientData, tpBlock, dp, orders[index].bLong, strategySignals, orders[index].nEntryRec, orders[index].nExitRec,
                                                            analyzeSettings,
                                                            high, low, close,
                                                            stopActive, stopIsProfit, stopIsLoss,
                                                            stopProfitLevel, stopLossLevel, stopProfitName, stopLossName);
                            }

                            // Stop slots 0, 1 and 2 are read as profit, loss and trailing; each
                            // active one with a known name gets its id and level copied over the
                            // order's bars from signal entry to exit.
                            if (orders[index].abStopActive != null && orders[index].abStopActive.Length > 0)
                            {
                                int profitStopId = 0;
                                int lossStopId = 0;
                                int trailingStopId = 0;

                                if (orders[index].abStopActive[0])
                                {
                                    profitStopId = ConvertStopNameToStopId(orders[index].asStops[0]);
                                } // if

                                if (orders[index].abStopActive.Length > 1 && orders[index].abStopActive[1])
                                {
                                    lossStopId = ConvertStopNameToStopId(orders[index].asStops[1]);
                                } // if

                                if (orders[index].abStopActive.Length > 2 && orders[index].abStopActive[2])
                                {
                                    trailingStopId = ConvertStopNameToStopId(orders[index].asStops[2]);
                                } // if

                                for (int i = orders[index].nSigEntryRec; i <= orders[index].nExitRec; i++)
                                {
                                    if (profitStopId != 0)
                                    {
                                        profitStopIdStat[i] = (float)profitStopId;
                                        profitStopLevelStat[i] = orders[index].afStopLevels[0];
                                    } // if

                                    if (lossStopId != 0)
                                    {
                                        lossStopIdStat[i] = (float)lossStopId;
                                        lossStopLevelStat[i] = orders[index].afStopLevels[1];
                                    } // if

                                    if (trailingStopId != 0)
                                    {
                                        trailingStopIdStat[i] = (float)trailingStopId;
                                        trailingStopLevelStat[i] = orders[index].afStopLevels[2];
                                    } // if
                                } // for
                            }

                            // Counts orders that passed every check; for the main strategy this
                            // becomes GetSignals' return value.
                            signalsFound++;
                        }

                        //Pending signal on the last record
                        if ((anVoteBits[dp.NumRec - 1] & (2048 + 4096 + 8192)) != 0)
                        {
                            // Any of bits 2048, 4096 or 8192 on the last record marks a pending
                            // signal; 4096 set means long (1), otherwise short (-1). These checks
                            // after the loop run only when at least one order came back.
                            int shortLongSignal = (anVoteBits[dp.NumRec - 1] & 4096) != 0 ? 1 : -1;
                            // The data set's last record must sit at the same index in dates;
                            // otherwise the pending signal is only logged.
                            int lastIndexInDates = Array.BinarySearch<DateTime>(dates, dp.get_Date(dp.NumRec - 1));
                            if (lastIndexInDates < 0 || lastIndexInDates != dp.NumRec - 1)
                            {
                                modOTError.Log("{0} {1}/{2}: {3} pending signal on the last record but last record from DP ({4}) is not last record from the array passed in ({5}).",
                                               symbol, (int)periodicity, compression, shortLongSignal == 1 ? "LONG" : "SHORT", dp.NumRec - 1, lastIndexInDates);
                            }
                            else
                            {
                                // If the last bar already holds an exit code (±2), the pending
                                // signal is written as ±5 instead of ±1.
                                if (Math.Abs(values[lastIndexInDates]) == 2)
                                {
                                    modOTError.Log("{0} {1}/{2}: {3} pending signal on the last record ({4}) and the last record has an Exit-{5} signal too.",
                                                   symbol, (int)periodicity, compression, shortLongSignal == 1 ? "LONG" : "SHORT", dp.get_Date(lastIndexInDates),
                                                   values[lastIndexInDates] == 2 ? "LONG" : "SHORT");

                                    shortLongSignal = shortLongSignal == 1 ? 5 : -5;
                                }
                                else
                                {
                                    modOTError.Log("{0} {1}/{2}: {3} pending signal on {4}.", symbol, (int)periodicity, compression, shortLongSignal == 1 ? "LONG" : "SHORT", dates[lastIndexInDates]);
                                }

                                // The pending signal uses the last bar as signal entry, entry and
                                // exit, so its AI probe must sit on that record and the statistics
                                // cover that bar only.
                                if (FillAIStats(strategy, strategyId, string.Empty, profileHasExits, profileObj.GAFirstVersion ? profileObj.SignalsAccuracy : 0,
                                                periodicity, compression,
                                                signals, lastIndexInDates, lastIndexInDates, lastIndexInDates, numAIInfo, aiInfo,
                                                numSources, anSourceRecs, asSignalsSource, anSignalsSources, numHitsStat, hitRateStat, pptStat, gaFilterStat,
                                                out signalStrategy, out strategySignals) &&
                                    CheckPatternConstrains(profileObj, signalStrategy, gPCInfo[dp.NumRec - 1]))
                                {
                                    values[lastIndexInDates] = shortLongSignal;
                                    barsHeldStat[lastIndexInDates] = 0;
                                    // Distance from the pattern start to the last record, e.g. a
                                    // pattern starting at 190 with the last record 199 gives 9.
                                    patternsBarsBack[lastIndexInDates] = dp.NumRec - 1 - gPCInfo[dp.NumRec - 1].nStartRec;

                                    // For ALL the source is looked up on the last record;
                                    // otherwise the strategy's own id is used when positive.
                                    if (numSources != 0)
                                    {
                                        int sourceRecIndex = Array.BinarySearch<int>(anSourceRecs, dp.NumRec - 1);
                                        if (sourceRecIndex >= 0)
                                        {
                                            string srcStrategyIdString = GetStrategyId(asSignalsSource[sourceRecIndex]);
                                            Int32.TryParse(srcStrategyIdString, out anSignalsSources[lastIndexInDates]);
                                        }
                                    }
                                    else if (strategyId > 0)
                                    {
                                        anSignalsSources[lastIndexInDates] = strategyId;
                                    }

                                    // The pending bar's shading is its source id, on that bar
                                    // only.
                                    patternsBarsShading[lastIndexInDates] = anSignalsSources[lastIndexInDates];
                                }
                            }
                        }
                        else if (!lastOrderRejected && (anVoteBits[orders[numOrders - 1].nSigExitRec] & (16 + 32 + 64 + 128 + 256)) == (16 + 32 + 64 + 128 + 256))
                        {
                            // With no pending signal, a last order that was not rejected and whose
                            // exit record has all five bits set gets ±3 on its exit bar, provided
                            // that bar is the data set's last date and holds no code yet.
                            int lastIndexInDates = Array.BinarySearch<DateTime>(dates, orders[numOrders - 1].SigExitDate);

                            if (lastIndexInDates >= 0 && lastIndexInDates <= lastIndex && orders[numOrders - 1].SigExitDate == dp.get_Date(dp.NumRec - 1) && values[lastIndexInDates] == 0)
                            {
                                values[lastIndexInDates] = orders[numOrders - 1].IsLong ? 3 : -3;
                            }
                        }

                        // Bars without a stop level get the close price; this fill runs only when
                        // orders exist.
                        for (int i = firstIndex; i <= lastIndex; i++)
                        {
                            if (profitStopLevelStat[i] == 0) profitStopLevelStat[i] = close[i];
                            if (lossStopLevelStat[i] == 0) lossStopLevelStat[i] = close[i];
                            if (trailingStopLevelStat[i] == 0) trailingStopLevelStat[i] = close[i];
                        }
                    }

                    // Statistics are cached under the signals' key and replace any older set;
                    // GetStatistic returns one array by enuNSStatistic value.
                    Dictionary<enuNSStatistic, float[]> signalsStatistics = new Dictionary<enuNSStatistic, float[]>();
                    signalsStatistics.Add(enuNSStatistic.NumHits, numHitsStat);
                    signalsStatistics.Add(enuNSStatistic.HitRate, hitRateStat);
                    signalsStatistics.Add(enuNSStatistic.ProfitPerTrade, pptStat);
                    signalsStatistics.Add(enuNSStatistic.GAFilter, gaFilterStat);
                    signalsStatistics.Add(enuNSStatistic.ProfitStop, profitStopIdStat);
                    signalsStatistics.Add(enuNSStatistic.ProfitStopLevel, profitStopLevelStat);
                    signalsStatistics.Add(enuNSStatistic.LossStop, lossStopIdStat);
                    signalsStatistics.Add(enuNSStatistic.LossStopLevel, lossStopLevelStat);
                    signalsStatistics.Add(enuNSStatistic.TrailingStop, trailingStopIdStat);
                    signalsStatistics.Add(enuNSStatistic.TrailingStopLevel, trailingStopLevelStat);
                    signalsStatistics.Add(enuNSStatistic.BarsHeld, barsHeldStat);

                    if (clientData.CachedStatistics.ContainsKey(symbolStr))
                        clientData.CachedStatistics.Remove(symbolStr);
                    clientData.CachedStatistics.Add(symbolStr, signalsStatistics);

                    // Profit and loss levels from trade plans default to the close price on every
                    // run.
                    for (int i = firstIndex; i <= lastIndex; i++)
                    {
                        if (stopProfitLevel[i] == 0) stopProfitLevel[i] = close[i];
                        if (stopLossLevel[i] == 0) stopLossLevel[i] = close[i];
                    }

                    Dictionary<enuNSStopProperty, float[]> stopProperties = new Dictionary<enuNSStopProperty, float[]>();
                    stopProperties.Add(enuNSStopProperty.StopActive, stopActive);
                    stopProperties.Add(enuNSStopProperty.StopIsProfit, stopIsProfit);
                    stopProperties.Add(enuNSStopProperty.StopIsLoss, stopIsLoss);
                    stopProperties.Add(enuNSStopProperty.StopProfitLevel, stopProfitLevel);
                    stopProperties.Add(enuNSStopProperty.StopLossLevel, stopLossLevel);
                    stopProperties.Add(enuNSStopProperty.StopProfitName, stopProfitName);
                    stopProperties.Add(enuNSStopProperty.StopLossName, stopLossName);

                    if (clientData.CachedStopsInfo.ContainsKey(symbolStr))
                        clientData.CachedStopsInfo.Remove(symbolStr);
                    clientData.CachedStopsInfo.Add(symbolStr, stopProperties);

                    // Replaced rather than updated, with the current time as LastUpdated for
                    // NeedsToReRunSignals. NumSignals receives values.Length, so a later cache hit
                    // in GetSignals returns the bar count.
                    if (clientData.CachedSignals.ContainsKey(symbolStr))
                    {
                        clientData.CachedSignals.Remove(symbolStr);
                    }
                    clientData.CachedSignals.Add(symbolStr,
                                                 new SignalInfo(DateTime.Now, profileObj.SignalsAccuracy, periodicity == enuPeriodicity.Intraday || periodicity == enuPeriodicity.Tick,
                                                                firstDate, lastDate, currentPrice, currentVolume,
                                                                firstIndex, lastIndex, values, anSignalsSources,
                                                                patternsBarsBack, patternsBarsShading,
                                                                values.Length));
                }
                finally
                {
                    // Closes the trades dump even when an exception leaves the loop early.
                    if (tradesFile != null)
                    {
                        tradesFile.Close();
                        tradesFile.Dispose();
                    }
                }

                return (signalsFound);
            }

            /// <summary>
            /// Decides whether one signal passes the AI hit-rate test and, if so, copies hits, hit
            /// rate, profit per trade and GA filter index onto its bars, the entry only or entry to
            /// exit when hasExists. It also writes the source strategy id per bar and, for ALL,
            /// returns the source strategy's name and signals through the out parameters; otherwise
            /// those are the inputs. False means rejected, with entry to exit cleared.
            /// </summary>
            private bool FillAIStats(string strategy, int strategyId, string orderStrategy, bool hasExists, int signalsAccuracy,
                                     enuPeriodicity periodicity, short compression,
                                     CVotingSignals signals, int sigEntryRec, int entryRec, int exitRec,
                                     int numAIInfo, CAIProbe[] aoAIInfo,
                                     int numSources, int[] anSourceRecs, string[] asSignalsSource, int[] anSignalsSources,
                                     float[] numHitsStat, float[] hitRateStat, float[] pptStat, float[] gaFilterStat,
                                     out string signalStrategy, out CVotingSignals strategySignals)
            {
                signalStrategy = strategy;
                strategySignals = signals;
                // The callers here always pass string.Empty for orderStrategy, so this branch runs
                // when the vote table has sources, which happens for ALL.
                if (numSources != 0 || orderStrategy != string.Empty)
                {
                    // Probes of the combined result are dropped; only the source strategy's
                    // probes, loaded below, are used.
                    numAIInfo = 0;


                    // A bar that is not a source record falls back to orderStrategy.
                    int sourceRecIndex = numSources == 0 ? -1 : Array.BinarySearch<int>(anSourceRecs, entryRec);
                    string signalsSource;
                    if (sourceRecIndex < 0) signalsSource = orderStrategy;
                    else signalsSource = asSignalsSource[sourceRecIndex];
                    string sigStrategyIdString = GetStrategyId(signalsSource);

                    // TryParse writes 0 when the source name has no numeric id, which clears the
                    // entry bar's source.
                    if (Int32.TryParse(sigStrategyIdString, out anSignalsSources[entryRec]))
                    {

                        if (hasExists)
                        {
                            for (int i = entryRec + 1; i <= exitRec; i++)
                            {
                                anSignalsSources[i] = anSignalsSources[entryRec];
                            }
                        }
                    }

                    if (strategy == string.Empty)
                    {
                        signalStrategy = signalsSource;
                        // A source name with a " (+" suffix is cut before it, so "Name (+x)" looks
                        // up "Name".
                        int pos = signalStrategy.IndexOf(" (+");
                        if (pos > 0)
                        {
                            signalStrategy = signalStrategy.Substring(0, pos);
                        }

                        // A missing strategy leaves numAIInfo at 0, so the signal passes without
                        // an AI check.
                        strategySignals = (CVotingSignals)signals.GetStrategySignals(signalStrategy);
                        if (strategySignals != null)
                        {
                            numAIInfo = strategySignals.GetSignalAIInfo(periodicity, compression, ref aoAIInfo);
                        }
                    }
                }
                else
                {
                    // A named strategy stamps its own id, when positive, on the entry bar or the
                    // whole trade.
                    if (strategyId > 0)
                    {
                        for (int i = entryRec; i <= ((hasExists) ? (exitRec) : (entryRec)); i++)
                        {
                            anSignalsSources[i] = strategyId;
                        }
                    }
                }

                if (numAIInfo != 0)
                {
                    int hitRate = 0;

                    // Only the first probe on the signal entry record counts, and its hit rate is
                    // truncated to an int. Example: accuracy 70 and HitRate 69.9 give 69, so the
                    // signal is rejected. No probe on the record leaves hitRate 0, which rejects
                    // the signal whenever accuracy is above 0.
                    for (int ai = 0; ai < numAIInfo; ai++)
                    {
                        if (aoAIInfo[ai].Rec == sigEntryRec)
                        {
                            hitRate = (int)(aoAIInfo[ai].HitRate);
                            // Breaking here leaves the statistics unwritten; the rejection below
                            // clears the bars.
                            if (hitRate < signalsAccuracy)
                            {
                                break;
                            }

                            for (int index = entryRec; index <= ((hasExists) ? (exitRec) : (entryRec)); index++)
                            {
                                numHitsStat[index] = aoAIInfo[ai].Hits;
                                hitRateStat[index] = aoAIInfo[ai].HitRate;
                                pptStat[index] = aoAIInfo[ai].ProfitPerTrade;
                                gaFilterStat[index] = aoAIInfo[ai].FilterIndex;
                            }
                            break;
                        }
                    }

                    if (hitRate < signalsAccuracy)
                    {
                        // Rejection clears through exitRec even when hasExists is false.
                        for (int i = entryRec; i <= exitRec; i++)
                        {
                            numHitsStat[i] = 0;
                            hitRateStat[i] = 0;
                            pptStat[i] = 0;
                            gaFilterStat[i] = 0;
                            anSignalsSources[i] = 0;
                        }

                        return (false);
                    }
                }

                return (true);
            }

            /// <summary>
            /// GA profiles and bars without a pattern system always pass; otherwise the pattern
            /// must be strong enough for the accuracy setting and its term enabled for the
            /// strategy.
            /// </summary>
            private bool CheckPatternConstrains(Profile profile, string strategy, TypePatternSystemInfo patternInfo)
            {
                if (profile.GAProfile || patternInfo.sSystem == null || patternInfo.sSystem == string.Empty)
                    return (true);

                return (CheckPatternStrength(patternInfo, profile.SignalsAccuracy) && CheckPatternTerm(profile, strategy, patternInfo));
            }

            /// <summary>
            /// Maps the accuracy setting to a minimum pattern power: 85 and up needs Five, 80 to 84
            /// Four, 75 to 79 Three, 70 to 74 Two; 65 or below, 66 to 69 and an Unknown power pass.
            /// Example: accuracy 78 fails with power Two and passes with Three.
            /// </summary>
            private bool CheckPatternStrength(TypePatternSystemInfo patternInfo, int signalsAccuracy)
            {
                if (signalsAccuracy <= 65 || patternInfo.nStrength == enuPatternPower.Unknown)
                    return (true);

                //Check 85% and above
                if (signalsAccuracy >= 85)
                {
                    return (patternInfo.nStrength >= enuPatternPower.Five);
                }

                //Check 80% and above
                if (signalsAccuracy >= 80)
                {
                    return (patternInfo.nStrength >= enuPatternPower.Four);
                }

                //Check 75% and above
                if (signalsAccuracy >= 75)
                {
                    return (patternInfo.nStrength >= enuPatternPower.Three);
                }

                //Check 70% and above
                if (signalsAccuracy >= 70)
                {
                    return (patternInfo.nStrength >= enuPatternPower.Two);
                }

                //Check 65% and above
                return (true);
            }

            /// <summary>
            /// Takes the term from a -LT, -MT or -ST marker in any case in the system name, tested
            /// in that order, and asks the profile whether the strategy is enabled for it. A marker
            /// counts only after the first character, because IndexOf must return above 0; a name
            /// with no marker passes.
            /// </summary>
            private bool CheckPatternTerm(Profile profile, string strategy, TypePatternSystemInfo patternInfo)
            {
                if (patternInfo.sSystem == null)
                {
                    return (true);
                }

                if (patternInfo.sSystem.IndexOf("-LT", 0, StringComparison.OrdinalIgnoreCase) > 0)
                {
                    return (profile.GetStrategyEnabledLongTerm(strategy, false));
                }
                else if (patternInfo.sSystem.IndexOf("-MT", 0, StringComparison.OrdinalIgnoreCase) > 0)
                {
                    return (profile.GetStrategyEnabledMediumTerm(strategy, false));
                }
                if (patternInfo.sSystem.IndexOf("-ST", 0, StringComparison.OrdinalIgnoreCase) > 0)
                {
                    return (profile.GetStrategyEnabledShortTerm(strategy, false));
                }

                return (true);
            }

            /// <summary>
            /// Returns the cached statistic array for the key GetSignals built, but only when its
            /// length equals numRec; a missing entry, a length mismatch or an error gives a new
            /// zero array of numRec entries.
            /// </summary>
            public float[] GetStatistic(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec, int statId)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("Get Statistic", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("GetStatistic");
                    try
                    {
                        // Same profile mapping as GetSignals, so the key matches.
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        Dictionary<enuNSStatistic, float[]> signalsStats;
                        float[] values;
                        // The strategy must reduce to the same id GetSignals used; for ALL that is
                        // the word "ALL" itself, in any case.
                        string symbolStr = symbol + ";" + profile + ";" + GetStrategyId(strategy) + ";" + (int)periodicity + ";" + compression.ToString();
                        if (clientData.CachedStatistics.TryGetValue(symbolStr, out signalsStats))
                        {
                            if (signalsStats.TryGetValue((enuNSStatistic)statId, out values))
                            {
                                // Rejects a cached array whose bar count differs from the
                                // caller's.
                                if (numRec == values.Length)
                                {
                                    return (values);
                                }
                                else
                                {
                                    if (EngineSettings.Debug)
                                    {
                                        modOTError.Log(" {0} {1}/{2} ({3}/{4}): GetStatistic called but # of records don't match - cached={5} vs requested={6}", symbol, periodicity, compression, profile, strategy, values.Length, numRec);
                                    }
                                }
                            }
                        }
                    }
                    finally
                    {
                        clientData.Unlock();
                    }

                    return (new float[numRec]);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (new float[numRec]);
                }
            }

            /// <summary>
            /// Same lookup and length rule as GetStatistic, over the stop arrays: active flags,
            /// profit and loss flags, levels and stop name ids, chosen by enuNSStopProperty value.
            /// </summary>
            public float[] GetStop(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec, int stopPropertyId)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("Get Stop", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("GetStop");
                    try
                    {
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        Dictionary<enuNSStopProperty, float[]> stopProperties;
                        float[] values;
                        string symbolStr = symbol + ";" + profile + ";" + GetStrategyId(strategy) + ";" + (int)periodicity + ";" + compression.ToString();
                        if (clientData.CachedStopsInfo.TryGetValue(symbolStr, out stopProperties))
                        {
                            if (stopProperties.TryGetValue((enuNSStopProperty)stopPropertyId, out values))
                            {
                                if (numRec == values.Length)
                                {
                                    return (values);
                                }
                                else
                                {
                                    if (EngineSettings.Debug)
                                    {
                                        modOTError.Log(" {0} {1}/{2} ({3}/{4}): GetStop called but # of records don't match - cached={5} vs requested={6}", symbol, periodicity, compression, profile, strategy, values.Length, numRec);
                                    }
                                }
                            }
                        }
                    }
                    finally
                    {
                        clientData.Unlock();
                    }

                    return (new float[numRec]);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (new float[numRec]);
                }
            }

            /// <summary>
            /// Per-bar source strategy ids from the cached SignalInfo, under the same key and
            /// length rule as GetStatistic.
            /// </summary>
            public int[] GetSignalsSource(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("GetSignalsSource", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("GetSignalsSource");
                    try
                    {
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        SignalInfo signalInfo;
                        string symbolStr = symbol + ";" + profile + ";" + GetStrategyId(strategy) + ";" + (int)periodicity + ";" + compression.ToString();
                        if (clientData.CachedSignals.TryGetValue(symbolStr, out signalInfo))
                        {
                            if (numRec == signalInfo.SignalsSource.Length)
                            {
                                return (signalInfo.SignalsSource);
                            }
                            else
                            {
                                if (EngineSettings.Debug)
                                {
                                    modOTError.Log(" {0} {1}/{2} ({3}/{4}): GetSignalsSource called but # of records don't match - cached={5} vs requested={6}", symbol, periodicity, compression, profile, strategy, signalInfo.SignalsSource.Length, numRec);
                                }
                            }
                        }
                    }
                    finally
                    {
                        clientData.Unlock();
                    }

                    return (new int[numRec]);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (new int[numRec]);
                }
            }

            // The GA filter of each bar that GetSignals left (the statistic GetStatistic gives), as whole numbers
            public int[] GetSignalsFilter(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec)
            {
                return (Array.ConvertAll(GetStatistic(clientId, symbol, profile, strategy, periodicity, compression, numRec, (int)enuNSStatistic.enuGAFilter), f => (int)f));
            }

            /// <summary>
            /// Per-bar distance from a trade's entry back to its pattern start, as cached by the
            /// last GetSignals; zeros when not cached or when the length differs.
            /// </summary>
            public int[] GetPatternsBarsBack(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("GetPatternsBarsBack", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("GetPatternsBarsBack");
                    try
                    {
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        SignalInfo signalInfo;
                        string symbolStr = symbol + ";" + profile + ";" + GetStrategyId(strategy) + ";" + (int)periodicity + ";" + compression.ToString();
                        if (clientData.CachedSignals.TryGetValue(symbolStr, out signalInfo))
                        {
                            if (numRec == signalInfo.PatternsBarsBack.Length)
                            {
                                return (signalInfo.PatternsBarsBack);
                            }
                            else
                            {
                                if (EngineSettings.Debug)
                                {
                                    modOTError.Log(" {0} {1}/{2} ({3}/{4}): GetPatternsBarsBack called but # of records don't match - cached={5} vs requested={6}", symbol, periodicity, compression, profile, strategy, signalInfo.PatternsBarsBack.Length, numRec);
                                }
                            }
                        }
                    }
                    finally
                    {
                        clientData.Unlock();
                    }

                    return (new int[numRec]);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (new int[numRec]);
                }
            }

            /// <summary>
            /// Per-bar source ids marking the bars covered by each entry's pattern, under the same
            /// cache and length rules.
            /// </summary>
            public int[] GetPatternsBarsShading(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("GetPatternsBarsShading", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("GetPatternsBarsShading");
                    try
                    {
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        SignalInfo signalInfo;
                        string symbolStr = symbol + ";" + profile + ";" + GetStrategyId(strategy) + ";" + (int)periodicity + ";" + compression.ToString();
                        if (clientData.CachedSignals.TryGetValue(symbolStr, out signalInfo))
                        {
                            if (numRec == signalInfo.PatternsBarsShading.Length)
                            {
                                return (signalInfo.PatternsBarsShading);
                            }
                            else
                            {
                                if (EngineSettings.Debug)
                                {
                                    modOTError.Log(" {0} {1}/{2} ({3}/{4}): GetPatternsBarsShading called but # of records don't match - cached={5} vs requested={6}", symbol, periodicity, compression, profile, strategy, signalInfo.PatternsBarsShading.Length, numRec);
                                }
                            }
                        }
                    }
                    finally
                    {
                        clientData.Unlock();
                    }

                    return (new int[numRec]);
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    return (new int[numRec]);
                }
            }

            /// <summary>
            /// Caches the client's bars for a symbol so the engine's data-provider calls can reuse
            /// them. During an active training batch with useForTraining set, bars already covered
            /// by the cached set are ignored, and new ones are also saved as training history.
            /// </summary>
            [DataContractFormat]
            public void UsingSymbol(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex, DateTime[] dates,
                                    float[] open, float[] high, float[] low, float[] close, float[] volume, bool useForTraining)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    // Unlike GetSignals, the script profile is reduced to its name without
                    // training.
                    string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                    if (scriptedProfile != string.Empty)
                    {
                        profile = EngineSettings.GetProfileNameNoTraining(scriptedProfile);
                    }

                    ClientData clientData = GetClientData("UsingSymbol", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("UsingSymbol");
                    try
                    {
                        // Profile and strategy are not part of this key, so one cached set per
                        // symbol and period serves every profile of the client.
                        string symbolStr = symbol + ";" + (int)periodicity + ";" + compression.ToString();
                        if (EngineSettings.DumpTrades)
                        {
                            string fileName = GetDumpFileName("DataDump",
                                              String.Format("{0}", symbol) +
                                              "_" +
                                              dates[lastIndex].ToString("yyyyMMdd;HHmm") +
                                              ".CSV");

                            using (System.IO.StreamWriter file = new System.IO.StreamWriter(fileName))
                            {
                                file.WriteLine("Date,Time,Open,High,Low,Close,Volume");
                                for (int i = firstIndex; i <= lastIndex; i++)
                                {
                                    file.WriteLine(string.Format("{0},{1},{2},{3},{4},{5},{6}",
                                                                          dates[i].ToString("MM/dd/yyyy"), dates[i].ToString("HH:mm:00"),
                                                                          open[i], high[i], low[i], close[i], volume[i]));
                                }
                            }
                        }

                        // Built before the training check; if that check returns early the new set
                        // is discarded.
                        CNSDPBase dp = OTDataMgr.CreateDPFromArrays(symbol, periodicity, compression,
                                                                    lastIndex - firstIndex + 1, dates,
                                                                    open, high, low, close, volume);

                        // Training counts as active from a TrainData call until
                        // ResetTrainingFlags.
                        if (useForTraining && m_trainingProfile != string.Empty && m_lastTrainDataCall != DateTime.MinValue)
                        {
                            CNSDPBase cachedDp;
                            if (clientData.CachedDPs.TryGetValue(symbolStr, out cachedDp))
                            {
                                // Covered means the new first date is not earlier and the new last
                                // date not later than the cached ones; cached bars for weeks 1 to
                                // 10 cover a request for weeks 3 to 8, which returns here and
                                // keeps the cached set.
                                if (dp.get_Date(0) >= cachedDp.get_Date(0) && dp.get_Date(dp.NumRec - 1) <= cachedDp.get_Date(cachedDp.NumRec - 1))
                                {
                                    return;
                                }
                                else
                                {
                                    clientData.CachedDPs.Remove(symbolStr);
                                }
                            }

                            // Symbols starting with '$' are saved as indices and all others as
                            // stocks, with country "US"; the last argument is true here and false
                            // in TrainData.
                            TrainingDataMgr.Instance.SaveHistory(profile, symbol, "US", symbol.StartsWith("$") ? enuSymbolType.Indices : enuSymbolType.Stocks,
                                                                 periodicity, compression,
                                                                 firstIndex, lastIndex, dates, open, high, low, close, volume, true);
                        }
                        else
                        {
                            if (clientData.CachedDPs.ContainsKey(symbolStr))
                            {
                                clientData.CachedDPs.Remove(symbolStr);
                            }
                        }

                        // Add throws on a duplicate key, which is why both branches remove an
                        // existing entry first.
                        clientData.CachedDPs.Add(symbolStr, dp);
                    }
                    finally
                    {
                        clientData.Unlock();
                    }
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                }
            }

            /// <summary>
            /// Adds one batch of bars to the server-wide training data. A call more than one minute
            /// after the previous one, or the first ever since m_lastTrainDataCall starts at
            /// MinValue, resets the training data for this profile, strategy and period and the
            /// recorded date range. Example: calls at 0 s, 20 s and 50 s form one batch; a call at
            /// 2 min starts a new one.
            /// </summary>
            [DataContractFormat]
            public void TrainData(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                    if (scriptedProfile != string.Empty)
                    {
                        profile = EngineSettings.GetProfileNameNoTraining(scriptedProfile);
                    }

                    ClientData clientData = GetClientData("Train", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("Train");
                    try
                    {
                        // The concise period description is passed to ResetTrainingData together
                        // with the profile and strategy.
                        string descr = CPeriod.GetDescription(periodicity, compression, periodicity, compression, string.Empty, CPeriod.enuCPeriodDescription.Concise);
                        if (DateTime.Now.Subtract(m_lastTrainDataCall).TotalMinutes > 1)
                        {
                            TrainingDataMgr.Instance.ResetTrainingData(profile, strategy, descr);
                            m_lastTrainDataCall = DateTime.MinValue;

                            m_trainDataStartDate = DateTime.MinValue;
                            m_trainDataEndDate = DateTime.MinValue;
                        }

                        TrainingDataMgr.Instance.SaveHistory(profile, symbol, "US", symbol.StartsWith("$") ? enuSymbolType.Indices : enuSymbolType.Stocks,
                                                             periodicity, compression,
                                                             firstIndex, lastIndex, dates, open, high, low, close, volume, false);

                        // The recorded range widens to the earliest first bar and latest last bar
                        // seen across the batch.
                        if (m_trainDataStartDate == DateTime.MinValue || dates[firstIndex] < m_trainDataStartDate) m_trainDataStartDate = dates[firstIndex];
                        if (m_trainDataEndDate == DateTime.MinValue || dates[lastIndex] > m_trainDataEndDate) m_trainDataEndDate = dates[lastIndex];

                        // Stamped only after the save succeeds, so a failing batch does not
                        // restart the 10 to 15 second window of TrainingRequestDetected.
                        m_lastTrainDataCall = DateTime.Now;
                        m_trainingProfile = profile;
                        m_trainingPeriodicity = periodicity;
                        m_trainingCompression = compression;
                    }
                    finally
                    {
                        clientData.Unlock();
                    }
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                    // Logged twice: submitted with the product and also written to the error log.
                    modOTError.LogException(ex, false);
                }
            }

            /// <summary>
            /// Stores a client-supplied GA filter series for later GetSignals calls on the same
            /// symbol, profile, periodicity and compression, replacing an earlier filter with the
            /// same name, strategy id, GA block and direction. Only the requested range is kept, as
            /// booleans.
            /// </summary>
            public void UserFilter(int clientId, string filterName, string symbol, string profile, string strategy, int gaBlockId, int direction,
                                   enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex,
                                   DateTime[] dates, float[] filterData, bool useForTraining)
            {
                enuProductId productid = enuProductId.UNDEFINED;
                try
                {
                    ClientData clientData = GetClientData("UserFilter", clientId);
                    productid = clientData.ProductId;

                    clientData.Lock("UserFilter");
                    try
                    {
                        string scriptedProfile = EngineSettings.GetProfileForScript(profile);
                        if (scriptedProfile != string.Empty)
                        {
                            profile = scriptedProfile;
                        }

                        string fullStrategyName = strategy;
                        // "ALL" skips validation and keeps fullStrategyName as passed; an unknown
                        // strategy is logged and the filter ignored.
                        if (String.Compare(strategy, "ALL", true) != 0 && !StrategyAnalyzer.Instance.ProfileStrategyExists(profile, strategy, out fullStrategyName))
                        {
                            modOTError.Log("UserFilter: Strategy {0} not found in profile {1}.", strategy, profile);
                            return;
                        }

                        // Built from the name as passed, not from the resolved full name.
                        string strategyId = GetStrategyId(strategy);
                        string symPeriodicityFilter = symbol + ";" + profile + ";" + (int)periodicity + ";" + compression.ToString();
                        Dictionary<string, UserFilter> gaFilters;
                        if (!clientData.CachedGAFilters.TryGetValue(symPeriodicityFilter, out gaFilters))
                        {
                            gaFilters = new Dictionary<string, UserFilter>(StringComparer.CurrentCultureIgnoreCase);
                            clientData.CachedGAFilters.Add(symPeriodicityFilter, gaFilters);
                        }

                        // The filter keeps its own copy of the dates, so later changes to the
                        // caller's array do not reach it.
                        DateTime[] dates2 = (DateTime[])dates.Clone();

                        // Saved to training data only while a training batch is active.
                        if (useForTraining && m_trainingProfile != string.Empty && m_lastTrainDataCall != DateTime.MinValue)
                        {
                            TrainingDataMgr.Instance.SaveUserFilter(EngineSettings.GetProfileNameNoTraining(profile), fullStrategyName, filterName, gaBlockId, direction,
                                                                    symbol, "US", symbol.StartsWith("$") ? enuSymbolType.Indices : enuSymbolType.Stocks,
                                                                    periodicity, compression,
                                                                    firstIndex, lastIndex,
                                                                    dates, filterData);
                        }

                        bool[] filter = new bool[lastIndex - firstIndex + 1];
                        // Nonzero values count as true. Example: firstIndex 2, lastIndex 4 and
                        // filterData {0, 0, 1, 0, 3} give {true, false, true}.
                        for (int n = 0; n < lastIndex - firstIndex + 1; n++)
                        {
                            filter[n] = filterData[n + firstIndex] != 0;
                        }

                        string gaFilterDescr = filterName + ";" + strategyId + ";" + gaBlockId.ToString() + ";" + direction.ToString();
                        if (gaFilters.ContainsKey(gaFilterDescr))
                            gaFilters.Remove(gaFilterDescr);
                        gaFilters.Add(gaFilterDescr,
                                      new UserFilter(filterName, fullStrategyName, gaBlockId, direction, DateTime.Now,
                                                     dates2[firstIndex], dates2[lastIndex],
                                                     firstIndex, lastIndex,
                                                     dates2,
                                                     filter));
                    }
                    finally
                    {
                        clientData.Unlock();
                    }
                }
                catch (Exception ex)
                {
                    Program.LogAndSubmitException(ex, productid);
                }
            }


            /// <summary>
            /// Data-provider lookup for the client running the current Analyze; profile, country
            /// and symbol type are not part of the key. Returns null when UsingSymbol or
            /// AddDPToCache has not cached this symbol and period. With no analysis running and
            /// RunningClientID not set, the id is 0, which Connect never registers, so
            /// GetClientData throws.
            /// </summary>
            public CNSDPBase GetDPFromCache(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression)
            {
                ClientData clientData = GetClientData("GetDPFromCache", m_runningClientId);
                CNSDPBase dp;
                string symbolStr = symbol + ";" + (int)periodicity + ";" + compression.ToString();
                if (!clientData.CachedDPs.TryGetValue(symbolStr, out dp))
                {
                    return null;
                }

                return (dp);
            }

            // The rest of the data provider: the running client's bars are cached as UsingSymbol caches them,
            // the symbols and bars kept for training are the training-data store's.
            public void AddDPToCache(string profile, CNSDPBase dp)
            {
                // The indexer adds or overwrites, so no removal is needed here.
                GetClientData("AddDPToCache", m_runningClientId).CachedDPs[dp.Symbol + ";" + (int)dp.Periodicity + ";" + dp.Compression.ToString()] = dp;
            }

            public List<SymbolInfo> GetSymbols(string profileName, string profilePath, enuPeriodicity periodicity, short compression)
            {
                return (TrainingDataMgr.Instance.GetSymbols(profileName, profilePath, periodicity, compression));
            }

            public int GetHistory(string profile, string symbol, string country, enuSymbolType symbolType, enuPeriodicity periodicity, short compression,
                                  int numRecsToGet, out DateTime[] date, out float[] open, out float[] high, out float[] low, out float[] close, out float[] volume)
            {
                return (TrainingDataMgr.Instance.GetHistory(profile, symbol, country, symbolType, periodicity, compression, numRecsToGet, out date, out open, out high, out low, out close, out volume));
            }

            #endregion

            #region Messaging passing

            /// <summary>
            /// PostMessage queues the message without waiting for the client; entries with a zero
            /// handle, as web clients have, are skipped. A lock timeout throws to the caller, since
            /// nothing here catches it.
            /// </summary>
            public void BroadcastMessage(int message)
            {
                if (!m_clientDataLock.TryEnterReadLock(MibeVioServer.LOCK_TIMEOUT))
                    throw new Exception("BroadcastMessage: Failed to enter client data lock");

                try
                {
                    foreach (ClientData clientData in m_clientData.Values)
                    {
                        if (clientData.ClientWindowHandle != IntPtr.Zero)
                        {
                            WinApi.PostMessage(clientData.ClientWindowHandle, message, IntPtr.Zero, IntPtr.Zero);
                        }
                    }
                }
                finally
                {
                    m_clientDataLock.ExitReadLock();
                }
            }

            #endregion

            #region Private members

            /// <summary>
            /// Milliseconds: every lock wait in this class gives up after 15 seconds and throws.
            /// </summary>
            private const int LOCK_TIMEOUT = 15000;

            private readonly MibeVioServerHost m_server;

            // clientId -> client data map, the key is the value that is returned from the Connect function.
            private ReaderWriterLockSlim m_clientDataLock;
            private Dictionary<int, ClientData> m_clientData;
            /// <summary>
            /// Last id handed out; changed only through Interlocked.Increment.
            /// </summary>
            private int m_lastClientId = 0;

            /// <summary>
            /// Client whose cache the IDataProvider methods use; nonzero only during GetSignals'
            /// Analyze call or after RunningClientID is set.
            /// </summary>
            private int m_runningClientId = 0;
            private string m_runningSymbol = string.Empty;
            /// <summary>
            /// Write-locked around each Analyze so only one runs at a time.
            /// </summary>
            private ReaderWriterLockSlim m_analyzeLock;

            /// <summary>
            /// Training state belongs to the server, not to a client: TrainData from any client
            /// updates it.
            /// </summary>
            private DateTime m_trainDataStartDate = DateTime.MinValue;
            private DateTime m_trainDataEndDate = DateTime.MinValue;
            private DateTime m_lastTrainDataCall = DateTime.MinValue;
            private string m_trainingProfile = string.Empty;
            private enuPeriodicity m_trainingPeriodicity = (enuPeriodicity)(enuPeriodicity.Tick - 100);
            private short m_trainingCompression;

            /// <summary>
            /// State for RunningLowOnMemory: a call counter, the last low-memory result and whether
            /// that condition was logged.
            /// </summary>
            private int m_lowMemCounter = 0;
            private bool m_lowMemLogged = false;
            private bool m_lowMemory = false;

            /// <summary>
            /// Both constructors call this; the locks refuse recursive entry, so a thread must
            /// release a lock before taking it again.
            /// </summary>
            private void CommonCostruct()
            {
                m_clientData = new Dictionary<int, ClientData>();
                m_clientDataLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
                m_analyzeLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
            }

            /// <summary>
            /// Every 100th call, the 1st, 101st and so on, forces a garbage collection and
            /// re-queries memory. Other calls query only while the last result was not low; once
            /// low, the answer stays true without a query until the next forced check. Example: low
            /// found on call 10 means calls 11 to 100 return true and call 101 checks again. Only
            /// changes into and out of low memory are logged.
            /// </summary>
            private bool RunningLowOnMemory(string sSource)
            {
                int availableMB = 0;
                int usageMB = 0;
                bool forcedGC = false;

                if (m_lowMemCounter % 100 == 0)
                {
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    forcedGC = true;
                }
                m_lowMemCounter++;

                if (!m_lowMemory || forcedGC)
                {
                    if (modUtilityMain.goGlobals.Utility.RunningLowOnMemory(false, 1000, ref availableMB, ref usageMB))
                    {
                        GC.Collect();
                        GC.WaitForPendingFinalizers();

                        if (!m_lowMemLogged)
                        {
                            modOTError.Log("{0}: Running low on memory (Available={1} Mb, Consumed={2} Mb)...", sSource, availableMB, usageMB);
                            m_lowMemLogged = true;
                        }

                        m_lowMemory = true;
                    }
                    else
                    {
                        m_lowMemory = false;

                        if (m_lowMemLogged)
                        {
                            modOTError.Log("{0}: Low memory condition improved (Available={1} Mb, Consumed={2} Mb).", sSource, availableMB, usageMB);
                            m_lowMemLogged = false;
                        }
                    }
                }

                return (m_lowMemory);
            }

            /// <summary>
            /// Asks the trade-plan block to plot its stops for records startRec to endRec of the
            /// data set, then reduces the plot to per-bar stop values; nothing is written when the
            /// block returns no plot info.
            /// </summary>
            private void AddTradePlanStopInfoToCache(string strategyName, ClientData clientData, CBlockTradePlans tpBlock, CDP dp, bool longTrade, CVotingSignals signals, int startRec, int endRec, TypeAnalyzeSettings analyzeSettings,
                                                     float[] highPrice, float[] lowPrice, float[] closePrice,
                                                     float[] stopActive, float[] stopIsProfit, float[] stopIsLoss,
                                                     float[] stopProfitLevel, float[] stopLossLevel, float[] stopProfitName, float[] stopLossName)
            {
                CStopsPlotInfo plotInfo = null;
                tpBlock.PlotEx(strategyName,
                             "NorverixStops",
                             dp, dp.Periodicity, dp.Compression, startRec, endRec,
                             new CSymbol(), null, signals, null, null, ref plotInfo, ref analyzeSettings);

                if (plotInfo == null)
                    return;

                for (int i = startRec; i <= endRec; i++)
                {
                    this.GetStopInfo(plotInfo, longTrade, i,
                                     highPrice, lowPrice, closePrice,
                                     out stopActive[i], out stopIsProfit[i], out stopIsLoss[i],
                                     out stopProfitLevel[i], out stopLossLevel[i], out stopProfitName[i], out stopLossName[i]);
                }
            }

            /// <summary>
            /// For one bar, scans each stop line with style 0 for the point covering rec and sorts
            /// its level against the bar. For a long trade a level below the high goes to the loss
            /// fields, the highest such winning, and one at or above the high to the profit fields,
            /// the lowest winning; a short trade mirrors this against the low. Outputs stay 0 when
            /// no line covers the bar.
            /// </summary>
            private void GetStopInfo(CStopsPlotInfo stopsPlotInfo, bool longTrade, int rec,
                                     float[] highPrice, float[] lowPrice, float[] closePrice,
                                     out float stopActive, out float stopIsProfit, out float stopIsLoss, out float stopProfitLevel, out float stopLossLevel, out float stopProfitName, out float stopLossName)
            {
                float profit = longTrade ? float.MinValue : float.MaxValue;
                float loss = longTrade ? float.MaxValue : float.MinValue;
                stopActive = 0f;
                stopIsProfit = 0f;
                stopIsLoss = 0f;
                stopProfitLevel = 0f;
                stopLossLevel = 0f;
                stopProfitName = 0f;
                stopLossName = 0f;
                foreach (CStopPlotInfo stopPlotInfo in stopsPlotInfo.Stops)
                {
                    for (int line = 0; line < stopPlotInfo.NumLines; line++)
                    {
                        if (stopPlotInfo.StyleIndex[line] != 0)
                        {
                            continue;
                        }

                        int l1, l2;
                        for (int pos = 0; pos < stopPlotInfo.NumPoints[line]; pos++)
                        {
                            // Points are read as X[line][pos] when a line has more than two points
                            // or X has more than two rows, otherwise transposed as X[pos][line].
                            if (stopPlotInfo.NumPoints[line] > 2 || stopPlotInfo.X.Length > 2)
                            {
                                // A point covers rec when it equals rec or rec lies between it and
                                // the previous point, and that point's level is taken without
                                // interpolation. Example: X = {5, 12, 20} and rec 10: point 0
                                // fails, point 1 covers because 5 <= 10 <= 12, so Y at index 1 is
                                // used.
                                if (rec == stopPlotInfo.X[line][pos] || (pos > 0 && rec >= stopPlotInfo.X[line][pos - 1] && rec <= stopPlotInfo.X[line][pos]))
                                {
                                }
                                else
                                {
                                    continue;
                                }

                                l1 = line; l2 = pos;
                            }
                            else
                            {
                                if (rec == stopPlotInfo.X[pos][line] || (pos > 0 && rec >= stopPlotInfo.X[pos - 1][line] && rec <= stopPlotInfo.X[pos][line]))
                                {
                                }
                                else
                                {
                                    continue;
                                }

                                l1 = pos; l2 = line;
                            }

                            if (longTrade)
                            {
                                if (stopPlotInfo.Y[l1][l2] < highPrice[rec])
                                {
                                    if (stopPlotInfo.Y[l1][l2] > profit)
                                    {
                                        profit = stopPlotInfo.Y[l1][l2];
                                        stopIsLoss = 1f;
                                        stopLossLevel = profit;
                                        stopLossName = ConvertStopNameToStopId(stopPlotInfo.StopName);
                                    }
                                }
                                else
                                {
                                    if (stopPlotInfo.Y[l1][l2] < loss)
                                    {
                                        loss = stopPlotInfo.Y[l1][l2];
                                        stopIsProfit = 1f;
                                        stopProfitLevel = loss;
                                        stopProfitName = ConvertStopNameToStopId(stopPlotInfo.StopName);
                                    }
                                }
                            }
                            else
                            {
                                if (stopPlotInfo.Y[l1][l2] > lowPrice[rec])
                                {
                                    if (stopPlotInfo.Y[l1][l2] < profit)
                                    {
                                        profit = stopPlotInfo.Y[l1][l2];
                                        stopIsLoss = 1f;
                                        stopLossLevel = profit;
                                        stopLossName = ConvertStopNameToStopId(stopPlotInfo.StopName);
                                    }
                                }
                                else
                                {
                                    if (stopPlotInfo.Y[l1][l2] > loss)
                                    {
                                        loss = stopPlotInfo.Y[l1][l2];
                                        stopIsProfit = 1f;
                                        stopProfitLevel = loss;
                                        stopProfitName = ConvertStopNameToStopId(stopPlotInfo.StopName);
                                    }
                                }
                            }
                            // Only the first covering point of each line counts.
                            break;
                        }
                    }
                }
            }

            /// <summary>
            /// Maps stop names to numeric ids for the float arrays: three exact names in any case
            /// give 1 to 3, known prefixes 4 to 8, a "VBA" prefix 100, and null, empty or unknown
            /// names 0, which the order-stop code in ProcessStrategySignals skips.
            /// </summary>
            private int ConvertStopNameToStopId(string stopName)
            {
                if (stopName == null || stopName == string.Empty)
                    return 0;

                if (String.Compare(stopName, "Fixed Loss Stop", true) == 0)
                {
                    return 1;
                }
                else if (String.Compare(stopName, "Fixed Profit Stop", true) == 0)
                {
                    return 2;
                }
                else if (String.Compare(stopName, "Trailing Profit Stop", true) == 0)
                {
                    return 3;
                }
                else if (stopName.StartsWith("Break Even", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 4;
                }
                else if (stopName.StartsWith("Eights", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 5;
                }
                else if (stopName.StartsWith("Relative Minimum", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 6;
                }
                else if (stopName.StartsWith("SMA Profit Target", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 7;
                }
                else if (stopName.StartsWith("N-Bar", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 8;
                }
                else if (stopName.StartsWith("VBA", StringComparison.CurrentCultureIgnoreCase))
                {
                    return 100;
                }
                else
                {
                    return 0;
                }
            }

            /// <summary>
            /// A cached result is recomputed when the accuracy setting, the range indices or the
            /// first or last dates changed; otherwise only by age. Intraday and tick data expire
            /// after 60 seconds plus RefreshInterval seconds, everything else after 15 minutes plus
            /// RefreshInterval minutes. Example: daily data with RefreshInterval 4 is reused for up
            /// to 19 minutes.
            /// </summary>
            private bool NeedsToReRunSignals(SignalInfo cachedSignals, int signalsAccuracy,
                                             enuPeriodicity periodicity, short compression,
                                             int firstIndex, int lastIndex, DateTime firstDate, DateTime lastDate, float currentPrice, float currentVolume)
            {
                if (cachedSignals.SignalsAccuracy != signalsAccuracy)
                {
                    if (EngineSettings.TraceVerbose)
                    {
                        modOTError.Log("Check if must re-run signals: Re-run needed due to signal accurracy setting changes.");
                    }

                    return (true);
                }

                if (cachedSignals.FirstIndex != firstIndex ||
                    cachedSignals.LastIndex != lastIndex ||
                    cachedSignals.FirstDate != firstDate ||
                    cachedSignals.LastDate != lastDate)
                {
                    if (EngineSettings.TraceVerbose)
                    {
                        modOTError.Log("Check if must re-run signals: Re-run needed due to firstIndex/lastIndex firstDate/lastDate changes.");
                    }

                    return (true);
                }

                if (CPeriod.IsIntradayPeriodicity(periodicity) || periodicity == enuPeriodicity.Tick)
                {
                    bool reRun = DateTime.Now.Subtract(cachedSignals.LastUpdated).TotalSeconds > 60 + cachedSignals.RefreshInterval;
                    if (reRun && EngineSettings.TraceVerbose)
                    {
                        modOTError.Log("Check if must re-run signals: Re-run needed => once a minute for intraday periodicities.");
                    }
                    return (reRun);
                }

                bool reRun2 = DateTime.Now.Subtract(cachedSignals.LastUpdated).TotalMinutes > 15 + cachedSignals.RefreshInterval;
                if (reRun2 && EngineSettings.TraceVerbose)
                {
                    modOTError.Log("Check if must re-run signals: Re-run needes => once an hour for DAILY periodicity.");
                }

                return (reRun2);
            }

            /// <summary>
            /// Resolves the name under UserAppPath\folder and throws ArgumentException unless the
            /// result sits directly in that folder; "..\x.CSV" resolves into UserAppPath itself and
            /// is refused, as is a name with a subfolder.
            /// </summary>
            private static string GetDumpFileName(string folder, string fileName)
            {
                string baseDir = Path.GetFullPath(modAppUtils.UserAppPath + "\\" + folder + "\\");
                string fullPath = Path.GetFullPath(baseDir + fileName);
                if (!string.Equals(Path.GetDirectoryName(fullPath) + "\\", baseDir, StringComparison.OrdinalIgnoreCase))
                    throw new ArgumentException("Invalid dump file name: " + fileName);

                return (fullPath);
            }

            /// <summary>
            /// Returns the leading number when the name is a number followed by a space, else the
            /// whole name. Examples: "12 Trend" gives "12", while "Trend 12", " 12" and "ALL" stay
            /// whole. A null name throws NullReferenceException.
            /// </summary>
            private string GetStrategyId(string strategy)
            {
                int strategyId = 0;
                int pos = strategy.IndexOf(" ");

                if (pos <= 0) return (strategy);

                string strategyIdString = strategy.Substring(0, pos);
                if (Int32.TryParse(strategyIdString, out strategyId))
                    return (strategyIdString);
                else
                    return (strategy);
            }

            /// <summary>
            /// Looks the client up under the map's read lock and returns it after releasing that
            /// lock; callers then take the client's own lock. An unknown id or a lock timeout
            /// throws with the caller's name in the message.
            /// </summary>
            private ClientData GetClientData(string caller, int clientId)
            {
                if (!m_clientDataLock.TryEnterReadLock(MibeVioServer.LOCK_TIMEOUT))
                    throw new Exception(caller + ": Failed to enter client data lock");
                try
                {
                    ClientData clientData;
                    if (!m_clientData.TryGetValue(clientId, out clientData))
                        throw new Exception(caller + ": Can't find client data for client id " + clientId);

                    return (clientData);
                }
                finally
                {
                    m_clientDataLock.ExitReadLock();
                }
            }

            #endregion
        }

        #endregion


        #region Client data

        /// <summary>
        /// Everything cached for one connected client: bars, signal results, GA filters, statistics
        /// and stop arrays, each keyed case-insensitively with the current culture. Its own write
        /// lock serializes that client's calls without blocking other clients.
        /// </summary>
        private class ClientData
        {
            /// <summary>
            /// Same 15-second wait, in milliseconds, as the server's locks.
            /// </summary>
            private const int LOCK_TIMEOUT = 15000;

            public ClientData(int clientId, enuProductId productId, IntPtr clientWindowHandle)
            {
                this.ClientId = clientId;
                this.ProductId = productId;
                this.ClientWindowHandle = clientWindowHandle;
                this.SessionId = string.Empty;
                this.CachedDPs = new Dictionary<string, CNSDPBase>(StringComparer.CurrentCultureIgnoreCase);
                this.CachedSignals = new Dictionary<string, SignalInfo>(StringComparer.CurrentCultureIgnoreCase);
                this.CachedGAFilters = new Dictionary<string, Dictionary<string, UserFilter>>(StringComparer.CurrentCultureIgnoreCase);
                this.CachedStatistics = new Dictionary<string, Dictionary<enuNSStatistic, float[]>>(StringComparer.CurrentCultureIgnoreCase);
                this.CachedStopsInfo = new Dictionary<string, Dictionary<enuNSStopProperty, float[]>>(StringComparer.CurrentCultureIgnoreCase);
                m_dataLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
            }

            public int ClientId;
            public enuProductId ProductId;
            public IntPtr ClientWindowHandle;
            public string SessionId;
            public Dictionary<string, CNSDPBase> CachedDPs;
            public Dictionary<string, SignalInfo> CachedSignals;
            public Dictionary<string, Dictionary<string, UserFilter>> CachedGAFilters;
            public Dictionary<string, Dictionary<enuNSStatistic, float[]>> CachedStatistics;
            public Dictionary<string, Dictionary<enuNSStopProperty, float[]>> CachedStopsInfo;
            private ReaderWriterLockSlim m_dataLock;

            public void Lock(string caller)
            {
                // Always a write lock, even for reads, so only one operation at a time per client;
                // a timeout throws an exception naming the caller, and entering again on the same
                // thread throws LockRecursionException.
                if (!m_dataLock.TryEnterWriteLock(ClientData.LOCK_TIMEOUT))
                    throw new Exception(caller + ": Client data lock timeout");
            }

            public void Unlock()
            {
                // Exits only when the current thread holds the write lock, so an Unlock without a
                // successful Lock does nothing.
                if (m_dataLock.IsWriteLockHeld)
                    m_dataLock.ExitWriteLock();
            }

            /// <summary>
            /// With false the cached bars stay, so later analyses can still use data from
            /// UsingSymbol; everything computed from them is dropped.
            /// </summary>
            public void Reset(bool resetCachedSymbols)
            {
                this.Lock("ClientData.Reset");
                try
                {
                    if (resetCachedSymbols)
                    {
                        this.CachedDPs.Clear();
                    }
                    this.CachedSignals.Clear();
                    this.CachedGAFilters.Clear();
                    this.CachedStatistics.Clear();
                    this.CachedStopsInfo.Clear();
                }
                finally
                {
                    this.Unlock();
                }
            }
        }

        /// <summary>
        /// One cached GetSignals result with the inputs NeedsToReRunSignals compares and the
        /// per-bar arrays the getters return.
        /// </summary>
        private class SignalInfo
        {
            public DateTime LastUpdated;
            public int SignalsAccuracy;
            public DateTime FirstDate;
            public DateTime LastDate;
            public float LastPrice;
            public float Volume;
            public int FirstIndex;
            public int LastIndex;
            public int RefreshInterval;

            public float[] Signals;
            public int[] SignalsSource;
            public int[] PatternsBarsBack;
            public int[] PatternsBarsShading;
            public int NumSignals;

            public SignalInfo(DateTime lastUpdated, int signalsAccuracy, bool intraDay, DateTime firstDate, DateTime lastDate, float lastPrice, float volume, int firstIndex, int lastIndex,
                              float[] signals, int[] signalsSource, int[] patternsBarsBack, int[] patternsBarsShading, int numSignals)
            {
                // A random extra delay from Program.RandomNumber, between 0 and 60 for intraday or
                // tick data, counted in seconds by NeedsToReRunSignals, and between 0 and 10
                // otherwise, counted in minutes, so entries cached together expire at different
                // times.
                this.RefreshInterval = intraDay ? Program.RandomNumber(0, 60) : Program.RandomNumber(0, 10);
                this.LastUpdated = lastUpdated;
                this.SignalsAccuracy = signalsAccuracy;
                this.FirstDate = firstDate;
                this.LastDate = lastDate;
                this.LastPrice = lastPrice;
                this.Volume = volume;
                this.FirstIndex = firstIndex;
                this.LastIndex = lastIndex;
                this.Signals = signals;
                this.SignalsSource = signalsSource;
                this.PatternsBarsBack = patternsBarsBack;
                this.PatternsBarsShading = patternsBarsShading;
                this.NumSignals = numSignals;
            }
        }

        #endregion


        #region Private members

        /// <summary>
        /// Created by Start with the MibeVioServer object that the forwarding members read back as
        /// SingletonInstance.
        /// </summary>
        private ServiceHost m_clientHost;
        /// <summary>
        /// Web host created by Start; stays null if its construction fails.
        /// </summary>
        private ServiceHost m_webHost;

        #endregion
    }
}
