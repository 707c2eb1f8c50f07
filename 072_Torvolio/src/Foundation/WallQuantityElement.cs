using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PlugIns.QuantitySurvey.Resources;
using Math = System.Math;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
    /// <summary>
    /// Quantity node for one wall. It writes side lengths, side areas, heights, the volume and one
    /// block of eight features per layer, which the report splitter reads back by position.
    /// </summary>
    internal class WallQuantityElement : QuantityElement, IQuantityNode
    {

        #region variables

        /// <summary>
        /// Only the BaseWall constructor sets this field. The parameterless constructor leaves it
        /// null, so a node built that way has a null wall until something assigns one.
        /// </summary>
        internal readonly BaseWall Wall;
        readonly BaseWall wall;

        internal AnyBaseInformation LayerInfo = new AnyBaseInformation();
        internal string WallLabel = string.Empty;
        internal string WallTypeDescription = string.Empty; 
        internal string NumberedName = string.Empty; 

        #endregion

        #region constructors

        public WallQuantityElement()
          : base(typeof(BaseWall), typeof(BStory))
        {
            name = Torvolio.CaltaRa.ResourceHelper.GetString("strWallSingular");

            // Wall is still null here, so the private copy is null too. ElementName would then
            // throw on this instance.
            wall = Wall;
        }

        public WallQuantityElement(BaseWall wall)
          : base(typeof(BaseWall), typeof(BStory))
        {
            Wall = wall;
            name = Torvolio.CaltaRa.ResourceHelper.GetString("strWallSingular");

            this.wall = wall;
        }

        #endregion

        #region methods

        public override string AreaExpression 
        { 
            get 
            {
                return ResourceHelper.GetString("strSideArea"); 
            }
        }

        #region Quantities of Elements

        //Methode zum Bestimmen der Mengen
        public override void GetQuantities(IBaseObject element)
        {
            var wall = element as BaseWall;
            if (wall == null)
                return;

            //Get ElementInfoList Quantities
            base.GetQuantities(element);

            length = wall.Length;
            height = wall.Height;
            depth = wall.Thickness;
            WallTypeDescription = BaseWallProperties.GetTypeDescription((int)wall.Props.WallType);
            // The number is the wall's 1-based position in the survey's wall GUID list. A wall
            // missing from the list gets IndexOf -1, so it is labelled 0.
            NumberedName = name + " " + (1 + QuantitySurvey.WallGuidList.IndexOf(wall.ObjectGuid));
            int i = 1 + QuantitySurvey.WallGuidList.IndexOf(wall.ObjectGuid);
            WallLabel = string.Format(ResourceHelper.GetString("strWall"), i);
            
            AppendElementInfo(ResourceHelper.GetString("strIdentifier"), WallLabel);
            AppendElementInfo("", ResourceHelper.GetString("strAxisLength") + " " + CreateUnitFromValue(wall.Length, UnitType.Length, AddUnit));
            double fullWallArea = 0;
            // Only the long sides (right and left) count toward the side area; the end faces are skipped.
            foreach (WallSide wallSide in wall.WallSides)
            {
                //Nur wenn es sich um Außenwände handelt, die inneren Flächen werden hier nicht berücksichtigt
                if (!(wallSide.Location == WallFaceLocation.Right || wallSide.Location == WallFaceLocation.Left))
                    continue;   //innere Wände nicht berücksichtigen
                if (wallSide.Segments.Count > 0)
                {
                    //--- Die erste und letzte Wandsegmente bwz. die Line-Objekte der Segmente
                    //--- holen und eine neue Line2 mit den Endpunkten Line.Start vom ersten Segment
                    //--- bis zum Line.End des letzten Segments
                    Line2 WallLine = new Line2();
                    // The side line runs from the first segment's start to the last segment's end.
                    // With only a first segment it is that segment's own line.
                    if (wallSide.FirstSegment != null)
                    {
                        WallLine.p1 = wallSide.FirstSegment.p1;
                        WallLine.p2 = wallSide.FirstSegment.p2;
                    }
                    if (wallSide.LastSegment != null)
                    {
                        WallLine.p2 = wallSide.LastSegment.p2;
                    }

                    double length = WallLine.Length;
                    // This stays at double.MinValue if no segment faces a room. In that case
                    // length times this value is hugely negative, and the fallback branch below
                    // then takes over.
                    double maxWallHeight = double.MinValue;
                    double area = 0; //nettoSFWaende -> reduce

                    //Die Höhe ist die max Höhe von allen verschiedene Segmente, die eine verschiedene Höhe hätten. Z.B. Attika, Dachwand usw.
                    var isOutside = wallSide.IsOutside();
                    if (!isOutside)
                    {
                        foreach (var segment in wallSide.Segments)
                        {
                            var room = segment.Reference as BRoom;

                            if (room != null)
                            {
                                Poly3Ex wdPly = wall.GetWallSegmentFacePoly(segment, true, false);
                                if (wdPly != null)
                                {
                                    area += wdPly.Area;
                                    // Appending MaxValue and MinValue keeps Min and Max from
                                    // throwing on an empty point list. For a face with z from 0.0
                                    // to 2.8, maxZ is 2.8, which is the height span and not the
                                    // top level.
                                    double minZ = wdPly[0].Points.Cast<Vector3>().Select(x => x.z).Concat(new[] { double.MaxValue }).Min();
                                    double maxZ = wdPly[0].Points.Cast<Vector3>().Select(x => x.z).Concat(new[] { double.MinValue }).Max() - minZ;
                                    if (maxWallHeight < maxZ)
                                        maxWallHeight = maxZ;
                                }
                            }
                            else
                            {
                                Poly3Ex wdPly = wall.GetWallSegmentFacePoly(segment, false, false);
                                if (wdPly != null)
                                {
                                    area += wdPly.Area;
                                }
                            }
                        }
                    }
                    else
                    {
                        foreach (var segment in wallSide.Segments)
                        {
                            Poly3Ex wdPly = wall.GetWallSegmentFacePoly(segment, false, false);
                            if (wdPly != null)
                            {
                                area += wdPly.Area;
                            }
                        }
                    }

                    //"Außen" oder "Innen" entsprechend eintragen
                    var sideName = wallSide.Location == WallFaceLocation.Right ? ResourceHelper.GetString("strSideRight") : ResourceHelper.GetString("strSideLeft");
                    AppendElementInfo("", sideName + " " + CreateUnitFromValue(length, UnitType.Length, AddUnit));

                    // Netto Wandfläche - Fensterfläche
                    double openingArea = wall.Children.OfType<BaseWindow>().Sum(k => k.Height * k.Width) + wall.Children.OfType<BaseWindowConstruction>().Sum(k => k.Height * k.Width);

                    // Outside sides report the wall's own height. Other sides report the largest
                    // room-facing face span, when that gives a positive net area.
                    if (isOutside)
                    {
                        AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(area, UnitType.Area, AddUnit));
                        AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(height, UnitType.Length, AddUnit));
                    }
                    else
                    {
                        var nettoFlaecheVerlust = (length * maxWallHeight) - openingArea;
                        // A zero or negative net value means no usable room height was found. The
                        // wall height is used instead, and that net area is used only when no
                        // face area was summed.
                        if (nettoFlaecheVerlust <= 0)
                        {
                            nettoFlaecheVerlust = length * height - openingArea;
                            AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(area, UnitType.Area, AddUnit));
                            AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(height, UnitType.Length, AddUnit));
                            if (area <= 0)
                                area = nettoFlaecheVerlust;
                        }
                        else
                        {
                            AppendElementInfo("", "    " + Strings.strArea + " " + CreateUnitFromValue(area, UnitType.Area, AddUnit));
                            AppendElementInfo("", "    " + ResourceHelper.GetString("strHeight") + " " + CreateUnitFromValue(maxWallHeight, UnitType.Length, AddUnit));
                        }
                    }

                    fullWallArea += area;
                }
            }

            AppendElementInfo(AreaExpression, CreateUnitFromValue(fullWallArea, UnitType.Area, AddUnit));
            var vol = CalculateLayerVolume(wall);
            // The layered volume is reported only when it is larger than the wall's own volume.
            // Otherwise the base-class volume field is shown.
            AppendElementInfo(ResourceHelper.GetString("strVolume"), CreateUnitFromValue(vol > wall.GetVolume() ? vol : volume, UnitType.Volume, AddUnit));
            AppendLayerInfo(wall);
        }

        /// <summary>
        /// Sums a volume over all layers. Layer 0 always contributes the whole wall volume. Each
        /// later layer takes the mean of its pair of face areas times its width; a face that is
        /// missing counts as 0, so every layer keeps its pair.
        /// </summary>
        internal double CalculateLayerVolume(BaseWall wall)
        {
            double vol = 0;
            int layerCount = wall.LayoutProps.Layers.Count;
            // A wall with no layers gives a volume of 0.
            if (layerCount <= 0)
                return vol;

            List<double> polygonAreaCollection = new List<double>();
            for (int layerIdx = 0; layerIdx < layerCount; ++layerIdx)
            {
                //--- wallBottomFront
                Poly3ExList floorEdgePoly = wall.GetWallSideFacePolys(0, layerIdx, false, false);
                if (floorEdgePoly != null)
                {
                    polygonAreaCollection.Add(floorEdgePoly.Area);
                }
                else
                {
                    polygonAreaCollection.Add(0);
                }
                //--- wallBottomRear
                floorEdgePoly = wall.GetWallSideFacePolys(2, layerIdx, false, false);
                if (floorEdgePoly != null)
                {
                    polygonAreaCollection.Add(floorEdgePoly.Area);
                }
                else
                {
                    polygonAreaCollection.Add(0);
                }
            }

            for (int layerIdx = 0; layerIdx < layerCount; ++layerIdx)
            {
                double wallThick = wall.LayoutProps.Layers[layerIdx].Width;

                // Auf jeder Sicht die Fläche mit der Wandstärke multiplizieren und dann die einzelne        
                // Schicht-Volumen addieren -> ergibt das Layer-Volumen und dann alle Layer-Volumen aufaddieren.
                double layerVolume = wall.GetVolume();

                //Zwischendecken werden nur mit der Höhe berechnet, nicht der gesamte Achslänge. Ergo, werden Wände wo vielzählige teilweise Z.B.: 1,3 M hoch sind berechnet.
                if (layerCount != 1 && layerIdx > 0)
                {
                    // Each layer adds a front and a rear entry, so layer n sits at indexes 2n and
                    // 2n+1. For example, layer 2 uses entries 4 and 5.
                    int BotIdx1 = (2 * layerIdx);
                    int BotIdx2 = BotIdx1 + 1;
                    layerVolume = (polygonAreaCollection[BotIdx1] + polygonAreaCollection[BotIdx2]) * 0.5 * wallThick; //vbottom
                    // When a layer's bottom faces have no area, the first layer's bottom areas are
                    // used instead. For example, (3 + 3) × 0.5 × 0.2 = 0.6.
                    if (layerVolume == 0)
                    {
                        layerVolume = polygonAreaCollection[0] + polygonAreaCollection[1];
                        layerVolume = layerVolume * 0.5 * wallThick;
                    }
                }

                vol += layerVolume;
            }
            return vol;
        }

        #endregion 

        //Methode zum Ausgeben der Detailinformationen
        public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
        {
            AnyBaseInformation detInf = new AnyBaseInformation();
            detInf.FeatureList.Add(Type.Name);
            detInf.FeatureList.Add(NumberedName);
            detInf.FeatureList.Add(WallTypeDescription); //Wandtype
            detInf.FeatureList.Add(CreateUnitFromValue(length, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(height, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(depth, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(area, UnitType.Area, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(volume, UnitType.Volume, AddUnit));
            detInf.FeatureList.AddRange(LayerInfo.FeatureList);
            detInfList.Add(detInf);
        }

        #endregion

        #region IQuantityNode-Member

        public override string  LengthExpression               { get { return ResourceHelper.GetString("strAxisLength");  } }
        public override string  DepthExpression                { get { return ResourceHelper.GetString("strThickness");}      }
        public override string ElementName
        {
            get
            {
                // Numbering is applied only to walls with no object name that are in the wall GUID
                // list. This updates the wall's PosName and PosNumber as a side effect.
                if (wall.Props.ObjectName == String.Empty && QuantitySurvey.WallGuidList.Contains(wall.ObjectGuid))
                {
                    var wallIndex = QuantitySurvey.WallGuidList.IndexOf(wall.ObjectGuid);

                    string newnum = (wallIndex < 0) ? string.Empty : (1 + wallIndex).ToString("");

                    if (wallIndex >= 0)
                    {
                        wall.PosName = GetName(wall) + " " + newnum;
                        wall.PosNumber = wallIndex;
                    }
                }

                return wall.PosName;
            }
        }

        /// <summary>
        /// Always returns 0, whatever area type is asked for.
        /// </summary>
        public double GetArea(WallAreaType areaType) { return 0.0; }

        /// <summary>
        /// The order is length, thickness, height.
        /// </summary>
        public Vector3 GetDimensions()
        { return new Vector3(wall.Length, wall.Thickness, wall.Height); }

        #endregion

        #region wall information

        /// <summary>
        /// Calculates the complete information about the wall layers and writes it into the element info list and the layer information
        /// </summary>
        /// <param name="wall">The wall which wall informations must create</param>
        internal void AppendLayerInfo(BaseWall wall)
        {
            // Writes one material line per layer to the element info. It also rebuilds LayerInfo
            // as consecutive eight-feature blocks, each starting with "wallLayer", which
            // SplitWallLayers depends on.
            int layerCount = wall.LayoutProps.Layers.Count;
            showElementInfoList.Add(wall.ItemDescription);
            if (layerCount <= 0)
            {
                // cleared here too, so the export row does not carry the previous wall's layers
                LayerInfo.FeatureList.Clear();
                return; //cancel this method
            }

            List<double> polygonAreaCollection = new List<double>();
            for (int layerIdx = 0; layerIdx < layerCount; ++layerIdx)
            {
                //--- wallBottomFront
                Poly3ExList floorEdgePoly = wall.GetWallSideFacePolys(0, layerIdx, false, false);
                if (floorEdgePoly != null)
                {
                    polygonAreaCollection.Add(floorEdgePoly.Area);
                }
                else
                {
                    polygonAreaCollection.Add(0);
                }
                //--- wallBottomRear
                floorEdgePoly = wall.GetWallSideFacePolys(2, layerIdx, false, false);
                if (floorEdgePoly != null)
                {
                    polygonAreaCollection.Add(floorEdgePoly.Area);
                }
                else
                {
                    polygonAreaCollection.Add(0);
                }
            }

            //--- for each layer calculating his volume
            AppendElementInfo(ResourceHelper.GetString("strMaterial"), "");
            //show the volume information in Build-up

            //---- clear the list to avoid doubles
            LayerInfo.FeatureList.Clear();
            // The per-layer volume here must match CalculateLayerVolume. Both methods repeat the
            // same index and fallback rules.
            for (int layerIdx = 0; layerIdx < layerCount; ++layerIdx)
            {
                //------- automatische Speicherung der Informationen
                AnyBaseInformation detInf = new AnyBaseInformation();

                BaseLayer layer = wall.LayoutProps.Layers[layerIdx];
                IAECMaterial mat = wall.LayoutProps.Layers[layerIdx].Material;
                double wallThickness = wall.LayoutProps.Layers[layerIdx].Width;

                // Auf jeder Sicht die Fläche mit der Wandstärke multipliziren und dann die einzelne        
                // Schicht-Volumen addieren -> ergibt das Layer-Volumen und dann alle Layer-Volumen aufaddieren.
                double layerVolume = wall.GetVolume();

                //Zwischendecken werden nur mit der Höhe berechnet, nicht der gesamte Achslänge. Ergo, werden Wände wo vielzählige teilweise Z.B.: 1,3 M hoch sind berechnet.
                if (layerCount != 1 && layerIdx > 0)
                {
                    int BotIdx1 = (2 * layerIdx);
                    int BotIdx2 = BotIdx1 + 1;
                    layerVolume = (polygonAreaCollection[BotIdx1] + polygonAreaCollection[BotIdx2]) * 0.5 * wallThickness; //vbottom
                    if (layerVolume == 0)
                    {
                        layerVolume = polygonAreaCollection[0] + polygonAreaCollection[1];
                        layerVolume = layerVolume * 0.5 * wallThickness;
                    }
                }

                //Build-up header information
                //---- Layer Name information
                string strA = layer.Name + " / ";
                //---- Material Name information
                strA += mat.Name;
                //Thickness
                strA = strA + " (" + ResourceHelper.GetString("strThickness") + " = " + CreateUnitFromValue(wallThickness, UnitType.Length, AddUnit);
                //volume
                strA += " / ";
                strA = strA + ResourceHelper.GetString("strVolume") + " = " + CreateUnitFromValue(layerVolume, UnitType.Volume, AddUnit);
                strA += ")";
                AppendElementInfo("", strA);

                // The block must be exactly eight features long, starting with this marker, or
                // QuantityLayerSplitter.SplitWallLayers cuts the blocks at the wrong places.
                detInf.FeatureList.Add("wallLayer");
                detInf.FeatureList.Add(layer.Name);
                detInf.FeatureList.Add(mat.Name);
                detInf.FeatureList.Add(CreateUnitFromValue(length, UnitType.Length, AddUnit));
                detInf.FeatureList.Add(CreateUnitFromValue(height, UnitType.Length, AddUnit));
                detInf.FeatureList.Add(CreateUnitFromValue(wallThickness, UnitType.Length, AddUnit));
                detInf.FeatureList.Add(CreateUnitFromValue(area, UnitType.Area, AddUnit));
                detInf.FeatureList.Add(CreateUnitFromValue(layerVolume, UnitType.Volume, AddUnit));

                LayerInfo.FeatureList.AddRange(detInf.FeatureList);
            }
        }

        #endregion

    }
}
