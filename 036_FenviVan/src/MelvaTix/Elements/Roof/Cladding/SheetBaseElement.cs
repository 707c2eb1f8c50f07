/*
 * Builds the solid of a roof cladding sheet as a beam. For sheets placed automatically on a roof
 * and not edited geometrically, it then intersects that solid with the cladding area's difference
 * solid and subtracts the roof window openings and chimney solids of the enclosing crease.
 * ConstructSolidGeometry runs these steps in a fixed order: base construction, then ClipSolids,
 * then CollectTopFaces only when clipping happened. Insert2DRep draws the faces gathered there in
 * a top view, and other views fall back to the beam drawing. Deserialization rebuilds the geometry
 * under the same flag condition that gates clipping.
 */
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using System;
using System.Runtime.Serialization;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.IxreTia;
using Torvolio.CyRoof;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;


namespace FenviVan.MelvaTix.Elements.Roof.Cladding
{
	[global::System.Serializable]
	public abstract class SheetBaseElement : BaseNcBeam
	{
		/// <summary>
		/// Faces of the clipped solids that lie in the sheet's top plane. CollectTopFaces fills
		/// this list, and it stays null whenever the geometry was not clipped, in which case a top
		/// view draws nothing for this sheet.
		/// </summary>
		protected Poly3ExList topFaces;

		/// <summary>
		/// Set by ClipSolids once a parent cladding area with a difference solid is found, and
		/// reset at the start of every ConstructSolidGeometry.
		/// </summary>
		protected bool isClipped;

		internal bool IsClipped
		{
			get
			{
				return this.isClipped;
			}
		}

		/// <summary>
		/// True for a sheet of a dormer's cladding: it keeps its own rafter and divider values.
		/// </summary>
		internal bool HasDormerFootSheetProperties
		{
			get { return base.FindParent(typeof(global::Torvolio.CaltaRa.Elements.BaseDormer)) != null; }
		}

		/// <summary>
		/// Takes the rafter values of the parent. A sheet of this version holds no rafter values of its own, so
		/// there is nothing to take over.
		/// </summary>
		internal void CopyParentRafterToChild()
		{
		}

		/// <summary>
		/// Takes the divider values the parent had. A sheet of this version holds no divider of its own, so there
		/// is nothing to take over.
		/// </summary>
		internal void CopyOriginalParentDividerToChild()
		{
		}

		/// <summary>
		/// Builds the geometry at once from the given properties.
		/// </summary>
		public SheetBaseElement(global::Torvolio.CyCore.Document doc, global::FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties properties)
			: base(doc, properties, true)
		{
			this.ConstructSolidGeometry();
		}

		/// <summary>
		/// Builds a beam node in a new NcTree from two axis points: the matrix applied at x = 0 and
		/// at x = axisLen. No solid geometry is constructed here.
		/// </summary>
		public SheetBaseElement(global::Torvolio.CyCore.Document doc, global::Torvolio.CyMath.Matrix34 globalMatrix, double axisLen, global::FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties properties, global::Torvolio.CyMath.Geo2D.Poly2 polyCrossSection)
			: base(doc, properties, false)
		{
			Vector3List vector3List = new Vector3List();
			vector3List.Add(globalMatrix.MultPointX(0.0));
			vector3List.Add(globalMatrix.MultPointX(axisLen));
			this.BeamProperties.Name = ResourceHelper.GetString("strBeam");
			NcTree ncTree = new NcTree();
			this.Bough = ncTree.Root.CreateBeamNode(true, properties.Name, globalMatrix, axisLen, vector3List, polyCrossSection, 1);
		}

		public SheetBaseElement(SheetBaseElement src)
			: base(src)
		{
		}

		/// <summary>
		/// Returns false for every modification.
		/// </summary>
		public override bool IsMutableBy(global::Torvolio.CyCore.Modifications modification)
		{
			return false;
		}

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			// Same condition as in ClipSolids: only auto-placed sheets without geometric edits get
			// their solids rebuilt after loading.
			if (this.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.roofAutoPlaced) && !this.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
			{
				this.ConstructSolidGeometry();
			}
		}

