/*
 * Identifies the library to the host with the fixed ID 260 and the name MVX-15, and hands
 * error-log setup to modOTError.
 */
using CallaRo;
using Microsoft.VisualBasic;
using static Microsoft.VisualBasic.Conversion;
using static Microsoft.VisualBasic.Constants;
using static Microsoft.VisualBasic.CompilerServices.Operators;
using Microsoft.VisualBasic.CompilerServices;

namespace NSMVX15
{
    public class CSystemsLib : CallaRo.CLibraryBase
    {
        /// <summary>
        /// Exposed through LibraryID as the library's identifier.
        /// </summary>
        public const int gnLibraryID = 260;

        public CSystemsLib() : base()
        {

        }

        public override void InitError(string sPath, string sLogFile)
        {
            // The path and log file are passed through unchanged.
            modOTError.InitError(sPath, sLogFile);
        }

        public override int LibraryID
        {
            get
            {
                return gnLibraryID;
            }
        }

        public override string Name
        {
            get
            {
                return "MVX-15";
            }
        }
    }
}
