/*
 * Builds the 3D scene nodes and the 2D plan outline for one module row of a generic flat-roof
 * plant. RebuildVisuObject reads the row's grid, the plant properties and the parent area. It then
 * adds stands or profile posts, one cloned solar module per placed field, and the support profiles
 * through CreateProfileNodes, and finally moves everything into world space with the grid's
 * local-to-world transform. The properties' IsNewVersion flag picks one of two layouts: the older
 * one uses the row's stand coordinates and axis lines, the newer one steps along the row's two
 * edge lines in grid-cell widths. Static fields hold a module outline template shared by all
 * instances; it must be set before a rebuild places modules, and ResetStatics clears it.
 */
using Torvolio.CySolid.Collections;
using Torvolio.CySolid;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.CaltaRa.Elements.RoofPanels;
using System.Runtime.Serialization;
using System;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.Collisions;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.IfcProperties;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Visualizer.SceneNodes;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.IfcProperties;
using Torvolio.CyGUI.Base;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
    /// <summary>
    /// Implementierung des Flachdachmoduls <see cref="GenericFlatStandard"/>
    /// Parameter aus <see cref="GenericFlatProperties "/>
    /// </summary>
    [Serializable]
    public class GenericFlatElement : FlatRoofElementBase
    {
        /// <summary>
        /// Static text slots shared by every instance; ResetStatics sets them back to empty.
        /// </summary>
        internal static string CachedTextA = "";
        internal static string CachedTextB = "";
        /// <summary>
        /// 2D outline of one module, cloned for each placed field in RebuildVisuObject; it must be
        /// non-null whenever a row places a module, and ResetStatics sets it to null.
        /// </summary>
        internal static V2DObjectList ModuleOutlineTemplate;

        /// <inheritdoc/>
        public GenericFlatElement(Document doc, SolarModulRowProperties props) : base(doc, props)
        {
        }

        /// <inheritdoc/>
        public GenericFlatElement(GenericFlatElement source) : base(source) { }

        /// <inheritdoc/>
        public GenericFlatElement(SerializationInfo info, StreamingContext context) : base(info, context) { }

        /// <inheritdoc/>
        public override object Clone()
        {
            // Copy-constructs the element and then gives it a fresh object GUID so the copy counts
            // as a new object; CloneUndo below keeps the source's identity instead.
            GenericFlatElement item = new GenericFlatElement(this);
            item.objectGuid = Guid.NewGuid();
            return item;
        }

        /// <inheritdoc/>
        public override object CloneUndo()
        {
            // Undo snapshot: the copy keeps the source's GUID so it can stand in for the same
            // object.
            GenericFlatElement item = new GenericFlatElement(this);
            return item;
        }

        /// <inheritdoc/>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            string typeName;
            // Plural and genitive get their own resource strings; any other case falls back to the
            // singular.
            switch (nameCase)
            {
                case TypeNameCase.Plural:
                    typeName = Strings.strGenericFlatRoofPlural;
                    break;
                case TypeNameCase.Genitive:
                    typeName = Strings.strGenericFlatRoofGenitive;
                    break;
                default:
                    typeName = Strings.strGenericFlatRoofSingular;
                    break;
            }
            return typeName;
        }

        /// <summary>
        /// Puts the static caches back to their empty state; after this, a rebuild that places
        /// modules needs ModuleOutlineTemplate set again.
        /// </summary>
        internal static void ResetStatics()
        {
            CachedTextA = "";
            CachedTextB = "";
            ModuleOutlineTemplate = null;
        }

        /// <summary>
        /// Asks the first document view whose view manager is a 3D one whether the given sub-type
        /// of this object is visible; with no document or no 3D view the answer is true.
        /// </summary>
        private bool ProfileStandsAreVisible(int subTypeToCheck)
        {
            ViewMan3D viewMan = null;
            if (objectDocument != null)
                foreach (IView view in objectDocument.Views)
                {
                    viewMan = view.ViewMap.ViewMan as ViewMan3D;
                    if (viewMan != null)
                        break;
                }
            if (viewMan == null)
                return true;

            return viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, subTypeToCheck);
        }

        /// <summary>
        /// Adds profile solids along the given lines. In the older layout each axis line yields two
        /// parallel profiles, one at stand height 1 and one offset across the slope by the axis
        /// distance, both tilted by the module slope. In the newer layout each line yields one
        /// profile, and only the line at index 1 gets the extra flag. Nothing is added when lines,
        /// properties or the scene node are missing, or when sub-type 1 is hidden.
        /// </summary>
        private void CreateProfileNodes(GenericFlatProperties props, GridFlex grid, Line3[] lines)
        {
            if (lines == null)
                return;
            if (props == null || visualizationObject == null)
                return;
            if (!ProfileStandsAreVisible(1))
                return;

            // Stays 0 in the newer layout; the older one sets it to the complement of the module
            // slope in radians, e.g. slope 15° gives -(15-90) = 75°, about 1.309.
            var angleV = 0.0;
            var solidCollection = new SolidCollList();
            // Offset from the axis to the profile centre: half the profile height in y and half
            // its width in z, before tilting.
            Vector3 dx = new Vector3(0, props.ProfileHeightH / 2, props.ProfileWidthH / 2);
            if (!props.IsNewVersion)
            {
                angleV = -(props.ModuleSlope - 90)*Math.PI/180;
                var mat34rotX = Matrix34.RotationX(-props.ModuleSlope * Math.PI / 180);
                // The second profile lies half a height plus the axis distance away in y; both
                // offsets are then rotated about x by the module slope so they follow the tilted
                // modules.
                Vector3 dM = new Vector3(0, dx.y + props.AxisDistance, 0);
                dx = mat34rotX.MultNormalNotNormalize(dx);
                dM = mat34rotX.MultNormalNotNormalize(dM);

                foreach (var line in lines)
                {
                    Line3List lineList = new Line3List();
                    Vector3 delta = line.p2 - line.p1;
                    // The axis start is lifted to stand height 1 and shifted by the tilted offset;
                    // the second profile is the same span moved by dM.
                    Vector3 point1 = new Vector3(line.p1.x, line.p1.y, props.StandHeight1) + dx;
                    Vector3 point2 = point1 + delta;
                    Vector3 point3 = point1 + dM;
                    Vector3 point4 = point3 + delta;

                    Line3 Line_1 = new Line3(point1, point2);
                    Line3 Line_2 = new Line3(point3, point4);

                    lineList.Add(Line_1);
                    lineList.Add(Line_2);
                    foreach (var l in lineList)
                    {
                        Solid pSolid;
                        pSolid = props.CreateProfileSolid(l, angleV);
                        if (pSolid != null)
                            solidCollection.Add((pSolid));
                    }
                }
            }
            else{
                for(int i = 0; i < lines.Length;i++){
                    var line = lines[i];
                    var pSolid = props.CreateProfileSolid(line, angleV,  i==1 && props.IsNewVersion);
                    if (pSolid != null)
                        solidCollection.Add(pSolid);
                }
            }
            
                
            // Each collected solid becomes a child scene node drawn with the element's
            // visualization materials.
            foreach (Solid solid in solidCollection)
            {
                var pFootSceneNode = solid.VisualizationObject(visualizationMaterials);
                visualizationObject.AddChild(pFootSceneNode);
            }
        }

        /// <inheritdoc/>
        protected override void RebuildVisuObject()
        {
            SolarModulRowProperties props = this.RowProps;
            // Builds only into an empty scene node; if it already has children, the existing
            // geometry is kept and nothing is redone.
            if (props == null || visualizationObject == null || visualizationObject.ChildCount > 0)
                return;
            BaseSolarArea solarArea = this.ParentAreaElement;
            if (solarArea == null)
                return;
            SolarAreaProperties areaProps = solarArea.Props;
            if (areaProps == null)
                return;
            GenericFlatProperties GenericFlatProps = solarArea.IPlantProperties as GenericFlatProperties;
            if (GenericFlatProps == null)
                return;

            GenericFlatGrid GenericFlatGrid = areaProps.Grid as GenericFlatGrid;

            if (GenericFlatGrid == null)
                return;

            // The 2D outline is rebuilt from scratch, so old entries are dropped first.
            replacement2D.Clear();
            
            int countX = GenericFlatGrid.FieldCountX;
            int countY = GenericFlatGrid.FieldCountY;
            if (countX == 0 || countY == 0)
                return;
            // A row index beyond the grid's row count leaves the element without geometry.
            if (props.RowIndex >= countY)
                return;
            GridRow row = GenericFlatGrid.GridRows[props.RowIndex];
            // The newer layout counts its stand profiles below, so the count restarts at zero on
            // every rebuild.
            row.StandProfilesCount = 0;
            if(GenericFlatProps.IsNewVersion){

                // The row's two edge lines give the start x and the y of the lower and upper
                // profiles; the length of the first line is the run to fill.
                var lines = row.lines;

                var width =  lines[0].Length;

                var y1 = lines[0].p1.y;
                var y2 = lines[1].p1.y;
                var x = lines[0].p1.x;

                // For horizontal modules width and height swap, so the row's extent uses Height
                // there.
                var widthRow = (int)GenericFlatProps.ModuleOrientation == (int)eModOrient.Horizont ? GenericFlatProps.Height : GenericFlatProps.Width;
                var heightRow = (int)GenericFlatProps.ModuleOrientation == (int)eModOrient.Horizont ? GenericFlatProps.Width : GenericFlatProps.Height;  

                // Steps along the row in grid-cell widths. The small tolerance keeps a last cell
                // that rounding left a hair short: a run of 4.9999999 with cells of 1.0 still
                // gives 5 steps.
                while (width >= GenericFlatGrid.SizeX-0.00001){
                    var W = GenericFlatProps.ProfileWidthH;
                    var H = GenericFlatProps.ProfileHeightH;
                    var W_1_2 = (W-H)/2;

                    Solid profileSolid = new Solid();
                    var refVertical = -GenericFlatProps.ModuleDistance/2;
                    // A box of profile width, profile height and stand height 1, tilted by the
                    // parent slope, is placed at the lower line and added twice: once at the cell
                    // start and once shifted by the row's extent less one profile height.
                    profileSolid.Box(new Vector3(W,H,GenericFlatProps.StandHeight1));
                    profileSolid.Rotate(new Vector3(), Vector3.unitX,-GenericFlatProps.ParentSlope);
                    profileSolid.Translate(x - refVertical, y1 + H/2, GenericFlatProps.ProfileHeightH);  
                    visualizationObject.AddChild(profileSolid.VisualizationObject(null));  
                    profileSolid.Translate(heightRow - H, 0, 0); 
                    visualizationObject.AddChild(profileSolid.VisualizationObject(null));
                    
                    var l = GenericFlatProps.StandHeight2;
                    var pr_loc =  new Poly3();

                    var deltax = widthRow;

                    // The top edge of the cross section is a line at stand height 2, tilted down
                    // by the module slope; where it meets the vertical at x = H gives the height
                    // of the section's low corner.
                    var line = new Line2(new Vector2(0,l),new Vector2(deltax,l));

                    line.Rotate(line.p1,-Util.DegreesToRadians(GenericFlatProps.ModuleSlope));
                                        
                    Vector2 vecSrtTrg = new Vector2();
                    line.IntersectLine(new Line2(new Vector2(H,0),new Vector2(H,l)), vecSrtTrg);
                    // Section in the y-z plane with its top at that height at y=0 and at l at y=H,
                    // closed counter-clockwise down to z=0; sweeping it by H along x gives a post
                    // with a sloped top.
                    pr_loc.Points.Add(new Vector3(0,0,vecSrtTrg.y));
                    pr_loc.Points.Add(new Vector3(0,H,l));
                    pr_loc.Points.Add(new Vector3(0,H,0));
                    pr_loc.Points.Add(new Vector3(0,0,0));
                    pr_loc.Closed = true;
                    pr_loc.Winding = Util.WindingRule.CounterClockwise;
                    Solid firstCrossSolid = new Solid();
                    firstCrossSolid.Sweep(pr_loc, new Vector3(H, 0, 0));
                    profileSolid = firstCrossSolid;
                    SolidCollList collSolids = new SolidCollList();
                    collSolids.Add(firstCrossSolid);
                    collSolids.Add(profileSolid);  

                    // The sloped post goes at the upper line and, like the box, is added at the
                    // cell start and again shifted across the row.
                    profileSolid.Translate(x - refVertical, y2 + H/2, GenericFlatProps.ProfileHeightH);  
                    visualizationObject.AddChild(profileSolid.VisualizationObject(null));  
                    profileSolid.Translate(heightRow - H, 0, 0); 
                    visualizationObject.AddChild(profileSolid.VisualizationObject(null));

                    // Moves on by one cell; each step adds two profiles to the row's count.
                    width -=GenericFlatGrid.SizeX; 
                    x += GenericFlatGrid.SizeX;
                    row.StandProfilesCount+=2;  
                }
            }
            else if (row.StandCoords != null)
                for (int i = 0; i < row.StandCoords.Length; i++)
                {
                    var coord = row.StandCoords[i];
                    // Stands
                    ISceneNode pOneStandCopy = (ISceneNode)GenericFlatProps.NodeStand.Clone();
                    // Older layout: one clone of the stand node per stand coordinate, lifted by
                    // half its bounding-box height so that its base rests at z=0.
                    pOneStandCopy.LocalTransform.Move(coord.x, coord.y, 0.5 * pOneStandCopy.WorldBounds.BoxHeight);
                    visualizationObject.AddChild(pOneStandCopy);
                }

            if (!areaProps.DefaultDirY)
            {
                var mat34rotZ = Matrix4.RotationZ(0.5 * Math.PI);
            }

            var angleX = 0.0;
            // Horizontal modules get a quarter turn about z before the slope tilt.
            if ((int)GenericFlatProps.ModuleOrientation == (int)eModOrient.Horizont)
            {
                angleX = 0.5 * Math.PI;
            }

            // Module lift above the grid plane. The older layout uses the mean of the two stand
            // heights; the newer one adds stand height 1 plus half the module depth below.
            var dy = GenericFlatProps.IsNewVersion ? 0 : 0.5 * (GenericFlatProps.StandHeight1 + GenericFlatProps.StandHeight2);
            var pSolar = GenericFlatProps.SolarModule;
            // Local module transform: first a translation (older layout: half the module's box
            // height plus the profile height; newer layout: none), then the rotation about z for
            // orientation, then the slope tilt about x.
            Matrix4 mat_loc = Matrix4.Translation(0, 0, GenericFlatProps.IsNewVersion ? 0 : 0.5 * pSolar.WorldBounds.BoxHeight + GenericFlatProps.ProfileHeightH) 
                                * Matrix4.RotationZ(angleX) 
                                * Matrix4.RotationX(-Util.DegreesToRadians(GenericFlatProps.ModuleSlope));
                                
            if (GenericFlatProps.IsNewVersion){
                dy += GenericFlatProps.StandHeight1 + GenericFlatProps.Depth/2;
            }
            for (int i = 0; i < countX; i++)
            {
                var nY = props.RowIndex;

                // Only fields marked to place a module get a module clone and an outline.
                if (GenericFlatGrid.Fields[i, nY].PlaceModule)
                {
                    var coord = GenericFlatGrid.GetGridFieldPoint(i,nY);
                    // Each field transforms its own copy of the static template, which therefore
                    // must be set here.
                    V2DObjectList v2d_copy = (V2DObjectList)ModuleOutlineTemplate.Clone();
                    pSolar = (ISceneNode)GenericFlatProps.SolarModule.Clone();

                    if (!GenericFlatProps.IsNewVersion)
                    {
                        // Older layout: one combined matrix moves both the 3D clone and its 2D
                        // outline to the field point at height dy.
                        Matrix4 mat1 = mat_loc * Matrix4.Translation(coord.x, coord.y, dy);
                        pSolar.LocalTransform.Transform(mat1);
                        v2d_copy.Transform(mat1);
                    }
                    else
                    {
                        // Newer layout: the pivot is half the module footprint, with width and
                        // height swapped for the orientation.
                        var org = new Vector3(GenericFlatProps.ModuleOrientation == eModOrient.Horizont ? GenericFlatProps.Width / 2 : GenericFlatProps.Height / 2, GenericFlatProps.ModuleOrientation == eModOrient.Horizont ? GenericFlatProps.Height / 2 : GenericFlatProps.Width / 2, 0);
                        // The clone is raised by half its depth, tilted about the pivot by the
                        // module slope plus the parent slope, and moved to the field point. It is
                        // then moved in y by the gap between the field's y and the y it reached,
                        // and lifted by the profile depth plus stand height 2.
                        pSolar.TransformControl.MoveBy(new Vector3(0, 0, GenericFlatProps.Depth / 2));
                        var l = pSolar.GetWorldPosition().z;
                        pSolar.TransformControl.Rotate(org, Vector3.unitX, -Util.DegreesToRadians(GenericFlatProps.ModuleSlope) - GenericFlatProps.ParentSlope);
                        pSolar.TransformControl.MoveBy(coord.x , coord.y, 0);
                        var minY = pSolar.GetWorldPosition().y;
                        pSolar.TransformControl.MoveBy(0, coord.y - minY, GenericFlatProps.ProfileDepthH + GenericFlatProps.StandHeight2);

                        // The 2D outline still uses mat_loc and dy, so in this layout it is placed
                        // separately from the 3D clone.
                        v2d_copy.Transform(mat_loc*Matrix4.Translation(coord.x, coord.y, dy));
                    }

                    // Assignable fields draw with the area's module line style, all other fields
                    // with the system line style.
                    foreach (V2DObject o_V2D in v2d_copy)
                    { o_V2D.LineProps = GenericFlatGrid.Fields[i, props.RowIndex].IsAssignable ? areaProps.ModuleLineProps : areaProps.SystemLineProps; }
            
                    visualizationObject.AddChild(pSolar);
                    replacement2D.AddRange(v2d_copy);
                }
            }
            // Profiles follow the axis lines in the older layout and the edge lines in the newer
            // one.
            CreateProfileNodes(GenericFlatProps, GenericFlatGrid, !GenericFlatProps.IsNewVersion ? row.AxisCoords : row.lines);
            // All children were built in grid-local coordinates; this one transform moves the
            // scene node and the 2D outline into world space.
            visualizationObject.TransformControl.SetTransform(GenericFlatGrid.LocalToWorldTransformation);
            replacement2D.Transform(GenericFlatGrid.LocalToWorldTransformation);

        }
    }
}
