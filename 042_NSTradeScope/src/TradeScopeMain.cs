using CallaRo;

namespace NSTradeScope
{
	internal static class modGeneral
	{
		internal static INSMouse goMouse;
		/// <summary>
		/// File names are relative, so they resolve against the working directory.
		/// </summary>
		public const string VBTRACETXTFILE = "TradeScope.txt";
		public const string LOGFILE = "ot.log";
	}

	internal static class modMain
	{
		/// <summary>
		/// Shown to users. The namespace constant must match the namespace used in the source.
		/// </summary>
		internal const string PROJECT_NAME = "TradeScope Library"; // Visible name for this project
		internal const string PROJECT_NAME_SHORT = "TradeScope"; // Visible short name for this project
		internal const string PROJECT_NAMESPACE = "NSTradeScope"; // internal source code name for this project
	}
}
