/*
 * Holds a single GUID string constant, ASSEMBLY_GUID, at module scope.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    [StandardModule()]
    internal sealed class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "69086F62-2009-4040-A59A-F99DE5AC3C14";
    }
}
