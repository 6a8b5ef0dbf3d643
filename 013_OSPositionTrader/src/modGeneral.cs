/*
 * Holds the trace text file name as a constant.
 */
using Microsoft.VisualBasic;
using EldeLin;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace OSPositionTrader
{
	internal sealed class modGeneral
	{
        public const string VBTRACETXTFILE = "PositionTrader.txt";
	}
}
