/*
 * Identifies the library to its host by the fixed ID 240 and the name "VelveZo". It also forwards
 * error-log setup to modOTError.
 */
using Microsoft.VisualBasic;
using CallaRo;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    public class CSystemsLib : CLibraryBase
    {
        public const int gnLibraryID = 240;

        public CSystemsLib() : base()
        {
        }

        /// <summary>
        /// Passes the path and log file name on without changing them.
        /// </summary>
        public override void InitError(string sPath, string sLogFile)
        {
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
                return "VelveZo";
            }
        }
    }
}
