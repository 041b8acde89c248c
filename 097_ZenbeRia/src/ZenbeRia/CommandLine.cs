namespace ZenbeRia
{
    using System;

    /// <summary>
    /// The updater's command line (it was in no folder; written for this project from its callers).
    /// A switch is "/Name" or "/Name:value", the form in which the updater hands BrivaNo its
    /// "/NewVersion:" switch; names match without regard to case.
    /// </summary>
    public static class CommandLine
    {
        /// <summary>The program's arguments, as Main hands them on.</summary>
        public static string[] Args = new string[0];

        /// <summary>
        /// True where the switch is given, with the text after its colon in value ("" where it
        /// has none, or is not given).
        /// </summary>
        public static bool CommandLineString(string name, out string value)
        {
            foreach (string arg in Args)
            {
                if (arg.StartsWith(name, StringComparison.OrdinalIgnoreCase))
                {
                    if (arg.Length == name.Length)
                    {
                        value = string.Empty;
                        return true;
                    }
                    if (arg[name.Length] == ':')
                    {
                        value = arg.Substring(name.Length + 1);
                        return true;
                    }
                }
            }
            value = string.Empty;
            return false;
        }
    }
}
