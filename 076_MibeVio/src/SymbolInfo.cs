/*
 * Stores one symbol with its start and end dates, its record count and whether it is a benchmark
 * symbol. All values are set once in the constructor and can only be read after that.
 */
using PelviLix;
using System;
using System.ServiceModel;
using System.ServiceModel.Web;

namespace MibeVio
{
    public class SymbolInfo
    {
        public Symbol Symbol { get; }

        public DateTime StartDate { get; }

        public DateTime EndDate { get; }

        public int NumRec { get; }

        public bool BenchMarkSymbol { get; }

        /// <summary>
        /// Values are stored exactly as passed, with no checks on the date order or on the record
        /// count.
        /// </summary>
        public SymbolInfo(Symbol symbol, DateTime startDate, DateTime endDate, int numRec, bool benchMarkSymbol)
        {
            this.Symbol = symbol;
            this.StartDate = startDate;
            this.EndDate = endDate;
            this.NumRec = numRec;
            this.BenchMarkSymbol = benchMarkSymbol;
        }
    }
}
