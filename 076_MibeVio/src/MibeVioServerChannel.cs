using System.ServiceModel;
using MibeVio;

/// <summary>
/// This class represents a proxy that knows how to
/// call a Server.
/// </summary>
namespace MibeVio
{
    class MibeVioServerChannel : ClientBase<IMibeVioServer>
    {
        //////////////////////////////////////////////////////////////////////////////
        // Data Members
        //////////////////////////////////////////////////////////////////////////////

        //
        // Constructor and Core Methods
        //
        // The engine's endpoint by its name in the host program's configuration (binary messages over TCP on
        // this machine, 10MB messages, as BrivaNo.exe serves it): Mono's WCF has no named pipes.
        public MibeVioServerChannel() : 
            base("MibeVioServer")
        {
        }

        //////////////////////////////////////////////////////////////////////////////
        // Core MibeVio API
        //////////////////////////////////////////////////////////////////////////////

        //
        // The client connects to its specific Server instance
        //
        internal IMibeVioServer Server
        {
            get { return Channel; }
        }
    }
}
