/*
 * Lists the calls that COM clients make to the engine. These cover initialization and connection,
 * listing profiles and strategies, passing in bar data for a symbol, and reading back signals,
 * statistics, stops and pattern arrays. The ComVisible(true) on this interface exposes it to COM
 * even though the assembly sets ComVisible(false) as its default. Every member declared after
 * Connect takes a clientId as its first argument.
 */
using System;
using System.Runtime.InteropServices;
using CallaRo;

namespace MibeVio
{
	/// <summary>
	/// COM interface for PelriTec
	/// </summary>
	[Guid("CAB74627-7ED9-40F1-BF8D-47CA607D9D95")]
    [ComVisible(true)]
    public interface IPelriTec
	{
		/// <summary>
		/// processNotAllowed is passed by ref, so the implementation can report it alongside the
		/// bool result.
		/// </summary>
		bool Initialize(enuProductId productId, ref bool processNotAllowed);
		/// <summary>
		/// The window handle crosses the interface as a plain 32-bit int.
		/// </summary>
		int Connect(enuProductId productId, string productVersion, int apiWindowHandle);
		void Terminate(int clientId);
        int GetEngineStatus(int clientId);
		int GetProfiles(int clientId, out string[] profiles);
		int GetStrategies(int clientId, out string[] strategies);
        /// <summary>
        /// values is the only ref parameter here, so it is how results can come back to the caller;
        /// the date and price arrays are passed in by value.
        /// </summary>
        int GetSignals(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression,
            int firstIndex, int lastIndex, bool forceRefresh, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume,
            ref float[] values);
        /// <summary>
        /// These four calls take no bar arrays and return their array directly; numRec is their
        /// only size input, and GetStatistic and GetStop add a statistic selector.
        /// </summary>
        int[] GetSignalsSource(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec);
        int[] GetSignalsFilter(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec);
        float[] GetStatistic(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec, int statId);
        float[] GetStop(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec, int stopStatId);
		/// <summary>
		/// Takes the same bar arrays as GetSignals but returns nothing; useForTraining is the extra
		/// flag.
		/// </summary>
		void UsingSymbol(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression,
            int firstIndex, int lastIndex, DateTime [] dates, float[] open, float[] high, float[] low, float[] close, float[] volume, bool useForTraining);
        void TrainData(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression,
            int firstIndex, int lastIndex, DateTime[] dates, float[] open, float[] high, float[] low, float[] close, float[] volume);
        /// <summary>
        /// Takes one filterData array aligned with dates in place of the price arrays, plus a
        /// gaBlockId and a direction.
        /// </summary>
        void UserFilter(int clientId, string filterName, string symbol, string profile, string strategy, int gaBlockId, int direction,
            enuPeriodicity periodicity, short compression, int firstIndex, int lastIndex, 
            DateTime[] dates, float[] filterData, bool useForTraining);

        int[] GetPatternsBarsBack(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec);
        int[] GetPatternsBarsShading(int clientId, string symbol, string profile, string strategy, enuPeriodicity periodicity, short compression, int numRec);
   }
}