		/// <summary>
		/// Works on this.solids in place, so it has to run after the base class has built them.
		/// </summary>
		internal virtual void ClipSolids()
		{
			try
			{
				if (this.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.roofAutoPlaced) && !this.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
				{
					SheetCladdingAreaElement sheetCladdingAreaElement = base.FindParent(typeof(SheetCladdingAreaElement)) as SheetCladdingAreaElement;
					if (sheetCladdingAreaElement != null && sheetCladdingAreaElement.DiffSolid != null)
					{
						this.isClipped = true;
						foreach (global::Torvolio.CySolid.Solid current in this.solids)
						{
							// Each solid gets its own clone of the difference solid, and that
							// clone is disposed after the intersection.
							global::Torvolio.CySolid.Solid diffClone = sheetCladdingAreaElement.DiffSolid.Clone() as global::Torvolio.CySolid.Solid;
							current.Intersection(diffClone);
							if (diffClone != null)
							{
								diffClone.Dispose();
							}
						}
						// Openings and chimneys are cut only when the sheet sits under a roof
						// crease.
						BaseRoofCrease baseRoofCrease = base.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
						if (baseRoofCrease != null)
						{
							global::FenviVan.MelvaTix.IxreTia.Crease data = baseRoofCrease.CreaseProperties.Data;
							if (data.RoofWindowList != null)
							{
								foreach (global::Torvolio.CaltaRa.Elements.BaseOpening opening in data.RoofWindowList)
								{
									global::Torvolio.CaltaRa.Elements.BaseRoofWindow baseRoofWindow = (global::Torvolio.CaltaRa.Elements.BaseRoofWindow)opening;
									if (baseRoofWindow == null)
									{
										continue;
									}
									// A window that has no opening solid yet is asked to rebuild
									// its geometry first, so its cut can still happen in this
									// pass.
									if (baseRoofWindow.OpeningSolid == null)
									{
										((global::Torvolio.CyCore.BConstructionalElement)baseRoofWindow).OnReconstructSolidGeometry();
									}
									if (baseRoofWindow.OpeningSolid != null)
									{
										global::Torvolio.CySolid.Solid openingSolid = baseRoofWindow.OpeningSolid.Clone() as global::Torvolio.CySolid.Solid;
										if (openingSolid != null)
										{
											// Shifts the cloned opening by minus the crease level
											// height along z before subtracting it from every
											// solid; chimney solids get the same shift below.
											openingSolid.Translate(0, 0, -data.GetLevelZ());
											foreach (global::Torvolio.CySolid.Solid solid in this.solids)
											{
												solid.Difference(openingSolid);
											}
											openingSolid.Dispose();
										}
									}
								}
							}
							try
							{
								if (baseRoofCrease.ParentSectionElement.ChimneyHoles.Count > 0)
								{
									foreach (global::Torvolio.CyMath.Geo3D.Poly3 current2 in baseRoofCrease.ParentSectionElement.ChimneyHoles)
									{
										global::Torvolio.CyRoof.CyRoofSurface cyRoofSurface = current2 as global::Torvolio.CyRoof.CyRoofSurface;
										if (cyRoofSurface == null)
										{
											continue;
										}
										// Only surfaces tagged with a ChimneyReplacementTag carry a chimney to cut
										// out.
										FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag tag = ((global::Torvolio.CyRoof.Poly3W)cyRoofSurface).Tag as FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag;
										if (tag == null)
										{
											continue;
										}
										global::Torvolio.CySolid.Solid clone = tag.chimney.ClippingSolid.Clone() as global::Torvolio.CySolid.Solid;
										if (clone != null)
										{
											clone.Translate(0, 0, -data.GetLevelZ());
											foreach (global::Torvolio.CySolid.Solid solid1 in this.solids)
											{
												solid1.Difference(clone);
											}
											clone.Dispose();
										}
									}
								}
							}
							catch
							{
							}
						}
					}
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Fills topFaces from scratch on each call by testing every face of every solid against
		/// one reference plane built from the sheet's box.
		/// </summary>
		internal virtual void CollectTopFaces()
		{
			try
			{
				if (this.topFaces == null)
				{
					this.topFaces = new Poly3ExList();
				}
				else
				{
					this.topFaces.Clear();
				}
				Matrix34 matrix34 = null;
				Vector3 vector3 = null;
				// Without box parameters the list stays empty.
				if (this.GetBoxParameter(out matrix34, out vector3))
				{
					// The reference plane passes through the point at half the cross-section
					// height on the box's local z axis and takes that axis as its normal. For a
					// height of 0.04 the point lies at local z = 0.02.
					double crossSectionHeight = this.CrossSectionHeight / 2;
					Vector3 vector31 = matrix34.MultPoint(new Vector3(0, 0, crossSectionHeight));
					Vector3 vector32 = matrix34.MultNormalNotNormalize(new Vector3(0, 0, 1));
					double num1 = 1E-05;
					Plane plane = new Plane(vector32, vector31);
					foreach (Solid current in this.solids)
					{
						foreach (Poly3Ex poly3Ex in current.FacesPolys())
						{
							Plane polygonPlane = poly3Ex.GetPolygonPlane();
							// A face is kept only if its plane exists, its normal has z above 0,
							// and each coefficient A, B, C and D differs from the reference plane
							// by less than 1E-05.
							if (!(polygonPlane != null) || polygonPlane.Normal.z <= 0 || Math.Abs(plane.D - polygonPlane.D) >= num1 || Math.Abs(plane.A - polygonPlane.A) >= num1 || Math.Abs(plane.B - polygonPlane.B) >= num1 || Math.Abs(plane.C - polygonPlane.C) >= num1)
							{
								continue;
							}
							this.topFaces.Add(poly3Ex);
						}
					}
				}
			}
			catch
			{
			}
		}

		public override void ConstructSolidGeometry()
		{
			// Resetting first means a sheet that is no longer clipped keeps a null topFaces
			// instead of faces from an earlier build.
			this.isClipped = false;
			this.topFaces = null;
			base.ConstructSolidGeometry();
			this.ClipSolids();
			if (this.isClipped)
			{
				this.CollectTopFaces();
			}
		}

		public override ISceneNode CreateVisualizationObject()
		{
			ISceneNode sceneNode = base.CreateVisualizationObject();
			// Only sheets inside a roof section that have at least one solid get a SolidObj tag
			// carrying that section's data.
			if (base.FindParent(typeof(BaseRoofSection)) is BaseRoofSection && this.solids.Count > 0)
			{
				sceneNode.Tag = new SolidObj(null, null, null, ((BaseRoofSection)base.FindParent(typeof(BaseRoofSection))).SectionProperties.Data);
			}
			return sceneNode;
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Views other than the top view use the beam drawing.
			if (viewMan as ViewManTopView == null)
			{
				base.Insert2DRep(viewMan);
				return;
			}
			else
			{
				if (this.topFaces != null)
				{
					LineProperties lineProperty = null;
					HatchFillProperties hatchFillProperty = new HatchFillProperties();
					BaseRoofCrease parent = base.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
					if (parent == null)
					{
						lineProperty = new LineProperties();
					}
					else
					{
						// Inside a crease the outline uses the crease's trapezoid cladding line
						// settings; otherwise it uses default line properties. A fresh hatch fill
						// is made on every call.
						lineProperty = parent.CreaseProperties.Data.TrapezCladding.LineProps;
					}
					foreach (Poly3Ex face in this.topFaces)
					{
						viewMan.InsertPoly3Ex(this, face, lineProperty, hatchFillProperty, (V2DObjectBehaviorFlags)7);
					}
				}
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
			base.Insert3DRep(viewMan);
		}

		public SheetBaseElement(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		public override global::FenviVan.MelvaTix.Elements.Beams.eBeamDrawingType BeamDrawingType
		{
			get
			{
				return global::FenviVan.MelvaTix.Elements.Beams.eBeamDrawingType.eBaseNcBeam;
			}
		}

		/// <summary>
		/// Cross-section height and width come straight from the beam properties. CollectTopFaces
		/// uses the height to place its reference plane.
		/// </summary>
		public override double CrossSectionHeight
		{
			get
			{
				return this.BeamProperties.Height;
			}
		}

		public override double CrossSectionWidth
		{
			get
			{
				return this.BeamProperties.Width;
			}
		}

		public override global::Torvolio.CyMath.Transform3D TextureTransform
		{
			get
			{
				return this.BeamProperties.TextureTransform;
			}
		}

		internal virtual void CollectLines(global::Torvolio.CyMath.Collections.Line3List lines)
		{
		}
	}
}
