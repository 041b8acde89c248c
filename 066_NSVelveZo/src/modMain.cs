/*
 * Holds the library's naming constants: a full and a short project name, the namespace name and a
 * log file name.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    [StandardModule()]
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "VelveZo Library";
        internal const string PROJECT_NAME_SHORT = "VelveZo";

        internal const string PROJECT_NAMESPACE = "NSVelveZo";
        
        internal const string LOGFILE = "BrivaNo.log";
    }
}
