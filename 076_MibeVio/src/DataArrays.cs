/*
 * Holds one symbol's price history as a record count plus date, open, high, low, close and volume
 * arrays, all marked for data contract serialization so every field crosses a service boundary.
 * The constructor stores the given array references without copying them, so later changes by the
 * caller show through.
 */
using System;
using System.Runtime.Serialization;

namespace MibeVio
{
	[DataContract]
	public class DataArrays
	{
		[DataMember]
		public string Symbol;
        [DataMember]
		public int NumRecs;
        [DataMember]
        public DateTime[] Date;
        [DataMember]
        public float[] Open;
        [DataMember]
        public float[] High;
        [DataMember]
        public float[] Low;
        [DataMember]
        public float[] Close;
        [DataMember]
        public float[] Volume;

        public DataArrays(string symbol, int numRecs,
            float[] open, float[] high, float[] low, float[] close, float[] volume)
        {
            Symbol = symbol;
            NumRecs = numRecs;
            Open = open;
            High = high;
            Low = low;
            Close = close;
            Volume = volume;
        }
	}
}
