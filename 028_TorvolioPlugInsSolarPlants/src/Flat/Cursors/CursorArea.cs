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
using Torvolio.PlugIns.SolarPlants.Flat.Tools;

namespace Torvolio.PlugIns.SolarPlants.Flat.Cursors
{
	/// <summary>
	///   Cursor for an area polygon tool
	/// </summary>
	public class CursorArea : Cursor
	{
		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorArea" /> class.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		public CursorArea( Tool tool )
			: this( tool, false )
		{
		}

		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorArea" /> class for 3D usage.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		/// <param name = "show3D">if you intend to use this cursor exclusivly in 3D set this to <c>true</c>.</param>
		public CursorArea( Tool tool, bool show3D )
			: base( tool )
		{
			if ( show3D )
			{
				CreateDefaultCursor3D();
			}
			else
			{
				this.drawFlags = 0;
			}
		}

		/// <summary>
		///   Drawing method.
		/// </summary>
		/// <param name = "graphics">The drawing graphics object</param>
		/// <param name = "viewMap">Maping tool.</param>
		/// <param name = "point">The adjusted point to use.</param>
		public override void Draw( Graphics graphics, IViewMapGeo viewMap, Vector3 point )
		{
			Point screenPos = viewMap.WCtoDC( point );

			// The polygon preview is drawn only when the tool supports it. The XOR crosshair of
			// ±10 pixels is always drawn.
			IPolyAreaToolExtended tool = Tool as IPolyAreaToolExtended;
			if ( tool != null )
			{
				Lines3D.Clear();

				Poly3 poly = tool.CreatePolygon( point );
				if ( poly != null )
				{
					Lines3DAddPoly( poly );
					base.Draw( graphics, viewMap, Vector3.zeroVector );
				}
			}
			using ( GdiXorDrawing helper = new GdiXorDrawing( graphics, lineWidth, lineColor ) )
			{
				Point c1 = new Point( screenPos.X, screenPos.Y - 10 );
				Point c2 = new Point( screenPos.X, screenPos.Y + 10 );
				helper.DrawLine( c1, c2 );
				c1.X = screenPos.X - 10;
				c1.Y = screenPos.Y;
				c2.X = screenPos.X + 10;
				c2.Y = screenPos.Y;
				helper.DrawLine( c1, c2 );
			}
		}

		/// <summary>
		///   Drawing method in 3D
		/// </summary>
		/// <param name = "viewMap">The current ViewMap</param>
		/// <param name = "point">The current tool point</param>
		public override void Draw3D( IViewMapGeo viewMap, Vector3 point )
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if ( viewMap3D == null )
			{
				return;
			}

			if ( visuObject == null )
			{
				return;
			}

			visuObject.Lines3D.Clear();
			visuFaces.ClearGeometry();

			if ( !FlagSet.AnyFlagsSet( drawFlags, CursorDrawingFlags.CrosswireCursor ) )
			{
				return;
			}
			DrawCrosswire3D( point, null );
			IPolyAreaToolExtended tool = Tool as IPolyAreaToolExtended;
			if ( tool != null )
			{
				Poly3 poly = tool.CreatePolygon( point );
				if ( poly != null )
				{
					Vector3 viewDir = null;
					// A plane can only be taken from at least three points. Otherwise the polygon
					// is drawn facing +Z.
					if ( poly.PointCount >= 3 )
					{
						Plane plane = poly.GetPolygonPlane();
						if ( plane != null )
						{
							viewDir = plane.Normal;
							// The normal is flipped to face the camera.
							if ( viewMap3D.Camera.Direction.DotProduct( viewDir ) > 0 )
							{
								viewDir.Invert();
							}
						}
					}
					DrawPolygon3D( poly, viewDir != null ? viewDir : Vector3.unitZ, null );
				}
			}

			viewMap3D.AddVisuObject( visuObject );
		}
	}
}
