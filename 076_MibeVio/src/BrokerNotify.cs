/*
 * Receives broker events through the broker events callback interface and ignores every one: the
 * connect, disconnect and logon handlers for the broker and for quotes all have empty bodies, and
 * only a fixed name is reported.
 */
using CallaRo;
using PelviLix;

namespace MibeVio
{
    public class BrokerNotify : IBrokerEventsNotify
    {
        string IBrokerEventsNotify.Name => "StrategyScans";

        void IBrokerEventsNotify.OnConnect(string sBroker)
        {
        }

        void IBrokerEventsNotify.OnDisconnect(string sBroker, bool reconnect)
        {
        }

        void IBrokerEventsNotify.OnLogon(string sBroker, bool bSucceeded)
        {
        }

        void IBrokerEventsNotify.QuotesOnConnect(string sBroker)
        {
        }

        void IBrokerEventsNotify.QuotesOnDisconnect(string sBroker)
        {
        }

        void IBrokerEventsNotify.QuotesOnLogon(string sBroker, bool bSucceeded)
        {
        }
    }
}
