using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Drawing.CustomHatches;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore.V2D
{

	/// <summary>
	/// A polygon based 2D object. Only suited for simple convex polygons.
	/// </summary>
	[Serializable]
	public class V2DPolygon : V2DObject
	{
		#region Constructors
		
		/// <summary>
		/// Initializes a new instance of the <see cref="V2DPolygon" /> class.
		/// </summary>
		/// <param name="poly">The polygon.</param>
		/// <param name="fillProperties">The fill properties.</param>
		/// <param name="lineProperties">The line properties.</param>
		/// <param name="behaviorFlags">The behavior flags of the object.</param>
		public V2DPolygon( Poly2 poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags ) : base( behaviorFlags )
		{
			this.poly = new Poly2Ex( poly );
			this.fillProperties = fillProperties;
			this.lineProperties = lineProperties;
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="V2DPolygon" /> class.
		/// </summary>
		/// <param name="poly">The polygon.</param>
		/// <param name="fillProperties">The fill properties.</param>
		/// <param name="lineProperties">The line properties.</param>
		/// <param name="behaviorFlags">The behavior flags of the object.</param>
		public V2DPolygon( Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags ) : base( behaviorFlags )
		{
			this.poly = new Poly2Ex( poly );
			this.fillProperties = fillProperties;
			this.lineProperties = lineProperties;
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="V2DPolygon" /> class.
		/// </summary>
		/// <param name="poly">The polygon.</param>
		/// <param name="fillProperties">The fill properties.</param>
		/// <param name="lineProperties">The line properties.</param>
		/// <param name="behaviorFlags">The behavior flags of the object.</param>
		/// <param name="priority">The priority of the object for drawing.</param>
		public V2DPolygon( Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority ) : base( behaviorFlags, priority )
		{
			this.poly = new Poly2Ex( poly );
			this.fillProperties = fillProperties;
			this.lineProperties = lineProperties;
		}
		
		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">The source.</param>
		public V2DPolygon( V2DPolygon source ) : base( source )
		{
			this.poly = new Poly2Ex( source.poly );
			this.fillProperties = source.fillProperties;
			this.lineProperties = source.lineProperties;
		}
		
		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">The info.</param>
		/// <param name="context">The context.</param>
		protected V2DPolygon( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
			this.poly = (Poly2Ex)info.GetValue("Polygon", typeof(Poly2Ex));
			this.fillProperties = (FillProperties)info.GetValue("FillProperties", typeof(FillProperties));
			this.lineProperties = (LineProperties)info.GetValue("LineProperties", typeof(LineProperties));
		}

		#endregion
		
		/// <summary>
		/// Gets the bounding box in the current <see cref="ViewMap2D" />.
		/// </summary>
		/// <param name="viewMan">The the <see cref="ViewMan2D" />.</param>
		/// <param name="viewMap">The the <see cref="ViewMap2D" />.</param>
		/// <returns>The bounding box.</returns>
		public override V2DBoundingBox GetBoundingBox( ViewMan2D viewMan, ViewMap2D viewMap )
		{
			// no need for caching, performance favours this implementation
			return new V2DBoundingBox( poly.GetBBox() );
		}
		
		/// <summary>
		/// Get the drawing rectangle to consider drawing artifacts.
		/// </summary>
		/// <param name="viewMan">The ViewMan2D.</param>
		/// <param name="viewMap">The ViewMap2D.</param>
		/// <returns>The drawing rectangle.</returns>
		public override V2DBoundingBox GetDrawingRect( ViewMan2D viewMan, ViewMap2D viewMap )
		{
			V2DBoundingBox box = GetBoundingBox( viewMan, viewMap );
			// Without a view manager the scale falls back to 50. The box grows by scale times line
			// width over 1000, so a width of 2 at scale 50 adds 0.1 on each side.
			double scale = viewMan == null ? 50 : viewMan.Scale;
			box.Inflate( scale * this.lineProperties.Width / 1000 );
			return box;
		}
		
		/// <summary>
		/// Get all lines defining this object.
		/// </summary>
		/// <returns>The lines.</returns>
		public override Line2List GetLines()
		{
			if( this.Visible || this.DrawSelectedOnly )
			{
				Line2List lines = new Line2List();
				
				// Consecutive points become edges. A closed contour adds one more edge from the
				// last point back to the first.
				foreach( Poly2 contour in this.poly.Contours )
				{
					for( Int32 i = 1; i < contour.PointCount; ++i )
						lines.Add( new Line2( contour.Points[i-1], contour.Points[i] ) );
					
					if( contour.Closed )
						lines.Add( new Line2( contour.Points[contour.PointCount-1], contour.Points[0] ) );
				}
				
				return lines;
			}
			// Hidden objects that are not drawn selected-only return null, not an empty list.
			return null;
		}

		/// <summary>
		/// Creates an equivalent <see cref="BaseObject" />, if possible.
		/// </summary>
		/// <param name="viewMan2D">The <see cref="ViewMan2D" />.</param>
		/// <returns>A <see cref="BaseObject" />, or <c>null</c>, if no equivalent object could be created.</returns>
		public override BaseObject CreateBaseObject( ViewMan2D viewMan2D )
		{
			if( viewMan2D == null )
				throw new BaseArgumentNullException("viewMan2D");
			if( viewMan2D.ViewManDoc == null )
				throw new BaseNullReferenceException("viewMan2D.ViewManDoc");

			// Objects flagged not to be saved to a symbol produce no document object.
			if( this.DontSaveToSymbol == true )
				return null;

			BaseObject obj = null;
			
			try
			{
				// create filled2dproperties
				Filled2DProperties fillp = new Filled2DProperties( typeof(BasePoly), 0, Filled2DType.Poly, this.lineProperties, this.fillProperties );

				if( this.poly == null || this.poly.Contours == null )
					return null;
				if( this.poly.Contours.Count == 1 )
				{
					Poly2 p = this.poly.Contours[0];
					// This cleans the contour of the live polygon itself, not a copy. Duplicate
					// and colinear points are removed from this object too.
					p.Points.RemoveDuplicates( true );
					p.Points.RemoveColinearPoints( p.Closed );
					// After cleanup, two points become a line. Three or more become a polygon.
					// Fewer than two give null.
					if( p.Points.Count == 2 )
					{
						Line2DProperties lineProps = new Line2DProperties( typeof(BaseLine), 0, fillp.LineProps );
						obj = new BaseLine( viewMan2D.ViewManDoc, true, viewMan2D.ViewManCtoWC( new Vector3( p.Points[0] ) ), viewMan2D.ViewManCtoWC( new Vector3( p.Points[1] ) ), lineProps );
					}
					if( p.Points.Count > 2 )
					{
						Poly3 poly3 = new Poly3( p );
						poly3.RemoveDuplicates();
						obj = new BasePoly( viewMan2D.ViewManDoc, true, viewMan2D.ViewManCtoWC( poly3 ), fillp );
					}
				}
				else if( this.poly.Contours.Count > 1 )
				{
					Poly3Ex polyEx = new Poly3Ex();

					foreach( Poly2 p in this.poly.Contours )
					{
						if( p != null && p.Points != null )
						{
							Poly3 poly3 = new Poly3( p );
							poly3.RemoveDuplicates();
							// Each contour is converted to world coordinates separately. Null
							// contours or contours without a point list are left out.
							polyEx.Contours.Add( viewMan2D.ViewManCtoWC( poly3 ) );
						}
					}
					if( polyEx.Contours.Count > 0 )
						obj = new BasePolyEx( viewMan2D.ViewManDoc, true, polyEx, fillp );
				}
			}
			catch( Exception ex )
			{
				Logging.Log( this, "Unable to create symbol part from custom 2d shape.", ex, LoggingType.Warning );
				return null;
			}
	
			return obj;
		}
		
		/// <summary>
		/// Draws this object with the specified <see cref="Graphics" />.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="drawingFlags">The drawing flags.</param>
		public override void Draw( ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags )
		{
			if( Visible == true )
			{
				// In selected-only mode, the object is drawn normally only when
				// DrawHighlightedOnly is set and its owner is highlighted.
				if( DrawSelectedOnly == false || ( DrawHighlightedOnly && owner != null && owner.IsHighlighted == true ) )
				{
					// When the owner exists but is not highlighted, a highlight-only object is
					// skipped even outside selected-only mode.
					if( DrawHighlightedOnly && owner != null && owner.IsHighlighted == false )
						return;
					
					Color fillColor = this.fillProperties.FillColor;
					Color lineColor = this.lineProperties.LineColor;
					
					try
					{
						// Both the highlight and pale flags may be set. Pale is applied
						// afterwards, so the result is a paled highlight colour.
						if( FlagSet.AllFlagsSet( drawingFlags, V2DObjectDrawingFlags.Highlighted ) )
						{
							this.fillProperties.FillColor = DrawUtil.HighlightColor;
							this.lineProperties.LineColor = DrawUtil.HighlightColor;
						}
						if( FlagSet.AllFlagsSet( drawingFlags, V2DObjectDrawingFlags.Pale ) )
						{
							this.fillProperties.FillColor = DrawUtil.PaleColorFrom( this.fillProperties.FillColor );
							this.lineProperties.LineColor = DrawUtil.PaleColorFrom( this.lineProperties.LineColor );
						}
						
						// Drawing reads the colours from the shared property objects, so they are
						// swapped in temporarily. The finally block restores them even if drawing
						// fails.
						Draw( viewMap, graphics );
					}
					finally
					{
						this.fillProperties.FillColor = fillColor;
						this.lineProperties.LineColor = lineColor;
					}
				}
			}
		}
		
		/// <summary>
		/// Draws this object with the specified <see cref="Graphics" />.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		public override void DrawSelected( ViewMap2D viewMap, Graphics graphics )
		{
			if( Visible == true || DrawSelectedOnly == true )
			{
				Color fillColor = this.fillProperties.FillColor;
				Color lineColor = this.lineProperties.LineColor;
				
				try
				{
					// With DrawAlwaysNormal set, the selected state is drawn in the object's own
					// colours.
					if( DrawAlwaysNormal == false )
					{
						this.fillProperties.FillColor = Application.Settings.Selection.SelectionColor;
						this.lineProperties.LineColor = Application.Settings.Selection.SelectionColor;
					}
					
					Draw( viewMap, graphics );
				}
				finally
				{
					this.fillProperties.FillColor = fillColor;
					this.lineProperties.LineColor = lineColor;
				}
			}
		}

		/// <summary>
		/// Snaps to a point in the view.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="point">The point to test.</param>
		/// <param name="snapPoint">Snap point result.</param>
		/// <param name="distance">The maximum search distance.</param>
		/// <returns>
		/// <c>true</c>, when a point was hit, <c>false</c> otherwise.
		/// </returns>
		public override bool SnapToPoint( ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance )
		{
			// We do not need to bother about preferences for snap-points here, because
			// the line-intersection or perpendicular point is already done by SnapToLine.
			// In here, there are only the real points of the polygon, which are selected.
			// Thus always return those that are within the snap area.

			bool found = false;
			double mindistance = 0;
			
			Vector2 foundV = null;
			
			// test for the eligible points
			foreach( Poly2 p in this.poly.Contours )
			{
				foreach( Vector2 v in p.Points )
				{
					// keep the distance for the loop...  otherwise it becomes increasingly smaller...
					double dist = point.GetDistanceTo( v );
					
					// The comparison is inclusive, so a vertex exactly at the search distance
					// still counts.
					if( distance >= dist )
					{
						if( found == false )
						{
							mindistance = dist;
							foundV	= v;
							found = true;
						}
						else
						{
							// Only a strictly closer vertex replaces the current one, so the first
							// vertex found wins a tie.
							if( dist < mindistance )
							{
								mindistance = dist;
								foundV = v;
							}
						}
					}
				}
			}
			
			// if there was one found, return the closest to us
			if( found == true )
			{
				if( snapPoint != null )
					// snapPoint is an output-parameter, so store the found value
					snapPoint.CopyValuesFrom( foundV );
				
				// return the fact, that the point was found, and the result can/should be used
				return true;
			}
			
			// if nothing found, return
			return false;
		}

		/// <summary>
		/// Snaps to a line in the view.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="point">The point to test.</param>
		/// <param name="snapLine">The <see cref="Line2" /> to snap to.</param>
		/// <param name="snapPoint">The <see cref="Vector2" /> where the snap occurred.</param>
		/// <param name="distance">The maximum search distance.</param>
		/// <returns>
		/// <c>true</c>, when a line was hit, <c>false</c> otherwise.
		/// </returns>
		public override bool SnapToLine( ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance )
		{
			bool found = false;
			double mindistance = 0;

			Vector2 foundV = null;
			Line2 foundL = null;
			
			// test all contours
			foreach( Poly2 p in this.poly.Contours )
			{
				// loop through points in this contour
				for( Int32 i = 1; i < p.PointCount; ++i )
				{
					// make new line from point to point
					Line2 l = new Line2( p.Points[i-1], p.Points[i] );
					
					// and skip the rest, if the line is too short
					if( l.Length < 0.00001 )
						continue;
					
					// get the perpendicularpoint
					Vector2 v = l.PerpendicularPoint( point );
					
					// only select points, that actually are IN the line
					// extending the line will happen somewhere else
					if( l.OnLineSegment( v ) == true )
					{
						// keep the distance for the loop...  otherwise it becomes increasingly smaller...
						double dist = point.GetDistanceTo( v );
						
						if( distance >= dist )
						{
							if( found == false )
							{
								found = true;
								
								mindistance = dist;
								foundV = v;
								foundL = l;
							}
							else
							{
								if( mindistance > dist )
								{
									mindistance = dist;
									foundV = v;
									foundL = l;
								}
							}
						}
					}
				}
				
				// The closing edge is tested separately. It is skipped when its end points nearly
				// coincide, because then it is effectively zero-length.
				if( p.Closed == true )
				{
					// make new line from point to point
					if( Vector2.NearEqual( p.Points[p.PointCount-1], p.Points[0] ) == true )
						continue;
						
					Line2 l = new Line2( p.Points[p.PointCount-1], p.Points[0] );
					
					// get the perpendicularpoint
					Vector2 v = l.PerpendicularPoint( point );
					
					// only select points, that actually are IN the line
					// extending the line will happen somewhere else
					if( l.OnLineSegment( v ) == true )
					{
						// keep the distance for the loop...  otherwise it becomes increasingly smaller...
						double dist = point.GetDistanceTo( v );
						
						if( distance >= dist )
						{
							if( found == false )
							{
								found = true;
								
								mindistance = dist;
								foundV = v;
								foundL = l;
							}
							else
							{
								if( mindistance > dist )
								{
									mindistance = dist;
									foundV = v;
									foundL = l;
								}
							}
						}
					}
				}
			}
			
			// if there was one found, return the closest to us
			if( found == true )
			{
				if( snapPoint != null )
					// snapPoint is an output-parameter, so store the found value
					snapPoint.CopyValuesFrom( foundV );
				if( snapLine != null )
					// snapLine is an output-parameter, so store the found value
					foundL.CopyValuesTo( snapLine );
				
				// return the fact, that the point was found, and the result can/should be used
				return true;
			}
			
			// if nothing found, return
			return false;
		}

		/// <summary>
		/// Snaps to the nearest point to a ray.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="point">The start point of the ray.</param>
		/// <param name="rayDir">The direction of the ray.</param>
		/// <param name="snapRadius">The snap radius.</param>
		/// <param name="distance">Returns the distance to the snap point.</param>
		/// <param name="minLambda">Returns the lambda of the shortest distance.</param>
		/// <param name="snapPoint">Gets the snap point.</param>
		/// <param name="tol">The tolerance.</param>
		/// <returns>
		/// <c>true</c>, when a line was hit, <c>false</c> otherwise.
		/// </returns>
		public override bool SnapNearestObjPoint( ViewMap2D viewMap, Vector2 point, Vector2 rayDir, double snapRadius, out double distance, out double minLambda, Vector2 snapPoint, double tol )
		{
			minLambda = double.MaxValue;
			distance = double.MaxValue;
			
			List<Vector2> points = new List<Vector2>();
			
			// collect all points of all contours
			foreach( Poly2 p in this.poly.Contours )
			{
				foreach( Vector2 v in p.Points )
				{
					points.Add( v );
				}
			}
			
			if( points.Count < 1 )
				return false;

			// This normalizes the caller's direction vector in place.
			rayDir.Normalize();
			Line2 ray = new Line2( point, point + rayDir );
						
			V2DObject.SnapNearestObjPointFromPoints( viewMap, points.ToArray(), snapRadius, ref distance, ref minLambda, snapPoint, tol, ray );

			// The helper lowers distance from MaxValue only on a hit. Half of MaxValue is used as
			// the threshold so that floating-point effects cannot turn a miss into a hit.
			return distance < double.MaxValue / 2;
		}
		
		/// <summary>
		/// Selects this object with a point.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="point">The point to select.</param>
		/// <param name="distance">The distance to consider.</param>
		/// <returns><c>true</c>, if succesful, <c>false</c> otherwise.</returns>
		public override bool SelectByPoint( ViewMap2D viewMap, Vector2 point, ref double distance )
		{
			Line2 foundL = new Line2();
			Vector2 foundV = new Vector2();
			
			double d = distance;
			
			// Selection only tests edges. A click inside the fill but away from any edge does not
			// select the polygon.
			if( SnapToLine( viewMap, point, foundL, foundV, d ) == true )
			{
				distance = point.GetDistanceTo( foundV );
				return true;
			}
			
			return false;
		}
		
		/// <summary>
		/// Selection by rectangle is not supported by this object.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="rect">The rectangle.</param>
		/// <param name="distance">The distance.</param>
		/// <returns>Always <c>false</c>.</returns>
		public override bool SelectByRect( ViewMap2D viewMap, BBox2 rect, ref double distance )
		{
			return false;
		}

		/// <summary>
		/// Creates a copy of this object.
		/// </summary>
		/// <returns>
		/// An <see cref="object" /> which has the same internal data as this object.
		/// </returns>
		public override Object Clone()
		{
			return new V2DPolygon( this );
		}
		
		/// <summary>
		/// Transforms this object's points with the specified tranformation matrix
		/// </summary>
		/// <param name="matrix">The matrix.</param>
		public override void Transform( Matrix4 matrix )
		{
			this.poly.Transform( matrix );
		}

		public override void ClipBounds( double minVal, double maxVal )
		{
			foreach( Poly2 contour in this.poly.Contours )
			{
				foreach( Vector2 point in contour.Points )
				{
					point.Clamp( minVal, maxVal );
				}
			}
		}
		
		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> for serialization.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" />.</param>
		/// <param name="context">The <see cref="StreamingContext" />.</param>
		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			base.GetObjectData( info, context );
			info.AddValue( "Polygon", this.poly );
			info.AddValue( "FillProperties", this.fillProperties );
			info.AddValue( "LineProperties", this.lineProperties );
		}

		/// <summary>
		/// Extracted fill handling by polygon from Draw.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="path">The path.</param>
		/// <param name="pathPoints">The path points.</param>
		private void FillContours( ViewMap2D viewMap, GraphicsPath path, List<Point> pathPoints )
		{
			foreach( Poly2 p in this.poly.Contours )
			{
				// Only closed contours with at least three points contribute to the fill. Open
				// contours are drawn as lines only.
				if( ( p.Closed == true ) && ( p.PointCount > 2 ) )
				{
					Point[] points = new Point[p.PointCount];
					for( Int32 i = 0; i < p.PointCount; ++i )
						points[i] = viewMap.ViewManCtoDC( p.Points[i] );
					
					path.AddPolygon( points );
					// The device points are collected so the bounds for brush transformation cover
					// every filled contour.
					pathPoints.AddRange( points );
				}
			}
		}
		
		/// <summary>
		/// Evaluation of pen scale factor, extracted from Draw.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="lineProps">The <see cref="LineProperties" />.</param>
		/// <param name="penLength">The pen length.</param>
		/// <returns></returns>
		private Pen GetScalePen( ViewMap2D viewMap, Graphics graphics, LineProperties lineProps, double penLength )
		{
			// This builds a temporary horizontal line of the given length so the view map can
			// scale the pen's pattern against a real object length.
			V2DObject obj = new V2DLine( new Line2( 0, 0, penLength, 0 ), lineProps, V2DObjectBehaviorFlags.None );
			return viewMap.CreateScaledPen( lineProps, graphics, obj );
		}
		
		/// <summary>
		/// Extracted Common visible clip bounds stuff from two methodes.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="torvolioRect">The torvolio rectangle.</param>
		/// <param name="bitmapRect">Returns <see cref="Rectangle" />.</param>
		/// <param name="offset">The offset.</param>
		/// <returns><c>true</c>, if succesful, <c>false</c> otherwise.</returns>
		internal static bool SetVisibleClipBoundsRect( ViewMap2D viewMap, Graphics graphics, BBox2 torvolioRect, out Rectangle bitmapRect, out PointF offset )
		{
			bitmapRect = Rectangle.Empty;
			offset = PointF.Empty;
			
			try
			{
				// take the visible clip bounds in viewman coordinates, rounded to int
				// get us the visible rect
				RectangleF visibleClipRectF = graphics.VisibleClipBounds;
				// Device y grows downward, so the bottom edge of the clip area maps to the smaller
				// view y. That makes this corner the lower-left one in view coordinates.
				Vector2 visibleClipRectFTopLeft = viewMap.DCtoViewManC( Point.Round( new PointF( visibleClipRectF.Left, visibleClipRectF.Bottom ) ) );
				Vector2 visibleClipRectFBtmRight = viewMap.DCtoViewManC( Point.Round( new PointF( visibleClipRectF.Right, visibleClipRectF.Top ) ) );
				RectangleF visibleClipRectC = new RectangleF( (float)visibleClipRectFTopLeft.x,
															  (float)visibleClipRectFTopLeft.y,
															  (float)( visibleClipRectFBtmRight.x - visibleClipRectFTopLeft.x ),
															  (float)( visibleClipRectFBtmRight.y - visibleClipRectFTopLeft.y ) );

				// the line properties we have here are in 2D values
				// we have to convert it to values from the visible rect
				// and compute if the visible rect is inside of the bounding box
				RectangleF polyRectC = new RectangleF( (float)torvolioRect.min.x, (float)torvolioRect.min.y, (float)( torvolioRect.max.x - torvolioRect.min.x ), (float)( torvolioRect.max.y - torvolioRect.min.y ) );
				// The bitmap only needs to cover where the shape and the visible area overlap. If
				// they do not overlap, the intersection is empty and the caller gives up.
				RectangleF intersectRectC = RectangleF.Intersect( visibleClipRectC, polyRectC );
				
				// convert rectangle to gdi rectangle and get the difference between the bounding box and the visible bounds
				Point topLeft = viewMap.ViewManCtoDC( new Vector2( intersectRectC.Left, intersectRectC.Bottom ) );
				Point btmRight = viewMap.ViewManCtoDC( new Vector2( intersectRectC.Right, intersectRectC.Top ) );
				bitmapRect = new Rectangle( topLeft.X, topLeft.Y, btmRight.X - topLeft.X, btmRight.Y - topLeft.Y );

				offset = new PointF( 0, 0 );

				return true;
			}
			catch( Exception ex )
			{
				Logging.Log( null, ex.StackTrace, LoggingType.Warning );
				return false;
			}
		}

		/// <summary>
		/// Extracted method from calculations for V2DCustom Hatched polygon property.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="p">The x,y linestart/endpoint.</param>
		/// <param name="scale">The scale.</param>
		/// <param name="design">The custom hatch design.</param>
		/// <param name="list">The <see cref="List" /> for pens.</param>
		/// <param name="width">The width.</param>
		/// <param name="customHatchLineCreated">Returns whether a custom hatch line was created.</param>
		/// <param name="start">The start y-coordinat.</param>
		/// <param name="alternate">The alternate variable.</param>
		/// <param name="index">The array index.</param>
		/// <returns></returns>
		private bool BEvaluateCustomHatchLines( ViewMap2D viewMap, Graphics graphics, ref PointF p, double scale, CustomHatchDesign design, List<Object> list, ref double width, ref bool customHatchLineCreated, ref double start, ref bool alternate, ref Int32 index )
		{
			// This version walks the hatch lines and the pen list from the end, so the line at
			// design position j uses the pen that comes from the same end of the list.
			Int32 i = list.Count - 1; // needs to iterate backwards (reversed version)
			for( Int32 j = design.CHatchLineList.Count - 1; j >= 0; --j )
			{
				CustomHatchLine chl = design.CHatchLineList[j];
				if( chl != null && chl.BCreate == true )
				{
					customHatchLineCreated = true;
					
					// The pen list only holds entries for lines set to be created. If fewer pens
					// than such lines exist, the walk stops here instead of reading out of range.
					if( i >= list.Count || i < 0 )
						break;
					
					double deviation = chl.DDistance * scale;
					PointF pPrv = (PointF)viewMap.ViewManCtoDC( new Vector2( 0, deviation ) );
					// This is the device-space gap between a line's offset point and the origin. A
					// gap under about one pixel would let the loop run without advancing, so start
					// is set to MaxValue and the pass ends.
					double distance = Math.Abs( pPrv.Y - p.Y ); // workaround for last bitmap (start new), the evaluated distance does not work correctly -> very low value appears
					if( distance < 1.000001 )
					{
						start = Double.MaxValue;
						return false;
					}
					
					// On the first call, alternate is true, so width and start are not advanced.
					// The first line is drawn at the origin and later lines step outward.
					if( alternate == false )
					{
						width = width - distance;
						start = start + distance;
					}
					alternate = false;
					
					DrawCustomHatchLine( viewMap, p, graphics, list, i, width );
					--i;
				}
			}
			if( customHatchLineCreated == false )
				return false;
			
			// The index counts passes that drew at least one line. The caller uses 0 to find a
			// bitmap with nothing drawn on it.
			index = index + 1;
			return true;
		}

		/// <summary>
		/// Extracted method from calculations for V2DCustom Hatched polygon property.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="p">The x,y linestart/endpoint.</param>
		/// <param name="scale">The scale.</param>
		/// <param name="design">The custom hatch design.</param>
		/// <param name="list">The <see cref="List" /> for pens.</param>
		/// <param name="width">The width.</param>
		/// <param name="customHatchLineCreated">Returns whether a custom hatch line was created.</param>
		/// <param name="start">The start y-coordinat.</param>
		/// <param name="index">The array index.</param>
		/// <returns></returns>
		private bool BEvaluateCustomHatchLines( ViewMap2D viewMap, Graphics graphics, ref PointF p, double scale, CustomHatchDesign design, List<Object> list, ref double width, ref bool customHatchLineCreated, ref double start, ref Int32 index )
		{
			// The forward version pairs the n-th created line with the n-th pen in the list. This
			// works because both are built in the same design order.
			Int32 i = 0; // normal version
			foreach( CustomHatchLine chl in design.CHatchLineList )
			{
				if( chl.BCreate == true )
				{
					customHatchLineCreated = true;
					
					if( i >= list.Count )
						break;
					
					double deviation = chl.DDistance * scale;
					PointF pPrv = (PointF)viewMap.ViewManCtoDC( new Vector2( 0, deviation ) );
					double distance = Math.Abs( pPrv.Y - p.Y ); // workaround for last bitmap (start new), the evaluated distance does not work correctly -> very low value appears
					if( distance < 1.000001 )
					{
						start = Double.MaxValue;
						return false;
					}
						
					// Width grows and start shrinks by the same gap. For example, a 12-pixel gap
					// moves each drawn line 12 pixels further along and brings start 12 closer to
					// the top bound.
					width = width + distance;
					start = start - distance;
					DrawCustomHatchLine( viewMap, p, graphics, list, i, width );
					++i;
				}
			}
			if( customHatchLineCreated == false )
				return false;
			
			index = index + 1;
			return true;
		}

		/// <summary>
		/// Extracted method from common calculations for V2DCustom Hatched polygon property.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="point">The start point.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="list">The <see cref="List" /> for pens.</param>
		/// <param name="indexCHD">The index for custom hatch design.</param>
		/// <param name="height">The vertical offset of the line.</param>
		private void DrawCustomHatchLine( ViewMap2D viewMap, PointF point, Graphics graphics, List<Object> list, Int32 indexCHD, double height )
		{
			// Each hatch line is drawn as two halves from x = 0, one to the right clip edge and
			// one to the left. This covers the row whichever side of the rotated origin is
			// visible.
			if( graphics.VisibleClipBounds.Right > 0f )
			{
				// The y value is negated because a growing width steps the line toward negative
				// device y.
				PointF start = new PointF( 0f, -(float)height );
				PointF end = new PointF( graphics.VisibleClipBounds.Right, start.Y );
				DrawCustomHatchSegment( viewMap, graphics, list, indexCHD, ref start, ref end );
			}
			if( graphics.VisibleClipBounds.Left < 0f )
			{
				PointF start = new PointF( 0f, -(float)height );
				PointF end = new PointF( graphics.VisibleClipBounds.Left, start.Y );
				DrawCustomHatchSegment( viewMap, graphics, list, indexCHD, ref start, ref end );
			}
		}

		/// <summary>
		/// Draws one horizontal segment of a custom hatch line with the pen or deviation line at the given index.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="list">The <see cref="List" /> for pens.</param>
		/// <param name="indexCHD">The index for custom hatch design.</param>
		/// <param name="start">The start point.</param>
		/// <param name="end">The end point.</param>
		private void DrawCustomHatchSegment( ViewMap2D viewMap, Graphics graphics, List<Object> list, Int32 indexCHD, ref PointF start, ref PointF end )
		{
			if( list[indexCHD] is Pen )
			{
				Pen p = list[indexCHD] as Pen;
				
				// The line is drawn horizontally. Only the start's y is used, so both ends share
				// it.
				graphics.DrawLine( p, start.X, start.Y, end.X, start.Y );
				return;
			}
			if( list[indexCHD] is Object[] )
			{
				Object[] arr = list[indexCHD] as Object[];
				// The pair must hold exactly a pen and a deviation line, in the order
				// CreateCustHatchScaledPen adds them. Any other shape is not drawn.
				if( arr.Length == 2 )
				{
					V2DDeviationLine vdl = arr[1] as V2DDeviationLine;
					
					Point[] points;
					// A deviation line is built in view coordinates, so the device end points are
					// mapped back, and its shape is created from the view map.
					Vector2 p = viewMap.DCtoViewManC( Point.Round( start ) );
					Vector2 q = viewMap.DCtoViewManC( Point.Round( end ) );
					vdl.SetP1AndP2( p, q );
					vdl.CreateLinePoints( viewMap, out points );
					
					if( points.Length < 1 )
						return;

					Pen p1 = arr[0] as Pen;
					graphics.DrawLines( p1, points );
				}
			}
		}
		
		/// <summary>
		/// Extracted common part of scaled pens for V2DCustom Hatched polygon property.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="length">The length.</param>
		/// <param name="scale">The scale.</param>
		/// <param name="list">The <see cref="List" /> for pens.</param>
		private void CreateCustHatchScaledPen( ViewMap2D viewMap, Graphics graphics, double length, double scale, List<List<Object>> list )
		{
			foreach( CustomHatchDesign design in this.fillProperties.CHatch.CHatchDesignList )
			{
				List<Object> subList = new List<Object>();
				
				foreach( CustomHatchLine chl in design.CHatchLineList )
				{
					if( chl.BCreate ==true )
					{
						LineStyle lineStyle = chl.LineProps.LineStyle;
						switch( lineStyle )
						{
							case LineStyle.UseBackLine:
								Pen pen = this.GetScalePen( viewMap, graphics, chl.LineProps, length );
								subList.Add( pen );
								break;
							case LineStyle.Deviation:
								Pen pen2 = this.GetScalePen( viewMap, graphics, chl.LineProps, length );
								GDIDeviationLineStyle dls = DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle( chl.LineProps.PenStyle ).Clone() as GDIDeviationLineStyle;
								dls.CalculateScale( chl.DDeviation * scale );
								V2DDeviationLine vdevl = new V2DDeviationLine( new Line2( 0, 0, length, 0 ), chl.LineProps, dls, V2DObjectBehaviorFlags.None );
								subList.Add( new Object[] { pen2, vdevl } );
								break;
							default:
								subList.Add( viewMap.CreateScaledPen( chl.LineProps, graphics ) );
								break;
						}
					}
				}
				
				list.Add( subList );
			}
		}

		/// <summary>
		/// Draws this object with the specified <see cref="Graphics" />.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		protected virtual void Draw( ViewMap2D viewMap, Graphics graphics )
		{
			Brush brush = null;
			
			// create the brush for filling
			if( this.fillProperties.FillStyle == FillStyle.CustomShade || this.fillProperties.FillStyle == FillStyle.CustomHatch )
				DrawCustomHatchPolygon( viewMap, graphics );
			else
				brush = this.fillProperties.CreateBrush();
			
			// create the gdi path and draw it
			if( brush != null )
			{
				using( brush )
				using( GraphicsPath path = new GraphicsPath() )
				{
					List<Point> pathPoints = new List<Point>();
					
					FillContours( viewMap, path, pathPoints );
					
					// Some brushes are positioned from the fill's device bounds so their pattern
					// fits the drawn shape.
					if( this.fillProperties.IsTransformableBrush( brush ) == true )
					{
						Rectangle rect = DrawUtil.ComputeBounds( pathPoints.ToArray() );
						this.fillProperties.TransformBrush( brush, rect );
					}
					
					graphics.FillPath( brush, path );
				}
			}
			
			// create the gdi pen and draw the polygon
			Pen linePen = null;
			
			if( this.lineProperties.LineStyle == LineStyle.UseBackLine )
			{
				// this seems inefficient, but creates better UI
				// the scaled $#BACK$# pen does not really look that nice
				// when scaling in 3D
				double penLength = poly.GetBBox().Width;
				
				linePen = GetScalePen( viewMap, graphics, this.lineProperties, penLength );
			}
			else
			{
				linePen = viewMap.CreateScaledPen( this.lineProperties, graphics );
			}
							
			if( linePen != null )
			{
				using( linePen )
				{
					foreach( Poly2 p in this.poly.Contours )
					{
						// Contours with fewer than two points cannot be stroked and are skipped.
						if( p.Points.Count > 1 )
						{
							Point[] points = new Point[p.PointCount];
							for( Int32 i = 0; i < p.PointCount; ++i )
								points[i] = viewMap.ViewManCtoDC( p.Points[i] );
							
							
							if( p.Closed == true )
								graphics.DrawPolygon( linePen, points );
							else
								graphics.DrawLines( linePen, points );
						}
					}
				}
			}
		}

		/// <summary>
		/// Fills this object with its custom hatch using the specified <see cref="Graphics" />.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		private void DrawCustomHatchPolygon( ViewMap2D viewMap, Graphics graphics )
		{
			PointF offset;
			Rectangle bitmapRect;
			Brush brush = CreateCutomHatchBrush( viewMap, graphics, out bitmapRect, out offset );
			
			using( brush )
			using( GraphicsPath path = new GraphicsPath() )
			{
				List<Point> pathPoints = new List<Point>();
				
				FillContours( viewMap, path, pathPoints );
				
				TextureBrush textureBrush = brush as TextureBrush;
				if( textureBrush != null )
				{
					// The texture was drawn relative to the visible part of the polygon. This
					// shift lines it up with that device rectangle before filling.
					textureBrush.TranslateTransform( (float)bitmapRect.Left, (float)bitmapRect.Top, MatrixOrder.Append );
					graphics.FillPath( brush, path );
				}
			}
		}

		/// <summary>
		/// Creates the texture brush for the custom hatch of this object.
		/// </summary>
		/// <param name="viewMap">The <see cref="ViewMap2D" />.</param>
		/// <param name="graphics">The <see cref="Graphics" />.</param>
		/// <param name="bitmapRect">Returns the device rectangle covered by the hatch bitmap.</param>
		/// <param name="offset">Returns the offset.</param>
		/// <returns>The brush, or <c>null</c>, if no brush could be created.</returns>
		protected Brush CreateCutomHatchBrush( ViewMap2D viewMap, Graphics graphics, out Rectangle bitmapRect, out PointF offset )
		{
			List<List<Object>> listList = null;
			Bitmap bmp = null;
			Graphics g = null;
			
			bitmapRect = Rectangle.Empty;
			offset = PointF.Empty;
			
			try
			{
				// prevent, when the custom hatch is not defined...
				if( this.fillProperties.CHatch == null )
					return null;

				// The polygon's bounding box limits the hatch bitmap to the part of the shape that
				// lies inside the visible clip area.
				BBox2 bbox = poly.GetBBox();
				
				// dc stands for device-unit
				PointF dcOffset = (PointF)viewMap.ViewManCtoDC( new Vector2( -25, 0 ) );
				double scale = viewMap.ViewMan2D.Scale;
				listList = new List<List<Object>>();
				
				// This builds one pen list per hatch design, in design order. A deviation line
				// gets a pen and a deviation-line pair. The loop below matches lists to designs by
				// position.
				CreateCustHatchScaledPen( viewMap, graphics, 10, scale, listList );

				if( SetVisibleClipBoundsRect( viewMap, graphics, bbox, out bitmapRect, out offset ) == false )
					return null;
				
				// An empty intersection gives a zero width or height. A bitmap of that size cannot
				// be created, so no brush is returned.
				if( bitmapRect.Width == 0 || bitmapRect.Height == 0 )
					return null;
				// The bitmap has its own origin at 0,0. Its placement on the device comes from
				// translating the brush by bitmapRect's top-left corner.
				Rectangle rect = new Rectangle( 0, 0, bitmapRect.Width, bitmapRect.Height );
				
				int indexCustHatchDesign = 0;
				
				bmp = new Bitmap( rect.Width, rect.Height, PixelFormat.Format32bppArgb );
				using( bmp )
				{
					g = Graphics.FromImage( bmp );
					
					int index = 0;
					foreach( CustomHatchDesign cHatchDesign in this.fillProperties.CHatch.CHatchDesignList )
					{
						if( index >= listList.Count )
							break;
						
						List<Object> list = listList[index++];

						// This moves the shared hatch origin into bitmap-local coordinates by
						// subtracting the bitmap's top-left device corner.
						float dX = dcOffset.X - bitmapRect.Left;
						float dY = dcOffset.Y - bitmapRect.Top;
						// DAngle is in radians, and GDI+ rotation takes degrees. The sign is
						// flipped because device y points down. For example, π/4 gives -45. The
						// fill's own Rotation turns every design further.
						float angle = (float)( -(cHatchDesign.DAngle + this.fillProperties.Rotation) * 180 / System.Math.PI );
						// The transform is reset for each design, so rotations and translations
						// from the previous design do not add up.
						g.Transform = new Matrix();
						
						g.RotateTransform( angle, MatrixOrder.Append );
						g.TranslateTransform( dX, dY, MatrixOrder.Append );
						
						bool customHatchLineCreated = false;
						double barHeightPositive = 0;
						double startAlt = 0;
						bool alternate = true;
						
						// The first pass walks one way from the origin using the reverse line
						// order and the alternate flag. It stops when the walk leaves the visible
						// bounds or a line spacing collapses.
						while( startAlt < g.VisibleClipBounds.Bottom )
						{
							if( BEvaluateCustomHatchLines( viewMap, g, ref dcOffset, scale, cHatchDesign, list, ref barHeightPositive, ref customHatchLineCreated, ref startAlt, ref alternate, ref indexCustHatchDesign ) == false )
								break;
						}

						// Width and start are reset so the second pass walks the other way from
						// the same origin. The customHatchLineCreated flag carries over from the
						// first pass.
						barHeightPositive = 0;
						startAlt = 0;

						while( startAlt > g.VisibleClipBounds.Top )
						{
							if( BEvaluateCustomHatchLines( viewMap, g, ref dcOffset, scale, cHatchDesign, list, ref barHeightPositive, ref customHatchLineCreated, ref startAlt, ref indexCustHatchDesign ) == false )
								break;
						}
					}
					
					// The index only grows when a pass actually drew lines. If it is still 0, the
					// bitmap has nothing on it.
					if( bmp != null && indexCustHatchDesign == 0 ) // empty bitmap contained, so we need to fill this with gray color, because texturebrush cannot handle empty bitmaps
					{
						try
						{
							Color color = Color.Empty;
							// The fallback fill uses the first non-empty colour of any hatch line
							// that is set to be created. If none has one, it uses light gray.
							foreach( CustomHatchDesign cHatchDesign in this.fillProperties.CHatch.CHatchDesignList )
							{
								foreach( CustomHatchLine chl in cHatchDesign.CHatchLineList )
								{
									if( chl.BCreate )
									{
										if( chl.LineProps.LineColor.IsEmpty == false )
										{
											color = chl.LineProps.LineColor;
											break;
										}
									}
								}
								if( color.IsEmpty == false )
									break;
							}
							
							if( color.IsEmpty )
								color = Color.LightGray;
							
							g.Dispose();
							g = Graphics.FromImage( bmp );
							Brush brushTest = new HatchBrush( HatchStyle.Percent25, color, Color.White );
							g.FillRectangle( brushTest, rect );
							brushTest.Dispose();
						}
						catch
						{}
					}
					
					// The bitmap is disposed when the using block ends, so the texture brush
					// depends on having its own copy of the image.
					return bmp == null ? null : new TextureBrush( (Image)bmp, rect );
				}
			}
			catch( Exception ex )
			{
				Logging.Log( this, ex.StackTrace, LoggingType.Warning );
				return null;
			}
			finally
			{
				// The finally block always runs and disposes the bitmap's Graphics, whether the
				// method returns early, fails or finishes normally.
				if( listList != null )
				{
					foreach( List<Object> penList in listList )
					{
						foreach( Object entry in penList )
						{
							Pen hatchPen = entry is Object[] ? ( (Object[])entry )[0] as Pen : entry as Pen;
							if( hatchPen != null )
								hatchPen.Dispose();
						}
					}
					listList.Clear();
					listList = null;
				}
				if( g != null )
				{
					g.Dispose();
					g = null;
				}
			}
		}
		
		#region Private Members
		
		/// <summary>
		/// The polygon.
		/// </summary>
		protected Poly2Ex poly;
		
		/// <summary>
		/// The fill properties.
		/// </summary>
		protected FillProperties fillProperties;
		
		/// <summary>
		/// The line properties.
		/// </summary>
		protected LineProperties lineProperties;
		
		#endregion
		
		#region Public Members
		
		/// <summary>
		/// Gets the poly.
		/// </summary>
		/// <value>The poly.</value>
		public Poly2Ex Poly
		{
			get { return this.poly; }
		}
		
		/// <summary>
		/// Gets the line properties.
		/// </summary>
		/// <value>The line properties.</value>
		public override LineProperties LineProps
		{
			get { return this.lineProperties; }
			set { this.lineProperties = value; }
		}
		
		/// <summary>
		/// Gets the fill properties.
		/// </summary>
		/// <value>The fill properties.</value>
		public override FillProperties FillProps
		{
			get { return this.fillProperties; }
			set { this.fillProperties = value; }
		}
		
		#endregion
	}
}
