/*
 * Builds the 3D scene nodes and the 2D replacement drawing for one module row of a flat-roof
 * plant. RebuildVisuObject reads the parent area's GenericFlatProperties and GenericFlatGrid. It
 * then takes the row's edge lines, stand points and axis lines, which GenericFlatGrid.Compute
 * stores in the GridRow. From these it adds stand solids, one cloned module per field marked
 * PlaceModule, and profile solids through AddProfileSolids. Stand, module and profile geometry
 * each follow one of two branches chosen by IsNewVersion; everything is built in grid-local
 * coordinates and moved to world space at the end.
 */
using System;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
    /// <summary>
    /// Represents one module row of a generic flat roof plant.
    /// </summary>
    [Serializable()]
    public class GenericFlatElement : FlatRoofElementBase
    {
        /// <summary>
        /// Module outline template shared by all instances; RebuildVisuObject clones it once per
        /// placed module and transforms only the clone.
        /// </summary>
        internal static V2DObjectList moduleReplacement2D;

        /// <summary>
        /// Shared text cache, emptied by ResetStatics together with cachedText2 and the 2D
        /// template.
        /// </summary>
        internal static string cachedText1 = "";

        internal static string cachedText2 = "";

        /// <summary>Number of drawable nodes of the module last loaded into cachedText2.</summary>
        internal static int SolarModuleFileRenderCount;

        /// <summary>
        /// Creates instance of GenericFlatElement.
        /// </summary>
        public GenericFlatElement(Document doc, SolarModulRowProperties props)
          : base(doc, props)
        {
        }

        /// <summary>
        /// Creates instance of GenericFlatElement.
        /// </summary>
        public GenericFlatElement(GenericFlatElement source) : base((SolarModulRowElement)source)
        {
        }

        /// <summary>
        /// Deserialization.
        /// </summary>
        public GenericFlatElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }

        #region BaseObject Methods

        /// <summary>
        /// clone
        /// </summary>
        public override object Clone()
        {
            // A fresh guid gives the copy its own identity; CloneUndo skips this step.
            return new GenericFlatElement(this)
            {
                objectGuid = System.Guid.NewGuid()
            };
        }

        public override object CloneUndo()
        {
            return new GenericFlatElement(this);
        }

        /// <summary>
        /// Gets the type name.
        /// </summary>
        public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
        {
            // Any case other than Genitive and Plural falls through to the singular name.
            switch (nameCase)
            {
                case Torvolio.CyGUI.Base.TypeNameCase.Genitive:
                    return Resources.Strings.strGenericFlatRoofGenitive;
                case Torvolio.CyGUI.Base.TypeNameCase.Plural:
                    return Resources.Strings.strGenericFlatRoofPlural;
                default:
                    return Resources.Strings.strGenericFlatRoofSingular;
            }
        }
        #endregion

        internal static void ResetStatics()
        {
            cachedText1 = "";
            cachedText2 = "";
            moduleReplacement2D = null;
        }

        /// <summary>
        /// Looks only at the first document view whose view manager is a ViewMan3D; with no
        /// document or no 3D view the sub-type counts as visible, so profiles are still built.
        /// </summary>
        private bool IsSubTypeVisible(int kind)
        {
            ViewMan3D viewMan3D = null;
            if (objectDocument != null)
            {
                foreach (IView view in objectDocument.Views)
                {
                    viewMan3D = (view.ViewMap.ViewMan as ViewMan3D);
                    if (viewMan3D != null)
                    {
                        break;
                    }
                }
            }
            return viewMan3D == null || viewMan3D.ViewVisibilities.IsObjectSubTypeVisible(this, kind);
        }

        private void AddProfileSolids(GenericFlatProperties props, GridFlex grid, Line3[] axisCoords)
        {
            // Adds one profile solid per axis line in the new version, or two per line in the old
            // one, skipping any that CreateProfileSolid returns as null; nothing is added without
            // lines, properties, a visualization object, or when sub-type 1 is hidden.
            if (axisCoords == null)
            {
                return;
            }
            
            if (props == null || visualizationObject == null)
            {
                return;
            }
            if (!IsSubTypeVisible(1))
            {
                return;
            }
            double angle = 0.0;
            SolidCollList solidCollList = new SolidCollList();
            // Half the profile height and width, used in the old branch as the offset of the lower
            // profile from the axis line.
            Vector3 vector = new Vector3(0.0, props.ProfileHeightH / 2.0, props.ProfileWidthH / 2.0);
            if (!props.IsNewVersion)
            {
                // Cross-section angle of (90° - ModuleSlope) in radians, e.g. a slope of 30° gives
                // 60° ≈ 1.047; the new branch keeps 0.
                angle = -(props.ModuleSlope - 90.0) * 3.1415926535897931 / 180.0;
                // Tilts both offsets by the module slope about X, so coord3 lies AxisDistance
                // beyond the half profile height along the tilted Y.
                Matrix34 matrix = Matrix34.RotationX(-props.ModuleSlope * 3.1415926535897931 / 180.0);
                Vector3 coord = new Vector3(0.0, vector.y + props.AxisDistance, 0.0);
                Vector3 coord2 = matrix.MultNormalNotNormalize(vector);
                Vector3 coord3 = matrix.MultNormalNotNormalize(coord);
                Line3[] axisLines = axisCoords;
                for (int i = 0; i < axisLines.Length; i++)
                {
                    Line3List line3List = new Line3List();
                    Line3 line = axisLines[i];
                    Vector3 direction = line.p2 - line.p1;
                    // Each axis line is lifted to StandHeight1 and shifted by the tilted offset;
                    // the second line sits coord3 further on, and both keep the axis direction and
                    // length.
                    Vector3 value = new Vector3(line.p1.x, line.p1.y, props.StandHeight1) + coord2;
                    Vector3 vector2 = value + direction;
                    Vector3 value2 = value + coord3;
                    Vector3 end2 = value2 + direction;
                    Line3 item = new Line3(value, vector2);
                    Line3 item2 = new Line3(value2, end2);
                    line3List.Add(item);
                    line3List.Add(item2);
                    foreach (Line3 item3 in line3List)
                    {
                        Solid solid = props.CreateProfileSolid(item3, angle, false);
                        if (solid != null)
                        {
                            solidCollList.Add(solid);
                        }
                    }
                }
            }
            else
            {
                for (int j = 0; j < axisCoords.Length; j++)
                {
                    Line3 axisCoord = axisCoords[j];
                    // New branch: one profile per edge line, with the last flag set only for the
                    // second line (index 1).
                    Solid solid2 = props.CreateProfileSolid(axisCoord, angle, j == 1 && props.IsNewVersion);
                    if (solid2 != null)
                    {
                        solidCollList.Add(solid2);
                    }
                }
            }
            // Solids are collected first and turned into scene nodes with the element's materials
            // only after every line is processed.
            foreach (Solid item4 in solidCollList)
            {
                ISceneNode sceneNode = item4.VisualizationObject(visualizationMaterials);
                visualizationObject.AddChild(sceneNode);
            }
        }

        /// <summary>
        /// Rebuilds visualization object and 2D replacement
        /// </summary>
        protected override void RebuildVisuObject()
        {
            SolarModulRowProperties rowProps = this.RowProps;
            if (rowProps == null) return;
            if (visualizationObject == null) return;
            // Builds only into an empty visualization object; if children already exist this
            // returns and keeps them, so callers must clear it to force a rebuild.
            if (visualizationObject.ChildCount > 0) return;
            BaseSolarArea parentAreaElement = ParentAreaElement;
            if (parentAreaElement == null) return;
            SolarAreaProperties props = parentAreaElement.Props;
            if (props == null) return;
            GenericFlatProperties genericFlatProperties = parentAreaElement.IPlantProperties as GenericFlatProperties;
            if (genericFlatProperties == null) return;
            GenericFlatGrid gridFlex = props.Grid as GenericFlatGrid;
            if (gridFlex == null) return;
            // The 2D replacement is cleared before the field-count checks, so an empty grid leaves
            // it empty.
            replacement2D.Clear();
            int fieldCountX = gridFlex.FieldCountX;
            int fieldCountY = gridFlex.FieldCountY;
            if (fieldCountX == 0 || fieldCountY == 0) return;
            // A row index past the last grid row builds nothing further.
            if (rowProps.RowIndex >= fieldCountY) return;
            GridRow gridRow = gridFlex.GridRows[rowProps.RowIndex];
            // Reset so the count covers only this rebuild; the new branch adds two per stand pair.
            gridRow.StandProfilesCount = 0;
            BaseRoofPanelProperties panelProperties = genericFlatProperties;
            
            // New version: stands are laid along the row's first edge line, one pair per grid step
            // SizeX, without using GridRow.StandCoords.
            if (genericFlatProperties.IsNewVersion)
            {
                Line3[] edgeLines = gridRow.EdgeAxisCoords;
                double length = edgeLines[0].Length;
                double y = edgeLines[0].p1.y;
                double y2 = edgeLines[1].p1.y;
                double x = edgeLines[0].p1.x;
                // num9 is the module extent up the slope and num10 its extent along the row;
                // vertical orientation swaps Width and Height.
                double num9 = (genericFlatProperties.ModuleOrientation == eModulOrientation.vertical) ? panelProperties.Height : panelProperties.Width;
                double num10 = (genericFlatProperties.ModuleOrientation == eModulOrientation.vertical) ? panelProperties.Width : panelProperties.Height;
                // The 1e-5 tolerance keeps a last step when rounding leaves length just under
                // SizeX; e.g. length 5.0 and SizeX 1.7 run twice (5.0, 3.3) and give
                // StandProfilesCount 4.
                while (length >= gridFlex.SizeX - 0.00001)
                {
                    double profileWidthH = genericFlatProperties.ProfileWidthH;
                    double profileHeightH = genericFlatProperties.ProfileHeightH;
                    Solid solid = new Torvolio.CySolid.Solid();
                    // Negative half ModuleDistance, so subtracting it moves the stands right by
                    // half the module gap.
                    double standOffsetX = -genericFlatProperties.ModuleDistance / 2;
                    solid.Box(new Vector3(profileWidthH, profileHeightH, genericFlatProperties.StandHeight1));
                    // The upright box profile is tilted by ParentSlope about X, then placed at the
                    // first edge line's y plus half a profile height and raised by ProfileHeightH.
                    solid.Rotate(new Vector3(), Torvolio.CyMath.Vector3.unitX, -genericFlatProperties.ParentSlope);
                    solid.Translate(x - standOffsetX, y + profileHeightH / 2.0, genericFlatProperties.ProfileHeightH);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                    // Moving the same solid along x by num10 minus one profile height gives the
                    // second stand at the far end of the module.
                    solid.Translate(num10 - profileHeightH, 0.0, 0.0);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                    double height = genericFlatProperties.StandHeight2;
                    // Slanted stand: a line at height StandHeight2 and length num9 is turned by
                    // -ModuleSlope around its start. Its crossing with x = profileHeightH, stored
                    // in vector, gives the lower top corner. The quadrilateral in the YZ plane is
                    // then swept profileHeightH along X.
                    Poly3 polygon = new Poly3();
                    var line2 = new Line2(new Vector2(0.0, height), new Vector2(num9, height));
                    line2.Rotate(line2.p1, -Util.DegreesToRadians(genericFlatProperties.ModuleSlope));
                    var vector = new Vector2();
                    line2.IntersectLine(new Line2(new Vector2(profileHeightH, 0.0), new Vector2(profileHeightH, height)), vector);
                    polygon.Points.Add(new Vector3(0.0, 0.0, vector.y));
                    polygon.Points.Add(new Vector3(0.0, profileHeightH, height));
                    polygon.Points.Add(new Vector3(0.0, profileHeightH, 0.0));
                    polygon.Points.Add(new Vector3(0.0, 0.0, 0.0));
                    polygon.Closed = true;
                    polygon.Winding = Util.WindingRule.Negative;
                    Solid solid2 = new Solid();
                    solid2.Sweep(polygon, new Vector3(profileHeightH, 0.0, 0.0));
                    solid = solid2;
                    SolidCollList collection = new SolidCollList
                    {
                        solid2,
                        solid
                    };
                    // Placed like the first pair but at the second edge line's y, then repeated
                    // num10 - profileHeightH further along x.
                    solid.Translate(x - standOffsetX, y2 + profileHeightH / 2.0, genericFlatProperties.ProfileHeightH);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                    solid.Translate(num10 - profileHeightH, 0.0, 0.0);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                    // Advance one grid step; length counts down what is left of the edge line.
                    length -= gridFlex.SizeX;
                    x += gridFlex.SizeX;
                    gridRow.StandProfilesCount += 2;
                }
            }
            else
            {
                // Old version: one cloned stand node per point in GridRow.StandCoords, raised by
                // half its bounding-box height.
                for (int standIndex = 0; standIndex < gridRow.StandCoords.Length; standIndex++)
                {
                    Vector2 standCoord = gridRow.StandCoords[standIndex];
                    if (!genericFlatProperties.IsNewVersion)
                    {
                        ISceneNode sceneNode = (ISceneNode)((ICloneable)genericFlatProperties.NodeStand).Clone();
                        sceneNode.LocalTransform.Move(standCoord.x, standCoord.y, 0.5 * sceneNode.WorldBounds.BoxHeight);
                        visualizationObject.AddChild(sceneNode);
                        continue;
                    }

                    double profileWidthH = genericFlatProperties.ProfileWidthH;
                    double profileHeightH = genericFlatProperties.ProfileHeightH;
                    standCoord.x = gridRow.StandCoords[standIndex].x;
                    standCoord.y = gridRow.EdgeAxisCoords[0].p1.y;
                    Solid solid = new Torvolio.CySolid.Solid();
                    double standOffsetX = standIndex > 0 ? profileWidthH : profileWidthH / 2.0;
                    solid.Box(new Vector3(profileWidthH, profileHeightH, genericFlatProperties.StandHeight1));
                    solid.Rotate(new Vector3(), Torvolio.CyMath.Vector3.unitX, -genericFlatProperties.ParentSlope);
                    solid.Translate(standCoord.x - standOffsetX, standCoord.y + profileHeightH / 2.0, genericFlatProperties.ProfileHeightH);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                    solid = new Solid();
                    double height = genericFlatProperties.StandHeight2;
                    Poly3 polygon = new Poly3();
                    var line2 = new Line2(new Vector2(0.0, height), new Vector2(panelProperties.Width, height));
                    line2.Rotate(line2.p1, -Util.DegreesToRadians(genericFlatProperties.ModuleSlope));
                    var vector = new Vector2();
                    line2.IntersectLine(new Line2(new Vector2(profileHeightH, 0.0), new Vector2(profileHeightH, height)), vector);
                    polygon.Points.Add(new Vector3(0.0, 0.0, vector.y));
                    polygon.Points.Add(new Vector3(0.0, profileHeightH, height));
                    polygon.Points.Add(new Vector3(0.0, profileHeightH, 0.0));
                    polygon.Points.Add(new Vector3(0.0, 0.0, 0.0));
                    polygon.Closed = true;
                    polygon.Winding = Util.WindingRule.Negative;
                    Solid solid2 = new Solid();
                    solid2.Sweep(polygon, new Vector3(profileHeightH, 0.0, 0.0));
                    solid = solid2;
                    SolidCollList collection = new SolidCollList
                    {
                        solid2,
                        solid
                    };
                    solid.Translate(standCoord.x - standOffsetX, standCoord.y + gridFlex.SizeY - profileHeightH, genericFlatProperties.ProfileHeightH);
                    visualizationObject.AddChild(solid.VisualizationObject(null));
                }
            }

            if (!props.DefaultDirY)
            {
                Torvolio.CyMath.Matrix4.RotationZ(1.5707963267948966);
            }
            // Vertical modules are turned 90° about Z.
            double moduleRotation = 0.0;
            if (genericFlatProperties.ModuleOrientation == eModulOrientation.vertical)
                moduleRotation = 1.5707963267948966;
            // Old version: module height halfway between the two stand heights; new version:
            // StandHeight1 plus half the panel depth, added below.
            double moduleHeight = genericFlatProperties.IsNewVersion ? 0.0 : (genericFlatProperties.StandHeight1 + genericFlatProperties.StandHeight2) / 2.0;
            ISceneNode solarModule = genericFlatProperties.SolarModule;
            // Shared transform for every module: slope about X, orientation about Z and, in the
            // old version only, a lift of half the module's bounding-box height plus
            // ProfileHeightH; the new version uses it only for the 2D outline.
            var matrix4 = Matrix4.Translation(0.0, 0.0, (genericFlatProperties.IsNewVersion) ? 0.0 : (0.5 * solarModule.WorldBounds.BoxHeight + genericFlatProperties.ProfileHeightH)) * Matrix4.RotationZ(moduleRotation) * Matrix4.RotationX(-Util.DegreesToRadians((double)genericFlatProperties.ModuleSlope));
            if (genericFlatProperties.IsNewVersion)
            {
                moduleHeight += genericFlatProperties.StandHeight1 + panelProperties.Depth / 2.0;
            }
            // One module per field of this row marked PlaceModule; other fields get neither a 3D
            // node nor a 2D outline.
            for (int l = 0; l < fieldCountX; l++)
            {
                int index2 = rowProps.RowIndex;
                var field = gridFlex.Fields[l, index2];
                if (!field.PlaceModule)
                {
                    continue;
                }
                Vector2 gridFieldPoint = gridFlex.GetGridFieldPoint(l, index2);
                // Each placed module gets its own copy of the shared 2D template and of the
                // properties' module node.
                V2DObjectList list = (V2DObjectList)((V2DObjectCollList)moduleReplacement2D).Clone();
                solarModule = (ISceneNode)((ICloneable)genericFlatProperties.SolarModule).Clone();
                if (!genericFlatProperties.IsNewVersion)
                {
                    // Old version: one matrix, combining the shared transform with the field
                    // position at moduleHeight, places both the 3D node and its 2D outline.
                    Matrix4 matrix = matrix4 * Matrix4.Translation(gridFieldPoint.x, gridFieldPoint.y, moduleHeight);
                    solarModule.LocalTransform.Transform(matrix);
                    list.Transform(matrix);
                }
                else
                {
                    // New version: the node is lifted half a panel depth and rotated about its own
                    // centre (rayOrigin, with width and height swapped for vertical modules) by
                    // minus the slope and ParentSlope. It is moved to the field point, shifted in
                    // y so its world y equals the field y, and raised by ProfileDepthH +
                    // StandHeight2.
                    Vector3 rayOrigin = new Vector3(genericFlatProperties.ModuleOrientation == eModulOrientation.vertical ? panelProperties.Width / 2.0 : panelProperties.Height / 2.0, genericFlatProperties.ModuleOrientation == eModulOrientation.vertical ? panelProperties.Height / 2.0 : panelProperties.Width / 2.0, 0.0);
                    solarModule.TransformControl.MoveBy(new Torvolio.CyMath.Vector3(0.0, 0.0, panelProperties.Depth / 2));
                    solarModule.TransformControl.Rotate(rayOrigin, Torvolio.CyMath.Vector3.unitX, -Torvolio.CyMath.Util.DegreesToRadians(genericFlatProperties.ModuleSlope) - genericFlatProperties.ParentSlope);
                    solarModule.TransformControl.MoveBy(gridFieldPoint.x, gridFieldPoint.y, 0.0);
                    var value2 = solarModule.GetWorldPosition().y;
                    solarModule.TransformControl.MoveBy(0.0, gridFieldPoint.y - value2, genericFlatProperties.ProfileDepthH + genericFlatProperties.StandHeight2);
                    var matrix5 = matrix4 * Matrix4.Translation(gridFieldPoint.x, gridFieldPoint.y, moduleHeight);
                    // The 2D outline still uses the shared matrix and moduleHeight, not the 3D
                    // node's transform.
                    list.Transform(matrix5);
                }
                foreach (V2DObject item in list)
                {
                    // Assignable fields draw with the module line style, all others with the
                    // system line style.
                    item.LineProps = field.IsAssignable ? props.ModuleLineProps : props.SystemLineProps;
                }
                visualizationObject.AddChild(solarModule);
                replacement2D.AddRange(list);
            }
            // Profiles follow AxisCoords in the old version and the two edge lines in the new one.
            AddProfileSolids(genericFlatProperties, gridFlex, !genericFlatProperties.IsNewVersion ? gridRow.AxisCoords : gridRow.EdgeAxisCoords);
            // The node transform and the 2D outline go from grid-local to world coordinates once,
            // after all children are added.
            visualizationObject.TransformControl.SetTransform(gridFlex.LocalToWorldTransformation);
            replacement2D.Transform(gridFlex.LocalToWorldTransformation);
        }
    }
}
