/*
 * Cursor for the grid origin tool that draws, in 2D and 3D, the origin's X and Y arrows with end
 * markers and two guide lines whose length is the diagonal of the grid contour's bounding box. In
 * rotate mode it also draws the previous X axis and an arc sweeping to the current X direction.
 * All geometry is built as Line3 lists from the tool's position, direction vectors and reference
 * plane. Draw puts these lists into Lines3D for the base 2D drawing, while Draw3D draws them as
 * coloured 3D lines. Without a GridOriginTool, a plain crosswire is drawn instead.
 */
using System;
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
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using GridTools;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
	#region class CursorOreintedOrigin

	/// <summary>
	///   Cursor for the tool that moves and rotates the grid origin
	/// </summary>
	internal class CursorOreintedOrigin : Cursor
	{
		private const double crossStartPosOffset = 2.0;
		/// <summary>
		/// Serves as both the marker's distance beyond the arrow end and its size in CreateOrigin.
		/// </summary>
		private const double Line3LineAddWidHeiPer = 0.4;

		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorOreintedOrigin" /> class.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		public CursorOreintedOrigin( Tool tool )
			: this( tool, false )
		{
		}

		/// <summary>
		///   Initializes a new instance of the <see cref = "T:CursorOreintedOrigin" /> class for 3D usage.
		/// </summary>
		/// <param name = "tool">The tool to use this cursor.</param>
		/// <param name = "show3D">if you intend to use this cursor exclusivly in 3D set this to <c>true</c>.</param>
		public CursorOreintedOrigin( Tool tool, bool show3D )
			: base( tool )
		{
			lineColor = Color.Green;
			lineWidth = 2;

			if ( show3D )
			{
				CreateDefaultCursor3D();
			}
			else
			{
				// With drawFlags cleared, Draw3D returns before drawing anything on 2D-only
				// instances.
				this.drawFlags = 0;
			}
		}

		#region draw

		/// <summary>
		///   Creates the marker lines at the end of an axis.
		/// </summary>
		private Line3List CreateOrientationLines( char dir, Vector3 pos, Vector3 axis1, Vector3 axis2, double lineLength, double toHalfLength )
		{
			Line3List lines = new Line3List();
			// Both cases place a cross at pos + axis1 * lineLength, but in the 'Y' case the second
			// stroke stops at the centre. Any other character returns an empty list.
			switch ( dir )
			{
			case 'X':
			case 'x':
			{
				//Pos X
				Vector3 pPosX = pos + axis1 * lineLength;
				Vector3 halfX = axis1 * toHalfLength * 0.5 + axis2 * toHalfLength * 0.5;
				lines.Add( new Line3( pPosX - halfX, pPosX + halfX ) );
				Vector3 halfY = axis1 * -toHalfLength * 0.5 + axis2 * toHalfLength * 0.5;
				lines.Add( new Line3( pPosX - halfY, pPosX + halfY ) );
				break;
			}
			case 'Y':
			case 'y':
			{
				//Pos Y
				Vector3 pPosY = pos + axis1 * lineLength;
				Vector3 halfX = axis1 * toHalfLength * 0.5 + axis2 * toHalfLength * 0.5;
				lines.Add( new Line3( pPosY - halfX, pPosY + halfX ) );
				Vector3 halfY = axis1 * -toHalfLength * 0.5 + axis2 * toHalfLength * 0.5;
				lines.Add( new Line3( pPosY - halfY, pPosY ) );
				break;
			}
			}
			return lines;
		}

		private Line3List CreateOrigin( GridOriginTool editTool, Vector3 offset )
		{
			Line3List l = new Line3List( 10 );

			// Each arrow is 2 units long from the offset origin, and its marker is centred 0.4
			// further along the axis.
			Line3 l2 = new Line3( editTool.Pos + offset, editTool.DirX, 2 );
			l.AddRange( CreateArrowLines( l2, editTool.ReferencePlane.Normal ) );
			l.AddRange( CreateOrientationLines( 'x', l2.p2, editTool.DirX, editTool.DirY, Line3LineAddWidHeiPer, Line3LineAddWidHeiPer ) );

			Line3 l1 = new Line3( editTool.Pos + offset, editTool.DirY, 2 );
			l.AddRange( CreateArrowLines( l1, editTool.ReferencePlane.Normal ) );
			l.AddRange( CreateOrientationLines( 'y', l1.p2, editTool.DirY, editTool.DirX, Line3LineAddWidHeiPer, Line3LineAddWidHeiPer ) );

			return l;
		}

		internal static void CreateArc( char dir, double part, double radius, Matrix34 trans, Line3List l )
		{
			// Removes whole turns and keeps the sign. Example: part 7.0 gives div = (int)(3.5 / π)
			// = 1, so part becomes 7.0 − 2π ≈ 0.717.
			if ( Util.Abs( part ) > Math.PI * 2 )
			{
				int div = (int)( ( 0.5 * Util.Abs( part ) ) / Math.PI );
				part = ( Util.Abs( part ) - div * Math.PI * 2 ) * Math.Sign( part );
			}
			const double lineLength = Math.PI / 18;
			// Segments are at most 10°. Example: part 0.5 rad gives num = (int)(0.5 / 0.1745) + 1
			// = 3 and step ≈ 0.167.
			int num = (int)( Util.Abs( part ) / lineLength ) + 1;
			double step = part / num;
			double angle = step;
			// No arc is drawn when a segment step is not above 1°, so very small rotations produce
			// no arc.
			if ( Util.Abs( step ) > Math.PI / 180 )
			{

				Vector3 p1 = null;
				// The start point is angle 0 in the local frame. 'X' sweeps in the local YZ plane
				// at negative angles, 'Y' in XZ and 'Z' in XY.
				switch ( dir )
				{
				case 'X':
					p1 = new Vector3( trans.MultPoint( new Vector3( 0.0, radius, 0.0 ) ) );
					break;
				case 'Y':
					p1 = new Vector3( trans.MultPoint( new Vector3( radius, 0.0, 0.0 ) ) );
					break;
				case 'Z':
					p1 = new Vector3( trans.MultPoint( new Vector3( radius, 0.0, 0.0 ) ) );
					break;
				}
				Vector3 p2 = null;
				for ( int i = 0; i < num; i++ )
				{
					switch ( dir )
					{
					case 'X':
						p2 = trans.MultPoint( new Vector3( 0.0, radius * Util.Cos( -angle ), radius * Util.Sin( -angle ) ) );
						break;
					case 'Y':
						p2 = trans.MultPoint( new Vector3( radius * Util.Cos( angle ), 0.0, radius * Util.Sin( angle ) ) );
						break;
					case 'Z':
						p2 = trans.MultPoint( new Vector3( radius * Util.Cos( angle ), radius * Util.Sin( angle ), 0.0 ) );
						break;
					}
					l.Add( new Line3( p1, p2 ) );
					p1 = p2;
					angle += step;
				}
			}
		}

		private Line3List CreateRotationLines( GridOriginTool editTool, Vector3 offset )
		{
			// Nothing is drawn when the old and new X directions agree, with the dot product
			// within 1e-6 of 1.
			if ( Math.Abs( Vector3.DotProduct( editTool.DirXOld, editTool.DirX ) - 1.0 ) < 0.000001 )
			{
				return new Line3List();
			}

			// Builds the old orientation's frame at the offset origin. Mapping the new X direction
			// into it gives its angle in the old XY plane through Atan2.
			Vector3 axisZOld = Vector3.CrossProduct( editTool.DirXOld, editTool.DirYOld );

			Matrix4 oldLocalM = new Matrix4();
			oldLocalM.SetCoordinateSystem( editTool.Pos + offset, editTool.DirXOld, editTool.DirYOld, axisZOld );
			Matrix34 oldLocalM34 = oldLocalM.GetMatrix34();

			Vector3 temp = Matrix34.Invert( oldLocalM34 ).MultNormalNotNormalize( editTool.DirX );

			double angle = Math.Atan2( temp.y, temp.x );

			Line3List l = new Line3List();

			// The old X axis, 2.5 long, is added only beyond about 0.01 rad. The 1.4-radius arc is
			// always requested, subject to the 1° limit in CreateArc.
			if ( Math.Abs( angle ) > 0.01 )
			{

				Line3 l1 = new Line3( editTool.Pos + offset, editTool.DirXOld, 2.5 );
				l.Add( l1 );
			}

			CreateArc( 'Z', angle, 1.4, oldLocalM34, l );

			return l;
		}

		/// <summary>
		///   Drawing method.
		/// </summary>
		/// <param name = "graphics">The drawing graphics object</param>
		/// <param name = "viewMap">Maping tool.</param>
		/// <param name = "point">The adjusted point to use.</param>
		public override void Draw( Graphics graphics, IViewMapGeo viewMap, Vector3 point )
		{
			GridOriginTool editTool = Tool as GridOriginTool;
			if ( editTool != null )
			{
				Lines3D.Clear();

				// Both branches set the same colour and width.
				if ( editTool.Type == eCursorGridOriginType.rotateOrigin )
				{
					LineColor = Color.Blue;
					lineWidth = 2;
				}
				else
				{
					LineColor = Color.Blue;
					lineWidth = 2;
				}

				// Origin, guide lines and, in rotate mode, rotation lines are collected in Lines3D
				// and then drawn by the base class with a zero point.
				Line3List singelLines = CreateOrigin( editTool, new Vector3() );
				Lines3DAddLines( singelLines );

				singelLines = CreateSiteRect( editTool );
				Lines3DAddLines( singelLines );

				if ( editTool.Type == eCursorGridOriginType.rotateOrigin )
				{
					singelLines = CreateRotationLines( editTool, new Vector3() );
					Lines3DAddLines( singelLines );
				}

				base.Draw( graphics, viewMap, Vector3.zeroVector );
			}
			else
			{
				// Fallback: a 20-pixel XOR cross at the point, after which the base class draws
				// with the real point.
				Point screenPos = viewMap.WCtoDC( point );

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

				base.Draw( graphics, viewMap, point );
			}
		}

		private static Line3List CreateSiteRect( GridOriginTool tool )
		{
			Line3List line3Rect = new Line3List();

			BaseSolarArea solarAreaRef = tool.ResultingObject as BaseSolarArea;
			if ( solarAreaRef != null )
			{
				try
				{
					// Only the length of the bounding box diagonal is used. A diagonal of 0.1 or
					// less adds nothing, and any exception here returns an empty list.
					BBox2 rect = solarAreaRef.Props.Grid.LocalContour.GetBBox();
					double diagonalDistance = ( rect.max - rect.min ).Length;
					if ( diagonalDistance > 0.1 )
					{
						Vector3 dirX = tool.DirX;
						Vector3 dirY = tool.DirY;

						// Guide lines start 2.8 along each axis, past the 2-unit arrows and their
						// markers, and run for the diagonal length.
						Vector3 start1 = tool.Pos + dirX * 2.8;
						Line3 line3Orientation1 = new Line3( start1, dirX, diagonalDistance );
						Vector3 start2 = tool.Pos + dirY * 2.8;
						Line3 line3Orientation2 = new Line3( start2, dirY, diagonalDistance );
						line3Rect.Add( line3Orientation1 );
						line3Rect.Add( line3Orientation2 );
					}
				}
				catch
				{
					return new Line3List();
				}
			}
			return line3Rect;
		}

		/// <summary>
		///   Drawing method in 3D
		///   Shows the point and snapping point.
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
			// Last frame's geometry is cleared before the flag check, so an instance without the
			// crosswire flag shows nothing.
			visuObject.Lines3D.Clear();
			visuFaces.ClearGeometry();
			if ( !FlagSet.AnyFlagsSet( drawFlags, CursorDrawingFlags.CrosswireCursor ) )
			{
				return;
			}
			GridOriginTool editTool = Tool as GridOriginTool;
			if ( editTool != null )
			{
				// Origin and rotation lines are shifted 0.005 along the reference plane normal,
				// while the guide lines from CreateSiteRect are not.
				Vector3 viewDir3D = editTool.ReferencePlane.Normal * 0.005;

				Line3List lines = CreateOrigin( editTool, viewDir3D );
				lines.AddRange( CreateSiteRect( editTool ) );
				Color4 lineColor3D = new Color4( Color.Green );
				foreach ( Line3 line in lines )
				{
					DrawLine3D( line.p1, line.p2, lineColor3D );
				}
				if ( editTool.Type == eCursorGridOriginType.rotateOrigin )
				{
					lines = CreateRotationLines( editTool, viewDir3D );
					Color4 lineColor3DRotation = new Color4( Color.Red );
					foreach ( Line3 line in lines )
					{
						DrawLine3D( line.p1, line.p2, lineColor3DRotation );
					}
				}
			}
			else
			{
				DrawCrosswire3D( point, null );
			}


			viewMap3D.AddVisuObject( visuObject );
		}
		#endregion  draw
	}
	#endregion class CursorOreintedOrigin
}
