/*
 * Sets the assembly's default COM visibility to off, stamps its GUID and version, and holds the
 * project name and GUID constants.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;

[assembly: ComVisible(false)]
[assembly: Guid(modGUIDs.ASSEMBLY_GUID)]

[assembly: AssemblyVersion("1.1.33.0")]
[assembly: AssemblyFileVersion("1.1.33.0")]

internal static class modGUIDs
{
#region "Project Attributes"
    public const string PROJECT_NAME = "PelriTec";
    public const string ASSEMBLY_GUID = "5170391F-E643-4D90-8050-CE9A56C4594C";
#endregion
}
