/*
 * Groups internal string constants naming the project, its short form, its namespace and the log
 * file.
 */
namespace NSUltimateIndicatorSuite
{
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "Ultimate Indicator Suite Library";
        internal const string PROJECT_NAME_SHORT = "UltimateIndicatorSuite";
        internal const string PROJECT_NAMESPACE = "NSUltimateIndicatorSuite";
        internal const string LOGFILE = "OT.log";
    }
}
