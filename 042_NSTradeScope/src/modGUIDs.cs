/*
 * Holds a constant GUID string for this assembly.
 */
using CallaRo;

#pragma warning disable 219

namespace NSTradeScope
{
	internal static class modGUIDs
	{
		internal const string ASSEMBLY_GUID = "E3612F94-5082-4E19-A145-074DA060F112";
	}
}
