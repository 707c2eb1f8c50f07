using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;
using FenviVan.MelvaTix.Resources;
using Application = Torvolio.CyCore.Application;
using AxisType = Torvolio.CyMath.Util.AxisType;
using Torvolio.CyMath.Collections;

namespace FenviVan.MelvaTix.Elements.Roof
{
	[Serializable]
	public class BaseRoofShapeEx : BaseRoofShape, IAECTreeElement, IReshapeable, ICloneable, ICustomTaskProvider
	{
		#region Fields

		#endregion



		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="BaseRoofShapeEx"/> class.
		/// This constructor is used, when a roofShape gets created out of a given polygon as input
		/// </summary>
		/// <param name="doc">Top layer Document.</param>
		/// <param name="story">Floor to insert the BaseRoofShapeEx</param>
		/// <param name="inputPolygon">basepolygon for the CRfoof</param>
		/// <param name="props">RoofProperties to use.</param>
		public BaseRoofShapeEx(Document doc, BStory story, Poly3 inputPolygon, RoofShapeProperties props)
			: this(doc, story, inputPolygon, props, true) { }

		/// <summary>
		///   Initializes a new instance of the <see cref="BaseRoofShapeEx" /> class.
		///   This constructor is used, when a roofShape gets created out of a given polygon as input
		/// </summary>
		/// <param name="doc">Top layer Document.</param>
		/// <param name="story">The story.</param>
		/// <param name="inputPolygon">The input polygon.</param>
		/// <param name="props">The props.</param>
		/// <param name="createShapeStructure">if set to <c>true</c> creates relevant shape structure</param>
		public BaseRoofShapeEx(Document doc, BStory story, Poly3 inputPolygon,
												RoofShapeProperties props, bool createShapeStructure)
			: base(doc, story, inputPolygon, props, createShapeStructure) { }

		/// <summary>
		/// Constructor used for defining the height of a roofshape
		/// </summary>
		/// <param name="doc">Top layer Document.</param>
		/// <param name="story">Story the BaseRoofShapeEx belongs to.</param>
		/// <param name="props">RoofProperties.</param>
		public BaseRoofShapeEx(Document doc, BStory story, RoofShapeProperties props)
			: base(doc, story, props) { }

		/// <summary>
		/// for cloning only
		/// </summary>
		/// <param name="source"></param>
		public BaseRoofShapeEx(BaseRoofShape source)
			: base(source) { }

		public BaseRoofShapeEx(RoofShapeProperties properties, BaseRoofShapeEx source)
			: base(properties, source) { }

		public BaseRoofShapeEx(RoofShapeProperties properties, bool createVisuMats)
			: base(properties, createVisuMats) { }

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">Serialization-info</param>
		/// <param name="context">Serialisation-context</param>
		protected BaseRoofShapeEx(SerializationInfo info, StreamingContext context)
			: base(info, context) { }

		#endregion

		#region Methods

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			return new BaseRoofShapeEx(this) { objectGuid = Guid.NewGuid() };
		}

		/// <summary>
		///     Get the object data.
		/// </summary>
		/// <param name="info">Serialization-info</param>
		/// <param name="context">Serialisation-context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		/// <summary>
		/// Used to reconalculate the material lists.
		/// </summary>
		/// <param name="roofCreaseList">The roof crease list.</param>
		internal void ReCalcRoofliftsAndLengths(BaseObjectCollList roofCreaseList)
		{
			// empty Roofsurface List
			foreach (BaseRoofCrease roofCrease in roofCreaseList)
			{
				roofCrease.roofSurfaceList.Clear();
				roofCrease.TempGlobalTopCladdingSurfaceList.Clear();
			}

			// recalculate bottom roof surfaces
			CyRoofStyle roofCladdingBottom = this.RoofCladdingBottom;
			if (null != roofCladdingBottom)
			{
				Poly3List tempSurfaceList = roofCladdingBottom.GetRoofPolygons();
				// The Contains checks prevent a surface from being added twice when the cladding
				// returns the same polygon again.
				foreach (BaseRoofCrease roofCrease in roofCreaseList)
					foreach (CyRoofSurface roofPoly in tempSurfaceList)
						if (roofCrease.ObjectGuid == (roofPoly.Crease.CreaseDataReference as IxreTia.Crease).BaseObjectReference && !roofCrease.roofSurfaceList.Contains(roofPoly))
							roofCrease.roofSurfaceList.Add(roofPoly);
			}

			// recalculate top roof surfaces
			roofCladdingBottom = this.RoofCladdingTop;
			if (null != roofCladdingBottom)
			{
				Poly3List tempSurfaceList = roofCladdingBottom.GetRoofPolygons();
				foreach (BaseRoofCrease roofCrease in roofCreaseList)
					foreach (CyRoofSurface roofPoly in tempSurfaceList)
						if (roofCrease.ObjectGuid == (roofPoly.Crease.CreaseDataReference as IxreTia.Crease).BaseObjectReference && !roofCrease.TempGlobalTopCladdingSurfaceList.Contains(roofPoly))
							roofCrease.TempGlobalTopCladdingSurfaceList.Add(roofPoly);
			}
		}

