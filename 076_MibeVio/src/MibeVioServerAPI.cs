/*
 * Wraps a WCF client channel to the engine service: Connect opens a new channel and calls the
 * service's Connect to get a client id, and Server exposes that channel for later calls.
 * Disconnect, AbortConnection or Dispose tear the channel down and clear the reference, so a new
 * channel must be opened before Server is used again.
 */
using System;
using System.Collections.Concurrent;
using System.ServiceModel;

using CallaRo;
using PelviLix;

namespace MibeVio
{
    /// <summary>
    /// Callbacks on this object are not posted through the caller's synchronization context; they
    /// run on WCF threads, so handlers must not assume the UI thread.
    /// </summary>
    [CallbackBehavior(UseSynchronizationContext = false)]
    public class MibeVioServerAPI : IDisposable
    {
        //////////////////////////////////////////////////////////////////////////////
        // Data Members
        //////////////////////////////////////////////////////////////////////////////

        private MibeVioServerChannel moProxy;

        //////////////////////////////////////////////////////////////////////////////
        // Constructor and Core Class Methods
        //////////////////////////////////////////////////////////////////////////////

        public MibeVioServerAPI() { }

        public void Dispose()
        {
            // Disconnect never reads its id, so -1 only fills the parameter; a second call finds
            // moProxy null and does nothing.
            Disconnect(-1);
        }

        //////////////////////////////////////////////////////////////////////////////
        // Core MibeVio API
        //////////////////////////////////////////////////////////////////////////////

        public IMibeVioServer Server
        {
            // Throws NullReferenceException before a channel is opened or after teardown, since
            // moProxy is then null.
            get { return moProxy.Server; }
        }

        public void OpenServerChannel()
        {
            moProxy = new MibeVioServerChannel();
        }

        public int Connect(int prevClientId, enuProductId productId, string productVersion, int clientWindowHandle)
        {
            modOTError.Log("Connecting to Norverix AI engine...");
            OpenServerChannel();
            // If the service call throws, the exception propagates, the success message is not
            // logged, and the new channel stays in moProxy.
            int nClientId = moProxy.Server.Connect(prevClientId, productId, productVersion, clientWindowHandle);
            modOTError.Log("Connect to Norverix AI engine succeeded.");
            return (nClientId);
        }

        public void Disconnect(int clientId)
        {
            try
            {            
                if (moProxy != null)
                {
                    // Close on a faulted WCF channel throws, so a faulted one is aborted instead.
                    if (moProxy.State != CommunicationState.Faulted)
                        moProxy.Close();
                    else
                        moProxy.Abort();
                    moProxy.InnerChannel.Dispose();
                    moProxy = null;
                }
            }
            catch (Exception e)
            {
                modOTError.LogException(e, false);
                // If closing failed, the channel is aborted; if even that throws, the reference is
                // dropped, while after a successful abort moProxy keeps the aborted channel.
                if (moProxy != null)
                {
                    try
                    {
                        moProxy.Abort();
                    }
                    catch
                    {
                        moProxy = null;
                    }
                }
            }
        }

        /// <summary>
        /// Same teardown as Disconnect, without a client id.
        /// </summary>
        public void AbortConnection()
        {
            try
            {
                if (moProxy != null)
                {
                    if (moProxy.State != CommunicationState.Faulted)
                        moProxy.Close();
                    else
                        moProxy.Abort();
                    moProxy.InnerChannel.Dispose();
                    moProxy = null;
                }
            }
            catch (Exception e)
            {
                modOTError.LogException(e, false);
                if (moProxy != null)
                {
                    try
                    {
                        moProxy.Abort();
                    }
                    catch
                    {
                        moProxy = null;
                    }
                }
            }
        }
    }
}
