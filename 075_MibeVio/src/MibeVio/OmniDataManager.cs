/*
 * Sets up and drives OmniData downloads through one shared instance. Initialize must run first. It
 * creates the OmniData folder and its US subfolder, copies a starting Stocks.otd from the
 * application's Database folder when none exists, and initializes the data library and batch
 * downloader on that folder. It also creates the global download and scan objects in
 * modUtilityMain. Update downloads each symbol listed in MarketBreadth.txt and then runs a batch
 * fundamentals download for stocks. Terminate shuts down the data library.
 */
using System;
using System.IO;
using PrilaVik;
using CallaRo;
using PelviLix;

namespace MibeVio
{
	internal class OmniDataManager
	{
		/// <summary>
		/// The single shared instance. The protected constructor blocks construction from outside
		/// the class and its subclasses.
		/// </summary>
		public static OmniDataManager Instance = new OmniDataManager();

		CNSDataLib m_prilaVikLib;
		CBatchDownload m_omniDataBatchDownload;

		protected OmniDataManager()
		{

		}

		public void Initialize(string appPath, string userRootPath, string userAppPath)
		{
			string omniDataPath;

			omniDataPath = userRootPath + @"\OmniData";
			if (!System.IO.Directory.Exists(omniDataPath)) System.IO.Directory.CreateDirectory(omniDataPath);
			//
			if (!System.IO.Directory.Exists(omniDataPath + @"\" + "US")) System.IO.Directory.CreateDirectory(omniDataPath + @"\" + "US");
			// Copies only when the target is missing, so an existing user file is never
			// overwritten.
			if (!System.IO.File.Exists(omniDataPath + @"\" + "US" + @"\" + "Stocks.otd")) System.IO.File.Copy(appPath + @"\Database\~Stocks.otd", omniDataPath + @"\" + "US" + @"\" + "Stocks.otd");
			// initialize PrilaVikLib
			m_prilaVikLib = new CNSDataLib();
			m_prilaVikLib.Initialize(userAppPath, omniDataPath, (IOTDPMgr)null, (CIndicatorLibBase)null, (IOTSignalWatch)null);
			//
			m_omniDataBatchDownload = new CBatchDownload();
			m_omniDataBatchDownload.Initialize(omniDataPath, "OMNIDATA_USER", "OMNIDATA_PASSWORD", false);
			// Partial batch download for US stocks is switched on once and left alone if it is
			// already set.
			if (!m_omniDataBatchDownload.IsSetForPartialBatchDownload("US", enuSymbolType.STOCK))
			{
				m_omniDataBatchDownload.SetForPartialBatchDownload("US", enuSymbolType.STOCK, true);
			}
			//
			modUtilityMain.goOmniDataDownload = new CEODNSData();
			modUtilityMain.goOmniDataDownload.Initialize("OMNIDATA_USER", "OMNIDATA_PASSWORD", 15, 1, 1);
			//
			modUtilityMain.goOmniScans = new COmniScans();
			modUtilityMain.goOmniScans.Initialize(string.Empty, enuSymbolType.STOCK, false);
		}

		public void Terminate()
		{
			if (m_prilaVikLib != null)
			{
				m_prilaVikLib.Terminate();
			}
		}

		public void Update(IntPtr parentWindow)
		{
			modOTError.Log("Updating OmniData Market Breadth symbols...");
			//
			using (StreamReader sr = new StreamReader(PelviLix.modAppUtils.AppPath + @"\SymbolLists\MarketBreadth.txt"))
			{
				while (!sr.EndOfStream)
				{
					// Lines are trimmed and blank ones skipped. Symbols starting with "$" are
					// fetched as Index, all others as STOCK.
					string symbol = sr.ReadLine().Trim();
					if (symbol == string.Empty) continue;
					//
					modMain.goProcess.ProcessMajor = "Downloading data for " + symbol + "...";
					m_omniDataBatchDownload.DownloadSymbol(symbol, "US", string.Empty, symbol.StartsWith("$") ? enuSymbolType.Index : enuSymbolType.STOCK);
				}
			}
			//
			modOTError.Log("Updating OmniData Fundamentals...");
			//
			enuSymbolType[] arrSymbolTypes2 = new enuSymbolType[]{
					enuSymbolType.STOCK
				};
			// One-element arrays match the single symbol type passed with a count of 1. They go by
			// ref so the call can fill them.
			bool[] arroEssentialJobs2 = new bool[1];
			bool[] arroSymbolUpdated2 = new bool[1];
			//
			modUtilityMain.goGlobals.DownloadCurrentFundamentals = true;
			modUtilityMain.goGlobals.DownloadHistoricalFundamentals = true;
			modUtilityMain.goGlobals.DownloadPremiumSubscriptions = false;
			modUtilityMain.goGlobals.DownloadOptionsModelingData = false;
			m_omniDataBatchDownload.DownloadBatch(parentWindow.ToInt32(), false, ref arrSymbolTypes2, 1, false, string.Empty, true, false, false, ref arroEssentialJobs2, ref arroSymbolUpdated2);
			//
			modMain.goProcess.ProcessMajor = "Update data completed.";
			modOTError.Log("Update OmniData completed.");
		}
	}
}
