// Stand-in for the TC2000 program's COM objects, written for this project: the stocks object
// (ProgID TC2000Dev.cTC2000) and the funds object (TC2000DevFunds.cTC2000) with the members that
// 086's CLSTC2000 calls late-bound. The program itself (its database, its lists) is not to be had:
// each object serves the bar files of a folder beside this assembly, TC2000 (stocks) or
// TC2000Funds (funds), as the program's database: a symbol is <Symbol>.csv (Date,Open,High,Low,
// Close,Volume a line, yyyy-MM-dd, oldest first, an optional header), its number its place among
// them (1 on, by name); a chart list is <List>.lst, one symbol a line. Like the program's objects it
// hands out 1-based arrays, the newest bar first, dates as yyyymmdd numbers and volumes in
// hundreds. Register writes the ProgIDs' CLSIDs into the registry, as the program's installer did.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace TC2000Dev
{
    [Guid("6E4A1B5C-2F0D-4C47-9B2E-7A0C1D3E5F10"), ProgId("TC2000Dev.cTC2000"), ComVisible(true)]
    public class cTC2000
    {
        protected virtual string Folder { get { return "TC2000"; } }
        protected virtual int CategoryCode { get { return 1; } } // stock

        string DataPath { get { return Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), Folder); } }

        List<string> Symbols()
        {
            return Directory.Exists(DataPath) ? Directory.GetFiles(DataPath, "*.csv").Select(Path.GetFileNameWithoutExtension).OrderBy(s => s, StringComparer.OrdinalIgnoreCase).ToList() : new List<string>();
        }

        List<string> Lists()
        {
            return Directory.Exists(DataPath) ? Directory.GetFiles(DataPath, "*.lst").Select(Path.GetFileNameWithoutExtension).OrderBy(s => s, StringComparer.OrdinalIgnoreCase).ToList() : new List<string>();
        }

        // The bars of a symbol, oldest first: date, open, high, low, close, volume
        List<Tuple<DateTime, float[]>> Bars(string sSymbol)
        {
            var bars = new List<Tuple<DateTime, float[]>>();
            foreach (var sLine in File.ReadAllLines(Path.Combine(DataPath, sSymbol + ".csv")))
            {
                var f = sLine.Split(',');
                DateTime d;
                if (f.Length < 6 || !DateTime.TryParse(f[0], CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) continue;
                bars.Add(Tuple.Create(d, f.Skip(1).Take(5).Select(s => float.Parse(s, CultureInfo.InvariantCulture)).ToArray()));
            }
            return bars;
        }

        static Array OneBased<T>(IList<T> items)
        {
            var a = Array.CreateInstance(typeof(T), new[] { items.Count }, new[] { 1 });
            for (int i = 0; i < items.Count; i++) a.SetValue(items[i], i + 1);
            return a;
        }

        static int DateNumber(DateTime d) { return d.Year * 10000 + d.Month * 100 + d.Day; }

        public bool TCEnabled { get { return Directory.Exists(DataPath); } }

        public int WordenNumFromSymbol(string sSymbol)
        {
            return Symbols().FindIndex(s => string.Equals(s, sSymbol, StringComparison.OrdinalIgnoreCase)) + 1;
        }

        public bool StockIsActive(int nNumber) { return nNumber >= 1 && nNumber <= Symbols().Count; }
        public string CompanyName(int nNumber) { return StockIsActive(nNumber) ? Symbols()[nNumber - 1] : ""; }
        public int Exchange(int nNumber) { return 1; } // NYSE
        public int Category(int nNumber) { return CategoryCode; }

        // The last nNumRec bars (all where nNumRec is 0), newest first
        public void GetPrices(int nNumber, ref Array afOpen, ref Array afHigh, ref Array afLow, ref Array afClose, ref Array alVolume, ref Array alDate, int nNumRec)
        {
            var bars = StockIsActive(nNumber) ? Bars(Symbols()[nNumber - 1]) : new List<Tuple<DateTime, float[]>>();
            bars.Reverse();
            if (nNumRec > 0 && nNumRec < bars.Count) bars = bars.Take(nNumRec).ToList();
            afOpen = OneBased(bars.Select(b => b.Item2[0]).ToList());
            afHigh = OneBased(bars.Select(b => b.Item2[1]).ToList());
            afLow = OneBased(bars.Select(b => b.Item2[2]).ToList());
            afClose = OneBased(bars.Select(b => b.Item2[3]).ToList());
            alVolume = OneBased(bars.Select(b => (int)Math.Round(b.Item2[4] / 100)).ToList());
            alDate = OneBased(bars.Select(b => DateNumber(b.Item1)).ToList());
        }

        // The chart lists and their types (7: a list made by hand)
        public void GetAllChartLists(ref Array aListNames, ref Array aListTypes)
        {
            var lists = Lists();
            aListNames = OneBased(lists);
            aListTypes = OneBased(lists.Select(s => 7).ToList());
        }

        // The symbols of list nListIndex (1 on), their numbers, names and first dates, and the last date
        public void GetSymbolsForChartListEX(ref int nListIndex, ref Array aSymbols, ref Array aNumbers, ref Array aNames, ref Array aStartDates, ref string sEndDate)
        {
            var lists = Lists();
            var symbols = nListIndex >= 1 && nListIndex <= lists.Count
                ? File.ReadAllLines(Path.Combine(DataPath, lists[nListIndex - 1] + ".lst")).Select(s => s.Trim()).Where(s => WordenNumFromSymbol(s) > 0).ToList()
                : new List<string>();
            aSymbols = OneBased(symbols);
            aNumbers = OneBased(symbols.Select(WordenNumFromSymbol).ToList());
            aNames = OneBased(symbols.Select(s => CompanyName(WordenNumFromSymbol(s))).ToList());
            aStartDates = OneBased(symbols.Select(s => DateNumber(Bars(s).First().Item1)).ToList());
            var last = symbols.Select(s => Bars(s).Last().Item1).DefaultIfEmpty(DateTime.Today).Max();
            sEndDate = last.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture);
        }

        // Writes (or removes) the two ProgIDs' CLSIDs in the registry's classes
        public static void Register(bool bRegister)
        {
            foreach (var t in new[] { typeof(cTC2000), typeof(TC2000DevFunds.cTC2000) })
            {
                string sProgID = ((ProgIdAttribute)t.GetCustomAttributes(typeof(ProgIdAttribute), false)[0]).Value;
                if (bRegister)
                    using (var k = Registry.ClassesRoot.CreateSubKey(sProgID + "\\CLSID")) k.SetValue("", t.GUID.ToString("B").ToUpperInvariant());
                else
                    Registry.ClassesRoot.DeleteSubKeyTree(sProgID, false);
            }
        }
    }
}

namespace TC2000DevFunds
{
    [Guid("6E4A1B5C-2F0D-4C47-9B2E-7A0C1D3E5F11"), ProgId("TC2000DevFunds.cTC2000"), ComVisible(true)]
    public class cTC2000 : TC2000Dev.cTC2000
    {
        protected override string Folder { get { return "TC2000Funds"; } }
        protected override int CategoryCode { get { return 3; } } // mutual fund
    }
}