		/// <summary>
		/// Creates the wind zone elements.
		/// </summary>
		/// <param name="creaseEle">The crease ele.</param>
		/// <param name="windProps">The wind props.</param>
		/// <returns></returns>
		public BaseObjectCollList CreateWindZoneElements(BaseRoofCrease creaseEle,
																										 RoofWindZoneProperties windProps)
		{
			try
			{
				BaseObjectCollList newWindZoneElements = new BaseObjectCollList();

				BaseObjectCollList windZoneElements = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(
						creaseEle, typeof(RoofWindZoneElement), false);

				if (!creaseEle.CreaseProperties.Data.IsVerge)
				{
					for (int j = 0; j < creaseEle.roofSurfaceList.Count; j++)
					{
						CyRoofSurface roofSurface = creaseEle.roofSurfaceList[j] as CyRoofSurface;
						// A curved surface stops the process and returns the zones collected so
						// far, without running the removal step below.
						if (roofSurface.IsCurved)
							return newWindZoneElements;

						// already creted one can be reused
						if (j < windZoneElements.Count)
						{
							RoofWindZoneElement windZoneElement = windZoneElements[j] as RoofWindZoneElement;
							windZoneElement.RoofSurface = roofSurface;
							if (windZoneElement.WindProperties.Automatic)
								windZoneElement.WindProperties.CopyValuesFrom(windProps);
							newWindZoneElements.Add(windZoneElement);
						}
						else
						{
							//create new ones
							RoofWindZoneElement windZoneElement = new RoofWindZoneElement(
									creaseEle.Document, windProps.Clone() as RoofWindZoneProperties, roofSurface);
							creaseEle.AddChildElement(windZoneElement, false);
							newWindZoneElements.Add(windZoneElement);
						}
					}
				}
				//delete unnecessary ones
				for (int j = creaseEle.roofSurfaceList.Count; j < windZoneElements.Count; j++)
					creaseEle.RemoveChildElement(windZoneElements[j] as AECElement, false);

				return newWindZoneElements;
			}
			catch
			{
				// Dummy return value, if an error occurs
				return new BaseObjectCollList();
			}
		}

		/// <summary>
		/// Creates the wind zone elements.
		/// </summary>
		public void CreateWindZoneElements()
		{
			try
			{
				RoofWindZoneProperties props = (RoofWindZoneProperties)Application.BaseProps.FindBaseProperties(
						 typeof(RoofWindZoneElement), 0, typeof(RoofWindZoneProperties));
				if (props == null) props = new RoofWindZoneProperties(typeof(RoofWindZoneElement), 0);

				// MaxH is stored in global height, meaning the local cladding top plus the story
				// level. For example, a top of 6.2 on a level of 3.0 gives 9.2.
				props.MaxH = RoofCladdingBottom.Max.z + GetLevelZ();
				Poly3List tempSurfaceList = RoofCladdingBottom.GetRoofPolygons();

				// Wind zones are built only when the RoofWindZoneElement type is registered with
				// the application.
				if (Application.GetRegisteredBaseObjectName(typeof(RoofWindZoneElement)) != null)
				{
					BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
					// Create WindZone Elements
					BaseObjectCollList windZoneElementList = new BaseObjectCollList();
					foreach (BaseRoofCrease crease in creaseList)
						windZoneElementList.AddRange(CreateWindZoneElements(crease, props));

					// search for counter Polygon
					foreach (RoofWindZoneElement roofWindZoneElement in windZoneElementList)
						roofWindZoneElement.ComputePolygonWindWidth(tempSurfaceList);
					// Search for outer surface overlapSurface
					foreach (RoofWindZoneElement roofWindZoneElement in windZoneElementList)
						roofWindZoneElement.ComputePolygons(tempSurfaceList);
					// Position correction
					foreach (RoofWindZoneElement roofWindZoneElement in windZoneElementList)
					{
						roofWindZoneElement.ComputeWindAreas(GetLevelZ());
						roofWindZoneElement.ConstructSolidGeometry();
					}
				}
			}
			catch // if any exception occurs do not create wind zone
			{ }
		}

