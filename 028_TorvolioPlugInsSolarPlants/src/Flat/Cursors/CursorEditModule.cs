using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu;

namespace Torvolio.PlugIns.SolarPlants.Flat.Cursors
{
	/// <summary>
	///   Cursor for a module editing tool
	/// </summary>
	public class CursorEditModule : Cursor
	{
		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorEditModule" /> class.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		public CursorEditModule( Tool tool )
			: base( tool )
		{
			lineColor = Color.IndianRed;
			lineWidth = 2;
		}

		/// <summary>
		///   Drawing method.
		/// </summary>
		/// <param name = "graphics">The drawing graphics object</param>
		/// <param name = "viewMap">Maping tool.</param>
		/// <param name = "point">The adjusted point to use.</param>
		public override void Draw( Graphics graphics, IViewMapGeo viewMap, Vector3 point )
		{
			// Only the base drawing is done, without the cursor point. The lines come from
			// whatever the tool has placed in the cursor.
			base.Draw( graphics, viewMap, Vector3.zeroVector );
		}
	}
}
