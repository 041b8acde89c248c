/*
 * Describes a library through CLibraryBase overrides: ID 228, the name T3, and error setup
 * forwarded to modOTError.InitError.
 */
using CallaRo;


namespace QUATEVEX
{
    public class CSystemsLib : CLibraryBase
    {

        public override void InitError(string sPath, string sLogFile)
        {
            modOTError.InitError(sPath, sLogFile);
        }

        public override int LibraryID
        {
            get
            {
                return 228;
            }
        }

        public override string Name
        {
            get
            {
                return  "T3";
            }
        }

    }
}
