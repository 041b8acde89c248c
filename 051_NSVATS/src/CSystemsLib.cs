/*
 * Describes this systems library to the host framework: a fixed LibraryID, a display name, and
 * InitError, which forwards the log path and file name to modOTError.
 */
using CallaRo;

namespace NSVATS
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

        public override int LibraryID
        {
            get
            {
                return 288;
            }
        }

        public override string Name
        {
            get
            {
                return "VATS Method";
            }
        }
    }
}
