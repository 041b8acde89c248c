/*
 * Identifies this library to its CLibraryBase host by ID 251 and name "SnapAnalyzer", and hands
 * error-log setup to CallaRo's shared error module.
 */
namespace NSSnapAnalyzer
{
    using CallaRo;
    using PelviLix;

    public class CSystemsLib : CLibraryBase
    {
        public const int gnLibraryID = 251;

        public override void InitError(string sPath, string sLogFile)
        {
            // Path and log file name are passed through unchanged.
            CallaRo.modOTError.InitError(sPath, sLogFile);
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
                return "SnapAnalyzer";
            }
        }
    }
}
