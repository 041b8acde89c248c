namespace ZenbeRia
{
    using System;
    using System.IO;

    /// <summary>
    /// The updater's log (it was in no folder; written for this project from its callers): each
    /// line, time-stamped, is added to Updater.log in the engine's data folder, where the updater
    /// keeps its downloads. A line given without arguments is written as it stands.
    /// </summary>
    public static class Log
    {
        static readonly string s_fileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\Norverix\AI Engine\Updater.log";

        public static void Write(string format, params object[] args)
        {
            string line = args.Length == 0 ? format : string.Format(format, args);
            Directory.CreateDirectory(Path.GetDirectoryName(s_fileName));
            File.AppendAllText(s_fileName, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + line + Environment.NewLine);
        }
    }
}
