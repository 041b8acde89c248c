using CallaRo;

namespace NSUltimateIndicatorSuite
{
    /// <summary>
    /// Library entry that names the suite and gives its id.
    /// </summary>
    public class CSystemsLib : CLibraryBase
    {
        // Unique library id
        public const int gnLibraryID = 202;

        public CSystemsLib()
        {
        }

        // Common error routine for all libraries

        public override void InitError(string sPath, string sLogFile)
        {
            // Sends error setup to the shared routine with the given path and log file.
            modOTError.InitError(sPath, sLogFile);
        }

        // All libraries must supply a unique id number and a full readable name.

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
                return "Ultimate Indicator Suite";
            }
        }
    }
}
