/*
 * Holds internal string constants for the project name, namespace, log file name and assembly
 * GUID, so they can be read only by code inside this assembly.
 */
using System;

namespace NSVATS
{
    sealed class modMain
    {
        internal const String PROJECT_NAME = "VATSMethod";
        internal const String PROJECT_NAME_SHORT = "VATSMethod";
        internal const String PROJECT_NAMESPACE = "NSVATSMethod";
        internal const String LOGFILE = "OT.log";
    }

    // ************************************************
    // *** SECTION 1 - GLOBALLY DECLARED CONSTANTS  ***
    // ************************************************
    sealed class modGUIDs
    {
        internal const String ASSEMBLY_GUID = "61C5FA48-A755-4A85-9488-6BC454A12634";
    }
}
