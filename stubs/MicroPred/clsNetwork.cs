// Stand-in for the vendor's MicroPredictor network component (COM class MicroPred.clsNetwork),
// written for this project. It holds only what 100's ARM2 Release 3 knowledge base (CARM2R3.vb)
// calls. The component and the format of its network files are not part of this project: a network
// never loads here (Load_Network answers an error, as the component does for a file it cannot
// read), so CARM2R3 marks its networks not loaded and confirms no signal. CARM2R3 asks the
// registry for the component's CLSID first, which it finds only where the component is installed.
namespace MicroPred
{
    public class clsNetwork
    {
        private int mnInputs;

        /// <summary>Loads a network file: 0 when loaded; here 1, none can be read.</summary>
        public int Load_Network(string sNetworkName)
        {
            mnInputs = 0;
            return 1;
        }

        /// <summary>The number of inputs of the loaded network.</summary>
        public int Nbr_Inputs
        {
            get { return mnInputs; }
        }

        /// <summary>The key label of the network's input n (from 1).</summary>
        public int Input_Labels(short nInput)
        {
            throw new System.InvalidOperationException("No MicroPredictor network is loaded.");
        }

        /// <summary>Runs the loaded network on the inputs (from 1); 0 when it ran.</summary>
        public int Process_Natural_Data(ref double[] adInput, ref double[] adOutput)
        {
            return 1;
        }

        public void Unload_Network()
        {
            mnInputs = 0;
        }
    }
}
