/*
 * Builds the timber structure of a roof shape automatically: CreateRoofStructure is the entry
 * point and runs the other methods in a fixed order. The order is valley and angle beams, then
 * crease rafters, then purlins, then sheet cladding, then rafter cuts and purlin fixing, then tie
 * pieces. Rafter axes travel from createCreaseRafters through each crease's RafterAxisField into
 * createCreaseStruct. createCreaseStruct clips them per roof surface and passes them to
 * crateAutoBeams, which rebuilds the beam areas and rafters. Two roof-wide settings are shared
 * state: DefaultRafterDivideType is switched and restored around the first rafter placement, and
 * ShapeProps.IsFreeTimberWork is toggled per step and restored in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using FenviVan.MelvaTix.GeoTools;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;
using FenviVan.MelvaTix.Elements.BeamTools;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CyRoof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;

using Torvolio.CaltaRa.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
    public partial class RoofStructureAutomatic : RoofStaticalStructure
    {
        public RoofStructureAutomatic (AECRoofElement roof) : base (roof)
		{
		}

		/// <summary>
		/// Fits the rafters into every crease and keeps their axes as the crease's rafter axis field, which the
		/// crease structure is then built from. A crease with no rafters yet (a new roof) first gets them laid
		/// over its surfaces at the rafter distance.
		/// </summary>
		private void createCreaseRafters ()
		{
			foreach (BaseObject obj in roof.FindChildren (typeof (BaseRoofCrease), true))
			{
				BaseRoofCrease crease = (BaseRoofCrease)obj;
				crease.CreateRafters ();
				if (crease.rafterRays.Count == 0 && !crease.CreaseProperties.Data.IsVerge)
				{
					// with no rafter axes to fit a variable division to, the first rafters are laid at the rafter distance
					int divideType = roof.RoofProps.DefaultRafterDivideType;
					// crateAutoBeams picks its divide branch from this setting, and the axis array
					// passed below is empty. Under the variable branch, left and right would stay
					// at their ±1.0E+99 start values. The invariable branch takes the span from
					// the surface points instead.
					roof.RoofProps.DefaultRafterDivideType = (int)eDivideType.between_invariable;
					foreach (Poly3 surface in crease.RoofSurfaces)
						crateAutoBeams (new RayXYZArray (), crease, (CyRoofSurface)surface, (int)BaseBeamArea.InsertFlags.roof_auto_placed);
					// Restored so that the later per-crease rebuild in createCreaseStruct uses the
					// roof's own divide type.
					roof.RoofProps.DefaultRafterDivideType = divideType;
					// Called again so that the rafterRays read next come from the rafters just
					// laid.
					crease.CreateRafters ();
				}
				// CreateRoofStructure later hands this field to createCreaseStruct as the axes to
				// rebuild from.
				crease.CreaseProperties.Data.RafterAxisField = crease.rafterRays;
			}
		}

		/// <summary>
		/// Create Auto Beams
		/// </summary>
		/// <returns></returns>
		internal BaseBeamArea crateAutoBeams (RayXYZArray axis, BaseRoofCrease crease, CyRoofSurface surface, int manuelFlags)
		{
			// When the crease does not use rafters, nothing is created and null is returned.
			if (!crease.CreaseProperties.Data.IsComponentUsed (RoofComponentType.Rafter)) return null;
			try {
				BaseRoofSurface rs = surface.Tag as BaseRoofSurface;
				// createCreaseStruct resets RafterAxes to null before each rebuild, so axes from
				// every surface of one crease accumulate here via AddRange below.
				if (crease.RafterAxes == null) crease.RafterAxes = new RayXYZArray ();
				double w = crease.CreaseProperties.Data.Rafter.Width;
				double h = crease.CreaseProperties.Data.Rafter.Height;
				// Start values so the first Min/Max replaces them. Without any rays or points they
				// stay as they are.
				double left = 1.0E+99;
				double right = -1.0E+99;
				BeamDivideProperties dp = null;
				// Variable division spans the given axes plus half a rafter width on each side.
				// For example, axes at x=0 and x=600 with w=80 give left=-40 and right=640.
				if (roof.RoofProps.DefaultRafterDivideType == (int)eDivideType.between_variable)
				{
					foreach (RayXYZ rayXYZ in axis.Rays)
					{
						left = Util.Min(left, rayXYZ.Org.x - 0.5 * w);
						right = Util.Max(right, rayXYZ.Org.x + 0.5 * w);
					}
					dp = new BeamDivideProperties(eDivideType.between_variable, typeof(BaseBeamArea), (int)BaseBeamArea.InsertFlags.insert_divide);
				} else
				{
					foreach (Vector3 p in ((Poly3)surface).Points)
					{
						left = Util.Min(left, p.x - 0.5 * w);
						right = Util.Max(right, p.x + 0.5 * w);
					}
					dp = new BeamDivideProperties(eDivideType.between_invariable, typeof(BaseBeamArea), (int)BaseBeamArea.InsertFlags.insert_equal);
					// With more than three axes passed, aBeamPlaceSettings replaces this spacing
					// by the gap between the two middle axes.
					dp.AxisMeasure = crease.CreaseProperties.Data.Rafter.MaxDistance;
				}

				aBeamPlaceSettings (dp, axis, manuelFlags, w, h, left, right);

				// The beam area is placed in the crease's coordinate system and hung under the
				// roof surface element held in the surface's Tag. Its geometry is then
				// constructed, which is what produces the beams read next.
				BaseBeamArea beamArea = new BaseBeamArea (roof.Document, dp, crease.CreaseMatrix);
				rs.AddChildElement (beamArea, false);
				beamArea.ConstructSolidGeometry ();
				beamArea.DivideProperties.Divider.mBeamHeightOrientation = ePlacePosHeightTyp.top;

				AECElementList beams = beamArea.GetBeams ();
				BaseObjectCollList beamlist = new BaseObjectCollList ();
				foreach (IAECElement e in beams)
				{
					BaseObject bo = (BaseObject)e;
					beamlist.Add (bo);
				}

				RayXYZArray shadeAxis = new RayXYZArray ();
				// CreateTerminatedAxes returns the cut axes, each tagged with an
				// ab.RafterBeamInfo, and fills shadeAxis. The list is cleared afterwards and
				// reused to gather the new rafters.
				RayXYZArray cutAxis = CreateTerminatedAxes (crease, beamlist, null, null, shadeAxis);
				beamlist.Clear ();
				foreach (RayXYZ ray in cutAxis.Rays)
				{
					// If a ray carries no RafterBeamInfo tag, bj is null and the resulting
					// exception ends in the catch below, returning null.
					ab.RafterBeamInfo bj = (ray.Tag as ab.RafterBeamInfo);
					BaseNcBeamProperties bp = new BaseNcBeamProperties (bj.parentBeam.BeamProperties, bj.ncNode);
					BeamRafter rafter = crease.CreateRafter (roof.Document, bp);

					beamArea.AddChildElement (rafter, false);
					beamlist.Add (rafter);
					rafter.ConstructSolidGeometry ();
					// The tag is repointed to the new rafter and its node, so the axes added to
					// crease.RafterAxes refer to the rafters placed here.
					bj.ncNode = rafter.Bough;
					bj.parentBeam = rafter;
				}
				crease.RafterAxes.AddRange (cutAxis);

				// Trimmer beams are built only when some axes were reported as shaded.
				if (shadeAxis != null && shadeAxis.Count > 0)
				{
					BaseObjectCollList l = new BaseObjectCollList ();
					RoofStaticalStructure.CreateTrimmerBeam (crease, shadeAxis, l);
				}

				return beamArea;
			} catch (Exception e) {
				Logging.Log ((object)(this), (Exception)(e));
				return (BaseBeamArea)(null);
			}
		}
		// ===========================================================================
		//
		// ===========================================================================
		private static void aBeamPlaceSettings (BeamDivideProperties dp, RayXYZArray ax, int am, double w, double h, double left, double right)
		{
			// The insert flags from the caller are OR-ed in, keeping flags already set on the
			// divide properties.
			dp.ManuelStatus |= am;
			ParamFieldDivider pm = (dp.Divider as ParamFieldDivider);

			bool isVariableArray = false;
			double w1 = 0.0;
			double w2 = 0.0;
			double scw = 0.0;

			ParamDivideVariable cp = dp.Divider as ParamDivideVariable;
			if (cp != null)
			{
				// A variable array needs more than three axes. The first gap, the second gap and
				// the last gap are compared. For x = 0, 500, 1100, 1700, 2300 the values are
				// w1=500, scw=600 and w2=600. Since 500 differs from 600 by more than 0.001,
				// border measures 500/600 and axis measure 600 are used.
				if (ax.Count > 3)
				{
					w1 = ax.Item (1).Org.x - ax.Item (0).Org.x;
					scw = ax.Item (2).Org.x - ax.Item (1).Org.x;
					int n = ax.Count - 1;
					w2 = ax.Item (n).Org.x - ax.Item (n - 1).Org.x;
					isVariableArray = System.Math.Abs (w1 - scw) > 0.001 || System.Math.Abs (w2 - scw) > 0.001;
				}
				if (isVariableArray)
				{
					cp.useBorderMeasures = true;
					cp.borderAxisMeasureBegin = w1;
					cp.borderAxisMeasureEnd = w2;
					cp.AxisMeasure = scw;

					cp.mStartPos = left;
					cp.mEndPos = right;
					cp.mBeamHeight = h;
					cp.mBeamWidth = pm.mBeamWidthLeft = pm.mBeamWidthRight = w;
					cp.mAngleZ = 0.0;
					cp.mCntSep = ax.Count;
				} else
				{
					cp.useBorderMeasures = false;
					// Equal division spreads the span minus one beam width over the axis count.
					// For example, left=-40, right=2340, w=80 and 5 axes give (2380-80)/5 = 460.
					pm.AxisMeasure = (right - left - w) / ax.Count;
					pm.mStartPos = left;
					pm.mEndPos = right;
					pm.mBeamHeight = h;
					pm.mBeamWidth = pm.mBeamWidthLeft = pm.mBeamWidthRight = w;
					pm.mAngleZ = 0.0;
					pm.mCntSep = ax.Count;
				}
				// In both branches this is taken from pm's AxisMeasure as it stands after the
				// branch has run.
				cp.mAboutAxisMeasure = pm.AxisMeasure;
				return;
			}

			ParamDivideInvariable invariable = dp.Divider as ParamDivideInvariable;
			if (invariable != null)
			{
				pm.mStartPos = left;
				pm.mEndPos = right;
				pm.mBeamHeight = h;
				pm.mBeamWidth = pm.mBeamWidthLeft = pm.mBeamWidthRight = w;
				pm.mAngleZ = 0.0;
				// Here mCntSep is -1 rather than an axis count as in the variable case.
				pm.mCntSep = -1.0;

				// With more than three axes, the spacing is the gap between the two middle axes.
				// For 6 axes that is the gap between items 2 and 3.
				if (ax.Count > 3)
				{
					int i1 = ax.Count / 2;
					int i0 = i1 - 1;
					w1 = ax.Item (i1).Org.x - ax.Item (i0).Org.x;
					invariable.AxisMeasure = w1;
				}

			}
		}


        // ===========================================================================
        //
        // ===========================================================================
        internal BaseBeamArea crateAutoBeams (RayXYZArray axis1, RayXYZArray axis2,  BaseRoofCrease roofCrease, CyRoofSurface rs)
        {
            try
            {
                BaseRoofSurface roofSurf = rs.Tag as BaseRoofSurface;

                BaseObjectCollList children = roofSurf.FindChildren (typeof (BaseBeamArea), false);
                int index = -1;
                foreach (BaseObject obj in children)
                {
                    BaseBeamArea beamArea = (BaseBeamArea) obj;
                    // Skips areas that are auto-placed and not geometrically manual. The first
                    // area that is geometrically manual, or not auto-placed, stops the scan.
                    if (!(beamArea.DivideProperties.IsManuel (ComponentManuelFlags.geometrical) || !beamArea.DivideProperties.IsManuel (ComponentManuelFlags.roofAutoPlaced)))
                    {
                        continue;
                    }
                    
                    index = children.IndexOf (obj);
                    break;
                }
                // When such an area exists, the surface's beams are left as they are and only the
                // crease is trimmed.
                if (index >= 0)
                {
                    roofCrease.Trimmen();
                    return null;
                }

                // Otherwise every beam area under this surface is removed. Trimmer joints under
                // the crease that are not geometrically manual are removed too, and the surface is
                // then rebuilt from the clipped axes in axis2.
                foreach (BaseObject obj in children)
                {
                    AECElement child = (AECElement) obj;
                    roofSurf.RemoveChildElement(child, false);
                }
                children.Clear ();
				foreach (BaseObject obj in ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel (roofCrease, typeof (BeamTrimmerJoint), true))
				{
					BeamTrimmerJoint joint = (BeamTrimmerJoint) obj;
					roofCrease.RemoveChildElement (joint, false);
				}

				if (children.Count < 1)
                {
                    return crateAutoBeams (axis2, roofCrease, rs, (int)BaseBeamArea.InsertFlags.roof_auto_placed);
                }

                return null;
            } catch (Exception e) {
                Logging.Log ((object)(this), (Exception)(e));
                return (BaseBeamArea)null;
            }
        }

        // ===========================================================================
        //
        // ===========================================================================
        internal bool createCreaseStruct (BaseRoofCrease c, RayXYZArray axis1)
        {
            try {
                // Cleared so that crateAutoBeams starts a fresh axis array for this rebuild.
                c.RafterAxes = null;

                // A verge crease gets no rafters, only trimming.
                if (c.CreaseProperties.Data.IsVerge )
                {
                    c.Trimmen ();
                    return true;
                }

                RayXYZArray ax = GetLocalRaftersOnCrease (c, axis1);

                BaseRoofShape roof = this.roof as BaseRoofShape;
                // For hall construction, clipping runs on the polygon returned by
                // SurfacePolyCloneFrom with its holes cleared, so openings do not cut the axes.
                if (roof != null && roof.ShapeProps.IsHallConstruction)
                {
                    foreach (Poly3 a in c.RoofSurfaces)
                    {
                        CyRoofSurface rs2 = AECRoofSurface.SurfacePolyCloneFrom ((CyRoofSurface) a, new Matrix34 ());
                        if (rs2.Holes != null) rs2.Holes.Clear ();

                        RayXYZArray cl = AxisClipping.ClippAxisList (ax, rs2);
                        // Surfaces that keep no axes after clipping get no beam area.
                        if (cl != null && cl.Count > 0)
                            crateAutoBeams (ax, cl, c, rs2);
                    }
                }
                else
                {
                    foreach (Poly3 a in c.RoofSurfaces)
                    {
                        CyRoofSurface rs2 = (CyRoofSurface)a;
                        RayXYZArray cl = AxisClipping.ClippAxisList (ax, rs2);
                        if (cl != null && cl.Count > 0)
                            crateAutoBeams (ax, cl, c, rs2);
                    }
                }
                // Returns true once all surfaces were visited, whatever crateAutoBeams returned
                // for each one.
                return true;

            } catch (Exception e) {
                Logging.Log ((object)(this), (Exception)(e));
                return false;
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		internal void createBeamSplicess (CyProgressDialog cd)
        {
            try {
                // The valley boards and angle valleys present before the rebuild.
                BaseObjectCollList valleyList = roof.FindChildren (typeof (BeamValleyBoard), true);
                BaseObjectCollList angleList = roof.FindChildren (typeof (BeamAngleValley), true);

                BaseObjectCollList allTrim = new BaseObjectCollList (valleyList);
                allTrim.AddRange (angleList);

                BaseObjectCollList trimList = new BaseObjectCollList ();
                RayXYZArray axis21 = new RayXYZArray ();
                RayXYZArray axis22 = new RayXYZArray ();
                BuildAngleAndValleyBeams (cd, trimList, axis21, axis22);

                foreach (BaseObject bo in allTrim)
                {
                    AECElement trim2 = (AECElement) bo;
                    // Any of them not listed in trimList after BuildAngleAndValleyBeams is removed
                    // from the roof.
                    if (!trimList.Contains (trim2))
                    {
                        roof.RemoveChildElement (trim2, false);
                    }
                }

                BaseObjectCollList beamList = new BaseObjectCollList ();
                // The axes collected in axis21 and axis22 feed the primary roof side. Its beams
                // are then passed to the second BuildAngleAndValleyBeams call.
                Construct_PrimaryRoofSide (axis21, axis22, beamList);

                BuildAngleAndValleyBeams (cd, beamList);

            }
            catch (Exception e)
            {
                Logging.Log ((object)(this), (Exception)(e));
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		private SheetCladdingAreaElement createSheetCladding (BaseRoofCrease chidePanerl,
 			ISheetProfileData profil, BaseRoofSurface firstRoofSurface)
        {
            try {
                // Remove exists SheetCladding
                BaseObjectCollList children = firstRoofSurface.FindChildren (typeof (SheetCladdingAreaElement), false);
                
                // Sheet cladding areas directly under this surface are removed before the new one
                // is added.
                if (children.Count > 0)
                {
                    for (int i=0; i<children.Count; i++)
                    {
                        AECElement sc = children[i] as AECElement;
                        firstRoofSurface.RemoveChildElement(sc, false);
                    }
                    children.Clear();
                }
                // Check Polycollection
                SheetCladdingAreaProperties sbp = new SheetCladdingAreaProperties (typeof (SheetCladdingAreaElement), 0);
                SheetCladdingAreaElement bb = null;
                // With no cladding polygons on the crease, no cladding is built.
                if (chidePanerl.CladdingElements.Count < 1)
                {
                    return null;
                }
                else if (chidePanerl.CladdingElements.Count == 1)
                {
                    bb = new SheetCladdingAreaElement (chidePanerl.Document, sbp, chidePanerl.CladdingElements[0] as CyRoofSurface);
                } 
				else
                {
                    // With several polygons, the first is used and removed from the crease's list,
                    // so successive surfaces take successive polygons. For example, three surfaces
                    // and two polygons: surface 1 takes and removes polygon 0, and surfaces 2 and
                    // 3 both use the single remaining polygon, which is kept once it is the last.
                    CyRoofSurface p = chidePanerl.CladdingElements[0] as CyRoofSurface;
                    bb = new SheetCladdingAreaElement (chidePanerl.Document, sbp, p);
                    chidePanerl.CladdingElements.Remove (p);
                }

                bb.ConstructSolidGeometry ();
                firstRoofSurface.AddChildElement (bb, false);

                // Profile elements are marked roof-auto-placed and hung under the new cladding
                // area.
                BaseObjectCollList sheetProfilList = bb.CreateSheetProfileElements (chidePanerl);
                if (sheetProfilList != null)
				{
					foreach (BaseObject obj in sheetProfilList)
                    {
                        SheetBaseElement e = (SheetBaseElement)obj;
                        bb.AddChildElement (e, false);
                        e.SetManuel (ComponentManuelFlags.roofAutoPlaced);
                        e.ConstructSolidGeometry ();
                    } 
                }
                // Returns null on every path, including when an exception is swallowed below.
                return null;

            } catch
            {
                return null;
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		private bool createSheetCladdings (BaseObjectCollList hideList)
        {
            try {
                // If the roof is not a BaseRoofShape or has no default crease, the exception is
                // caught and false is returned.
                Crease cr = ((BaseRoofShape)roof).ShapeProps.DefaultCrease as Crease;
                // Without profile data, each crease only has its existing sheet cladding removed
                // via createSheetCladdings0.
                if (cr.CurrentSheetProfileData == null)
                {
                    return createSheetCladdings0 (hideList);
                }

                foreach (BaseObject obj in hideList)
                {
                    BaseRoofCrease roofCrease = (BaseRoofCrease) obj;
                    createPInOutsSheetCladding (roofCrease);
                }

                // Returns false on every path.
                return false;

            } catch
            {
                return false;
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		private bool createSheetCladdings0 (BaseObjectCollList list)
        {
            foreach (BaseObject obj in list)
            {
                BaseRoofCrease roofCrease = (BaseRoofCrease) obj;
                createSheetCladding (roofCrease);
            }
            return false;
        }
 
        // ===========================================================================
        //
        // ===========================================================================
        private bool createSheetCladding (BaseRoofCrease roofCrease)
        {
            try
            {
                // Removes every sheet cladding area found under the crease from its parent.
                // Nothing new is built here, and true is returned when no exception occurs.
                BaseObjectCollList shCList = roofCrease.FindChildren (typeof (SheetCladdingAreaElement), true, typeof (BaseDormerShape));
                foreach (BaseObject obj in shCList)
                {
                    AECElement scae = (AECElement)obj;
                    AECElement bdss = scae.Parent as AECElement;
                    if (bdss != null) bdss.RemoveChildElement (scae, false);
                }
				return true;

            } catch
            {
                return false;
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		private bool createPInOutsSheetCladding (BaseRoofCrease roofCrease)
        {
            try
            {
                // Verge creases, creases with no roof parent, and roofs without a default crease
                // or profile data fall back to removing the existing cladding.
                if (roofCrease.CreaseProperties.Data.IsVerge)
                {
                    return createSheetCladding (roofCrease);
                }


                AECRoofElement roof = roofCrease.FindParent (typeof (AECRoofElement)) as AECRoofElement;
                if (roof == null)
                {
                    return createSheetCladding (roofCrease);
                }

                Crease crease = roof.RoofProps.DefaultCrease as Crease;
                if (crease == null)
                {
                    return createSheetCladding (roofCrease);
                }

                ISheetProfileData iprofil = crease.CurrentSheetProfileData;
                if (iprofil == null)
                {
                    return createSheetCladding (roofCrease);
                }

                // Cladding is built once per roof surface element, each call taking the next
                // cladding polygon of the crease.
                BaseObjectCollList soc = roofCrease.GetRoofSurfaceElements (false);
                foreach (BaseObject obj in soc)
                {
                    BaseRoofSurface firstRoofSurface = (BaseRoofSurface)obj;

                    createSheetCladding (roofCrease, iprofil, firstRoofSurface);
                }
                return true;

            } catch
            {
                return false;
            }
        }

		// ===========================================================================
		//
		// ===========================================================================
		internal BeamCouplingPurlinArea createPurlines (BaseRoofCrease ct, CyRoofSurface r1, CyRoofSurface r2)
        {
            try {
                // r1 carries the Tag of the real roof surface (see createAllPurlins), so old
                // purlin areas are removed from and new ones added to that surface element.
                BaseRoofSurface roofSurf = r1.Tag as BaseRoofSurface;

                BaseObjectCollList children = roofSurf.FindChildren (typeof (BeamCouplingPurlinArea), false);
                if (children.Count>0)
                {
                    for(int i=0; i<children.Count; i++)
                    {
                        AECElement purlinArea = children[i] as AECElement;
                        roofSurf.RemoveChildElement(purlinArea, false);
                    }
                    children.Clear();
                }

                if (children.Count < 1)
                {
                    return crateHallPurlins (ct, r1, r2, (int) BaseBeamArea.InsertFlags.roof_auto_placed);
                }
                return null;
            } catch (Exception e) {
                Logging.Log ((object)(this), (Exception)(e));
                return null;
            }
        }

        // ===========================================================================
        //
        // ===========================================================================
        private static void hallPurlinPlaceSettings (BaseRoofCrease roofCrease, 
		BeamDivideProperties dp, int am)
		{
			Crease data = roofCrease.CreaseProperties.Data;
			HallPurlins hp = data.HallPurlins;
			double c1 = Util.Cos (data.Pitch);
			// The overhang is divided by the cosine of the pitch, so a near-vertical pitch leaves
			// the divide properties untouched.
			if (Util.Abs (c1) < 1E-05)
			{
				return;
			}
			// Total purlin run from the first purlin to the ridge purlin. For example, first 300,
			// distance 1000, 4 dividers and ridge 200 give 4500.
			double cw = hp.FirstPurlinDistance + hp.PurlinDistance * hp.CntDivders + hp.RidgePurlinDistance;
			dp.ManuelStatus |= am;
			ParamDivideVariable cp = (dp.Divider as ParamDivideVariable);

			// A TypVarValue of 2 hangs the purlins from their top; any other value seats them on
			// their bottom.
			if (hp.TypVarValue == 2)
			{
				cp.mBeamHeightOrientation = ePlacePosHeightTyp.top;
			} else
			{
				cp.mBeamHeightOrientation = ePlacePosHeightTyp.bottom;
			}
			cp.borderAxisMeasureBegin = 0.0;		
			cp.borderAxisMeasureEnd = 0.0;
			cp.AxisMeasure = hp.PurlinDistance;
			cp.mSuppHeight = hp.RoofDistance;
			// Positions start from the eave minus the sloped overhang. With overhang 500 and a
			// cosine of 0.5, ot=1000 and purlin width 120. Using the run above, start =
			// -1000+300-60 = -760 and end = -1000+4500-200+60 = 3360.
			double ot = data.Overhang / c1;
			cp.mStartPos = -ot + hp.FirstPurlinDistance - 0.5 * hp.PurlinWidth;
			cp.mEndPos = (-ot + cw) - hp.RidgePurlinDistance + 0.5 * hp.PurlinWidth;
			cp.mBeamHeight = hp.PurlinHeight;
			cp.mBeamWidth = cp.mBeamWidthLeft = cp.mBeamWidthRight = hp.PurlinWidth;
			cp.mAngleZ = 0.0;
			cp.mCntSep = -1.0;
			cp.mFixEnd = cp.mFixStart = true;
			// Set just above the axis measure.
			cp.mAboutAxisMeasure = cp.AxisMeasure + 0.01;
		}

		// ===========================================================================
		//
		// ===========================================================================
		internal BeamCouplingPurlinArea crateHallPurlins (BaseRoofCrease c, CyRoofSurface r1, CyRoofSurface r2, int am)
        {
            try {
				// Nothing is built unless the crease's hall purlin data asks for it.
				if (!c.CreaseProperties.Data.HallPurlins.CreateHallPurlin)
				{
					return null;
				}

                BaseRoofSurface f1 = r1.Tag as BaseRoofSurface;
                BeamDivideProperties dp = new BeamDivideProperties (eDivideType.between_variable, typeof (BeamCouplingPurlinArea), (int)BaseBeamArea.InsertFlags.insert_divide);
                hallPurlinPlaceSettings (c, dp, am);

				Matrix34 m = Matrix34.RotationZ (0.0, -1.0) * c.CreaseMatrix;
				// The purlin area uses the crease matrix composed with a Z rotation and is hung
				// under the real roof surface element. r2 is kept as its cladding surface.
				BeamCouplingPurlinArea hallPurlinArea = new BeamCouplingPurlinArea (roof.Document, dp, m);
				hallPurlinArea.CladdingSurface = r2;
				f1.AddChildElement (hallPurlinArea, false);

				hallPurlinArea.ConstructSolidGeometry ();

				// Each beam from the constructed area is added as a child of the area.
				AECElementList beams = hallPurlinArea.GetBeams ();
                if (beams == null)
				{
					return null;
				}

                foreach (IAECElement ia in beams)
                {
                    BeamCouplingPurlin pur = (BeamCouplingPurlin) ia;

                    hallPurlinArea.AddChildElement (pur, false);
                }

				// The purlin area is created and attached, yet null is returned.
				return null;
            } catch (Exception e) {
                Logging.Log ((object)(this), (Exception)(e));
                return null;
            }
        }
		// ===========================================================================
		//
		// ===========================================================================
		private static void rafterPlaceSettings (BeamDivideProperties dp, RayXYZArray ax, int am, double w, double h, double left, double right)
		{
			// Same layout as aBeamPlaceSettings, except useBorderMeasures is never touched. Here
			// any divider that is not variable, or any array of three axes or fewer, takes the
			// equal-division branch.
			dp.ManuelStatus |= am;
			ParamFieldDivider pm = (dp.Divider as ParamFieldDivider);

			bool isVariableArray = false;
			double w1 = 0.0;
			double w2 = 0.0;
			double scw = 0.0;

			ParamDivideVariable cp = dp.Divider as ParamDivideVariable;
			if (cp != null && ax.Count > 3)
			{
				w1 = ax.Item (1).Org.x - ax.Item (0).Org.x;
				scw = ax.Item (2).Org.x - ax.Item (1).Org.x;
				int n = ax.Count - 1;
				w2 = ax.Item (n).Org.x - ax.Item (n - 1).Org.x;
				isVariableArray = System.Math.Abs (w1 - scw) > 0.001 || System.Math.Abs (w2 - scw) > 0.001;
			}
			if (isVariableArray)
			{
				cp.borderAxisMeasureBegin = w1;
				cp.borderAxisMeasureEnd = w2;
				cp.AxisMeasure = scw;

				cp.mStartPos = left;
				cp.mEndPos = right;
				cp.mBeamHeight = h;
				cp.mBeamWidth = pm.mBeamWidthLeft = pm.mBeamWidthRight = w;
				cp.mAngleZ = 0.0;
				cp.mCntSep = ax.Count;
			} else
			{
				// Equal division: span minus one beam width divided by the axis count, as in
				// aBeamPlaceSettings.
				pm.AxisMeasure = (right - left - w) / ax.Count;

				pm.mStartPos = left;
				pm.mEndPos = right;
				pm.mBeamHeight = h;
				pm.mBeamWidth = pm.mBeamWidthLeft = pm.mBeamWidthRight = w;
				pm.mAngleZ = 0.0;
				pm.mCntSep = ax.Count;
			}

			if (cp != null)
			{
				cp.mAboutAxisMeasure = pm.AxisMeasure;
			}
		}

		// ===========================================================================
		//
		// ===========================================================================
		private bool createAllPurlins (BaseRoofCrease c)
        {
			try {
				// A verge crease gets no purlins, and every purlin area found under it is removed
				// from its parent.
				if (c.CreaseProperties.Data.IsVerge)
				{
					BaseObjectCollList trimList = c.FindChildren (typeof (BeamCouplingPurlinArea), true, typeof (BaseDormerShape));
					for (int i = 0; i < trimList.Count; i++)
					{
						AECElement child = trimList[i] as AECElement;
						if (child != null && child.Parent is AECElement)
						{
							child.Parent.RemoveChildElement (child, false);
						}
					}
					return true;
				}

				HallPurlins purData = c.CreaseProperties.Data.HallPurlins;
				if (purData == null) return true;

				if (purData.CreateHallPurlin)
				{
					// max starts at 0, so surfaces lying wholly below y=0 leave it at 0.
					double max = 0.0;
					foreach (Poly3 a in c.RoofSurfaces)
					{
						foreach (Vector3 vector in ((Poly3)((CyRoofSurface)a)).Points)
						{
							if (vector.y > max)
							{
								max = vector.y;
							}
						}
					}

					// Highest surface point plus the sloped overhang. For example, max 4000,
					// overhang 500 and pitch π/3 (cosine 0.5) give 5000.
					double m = max + c.CreaseProperties.Data.Overhang / System.Math.Cos (c.CreaseProperties.Data.Pitch);
					purData.Compute (m);
				}

				foreach (Poly3 a in c.RoofSurfaces)
				{
					CyRoofSurface cg = (CyRoofSurface)a;
					try {
						// Roof surfaces and cladding elements are paired by index. The cladding
						// polygon is placed by the cladding matrix and given the roof surface's
						// Tag, so purlin areas land on the right surface element.
						int i = c.RoofSurfaces.IndexOf (a);
						CyRoofSurface cj = c.CladdingElements[i] as CyRoofSurface;
						CyRoofSurface ch = AECRoofSurface.SurfacePolyCloneFrom (cj, c.CladdingMatrix);
						ch.Tag = cg.Tag;
						createPurlines (c, ch, cj);					
					}
					catch { };
				}
				return true;
			} catch (Exception e) {
				Logging.Log ((object)(this), (Exception)(e));
				return false;
			}
        }

        // ===========================================================================
        //
        // ===========================================================================
        public void CreateRoofStructure ()
        {
			// Only roof shapes are built; any other roof is left unchanged.
			if (!(roof is BaseRoofShape))
				return;

			// The caller's free-timber-work setting is kept here and restored in the finally
			// block. It still decides which branches run below, while the flag itself is forced
			// off during construction.
			bool isFreeTimberWork = ((BaseRoofShape)roof).ShapeProps.IsFreeTimberWork;

			try
			{
				// Prepare for construction
				RoofShapeProperties bd = ((BaseRoofShape)roof).ShapeProps;
				bd.IsFreeTimberWork = false;
				ClearEdgeComponents ();

				// Prepare Dormer Shapes
				foreach (BaseObject obj in roof.FindChildren (typeof (BaseRoofSection), false))
				{
					BaseRoofSection section = (BaseRoofSection) obj;
					section.ConstructSolidGeometry ();

					foreach (BaseObject dormerObject in section.FindChildren (typeof (BaseDormerShape), false))
					{
						BaseDormerShape dormerShape = (BaseDormerShape)dormerObject;
						// Dormers are constructed with the flag set and reset right after, so the
						// roof's own creases are built with it off.
						bd.IsFreeTimberWork = true;
						dormerShape.ConstructSolidGeometry ();
						bd.IsFreeTimberWork = false;
					}
				}

				// Prepare Crease
				BaseObjectCollList creaseList = roof.FindChildren(typeof(BaseRoofCrease), true);
				// Valley and angle beams come first, with no progress dialog.
				createBeamSplicess (null);

				if (!isFreeTimberWork)
				{
					// Rafter axes are fitted per crease first, then each crease is rebuilt from
					// the RafterAxisField just stored.
					createCreaseRafters ();
					foreach (BaseObject obj in creaseList)
					{
						BaseRoofCrease roofCrease = (BaseRoofCrease)obj;
						createCreaseStruct (roofCrease, roofCrease.CreaseProperties.Data.RafterAxisField);
					}
				} else
				{
					foreach (BaseObject obj in creaseList)
					{
						BaseRoofCrease roofCrease = (BaseRoofCrease)obj;
						((BaseRoofShape)roof).ShapeProps.IsFreeTimberWork = true;
						// In free timber work, each crease builds its own geometry with the flag
						// on. The flag is then set back to the saved value.
						roofCrease.ConstructSolidGeometry ();
						((BaseRoofShape)roof).ShapeProps.IsFreeTimberWork = isFreeTimberWork;
					}
				}

				foreach (BaseObject obj in creaseList)
				{
					BaseRoofCrease bmc = (BaseRoofCrease) obj;
					createAllPurlins (bmc);
				}
				createSheetCladdings (creaseList);

				// Post Construct Crease
				foreach (BaseObject obj in creaseList)
				{
					BaseRoofCrease strt = (BaseRoofCrease) obj;
					// Rafters are cut on each crease and also on its linked crease, if it has one.
					CutRafters (strt);
					BaseRoofCrease ar = strt.LinkedCrease;
					if (ar != null)
					{
						CutRafters (ar);
					}
				}

				// End Construct
				FixPartPurlins ();
				// the purlins are placed on the purlin axes that FixPartPurlins gave each crease
				foreach (BaseObject obj in creaseList)
					((BaseRoofCrease) obj).CreatePurlins ();

				if (!isFreeTimberWork)
				{
					// A null axis array means no tie pieces are inserted.
					RayXYZArray tiePiecesCreateAxisArray = ((BaseRoofShape)roof).TiePiecesCreateAxisArray (null);
					if (tiePiecesCreateAxisArray != null)
					{
						((BaseRoofShape)roof).TiePiecesInsertIntoRoof (tiePiecesCreateAxisArray);
					}
				} else
				{
					((BaseRoofShape)roof).InsertTiePieces (this);
				}
				return;
			}
			catch { return; }
			finally
			{
				((BaseRoofShape)roof).ShapeProps.IsFreeTimberWork = isFreeTimberWork;
			}
		}
    }
}
