// The vendor's web service (SOAP 1.1, namespace http://tempuri.org/GaltaTo/Service1), a plain stand-in
// written for this project from the calls of its two clients: 101's GaltaTo proxy (through CWebComm)
// and 026's DaldeVex.GaltaTo client. It is the vendor's sign-in and licence service, so it is not
// rebuilt: every registration, CD-key, subscription, agreement, licence-key and sign-in check answers
// No; the other calls answer plainly (no messages, no corrections, no settings, an empty earnings
// calendar, no inputs to download), and the logging and reporting calls are accepted.
// Start: mono GaltaToService.exe [port]   (8731 by default, the port that OTWeb.INI's [GaltaTo] Url names)
using System;
using System.Linq;
using System.Net;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace GaltaToService
{
    public static class Service
    {
        static readonly XNamespace Ns = "http://tempuri.org/GaltaTo/Service1";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static int mnLastId;

        public static int Main(string[] args)
        {
            int nPort = args.Length > 0 ? int.Parse(args[0]) : 8731;
            Start(nPort);
            Console.WriteLine("GaltaTo stand-in listening at http://127.0.0.1:{0}/ (Ctrl+C ends it)", nPort);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        /// <summary>Answers the service's calls at http://127.0.0.1:port/ (any path) until the listener is stopped.</summary>
        public static HttpListener Start(int nPort)
        {
            var oListener = new HttpListener();
            oListener.Prefixes.Add("http://127.0.0.1:" + nPort + "/");
            oListener.Start();
            new Thread(() =>
            {
                while (oListener.IsListening)
                {
                    HttpListenerContext oContext;
                    try { oContext = oListener.GetContext(); } catch (Exception) { return; }
                    ThreadPool.QueueUserWorkItem(_ => Handle(oContext));
                }
            }) { IsBackground = true }.Start();
            return oListener;
        }

        static void Handle(HttpListenerContext oContext)
        {
            XElement oAnswer;
            try
            {
                XElement oCall = XDocument.Load(oContext.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
                object[] aoParts = Answer(oCall.Name.LocalName, oCall);
                oAnswer = aoParts == null
                    ? Fault("No such operation: " + oCall.Name.LocalName)
                    : new XElement(Ns + (oCall.Name.LocalName + "Response"), aoParts);
            }
            catch (Exception ex)
            {
                oAnswer = Fault(ex.Message);
            }
            if (oAnswer.Name.LocalName == "Fault") oContext.Response.StatusCode = 500;
            var oEnvelope = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", oAnswer));
            byte[] abData = System.Text.Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + oEnvelope.ToString(SaveOptions.DisableFormatting));
            oContext.Response.ContentType = "text/xml; charset=utf-8";
            oContext.Response.ContentLength64 = abData.Length;
            oContext.Response.OutputStream.Write(abData, 0, abData.Length);
            oContext.Response.Close();
        }

        /// <summary>The answer's elements: the result (none for a Sub) and the ByRef values the call gives back.</summary>
        static object[] Answer(string sOp, XElement oCall)
        {
            switch (sOp)
            {
                // Registration, CD-key, subscription, agreement, licence-key and sign-in checks: No.
                case "CheckRegCodes": return R(sOp, false, Falses("abValid", oCall, "asRegCodes"));
                case "CheckCDKeys": return R(sOp, false, Falses("abValid", oCall, "asCDKeys"));
                case "DoSubscriptionCheck":
                case "HasBrokerageAgreement":
                case "HasTorbeToAgreement":
                case "CurrentClubMember":
                case "NClubServerEnabled":
                    return R(sOp, false);
                case "DowJonesAgreementSigned": return R(sOp, false, Echo(oCall, "dCutoffDate"));
                case "GetBrokerageKey": return R(sOp, false, E("sBrokerageKey", ""));
                case "GetCustInfo": return R(sOp, false, E("nCustNum", 0), E("sName", ""), E("asCDKeys"));
                case "GetCustInfoEx": return R(sOp, false, E("nCustNum", 0), E("bGXTrader", false), E("sDalrizaPW", ""), E("sName", ""), E("asCDKeys"));
                case "GetRegList": return R(sOp, 0, E("anItemCodes"));
                case "LoginUser": return R(sOp, DateTime.MinValue);
                case "CreateNewCustomerRecord":
                case "GetLicenseKeyOwner":
                    return R(sOp, 0);
                // The trading-account calls sign in with the user's ID and password each time: refused.
                case "EliteTraderNewStrategy":
                case "EliteTraderGetStrategyNames":
                case "EliteTraderGetStrategies":
                case "EliteTraderRenameStrategy":
                case "EliteTraderSaveAccount":
                case "EliteTraderSavePosition":
                case "EliteTraderSaveOrder":
                case "EliteTraderSaveOrder2":
                case "EliteTraderSaveOrder3":
                case "EliteTraderVerifyOpenPositions":
                case "EliteTraderStrategyHasNonSimulatedTrades":
                case "EliteTraderStrategyTradeCountOfFundingStyle":
                case "EliteTraderStrategyTradeCountNotOfFundingStyle":
                case "EliteTraderStrategyTotalTradeCount":
                case "EliteTraderDeleteSimulationRecords":
                    return R(sOp, false);

                // Plain answers: nothing waiting, nothing posted, nothing set on the server.
                case "NewMessageCount": return R(sOp, 0);
                case "GetOmniDataSettings":
                case "GetOmniDataSettingsV2":
                    return R(sOp, 0, E("asItems"), E("asValues"));
                case "GetOmniDataCorrections":
                    return R(sOp, 0, Echo(oCall, "dMostRecentPostedDate"), E("asCountry"), E("asExchange"), E("anSymbolType"), E("asSymbol"), E("anPeriodicity"), E("anCompression"));
                case "GetEarningsCalendar":
                    return R(sOp, true, E("asSymbol"), E("adDatePosted"), E("adExpectedReportDate"), E("afConsensusEstimate"), Echo(oCall, "dLastPostDate"), E("sErrorMsg", ""));
                case "GetDowJonesSymbols": return R(sOp, true, Echo(oCall, "dLastServerUpdated"), E("asSymnbols"), E("nNumSymbols", 0));
                case "GetNorverixStrategyVersions": return R(sOp, 0, E("asVersions"), E("adVersionsDate"), E("abVersionsOverwrite"));
                case "GetProductVersion": return R(sOp, "", E("sBuildNumber", ""), E("bSkipUpdateForNow", false), E("bAutomaticUpdates", false));
                case "GetAppSetting": return R(sOp, (string)oCall.Element(Ns + "sDefault") ?? "");
                case "GAGetInputs":
                case "GAGetInputsEx":
                    return R(sOp, 0, E("asInputs"), E("asSymbols"), E("asConditions"), E("anInputType"), E("asHash"), E("afRankPPT"), E("anNumRunsPPT"), E("afRankHR"), E("anNumRunsHR"), E("afRankEC"), E("anNumRunsEC"));
                case "SendEmail": return R(sOp, false);    // the stand-in sends no mail

                // Reports and logs: accepted (a session or run gets a number of its own); nothing is kept.
                case "SetDataFeed":
                case "SetTradeType":
                case "SetOrderExecution":
                case "SetOrderExecutionByProduct":
                case "SetOrderExecutionByProductEx":
                case "SavePosition":
                case "SavePositionTransaction":
                    return R(sOp, true);
                case "LogStartApp":
                case "LogStartAutoTradeSession":
                    return R(sOp, Guid.NewGuid().ToString());
                case "GACreateRunID":
                case "GACreateRunIDEx":
                case "GASaveHighQualityRuleEx":
                    return R(sOp, Interlocked.Increment(ref mnLastId));
                case "LogStopApp":
                case "LogAppActivity":
                case "LogStopAutoTradeSession":
                case "LogPingAutoTradeSession":
                case "ResetAllAutoTradeSessions":
                case "LogAutoTradeError":
                case "LogoutUser":
                case "SetOmniDataStatus":
                case "SetLicenseKeyOwner":
                case "GADeleteInputStats":
                case "GADeleteInputStatsEx":
                case "GASaveInputStats":
                case "GASaveInputStatsEx":
                    return new object[0];
            }
            return null;
        }

        static object[] R(string sOp, object oResult, params XElement[] aoByRef)
        {
            return new object[] { E(sOp + "Result", oResult) }.Concat(aoByRef).ToArray();
        }

        /// <summary>An element of the answer; without a value, an empty array.</summary>
        static XElement E(string sName, object oValue = null)
        {
            if (oValue is bool) oValue = XmlConvert.ToString((bool)oValue);
            if (oValue is DateTime) oValue = XmlConvert.ToString((DateTime)oValue, XmlDateTimeSerializationMode.Unspecified);
            return new XElement(Ns + sName, oValue);
        }

        /// <summary>A ByRef value given back as the caller sent it (none where it sent none).</summary>
        static XElement Echo(XElement oCall, string sName)
        {
            XElement oValue = oCall.Element(Ns + sName);
            return oValue == null ? null : E(sName, oValue.Value);
        }

        /// <summary>One False for each code or key the call sent.</summary>
        static XElement Falses(string sName, XElement oCall, string sCodes)
        {
            var oCodes = oCall.Element(Ns + sCodes);
            int nCount = oCodes == null ? 0 : oCodes.Elements().Count();
            return new XElement(Ns + sName, Enumerable.Range(0, nCount).Select(n => new XElement(Ns + "boolean", "false")));
        }

        static XElement Fault(string sMessage)
        {
            return new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", sMessage));
        }
    }
}
