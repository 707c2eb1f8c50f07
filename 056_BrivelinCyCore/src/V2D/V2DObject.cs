using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// Base class of all 2D view objects.
	/// </summary>
	[Serializable]
	public abstract class V2DObject : ICloneable, ITransformable, ISerializable
	{
		/// <summary>
		/// The owner.
		/// </summary>
		protected BaseObject owner;		
		
		/// <summary>
		/// The drawing priority.
		/// </summary>
		protected int drawingPriority;

		/// <summary>
		/// The behaviour flags.
		/// </summary>
		protected V2DObjectBehaviorFlags behaviorFlags;

		/// <summary>
		/// Stores the tag.
		/// </summary>
		protected object tag;
		
		/// <summary>
		/// Default behaviorFlags: Visible and selectable
		/// </summary>
		public const V2DObjectBehaviorFlags defaultBehaviorFlags = 
			V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable;

		/// <summary>
		/// Default for snapable objects
		/// </summary>
		public const V2DObjectBehaviorFlags defaultBehaviorSnapable = 
			V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable |
			V2DObjectBehaviorFlags.Snapable;

		/// <summary>
		/// Default for snapable objects with support flag set
		/// </summary>
		public const V2DObjectBehaviorFlags defaultBehaviorSnapableSupport = 
			V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable |
			V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.SupportObject;

		/// <summary>
		/// Subclasses must return a new instance; V2DMultiLines uses its copy constructor.
		/// </summary>
		public abstract object Clone();

		/// <summary>
		/// Return the bounding box of an object
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The active view map.</param>
		/// <returns>The bounding box</returns>
		public abstract V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap);

		/// <summary>
		/// Gets the Bounding Box of an object which should be used for drawing purposes.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The view map.</param>
		/// <returns>The bounding box</returns>
		public abstract V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap);


		/// <summary>
		/// Gets the lines of the object.
		/// </summary>
		/// <returns>The lines, or <c>null</c></returns>
		public abstract Line2List GetLines();

		/// <summary>
		/// Creates the base object.
		/// This function can be used to extract the internal model of a V2DObject into a BaseObject model object.
		/// </summary>
		/// <param name="viewMan2D">The view man2D.</param>
		/// <returns></returns>
		public abstract BaseObject CreateBaseObject(ViewMan2D viewMan2D);


		/// <summary>
		/// Try to snap to the points of the underlying object. If successful, than snapPoint
		/// is changed accordingly.
		/// </summary>
		/// <param name="viewMap">The active view map</param>
		/// <param name="point">Point to snap to</param>
		/// <param name="snapPoint">Snapped point returned</param>
		/// <param name="distance">snapping radius</param>
		/// <returns>
		/// true, if point was successfully snapped; false otherwise
		/// snapPoint isn't changed in this case.
		/// </returns>
		public abstract bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance);

		/// <summary>
		/// Try to snap to the lines of the underlying object. If successful, than snapPoint
		/// is changed accordingly.
		/// </summary>
		/// <param name="viewMap">The active view map</param>
		/// <param name="point">
		/// Point on a line which is returned by SnapTo
		/// </param>
		/// <param name="snapLine">
		/// line returned by SnapTo
		/// </param>
		/// <param name="snapPoint">
		/// Snapped point returned by SnapTo
		/// </param>		
		/// <param name="distance">
		/// distance (snapping radius)
		/// </param>		
		/// <returns>
		/// true, if point was successfully snapped; false otherwise
		/// the snapPoint object isn't changed in this case.
		/// 
		/// snapLine isn't changed in this case.
		/// </returns>
		public abstract bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, 
			Vector2 snapPoint, double distance); 

		/// <summary>
		/// Determines whether the specified point is on the object.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="point">The point.</param>
		/// <param name="distance">The distance.</param>
		/// <returns>
		/// 	<c>true</c> if the specified point is on the object; otherwise, <c>false</c>.
		/// </returns>
		public abstract bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance);

		/// <summary>
		/// Determines whether the specified rect is on the object.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="rect">The point.</param>
		/// <param name="distance">The distance measured from the line to the point</param>
		/// <returns></returns>
		public abstract bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance);
		
		/// <summary>
		/// Draws the object in the given context.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="graphics">The graphics context.</param>
		/// <param name="drawingFlags">The drawing flags.</param>
		public abstract void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics, 
			V2DObjectDrawingFlags drawingFlags);

		/// <summary>
		/// Draws the object in highlighted color in the given context
		/// </summary>
		/// <param name="viewMap">The document view.</param>
		/// <param name="graphics">The graphics context.</param>
		public abstract void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics);

		/// <summary>
		/// Transform this object by the given trafo matrix.
		/// </summary>
		/// <param name="matrix">The matrix.</param>
		public abstract void Transform(Matrix4 matrix);

		/// <summary>
		/// Clamps the object's coordinates into [minVal, maxVal] (each coordinate on its own).
		/// An object keeping no coordinates of its own leaves them as they are.
		/// </summary>
		public virtual void ClipBounds(double minVal, double maxVal)
		{
		}

		/// <summary>
		/// ctor for V2DObject.
		/// </summary>
		public V2DObject() : this(defaultBehaviorFlags)
		{
		}

		/// <summary>
		/// ctor for V2DObject.
		/// </summary>
		/// <param name="behaviorFlags">The behavior flags</param>
		public V2DObject(V2DObjectBehaviorFlags behaviorFlags) : this(behaviorFlags, 10)
		{
		}

		/// <summary>
		/// ctor for V2DObject.
		/// </summary>
		/// <param name="behaviorFlags">Behaviour flags</param>
		/// <param name="priority">Drawing priority</param>
		public V2DObject(V2DObjectBehaviorFlags behaviorFlags, int priority)
		{			
			// A new object has no owner until one is assigned, for example through
			// V2DObjectList.PromoteOwner.
			owner = null;
			this.behaviorFlags = behaviorFlags;
			drawingPriority = priority;
			tag = null;
		}
		
		/// <summary>
		/// copy ctor for V2DObject
		/// </summary>
		/// <param name="source"></param>
		public V2DObject(V2DObject source)
		{				
			// Owner and tag are shared by reference with the source, not copied.
			this.owner = source.owner;
			this.behaviorFlags = source.behaviorFlags;
			this.drawingPriority = source.drawingPriority;
			this.tag = source.tag;
		}

		// deserialize ctor
		protected V2DObject(SerializationInfo info, StreamingContext context)
		{
			// Owner and tag are not serialized; after loading they are null until they are set
			// again.
			owner = null;
			behaviorFlags = (V2DObjectBehaviorFlags)info.GetValue("BehaviorFlags", typeof(V2DObjectBehaviorFlags));
			drawingPriority = (int)info.GetValue("DrawingPriority", typeof(int));
			tag = null;
		}

		/// <summary>
		/// Snaps the nearest object point.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="point">The point.</param>
		/// <param name="rayDir">The ray dir.</param>
		/// <param name="snapRadius">The snap radius.</param>
		/// <param name="distance">The distance.</param>
		/// <param name="minLambda">The min lambda.</param>
		/// <param name="snapPoint">The snap point.</param>
		/// <param name="tol">The tol.</param>
		/// <returns></returns>
		public virtual bool SnapNearestObjPoint(ViewMap2D viewMap, Vector2 point, Vector2 rayDir,
			double snapRadius, out double distance, out double minLambda, 
			Vector2 snapPoint, double tol)
		{		
			// Both outputs start at MaxValue, meaning nothing has been found yet; the return test
			// below checks for this.
			minLambda = double.MaxValue;
			distance = double.MaxValue;
			
			// The direction is normalized before the ray is built, so lambda along the ray is in
			// world units. The returned length is not used.
			double length = rayDir.Normalize();
			// Note that rayDir is changed in place by Normalize.
			Line2 ray = new Line2(point, point + rayDir);

			// GetLines may return null for hidden objects; they are then treated as having no
			// points.
			Line2List lines = GetLines();
			
			// Get the vector list
			Vector2List points = new Vector2List();
			
			if (lines != null)
			{
				ILine2Enumerator enumerator = lines.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						Line2 line = enumerator.Current;
						points.Add(line.p1);
						points.Add(line.p2);
					}
				}
				finally
				{
					IDisposable disposable = enumerator as IDisposable;
					if (disposable != null)
						disposable.Dispose();
				}
			}
			
			// Now do the same as if we have lines.
			SnapNearestObjPointFromPoints(viewMap, points.ToArray(),
				snapRadius, ref distance, ref minLambda, snapPoint, tol, ray);
			// The check is against half of MaxValue rather than equality, so any distance that was
			// actually assigned counts as a hit.
			return  distance < double.MaxValue / 2.0;
		}

		/// <summary>
		/// Snaps nearest part of the lines to to a point.
		/// </summary>
		/// <param name="lines">The lines.</param>
		/// <param name="snapRadius">snapping range in world coords</param>
		/// <param name="distance">
		/// Overall minimal distance.  Send in a very large value to start.
		/// </param>
		/// <param name="minLambda">
		/// Overall minimal lambda distance from the point.  Send in as large a value
		/// as possible.
		/// </param>
		/// <param name="snapPoint">The returned snap point.</param>
		/// <param name="tol">Scene zoom dependent value to test the composite points as
		/// very close to one another.</param>
		/// <param name="ray">A ray from the source point.</param>
		protected static void  SnapNearestObjPointFromLines(Line2List lines, double snapRadius,
			ref double distance, ref double minLambda, Vector2 snapPoint, double tol, Line2 ray)
		{
			
			ILine2Enumerator enumerator = lines.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Line2 currLine = enumerator.Current;
					Vector2[] currPts = new Vector2[2];
					
					currPts[0] = currLine.p1;
					currPts[1] = currLine.p2;
					
					for (int i=0; i<2; i++)
					{
						// This is the distance at right angles from the ray's line to the
						// endpoint. Only endpoints within snapRadius are considered.
						double perDist = Math.Abs(ray.GetDistanceTo(currPts[i]));
						if (perDist < snapRadius)
						{
							// Points whose distances from the ray differ by less than tol count as
							// tied. The one with the smaller lambda, closer along the ray to its
							// start, wins.
							if (Math.Abs(perDist - distance) < tol)
							{
								double lambda = Math.Abs(Vector2.CalcLambdaPlumb(
									currPts[i], ray.p1, ray.p2));
								
								if (Math.Abs(lambda) < minLambda)
								{
									// In the tie case distance takes the perpendicular distance too;
									// later comparisons against distance use that value.
									distance = perDist;
									minLambda = Math.Abs(lambda);
									snapPoint.CopyValuesFrom(currPts[i]);
								}
							}
							else if (perDist < distance)
							{
								distance = perDist;
								minLambda = Math.Abs(Vector2.CalcLambdaPlumb(currPts[i], ray.p1, ray.p2));
								snapPoint.CopyValuesFrom(currPts[i]);
							}							
						}
					}
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
		}

		/// <summary>
		/// Snaps nearest part of the points to to a point.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="pts">The Points.</param>
		/// <param name="snapRadius">snapping range in world coords</param>
		/// <param name="distance">
		/// Overall minimal distance.  Send in a very large value to start.
		/// </param>
		/// <param name="minLambda">
		/// Overall minimal lambda distance from the point.  Send in as large a value
		/// as possible.
		/// </param>
		/// <param name="snapPoint">The returned snap point.</param>
		/// <param name="tol">Scene zoom dependent value to test the composite points as
		/// very close to one another.</param>
		/// <param name="ray">A ray from the source point.</param>
		protected static void SnapNearestObjPointFromPoints(ViewMap2D viewMap, Vector2[] pts, 
			double snapRadius,
			ref double distance, ref double minLambda, Vector2 snapPoint, double tol, Line2 ray)
		{
			// We must exclude all of the points outside the
			// visible area 
			Vector2 viewMinMan, viewMaxMan;
			// Points outside the visible viewport are ignored, so nothing off-screen can be
			// snapped to.
			viewMap.ViewPortViewManC(out viewMinMan, out viewMaxMan);

			foreach (Vector2 currPt in pts)
			{
				// skip all points outside the box
				if (currPt.x < viewMinMan.x)
					continue;
				if (currPt.y < viewMinMan.y)
					continue;
				if (currPt.x > viewMaxMan.x)
					continue;
				if (currPt.y > viewMaxMan.y)
					continue;

				double perDist = Math.Abs(ray.GetDistanceTo(currPt));

				if (perDist < snapRadius)
				{
					// Same tie rule as SnapNearestObjPointFromLines: within tol, the smaller
					// lambda along the ray wins.
					if (Math.Abs(perDist - distance) < tol)
					{
						double lambda = Math.Abs(Vector2.CalcLambdaPlumb(
							currPt, ray.p1, ray.p2));
							
						if (Math.Abs(lambda) < minLambda)
						{
							// distance takes the perpendicular distance here; this affects the
							// next tie test.
							distance = perDist;
							minLambda = Math.Abs(lambda);
							snapPoint.CopyValuesFrom(currPt);
						}
					}
					else if (perDist < distance)
					{
						distance = perDist;
						minLambda = Math.Abs(Vector2.CalcLambdaPlumb(currPt, ray.p1, ray.p2));
						snapPoint.CopyValuesFrom(currPt);
					}							
				}
			}
		}
	
		#region properties
		/// <summary>
		/// Gets or sets the line properties; objects drawn without lines have none (null).
		/// </summary>
		public virtual LineProperties LineProps
		{
			get { return null; }
			set { }
		}

		/// <summary>
		/// Gets or sets the fill properties; objects drawn without a fill have none (null).
		/// </summary>
		public virtual FillProperties FillProps
		{
			get { return null; }
			set { }
		}

		/// <summary>
		/// Gets or sets the owner.
		/// </summary>
		/// <value>The owner.</value>
		public virtual BaseObject Owner
		{
			get { return owner; }
			set { owner = value; }
		}

		/// <summary>
		/// Gets or sets the drawing priority.
		/// </summary>
		/// <value>The drawing priority.</value>
		/// <remarks>
		/// Objects with higher priority will be drawn after lower priority objects.
		/// Valid range: 0-20
		/// </remarks>		
		public virtual int DrawingPriority
		{
			get { return drawingPriority; }
			set 
			{ 
				// Values are clamped to 0..20 rather than rejected, e.g. 25 is stored as 20 and -3
				// as 0.
				if (value < 0)
					drawingPriority = 0;
				else if (value > 20)
					drawingPriority = 20;
				else
					drawingPriority = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="V2DObject"/> is visible.
		/// </summary>
		/// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
		public virtual bool Visible
		{
			// Each flag property reads and writes a single bit of behaviorFlags and leaves the
			// other bits as they are. Displayable, VisibleInLinework and VisisbleInFill are the names under which the
			// roof's and the supports' plan drawings and the floor slabs set it, ObofResponsibleForDrawing the one of
			// the walls' plan drawing, XY the one of the thermal bridge's material areas and labels, VisibleChangable the
			// one of the stairs' and ceiling holes' plan drawings, UserEditable the one of the layer preview's lines,
			// PreviewAndDeleteWhenReady the one of the quantities visualizer's areas, lengths and labels.
			get { return (behaviorFlags & (V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.UserEditable | V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady)) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.Visible;
				else
					behaviorFlags &= ~(V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.UserEditable | V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady);
			}
		}						

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="V2DObject"/> is selectable.
		/// </summary>
		/// <value><c>true</c> if selectable; otherwise, <c>false</c>.</value>
		public virtual bool Selectable
		{
			// IsSelectable and CanBeSelected are the names under which roof tiles, the quantity survey's roof areas
			// and window constructions set it.
			get { return (behaviorFlags & (V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.IsSelectable | V2DObjectBehaviorFlags.CanBeSelected)) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.Selectable;
				else
					behaviorFlags &= ~(V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.IsSelectable | V2DObjectBehaviorFlags.CanBeSelected);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether not to save this instance to the
		/// symbol as a BaseObject. The object itsself is not restricted by this.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if do not save to symbol; otherwise, <c>false</c>.
		/// </value>
		public virtual bool DontSaveToSymbol
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.DontSaveToSymbol) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.DontSaveToSymbol;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.DontSaveToSymbol;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this object is snap able.
		/// </summary>
		/// <value><c>true</c> if snapable; otherwise, <c>false</c>.</value>
		public virtual bool Snapable
		{
			// Snappable and SnapAllowed are the names under which roofs, solar areas, thermal bridge details and
			// the DXF import set it.
			get { return (behaviorFlags & (V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.Snappable | V2DObjectBehaviorFlags.SnapAllowed)) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.Snapable;
				else
					behaviorFlags &= ~(V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.Snappable | V2DObjectBehaviorFlags.SnapAllowed);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="V2DObject"/> is support object.
		/// </summary>
		/// <value><c>true</c> if support object; otherwise, <c>false</c>.</value>
		public virtual bool SupportObject
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.SupportObject) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.SupportObject;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.SupportObject;
			}
		}								

		/// <summary>
		/// Gets or sets a value indicating whether this instance is infinite.
		/// Used for example for "construction lines".
		/// </summary>
		/// <value><c>true</c> if infinite; otherwise, <c>false</c>.</value>
		public virtual bool Infinite
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.Infinite) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.Infinite;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.Infinite;
			}
		}				

		/// <summary>
		/// Gets or sets a value indicating whether to draw this <see cref="V2DObject"/> only if it is selected.
		/// </summary>
		/// <value>
		/// <c>true</c> if drawn only if selected; otherwise, <c>false</c>.
		/// </value>
		public virtual bool DrawSelectedOnly
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.DrawSelectedOnly) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.DrawSelectedOnly;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.DrawSelectedOnly;
			}
		}																				

		/// <summary>
		/// Gets or sets a value indicating whether draw highlighted only.
		/// </summary>
		/// <value>
		///  if draw highlighted only; otherwise, <c>false</c>.
		/// </value>
		public virtual bool DrawHighlightedOnly
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.DrawHighlightedOnly) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.DrawHighlightedOnly;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.DrawHighlightedOnly;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether not to support this instance when calculating cursor lines.
		/// </summary>
		/// <value><c>true</c> if do not support; otherwise, <c>false</c>.</value>
		public virtual bool DontCursorLines
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.DontCursorLines) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.DontCursorLines;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.DontCursorLines;
			}
		}											

		/// <summary>
		/// Gets or sets a value indicating whether to draw always in normal
		/// </summary>
		/// <value><c>true</c> if draw always normal; otherwise, <c>false</c>.</value>
		public virtual bool DrawAlwaysNormal
		{
			get { return (behaviorFlags & V2DObjectBehaviorFlags.DrawAlwaysNormal) != 0; }
			set 
			{
				if (value)
					behaviorFlags |= V2DObjectBehaviorFlags.DrawAlwaysNormal;
				else
					behaviorFlags &= ~V2DObjectBehaviorFlags.DrawAlwaysNormal;
			}
		}					

		/// <summary>
		/// Gets or sets a user defined value.
		/// </summary>
		/// <value>The user value.</value>
		public virtual object Tag
		{
			get { return tag; }
			set { tag = value; }
		}				
		#endregion
		#region operators

		/// <summary>
		/// These compare the object's own DrawingPriority, while V2DObjectComparer compares the
		/// owners' priorities. Either operand being null throws.
		/// </summary>
		public static bool operator >(V2DObject vl, V2DObject vr)
		{
			return vl.DrawingPriority > vr.DrawingPriority;
		}

		public static bool operator <(V2DObject vl, V2DObject vr)
		{
			return vl.DrawingPriority < vr.DrawingPriority;
		}

		public static bool operator >=(V2DObject vl, V2DObject vr)
		{
			return vl.DrawingPriority >= vr.DrawingPriority;
		}

		public static bool operator <=(V2DObject vl, V2DObject vr)
		{
			return vl.DrawingPriority <= vr.DrawingPriority;
		}

		#endregion		
		#region ISerializable interface

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// These keys must match those read in the deserialization constructor.
			info.AddValue("BehaviorFlags", behaviorFlags);
			info.AddValue("DrawingPriority", drawingPriority);
		}

		#endregion
	}

	#region V2DObjectComparer

	/// <summary>
	/// Predicate to compare drawing priority of V2DObject's
	/// </summary>
	public class V2DObjectComparer : IComparer
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="V2DObjectComparer"/> class.
		/// </summary>
		public V2DObjectComparer()
		{
		}

		public int Compare(Object obj1, Object obj2)
		{
			// Only V2DObject instances are accepted; anything else, including null, throws.
			if ( ! (obj1 is V2DObject ) )
				throw new BaseArgumentException("Invalid object","obj1");
			if ( ! (obj2 is V2DObject ) )
				throw new BaseArgumentException("Invalid object","obj2");

			BaseObject owner1 = ((V2DObject)obj1).Owner;
			BaseObject owner2 = ((V2DObject)obj2).Owner;

			// The sort uses the owner's priority, not the object's own. Every object must have a
			// non-null Owner or this throws.
			if (owner1.DrawingPriority < owner2.DrawingPriority)
				return -1;
			else if (owner1.DrawingPriority > owner2.DrawingPriority)
				return 1;
			else
				return 0;
		}  
	};		
	#endregion
}
