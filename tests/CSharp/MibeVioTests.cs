using System;
using System.Collections.Generic;
using System.IO;
using CallaRo;
using MibeVio;
using PelviLix;
using Xunit;

namespace CSharpTests
{
    // 075_MibeVio, the engine process BrivaNo.exe: its training-data store (TrainingDataMgr: SymbolList.CSV
    // and <symbol>.CSV per profile and periodicity under UserAppPath\Training\Data), written as a client's
    // TrainData call writes it and read back through the engine's data provider (MibeVioServer), as its
    // training manager reads it.
    public class MibeVioTests
    {
        [Fact]
        public void TrainingStoreKeepsTheBarsOfTheRangeAndListsTheSymbolOnce()
        {
            string sUserAppPath = modAppUtils.UserAppPath;
            string sFolder = Path.Combine(Path.GetTempPath(), "MibeVioTests" + Guid.NewGuid().ToString("N"));
            modAppUtils.UserAppPath = sFolder + Path.DirectorySeparatorChar;
            try
            {
                DateTime[] adDates = new DateTime[5];
                float[] afOpen = new float[5], afHigh = new float[5], afLow = new float[5], afClose = new float[5], afVolume = new float[5];
                for (int i = 0; i < 5; i++)
                {
                    adDates[i] = new DateTime(2024, 3, 4).AddDays(i);
                    afOpen[i] = 10 + i; afHigh[i] = 11.5f + i; afLow[i] = 9.25f + i; afClose[i] = 10.75f + i; afVolume[i] = 1000 * (i + 1);
                }
                string sPeriod = CPeriod.GetDescription(enuPeriodicity.Daily, 1, enuPeriodicity.Daily, 1, string.Empty, CPeriod.enuCPeriodDescription.ebdLong);
                TrainingDataMgr.Instance.ResetTrainingData("Growth", "Strategy 01", sPeriod);
                // Bars 1 to 3 of five, saved twice: the symbol is listed once
                for (int n = 0; n < 2; n++)
                    TrainingDataMgr.Instance.SaveHistory("Growth", "MSFT", "US", enuSymbolType.Stocks, enuPeriodicity.Daily, 1, 1, 3,
                                                         adDates, afOpen, afHigh, afLow, afClose, afVolume, false);

                IDataProvider oEngine = new MibeVioServerHost.MibeVioServer();
                List<SymbolInfo> colSymbols = oEngine.GetSymbols("Growth", "Growth", enuPeriodicity.Daily, 1);
                Assert.Single(colSymbols);
                Assert.Equal("MSFT", colSymbols[0].Symbol.SymbolId);
                Assert.Equal(new DateTime(2024, 3, 5), colSymbols[0].StartDate.Date);
                Assert.Equal(new DateTime(2024, 3, 7), colSymbols[0].EndDate.Date);
                Assert.Equal(3, colSymbols[0].NumRec);

                DateTime[] adRead; float[] afO, afH, afL, afC, afV;
                Assert.Equal(3, oEngine.GetHistory("Growth", "MSFT", "US", enuSymbolType.Stocks, enuPeriodicity.Daily, 1, 0, out adRead, out afO, out afH, out afL, out afC, out afV));
                Assert.Equal(new[] { 11f, 12f, 13f }, afO);
                Assert.Equal(new[] { 12.5f, 13.5f, 14.5f }, afH);
                Assert.Equal(new[] { 10.25f, 11.25f, 12.25f }, afL);
                Assert.Equal(new[] { 11.75f, 12.75f, 13.75f }, afC);
                Assert.Equal(new[] { 2000f, 3000f, 4000f }, afV);
                Assert.Equal(new DateTime(2024, 3, 6), adRead[1].Date);

                // A symbol never saved has no bars
                Assert.Equal(0, oEngine.GetHistory("Growth", "IBM", "US", enuSymbolType.Stocks, enuPeriodicity.Daily, 1, 0, out adRead, out afO, out afH, out afL, out afC, out afV));
                Assert.Null(adRead);
            }
            finally
            {
                modAppUtils.UserAppPath = sUserAppPath;
                if (Directory.Exists(sFolder)) Directory.Delete(sFolder, true);
            }
        }

        // Bars of two days take the two-day trade period, as the engine's data profiles are made for them
        [Fact]
        public void TradePeriodOfDailyBarsKeepsTheirCompression()
        {
            Start.CBarFileDPMgr.TradePeriodMgr();
            INSTradePeriodPC oTP = SignalsEngine.Instance.TradePeriod(enuPeriodicity.Daily, 2);
            Assert.Equal(enuPeriodicity.Daily, oTP.Periodicity);
            Assert.Equal(2, oTP.Compression);
        }
    }
}
