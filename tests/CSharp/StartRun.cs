using System;
using System.Globalization;
using System.IO;
using System.Linq;
using CallaRo;

// Runs the plug-ins' classes through the start, in the app folder that the build lays out (out/
// beside the solution), on bars that the tests make: daily from 2024-01-01, volume 1000.
internal static class StartRun
{
    private static bool mbFound;

    // The app folder: out/ beside TradingPlatform.sln
    internal static string AppFolder()
    {
        string sDir = AppDomain.CurrentDomain.BaseDirectory;
        while (!File.Exists(Path.Combine(sDir, "TradingPlatform.sln")))
            sDir = Path.GetDirectoryName(sDir.TrimEnd(Path.DirectorySeparatorChar));
        return Path.Combine(sDir, "out");
    }

    // Opens the start's profile and finds the plug-ins in the app folder, once
    internal static void FindPlugins()
    {
        if (!mbFound)
        {
            Start.modStart.OpenProfile(AppFolder());
            Start.modStart.FindPlugins(AppFolder());
            mbFound = true;
        }
    }

    // Closes as bars with Open = Close, High = Close + 1, Low = Close - 1
    internal static float[,] Bars(float[] afClose)
    {
        var afBars = new float[afClose.Length, 4];
        for (int n = 0; n < afClose.Length; n++)
        {
            afBars[n, 0] = afClose[n]; afBars[n, 1] = afClose[n] + 1; afBars[n, 2] = afClose[n] - 1; afBars[n, 3] = afClose[n];
        }
        return afBars;
    }

    // Bars as Open, High, Low, Close rows, written to the bar file
    internal static void WriteBars(string sFile, float[,] afBars)
    {
        File.WriteAllLines(sFile, Enumerable.Range(0, afBars.GetLength(0)).Select(n => string.Format(CultureInfo.InvariantCulture,
            "{0:yyyy-MM-dd},{1},{2},{3},{4},1000", new DateTime(2024, 1, 1).AddDays(n), afBars[n, 0], afBars[n, 1], afBars[n, 2], afBars[n, 3])));
    }

    // Writes the closes as daily bars and runs the class on them from the start
    internal static string[] RunOn(string sProgID, float[] afClose, params string[] asParams)
    {
        return RunIn(Path.GetTempPath(), sProgID, afClose, asParams);
    }

    // The same with the bar file in the given folder, where other symbols' bar files may lie
    internal static string[] RunIn(string sFolder, string sProgID, float[] afClose, params string[] asParams)
    {
        return RunFile(sProgID, BarFile(sFolder, Bars(afClose)), asParams);
    }

    // Runs the class on the bars from the start
    internal static string[] Run(string sProgID, float[,] afBars, params string[] asParams)
    {
        return RunFile(sProgID, BarFile(Path.GetTempPath(), afBars), asParams);
    }

    // The closes as daily bars, as the start loads them
    internal static CDP LoadBars(float[] afClose)
    {
        FindPlugins();
        string sFile = BarFile(Path.GetTempPath(), Bars(afClose));
        CDP oDP = new Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile);
        File.Delete(sFile);
        return oDP;
    }

    // The exit of a position taken at bar nEntry, up to the last bar, asked of the stop the way
    // the platform does
    internal static INorriVo.TypeExitInfo ExitOf(string sProgID, float[] afClose, bool bLong, int nEntry, params float[] afParams)
    {
        CDP oDP = LoadBars(afClose);
        var oStop = (CStopBase)Start.modStart.CreateObject(sProgID);
        for (int n = 0; n < afParams.Length; n++)
            oStop.set_ParameterValue(n, afParams[n]);
        var tExit = new INorriVo.TypeExitInfo { nExitBar = oDP.NumRec - 1 };
        oStop.CalculateExit(bLong, oDP, new GartaRa.CIndicatorLib(), nEntry, oDP.get_Close(nEntry), false, null, null, ref tExit);
        return tExit;
    }

    private static string BarFile(string sFolder, float[,] afBars)
    {
        string sFile = Path.Combine(sFolder, "T" + Guid.NewGuid().ToString("N") + ".csv");
        WriteBars(sFile, afBars);
        return sFile;
    }

    // Runs the class on the bar file from the start and deletes the file: the lines it prints
    private static string[] RunFile(string sProgID, string sFile, string[] asParams)
    {
        FindPlugins();
        var oOut = new StringWriter();
        Start.modStart.Run(sProgID, sFile, asParams, oOut);
        File.Delete(sFile);
        return oOut.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
    }
}
