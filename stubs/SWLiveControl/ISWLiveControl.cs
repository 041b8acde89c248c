// Stand-in for the interface of the companion live-signal application's remoting server
// (SWLiveControl.ISWLiveControl), written for this project. It holds only what 098 PelviLix
// (CSWLiveAppComm.vb) uses: the SendImage call it makes on the remote object, and the two record
// types it names in its delegates. The application itself is not part of this project; a call reaches
// it only where one listens at the port that CSWLiveAppComm reads from the registry.
namespace SWLiveControl
{
    public interface ISWLiveControl
    {
        void SendImage(byte[] abData);

        /// <summary>An order sent to the application.</summary>
        [System.Serializable]
        public struct TypeOrderInfo
        {
        }

        /// <summary>A position sent to the application.</summary>
        [System.Serializable]
        public struct TypePositionInfo
        {
        }
    }
}
