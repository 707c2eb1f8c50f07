/*
 * Draws a roof's surfaces into 2D plans: fills and outlines, optional pitch lines, optional edge
 * lines at a cut height, and optional isobaric height lines. Insert2DRep walks every
 * BaseRoofSection under Roof, gathers the roof-surface polygons of its creases (or of their
 * double-roof creases), and either splits them at the cut height or uses them whole. In the split
 * case, the cut edges from all sections go into one shared ray list, with duplicates merged, and
 * are drawn last. Insert2DRep_Isobaric works apart from this: it builds or reuses a cached help
 * layer on the roof and intersects each layer polygon with two horizontal planes. Each public
 * drawing method catches any exception and logs its stack trace against Roof, so a failure leaves
 * the drawing partly inserted.
 */
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.GeoTools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace FenviVan.MelvaTix.Elements.Roof
{
	/***************************************************************************
	 * RoofReplacementDraw-Klasse:
	 * 
	 * Diese Klasse zeichnet die Dachstücke im 2D-Pläne.
	 *  
	 ***************************************************************************/
	public class RoofReplacementDraw
	{
		/// <summary>
		/// Owner of every inserted 2D object and every log entry, and the root that the sections
		/// and help layer are taken from; set once by the constructor.
		/// </summary>
		private AECRoofElement Roof = null;

		#region Constructor

		public RoofReplacementDraw(AECRoofElement roof)
		{
			this.Roof = roof;
		}
		#endregion

		#region private functons

		/// <summary>
		/// auf Kollision prüfen
		/// </summary>
		/// <param name="p"></param>
		/// <param name="lines"></param>
		/// <returns></returns>
		private static RayXYZ EqualsOfRayXYZ(RayXYZ p, RayXYZArray lines)
		{
			// Linear scan that returns the first stored ray that LineAboutLine matches within
			// 0.0001, or null when none matches or the list is empty.
			foreach (RayXYZ l in lines.Rays)
			{
				if (RayXYZ.LineAboutLine(l, p, 0.0001))
				{
					return l;
				}
			}
			return (null);
		}

		/// <summary>
		/// RoofSurfaces Children in OpeningRoof
		/// </summary>
		/// <param name="parent"></param>
		/// <returns></returns>
		private BaseObjectCollList GetRoofSurfacesCollIn(BaseRoofSection parent)
		{

			BaseObjectCollList retIBaseObjectCollectionList = new BaseObjectCollList();
			// When a crease has WithDoubleRoof set and a DoubleRoofCrease exists, only the
			// double-roof crease's surfaces are taken and the crease's own are skipped by the
			// continue; if the flag is set but DoubleRoofCrease is null, the crease's own surfaces
			// are used.
			foreach (IBaseObject RC1 in parent.FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape)))
			{
				BaseRoofCrease b1 = (BaseRoofCrease)RC1;
				if (b1.CreaseProperties.Data.WithDoubleRoof == true)
				{
					BaseRoofCrease brc = b1.DoubleRoofCrease;
					if (brc != null)
					{
						retIBaseObjectCollectionList.AddRange(brc.FindRoofSurfaces(true));
						continue;
					}
				}
				retIBaseObjectCollectionList.AddRange(b1.FindRoofSurfaces(true));
			}
			return retIBaseObjectCollectionList;
		}

		#endregion

		#region Public Functions
		/// <summary>
		/// RoofSurface to BaseRoofSection with Poly3 Points of RoofSurface
		/// </summary>
		/// <param name="viewMan"></param>
		/// <param name="viewProp"></param>
		internal void Insert2DRep(ViewMan2D viewMan, Torvolio.CaltaRa.ViewAECProperties viewProp)
		{
			try
			{
				// ermittelt die Baseshape Objecte
				BaseObjectCollList baseRoofSecCollIBaCo = Roof.FindChildren(typeof(BaseRoofSection), true, typeof(BaseDormer));
				// Achslist im Tangensbereich berechnen
				RayXYZArray SAList = new RayXYZArray();
				if (baseRoofSecCollIBaCo != null)
				{
					foreach (IBaseObject iBase in baseRoofSecCollIBaCo)
					{
						BaseRoofSection baseRoofSec = (BaseRoofSection)iBase;

						// 1. zum Spatz Poly3List(zum einzeichnen des Polys in die 2d Pläne)
						Poly3ExList spatzPolyList = new Poly3ExList();
						// 2. Achsberechnung zum Spatz
						Poly3ExList spatzAxPolyList = new Poly3ExList();
						//
						Line3 l31 = baseRoofSec.SectionProperties.Data.ReferenceEdge as Line3;
						Matrix34 m34 = Matrix34.FromTwoPoints(l31.p1, l31.p2);
						Matrix34 _m34 = Matrix34.Invert(m34);
						BaseObjectCollList bOCollList = GetRoofSurfacesCollIn(baseRoofSec);
						// In cut mode, each surface that SplitAtHeight reports as split gives its
						// polygons for drawing and its edge polygons for SAList; a surface for
						// which it returns false contributes nothing in this mode.
						if (viewProp.RoofsCutDraw)
						{
							Poly3ExList roofsPoly3List = new Poly3ExList();
							foreach (IBaseObject iBR in bOCollList)
							{
								BaseRoofSurface baseRoofSur = (BaseRoofSurface)iBR;
								bool isCalcCutRoof; Poly3ExList SpatzPolys; Poly3ExList SpatzAxPloys;
								isCalcCutRoof = baseRoofSur.SplitAtHeight(viewProp.RoofsCutHeight, out SpatzPolys, out SpatzAxPloys);
								if (isCalcCutRoof)
								{
									roofsPoly3List.AddRange(SpatzPolys);
									spatzAxPolyList.AddRange(SpatzAxPloys);

									#region Berechnung der Tangenslines

									foreach (Poly3Ex p3ex in SpatzAxPloys)
									{
										foreach (Poly3 p3 in p3ex.Contours)
										{
											for (int i2 = 0; i2 < p3.Points.Count; i2++)
											{
												// Wraps to the first point so the closing edge is
												// included; with 4 points, i2 = 3 pairs with i1 = 0.
												int i1 = (i2 + 1) >= p3.Points.Count ? 0 : i2 + 1;
												// RayXYZ bilden
												RayXYZ ray1 = new RayXYZ(true, p3.Points[i2], p3.Points[i1]);
												// SAList is shared by all sections and surfaces, so
												// an edge that overlaps a stored one is not added
												// twice; the stored ray takes the longer one's
												// values instead, e.g. a stored length of 2 and a
												// new length of 3 leave the length-3 ray.
												RayXYZ eqRay = EqualsOfRayXYZ(ray1, SAList);
												if (eqRay == null)
												{
													SAList.Add(ray1);
												}
												else
												{
													double l1 = ray1.Org.GetDistanceTo(ray1.End) ;
													double l2 = eqRay.Org.GetDistanceTo(eqRay.End) ;
													if (l1 > l2) eqRay.CopyValuesFrom(ray1);
												}
											}
										}
									}

									#endregion
								}
							}

							spatzPolyList = roofsPoly3List;
						}
						else
						{
							// alle RoofSurfaces in BaseShape finden
							foreach (IBaseObject iBR in bOCollList)
							{
								BaseRoofSurface baseRoofSur = (BaseRoofSurface)iBR;
								// The Tag links the polygon back to its surface; RoofLinesInPitch
								// returns without drawing for any polygon whose Tag is not a
								// BaseRoofSurface.
								Poly3Ex p3Ex = BaseRoofSurface.CreatePoly3ExWithDormerHoles(baseRoofSur.RoofSurface);
								if (p3Ex != null)
								{
									p3Ex.Tag = baseRoofSur;
									spatzPolyList.Add(p3Ex);
								}
							}
						}

						// insert Poly3Ex`s into doc
						if (spatzPolyList.Count > 0)
						{
							// Each polygon is inserted twice: here with no outline and the
							// configured surface fill, and later with the outline and a solid
							// white fill, with the pitch lines inserted between the two passes.
							foreach (Poly3Ex p3Ex in spatzPolyList)
							{
								//shadow light
								viewMan.InsertPoly3Ex(Roof
									, p3Ex
									, new LineProperties(LineStyle.Null)
									, viewProp.RoofSurfaceFillProps
									, V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.IgnoreInsertion);
							}
						}
						// ein Traufpolygon mit einer Kontur
						foreach (Poly3Ex p3ex in spatzPolyList)
						{
							// Zeichnung der Neigungslinien, diese sind demsprechend
							// abhängig von der Dachfläch
							if (viewProp.WithLinesInRoofPitch)
							{
								RoofLinesInPitch(viewMan, viewProp, p3ex);
							}
						}
						foreach (Poly3Ex p3ex in spatzPolyList)
						{
							// RoofSurface Edges Draws
							viewMan.InsertPoly3Ex(Roof
								, p3ex
								, viewProp.RoofSurfaceLineProps
								, new HatchFillProperties(FillStyle.Solid, Color.White)
								, V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.Printable);
						}

					}
				}
				// Runs after all sections, so merged edges from every section are drawn once;
				// SAList stays empty unless cut mode split at least one surface.
				if (viewProp.RoofEdgesAboutCutDraw)
				{
					foreach (RayXYZ sa1 in SAList.Rays)
					{
						viewMan.InsertLineSegment(Roof
							, sa1.Org
							, sa1.End
							, viewProp.RoofEdgesAboutCutLineProps
							, V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.IgnoreInsertion);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(Roof, ex.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// zeichnet die Dachneigunslinien auf Basis des 
		/// zugehörigen BaseRoofCrease-Objectes
		/// </summary>
		/// <param name="viewMan"></param>
		/// <param name="viewProp"></param>
		/// <param name="roofPoly3"></param>
		private void RoofLinesInPitch(ViewMan2D viewMan, Torvolio.CaltaRa.ViewAECProperties viewProp, Poly3Ex roofPoly3)
		{
			try
			{
				// The surface comes only from the Tag, and its parent section's reference edge
				// gives the eave line that the pitch lines are measured along.
				BaseRoofSurface rs = roofPoly3.Tag as BaseRoofSurface;
				if (rs == null) return;
				BaseRoofSection baseRoofCrease = rs.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
				Line3 l23 = baseRoofCrease.SectionProperties.Data.ReferenceEdge as Line3;
				RayXYZ TrafradA = new RayXYZ(true, l23.p1, l23.p2);
				// 3d
				Vector3 NormalVector3 = Vector3.Normalize(TrafradA.Dir);

				// Horizontal perpendicular to the eave direction, made by rotating it 90° in XY
				// with z set to 0; for a direction (1,0,0) it is (0,1,0).
				Vector3 xNormal = new Vector3((-1) * NormalVector3.y, NormalVector3.x, 0);
				// t1 and t2 start at ±1e99 so the first vertex sets both; afterwards they hold the
				// smallest and largest GetLambdaPlumb value of the outer contour's vertices along
				// TrafradA.
				double t1 = 1e+99, t2 = -1e+99, t3 = 0.0;

				foreach (Vector3 v3 in roofPoly3.Contours[0].Points)
				{
					t3 = RayXYZ.GetLambdaPlumb(TrafradA, v3);
					if (t3 < t1)
						t1 = t3;
					if (t3 > t2)
						t2 = t3;
				}
				// Lines begin one spacing inside the minimum and stop 0.01 before the maximum;
				// with a range from 0 to 10 and a spacing of 1, i runs 1, 2 … 9, giving nine
				// lines.
				t1 += viewProp.RoofPitchLineDistance;
				t2 -= 0.01;

				RayXYZArray rayList = new RayXYZArray();
				for (double i = t1; i < t2; i += viewProp.RoofPitchLineDistance)
				{
					// hier wird der Startpunkt auf der Traufe berechnet
					Vector3 strVector3 = TrafradA.Org + NormalVector3 * i;
					RayXYZ ray1 = new RayXYZ(false, strVector3, xNormal);
					rayList.Add(ray1);
				}
				// Contour 0 is the outer ring and every later contour is a hole; the clipping
				// trims the lines to the area outside the holes, and a null result draws nothing.
				Poly3 outerRingPoly = roofPoly3.Contours[0];
				Poly3List holes = new Poly3List();
				if (roofPoly3.Contours.Count > 1)
				{
					for (int i = 1; i < roofPoly3.Contours.Count; i++)
					{
						holes.Add(roofPoly3.Contours[i]);
					}
				}
				RayXYZArray rayListNew = AxisClipping.ClippAxisList(rayList, outerRingPoly, holes);
				if (rayListNew != null)
				{
					foreach (RayXYZ rr in rayListNew.Rays)
					{
						// Dachneigungslinie
						viewMan.InsertLineSegment(Roof
							, rr.Org
							, rr.End
							, viewProp.RoofPitchLineProps
							, V2DObjectBehaviorFlags.Displayable);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(Roof, ex.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Drawings Isobars
		/// </summary>
		/// <param name="viewMan"></param>
		/// <param name="viewProp"></param>
		internal void Insert2DRep_Isobaric(ViewMan2D viewMan, Torvolio.CaltaRa.ViewAECProperties viewProp)
		{
			try
			{
				// Only draws when RoofIsobaricDraw is set; if Roof is not a BaseRoofShape, cRS
				// stays null and nothing is drawn.
				if (viewProp.RoofIsobaricDraw)
				{
					CyRoofStyle cRS = null;
					BaseRoofShape baseRS = Roof as BaseRoofShape;
					if (baseRS != null)
					{
						// The help layer is built once from the default crease's construction
						// thickness and cached on the roof shape; later calls reuse the cached
						// layer without checking that thickness again.
						if (baseRS.roofHelpLayer == null)
						{
							double roofProp_Def_Crease_ConstrTh = Roof.RoofProps.DefaultCrease.ConstructionThickness;
							CyRoofLayerProperties layerProp = new CyRoofLayerProperties();
							layerProp.claddingLayer = false;
							layerProp.withWallDistances = true;
							RoofSolidHelpElement rs = new RoofSolidHelpElement(eRoofSolidTyp.ConstructionLayerSolid
								, (Solid)null
								, layerProp
								, roofProp_Def_Crease_ConstrTh
								, true);
							cRS = Roof.CreateLayer(rs);
							baseRS.roofHelpLayer = cRS;
						}
						else
						{
							cRS = baseRS.roofHelpLayer;
						}
					}

					if (cRS != null)
					{
						List<Poly3> LOPoly = cRS.GetRoofPolygons();
						foreach (Poly3 p3 in LOPoly)
						{
							// A layer polygon that is not a CyRoofSurface makes this cast throw,
							// which the outer catch logs, and all polygons after it are skipped.
							CyRoofSurface roofPoly3 = (CyRoofSurface)p3;
							// isolinie 1
							RayXYZArray lines = CalcClippAxListIsobaric(roofPoly3, viewProp.RoofIsobaricHeight1);
							if (lines != null)
							{
								foreach (RayXYZ r3 in lines.Rays)
								{
									viewMan.InsertLineSegment(Roof
										, r3.Org
										, r3.End
										, viewProp.RoofIsobaricLineProps1
										, V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.IgnoreInsertion);

								}
							}
							// isolinie 2
							RayXYZArray lines2 = CalcClippAxListIsobaric(roofPoly3, viewProp.RoofIsobaricHeight2);
							if (lines2 != null)
							{
								foreach (RayXYZ r3 in lines2.Rays)
								{
									viewMan.InsertLineSegment(Roof
										, r3.Org
										, r3.End
										, viewProp.RoofIsobaricLineProps2
										, V2DObjectBehaviorFlags.Displayable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.IgnoreInsertion);

								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(Roof, ex.StackTrace, LoggingType.Error);
			}
		}

		 
		/// <summary>
		///  Berechnung der Isobaren
		/// </summary>
		/// <param name="roofPoly3"></param>
		/// <param name="h"></param>
		/// <returns></returns>
		private RayXYZArray CalcClippAxListIsobaric(CyRoofSurface roofPoly3, double h)
		{
			try
			{
				Plane polyPlane = roofPoly3.GetPolygonPlane();
				// Horizontal plane at height h; it is intersected with the surface's own plane,
				// taken through its first point, to get the isoline.
				PlanePN p1 = new PlanePN(new Vector3(0, 0, h), new Vector3(0, 0, 1));
				// Without rungs the whole surface is intersected at once; otherwise each rung is
				// intersected with its own plane and the results are merged, and a rung giving
				// null is skipped.
				if (roofPoly3.Rungs == null)
				{
					PlanePN p2 = new PlanePN(roofPoly3.Points[0], polyPlane.Normal);
					return CalcClippAxListForSameOnEbenen(roofPoly3, p2, p1);
				}
				else
				{
					RayXYZArray nm = new RayXYZArray();
					foreach (Poly3 p3r in roofPoly3.Rungs)
					{
						CyRoofSurface rS = p3r as CyRoofSurface;
						polyPlane = rS.GetPolygonPlane();
						PlanePN p2 = new PlanePN(rS.Points[0], polyPlane.Normal);
						RayXYZArray nmE = CalcClippAxListForSameOnEbenen(rS, p2, p1);
						if (nmE != null)
						{
							nm.AddRange(nmE);
						}
					}
					return nm;
				}
			}
			catch
			{
				// Any exception, including a rung that is not a CyRoofSurface, makes the whole
				// result null, so that height draws no lines for this surface.
				return (null);
			}
		}

		/// <summary>
		/// Berechnung der 2 Flächen
		/// </summary>
		/// <param name="roofPoly3"></param>
		/// <param name="p1"></param>
		/// <param name="p2"></param>
		/// <returns></returns>
		private RayXYZArray CalcClippAxListForSameOnEbenen(CyRoofSurface roofPoly3, PlanePN p1, PlanePN p2)
		{
			try
			{
				// A null intersection ray returns null, which callers treat as no line at this
				// height.
				RayXYZ ray3D = RayXYZ.GetInterRay(p1, p2);
				if (ray3D == null) return null;
				RayXYZArray RayList = new RayXYZArray();
				RayList.Add(ray3D);
				// The single intersection line is clipped to the polygon minus its holes, so one
				// ray can come back as several segments.
				RayXYZArray forReturn = AxisClipping.ClippAxisList(RayList, (Poly3)roofPoly3, roofPoly3.Holes);
				return forReturn;
			}
			catch {
				return (null);
			}
		}

		/// <summary>
		/// Dachziegelschraffur
		/// </summary>
		/// <param name="viewMan"></param>
		internal void Insert2DRep_Tiles(ViewManSection viewMan)
		{
		}

		#endregion
	}
}