		/// <summary>
		/// Replaces the purlins.
		/// </summary>
		public void ReplacePurlins()
		{
			foreach (IAECElement section in Children)
			{
				if (section is BaseRoofSection)
					foreach (IAECElement crease in section.Children)
						if (crease is BaseRoofCrease)
							foreach (IAECElement purlin in crease.Children)
								if (purlin is FenviVan.MelvaTix.Elements.Beams.BeamPurlin)
								{
									// remove from views
									Document.ViewManRemove((BaseObject)purlin, false);

									// calulate
									((FenviVan.MelvaTix.Elements.Beams.BeamPurlin)purlin).ConstructSolidGeometry();
									((FenviVan.MelvaTix.Elements.Beams.BeamPurlin)purlin).CreateVisualizationObject();
									// insert into views
									Document.ViewManInsert((BaseObject)purlin, false);
								}
			}
		}

		/// <summary>
		/// Performs roof specific reshaping.
		/// </summary>
		/// <param name="reshapeData">The reshape data.</param>
		/// <param name="createUndoEntry">if set to <c>true</c> an undo entry is created.</param>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			// Do reshaping using the base method
			base.Reshape(reshapeData, createUndoEntry);

			// Check whether there are more or less than four points (when moving the first node, the point count doesn't change)
			Poly3 newGeo = reshapeData.newGeo as Poly3;
			Poly3 oldGeo = reshapeData.oldGeo as Poly3;

