using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Tools;

namespace Torvolio.PlugIns.SolarPlants.Flat.Cursors
{
	/// <summary>
	///   Cursor for the tool choosing a hole of an area.
	/// </summary>
	public class CursorChooseAreaHole : Cursor
	{
		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorChooseAreaHole" /> class.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		public CursorChooseAreaHole( Tool tool )
			: base( tool )
		{
			lineColor = Color.Green;
			lineWidth = 2;
		}

		/// <summary>
		///   Drawing method. Shows the polygon the tool holds for the view map.
		/// </summary>
		/// <param name = "graphics">The drawing graphics object</param>
		/// <param name = "viewMap">Maping tool.</param>
		/// <param name = "point">The adjusted point to use.</param>
		public override void Draw( Graphics graphics, IViewMapGeo viewMap, Vector3 point )
		{
			IChooseAreaHoleTool tool = this.tool as IChooseAreaHoleTool;
			// The tool holds one polygon per view. When this view has no entry, the previous lines
			// are not cleared.
			if ( tool != null && tool.ViewMapPolys.ContainsKey( viewMap ) )
			{
				this.Lines3DClear();
				Poly3 poly = tool.ViewMapPolys[viewMap];
				if ( poly != null )
				{
					this.lines3D.AddRange( poly.GetEdges() );
				}
			}
			// The edges are world coordinates, so the base class draws them with a zero point.
			base.Draw( graphics, viewMap, Vector3.zeroVector );
		}
	}
}
