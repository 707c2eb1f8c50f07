using System;

namespace Brivelin.CyVisu.Public
{
	/// <summary>
	/// TextureModeParams includes all possible parameters of a texture mode.
	/// </summary>
	public struct TextureModeParams
	{
		/// <summary>
		/// The style of the texture.
		/// </summary>
		public TextureMode Mode;
		/// <summary>
		/// Any options included in the params.
		/// </summary>
		public TextureFlags Flags;

		/// <summary>
		/// Initializes a new TextureModeParams with the specified parameters.
		/// </summary>
		/// <param name="mode">The style of the texture.</param>
		public TextureModeParams(TextureMode mode)
		{
			Mode = mode;
			// Only Cylinder gets a default flag; every other mode starts with no flags. Because
			// this is a struct, default(TextureModeParams) skips this constructor and leaves Flags
			// as None even for Cylinder.
			Flags = (mode == TextureMode.Cylinder) ? TextureFlags.CylinderTopBottomPlanar : TextureFlags.None;
		}

		/// <summary>
		/// Use planar texturing on the top and bottom of a cylinder.
		/// </summary>
		public bool CylinderTopBottomPlanar
		{
			get
			{
				// Compared against the flag itself rather than nonzero, so the test stays exact if
				// the flag later spans several bits.
				return (Flags & TextureFlags.CylinderTopBottomPlanar) == TextureFlags.CylinderTopBottomPlanar;
			}
			set
			{
				// Setting or clearing touches only this bit; any other flags in Flags are kept.
				if (value) Flags |= TextureFlags.CylinderTopBottomPlanar;
				else Flags &= ~TextureFlags.CylinderTopBottomPlanar;
			}
		}
	}

	/// <summary>
	/// A set of flags that describe how to texture something.
	/// </summary>
	[Flags]
	public enum TextureFlags
	{
		/// <summary>
		/// No options for the texture.
		/// </summary>
		None = 0,
		/// <summary>
		/// If the texture is a cylinder, use planar mapping on the pole (top and bottom) instead of cylindrical mapping.
		/// </summary>
		CylinderTopBottomPlanar = 1,
	}
}
