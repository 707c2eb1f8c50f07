/*
 * A wire is a 3D polyline, kept in poly, that links a source and a target IWiredElement, with its
 * drawing style in WireProperties. Moves and property changes keep poly in step and, where set up,
 * ask the source to re-route the wiring to the target; reshapes copy new geometry into poly. In
 * top view the drawn line is trimmed where it runs inside the source and target outlines. Ends are
 * saved as GUIDs and resolved back to objects in OnReconstructReferences, so after loading source
 * and target stay null until that runs.
 */
using System;
using System.Runtime.Serialization;
using System.Text;

using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI;
using Infragistics.Win.Misc;
using System.Windows.Forms;
using Infragistics.Win;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Measuring;
using Torvolio.CaltaRa.Elements.Wiring;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa.Elements.Wiring
{
	[Serializable]
	public class BaseWire : BaseObject, IToggleOffsetProvider, IReshapeable
	{
		/// <summary>
		/// Live references to the connected elements; the copy constructor shares them rather than
		/// copying the elements.
		/// </summary>
		private IWiredElement source;
		private IWiredElement target;
		/// <summary>
		/// Readonly: moves, rotations, transforms and reshapes change its points in place, so the
		/// instance returned by Poly stays current.
		/// </summary>
		private readonly Poly3 poly;

		/// <summary>
		/// Set only by the deserializing constructor and read only in OnReconstructReferences.
		/// </summary>
		private readonly Guid sourceGuid;
		private readonly Guid targetGuid;

		public static UniqueObjectList<string> GlobalWireTypes = new UniqueObjectList<string>();

		#region constructor

		public BaseWire(Document doc, bool viewSpecific, Poly3 poly,
			WireProperties properties, bool cloneGeo, bool cloneProps)
			: base(doc)
		{
			source = null;
			target = null;

			// With cloneGeo false the wire keeps the caller's polyline, so later moves change that
			// object too. The transformation is moved to the centre only for a valid poly.
			this.poly = cloneGeo ? (Poly3)poly.Clone() : poly;
			if (poly.IsValid)
			{
				transformation.Move(poly.GetCenter());
			}

			// With cloneProps false the caller's properties object is shared.
			WireProperties tempProps = cloneProps ? (WireProperties)properties.Clone() : properties;
			objectProps.Add(tempProps);

			this.objectViewSpecific = viewSpecific;
		}

		#endregion

		#region copy constructor

		public BaseWire(BaseWire source)
			: base(source)
		{
			this.source = source.source;
			this.target = source.target;

			this.poly = (Poly3)source.poly.Clone();
		}

		#endregion

		#region deserializing constructor

		protected BaseWire(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			sourceGuid = (Guid)info.GetValue("sourceGuid", typeof(Guid));
			targetGuid = (Guid)info.GetValue("targetGuid", typeof(Guid));

			poly = (Poly3)info.GetValue("Poly", typeof(Poly3));
		}

		#endregion

		#region interface IClonable

		public override object Clone()
		{
			BaseWire newWire = new BaseWire(this);
			// Clone gets a fresh GUID so the copy is a separate object; CloneUndo keeps the GUID
			// so the undo copy stands for the same object.
			newWire.objectGuid = Guid.NewGuid();

			return newWire;
		}

		public override object CloneUndo()
		{
			return new BaseWire(this);
		}
		#endregion

		#region interface IObserver

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
				// On OBJECT_MOVED the source is told to replace its reference to this wire with
				// the wire carried in the event data.
				if (eventArgs.Description == BaseObjectEventDescription.OBJECT_MOVED)
				{
					if (source != null)
					{
						source.UpdateWireReference(this, eventArgs.Data as BaseWire);
					}
				}
		}

		#endregion

		#region interface IBaseObjects

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			poly.Translate(translation);

			// Only Move re-routes through the source; Rotate and Transform change poly alone.
			if (source != null)
			{
				source.UpdateWiring(target);
			}
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			poly.Rotate(center, axis, angle);
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			poly.Transform(matrix);
		}

		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);

			// The poly instance is kept and only its values replaced; geometry that is not a Poly3
			// is ignored.
			if (reshapeData != null && reshapeData.newGeo != null)
			{
				Poly3 newPoly = reshapeData.newGeo as Poly3;
				if (newPoly != null)
				{
					poly.CopyValuesFrom(newPoly);
				}
			}
		}

		public override bool IsMutableBy(Modifications modification)
		{
			WireProperties props = this.Props;
			if (props != null)
			{
				// Mutable only when neither end is auto-adjusted and the modification includes
				// NON_GEOMETRIC; missing WireProperties gives false.
				if (!props.AutoAdjustSourcePos && !props.AutoAdjustTargetPos &&
					FlagSet.AnyFlagsSet(modification, Modifications.NON_GEOMETRIC))
				{
					return true;
				}
			}
			return false;
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Wires that are not view-specific are drawn only in top view; view-specific ones go
			// to any 2D view, and outside top view the 3D poly is inserted unchanged.
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView))
			{
				return;
			}

			WireProperties wireProps = Props;
			if (wireProps == null)
			{
				return;
			}

			if (viewMan is ViewManTopView)
			{
				Poly2 poly2D = new Poly2(viewMan.WCtoViewManC(poly), AxisType.XY);
				try
				{
					// Start trimming: if the first edge lies fully inside the source outline and
					// at least 3 points exist, the first point is dropped once and the new first
					// edge tested; an edge not fully inside is clipped against the outline and, if
					// clipping succeeds, the first point moves to the clipped edge's p2. Example:
					// 4 points with edge 0 inside the source leave 3 points, starting at the old
					// second point.
					if (source != null)
					{
						Line2 firstLine = poly2D.GetEdge(0);
						Poly2 poly2DSource = source.GetPoly2D(viewMan);
						if (poly2DSource != null)
						{
							bool insertInside =
								poly2DSource.IsPointInside(firstLine.p1) &&
								poly2DSource.IsPointInside(firstLine.p2);

							if (insertInside)
							{
								if (poly2D.PointCount >= 3)
								{
									poly2D.Points.RemoveAt(0);
									poly2D.GetEdge(0, firstLine);

									insertInside =
										poly2DSource.IsPointInside(firstLine.p1) &&
										poly2DSource.IsPointInside(firstLine.p2);
								}
							}

							if (!insertInside)
							{
								if (poly2DSource.ClipLine(firstLine))
								{
									poly2D.FirstPoint.CopyValuesFrom(firstLine.p2);
								}
							}
						}
					}
					// Same for the end, using the last edge and moving the last point to the
					// clipped edge's p1.
					if (target != null)
					{
						Line2 lastLine = poly2D.GetEdge(poly2D.EdgeCount - 1);
						Poly2 poly2DTarget = target.GetPoly2D(viewMan);
						if (poly2DTarget != null)
						{
							bool insertInside =
								poly2DTarget.IsPointInside(lastLine.p1) &&
								poly2DTarget.IsPointInside(lastLine.p2);

							if (insertInside)
							{
								if (poly2D.PointCount >= 3)
								{
									poly2D.Points.RemoveAt(poly2D.PointCount - 1);
									poly2D.GetEdge(poly2D.EdgeCount - 1, lastLine);

									insertInside =
										poly2DTarget.IsPointInside(lastLine.p1) &&
										poly2DTarget.IsPointInside(lastLine.p2);
								}
							}

							if (!insertInside)
							{
								if (poly2DTarget.ClipLine(lastLine))
								{
									poly2D.LastPoint.CopyValuesFrom(lastLine.p1);
								}
							}
						}
					}
					if (!poly2D.IsValid)
					{
						// take the original poly (not the shortened one) because after shortening
						// the poly would be invalid if source and target objects are equal and intersecting
						poly2D = new Poly2(viewMan.WCtoViewManC(poly), AxisType.XY);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}

				// Reached even after a logged exception, so whatever poly2D holds at that point is
				// drawn.
				viewMan.InsertPoly2(this, poly2D, wireProps.LineProps, HatchFillProperties.Empty,
					V2DObjectBehaviorFlags.AddToSection |
					V2DObjectBehaviorFlags.Modifiable |
					V2DObjectBehaviorFlags.AddToTopView);
			}
			else
			{
				viewMan.InsertPoly3(this, poly, wireProps.LineProps, HatchFillProperties.Empty,
					V2DObjectBehaviorFlags.AddToSection |
					V2DObjectBehaviorFlags.Modifiable |
					V2DObjectBehaviorFlags.AddToTopView);
			}
		}

		/// <summary>
		/// No 3D representation is produced.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			// Invalid poly gives null; top view or no view manager uses world XY directly,
			// sections convert to view coordinates first, other views go to the base.
			if (poly == null || !poly.IsValid)
			{
				return null;
			}
			else if (viewMan == null || viewMan is ViewManTopView)
			{
				return new Poly2(poly, AxisType.XY);
			}
			else if (viewMan is ViewManSection)
			{
				return new Poly2(viewMan.WCtoViewManC(poly), AxisType.XY);
			}

			return base.GetPoly2D(viewMan);
		}

		#endregion

		#region public methods

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.SINGULAR: return ResourceHelper.GetString("strWireSingular");
				case TypeNameCase.PLURAL: return ResourceHelper.GetString("strWirePlural");
				case TypeNameCase.GENITIVE: return ResourceHelper.GetString("strWireGenitive");
				default: return base.GetTypeName(nameCase);
			}
		}

		#endregion

		#region protected methods

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			WireProperties props = Props;
			if (props != null)
			{
				// Property changes re-route only when an auto-adjust flag is set and a source
				// exists.
				if (props.AutoAdjustSourcePos || props.AutoAdjustTargetPos)
				{
					if (this.source != null)
					{
						source.UpdateWiring(target);
					}
				}
			}
		}

		#endregion

		#region interface ISerializable

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// Ends are stored by ObjectGuid rather than as references.
			info.AddValue("sourceGuid", this.source != null ? this.source.ObjectGuid : Guid.Empty);
			info.AddValue("targetGuid", this.target != null ? this.target.ObjectGuid : Guid.Empty);
			info.AddValue("Poly", poly);
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// An object found that is not an IWiredElement leaves that end null through the as
			// cast.
			this.source = objectDocument.FindBaseObjectByGuid(sourceGuid) as IWiredElement;
			this.target = objectDocument.FindBaseObjectByGuid(targetGuid) as IWiredElement;
		}

		#endregion

		#region interface IReshapeable

		public bool IsModifiableBy(ReshapeModifications modification)
		{
			// Any request that includes ROTATE is refused; all others are allowed.
			if (FlagSet.AnyFlagsSet(modification, ReshapeModifications.ROTATE))
			{
				return false;
			}
			return true;
		}

		public bool AlwaysReshape3D
		{
			get { return false; }
		}

		public IGeo3D GeometricData
		{
			// Returns a new Poly3 built from poly, so edits to it do not reach the wire.
			get { return new Poly3(poly); }
		}

		public Plane ReshapePlane
		{
			get
			{
				// Fewer than 3 points do not span a plane, so no reshape plane is given.
				if (poly.PointCount < 3)
				{
					return null;
				}
				return poly.GetPolygonPlane();
			}
		}

		public bool IsReshapeableNumeric
		{
			get { return false; }
		}

		public AllowedReshapeViews AllowedViews
		{
			get
			{
				// This object uses (poly) as 3D geometry, but must show as a 2-dim object
				// in top view and section. Therefore AllowedViews is explicitly set to 
				// TOP_VIEW_ONLY.
				return AllowedReshapeViews.TOP_VIEW_ONLY;
			}
			set
			{
				// not used
			}
		}

		public bool ResizeAtOnce
		{
			get { return false; }
		}
		#endregion

		#region interface IToggleOffsetProvider
		/// <summary>
		/// One offset per vertex, the vector from the vertex to the polyline centre: centre (1,0,0)
		/// and vertex (0,0,0) give (1,0,0).
		/// </summary>
		public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			Vector3 wireCenter = poly.GetCenter();
			foreach (Vector3 point in poly.Points)
			{
				toggleOffsets.Add(wireCenter - point);
			}

			return true;
		}

		public void TransformToggleOffset(Vector3 toggleOffset)
		{
		}

		#endregion

		#region public properties

		[AssignableProperty(
			typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Geometric)]
		public WireProperties Props
		{
			// Null when no WireProperties is among the object properties, which is why callers
			// check it.
			get { return objectProps.GetTypedObject(typeof(WireProperties)) as WireProperties; }
		}

		public Poly3 Poly
		{
			get { return poly; }
		}

		public IWiredElement Source
		{
			// Setting an end does not re-route; that happens later in Move and OnAppliedData.
			set { source = value; }
			get { return source; }
		}

		public IWiredElement Target
		{
			set { target = value; }
			get { return target; }
		}

		#endregion
	}
}
