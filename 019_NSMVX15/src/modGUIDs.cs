/*
 * Holds the assembly GUID string as a single internal constant.
 */
namespace NSMVX15
{
    static class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "3550AD26-4DAC-46F2-AA4C-ED9CA9E5D6E8";
    }
}
