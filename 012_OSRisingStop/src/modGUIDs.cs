#pragma warning disable 0219
#pragma warning disable 0168
using Microsoft.VisualBasic.CompilerServices;

namespace OSRisingStop
{
    // <summary>
    // This holds unique identity objects
    // </summary>
    [StandardModule()]
	internal sealed class modGUIDs
	{
		// <summary>
		// This assembly's GUID
		// </summary>
		internal const string ASSEMBLY_GUID = "7D3095B4-F301-44EB-855B-06BE0E6891A9";
    }
}
