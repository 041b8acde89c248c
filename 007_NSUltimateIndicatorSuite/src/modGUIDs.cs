/*
 * Holds the assembly GUID as one internal string constant.
 */
using Microsoft.VisualBasic;

namespace NSUltimateIndicatorSuite
{
    internal sealed class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "A50A4C63-D780-4F69-89F5-AF255688953C";
    }
}
