/*
 * Registers the stop library with the host, forwarding error-log setup to modOTError and reporting
 * a fixed library ID and display name.
 */
using CallaRo;

namespace RMStop
{
    public class CSystemsLib : CLibraryBase
    {
        public CSystemsLib() : base()
        {
        }

        public override void InitError(string sPath, string sLogFile)
        {
            modOTError.InitError(sPath, sLogFile);
        }

        /// <summary>
        /// Returns 0 for every instance.
        /// </summary>
        public override int LibraryID
        {
            get
            {
                // Library ID must be unique. 
                return 0;
            }
        }

        public override string Name
        {
            get
            {
                // Name of the library
                return "Realitive Minimum/Maximum Stop";
            }
        }
    }
}
