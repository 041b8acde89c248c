/// <summary>
/// Holds two string constants: a project name and an assembly GUID.
/// </summary>
internal static class modGUIDs
{
    public const string PROJECT_NAME = "BrivaNo";
    public const string ASSEMBLY_GUID = "6cdd1ba9-3abc-4d3c-9e58-ec2923e130cc";
}
