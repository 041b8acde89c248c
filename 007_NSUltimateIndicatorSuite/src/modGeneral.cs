/*
 * Defines one public constant: the trace text file name.
 */
using Microsoft.VisualBasic;

namespace NSUltimateIndicatorSuite
{
    internal sealed class modGeneral
    {
        public const string VBTRACETXTFILE = "UltimateIndicatorSuite.txt";
    }
}
