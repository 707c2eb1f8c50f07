/*
 * Represents a wire as a 3D polyline that links two IWiredElement objects, a source and a target.
 * Its WireProperties are stored in the object's property list. Moves, rotations, transforms and
 * reshapes update the polyline along with the base transformation. Moves and applied property
 * changes also ask the source to refresh its wiring to the target. In top views the drawn outline
 * is trimmed where it enters the source and target footprints. Both links are saved as GUIDs, and
 * OnReconstructReferences resolves them back into objects from the document.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Controls;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Util;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyCore;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.Hatchures;

namespace Brivelin.CyAEC.Elements.Wiring
{
	[Serializable]
	public class BaseWire :
		BaseObject,
		IToggleOffsetProvider,
		IReshapeable
	{
		#region Global objects

		/// <summary>
		/// Global list of wire types defined by <see cref="IWiredElement"/> implementations.
		/// </summary>
		/// <seealso cref="IWiredElement"/>
		public static UniqueObjectList<string> GlobalWireTypes = new UniqueObjectList<string>();

		#endregion

		#region Private data

		/// <summary>
		/// Source for this wire
		/// </summary>
		private IWiredElement source;

		/// <summary>
		/// Target for this wire
		/// </summary>
		private IWiredElement target;

		/// <summary>
		/// Poly describing shape of this wire
		/// </summary>
		private readonly Poly3 poly;

		/// <summary>
		/// Original source guid, used on reconstructing object references from file
		/// </summary>
		private readonly Guid sourceGuid;

		/// <summary>
		/// Original target guid, used on reconstructing object references from file
		/// </summary>
		private readonly Guid targetGuid;

		#endregion

		/// <summary>
		/// Creates an instance of BaseWire using specified document, viewspecific flag, polyline, wire properties.
		/// </summary>
		public BaseWire(Document doc, bool viewSpecific, Poly3 poly, WireProperties properties, bool cloneGeo, bool cloneProps)
			: base(doc)
		{
			this.source = null;
			this.target = null;

			// When cloneGeo is false, the wire shares the caller's Poly3, so later edits to either
			// one affect both.
			this.poly = cloneGeo == true ? (Poly3)poly.Clone() : poly;
			
			// Place the transformation at the center of the poly
			if (poly.IsValid == true)
			{
				// An invalid poly leaves the transformation at its default position.
				transformation.Move(poly.GetCenter());
			}

			// Add properties to objectProps
			WireProperties p = cloneProps == true ? (WireProperties)properties.Clone() : properties;
			this.objectProps.Add(p);

			// Set viewspecific flag
			this.objectViewSpecific = viewSpecific;
		}

		/// <summary>
		/// Creates a copy of the specified BaseWire.
		/// </summary>
		public BaseWire(BaseWire source)
			: base(source)
		{
			// The copy links to the same source and target objects but gets its own polyline.
			this.source = source.source;
			this.target = source.target;
			this.poly = (Poly3)source.poly.Clone();
		}

		/// <summary>
		/// Creates a copy of the BaseWire passed through the serialization info parameter.
		/// </summary>
		protected BaseWire(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Only the GUIDs are read here; source and target stay null until
			// OnReconstructReferences looks them up in the document.
			sourceGuid = (Guid)info.GetValue("sourceGuid", typeof(Guid));
			targetGuid = (Guid)info.GetValue("targetGuid", typeof(Guid));
			poly = (Poly3)info.GetValue("Poly", typeof(Poly3));
		}

		#region BaseObject implementation

		public override void UpdateModified(Brivelin.CyCore.BaseObjectEventArgs eventArgs)
		{
			if (eventArgs.Description == Brivelin.CyCore.BaseObjectEventDescription.Reshaped)
			{
				// Only the source is told about a reshape. It receives this wire and the event
				// data cast to BaseWire, which is null when the data is not a BaseWire.
				if (source != null)
				{
					source.UpdateWireReference(this, eventArgs.Data as BaseWire);
				}
			}
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);

			// The polyline is translated by the same vector as the base transformation, and
			// afterwards the source re-runs its wiring to the target.
			poly.Translate(translation);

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
			WireProperties props = Props;

			// Transform-type changes are allowed only when neither end is auto-adjusted. If either
			// flag is set, or no WireProperties exist, the wire reports itself as not mutable.
			if (props != null && props.AutoAdjustSourcePos == false && props.AutoAdjustTargetPos == false && FlagSet.AnyFlagsSet(modification, Modifications.TransformMask))
			{
				return true;
			}

			return false;
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// A wire that is not view-specific is drawn only in top views. A view-specific wire
			// outside a top view is drawn as its raw 3D polyline.
			if (IsViewSpecific == false && (viewMan is ViewManTopView) == false)
			{
				return;
			}

			WireProperties props = Props;
			if (props == null)
			{
				return;
			}

			if (viewMan is ViewManTopView)
			{
				Poly2 poly2 = new Poly2(viewMan.WCtoViewManC(this.poly), AxisType.Z);

				try
				{
					// Apply clipping
					if (source != null)
					{
						// The source end is trimmed against the source's 2D outline. If both ends
						// of the first edge lie inside it and at least three points exist, the
						// first point is dropped and the new first edge is tested once. An edge
						// that is not fully inside is clipped, and on success the first point
						// takes edge.p2. Example: for points A, B, C with A and B inside the
						// source, A is removed and B is replaced by p2 of the clipped B–C edge.
						Line2 edge = poly2.GetEdge(0);

						Poly2 clip = source.GetPoly2D(viewMan);
						if (clip != null)
						{
							bool inside = (clip.IsPointInside(edge.p1) && clip.IsPointInside(edge.p2));
							if (inside == true && poly2.PointCount >= 3)
							{
								poly2.Points.RemoveAt(0);
								poly2.GetEdge(0, edge);
								inside = (clip.IsPointInside(edge.p1) && clip.IsPointInside(edge.p2));
							}

							if (inside == false)
							{
								if (clip.ClipLine(edge))
								{
									poly2.FirstPoint.CopyValuesFrom(edge.p2);
								}
							}
						}
					}

					if (target != null)
					{
						// The target end mirrors this on the last edge. The last point is dropped
						// when that edge is fully inside, and after clipping the last point takes
						// edge.p1.
						Line2 edge = poly2.GetEdge(poly2.EdgeCount - 1);

						Poly2 clip = target.GetPoly2D(viewMan);
						if (clip != null)
						{
							bool inside = (clip.IsPointInside(edge.p1) && clip.IsPointInside(edge.p2));
							if (inside == true && poly2.PointCount >= 3)
							{
								poly2.Points.RemoveAt(poly2.PointCount - 1);
								poly2.GetEdge(poly2.EdgeCount - 1, edge);
								inside = (clip.IsPointInside(edge.p1) && clip.IsPointInside(edge.p2));
							}

							if (inside == false)
							{
								if (clip.ClipLine(edge))
								{
									poly2.LastPoint.CopyValuesFrom(edge.p1);
								}
							}
						}
					}

					// If invalid, fall back to the unclipped polygon
					if (poly2.IsValid == false)
					{
						// If trimming left an invalid polygon, the untrimmed outline is drawn
						// instead.
						poly2 = new Poly2(viewMan.WCtoViewManC(this.poly), AxisType.Z);
					}
				}
				catch (System.Exception e)
				{
					// An exception is logged, and whatever poly2 holds at that moment is still
					// inserted below.
					Logging.Log(this, e);
				}

				viewMan.InsertPoly2(this, poly2, props.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ShowNormal | V2DObjectBehaviorFlags.ShowGhosted);
			}
			else
			{
				viewMan.InsertPoly3(this, poly, props.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ShowNormal | V2DObjectBehaviorFlags.ShowGhosted);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (poly == null || poly.IsValid == false)
			{
				return null;
			}

			// A null view manager or a top view projects the world polyline along Z without
			// conversion. Section views convert it to view coordinates first.
			if (viewMan == null || viewMan is ViewManTopView)
			{
				return new Poly2(this.poly, AxisType.Z);
			}
			else if (viewMan is ViewManSection)
			{
				return new Poly2(viewMan.WCtoViewManC(this.poly), AxisType.Z);
			}

			return base.GetPoly2D(viewMan);
		}

		public override object Clone()
		{
			// Clone gives the copy a fresh GUID, while CloneUndo keeps the original one.
			return new BaseWire(this)
			{
				objectGuid = Guid.NewGuid()
			};
		}

		public override object CloneUndo()
		{
			return new BaseWire(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular: return ResourceHelper.GetString("strWireSingular");
				case TypeNameCase.Plural: return ResourceHelper.GetString("strWirePlural");
				case TypeNameCase.Genitive: return ResourceHelper.GetString("strWireGenitive");
			}

			return base.GetTypeName(nameCase);
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			WireProperties props = Props;
			if (props != null)
			{
				// Update connections
				if (props.AutoAdjustSourcePos == true || props.AutoAdjustTargetPos == true)
				{
					if (source != null)
					{
						source.UpdateWiring(target);
					}
				}
			}
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// A GUID that finds no object, or finds an object that is not an IWiredElement, leaves
			// that end null.
			this.source = this.objectDocument.FindBaseObjectByGuid(sourceGuid) as IWiredElement;
			this.target = this.objectDocument.FindBaseObjectByGuid(targetGuid) as IWiredElement;
		}
		#endregion

		#region IReshapeable implementation

		public bool IsModifiableBy(ReshapeModifications modification)
		{
			// Any reshape that includes point reordering is refused; every other modification is
			// allowed.
			if (FlagSet.AnyFlagsSet(modification, ReshapeModifications.ReorderPoints))
			{
				return false;
			}

			return true;
		}

		public IGeo3D GeometricData
		{
			// A copy is returned, so changing it leaves the wire's polyline untouched until
			// Reshape copies new values in.
			get { return new Poly3(this.poly); }
		}

		public Plane ReshapePlane
		{
			get
			{
				// A plane needs at least three points, so a two-point wire has no reshape plane.
				if (this.poly.PointCount < 3)
				{
					return null;
				}

				return this.poly.GetPolygonPlane();
			}
		}

		public bool IsReshapeableNumeric
		{
			get { return false; }
		}

		public AllowedReshapeViews AllowedViews
		{
			get { return AllowedReshapeViews.TopView; }
			set { }
		}

		public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			// One offset is added per point, pointing from the point to the center. For example, a
			// center of (2,0,0) with points (0,0,0) and (4,0,0) gives offsets (2,0,0) and
			// (-2,0,0).
			Vector3 center = this.poly.GetCenter();

			foreach (Vector3 pt in this.poly.Points)
			{
				toggleOffsets.Add(center - pt);
			}

			return true;
		}

		public void TransformToggleOffset(Vector3 toggleOffset)
		{ }
		#endregion

		#region Serialization

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// A missing end is written as Guid.Empty.
			info.AddValue("sourceGuid", source != null ? source.ObjectGuid : Guid.Empty);
			info.AddValue("targetGuid", target != null ? target.ObjectGuid : Guid.Empty);
			info.AddValue("Poly", poly);
		}

		#endregion

		#region Misc

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Standard)]
		public WireProperties Props
		{
			get { return objectProps.GetTypedObject(typeof(WireProperties)) as WireProperties; }
		}

		public Poly3 Poly
		{
			get { return this.poly; }
		}

		public IWiredElement Source
		{
			get { return source; }
			set { source = value; }
		}

		public IWiredElement Target
		{
			get { return target; }
			set { target = value; }
		}

		#endregion
	}
}
