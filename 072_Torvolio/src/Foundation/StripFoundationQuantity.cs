/*
 * Computes and reports quantities for a strip foundation: axis length, the areas of its left and
 * right sides, its volume and a per-layer breakdown of material and volume. GetQuantities drives
 * the work. It fills the length, height and depth values, writes display lines through
 * AppendElementInfo, then hands the foundation to AppendLayerInfo, which rebuilds LayerInfo.
 * CreateElementInfo later turns the stored values and LayerInfo into one flat export row, so that
 * row reflects the most recent GetQuantities call. AppendLayerInfo and CalculateLayeredVolume
 * apply the same per-layer volume rule, one for display lines and one for a total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PlugIns.QuantitySurvey.Resources;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
	/// <summary>
	/// StripFoundationQuantity defines a StripFoundation-quantity element
	/// </summary>
	class StripFoundationQuantity: QuantityElement, IQuantityNode
	{
		/// <summary>
		/// Foundation and wall refer to the same object passed to the second constructor; the
		/// parameterless constructor leaves both null, because Foundation has no value yet when it
		/// is copied into wall.
		/// </summary>
		internal readonly BaseStripFoundation Foundation;
		private readonly BaseStripFoundation wall;

		/// <summary>
		/// Flat feature list for all layers, eight entries per layer, each group starting with the
		/// marker "stripFoundationLayer"; AppendLayerInfo rebuilds it and CreateElementInfo appends
		/// it after the element's own columns.
		/// </summary>
		internal AnyBaseInformation LayerInfo = new AnyBaseInformation();
		internal string Description = string.Empty;
		/// <summary>
		/// TypeLabel and ElementTitle are set by GetQuantities and stay empty until then.
		/// </summary>
		internal string TypeLabel = string.Empty;
		internal string ElementTitle = string.Empty;
		/// <summary>
		/// Constructor
		/// </summary>
		public StripFoundationQuantity()
			: base(typeof(BaseStripFoundation), typeof(BStory))
		{
			name = Torvolio.CaltaRa.ResourceHelper.GetString("strFoundationSingular");
			wall = Foundation;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="stripFoundation">the StripFoundation</param>
		public StripFoundationQuantity(BaseStripFoundation stripFoundation)
			: base(typeof(BaseStripFoundation), typeof(BStory))
		{
			Foundation = stripFoundation;
			name = Torvolio.CaltaRa.ResourceHelper.GetString("strFoundationSingular");
			wall = stripFoundation;
		}

		/// <summary>
		/// Label for the area in the view
		/// </summary>
		public override string AreaExpression
		{
			get
			{
				return ResourceHelper.GetString("strSideArea");
			}
		}

		/// <summary>
		/// Label for the length in the view
		/// </summary>
		public override string LengthExpression
		{
			get
			{
				return ResourceHelper.GetString("strAxisLength");
			}
		}

		/// <summary>
		/// Label for the depth in the view
		/// </summary>
		public override string DepthExpression
		{
			get
			{
				return ResourceHelper.GetString("strThickness");
			}
		}

		/// <summary>
		/// Method to get the quantities of the element
		/// </summary>
		/// <param name="element">the element</param>
		public override void GetQuantities(IBaseObject element)
		{
			// Anything other than a strip foundation is ignored, leaving earlier values and
			// LayerInfo unchanged.
			var foundation = element as BaseStripFoundation;
			if (foundation == null)
				return;

			base.GetQuantities(element);
			length = foundation.Length;
			height = foundation.Height;
			depth = foundation.Thickness;
			var description = "";
			// Building and story names are appended only when the element's foil is a BFoilAEC;
			// otherwise the title has no location suffix.
			var foil = element.Foil as BFoilAEC;
			if (foil != null)
				description = ", " + foil.Story.Building.Props.ObjectName + ", " + foil.Story.Props.ObjectName;
			TypeLabel = Torvolio.CaltaRa.ResourceHelper.GetString("strFoundationSingular");
			// Index of this foundation in the survey-wide ElementGuidList; when no entry matches
			// the GUID the null-conditional yields null and only a space is added, giving for
			// example name + " 3" + ", House, Ground floor".
			var description2 = " " +
				Torvolio.PlugIns.QuantitySurvey.QuantitySurvey.ElementGuidList.Find(k => k.Guid == foundation.ObjectGuid)?.Index;
			ElementTitle = name + description2 + description;
			AppendElementInfo("", ResourceHelper.GetString("strAxisLength") + " " + CreateUnitFromValue(foundation.Length, UnitType.utLength, AddUnit));

			// Seitenflächen
			double sides = 0.0;
			// Only left and right faces with at least one segment count toward the side area;
			// faces at other locations are skipped.
			foreach (WallSide wallSide in foundation.WallSides)
			{
				if (wallSide.Location == WallFaceLocation.Right || wallSide.Location == WallFaceLocation.Left)
				{
					if (wallSide.Segments.Count > 0)
					{

						// Side width is the straight distance from the first segment's start to
						// the last segment's end, so a bent side is measured by its chord, not
						// along its segments.
						Line2 line2 = new Line2();
						if (wallSide.FirstSegment != null)
						{
							line2.p1 = wallSide.FirstSegment.p1;
							line2.p2 = wallSide.FirstSegment.p2;
						}
						if (wallSide.LastSegment != null) line2.p2 = wallSide.LastSegment.p2;
						double wallSideWidth = line2.Length;

						// MinValue marks that no room-facing segment has been seen yet; it drives
						// the inner-side fallback below.
						double wallSideHeight = double.MinValue;
						double wallSideArea = 0.0;
						bool isOuter = wallSide.IsOutside();
						if (!isOuter)
						{
							foreach (WallSegment wallSegment in wallSide.Segments)
							{
								// Segments facing a room are measured with the first flag set to
								// true, and they alone supply the side height, the largest
								// vertical extent of their face polygons.
								if (wallSegment.Reference is BRoom)
								{
									Poly3Ex facePoly = foundation.GetWallSegmentFacePoly(wallSegment, true, false);
									if (facePoly != null)
									{
										wallSideArea += facePoly.Area;
										// Only the first polygon's points are used for height, and
										// zValues is lazy, so it is enumerated twice. The sentinel
										// added to each sequence keeps Min and Max from throwing
										// on an empty point list, and the resulting negative
										// height never replaces the maximum.
										var zValues = facePoly[0].Points.Cast<Vector3>().Select(k => k.z);
										double minZ = zValues.Concat(new[] { double.MaxValue }).Min();
										double segmentHeight = zValues.Concat(new[] { double.MinValue }).Max() - minZ;
										if (wallSideHeight < segmentHeight)
											wallSideHeight = segmentHeight;
									}
								}
								else
								{
									Poly3Ex facePoly = foundation.GetWallSegmentFacePoly(wallSegment, false, false);
									if (facePoly != null)
										wallSideArea += facePoly.Area;
								}
							}
						}
						else
						{
							// Outer sides sum every segment's face area with both flags false and
							// compute no height; the foundation height is shown for them instead.
							foreach (WallSegment wallSegment in wallSide.Segments)
							{
								Poly3Ex facePoly = foundation.GetWallSegmentFacePoly(wallSegment, false, false);
								if (facePoly != null)
									wallSideArea += facePoly.Area;
							}
						}

						string s = wallSide.Location == WallFaceLocation.Right ? ResourceHelper.GetString("strSideRight")
							: ResourceHelper.GetString("strSideLeft");
						AppendElementInfo("", s + " " + CreateUnitFromValue(wallSideWidth, UnitType.utLength, AddUnit));
						// Opening area is the sum of height times width over BaseWindow and
						// BaseWindowConstruction children. It is recomputed with the same total
						// for each side and only enters the inner-side estimate.
						var openings = (from child in foundation.Children.OfType<BaseWindow>()
														select child.Height * child.Width).Sum();
						openings = openings + (from child in foundation.Children.OfType<BaseWindowConstruction>()
																		 select child.Height * child.Width).Sum();
						if (isOuter)
						{
							AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(wallSideArea, UnitType.utAreaOrDimension, AddUnit));
							AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(height, UnitType.utLength, AddUnit));
						}
						else
						{
							// Example: width 5.0, room-facing height 0.8 and no openings give 4.0,
							// so the measured height is shown and the summed face area is kept.
							double tempArea = wallSideWidth * wallSideHeight - openings;
							// A non-positive result, such as when no room-facing height was found,
							// falls back to the foundation height; that estimate is used only when
							// no segment face area was summed.
							if (tempArea <= 0.0)
							{
								tempArea = wallSideWidth * height - openings;
								AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(wallSideArea, UnitType.utAreaOrDimension, AddUnit));
								AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(height, UnitType.utLength, AddUnit));
								if (wallSideArea <= 0.0)
									wallSideArea = tempArea;
							}
							else
							{
								AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(wallSideArea, UnitType.utAreaOrDimension, AddUnit));
								AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(wallSideHeight, UnitType.utLength, AddUnit));
							}
						}
						// Inner sides in the fallback case count the face areas, or the
						// width-times-height estimate when there are none.
						sides += wallSideArea;
					}
				}
			}

			// Total of the left and right side areas, labelled with AreaExpression.
			AppendElementInfo(AreaExpression, CreateUnitFromValue(sides, UnitType.utAreaOrDimension, AddUnit));
			// The layered sum is reported only when it is larger than foundation.GetVolume();
			// otherwise the volume value already held is shown.
			double foundationVolume55 = CalculateLayeredVolume(foundation);
			AppendElementInfo(ResourceHelper.GetString("strVolume"), CreateUnitFromValue(foundationVolume55 > foundation.GetVolume() ? foundationVolume55 : volume, UnitType.utVolume, AddUnit));
			AppendLayerInfo(foundation);
		}

		/// <summary>
		/// Method create element info for the detaillist
		/// </summary>
		/// <param name="detInfList">the list of detail infos</param>
		public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
		{
			// Column order: type name, title, type label, length, height, depth, area, volume,
			// then every layer's features from the last AppendLayerInfo call.
			var baseInformation = new AnyBaseInformation();
			baseInformation.FeatureList.Add(base.Type.Name);
			baseInformation.FeatureList.Add(ElementTitle);
			baseInformation.FeatureList.Add(TypeLabel);
			baseInformation.FeatureList.Add(CreateUnitFromValue(length, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(height, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(depth, UnitType.utLength, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(area, UnitType.utAreaOrDimension, AddUnit));
			baseInformation.FeatureList.Add(CreateUnitFromValue(volume, UnitType.utVolume, AddUnit));
			baseInformation.FeatureList.AddRange(LayerInfo.FeatureList);
			detInfList.Add(baseInformation);
		}

		/// <summary>
		/// Get the wanted side area
		/// </summary>
		/// <param name="areaType">the type</param>
		/// <returns>the area</returns>
		public double GetArea(WallAreaType areaType)
		{
			return 0.0;
		}

		/// <summary>
		/// Method to collect the informations regarding the layers of the side
		/// </summary>
		/// <param name="side">the side</param>
		internal void AppendLayerInfo(BaseWall side)
		{
			var layerCount = side.LayoutProps.Layers.Count;
			// The item description is added to showElementInfoList before the layer check, so it
			// is listed even when there are no layers.
			showElementInfoList.Add(side.ItemDescription);
			if (layerCount <= 0)
			{
				// Cleared here too, so the export row does not carry the previous foundation's layers.
				LayerInfo.FeatureList.Clear();
				return;
			}
			List<double> layerWidths = new List<double>();
			for (int i = 0; i < layerCount; i++)
			{
				// Faces 0 and 2 are read per layer, giving two entries per layer (0 for a missing
				// face). Layer i is at indices 2i and 2i+1.
				Poly3ExList polys = side.GetWallSideFacePolys(0, i, false, false);
				layerWidths.Add(polys != null ? polys.Area : 0.0);
				polys = side.GetWallSideFacePolys(2, i, false, false);
				layerWidths.Add(polys != null ? polys.Area : 0.0);
			}
			AppendElementInfo(ResourceHelper.GetString("strMaterial"), "");
			LayerInfo.FeatureList.Clear();
			for (int i = 0; i < layerCount; i++)
			{
				AnyBaseInformation foundationLayerInfo = new AnyBaseInformation();
				BaseLayer layer = side.LayoutProps.Layers[i];
				IAECMaterial mat = side.LayoutProps.Layers[i].Material;
				double width = side.LayoutProps.Layers[i].Width;
				// The first layer, and a lone single layer, take the element's whole volume; later
				// layers use the mean of their two face areas times the layer width. Example: face
				// areas 2.0 and 3.0 with width 0.2 give (2.0 + 3.0) × 0.5 × 0.2 = 0.5.
				double vol = side.GetVolume(new object[0]);
				if (layerCount != 1 && i > 0)
				{
					int ii = 2 * i;
					int ii2 = ii + 1;
					vol = (layerWidths[ii] + layerWidths[ii2]) * 0.5 * width;
					// When both faces of a layer measure zero, the first layer's face areas stand
					// in, so the layer still gets a volume scaled by its own width.
					if (vol == 0.0)
					{
						vol = layerWidths[0] + layerWidths[1];
						vol *= 0.5 * width;
					}
				}
				// Label reads as layer / material (thickness = … / volume = …).
				string label = layer.Name + " / ";
				label += mat.Name;
				label = label + " (" + ResourceHelper.GetString("strThickness") + " = " + CreateUnitFromValue(width, UnitType.utLength, AddUnit);
				label += " / ";
				label = label + ResourceHelper.GetString("strVolume") + " = " + CreateUnitFromValue(vol, UnitType.utVolume, AddUnit);
				label += ")";
				AppendElementInfo("", label);
				foundationLayerInfo.FeatureList.Add("stripFoundationLayer");
				foundationLayerInfo.FeatureList.Add(layer.Name);
				foundationLayerInfo.FeatureList.Add(mat.Name);
				// Length, height and area are the element's values, repeated in every layer's
				// entry; only name, material, width and volume differ per layer.
				foundationLayerInfo.FeatureList.Add(CreateUnitFromValue(length, UnitType.utLength, AddUnit));
				foundationLayerInfo.FeatureList.Add(CreateUnitFromValue(height, UnitType.utLength, AddUnit));
				foundationLayerInfo.FeatureList.Add(CreateUnitFromValue(width, UnitType.utLength, AddUnit));
				foundationLayerInfo.FeatureList.Add(CreateUnitFromValue(area, UnitType.utAreaOrDimension, AddUnit));
				foundationLayerInfo.FeatureList.Add(CreateUnitFromValue(vol, UnitType.utVolume, AddUnit));
				LayerInfo.FeatureList.AddRange(foundationLayerInfo.FeatureList);
			}
		}

		/// <summary>
		/// Sums the per-layer volumes by the same rule as AppendLayerInfo without producing display
		/// lines; it returns 0 when there are no layers, and with one layer the result is the
		/// element's GetVolume value.
		/// </summary>
		internal double CalculateLayeredVolume(BaseWall side)
		{
			double sum = 0.0;
			int layerCount = side.LayoutProps.Layers.Count;
			if (layerCount <= 0) return sum;
			List<double> layerWidths = new List<double>();
			for (int i = 0; i < layerCount; i++)
			{
				Poly3ExList polys = side.GetWallSideFacePolys(0, i, false, false);
				layerWidths.Add(polys != null ? polys.Area : 0.0);
				polys = side.GetWallSideFacePolys(2, i, false, false);
				layerWidths.Add(polys != null ? polys.Area : 0.0);
			}
			for (int i = 0; i < layerCount; i++)
			{
				double width = side.LayoutProps.Layers[i].Width;
				double vol = side.GetVolume(new object[0]);
				if (layerCount != 1 && i > 0)
				{
					int ii = 2 * i;
					int ii2 = ii + 1;
					vol = (layerWidths[ii] + layerWidths[ii2]) * 0.5 * width;
					if (vol == 0.0)
					{
						vol = layerWidths[0] + layerWidths[1];
						vol *= 0.5 * width;
					}
				}
				sum += vol;
			}

			return sum;
		}

		public Vector3 GetDimensions()
		{
			// Returns length, thickness and height of the foundation given to the constructor, as
			// x, y and z.
			return new Vector3(wall.Length, wall.Thickness, wall.Height);
		}
	}
}
