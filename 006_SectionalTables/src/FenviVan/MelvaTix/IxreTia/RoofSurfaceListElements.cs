/*
 * Builds a per-storey list of roof and dormer surface records, each with three areas and small
 * preview bitmaps: the full face, the part inside the storey outline and the part outside it.
 * GetRoofSurfaceList walks the roof collection passed to the constructor and calls FillSurfaceList
 * for each roof and each dormer found under it. It then groups the entries by storey name.
 * FillSurfaceList gets the raw faces and two clipped versions from GetRoofPolygons, which flattens
 * each face to plan, clips it against the storey contours and puts the pieces back on the face
 * plane. Openings are clipped the same way and tagged with an index, so ComputeRoofHoleSurfaceArea
 * can sum them per opening.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Util;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia;

public class RoofSurfaceListElements
{
	/// <summary>
	/// Every item is cast to BaseRoofShape in GetRoofSurfaceList, so an item of any other type
	/// throws there and the whole result comes back empty.
	/// </summary>
	private BaseObjectCollList convListBuff;

	/// <summary>
	/// Result of the last GetRoofSurfaceList call; each entry's roofs list holds the ValueSurRoof
	/// records whose story name equals the entry's name.
	/// </summary>
	private List<ValueSurStory> stories = new List<ValueSurStory>();

	public RoofSurfaceListElements(BaseObjectCollList roofCollection)
	{
		convListBuff = roofCollection;
	}

	/// <summary>
	/// Runs in three passes: collect entries for all roofs and their dormers, derive the distinct
	/// storey names in order of first appearance, then attach each entry to its storey. Entry order
	/// within a storey follows collection order.
	/// </summary>
	public List<ValueSurStory> GetRoofSurfaceList()
	{
		try
		{
			ArrayList arrayList = new ArrayList();
			stories = new List<ValueSurStory>();
			// num rises for every roof, even one whose entry is null, so labels keep the roof's
			// position; a failing second roof leaves "Roof 1" and "Roof 3".
			int num = 0;
			foreach (IBaseObject item in convListBuff)
			{
				BaseRoofShape roof = (BaseRoofShape)(object)item;
				ValueSurRoof roofEntry = FillSurfaceList(roof, num);
				if (roofEntry != null)
				{
					arrayList.Add(roofEntry);
				}
				// Dormer numbering restarts at 1 for each roof.
				int num2 = 0;
				foreach (IBaseObject child in ((AECElement)roof).FindChildren(typeof(BaseDormerShape), true))
				{
					BaseDormerShape baseDormerShape = (BaseDormerShape)(object)child;
					ValueSurRoof dormerEntry = FillSurfaceList(baseDormerShape, num2);
					if (dormerEntry != null)
					{
						arrayList.Add(dormerEntry);
					}
					num2++;
				}
				num++;
			}
			// Entries for which FillSurfaceList returned null were not added above.
			foreach (object item2 in arrayList)
			{
				// A ValueSurStory is built for every entry but kept only when its name is new, so
				// the storey order matches first appearance.
				ValueSurStory valueSurStory = new ValueSurStory(((ValueSurRoof)item2).story);
				if (!CheckStoreys(stories, valueSurStory.name))
				{
					stories.Add(valueSurStory);
				}
			}
			// stories is a field and is rebuilt at the start of each call.
			foreach (ValueSurStory story in stories)
			{
				// Scans all entries once per storey; the comparison is exact string equality, so
				// names differing only in case become separate storeys.
				foreach (ValueSurRoof item3 in arrayList)
				{
					if (story.name == item3.story)
					{
						story.roofs.Add(item3);
					}
				}
			}
			return stories;
		}
		catch (Exception ex)
		{
			// Any exception discards every partial result and returns an empty list rather than
			// null.
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return new List<ValueSurStory>();
		}
	}

	/// <summary>
	/// Linear search by exact name; an empty list gives false.
	/// </summary>
	private bool CheckStoreys(List<ValueSurStory> list, string name)
	{
		foreach (ValueSurStory item in list)
		{
			if (item.name == name)
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Returns one roof record holding a surface record for each non-verge face, with holes for its
	/// openings, or null if anything throws. iter only sets the label number.
	/// </summary>
	private ValueSurRoof FillSurfaceList(AECRoofElement roof, int iter)
	{
		try
		{
			string text = "";
			text = ((!(roof is BaseDormerShape)) ? (ResourceHelper.GetString("strRoof") + " " + (iter + 1)) : (ResourceHelper.GetString("strDormer") + " " + (iter + 1)));
			// The storey outline is the clip region: the inside part of a face counts as living
			// area and the rest as outside area.
			Poly2List inputData = roof.ParentStory.GetOutlineContours();
			ValueSurRoof valueSurRoof = new ValueSurRoof(text, ((BaseObject)roof.ParentStory).DialogTitle);
			// For claddingArea the ArrayList has a single element, the Poly3List of all faces. A
			// null result makes roofRes[0] throw, and the method then returns null.
			ArrayList roofRes = GetRoofPolygons(roof, inputData, eFinishRoofSurfaceTyp.claddingArea);
			int num = 0;
			// faceIdx is advanced before the verge check, so it is the face's position among all
			// faces; num counts only non-verge faces for the label. Faces [A, verge, B] give A
			// faceIdx 0 and label 1, and B faceIdx 2 and label 2.
			int faceIdx = -1;
			foreach (Poly3 item in (Poly3List)roofRes[0])
			{
				CyRoofSurface cyRoofSurface = (CyRoofSurface)item;
				faceIdx++;
				// Verge faces get no surface record at all.
				if (cyRoofSurface.Crease.IsVerge)
				{
					continue;
				}
				// Both clip passes are recomputed for the whole roof on every face; the results
				// only depend on the roof, so they could be hoisted, but the indexing by faceIdx
				// must stay the same.
				ArrayList roofRes2 = GetRoofPolygons(roof, inputData, eFinishRoofSurfaceTyp.livingArea);
				ArrayList roofRes3 = GetRoofPolygons(roof, inputData, eFinishRoofSurfaceTyp.outsideArea);
				string text2 = "";
				text2 = ((!(roof is BaseDormerShape)) ? (ResourceHelper.GetString("strRoofSurface") + " " + (num + 1)) : (ResourceHelper.GetString("strDormerSurface") + " " + (num + 1)));
				ValueSurCommon valueSurCommon = new ValueSurCommon(text2);
				// The compound area is the whole face; the inner and outer areas are the summed
				// areas of its clipped pieces, so they are 0 when no piece survives clipping.
				valueSurCommon.valCompArea = ((Poly3)cyRoofSurface).Area;
				valueSurCommon.valInnrArea = ComputeRoofFinishSurfaceArea((Poly3List)roofRes2[faceIdx]);
				valueSurCommon.valOutrArea = ComputeRoofFinishSurfaceArea((Poly3List)roofRes3[faceIdx]);
				valueSurCommon.parent = text;
				// Main view: every roof face in light grey with grey lines, plus the current face
				// whose first-point Tag is red. Colours travel in point Tags, the first point for
				// fill and the second for line.
				Poly2List poly2List = ConvertPoly3List(ConvertPoly3List((Poly3List)roofRes[0]), Color.LightGray, Color.Gray);
				Poly2 poly2 = new Poly2(cyRoofSurface, AxisType.ATZ);
				poly2.Points[0].Tag = Color.Red;
				poly2List.Add(poly2);
				Bitmap image = RoofSurfaceListData.DrawIt(poly2List, Color.Transparent, 64, 64);
				valueSurCommon.BitmapMainView(image);
				Poly2List poly2List3 = new Poly2List();
				poly2List3.Add(new Poly2(cyRoofSurface, AxisType.ATZ));
				Bitmap image2 = RoofSurfaceListData.DrawIt(poly2List3, Color.Red, 64, 64);
				valueSurCommon.BitmapCompArea(image2);
				Poly2List plsIn = ConvertPoly3List((Poly3List)roofRes2[faceIdx]);
				Poly2List plsIn2 = ConvertPoly3List((Poly3List)roofRes3[faceIdx]);
				// Outer-area image draws the inside pieces white with dark grey lines and overlays
				// the outside pieces in light sky blue; the inner-area image below swaps the roles
				// and uses chartreuse.
				Poly2List poly2List4 = ConvertPoly3List(plsIn, Color.White, Color.DarkGray);
				poly2List4.AddRange(ConvertPoly3List(plsIn2, Color.LightSkyBlue));
				Bitmap image3 = RoofSurfaceListData.DrawIt(poly2List4, Color.Transparent, 64, 64);
				valueSurCommon.BitmapOutrArea(image3);
				Poly2List poly2List5 = ConvertPoly3List(plsIn2, Color.White, Color.DarkGray);
				poly2List5.AddRange(ConvertPoly3List(plsIn, Color.Chartreuse));
				Bitmap image4 = RoofSurfaceListData.DrawIt(poly2List5, Color.Transparent, 64, 64);
				valueSurCommon.BitmapInnrArea(image4);
				// num2 counts every opening of the face and is passed to
				// ComputeRoofHoleSurfaceArea, which matches it against the index tag set on
				// clipped openings.
				if (cyRoofSurface.Holes != null)
				{
					int num2 = 0;
					foreach (Poly3 hole in cyRoofSurface.Holes)
					{
						CyRoofSurface cyRoofSurface2 = (CyRoofSurface)hole;
						ValueSurHole valueSurHole = new ValueSurHole(ResourceHelper.GetString("strRoofOpening") + " " + (num2 + 1));
						valueSurHole.valCompArea = ((Poly3)cyRoofSurface2).Area;
						valueSurHole.valInnrArea = ComputeRoofHoleSurfaceArea((Poly3List)roofRes2[faceIdx], num2);
						valueSurHole.valOutrArea = ComputeRoofHoleSurfaceArea((Poly3List)roofRes3[faceIdx], num2);
						valueSurHole.parent = text2;
						Poly2List plsIn3 = new Poly2List();
						plsIn3.Add(new Poly2(cyRoofSurface2, AxisType.ATZ));
						Poly2List poly2List6 = ConvertPoly3List(ConvertPoly3List((Poly3List)roofRes[0]), Color.LightGray, Color.Gray);
						Poly2 poly = new Poly2(cyRoofSurface, AxisType.ATZ);
						poly.Points[0].Tag = Color.LightCoral;
						poly2List6.Add(poly);
						// The hole's main view reuses the roof background with the face in light
						// coral and the opening in red.
						Poly2List poly2List7 = new Poly2List(poly2List6);
						poly2List7.AddRange(ConvertPoly3List(plsIn3, Color.Red));
						image = RoofSurfaceListData.DrawIt(poly2List7, Color.Transparent, 64, 64);
						valueSurHole.BitmapMainView(image);
						Poly2List poly2List8 = new Poly2List();
						poly2List8.AddRange(ConvertPoly3List(poly2List3, Color.LightGray));
						poly2List8.AddRange(ConvertPoly3List(plsIn3, Color.Red));
						image2 = RoofSurfaceListData.DrawIt(poly2List8, Color.Transparent, 64, 64);
						valueSurHole.BitmapCompArea(image2);
						// Inner and outer images for an opening are drawn only when the matching
						// clipped list has pieces; otherwise the hole record keeps no such bitmap.
						if (plsIn2 != null && plsIn2.Count > 0)
						{
							// Intersecting the opening with the outside pieces shows in red just
							// the part of the opening that lies outside the storey outline.
							Poly2List poly2List9 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(plsIn3), plsIn2);
							Poly2List poly2List10 = new Poly2List(ConvertPoly3List(plsIn2, Color.White, Color.DarkGray));
							poly2List10.AddRange(ConvertPoly3List(poly2List9, Color.Red));
							image3 = RoofSurfaceListData.DrawIt(poly2List10, Color.Transparent, 64, 64);
							valueSurHole.BitmapOutrArea(image3);
						}
						if (plsIn != null && plsIn.Count > 0)
						{
							Poly2List poly2List11 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(plsIn3), plsIn);
							Poly2List poly2List12 = new Poly2List(ConvertPoly3List(plsIn, Color.White, Color.DarkGray));
							poly2List12.AddRange(ConvertPoly3List(poly2List11, Color.Red));
							image4 = RoofSurfaceListData.DrawIt(poly2List12, Color.Transparent, 64, 64);
							valueSurHole.BitmapInnrArea(image4);
						}
						valueSurCommon.holes.Add(valueSurHole);
						num2++;
					}
				}
				valueSurRoof.surfaces.Add(valueSurCommon);
				num++;
			}
			return valueSurRoof;
		}
		catch (Exception ex)
		{
			// A null return makes GetRoofSurfaceList skip this roof or dormer.
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return null;
		}
	}

	/// <summary>
	/// Sums the areas of all pieces of one face; a null list, as GetRoofPolygons yields on failure,
	/// counts as 0.
	/// </summary>
	private double ComputeRoofFinishSurfaceArea(Poly3List surfaceList)
	{
		try
		{
			if (surfaceList == null)
			{
				return 0.0;
			}
			double num = 0.0;
			foreach (Poly3 surface in surfaceList)
			{
				num += surface.Area;
			}
			return num;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return 0.0;
		}
	}

	/// <summary>
	/// Adds up the areas of every clipped opening whose first-point Tag text equals iter. One
	/// opening split across two pieces contributes once from each piece. A missing Tag makes
	/// ToString throw, and the sum becomes 0.
	/// </summary>
	private double ComputeRoofHoleSurfaceArea(Poly3List surfaceList, int iter)
	{
		try
		{
			if (surfaceList == null)
			{
				return 0.0;
			}
			double num = 0.0;
			foreach (Poly3 surface in surfaceList)
			{
				CyRoofSurface cyRoofSurface = (CyRoofSurface)surface;
				if (cyRoofSurface.Holes != null)
				{
					foreach (Poly3 hole in cyRoofSurface.Holes)
					{
						CyRoofSurface cyRoofSurface2 = (CyRoofSurface)hole;
						if (((Poly3)cyRoofSurface2)[0].Tag.ToString() == iter.ToString())
						{
							num += ((Poly3)cyRoofSurface2).Area;
						}
					}
				}
			}
			return num;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return 0.0;
		}
	}

	/// <summary>
	/// Flattens each 3D polygon to a 2D one with AxisType.ATZ; null input gives null, which the
	/// callers check before drawing.
	/// </summary>
	private Poly2List ConvertPoly3List(Poly3List listIn)
	{
		if (listIn == null)
		{
			return null;
		}
		Poly2List poly2List = new Poly2List();
		// The living/outside lists hold one entry per roof polygon in roof.GetRoofPolygons order,
		// so roofRes2 and roofRes3 are indexed by the face's position among all roof polygons,
		// verge faces included.
		foreach (Poly3 listIn2 in listIn)
		{
			poly2List.Add(new Poly2(listIn2, AxisType.ATZ));
		}
		return poly2List;
	}

	/// <summary>
	/// The Black line colour passed here means only the first point's Tag is set.
	/// </summary>
	private Poly2List ConvertPoly3List(Poly2List bolyList, Color pointColor)
	{
		return ConvertPoly3List(bolyList, pointColor, Color.Black);
	}

	/// <summary>
	/// Copies the list and tags each polygon's first point with pointColor. It tags the second
	/// point with lineColor unless lineColor is Black, which leaves that Tag unchanged. A polygon
	/// too short for the indexed point throws, and the method returns null.
	/// </summary>
	private Poly2List ConvertPoly3List(Poly2List listIn, Color pointColor, Color lineColor)
	{
		try
		{
			if (listIn == null)
			{
				return new Poly2List();
			}
			Poly2List poly2List = new Poly2List(listIn);
			foreach (Poly2 item in poly2List)
			{
				item.Points[0].Tag = pointColor;
				if (lineColor != Color.Black)
				{
					item.Points[1].Tag = lineColor;
				}
			}
			return poly2List;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return null;
		}
	}

	/// <summary>
	/// Returns an ArrayList shaped by the area type. claddingArea gives one element, the face list
	/// itself; livingArea and outsideArea give one clipped Poly3List per face, in the same face
	/// order. Other types and failures give null.
	/// </summary>
	private ArrayList GetRoofPolygons(AECRoofElement roof, Poly2List contours, eFinishRoofSurfaceTyp roofSurfAreaTyp)
	{
		try
		{
			ArrayList arrayList = new ArrayList();
			Poly3List roofPolygons = roof.GetRoofPolygons(roof.Roof);
			switch (roofSurfAreaTyp)
			{
			case eFinishRoofSurfaceTyp.claddingArea:
				arrayList.Add(roofPolygons);
				return arrayList;
			case eFinishRoofSurfaceTyp.livingArea:
			{
				foreach (Poly3 item in roofPolygons)
				{
					CyRoofSurface roofSurface2 = (CyRoofSurface)item;
					Poly3List poly3List3 = ClipSandWichRoofSurface(contours, roofSurface2);
					// Pieces with fewer than three points have no area and are dropped.
					RemoveEmptyPolygons(poly3List3);
					arrayList.Add(poly3List3);
				}
				return arrayList;
			}
			case eFinishRoofSurfaceTyp.outsideArea:
			{
				foreach (Poly3 item2 in roofPolygons)
				{
					CyRoofSurface roofSurface3 = (CyRoofSurface)item2;
					Poly3List poly3List2 = ClipInsulationRoofSurface(contours, roofSurface3);
					RemoveEmptyPolygons(poly3List2);
					arrayList.Add(poly3List2);
				}
				return arrayList;
			}
			default:
				return null;
			}
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return null;
		}
	}

	/// <summary>
	/// Collects the short polygons first and removes them afterwards, because removing inside the
	/// first foreach would break the enumeration.
	/// </summary>
	private void RemoveEmptyPolygons(Poly3List surfaceList)
	{
		if (surfaceList == null)
		{
			return;
		}
		Poly3List poly3List = new Poly3List();
		foreach (Poly3 surface in surfaceList)
		{
			if (surface.PointCount < 3)
			{
				poly3List.Add(surface);
			}
		}
		foreach (Poly3 item in poly3List)
		{
			surfaceList.Remove(item);
		}
	}

	/// <summary>
	/// Gets the face plane from the crease matrix origin and its transformed local Z axis. It
	/// flattens the face to plan by dropping z, keeps the parts outside the contours, and passes
	/// each 2D point with the plane to PiercingVertialWidthPlane to place it back in 3D.
	/// </summary>
	private Poly3List ClipInsulationRoofSurface(Poly2List contours, CyRoofSurface roofSurface)
	{
		try
		{
			Poly3List poly3List = new Poly3List();
			Matrix34 matrix = roofSurface.Crease.ComputeMatrix();
			PlanePN planePN = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0)));
			Poly2 poly = ConvertCyRoofSurface(roofSurface);
			foreach (Poly2 item in Clip(eFinishRoofSurfaceTyp.outsideArea, poly, contours))
			{
				CyRoofSurface cyRoofSurface = new CyRoofSurface();
				foreach (Vector2 point in item.Points)
				{
					((Poly3)cyRoofSurface).Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(point), planePN.Point, planePN.Normal));
				}
				if (roofSurface.Holes != null)
				{
					Poly2List poly2List = new Poly2List();
					foreach (Poly3 hole in roofSurface.Holes)
					{
						CyRoofSurface roofSurface2 = (CyRoofSurface)hole;
						Poly2 poly2 = ConvertCyRoofSurface(roofSurface2);
						// Openings with two points or fewer are left out before clipping.
						if (poly2 != null && poly2.Points.Count > 2)
						{
							poly2List.Add(poly2);
						}
					}
					int num = 0;
					foreach (Poly2 item2 in poly2List)
					{
						// num is advanced even when an opening misses this piece, so the tag stays
						// the opening's position in the filtered list; opening 0 missing and
						// opening 1 hitting gives tag 1.
						Poly2List poly2List2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, item, item2);
						if (poly2List2 == null)
						{
							num++;
							continue;
						}
						CyRoofSurface cyRoofSurface2 = new CyRoofSurface();
						// All polygons returned by the intersection are chained into the point
						// list of one hole.
						foreach (Poly2 item3 in poly2List2)
						{
							foreach (Vector2 point2 in item3.Points)
							{
								((Poly3)cyRoofSurface2).Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(point2), planePN.Point, planePN.Normal));
							}
						}
						((Poly3)cyRoofSurface2)[0].Tag = num;
						cyRoofSurface.AddHole(cyRoofSurface2);
						num++;
					}
				}
				poly3List.Add(cyRoofSurface);
			}
			return poly3List;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return null;
		}
	}

	/// <summary>
	/// Same steps as ClipInsulationRoofSurface, but it keeps the parts of the face inside the
	/// storey contours instead of outside them.
	/// </summary>
	private Poly3List ClipSandWichRoofSurface(Poly2List contours, CyRoofSurface roofSurface)
	{
		try
		{
			Poly3List poly3List = new Poly3List();
			Matrix34 matrix = roofSurface.Crease.ComputeMatrix();
			PlanePN planePN = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0)));
			Poly2 poly = ConvertCyRoofSurface(roofSurface);
			foreach (Poly2 item in Clip(eFinishRoofSurfaceTyp.livingArea, poly, contours))
			{
				CyRoofSurface cyRoofSurface = new CyRoofSurface();
				foreach (Vector2 point in item.Points)
				{
					((Poly3)cyRoofSurface).Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(point), planePN.Point, planePN.Normal));
				}
				if (roofSurface.Holes != null)
				{
					Poly2List poly2List = new Poly2List();
					foreach (Poly3 hole in roofSurface.Holes)
					{
						CyRoofSurface roofSurface2 = (CyRoofSurface)hole;
						Poly2 poly2 = ConvertCyRoofSurface(roofSurface2);
						if (poly2 != null && poly2.Points.Count > 2)
						{
							poly2List.Add(poly2);
						}
					}
					int num = 0;
					foreach (Poly2 item2 in poly2List)
					{
						Poly2List poly2List2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, item, item2);
						if (poly2List2 == null)
						{
							num++;
							continue;
						}
						CyRoofSurface cyRoofSurface2 = new CyRoofSurface();
						foreach (Poly2 item3 in poly2List2)
						{
							foreach (Vector2 point2 in item3.Points)
							{
								((Poly3)cyRoofSurface2).Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(point2), planePN.Point, planePN.Normal));
							}
						}
						((Poly3)cyRoofSurface2)[0].Tag = num;
						cyRoofSurface.AddHole(cyRoofSurface2);
						num++;
					}
				}
				poly3List.Add(cyRoofSurface);
			}
			return poly3List;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return null;
		}
	}

	/// <summary>
	/// Drops z from every point, giving the face's plan footprint for clipping against the storey
	/// contours.
	/// </summary>
	private Poly2 ConvertCyRoofSurface(Poly3 polyIn)
	{
		Poly2 poly = new Poly2();
		foreach (Vector3 point in polyIn.Points)
		{
			poly.Points.Add(new Vector2(point.x, point.y));
		}
		return poly;
	}

	/// <summary>
	/// Outside area is the face minus the contours and living area is the face intersected with
	/// them. Any other type, an empty face or empty contours gives an empty list. Only one of the
	/// two inputs being null throws, and the catch returns the empty list.
	/// </summary>
	private Poly2List Clip(eFinishRoofSurfaceTyp sltype, Poly2 roofPos, Poly2List roofCutoutPos)
	{
		Poly2List poly2List = new Poly2List();
		if (roofPos == null && roofCutoutPos == null)
		{
			return poly2List;
		}
		try
		{
			switch (sltype)
			{
			case eFinishRoofSurfaceTyp.outsideArea:
				if (roofPos.PointCount > 0 && roofCutoutPos.Count > 0)
				{
					Poly2List poly2List3 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, new Poly2Ex(roofPos), roofCutoutPos);
					if (poly2List3 != null)
					{
						poly2List.AddRange(poly2List3);
					}
				}
				break;
			case eFinishRoofSurfaceTyp.livingArea:
				if (roofPos.PointCount > 0 && roofCutoutPos.Count > 0)
				{
					Poly2List poly2List2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(roofPos), roofCutoutPos);
					if (poly2List2 != null)
					{
						poly2List.AddRange(poly2List2);
					}
				}
				break;
			}
			return poly2List;
		}
		catch (Exception ex)
		{
			Logging.Log(null, ex.StackTrace, LoggingType.Error);
			return poly2List;
		}
	}
}
