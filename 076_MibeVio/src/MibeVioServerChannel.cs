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
        public MibeVioServerChannel() : 
            base(new NetNamedPipeBinding(), new EndpointAddress("net.pipe://localhost/brivaNo"))
        {
            NetNamedPipeBinding binding = (NetNamedPipeBinding)this.Endpoint.Binding;

            binding.MaxReceivedMessageSize = 10485760; // 65536 * 160
            binding.MaxBufferSize = 10485760;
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
