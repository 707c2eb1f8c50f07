using System;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that highlights a part of itself (a segment) in the 3D view.
	/// </summary>
	public interface IHighlightSubNodeProvider
	{
		/// <summary>
		/// The scene node of the highlighted part (null: none).
		/// </summary>
		ISceneNode HighLightNode { get; }

		/// <summary>
		/// Whether a part of the object is highlighted.
		/// </summary>
		bool IsHighlighted { get; }
	}
}
