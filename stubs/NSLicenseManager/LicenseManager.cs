// Stand-in for the vendor's licence manager (namespace NSLicenseManager), written for this project
// from its callers in 076 (SignalsEngine and StrategyAnalyzer, which load a profile or strategy only
// where no licensed product owns its path or the product's key checks out). The licence service is
// not rebuilt: every path is taken as a licensed product's, and every key check refuses.
namespace NSLicenseManager
{
    public class LicenseManager
    {
        /// <summary>Finds the licensed product that owns the file at path: here every file is a product's.</summary>
        public bool ProductNameByPath(string path, ref int productId, ref string productKey)
        {
            return true;
        }

        /// <summary>Checks a product's licence key: refused.</summary>
        public bool CheckLicenseKey(int productId, string productKey)
        {
            return false;
        }
    }
}
