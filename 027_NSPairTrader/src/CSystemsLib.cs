/*
 * Registers the library under ID 233 with the name "Pair Trader", and forwards the error setup
 * path and log file to the shared error module.
 */
using System;
using CallaRo;
using System.Runtime.CompilerServices;

namespace NSPairTrader
{
	[Serializable()]
	public class CSystemsLib : CallaRo.CLibraryBase
	{
		public const int gnLibraryID = 233;
		public CSystemsLib()
		{
		}
		public override void InitError(string sPath, string sLogFile)
		{
            CallaRo.modOTError.InitError(sPath, sLogFile);
		}

		public override int LibraryID => gnLibraryID;

		public override string Name => "Pair Trader";
	}
}
