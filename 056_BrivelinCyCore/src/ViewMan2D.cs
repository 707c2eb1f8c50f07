using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;


namespace Torvolio.CyCore
{
	/// <summary>
	/// A 2D ViewManager, responsible for the 2D representation in the view.
	/// </summary>
	[Serializable]
	public class ViewMan2D : Torvolio.CyCore.ViewManGeo, Torvolio.CyCore.V2D.IV2DMan
	{
		///////////////////////////
		// embedded types

		/// <summary>
		/// Flags that indicate the mesh object's display
		/// representations
		/// </summary>
		[Flags]
		public enum Representation2D : uint
		{
			MeshObjectsExact = 1,
			MeshObjectsContour = 2,
			HiddenLineSection = 4,
			SchemaAndDrawing = 8,
			// named by the symbol converter (053 ReplacementHandler.cs)
			UnScaled = 16,
			// the plan frames' names (061 BPlanChild2D.cs): 002 MDIParent.ViewsAndUndoLists.cs and 065 MDIParent.ViewsAndUndoLists.cs set the same
			// view properties (Exact3DObjects, Contour3DObjects, SectionHiddenLine) from the bits 1, 2 and 4
			Exact3D = MeshObjectsExact,
			Contour3D = MeshObjectsContour,
			SectionHiddenLines = HiddenLineSection
		}


		////////////////////////
		// data members

		/// <summary>
		/// Default value for scale attribute.
		/// </summary>
		public const double DefaultScale = 50.0;

		/// <summary>
		/// The transformation from world coordinates to view manager coordinates.
		/// </summary>
		protected Matrix4 matrixWC_ViewManC;

		/// <summary>
		/// The transformation from view manager coordinates to world coordinates.
		/// </summary>
		protected Matrix4 matrixViewManC_WC;

		/// <summary>
		/// The 2D view scale.
		/// </summary>
		protected double scale;

		/// <summary>
		/// The representation flags.
		/// </summary>
		private Representation2D reprFlags;

		/// <summary>
		/// The data structure to hold the view objects.
		/// </summary>
		protected BaseObjectV2DObjectListDictionary baseObjV2dObjListDict =
				new BaseObjectV2DObjectListDictionary(
				new BaseObjectDrawingPriorityComparer());

		/// <summary>
		/// Flag for accumulating changes.
		/// </summary>
		protected bool accumulateUpdates = true;

		/// <summary>
		/// The list of invalidation rectangles.
		/// </summary>
		protected V2DBoundingBoxCollList invalidationRects = new V2DBoundingBoxCollList();


		////////////////////////
		// constructors

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="doc">The view manager doc.</param>
		/// <param name="viewTrans">The matrix to transform view manager coordintes
		/// into world coordinates.</param>
		public ViewMan2D(Document doc, Matrix4 viewTrans) : base(doc)
		{
			if (viewTrans == null)
			{
				matrixViewManC_WC = new Matrix4(Matrix4.identityMatrix);
			}
			else
			{
				matrixViewManC_WC = new Matrix4(viewTrans);
			}

			// The inverse is always derived from the view-to-world matrix, never stored
			// separately, so both stay consistent; the copy constructor copies both and
			// deserialization recomputes it.
			matrixWC_ViewManC = new Matrix4(matrixViewManC_WC.Inverse());

			scale = DefaultScale;

			// Contour representation is on by default; its value is OR-ed into the flags, which
			// start at zero.
			reprFlags |= Representation2D.MeshObjectsContour;
		}


		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">The source instance to copy from.</param>
		public ViewMan2D(ViewMan2D source) : base(source)
		{
			matrixViewManC_WC = new Matrix4(source.matrixViewManC_WC);
			matrixWC_ViewManC = new Matrix4(source.matrixWC_ViewManC);

			// view data
			scale = source.scale;
			reprFlags = source.reprFlags;
		}


		/// <summary>
		/// Deserialization Constructor.
		/// </summary>
		/// <param name="info">Serialization Data.</param>
		/// <param name="context">Serialization Context.</param>
		protected ViewMan2D(SerializationInfo info, StreamingContext context)
				: base(info, context)
		{
			// Only the view-to-world matrix is stored; the inverse is rebuilt below, so the two
			// cannot get out of step in stored data.
			scale = (double)info.GetValue(A.PP.L(11818), typeof(double));
			matrixViewManC_WC = (Matrix4)info.GetValue(A.PP.L(11829), typeof(Matrix4));
			reprFlags = (Representation2D)info.GetValue(A.PP.L(11864), typeof(Representation2D));
	
			matrixWC_ViewManC = new Matrix4(matrixViewManC_WC.Inverse());
		}


		///////////////////////////
		// properties

		/// <summary>
		/// Gets the dictionary containing the V2D objects.
		/// </summary>
		public BaseObjectV2DObjectListDictionary ObjectV2DDictionary
		{
			get
			{
				return this.baseObjV2dObjListDict;
			}
		} // ObjectV2DDictionary


		/// <summary>
		/// The foils in the order they are printed when <see cref="UsePrintingSequence"/> is set
		/// (null: the view's own order).
		/// </summary>
		public List<BFoil> PrintFoilSequence { get; set; }

		/// <summary>
		/// Whether printing follows <see cref="PrintFoilSequence"/>.
		/// </summary>
		public bool UsePrintingSequence { get; set; }

		/// <summary>
		/// Gets and sets the view's scale.
		/// </summary>
		public Double Scale
		{
			get
			{
				return scale;
			}
			set
			{
				scale = value;
			}
		} // Scale


		/// <summary>
		/// Gets and sets the representation flags.
		/// </summary>
		public Representation2D RepresentationFlags
		{
			get
			{
				return reprFlags;
			}
			set
			{
				// Rebuilding every mesh representation is costly, so it runs only when the flags
				// actually change.
				if (reprFlags != value)
				{
					reprFlags = value;
					AdjustToRepresentationFlags();
				}
			}
		} // Representation


		/// <summary>
		/// Calculates the current view plane
		/// </summary>
		public Plane ViewPlane
		{
			get
			{
				Vector3 origin = this.matrixViewManC_WC.Origin;
				Vector3 normal = this.matrixViewManC_WC.ZAxis;
				// The Z axis of the transform may be scaled, so it is normalized to give a unit
				// plane normal.
				double length = normal.Normalize();

				return new Plane(normal, origin);
			}
		} // ViewPlane


		/// <summary>
		/// Gets the transformation from view manager coordinates to world coordinates.
		/// </summary>
		public Matrix4 Transform
		{
			get { return matrixViewManC_WC; }
		} // Transform


		///////////////////////////
		// methods

		/// <summary>
		/// Transforms the world coordinate WCS point into the view manager point ViewManC. 
		/// </summary>
		/// <param name="worldPoint">The point in world coordinates.</param>
		/// <returns>The point in view manager coordinates.</returns>
		public virtual Vector3 WCtoViewManC(Vector3 worldPoint)
		{
			Vector3 result = new Vector3(worldPoint);
			result.Transform(matrixWC_ViewManC);

			return result;
		} // WCtoViewManC


		/// <summary>
		/// Transforms the world coordinate WCS line into the view manager coordinate ViewManC line.
		/// </summary>
		/// <param name="worldLine">The line in world coordinates.</param>
		/// <returns>A new instance of Line3, which is in view manager coordinates.</returns>
		public virtual Line3 WCtoViewManC(Line3 worldLine)
		{
			return new Line3(WCtoViewManC(worldLine.p1), 
					WCtoViewManC(worldLine.p2));
		} // WCtoViewManC


		/// <summary>
		/// Transforms the world coordinate WCS clodernd poly into the view manager coordinate ViewManC poly.
		/// </summary>
		/// <param name="worldPoly">The poly in world coordinates.</param>
		/// <returns>A new instance of Poly3, which is in view manager coordinates.</returns>
		public virtual Poly3 WCtoViewManC(Poly3 worldPoly)
		{
			Poly3 result = new Poly3();
			result.Closed = worldPoly.Closed;

			foreach (Vector3 point in worldPoly.Points)
			{
				result.Points.Add(WCtoViewManC(point));
			}

			return result;
		} // WCtoViewManC


		/// <summary>
		/// Transforms the view manager coordinate ViewManC point into the world coordinate WCS point. 
		/// </summary>
		/// <param name="viewManPoint">The point in view manager coordinates.</param>
		/// <returns>The point in world coordinates.</returns>
		public virtual Vector3 ViewManCtoWC(Vector3 viewManPoint)
		{
			Vector3 result = new Vector3(viewManPoint);
			result.Transform(matrixViewManC_WC);

			return result;
		} // ViewManCtoWC


		/// <summary>
		/// Transforms the view manager coordinate ViewManC line into the world coordinate WCS line.
		/// </summary>
		/// <param name="viewManLine">The line in view manager coordinates.</param>
		/// <returns>The transformed line.</returns>
		public virtual Line3 ViewManCtoWC(Line3 viewManLine)
		{
			// Only the copy's endpoints are transformed; this assumes Line3's copy constructor
			// gives it its own endpoints, so the input line keeps its coordinates.
			Line3 result = new Line3(viewManLine);
			result.p1.Transform(matrixViewManC_WC);
			result.p2.Transform(matrixViewManC_WC);

			return result;
		} // ViewManCtoWC


		/// <summary>
		/// Transforms the view manager coordinate ViewManC poly into the world coordinate WCS poly.
		/// </summary>
		/// <param name="viewManPoly">The poly in view manager coordinates.</param>
		/// <returns>The transformed poly.</returns>
		public virtual Poly3 ViewManCtoWC(Poly3 viewManPoly)
		{
			Poly3 result = new Poly3(viewManPoly);

			foreach (Vector3 point in result.Points)
			{
				// The points are transformed in place on the copy; this assumes Poly3's copy
				// constructor gives it its own points, separate from the input polygon.
				point.Transform(matrixViewManC_WC);
			}

			return result;
		} // ViewManCtoWC


		/// <summary>
		/// Insert a object's first view representation (maybe more than one), triggerd by the insert event.
		/// </summary>
		/// <param name="baseObject">Reference to the object which shall insert its newly created 
		/// 2D-representation(s).</param>
		public override void InsertRepresentation(BaseObject baseObject)
		{
			if (IsObjectVisible(baseObject))
			{
				baseObject.Insert2DRep(this);

				// Adjust custom point dragging representation
				RefreshDragPoints(baseObject);
			}
		} // InsertRepresentation


