/*
 * Holds the trace text file name as a public constant.
 */
namespace NSMVX15
{
    static class modGeneral
    {
        public const string VBTRACETXTFILE = "MVX15.txt";
    }
}
