/*
 * Holds the assembly GUID as a string constant.
 */
using EldeLin;
using System.Runtime.CompilerServices;

namespace OSPositionTrader
{
	internal sealed class modGUIDs
	{
        internal const string ASSEMBLY_GUID = "73B2F66D-012F-45C8-BF7D-4DB34ABB9160";
	}

}