		/// <summary>
		/// Remove a base object
		/// </summary>
		/// <param name="baseObject"></param>
		/// <param name="updateOnly">If true, set the object to "dirty" so it is removed on the next view update</param>
		public override void RemoveBaseObject(BaseObject baseObject, bool updateOnly)
		{
			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];

			if (v2dObjectList != null)
			{
				baseObjV2dObjListDict.Remove(baseObject);

				// The bounding box must be taken before Clear, while the list still holds the
				// shapes, so the area they covered gets repainted.
				if (accumulateUpdates)
				{
					V2DBoundingBox boundingBox = v2dObjectList.GetDrawingRect(this, null);
						// No view map needed for 3D geometry

					int boundingBoxListPos = this.invalidationRects.Add(boundingBox);

					v2dObjectList.Clear();
				}
			}
		} // RemoveBaseObject


		/// <summary>
		/// Returns a list of all consistent draggable V2DPoints for a specific BaseObject 
		/// </summary>
		/// <param name="baseObject"></param>
		/// <returns></returns>
		public List<V2DDragPoint> GetV2dDragObjectList(BaseObject baseObject)
		{
			List<V2DDragPoint> result = new List<V2DDragPoint>();

			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
			if (v2dObjectList != null)
			{
				foreach (V2DObject v2dObject in v2dObjectList)
				{
					if (v2dObject is V2DDragPoint)
					{
						result.Add((V2DDragPoint)v2dObject);
					}
				}
			}

			return result;
		} // GetV2dDragObjectList


		/// <summary>
		/// Remove V2DRepresentation
		/// </summary>
		/// <param name="baseObject">The base object. Required to get updated</param>
		/// <param name="tl">If this object is no-null the type of the V2DObject is used to filter</param>
		public override void RemoveRepresentation(BaseObject baseObject, List<Type> tl)
		{
			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];

