/*
 * Models a cut-out opening in a parent element, sized from a BaseCutOutProperties entry in its
 * property list, with its vertical placement tied either to the parent's full height or to a
 * parapet level. The main constructor collects the matching property objects and attaches the
 * insertion parent. It runs OnParentChanged and UpdateCutOut, then detaches the parent again.
 * UpdateCutOut shifts the transformation, sets the height, builds a rectangular contour once and
 * calls ConstructSolidGeometry, which rechecks auto height before the base class builds solids. A
 * 2D representation is drawn only for top views, and the 3D insert adds nothing.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;


namespace Torvolio.CaltaRa.Elements
{
	[Serializable]
	public class BaseCutOut : BaseOpening
	{
		#region Constructor

		/// <summary>
		/// Only property objects whose base type is exactly BaseCutOut with subtype 0 are taken.
		/// Preview objects share the list's instances, while real objects get clones so later edits
		/// stay separate.
		/// </summary>
		public BaseCutOut(Document doc, AECElement insertionParent, Transform3D transformation, Vector3 referenceNormal, 
						  IList propsList, bool previewObject)
			: base(doc, (BaseOpeningElementContour)null, transformation, referenceNormal)
		{
			Type myType = typeof(BaseCutOut);

			foreach (object listItem in propsList)
			{
				if (listItem is BaseProperties prop && prop.BaseObjectType == myType && 
					prop.BaseObjectSubType == 0)
				{
					objectProps.Add(previewObject ? prop : (BaseProperties)prop.Clone());
				}
			}

			// The insertion parent is set only while OnParentChanged and UpdateCutOut run, and is
			// cleared again afterwards.
			SetInsertionParent(insertionParent);
			OnParentChanged();
			UpdateCutOut(true);
			SetInsertionParent(null);
		}

		public BaseCutOut(BaseCutOut source)
			: base(source)
		{
		}

		#endregion Constructor


		#region Deserialization constructor

		protected BaseCutOut(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// After deserialization, any additional-elements property set is removed from
			// Properties.
			if (AdditionalElementsProps != null)
				Properties.Remove(AdditionalElementsProps);
		}

		#endregion Deserialization constructor


		#region public properties

		public override double Width
		{
			get
			{
				return CutOutProps.Width;
			}
			set
			{
				CutOutProps.Width = value;
			}
		}

		public override double Depth
		{
			get
			{
				return CutOutProps.Depth;
			}
		}

		public override double Height
		{
			get
			{
				return CutOutProps.Height;
			}
			set
			{
				CutOutProps.Height = value;
			}
		}

		/// <summary>
		/// Cut-outs expose no opening object properties, so callers must handle null here.
		/// </summary>
		public override OpeningObjectProperties OpeningObjectProps
		{
			get
			{
				return null;
			}
		}

		#endregion public properties


		#region public methods

		/// <summary>
		/// A request that includes copy, move or Z rotation is refused, even when combined with
		/// other flags. Every other modification is allowed.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.Copy |
												  Modifications.Move | Modifications.RotateZ))
			{
				return false;
			}

			return true;
		}

		public override ToolConstraint GetMutationConstraint(Tool tool, Torvolio.CyCore.Modifications modification)
		{
			// Inside a wall, tool mutations are limited by a wall-element constraint instead of
			// the base constraint.
			if (Parent != null &&
				Parent is BaseWall)
			{
				return new WallElementToolConstraint(tool, this, Parent as BaseWall);
			}

			return base.GetMutationConstraint(tool, modification);
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			// Without event data the properties are treated as changed and a full update runs.
			if (eventArgs == null ||
				eventArgs.EventArgs == null)
			{
				UpdateCutOut(true);
				return;
			}

			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.Applied:
				case DialogChangeReason.Reset:
				{
					// Properties count as changed only when the applied data is a
					// BaseCutOutProperties object. Otherwise only the solid geometry is rebuilt.
					UpdateCutOut(eventArgs.Data is BaseCutOutProperties);
					break;
				}
				default:
				{
					break;
				}
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			OpeningRepresentationProperties representationProps = RepresentationProps;

			if (viewMan is ViewManTopView)
			{
				Poly3 topViewPoly = GetTopViewPoly();

				InsertOpeningFilling2DRep(viewMan, representationProps, topViewPoly);
				InsertOpeningEdges2DRep(viewMan, representationProps, topViewPoly);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// A clone gets a fresh GUID, while CloneUndo keeps the GUID so an undo restores the same
		/// identity.
		/// </summary>
		public override object Clone()
		{
			BaseCutOut theClone = new BaseCutOut(this);
			theClone.objectGuid = Guid.NewGuid();
			return theClone;
		}

		public override object CloneUndo()
		{
			return new BaseCutOut(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
				{
					return ResourceHelper.GetString("strCutOutSingular");
				}
				case TypeNameCase.Plural:
				{
					return ResourceHelper.GetString("strCutOutPlural");
				}
				case TypeNameCase.Genitive:
				{
					return ResourceHelper.GetString("strCutOutGenitive");
				}
				default:
				{
					return base.GetTypeName(nameCase);
				}
			}
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// A null argument yields null and no dialog pages.
			if (args == null)
				return null;

			IList objectProps = AddDialogPages(args);

			args.PageDialog.PreviewEventHandling = PageEventHandlingType.EnablePreview;

			return objectProps;
		}

		#endregion public methods


		#region AbstractAEC implementation

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Basic)]
		public BaseCutOutProperties CutOutProps
		{
			get { return objectProps.GetTypedObject(typeof(BaseCutOutProperties)) as BaseCutOutProperties; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Representation)]
		public OpeningRepresentationProperties RepresentationProps
		{
			get { return objectProps.GetTypedObject(typeof(CutOutRepresentationProperties)) as OpeningRepresentationProperties; }
		}

		/// <summary>
		/// The rectangle is centred on x and starts at the face y = -parentDepth/2, reaching Depth
		/// inward. For Width 1, parentDepth 0.3 and Depth 0.1, x runs from -0.5 to 0.5 and y from
		/// -0.15 to -0.05.
		/// </summary>
		public override Poly3 GetTopViewPoly()
		{
			Poly3 topViewPoly = new Poly3();
			topViewPoly.Points.Add(new Vector3(-0.5 * Width, -0.5 * parentDepth, 0));
			topViewPoly.Points.Add(new Vector3(0.5 * Width, -0.5 * parentDepth, 0));
			topViewPoly.Points.Add(new Vector3(0.5 * Width, -0.5 * parentDepth + Depth, 0));
			topViewPoly.Points.Add(new Vector3(-0.5 * Width, -0.5 * parentDepth + Depth, 0));
			topViewPoly.Closed = true;

			return topViewPoly;
		}
		#endregion AbstractAEC implementation


		#region AbstractBaseOpening implementation

		protected override void InsertOpeningEdges2DRep(ViewMan2D viewMan, OpeningRepresentationProperties representationProps, Poly3 topViewPoly)
		{
			if (viewMan is ViewManTopView)
			{
				// The inner edge is drawn at the cut-out depth across the full width.
				V2DLine openingDepth = V2DLine.CreateFromLine(new Line2(new Vector2(-0.5 * Width, -0.5 * parentDepth + Depth),
																		new Vector2(0.5 * Width, -0.5 * parentDepth + Depth)),
															  representationProps.InnerEdgeLineProps,
															  V2DObjectBehaviorFlags.Selectable |
															  V2DObjectBehaviorFlags.Visible);

				// The line is built in local coordinates and moved into place with the element's
				// transformation.
				openingDepth.Transform(transformation.Matrix);

				viewMan.InsertV2DObject(this, openingDepth);
			}
		}

		#endregion AbstractBaseOpening implementation


		#region AbstractProtoObject implementation

		public override void OnReconstructSolidGeometry()
		{
			// When the solid geometry is already reconstructed, nothing is recomputed.
			if (reconstructedSolidGeometry)
				return;

			OnParentChanged();
			UpdateCutOut(true);

			base.OnReconstructSolidGeometry();
		}

		public override bool AllowDrawCustom
		{
			get
			{
				return false;
			}
		}

		#endregion AbstractProtoObject implementation


		#region AbstractBaseElement implementation

		public override void ConstructSolidGeometry()
		{
			BaseCutOutProperties baseCutOutProps = CutOutProps;

			if (baseCutOutProps != null &&
				baseCutOutProps.AutoHeight)
			{
				// With auto height the cut-out grows to the parent height, and its centre moves up
				// by half the growth so the bottom stays put. For parent height 3 and height 2.5,
				// the offset is 0.5, the height becomes 3 and the centre moves up 0.25.
				double offset = parentHeight - baseCutOutProps.Height;

				if (!Torvolio.CyMath.Util.NearZero(offset))
				{
					baseCutOutProps.Height = parentHeight;
					transformation.Move(0, 0, 0.5 * offset);
				}
			}

			base.ConstructSolidGeometry();
		}

		public override double Level
		{
			get
			{
				// An auto-height cut-out always reports level 0. Setting a level switches auto
				// height off.
				if (CutOutProps.AutoHeight)
				{
					return 0;
				}
				else
				{
					return CutOutProps.ParapetHeight;
				}
			}
			set
			{
				CutOutProps.AutoHeight = false;
				CutOutProps.ParapetHeight = value;
			}
		}

		#endregion AbstractBaseElement implementation


		#region Private operations

		// Cutting operations.
		public void UpdateCutOut(bool baseCutOutPropertiesChanged)
		{
			// When false, only the solid geometry is rebuilt.
			if (baseCutOutPropertiesChanged)
			{
				BaseCutOutProperties theProps = CutOutProps;

				if (Foil != null &&
					theProps.AutoHeight == false)
				{
					// diff is the bottom edge (centre z minus half the height) measured from the
					// foil's working plane. For centre z 1.5, height 1 and plane z 0, diff is 1.0,
					// and a level of 0.9 moves the cut-out by -0.1.
					double diff = transformation.ExtractTranslate().z + (-0.5 * Height) - Foil.WorkingPlane.PlanePoint.z;

					if (!Torvolio.CyMath.Util.NearEqual(diff, Level))
					{
						transformation.Move(0, 0, Level - diff);
					}
				}

				if (theProps.AutoHeight)
				{
					double offset = parentHeight - Height;

					if (!Torvolio.CyMath.Util.NearZero(offset))
					{
						transformation.Move(0, 0, 0.5 * offset);
					}

					// Setting Height here makes the later auto-height check in
					// ConstructSolidGeometry find no offset, so the move is not applied twice.
					Height = parentHeight;
				}

				// The contour is created only once, as a Width by Height rectangle centred on the
				// origin. Later size changes do not rebuild it here.
				if (elementContour == null)
				{
					elementContour = new BaseOpeningElementContour();
					elementContour.AddRect(Width, Height);
					elementContour.Origin.x = -0.5 * Width;
					elementContour.Origin.y = -0.5 * Height;
				}
			}

			ConstructSolidGeometry();
		}

		#endregion Private operations
	}
}
