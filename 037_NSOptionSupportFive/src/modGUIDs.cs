/*
 * Holds the assembly's identifying GUID as a compile-time constant string.
 */
namespace NSOptionSupportFive
{
	internal static class modGUIDs
	{
		public const string ASSEMBLY_GUID = "F6959CBE-6EED-4664-922E-E269398BBA89";
	}
}
