/*
 * Holds internal compile-time constants: the project's names, its namespace string and the log
 * file name.
 */
namespace NSOptionSupportFive
{
	internal static class modMain
	{
		internal const string PROJECT_NAME = "OptionModuleFive";
		internal const string PROJECT_NAME_SHORT = "OptionModuleFive";
		internal const string PROJECT_NAMESPACE = "NSOptionModuleFive";
        internal const string LOGFILE = "OT.log";
	}
}