			// A roof is replaced only when the number of outline points changes; moving a node
			// keeps the count and is handled by the base reshape alone.
			if ((newGeo != null) && (oldGeo != null) && (newGeo.PointCount != oldGeo.PointCount))
			{
				// Save current parameters
				BFoil foil = this.Foil;
				RoofShapeProperties props = (RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0);
				// Properties without a material list are replaced by fresh defaults, which bring
				// their own materials; an empty list gets the default materials.
				if (props == null || props.Materials == null)
					props = new RoofShapeProperties();
				if (props.Materials.Count <= 0)
					props.CreateDefaultMaterials();
				props.Materials.InstantiateVisuMaterials(true);

				// Create new roof with the new geometry parameters
				this.CreateAndInsertRoof(this.Document, foil, FenviVan.MelvaTix.Resources.Strings.strChangedRoof, newGeo, props);
			}
		}

		/// <summary>
		/// Copies the section properties to the roof shape structure.
		/// </summary>
		/// <param name="p">The p.</param>
		public override void CopySectionPropertiesToTheRoofShapeStructure(RoofShapeProperties p)
		{
			if (!p.IsFreeTimberWork)
			{
				FenviVan.MelvaTix.IxreTia.Crease defaultCrease = p.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
				bool ct = defaultCrease.IsComponentUsed(RoofComponentType.eCollarBeam);

				foreach (BaseRoofSection section in this.FindChildren(typeof(BaseRoofSection), true))
				{
					//Untere Pfette
					if (null != section.SectionProperties.Data.InferiorPurlin)
						section.SectionProperties.Data.InferiorPurlin.ToCreate = defaultCrease.ParentSection.InferiorPurlin.ToCreate;

					//Grätenpfetten
					BaseObjectCollList creaseList = this.FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape));
					for (int k = 0; k < creaseList.Count; k++)
					{
						IxreTia.Crease currentCrease = ((BaseRoofCrease)creaseList[k]).CreaseProperties.Data;
						if (currentCrease.IsVerge)
							currentCrease.TiePieces.Clear();
						else
						{
							// Pfetten
							if (null != currentCrease.Purlins)
							{
								for (int i = 0; i <currentCrease.Purlins.Count; i++)
								{
									TemplatePurlin p2 = currentCrease.Purlins[i];
									if (null != p2)
										p2.ToCreate = defaultCrease.IsComponentUsed(RoofComponentType.ePurlin);
								}
							}

							// Collar beam
							TiePiece cBeam = null;
							// Only the first tie piece is treated as the collar beam; one is
							// created if the crease has none.
							if (currentCrease.TiePieces.Count < 1)
							{
								cBeam = new TiePiece(currentCrease, eTiePieceType.eCollarBeam);
								currentCrease.TiePieces.Add(cBeam);
							}
							else cBeam = currentCrease.TiePieces[0];

							cBeam.Create = ct;

							switch (defaultCrease.CollarBeamOpt)
							{
								case eCollarBeamPos.eTwoBeamSides:
									cBeam.Alignment = eTiePieceAlignment.eDoubleSided;
									break;
								case eCollarBeamPos.eBeamLeft:
									cBeam.Alignment = eTiePieceAlignment.eLeft;
									break;
								case eCollarBeamPos.eBeamRight:
									cBeam.Alignment = eTiePieceAlignment.eRight;
									break;
								default:
									cBeam.Alignment = eTiePieceAlignment.eMiddle;
									break;
							}

							cBeam.Location = eTiePieceLocation.eFree;
							cBeam.LapDepth = 0.0;
							cBeam.PurlinIndex = 0;
							cBeam.SupportHeight = defaultCrease.CollarBeamHeightBE;
							cBeam.Width = defaultCrease.GetWoodDimension(RoofComponentType.eCollarBeam, false);
							cBeam.Height = defaultCrease.GetWoodDimension(RoofComponentType.eCollarBeam, true);
						}
					}
				}
			}

			base.CopySectionPropertiesToTheRoofShapeStructure(p);
		}

		/// <summary>
		/// Sets the sheet cladding elements of the given section transparent.
		/// </summary>
		/// <param name="section">The section.</param>
		/// <returns></returns>
		public override bool SetTransparent(RoofSection section)
		{
			// A cladding is made transparent only when its own section is the given one. Every
			// other cladding is reset to opaque, and a null section leaves all of them opaque.
			IxreTia.Section secs = section as IxreTia.Section;

			// set all the roof elements to be seen when cutting the roof from the top.
			foreach (IBaseObject obj in FindChildren(typeof(SheetCladdingAreaElement), true))
			{
				AECElement sca = obj as AECElement;
				bool bv = false;
				BaseRoofSection sec = sca.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
				if (null != secs && null != sec)
					bv = sec.ObjectGuid == secs.BaseObjectReference;
				foreach (IAECElement c in sca.Children)
				{
					AECElement ch = (AECElement)c;
					// This function only loops the child roofcladding elements and ignores the purlins. Moreover, LineElements should not be considered as well.
					if (ch is SheetBaseElement)
					{
						ISceneNode vo = ch.GetVisualizationObject();
						if (null != vo)
							vo.Transparent = bv;
					}
				}
			}

			return base.SetTransparent(section);
		}

		/// <summary>
		/// get RoofCrease at pos
		/// </summary>
		/// <param name="pos"></param>
		/// <returns></returns>
		public override RoofCrease GetRoofCreaseAtPos(Vector3 pos)
		{
			try
			{
				// loop creases to find one containing pos
				BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormer));
				double ldnnullz = GetLevelZ();
				foreach (BaseRoofCrease crease in creaseList)
				{
					// get surface
					BaseRoofSurface roofSurface = crease.IsPosInside(pos);
					if ( null != roofSurface)
					{
						// insure z is on the triangle
						Plane trianglePlane = roofSurface.RoofSurface.GetPolygonPlane();
						if (!Util.NearZero(trianglePlane.Normal.z))
						{
							double gradSichtz = 0;
							FenviVan.MelvaTix.IxreTia.Crease data = crease.CreaseProperties.Data;
							if (data.HallPurlins.CreateHallPurlin)
							{
								// Purlin height is added only for TypVarValue 0 or 1; the roof
								// distance is always added when hall purlins are created.
								if (data.HallPurlins.TypVarValue == 0 || data.HallPurlins.TypVarValue == 1)
								{
									gradSichtz = gradSichtz + data.HallPurlins.PurlinHeight;
								}
								gradSichtz = gradSichtz + data.HallPurlins.RoofDistance;
							}
							FenviVan.MelvaTix.IxreTia.ISheetProfileData sheetProfileData = data.CurrentSheetProfileData;
							if (sheetProfileData != null)
							{
								if (sheetProfileData.Create)
									gradSichtz += sheetProfileData.LedgeHeight;
							}
							trianglePlane.D += gradSichtz;
							pos.z = trianglePlane.GetZHeightAt(pos.x, pos.y);
						}
						// The story level is added whether or not the height was projected, so pos
						// comes back in global coordinates.
						pos.z += ldnnullz; //add offset

						return crease.CreaseProperties.Data;
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			return null;
		}

		/// <summary>
		/// Inserts a parallel ProjectedPoly in the 2D hidden docuviewport.
		/// </summary>
		/// <param name="viewMan">2D viewport manager of the hidden docuviewport.</param>
		/// <param name="lineProperties">Line properties for the used borderline.</param>
		/// <param name="fillProperties">Fill properties for the interior surface.</param>
		public override void InsertSolid2DRep(ViewMan2D viewMan, LineProperties lineProperties, HatchFillProperties fillProperties)
		{
			// Check if roof is invisible by mutator.
			if (IsInvisibleByMutator())
				return;

			base.InsertSolid2DRep(viewMan, lineProperties, fillProperties);
		}

		/// <summary>
		/// Inserts a 2D representation for the object in a given 2D Viewport.
		/// </summary>
		/// <param name="viewMan">The ViewMan to get the 2D representation.</param>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			base.Insert2DRep(viewMan);

			if (viewMan is ViewManTopView)
			{
				// draw a line that represents the elaborated triangle
				// used to create this polygon.
				RoofShapeProperties props = this.ShapeProps;
				LineProperties lp = new LineProperties();

				lp.LineColor = Color.DarkSeaGreen;
				lp.PenStyle = PenStyle.DOT_LINE;

				foreach (RoofSection rs in props.RoofSections)
				{
					viewMan.InsertLineSegment(this, rs.ReferenceEdge.p1, rs.ReferenceEdge.p2, lp, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Visible);
				}
			}
		}

		/// <summary>
		/// Inserts a 3D representation for the object in the 3D Viewport.
		/// </summary>
		/// <param name="viewMan">The Viewport to get the 3D representation.</param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			base.Insert3DRep(viewMan);
		}

		/// <summary>
		/// finalized update and does update due to foil
		/// </summary>
		/// <param name="initializeResult">result of initialized update</param>
		public override void FinalizeUpdate(bool initializeResult)
		{
			base.FinalizeUpdate(initializeResult);

			try
			{
				// detect whether this is a part of a merger
				if (!(FindParent(typeof(BaseRoofMergeGroup)) is BaseRoofMergeGroup))
				{
					// if I am not a merger but are updating because we are in a foil
					// find all parentless elements and delete them
					BaseRoofShape.RemoveParentlessElementsFromFoil(Document, Foil);
				}

				// replace purlins
				ReplacePurlins();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Adds or removes the reference to the given chimney.
		/// </summary>
		/// <param name="ch">The BaseChimney</param>
		/// <param name="remove">Remove the chimney from the roof</param>
		public override void SetReferenceToChimney(BaseChimney ch, bool remove)
		{
			if (remove == true)
			{
				if (this.HasReferenceTo(ch))
					RemoveReferenceTo(ch, true);
			}
			else
				AddReferenceTo(ch);
		}

		/// <summary>
		/// Get the assigned chimneys
		/// </summary>
		/// <param name="newAssign">Is it the first time we are trying to find chimneys?</param>
		/// <param name="chimList">The chimList in this roof</param>
		/// <param name="solidsToClipp">The solids to clip in this roof surface</param>
		/// <returns></returns>
		public override bool GetAssignedChimneys(bool newAssign, out List<BaseChimney> chimList, out List<Solid> solidsToClipp)
		{
			chimList = new List<BaseChimney>();
			solidsToClipp = new List<Solid>();

			try
			{
				// The chimneys found by projection are cached in roofChimneys and searched again
				// only when newAssign is true or nothing is cached.
				if (newAssign || this.roofChimneys == null)
					this.CollectChimneys(ref roofChimneys);
				if (roofChimneys == null) return false;
				if (roofChimneys.Count < 1) return false;

				BaseObjectCollList rsList = FindChildren(typeof(BaseRoofSurface), true);
				foreach (BaseChimney chim in roofChimneys)
				{
					Poly2 chimPoly2 = BaseRoofSurface.GetChimneyOutline(chim);

					// Chimneys are matched only against non-verge surfaces whose XY outline
					// contains any point of the chimney outline. A chimney is added once for each
					// matching surface, so it can appear in the list more than once.
					foreach (BaseRoofSurface drs in rsList)
						if (!drs.ParentCreaseElement.CreaseProperties.Data.IsVerge && drs.RoofSurface != null)
							if (new Poly2(drs.RoofSurface, AxisType.eXY).IsAnyPointInside(chimPoly2))
							{
								if (this.TempChimneyClippSolidList != null)
									chimList.Add(chim);
							}
				}

				if (chimList.Count > 0)
				{
					// Assign the chimneys to the roof
					foreach (BaseChimney chimney in chimList)
					{
						this.ReAttachReferenceTo(chimney);
					}

					solidsToClipp = this.TempChimneyClippSolidList;
					return true;
				}
				else
					return false;

			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}


		/// <summary>
		/// Returns a list of Polygons contained in the top surface of the roof
		/// </summary>
		/// <param name="surfaceFlags"></param>
		/// <returns></returns>
		public override Poly3List GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags surfaceFlags)
		{
			try
			{
				BaseObjectCollList roofCreaseList;
				// With SkipDormers, creases under dormers are left out. UseGlobalCoordinates
				// raises clones by the story level; otherwise the stored surfaces are returned
				// themselves rather than copies.
				if (FlagSet.AnyFlagsSet(surfaceFlags, RoofStyleBaseProperties.RoofSurfaceFlags.SkipDormers))
					roofCreaseList = this.FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormer));
				else
					roofCreaseList = this.FindChildren(typeof(BaseRoofCrease), true);

				Poly3List polyList = new Poly3List();
				Matrix34 trafo = null;
				if (FlagSet.AnyFlagsSet(surfaceFlags, RoofStyleBaseProperties.RoofSurfaceFlags.UseGlobalCoordinates))
					trafo = Matrix34.Translation(0, 0, GetLevelZ());

				foreach (BaseRoofCrease bar in roofCreaseList)
				{
					if (null != bar.TempGlobalTopCladdingSurfaceList)
					{
						foreach (CyRoofSurface rs in bar.TempGlobalTopCladdingSurfaceList)
						{
							if (null == trafo)
								polyList.Add(rs);
							else
							{
								polyList.Add(AECRoofSurface.SurfacePolyCloneFrom(rs, trafo));
							}
						}
					}
				}

				return polyList;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Overwrites OnReconstructSolidGeometry
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			RebuildSurfaces(true);
			// Sonderfall: Die sichtbaren Dachflächen werden wieder generiert
		}

		/// <summary>
		/// Gets called when deserialization is completed.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			// call base
			base.OnDeserializationFinished();

			// After loading, the base reconstruction is called, which skips the surface rebuild
			// that the override in this class performs.
			base.OnReconstructSolidGeometry();
		}

		/// <summary>
		/// Gets the solids.
		/// </summary>
		/// <param name="calcStaticalStructure">if set to <c>true</c> [calc statical structure].</param>
		/// <param name="calcTimberDetails">if set to <c>true</c> does the calculation of timber details.</param>
		/// <param name="showProgress">if set to <c>true</c> to show progress.</param>
		public override void ConstructSolidGeometryEx(bool calcStaticalStructure, bool calcTimberDetails, bool showProgress)
		{
			try
			{
				BaseObjectCollList creaseList = this.FindChildren(typeof(BaseRoofCrease), true);
				this.ReCalcRoofliftsAndLengths(creaseList);

				int progressMaximum;
				BaseObjectCollList roofSectionList;
				PrepareConstructSolidGeometry(calcTimberDetails, showProgress, out progressMaximum, out roofSectionList);

				this.WithRoofStructure = false;   // reset

				// Create roof structure prior to cladding elements (because of collar beam -> but only relevant when free timber work is defined)
				RoofStructureAutomatic rsa = new RoofStructureAutomatic(this);
				if (calcStaticalStructure)
				{
					if (progressDialog != null)
					{
						progressDialog.OverallMaximum = progressMaximum;
						progressDialog.OverallText = ResourceHelper.GetString("strRoofStructureProgressRafters");
					}
					this.WithRoofStructure = false;
					rsa.CreateRoofStructure();
				}
				else
				{
					/* Here I construct the geometry of the dormers without taking into consideration whether it is free timber work or not.
					 * In Fact, when the property is changed from false to true, it is possible that some dormers where null (createDormer == false) and they do exist in this position.
					 * They will never been constructed with the previous method (when checking from this class). When doing the chech from inside in the dormer, we can handle it. The other way is impossible.
					 */
					foreach (BaseDormerShape dormer in this.FindChildren(typeof(BaseDormerShape), true))
					{
						bool freeTimberWork = ShapeProps.IsFreeTimberWork;
						ShapeProps.IsFreeTimberWork = true;
						dormer.ConstructSolidGeometry();
						ShapeProps.IsFreeTimberWork = freeTimberWork;
					}



					foreach (BaseRoofSection roofSection in roofSectionList)
						roofSection.ConstructSolidGeometry();
				}

				if (RoofCladdingTop != null && RoofCladdingBottom != null)
				{
					FenviVan.MelvaTix.IxreTia.Crease defaultCreaseExamplar = ShapeProps.DefaultCrease as IxreTia.Crease;
					// IsMetalCladding is only ever set here, never cleared, so once a trapez,
					// corrugated or standing seam cladding is used it stays true on later calls.
					if (defaultCreaseExamplar.TrapezCladding.Create || defaultCreaseExamplar.CorrugatedSheetCladding.Create || defaultCreaseExamplar.StandingSeamCladding.Create)
						IsMetalCladding = true;

					AECRoofElementCreateSolids();
				}

				// create connection details
				if (calcStaticalStructure && ShapeProps.IsFreeTimberWork)
				{
					rsa.PlaceCncJointsAutomatic();
					if (calcTimberDetails)
						AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(rsa, eAECEventArgsDescription.eRoofStyleCncJointsAutomatic));
				}

				// refresh dormer-to-roof 2D-level frames
				RefreshDormerLevel2DFrames();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			finally
			{
				// clear the geodata leveled lists
				NcTree.GenLevelListClear();

				// close/remove progress dialog
				if (progressDialog != null)
				{
					progressDialog.Close();
					progressDialog = null;
				}
			}
		}
		/// <summary>
		/// Draws the dormers of this roof again in the 2D views of the document, so that their
		/// frames follow the rebuilt roof.
		/// </summary>
		private void RefreshDormerLevel2DFrames()
		{
			if (Document == null)
				return;
			BaseObjectCollList dormers = FindChildren(typeof(BaseDormerShape), true);
			foreach (ViewMan viewMan in Document.ViewManContainer)
			{
				ViewMan2D viewMan2D = viewMan as ViewMan2D;
				if (viewMan2D == null)
					continue;
				foreach (IBaseObject iDormer in dormers)
				{
					BaseDormerShape dormer = (BaseDormerShape)iDormer;
					viewMan2D.RemoveBaseObject(dormer, false);
					viewMan2D.InsertRepresentation(dormer);
				}
			}
		}


		/// <summary>
		/// Erzeugt den NcBaseTree zum roofStyle.
		/// </summary>
		/// <returns>NcBaseTree des RoofStyles.</returns>
		public override NcTree CreateRoofStructureTree()
		{
			// Create Ncbasetree
			try
			{
				NcTree ncTree = new NcTree();
				foreach (IBaseObject i in this.FindChildren(null, true))
				{
					IBarNcBaseElement ibnbe = i as IBarNcBaseElement;
					if (ibnbe != null)
						ncTree.Root.InsertBough(ibnbe.Bough);
				}
				return ncTree;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return new NcTree();
			}
		}

		/// <summary>
		/// Apply the new data to the roof.
		/// </summary>
		/// <param name="p">The properties to apply.</param>
		public override void ApplyDataToRoofShape(RoofShapeProperties p)
		{
			try
			{
				if (null == p)
					return;

				RoofShapeProperties currentShapeProperties = this.ShapeProps;

				try
				{
					// Materials are copied by index up to the count in p; a shorter current list
					// throws, and that error is ignored here so the crease and hall settings are
					// still applied.
					for (int i = 0; i < p.Materials.Count; i++)
					{
						AECMaterial that = currentShapeProperties.Materials[i] as AECMaterial;
						AECMaterial other = p.Materials[i] as AECMaterial;

						if (other == null || that == null)
							continue;

						that.CopyValuesFrom(other);
					}
				}
				catch { }

				currentShapeProperties.DefaultCrease.CopyValuesFrom(p.DefaultCrease);
				currentShapeProperties.IsHallConstruction = p.IsHallConstruction;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			// The base apply also runs when p is null, after the early return inside the try.
			base.ApplyDataToRoofShape(p);
		}

		/// <summary>
		/// Determines the preview visualization object.
		/// </summary>
		/// <returns>3DVisualizationObject.</returns>
		public ISceneNode GetPreviewVisualizationObject()
		{
			// remove old visualization object
			DisposeVisualizationObject(false);
			visualizationObject = null;

			// Create Geometry from Scratch
			GetVisualizationObject(); // if anything fails we should at least have a DefaultBehavior object

			foreach (IBaseObject ibo in FindChildren(null, true))
			{
				IBarNcBaseElement ibnbe = ibo as IBarNcBaseElement;

			}

			// return visu
			return visualizationObject;
		}

		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (null == customTasks)
				throw new BaseArgumentNullException("customTasks");

			customTasks.Add(new CustomTask(FenviVan.MelvaTix.ResourceHelper.GetString("strDissolveConflatedRoofs"), DissolveMergeGroup, Shortcut.None));
			return true;
		}

		private void DissolveMergeGroup(object sender, EventArgs e)
		{
			BaseRoofMergeGroup mg = FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
			if (null != mg)
			{
				List<BaseRoofShapeEx> shapes = mg.Children.OfType<BaseRoofShapeEx>().ToList();

				// View managers stay disabled while the group is torn down and each roof is
				// rebuilt; they are only re-enabled if they were enabled before, so a caller that
				// had already disabled them keeps that state.
				bool wasEnabled = Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
				mg.RemoveChildren();
				mg.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
				mg.Dispose();


				foreach (BaseRoofShapeEx roof in shapes)
				{
					// Clearing the merge flag first matters because FinalizeUpdate checks for a
					// BaseRoofMergeGroup parent to decide whether to remove parentless elements
					// from the foil.
					roof.ShapeProps.IsMergeGroupElement = 0;

					bool doUpt = roof.InitializeUpdate();
					// Solid geometry is rebuilt only when RebuildSurfaces reports success;
					// FinalizeUpdate still runs either way so it always pairs with
					// InitializeUpdate.
					if (roof.RebuildSurfaces(true))
						roof.ConstructSolidGeometryEx(true, true);
					roof.FinalizeUpdate(doUpt);

					// recalculate dormer3D
					foreach (BaseRoofWindow dorm in roof.Children.OfType<BaseRoofWindow>())
					{
						bool upt = dorm.InitializeUpdate();
						dorm.OnParentChanged();
						dorm.ConstructSolidGeometry();
						dorm.FinalizeUpdate(upt);
					}
				}


				if (wasEnabled)
					Document.EnableAllViewMans(true);
			}
		}

		public void CreateAndInsertRoof(Document doc, BFoil foil, String undoText, Poly3 roofPoly, RoofShapeProperties defaultProperties)
		{
			Boolean wasEnabled = false;
			try
			{
				BStory story = AECManager.GetStoryFromFoil(doc, foil);

				AECEventArgs args = new AECEventArgs(null, eAECEventArgsDescription.eRoofExCreateRoofStructureTimbers);
				// A returned value from this event means a handler supports the extended roof, so
				// the Ex type is created; otherwise a plain BaseRoofShape is used.
				AECEvents.FireOnInsertBaseObject("CreateAndInsertRoof.CheckRoofConsExPlugin", args);
				BaseRoofShape roof;
				if (null != args.returnedData)
					roof = new BaseRoofShapeEx(doc, story, roofPoly, defaultProperties);
				else
					roof = new BaseRoofShape(doc, story, roofPoly, defaultProperties);
				if (DialogResult.OK == roof.ShowDialog(Application.MDIWindow))
				{
					wasEnabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

					// This roof is removed only after the dialog is confirmed; on cancel the
					// document is unchanged and the temporary roof is disposed.
					Document.Remove(this);

					defaultProperties.Materials.CopyValuesFrom(roof.RoofProps.Materials);
					roof.ShapeProps.TheRoofBuffer.RoofProps.Materials.CopyValuesFrom(roof.RoofProps.Materials);
					roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultRafterDivideType = roof.RoofProps.DefaultRafterDivideType;
					roof.RoofProps.DefaultCrease.CopyValuesTo(roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultCrease);
					roof.ShapeProps.TheRoofBuffer.ShapeProps.IsHallConstruction = roof.ShapeProps.IsHallConstruction;
					// The dialog edits a buffer roof. Materials and crease settings are copied
					// into it, and that buffer becomes the roof that is inserted, with its own
					// buffer link cleared.
					roof = roof.ShapeProps.TheRoofBuffer;
					roof.UpdateVisuMaterials();
					roof.ShapeProps.TheRoofBuffer = null;
					roof.Document = doc;
					roof.RebuildSurfaces(true);
					AECEvents.FireOnInsertBaseObject(roof, new AECEventArgs(null, eAECEventArgsDescription.eBeforeConstructGeometrie));
					roof.ConstructSolidGeometryEx(true, true);

					if(null != story)
						story.AddRoof(roof);

					//insert roof
					doc.Insert(roof, foil, undoText);
				}
				else
				{
					roof.Dispose();
				}

				
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}
			finally
			{
				if (wasEnabled)
					doc.EnableAllViewMans(true);
			}
		}

		#endregion

		/// <summary>
		/// Überschrieben das children, die auch in der withChildren ent halten sind, aus der fertigen Liste geworfen werden
		/// </summary>
		/// <param name="objects"></param>
		/// <returns></returns>
		public override List<IGroupableBaseObject> CloneChildWithChildren(List<IGroupableBaseObject> objects)
		{
			return base.CloneChildWithChildren(objects);
		}

		public override void CheckListforChildren(List<IGroupableBaseObject> list)
		{
			CheckListforChildrenRecurs(this, list);
		}

		/// <summary>
		/// Removes from the list every child that is in it, going down only through children that
		/// were found, so children under a child that is not in the list stay.
		/// </summary>
		private void CheckListforChildrenRecurs(AECElement element, List<IGroupableBaseObject> list)
		{
			foreach (IAECElement c in element.Children)
			{
				AECElement child = c as AECElement;
				if (list.IndexOf(child) > -1)
				{
					list.Remove(child);
					CheckListforChildrenRecurs(child, list);
				}
			}
		}
	}
}
