/*
 * Holds project-wide constants: the project's name and short name, its namespace text, and the log
 * file name.
 */
using CallaRo;
using Microsoft.VisualBasic.CompilerServices;

namespace QUATEVEX
{
    [StandardModule]
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "T3";
        internal const string PROJECT_NAME_SHORT = "T3";
        internal const string PROJECT_NAMESPACE = "QUATEVEX";

        internal const string LOGFILE = "OT.log";
    }
}
