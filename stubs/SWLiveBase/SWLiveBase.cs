// Stand-in for the contracts of the remote trade server (namespace SWLiveBase), written for this
// project from the calls of 081 QuariRex's CSWLiveTradeServerAPI and its channels: the WCF service
// contract that the client calls (ISWLiveTradeServer, with the asynchronous Begin/End pairs it uses),
// the callback contract it implements (ISWLiveTradeServerClient), and the data it sends and receives
// (a trade plan with its conditions, open and executed orders; the call results). The server itself
// is not part of this project: stubs/SWLiveTradeServer is a plain stand-in that serves this contract.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SWLiveBase
{
    /// <summary>The trade server, as its clients call it (one session per client).</summary>
    [ServiceContract(Name = "ISWLiveTradeServer", Namespace = "urn:SWLiveBase", CallbackContract = typeof(ISWLiveTradeServerClient), SessionMode = SessionMode.Required)]
    [ServiceKnownType(typeof(CSWLiveTradePlan))]
    public interface ISWLiveTradeServer
    {
        [OperationContract] void Connect();
        [OperationContract] void Disconnect();
        [OperationContract] void ImAlive();

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginLogin(byte[] abUserID, byte[] abPassword, string sClientVersion, string sProtocolVersion, string sTradeSoftwareID, string sOSVersion, AsyncCallback oCallback, object oState);
        CSWLiveResult EndLogin(IAsyncResult oResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginGetTrades(AsyncCallback oCallback, object oState);
        CTradesResult EndGetTrades(IAsyncResult oResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginUpdateManagedAccounts(string sBroker, List<string> listAccounts, List<long> listTradePlanIDs, AsyncCallback oCallback, object oState);
        CSWLiveResult EndUpdateManagedAccounts(IAsyncResult oResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginAddTradePlan(ISWLiveTradePlan oTradePlan, AsyncCallback oCallback, object oState);
        CAddTradePlanResult EndAddTradePlan(IAsyncResult oResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginUpdateTradePlan(ISWLiveTradePlan oTradePlan, AsyncCallback oCallback, object oState);
        CSWLiveResult EndUpdateTradePlan(IAsyncResult oResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginRecallTradePlan(long lTradePlanID, AsyncCallback oCallback, object oState);
        CSWLiveResult EndRecallTradePlan(IAsyncResult oResult);
    }

    /// <summary>What the server calls back on its client.</summary>
    public interface ISWLiveTradeServerClient
    {
        [OperationContract(IsOneWay = true)] void Disconnected(string sReason);
        [OperationContract(IsOneWay = true)] void Heartbeat(DateTime dServerTime);
    }

    /// <summary>The broker side of the server (its channel class is declared by the client; no call is made on it).</summary>
    [ServiceContract(Namespace = "urn:SWLiveBase", CallbackContract = typeof(ISWLiveTradeServerClient))]
    public interface ISWLiveEliteBroker
    {
    }

    /// <summary>An error the server reports, or one the client raises on a failed call.</summary>
    [Serializable]
    public class CSWLiveException : Exception
    {
        public CSWLiveException(string sMessage) : base(sMessage) { }
        protected CSWLiveException(SerializationInfo oInfo, StreamingContext oContext) : base(oInfo, oContext) { }
    }

    /// <summary>The result of a call: succeeded, or the server's error.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    [KnownType(typeof(CTradesResult))]
    [KnownType(typeof(CAddTradePlanResult))]
    public class CSWLiveResult
    {
        [DataMember] public bool Succeeded { get; set; }
        [DataMember] public string ErrorMessage { get; set; }

        public CSWLiveResult() { Succeeded = true; }
        public CSWLiveResult(string sError) { Succeeded = false; ErrorMessage = sError; }

        /// <summary>The error as an exception (Nothing when the call succeeded).</summary>
        public CSWLiveException Exception { get { return Succeeded ? null : new CSWLiveException(ErrorMessage); } }
    }

    /// <summary>The trades the server holds for the client.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CTradesResult : CSWLiveResult
    {
        [DataMember] public CSWLiveTrade[] Trades { get; set; }
        public CTradesResult() { }
        public CTradesResult(string sError) : base(sError) { }
    }

    /// <summary>One trade plan as GetTrades lists it.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveTrade
    {
        [DataMember] public long TradePlanID { get; set; }
        [DataMember] public string Broker { get; set; }
        [DataMember] public string AccountName { get; set; }
        [DataMember] public string Symbol { get; set; }
        [DataMember] public string Country { get; set; }
        [DataMember] public string Exchange { get; set; }
        [DataMember] public int SymbolType { get; set; }
    }

    /// <summary>The ID the server gave a new trade plan.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CAddTradePlanResult : CSWLiveResult
    {
        [DataMember] public long TradePlanID { get; set; }
        public CAddTradePlanResult() { }
        public CAddTradePlanResult(string sError) : base(sError) { }
    }

    /// <summary>The instrument of a trade plan.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveSymbol
    {
        [DataMember] public string Symbol { get; set; }
        [DataMember] public int SymbolType { get; set; }
        [DataMember] public double Margin { get; set; }
        [DataMember] public double PriceFactor { get; set; }
    }

    /// <summary>A condition of a trade plan (a virtual stop or target, a threshold, or an order's level).</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveCondition
    {
        [DataMember] public string Abbreviation { get; set; }
        [DataMember] public double Level { get; set; }
        [DataMember] public bool IsPriceBased { get; set; }
        [DataMember] public bool IsLossType { get; set; }
        [DataMember] public bool IsActive { get; set; }
        [DataMember] public bool IsVirtual { get; set; }
        [DataMember] public bool IsThreshold { get; set; }
    }

    /// <summary>An order of a trade plan that is still working.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveOpenOrder
    {
        [DataMember] public string OrderNumber { get; set; }
        [DataMember] public DateTime OrderDate { get; set; }
        [DataMember] public int OrderAction { get; set; }
        [DataMember] public int OrderType { get; set; }
        [DataMember] public int OrderTIF { get; set; }
        [DataMember] public int OrderEvent { get; set; }
        [DataMember] public float OrderQuantity { get; set; }
        [DataMember] public double OrderLimitPrice { get; set; }
        [DataMember] public double OrderStopPrice { get; set; }
        [DataMember] public double OrderTrailOffset { get; set; }
        [DataMember] public bool OrderTimeTrigger { get; set; }
        [DataMember] public DateTime OrderTriggerTime { get; set; }
    }

    /// <summary>An order of a trade plan that has been filled.</summary>
    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveExecutedOrder
    {
        [DataMember] public string OrderNumber { get; set; }
        [DataMember] public DateTime OrderDate { get; set; }
        [DataMember] public int OrderAction { get; set; }
        [DataMember] public int OrderType { get; set; }
        [DataMember] public float OrderQuantity { get; set; }
        [DataMember] public double OrderExecutionPrice { get; set; }
        [DataMember] public double OrderCommission { get; set; }
        [DataMember] public double OrderTotal { get; set; }
    }

    /// <summary>A trade plan as the client sends it: its position summary, conditions and orders.</summary>
    public interface ISWLiveTradePlan
    {
        long ID { get; set; }
        string TradeSoftwareID { get; set; }
        string Broker { get; set; }
        string AccountName { get; set; }
        double AccountEquity { get; set; }
        CSWLiveSymbol SymbolObject { get; set; }
        int Periodicity { get; set; }
        short Compression { get; set; }
        DateTime EntryDate { get; set; }
        double EntryPrice { get; set; }
        DateTime ExitDate { get; set; }
        double ExitPrice { get; set; }
        float AggregateQuantity { get; set; }
        double RealizedPL { get; }
        string LastOrderAbbreviation { get; set; }
        double LastOrderPrice { get; set; }
        bool IsOpen { get; }

        int NumConditions { get; }
        CSWLiveCondition Condition(int nIndex);
        void AddCondition(string sAbbreviation, double dLevel, bool bPriceBased, bool bLossType, bool bActive, bool bVirtual, bool bThreshold);

        int NumOpenOrders { get; }
        CSWLiveOpenOrder OpenOrder(int nIndex);
        void AddOpenOrder(string sOrderNumber, DateTime dOrderDate, int nOrderAction, int nOrderType, int nTIF, int nOrderEvent, float fQuantity,
                          double dLimitPrice, double dStopPrice, double dTrailOffset, bool bTimeTrigger, DateTime dTriggerTime);

        int NumExecutedOrders { get; }
        CSWLiveExecutedOrder ExecutedOrder(int nIndex);
        void AddExecutedOrder(string sOrderNumber, DateTime dOrderDate, int nOrderAction, int nOrderType, float fQuantity,
                              double dExecutionPrice, double dCommission, double dTotal);
        void UpdateRealizedPL(double dLastPrice);
    }

    [DataContract(Namespace = "urn:SWLiveBase")]
    public class CSWLiveTradePlan : ISWLiveTradePlan
    {
        static readonly DateTime BASE_DATE = new DateTime(1970, 1, 1);

        [DataMember] public long ID { get; set; }
        [DataMember] public string TradeSoftwareID { get; set; }
        [DataMember] public string Broker { get; set; }
        [DataMember] public string AccountName { get; set; }
        [DataMember] public double AccountEquity { get; set; }
        [DataMember] public CSWLiveSymbol SymbolObject { get; set; }
        [DataMember] public int Periodicity { get; set; }
        [DataMember] public short Compression { get; set; }
        [DataMember] public DateTime EntryDate { get; set; }
        [DataMember] public double EntryPrice { get; set; }
        [DataMember] public DateTime ExitDate { get; set; }
        [DataMember] public double ExitPrice { get; set; }
        [DataMember] public float AggregateQuantity { get; set; }
        [DataMember] public double RealizedPL { get; set; }
        [DataMember] public string LastOrderAbbreviation { get; set; }
        [DataMember] public double LastOrderPrice { get; set; }
        [DataMember] List<CSWLiveCondition> mlistConditions = new List<CSWLiveCondition>();
        [DataMember] List<CSWLiveOpenOrder> mlistOpenOrders = new List<CSWLiveOpenOrder>();
        [DataMember] List<CSWLiveExecutedOrder> mlistExecutedOrders = new List<CSWLiveExecutedOrder>();

        /// <summary>A plan is open until its position has an exit date.</summary>
        public bool IsOpen { get { return ExitDate <= BASE_DATE; } }

        public int NumConditions { get { return mlistConditions.Count; } }
        public CSWLiveCondition Condition(int nIndex) { return mlistConditions[nIndex]; }
        public void AddCondition(string sAbbreviation, double dLevel, bool bPriceBased, bool bLossType, bool bActive, bool bVirtual, bool bThreshold)
        {
            mlistConditions.Add(new CSWLiveCondition { Abbreviation = sAbbreviation ?? "", Level = dLevel, IsPriceBased = bPriceBased, IsLossType = bLossType, IsActive = bActive, IsVirtual = bVirtual, IsThreshold = bThreshold });
        }

        public int NumOpenOrders { get { return mlistOpenOrders.Count; } }
        public CSWLiveOpenOrder OpenOrder(int nIndex) { return mlistOpenOrders[nIndex]; }
        public void AddOpenOrder(string sOrderNumber, DateTime dOrderDate, int nOrderAction, int nOrderType, int nTIF, int nOrderEvent, float fQuantity,
                                 double dLimitPrice, double dStopPrice, double dTrailOffset, bool bTimeTrigger, DateTime dTriggerTime)
        {
            mlistOpenOrders.Add(new CSWLiveOpenOrder { OrderNumber = sOrderNumber ?? "", OrderDate = dOrderDate, OrderAction = nOrderAction, OrderType = nOrderType, OrderTIF = nTIF, OrderEvent = nOrderEvent, OrderQuantity = fQuantity, OrderLimitPrice = dLimitPrice, OrderStopPrice = dStopPrice, OrderTrailOffset = dTrailOffset, OrderTimeTrigger = bTimeTrigger, OrderTriggerTime = dTriggerTime });
        }

        public int NumExecutedOrders { get { return mlistExecutedOrders.Count; } }
        public CSWLiveExecutedOrder ExecutedOrder(int nIndex) { return mlistExecutedOrders[nIndex]; }
        public void AddExecutedOrder(string sOrderNumber, DateTime dOrderDate, int nOrderAction, int nOrderType, float fQuantity,
                                     double dExecutionPrice, double dCommission, double dTotal)
        {
            mlistExecutedOrders.Add(new CSWLiveExecutedOrder { OrderNumber = sOrderNumber ?? "", OrderDate = dOrderDate, OrderAction = nOrderAction, OrderType = nOrderType, OrderQuantity = fQuantity, OrderExecutionPrice = dExecutionPrice, OrderCommission = dCommission, OrderTotal = dTotal });
        }

        /// <summary>The plan's profit so far: the totals of its executed orders (the cash each took in,
        /// negative for what it paid out) less their commissions, with the quantity still held valued
        /// at the last price.</summary>
        public void UpdateRealizedPL(double dLastPrice)
        {
            double dPL = 0;
            foreach (CSWLiveExecutedOrder o in mlistExecutedOrders)
                dPL += o.OrderTotal - o.OrderCommission;
            RealizedPL = Math.Round(dPL + AggregateQuantity * dLastPrice, 2);
        }
    }
}
