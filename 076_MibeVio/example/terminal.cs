// An example written for this project: the external charting program's part in using the engine's
// client library (CPelriTec, which that program loads over COM): Initialize (which starts BrivaNo.exe),
// Connect once the engine is ready, the profiles and strategies, the signals of a symbol's bars
// (Date,Open,High,Low,Close,Volume, as the start's bars.csv) for a profile and strategy, UsingSymbol, Terminate.
//     mono terminal.exe <bars.csv> [profile] [strategy]
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using CallaRo;
using MibeVio;

static class Example
{
    static int Main(string[] args)
    {
        CPelriTec pelriTec = new CPelriTec();
        bool processNotAllowed = false;
        bool initialized = pelriTec.Initialize(enuProductId.enuMetaTrader, ref processNotAllowed);
        Console.WriteLine("Initialize: {0} (process not allowed: {1})", initialized, processNotAllowed);
        if (!initialized) return 1;

        enuNorverixStatus status = enuNorverixStatus.enuNotSet;
        for (int i = 0; i < 180 && status != enuNorverixStatus.enuReady && status != enuNorverixStatus.enuInitializationError; i++, Thread.Sleep(1000))
            status = (enuNorverixStatus)pelriTec.GetEngineStatus(0);
        Console.WriteLine("Engine status: {0}", status);

        int clientId = pelriTec.Connect(enuProductId.enuMetaTrader, "1.0", 0);
        Console.WriteLine("Connect: client {0}", clientId);

        string[] profiles, strategies;
        Console.WriteLine("Profiles ({0}): {1}", pelriTec.GetProfiles(clientId, out profiles), string.Join(", ", profiles ?? new string[0]));
        Console.WriteLine("Strategies ({0}): {1}", pelriTec.GetStrategies(clientId, out strategies), string.Join(", ", strategies ?? new string[0]));
        string profile = args.Length > 1 ? args[1] : (profiles ?? new[] { string.Empty })[0];
        string strategy = args.Length > 2 ? args[2] : string.Empty;

        string[][] bars = File.ReadAllLines(args[0]).Select(l => l.Split(',')).Where(f => f.Length >= 6 && char.IsDigit(f[1].Trim()[0])).ToArray();
        DateTime[] dates = bars.Select(f => DateTime.Parse(f[0], CultureInfo.InvariantCulture)).ToArray();
        Func<int, float[]> field = n => bars.Select(f => float.Parse(f[n], CultureInfo.InvariantCulture)).ToArray();
        float[] open = field(1), high = field(2), low = field(3), close = field(4), volume = field(5);
        string symbol = Path.GetFileNameWithoutExtension(args[0]).ToUpper();
        int last = dates.Length - 1;

        float[] values = null;
        int result = pelriTec.GetSignals(clientId, symbol, profile, strategy, enuPeriodicity.Daily, 1, 0, last, true, dates, open, high, low, close, volume, ref values);
        Console.WriteLine("GetSignals {0} {1}/{2}: {3}, {4} values, {5} signals", symbol, profile, strategy, result, values == null ? 0 : values.Length, values == null ? 0 : values.Count(v => v != 0));
        for (int i = 0; values != null && i < values.Length; i++)
            if (values[i] != 0) Console.WriteLine("  {0} {1:yyyy-MM-dd} {2}", i, dates[i], values[i]);

        pelriTec.UsingSymbol(clientId, symbol, profile, strategy, enuPeriodicity.Daily, 1, 0, last, dates, open, high, low, close, volume, false);
        Console.WriteLine("UsingSymbol {0}: sent {1} bars", symbol, dates.Length);

        pelriTec.Terminate(clientId);
        Console.WriteLine("Terminate: status {0}", (enuNorverixStatus)pelriTec.GetEngineStatus(clientId));
        return 0;
    }
}
