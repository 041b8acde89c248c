/*
 * Declares the service surface of a signal server: a typed WCF contract, a REST contract that
 * exposes part of it over HTTP, an analyzer interface and the enums that callers share. Callers
 * start with Connect and pass a client id to the other operations. Operations that send prices
 * pass parallel arrays of dates and open, high, low, close and volume for a firstIndex to
 * lastIndex range. Some enums are COM-visible and carry alias members.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using CallaRo;
using JalmeRo;
using PelviLix.Tracing;
using System.IO;

namespace MibeVio
{
    /// <summary>
    /// Typed contract for platform clients, where enum and Int16 parameters travel as serialized
    /// values rather than being parsed from text.
    /// </summary>
    [ServiceContract()]
    public interface IMibeVioServer
    {
        [OperationContract]
        enuNorverixStatus GetStatus();

        /// <summary>
        /// Takes an earlier client id, the calling product, its version string and a window handle
        /// of the client, and returns an int.
        /// </summary>
        [OperationContract]
        int Connect(int prevClientId, enuProductId productId, string productVersion, int clientWindowHandle);

        /// <summary>
        /// Takes the same int clientId that the other operations take.
        /// </summary>
        [OperationContract]
        void Disconnect(int clientId);
        
        /// <summary>
        /// The price arrays are parallel, one entry per bar. Because values is passed by ref, WCF
        /// serializes it both ways, so the array the service fills comes back to the caller
        /// alongside the int result.
        /// </summary>
        [OperationContract]
        int GetSignals(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int firstIndex, int lastIndex, 
                       bool forceRefresh, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, ref float[] values);

        /// <summary>
        /// Takes a record count numRec rather than price arrays; the filter, statistic, stop and
        /// pattern operations below share this shape.
        /// </summary>
        [OperationContract]
        int[] GetSignalsSource(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec);

        [OperationContract]
        int[] GetSignalsFilter(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec);

        /// <summary>
        /// statId and stopStatId are plain ints, so any numeric id can be sent, including values
        /// that match no member of the enums below.
        /// </summary>
        [OperationContract]
        float[] GetStatistic(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec, int statId);

        [OperationContract]
        float[] GetStop(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec, int stopStatId);

        [OperationContract]
        int[] GetPatternsBarsBack(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec);

        [OperationContract]
        int[] GetPatternsBarsShading(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int numRec);

        /// <summary>
        /// Sends the same price arrays as GetSignals but returns nothing. The useForTraining flag
        /// replaces forceRefresh.
        /// </summary>
        [OperationContract]
        void UsingSymbol(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int firstIndex, int lastIndex, 
                         DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, bool useForTraining);

        [OperationContract]
        void TrainData(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, Int16 compression, int firstIndex, int lastIndex, 
                       DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume);

        /// <summary>
        /// filterData lines up with dates, one value per bar. gaBlockId and direction are plain
        /// ints.
        /// </summary>
        [OperationContract]
        void UserFilter(int clientId, string filterName, string symbol, string profile, string strategy, int gaBlockId, int direction, enuPeriodicity periodicity, Int16 compression, 
                        int firstIndex, int lastIndex, DateTime[] dates, float[] filterData, bool useForTraining);
    }

    /// <summary>
    /// The web contract takes every route parameter as a string because UriTemplate path segments
    /// bind only to strings; the service parses them into the typed values of IMibeVioServer.
    /// </summary>
    [ServiceContract()]
    public interface IMibeVioServerWeb
    {
        /// <summary>
        /// Unlike the typed Connect, there is no window handle. The three route segments arrive as
        /// strings and the result goes back as a JSON string.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "GET",
            BodyStyle = WebMessageBodyStyle.WrappedRequest,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "Connect/{prevClientId}/{productId}/{productVersion}")]
        string Connect(string prevClientId, string productId, string productVersion);

        [OperationContract]
        [WebInvoke(Method = "GET",
            BodyStyle = WebMessageBodyStyle.WrappedRequest,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "Status")]
        string GetStatus();

        /// <summary>
        /// Declares no response format because the operation returns nothing.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
            BodyStyle = WebMessageBodyStyle.WrappedRequest,
            UriTemplate = "Disconnect/{clientId}")]
        void Disconnect(string clientId);

        /// <summary>
        /// WCF accepts a Stream parameter only as the whole request body, so this contract uses the
        /// Bare body style. Every other argument comes from a path segment of the UriTemplate,
        /// including the boolean forceRefresh as text.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
            BodyStyle = WebMessageBodyStyle.Bare,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "Signals/{clientId}/{symbol}/{profile}/{strategy}/{periodicity}/{compression}/{firstIndex}/{lastIndex}/{forceRefresh}")]
        string GetSignalsWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression, string firstIndex, string lastIndex, 
                             string forceRefresh, Stream priceData);

        /// <summary>
        /// A GET operation with no route parameters that returns its result as a JSON string.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "GET",
            BodyStyle = WebMessageBodyStyle.WrappedRequest,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "Profiles")]
        string GetProfilesWeb();

        /// <summary>
        /// Like GetSignalsWeb, the prices come in the raw body stream and the flags come from the
        /// path. The operation returns nothing even though it sets a JSON response format.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
            BodyStyle = WebMessageBodyStyle.Bare,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "UsingSymbol/{clientId}/{symbol}/{profile}/{strategy}/{periodicity}/{compression}/{firstIndex}/{lastIndex}/{useForTraining}")]
        void UsingSymbolWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression, string firstIndex, string lastIndex,
                            string useForTraining, Stream priceData);

        /// <summary>
        /// The same route shape as UsingSymbolWeb, minus the trailing flag segment.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
            BodyStyle = WebMessageBodyStyle.Bare,
            ResponseFormat = WebMessageFormat.Json,
            UriTemplate = "TrainData/{clientId}/{symbol}/{profile}/{strategy}/{periodicity}/{compression}/{firstIndex}/{lastIndex}")]
        void TrainDataWeb(string clientId, string symbol, string profile, string strategy, string periodicity, string compression, string firstIndex, string lastIndex,
                          Stream priceData);
    }

    /// <summary>
    /// Analyze receives the profile name, the strategy, the set of enabled strategy names, a
    /// CNSDPBase instance, a training pass and the settings, and returns a CVotingSignalsBase.
    /// </summary>
    public interface IStrategyAnalyzer
    {
        CVotingSignalsBase Analyze(string profileName, string strategy, HashSet<string> enabledStrategies, CNSDPBase dp, enuNeuralNetworkPass trainingPass, TypeAnalyzeSettings analyzeSettings);
    }

    #region Static Classes
        #region Enums
            /// <summary>
            /// The fixed Guid keeps the enum's COM type identity the same across builds for COM
            /// clients.
            /// </summary>
            [ComVisible(true)]
            [Guid("E5222348-EAB1-4F6A-BDA0-6D63A3A56FB5")]
            public enum enuProductId
            {
                /// <summary>
                /// Members count up from 0, so enuTradeStation is 5. Each alias shares its target's
                /// number: UNDEFINED is 0 and ebcProductMetaTrader is 4. When two names share a
                /// number, ToString may return either one.
                /// </summary>
                enuUnknown, enuOmniTrader, enuVisualTrader, enuMetaStock, enuMetaTrader, enuTradeStation,
                // Other names 075's engine gives them
                UNDEFINED = enuUnknown, ebcProductMetaTrader = enuMetaTrader
            }

            /// <summary>
            /// enuNotSet is 0, the default of an uninitialized field. The rest follow in order, up
            /// to enuInitializationError at 8.
            /// </summary>
            public enum enuNorverixStatus : int
            {
                enuNotSet, enuReady, enuNotReady, enuNotRunning, enuGeneralError, enuNeedsNewVersion, enuInTraining, enuInMaintenance,
                enuInitializationError
            }
            /// <summary>
            /// Uses -1 for invalid and 0 for not set, and properties run from 1 to 7. Each Stop
            /// alias shares its target's number, so StopIsLoss equals anuIsLoss at 3.
            /// </summary>
            public enum enuNSStopProperty
            { enuNotSet = 0, enuInvalid = -1, enuActive = 1, enuIsProfit = 2, anuIsLoss = 3, enuProfitLevel = 4, enuLossLevel = 5, enuProfitStopName = 6, enuLossStopName = 7,
              // Other names 075's engine gives them
              StopActive = enuActive, StopIsProfit = enuIsProfit, StopIsLoss = anuIsLoss, StopProfitLevel = enuProfitLevel, StopLossLevel = enuLossLevel,
              StopProfitName = enuProfitStopName, StopLossName = enuLossStopName }
            /// <summary>
            /// Statistic ids run from 1 to 11, with -1 meaning invalid.
            /// </summary>
            public enum enuNSStatistic
            {
                enuNotSet = 0,
                enuInvalid = -1,
                enuNumHits = 1,
                enuHitRate = 2,
                anuProfitPerTrade = 3,
                enuGAFilter = 4,
                /// <summary>
                /// The stop ids alternate between names and levels: odd numbers 5, 7 and 9 are
                /// names, and even numbers 6, 8 and 10 are the matching levels.
                /// </summary>
                enuStopName1 = 5,
                enuStopLevel1 = 6,
                enuStopName2 = 7,
                enuStopLevel2 = 8,
                enuStopName3 = 9,
                enuStopLevel3 = 10,
                enuBarsInTrade = 11,
                // Other names 075's engine gives them (its stops 1, 2 and 3: the profit, loss and trailing stops)
                NumHits = enuNumHits, HitRate = enuHitRate, ProfitPerTrade = anuProfitPerTrade, GAFilter = enuGAFilter,
                /// <summary>
                /// Each alias keeps its target's number, so LossStopLevel is 8 and BarsHeld is 11.
                /// </summary>
                ProfitStop = enuStopName1, ProfitStopLevel = enuStopLevel1, LossStop = enuStopName2, LossStopLevel = enuStopLevel2,
                TrailingStop = enuStopName3, TrailingStopLevel = enuStopLevel3, BarsHeld = enuBarsInTrade
            }
        
            #endregion
        #endregion
}