			if (v2dObjectList != null)
			{
				// The box is taken before the removal as well, so it also covers the removed
				// shapes.
				V2DBoundingBox boundingBoxBefore = v2dObjectList.GetDrawingRect(this, null);

				if (tl != null)
				{
					V2DObjectList deleteList = new V2DObjectList();

					// Types are matched exactly with GetType, so subclasses of a listed type are
					// not removed. The matches are collected first, because removing them while
					// enumerating the list would invalidate the enumerator.
					foreach (Type type in tl)
					{
						foreach (V2DObject v2dObject in v2dObjectList)
						{
							if (v2dObject.GetType() == type)
							{
								deleteList.Add(v2dObject);
							}
						}
					}

					foreach (V2DObject deleteItem in deleteList)
					{
						v2dObjectList.Remove(deleteItem);
					}
				}
				else
				{   // no type filter: remove all representations
					v2dObjectList.Clear();
				}
				
				// Here the box is taken before the removal, so it covers the removed and the
				// remaining shapes of the list.
				if (accumulateUpdates)
				{
					V2DBoundingBox boundingBox = boundingBoxBefore; // No view map needed for 3D geometry

					int boundingBoxListPos = this.invalidationRects.Add(boundingBox);
				}
			}
		} // RemoveRepresentation


		/// <summary>
		/// Disables this ViewManager and its V2DObjects.
		/// </summary>
		/// <param name="accumulateUpdates">Flag for accumulating updates</param>
		/// <returns>True if the state of this ViewManager was changed, false otherwise</returns>
		public override bool Disable(bool accumulateUpdates)
		{
			// Only the first Disable after an enabled state records the accumulate flag; later
			// calls leave it as it was and return false.
			if (viewManagerEnabled)
			{
				viewManagerEnabled = false;
				this.accumulateUpdates = accumulateUpdates;

				return true;
			}

			return false;
		} // Disable


		/// <summary>
		/// Enables this ViewManager and its V2DObjects.
		/// </summary>
		/// <param name="immediateUpdate">Flag for immediate update</param>
		public override void Enable(bool immediateUpdate)
		{
			if (!viewManagerEnabled)
			{
				viewManagerEnabled = true;

				// The queued rectangles are replayed on every 2D view map and then cleared. An
				// immediate full update happens only when nothing was queued.
				if (invalidationRects.Count > 0)
				{
					// Update the all views to enable all changes during the last
					// accumulate updates run

					ViewMap2D viewMap2D;
					IIViewMapEnumerator viewMapEnumerator = GetEnumerator();

					while (viewMapEnumerator.MoveNext())
					{
						viewMap2D = viewMapEnumerator.Current as ViewMap2D;
						if (viewMap2D != null)
						{
							IV2DBoundingBoxEnumerator invalidationRectsEnur =
									this.invalidationRects.GetEnumerator();
							while (invalidationRectsEnur.MoveNext())
							{
								V2DBoundingBox invalidationRectsBBox = invalidationRectsEnur.Current;
								// An empty box stands for an area that cannot be bounded, so the
								// whole control is invalidated and the rest of the queue is
								// skipped for this view map.
								if (invalidationRectsBBox.IsEmpty)
								{
									if (viewMap2D.ViewControl != null)
									{
										viewMap2D.ViewControl.Invalidate();
										break;
									}
								}
								// When b_ is null the empty box is passed on to InvalidateRect
								// like any other rectangle.
								viewMap2D.InvalidateRect(invalidationRectsBBox, true, false);
							}
						}
					}
					invalidationRects.Clear();
				}
				else
				{
					if (immediateUpdate)
						UpdateAllViews(ViewUpdateReason.InvalidateView, null);
				}
			}
		} // Enable


		/// <summary>
		/// Create a 2d view map
		/// may be called for 2d other than the 'native' 2d view manager set
		/// and for 3d-views using 2d-based ViewManagers
		/// </summary>
		/// <param name="view">The view reference.</param>
		public override IViewMap CreateViewMap(IView view)
		{
			if (view == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11011));
			}

			return new ViewMap2D(view, this);
		} // CreateViewMap

		
		/// <summary>
		/// Selects object by point.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point (in view manager coordinates).</param>
		/// <param name="selectedObjects">The objects selected.</param>
		/// <param name="selectionRadius">The radius around the point to consider objects as selected.</param>
		public virtual bool SelectByPoint(ViewMap2D viewMap,
				Vector2 point, SelectionList selectedObjects,
				double selectionRadius)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (point == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11020));
			}

			if (selectedObjects == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11031));
			}


			ObjectDetectionArgs odArgs = new ObjectDetectionArgs(
				Application.Settings.Selection.SelectableObjectsList);
			odArgs.ActiveFoil = viewMap.ActiveFoil;
			odArgs.UpdateHitRadius(viewMap);
			// The hit radius comes from the view map, so the pick tolerance follows the current
			// zoom.
			BaseObjectCollList searchResult = ObjectsUnderCursor(point, odArgs);
			if (searchResult == null)
			{
				return false;
			}

			foreach (IBaseObject iBaseObject in searchResult)
			{
				// Every object under the point is selected, not only the one on top.
				Selection selection = new Selection((BaseObject)iBaseObject, 0.0);
				int index = selectedObjects.Add(selection);
			}

			// Objects are appended to the caller's selection list without clearing it first.
			return searchResult.Count > 0;
		} // SelectByPoint


		/// <summary>
		/// Selects the objects by rectangle.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="selectionRect">The rectangle (in view manager
		/// coordinates) to determine the objects that shall be selected.</param>
		/// <param name="selectedObjects">The objects selected.</param>
		public virtual bool SelectByRect(ViewMap2D viewMap,
				BBox2 selectionRect, SelectionList selectedObjects)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (selectionRect == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11062));
			}

			if (selectedObjects == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11031));
			}


			bool retVal = false;

			AppSettings appSettings = Application.Settings;

			ObjectDetectionArgs odArgs = new ObjectDetectionArgs(
				Application.Settings.Selection.SelectableObjectsList);
			odArgs.ActiveFoil = viewMap.ActiveFoil;
			odArgs.UpdateHitRadius(viewMap);

			BaseObjectV2DObjectListDictionary objectV2DDictionary = this.ObjectV2DDictionary;
			IBaseObjectV2DObjectListEnumerator objV2DListEnur = objectV2DDictionary.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				BaseObject baseObject = objV2DListPair.Key;

				if (odArgs.Matches(baseObject))
				{
					Poly2 poly2 = baseObject.GetPoly2D(this);
					if (poly2 != null)
					{
						// Open polylines are widened by the hit radius, so a frame can also catch
						// thin lines.
						if (!poly2.Closed)
						{
							poly2 = poly2.CreateBoundingPolygon(odArgs.HitRadius);
						}

						// Any other frame selection mode selects nothing.
						if (appSettings.Selection.FrameSelection ==
								SelectionSettings.FrameSelectionType.HitByFrame)
						{
							if (poly2.GetBBox().Intersect(selectionRect))
							{
								Selection selection = new Selection(baseObject, 0.0);
								int index = selectedObjects.Add(selection);
								retVal = true;
							}
						}
						else if (appSettings.Selection.FrameSelection ==
								SelectionSettings.FrameSelectionType.InsideFrame)
						{
							if (poly2.IsInside(selectionRect))
							{
								Selection selection = new Selection(baseObject, 0.0);
								int index = selectedObjects.Add(selection);
								retVal = true;
							}
						}
					}
				}
			}

			return retVal;
		} // SelectByRect


		/// <summary>
		/// Mark the object as selected-
		/// </summary>
		/// <param name="baseObject">The object.</param>
		/// <exception cref="BaseArgumentNullException">baseObject is null.</exception>
		public override void SelectObject(BaseObject baseObject)
		{
			// Update object state
			UpdateObjectState(baseObject);
		} // SelectObject


		/// <summary>
		/// Mark the object as unselected-
		/// </summary>
		/// <param name="baseObject">The object.</param>
		/// <exception cref="BaseArgumentNullException">baseObject is null.</exception>
		public override void DeselectObject(BaseObject baseObject)
		{
			// Update object state
			UpdateObjectState(baseObject);
		} // DeselectObject


		/// <summary>
		/// Updates a objects representation to display its current state. 
		/// Invalidate it on screen to update the view.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <exception cref="BaseArgumentNullException">baseObject is null.</exception>
		public virtual void UpdateObjectState(BaseObject baseObject)
		{
			// set the visualization state of the 2D representation
			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
			if (v2dObjectList == null)
			{
				return;
			}

			if (accumulateUpdates)
			{
				V2DBoundingBox boundingBox = v2dObjectList.GetDrawingRect(this, null);

				this.invalidationRects.Add(boundingBox);
			}
		} // UpdateObjectState


		/// <summary>
		/// Returns a list of Objects under the given point. 
		/// Returns null, if there are no Objects under the given point.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point in device coordinates.</param>
		/// <param name="args">Custom settings to filter the objects getting returned</param>
		/// <returns>The list of objects under the cursor point.</returns>
		public virtual
		BaseObjectCollList ObjectsUnderCursor(ViewMap2D viewMap, Point point, 
				ObjectDetectionArgs args)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (args == null)
			{
				args = new ObjectDetectionArgs();
			}
			args.UpdateHitRadius(viewMap);

			Vector2 pointViewManC = viewMap.DCtoViewManC(point);

			return ObjectsUnderCursor(pointViewManC, args);
		} // ObjectsUnderCursor


		/// <summary>
		/// Returns a list of Objects under the given point. 
		/// Returns null, if there are no Objects under the given point.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point in world coordinates.</param>
		/// <param name="args">Custom settings to filter the objects getting returned</param>
		/// <returns>The list of objects under the cursor point.</returns>
		public virtual
		BaseObjectCollList ObjectsUnderCursor(ViewMap2D viewMap, Vector3 point, 
				ObjectDetectionArgs args)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (args == null)
			{
				args = new ObjectDetectionArgs();
			}
			args.UpdateHitRadius(viewMap);

			Vector2 pointViewManC = viewMap.L(point);

			return ObjectsUnderCursor(pointViewManC, args);
		} // ObjectsUnderCursor


		/// <summary>
		/// Returns an object under the given poin.Null, if there isnt an Object under the given point.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point in device coordinates.</param>
		/// <param name="args">Custom settings to filter the objects gettingr eturned</param>
		/// <returns></returns>
		public virtual
		IBaseObject ObjectUnderCursor(ViewMap2D viewMap, Point point, ObjectDetectionArgs args)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (args == null)
			{
				args = new ObjectDetectionArgs();
			}
			args.UpdateHitRadius(viewMap);

			Vector2 pointViewManC = viewMap.DCtoViewManC(point);

			return ObjectUnderCursor(pointViewManC, args);
		} // ObjectUnderCursor


		/// <summary>
		/// Returns an object under the given point. 
		/// Returns null, if there is no Object under the given point.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point in world coordinates.</param>
		/// <param name="args">Custom settings to filter the objects getting returned</param>
		/// <returns></returns>
		public virtual
		IBaseObject ObjectUnderCursor(ViewMap2D viewMap, Vector3 point, ObjectDetectionArgs args)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (args == null)
			{
				args = new ObjectDetectionArgs();
			}
			args.UpdateHitRadius(viewMap);

			Vector2 pointViewManC = viewMap.L(point);

			return ObjectUnderCursor(pointViewManC, args);
		} // ObjectUnderCursor


		/// <summary>
		/// Determines all BaseObjects which may be intersected by the passed Line.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="line">The line in world coordinates</param>
		/// <param name="filterType"></param>
		public virtual BaseObjectCollList ObjectsIntersectedByLine(ViewMap2D viewMap, 
				Line3 line, System.Type filterType)
		{
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (line == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11089));
			}

			Vector2 p1 = viewMap.L(line.p1);
			Vector2 p2 = viewMap.L(line.p2);

			Line2 lineVM = new Line2(p1, p2);

			return ObjectsIntersectedByLine(lineVM, filterType);
		} // ObjectsIntersectedByLine


		/// <summary>
		/// Returns the Index of AnchorPoint at given point, else -1
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="baseObject">Object implicitly needed, because Point may be
		/// close to an anchorPoint of more than one Object</param>
		/// <param name="point">Point, which is evaluated, whether there is an Anchorpoint
		/// close enough below or not, in WC</param>
		/// <returns></returns>
		public virtual int GetAnchorPointIndex(ViewMap2D viewMap, BaseObject baseObject,
				Vector3 point)
		{ 
			if (viewMap == null)
			{
				throw new BaseArgumentNullException(A.PP.L(7314));
			}

			if (baseObject == null)
			{
				throw new BaseArgumentNullException(A.PP.L(4267));
			}

			if (point == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11020));
			}
						
			if (!(baseObject is IAnchorPointsProvider))
			{
				return -1;
			}

			IAnchorPointsProvider anchorPointsProvider = baseObject as IAnchorPointsProvider;
			
			if (anchorPointsProvider.AnchorPoints == null)
			{
				return -1;
			}
			
			// Both points are projected into the view plane before comparing, so anchor points
			// that differ only in view depth match the same index.
			Vector2 pt2D = new Vector2(WCtoViewManC(point));

			for (int i = 0; i < anchorPointsProvider.AnchorPoints.Count; i++)
			{
				// The first matching anchor wins; later anchors at the same projected spot are
				// never reported.
				if (new Vector2(WCtoViewManC(anchorPointsProvider.AnchorPoints[i])).NearEqual(pt2D))
				{
					return i;
				}
			}

			return -1;
		} // GetAnchorPointIndex


		/// <summary>
		/// Determines the intersection points of a BaseObject and a measure line.
		/// </summary>
		/// <param name="baseObject">The object to evalutate the line against</param>
		/// <param name="ml">measure line, this is the first needed coordinate is the endpoint of the line.</param>
		/// <param name="iPoints">List of points in world cootrdinates, which contains all intersection points.</param>
		/// <returns>True, if intersection occurred, otherwise false.</returns>
		public virtual bool GetMeasureIntersectionPoints(BaseObject baseObject, Line3 ml,
				Vector3List iPoints)
		{
			if (baseObject == null)
			{
				throw new BaseArgumentNullException(A.PP.L(4267));
			}

			if (ml == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11098));
			}

			if (iPoints == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11103));
			}


			if (!(baseObject is IMeasureIntersectionLinesProvider))
			{
				return false;
			}

			// The output list is cleared first, so any points it held before the call are lost
			// even when no intersection is found.
			iPoints.Clear();
			Vector3List intersectionPoints = DetermineMeasureIntersections(baseObject, ml);
			if (intersectionPoints  != null )
			{	// remove points which are already in the list.
				// Points that nearly equal one already added are skipped, so touching measure
				// lines report each crossing only once.
				foreach (Vector3 i_point in intersectionPoints)
				{
					bool addPoint = true;
					foreach (Vector3 o_point in iPoints)
					{
						if (i_point.NearEqual(o_point))
						{
							addPoint = false;
							break;
						}
					}
					
					if (addPoint)
					{
						iPoints.Add(i_point);
					}
				}
			}
			
			return iPoints.Count > 0;	
		} // GetMeasureIntersectionPoints


		/// <summary>
		/// Gets the lines which represent the cursor.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <returns>The lines.</returns>
		public virtual Line2List GetCursorLines(BaseObject baseObject)
		{
			return Get2DLines(baseObject);
		} // GetCursorLines


		/// <summary>
		/// Saves selected objects as a symbol.
		/// </summary>
		public virtual void SaveSelectedObjectsAsSymbol()
		{
			SaveSelectedObjectsAsSymbol(null, null);
		} // SaveSelectedObjectsAsSymbol


		/// <summary>
		/// Saves selected objects as a symbol to the specified path.
		/// </summary>
		/// <param name="path">The path where to save the symbol thumbnail. If null
		/// then we show a file dialog window to let the user choose the path.</param>
		/// <param name="v2dAdded">Additional V2D which will be added to
		/// the saved file.</param>
		public virtual void SaveSelectedObjectsAsSymbol(string path, V2DObjectList v2dAdded)
		{
			V2DObjectList v2dObjects = new V2DObjectList();
			IIBaseObjectEnumerator selectedObjEnur = ViewManDoc.SelectedObjects.GetEnumerator();
			while (selectedObjEnur.MoveNext())
			{
				BaseObject baseObject = (BaseObject)(selectedObjEnur.Current);
				if (baseObject.SaveToSymbolFile)
				{
					V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
					if (v2dObjectList != null)
					{
						// Lists that contain infinite shapes are skipped entirely, because an
						// unbounded shape has no finite extent to save or preview.
						if (v2dObjectList.Count > 0 &&
								v2dObjectList.IsInfinite == false)
						{
							IV2DObjectEnumerator v2dObjectListEnum =
									v2dObjectList.GetEnumerator();
							while (v2dObjectListEnum.MoveNext())
							{
								V2DObject obj = v2dObjectListEnum.Current;
								// Drag points are editing handles only and are left out of the
								// symbol. The shapes are cloned so that the translation below does
								// not move the shapes drawn in the view.
								if (!(obj is V2DDragPoint))
								{
									v2dObjects.Add(obj.Clone() as V2DObject);
								}
							}
						}
					}
				}
			}

			if (v2dObjects.Count > 0)
			{
				Image preview = null;
				
				try
				{
					ViewMap2D viewMap = this[0] as ViewMap2D;
					if (viewMap != null)
					{
						try
						{
							// The shapes are first drawn onto a bitmap as large as the first
							// view's client area. The preview is then cut out of this bitmap.
							using (Image image = new Bitmap(viewMap.ViewForm.ClientRectangle.Width,
									viewMap.ViewForm.ClientRectangle.Height))
							{
								using (Graphics g = Graphics.FromImage(image))
								{
									g.Clear(Color.White);
									
									IV2DObjectEnumerator v2dObjectListEnum =
											v2dObjects.GetEnumerator();
									while (v2dObjectListEnum.MoveNext())
									{
										V2DObject obj = v2dObjectListEnum.Current;
										obj.Draw(viewMap, g, V2DObjectDrawingFlags.None);
									}
								
									g.Flush();
								}
															
								// Create preview
								V2DBoundingBox boundingBox = v2dObjects.GetDrawingRect(this,
										viewMap);
								
								Point pt1 = viewMap.ViewManCtoDC(boundingBox.min);
								Point pt2 = viewMap.ViewManCtoDC(boundingBox.max);
								
								// Device Y grows downward, so the view's min and max corners can
								// swap. Taking min and max per axis gives a proper rectangle.
								Point pointMin = new Point(
										CyMath.Util.Min(pt1.X, pt2.X), CyMath.Util.Min(pt1.Y, pt2.Y));
								Point pointMax = new Point(
										CyMath.Util.Max(pt1.X, pt2.X), CyMath.Util.Max(pt1.Y, pt2.Y));
								
								int width = pointMax.X - pointMin.X;
								int height = pointMax.Y - pointMin.Y;
								
								// The shorter side is padded to make the cut-out square. For
								// example, 200 by 120 gives delta 80, and Y widens by 40 on each
								// side, giving 200 by 200. Odd deltas lose one pixel to integer
								// division.
								if (width > height)
								{
									int delta = width - height;
									
									pointMin.Y = pointMin.Y - delta / 2;
									pointMax.Y = pointMax.Y + delta / 2;
								}
								else if (height > width)
								{
									int delta = height - width;
									
									pointMin.X = pointMin.X - delta / 2;
									pointMax.X = pointMax.X + delta / 2;
								}
								
								Rectangle recti = new Rectangle(
										pointMin.X, pointMin.Y,
										pointMax.X - pointMin.X, pointMax.Y - pointMin.Y);
								// Inflate adds 6 pixels on each side, so a 200 by 200 box becomes
								// 212 by 212. This keeps line widths at the edges visible.
								recti.Inflate(6, 6);
								
								using (Image croppedImage = new Bitmap(recti.Width, recti.Height))
								{
									using (Graphics g2 = Graphics.FromImage(croppedImage))
									{
										g2.Clear(Color.White);
										
										Rectangle dstRecti = new Rectangle(0, 0, recti.Width, recti.Height);
										Rectangle srcRecti = new Rectangle(recti.X, recti.Y,
												recti.Width, recti.Height);
										// The parts of the source rectangle that lie outside the
										// rendered bitmap stay white, from the Clear above.
										g2.DrawImage(image, dstRecti, srcRecti, GraphicsUnit.Pixel);
										
										g2.Flush();
									}
									
									// The thumbnail is square. Its side is the smaller side of the
									// crop, capped at 512. A 212 by 212 crop gives 212; a 900
									// pixel crop gives 512.
									int size = Math.Min(recti.Width, recti.Height);
									size = Math.Min(512, size);
									
									preview = croppedImage.GetThumbnailImage(
											size, size,
											new Image.GetThumbnailImageAbort(GetThumbnailImageAbort),
											IntPtr.Zero);
								}
							}
						}
						catch
						{
							preview = null;
						}
					}
					
					// The extra shapes are added after the preview has been rendered, so they
					// appear in the saved file but not in the thumbnail.
					if (v2dAdded != null)
					{
						v2dObjects.AddRange(v2dAdded);
					}

					// The symbol is centred on the origin using the bounding box of all its
					// shapes, extra ones included. For example, a centre of (10, 4) moves every
					// shape by (-10, -4).
					Vector2 center = v2dObjects.GetBoundingBox().GetCenter();
					Vector2 translation = new Vector2(0.0, 0.0) - center;
					
					Matrix4 matrixTranslation = new Matrix4();
					matrixTranslation.InitTranslated(translation.x, translation.y, 0.0);
					v2dObjects.Transform(matrixTranslation);
					
					if (path == null)
					{
						// Use the common file dialog.
						CySaveFileDialog saveFileDialog = new CySaveFileDialog(CyFileType.Symbol,
								new SymbolWriter());
						
						if (System.Windows.Forms.DialogResult.OK == saveFileDialog.ShowDialog())
						{
							if (saveFileDialog.ChosenWriter is SymbolWriter)
							{
								SymbolWriter symbolWriter = (SymbolWriter)saveFileDialog.ChosenWriter;
								PersistentSymbol persistentSymbol = new PersistentSymbol(v2dObjects);
								symbolWriter.Write(persistentSymbol, saveFileDialog.ChosenFile,
										preview);
							}
						}
					}
					else
					{
						SymbolWriter symbolWriter = new SymbolWriter();
						PersistentSymbol persistentSymbol = new PersistentSymbol(v2dObjects);
						symbolWriter.Write(persistentSymbol, path, preview);
					}
				}
				catch (System.SystemException exception)
				{
					Logging.Log(this, A.PP.L(11118),
							exception.Message, LoggingType.ErrorMessage);
				}
				finally
				{
					// The preview is only needed until it has been written, so it is disposed in
					// every case, including after an error.
					if (preview != null)
					{
						preview.Dispose();
					}
				}
			}
		} // SaveSelectedObjectsAsSymbol
		

		/// <summary>
		/// Callback used for Image.GetThumbnailImageAbort(..) calls
		/// </summary>
		/// <returns>Allways false</returns>
		private static bool GetThumbnailImageAbort()
		{
			// Returning false tells GDI+ never to abort the thumbnail creation.
			return false;
		} // GetThumbnailImageAbort


		///////////////////////////
		// protected methods

		/// <summary>
		/// Adjusts the representation to the current representation flags.
		/// </summary>
		protected virtual void AdjustToRepresentationFlags()
		{
			// Check for enabled state
			bool viewManagerEnabled = false;
			bool accumulateBefore = this.accumulateUpdates;
			List<BaseObject> meshObjects = new List<BaseObject>();
			// The view manager is disabled while the representations are rebuilt, so each remove
			// and insert only queues an invalidation rectangle. It is enabled again afterwards
			// only if it was enabled before.
			if (this.viewManagerEnabled)
			{
				bool ret = Disable(false);
				viewManagerEnabled = true;
			}

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				BaseObject baseObject = objV2DListPair.Key;

				IV2DObjectEnumerator v2DListEnur = objV2DListPair.Value.GetEnumerator();
				// Only the first V2D object of each list is checked. A list is rebuilt only when
				// that first object is a V2DMeshObject; otherwise the inner loop breaks straight
				// away.
				while (v2DListEnur.MoveNext())
				{
					// MeshObject found?
					if (!(v2DListEnur.Current is V2DMeshObject))
						break;

					// The object is collected here and later removed and inserted again so that
					// Insert2DRep builds its shapes again under the new representation flags.
					meshObjects.Add(baseObject);
					break;
				}
			}

			foreach (BaseObject meshObject in meshObjects)
			{
				RemoveBaseObject(meshObject, false);
				InsertRepresentation(meshObject);
			}

			// Reset enabled state
			if (viewManagerEnabled)
			{
				Enable(true);
				this.accumulateUpdates = accumulateBefore;
			}
		} // AdjustToRepresentationFlags


		/// <summary>
		///  Evaluates if there is a base object at a certain point and returns the object
		/// </summary>
		/// <param name="pointViewManC">The point.</param>
		/// <param name="args">Object filter settings.</param>
		/// <returns>The object.</returns>
		private BaseObject ObjectUnderCursor(Vector2 pointViewManC, ObjectDetectionArgs args)
		{
			// Predefined filter settings or non?
			if (args != null && args.FindNearest)
			{
				// With FindNearest, every hit is collected and the closest by edge foot point or
				// centroid wins; otherwise the first polygon containing the point is returned
				// straight away.
				BaseObjectCollList searchResult = ObjectsUnderCursor(pointViewManC, args);
				if (searchResult == null)
				{
					return null;
				}
				else if (searchResult.Count == 1)
				{
					return searchResult[0] as BaseObject;
				}
				else if (searchResult.Count > 1)
				{
					// Find nearest object
					double dist_min = double.MaxValue;
					// Starts with the first hit, so an object is still returned when no edge foot
					// point or centroid lies closer than double.MaxValue.
					BaseObject nearestObject = searchResult[0] as BaseObject;
					foreach (IBaseObject iBaseObject in searchResult)
					{
						Poly2 poly2 = iBaseObject.GetPoly2D(this);
						if (poly2 != null)
						{
							// Edges 
							int cnt = poly2.Points.Count;
							for (int i = 0; i < cnt; i++)
							{
								// Wraps the last vertex back to vertex 0, so the closing edge is
								// also tested. For 4 points, i = 3 gives j = 0.
								int j = (i + 1) % cnt;

								Vector2 sp = Vector2.SounderPoint(pointViewManC,
										poly2.Points[i], poly2.Points[j]);
								if (sp != null)
								{
									if (Vector2.IsPointOnLine(sp, poly2.Points[i],
											poly2.Points[j], 0.0001))
									{
										double dist = pointViewManC.GetDistanceTo(sp);
										if (dist < dist_min)
										{
											dist_min = dist;
											nearestObject = iBaseObject as BaseObject;
										}
									}
								}
							}

							// Inner point
							Vector2 innerPoint = poly2.GetCentroid();
							if (innerPoint != null)
							{
								double dist = pointViewManC.GetDistanceTo(innerPoint);
								if (dist < dist_min)
								{
									dist_min = dist;
									nearestObject = iBaseObject as BaseObject;
								}
							}
						}
					}
					return nearestObject;
				}

				return null;
			}

			// Without FindNearest the dictionary is walked in drawing-priority order and the first
			// hit is returned, which is not the reversed order used by ObjectsUnderCursor.
			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				BaseObject baseObject = objV2DListPair.Key;
				if (baseObject == null)
					continue;

				// A failure on one object is logged and the search goes on with the next object,
				// so one faulty shape cannot block hit testing.
				try
				{
					if (args != null)
					{
						if (!args.Matches(baseObject))
							continue;
					}

					Poly2 hitCheckPolygon = baseObject.GetPoly2D(this);
					if (hitCheckPolygon == null)
					{
						// No polygon info available 
						continue;
					}

					// Product polygon for lines?
					if (!hitCheckPolygon.Closed && args != null)
					{
						// Create poolygon with a distance to the line for hit testing
						hitCheckPolygon = hitCheckPolygon.CreateBoundingPolygon(args.HitRadius);
					}
					// A closed outline is hit within the same distance of its border (the outline of a
					// face round a hole is its box)
					else if (args != null && hitCheckPolygon.IsPointOnBorder(pointViewManC, args.HitRadius))
						return baseObject;

					// Check is the cursor point is inside of this polygon
					if (hitCheckPolygon.IsPointInside(pointViewManC, true, true))
						return baseObject;
				}
				catch (System.Exception exception)
				{
					Logging.Log(this, A.PP.L(11883),
							exception.Message, LoggingType.ErrorMessage);
				}
			}

			return null;
		} // ObjectUnderCursor


		/// <summary>
		/// Evaluates if there are base objects at a certain point and returns the object
		/// </summary>
		/// <param name="pointViewManC">The point.</param>
		/// <param name="args">Object filter settings.</param>
		/// <returns>The list of objects under the cursor point.</returns>
		private BaseObjectCollList ObjectsUnderCursor(Vector2 pointViewManC, ObjectDetectionArgs args)
		{
			// List of found BaseObjects
			BaseObjectCollList resultList = new BaseObjectCollList();

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				BaseObject baseObject = objV2DListPair.Key;
				if (baseObject == null)
					continue;

				// Exceptions per object are logged and skipped, so the remaining objects still get
				// tested.
				try
				{
					if (args != null)
					{
						if (!args.Matches(baseObject))
							continue;
					}

					Poly2 hitCheckPolygon = baseObject.GetPoly2D(this);
					if (hitCheckPolygon == null)
					{
						// No polygon info available 
						continue;
					}

					// Product polygon for lines?
					if (!hitCheckPolygon.Closed && args != null)
					{
						// Create polygon with a distance to the line for hit testing
						hitCheckPolygon = hitCheckPolygon.CreateBoundingPolygon(args.HitRadius);
					}

					// Check is the cursor point is inside of this polygon
					if (hitCheckPolygon.IsPointInside(pointViewManC, true, true))
						resultList.Add(baseObject);
				}
				catch (System.Exception exception)
				{
					Logging.Log(this, A.PP.L(11916),
							exception.Message, LoggingType.ErrorMessage);
				}
			}

			if (resultList.Count > 0)
			{
				// Results are reversed so that the last entry in drawing-priority order comes
				// first; callers taking index 0 therefore get the object drawn on top.
				resultList.Reverse();
				return resultList;
			}

			// An empty hit list is returned as null, not as an empty list; SelectByPoint and the
			// nearest search both test for null.
			return null;
		} // ObjectsUnderCursor


		/// <summary>
		/// Determines all BaseObjects which may be intersected by the passed Line.
		/// </summary>
		/// <param name="line">The line in view managere coordinates.</param>
		/// <param name="filterType">BaseObject's type to check intersection.</param>
		/// <returns>The intersecting objects.</returns>
		private BaseObjectCollList ObjectsIntersectedByLine(Line2 line, System.Type filterType)
		{
			// List of found BaseObjects
			BaseObjectCollList resultList = new BaseObjectCollList();

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				BaseObject baseObject = objV2DListPair.Key;
				if (baseObject == null)
					continue;

				if (filterType == null ||
					baseObject.GetType() == filterType ||
					baseObject.GetType().IsSubclassOf(filterType))
				{
    				Poly2 workpoly2D = baseObject.GetPoly2D(this);
    				if (workpoly2D != null)
    				{
    					for (int i=0; i<workpoly2D.EdgeCount; i++)
    					{
    						Line2 edge = workpoly2D.GetEdge(i);
    
    						Intersection2.LineIntersectionResult result = 
    							Intersection2.IntersectionTwoLines(line, edge);
    						if (result.Hit && result.Type == Intersection2.LineIntersectionType.Normal)
    						{
    							int addResult = resultList.Add(baseObject);
    							break;
    						}
    					}
    				}
				}
			}

			if (resultList.Count > 0)
			{
				return resultList;
			}

			return null;
		} // ObjectsIntersectedByLine


		/// <summary>
		/// Determines the intersection points of the passed line with the object's measure lines.
		/// </summary>
		/// <param name="baseObject">The object to evalutate the line against</param>
		/// <param name="line">The line to intersect with in world coordinates.</param>
		/// <returns>The intersection points.</returns>
		private Vector3List DetermineMeasureIntersections(BaseObject baseObject, Line3 line)
		{
			IMeasureIntersectionLinesProvider meProvider = baseObject as 
				IMeasureIntersectionLinesProvider;
			
			if (meProvider == null)
			{
				return null;
			}

			Vector3List resultList = new Vector3List();
			Vector2 p1 = new Vector2(WCtoViewManC(line.p1));
			Vector2 p2 = new Vector2(WCtoViewManC(line.p2));
			Line2 lineVM = new Line2(p1,p2);
			
			ILine3Enumerator meProviderEnur = meProvider.MeasureIntersectionLines.GetEnumerator();
			while (meProviderEnur.MoveNext())
			{
				Line3 edge = meProviderEnur.Current;
				Vector2 lp1 = new Vector2(WCtoViewManC(edge.p1));
				Vector2 lp2 = new Vector2(WCtoViewManC(edge.p2));

				Line2 line2 = new Line2(lp1, lp2);
				
				Intersection2.LineIntersectionResult result = 
					Intersection2.IntersectionTwoLines(lineVM, line2);
				
				// Only proper crossings count. Parallel or collinear overlaps yield no point, even
				// when the hit flag is set.
				if (result.Hit && result.Type == Intersection2.LineIntersectionType.Normal)
				{
					// The 2D hit point is mapped back into world coordinates. Its view-depth
					// coordinate comes from the Vector2-to-Vector3 conversion, not from the
					// measure line.
					Vector3 newVector = ViewManCtoWC(new Vector3(result.IntersectionPoint));
					bool addPoint = true;
					IVector3Enumerator resultListEnur = resultList.GetEnumerator();
					while (resultListEnur.MoveNext())
					{
						if (resultListEnur.Current.NearEqual(newVector))
						{
							addPoint = false;
							break;						
						}
					}
					
					if (addPoint)
					{
						resultList.Add(newVector);	
					}
				}
			}

			if (resultList.Count > 0)
			{
				return resultList;
			}

			return null;
		} // DetermineMeasureIntersections


		/// <summary>
		/// Tags the text object with the view of the first view map.
		/// </summary>
		private	void SetTextTag(V2DText v2dObject)
		{
			if (v2dObject != null)
			{
				// Text is tagged with the view of the first view map; without any view map it
				// stays untagged.
				if (Count > 0)
					v2dObject.Tag = this[0].View;
			}
		} // SetTextTag


		////////////////////////
		// serialization

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// view data

			info.AddValue(A.PP.L(11818), scale);
			// Only this direction of the transform is written; the deserialization constructor
			// recomputes the world-to-view matrix from it.
			info.AddValue(A.PP.L(11829), this.matrixViewManC_WC);

			info.AddValue(A.PP.L(11864), reprFlags);
		} // GetObjectData


		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
		} // OnDeserializationFinished


		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
		} // OnDeserialization


		public override Object Clone()
		{
			ViewMan2D dup = new ViewMan2D(this);

			// A clone must not share its identity with the source, so it gets a fresh GUID.
			dup.viewManGuid = System.Guid.NewGuid(); // New ID!

			return dup;
		} // Clone


		////////////////////////
		// IV2DMan implementation

		/// <summary>
		/// Insert a V2DPoint into baseObject's V2D list
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point">The point to insert (in world coordinates).</param>
		/// <param name="markerProps">The marker properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoint(BaseObject baseObject, Vector3 point,
				MarkerProperties markerProps, V2DObjectBehaviorFlags objectBehaviorFlags,
				int priority)
		{
			V2DPoint v2dPoint = new V2DPoint(new Vector2(WCtoViewManC(point)),
					markerProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dPoint);
		} // InsertPoint


		/// <summary>
		/// Inserts the point.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point">The point to insert (in world coordinates).</param>
		/// <param name="markerProps">The marker properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoint(BaseObject baseObject, Vector3 point,
				MarkerProperties markerProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertPoint(baseObject, point, markerProps, objectBehaviorFlags,
					baseObject.DrawingPriority);
		} // InsertPoint


		/// <summary>
		/// Inserts the line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point (in world coordinates).</param>
		/// <param name="point2">The second point (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertLineSegment(BaseObject baseObject, 
				Vector3 point1, Vector3 point2,	LineProperties lineProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Line2 line = new Line2(
					new Vector2(WCtoViewManC(point1)),
					new Vector2(WCtoViewManC(point2))
					);

			// Segments that collapse to a point once projected are dropped, for example an edge
			// that runs straight along the view direction. The warning is logged only for top
			// views.
			if (CyMath.Util.NearZero(line.Length))
			{
				if (this is ViewManTopView)
					Logging.Log(this, A.PP.L(11173), A.PP.L(11208),
						LoggingType.WarningMessage);
				return;
			}

			InsertLineSegmentIntern(baseObject, lineProps, objectBehaviorFlags,
					priority, line);
		} // InsertLineSegment


		/// <summary>
		/// Inserts the line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point (in world coordinates).</param>
		/// <param name="point2">The second point (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertLineSegment(BaseObject baseObject, 
				Vector3 point1, Vector3 point2,	LineProperties lineProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertLineSegment(baseObject, point1, point2, lineProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertLineSegment

		
		/// <summary>
		/// Inserts the line segment. Moved <see cref="ViewMan2D.InsertLineSegment(BaseObject, Vector3, Vector3, LineProperties, V2DObjectBehaviorFlags, int)"/>
		/// internal part into own routine
		/// </summary>
		/// <param name="baseObject"></param>
		/// <param name="lineProps"></param>
		/// <param name="objectBehaviorFlags"></param>
		/// <param name="priority"></param>
		/// <param name="line"></param>
		private void InsertLineSegmentIntern(BaseObject baseObject, LineProperties lineProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority, Line2 line)
		{
			// Deviation?
			if (lineProps.LineStyle == LineStyle.Deviation)
			{
				// Each line gets its own clone of the shared deviation style, so that changes made
				// to it later do not affect other lines that use the same pen style.
				GDIDeviationLineStyle deviationStyle = DrawUtil.GdiDeviationLineStyleList.
						GetGDIDeviationStyle(lineProps.PenStyle).Clone()
						as GDIDeviationLineStyle;

				InsertLineSegmentIntern(baseObject, lineProps, deviationStyle, 
						objectBehaviorFlags, priority, line);
			}
			else
			{
				V2DLine v2dLine = new V2DLine(line, lineProps, objectBehaviorFlags, priority);

				InsertV2DObject(baseObject, v2dLine);
			}
		} // InsertLineSegmentIntern


		/// <summary>
		/// Inserts the deviation line segment. Moved <see cref="ViewMan2D.InsertLineSegment(BaseObject, Vector3, Vector3, LineProperties, V2DObjectBehaviorFlags, int)"/>
		/// internal part into own routine
		/// </summary>
		/// <param name="baseObject"></param>
		/// <param name="lineProps"></param>
		/// <param name="deviationStyle"></param>
		/// <param name="objectBehaviorFlags"></param>
		/// <param name="priority"></param>
		/// <param name="line"></param>
		private void InsertLineSegmentIntern(BaseObject baseObject, LineProperties lineProps,
				GDIDeviationLineStyle deviationStyle, V2DObjectBehaviorFlags objectBehaviorFlags,
				int priority, Line2 line)
		{
			try
			{
				V2DDeviationLine v2dDeviationLine = new V2DDeviationLine(line, lineProps,
						deviationStyle, objectBehaviorFlags, priority);

				InsertV2DObject(baseObject, v2dDeviationLine);
			}
			catch (Exception ex)
			{
				// Failures while building the shape are logged and the segment is left out;
				// nothing is thrown to the caller.
				Logging.Log(this, ex.StackTrace, LoggingType.ErrorMessage);
			}
		} // InsertLineSegmentIntern


		/// <summary>
		/// Inserts the insulation line segment. Moved <see cref="ViewMan2D.InsertLineSegment(BaseObject, Vector3, Vector3, LineProperties, V2DObjectBehaviorFlags, int)"/>
		/// internal part into own routine
		/// </summary>
		/// <param name="baseObject"></param>
		/// <param name="lineProps"></param>
		/// <param name="deviationStyle"></param>
		/// <param name="objectBehaviorFlags"></param>
		/// <param name="priority"></param>
		/// <param name="line"></param>
		/// <param name="line2"></param>
		private void InsertLineSegmentIntern(BaseObject baseObject, LineProperties lineProps,
				GDIDeviationLineStyle deviationStyle, V2DObjectBehaviorFlags objectBehaviorFlags,
				int priority, Line2 line, Line2 line2)
		{
			try
			{
				V2DInsulationLine v2dInsulationLine = new V2DInsulationLine(line, line2,
						lineProps, deviationStyle, objectBehaviorFlags, priority);

				InsertV2DObject(baseObject, v2dInsulationLine);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.ErrorMessage);
			}
		} // InsertLineSegmentIntern
		

		/// <summary>
		/// Inserts the line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point of the line (in view manager coordinates).</param>
		/// <param name="point2">The second point of the line (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertLineSegment(BaseObject baseObject, 
				Vector2 point1, Vector2 point2,	LineProperties lineProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertLineSegment(baseObject, point1, point2, lineProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertLineSegment


		/// <summary>
		/// Inserts the line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point of the line (in view manager coordinates).</param>
		/// <param name="point2">The second point of the line (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertLineSegment(BaseObject baseObject,
				Vector2 point1, Vector2 point2, LineProperties lineProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			// Segments given in view coordinates with nearly equal ends are dropped, and here the
			// warning is logged for every view type.
			if (point1.NearEqual(point2))
			{
				Logging.Log(this, A.PP.L(11173), A.PP.L(11208),
					LoggingType.WarningMessage);
				return;
			}

			Line2 line = new Line2(point1, point2);
			
			InsertLineSegmentIntern(baseObject, lineProps, objectBehaviorFlags,
					priority, line);
		} // InsertLineSegment


		/// <summary>
		/// Inserts the deviation line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point of the line (in world coordinates).</param>
		/// <param name="point2">The second point of the line (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="deviationStyle">The <see cref="Brivelin.CyGUI.Drawing.GDIDeviationLineStyle"/>.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder drawing priority.</param>
		public virtual void InsertDeviationLineSegment(BaseObject baseObject, 
				Vector3 point1, Vector3 point2,
				LineProperties lineProps, GDIDeviationLineStyle deviationStyle,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Line2 line = new Line2(
					new Vector2(WCtoViewManC(point1)),
					new Vector2(WCtoViewManC(point2))
					);

			if (CyMath.Util.NearZero(line.Length))
			{
				if (this is ViewManTopView)
					Logging.Log(this, A.PP.L(11173), A.PP.L(11208),
						LoggingType.WarningMessage);
				return;
			}

			InsertLineSegmentIntern(baseObject, lineProps, deviationStyle,
					objectBehaviorFlags, priority, line);
		} // InsertDeviationLineSegment


		/// <summary>
		/// Inserts the insulation line segment.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="line1">The first line (in world coordinates).</param>
		/// <param name="line2">The second line (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="deviationStyle">The <see cref="Brivelin.CyGUI.Drawing.GDIDeviationLineStyle"/>.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw priority.</param>
		public virtual void InsertInsulationSegment(BaseObject baseObject, 
				Line3 line1, Line3 line2,
				LineProperties lineProps, GDIDeviationLineStyle deviationStyle,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{

			Line2 line = new Line2(
					new Vector2(WCtoViewManC(line1.p1)),
					new Vector2(WCtoViewManC(line1.p2))
					);
			
			// Only the first line decides whether the segment is degenerate. Both lines are then
			// transformed into view coordinates and converted to 2D.
			if (CyMath.Util.NearZero(line.Length))
			{
				if (this is ViewManTopView)
					Logging.Log(this, A.PP.L(11311), A.PP.L(11208),
						LoggingType.WarningMessage);
				return;
			}

			InsertLineSegmentIntern(baseObject, lineProps, deviationStyle,
					objectBehaviorFlags, priority, new Line2(WCtoViewManC(line1)),
					new Line2(WCtoViewManC(line2)));
		} // InsertInsulationSegment

		
		/// <summary>
		/// Inserts an infinite line.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point (in world coordinates) of the line</param>
		/// <param name="point2">The second point (in world coordinates) of the line</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertInfiniteLine(BaseObject baseObject, 
				Vector3 point1, Vector3 point2,
				LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags,
				int priority)
		{
			Line2 line = new Line2(
					new Vector2(WCtoViewManC(point1)),
					new Vector2(WCtoViewManC(point2))
					);
			
			// Point?
			if (line.Length < 0.00001)
				return;

			// Add infinity flag
			if ((objectBehaviorFlags & V2DObjectBehaviorFlags.Infinite) !=
					V2DObjectBehaviorFlags.Infinite)
			{
				// The Infinite flag is always set, whatever the caller passed in.
				objectBehaviorFlags |= V2DObjectBehaviorFlags.Infinite;
			}

			V2DLine v2dLine = new V2DLine(line, lineProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dLine);
		} // InsertInfiniteLine


		/// <summary>
		/// Inserts the infinite line.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="point1">The first point (in world coordinates).</param>
		/// <param name="point2">The second point (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertInfiniteLine(BaseObject baseObject, 
				Vector3 point1, Vector3 point2,
				LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertInfiniteLine(baseObject, point1, point2, lineProps, objectBehaviorFlags,
					baseObject.DrawingPriority);
		} // InsertInfiniteLine


		/// <summary>
		/// Inserts an Arc3.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="arc">The arc3 (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw priority.</param>
		public virtual void InsertArc3(BaseObject baseObject, Arc3 arc,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Poly2Ex polyEx = new Poly2Ex();
			Poly2 poly = new Poly2(WCtoViewManC(arc.Discretize(false)));
			int index = polyEx.Contours.Add(poly);

			V2DArc v2dArc = new V2DArc(polyEx, fillProps, lineProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dArc);
		} // InsertArc3


		/// <summary>
		/// Inserts an Arc3.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="arc">The arc3 (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertArc3(BaseObject baseObject, Arc3 arc,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertArc3(baseObject, arc, lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertArc3


		/// <summary>
		/// Inserts the rect.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="pt1">The first point of the rect (in world coordinates).</param>
		/// <param name="pt2">The second point of the rect (in world coordinates).</param>
		/// <param name="pt3">The third point of the rect (in world coordinates).</param>
		/// <param name="pt4">The fourth point of the rect (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw priority.</param>
		public virtual void InsertRect(BaseObject baseObject,
				Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Vector2List points = new Vector2List();
			points.Add(new Vector2(WCtoViewManC(pt1)));
			int dummy = points.Add(new Vector2(WCtoViewManC(pt2)));
				dummy = points.Add(new Vector2(WCtoViewManC(pt3)));
				dummy = points.Add(new Vector2(WCtoViewManC(pt4)));

			Poly2Ex polyEx = new Poly2Ex(new Poly2(points, true));
			// The closed state is set again explicitly on the first contour, so the four corners
			// always form a closed outline, whatever the Poly2 constructor does.
			polyEx.Contours[0].Closed = true;		// Enfore closed state!

			V2DPolygon v2dPolygon = new V2DPolygon(polyEx,
					fillProps, lineProps, objectBehaviorFlags, priority);
					
			InsertV2DObject(baseObject, v2dPolygon);
		} // InsertRect


		/// <summary>
		/// Inserts the rect.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="pt1">The first point of the rect (in world coordinates).</param>
		/// <param name="pt2">The second point of the rect (in world coordinates).</param>
		/// <param name="pt3">The third point of the rect (in world coordinates).</param>
		/// <param name="pt4">The fourth point of the rect (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertRect(BaseObject baseObject,
				Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertRect(baseObject, pt1, pt2, pt3, pt4, 
					lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertRect


		/// <summary>
		/// Inserts the image.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="pt1">The first point of the rect(in world coordinates).</param>
		/// <param name="pt2">The second point of the rect(in world coordinates).</param>
		/// <param name="pt3">The third point of the rect(in world coordinates).</param>
		/// <param name="pt4">The fourth point of the rect(in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertImage(BaseObject baseObject,
				Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Vector2List points = new Vector2List();
			int dummy = points.Add(new Vector2(WCtoViewManC(pt1)));
				dummy = points.Add(new Vector2(WCtoViewManC(pt2)));
				dummy = points.Add(new Vector2(WCtoViewManC(pt3)));
				dummy = points.Add(new Vector2(WCtoViewManC(pt4)));

			Poly2Ex polyEx = new Poly2Ex(new Poly2(points, true));
			polyEx.Contours[0].Closed = true;		// Enfore closed state!
			V2DImage v2dImage = new V2DImage(polyEx, fillProps, lineProps,
					objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dImage);
		} // InsertImage

		/// <summary>
		/// Inserts the image.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="pt1">The first point of the rect(in world coordinates).</param>
		/// <param name="pt2">The second point of the rect(in world coordinates).</param>
		/// <param name="pt3">The third point of the rect(in world coordinates).</param>
		/// <param name="pt4">The fourth point of the rect(in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertImage(BaseObject baseObject,
				Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertImage(baseObject, pt1, pt2, pt3, pt4, 
					lineProps, fillProps, objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertImage


		/// <summary>
		/// Inserts Poly3Ex.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw priority.</param>
		public virtual void InsertPoly3Ex(BaseObject baseObject, Poly3Ex poly,
				LineProperties lineProps, FillProperties fillProps, 
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			int contourIndex = 0;
			Poly2Ex polyEx = new Poly2Ex();

			foreach (Poly3 p3 in poly.Contours)
			{
				Poly2 p2 = new Poly2();
				foreach (Vector3 v3 in p3.Points)
				{
					Vector2 v2 = new Vector2(WCtoViewManC(v3));
					// abort on repeated points
					if (p2.Points.Count > 0 && CyMath.Vector2.NearEqual(p2.Points[p2.Points.Count - 1], v2))
						return;
					int dummy = p2.Points.Add(v2);
				}

				// The index runs in step with the contours, so hole flags follow the order of
				// poly.Contours.
				if (poly.ContourIsHole(contourIndex++))
					polyEx.AddHole(p2);
				else
					polyEx.AddContour(p2);
			}

			V2DPolygon v2dPolygon = new V2DPolygon(polyEx,
					fillProps, lineProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dPolygon);
		} // InsertPoly3Ex


		/// <summary>
		/// Inserts Poly3Ex.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoly3Ex(BaseObject baseObject, Poly3Ex poly,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertPoly3Ex(baseObject, poly, lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertPoly3Ex


		/// <summary>
		/// Inserts each polygon of the list (in world coordinates) as InsertPoly3Ex does.
		/// </summary>
		public virtual void InsertPoly3ExList(BaseObject baseObject, Poly3ExList polys,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			if (polys == null)
			{
				return;
			}

			foreach (Poly3Ex poly in polys)
			{
				InsertPoly3Ex(baseObject, poly, lineProps, fillProps, objectBehaviorFlags);
			}
		} // InsertPoly3ExList


		/// <summary>
		/// Inserts the poly3.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly3 (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw priority.</param>
		public virtual void InsertPoly3(BaseObject baseObject, Poly3 poly,
				LineProperties lineProps, FillProperties fillProps, 
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			// Add polygon to Ex-Polygon
			Poly2Ex polyEx = new Poly2Ex();
			Poly2 poly2 = new Poly2();

			poly2.Closed = poly.Closed;
			foreach (Vector3 point in poly.Points)
			{
				Vector2 pt = new Vector2(WCtoViewManC(point));
				// abort on repeated points
				if (poly2.Points.Count > 0 && CyMath.Vector2.NearEqual(poly2.Points[poly2.Points.Count - 1], pt))
				{
					Logging.Log(this, A.PP.L(11358), A.PP.L(11381), LoggingType.WarningMessage);
					return;
				}
				poly2.Points.Add(pt);
			}

			int dummy = polyEx.Contours.Add(poly2);

			V2DPolygon v2dPolygon = new V2DPolygon(polyEx,
					fillProps, lineProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dPolygon);
		} // InsertPoly3


		/// <summary>
		/// Inserts the poly3.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly3 (in world coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoly3(BaseObject baseObject, Poly3 poly,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertPoly3(baseObject, poly, lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertPoly3


		/// <summary>
		/// Inserts the poly2Ex.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly2Ex (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertPoly2Ex(BaseObject baseObject, Poly2Ex poly,
				LineProperties lineProps, FillProperties fillProps, 
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			// Polygons with no contour, or with an empty first contour, are skipped with a
			// warning. Later empty contours are not checked.
			if ((poly.ContourCount == 0) || 
				(poly.ContourCount > 0 && poly.Contours[0].PointCount == 0))
			{
				Logging.Log(this, A.PP.L(11511),
					A.PP.L(11538), LoggingType.WarningMessage);
				return;
			}

			V2DPolygon v2dPolygon = new V2DPolygon(poly,
				fillProps, lineProps, objectBehaviorFlags, priority);

			InsertV2DObject(baseObject, v2dPolygon);
		} // InsertPoly2Ex


		/// <summary>
		/// Inserts the poly2Ex.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly2Ex (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoly2Ex(BaseObject baseObject, Poly2Ex poly,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertPoly2Ex(baseObject, poly, lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertPoly2Ex


		/// <summary>
		/// Inserts the poly2.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly2 (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertPoly2(BaseObject baseObject, Poly2 poly,
				LineProperties lineProps, FillProperties fillProps, 
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Poly2Ex polyEx = new Poly2Ex();
			int dummy = polyEx.Contours.Add(poly);

			InsertPoly2Ex(baseObject, polyEx, lineProps, fillProps,
					objectBehaviorFlags, priority);
		} // InsertPoly2


		/// <summary>
		/// Inserts the poly2.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="poly">The poly2 (in view manager coordinates).</param>
		/// <param name="lineProps">The line properties.</param>
		/// <param name="fillProps">The fill properties.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertPoly2(BaseObject baseObject, Poly2 poly,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertPoly2(baseObject, poly, lineProps, fillProps,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertPoly2


		/// <summary>
		/// Inserts text.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="position">The position of text (in world coordinates).</param>
		/// <param name="text">The text.</param>
		/// <param name="font">The font.</param>
		/// <param name="worldHeight">The world height.</param>
		/// <param name="worldWidth">The world width.</param>
		/// <param name="angle">The angle.</param>
		/// <param name="color">The color.</param>
		/// <param name="lineCount">The line count.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertText(BaseObject baseObject, Vector3 position, string text,
				System.Drawing.Font font, double worldHeight, double worldWidth,
				double angle, Color color, int lineCount,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			V2DText v2dText = new V2DText(
					new Vector2(WCtoViewManC(position)),
					text, font, worldHeight, worldWidth,
					angle, color, lineCount, objectBehaviorFlags, priority
					);

			SetTextTag(v2dText);

			InsertV2DObject(baseObject, v2dText);
		} // InsertText


		/// <summary>
		/// Inserts text.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="position">The position of text (in world coordinates).</param>
		/// <param name="text">The text.</param>
		/// <param name="font">The font.</param>
		/// <param name="worldHeight">The world height.</param>
		/// <param name="worldWidth">The world width.</param>
		/// <param name="angle">The angle.</param>
		/// <param name="color">The color.</param>
		/// <param name="lineCount">The line count.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertText(BaseObject baseObject, Vector3 position, string text,
				System.Drawing.Font font, double worldHeight, double worldWidth,
				double angle, Color color, int lineCount,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertText(baseObject, position, text, font, worldHeight, worldWidth,
					angle, color, lineCount, objectBehaviorFlags,
					baseObject.DrawingPriority);
		} // InsertText


		/// <summary>
		/// Inserts text.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="position">The position of text (in world coordinates).</param>
		/// <param name="text">The text.</param>
		/// <param name="font">The font.</param>
		/// <param name="worldHeight">The world height.</param>
		/// <param name="worldWidth">The world width.</param>
		/// <param name="textData">Additional text properties such as h-align, v-align.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue</param>
		public virtual void InsertText(BaseObject baseObject, Vector3 position, string text,
				Font font, double worldHeight, double worldWidth, TextData textData,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Vector2 vm2Pos = new Vector2(WCtoViewManC(position));
			// The line count is worked out from the text itself here, where the other overloads
			// receive it as an argument.
			int lineCount = V2DText.GetLineCount(text);
			V2DText v2dText = new V2DText(vm2Pos, text, font, worldHeight, worldWidth,
				textData.Scaled, 0.0, textData.Color, lineCount,
				textData.HAlign, textData.VAlign,
				objectBehaviorFlags, priority);
			SetTextTag(v2dText);

			InsertV2DObject(baseObject, v2dText);
		} // InsertText


		/// <summary>
		/// Inserts text.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="position">The position of text (in world coordinates).</param>
		/// <param name="textProps">The text properties.</param>
		/// <param name="worldHeight">The world height.</param>
		/// <param name="worldWidth">The world width.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		public virtual void InsertText(BaseObject baseObject, Vector3 position,
				TextProperties textProps, double worldHeight, double worldWidth,
				V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertText(baseObject, position, textProps, worldHeight, worldWidth,
					objectBehaviorFlags, baseObject.DrawingPriority);
		} // InsertText


		/// <summary>
		/// Inserts the text.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="position">The position of text (in world coordinates).</param>
		/// <param name="textProps">The text properties.</param>
		/// <param name="worldHeight">The world height.</param>
		/// <param name="worldWidth">The world width.</param>
		/// <param name="objectBehaviorFlags">The V2D mode flags.</param>
		/// <param name="priority">ZOrder draw cue.</param>
		public virtual void InsertText(BaseObject baseObject, Vector3 position, 
				TextProperties textProps, double worldHeight, double worldWidth,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			V2DText v2dText = new V2DText(
					new Vector2(WCtoViewManC(position)),
					textProps.Text,
					textProps.Font,
					worldHeight,
					worldWidth,
					textProps.TextData.Scaled,
					textProps.Angle,
					textProps.Color,
					textProps.LineCount,
					textProps.TextData.HAlign,
					textProps.TextData.VAlign,
					objectBehaviorFlags, priority
					);

			SetTextTag(v2dText);

			InsertV2DObject(baseObject, v2dText);
		} // InsertText


		/// <summary>
		/// Inserts the V2D object into a base object's V2D list
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="v2dObject">The v2D object.</param>
		/// <exception cref="System.ArgumentNullException">Thrown when baseObject is null.
		/// </exception>
		/// <exception cref="System.ArgumentNullException">Thrown when v2dObject is null.
		/// </exception>
		public virtual void InsertV2DObject(BaseObject baseObject, V2DObject v2dObject)
		{
			if (baseObject == null)
			{
				throw new System.ArgumentNullException(A.PP.L(4267), A.PP.L(11641));
			}

			if (v2dObject == null)
			{
				throw new System.ArgumentNullException(A.PP.L(11698), A.PP.L(11641));
			}

			// Update owner references
			v2dObject.Owner = baseObject;

			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
			if (v2dObjectList == null)
			{
				v2dObjectList = new V2DObjectList();
				baseObjV2dObjListDict.Add(baseObject, v2dObjectList);
			}
				
			int dummy = v2dObjectList.Add(v2dObject);

			// The rectangle covers the whole list, not just the new shape, so the repaint area is
			// at least as large as the object's full drawing.
			if (accumulateUpdates)
			{
				V2DBoundingBox boundingBox = v2dObjectList.GetDrawingRect(
					this, null); // No view map needed for 3D geometry

				int boundingBoxListPos = this.invalidationRects.Add(boundingBox);
			}
		} // InsertV2DObject


		/// <summary>
		/// Inserts the list of V2D objects into a base object's V2D list
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="v2dObjectList">The v2D object list.</param>
		/// <exception cref="System.ArgumentNullException">Thrown when baseObject is null.
		/// </exception>
		/// <exception cref="System.ArgumentNullException">Thrown when v2dObjectList is null.
		/// </exception>
		public virtual void InsertV2DObjectList(BaseObject baseObject,
				V2DObjectList v2dObjectList)
		{
			if (baseObject == null)
			{
				throw new System.ArgumentNullException(A.PP.L(4267), A.PP.L(11641));
			}

			if (v2dObjectList == null)
			{
				throw new System.ArgumentNullException(A.PP.L(11717), A.PP.L(11641));
			}

			// Update owner references
			v2dObjectList.PromoteOwner(baseObject);

			V2DObjectList baseObjV2DList = this.baseObjV2dObjListDict[baseObject];
			if (baseObjV2DList == null)
			{
				baseObjV2DList = new V2DObjectList();
				this.baseObjV2dObjListDict.Add(baseObject, baseObjV2DList);
			}

			baseObjV2DList.AddRange(v2dObjectList);
			
			if (accumulateUpdates)
			{
				V2DBoundingBox boundingBox = baseObjV2DList.GetDrawingRect(
					this, null); // No view map needed for 3D geometry

				int boundingBoxListPos = this.invalidationRects.Add(boundingBox);
			}
		} // InsertV2DObjectList


		/// <summary>
		/// Changes a base object's drawing priority and updates the v2d representation.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <param name="priority">The new drawing priority.</param>
		/// <exception cref="System.ArgumentNullException">Thrown when baseObject is null.
		/// </exception>
		public override void ChangeBaseObjectDrawingPriority(BaseObject baseObject,
				int priority)
		{
			if (baseObject == null)
			{
				throw new System.ArgumentNullException(A.PP.L(4267), A.PP.L(11744));
			}

			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
			if (v2dObjectList != null)
			{
				// The dictionary is ordered by a drawing-priority comparer. The key is therefore
				// removed before the priority changes and added again afterwards, to keep the
				// entry at the right place in that order.
				baseObjV2dObjListDict.Remove(baseObject);

				// The priority changes only for objects that already have shapes here; otherwise
				// the object is left untouched.
				baseObject.DrawingPriority = priority;
				
				baseObjV2dObjListDict.Add(baseObject, v2dObjectList);
			}

			if (v2dObjectList != null &&
					accumulateUpdates)
			{
				V2DBoundingBox boundingBox = v2dObjectList.GetDrawingRect(
				this, null); // No view map needed for 3D geometry

				int boundingBoxListPos = this.invalidationRects.Add(boundingBox);
			}
		} // ChangeBaseObjectDrawingPriority


		/// <summary>
		/// Determines all V2DObjects that contain the passed point in view manager coordinates.
		/// This may be useful for tracking infinite and/or strongly zoomed V2DObjects.
		/// </summary>
		public virtual V2DObjectCollList V2DObjectsContainingPoint(ViewMap2D viewMap,
				Vector2 point)
		{
			if (point == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11020));
			}

			V2DObjectCollList resultList = new V2DObjectCollList();

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				V2DObjectList v2dObjectList = objV2DListPair.Value;

				// Infinite list?
				if (v2dObjectList.IsInfinite)
				{
					IV2DObjectEnumerator objV2DEnur = v2dObjectList.GetEnumerator();
					while (objV2DEnur.MoveNext())
					{
						V2DObject v2dObject = objV2DEnur.Current;

						// Infinite?
						if (v2dObject.Infinite)
						{
							int dummy = resultList.Add(v2dObject);
							continue;
						}
						else if (v2dObject.GetDrawingRect(this, viewMap).PointInside(point))
						{
							int dummy = resultList.Add(v2dObject);
						}
					}

					continue;
				}

				// The bounding box of the whole list is tested first, so shapes of objects far
				// away from the point are skipped cheaply.
				if (v2dObjectList.GetDrawingRect(this, viewMap).PointInside(point))
				{
					// Check v2d objects
					IV2DObjectEnumerator objV2DEnur = v2dObjectList.GetEnumerator();
					while (objV2DEnur.MoveNext())
					{
						V2DObject v2dObject = objV2DEnur.Current;

						if (v2dObject.GetDrawingRect(this, viewMap).PointInside(point))
						{
							int dummy = resultList.Add(v2dObject);
						}
					}
				}
			}

			// An empty result is returned as null, not as an empty list.
			if (resultList.Count <= 0)
			{
				resultList = null;
			}

			return resultList;
		} // V2DObjectsContainingPoint


		/// <summary>
		/// Determines all V2DObjects that may be intersected by a line that axes
		/// its first point at the passed point. The other point will be extrapolated
		/// away from the pointer in a direction that does not intersect with the scren view.
		/// This may be useful for tracking infinite and non parallel V2DObjects.
		/// </summary>
		/// <param name="viewMap">The view map</param>
		/// <param name="point">The point.</param>
		/// <returns>The list.</returns>
		public virtual V2DObjectCollList V2DObjectsDynamicReferenceLines(ViewMap2D viewMap,
				Vector2 point)
		{
			if (point == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11020));
			}

			V2DObjectCollList resultList = new V2DObjectCollList();

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				V2DObjectList v2dObjectList = objV2DListPair.Value;
				
				// Collect infinite object
				if (v2dObjectList.IsInfinite)
				{
					IV2DObjectEnumerator objV2DEnur = v2dObjectList.GetEnumerator();
					while (objV2DEnur.MoveNext())
					{
						V2DObject v2dObject = objV2DEnur.Current;

						if (v2dObject.Infinite)
						{
							resultList.Add(v2dObject);
						}
						else
						{
							int dummy = resultList.Add(v2dObject);
						}
					}

					continue;
				}
								
				// Regular objects
				IV2DObjectEnumerator objV2DEnur2 = v2dObjectList.GetEnumerator();
				while (objV2DEnur2.MoveNext())
				{
					V2DObject v2dObject = objV2DEnur2.Current;

					if (v2dObject.Snapable)
					{
						int dummy = resultList.Add(v2dObject);
					}
				}
			}

			if (resultList.Count <= 0)
			{
				resultList = null;
			}

			return resultList;
		} // V2DObjectsDynamicReferenceLines

		
		/// <summary>
		/// Determines all V2DObjects that may be intersected by the passed BBox.
		/// </summary>
		public virtual V2DObjectCollList V2DObjectsIntersecting(ViewMap2D viewMap,
				BBox2 bBox, bool snapableObjectsOnly)
		{
			if (bBox == null)
			{
				throw new BaseArgumentNullException(A.PP.L(11809));
			}

			V2DObjectCollList resultList = new V2DObjectCollList();

			IBaseObjectV2DObjectListEnumerator objV2DListEnur = this.baseObjV2dObjListDict.GetEnumerator();
			while (objV2DListEnur.MoveNext())
			{
				BaseObjectV2DObjectListPair objV2DListPair = objV2DListEnur.Current;

				V2DObjectList v2dObjectList = objV2DListPair.Value;
				
				// Collect infinite object
				if (v2dObjectList.IsInfinite)
				{
					IV2DObjectEnumerator objV2DEnur = v2dObjectList.GetEnumerator();
					while (objV2DEnur.MoveNext())
					{
						V2DObject v2dObject = objV2DEnur.Current;

						if (v2dObject.Infinite)
						{
							int dummy = resultList.Add(v2dObject);
						}
						else if (v2dObject.GetDrawingRect(this, viewMap).Intersect(bBox))
						{
							int dummy = resultList.Add(v2dObject);
						}
					}

					continue;
				}
								
				// When snapableObjectsOnly is set, the outer test uses only the extent of the
				// snappable shapes, so the inner filter is consistent with it.
				if (v2dObjectList.GetDrawingRect(this, viewMap, snapableObjectsOnly).Intersect(bBox))
				{
					// Check v2d objects
					IV2DObjectEnumerator v2dObjectEnur = v2dObjectList.GetEnumerator();
					while (v2dObjectEnur.MoveNext())
					{
						V2DObject v2dObject = v2dObjectEnur.Current;

						if(!snapableObjectsOnly || v2dObject.Snapable)
						{
							if (v2dObject.GetDrawingRect(this, viewMap).Intersect(bBox))
							{
								resultList.Add(v2dObject);
							}
						}
					}
				}
			}

			if (resultList.Count <= 0)
			{
				resultList = null;
			}

			return resultList;
		} // V2DObjectsIntersecting


		/// <summary>
		/// Gets the lines the V2D objects represent.
		/// </summary>
		/// <param name="baseObject">The base object.</param>
		/// <returns>The lines.</returns>
		public virtual Line2List Get2DLines(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				throw new BaseArgumentNullException(A.PP.L(4267));
			}

			Line2List lineList = new Line2List();

			V2DObjectList v2dObjectList = baseObjV2dObjListDict[baseObject];
			if (v2dObjectList != null)
			{
				lineList.AddRange(v2dObjectList.GetLines());
			}

			return lineList;
 		} // Get2DLines
	}
}
