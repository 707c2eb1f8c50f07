/*
 * Collects the walls that make up one facade around a selected wall and turns their outer sides
 * into front-view polygons with area totals for a quantity dialog page. The constructor seeds the
 * wall list with the selected wall. It adds walls on its story whose vertical centre-line plane
 * matches it and that share an adjacent-story wall with it, then walls on other stories whose
 * plane matches it. GetDisplayList walks that list in order, names the facade from the first
 * usable wall and the North arrow, and rebuilds the totals, wall infos and display items on every
 * call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PlugIns.QuantitySurvey.Resources;

namespace Torvolio.PlugIns.QuantitySurvey.Facade {
	[Serializable]
	[ClassVersion(0)]
	public class FacadeProperties : CyDialogData, ICyDialogPageProvider {
		//--- fields ---
		private readonly BaseWall	                selectedWall;
		//--- cached variables ---
		private double	                            facadeArea;
		/// <summary>
		/// Total opening area over the listed walls, reset and summed again by each GetDisplayList
		/// call.
		/// </summary>
		private double	                            openingsArea;
		/// <summary>
		/// The main constructor sets a 1x1 bitmap, so CopyFieldsTo has a bitmap to copy.
		/// </summary>
		private Bitmap	                            facadePicture;
		private FacadeWallInfoCollection            facadeWallInfos;
		/// <summary>
		/// The selected wall comes first, followed by the walls CollectWalls found, in the order it
		/// found them.
		/// </summary>
		private List<BaseWall>	                    walls;
		/// <summary>
		/// GUIDs of the walls in the order they are added to walls; CollectWalls fills both lists
		/// together.
		/// </summary>
		private List<Guid>	                        wallsAlreadyTaken;
		//--- constants ---
		private const int	                        DefaultValue = 0;

		//   C O N S T R U C T   &   D E S T R U C T O R   

		public FacadeProperties(BaseWall selectedBaseWall) {
			// Seeds CollectWalls; with a null wall both lists stay empty.
			selectedWall = selectedBaseWall;
			facadeArea = 0.0;
			openingsArea = 0.0;
			walls = new List<BaseWall>();
			wallsAlreadyTaken = new List<Guid>();
			facadeWallInfos = new FacadeWallInfoCollection();
			facadePicture = new Bitmap(1, 1);
			// Runs last because it appends to the lists created above.
			CollectWalls();
		}

		/// <summary>
		/// Used by Clone; selectedWall is readonly and is not copied, so the copy keeps it null.
		/// </summary>
		public FacadeProperties(FacadeProperties source) {
			if (source == null) {
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TemplateProperties' object using a null reference.");
			}
			source.CopyFieldsTo(this);
		}

		protected FacadeProperties(SerializationInfo info, StreamingContext context) {
		}

		//   P R O P E R T I E S

		public List<BaseWall> Walls {
			get { return walls; }
			set { walls = value; }
		}

		public FacadeWallInfoCollection FacadeWallInfos {
			get { return facadeWallInfos; }
			set { facadeWallInfos = value; }
		}

		public double FacadeArea {
			get { return facadeArea; }
			set { facadeArea = value; }
		}

		public Bitmap FacadePicture {
			get { return facadePicture; }
			set { facadePicture = value; }
		}

		public double OpeningsArea {
			get { return openingsArea; }
			set { openingsArea = value; }
		}

		public List<Guid> WallsAlreadyTaken {
			get { return wallsAlreadyTaken; }
			set { wallsAlreadyTaken = value; }
		}

		//   M E T H O D S

		public override void CopyValuesTo(CyDialogData destination) {
			//--- check params ---
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			//--- copying to same object ?? ---
			if (destination == this) {
				// Copying onto itself would only swap each list for a copy of itself, so it
				// returns early.
				return;
			}
			//--- check destination tyle ---
			FacadeProperties dp = destination as FacadeProperties;
			if (dp == null) {
				throw new BaseArgumentException("Parameter 'destination' is not of type 'TemplateProperties'.");
			}
			// The destination gets new list, bitmap and wall info instances.
			CopyFieldsTo(dp);
		}

		/// <summary>
		/// The page holds a reference to this instance rather than a copy. It goes under the parent
		/// node when one is given, else at the top level of the container. Returns false only for
		/// null args.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args) {
			//--- check params ---
			if (args == null) {
				return false;
			}
			//--- add page ---
			FacadePropertiesPage page = new FacadePropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgQuantities32");
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(page);
			}
			else {
				args.PageContainer.PageNodes.Add(page);
			}
			return true;
		}
		
		public override object Clone() {
			return  new FacadeProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context) {

		}

		/// <summary>
		/// Works in two passes: same-story walls need a matching plane and a shared adjacent-story
		/// wall, other-story walls only need GetCollection's checks.
		/// </summary>
		private void CollectWalls() {
			BaseWall baseWall = selectedWall;
			if (baseWall != null) {
				walls.Add(baseWall);
				wallsAlreadyTaken.Add(baseWall.ObjectGuid);
				// Without an environment only the selected wall stays in the lists.
				BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
				if (environment == null) {
					return;
				}
				// This story query also returns the selected wall, which the GUID check below
				// skips.
				var allWalls = environment.GetObjects(ObjectSearchScope.Building, baseWall.ParentStory, typeof(BaseWall)).OfType<BaseWall>();


				foreach (var curWall in allWalls) {
					if (baseWall.ObjectGuid != curWall.ObjectGuid) {
						// Builds a vertical plane from the centre line's two ends and a point 2
						// units above its start.
						var plg1 = new Plane(baseWall.CenterLine.p1, baseWall.CenterLine.p2, baseWall.CenterLine.p1 + Vector3.unitZ * 2);
						var plg2 = new Plane(curWall.CenterLine.p1, curWall.CenterLine.p2, curWall.CenterLine.p1 + Vector3.unitZ * 2);
						// Plane comparison includes orientation, so an inverted copy lets walls
						// drawn in the opposite direction match too.
						var plg2i = new Plane(plg2);
						plg2i.Invert();
						if (plg1.EqualsEx(plg2, 0.001) || plg1.EqualsEx(plg2i, 0.001)) {
							// A coplanar wall on the same story is added only if it shares at
							// least one adjacent-story wall with the selected wall.
							if (CheckHeightWalls(baseWall, curWall)) {
								walls.Add(curWall);
								wallsAlreadyTaken.Add(curWall.ObjectGuid);
							}
						}
					}

				}


				// Every other story of the building is searched, and each wall GetCollection
				// returns is added with its GUID.
				foreach (BStory story in baseWall.ParentStory.Building.Stories.Cast<BStory>().Where(story => baseWall.ParentStory != story)) {
					List<BaseWall> wallList = GetCollection(baseWall, story);
					walls.AddRange(wallList);
					foreach (var b in wallList) {
						wallsAlreadyTaken.Add(b.ObjectGuid);
					}
				}
			}
		}

		/// <summary>
		/// Lists, bitmap and wall info collection are copied into new instances, but the BaseWall
		/// objects inside the lists are the same objects.
		/// </summary>
		private void CopyFieldsTo(FacadeProperties dp) {
			dp.facadeArea = facadeArea;
			dp.openingsArea = openingsArea;
			dp.facadePicture = new Bitmap(facadePicture);
			dp.walls = new List<BaseWall>(walls);
			dp.wallsAlreadyTaken = new List<Guid>(wallsAlreadyTaken);
			dp.facadeWallInfos = new FacadeWallInfoCollection(facadeWallInfos);
		}

		/// <summary>
		/// Filters in two steps: a top-view bounding box test, then the same vertical centre-line
		/// plane test CollectWalls uses, in either direction. With no walls on the story it returns
		/// an empty list.
		/// </summary>
		private static List<BaseWall> GetCollection(BaseWall baseWall, BStory ownerStory) {
			BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
			if (environment == null) {
				return null;
			}
			BaseObjectCollList collection = environment.GetObjects(ObjectSearchScope.Building, ownerStory, typeof(BaseWall));
			if ((collection == null) || collection.Count == 0) {
				return new List<BaseWall>();
			}

			var possibleConnections = new List<BaseWall>();

			var bBox = baseWall.TopViewEdges.GetBBox();
			foreach (var curAEcElement in collection.OfType<BaseWall>()) {
				var element = curAEcElement;
				var elementBBox = element.TopViewEdges.GetBBox();
				// Containment and intersection are tested both ways round, so touching,
				// overlapping or nested boxes all pass.
				if (bBox.IsInside(elementBBox) || elementBBox.IsInside(bBox) || bBox.Intersect(elementBBox) ||
				    elementBBox.Intersect(bBox)) {
					possibleConnections.Add(curAEcElement);
				}
			}

			var possibleConnections2 = new List<BaseWall>();

			foreach (var possibleConnection in possibleConnections) {
				var plg1 = new Plane(possibleConnection.CenterLine.p1, possibleConnection.CenterLine.p2, possibleConnection.CenterLine.p1 + Vector3.unitZ * 2);
				var plg2 = new Plane(baseWall.CenterLine.p1, baseWall.CenterLine.p2, baseWall.CenterLine.p1 + Vector3.unitZ * 2);
				var plg2i = new Plane(plg2);
				plg2i.Invert();
				if (plg1.EqualsEx(plg2, 0.001) || plg1.EqualsEx(plg2i, 0.001)) {
					possibleConnections2.Add(possibleConnection);
				}


			}

			return possibleConnections2;
		}

		/// <summary>
		/// Takes the rotation from the first North arrow on the active document's foil shell that
		/// has NorthArrowProperties. With none, FirstOrDefault yields 0. CalculateDirection treats
		/// the value as radians.
		/// </summary>
		private static double GetNorthRotation() {

			return
				((BGroup) Application.ActiveDocument.FoilShell)
                    .BaseObjectList.OfType<BNorthArrow>().Select(northArrow => ((BaseObject) northArrow).
                          Properties.GetTypedObject(typeof (NorthArrowProperties)))
					.OfType<NorthArrowProperties>()
					.Select(northArrowProperty => northArrowProperty.Rotation)
					.FirstOrDefault();
		}

		/// <summary>
		/// Rounds the angle to the nearest 45 degree step and maps it to a direction label. For
		/// example 100 gives 100/45 = 2 and 100%45 = 10 &lt; 22.5, so 90 and East. 113 gives
		/// remainder 23, so 135 and North-East.
		/// </summary>
		private static string GetFacadeTextByStepAngle(double point) {
			// Convert.ToInt32 rounds to the nearest integer, and the integer division below then
			// truncates.
			var angle = Convert.ToInt32(point);
			var quarterAngle = angle/45;
		    double returnAngle = angle%45 < 22.5
		        ? quarterAngle*45
		        : (quarterAngle + 1)*45;


			switch (Convert.ToInt32(returnAngle)) {
				case 0:
				// 359 rounds up to 360, so 360 is labelled South like 0.
				case 360:
					return String.Format("{0}-{1}", Strings.strSouth, Strings.strFacade);
				case 45:
					return String.Format("{0}-{1}", Strings.strSouthEast, Strings.strFacade);
				case 90:
					return String.Format("{0}-{1}", Strings.strEast, Strings.strFacade);
				case 135:
					return String.Format("{0}-{1}", Strings.strNorthEast, Strings.strFacade);
				case 180:
					return String.Format("{0}-{1}", Strings.strNorth, Strings.strFacade);
				case 225:
					return String.Format("{0}-{1}", Strings.strNorthWest, Strings.strFacade);
				case 270:
					return String.Format("{0}-{1}", Strings.strWest, Strings.strFacade);
				case 315:
					return String.Format("{0}-{1}", Strings.strSouthWest, Strings.strFacade);
				default:
					// Any step outside the cases above gives an empty name.
					return string.Empty;
			}
		}


		/// <summary>
		/// Converts the side normal's angle to degrees, adds 90 and the North arrow rotation, then
		/// wraps the result by one turn. For example -30 becomes 330, which
		/// GetFacadeTextByStepAngle rounds to 315, South-West.
		/// </summary>
		private static string CalculateDirection(Vector3 v) {
		    var radAngle = v.Angle;
		    var degAngle = Util.RadiansToDegrees(radAngle);

		    degAngle += 90 + Util.RadiansToDegrees(GetNorthRotation());
		    if (degAngle < 0) {
		        degAngle += 360;
		    }
		    if (degAngle > 360) {
		        degAngle -= 360;
		    }


			return GetFacadeTextByStepAngle(degAngle);

		}

		/// <summary>
		/// Gathers the walls reported on adjacent stories for both walls, calling with true and
		/// with false for the second argument. It returns true when any wall appears in both lists,
		/// and false when either list is empty.
		/// </summary>
		private static bool CheckHeightWalls(BaseWall baseWall, BaseWall curWall) {
			var possibleConnections = new List<BaseWall>();
			var possibleConnections2 = new List<BaseWall>();
			var list = baseWall.GetWallsFromAdjacentStory((BaseOpening)null, true, true);
				// A null list is skipped, so a wall with nothing on adjacent stories adds nothing.
				if (list != null) {
					possibleConnections.AddRange(list.ToArray());
				}
				list = baseWall.GetWallsFromAdjacentStory((BaseOpening)null, false, true);
				if (list != null) {
					possibleConnections.AddRange(list.ToArray());
				}


				list = curWall.GetWallsFromAdjacentStory((BaseOpening)null, true, true);
				if (list != null) {
					possibleConnections2.AddRange(list.ToArray());
				}
				list = curWall.GetWallsFromAdjacentStory((BaseOpening)null, false, true);
				if (list != null) {
					possibleConnections2.AddRange(list.ToArray());
				}



				var result = possibleConnections.Any(possibleConnections2.Contains);
			return result;
		}

		//--- interface methods ---

		public List<FrontViewDisplayItem> GetDisplayList() {
			// The totals and the wall info list are cleared first, so repeated calls do not add to
			// the values from earlier calls.
			var facadeDisplayList = new List<FrontViewDisplayItem>();
			facadeArea = 0.0;
			openingsArea = 0.0;
			facadeWallInfos.FacadeWallInfos.Clear();
		    // Becomes true once the facade name has been taken from the first wall that has a
		    // usable side.
		    bool nameNotSet = false;
		    // Taken from the first usable side. The sides of later walls are measured against it.
		    Plane facadePlane = null;
			
			foreach (BaseWall curWall in walls) {
				WallSide mySide = null;
				// Skips sides without segments. Takes the first side that is outside or that mixes
				// inside and outside segments.
				foreach (WallSide curSide in curWall.WallSides.OfType<WallSide>()) {
					if (curSide.Segments.Count > 0) {
						if (curSide.IsOutside()) {
							mySide = curSide;
							break;
						}

						bool hasInsideSegment = false;
						bool hasOutsideSegment = false;
						foreach (WallSegment seg in curSide.Segments) {
							if (seg.IsInside) {
								hasInsideSegment = true;
							}
							else {
								hasOutsideSegment = true;
							}
						}

						if (hasInsideSegment && hasOutsideSegment) {
							mySide = curSide;
							break;
						}

					}
				}


				//--- check if this side has any valid segments, i.e. the side is visible (not hidden) ---
				if (mySide != null) {
					// The same normal names the facade and orients the planes below.
					var normalVector = mySide.GetNormal();
                    if (!nameNotSet) {
						// determine orientation of the facade - use first wall as an indicator
						facadeWallInfos.FacadeName = CalculateDirection(normalVector);
						nameNotSet = true;

					}

                    
					bool isInAnotherPlane = false;
					if (facadePlane == (Plane)null) {
						facadePlane = new Plane(normalVector, new Vector3(mySide.FirstSegment.p1));
					}
					else {
						var actualPlane = new Plane(normalVector, new Vector3(mySide.FirstSegment.p1));
						// A side whose plane lies more than 0.001 from the facade plane selects
						// the other flag pair for GetWallSideFacePolys.
						if (Math.Abs(facadePlane.GetDistance(actualPlane.GetPointInPlane())) > 0.001) {
							isInAnotherPlane = true;
						}


					}
					// GetWallSideFacePolys needs the side's position in WallSides, so the loop
					// counts every object in the collection, not only WallSide ones.
					int index = -1;
					bool mySideFound = false;

					//--- get index of side in curWall.WallSides ---
					foreach (object curObject in curWall.WallSides) {
						++index;
						if (curObject == mySide) {
							mySideFound = true;
							break;
						}
					}

					//--- make sure that side has been found in 'curWall.WallSides' ---
					if (mySideFound) {
						
						double openingswidth;
						// When IsOpeningDisregarded is false, only openings whose Outside-contour
						// area exceeds DisregardedOpeningSize count, each with its Outer-contour
						// area. Otherwise every door, window, window construction, cut-out and
						// hole counts.
						if (!QuantitySurvey.PrintSelection.IsOpeningDisregarded) {
							openingswidth =
								curWall.Children.OfType<BaseDoor>()
									.Where(door => door.GetArea(BaseOpening.OpeningContourType.Outside) > QuantitySurvey.PrintSelection.DisregardedOpeningSize)
									.Sum(door => door.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth +=
								curWall.Children.OfType<BaseWindow>()
									.Where(window => window.GetArea(BaseOpening.OpeningContourType.Outside) > QuantitySurvey.PrintSelection.DisregardedOpeningSize)
									.Sum(window => window.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth +=
								curWall.Children.OfType<BaseWindowConstruction>()
									.Where(
										windowConstruction =>
											windowConstruction.GetArea(BaseOpening.OpeningContourType.Outside) > QuantitySurvey.PrintSelection.DisregardedOpeningSize)
									.Sum(windowConstruction => windowConstruction.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth +=
								curWall.Children.OfType<BaseCutOut>()
									.Where(cutOut => cutOut.GetArea(BaseOpening.OpeningContourType.Outside) > QuantitySurvey.PrintSelection.DisregardedOpeningSize)
									.Sum(cutOut => cutOut.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth +=
								curWall.Children.OfType<BaseHole>()
									.Where(hole => hole.GetArea(BaseOpening.OpeningContourType.Outside) > QuantitySurvey.PrintSelection.DisregardedOpeningSize)
									.Sum(hole => hole.GetArea(BaseOpening.OpeningContourType.Outer));
						}
						else {
							openingswidth = curWall.Children.OfType<BaseDoor>().Sum(door => door.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth += curWall.Children.OfType<BaseWindow>().Sum(window => window.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth += curWall.Children.OfType<BaseWindowConstruction>().Sum(
								windowConstruction => windowConstruction.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth += curWall.Children.OfType<BaseCutOut>().Sum(cutOut => cutOut.GetArea(BaseOpening.OpeningContourType.Outer));
							openingswidth += curWall.Children.OfType<BaseHole>().Sum(hole => hole.GetArea(BaseOpening.OpeningContourType.Outer));
						}

						// Added for the whole wall, even if none of its polygons pass the plane
						// test below.
						openingsArea += openingswidth;


						var facadePolys = isInAnotherPlane
							? curWall.GetWallSideFacePolys(index, 0, true, false)
							: curWall.GetWallSideFacePolys(index, 0, false, true);

                        var normPoly3 = new Poly3ExList();
						foreach (Poly3Ex poly in facadePolys) {
							// Only polygons whose first contour lies in the facade plane are used,
							// with the normal and D each within 0.001.
							Plane polyPlane = poly.Contours[0].GetPolygonPlane();
							if (polyPlane.Normal.NearEqual(facadePlane.Normal, 0.001) &&
								Util.NearEqual(polyPlane.D, facadePlane.D, 0.001)) {
								// Turns the polygon about Z by an angle derived from the facade
								// normal, then 90 degrees about X. The later Poly2 projection
								// along Z then keeps its X and Y, and Length and Height are taken
								// from those extents.
								var angle = -Util.RadiansToDegrees(new Vector2(facadePlane.Normal).Angle) - 90;
								poly.Rotate(new Vector3(), Vector3.unitZ, -Util.DegreesToRadians(angle));
								poly.Rotate(new Vector3(), Vector3.unitX, Util.DegreesToRadians(90));
								normPoly3.Add(poly);
								var fwi = new FacadeWallInfo();
								fwi.Name = curWall.ItemDescription;
								fwi.Length = poly.Contours[0].GetPointMax(Util.AxisType.X).x -
								             poly.Contours[0].GetPointMin(Util.AxisType.X).x;
								fwi.Height = poly.Contours[0].GetPointMax(Util.AxisType.Y).y -
								             poly.Contours[0].GetPointMin(Util.AxisType.Y).y;
								// Adds the Outer areas of doors whose Level matches their parent's
								// Level within 0.00001 to the contour area.
								var fullArea = poly.Contours[0].Area +
								               curWall.Children.OfType<BaseDoor>()
								                   .Where(
								                       door => Math.Abs(door.Level - door.Parent.Level) < 0.00001)
								                   .Sum(door => door.GetArea(BaseOpening.OpeningContourType.Outer));
								// Subtracts the whole wall's opening total found above.
								fwi.Area = fullArea - openingswidth;
								fwi.FullArea = fullArea;
								facadeWallInfos.FacadeWallInfos.Add(fwi);
								// Both totals accumulate over the walls of this call and are reset
								// at its start together with the wall info list.
								facadeArea += fullArea;
							}
						}


						// The first contour of each polygon is filled with the selected FillColor.
						// Every further contour is filled white.
						for (var i = 0; i < normPoly3.Count; i++) {
							var nPoly = normPoly3[i];
							for (var j = 0; j < nPoly.Contours.Count; j++) {
								var v2Pgon = j == 0
									? new V2DPolygon(new Poly2(nPoly.Contours[0], Util.AxisType.Z), new HatchFillProperties(Torvolio.CyGUI.Drawing.FillStyle.FromProperties,
										QuantitySurvey.PrintSelection.FillColor), new Torvolio.CyGUI.Drawing.LineProperties(),
										V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Selectable)
									: new V2DPolygon(new Poly2(nPoly.Contours[j], Util.AxisType.Z), new HatchFillProperties(Torvolio.CyGUI.Drawing.FillStyle.FromProperties,
										Color.White), new Torvolio.CyGUI.Drawing.LineProperties(),
										V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Selectable);
								// Every item is created with the same false flag.
								facadeDisplayList.Add(new FrontViewDisplayItem(v2Pgon, false));
							}
						}

					}
				}
			}
			return facadeDisplayList;
		}


	}
}
