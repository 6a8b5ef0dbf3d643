#pragma warning disable 0219
#pragma warning disable 0168
using Microsoft.VisualBasic.CompilerServices;

namespace OSRisingStop
{
    /// <summary>
    /// Names the host uses to identify this library.
    /// </summary>
    [StandardModule()]
	internal sealed class modMain
	{
		// <summary>
		// The name of this library project
		// </summary>
		internal const string PROJECT_NAME = "Rising Stop Library";

		// <summary>
		// The name of this library project -short version
		// </summary>
		internal const string PROJECT_NAME_SHORT = "RisingStop";

		// <summary>
		// The namespace of this library project
		// </summary>
		internal const string PROJECT_NAMESPACE = "OSRisingStop";
    }
}
