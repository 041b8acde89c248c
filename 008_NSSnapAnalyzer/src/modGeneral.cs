/*
 * Holds one constant: the trace text file name, SnapAnalyzer.txt.
 */
namespace NSSnapAnalyzer
{
    using Microsoft.VisualBasic.CompilerServices;

    [StandardModule]
    internal sealed class modGeneral
    {
        public const string VBTRACETXTFILE = "SnapAnalyzer.txt";
    }
}
