/*
 * Describes this library to its host through CLibraryBase overrides: a constant ID, a display name
 * and error-log setup.
 */
using CallaRo;

namespace NSOptionSupportFive
{
	public class CSystemsLib : CLibraryBase
	{
		public CSystemsLib()
		{
		}


		public override void InitError(string sPath, string sLogFile)
		{
			modOTError.InitError(sPath, sLogFile);
		}


		public override int LibraryID
		{
			get
			{
				return 283;
			}
		}

		public override string Name
		{
			get
			{
				return "Option Module";
			}
		}
	}
}
