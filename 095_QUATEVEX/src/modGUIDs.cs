/*
 * Holds one constant, the assembly's GUID, as a string.
 */
using Microsoft.VisualBasic.CompilerServices;

namespace QUATEVEX
{
    [StandardModule]
    internal sealed class modGUIDs
    {

        internal const string ASSEMBLY_GUID = "4C119DB8-FE20-4FE0-AC95-14919F788513";

    }
}
