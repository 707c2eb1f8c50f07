/*
 * Models a hole cut into a host element such as a wall, ceiling, floor or stair, and keeps its 2D
 * outline in sync with its property set. Width, Height and Level are not stored on the object:
 * they read and write the BaseHoleProperties found in objectProps. UpdateHole rebuilds the element
 * contour from the chosen contour shape and can then rebuild the solid geometry. Dialog applies,
 * rotations, reshapes, deserialization and ceiling or floor notifications all lead back to
 * UpdateHole or AdjustElevation. AdjustElevation keeps standard holes at their parapet height and
 * centres ceiling holes in the ceiling's thickness.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CaltaRa.Model;
using PlaneType = Torvolio.CyMath.Util.PlaneType;
using AxisType = Torvolio.CyMath.Util.AxisType;

namespace Torvolio.CaltaRa.Elements
{
	[Serializable]
	public class BaseHole : BaseOpening, IReshapeable
	{
		/// <summary>
		/// Builds a hole from one contour. Matching property sets are taken from propsList, or a
		/// default set is created, and the contour's shape and bounding box then set ContourShape,
		/// Width and Height.
		/// </summary>
		public BaseHole(Document doc, AECElement insertionParent, BaseOpeningElementContour contour, Transform3D transformation, Vector3 referenceNormal, IList propsList, HoleType holeType, bool previewObject)
			:base(doc, contour, transformation, referenceNormal)
		{
			if (propsList != null)
			{
				Type holeTypeToFind = typeof(BaseHole);
				// Only sets whose object type is BaseHole and whose subtype equals holeType are
				// taken. If propsList holds no such set, this loop adds nothing.
				foreach (object o in propsList)
				{
                    BaseProperties bp = o as BaseProperties;
                    if (bp != null)
                    {
                        if (bp.BaseObjectType == holeTypeToFind && bp.BaseObjectSubType == (int)holeType)
                        {
                            // A preview shares the template instance. A real hole gets its own
                            // clone, so later edits to the hole leave the template untouched. The
                            // clone step assumes every match is a CyDialogData.
                            objectProps.Add(previewObject ? bp : (BaseProperties)((CyDialogData)bp).Clone());
                        }
                    }
				}
			}
			else
			{
				BaseHoleProperties holeProps = new BaseHoleProperties(holeType);
				objectProps.Add(holeProps);
			}
			
			if (contour != null)
			{
				// Rectangle is tested before circle or ellipse, and any other outline counts as a
				// polygon. The bounding box then gives the size: a contour 1.2 wide and 0.8 high
				// sets Width 1.2 and Height 0.8 in HoleProps.
				if (contour.IsRectangle)
				{
					HoleProps.ContourShape = BaseHoleProperties.ContourType.Rect;
				}
				else if (contour.IsCircleOrEllipse)
				{
					HoleProps.ContourShape = BaseHoleProperties.ContourType.Circle;
				}
				else
				{
					HoleProps.ContourShape = BaseHoleProperties.ContourType.Polygon;
				}
				BBox2 bb = contour.GetBBox();
				this.Width = bb.Width;
				this.Height = bb.Height;
			}

			// Ceiling holes flip the opening contour. OnDeserialization sets the same flag again,
			// so reloaded holes behave alike.
			if (holeType == HoleType.Ceiling)
			{
				flipOpeningContour = true;
			}
			// The insertion parent is set only around these calls, so that elevation adjustment
			// and the first contour and solid build can see the host. It is cleared again
			// afterwards.
			SetInsertionParent(insertionParent);
			this.OnParentChanged();
			this.UpdateHole(true, true);
			SetInsertionParent(null);
		}

        /// <summary>
        /// Same as the single-contour constructor, but ContourShape, Width and Height are not
        /// derived from the contours. They stay as the selected or default property set has them.
        /// </summary>
        public BaseHole(Document doc, AECElement insertionParent, BaseOpeningContourList contours, Transform3D transformation, Vector3 referenceNormal, IList propsList, HoleType holeType, bool previewObject)
			:base(doc, contours, transformation, referenceNormal)
		{
			if (propsList != null)
			{
				Type holeTypeToFind = typeof(BaseHole);
				foreach (object o in propsList)
				{
                    BaseProperties bp = o as BaseProperties;
                    if (bp != null)
                    {
                        if (bp.BaseObjectType == holeTypeToFind && bp.BaseObjectSubType == (int)holeType)
                        {
                            objectProps.Add(previewObject ? bp : (BaseProperties)((CyDialogData)bp).Clone());
                        }
                    }
				}
			}
			else
			{
				BaseHoleProperties holeProps = new BaseHoleProperties(holeType);
				objectProps.Add(holeProps);
			}

			if (holeType == HoleType.Ceiling)
			{
				flipOpeningContour = true;
			}
			SetInsertionParent(insertionParent);
			this.OnParentChanged();
			this.UpdateHole(true, true);
			SetInsertionParent(null);
		}
		
		public BaseHole(BaseHole source)
			:base(source)
		{
		}

		/// <summary>
		/// Konstruktor für die Deserialisierung.
		/// </summary>
		/// <param name="info">Das zu verwendene SerializationInfo Objekt die Eigenschaften dieses Objekt enthält.</param>
		/// <param name="context">Der Zielkontext für diese Serialisierung.</param>
		protected BaseHole(SerializationInfo info, StreamingContext context)
			:base(info, context)
		{
			// The contour is read back under the same key that GetObjectData writes.
			elementContour = (BaseOpeningElementContour)info.GetValue("ElementContour", typeof(BaseOpeningElementContour));
			// Any additional-elements property set restored by the base is dropped from Properties
			// for holes.
			if (AdditionalElementsProps != null)
			{
				Properties.Remove(AdditionalElementsProps);
			}
		}
		#region Eigenschaftenbehandlung
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps")]
		public BaseHoleProperties HoleProps
		{
			get
			{
				// Returns null when objectProps holds no BaseHoleProperties, since the result is
				// cast with "as".
				return objectProps.GetTypedObject(typeof(BaseHoleProperties)) as BaseHoleProperties;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Standard)]
		public OpeningRepresentationProperties RepresentationProps
		{
            // Looks up the hole-specific representation set but exposes it through the general
            // opening representation type.
            get { return objectProps.GetTypedObject(typeof(HoleRepresentationProperties)) as OpeningRepresentationProperties; }
		}

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			// Without dialog event args, the contour is rebuilt only if the applied data is a
			// BaseHoleProperties or there is no data at all. The solid is rebuilt in every case.
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				if (eventArgs != null && eventArgs.Data != null)
				{
					UpdateHole(eventArgs.Data is BaseHoleProperties, true);
				}
				else
				{
					UpdateHole(true, true);
				}
				return;
			}
			// For dialog events, only OK and Cancel trigger an update. Other reasons leave the
			// hole unchanged.
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.OK:
				case DialogChangeReason.Cancel:
					{
						UpdateHole(eventArgs.Data == null || eventArgs.Data is BaseHoleProperties, true);
						break;
					}
			}
		}
		#endregion
		#region IMutable Member
		public override bool IsMutableBy(Modifications modification)
		{
			// For a hole whose reference normal is +Z, MoveZ is accepted at once, even if Mirror
			// or Scale is also requested, because this check returns before the next one.
			if ((modification & Modifications.MoveZ) == Modifications.MoveZ)
			{
				if (refNormal.NearEqual(Vector3.unitZ))
				{
					return true;
				}
			}

			// Otherwise any request containing Mirror or Scale is refused, and every other
			// modification is allowed.
			if (FlagSet.AnyFlagsSet(modification,
									Modifications.Mirror |
									Modifications.Scale))
			{
				return false;
			}
			return true;
		}

		public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
		{
			// Holes in a wall are limited by the wall's constraint while a tool edits them.
			if (Parent != null && Parent is BaseWall)
			{
				return new WallElementToolConstraint(tool, this, Parent as BaseWall);
			}
			return base.GetMutationConstraint (tool, modification);
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			// Only holes lying in the XY plane and turned about Z get their outline rebuilt. The
			// contour polygon is turned by -angle in its own plane, its new bounding box becomes
			// Width and Height, and the polygon is recentred on the origin.
			if (refNormal.NearEqual(Vector3.unitZ) && axis.NearEqual(Vector3.unitZ) && elementContour != null)
			{
				Poly2 poly = elementContour.GetPolygon();
				poly.Rotate(Vector2.zeroVector, -angle);
				BBox2 bb = poly.GetBBox();
				this.Width = bb.Width;
				this.Height = bb.Height;
				Vector2 center2 = bb.GetCenter();
				poly.Translate(-center2.x, -center2.y);
				elementContour.Clear();
				elementContour.Origin.x = -0.5 * Width;
				elementContour.Origin.y = -0.5 * Height;
				elementContour.AddShape(poly);
				// Marking the shape as Polygon keeps a later UpdateHole(true, …) from replacing
				// the rotated outline with a fresh rectangle or ellipse. The call here passes
				// false, so only the solid is rebuilt.
				HoleProps.ContourShape = BaseHoleProperties.ContourType.Polygon;
				UpdateHole(false, true);
			}
		} 
		#endregion
		#region BaseHole Member
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			OpeningRepresentationProperties prop = this.RepresentationProps;
			ViewManTopView vmtv = viewMan as ViewManTopView;
			// Holes only draw in top views. Standard holes use their top-view polygon, optional
			// measuring, fill and edges. All other hole types draw each opening polygon, turned
			// about X by RefNormalRotationXY and moved to the hole's position.
			if (vmtv != null)
			{
				//Standard opening Insertion
				if (HoleProps.HoleType == HoleType.Standard)
				{
					Poly3 poly = GetTopViewPoly();
					if (ShowMeasure)
					{
						GetMeasuring(viewMan, poly, false);
					}
					InsertOpeningFilling2DRep(viewMan, prop, poly);
					InsertOpeningEdges2DRep(viewMan, prop, poly);
				}
				//Ceiling penetration insertion
				else
				{
					Poly3ExList openingPolys = GetOpeningPolys();
					if (openingPolys != null)
					{
                        openingPolys.Rotate(Vector3.zeroVector, Vector3.unitX, RefNormalRotationXY);
						openingPolys.Translate(transformation.ExtractTranslate());
						foreach (Poly3Ex polyEx in openingPolys)
						{
							viewMan.InsertPoly3Ex(this, polyEx, prop.TopViewLineProps, prop.TopViewFillProps,
								V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.ObjectTransformable);
						}
					}
				}
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}
		#endregion
		#region CyBaseApp Member
		public override object Clone()
		{
			// Clone gets a new Guid, while CloneUndo keeps the original one, so an undo copy still
			// identifies the same object.
			BaseHole copy = new BaseHole(this);
			copy.objectGuid = Guid.NewGuid();
			return copy;
		}

		public override object CloneUndo()
		{
			return new BaseHole(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			// The three named cases come from resources, and any other case falls back to the base
			// name.
			switch (nameCase)
			{
				case TypeNameCase.Plain:
                    return ResourceHelper.GetString("strHoleSingular");
				case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strHolePlural");
				case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strHoleGenitive");
				default:
					return base.GetTypeName(nameCase);
			}
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// A null argument yields no pages. Otherwise previews are refreshed on every property
			// change.
			if (args == null)
			{
				return null;
			}
			IList targetObjectPropPages = this.AddDialogPages(args);
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.OnPropertyChanged;
			return targetObjectPropPages;
		}
		#endregion
		#region BaseObjectEventManager Member
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			// Notifications arriving while the hole is itself updating are ignored, which avoids
			// re-entering the update.
			if (updatingObject)
			{
				return;
			}
			// Only ceilings and floors that are not this hole's parent are handled here, and only
			// for non-reactive events.
			if(Parent != eventArgs.Sender && eventArgs.Sender != null && (eventArgs.Sender is BaseCeiling || eventArgs.Sender is BaseFloor))
			{
				switch (eventArgs.Description)
				{
					case BaseObjectEventDescription.Reshape:
						if (!eventArgs.Reactive)
						{
							OnParentChanged();
							ConstructSolidGeometry();
							// The reference to the sender is added once, so repeated reshapes do
							// not duplicate it.
							if (!HasReferenceTo(eventArgs.Sender))
							{
								AddReferenceTo(eventArgs.Sender);
							}
						}
						break;
					//Ceiling got modified, so we must make sure the property values keep
					//still reasonable
					case BaseObjectEventDescription.General:
						if (!eventArgs.Reactive)
						{
							// Views are taken out and put back around the recompute. View managers
							// are re-enabled only if this call was the one that disabled them, and
							// the finally block does that even if the rebuild throws.
							bool viewMansDisabled = Document.DisableAllViewMans(ViewManUpdateFlags);
							try
							{
								this.Document.ViewManRemove(this, false);
								OnParentChanged();
								ConstructSolidGeometry();
								this.Document.ViewManInsert(this, false);
								FireBaseObjectModifiedEvent(BaseObjectEventDescription.General);
							}
							finally
							{
								if (viewMansDisabled)
								{
									this.Document.EnableAllViewMans(true);
								}
							}
						}
						break;
				}
			}
		}
		#endregion
		#region AECElement Member
		/// <summary>
		/// Level is the parapet height stored in HoleProps, the value AdjustElevation aligns
		/// standard holes to.
		/// </summary>
		public override double Level
		{
			get
			{
			    return HoleProps.ParapetHeight;
			}
			set
			{
				HoleProps.ParapetHeight = value;
			}
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}
		public override bool AllowDrawCustom
		{
			get
			{
				return false;
			}
		}
		/// <summary>
		/// After the base reacts to the new parent, the hole's z position is corrected for its hole
		/// type.
		/// </summary>
		public override void OnParentChanged()
		{
			base.OnParentChanged();
			AdjustElevation(HoleProps);
		}
		public override double Width
		{
			get
			{
				return HoleProps.Width;
			}
			set
			{
				HoleProps.Width = value;
			}
		}

		public override double Height
		{
			get
			{
				return HoleProps.Height;
			}
			set
			{
				HoleProps.Height = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strOpeningProps")]
		public override BaseOpeningProperties OpeningProps
		{
			get { return base.OpeningProps; }
		}


		public override OpeningObjectProperties OpeningObjectProps
		{
			// Holes carry no opening object properties, so this is always null.
			get { return null; }
		}
		#endregion
		#region BaseOpening Member
		public override Poly3 GetTopViewPoly()
		{
			BaseHoleProperties holeProp = this.HoleProps;
			// With no hole properties or a standard hole, the base outline is used.
			if (holeProp == null || holeProp.HoleType == HoleType.Standard)
			{
				return base.GetTopViewPoly();
			}
			else
			{
				BaseOpeningProperties baseOpeningProp = OpeningProps;
				if (holeProp.HoleType == HoleType.Ceiling)
				{
					Poly3 ret = new Poly3();
					// Ceiling holes get a rectangle centred on the origin. An inside rabbet moves
					// each edge inward: Width 1.0 with RabbetLeft and RabbetRight of 0.05 gives x
					// from -0.45 to 0.45. RabbetTop applies to the lower y edge and RabbetBottom
					// to the upper one.
					switch (baseOpeningProp.RabbetType)
					{
						case RabbetType.Inside:
							{
								ret.Points.Add(new Vector3(-0.5 * Width + baseOpeningProp.RabbetLeft, -0.5 * Height + baseOpeningProp.RabbetTop, 0));
								ret.Points.Add(new Vector3(0.5 * Width - baseOpeningProp.RabbetRight, -0.5 * Height + baseOpeningProp.RabbetTop, 0));
								ret.Points.Add(new Vector3(0.5 * Width - baseOpeningProp.RabbetRight, 0.5 * Height - baseOpeningProp.RabbetBottom, 0));
								ret.Points.Add(new Vector3(-0.5 * Width + baseOpeningProp.RabbetLeft, 0.5 * Height - baseOpeningProp.RabbetBottom, 0));
							}
							break;
						case RabbetType.None:
						case RabbetType.Outside:
						default:
							{
                                ret.Points.Add(new Vector3(-0.5 * Width, -0.5 * Height, 0));
								ret.Points.Add(new Vector3(0.5 * Width, -0.5 * Height, 0));
								ret.Points.Add(new Vector3(0.5 * Width, 0.5 * Height, 0));
								ret.Points.Add(new Vector3(-0.5 * Width, 0.5 * Height, 0));
							}
							break;
					}
					ret.Closed = true;
					return ret;
				}
				else
				{
					// Other hole types use the convex hull of the rotated, flattened opening
					// polygons. Unlike Insert2DRep, this hull is not moved to the hole's position.
					Poly3ExList openingPolys = GetOpeningPolys();
                    openingPolys.Rotate(Vector3.zeroVector, Vector3.unitX, RefNormalRotationXY);
					Poly2 convexHull =
						openingPolys.Flatten().ConvexHull();
					convexHull.RemoveUnnecessaryPoints();
					return new Poly3(convexHull);
				}
			}
		}
		#endregion

        public override void OnReconstructSolidGeometry()
		{
			// Skips the work when the reconstructed flag is already set. Otherwise it corrects the
			// elevation and rebuilds the contour without a solid, then leaves the solid step to
			// the base.
			if (reconstructedSolidGeometry)
			{
				return;
			}
			OnParentChanged();
			UpdateHole(true, false);
			base.OnReconstructSolidGeometry();
		}
		#region BaseHole Member
        /// <summary>
        /// Nimmt eine Validierung des Parents dieses Elements vor. Verschiebt sich das Element
        /// so kann es sein das es sich nicht mehr auf dem Parent-Element im XDataTree befindet
        /// sondern auf einem benachbarten Objekt, es muss also in diesem Fall das Element auf den
        /// entsprechenden Parent umgesetzt werden.
        /// </summary>
		protected override bool ValidateParent()
		{
			// A ceiling hole looks for a ceiling under its position on its own foil in the active
			// view map. If one is found and differs from the current parent, the hole is moved to
			// it and true is returned. With no view map or no ceiling found, the parent is kept.
			if (HoleProps.HoleType == HoleType.Ceiling)
			{
				IAECElement currentParent = Parent;
				Vector3 pos = transformation.ExtractTranslate();
                BaseCeiling parentCandidate = null;
                ObjectDetectionArgs detectArg = new ObjectDetectionArgs();
                detectArg.IncludeTypes.Add(typeof(BaseCeiling));
                detectArg.ActiveFoil = objectFoil;
                IViewMapGeo vmg = Application.ActiveViewMap as IViewMapGeo;
                if (vmg != null)
                {
                    parentCandidate =
                        vmg.ObjectUnderCursor(pos, detectArg) as BaseCeiling;
                }

                if (currentParent != parentCandidate && parentCandidate != null)
                {
                    parentCandidate.AddChildElement(this, false);
					return true;
				}
				return false;
			}
			
			return base.ValidateParent();
		} 
		#endregion

		public override double MeasureHeight
		{
			get
			{
				BaseHoleProperties hp = HoleProps;
                if (hp != null)
                {
                    // Ceiling holes report a measure height of 0, and every other type uses the
                    // base value.
                    if (hp.HoleType == HoleType.Ceiling)
                    {
                        return 0;
                    }
                }
				return base.MeasureHeight;
			}
		}

		#region ISerializable Members
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Written under the key the deserialization constructor reads.
			info.AddValue("ElementContour", elementContour);
		}
		#endregion

		#region IDeserializationCallback Member
        public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			BaseHoleProperties hp = HoleProps;
			if (hp != null)
			{
				if (hp.HoleType == HoleType.Ceiling)
				{
					flipOpeningContour = true;
				}
			}

			if (elementContour != null)
			{
				// Validates the restored contour once the whole object graph is available.
				elementContour.Validate();
			}
		}
		#endregion
		/// <summary>
		/// Updates the contour of the hole.
		/// </summary>
		public void UpdateHole(bool baseHolePropertiesChanged, bool constructSolidGeometry)
		{
			// With baseHolePropertiesChanged false, the contour is left as it is and only the
			// optional solid rebuild runs.
			if (baseHolePropertiesChanged)
			{
				BaseHoleProperties holeProps = HoleProps;
				AdjustElevation(holeProps);
				bool polyIsCircleOrEllipse = false;
				Poly2 polygon = null;
				if (elementContour == null)
				{
					elementContour = new BaseOpeningElementContour();
				}
				else
				{
					// An existing outline is kept for reuse only when the contour is not a closed
					// polygon and the shape is Polygon. The flag records whether that outline was
					// an ellipse.
					if (!elementContour.IsClosedPolygon)
					{
						if (holeProps.ContourShape == BaseHoleProperties.ContourType.Polygon)
						{
							//Store the polygon temporarily to create the overall shape
							//of the element in the next step.
							polygon = elementContour.GetPolygon();
							if (polygon != null)
							{
								if (elementContour.IsCircleOrEllipse)
								{
									polyIsCircleOrEllipse = true;
								}
							}
						}
					}
					
					//The contour may have changed from a rectangle to an ellipse
					//or back, so we have to clear the data.
					if ((elementContour.IsRectangle &&
						holeProps.ContourShape != BaseHoleProperties.ContourType.Rect) ||
						(elementContour.IsCircleOrEllipse &&
						holeProps.ContourShape != BaseHoleProperties.ContourType.Circle))
					{
						elementContour.Clear();
					}
				}
				switch (holeProps.ContourShape)
				{
					// The rectangle's origin is its lower left corner: Width 1.0 and Height 0.5
					// give an origin of (-0.5, -0.25).
					case BaseHoleProperties.ContourType.Rect:
						{
							elementContour.Clear();
							elementContour.Origin.x = -0.5 * this.Width;
							elementContour.Origin.y = -0.5 * this.Height;
							elementContour.AddRect(this.Width, this.Height);
						}
						break;
					case BaseHoleProperties.ContourType.Circle:
						{
							elementContour.Clear();
							elementContour.Origin.x = -0.5 * this.Width;
							elementContour.Origin.y = -0.5 * this.Height;
							// The radii are half the size, so the ellipse fills the same Width by
							// Height box.
							elementContour.AddEllipse(0.5 * this.Width, 0.5 * this.Height);
						}
						break;
					case BaseHoleProperties.ContourType.Polygon:
						{
							if (polygon != null)
							{
								// A reused ellipse polygon gets its origin at (0.5 * Width, 0)
								// instead of the lower left corner. ScaleTo then fits the added
								// shape to the current Width and Height.
								if (polyIsCircleOrEllipse)
								{
									elementContour.Origin.x = 0.5 * this.Width;
									elementContour.Origin.y = 0;
								}
								else
								{
									elementContour.Origin.x = -0.5 * this.Width;
									elementContour.Origin.y = -0.5 * this.Height;
								}
								elementContour.AddShape(polygon);
								elementContour.ScaleTo(Width, Height);
							}
							else
							{
								//Since the contour type of the props is set to ContourType.Polygon there is no
								//valid contour data, we add a default polygon
								if (elementContour.IsEmpty)
								{
									elementContour.Origin.x = -0.5 * this.Width;
									elementContour.Origin.y = -0.5 * this.Height;
									Poly2 defaultPoly = new Poly2();
									defaultPoly.Closed = true;
									defaultPoly.Points.Add(new Vector2(-0.5 * this.Width, -0.5 * this.Height));
									defaultPoly.Points.Add(new Vector2(0.5 * this.Width, -0.5 * this.Height));
									defaultPoly.Points.Add(new Vector2(0.5 * this.Width, 0.5 * this.Height));
									defaultPoly.Points.Add(new Vector2(-0.5 * this.Width, 0.5 * this.Height));
									elementContour.AddPoly(defaultPoly);
								}
							}
						}
						break;
				}
			}
			
			// Callers that let the base build the solid pass false here.
			if (constructSolidGeometry)
			{
				ConstructSolidGeometry();
			}
		}

		/// <summary>
		/// Adds this hole to the floor found at the hole's XY position in the story directly above.
		/// It returns silently without a document or foil, without a story above, or without a
		/// floor there. The floor is removed from the views, rebuilt and inserted again.
		/// </summary>
		public void AddOpeningToFloorAbove()
		{
			if (Document == null || Foil == null)
			{
				return;
			}

			BStory story = AECManager.GetStoryFromFoil(Document, Foil);
			BStory storyAbove = story.Building.GetAdjacentStory(story, true);
			if (storyAbove == null)
			{
				return;
			}
			Vector3 translation = Transformation.ExtractTranslate();
			BaseFloor intersectedFloor =
				story.Building.Environment.GetObjectAtPos(ObjectSearchScope.GivenObject,
				storyAbove, typeof(BaseFloor), new Vector2(translation.x, translation.y)) as BaseFloor;
			if (intersectedFloor == null)
			{
				return;
			}
			Document.ViewManRemove(intersectedFloor, true);
			intersectedFloor.AddOpening(this);
			intersectedFloor.ConstructSolidGeometry();
			Document.ViewManInsert(intersectedFloor, true);
		}

        private void AdjustElevation(BaseHoleProperties props)
        {
            if (props == null)
            {
                return;
            }
            if (Foil != null)
            {
                Vector3 pos = transformation.ExtractTranslate();
                // For a standard hole the parapet is the bottom edge's height above the working
                // plane. With the plane at 3.0, the centre at 4.2 and Height 1.0, the parapet is
                // 0.7. With Level 0.9 the hole moves up 0.2.
                if (props.HoleType == HoleType.Standard)
                {
                    double parapet = pos.z - 0.5 * Height - Foil.WorkingPlane.PlanePoint.z;
                    if (!Util.NearEqual(parapet, Level))
                    {
                        transformation.Move(0, 0, Level - parapet);
                    }
                }
                else if (props.HoleType == HoleType.Ceiling)
                {
                    BaseCeiling ceiling = null;
                    // A hole in a stair uses the ceiling found at its XY position in the stair's
                    // story. Otherwise the parent itself must be a ceiling.
                    BaseStair stair = Parent as BaseStair;
                    if (stair != null)
                    {
                        BStory story = AECManager.GetStoryFromFoil(stair.Document, stair.Foil);
                        if (story != null)
                        {
                            ceiling = story.Building.Environment.GetObjectAtPos(ObjectSearchScope.GivenObject,
                                story, typeof(BaseCeiling), new Vector2(pos.x, pos.y)) as BaseCeiling;
                        }
                    }
                    if (ceiling == null)
                    {
                        ceiling = Parent as BaseCeiling;
                    }
                    if (ceiling != null)
                    {
                        // Centres the hole in the ceiling's thickness: plane 0, ceiling level 2.8
                        // and thickness 0.2 give a target z of 2.9.
                        double targetZ = Foil.WorkingPlane.PlanePoint.z + ceiling.CeilingProps.Level + 0.5 * ceiling.CeilingProps.Thickness;
                        if (!Util.NearEqual(pos.z, targetZ))
                        {
                            transformation.Move(0, 0, targetZ - pos.z);
                        }
                    }
                }
            }
        }

		#region IReshapeable Members

		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);
			if (reshapeData != null)
			{
				if (reshapeData.newGeo != null)
				{
					// Only a Poly3 result replaces the contour. The new geometry is first
					// transformed in place into the hole's local frame and then projected onto XY.
					if (reshapeData.newGeo is Poly3)
					{
						{ //Overwrite the existing slicing contour to allow AEC solid handling
							elementContour.Clear();
							(reshapeData.newGeo as ITransformable).Transform(this.transformation.InverseMatrix);
                            Poly2 convertedPoly = new Poly2((reshapeData.newGeo as Poly3), AxisType.ZAxis);
							elementContour = new BaseOpeningElementContour();
							// The new contour's origin is the polygon's first point.
							elementContour.Origin.CopyValuesFrom(convertedPoly.Points[0]);
							elementContour.AddPoly(convertedPoly);
			
							// Only ceiling holes take the new bounding box as their size and run a
							// full contour and solid update.
							if (Parent is BaseCeiling)
							{
								this.Width = convertedPoly.GetBBox().Width;
								this.Height = convertedPoly.GetBBox().Height;
								UpdateHole(true, true);
							}
						}
					}
				}
			}
		}

		public bool IsModifiableBy(ReshapeModifications modification)
		{
			// Only relocation in XY counts as a reshape for holes.
			if (((int)modification & (int)ReshapeModifications.RelocateXY) ==
				(int)ReshapeModifications.RelocateXY)
			{
				return true;
			}
			return false;
		}
        
		public bool AlwaysReshape3D
		{
			get { return false; }
		}

		public bool AllowsNumericModifications
		{
			get { return true; }
		}

		public IGeo3D GeometricData
		{
			get
			{
                // Returns a copy of the contour polygon moved into world coordinates by the hole's
                // transformation.
                Poly2 bNotTransformed = new Poly2(elementContour.GetPolygon());
                bNotTransformed.Transform(transformation.Matrix);
                return new Poly3(bNotTransformed);
			}
		}

		public Plane ReshapePlane
		{
			get { return null; }
		}

		public bool IsReshapeableNumeric
		{
			get { return true; }
		}

		public AllowedReshapeViews AllowedViews
		{
			// Reshaping is limited to the top view, and the setter ignores any value given.
			get
			{
				return AllowedReshapeViews.TopView;
			}
			set { }
		}

		public bool ResizeAtOnce
		{
			get { return false; }
		}

		#endregion
	}
}
