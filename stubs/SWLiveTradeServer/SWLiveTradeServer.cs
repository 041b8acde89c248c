// Stand-in for the remote trade server, written for this project: the server itself is an outside
// program and is not rebuilt. It serves the contract of stubs/SWLiveBase over WCF (binary messages
// over TCP, no security) so that 081's CSWLiveTradeServerAPI can connect, log in, keep alive, and add, update,
// list and recall trade plans. It keeps the plans in memory while it runs, gives each added plan the
// next ID, accepts any login that names a user, and prints each call.
//     mono SWLiveTradeServer.exe [port]     (default 8733: net.tcp://localhost:8733/SWLiveTradeServer)
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using SWLiveBase;

namespace SWLiveTradeServer
{
    /// <summary>The server's side of ISWLiveTradeServer: the same operations, answered at once.</summary>
    [ServiceContract(Name = "ISWLiveTradeServer", Namespace = "urn:SWLiveBase", CallbackContract = typeof(ISWLiveTradeServerClient), SessionMode = SessionMode.Required)]
    [ServiceKnownType(typeof(CSWLiveTradePlan))]
    public interface ITradeServer
    {
        [OperationContract] void Connect();
        [OperationContract] void Disconnect();
        [OperationContract] void ImAlive();
        [OperationContract] CSWLiveResult Login(byte[] abUserID, byte[] abPassword, string sClientVersion, string sProtocolVersion, string sTradeSoftwareID, string sOSVersion);
        [OperationContract] CTradesResult GetTrades();
        [OperationContract] CSWLiveResult UpdateManagedAccounts(string sBroker, List<string> listAccounts, List<long> listTradePlanIDs);
        [OperationContract] CAddTradePlanResult AddTradePlan(CSWLiveTradePlan oTradePlan);
        [OperationContract] CSWLiveResult UpdateTradePlan(CSWLiveTradePlan oTradePlan);
        [OperationContract] CSWLiveResult RecallTradePlan(long lTradePlanID);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class Server : ITradeServer
    {
        static readonly object oLock = new object();
        static readonly SortedDictionary<long, ISWLiveTradePlan> colPlans = new SortedDictionary<long, ISWLiveTradePlan>();
        static long lLastID;

        bool bLoggedIn;

        /// <summary>The plans the server holds, by ID.</summary>
        public static IDictionary<long, ISWLiveTradePlan> Plans
        {
            get { lock (oLock) return new SortedDictionary<long, ISWLiveTradePlan>(colPlans); }
        }

        /// <summary>Serves the contract at net.tcp://localhost:nPort/SWLiveTradeServer until the host is closed.</summary>
        public static ServiceHost Start(int nPort)
        {
            var oHost = new ServiceHost(typeof(Server), new Uri("net.tcp://localhost:" + nPort + "/SWLiveTradeServer"));
            oHost.AddServiceEndpoint(typeof(ITradeServer), Binding(), "");
            oHost.Open();
            return oHost;
        }

        /// <summary>Binary messages over TCP, with no security: net.tcp's binding less its transaction flow, whose
        /// Mono version leaves an ambient transaction (Transaction.Current) on each thread that opens a host or
        /// makes a call, which the database connections made later on that thread join.</summary>
        public static System.ServiceModel.Channels.Binding Binding()
        {
            return new System.ServiceModel.Channels.CustomBinding(new System.ServiceModel.Channels.BinaryMessageEncodingBindingElement(),
                                                                  new System.ServiceModel.Channels.TcpTransportBindingElement());
        }

        static void Main(string[] args)
        {
            int nPort = args.Length > 0 ? int.Parse(args[0]) : 8733;
            using (ServiceHost oHost = Start(nPort))
            {
                Console.WriteLine("Trade server stand-in at " + oHost.BaseAddresses[0] + " (Enter ends it)");
                Console.ReadLine();
            }
        }

        static void Log(string sText) { Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " " + sText); }

        public void Connect() { Log("Connect"); }

        public void Disconnect() { Log("Disconnect"); bLoggedIn = false; }

        public void ImAlive() { Log("ImAlive"); }

        public CSWLiveResult Login(byte[] abUserID, byte[] abPassword, string sClientVersion, string sProtocolVersion, string sTradeSoftwareID, string sOSVersion)
        {
            Log("Login from " + sTradeSoftwareID + " (client " + sClientVersion + ", protocol " + sProtocolVersion + ")");
            if (abUserID == null || abUserID.Length == 0) return new CSWLiveResult("No user ID was given.");
            bLoggedIn = true;
            return new CSWLiveResult();
        }

        public CTradesResult GetTrades()
        {
            if (!bLoggedIn) return new CTradesResult("Not logged in.");
            lock (oLock)
                return new CTradesResult
                {
                    Trades = colPlans.Values.Select(p => new CSWLiveTrade
                    {
                        TradePlanID = p.ID, Broker = p.Broker, AccountName = p.AccountName,
                        Symbol = p.SymbolObject?.Symbol, Country = "", Exchange = "", SymbolType = p.SymbolObject?.SymbolType ?? 0
                    }).ToArray()
                };
        }

        public CSWLiveResult UpdateManagedAccounts(string sBroker, List<string> listAccounts, List<long> listTradePlanIDs)
        {
            if (!bLoggedIn) return new CSWLiveResult("Not logged in.");
            Log("Managed accounts of " + sBroker + ": " + string.Join(", ", listAccounts ?? new List<string>()));
            return new CSWLiveResult();
        }

        public CAddTradePlanResult AddTradePlan(CSWLiveTradePlan oTradePlan)
        {
            if (!bLoggedIn) return new CAddTradePlanResult("Not logged in.");
            lock (oLock)
            {
                oTradePlan.ID = ++lLastID;
                colPlans[oTradePlan.ID] = oTradePlan;
            }
            Log("Added plan " + oTradePlan.ID + ": " + oTradePlan.AccountName + " " + oTradePlan.SymbolObject?.Symbol);
            return new CAddTradePlanResult { TradePlanID = oTradePlan.ID };
        }

        public CSWLiveResult UpdateTradePlan(CSWLiveTradePlan oTradePlan)
        {
            if (!bLoggedIn) return new CSWLiveResult("Not logged in.");
            lock (oLock)
            {
                if (!colPlans.ContainsKey(oTradePlan.ID)) return new CSWLiveResult("No trade plan " + oTradePlan.ID + ".");
                colPlans[oTradePlan.ID] = oTradePlan;
            }
            Log("Updated plan " + oTradePlan.ID);
            return new CSWLiveResult();
        }

        public CSWLiveResult RecallTradePlan(long lTradePlanID)
        {
            if (!bLoggedIn) return new CSWLiveResult("Not logged in.");
            lock (oLock)
                if (!colPlans.Remove(lTradePlanID)) return new CSWLiveResult("No trade plan " + lTradePlanID + ".");
            Log("Recalled plan " + lTradePlanID);
            return new CSWLiveResult();
        }
    }
}
