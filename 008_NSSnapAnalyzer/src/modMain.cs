/*
 * Holds project-wide naming constants: the long and short project names, the namespace name and
 * the log file name.
 */
namespace NSSnapAnalyzer
{
    using Microsoft.VisualBasic.CompilerServices;

    [StandardModule]
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "SnapAnalyzer Library";
        internal const string PROJECT_NAME_SHORT = "SnapAnalyzer";
        internal const string PROJECT_NAMESPACE = "NSSnapAnalyzer";
        internal const string LOGFILE = "OT.log";
    }
}
