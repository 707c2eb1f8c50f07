using System;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// determines the texture translation mode
	/// </summary>
	public struct TextureModeParams
	{
		#region Fields	
		public TextureMode	Mode;
		public TextureFlags	Flags;

		#endregion Fields

		#region Construction
		public TextureModeParams (TextureMode mode)
		{
			// Cylinder mode turns on planar top and bottom mapping by default; every other mode
			// starts with no flags.
			Mode = mode;
			
			// automatically use top/bounding planar mode for cylinders
			Flags = (mode == TextureMode.Cylinder ? 
				TextureFlags.CylinderTopBottomPlanar : TextureFlags.None);
		}
		#endregion Construction

		/// <value>
		/// true if cylinder bottom and top should be mapped 
		/// according to the bounding box (default: true)
		/// </value>
		public bool CylinderTopBottomPlanar
		{
			get
			{
				// True only when that single flag bit is set, whatever other flags are present.
				return (Flags & TextureFlags.CylinderTopBottomPlanar) ==
					TextureFlags.CylinderTopBottomPlanar;
			}
			set
			{
				// Sets or clears only this bit and leaves the other flags as they are.
				if (value) Flags |= TextureFlags.CylinderTopBottomPlanar;
				else Flags &= ~TextureFlags.CylinderTopBottomPlanar;
			}
		}


	}


}
