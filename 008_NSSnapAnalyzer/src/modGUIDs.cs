/*
 * Holds the assembly's GUID as one internal string constant.
 */
namespace NSSnapAnalyzer
{
    using Microsoft.VisualBasic.CompilerServices;

    [StandardModule]
    internal sealed class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "AC44B135-317E-4A5A-924C-39204E3C1D2A";
    }
}
