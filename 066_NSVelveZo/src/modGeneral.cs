/*
 * Holds one file-name constant, VBTRACETXTFILE, which names a text file.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.Devices;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    [StandardModule()]
    internal sealed class modGeneral
    {
        public const string VBTRACETXTFILE = "VelveZo.txt";
    }
}
