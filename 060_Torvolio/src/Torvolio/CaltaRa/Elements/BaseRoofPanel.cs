using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.IO;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;

using Torvolio.CyCore.Tools.MultiCopy;

using Torvolio.CyGUI.Drawing;

using Torvolio.CyVisu.Public;

using Torvolio.CySolid;


namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// The abstract base class for all roof panels.
	/// </summary>
	[Serializable]
	public abstract class BaseRoofPanel : AECElement, IRoofElement, IAnchorPointsProvider, IAreaProvider, IVolumeProvider
	{
		protected BaseRoofPanelContour panelContour;
		protected V2DObjectList panelSymbol;
		protected Vector3 refNormal;
		protected double refNormalRotation;
		protected Solid openingSolid;
		protected Poly3ExList openingPolys;
		protected double parentDepthOffset;
		protected bool reconstructedSolidGeometry;
		protected RoofCrease parentRoofCrease;
		// Auto-validate roof crease of the parent roof when constructing the solid
		protected bool autoValidateRoofCrease = true;
		/** the small factor that is applied to the panel
		 *  when being inserted into the roof, so that z-clipping does not occur
		 */
		private const double DefaultParentDepthOffset = 0.1;
		private readonly Vector3List anchorPoints = new Vector3List();


		/// <summary>
		/// Gets or sets the X-alligned width of the roof panel (without contour).
		/// </summary>
		public abstract double Width { get; set; }

		/// <summary>
		/// Gets or sets the Y-alligned height of the roof panel (without contour).
		/// </summary>
		public abstract double Height { get; set; }

		/// <summary>
		/// Gets or sets the Z-alligned depth of the roof panel (without contour).
		/// </summary>
		public abstract double Depth { get; set; }

		/// <summary>
		/// Gets the AEC roof panel properties.
		/// </summary>
		public abstract BaseRoofPanelProperties RoofPanelProps { get; }

		/// <summary>
		/// Gets the AEC roof panel representation properties.
		/// </summary>
		public abstract RoofPanelRepresentationProperties RepresentationProps { get; }


		protected BaseRoofPanel(Document doc, BaseRoofPanelContour contour, Transform3D trafoIn, Vector3 normal)
			: base(doc)
		{
			panelContour = contour?.Clone() as BaseRoofPanelContour;

			panelSymbol = null;

			refNormal = normal.Clone() as Vector3;

			if (trafoIn != null)
				transformation.CopyValuesFrom(trafoIn);
		}


		/// <summary>
		/// Copy constructor. Initializes a newly created <see cref="BaseRoofPanel"/> instance that is a copy of the specified instance.
		/// </summary>
		/// <param name="dataIn">The instance to copy.</param>
		protected BaseRoofPanel(BaseRoofPanel dataIn)
			: base(dataIn)
		{
			if (dataIn.panelContour != null)
				panelContour = dataIn.panelContour.Clone() as BaseRoofPanelContour;
			else
				panelContour = null;

			if (dataIn.panelSymbol != null)
				panelSymbol = ((V2DObjectCollList)dataIn.panelSymbol).Clone() as V2DObjectList;
			else
				panelSymbol = null;

			refNormal = dataIn.refNormal.Clone() as Vector3;

			refNormalRotation = dataIn.refNormalRotation;

			if (dataIn.openingSolid != null)
				openingSolid = dataIn.openingSolid.Clone() as Solid;
			else
				openingSolid = null;

			if (dataIn.openingPolys != null)
				openingPolys = dataIn.openingPolys.Copy();
			else
				openingPolys = null;

			parentDepthOffset = dataIn.parentDepthOffset;

			parentRoofCrease = dataIn.parentRoofCrease;
		}


        protected BaseRoofPanel(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
			refNormal = (Vector3)info.GetValue("RefNormal", typeof(Vector3));
			refNormalRotation = info.GetDouble("RefNormalRotation");
        }


		public override string ItemDescription
		{
			get
			{
				Torvolio.PrilaZo.Unit unit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)Torvolio.PrilaZo.UnitType.Length];
				if (unit != null)
					return $"{base.ItemDescription} ({unit.FormatValue(Width, false)} x {unit.FormatValue(Height, false)})";
				else
					return base.ItemDescription;
			}
		}


		public override bool IsMutableBy(Torvolio.CyCore.Modifications modification)
		{
			// Forbid the use of some mutation options
			if (FlagSet.AnyFlagsSet(
				modification,
				Modifications.Copy |
				Modifications.Copy |
				Modifications.Copy)
			)
				return false;
			//
			return true;
		}


		public override void ModifyMutationOptions(Torvolio.CyCore.Modifications modification, object options)
		{
			base.ModifyMutationOptions(modification, options);
			//
			if (options is ToolMultiCopyOptions opts)
			{
				// Forbid the use of some mutation options
				var permissions = (int)opts.Permissions;
				FlagSet.RemoveFlag(ref permissions, (int)MultiCopyPermissionFlags.ArrayStep);
				FlagSet.RemoveFlag(ref permissions, (int)MultiCopyPermissionFlags.ArraySpace);
				FlagSet.RemoveFlag(ref permissions, (int)MultiCopyPermissionFlags.ArrayNormal);
				opts.Permissions = (MultiCopyPermissionFlags)permissions;
				// Reference normal needed for pasting to a non crease roof or for array offset
				opts.UserNormal = new Vector3(refNormal);
			}
		}


		public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
		{
			// The roof panel with parent and parentRoofCrease is pasted to a crease roof
			if (Parent != null && parentRoofCrease != null)
				return new RoofElementToolConstraint(tool, this);
			//
			return base.GetMutationConstraint(tool, modification);
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			RoofPanelRepresentationProperties representationProps = RepresentationProps;
			//
			if (viewMan is ViewManTopView)
			{
				Poly3 topViewPoly = GetTopViewPoly();
				//
				InsertOpeningFilling2DRep(
					viewMan,
					representationProps,
					topViewPoly /*openingPoly*/);
				V2DPolygon poly = new V2DPolygon(
					new Poly2(topViewPoly, AxisType.Z) /*poly3*/,
					HatchFillProperties.Empty /*fillProps*/,
					representationProps.LineProps /*lineProps*/,
					V2DObjectBehaviorFlags.ReplaceableObject
					| V2DObjectBehaviorFlags.SelectableObject
					| V2DObjectBehaviorFlags.VisisbleInFill /*objectBehavior*/);
				poly.Transform(transformation.Matrix);
				viewMan.InsertV2DObject(this, poly);
			}
			else if (viewMan is ViewManSection)
				((ViewManSection)viewMan).InsertMeshObject(
					this,
					GetVisualizationObject(),
					representationProps.LineProps /*lineProps*/,
					HatchFillProperties.Empty /*fillProps*/,
					V2DObjectBehaviorFlags.ReplaceableObject
					| V2DObjectBehaviorFlags.SelectableObject /*objectBehavior*/);
		}


		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
            if (viewMan == null || viewMan is ViewManTopView)
            {
				if (refNormal.NearEqual(Vector3.unitZ) || refNormal.NearEqual(Vector3.negativeUnitZ))
                {
					Poly2 poly = GetPanelPolygon();
					if (poly != null)
					{
						poly.Transform(transformation.Matrix);
						return poly;
					}
				}
            }
			return base.GetPoly2D(viewMan);
		}

		public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
		{
			base.OnPastedObject(eventArgs);
			//
			if (this.Parent == null)
			{
				BaseRoof parent = null;
				var environment = AECManager.GetEnvironment(objectDocument);
				if (environment != null)
					parent = environment.GetObjectAtPos(ObjectSearchScope.Document, null, new ObjectTypeFilter(typeof(BaseRoof)), new Vector2(transformation.ExtractTranslate())) as BaseRoof;
				//
				parent?.AddChildElement(this, false);
			}
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			//
			openingSolid?.Translate(translation);
		}


		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			//
			openingSolid?.Rotate(center, axis, angle);
			if (axis.NearEqual(Vector3.unitZ))
			{
				refNormal.Rotate(Vector3.zeroVector, axis, angle);
				refNormal.Normalize();
			}
		}


		public override void OnReconstructReferences()
		{	
			try
			{
				base.OnReconstructReferences();
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception);
			}
			finally
			{
				reconstructedSolidGeometry = false;
			}
		}


		public override void OnReconstructSolidGeometry()
		{
			try
			{
				base.OnReconstructSolidGeometry();
				//
				ConstructSolidGeometry();
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception);
			}
			finally
			{
				reconstructedSolidGeometry = true;
			}
		}


		public override void OnDeserializationFinished()
        {
			base.OnDeserializationFinished();
			reconstructedSolidGeometry = false;
        }


		public override void ConstructSolidGeometry()
		{
			if (openingSolid != null)
			{
				openingSolid.Dispose();
				openingSolid = null;
			}

			if (panelContour == null)
				return;

			openingSolid = CreateOpeningSolid();
			openingPolys = openingSolid.FacesPolys();
			UpdateAnchorPoints();
			TransformOpeningSolid(openingSolid);
		}


		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			//
			if (updatingObject)
				return;
			//
			if (Parent == eventArgs.Sender)
			{
				BaseObjectEventDescription eventDescription = eventArgs.Description;
				if (eventDescription == BaseObjectEventDescription.ChildBorn)
				{
					if (!eventArgs.Reactive)
					{
						OnParentChanged();
						ConstructSolidGeometry();
					}
				}
				else if (eventDescription == BaseObjectEventDescription.None)
				{
					if (!eventArgs.Reactive)
					{
						var cach = this.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
                        try
                        {
							this.Document.ViewManRemove(this, false);
							OnParentChanged();
							ConstructSolidGeometry();
							this.Document.ViewManInsert(this, false);
							//
							FireBaseObjectModifiedEvent(BaseObjectEventDescription.None, null, true);
                        }
                        finally
                        {
						if (cach)
							this.Document.EnableAllViewMans(true);
                        }
					}
				}
			}
		}


		/// <summary>
		/// Determines if custom drawing is required. It's turned off for roof elements since it's custom drawn by parent roofs 3D representation.
		/// </summary>
		/// <seealso cref="Torvolio.CyCore.BaseObject.AllowDrawCustom" />
		public override bool AllowDrawCustom
		{
			//We don't want to be called in ViewMan3D for roof pannels, since they are already properly represented via changes to roof solid (holes) in GetVisualizationObject() call.
			get { return false; }
		}


		/// <summary>
		/// Calculates the roof panel area.
		/// </summary>
		/// <param name="options">Options for area calculation. Not in use.</param>
		/// <returns>The area.</returns>
		public double GetArea(params object[] options)
		{
			Poly2 poly = GetPanelPolygon();
			if (poly != null)
				return poly.Area;
			//
			return 0.0;
		}

		/// <summary>
		/// Gets the roof panel area result as a formula.
		/// </summary>
		/// <param name="options">Options for area calculation. Not in use.</param>
		/// <returns>The area result.</returns>
		public AreaResult GetAreaResult(params object[] options)
		{
			Poly2 poly = GetPanelPolygon();
			if (poly != null)
				return FormulaCreator.CreateAreaResult(
					new Poly3Ex(new Poly3(poly)) /*poly3Ex*/);
			//
			return null;
		}

		/// <summary>
		/// Calculates the roof panel volume.
		/// </summary>
		/// <param name="options">Options for volume calculation. Not in use.</param>
		/// <returns>The volume.</returns>
		public double GetVolume(params object[] options)
		{
			Solid solid = CreateOpeningSolid();
			double volume = solid.Volume();
			//
			solid.Dispose();
			return volume;
		}

		/// <summary>
		/// Gets the roof panel volume result as a formula.
		/// </summary>
		/// <param name="options">Options for volume calculation. Not in use.</param>
		/// <returns>The volume result.</returns>
		public VolumeResult GetVolumeResult(params object[] options)
		{
			return FormulaCreator.CreateVolumeResult(
				CreateOpeningSolid());
		}


		/// <summary>
		/// Sets the roof crease this roof panel belongs to.
		/// </summary>
		/// <param name="roofCrease">The parent roof crease.</param>
		public virtual void SetParentRoofCrease(RoofCrease roofCrease)
		{
			parentRoofCrease = roofCrease;
		}

		/// <summary>
		/// Called to rebuild the panel after the parent roof crease geometry has rebuilt.
		/// </summary>
		/// <remarks>
		/// For instance the representation of the panel could depend on the intersection
		/// with the roof geometry, see RoofPanel_Porthole.GetVisualizationObject().
		/// Therefore the panel may call parentRoofCrease.RebuildRefPlanes().
		/// </remarks>
		public virtual void OnParentRebuilt()
		{ }

		/// <summary>
		/// Notifies the roof panel that its immediate parent has been changed.
		/// </summary>
		public virtual void OnParentChanged()
		{
			parentDepthOffset = DefaultParentDepthOffset;
			//
			if (Parent != null)
			{
				BaseRoof parent = Parent as BaseRoof;
				//
				if (parent != null)
					parentDepthOffset = parent.RoofProps.CladdingProps.CladdingThickness;
			}
		}


		/// <summary>
		/// Gets the reference plane of the roof panel.
		/// </summary>
		/// <remarks>Note that the roof panel will normally point in the positive Z-axis direction.</remarks>
		/// <returns>The reference plane.</returns>
		public virtual Plane GetRefPlane()
		{
			var p = transformation.ExtractTranslate();
			return new Plane(refNormal, p);
		}

		/// <summary>
		/// Gets the polygon of the roof panel with full height.
		/// </summary>
		/// <remarks>Note that the actual height of the polygon varies for each panel in the XY-plane.</remarks>
		/// <returns>The polygon.</returns>
		public virtual Poly3 GetTopViewPoly()
		{
			Poly2 poly2;
			if (panelContour == null)
				poly2 = Poly2.CreateShapeRectangular(Width, Height);
			else
			{
				// Do not scale the contour itself
				var contourClone = panelContour.Clone() as BaseRoofPanelContour;
				contourClone.ScaleTo(Width, Height);
				poly2 = contourClone.GetPolygon();
			}
			poly2.Winding = WindingRule.CCW;
			if (!Util.NearZero(refNormalRotation))
				poly2.Rotate(refNormalRotation);
			//
			Poly3 poly3 = poly2.Raise(AxisType.Y, Plane.planeXZ);
			poly3.Rotate(Vector3.zeroVector, Vector3.unitX, -(RefNormalRotationXY + Math.PI / 2));
			return poly3;
		}

		public Poly3ExList GetOpeningPolys()
		{
			return openingPolys?.Copy();
		}


		/// <summary>
		/// Gets the roof panel contour.
		/// </summary>
		public BaseRoofPanelContour PanelContour
		{
			get { return panelContour; }
		}

		/// <summary>
		/// Gets the roof panel reference normal. This is the normal direction of the (mostly rectangular) roof panel.
		/// </summary>
		public Vector3 RefNormal
		{
			get { return refNormal; }
		}

		/// <summary>
		/// Gets the roof panel reference normal rotation.
		/// </summary>
		public double RefNormalRotation
		{
			get { return refNormalRotation; }
		}

		/// <summary>
		/// Gets the angle to rotate the X-axis to have it aligned with the surface, so that the panel is erected as desired.
		/// </summary>
		public double RefNormalRotationXY
		{
			get
			{
				return GetNormalRotationXY(refNormal);
			}
		}

		/// <summary>
		/// Gets the angle to rotate the X and Y axes to have them aligned with the surface.
		/// </summary>
		public double RefNormalRotationZ
		{
			get
			{
				return GetNormalRotationZ(refNormal);
			}
		}

		/// <summary>
		/// Creates the rotation matrix using refNormal to rotate the final position when clicking the panel/crease on pasting in paste tool
		/// </summary> 
		public Matrix4 RefNormalRotationMatrix
		{
			get
			{
				if (Util.NearEqual(refNormal.z, 1) || Util.NearEqual(refNormal.z, -1))
					return new Matrix4();

				Vector3 normalizedXYNormal = new Vector3(refNormal.x, refNormal.y, 0);
				normalizedXYNormal.Normalize();

				double angle = normalizedXYNormal.GetAngleTo(Vector3.unitY) * (normalizedXYNormal.x < 0 ? -1 : 1);

				Matrix4 result = Matrix4.RotationX(normalizedXYNormal.GetAngleTo(refNormal));
				result.PostConcat(Matrix4.RotationZ(angle));

				return result;
			}
		}

		/// <summary>
		/// Gets the opening solid that defines the opening for the roof panel within the roof cladding.
		/// </summary>
		public Solid OpeningSolid
		{
			get { return openingSolid; }
		}

		/// <summary>
		/// Gets the roof crease this roof panel belongs to.
		/// </summary>
		public RoofCrease ParentRoofCrease
		{
			get { return parentRoofCrease; }
		}

		/// <summary>
		/// Gets the parent's depth offset.
		/// </summary>
		/// <remarks>This is the thickness that the parent roof shall project above its own level.</remarks>
		public double ParentDepthOffset
		{
			get { return parentDepthOffset; }
		}

		/// <summary>
		/// Gets or sets a value indicating if parent roof shall be validated for roof creases when constructing the geometry.
		/// </summary>
		public bool AutoValidateRoofCrease
		{
			get { return autoValidateRoofCrease; }
			set { autoValidateRoofCrease = value; }
		}

		/// <summary>
		/// Gets a value indicating if the panel shall cut out the roof cladding when constructing the geometry.
		/// </summary>
		/// <remarks>True when <see cref="BaseRoofPanelProperties"/> PositionType is <see cref="BaseRoofPanelProperties.RoofPanelPositionType.OnConstruction"/>.</remarks>
		public bool CutsOutRoofCladding
		{
			get
			{
				var props = RoofPanelProps;
				return props != null && props.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnConstruction;
			}
		}


		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			//
			info.AddValue("RefNormal", refNormal);
			info.AddValue("RefNormalRotation", refNormalRotation);
		}



		public Vector3List AnchorPoints
		{
			get { return anchorPoints; }
		}


		/// <summary>
		/// Called to add the toggle offsets at the 'Erect Roof Panel' / 'Rotate Roof Panel' mutation tools.
		/// </summary>
		/// <param name="toggleOffsets">The destination list.</param>
		/// <param name="modification">The modifications.</param>
		/// <returns>True if toggle offsets have been added.</returns>
		public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			double num1 = Width;
			double num2 = Height;
			
			if (Util.NearZero(num1) || Util.NearZero(num2))
				return false;
			
			toggleOffsets.Add(new Vector3(-0.5 * num1, 0.0, -0.5 * num2));
			toggleOffsets.Add(new Vector3(0.5 * num1, 0.0, -0.5 * num2));
			toggleOffsets.Add(new Vector3(0.5 * num1, 0.0, 0.5 * num2));
			toggleOffsets.Add(new Vector3(-0.5 * num1, 0.0, 0.5 * num2));
			
			return true;
		}


		public override void TransformToggleOffset(Vector3 toggleOffset)
		{
			if (toggleOffset.NearEqual(Vector3.zeroVector))
				return;
			//
			toggleOffset.Transform(RefNormalRotationMatrix);
		}


		internal void TransformOpeningSolid(Solid solid)
		{
			if (solid == null)
				return;
			//
			solid.Rotate(RefNormalRotationXY, 0.0, 0.0);
			solid.Rotate(0.0, 0.0, RefNormalRotationZ);

			var t = transformation.ExtractTranslate();
			solid.Translate(t);
		}


		protected virtual bool ValidateParent()
		{
			IAECElement parent = Parent;
			var center = transformation.ExtractTranslate();
			//
			BaseWall wall = null;
			//
			var args = new ObjectDetectionArgs();
			args.IncludeTypes.Add(typeof(BaseWall));
			args.ActiveFoil = objectFoil;
			if (Application.ActiveViewMap is IViewMapGeo viewMap)
				wall = viewMap.ObjectUnderCursor(center, args) as BaseWall;
			//
			if (wall != null && !wall.IsInsertionWall)
				wall = null;
			//
			if (parent != wall && wall != null)
			{
				wall.Document.ViewManRemove(wall, false);
				objectDocument.ViewManRemove(this, false);
				//
				wall.AddChildElement(this, false);
				//
				wall.Document.ViewManInsert(wall, false);
				objectDocument.ViewManInsert(this, false);
				return true;
			}
			return false;
		}


		protected void InsertOpeningFilling2DRep(ViewMan2D viewMan, RoofPanelRepresentationProperties representationProps, Poly3 topViewPoly)
		{
			if (!(viewMan is ViewManTopView))
				return;
			//
			V2DObject object2D = new V2DPolygon(
				new Poly2(topViewPoly, AxisType.Z) /*poly3*/,
				representationProps.FillProps /*fillProps*/,
				LineProperties.Empty /*lineProps*/,
				V2DObjectBehaviorFlags.ReplaceableObject | V2DObjectBehaviorFlags.SelectableObject | V2DObjectBehaviorFlags.VisisbleInFill /*objectBehavior*/);
			object2D.Transform(transformation.Matrix);
			viewMan.InsertV2DObject(this, object2D);
		}


		protected virtual Solid CreateOpeningSolid()
		{
			var props = RoofPanelProps;
			//
			var poly2D = GetPanelPolygon();
			poly2D.Winding = WindingRule.CW;
			var poly = new Poly3(poly2D);
			//
			// Only flat panels for the moment...
			var solid = new Solid();
			solid.Sweep(poly, Vector3.unitZ * Depth);
			//
			if (props != null)
			{
				var offset = 0.0;
				//
				// A) Parent-related offset...
				if (props.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnConstruction)
					offset = parentDepthOffset;
				//
				// B) Panel-related offset...
				offset += props.DepthOffset;
				//
				if (!Util.NearZero(offset))
					solid.Translate(0, 0, offset);
			}
			//
			return solid;
		}


		/// <summary>
		/// Gets the polygon of the roof panel taking the contour into account.
		/// </summary>
		/// <remarks>Note that this polygon may be calculated indepenently of the reference height of the panel.</remarks>
		/// <returns>The polygon.</returns>
		private Poly2 GetPanelPolygon()
		{
			Poly2 poly;
			if (panelContour == null)
				poly = Poly2.CreateShapeRectangular(Width, Height);
			else
			{
				// Do not scale the contour itself
				var contourClone = panelContour.Clone() as BaseRoofPanelContour;
				contourClone.ScaleTo(Width, Height);
				poly = contourClone.GetPolygon();
			}
			if (!Util.NearZero(refNormalRotation))
				poly.Rotate(refNormalRotation);
			//
			return poly;
		}

		private bool UpdateAnchorPoints()
		{
			anchorPoints.Clear();
			var topPoly = GetTopViewPoly();
			var refPoly = new Poly3(topPoly);
			//
			topPoly.Translate(0, 0, -0.5 * Height);
			topPoly.Transform(transformation.Matrix);
			anchorPoints.AddRange(topPoly.Points);
			//
			refPoly.Translate(0, 0, 0.5 * Height);
			refPoly.Transform(transformation.Matrix);
			anchorPoints.AddRange(refPoly.Points);
			//
			return true;
		}


		/// <summary>
		/// Gets the angle to rotate the X-axis to have it aligned with the surface, so that the panel is erected as desired.
		/// </summary>
		/// <param name="normal">The normal of the surface.</param>
		/// <returns>The angle.</returns>
		/// <remarks>This method cannot currently handle non-planar surfaces.</remarks>
		public static double GetNormalRotationXY(Vector3 normal)
		{
			if (normal.NearEqual(Vector3.zeroVector))
				return 0.0;
			//
			if (normal.NearEqual(Vector3.unitZ) || normal.NearEqual(Vector3.negativeUnitZ))
				return 0.0;
			//
			var a = new Vector3(normal.x, normal.y, 0);
			return normal.GetAngleTo(a) - Math.PI / 2;
		}

		/// <summary>
		/// Gets the angle to rotate the X-axis to have it rotated along the Z-axis, so that the panel is erected as desired.
		/// </summary>
		/// <param name="normal">The normal of the surface.</param>
		/// <returns>The angle.</returns>
		/// <remarks>This method cannot currently handle non-planar surfaces.</remarks>
		public static double GetNormalRotationZ(Vector3 normal)
		{
			if (normal.NearEqual(Vector3.zeroVector) ||
				normal.NearEqual(Vector3.unitZ) ||
				normal.NearEqual(Vector3.negativeUnitZ))
				return 0.0;
			//
			return -(new Vector2(normal.x, normal.y)).Angle + Math.PI / 2;
		}


		public static BaseRoofPanelContour ReadRoofPanelChunkFromSceneNode(ISceneNode sceneNode)
		{
			if (sceneNode == null)
				return null;
			//
			BaseRoofPanelContour contour = null;
			foreach (FileChunk chunk in sceneNode.NonVisualChunks)
			{
				if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_ROOF_PANEL)
				{
					try
					{
						contour = ReadRoofPanelChunk(chunk);
						break;
					}
					catch (Exception exception)
					{
						Logging.Log(null, "ReadRoofPanelChunkFromSceneNode", exception.ToString(), LoggingType.Exception);
					}
				}
			}
			//
			return contour;
		}

		public static BaseRoofPanelContour ReadRoofPanelChunk(FileChunk fileChunk)
		{
			if (fileChunk == null || fileChunk.ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_ROOF_PANEL)
				return null;
			//
			BaseRoofPanelContour contour = null;
			try
			{
				BinaryReader binaryReader = fileChunk.OpenRead();
				//
				string typeName = binaryReader.ReadString();
				int num = binaryReader.ReadInt32();
				MemoryStream serializationStream = new MemoryStream(binaryReader.ReadBytes(num));
				contour = (BaseRoofPanelContour)Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(serializationStream);
				serializationStream.Close();
			}
			catch (Exception exception)
			{
				Logging.Log(null, exception);
			}
			finally
			{
				fileChunk.Close();
			}
			return contour;
		}

		public static FileChunk WriteRoofPanelChunk(BaseRoofPanelContour contour)
		{
			if (contour == null)
				return null;
			//
			FileChunk fileChunk = null;
			try
			{
				MemoryStream memoryStream = new MemoryStream();
				BinaryWriter binaryWriter = new BinaryWriter(memoryStream);
				binaryWriter.Write(contour.GetType().AssemblyQualifiedName);
				MemoryStream memoryStream2 = new MemoryStream();
				Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(memoryStream2, contour);
				binaryWriter.Write((int)memoryStream2.Length);
				binaryWriter.Write(memoryStream2.GetBuffer(), 0, (int)memoryStream2.Length);
				memoryStream2.Close();
				fileChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_ROOF_PANEL, memoryStream.ToArray());
				memoryStream.Close();
			}
			catch (Exception exception)
			{
				Logging.Log(null, exception);
			}
			return fileChunk;
		}
	}
}
