/*
 * Holds the project name, short name, namespace and log file name as internal constants.
 */
namespace NSMVX15
{
    static class modMain
    {
        internal const string PROJECT_NAME = "MVX-15 Library";
        internal const string PROJECT_NAME_SHORT = "MVX15";
        internal const string PROJECT_NAMESPACE = "NSMVX15";
        internal const string LOGFILE = "OT.log";
    }
}
