using System;

using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool whose moved object snaps on the other objects of the view.
	/// </summary>
	public interface ISnapableTool
	{
		/// <summary>
		/// The object the tool moves and snaps (null: none).
		/// </summary>
		ISnapable SnapSource { get; }

		/// <summary>
		/// The one direction the snap source is moved in (null: free).
		/// </summary>
		Vector3 RestrictedDir { get; }

		/// <summary>
		/// How the snap source is snapped.
		/// </summary>
		ToolSnapOptions SnapSnapOptions { get; }
	}
}
