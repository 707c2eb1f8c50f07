/*
 * Represents an evaluation line in a 2D drawing. point1 and point2 span the segment along which
 * values are sampled from the parent detail's temperature or heat-flow plot. point3 anchors the
 * diagrams drawn from those samples. CreateTemperatureCurvePoints fills scalePoints, and
 * Insert2DRep turns them into view objects: a base line with a symmetric curve along the segment,
 * then optional curve, trapezoid and rectangle diagrams stacked at point3. Inside Insert2DRep,
 * ECreateELine scales the values, GetGeometryLocation builds the placement frame, GetDrawData
 * builds polygons, and the two AddEvaluationLine overloads draw fills and axes. Geometric edits
 * change the three points, and Resize also resamples the values.
 */
using Torvolio.PrilaZo.Attributes;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using DraraLio.Fem2DHeat.Plot;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	/// <summary>
	/// Element state is the three points and the sampled scale points. Its settings live in an
	/// EvaluationLineProperties entry of objectProps, which EvaProps looks up on every read.
	/// </summary>
	[Serializable]
	public class EvaluationLineElement : AECElement, ICloneable, ISerializable, IPsiThermElement, IResizableObject
	{
		/// <summary>
		/// Filled by Insert2DRep and OnReconstructReferences with the detail found through the
		/// element's foil.
		/// </summary>
		private BaseObject					parentObj				= null;
		/// <summary>
		/// Hides the base member. Insert2DRep sets it to the detail's flow plot or FEM plot, and
		/// the coloured depiction calls its CalcColor for every fill polygon.
		/// </summary>
		private new PlotElementList			ownPlot					= null;
		/// <summary>
		/// Start of the sampled segment. Each scale point's Distance is measured from here toward
		/// point2.
		/// </summary>
		private Vector3						point1					= null;
		/// <summary>
		/// End of the sampled segment, used by sampling, the base line, the section-number midpoint
		/// and the bounding outline.
		/// </summary>
		private Vector3						point2					= null;
		/// <summary>
		/// Anchor of the stacked diagrams. Insert2DRep uses only its x and y, and builds a
		/// horizontal frame starting at this point.
		/// </summary>
		private Vector3						point3					= null;
		/// <summary>
		/// Sampled values ordered by Distance. SetCurvePoints and the virtual fallback in
		/// Insert2DRep replace the contents, and the list is serialized with the points.
		/// </summary>
		private List<EvaluationScalePoint>	scalePoints				= new List<EvaluationScalePoint>();


		/// <summary>
		/// Copies the three vectors so later edits do not touch the caller's objects. It stores a
		/// new properties object built from the given one and starts at drawing priority 20.
		/// </summary>
		public EvaluationLineElement(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, EvaluationLineProperties properties) : base(doc)
		{
			this.ObjectVersion = 1;

			point1		= p1.Clone() as Vector3;
			point2		= p2.Clone() as Vector3;
			point3		= p3.Clone() as Vector3;

			// ResizePlane takes its origin from this transformation. Move, Rotate and Mirror later
			// change only the points.
			this.transformation.Move(p1);

			EvaluationLineProperties epr = new EvaluationLineProperties(properties);

			int prId = this.objectProps.Add(epr);

			// Insert2DRep compares this flag with the view manager's preference to decide whether
			// to draw at all.
			objectViewSpecific = viewSpecific;

			this.DrawingPriority = 20;
		}

		/// <summary>
		/// Deep-copies the points and every scale point, so the copy can be edited independently.
		/// The cached parent and plot are not copied and stay null until the copy is next drawn.
		/// </summary>
		public EvaluationLineElement(EvaluationLineElement source) : base(source)
		{
			point1		= source.point1.Clone() as Vector3;
			point2		= source.point2.Clone() as Vector3;
			point3		= source.point3.Clone() as Vector3;

			scalePoints	= source.scalePoints.Select(p => new EvaluationScalePoint(p)).ToList();
		}

		/// <summary>
		/// Reads back exactly the keys written by GetObjectData. Renaming a key on one side breaks
		/// loading of saved documents.
		/// </summary>
		protected EvaluationLineElement (SerializationInfo info, StreamingContext context) : base(info, context)
		{
			point1					= info.GetValue ("strPoint1",			typeof (Vector3)) as Vector3;
			point2					= info.GetValue ("strPoint2",			typeof (Vector3)) as Vector3;
			point3					= info.GetValue ("strPoint3",			typeof (Vector3)) as Vector3;
			scalePoints				= info.GetValue ("strScalePoints",		typeof (List<EvaluationScalePoint>)) as List<EvaluationScalePoint>;
		}

		/// <summary>
		/// Returns null when the cached object is not a PsiDetailElement.
		/// </summary>
		public PsiDetailElement ParentObj
		{
			get 
			{
				return parentObj as PsiDetailElement;
			}
			set 
			{
				parentObj = value;
			}
		}

		/// <summary>
		/// Records the detail's DrawHeatFlow setting as of the last draw. When the setting changes,
		/// the values are resampled. It also selects the unit text, W/m² versus K, and the tick
		/// step used for the axes.
		/// </summary>
		public bool IsCurveHeatFlow { get; private set; }

		public new PlotElementList	OwnPlot
		{
			get
			{
				return ownPlot;
			}
			set
			{
				ownPlot = value;
			}
		}

		/// <summary>
		/// Returns the live list, so changes made through it affect drawing and serialization
		/// directly.
		/// </summary>
		public List<EvaluationScalePoint>	ScalePoints
		{
			get
			{
				return scalePoints;
			}
		}

		/// <summary>
		/// Sets the version before the base writes its own data, then appends the three points and
		/// the scale point list under the keys the deserialization constructor reads.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			this.ObjectVersion = 1;

			base.GetObjectData (info, context);

			info.AddValue ("strPoint1",			point1);
			info.AddValue ("strPoint2",			point2);
			info.AddValue ("strPoint3",			point3);
			info.AddValue ("strScalePoints",		scalePoints);
		}

		/// <summary>
		/// Accepts delete, copy, property assignment and the geometric modifications in three
		/// separate checks. Any request matching none of them returns false.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, Modifications.Delete | Modifications.Copy))
				return true;

			if (Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties))
				return true;

			if (Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, Modifications.Move | Modifications.Rotate | Modifications.Resize | Modifications.Transform | Modifications.MoveVertex))
				return true;

			return false;
		}

		/// <summary>
		/// No event description triggers any work here. Every listed case only breaks out of the
		/// switch.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			switch (eventArgs.Description)
			{
				case BaseObjectEventDescription.ColorChanged :
					break;
				case BaseObjectEventDescription.FillColorChanged :
					break;
				case BaseObjectEventDescription.ObjectDeleted :
					break;
				case BaseObjectEventDescription.UndoRedoNodeCreated :
					break;
				case BaseObjectEventDescription.ZLengthChanged  :
					break;
				case BaseObjectEventDescription.ZPositionChanged :
					break;
				case BaseObjectEventDescription.ZMaterialChanged :
					break;
			}
		}

		/// <summary>
		/// Every resize modification is accepted.
		/// </summary>
		public bool CanDoModification(ResizeModifications modification)
		{
			return true;
		}

		/// <summary>
		/// Hands out copies of the points in the order point1, point2, point3. Resize reads the new
		/// geometry back by the same indices 0 to 2.
		/// </summary>
		public IGeo3D ResizeData
		{
			get
			{
				Poly3 p1 = new Poly3();

				p1.Points.Add (new Vector3 (point1));
				p1.Points.Add (new Vector3 (point2));
				p1.Points.Add (new Vector3 (point3));

				return p1;
			}
		}

		/// <summary>
		/// Resizing happens in the XY plane through the transformation origin set in the
		/// constructor.
		/// </summary>
		public Plane ResizePlane
		{
			get
			{
				return new Plane (Vector3.unitZ, this.transformation.Matrix.Origin);
			}
		}

		/// <summary>
		/// After the base handles the resize, the new positions are copied into the three points
		/// and the values are resampled. Geometry that is not a Poly3 ends the method after the
		/// base call. Exceptions are logged with their stack trace and are not rethrown.
		/// </summary>
		public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
		{
			base.Resize (resizeData, createUndoEntry);

			try
			{
				Poly3 p = resizeData.newGeo as Poly3;

				if (p == null)
					return;

				// Values are copied into the existing vectors rather than replacing them, so the
				// drag points built by GetDragPoints, which hold these same objects, see the new
				// positions.
				point1.CopyValuesFrom (p.Points[0]);
				point2.CopyValuesFrom (p.Points[1]);
				point3.CopyValuesFrom (p.Points[2]);

				// The segment may have changed length or direction, so the samples are taken again
				// from the detail that owns the foil.
				PsiDetailElement owner = PsiDetailElement.Find(this.Foil);

				CreateTemperatureCurvePoints(owner);
			}
			catch (Exception x)
			{
				Logging.Log (null, x.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Records the undo state before the points change. Only the three points are translated.
		/// Distances along the segment do not change, so the samples are kept.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			if (createUndoEntry)
				this.Document.DocUndoManager.AddElement (this);

			point1.Translate (translation);
			point2.Translate (translation);
			point3.Translate (translation);
		}

		/// <summary>
		/// The element leaves the view managers before its points change and is inserted again
		/// afterwards, so its 2D representation is rebuilt from the rotated positions. Each point
		/// is rotated about the Z axis through center.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			if (createUndoEntry)
				this.Document.DocUndoManager.AddOneEntry (UndoManager.UndoType.Element, this, ResourceHelper.GetString ("strEvaluationLineSingular"));

			this.Document.ViewManRemove (this, true);

			point1.RotateZ (center, angle);
			point2.RotateZ (center, angle);
			point3.RotateZ (center, angle);

			this.Document.ViewManInsert (this, true);
		}

		/// <summary>
		/// Applies a mirror matrix built from center and axis to all three points. It then
		/// exchanges point1 and point2, with the same view-manager removal and reinsertion as
		/// Rotate.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			if (createUndoEntry)
				this.Document.DocUndoManager.AddOneEntry (UndoManager.UndoType.Element, this, ResourceHelper.GetString ("strEvaluationLineSingular"));

			Matrix4 mir = new Matrix4 ();
			mir.InitMirrored (center, axis);

			this.Document.ViewManRemove (this, true);

			point1.Transform (mir);
			point2.Transform (mir);
			point3.Transform (mir);

			// We must preserve the winding order, so we swap p1 and p2:

			Vector3 p1 = new Vector3 (point1);

			// point1's old value survives only in the copy p1, which then goes into point2. point3
			// keeps its mirrored position.
			point1.CopyValuesFrom (point2);

			point2.CopyValuesFrom (p1);

			this.Document.ViewManInsert (this, true);
		}

		public override void Mirror(Plane plane, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Applies the matrix to the three points only.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			point1.Transform(matrix);
			point2.Transform(matrix);
			point3.Transform(matrix);
		}

		/// <summary>
		/// For project and individual dragging, returns one drag point per stored vector, linked to
		/// the live objects, so dragging moves point1, point2 and point3 directly. The drag points
		/// form an open polyline. Other drag types are handled by the base.
		/// </summary>
		public override DragPointList GetDragPoints(DragPoint.eType type)
		{
			if (type == DragPoint.eType.Project || type == DragPoint.eType.Individual)
			{
				DragPointList dragPs = new DragPointList ();
				dragPs.Add (new DragPoint () { Type = DragPoint.eType.Project, LinkPoint1 = point1, LinkPoint2 = null, IsModified = false });
				dragPs.Add (new DragPoint () { Type = DragPoint.eType.Project, LinkPoint1 = point2, LinkPoint2 = null, IsModified = false });
				dragPs.Add (new DragPoint () { Type = DragPoint.eType.Project, LinkPoint1 = point3, LinkPoint2 = null, IsModified = false });
				dragPs.IsClosedPoly = false;

				return dragPs;
			}

			return base.GetDragPoints (type);
		}

		/// <summary>
		/// Builds the whole 2D representation and adds it in one call at the end. It skips the view
		/// manager when the view-specific setting does not match. It finds the detail, refreshes
		/// the samples if the heat-flow setting changed, picks the plot and, when needed, replaces
		/// the samples with a virtual pair. It then draws the symmetric curve along the segment,
		/// followed by the enabled diagrams stacked from point3.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			try
			{
				// delete if not valid viewSpecific or normal or viewman is null
				if (viewMan.PrefersViewSpecific)
				{
					// A view-specific manager shows only view-specific elements, and any other
					// manager shows only elements that are not view-specific.
					if (! IsViewSpecific)
						return;
				}
				else // normal or 3D Viewman
				{
					if ( IsViewSpecific)
						return;
				}

				// Nothing is drawn when the foil has no detail or when the detail's
				// DrawEvaluationLines setting is off.
				PsiDetailElement detail = PsiDetailElement.Find(this.Foil);

				if (detail == null || ! detail.PsiProps.DrawEvaluationLines)
					return;

				parentObj = detail;

				if (parentObj == null)
					return;

				// Resamples only when the heat-flow setting differs from the cached one. On the
				// first draw the cached value is false, so a detail showing temperatures does not
				// trigger a resample here.
				if (IsCurveHeatFlow != detail.PsiProps.DrawHeatFlow)
				{
					IsCurveHeatFlow = detail.PsiProps.DrawHeatFlow;

					CreateTemperatureCurvePoints (detail);
				}

				bool isVirtual = false;

				// The plot matches the quantity being shown. Its colours are used later for the
				// coloured depiction.
				if (IsCurveHeatFlow)
					ownPlot = detail.GetFlowPlot();
				else
					ownPlot = detail.GetFemPlot();

				// Without a plot, or with fewer than two samples, the element cannot show real
				// values. The samples are replaced by a two-point placeholder over the segment
				// length, valued -5 and 20 with HasTemperature false. The later diagrams are then
				// drawn grey and labelled as virtual. These placeholders stay in scalePoints and
				// are serialized if the element is saved.
				if (ownPlot == null || scalePoints.Count < 2)
				{
					//
					// create virtual line values
					//

					double dist		= point1.GetDistanceTo(point2);
					scalePoints.Clear();
					scalePoints.Add(new EvaluationScalePoint() { Distance = 0.0, Temperature = -5.0, HasTemperature = false });
					scalePoints.Add(new EvaluationScalePoint() { Distance = dist, Temperature = 20.0, HasTemperature = false });
					isVirtual = true;
				}

				double	fullHeight					= 1.25 * EvaProps.MaxAmplitudeHeight;
				// Offset of the next diagram from point3. It starts at 0, and each drawn diagram
				// reduces it by that diagram's height plus a text height, so diagrams stack one
				// after another instead of overlapping.
				double	offsetArc					= 0.0;

				// Plain black base line from point1 to point2. It is drawn whether or not any
				// diagram is enabled.
				LineProperties 	lp					= new LineProperties(0.18f, Color.Black);
				V2DObjectList	v2DObjectList		= new V2DObjectList();
				V2DLine			v2DLineA			= new V2DLine(
																	new Line2(point1.x, point1.y, point2.x, point2.y), 
																	lp, 
																	V2DObjectBehaviorFlags.Dynamic);

				v2DLineA.Visible = true;
				v2DObjectList.Add(v2DLineA);

				double				maxValue			= 1.0;
				// Scales the samples to MaxSymAmplitudeHeight for the small curve drawn on the
				// segment itself. The minimum and maximum returned here are overwritten by the
				// next call.
				List<Vector3>		ePoints				= ECreateELine(scalePoints, EvaProps.MaxSymAmplitudeHeight, out maxValue, out double minS, out double maxS);

				// Point3 equals point1 and the offset is zero, so GetGeometryLocation places this
				// curve directly on the segment. Only the fill overload is called, so it gets no
				// axes, but it does get the section-number circle at the segment midpoint. It is
				// always drawn as non-virtual and mono.
				EvaluationLineData	curveDataSymmetric	= 
				new EvaluationLineData()
				{
					DrawSectionNumber				= true,
					IsVirtual						= false,
					DepictionTyp					= EvaluationLineProperties.eDepictionTyp.Mono,
					SequenceTyp						= EvaluationLineProperties.eSequenceTyp.Curvce,
					FillColorAsInt					= EvaProps.FillSymColorAsInt,
					FillTransparentFactor			= EvaProps.FillSymTransparentFactor,
					Locations						=
					new IOData()
					{
						DistanceToPoint3			= 0.0,
						Point1						= new Vector2(point1),
						Point2						= new Vector2(point2),
						Point3						= new Vector2(point1)
					},
				};
															
				AddEvaluationLine (
					viewMan, 
					curveDataSymmetric,
					v2DObjectList,
					ePoints);

				// Rescales to MaxAmplitudeHeight. The factor returned in maxValue is reused for
				// the trapezoid and rectangle, so all three diagrams share one vertical scale even
				// when the curve itself is disabled.
				ePoints = ECreateELine(scalePoints, EvaProps.MaxAmplitudeHeight, out maxValue, out minS, out maxS);

				bool sectionCaption = true;

				if (EvaProps.HasCurve)
				{
					// Point1 is point3 and Point2 is one unit to its right, so the frame is
					// horizontal with its origin at point3, whatever the direction of the segment.
					// Distances along the segment map one-to-one onto the x axis.
					EvaluationLineData curveData =
					new EvaluationLineData ()
					{
						WithSectionCaption		= sectionCaption,
						IsVirtual				= isVirtual,
						DepictionTyp			= EvaProps.DepictionType,
						SequenceTyp				= EvaluationLineProperties.eSequenceTyp.Curvce,
						FillColorAsInt			= EvaProps.FillColorAsInt,
						FillTransparentFactor	= EvaProps.FillTransparentFactor,
						Locations				= 
						new IOData ()
						{
							DistanceToPoint3 = offsetArc,
							Point1 = new Vector2 (point3.x, point3.y),
							Point2 = new Vector2 (point3.x + 1, point3.y),
							Point3 = new Vector2 (point3.x, point3.y)
						},


					};

					// The axis overload runs first because it returns delta, the height this
					// diagram used. The fill overload then draws the curve into the same list.
					AddEvaluationLine (
						viewMan, 
						curveData,
						v2DObjectList,
						ePoints,
						maxValue,
						minS,
						maxS,
						out var delta);

					AddEvaluationLine (
						viewMan, 
						curveData,
						v2DObjectList,
						ePoints);

					// Example: delta 0.45 and TextHeight2 0.02 move the next diagram 0.47 further
					// out. Clearing sectionCaption means only the first drawn diagram receives the
					// caption.
					fullHeight		= delta + EvaProps.TextHeight2;

					offsetArc -= fullHeight;

					sectionCaption = false;
				}

				if (EvaProps.HasTrapez)
				{
					EvaluationLineData curveDataTrapez =
						new EvaluationLineData ()
						{
							WithSectionCaption		= sectionCaption,
							IsVirtual				= isVirtual,
							DepictionTyp			= EvaProps.DepictionType,
							SequenceTyp				= EvaluationLineProperties.eSequenceTyp.Trapez,
							FillColorAsInt			= EvaProps.FillColorAsInt,
							FillTransparentFactor	= EvaProps.FillTransparentFactor,
							Locations				= 
								new IOData ()
								{
									DistanceToPoint3 = offsetArc,
									Point1 = new Vector2 (point3.x, point3.y),
									Point2 = new Vector2 (point3.x + 1, point3.y),
									Point3 = new Vector2 (point3.x, point3.y)
								}
						};

					// The trapezoid is built from the stored samples, not from ePoints, and then
					// scaled with the curve's factor, so its height is directly comparable to the
					// curve.
					List<EvaluationScalePoint> trapez	= FCreateTrapez ();
					List<Vector3> trapezPs				= ECreateELine (maxValue, trapez, out double minTrapez, out double maxTrapez);

					AddEvaluationLine (
						viewMan, 
						curveDataTrapez,
						v2DObjectList,
						trapezPs,
						maxValue,
						minTrapez,
						maxTrapez,
						out var delta);

					AddEvaluationLine (
						viewMan, 
						curveDataTrapez,
						v2DObjectList,
						trapezPs);

					fullHeight		 = delta + EvaProps.TextHeight2;

					offsetArc		-= fullHeight;

					sectionCaption	 = false;
				}

				// The rectangle is the last diagram, so its height is discarded and offsetArc is
				// not advanced.
				if (EvaProps.HasRectangle)
				{
					EvaluationLineData curveDataRect =
						new EvaluationLineData ()
						{
							WithSectionCaption		= sectionCaption,
							IsVirtual				= isVirtual,
							DepictionTyp			= EvaProps.DepictionType,
							SequenceTyp				= EvaluationLineProperties.eSequenceTyp.Rectangle,
							FillColorAsInt			= EvaProps.FillColorAsInt,
							FillTransparentFactor	= EvaProps.FillTransparentFactor,
							Locations				= 
								new IOData ()
								{
									DistanceToPoint3 = offsetArc,
									Point1 = new Vector2 (point3.x, point3.y),
									Point2 = new Vector2 (point3.x + 1, point3.y),
									Point3 = new Vector2 (point3.x, point3.y)
								}
						};

					// Mean value over the whole segment, placed at the first and last distances
					// and scaled with the same shared factor.
					List<EvaluationScalePoint>	rect	= FCreateRect ();
					List<Vector3>				rectPs	= ECreateELine(maxValue, rect, out double minRect, out double maxRect);

					AddEvaluationLine (
						viewMan, 
						curveDataRect,
						v2DObjectList,
						rectPs,
						maxValue,
						minRect,
						maxRect,
						out var _);

					AddEvaluationLine (
						viewMan, 
						curveDataRect,
						v2DObjectList,
						rectPs);
				}

				// All objects collected above are handed to the view manager together. If an
				// exception occurs earlier, nothing is inserted because this call is never
				// reached.
				viewMan.InsertV2DObjectList (this, v2DObjectList);
			}
			catch (Exception x)
			{
				Logging.Log (this, x.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Builds the straight line with the same area and the same first moment as the sampled
		/// polyline. Each segment's area is taken to act at the segment's midpoint. delta equals
		/// 2·M1 − A·L, which is b·L³/6 for a line a + b·x, so g is b·L/2, start is a and m is the
		/// slope b. Example: distances 0, 1, 2 with values 0, 0, 10 give area 5, delta 5, g 3.75
		/// and start −1.25, so the points are −1.25, 2.5 and 6.25. Fewer than two samples give an
		/// empty list.
		/// </summary>
		private List<EvaluationScalePoint> FCreateTrapez()
		{
			List<EvaluationScalePoint>	trapez	= new List<EvaluationScalePoint>();
			int sCount							= scalePoints.Count;

			if (sCount < 2)
				return trapez;

			double area				= 0.0;
			double distance			= scalePoints[sCount - 1].Distance - scalePoints[0].Distance;
			double momement			= 0.0; 
			double momement2		= 0.0; 

			// Samples without a temperature still take part with their stored Temperature, which
			// the sampler sets to 0.0.
			for (int i = 1; i < sCount; i++)
			{
				double dist			= scalePoints[i].Distance - scalePoints[i-1].Distance;
				double value		= (scalePoints[i].Temperature + scalePoints[i-1].Temperature) / 2.0;
				double val			= dist * value;

				area				+= val;

				double tDistance	= scalePoints[i - 1].Distance + dist / 2.0; 

				momement			+= val * tDistance;

				// Lever arm of the segment's midpoint measured from the end of the line. The
				// difference between the two moments feeds the slope.
				double tDistance2	= distance - scalePoints[i].Distance + dist / 2.0;

				momement2			+= val * tDistance2;
			}

			double averageV		= area / distance;
			double delta		= momement - momement2;
			double g			= 3.0 * delta / (distance * distance);
			double start		= averageV - g;
			double m			= (averageV + g - start) / distance;
			double value1		= start;

			trapez.Add(new EvaluationScalePoint() { Distance = scalePoints[0].Distance, Temperature = value1, HasTemperature = true });

			// Emits one point per original sample, so the trapezoid has the same distances as the
			// curve, and the zero-crossing logic in ECreateELine can split it in the same way.
			for (int i = 1; i < sCount; i++)
			{
				double dist			= scalePoints[i].Distance - scalePoints[i - 1].Distance;

				value1				= value1 + m * dist;

				trapez.Add(new EvaluationScalePoint() { Distance = scalePoints[i].Distance, Temperature = value1 , HasTemperature = true });
			}

			return trapez;
		}

		/// <summary>
		/// Area by the trapezoid rule divided by the total length gives the mean value, returned as
		/// a flat two-point line from the first to the last distance. Example: values 0, 0, 10 at
		/// 0, 1, 2 give area 5 and a mean of 2.5. Fewer than two samples give an empty list.
		/// </summary>
		private List<EvaluationScalePoint> FCreateRect ()
		{
			List<EvaluationScalePoint>	rect	= new List<EvaluationScalePoint> ();
			int sCount							= scalePoints.Count;

			if (sCount < 2)
				return rect;

			double area				= 0.0;
			double distance			= scalePoints[sCount - 1].Distance - scalePoints[0].Distance;

			for (int i = 1; i < sCount; i++)
			{
				double dist			= scalePoints [i].Distance - scalePoints[i - 1].Distance;
				double value		= (scalePoints[i].Temperature + scalePoints[i-1].Temperature) / 2.0;
				double val			= dist * value;

				area				+= val;
			}

			double averageV			= area / distance;

			rect.Add(new EvaluationScalePoint() { Distance = scalePoints[0].Distance, Temperature = averageV, HasTemperature = true });
			rect.Add(new EvaluationScalePoint() { Distance = scalePoints[sCount-1].Distance, Temperature = averageV, HasTemperature = true });

			return rect;
		}

		/// <summary>
		/// Draws the filled diagram polygons for already scaled points. A virtual diagram becomes
		/// translucent grey outlines and the method returns. The coloured depiction fills each
		/// segment with the plot colour and then adds black outlines. Any other depiction fills
		/// outlines of the requested shape with one colour. Afterwards, if requested, a white
		/// circle with the section number is drawn at the segment's midpoint.
		/// </summary>
		private void AddEvaluationLine (
										ViewMan2D			v2DViewMan, 
										EvaluationLineData	pointData,
										V2DObjectList		v2DList, 
										List<Vector3>		ePs)
		{
			if (pointData.IsVirtual)
			{
				// The grey uses alpha 50 of 255 and ignores the configured colour and
				// transparency.
				Color	evColor	= Color.FromArgb(50, Color.Gray);

				List<Poly3> p3List = GetDrawData (
										ePs, 
										new EvaluationLineData() 
										{ 
											SequenceTyp = EvaluationLineProperties.eSequenceTyp.Curvce, 
											GetBorderPolys = true, 
											Locations = pointData.Locations
										});

				foreach (var p3 in p3List)
				{
					Poly2 p2 = new Poly2();

					foreach(var pt3 in p3.Points)
					{
						int index = p2.Points.Add(new Vector2(pt3.x, pt3.y));
					}

					p2.Closed				= true;

					LineProperties lp		= new LineProperties();
					lp.Width				= 0.18f;
					lp.LineColor			= Color.Gray;
					lp.LineStyle			= LineStyle.Simple;
					lp.FillProperties		= new FillProperties();
					lp.FillProperties.FillColor = evColor;
					lp.FillProperties.FillStyle = FillStyle.Solid;

					V2DPolygon pSide		= new V2DPolygon(p2, lp.FillProperties, lp, V2DObjectBehaviorFlags.CantMove | V2DObjectBehaviorFlags.CantRotPtM);

					int iSide = v2DList.Add(pSide);
				}

				return;
			}


			// Coloured depiction: one quad per segment, coloured from the plot value at its ends,
			// followed by black outlines without fill so that runs above and below the axis stay
			// visible.
			if (pointData.DepictionTyp == EvaluationLineProperties.eDepictionTyp.Colorred)
			{
				List<Poly3> p3List = GetDrawData (
										ePs, 
										new EvaluationLineData() 
											{ 
													SequenceTyp = pointData.SequenceTyp, 
													GetFillPolys = true, 
													Locations = pointData.Locations 
											});

				foreach (var p3 in p3List)
				{
					Poly2 p2 = new Poly2();

					foreach(var pt3 in p3.Points)
					{
						p2.Points.Add(new Vector2(pt3.x, pt3.y));
					}

					p2.Closed		= true;

					// Picks the value that decides the colour. The mean of the two raw values sets
					// the sign, then the end that lies further from zero on that side is used.
					// Example: raw values 2 and 6 give a mean of 4, so 6 is used. Values −2 and −6
					// give −6.
					float f			= 0.5f * (float)(p3.Points[0].z + p3.Points[1].z);

					if ( f < 0)
					{
						f = (float)Math.Min(p3.Points[0].z, p3.Points[1].z);
					}
					else
					{
						f = (float)Math.Max(p3.Points[0].z, p3.Points[1].z);
					}

					Color evColor	= OwnPlot.CalcColor(f);

					// Example: a transparency factor of 1.0 gives 255 and keeps the colour opaque.
					// A factor of 0.5 gives 127 as the alpha.
					int	tfactor		= (int)(pointData.FillTransparentFactor * 255);

					if (tfactor != 255)
						evColor = Color.FromArgb(tfactor, evColor);

					LineProperties lp2			= new LineProperties();
					lp2.LineColor				= Color.Empty;
					lp2.LineStyle				= LineStyle.None;
					lp2.FillProperties			= new FillProperties();
					lp2.FillProperties.FillColor = evColor;
					lp2.FillProperties.FillStyle = FillStyle.Solid;

					V2DPolygon pSide	= new V2DPolygon(p2, lp2.FillProperties, lp2, V2DObjectBehaviorFlags.CantMove | V2DObjectBehaviorFlags.CantRotPtM);

					int iSide			= v2DList.Add(pSide);
				}

				// Outlines always use the curve sequence, so the same outline shape is drawn
				// whatever the sequence type of the fill.
				List<Poly3> p3ListBorder = GetDrawData (
												ePs, 
												new EvaluationLineData() 
												{ 
													SequenceTyp = EvaluationLineProperties.eSequenceTyp.Curvce, 
													GetBorderPolys = true, 
													Locations = pointData.Locations
												});

				foreach (var p3 in p3ListBorder)
				{
					Poly2 p2 = new Poly2();

					foreach(var pt3 in p3.Points)
					{
						int index = p2.Points.Add(new Vector2(pt3.x, pt3.y));
					}

					p2.Closed						= true;

					LineProperties	lpb				= new LineProperties();
					lpb.Width						= 0.18f;
					lpb.LineColor					= Color.Black;
					lpb.LineStyle					= LineStyle.Simple;
					lpb.FillProperties				= new FillProperties();
					lpb.FillProperties.FillColor	= Color.Empty;
					lpb.FillProperties.FillStyle	= FillStyle.None;

					V2DPolygon pSide				= new V2DPolygon(p2, lpb.FillProperties, lpb, V2DObjectBehaviorFlags.CantMove | V2DObjectBehaviorFlags.CantRotPtM);

					int iSide						= v2DList.Add(pSide);
				}
			}
			else
			{
				// Coral is used when no fill colour is stored, that is when the value is 0.
				// Otherwise the stored ARGB value is used, with its alpha replaced by the
				// transparency factor unless that factor gives 255.
				Color	evColor	= Color.Coral;

				if (pointData.FillColorAsInt != 0)
				{
					evColor			= Color.FromArgb(pointData.FillColorAsInt);
				}

				int	tfactor		= (int)(pointData.FillTransparentFactor * 255);

				if (tfactor != 255)
					evColor = Color.FromArgb(tfactor, evColor);

				// Outline polygons of the requested sequence are filled with the single colour and
				// stroked black, so each run between axis crossings is one polygon.
				List<Poly3> p3List	= GetDrawData (
													ePs, 
													new EvaluationLineData() 
													{
														SequenceTyp = pointData.SequenceTyp, 
														GetBorderPolys = true, 
														Locations = pointData.Locations
													});

				foreach (var p3 in p3List)
				{
					Poly2 p2 = new Poly2();

					foreach(var pt3 in p3.Points)
					{
						p2.Points.Add(new Vector2(pt3.x, pt3.y));
					}

					p2.Closed						= true;

					LineProperties	lp1				= new LineProperties();
					lp1.Width						= 0.18f;
					lp1.LineColor					= Color.Black;
					lp1.LineStyle					= LineStyle.Simple;
					lp1.FillProperties				= new FillProperties();
					lp1.FillProperties.FillColor	= evColor;
					lp1.FillProperties.FillStyle	= FillStyle.Solid;

					V2DPolygon pSide				= new V2DPolygon(p2, lp1.FillProperties, lp1, V2DObjectBehaviorFlags.CantMove | V2DObjectBehaviorFlags.CantRotPtM);

					int iSide						= v2DList.Add(pSide);
				}
			}

			if (pointData.DrawSectionNumber)
			{
				Vector3	center						= (point1 + point2) * 0.5;
				// The radius grows with the length of the section number. Example: TextHeight3
				// 0.01 and the number "12" give max(0.01, 0.012) · 1.5 / 2 = 0.009.
				double r							= Math.Max (EvaProps.TextHeight3, EvaProps.SectionNumber.Length * EvaProps.TextHeight3 * 0.6) * 1.5 / 2;

				Circle2	sectionNumberCircle			= new Circle2 (new Vector2 (center), r);
				Poly2	sectionNumberPoly			= sectionNumberCircle.Discretize ();
				LineProperties	lsb					= new LineProperties();
				lsb.Width							= 0.13f;
				lsb.LineColor						= Color.Black;
				lsb.LineStyle						= LineStyle.Simple;
				lsb.FillProperties					= new FillProperties();
				lsb.FillProperties.FillColor		= Color.White;
				lsb.FillProperties.FillStyle		= FillStyle.Solid;

				V2DPolygon	firstCircle				= new V2DPolygon (sectionNumberPoly, lsb.FillProperties, lsb, V2DObjectBehaviorFlags.CantMove | V2DObjectBehaviorFlags.CantRotPtM);

				firstCircle.DrawingPriority			= DrawingPriority + 1;

				v2DList.Add (firstCircle);

				// The circle is drawn even when there is no section number. Only the text inside
				// it is skipped.
				if (string.IsNullOrEmpty (EvaProps.SectionNumber))
					return;

				Vector3			pos					= (point1 + point2) * 0.5;

				v2DList.Add (CreateV2dText(pos, EvaProps.SectionNumber, v2DViewMan));
			}
		}

		/// <summary>
		/// Draws the axes, ticks, labels and extreme-value lines of one stacked diagram and reports
		/// its total height in delta. minmax is the drawing-unit scale factor. minS and maxS are
		/// the raw extremes of the values. Vertical steps come from the heat-flow or temperature
		/// step size and are multiplied by minmax. Horizontal steps are 0.1 along the unscaled
		/// distance.
		/// </summary>
		private void AddEvaluationLine (
			ViewMan2D			v2DViewMan, 
			EvaluationLineData	pointData,
			V2DObjectList		v2DList, 
			List<Vector3>		ePs,
			double				minmax,
			double				minS,
			double				maxS,
			out double			delta)
		{
			// delta is set before anything can fail, so the caller always gets a value to advance
			// its offset, even when the frame is degenerate or an exception is swallowed.
			delta = 0.0;

				EvaluationDrawingData	drawingData	= new EvaluationDrawingData();

				drawingData.OwnerV2Dlist		= v2DList;
				drawingData.Owner				= this;
				drawingData.v2dviewmanager		= v2DViewMan;
				drawingData.points				= ePs;

				try
				{
					double				step		= 0.05;
					// Short ticks are 0.025 long, half the 0.05 length of the labelled ticks.
					double				tsenS		= step * 2.0 / 4;

					drawingData.axisPenForCurves	= new LineProperties (0.18f, Color.Black);
					drawingData.excessPen			= new LineProperties (0.18f, Color.Gray);
					drawingData.excessPen.PenStyle	= PenStyle.Dash;

					string unit						= IsCurveHeatFlow ? "W/m²" : "K";

					int	countck						= ePs.Count;
					double borderStep				= 0.1;
					double stepDraw					= IsCurveHeatFlow ? EvaProps.StepFlow : EvaProps.StepKelvin;
					int	zStepping					= 5;
					int		stepping				= 5;

					// At least two steps are drawn, one is added if the steps do not reach the
					// maximum, and one more step of headroom is added before scaling. Example:
					// maxS 23 with step 5 gives 4, then 5 because 20 < 23, so the height is 6 · 5
					// · minmax, which is 0.6 for minmax 0.02.
					int	numOfPosSteps				= Math.Max (2, (int)(Math.Abs(maxS) / stepDraw));
					double maxPosHeight				= numOfPosSteps * stepDraw;

					if (maxPosHeight < Math.Abs(maxS))
						numOfPosSteps++;

					maxPosHeight					= (numOfPosSteps + 1) * stepDraw * minmax;

					// Same rule below the axis. Example: minS −5 with step 5 gives 1, raised to
					// the minimum of 2, so the height is 3 · 5 · minmax. A positive minS gives a
					// negative quotient, and the minimum of two steps applies.
					int	numOfNegSteps				= Math.Max (2, (int)(-minS / stepDraw));
					double maxNegHeight				= numOfNegSteps * stepDraw;

					if (maxNegHeight < -minS)
						numOfNegSteps++;

					maxNegHeight					= (numOfNegSteps + 1) * stepDraw * minmax;

					// The last point's distance is the diagram width. The axis extends to the next
					// multiple of 0.1 plus one step. Example: 0.35 gives 3 steps, raised to 4, so
					// the width is 0.5.
					double maxxX					= ePs[countck-1].x;

					int	numOfxSteps					= (int)(maxxX / borderStep);
					double maxxWidth				= numOfxSteps * borderStep;

					if (maxxWidth < maxxX)
						numOfxSteps++;

					maxxWidth						= (numOfxSteps + 1) * borderStep;

					// The total height is both extents plus one caption text height and one tick
					// length.
					delta							= maxPosHeight + maxNegHeight + EvaProps.TextHeight1 + step;

					// Every later line and text is transformed through this frame. A degenerate
					// frame ends the method here, with delta already set.
					drawingData.EPok				= GetGeometryLocation (pointData);

					if (drawingData.EPok == null)
						return;

					string secCaption	= string.Empty;

					// The caption joins the section caption and the section number. It is drawn
					// left-aligned above the higher of the positive extent and one text line.
					if (pointData.WithSectionCaption)
					{
						if (! string.IsNullOrEmpty (EvaProps.SectionCaption))
						{
							secCaption += EvaProps.SectionCaption;
						}

						if (! string.IsNullOrEmpty (EvaProps.SectionNumber))
						{
							secCaption +=  " " + EvaProps.SectionNumber;
						}

						if (! string.IsNullOrEmpty (secCaption))
						{
							double heightxX			= Math.Max (maxPosHeight, step + EvaProps.TextHeight1);

							heightxX				+= EvaProps.TextHeight1 * 2.0;

							double halfCharWidth 	= secCaption.Length * EvaProps.TextHeight1 * 0.7;

							v2DList.Add (CreateV2dText (0.0, heightxX, halfCharWidth, heightxX, secCaption, HAlignment.Left, VAlignment.Center, EvaProps.TextHeight1, drawingData));
						}
					}

					secCaption	= "strMXaxis";

					// The axis label depends on the sequence type, and is replaced for virtual
					// data.
					switch (pointData.SequenceTyp)
					{
						case EvaluationLineProperties.eSequenceTyp.Trapez:
							secCaption	= "strMMeanValueXaxis";
							break;

						case EvaluationLineProperties.eSequenceTyp.Rectangle:
							secCaption	= "strMMeanValue";

							if (! pointData.IsVirtual)
							{
								// A non-virtual rectangle whose extremes are both within 0.01 of
								// zero gets an extra line appended to its label.
								if (Math.Abs (maxS) < 0.01 && Math.Abs (minS) < 0.01)
								{
									secCaption	+= string.Format ("\n-5.0 - +5.0 strRange_Unit", Math.Round (maxS, 1), unit);
								}
							}

							break;
					}

					if (pointData.IsVirtual)
					{
						secCaption	= "strVirtual";
					}

					// Label width is estimated from the character count and is at least half the
					// axis width, so the label is centred roughly over the diagram.
					double halfCharWidthY	= 0.6 * EvaProps.TextHeight2 * 0.7 * secCaption.Length;

					halfCharWidthY			= Math.Max (halfCharWidthY, 0.5 * maxxWidth);

					double xS				= Math.Max (maxPosHeight + step, step + EvaProps.TextHeight2);

					v2DList.Add (CreateV2dText (halfCharWidthY - step, xS, halfCharWidthY + step, xS, secCaption, HAlignment.Center, VAlignment.Center, 0.0, drawingData));
					// Vertical axis through the local origin, from the negative extent to the
					// positive extent, with the unit label at its top.
					v2DList.Add (CreateV2dLine (0.0, -maxNegHeight, 0.0, maxPosHeight, V2DObjectBehaviorFlags.CantRotPtM | V2DObjectBehaviorFlags.Dynamic, drawingData));
					v2DList.Add (CreateV2dText (-step, maxPosHeight, step, maxPosHeight, unit, HAlignment.Center, VAlignment.Center, 0.0, drawingData));

					if (! pointData.IsVirtual)
					{
						// Every fifth tick is long and labelled with its unscaled value, and the
						// others are short. Virtual data gets no ticks, because its values are
						// placeholders.
						for (int i = 0; i < numOfPosSteps; i++)
						{
							double y2Step = (i + 1) * stepDraw * minmax;

							if ((i + 1) % stepping == 0)
							{
								v2DList.Add(CreateV2dLine(-step, y2Step, 0.0, y2Step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));

								double plusStep	= (i + 1) *  stepDraw;

								string txt2	= string.Format("strRange_Unit", Math.Round(plusStep, 0));

								v2DList.Add(CreateV2dText(-2.0 * step, y2Step,-step, y2Step, txt2, HAlignment.Right, VAlignment.Bottom, 0.0, drawingData));
							}
							else
							{
								v2DList.Add(CreateV2dLine(-tsenS, y2Step, 0.0, y2Step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));
							}
						}

						int maxIndex2	= v2DList.Add (CreateV2dText (-2.0 * step, 0.0, -step, 0.0, "0", HAlignment.Right, VAlignment.Bottom, 0.0, drawingData));

						// With fewer than five steps the loop above never reaches a labelled tick.
						// The top step is then labelled on its own. Example: 3 steps of 5 label
						// the value 15.
						if (numOfPosSteps < zStepping)
						{
							double plusStep	= numOfPosSteps *  stepDraw;
							double plusM	= plusStep * minmax;
							string txt2		= string.Format("strRange_Unit", Math.Round(plusStep, 0));

							v2DList.Add(CreateV2dText(-2.0 * step, plusM,-step, plusM, txt2, HAlignment.Right, VAlignment.Bottom, 0.0, drawingData));
						}

						// Mirrors the positive ticks below the axis, using the negative label
						// format.
						for (int i = 0; i < numOfNegSteps; i++)
						{
							double y2Step = (i + 1) * stepDraw * minmax;

							if ((i + 1) % stepping == 0)
							{
								v2DList.Add(CreateV2dLine(-step, -y2Step, 0.0, -y2Step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));

								double minStep	= (i + 1) * stepDraw;

								string txt3		= string.Format("strRange_Unit_m", Math.Round(minStep, 0));

								v2DList.Add(CreateV2dText(-2.0 * step, -y2Step,-step, -y2Step, txt3, HAlignment.Right, VAlignment.Bottom, 0.0, drawingData));
							}
							else
							{
								v2DList.Add(CreateV2dLine(-tsenS, -y2Step, 0.0, -y2Step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));
							}
						}

						if (numOfNegSteps < zStepping)
						{
							double minStep	= numOfNegSteps * stepDraw;
							double minM		= minStep * minmax;

							string txt4		= string.Format("strRange_Unit_m", Math.Round(minStep, 0));

							v2DList.Add(CreateV2dText(-2.0 * step, -minM, -step, -minM, txt4, HAlignment.Right, VAlignment.Bottom, 0.0, drawingData));
						}
					}

					// Horizontal axis from just left of the vertical axis to the rounded width,
					// with its label at the right end.
					int maxIndex3	= v2DList.Add(CreateV2dLine(-step, 0.0, maxxWidth, 0.0, V2DObjectBehaviorFlags.CantRotPtM | V2DObjectBehaviorFlags.Dynamic, drawingData));
					int maxIndex4	= v2DList.Add(CreateV2dText(maxxWidth, 0.0, maxxWidth + step, 0.0, "strMXaxis", HAlignment.Left, VAlignment.Bottom, 0.0, drawingData));

					if (! pointData.IsVirtual)
					{
						for (int i = 0; i < numOfxSteps; i++)
						{
							double xStep = (i + 1) * borderStep;

							// Ticks go below the axis where the interpolated value is non-negative
							// and above it where it is negative, so they sit on the side opposite
							// the diagram at that position.
							if (GetValueColor(xStep, drawingData) >= 0)
							{
								if ((i + 1) % zStepping == 0)
								{
									v2DList.Add(CreateV2dLine(xStep, 0.0, xStep, -step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));

									string txt	= string.Format("strRange", Math.Round(xStep, 1));

									v2DList.Add(CreateV2dText(xStep - step, -step, xStep + step, -step, txt, HAlignment.Center, VAlignment.Top, 0.0, drawingData));
								}
								else
								{
									v2DList.Add(CreateV2dLine(xStep, 0.0, xStep, -tsenS, V2DObjectBehaviorFlags.CantRotPtM, drawingData));
								}
							}
							else
							{
								if ((i + 1) % zStepping == 0)
								{
									v2DList.Add(CreateV2dLine(xStep, 0.0, xStep, step, V2DObjectBehaviorFlags.CantRotPtM, drawingData));

									string txt	= string.Format("strRange", Math.Round(xStep, 1));

									v2DList.Add(CreateV2dText(xStep - step, step, xStep + step, step, txt, HAlignment.Center, VAlignment.Center, 0.0, drawingData));
								}
								else
								{
									v2DList.Add(CreateV2dLine(xStep, 0.0, xStep, tsenS, V2DObjectBehaviorFlags.CantRotPtM, drawingData));
								}

							}
						}

						// Same fallback as for the vertical axis: with fewer than five x steps the
						// last step is labelled on the side chosen by the value there.
						if (numOfxSteps < zStepping)
						{
							double xzStep = numOfxSteps * borderStep;

							if (GetValueColor(xzStep, drawingData) >= 0)
							{
								string txt	= string.Format("strRange", Math.Round(xzStep, 1));

								v2DList.Add(CreateV2dText(xzStep - step, -step, xzStep + step, -step, txt, HAlignment.Center, VAlignment.Top, 0.0, drawingData));
							}
							else
							{
								string txt	= string.Format("strRange", Math.Round(xzStep, 1));

								v2DList.Add(CreateV2dText(xzStep - step, step, xzStep + step, step, txt, HAlignment.Center, VAlignment.Center, 0.0, drawingData));
							}
						}

					}

					double offset	= EvaProps.TextHeight1 * 0.7;

					// Draws a dashed line at the scaled maximum across the width and a dashed
					// vertical at the right end, with the value labelled to the right. This
					// overload of CreateV2dLine adds the lines to the list itself. The label is
					// kept at least one text height above the axis.
					if (maxS > 0.001)
					{
						double posM		= maxS * minmax;

						V2DLine heatF	= CreateV2dLine(0.0, posM, maxxX, posM, drawingData);
						V2DLine heatF2	= CreateV2dLine(maxxX, 0, maxxX, posM, drawingData);
						double posMaxM	= Math.Max (EvaProps.TextHeight1 * 1.0, posM);
						string txt		= pointData.IsVirtual ? 
										"strVirtual" : 
										string.Format("strRangeMax", Math.Round(maxS, 2), unit);

						int maxIndex5	= v2DList.Add(CreateV2dText(maxxX + offset, posMaxM, maxxX + step + offset, posMaxM, txt, HAlignment.Left, VAlignment.Bottom, 0.0, drawingData));
					}

					// Same for the minimum. The label sits at least 1.5 text heights below the
					// axis. When that pushes it below the scaled minimum, delta grows by the gap
					// plus one text height. Example: posNM −0.01 with TextHeight1 0.02 puts the
					// label at −0.03 and adds 0.04 to delta.
					if (minS < -0.001)
					{
						double posNM	= minS * minmax;

						V2DLine heatFN					= CreateV2dLine(0.0, posNM, maxxX, posNM, drawingData);
						V2DLine heatF2N					= CreateV2dLine(maxxX, 0, maxxX, posNM, drawingData);
						double posMinM					= Math.Min (-EvaProps.TextHeight1 * 1.5, posNM);
						string txt						= pointData.IsVirtual ? 
															"strVirtual" : 
															string.Format("strRangeMax", Math.Round(minS, 2), unit);

						int maxIndex6	= v2DList.Add(CreateV2dText(maxxX + offset, posMinM, maxxX + step + offset, posMinM, txt, HAlignment.Left, VAlignment.Bottom, 0.0, drawingData));

						if (posMinM < posNM)
						{
							delta += Math.Abs (posMinM - posNM) + EvaProps.TextHeight1;
						}
					}
				}
				catch
				{
				}
		}

		/// <summary>
		/// Returns the raw value, stored in z, at a distance along the scaled points by linear
		/// interpolation. The first segment containing the distance wins. A zero-width segment
		/// returns its left value. Distances beyond the last point return the last value. Distances
		/// before the first point, or fewer than two points, return 0. Example: (0, z 2) and (1, z
		/// 6) at 0.25 give 3.
		/// </summary>
		private double GetValueColor(double value, EvaluationDrawingData drawingData)
		{
			List<Vector3>	points	= drawingData.points;

			if (points.Count < 2)
				return 0.0;

			int	i	= 1;

			for (; i < points.Count; i++)
			{
				if (value >= points[i - 1].x)
				{
					if (value <= points[i].x)
					{
						double step		= points[i].x - points[i - 1].x;

						if (step > 0.000001)
						{
							double m	= (points[i].z - points[i - 1].z) / step;
							double dx	= value - points[i - 1].x;

							return (points[i - 1].z + m * dx);
						}

						return points[i - 1].z;
					}
				}
			}

			if (value >= points[points.Count - 1].x)
				return points[points.Count - 1].z;

			return 0.0;
		}

		/// <summary>
		/// Returns the scaled polyline, with the raw minimum and maximum in minS and maxS and the
		/// scale factor in truningFactor. It expects a non-empty list, which Insert2DRep guarantees
		/// through its two-point fallback.
		/// </summary>
		private static List<Vector3> ECreateELine (
													List<EvaluationScalePoint>	scaleData,
													double						maxValueLine,
													out double					truningFactor,
													out double					minS,
													out double					maxS)
		{
			minS					= maxS = 0.0;
			truningFactor			= 1.0;

			int	countsc				= scaleData.Count;
			EvaluationScalePoint lsc = scaleData[countsc - 1];


			List<EvaluationScalePoint>	sData	= scaleData;

			// Starting from half the double range keeps the first comparison meaningful without
			// risking overflow in later differences.
			minS	= double.MaxValue / 2.0;
			maxS	= -double.MaxValue / 2.0;

			foreach (var s in sData)
			{
				minS	= Math.Min (minS, s.Temperature);
				maxS	= Math.Max (maxS, s.Temperature);
			}

			double	factS	= maxS - minS;

			factS			= Math.Max (Math.Abs (maxS), factS);
			factS			= Math.Max (Math.Abs (minS), factS);

			// One factor scales every value so that the largest of |max|, |min| and max - min maps
			// to maxValueLine. Example: values -5..20 with height 0.5 give factS 25 and factor
			// 0.02, so 20 maps to 0.4. If all values are zero factS is zero and the factor is
			// maxValueLine itself.
			truningFactor	= factS > 0.0 ? maxValueLine / factS : maxValueLine;

			return ECreateELine(truningFactor, scaleData);
		}

		/// <summary>
		/// Scales with a factor given by the caller, so several diagrams can share the curve's
		/// scale. When every value is within 0.01 of zero, a flat two-point line at half the
		/// factor's height is returned, with raw values 0, so a zero-mean rectangle is still drawn
		/// with some height.
		/// </summary>
		private static List<Vector3> ECreateELine (
													double						truningFactor,
													List<EvaluationScalePoint>	scaleData,
													out double					minS,
													out double					maxS)
		{
			minS					= double.MaxValue / 2.0;
			maxS					= -double.MaxValue / 2.0;

			foreach (var s in scaleData)
			{
				minS	= Math.Min (minS, s.Temperature);
				maxS	= Math.Max (maxS, s.Temperature);
			}

			if (Math.Abs (minS) < 0.01 && Math.Abs (maxS) < 0.01)
			{
				EvaluationScalePoint p1			= scaleData[0];
				EvaluationScalePoint p2			= scaleData[scaleData.Count - 1];

				return new List<Vector3>()
				{
					new Vector3(p1.Distance, 0.5 * truningFactor, 0.0),
					new Vector3(p2.Distance, 0.5 * truningFactor, 0.0)
				};
			}

			return ECreateELine (truningFactor, scaleData);
		}

		/// <summary>
		/// Each output point holds the distance in x, the scaled value in y and the raw value in z.
		/// Between two samples whose scaled values change sign, the axis crossing is inserted with
		/// y and z set to 0, so GetDrawData can split the outline there. Example: 0.2 at 0 and −0.2
		/// at 1 give a slope of −0.4 and a crossing at 0.5. Crossings within 0.00001 of either
		/// sample are not added.
		/// </summary>
		private static List<Vector3> ECreateELine (
													double						truningFactor,
													List<EvaluationScalePoint>	scaleData)
		{
			List<Vector3>	vPoints			= new List<Vector3>();

			int	countsc		= scaleData.Count;

			List<EvaluationScalePoint>	sData	= scaleData;

			vPoints.Add(new Vector3(sData[0].Distance, sData[0].Temperature * truningFactor, sData[0].Temperature));

			for (int i = 1; i < countsc; i++)
			{
				double lt			= sData[i - 1].Temperature * truningFactor;
				double rt			= sData[i].Temperature * truningFactor;

				if (lt > 0.000001 && rt < 0 || rt > 0.000001 && lt < 0)
				{
					double distV	= sData[i].Distance - sData[i - 1].Distance;
					double m2		= (rt - lt) / distV;

					if (Math.Abs(m2) > 0.0000001)
					{
						double dt		= Math.Abs(lt / m2);
						double distup	= sData[i - 1].Distance + dt;

						if (distup > (sData[i - 1].Distance + 0.00001) && distup < (sData[i].Distance - 0.00001))
							vPoints.Add(new Vector3(distup, 0.0, 0.0));
					}

					vPoints.Add(new Vector3(sData[i].Distance, sData[i].Temperature * truningFactor, sData[i].Temperature));
				}
				else
				{
					vPoints.Add(new Vector3(sData[i].Distance, sData[i].Temperature * truningFactor, sData[i].Temperature));
				}
			}

			return vPoints;
		}

		/// <summary>
		/// Builds the local-to-world frame for a diagram. The x axis runs from Point1 to Point2.
		/// The frame is moved along the left normal by the distance of Point3 from that line, then
		/// shifted by DistanceToPoint3 in y. The distance is unsigned, so Point3 sets only how far
		/// the frame moves, not to which side. It returns null when Point1 and Point2 are less than
		/// 0.001 apart, and every caller treats null as nothing to draw.
		/// </summary>
		private Matrix34 GetGeometryLocation(EvaluationLineData	pointData)
		{
			Vector2				EP1		= new Vector2(pointData.Locations.Point1);
			Vector2				EP2		= new Vector2(pointData.Locations.Point2);

			if (EP1.GetDistanceTo(EP2) < 0.001)	//Linelength
				return null;

			Vector2	right			= new Vector2(EP2 - EP1);
			right					= right.Normalized();

			Vector2	up				= new Vector2 (-right.y, right.x);

			Line2	fG2				= new Line2(EP1, EP2);
			double dist				= fG2.GetDistanceTo(new Vector2(pointData.Locations.Point3));

			Vector3	pp1				= new Vector3(EP1 + up * dist);
			Vector3	pp2				= new Vector3(EP2 + up * dist);

			Matrix34 mm1			= Matrix34.Translation (0, pointData.Locations.DistanceToPoint3, 0.0);
			Matrix34 mm2			= Matrix34.FromTwoPoints (pp1, pp2);

			Matrix34 tempBerMat		= mm1 * mm2;

			return tempBerMat;
		}

		/// <summary>
		/// Turns scaled points into world polygons in up to three modes, each selected by a flag.
		/// Fill mode gives one quad per segment between the axis and the curve, keeping the raw
		/// values in z for colouring. Border mode gives one closed outline per run between axis
		/// points. An empty list comes back when the frame is degenerate.
		/// </summary>
		private List<Poly3> GetDrawData (List<Vector3> ePoints, EvaluationLineData pointData)
		{
			List<Poly3>		returnList		= new List<Poly3>();
			Matrix34		tempBerMat		= GetGeometryLocation (pointData);

			if (tempBerMat == null)
				return returnList;

			if (pointData.GetFillPolys)
			{
				int	countck		= ePoints.Count;

				for (int i = 1; i < countck; i++)
				{
					Vector3 v3		= ePoints[i - 1];
					Vector3 v4		= ePoints[i];

					Poly3 p = new Poly3();
					p.Points.Add(tempBerMat.MultPoint(new Vector3(v3.x, 0.0, v3.z)));
					p.Points.Add(tempBerMat.MultPoint(new Vector3(v4.x, 0.0, v4.z)));
					p.Points.Add(tempBerMat.MultPoint(new Vector3(v4.x, v4.y, v4.z)));
					p.Points.Add(tempBerMat.MultPoint(new Vector3(v3.x, v3.y, v3.z)));

					returnList.Add(p);
				}
			}

			if (pointData.GetBorderPolys)
			{
				int				countck		= ePoints.Count;
				List<List<Vector3>>	polyList	= new List<List<Vector3>>();
				List<Vector3>		currentPoly	= new List<Vector3>();
				currentPoly.Add(ePoints[0]);

				// Points on the axis close the current run, if that run has left the axis, and
				// start the next run. Example: y values 0, 0.2, 0.3, 0, −0.1, 0 give two runs, one
				// above and one below the axis.
				for (int i = 0; i < countck; i++)
				{
					Vector3 v4		= ePoints[i];

					if (Math.Abs(v4.y) < 0.00000001)
					{
						if (! (Math.Abs(currentPoly[currentPoly.Count - 1].y) < 0.00000001))
						{
							currentPoly.Add(v4);

							polyList.Add(currentPoly);
						}

						currentPoly = new List<Vector3>();
						currentPoly.Add(v4);
					}
					else
					{
						currentPoly.Add(v4);
					}

					// A run that ends off the axis is still kept when it has more than one point.
					if (i == (countck -1))
						if (currentPoly.Count > 1)
							polyList.Add(currentPoly);
				}

				foreach (var v in polyList)
				{
					countck	= v.Count;

					if (countck > 1)
					{
						Poly3	woPoly		= new Poly3();

						// Each outline starts with the run's projection onto the axis, then goes
						// back along the curve. Its end points are added only where they lie off
						// the axis, so no vertex is repeated.
						int ins1			= woPoly.Points.Add(new Vector3(v[0].x, 0.0, 0.0));
						int ins2			= woPoly.Points.Add(new Vector3(v[countck-1].x, 0.0, 0.0));

						if (Math.Abs(v[countck-1].y) > 0.00000001)
						{
							int ins22		= woPoly.Points.Add(new Vector3(v[countck-1]));
						}

						for (int i = countck - 2; i > 0; i--)
						{
							int insv		= woPoly.Points.Add(new Vector3(v[i]));
						}

						if (Math.Abs(v[0].y) > 0.00000001)
						{
							int ins23		= woPoly.Points.Add(new Vector3(v[0]));
						}

						woPoly.Closed		= true;

						// The outline is built in diagram coordinates and moved into place with
						// the frame at the end.
						woPoly.Transform(new Matrix4(tempBerMat));

						returnList.Add(woPoly);
					}
				}
			}

			if (pointData.GetScaleLines)
			{
				int			countck				= ePoints.Count - 1;
				Poly3		firstLine			= new Poly3();

				if (ePoints[0].y > 0.0)
				{
					int iGI1					= firstLine.Points.Add(tempBerMat.MultPoint(ePoints[0].x, 0.0, ePoints[0].z));
					int ins2					= firstLine.Points.Add(tempBerMat.MultPoint(ePoints[0]));
				}
				else
				{
					int iGI2					= firstLine.Points.Add(tempBerMat.MultPoint(ePoints[0]));
					int ins2					= firstLine.Points.Add(tempBerMat.MultPoint(ePoints[0].x, 0.0, ePoints[0].z));
				}

				int ins3						= firstLine.Points.Add(tempBerMat.MultPoint(ePoints[0]));

				returnList.Add(firstLine);

				Poly3 secondLine				= new Poly3();

				if (ePoints[countck].y < 0.0)
				{
					int ins21					= secondLine.Points.Add(tempBerMat.MultPoint(ePoints[countck].x, 0.0, ePoints[countck].z));
					int ins22					= secondLine.Points.Add(tempBerMat.MultPoint(ePoints[countck]));
				}
				else
				{
					int ins22					= secondLine.Points.Add(tempBerMat.MultPoint(ePoints[countck]));
					int ins21					= secondLine.Points.Add(tempBerMat.MultPoint(ePoints[countck].x, 0.0, ePoints[countck].z));
				}

				int ins32						= secondLine.Points.Add(tempBerMat.MultPoint(ePoints[countck]));

				returnList.Add(secondLine);
			}

			return returnList;
		}

		public override void ConstructSolidGeometry ()
		{
			base.ConstructSolidGeometry ();

			// Nothing to add
		}

		public override void Insert3DRep (ViewMan3D viewMan)
		{
			// Nothing to add
		}

		/// <summary>
		/// Gives a bounding box of the element's drawn extent. It returns null when there is no
		/// view manager, when the view manager is empty, or when its first entry is not a
		/// ViewMap2D.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			// this is a simple approximation

			if (viewMan == null)
				return null;

			if (viewMan.Count == 0)
				return null;

			if (viewMan[0] as ViewMap2D == null)
				return null;

			return new Poly2(aux()).GetBBox().CreatePolygon();
		}

		/// <summary>
		/// Outline used for the bounding box. It covers a band of ±MaxSymAmplitudeHeight around the
		/// segment, plus an area at point3 tall enough for every enabled diagram. That area runs
		/// from half an amplitude above to one amplitude and text height per diagram below.
		/// Example: two diagrams with amplitude 0.1 and text 0.01 reach 0.22 below. A segment
		/// shorter than 0.000001 falls back to the three points.
		/// </summary>
		private Poly3 aux()
		{
			Matrix34 mat		= Matrix34.FromTwoPoints(point1, point2);

			double tLength		= point1.GetDistanceTo(point2);

			if (tLength > 0.000001)
			{
				Poly3 poCurve = new Poly3();
				int ins1 = poCurve.Points.Add(mat.MultPoint(new Vector3(0, - EvaProps.MaxSymAmplitudeHeight, 0.0)));	
				int ins2 = poCurve.Points.Add(mat.MultPoint(new Vector3(tLength, - EvaProps.MaxSymAmplitudeHeight, 0.0)));	
				int ins3 = poCurve.Points.Add(mat.MultPoint(new Vector3(tLength, EvaProps.MaxSymAmplitudeHeight, 0.0)));
				int ins4 = poCurve.Points.Add(mat.MultPoint(new Vector3(0, EvaProps.MaxSymAmplitudeHeight, 0.0)));	

				double eCounter = 0.0;
	
				if (EvaProps.HasCurve)
					eCounter++;
				if (EvaProps.HasTrapez)
					eCounter++;
				if (EvaProps.HasRectangle)
					eCounter++;

				// Same horizontal frame at point3 as the stacked diagrams, one segment length
				// wide.
				Matrix34 mat2		= Matrix34.FromTwoPoints(point3, point3 + new Vector3(tLength, 0, 0));

				double fact2		= 0.5 * EvaProps.MaxAmplitudeHeight;
				double hei			= eCounter * (EvaProps.TextHeight2 + EvaProps.MaxAmplitudeHeight);

				int ins12			= poCurve.Points.Add(mat2.MultPoint(new Vector3(0.0, fact2, 0.0)));
				int ins22			= poCurve.Points.Add(mat2.MultPoint(new Vector3(tLength, fact2, 0.0)));
				int ins32			= poCurve.Points.Add(mat2.MultPoint(new Vector3(tLength, -hei, 0.0)));
				int ins42			= poCurve.Points.Add(mat2.MultPoint(new Vector3(0.0, -hei, 0.0)));

				return poCurve;
			}

			Poly3 poCurve2 = new Poly3();

			poCurve2.Points.Add(new Vector3(point1));
			int ins21		= poCurve2.Points.Add(new Vector3(point2));
			int ins23		= poCurve2.Points.Add(new Vector3(point3));

			return poCurve2;
		}

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry ();
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// After loading, the cached parent is resolved again from the foil, because the
			// reference itself is not serialized.
			ParentObj = PsiDetailElement.Find(this.Foil);
		}

		protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
		{
			base.OnDocumentBaseObjectModified (sender, eventArgs);
		}

		public override object Clone()
		{
			EvaluationLineElement		element = new EvaluationLineElement (this);

			// A copy gets a fresh identity, while CloneUndo keeps the original identity so that
			// undo restores the same object.
			element.objectGuid = System.Guid.NewGuid ();

			return element;
		}

		public override object CloneUndo()
		{
			EvaluationLineElement		element = new EvaluationLineElement (this);

			return element;
		}

		/// <summary>
		/// Prepares the property dialog page.
		/// </summary>
		/// <param name="args">CyDialogPageArgs</param>
		/// <returns>The list of pages.</returns>
		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			// Without a page dialog there is nothing to prepare and null is returned. Changes made
			// on these pages are marked as needing a foil recalculation.
			if (args.PageDialog == null)
				return null;

			args.PageDialog.Text		= ResourceHelper.GetString ("strEvaluationLineSingular");

			System.Collections.IList list = AddDialogPages(args);

			args.PageDialog.DataEventHandling	= PageEventHandlingType.UseBaseObjectNamespace | PageEventHandlingType.NeedFoilRecalculation;

			return list;
		}

        #region IPsiThermElement Members
        /// <summary>
        /// Returns if this element is part of PsiTherm or not
        /// </summary>
        /// <returns>True, if this element is part of PsiTherm, false otherwise.</returns>
        public bool IsPartOfPsiTherm
        {
            get { return true; }
        }

        /// <summary>
        /// Checks whether this element needs a new calculation of the psi values
        /// </summary>
        /// <returns>True, if a new calculation is necessary, false otherwise.</returns>
        public bool NewCalculationIsNecessary
        {
            get { return false; }
        }
        #endregion

		/// <summary>
		/// The setter replaces the vector object, unlike Resize, which copies values into the
		/// existing one.
		/// </summary>
		public Vector3	StartPoint
		{
			get
			{
				return point1;
			}
			set
			{
				point1 = value;
			}
		}

		public Vector3	EndPoint
		{
			get
			{
				return point2;
			}
			set
			{
				point2 = value;
			}
		}

		/// <summary>
		/// Returns the first EvaluationLineProperties entry in objectProps, or null. Most drawing
		/// code reads it without checking for null.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strEvaluationLineSingular")]
		public EvaluationLineProperties EvaProps
		{
			get
			{
				foreach (BaseProperties props in this.objectProps)
				{
					if (props as EvaluationLineProperties != null)
						return props as EvaluationLineProperties;
				}

				return null;
			}
		}

		/// <summary>
		/// Replaces the contents and keeps the same list object, storing the given point objects
		/// themselves. Null leaves the list empty.
		/// </summary>
		public void		SetCurvePoints(List<EvaluationScalePoint> points)
		{
			scalePoints.Clear();

			if (points != null)
				scalePoints.AddRange(points);
		}

		/// <summary>
		/// Samples the detail's plot along a segment. There are round(length / 0.01) steps, at
		/// least 5 and at most 100, with one more step when a step would exceed MinPointDistance.
		/// Values are taken at every step boundary, so there are steps + 1 samples. Example: length
		/// 0.35 gives 35 steps of 0.01, or 36 steps and 37 samples if MinPointDistance is 0.005. A
		/// segment shorter than 0.0001 yields an empty list.
		/// </summary>
		public static List<EvaluationScalePoint> CreateTemperatureCurvePoints(PsiDetailElement detail, Vector2 p1, Vector2 p2, EvaluationLineProperties props)
		{
			double length		= p1.GetDistanceTo(p2);

			if (length < 0.0001)
				return new List<EvaluationScalePoint>();

			Vector2 dir			= (p2 - p1) * 1.0 / length;

			int iterations		= (int)Math.Max(5, Math.Round(length / 0.010, 0));
			iterations			= Math.Min(100, iterations);

			double stepVar		= length / iterations;

			if (stepVar > props.MinPointDistance)
			{
				iterations++;
				stepVar		= length / iterations;
			}

			List<EvaluationScalePoint>	points	= new List<EvaluationScalePoint>();
			// The plot is chosen from the detail's current heat-flow setting, the same choice
			// Insert2DRep makes.
			PlotElementList ownPlot				= detail.PsiProps.DrawHeatFlow ? detail.GetFlowPlot() : detail.GetFemPlot();
			double	value						= 0.0;

			for (int i = 0; i <= iterations; i++)
			{
				double	dist	= i * stepVar;

				Vector2	pp		= p1 + dir * dist;

				// Where the detail returns no value, the sample is kept with HasTemperature false
				// and a value of 0, so the distances stay evenly spaced.
				if (detail.GetValueUnderLinePoint(ownPlot, pp, ref value))
				{
					points.Add(new EvaluationScalePoint { Distance = dist, HasTemperature = true, Temperature = value });
				}
				else
				{
					points.Add(new EvaluationScalePoint { Distance = dist, HasTemperature = false, Temperature = 0.0 });
				}
			}

			return points;
		}

		/// <summary>
		/// Resamples along point1 to point2 using the element's own properties and stores the
		/// result.
		/// </summary>
		public void CreateTemperatureCurvePoints(PsiDetailElement detail)
		{
			List<EvaluationScalePoint>	points	= CreateTemperatureCurvePoints(
					detail, 
					new Vector2(point1), 
					new Vector2(point2), 
					EvaProps);

			SetCurvePoints(points);
		}

		/// <summary>
		/// Builds a profile polygon in local coordinates: the axis from the first distance to the
		/// last, then the samples in reverse, scaled by the same largest-magnitude rule as
		/// ECreateELine. Fewer than three samples, or none with a temperature, give a placeholder
		/// with a slanted edge from +0.25 to −0.25 of maxHeight. At least one sample is expected.
		/// Example: values −5 to 20 with maxHeight 1 give a factor of 0.04.
		/// </summary>
		public static Poly2	GetScaleBorder(List<EvaluationScalePoint> points, double maxHeight)
		{
			Poly2		p2	= new Poly2();

			int			cnt	= points.Count;

			if (cnt < 3 || points.Find(p => p.HasTemperature) == null)
			{
				p2.AddPoint(new Vector2(points[0].Distance, 0.0));
				p2.AddPoint(new Vector2(points[cnt - 1].Distance, 0.0));
				p2.AddPoint(new Vector2(points[cnt - 1].Distance, 0.25 * maxHeight));
				p2.AddPoint(new Vector2(points[0].Distance, -0.25 * maxHeight));
				return p2;
			}

			p2.AddPoint(new Vector2(points[0].Distance, 0.0));
			p2.AddPoint(new Vector2(points[cnt - 1].Distance, 0.0));
			double maxV	= -Double.MaxValue / 2.0;
			double minV	= Double.MaxValue / 2.0;

			foreach (var p in points)
			{
				minV			= Math.Min(minV, p.Temperature);
				maxV			= Math.Max(maxV, p.Temperature);
			}
				
			double maxSV	= maxV - minV;
			maxSV	= Math.Max(Math.Abs(maxV), maxSV);
			maxSV	= Math.Max(Math.Abs(minV), maxSV);

			double factor	= maxSV > 0.0 ? maxHeight / maxSV : maxHeight;

			for (int i = cnt - 1; i >= 0; i--)
			{
				p2.AddPoint(new Vector2(points[i].Distance, points[i].Temperature * factor));
			 }

			return p2;
		}

		/// <summary>
		/// Refreshes every evaluation line in the collection against the detail found in the same
		/// collection. Each line is resampled, given the detail as Parent, and removed from and
		/// reinserted into the view managers. 3D view managers are disabled meanwhile and
		/// re-enabled in finally, but only if this call disabled them. Errors are logged.
		/// </summary>
		internal static void SetEvaluation(Document document, BaseObjectCollList objects)
		{
			bool doEnabling					= false;

			try
			{
				List<EvaluationLineElement>	all		= GetPsiObjsInList(objects);

				doEnabling							= document.DisableAllViewMans(ViewManEnableToggleFlags.ThreeD);

				PsiDetailElement owner				= PsiDetailElement.Find(objects);

				foreach (var line in all)
				{
					line.CreateTemperatureCurvePoints(owner);
					line.Parent		= owner;

					document.ViewManRemove(line, false);
					document.ViewManInsert(line, false);
				}
			}
			catch (Exception x)
			{
				Logging.Log(null, x.StackTrace, LoggingType.Error);
			}
			finally
			{
				if (doEnabling)
					document.EnableAllViewMans(true);
			}
		}

		/// <summary>
		/// Keeps only the evaluation lines, in collection order.
		/// </summary>
		internal static List<EvaluationLineElement> GetPsiObjsInList(BaseObjectCollList objects)
		{
			List<EvaluationLineElement>	retList	= new List<EvaluationLineElement>();

			foreach (BaseObject element in objects)
			{
				if (element as EvaluationLineElement != null)
					retList.Add(element as EvaluationLineElement);
			}

			return retList;
		}

		/// <summary>
		/// Text placed at a world point converted to view-manager coordinates, centred and
		/// bottom-aligned. Its height is TextHeight3, at least 0.005. Its width is estimated at
		/// 0.666 heights per character. It is drawn one priority step above the element, the same
		/// step as the section circle.
		/// </summary>
		private V2DText CreateV2dText(
										Vector3					pnt1, 
										string					s,
										ViewMan2D				v2DViewMan)
		{
			TextProperties			textProps1			= new TextProperties(typeof(EvaluationLineElement), 0)
			{
				Text						= s,
				TextData					=
				{
					HAlign					= HAlignment.Center,
					VAlign					= VAlignment.Bottom,
					Scaled					= true,
				},
			};

			int drawPrio		= DrawingPriority + 1;
			V2DObjectBehaviorFlags v2DObjectBehaviorsFlags1 = V2DObjectBehaviorFlags.CantRotPtM;
			Vector2	pnt1L		= new Vector2(v2DViewMan.WCtoViewManC(pnt1));
			double height		= EvaProps.TextHeight3;
			height 				= Math.Max (0.005, height);

			double width		= s.Length > 0 ? height * 0.666 * s.Length : height * 0.66;

			var ttt = new V2DText (
				pnt1L, 
				textProps1.Text, 
				textProps1.Font, 
				height, 
				width, 
				textProps1.TextData.Scaled, 
				textProps1.Angle, 
				textProps1.Color, 
				textProps1.LineCount, 
				textProps1.TextData.HAlign, 
				textProps1.TextData.VAlign, 
				v2DObjectBehaviorsFlags1, drawPrio)
			{
				Visible=true
			};

			return ttt;
		}

		/// <summary>
		/// Converts two points in diagram coordinates through EPok into a solid axis line. The
		/// caller adds the result to the list.
		/// </summary>
		private V2DLine CreateV2dLine (
										double						pX1,
										double						pY1,
										double						pX2,
										double						pY2,
										[Optional, DefaultParameterValue(V2DObjectBehaviorFlags.CantRotPtM)] 
										V2DObjectBehaviorFlags		v2DObjectBehaviorsFlags1,
										EvaluationDrawingData		drawingData)
		{
			Vector3		start	= drawingData.EPok.MultPoint(pX1, pY1, 0.0);
			Vector3		end		= drawingData.EPok.MultPoint(pX2, pY2, 0.0);

			V2DLine	tempV2DLine	= new V2DLine(
				new Line2(
					start.x, 
					start.y, 
					end.x, 
					end.y), 
				drawingData.axisPenForCurves, 
				v2DObjectBehaviorsFlags1)
			{
				Visible = true
			};

			return tempV2DLine;
		}

		/// <summary>
		/// Dashed grey line for the extreme values. Unlike the other overload it adds itself to
		/// OwnerV2Dlist, so callers must not add the returned line again.
		/// </summary>
		private V2DLine CreateV2dLine (
										double						pX1,
										double						pY1,
										double						pX2,
										double						pY2,
										EvaluationDrawingData		drawingData)
		{
			Vector3 start		= drawingData.EPok.MultPoint(pX1, pY1, 0.0);
			Vector3 end			= drawingData.EPok.MultPoint(pX2, pY2, 0.0);

			V2DLine tempV2DLine	= new V2DLine(
				new Line2(
					start.x, 
					start.y, 
					end.x, 
					end.y), 
					drawingData.excessPen,
					V2DObjectBehaviorFlags.CantRotPtM)
			{
				Visible = true
			};

			int itm			= drawingData.OwnerV2Dlist.Add(tempV2DLine);

			return tempV2DLine;
		}

		/// <summary>
		/// Anchors the text at the start point for left alignment, at the midpoint for centre
		/// alignment, and otherwise at the end point. A height below 0.000001 falls back to
		/// TextHeight2, with 0.005 as the minimum. The text is drawn at the element's own priority.
		/// </summary>
		private V2DText CreateV2dText(
										double					pX1,
										double					pY1,
										double					pX2,
										double					pY2,
										string					s,
										HAlignment				HAlignment,
										VAlignment				VAlignment, 
										[Optional, DefaultParameterValue(0.0)]
										double					textHeight1,
										EvaluationDrawingData	drawingData)
		{
			Vector3	start				= drawingData.EPok.MultPoint(pX1, pY1, 0.0);
			Vector3 end					= drawingData.EPok.MultPoint(pX2, pY2, 0.0);
			Vector3 pnt1				= HAlignment == HAlignment.Left ? 
											start : 
											end;

			if (HAlignment == HAlignment.Center)
			{
				pnt1					= (start + end) * 0.5;
			}

			TextProperties textProps1			= new TextProperties(typeof(EvaluationLineElement), 0)
			{
				Text						= s,
				TextData					=
				{
					HAlign					= HAlignment,
					VAlign					= VAlignment,
					Scaled					= true,
				},
			};

			int drawPrio						= DrawingPriority;
			V2DObjectBehaviorFlags v2DObjectBehaviorsFlags1 = V2DObjectBehaviorFlags.CantRotPtM;
			Vector2	pnt1L						= new Vector2(drawingData.v2dviewmanager.WCtoViewManC(pnt1));
			double height						= textHeight1 < 0.000001 ? EvaProps.TextHeight2 : textHeight1;
					height 						= Math.Max (0.005, height);

			double width		= s.Length <= 0 ? 
					height * 0.66 : 
					height * 0.666 * s.Length;

			var ttt	= new V2DText(
				pnt1L, 
				textProps1.Text, 
				textProps1.Font,
				height,
				width,
				textProps1.TextData.Scaled, 
				textProps1.Angle, 
				textProps1.Color, 
				textProps1.LineCount, 
				textProps1.TextData.HAlign, 
				textProps1.TextData.VAlign,
				v2DObjectBehaviorsFlags1, drawPrio)
			{
				Visible=true
			};

			return ttt;
		}

		/// <summary>
		/// Placement input for GetGeometryLocation: the direction of the diagram frame, a reference
		/// point for its sideways distance, and an extra shift.
		/// </summary>
		internal class IOData
		{
			private Vector2		point1		= new Vector2();
			private Vector2		point2		= new Vector2();
			private Vector2		point3		= new Vector2();
			private double		maxHeight	= 1.0;
			private double		distTopP3	= 0.0;

			public double	MaxHeight
			{
				get 
				{
					return maxHeight;
				}
				set 
				{
					maxHeight = value;
				}
			}

			public Vector2	Point1
			{
				get 
				{
					return point1;
				}
				set 
				{
					point1 = value;
				}
			}

			public Vector2	Point2
			{
				get 
				{
					return point2;
				}
				set 
				{
					point2 = value;
				}
			}

			public Vector2	Point3
			{
				get 
				{
					return point3;
				}
				set 
				{
					point3 = value;
				}
			}

			/// <summary>
			/// Distance to Point3 in Midle/Axis from EP
			/// </summary>
			public double DistanceToPoint3
			{
				get 
				{
					return distTopP3;
				}
				set 
				{
					distTopP3 = value;
				}
			}
		}

		/// <summary>
		/// Settings for one diagram or polygon request. The drawing methods read the style fields,
		/// and GetDrawData reads the three Get flags and Locations.
		/// </summary>
		internal class EvaluationLineData
		{
			// sequence
			private EvaluationLineProperties.eSequenceTyp	sequenceTyp;
			private EvaluationLineProperties.eDepictionTyp	depictionTyp;
			/// <summary>
			/// A factor of 1.0 becomes alpha 255, which the fill code leaves unchanged.
			/// </summary>
			private bool																	withSectionCaption	= false;
			private double																	transparentFactor	= 1.0;
			private bool																	drawSectionNumber	= false;
			/// <summary>
			/// A value of 0 means no colour is stored, and the fill code then uses Coral.
			/// </summary>
			private int	fillColorInt	= 0;
			private double																	maxHeight			= 1.0;
			private bool																	getFPolys			= false;
			private	bool																	getBPolys			= false;
			private	bool																	getSPolys			= false;
			private IOData																	locations			= new IOData();
			/// <summary>
			/// Defaults to true, so requests that show real values must set it to false, as
			/// Insert2DRep does for the symmetric curve.
			/// </summary>
			private bool																	isVirtual			= true;

			public EvaluationLineProperties.eSequenceTyp	SequenceTyp
			{
				get 
				{
					return sequenceTyp;
				}
				set 
				{
					sequenceTyp = value;
				}
			}

			public EvaluationLineProperties.eDepictionTyp	DepictionTyp
			{
				get 
				{
					return depictionTyp;
				}
				set 
				{
					depictionTyp = value;
				}
			}

			public bool			WithSectionCaption
			{
				get 
				{
					return withSectionCaption;
				}
				set 
				{
					withSectionCaption = value;
				}
			}

			public bool		DrawSectionNumber
			{
				get 
				{
					return drawSectionNumber;
				}
				set 
				{
					drawSectionNumber = value;
				}
			}

			public int		FillColorAsInt
			{
				get
				{
					return fillColorInt;
				}
				set
				{
					fillColorInt = value;
				}
			}

			public double			FillTransparentFactor
			{
				get 
				{
					return transparentFactor;
				}
				set 
				{
					transparentFactor = value;
				}
			}

			/// <summary>
			/// Positive height
			/// </summary>
			public double			MaxHeight
			{
				get 
				{
					return maxHeight;
				}
				set 
				{
					maxHeight = value;
				}
			}

			public bool GetFillPolys
			{
				get 
				{
					return getFPolys;
				}
				set 
				{
					getFPolys = value;
				}
			}

			public bool GetBorderPolys
			{
				get 
				{
					return getBPolys;
				}
				set 
				{
					getBPolys = value;
				}
			}

			public bool GetScaleLines
			{
				get 
				{
					return getSPolys;
				}
				set 
				{
					getSPolys = value;
				}
			}

			public IOData Locations
			{
				get 
				{
					return locations;
				}
				set 
				{
					locations = value;
				}
			}

			public bool IsVirtual
			{
				get 
				{
					return isVirtual;
				}
				set 
				{
					isVirtual = value;
				}
			}
		}

		/// <summary>
		/// Context passed by value to the drawing helpers. Copies share the list and matrix
		/// references. EPok must be set before any CreateV2dLine or CreateV2dText call, because
		/// each one transforms through it.
		/// </summary>
		private struct EvaluationDrawingData
		{
			public V2DObjectList			OwnerV2Dlist;
			public EvaluationLineElement	Owner;
			public ViewMan2D				v2dviewmanager;
			/// <summary>
			/// The scaled points, x distance, y scaled value and z raw value, that GetValueColor
			/// interpolates.
			/// </summary>
			public List<Vector3> points;
			public Matrix34					EPok;
			public LineProperties			axisPenForCurves;
			public LineProperties			excessPen;
		}
	}
}
