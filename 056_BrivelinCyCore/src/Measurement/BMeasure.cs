using System;
using System.Collections;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// Defines the primitive measurement for Brivelin Concept
	/// </summary>
	[Serializable]
	public class BMeasure : BaseObject, IChildTextProvider, ICustomTaskProvider, IResizableObject
	{
		#region Fields

		public const double extensionLength = 0.15;
		public const double perpendicularLength = 0.5;
		public const double diameter = 0.15;
		public const double distanceToText = 0.1;
		public const double heightTextDistance = 0.3;

		private readonly MeasureType type;
		private readonly MeasureLineList lines;
		private bool linesBounded;
		private Vector3 p1;
		private Vector3 p2;
		private Vector3List points;
		private double distance;
		private bool onLeftSide;
		private Vector3 lineMidPoint;
		private BaseObjectAnchorPointIndex anchorObject1;
		private BaseObjectAnchorPointIndex anchorObject2;
		private readonly Guid anchorObject1Guid;
		private readonly Guid anchorObject2Guid;
		private readonly int anchorObject1Index;
		private readonly int anchorObject2Index;
		private bool disposed;
		/// <summary>
		/// The multi measure whose chain this is; null for a measure of its own.
		/// </summary>
		private BMeasureMulti parentMeasure;
		private readonly MultiMeasureDisplayOptions displayOption;
		/// <summary>
		/// The measured points of the chain of a multi measure (its points are these, moved onto
		/// the measured line); guide lines run from them to the dimension line.
		/// </summary>
		private Vector3List arrowBasePoints;
		[NonSerialized]
		private bool insertionBeforeUpdate;
		[NonSerialized]
		private ViewMan2D linesViewMan;

		protected static readonly FillProperties fillProps = new FillProperties(FillStyle.Solid, Color.Black);

		#endregion

		#region Constructors and Disposal

		/// <summary>
		/// CMeasure standard-constructor.
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="view">The view, the measurement should belong to. Must not be null!</param>
		/// <param name="viewSpecific">Is this a view-specific measure?</param>
		/// <param name="p1">Start-point of the measurement.</param>
		/// <param name="p2">End-point of the measurement.</param>
		/// <param name="distance">Distance-index from the constructional axis (can be on the right or the left side)</param>
		/// <param name="onLeftSide">Is the measurement on the left side or the right side of the gridline?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		public BMeasure(Document doc, IView view, bool viewSpecific, Vector3 p1, Vector3 p2, double distance, bool onLeftSide, 
			MeasureType type, MeasureProperties properties) : base(doc)
		{
			ObjectVersion = 2;

			this.type = type;
			this.distance = distance;
			this.onLeftSide = onLeftSide;
			this.lines = new MeasureLineList();
			linesBounded = true;

			var newProps = (MeasureProperties)properties.Clone();
			objectProps.Add(newProps);

			this.p1 = (Vector3)p1.Clone();
			this.p2 = (Vector3)p2.Clone();
			if (type == MeasureType.Single || type == MeasureType.MultiAuto)
			{
				FindAnchorObjects();
			}

			objectViewSpecific = viewSpecific;

			if (IsHeightMeasure)
			{
				var map = view.ViewMap;
				var textProps = new TextProperties(Props.TextProps);
				new BMeasureText(objectDocument, this, view, textProps, 0);
			}

			CreateLines();

			Document.ChangedObjects += objectDocument_OnChangedObjects;
			Application.DocManager.ViewCreated += OnViewCreated;
			drawingPriority = 12;
		}

		/// <summary>
		/// CMeasure standard-constructor.
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="view">The view, the measurement should belong to. Must not be null!</param>
		/// <param name="viewSpecific">Is this a view-specific measure?</param>
		/// <param name="points">List with measure points.</param>
		/// <param name="distance">Distance-index from the constructional axis (can be on the right or the left side)</param>
		/// <param name="onLeftSide">Is the measurement on the left side or the right side of the gridline?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		public BMeasure(Document doc, IView view, bool viewSpecific, Vector3List points, double distance, bool onLeftSide, 
			MeasureType type, MeasureProperties properties) : base(doc)
		{
			ObjectVersion = 2;

			this.type = type;
			this.distance = distance;
			this.onLeftSide = onLeftSide;
			this.lines = new MeasureLineList();
			linesBounded = true;

			var newProps = (MeasureProperties)properties.Clone();
			var indexNewProps = objectProps.Add(newProps);

			p1 = (Vector3)points[0].Clone();
			p2 = (Vector3)points[points.Count - 1].Clone();
			this.points = new Vector3List(points);

			objectViewSpecific = viewSpecific;

			CreateLines();

			Document.ChangedObjects += objectDocument_OnChangedObjects;
			Application.DocManager.ViewCreated += OnViewCreated;
			drawingPriority = 12;
		}

		/// <summary>
		/// CMeasure constructor for cut parts, line end to line end.
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="viewSpecific">Is this a view-specific measure?</param>
		/// <param name="p1">Start-point of the measurement.</param>
		/// <param name="p2">End-point of the measurement.</param>
		/// <param name="distance">Distance-index from the constructional axis (can be on the right or the left side)</param>
		/// <param name="onLeftSide">Is the measurement on the left side or the right side of the gridline?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		public BMeasure(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, double distance, bool onLeftSide, 
			MeasureType type, MeasureProperties properties) : base(doc)
		{
			ObjectVersion = 2;

			this.type = type;
			this.distance = distance;
			this.onLeftSide = onLeftSide;
			this.lines = new MeasureLineList();
			linesBounded = true;

			var newProps = (MeasureProperties)properties.Clone();
			objectProps.Add(newProps);

			this.p1 = (Vector3)p1.Clone();
			this.p2 = (Vector3)p2.Clone();

			FindAnchorObjects();

			objectViewSpecific = viewSpecific;

			Document.ChangedObjects += objectDocument_OnChangedObjects;
			Application.DocManager.ViewCreated += OnViewCreated;
			drawingPriority = 12;
		}

		/// <summary>
		/// CMeasure constructor for cut parts, del
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="viewSpecific">Is this a view-specific measure?</param>
		/// <param name="points">Point-list.</param>
		/// <param name="distance">Distance-index from the constructional axis (can be on the right or the left side)</param>
		/// <param name="onLeftSide">Is the measurement on the left side or the right side of the gridline?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		public BMeasure(Document doc, bool viewSpecific, Vector3List points, double distance, bool onLeftSide, 
			MeasureType type, MeasureProperties properties) : base(doc)
		{
			ObjectVersion = 2;

			this.type = type;
			this.distance = distance;
			this.onLeftSide = onLeftSide;
			this.lines = new MeasureLineList();
			linesBounded = true;

			var newProps = (MeasureProperties)properties.Clone();
			objectProps.Add(newProps);

			p1 = (Vector3)points[0].Clone();
			p2 = (Vector3)points[points.Count - 1].Clone();
			this.points = new Vector3List(points);

			objectViewSpecific = viewSpecific;

			Document.ChangedObjects += objectDocument_OnChangedObjects;
			Application.DocManager.ViewCreated += OnViewCreated;
			drawingPriority = 12;
		}

		/// <summary>
		/// A chain of a multi measure from p1 to p2 that measures the ends of the given lines (moved
		/// onto the line p1-p2).
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="view">The view the measure is made for.</param>
		/// <param name="p1">Start-point of the measurement.</param>
		/// <param name="p2">End-point of the measurement.</param>
		/// <param name="measuredLines">The lines whose ends the chain measures.</param>
		/// <param name="distance">Distance of the dimension line from p1-p2.</param>
		/// <param name="onLeftSide">Is the dimension line on the left side of p1-p2?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		/// <param name="parentMeasure">The multi measure the chain belongs to.</param>
		/// <param name="displayOption">Which chain of the multi measure this is.</param>
		public BMeasure(Document doc, IView view, Vector3 p1, Vector3 p2, Line3List measuredLines, double distance, bool onLeftSide,
			MeasureType type, MeasureProperties properties, BMeasureMulti parentMeasure, MultiMeasureDisplayOptions displayOption)
			: this(doc, view, false, GetChainPoints(p1, p2, measuredLines), distance, onLeftSide, type, properties,
				parentMeasure, displayOption, null)
		{
		}

		/// <summary>
		/// A chain of a multi measure through the given points. It is drawn with its multi measure
		/// and is not inserted into the document itself.
		/// </summary>
		/// <param name="doc">The document containing this object.</param>
		/// <param name="view">The view the measure is made for.</param>
		/// <param name="viewSpecific">Is this a view-specific measure?</param>
		/// <param name="points">The measure points, in their order along the chain.</param>
		/// <param name="distance">Distance of the dimension line from the points.</param>
		/// <param name="onLeftSide">Is the dimension line on the left side of the points?</param>
		/// <param name="type">Type of the measure</param>
		/// <param name="properties">Properties for the measure.</param>
		/// <param name="parentMeasure">The multi measure the chain belongs to.</param>
		/// <param name="displayOption">Which chain of the multi measure this is.</param>
		/// <param name="arrowBasePoints">The measured points the guide lines start at; may be null.</param>
		public BMeasure(Document doc, IView view, bool viewSpecific, Vector3List points, double distance, bool onLeftSide,
			MeasureType type, MeasureProperties properties, BMeasureMulti parentMeasure, MultiMeasureDisplayOptions displayOption,
			Vector3List arrowBasePoints) : base(doc)
		{
			ObjectVersion = 3;

			this.type = type;
			this.distance = distance;
			this.onLeftSide = onLeftSide;
			this.lines = new MeasureLineList();
			linesBounded = true;

			objectProps.Add((MeasureProperties)properties.Clone());

			p1 = (Vector3)points[0].Clone();
			p2 = (Vector3)points[points.Count - 1].Clone();
			this.points = new Vector3List(points);
			this.parentMeasure = parentMeasure;
			this.displayOption = displayOption;
			this.arrowBasePoints = arrowBasePoints != null ? new Vector3List(arrowBasePoints) : new Vector3List();

			objectViewSpecific = viewSpecific;

			CreateLines();
			drawingPriority = 12;
		}

		/// <summary>
		/// p1, the ends of the lines moved onto the line p1-p2 (those between p1 and p2, each
		/// once) and p2, in their order from p1.
		/// </summary>
		private static Vector3List GetChainPoints(Vector3 p1, Vector3 p2, Line3List measuredLines)
		{
			var axis = new Line3(p1, p2);
			var inner = new Vector3List();
			if (measuredLines != null && !p1.NearEqual(p2))
			{
				foreach (Line3 line in measuredLines)
				{
					foreach (Vector3 end in new Vector3[] { line.p1, line.p2 })
					{
						Vector3 foot = axis.PerpendicularPoint(end);
						if (!axis.OnLineSegment(foot) || foot.NearEqual(p1) || foot.NearEqual(p2))
						{
							continue;
						}
						if (inner.Find(p => p.NearEqual(foot)) == null)
						{
							inner.Add(foot);
						}
					}
				}
			}
			inner.Sort((a, b) => p1.GetDistanceTo(a).CompareTo(p1.GetDistanceTo(b)));

			var result = new Vector3List();
			result.Add(new Vector3(p1));
			result.AddRange(inner);
			result.Add(new Vector3(p2));
			return result;
		}

		/// <summary>
		/// Copy-Constructor for CMeasure.
		/// </summary>
		/// <param name="source">Source-CMeasure.</param>
		public BMeasure(BMeasure source) : base(source)
		{
			this.type = source.type;
			this.lines = new MeasureLineList();
			this.linesBounded = source.LinesBounded;
			this.p1 = (Vector3)source.p1.Clone();
			this.p2 = (Vector3)source.p2.Clone();
			if (source.points != null)
			{
				this.points = new Vector3List(source.points);
			}
			this.distance = source.Distance;
			this.onLeftSide = source.OnLeftSide;
			if (source.lineMidPoint != null)
			{
				this.lineMidPoint = (Vector3)source.lineMidPoint.Clone();
			}
			this.parentMeasure = source.parentMeasure;
			this.displayOption = source.displayOption;
			if (source.arrowBasePoints != null)
			{
				this.arrowBasePoints = new Vector3List(source.arrowBasePoints);
			}
		}
		#endregion

		#region Serialization

		/// <summary>
		/// Deserializes the BMeasure from a SerializationInfo.
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The streaming context.</param>
		protected BMeasure(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.type = (MeasureType)info.GetValue("measureType", typeof(MeasureType));
			this.lines = new MeasureLineList();
			this.linesBounded = (bool)info.GetValue("linesBounded", typeof(bool));
			
			this.p1 = (Vector3)info.GetValue("p1", typeof(Vector3));
			this.p2 = (Vector3)info.GetValue("p2", typeof(Vector3));
			
			this.distance = (double)info.GetValue("distance", typeof(double));
			this.onLeftSide = (bool)info.GetValue("mOnLeftSide", typeof(bool));
			
			this.anchorObject1Guid = (Guid)info.GetValue("mAnchorObject1Guid", typeof(Guid));
			this.anchorObject1Index = (int)info.GetValue("mAnchorObject1Index", typeof(int));
			
			this.anchorObject2Guid = (Guid)info.GetValue("mAnchorObject2Guid", typeof(Guid));
			this.anchorObject2Index = (int)info.GetValue("mAnchorObject2Index", typeof(int));

			try
			{
				if (this.ObjectVersion >= 2)
				{
					this.points = (Vector3List)info.GetValue("points", typeof(Vector3List));
				}
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, "Deserialization of CMeasure.points failed!", ex, 
					Torvolio.PrilaZo.LoggingType.Error);
				this.points = new Vector3List();
			}

			if (this.ObjectVersion >= 3)
			{
				this.displayOption = (MultiMeasureDisplayOptions)info.GetValue("displayOption", typeof(MultiMeasureDisplayOptions));
				this.arrowBasePoints = (Vector3List)info.GetValue("arrowBasePoints", typeof(Vector3List));
			}
		}

		#endregion

		#region Overrides

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (!disposed)
				{
					if (disposing)
					{
						Document.ChangedObjects -= objectDocument_OnChangedObjects;
						Application.DocManager.ViewCreated -= OnViewCreated;
					}
					disposed = true;
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		void objectDocument_OnChangedObjects(object sender, ChangeObjectsEventArgs e)
		{
			if (objectDocument != sender)
			{
				return;
			}

			if (Foil == null)
			{
				return;
			}

			bool sFlag = false;
			foreach (BaseObject bo in e.Objects)
			{
				if (IsAffectedBy(bo))
				{
					sFlag = true;
					break;
				}
			}
			if (!sFlag)
			{
				return;
			}

			bool mustReEnable = this.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
			try
			{
				this.Document.ViewManRemove(this, false);
				RemoveLines(Document.UndoMode.None);

				RecalcLineEnds();

				InsertLines(Document.UndoMode.None);
				this.Document.ViewManInsert(this, false);
				this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectChanged, null, true);
			}
			finally
			{
				if (mustReEnable)
				{
					this.Document.EnableAllViewMans(true);
				}
			}
		}

		private void objectDocManager_OnViewManRepNeeded(ViewMan2D viewMan)
		{
			ViewManSection sSectionVM = viewMan as ViewManSection;

			var sVec1 = new Vector2(viewMan.WCtoViewManC(p1));
			var sVec2 = new Vector2(viewMan.WCtoViewManC(p2));
			var sPerpend = new Vector2();
			
			Poly2 sPoly;

			//display constructional axes in section views if someone asks for it
			if (IsViewSpecific)
			{
				if (viewMan.PrefersViewSpecific)
				{
					sVec2.y = sVec1.y;
					sPerpend = sVec2.SubtractNormalized(sVec1);
					Vector3 guideStart = viewMan.ViewManCtoWC(new Vector3(sVec1));
					Vector3 guideEnd = viewMan.ViewManCtoWC(new Vector3(sVec2));
					
					if (this.p1.NearEqual(this.p2))
					{
						sPerpend = new Vector2(viewMan.WCtoViewManC(viewMan.Transform.XAxis));
						sPerpend.Normalize();
					}
					else if (sSectionVM != null)
					{
						//workaround to avoid clipping
						sSectionVM.InsertLineSegmentNoClip(this, guideStart, guideEnd, Props.SectionGuideLineProps,
							V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					}
					else
					{
						viewMan.InsertLineSegment(this, guideStart, guideEnd, Props.SectionGuideLineProps,
							V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					}
				}
			}
			//determine whether measurement is on the left or right side
			if (onLeftSide)
			{
				sPerpend = sPerpend.Perpendiculared();
			}
			else
			{
				sPerpend = sPerpend.PerpendicularedRight();
			}
			if (!IsViewSpecific)
			{
				sPerpend = new Vector2(0.0, 1.0);
			}

			//display arrow at the end of the measurement line
			sPoly = new Poly2();
			int i1 = sPoly.Points.Add(sVec2);
			var sPt = sVec2.AddedToPoint(heightTextDistance, sPerpend);

			sPoly.Points.Add(sPt.AddedToPoint(0.15, sPerpend.Perpendiculared()));
			int i3 = sPoly.Points.Add(sPt.AddedToPoint(0.15, sPerpend.PerpendicularedRight()));

			sPoly.Closed = true;
			viewMan.InsertPoly2(this, sPoly, LineProperties.Default, Props.HeightFillProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
		}

		/// <summary>
		/// Finds the object a measure end point should be anchored to.
		/// </summary>
		/// <param name="viewMan">The view manager used for the geometric tests.</param>
		/// <param name="candidates">Objects found at the end point.</param>
		/// <param name="others">Objects found at the opposite end point.</param>
		/// <returns>The anchor object or null.</returns>
		private BaseObject FindAnchorObject(ViewMan2D viewMan, BaseObjectCollList candidates, BaseObjectCollList others)
		{
			if (candidates == null || candidates.Count == 0)
			{
				return null;
			}
			if (candidates.Count == 1)
			{
				return candidates[0] as BaseObject;
			}

			if (others != null)
			{
				foreach (BaseObject candidate in candidates)
				{
					foreach (BaseObject other in others)
					{
						if (candidate == other && candidate is IAnchorPointsProvider && other is IAnchorPointsProvider)
						{
							return candidate;
						}
					}
				}
			}

			foreach (BaseObject candidate in candidates)
			{
				var anchorProvider = candidate as IAnchorPointsProvider;
				if (anchorProvider != null)
				{
					foreach (Vector3 anchorPoint in anchorProvider.AnchorPoints)
					{
						if (anchorPoint.NearEqual(p1) || anchorPoint.NearEqual(p2))
						{
							return candidate;
						}
					}
				}
			}

			foreach (BaseObject candidate in candidates)
			{
				Poly2 outline = candidate.GetPoly2D(viewMan);
				Matrix4 inverse = viewMan.ViewPlane.CreateInverseMatrix();
				var start = new Vector2(p1.Transformed(inverse));
				var end = new Vector2(p2.Transformed(inverse));

				var linesProvider = candidate as IMeasureIntersectionLinesProvider;
				if (linesProvider != null)
				{
					foreach (Line3 intersectionLine in linesProvider.MeasureIntersectionLines)
					{
						var lineStart = new Vector2(intersectionLine.p1.Transformed(inverse));
						var lineEnd = new Vector2(intersectionLine.p2.Transformed(inverse));
						if (lineStart.OnLineSegment(start, end) && lineEnd.OnLineSegment(start, end))
						{
							return candidate;
						}
					}
					continue;
				}

				if (outline.IsPointInside(start, true, true) && outline.IsPointInside(end, true, true))
				{
					return candidate;
				}
			}

			return candidates[0] as BaseObject;
		}

		/// <summary>
		/// Determines the objects the end points of the measure are anchored to.
		/// </summary>
		private void FindAnchorObjects()
		{
			ViewMap2D map = Application.ActiveViewMap as ViewMap2D;
			if (map == null)
			{
				return;
			}
			ViewMan2D vMan = map.ViewMan as ViewMan2D;
			if (vMan == null)
			{
				return;
			}

			var detectionArgs = new ObjectDetectionArgs();
			detectionArgs.IncludeTypes.Add(typeof(BConstructionalElement));
			BaseObjectCollList objectsAtP1 = map.ObjectsUnderCursor(p1, detectionArgs);
			BaseObjectCollList objectsAtP2 = map.ObjectsUnderCursor(p2, detectionArgs);
			if (objectsAtP1 == null && objectsAtP2 == null)
			{
				return;
			}

			BaseObject anchorAtP1 = FindAnchorObject(vMan, objectsAtP1, objectsAtP2);
			BaseObject anchorAtP2 = FindAnchorObject(vMan, objectsAtP2, objectsAtP1);

			if (anchorAtP1 != null && anchorAtP1 is IAnchorPointsProvider)
			{
				int index = map.GetAnchorPointIndex(anchorAtP1, p1);
				if (index >= 0)
				{
					anchorObject1 = new BaseObjectAnchorPointIndex(anchorAtP1, index);
					if (!HasReferenceTo(anchorObject1.Obj))
					{
						AddReferenceTo(anchorObject1.Obj);
					}
				}
			}

			if (anchorAtP2 != null && anchorAtP2 is IAnchorPointsProvider)
			{
				int index = map.GetAnchorPointIndex(anchorAtP2, p2);
				if (index >= 0)
				{
					anchorObject2 = new BaseObjectAnchorPointIndex(anchorAtP2, index);
					if (!HasReferenceTo(anchorObject2.Obj))
					{
						AddReferenceTo(anchorObject2.Obj);
					}
				}
			}
		}

		/// <summary>
		/// Moves the end points to the anchor points of the anchor objects and rebuilds the lines.
		/// </summary>
		private void RecalcLineEnds()
		{
			if (anchorObject1 == null && anchorObject2 == null)
			{
				CreateLines();
				return;
			}

			Vector3 offset;
			IAnchorPointsProvider provider1 = null;
			if (anchorObject1 != null)
			{
				provider1 = anchorObject1.Obj as IAnchorPointsProvider;
			}
			if (provider1 != null)
			{
				offset = provider1.AnchorPoints[anchorObject1.Index] - p1;
				p1.CopyValuesFrom(provider1.AnchorPoints[anchorObject1.Index]);
				if (anchorObject2 == null)
				{
					p2.Translate(offset);
				}
			}

			IAnchorPointsProvider provider2 = null;
			if (anchorObject2 != null)
			{
				provider2 = anchorObject2.Obj as IAnchorPointsProvider;
			}
			if (provider2 != null)
			{
				offset = provider2.AnchorPoints[anchorObject2.Index] - p2;
				p2.CopyValuesFrom(provider2.AnchorPoints[anchorObject2.Index]);
				if (anchorObject1 == null)
				{
					p1.Translate(offset);
				}
			}

			Vector3 direction = p2 - p1;
			Props.TextProps.Angle = direction.Angle;
			CreateLines();
		}

		/// <summary>
		/// Checks whether the measure depends on the given object.
		/// </summary>
		/// <param name="obj">The object to check.</param>
		/// <returns>True if the measure depends on the object.</returns>
		private bool IsAffectedBy(BaseObject obj)
		{
			if (anchorObject1 != null)
			{
				if (anchorObject1.Obj == obj)
				{
					return true;
				}
			}
			if (anchorObject2 != null)
			{
				if (anchorObject2.Obj == obj)
				{
					return true;
				}
			}
			if (HasReferenceTo(obj))
			{
				if (ReferencedGuids.Count == 1)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Gets the text child which should be attached to the objects the measure is measuring.
		/// </summary>
		/// <param name="c"><see cref="BaseObjectCollList"/> containing the objects from which the anchor points should first be.</param>
		/// <param name="p"><see cref="Vector3List"/></param>
		/// <param name="map"><see cref="ViewMap2D"/></param>
		/// <returns>The found attachment objects as <see cref="ArrayList"/>.</returns>
		private ArrayList GetAttachTextChild(BaseObjectCollList c, Vector3List p, ViewMap2D map)
		{
			var tmp = new ArrayList();
			Vector3 vec1, vec2;
			vec1 = this.p1;
			vec2 = this.p2;
			Line3 l = null;

			for (int i = 0; i <= p.Count; i++)
			{
				if (p.Count == 0)
				{
					l = new Line3(vec1, vec2);
				}
				else if (i < p.Count)
				{
					l = new Line3(vec1, p[i]);
				}
				else
				{
					l = new Line3(p[i - 1], vec2);
				}
				BaseObject bo = null;

				foreach (BaseObject baso in c)
				{
					if (baso is IMeasureHeightProvider)
					{
						Vector3List list = new Vector3List();

						bool status = map.GetMeasureIntersectionPoints(baso, l, list);
						if ((list.Count != 0) &&
							(list.Contains(l.p1) && list.Contains(l.p2)))
						{
							bo = baso;
							break;
						}
					}
				}

				var bmp = bo as IMeasureHeightProvider;
				if (bmp != null)
				{
					tmp.Add(bmp.MeasureHeight);
				}
				else
				{
					tmp.Add(-1.0d);
				}

				if (i < p.Count)
				{
					vec1 = p[i];
				}
			}

			return tmp;
		}

		/// <summary>
		/// Messwert von Anchor Object
		/// </summary>
		/// <returns></returns>
		protected double GetHeightFromAnchorObjects()
		{
			if (anchorObject1 != null)
			{
				if (anchorObject2 != null)
				{
					if (anchorObject1.Obj == anchorObject2.Obj)
					{
						var mh = anchorObject1.Obj as IMeasureHeightProvider;
						if (mh != null)
						{
							return mh.MeasureHeight;
						}
					}
				}
			}
			return -1.0;
		}

		protected bool IsAlreadyReferenced(BaseObject obj)
		{
			if (this.HasReferenceTo(obj))
			{
				return true;
			}
			return false;
		}

		protected virtual void OnViewCreated(ViewEventArgs e)
		{
			ViewMap2D viewMap = e.View.ViewMap as ViewMap2D;
			if (viewMap == null)
			{
				return;
			}

			if (lines.Count == 0)
			{
				ViewMan2D vMan = viewMap.ViewMan as ViewMan2D;
				if (vMan != null)
				{
					vMan.InsertRepresentation(this);
				}
				
				InsertLines(Document.UndoMode.None);
			}
		}

		#endregion

		#region Methods
		public void InsertLines(Document.UndoMode undoMode)
		{
			if (IsHeightMeasure || insertionBeforeUpdate)
			{
				return;
			}

			foreach (BMeasureLine l in this.lines)
			{
				this.Document.Insert(l, this.Foil, undoMode, true, true);
			}
		}

		public void RemoveLines(Document.UndoMode undoMode)
		{
			foreach (BMeasureLine l in this.lines)
			{
				this.Document.Remove(l, undoMode, true, true);
			}
		}

		/// <summary>
		/// Builds the lines again in the given 2D view manager (null: in the active 2D view, else
		/// the first 2D view of the document).
		/// </summary>
		public void CreateLines(ViewMan2D viewMan)
		{
			this.linesViewMan = viewMan;
			try
			{
				CreateLines();
			}
			finally
			{
				this.linesViewMan = null;
			}
		}

		public virtual void CreateLines()
		{
			if (insertionBeforeUpdate)
			{
				return;
			}

			this.lines.Clear();
			
			ViewMan2D vMan = this.linesViewMan;
			ViewMap2D map = vMan != null ? vMan[0] as ViewMap2D : Application.ActiveViewMap as ViewMap2D;

			if (map == null)
			{
				foreach (IView v in this.Document.Views)
				{
					map = v.ViewMap as ViewMap2D;
					if (map != null)
					{
						vMan = map.ViewMan as ViewMan2D;
						break;
					}
				}
			}
			else if (vMan == null)
			{
				vMan = map.ViewMan as ViewMan2D;
			}

			if (vMan == null)
			{
				return;
			}

			if (vMan.PrefersViewSpecific && !IsViewSpecific)
			{
				return;
			}

			IView view = map.View;

			if (IsHeightMeasure)
			{
				return;
			}

			if (HasGivenPoints)
			{
				for (int i = 0; i < points.Count - 1; i++)
				{
					double h = GetHeightFromAnchorObjects();
					this.lines.Add(new BMeasureLine(this, view, points[i], points[i + 1], h, Props));
				}
				return;
			}

			if (this.type == MeasureType.Single)
			{
				double h = GetHeightFromAnchorObjects();
				this.lines.Add(new BMeasureLine(this, view, p1, p2, h, Props));
				return;
			}

			BaseObjectCollList l = new BaseObjectCollList();
			Vector3List p = new Vector3List();

			Line3 line = new Line3(p1, p2);
			BaseObjectCollList bol = vMan.ObjectsIntersectedByLine(map, line, null);

			if (bol == null)
			{
				double h = GetHeightFromAnchorObjects();
				this.lines.Add(new BMeasureLine(this, view, p1, p2, h, Props));
				return;
			}
			else
			{
				//find objects, along with the points where they are intersected by the measuring line
				foreach (BaseObject baseObj in bol)
				{
					//only use bos which are on the same foil as the measurement
					if (Foil != null)
					{
						if (baseObj.Foil != Foil)
						{ continue; }
					}
					else
					{
						if (baseObj.Foil != map.ActiveFoil)
						{ continue; }
					}

					if (baseObj is IMeasureIntersectionLinesProvider)
					{
						var list = new Vector3List();

						if (map.GetMeasureIntersectionPoints(baseObj, line, list))
						{
							if (list.Count > 0)
							{
								p.AddRange(list);
							}
							if (!l.Contains(baseObj))
							{
								l.Add(baseObj);
							}
						}
					}
				}
			}

			var vecs = new Vector3List();
			var v1 = new Vector2(vMan.WCtoViewManC(p1));
			var v2 = new Vector2(vMan.WCtoViewManC(p2));

			while (p.Count > 0)
			{
				bool c = false;
				double d = this.p1.GetDistanceTo(this.p2);
				int j = -1;
				for (int i = 0; i < p.Count; i++)
				{
					var v3 = new Vector2(vMan.WCtoViewManC(p[i]));
					c = v3.NearEqual(v1) || v3.NearEqual(v2);
					if (c)
					{
						j = i;
						break;
					}
					if (v1.GetDistanceTo(v3) < d)
					{
						d = v1.GetDistanceTo(v3);
						j = i;
					}
				}
				if (j != -1)
				{
					if (!c)
					{
						vecs.Add(p[j]);
					}
					p.RemoveAt(j);
				}
			}

			vecs.RemoveDuplicates();
			ArrayList temp = GetAttachTextChild(bol, vecs, map);

			Vector3 tempVec = p1;
			for (int i = 0; i < vecs.Count; i++)
			{
				BMeasureLine ml = new BMeasureLine(this, view, tempVec, vecs[i], (double)temp[i], Props);
				this.lines.Add(ml);
				tempVec = vecs[i];
			}

			BMeasureLine ml2 = new BMeasureLine(this, view, tempVec, p2, (double)temp[temp.Count - 1], Props);
			this.lines.Add(ml2);


			foreach (BaseObject bo in l)
			{
				if (!IsAlreadyReferenced(bo))
				{
					this.AddReferenceTo(bo);
				}
			}
		}

		/// <summary>
		/// Moves the measure line.
		/// </summary>
		/// <param name="translation">Translation vector.</param>
		public void MoveDistance(Vector3 translation)
		{
			bool mustReEnable = InitializeUpdate();
			try
			{
				var viewMan = Application.ActiveViewMan as ViewMan2D;
				if (viewMan != null)
				{
					var screen1 = new Vector2(viewMan.WCtoViewManC(p1));
					var screen2 = new Vector2(viewMan.WCtoViewManC(p2));

					var screenPerpend = screen2.SubtractNormalized(screen1);
					var sPerpend2 = new Vector2(screenPerpend);

					if (onLeftSide)
					{
						sPerpend2.Perpendicular();
					}
					else
					{
						sPerpend2.PerpendicularRight();
					}

					var sVec3 = screen1.AddedToPoint(distance, sPerpend2);
					var sVec4 = screen2.AddedToPoint(distance, sPerpend2);
					var wVec1 = viewMan.ViewManCtoWC(new Vector3(sVec3));
					var wVec2 = viewMan.ViewManCtoWC(new Vector3(sVec4));
					var wVec3 = wVec1.MidPoint(wVec2);
					wVec3.Translate(translation);

					var sVec7 = new Vector2(viewMan.WCtoViewManC(wVec3));

					screenPerpend.Invert();
					var sVec8 = sVec7 + (screenPerpend * (0.5 * p1.GetDistanceTo(p2)));

					var wVec4 = viewMan.ViewManCtoWC(new Vector3(sVec8));
					distance = wVec4.GetDistanceTo(p1);
					
					onLeftSide = sVec8.OnLeftSide(screen1, screen2);
					var eventArgs = new BaseObjectEventArgs(this, BaseObjectEventDescription.ObjectMoved, translation);

					foreach (BMeasureLine temp in this.lines)
					{
						temp.UpdateModified(eventArgs);
					}
				}
			}
			finally
			{
				FinalizeUpdate(mustReEnable);
			}
		}

		/// <summary>
		/// Get the text position for the measurement.
		/// </summary>
		/// <param name="childTextIndex">Index of current text.</param>
		/// <returns></returns>
		public Vector3 GetAutoPosition(int childTextIndex)
		{
			if (IsHeightMeasure)
			{
				Vector3 p = new Vector3(p2);
				if (IsViewSpecific)
				{
					p.z = p1.z;
					if (p2.z < p1.z)
					{
						p.z -= heightTextDistance;
					}
					else
					{
						p.z += heightTextDistance;
					}
				}
				else
				{
					p.y += heightTextDistance;
				}
				return p;
			}

			if (lineMidPoint != null)
			{
				return lineMidPoint;
			}
			return p1.MidPoint(p2);
		}

		/// <summary>
		/// Get the text string for the measurement.
		/// </summary>
		/// <param name="childTextIndex">Index of specified child.</param>
		/// <returns></returns>
		public string GetAutoText(int childTextIndex)
		{
			if (Foil != null)
			{
				double height = (this.IsViewSpecific)
					? p1.z
					: Foil.GetDropLevel(p2.x, p2.y);
				if (this.type == MeasureType.Height2)
				{
					height = (this.IsViewSpecific)
						? p1.z
						: Foil.WorkingPlane.PlanePoint.z;
				}

				return Props.GetFormatedText(height);
			}

			return Props.TextProps.Text;
		}

		/// <summary>
		/// Get the angle for the text.
		/// </summary>
		/// <param name="childTextIndex">Index of specified child.</param>
		/// <returns></returns>
		public double GetAutoAngle(int childTextIndex)
		{
			return 0.0;
		}

		/// <summary>
		/// Get the horizontal text alignment.
		/// </summary>
		/// <param name="childTextIndex">Index of specified child.</param>
		/// <returns></returns>
		public HAlignment GetAutoHAlign(int childTextIndex)
		{
			return HAlignment.Center;
		}

		/// <summary>
		/// Get the vertical text alignment.
		/// </summary>
		/// <param name="childTextIndex">Index of specified child.</param>
		/// <returns></returns>
		public VAlignment GetAutoVAlign(int childTextIndex)
		{
			if (this.IsHeightMeasure && IsViewSpecific)
			{
				if (p2.z < p1.z)
				{
					return VAlignment.Bottom;
				}
			}
			return VAlignment.Default;
		}
		#endregion

		#region Implements IBaseObject

		#region Methods

		public override object Clone()
		{
			return new BMeasure(this)
			{
				objectGuid = Guid.NewGuid()
			};
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
		}

		#endregion

		#endregion

		#region Implements IView2DDisplayRepresentation

		#region Methods

		public override void Select(ViewMan viewMan)
		{
			base.Select(viewMan);

			foreach (BMeasureLine l in this.lines)
			{
				l.Select(viewMan);
			}
		}

		public override void Deselect(ViewMan viewMan)
		{
			base.Deselect(viewMan);

			foreach (BMeasureLine l in this.lines)
			{
				l.Deselect(viewMan);
			}
		}
		#endregion

		#endregion

		#region Implements IModifyable

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			RemoveLines(Document.UndoMode.None);
			CreateLines();
			InsertLines(Document.UndoMode.None);
		}

		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.Delete))
			{
				return true;
			}
			if (FlagSet.AnyFlagsSet(modification,
					Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ) && !IsHeightMeasure)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Gets the reference point for a mutation.
		/// </summary>
		/// <param name="modification">Modification that is applied.</param>
		/// <returns></returns>
		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			Vector3 origin = null;
			if (FlagSet.AnyFlagsSet(modification, Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ))
			{
				var viewMan = Application.ActiveViewMan as ViewMan2D;
				if (viewMan != null)
				{
					//Determine origin of move operation to be midpoint of measurement
					var screen1 = new Vector2(viewMan.WCtoViewManC(p1));
					var screen2 = new Vector2(viewMan.WCtoViewManC(p2));
					var screenPerpend = screen2.SubtractNormalized(screen1);
					if (onLeftSide)
					{
						screenPerpend.Perpendicular();
					}
					else
					{
						screenPerpend.PerpendicularRight();
					}
					screen1 = screen1.AddedToPoint(distance, screenPerpend);
					screen2 = screen2.AddedToPoint(distance, screenPerpend);
					var wVec1 = viewMan.ViewManCtoWC(new Vector3(screen1));
					var wVec2 = viewMan.ViewManCtoWC(new Vector3(screen2));
					origin = wVec1.MidPoint(wVec2);
				}
			}
			if (origin == null)
			{
				origin = base.GetMutationOrigin(modification);
			}
			return origin;
		}

		/// <summary>
		/// Gets the constraint for a mutation.
		/// </summary>
		/// <param name="tool">The tool used for modification.</param>
		/// <param name="modification">Modification that is applied.</param>
		/// <returns>The constraint used.</returns>
		public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ))
			{
				var viewMan = Application.ActiveViewMan as ViewMan2D;
				if (viewMan != null)
				{
					var origin = p1.MidPoint(p2);
					var screen1 = new Vector2(viewMan.WCtoViewManC(p1));
					var screen2 = new Vector2(viewMan.WCtoViewManC(p2));
					var screenPerpend = screen2.SubtractNormalized(screen1);
					if (onLeftSide)
					{
						screenPerpend.Perpendicular();
					}
					else
					{
						screenPerpend.PerpendicularRight();
					}
					var dist = distance;
					if (Util.NearZero(dist))
					{
						dist = 1.0;
					}
					screen1 = screen1.AddedToPoint(dist, screenPerpend);
					screen2 = screen2.AddedToPoint(dist, screenPerpend);
					var wVec1 = viewMan.ViewManCtoWC(new Vector3(screen1));
					var wVec2 = viewMan.ViewManCtoWC(new Vector3(screen2));
					var end = wVec1.MidPoint(wVec2);
					return new ToolConstraintLine(new Line3(origin, end), true);
				}
			}
			return base.GetMutationConstraint(tool, modification);
		}

		/// <summary>
		/// Gets the mutation tool.
		/// </summary>
		/// <param name="modification">Modification that is applied.</param>
		/// <returns>Tool to be used for mutation.</returns>
		public override Tool GetMutationTool(Modifications modification)
		{
			return new ToolMoveMeasure(objectDocument, objectFoil);
		}

		/// <summary>
		/// Gets the mutation cursor.
		/// </summary>
		/// <param name="modification">Modification that is applied.</param>
		/// <param name="tool">Tool used for mutation.</param>
		/// <param name="refPoint">Reference point.</param>
		/// <returns>Cursor to be used for mutation.</returns>
		public override Cursors.Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ))
			{
				var bol = new BaseObjectCollList();
				foreach (BMeasureLine measureLine in lines)
				{
					bol.Add(measureLine);
				}
				return new CursorBaseObject(tool, bol, refPoint);
			}
			return new CursorBaseObject(tool, this, refPoint);
		}

		/// <summary>
		/// Gets the drag points for this object.
		/// </summary>
		/// <param name="type">Type of drag point to be fetched.</param>
		/// <returns>List of drag points.</returns>
		public override DragPointList GetDragPoints(DragPoint.eType type)
		{
			if (type == DragPoint.eType.change_coordinates || (type == DragPoint.eType.touch_point))
			{
				var dragPoints = new DragPointList();
				var dp1 = new DragPoint();
				dp1.Type = DragPoint.eType.change_coordinates;
				dp1.LinkPoint1 = p1;
				dp1.LinkPoint2 = null;
				dp1.IsModified = false;
				dragPoints.Add(dp1);
				var dp2 = new DragPoint();
				dp2.Type = DragPoint.eType.change_coordinates;
				dp2.LinkPoint1 = p2;
				dp2.LinkPoint2 = null;
				dp2.IsModified = false;
				dragPoints.Add(dp2);
				return dragPoints;
			}
			return base.GetDragPoints(type);
		}

		/// <summary>
		/// Gets a value indicating if modification could be done.
		/// </summary>
		/// <param name="modification">Modification to check for.</param>
		/// <returns></returns>
		public bool CanDoModification(ResizeModifications modification)
		{
			return true;
		}

		/// <summary>
		/// Build up a fake poly
		/// </summary>
		/// <returns></returns>
		private Poly3 GetFakePoly()
		{
			var res = new Poly3();

			res.Points.Add(new Vector3(p1));
			res.Points.Add(new Vector3(p2));
			res.Closed = false;

			return res;
		}

		public IGeo3D ResizeData
		{
			get
			{
				return GetFakePoly();
			}
		}

		public Plane ResizePlane
		{
			get
			{
				return new Plane(Vector3.unitZ, transformation.Matrix.Origin);
			}
		}

		public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
		{
			base.Resize(resizeData, createUndoEntry);

			try
			{
				Poly3 newPoly = resizeData.newGeo as Poly3;
				if (newPoly == null)
				{
					return;
				}

				if (newPoly.Points[0].GetDistanceTo(newPoly.Points[1]) < 0.0001)
				{
					return;
				}

				p1.CopyValuesFrom(newPoly.Points[0]);
				p2.CopyValuesFrom(newPoly.Points[1]);

				RemoveLines(Document.UndoMode.None);
				CreateLines();
				InsertLines(Document.UndoMode.None);
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
			}
		}

		/// <summary>
		/// Sets the transformation of this object to new matrix.
		/// </summary>
		/// <param name="translation">Translation to be applied.</param>
		/// <param name="createUndoEntry">Create undo entry?</param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			if (createUndoEntry)
			{
				Document.DocUndoManager.AddElement(this);
			}

			this.p1.Translate(translation);
			this.p2.Translate(translation);
		}

		/// <summary>
		/// Rotates this object.
		/// </summary>
		/// <param name="center">Center for rotation.</param>
		/// <param name="axis">Axis to be used.</param>
		/// <param name="angle">Angle to be used.</param>
		/// <param name="createUndoEntry">Create undo entry?</param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Mirrors this object.
		/// </summary>
		/// <param name="center">Center for mirroring.</param>
		/// <param name="axis">Axis to be used.</param>
		/// <param name="createUndoEntry">Create undo entry?</param>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Mirrors this object.
		/// </summary>
		/// <param name="plane">Plane to be used.</param>
		/// <param name="createUndoEntry">Create undo entry?</param>
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Transform this object.
		/// </summary>
		/// <param name="matrix">transformation matrix to be used.</param>
		/// <param name="createUndoEntry">Create undo entry?</param>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
		}
		#endregion

		#region Implements IView2DDisplayRepresentation

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if ((viewMan.PrefersViewSpecific && !IsViewSpecific) ||
				(!viewMan.PrefersViewSpecific && IsViewSpecific))
			{
				return;
			}

			ViewManSection sectionViewMan = viewMan as ViewManSection;

			if (IsHeightMeasure)
			{
				objectDocManager_OnViewManRepNeeded(viewMan);
				return;
			}

			if (lines.Count == 0)
			{
				CreateLines();
			}

			if (lines.Count == 0)
			{
				return;
			}

			var screenP1 = new Vector2(viewMan.WCtoViewManC(p1));
			var screenP2 = new Vector2(viewMan.WCtoViewManC(p2));

			if (!screenP1.NearEqual(screenP2))
			{
				var screenDir = screenP2.SubtractNormalized(screenP1);

				var screenP1V = screenP1.AddedToPoint(distance, screenDir.Perpendiculared());
				var screenP2V = screenP2.AddedToPoint(distance, screenDir.Perpendiculared());

				if (!onLeftSide)
				{
					screenP1V = screenP1.AddedToPoint(distance, screenDir.PerpendicularedRight());
					screenP2V = screenP2.AddedToPoint(distance, screenDir.PerpendicularedRight());
				}

				var worldP1V = viewMan.ViewManCtoWC(new Vector3(screenP1V));
				var worldP2V = viewMan.ViewManCtoWC(new Vector3(screenP2V));

				lineMidPoint = worldP1V.MidPoint(worldP2V);

				if (sectionViewMan != null)
				{
					//workaround to avoid clipping
					sectionViewMan.InsertLineSegmentNoClip(RepresentationOwner, worldP1V, worldP2V, LineProperties.Default,
						V2DObjectBehaviorFlags.DrawSelectedOnly);
				}
				else
				{
					viewMan.InsertLineSegment(RepresentationOwner, worldP1V, worldP2V, LineProperties.Default, V2DObjectBehaviorFlags.DrawSelectedOnly);
				}

				//display arrows at the end of measurement line
				for (int i = 0; i < lines.Count; i++)
				{
					var singleLineP1 = new Vector2(viewMan.WCtoViewManC(lines[i].P1));
					singleLineP1.AddToPoint(0.05, screenDir.Inverted());
					var poly1 = new Poly2();

					int i1 = poly1.Points.Add(singleLineP1.AddedToPoint(0.05, screenDir.Perpendiculared()));
					int i2 = poly1.Points.Add(singleLineP1.AddedToPoint(0.05, screenDir.PerpendicularedRight()));
					int i3 = poly1.Points.Add(poly1.Points[1].AddedToPoint(distanceToText, screenDir));
					int i4 = poly1.Points.Add(poly1.Points[0].AddedToPoint(distanceToText, screenDir));

					poly1.Closed = true;
					viewMan.InsertPoly2(RepresentationOwner, poly1, LineProperties.Default, fillProps, V2DObjectBehaviorFlags.DrawSelectedOnly);
				}

				var singleLineP2 = new Vector2(viewMan.WCtoViewManC(lines[lines.Count - 1].P2));
				singleLineP2.AddToPoint(0.05, screenDir.Inverted());

				var poly2 = new Poly2();

				int i5 = poly2.Points.Add(singleLineP2.AddedToPoint(0.05, screenDir.Perpendiculared()));
				int i6 = poly2.Points.Add(singleLineP2.AddedToPoint(0.05, screenDir.PerpendicularedRight()));
				int i7 = poly2.Points.Add(poly2.Points[1].AddedToPoint(distanceToText, screenDir));
				int i8 = poly2.Points.Add(poly2.Points[0].AddedToPoint(distanceToText, screenDir));

				poly2.Closed = true;
				viewMan.InsertPoly2(RepresentationOwner, poly2, LineProperties.Default, fillProps, V2DObjectBehaviorFlags.DrawSelectedOnly);

				//guide lines from the measured points of a multi measure's chain to its dimension line
				if (arrowBasePoints != null)
				{
					var dimensionLine = new Line2(screenP1V, screenP2V);
					foreach (Vector3 basePoint in arrowBasePoints)
					{
						var screenBase = new Vector2(viewMan.WCtoViewManC(basePoint));
						var foot = dimensionLine.PerpendicularPoint(screenBase);
						if (!foot.NearEqual(screenBase))
						{
							viewMan.InsertLineSegment(RepresentationOwner, viewMan.ViewManCtoWC(new Vector3(screenBase)),
								viewMan.ViewManCtoWC(new Vector3(foot)), Props.GuideLineProps,
								V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
						}
					}
				}
			}

			foreach (BMeasureLine l in lines)
			{
				l.Insert2DRep(viewMan);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override void RemoveRepresentation(ViewMan viewMan, bool updateOnly)
		{
			base.RemoveRepresentation(viewMan, updateOnly);

			foreach (BMeasureLine l in this.lines)
			{
				l.RemoveRepresentation(viewMan, updateOnly);
			}
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return null;
			}

			if (IsHeightMeasure)
			{
				//draw height-arrow as needed
				if (IsViewSpecific)
				{
					if (viewMan.PrefersViewSpecific)
					{
						var sVec1 = new Vector2(viewMan.WCtoViewManC(p1));
						var sVec2 = new Vector2(viewMan.WCtoViewManC(p2));
						sVec2.y = sVec1.y;
						var sPerpend = sVec2.SubtractNormalized(sVec1);

						if (p1.NearEqual(p2))
						{
							sPerpend = new Vector2(viewMan.WCtoViewManC(viewMan.Transform.XAxis));
							sPerpend.Normalize();
						}
				
						if (onLeftSide)
						{
							sPerpend = sPerpend.Perpendiculared();
						}
						else
						{
							sPerpend = sPerpend.PerpendicularedRight();
						}

						var sPoly = new Poly2();
						int i1 = sPoly.Points.Add(sVec2);
						var sPt = sVec2.AddedToPoint(heightTextDistance, sPerpend);
						sPoly.Points.Add(sPt.AddedToPoint(0.15, sPerpend.Perpendiculared()));
						int i3 = sPoly.Points.Add(sPt.AddedToPoint(0.15, sPerpend.PerpendicularedRight()));
						sPoly.Closed = true;
						return sPoly;
					}
				}

				var lines = viewMan.GetCursorLines(this);
				var p = new Poly2();

				foreach (Line2 line2 in lines)
				{
					int index = p.Points.Add(line2.p1);
				}

				p.Closed = true;
				return p;
			}

			//for non-height-measures: create a closed bound 
			//in order to obtain an accurate distance criterion which can be used as bounding box

			var lines2 = new Line2List();

			var sVec1N = new Vector2(viewMan.WCtoViewManC(p1));
			var sVec2N = new Vector2(viewMan.WCtoViewManC(p2));
			if (!sVec1N.NearEqual(sVec2N))
			{
				var sPerpend = sVec2N.SubtractNormalized(sVec1N);
				var sPointP1 = sVec1N.AddedToPoint(distance, sPerpend.Perpendiculared());
				var sPointP2 = sVec2N.AddedToPoint(distance, sPerpend.Perpendiculared());

				if (!onLeftSide)
				{
					sPointP1 = sVec1N.AddedToPoint(distance, sPerpend.PerpendicularedRight());
					sPointP2 = sVec2N.AddedToPoint(distance, sPerpend.PerpendicularedRight());
				}

				lines2.Add(new Line2(sPointP1.x, sPointP1.y, sPointP2.x, sPointP2.y)); //Grundlinie
			}

			Poly2 poly;
			try
			{
				poly = Poly2.ConvexHull(lines2);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Error", ex.ToString(), Torvolio.PrilaZo.LoggingType.Error);
				poly = new Poly2(lines2.GetBBox());
			}

			return poly;
		}

		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (eventArgs.Description == BaseObjectEventDescription.ObjectDeleted)
			{
				return;
			}

			bool mustReEnable = this.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
			try
			{
				switch (eventArgs.Description)
				{
					case BaseObjectEventDescription.ObjectChanged:
					case BaseObjectEventDescription.ObjectFinalizedUpdate:
					case BaseObjectEventDescription.ObjectFinalizedTransform:

						if (IsAffectedBy(eventArgs.Sender) && Foil != null)
						{
							this.Document.ViewManRemove(this, false);
							RemoveLines(Document.UndoMode.None);

							RecalcLineEnds();

							InsertLines(Document.UndoMode.None);
							this.Document.ViewManInsert(this, false);
						}
						break;

					case BaseObjectEventDescription.ObjectUndoChanged:
						var tBO = eventArgs.Data as BaseObject;
						if (tBO == null)
						{
							return;
						}
						this.ExChangeReference(eventArgs.Sender, tBO);
						if (anchorObject1 != null && anchorObject1.Obj == eventArgs.Sender)
						{
							anchorObject1.Obj = tBO;
						}
						if (anchorObject2 != null && anchorObject2.Obj == eventArgs.Sender)
						{
							anchorObject2.Obj = tBO;
						}
						break;
						#region Undo/Redo Stuff

					case BaseObjectEventDescription.ObjectUndoInserted:
						if (IsAffectedBy(eventArgs.Sender))
						{
							CreateLines();

							this.Document.Insert(this, eventArgs.Sender.Foil, Document.UndoMode.None);
						}
						else
						{
							if (Foil != null)
							{
								Document.ViewManRemove(this, false);
								RemoveLines(Document.UndoMode.None);

								CreateLines();

								InsertLines(Document.UndoMode.None);
								this.Document.ViewManInsert(this, false);
							}
						}
						break;

					case BaseObjectEventDescription.ObjectDocRemoved:
					case BaseObjectEventDescription.ObjectUndoRemoved:
						if (IsAffectedBy(eventArgs.Sender))
						{
							this.Document.Remove(this, Document.UndoMode.None);
						}
						else
						{
							if (Foil != null)
							{
								this.Document.ViewManRemove(this, false);
								RemoveLines(Document.UndoMode.None);

								CreateLines();

								InsertLines(Document.UndoMode.None);
								this.Document.ViewManInsert(this, false);
							}
						}
						break;
						#endregion
				}
			}
			finally
			{
				if (mustReEnable)
				{
					this.Document.EnableAllViewMans(true);
				}
			}
		}
		#endregion

		#region Implements ICloneableUndo
		public override object CloneUndo()
		{
			return new BMeasure(this);
		}
		#endregion

		#region Implements ICyBase
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strBaseMeasurementPlural");

				case TypeNameCase.Singular:
					return ResourceHelper.GetString("strBaseMeasurement");

				case TypeNameCase.EditReference:
					return ResourceHelper.GetString("DataDialogTabReferences");

				default:
					return base.GetTypeName(nameCase);
			}
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args.PageDialog == null)
			{
				return null;
			}

			((Control)args.PageDialog).Text = ResourceHelper.GetString("DataDialogObjectTypeName");
			var pagesToBeHidden = AddDialogPages(args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.OkButtonClicked |
				PageEventHandlingType.ApplyButtonClicked;
			return pagesToBeHidden;
		}
		#endregion

		#region Implements IReconstructReferences

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			if (anchorObject1Guid != Guid.Empty)
			{
				if (anchorObject1Index >= 0)
				{
					var obj = objectDocument.FindBaseObjectByGuid(anchorObject1Guid) as BaseObject;
					if (obj != null)
					{
						anchorObject1 = new BaseObjectAnchorPointIndex(obj, anchorObject1Index);
					}
				}
			}

			if (anchorObject2Guid != Guid.Empty)
			{
				if (anchorObject2Index >= 0)
				{
					var obj = objectDocument.FindBaseObjectByGuid(anchorObject2Guid) as BaseObject;
					if (obj != null)
					{
						anchorObject2 = new BaseObjectAnchorPointIndex(obj, anchorObject2Index);
					}
				}
			}

			if (anchorObject1 == null && anchorObject2 == null)
			{
				FindAnchorObjects();
			}

			Document.ChangedObjects += objectDocument_OnChangedObjects;
		}

		/// <summary>
		/// Method that is called after deserializing a BaseObject.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();

			if (points != null)
			{
				//delete double points, that migth exist
				if (points.Count > 1)
				{
					for (int i = points.Count - 1; i > 0; i--)
					{
						//double points
						for (int j = 0; j < i; j++)
						{
							if (points[j].NearEqual(points[i]))
							{
								points.RemoveAt(i);
								break;
							}
						}
					}
					//collinaer points
					for (int i = points.Count - 1; i > 1; i--)
					{
						Line3 l = new Line3(points[0], points[i - 1]);
						if (l.OnLineSegment(points[i]))
						{
							points.RemoveAt(i);
						}
					}
				}
			}

			if (p1.NearEqual(p2))
			{
				if (points != null)
				{
					if (points.Count > 0)
					{
						p1 = (Vector3)points[0].Clone();
						p2 = (Vector3)points[points.Count - 1].Clone();
					}
				}
			}
		}

		public override void FinalizeInsert(bool sendEvents)
		{
			base.FinalizeInsert(sendEvents);
			InsertLines(Document.UndoMode.None);
		}

		public override void FinalizeRemove(bool sendEvents, BFoil foil)
		{
			base.FinalizeRemove(sendEvents, foil);
			RemoveLines(Document.UndoMode.None);
		}
		#endregion

		#region Implements ISerializable
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			ObjectVersion = 3;
			base.GetObjectData(info, context);
			info.AddValue("measureType", this.type);
			info.AddValue("linesBounded", this.linesBounded);

			info.AddValue("p1", this.p1);
			info.AddValue("p2", this.p2);

			info.AddValue("distance", this.distance);
			info.AddValue("mOnLeftSide", this.onLeftSide);

			if (anchorObject1 != null)
			{
				info.AddValue("mAnchorObject1Guid", anchorObject1.Obj.ObjectGuid);
				info.AddValue("mAnchorObject1Index", anchorObject1.Index);
			}
			else
			{
				info.AddValue("mAnchorObject1Guid", Guid.Empty);
				info.AddValue("mAnchorObject1Index", -1);
			}

			if (anchorObject2 != null)
			{
				info.AddValue("mAnchorObject2Guid", anchorObject2.Obj.ObjectGuid);
				info.AddValue("mAnchorObject2Index", anchorObject2.Index);
			}
			else
			{
				info.AddValue("mAnchorObject2Guid", Guid.Empty);
				info.AddValue("mAnchorObject2Index", -1);
			}

			Vector3List value = null;
			if (HasGivenPoints)
			{
				value = this.points;
			}

			info.AddValue("points", value);
			info.AddValue("displayOption", this.displayOption);
			info.AddValue("arrowBasePoints", this.arrowBasePoints);
		}
		#endregion

		#region Implements ICustomTaskProvider

		public virtual bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null)
			{
				throw new BaseArgumentNullException("customTasks");
			}
			if ((this.Type != MeasureType.MultiAuto) && (this.Type != MeasureType.MultiNPoints))
			{
				return false;
			}

			string mClickHandler = ResourceHelper.GetString("strMeasureScales");
			int l = customTasks.Add(new CustomTask(mClickHandler, new EventHandler(cmiClick_Create), Shortcut.None));

			return true;
		}

		private void cmiClick_Create(object sender, EventArgs e)
		{
			if ((this.Type != MeasureType.MultiAuto) && (this.Type != MeasureType.MultiNPoints))
			{
				return;
			}

			if ((this.Document == null) || (this.Lines == null))
			{
				return;
			}

			string undoString = ResourceHelper.GetString("strMeasureScales");
			bool hasOpened = this.Document.DocUndoManager.OpenEntry(UndoRedo.UndoManager.UndoType.Inserted, undoString);
			ViewMap2D map = null;
			BView2D view;
			if ((IsViewSpecific) && (Foil != null))
			{
				view = Foil as BView2D;
				if (view != null)
				{
					if (view.View != null)
					{
						map = view.View.ViewMap as ViewMap2D;
					}
				}
			}
			foreach (BMeasureLine line in Lines)
			{
				try
				{
					if (line == null)
					{
						continue;
					}
					Vector3 p1 = new Vector3(line.P1);
					Vector3 p2 = new Vector3(line.P2);
					BMeasure bMeasure = new BMeasure(this.Document, IsViewSpecific, p1, p2, Distance,
						OnLeftSide, MeasureType.Single, new MeasureProperties(Props));

					if (bMeasure.IsViewSpecific)
					{
						if (map != null)
						{
							this.Document.InsertExclusively(bMeasure, map, Document.UndoMode.CreateItem);
						}
					}
					else
					{
						this.Document.Insert(bMeasure, Foil, Document.UndoMode.CreateItem);
					}
				}
				catch (Exception error)
				{
					Logging.Log(this, "Failed to create single measurement elements!", error.Message, LoggingType.Error);
				}
			}
			this.Document.DocUndoManager.CloseEntry();

			//remove CMeasure
			this.Document.Remove(this);
		}
		#endregion

		#region Properties

		public MeasureType Type { get { return this.type; } }

		public MeasureLineList Lines { get { return this.lines; } }

		public Vector3List Points { get { return this.points; } }

		public bool LinesBounded { get { return this.linesBounded; } set { this.linesBounded = value; } }

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.None)]
		public MeasureProperties Props { get { return objectProps.GetTypedObject(typeof(MeasureProperties)) as MeasureProperties; } }

		public double Distance { get { return this.distance; } set { this.distance = value; } }

		/// <summary>
		/// The multi measure whose chain this is; null for a measure of its own. The chain is drawn
		/// as a part of it.
		/// </summary>
		public BMeasureMulti ParentMeasure { get { return this.parentMeasure; } set { this.parentMeasure = value; } }

		/// <summary>
		/// Set while the measure is inserted before the objects it measures are in place (e.g. with
		/// the copy of a storey): its lines are then neither built nor inserted.
		/// </summary>
		public bool InsertionBeforeUpdate { get { return this.insertionBeforeUpdate; } set { this.insertionBeforeUpdate = value; } }

		public bool OnLeftSide { get { return this.onLeftSide; } }

		public Vector3 P1 { get { return this.p1; } }

		public Vector3 P2 { get { return this.p2; } }

		private bool IsHeightMeasure { get { return this.type == MeasureType.Height1 || this.type == MeasureType.Height2 || this.type == MeasureType.Height; } }

		/// <summary>
		/// Whether the measure measures the points it was given (not those found along p1-p2).
		/// </summary>
		private bool HasGivenPoints
		{
			get
			{
				return this.type == MeasureType.MultiNPoints || this.type == MeasureType.CumulativeNPoints ||
					this.type == MeasureType.Linear || this.type == MeasureType.XCoord ||
					this.type == MeasureType.YCoord || this.type == MeasureType.Thickness ||
					this.type == MeasureType.Distance || this.type == MeasureType.Angle; // the previews' measures (036 View2DPreviewCrtl)
			}
		}

		/// <summary>
		/// The object the drawing of the measure belongs to: its multi measure, else itself.
		/// </summary>
		internal BaseObject RepresentationOwner { get { return this.parentMeasure != null ? (BaseObject)this.parentMeasure : this; } }
		#endregion
	}
}
