using System;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// How an <see cref="ISnapableTool"/> snaps its snap source.
	/// </summary>
	public enum ToolSnapOptions
	{
		/// <summary>the tool's snap source is not snapped</summary>
		None = 0,
		/// <summary>the snap source is snapped on the others as they offer</summary>
		Normal = 1,
		/// <summary>the snap source is snapped along the tool's restricted direction only</summary>
		RestrictedDirections = 2,
		/// <summary>the snap source is snapped as the tool's snap settings say by default</summary>
		Default = 3,
		// named by the window tool, its own
		none = 4
	}
}
