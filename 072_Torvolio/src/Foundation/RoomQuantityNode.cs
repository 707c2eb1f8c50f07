/*
 * Computes and reports the quantities of one room. These are the building and story names, the
 * outline length and the net floor area. They also cover a ceiling area reduced by openings in the
 * story's ceiling, the volume, the volume of each floor layer and the area of each wall segment
 * bounding the room. GetQuantities fills the fields, appends display lines through
 * AppendElementInfo and collects a flat list of detail entries in exitDescription.
 * CreateElementInfo turns the state left by the last GetQuantities call into one row, so it must
 * run after GetQuantities for the same room.
 */
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.CyMath.Geo3D;
using System.Linq;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
	internal class RoomQuantityNode : QuantityNode, IQuantityNode
	{
		/// <summary>
		/// Ceiling area: starts equal to the net floor area, then has the opening areas found in
		/// the story ceiling subtracted.
		/// </summary>
		private double roomArea;
		private string layerName = string.Empty;
		private string roomName = string.Empty;
		private string storyName = string.Empty;
		private string buildingName = string.Empty;
		/// <summary>
		/// Flat list of detail entries appended to the row in CreateElementInfo: five per floor
		/// layer, then four per counted wall segment; cleared on every GetQuantities run that gets
		/// past the room check.
		/// </summary>
		private AnyBaseInformation exitDescription = new AnyBaseInformation();

		public RoomQuantityNode() : base(typeof(BRoom), typeof(BStory))
		{
			name = Torvolio.CaltaRa.ResourceHelper.GetString("strRoomSingular");
		}

		/// <summary>
		/// Uses the room's object name when the element is a room with properties; anything else
		/// falls back to the base naming.
		/// </summary>
		public override string GetName(Torvolio.CyCore.IBaseObject element)
		{
			BRoom bRoom = element as BRoom;
			if (bRoom == null || bRoom.Props == null)
			{
				return base.GetName(element);
			}
			return bRoom.Props.ObjectName;
		}

		public override string AreaExpression
		{
			get
			{
				return ResourceHelper.GetString("strFloorArea");
			}
		}

		public override void GetQuantities(Torvolio.CyCore.IBaseObject element)
		{
			BRoom bRoom = element as BRoom;
			if (bRoom == null)
			{
				return;
			}
			name = GetName(element);
            buildingName = bRoom.Building.Props.ObjectName;
            storyName = bRoom.Story.Props.ObjectName;
            roomName = name;
            length = bRoom.GetLength( );
            // A missing result leaves both area and the starting ceiling area at zero.
            var result = bRoom.GetAreaResult(BRoom.AreaType.Net);
            area = 0;
			if (result != null)
                area = result.Area;
			roomArea = area; //천장면적 = 바닥면적
            var ceiling = bRoom.Story.GetCeiling();
            if (ceiling != null)
            {
				// subtract opening areas
                Poly2Ex ceilPoly = null;
                // Every face of every ceiling solid whose plane normal nearly equals minus Z
                // replaces ceilPoly, so the last such downward face found is the one used.
                foreach (Solid itor in ceiling.Solids)
					foreach (var plane in itor.FacesPolys())
						if (plane.GetPolygonPlane().Normal.NearEqual(Vector3.unitZ.Inverted()))
							ceilPoly = new Poly2Ex(plane);
				// Contour 0 is taken as the outer boundary and each further contour as an opening;
				// a face with a single contour subtracts nothing.
				if (ceilPoly != null && ceilPoly.ContourCount > 1)
				{
					// An opening lying inside the room contour is subtracted whole; one that only
					// crosses it is clipped against the room contour, and the area of the first
					// resulting polygon is subtracted.
					for (int i = 1; i < ceilPoly.Contours.Count; ++i)
						if (ceilPoly.Contours[i].IsInside(bRoom.Contour))
							roomArea -= ceilPoly.Contours[i].Area;
						else
							if (ceilPoly.Contours[i].IsIntersecting(bRoom.Contour))
								{
								Line2List openings = new Line2List(ceilPoly.Contours[i].GetEdges());
								Poly2List list = bRoom.Contour.CreateClippedLines(openings, true).CreatePolygons(true, Util.WindingRule.None);
                                roomArea -= list[0].Area; 
								}
				}
			}
            volume = bRoom.GetVolume();
            height = bRoom.Story.Height;
            int layerCount = bRoom.Floor.Layout.Layers.Count;
            // With no floor layers the method stops here: the fields stay filled, but no info
            // lines, layer entries or wall entries are produced.
            if (layerCount <= 0)
            {
                exitDescription.FeatureList.Clear();
                return;
            }
            string roomLocation = roomName + " (" + buildingName + " / " + storyName + ")";
            AppendElementInfo(ResourceHelper.GetString("strIdentifier"), roomLocation);

            string strOutline = CreateUnitFromValue(length, UnitType.WORLD_UNIT_LENGTH, AddUnit);
            AppendElementInfo(ResourceHelper.GetString("strOutline"), strOutline);
            
            AppendAreaAndVolumeInfo(2);

            AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.Resources.Strings.strCeilingArea, CreateUnitFromValue(roomArea, UnitType.WORLD_UNIT_AREA, AddUnit));
            AppendElementInfo(bRoom.Floor.ItemDescription, string.Empty);
            AppendAreaAndVolumeInfo(1);
            exitDescription.FeatureList.Clear();
            for (int i = 0; i < layerCount; i++)
			{
				IAECMaterial material = bRoom.Floor.Layout.Layers[i].Material;
				double th = bRoom.Floor.Layout.Layers[i].Width;
				BaseLayer layer = bRoom.Floor.Layout.Layers[i];
				layerName = layer.Name;
				// This local hides the volume field; it is net floor area times layer width, e.g.
				// 20 m² and 0.05 m give 1.0 m³.
				double volume = area * th;
				AnyBaseInformation detailInfo = new AnyBaseInformation( );
				string layerInfo = layerName + " / " + material.Name;
				layerInfo = layerInfo + " (" + ResourceHelper.GetString("strThickness") + " = ";
				layerInfo += CreateUnitFromValue(th, UnitType.WORLD_UNIT_LENGTH, AddUnit);
				layerInfo += " / ";
				layerInfo = layerInfo + ResourceHelper.GetString("strVolume") + " = ";
				layerInfo = layerInfo + CreateUnitFromValue(volume, UnitType.WORLD_UNIT_VOLUME, AddUnit) + ")";
				AppendElementInfo("", layerInfo);
                // Five entries per layer: the fixed tag Floor, layer name, material name,
                // thickness and volume.
                detailInfo.FeatureList.Add("Floor");
                detailInfo.FeatureList.Add(layerName);
                detailInfo.FeatureList.Add(material.Name);
                detailInfo.FeatureList.Add(CreateUnitFromValue(th, UnitType.WORLD_UNIT_LENGTH, AddUnit));
                detailInfo.FeatureList.Add(CreateUnitFromValue(volume, UnitType.WORLD_UNIT_VOLUME, AddUnit));
                exitDescription.FeatureList.AddRange(detailInfo.FeatureList);
            }
            BaseObjectCollList walls = bRoom.GetWalls();

			double roomWallArea = 0;
            AppendElementInfo(ResourceHelper.GetString("strWalls"), "");
            var bWalls = walls.OfType<BaseWall>(); //일반, 복합벽체
            foreach (BaseWall var in bWalls)
			{
				// Walls are numbered by their position in the shared QuantitySurvey.WallGuidList
				// plus one; a wall missing from the list gets 0 and is skipped.
				int index = 1 + QuantitySurvey.WallGuidList.IndexOf(var.ObjectGuid);

				if (index < 1)
					continue;
				foreach (var seg in var.GetRoomSegments())	//segment area
				{
				    // Only segments referencing this room and having a positive area are listed
				    // and added to the total.
				    if (seg.Reference != bRoom)
                        continue;
				    double sarea = seg.GetArea(true, true);
				    if (sarea <= 0)
				        continue; // wall segment with no area
				    // This local hides the length field, which keeps the room outline.
				    double length = ((Line2)seg).Length;
				    roomWallArea += sarea;

				    string sName = string.Format(ResourceHelper.GetString("strWall"), index);
				    var detailInfo = new AnyBaseInformation();
				    detailInfo.FeatureList.Add(sName);
				    detailInfo.FeatureList.Add(CreateUnitFromValue(length, UnitType.WORLD_UNIT_LENGTH, AddUnit));
                    //Wall Height
				    Poly3Ex plane = var.GetWallSegmentFacePoly(seg, true, false);
				    // The MaxValue and MinValue sentinels keep Min and Max from throwing on an
				    // empty point list; maxZ ends up as the height span, e.g. points at z 0 and
				    // 2.8 give 2.8.
				    double minZ = plane[0].Points.Cast<Vector3>().Select(k => k.z).Concat(new[] {double.MaxValue}).Min();
				    double maxZ = plane[0].Points.Cast<Vector3>().Select(k => k.z).Concat(new[] {double.MinValue}).Max() - minZ;
				    detailInfo.FeatureList.Add(CreateUnitFromValue(maxZ, UnitType.WORLD_UNIT_LENGTH, AddUnit));

                    // Area
                    double area = seg.GetArea(true, true);
                    detailInfo.FeatureList.Add(CreateUnitFromValue(area, UnitType.WORLD_UNIT_AREA, AddUnit));

				    string segmentInfo = sName + ": ";
					segmentInfo = segmentInfo + ResourceHelper.GetString("strLength") + " ";
					segmentInfo += CreateUnitFromValue(length, UnitType.WORLD_UNIT_LENGTH, AddUnit);
					segmentInfo += " / ";
					segmentInfo = segmentInfo + ResourceHelper.GetString("strArea") + " ";
					segmentInfo += CreateUnitFromValue(area, UnitType.WORLD_UNIT_AREA, AddUnit);
					AppendElementInfo("", segmentInfo);
                    exitDescription.FeatureList.AddRange(detailInfo.FeatureList);
                }			
			}

			// The total line appears only when at least one counted segment had area.
			if (roomWallArea > 0)
			{
				string description = ResourceHelper.GetString("strTotalArea") + " ";
				description += CreateUnitFromValue(roomWallArea, UnitType.WORLD_UNIT_AREA, AddUnit);
				AppendElementInfo("", description);
			}
        }

		/// <summary>
		/// Row order: type name, location, height, net area, ceiling area, volume, then the layer
		/// and wall entries from the last GetQuantities call.
		/// </summary>
		public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
		{
            AnyBaseInformation anyInfo = new AnyBaseInformation();
            anyInfo.FeatureList.Add(this.Type.Name);
            string roomLocation = roomName + " (" + buildingName + " / " + storyName + ")";
            anyInfo.FeatureList.Add(roomLocation);
            anyInfo.FeatureList.Add(CreateUnitFromValue(height, UnitType.WORLD_UNIT_LENGTH, AddUnit));
            anyInfo.FeatureList.Add(CreateUnitFromValue(area, UnitType.WORLD_UNIT_AREA, AddUnit));
            anyInfo.FeatureList.Add(CreateUnitFromValue(roomArea, UnitType.WORLD_UNIT_AREA, AddUnit));
            anyInfo.FeatureList.Add(CreateUnitFromValue(volume, UnitType.WORLD_UNIT_VOLUME, AddUnit));
            anyInfo.FeatureList.AddRange(exitDescription.FeatureList);
            detInfList.Add(anyInfo);
		}
	}
}
