/*
 * Groups facade walls whose side faces lie in one plane and touch each other, then builds or
 * refreshes one facade grid element per group. BuildFacadeElements drives the flow. GetFacadeFront
 * forms each group through GetWallsInPlane, and GetContours merges the group's faces into outlines
 * with holes via CreateWallsInPlanePolys. BuildGridElement stretches the outline ends at corners
 * with AdjustBorder and inserts the element through InsertToDocument. Walls and elements are
 * linked through each wall's GridGuid, which lets a later run find and reuse an existing element;
 * collected walls are also switched to transparent visualization.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Brivelin.CyMath;
using Brivelin.CyCore;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Util;
using Brivelin.CyMath.Geo2D;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
	public class FacadeManager
	{
		/// <summary>
		/// Builds all facade objects in the given document.
		/// </summary>
		/// <param name="doc">The document.</param>
		/// <param name="onlyCreated">if set to <c>true</c> existing facade elements are left unchanged.</param>
		public static void BuildFacadeElements(Document doc, bool onlyCreated)
		{
			BEnvironment BEnv = AECManager.GetEnvironment(doc);

			// Only FacadeWall objects are requested, yet the type check below still guards the
			// cast.
			Brivelin.CyCore.Collections.BaseObjectCollList facadeWallList = BEnv.GetObjects(
				ObjectSearchScope.Document, null, typeof(FacadeWall));

			List<List<WallSideData>> facadeItems = new List<List<WallSideData>>();

			//Get all facadewalls
			foreach (IBaseObject IObj in facadeWallList)
			{
				if (!(IObj is FacadeWall))
					continue;

				FacadeWall facadeWall = (FacadeWall)IObj;

				// GetFacadeFront skips a wall that is already in a group, so each wall lands in at
				// most one group: the first one whose plane search reached it.
				GetFacadeFront(facadeItems, facadeWall, doc);
			}

			for (int i = 0; i < facadeItems.Count; i++)
			{
				List<WallSideData> wallsInPlane = facadeItems[i];

				double distance;
				// distance is not used here; only the shifted outlines are passed on.
				Poly3ExList contours = GetContours(wallsInPlane, out distance);

				BuildGridElement(contours, wallsInPlane, doc, onlyCreated);
			}
		}

		/// <summary>
		/// Calculates Contours from given WallInPlanes and moves them onto the wallSide of the first wall
		/// </summary>
		/// <param name="facadeItems">The walls in plane.</param>
		/// <param name="distance">Half the distance between the contours and the wall side.</param>
		/// <returns></returns>
		public static Poly3ExList GetContours(List<WallSideData> facadeItems, out double distance)
		{
			// Needs a non-empty list, since facadeItems[0] throws on an empty one. The first
			// wall's WallSides[0].IsOutside() picks side 2 or 0 for the merged faces and the other
			// side for the target face.
			FacadeWall wall = (FacadeWall)facadeItems[0].Wall;
			Poly3ExList collWallsInPlane = CreateWallsInPlanePolys(facadeItems, wall.WallSides[0].IsOutside() ? 2 : 0);
			Poly3ExList contours = wall.GetWallSideFacePolys(wall.WallSides[0].IsOutside() ? 0 : 2, 0, false);

			// After both sets are rotated about the Z axis by the same angle, the offset between
			// them is taken as a Y difference and closed by one translation along Y.
			collWallsInPlane.Rotate(new Vector3(0, 0, 0), new Vector3(0, 0, 1), wall.Direction.Angle);
			contours.Rotate(new Vector3(0, 0, 0), new Vector3(0, 0, 1), wall.Direction.Angle);

			BBox3 bbDetail = collWallsInPlane[0].GetBBox();
			// Example: a merged min y of 0.0 and a target min y of 0.3 give tempDistance 0.3 and
			// distance 0.15.
			double tempDistance = contours[0].GetBBox().min.y - bbDetail.min.y;

			collWallsInPlane.Translate(new Vector3(0, tempDistance, 0));
			// Only the merged outlines are rotated back; contours is local and is discarded.
			collWallsInPlane.Rotate(new Vector3(0, 0, 0), new Vector3(0, 0, 1), -wall.Direction.Angle);

			//in fact it is 0.5, because the contour defines the outside of a wall
			distance = tempDistance / 2.0;
			return collWallsInPlane;
		}

		public static void GetFacadeFront(List<List<WallSideData>> facadeItems, FacadeWall facadeWall, Document doc)
		{
			bool found = false;
			foreach (List<WallSideData> listWalSideData in facadeItems)
			{
				if (contains(listWalSideData, facadeWall.ObjectGuid))
				{
					found = true;
					break;
				}
			}
			if (found)
				return;

			// A wall with no face polys on that side forms no group; otherwise the first poly's
			// plane becomes the search plane.
			Poly3ExList polys = facadeWall.GetWallSideFacePolys(facadeWall.WallSides[0].IsOutside() ? 2 : 0, 0, false);

			if (polys.Count <= 0)
				return;

			List<WallSideData> wallsInPlane = new List<WallSideData>();
			// With ignoreOpposite true, every collected entry records front face polys.
			GetWallsInPlane(wallsInPlane, doc, polys[0].GetPolygonPlane(), typeof(FacadeWall), true, facadeWall);

			if (wallsInPlane.Count > 0)
				facadeItems.Add(wallsInPlane);
		}

		private static void BuildGridElement(Poly3ExList contours, List<WallSideData> facadeItems, Document doc, bool onlyCreated)
		{
			List<Guid> guados = new List<Guid>();
			BaseGridElement gridElem = null;

			foreach (WallSideData wallSideData in facadeItems)
			{
				FacadeWall fasadeWall = (FacadeWall)wallSideData.Wall;
				// The first wall whose GridGuid resolves to a BaseGridElement supplies the element
				// that is reused for the whole group.
				if (gridElem == null)
					gridElem = doc.FindBaseObjectByGuid(fasadeWall.GridGuid) as BaseGridElement;

				guados.Add(wallSideData.Wall.ObjectGuid);
			}

			BasePropertiesCollList cProps = Brivelin.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(FacadeWallGridElement), 0);

			// If no properties are registered for FacadeWallGridElement at index 0, a default set
			// is added so the lookup below has one.
			if (cProps.Count == 0)
			{
				cProps.Add(new FacadeWallGridProperties(typeof(FacadeWallGridElement), 0));
			}

			FacadeWallGridProperties facadeGridProps = (FacadeWallGridProperties)cProps.GetTypedObject(typeof(FacadeWallGridProperties));
			// ParentDepth takes the first wall's thickness and is written before the onlyCreated
			// check, so it changes even when an existing element is left alone.
			facadeGridProps.ParentDepth = facadeItems[0].Wall.LayoutProps.Thickness;

			FacadeWall facadeWall = (FacadeWall)facadeItems[0].Wall;

			// AdjustBorder moves contour points in place, so both the new and the refreshed
			// element get the adjusted ends.
			AdjustBorder(facadeWall, facadeGridProps, contours, doc);

			if (gridElem == null)
			{
				gridElem = new FacadeWallGridElement(doc, contours, cProps, guados, contours[0].GetPolygonPlane());

				foreach (WallSideData wallSideData in facadeItems)
				{
					((FacadeWall)wallSideData.Wall).GridGuid = gridElem.ObjectGuid;
				}
			}
			else
			{
				// With onlyCreated, an existing element keeps its contours and is not inserted
				// again.
				if (onlyCreated)
					return;

				// The element's contours are replaced by new Poly3Ex instances built from the
				// adjusted outlines.
				gridElem.Contours.Clear();
				foreach (Poly3Ex contour in contours)
				{
					gridElem.Contours.Add(new Poly3Ex(contour));
				}

				foreach (WallSideData wallSideData in facadeItems)
				{
					((FacadeWall)wallSideData.Wall).GridGuid = gridElem.ObjectGuid;
				}
			}

			// Runs for new and refreshed elements alike; rows are hidden afterwards.
			InsertToDocument(gridElem, facadeWall, doc);

			gridElem.ChangeRowVisibility(false);
		}

		/// <summary>
		/// Evaluates the geometric situation around the detail wall placed on the facadeWall and moves them, accordingly. 
		/// </summary>
		/// <param name="facadeWall">The facade wall.</param>
		/// <param name="facadeProps">The grid properties, providing the element depth.</param>
		/// <param name="contours">The detail contours, each poly denotes one detail wall which projects the FacadeWall.</param>
		/// <param name="doc">The Document to which the elements of FacadeWall belong, to acces to the intersection neighbours like WallCorners</param>
		static public void AdjustBorder(FacadeWall facadeWall, BaseGridProperties facadeProps, Poly3ExList contours, Document doc)
		{
			// After this rotation, each contour's bounding-box min x and max x are treated as the
			// wall's start and end; the rotation is undone at the end.
			contours.Rotate(new Vector3(0, 0, 0), new Vector3(0, 0, 1), facadeWall.Direction.Angle);

			// getEndPointDifference moves an endpoint of wallCenterLine on each call, so a later
			// intersection is measured against the already moved line.
			Line2 wallCenterLine = outsideAndBottomWallBBoxLine(facadeWall, facadeProps.ElementDepth);

			//get all intersected walls, move it to its height (which is usually its height) if it is outside
			foreach (IntersectionWall ie in facadeWall.intersectedWalls)
			{
				Line2 ieWallCenterLine = outsideAndBottomWallBBoxLine(doc.FindBaseObjectByGuid(ie.WallGuid) as BaseWall, facadeProps.ElementDepth);
				// divish is how much wallCenterLine grows (positive) or shrinks (negative) when
				// its nearer end is moved to the crossing with the other wall's line.
				double divish = getEndPointDifference(wallCenterLine, ieWallCenterLine);

				if (ie.Location == IntersectionLocation.Beginning)
				{
					BaseWall intersectingWall = (BaseWall)doc.FindBaseObjectByGuid(ie.WallGuid);
					// A wall that is parallel or opposite (same direction, or angles differing by
					// π within 1e-05) leaves the contours unchanged.
					if (!(intersectingWall.Direction.NearEqual(facadeWall.Direction) ||
						Math.Abs(Math.Abs(intersectingWall.Direction.Angle - facadeWall.Direction.Angle) - Math.PI) <= 1e-05))
					{
						foreach (var poly in contours)
						{
							BBox3 facadebb = poly.GetBBox();
							// Only the first contour moves, and only its points on the bounding
							// box's min x within 1e-05; further contours stay put. pVec is changed
							// through the loop variable, so the contour's own point objects move.
							foreach (var pVec in poly[0].Points)
							{

								if (Math.Abs(pVec.x - facadebb.min.x) < 1e-05)
								{
									pVec.x -= divish;
								}
							}
						}
					}
				}
				if (ie.Location == IntersectionLocation.End)
				{
					BaseWall intersectingWall = (BaseWall)doc.FindBaseObjectByGuid(ie.WallGuid);

					if (!(intersectingWall.Direction.NearEqual(facadeWall.Direction) ||
						Math.Abs(Math.Abs(intersectingWall.Direction.Angle - facadeWall.Direction.Angle) - Math.PI) <= 1e-05))
					{
						foreach (var poly in contours)
						{
							BBox3 facadebb = poly.GetBBox();
							// Mirrors the Beginning case: points on max x are pushed outward by
							// divish.
							foreach (var pVec in poly[0].Points)
							{
								if (Math.Abs(pVec.x - facadebb.max.x) < 1e-05)
								{
									pVec.x += divish;
								}
							}
						}
					}
				}
			}
			contours.Rotate(new Vector3(0, 0, 0), new Vector3(0, 0, 1), -facadeWall.Direction.Angle);
		}

		private static double getEndPointDifference(Line2 line1, Line2 line2)
		{
			// Extending both lines by 1000 at each end lets Intersection find a crossing beyond
			// the segments; both extensions are shrunk back by the same amount before measuring.
			line1.Extend(1000, 1000);
			line2.Extend(1000, 1000);
			Line2.LineIntersectionData lid = line1.Intersection(line2);
			Vector2 lp = lid.Intersection2;
			line1.Extend(-1000, -1000);
			line2.Extend(-1000, -1000);

			var retVal = line1.Length;
			// Example: line1 (0,0)-(10,0) crossing at (12,0); p2 is nearer (2 against 12), becomes
			// (12,0), and the result is 12 - 10 = 2. A crossing at (8,0) gives -2. The moved
			// endpoint stays in the caller's line.
			if (line1.p1.GetDistanceTo(lp) < line1.p2.GetDistanceTo(lp))
			{
				line1.p1.CopyValuesFrom(lp);
			}
			else
			{
				line1.p2.CopyValuesFrom(lp);
			}
			return line1.Length - retVal;
		}

		private static Line2 outsideAndBottomWallBBoxLine(BaseWall baseWall, double depth)
		{
			// Uses the first contour of the first flattened face on the side picked by IsOutside.
			// An x extent below 1e-05 means the face runs along Y, so endpoints are picked by Y;
			// otherwise they are picked by X.
			Poly2ExList outsidePolys = baseWall.GetWallSideFacePolys(baseWall.WallSides[0].IsOutside() ? 2 : 0, 0, false).Flatten();
			Vector2 outsidePolyMax = outsidePolys[0][0].GetPointMax(AxisType.X); Vector2 outsidePolyMin = outsidePolys[0][0].GetPointMin(AxisType.X);
			Line2 outsideWallLine;
			AxisType baseWallDirection = Math.Abs(outsidePolyMax.x - outsidePolyMin.x) < 1e-05 ? AxisType.Y : AxisType.X;

			outsideWallLine = new Line2(outsidePolys[0][0].GetPointMin(baseWallDirection), outsidePolys[0][0].GetPointMax(baseWallDirection));
			// The same extraction on the opposite side gives the second face line.
			Poly2ExList polys = baseWall.GetWallSideFacePolys(baseWall.WallSides[0].IsOutside() ? 0 : 2, 0, false).Flatten();
			Line2 botWall = new Line2(polys[0][0].GetPointMin(baseWallDirection), polys[0][0].GetPointMax(baseWallDirection));
			Line2 outsideWallLine2 = new Line2(outsideWallLine);

			// Copies of both lines are rotated so the outside line is level. Comparing their p1 y
			// values then shows which side the opposite face lies on, and that decides the sign of
			// distance.
			outsideWallLine2.Rotate(-outsideWallLine.Angle);
			Line2 botWallLine = new Line2(botWall);
			botWallLine.Rotate(-outsideWallLine.Angle);

			Vector2 nP = botWall.PerpendicularPoint(outsideWallLine.p1);
			double distance = outsideWallLine.p1.GetDistanceTo(nP);
			if (!(outsideWallLine2.p1.y < botWallLine.p1.y))
			{
				distance = -distance;
			}

			// Pulls the offset toward zero by depth. A separation of 0.3 with depth 0.1 gives 0.2
			// or -0.2, and a separation smaller than depth flips the sign.
			if (distance < 0)
			{
				distance += depth;
			}
			else
			{
				distance -= depth;
			}

			Line2 parallel = outsideWallLine.CreateParallel(-distance);

			return parallel;
		}

		public static Poly3ExList CreateWallsInPlanePolys(List<WallSideData> wallsInPlane, int wallSideIndex)
		{
			if (wallsInPlane.Count == 0)
			{
				return new Poly3ExList();
			}

			// Every face is mapped into the first entry's plane frame, where its Z can be dropped
			// to form 2D contours.
			var inversematrix = wallsInPlane[0].Plane.CreateInverseMatrix();

			Poly3Ex polyHasa = new Poly3Ex();
			Poly2List collPolys = new Poly2List();
			Poly2Ex tempPoly = new Poly2Ex();
			Poly2ExList testPoly = new Poly2ExList();

			foreach (WallSideData wallSideData in wallsInPlane)
			{
				Poly3ExList wallSidePolys = wallSideData.Wall.GetWallSideFacePolys(wallSideIndex, wallSideData.LayerIndex, wallSideData.Front);
				Poly3ExList wallSideFacePolys = new Poly3ExList(wallSidePolys);
				foreach (Poly3Ex poly in wallSideFacePolys)
				{
					Poly3Ex copy = new Poly3Ex(poly);

					copy.Transform(inversematrix);
					if (copy.ContourCount > 0)
					{
						tempPoly = new Poly2Ex();
						foreach (Poly3 con in copy.Contours)
						{
							Poly2 poly2 = new Poly2(con, AxisType.Z);
							tempPoly.Contours.Add(poly2);
						}
					}
					testPoly.Add(tempPoly);
				}
			}

			Poly2List list2 = new Poly2List();

			// The first contour of each face is an outline for the union; any further contours go
			// to list2 as holes.
			if (testPoly.Count > 0)
			{
				foreach (Poly2Ex tt in testPoly)
				{
					for (int i = 0; i < tt.Contours.Count; i++)
					{
						if (i == 0)
						{
							collPolys.Add(tt[i]);
						}
						else
						{
							list2.Add(tt[i]);
						}
					}
				}

				for (int i = 1; i < collPolys.Count; i++)
				{
					foreach (Poly2 polx in collPolys)
					{
						polx.RemoveUnnecessaryPoints();
					}
				}
			}

			Poly3ExList facadePolys = new Poly3ExList();

			// UnifyPolygons merges overlapping outlines, so touching walls become one outline, and
			// each result becomes its own Poly3Ex below.
			collPolys = Poly2Clipper.UnifyPolygons(collPolys);
			foreach (Poly2 p in collPolys)
			{
				p.RemoveUnnecessaryPoints();
				p.RemoveDuplicates();
			}

			for (int i = 0; i < collPolys.Count; i++)
			{
				Poly3Ex poly3Ex = new Poly3Ex();

				Poly2 poly2 = collPolys[i];
				Poly3 p = new Poly3();
				foreach (Vector2 v in poly2.Points)
				{
					p.Points.Add(new Vector3(v.x, v.y, 0.0));
				}
				p.RemoveUnnecessaryPoints();
				// Inverting the inverse matrix maps the z = 0 outline back from the plane frame to
				// its place in the plane.
				p.Transform(inversematrix.Inverse());

				poly3Ex.Contours.Add(p);
				facadePolys.Add(poly3Ex);
			}

			foreach (Poly2 p in list2)
			{
				Poly3 temp = new Poly3();
				foreach (Vector2 v in p.Points)
				{
					temp.Points.Add(new Vector3(v.x, v.y, 0.0));
				}
				temp.RemoveUnnecessaryPoints();
				temp.Transform(inversematrix.Inverse());
				polyHasa.Contours.Add(temp);
			}


			// Each hole is added to every outline whose first contour contains at least one of its
			// points. The break stops at the first inside point, so a hole is added at most once
			// per outline but may join several outlines.
			if (polyHasa.Contours.Count > 0)
			{
				var c = polyHasa.Contours;
				foreach (Poly3 poly3 in c)
				{
					foreach (Poly3Ex poloPoly in facadePolys)
					{
						foreach (Vector3 vector3 in poly3.Points)
						{
							if (poloPoly[0].IsPointInside(vector3, false, false))
							{
								poloPoly.Contours.Add(poly3);
								break;
							}
						}
					}
				}
			}

			return facadePolys;
		}


		/// <summary>
		/// Collects all walls in plane in wallsInPlane.
		/// Caution: wallsInPlane could stay empty, so check that!
		/// </summary>
		/// <param name="wallsInPlane"></param>
		/// <param name="doc"></param>
		/// <param name="plane"></param>
		/// <param name="wallType"></param>
		/// <param name="ignoreOpposite"></param>
		/// <param name="referenceWall"></param>
		public static void GetWallsInPlane(List<WallSideData> wallsInPlane, Document doc, Plane plane, Type wallType, bool ignoreOpposite, BaseWall referenceWall)
		{
			BEnvironment BEnv = AECManager.GetEnvironment(doc);
			// With no environment the list is returned untouched.
			if (BEnv == null) return;

			foreach (BBuilding BBuilding in BEnv.Buildings)
			{
				foreach (BStory BStory in BBuilding.Stories)
				{
					foreach (IBaseObject tes in BStory.Foils.BaseObjectList)
					{
						BFoil fole = (BFoil)tes;
						foreach (IBaseObject bo in fole.BaseObjectList)
						{
							if (bo is BaseWall)
							{
								BaseWall wall = (BaseWall)bo;

								// Only 0 and 2 are valid walls sides concerning this method.
								for (int j = 0; j < 4; j += 2)
								{
									bool found = false;
									bool backPolyFound = false;
									Plane currentPlane = null;

									Poly3ExList list = null;

									// For a wall with solids, side j's front polys are tested
									// against plane within 1e-05. If any poly lies off the plane,
									// the back polys are fetched and backPolyFound is set;
									// currentPlane ends as the first off-plane back poly's plane,
									// or the last one's.
									if (wall.Solids.Count > 0)
									{
										{
											bool backPolyPlaneNotEqualsPlane = false;
											list = wall.GetWallSideFacePolys(j, 0, false);

											for (int i = 0; i < list.Count; i++)
											{
												currentPlane = list[i].GetPolygonPlane();

												if (!(currentPlane.EqualsEx(plane, 1e-05)))
												{
													backPolyPlaneNotEqualsPlane = true;
													break;
												}
											}
											if (backPolyPlaneNotEqualsPlane)
											{
												backPolyFound = true;
												list = wall.GetWallSideFacePolys(j, 0, true);

												for (int i = 0; i < list.Count; i++)
												{
													currentPlane = list[i].GetPolygonPlane();

													if (!(currentPlane.EqualsEx(plane, 1e-05)))
													{
														break;
													}
												}
											}
										}
									}

									// list stays null only for a wall without solids. Such a wall
									// is dropped from the list if present, its transparency is
									// reset, and side 2 is not checked.
									if (list == null)
									{
										for (int iWIP = 0; iWIP < wallsInPlane.Count; iWIP++)
										{
											if (wallsInPlane[iWIP].Wall.ObjectGuid == wall.ObjectGuid)
											{
												wall.TransparentVisualization = false;
												wallsInPlane.RemoveAt(iWIP);
												break;
											}
										}
										break;
									}

									// Side j matches when currentPlane lies within the looser
									// 0.001 tolerance of plane.
									if ((currentPlane != null && currentPlane.EqualsEx(plane, 0.001)) && (list != null))
									{
										bool exists = false;
										foreach (WallSideData wsdata in wallsInPlane)
										{
											if (wall.ObjectGuid == wsdata.Wall.ObjectGuid)
											{
												exists = true;
												break;
											}
										}
										if ((!exists))
										{
											// A wall is accepted if it is the reference wall, one
											// of the reference's intersected walls, or overlaps a
											// wall already collected. In a single pass, this
											// depends on which walls came earlier in iteration
											// order.
											bool thisWallIsOnPlate0 = false;
											if (referenceWall.ObjectGuid == wall.ObjectGuid)
											{
												thisWallIsOnPlate0 = true;
											}
											else
											{
												foreach (IntersectionWall intersectionwall in referenceWall.intersectedWalls)
												{
													if (wall.ObjectGuid == intersectionwall.WallGuid)
													{
														thisWallIsOnPlate0 = true;
														break;
													}
												}
											}

											if (!thisWallIsOnPlate0)
											{
												foreach (WallSideData wsdata in wallsInPlane)
												{
													Poly3ExList wsdataList = wsdata.Wall.GetWallSideFacePolys(j, 0, ((!ignoreOpposite) && backPolyFound));
													{
														if (list.IsInstersecting(wsdataList, true))
														{
															thisWallIsOnPlate0 = true;
															break;
														}
													}
												}
											}
											if (thisWallIsOnPlate0)
											{
												wallsInPlane.Add(new WallSideData(wall, j, 0, (!ignoreOpposite) && backPolyFound, currentPlane));
												wall.TransparentVisualization = true;
											}
										}
										// found is set whenever side j matches, even if the wall
										// was already listed or was rejected, so side 2 is then
										// skipped.
										found = true;
									}
									if (found)
									{
										break;//die schleife über wallsides
									}
								}
							}
						}
					}
				}
			}
		}

		private static bool contains(List<WallSideData> listOfWallsidedates, Guid wallGuid)
		{
			// True when any entry's wall carries the given guid.
			return listOfWallsidedates.Find(b => b.Wall.ObjectGuid == wallGuid) == null ? false : true;
		}

		public static void InsertToDocument(BaseGridElement facadeElem, FacadeWall facadeWall, Document doc)
		{
			//builds the grid of the element and inserts it into the foil of the facadewall
			((BaseGridProperties)facadeElem.Props).BuildCrossGrid();
			facadeWall.GridGuid = facadeElem.ObjectGuid;

			// The earlier enabled state is kept, so view managers are switched back on only if
			// they were on before.
			bool isEnabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.SelectionChanged);

			// The element and its children are inserted into the wall's foil between OpenEntry and
			// CloseEntry, grouping them under one undo entry.
			doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Plugin, ResourceHelper.GetString("strInsertFacade"));
			doc.Insert(facadeElem, facadeWall.Foil);
			facadeElem.InsertChildrenToDocument(Document.UndoMode.Yes, true);
			facadeElem.IsSelected = false;

			if (isEnabled)
			{
				doc.EnableAllViewMans(true);
			}
			doc.DocUndoManager.CloseEntry();
		}
	}
}
