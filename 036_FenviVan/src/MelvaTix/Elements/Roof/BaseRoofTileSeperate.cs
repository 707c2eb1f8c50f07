/*
 * Manages a roof element that draws tile separation lines across the roof surfaces of one crease.
 * ConstructSolidGeometry places one axis per layer distance in the crease's local frame, clips
 * each axis against every surface of the crease, and stores the clipped pieces as world-space
 * lines. Insert2DRep and Insert3DRep draw those lines, and the 3D group node is cached until the
 * next rebuild. The static CreateAndInsert methods show the property dialog on a temporary
 * element. On OK, RefreshTile keeps a single tile per crease, either updating the existing one or
 * creating and inserting a new one.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using FenviVan.MelvaTix.GeoTools;
using FenviVan.MelvaTix.Tools;
using Torvolio.CyGUI.Base;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class BaseRoofTileSeperate : AECElement, IAECTreeElement, ISerializable, ICloneable
    {
        /// <summary>
        /// The properties object is stored in objectProps, and TileProperties later looks it up by
        /// type.
        /// </summary>
        public BaseRoofTileSeperate(Document doc, BaseRoofSurface surface, RoofTileSeperateProperties props) : base(doc)
        {
            objectProps.Add(props);
        }

        /// <summary>
        /// Scene group node built by Insert3DRep. LockDispose stays true while this element owns
        /// the node, and it is reset to false just before every DisposeSceneNode call.
        /// </summary>
        private ISceneNode node3D = null;

        /// <summary>
        /// World-space separation lines, refilled by ConstructSolidGeometry. When the list is
        /// empty, both Insert methods draw nothing.
        /// </summary>
        private Line3List lineList3 = new Line3List();

        #region Copy constructor

        /// <summary>
        /// Only the line list is cloned. node3D starts as null on the copy, so the copy builds its
        /// own scene node the first time it is shown.
        /// </summary>
        public BaseRoofTileSeperate(BaseRoofTileSeperate src) : base(src)
        {
            if (src.lineList3 != null)
            {
                this.lineList3 = src.lineList3.Clone() as Line3List;
            }
        }

        #endregion Copy constructor

        public BaseRoofTileSeperate(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        public override object Clone()
        {
            // The new Guid makes the clone a separate object.
            return new BaseRoofTileSeperate(this) { objectGuid = Guid.NewGuid() };
        }

        public override object CloneUndo()
        {
            // The undo copy keeps the same Guid, so it still refers to this object.
            return new BaseRoofTileSeperate(this);
        }

        public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
        {
            args.PageDialog.Text = ResourceHelper.GetString("strRoofTileSeperate");

            System.Collections.IList pages = AddDialogPages(args);

            // All three dialog event types are switched off for this element's dialog.
            args.PageDialog.DataEventHandling = PageEventHandlingType.None;
            args.PageDialog.DefaultsEventHandling = PageEventHandlingType.None;
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;

            return pages;
        }

        public override bool ApplyDataToObject(CyDialogData data, CyDialogChangeEventArgs eventArgs)
        {
            return base.ApplyDataToObject(data, eventArgs);
        }

        public override bool ApplyDataToObject(System.Collections.IList dataObjects, CyDialogChangeEventArgs eventArgs)
        {
            return base.ApplyDataToObject(dataObjects,eventArgs);
        }

        private void RemoveRoofObject(AECElement a)
        {
            // Exceptions from removing the element from the views are logged with their stack
            // trace and are not rethrown.
            try
            {
                this.Document.ViewManRemove(a, true);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        internal void RebuildTile()
        {

        }

        /// <summary>
        /// Returns the enclosing roof shape only when the parent crease has at least one
        /// BaseRoofDragg anywhere below it, since the search is recursive. Otherwise, or when there
        /// is no crease or shape parent, it returns null.
        /// </summary>
        private BaseRoofShape GetParentRoofShape()
        {
            BaseRoofCrease br = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            if (br != null)
            {
                if (br.FindChildren(typeof(BaseRoofDragg), true).Count > 0)
                {
                    BaseRoofShape rs = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                    if (rs != null)
                    {
                        return rs;
                    }
                }
            }
            return null;
        }

        protected override void InitializeUpdateUndo()
        {
            BaseRoofShape rs = GetParentRoofShape();
            // When such a roof shape exists, the undo entry records the whole shape instead of
            // this element alone, so undo restores the shape that holds the dragg.
            if (rs != null && objectDocument != null && objectDocument.DocUndoManager != null)
            {
                string strUndo = ResourceHelper.GetString("strChangeRoofDragg");

                objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.UTUpdateObjects, strUndo);
                objectDocument.DocUndoManager.AddElement(rs);
                return;
            }
            base.InitializeUpdateUndo();
        }

        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                base.UpdateModified(eventArgs);
                // Geometry is rebuilt only for modifications that carry no specific description.
                if (eventArgs.Description == BaseObjectEventDescription.None)
                {
                    BaseRoofShape br = GetParentRoofShape();
                    if (br != null)
                    {
                        // enable / disable drag hole
                        if (br.FindChildren(typeof(BaseRoofDragg), true).Count > 0)
                        {
                            br.ReplaceRoofInDocument(true);
                        }
                        else
                        {
                            br.ReplaceRoofInDocument(false);
                        }
                    }
                    else
                    {
                        // With no dragg-bearing roof shape above, only this tile's own lines are
                        // recomputed.
                        this.ConstructSolidGeometry();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    if (node3D != null)
                    {
                        node3D.LockDispose = false;
                        SceneManager.DisposeSceneNode(node3D);
                        node3D = null;
                    }
                }
            }
            finally
            {
                // Base disposal runs even if releasing the scene node throws.
                base.Dispose(disposing);
            }
        }
        #region IAECTreeElement Members

        public virtual void RebuildTree(AECElement sender, object data)
        {
        }

        public RoofTileSeperateProperties TileProperties 
        { 
            get => objectProps.GetTypedObject(typeof(RoofTileSeperateProperties)) as RoofTileSeperateProperties;
        }

        #endregion

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (this.lineList3.Count<1)
            {
                return;
            }
            // The lines appear only in a top view, drawn with default line properties, selectable
            // and visible.
            if (viewMan != null && viewMan is ViewManTopView)
            {
                foreach (Line3 line in this.lineList3)
                {
                    viewMan.InsertLineSegment(this, line.p1, line.p2, new LineProperties(), V2DObjectBehaviorFlags.IsSelectable | V2DObjectBehaviorFlags.Visible);
                }
            }
        }
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            if (lineList3.Count < 1)
            {
                return;
            }
            // The node is built only once per rebuild; ConstructSolidGeometry empties the lines and
            // releases the node, so later line changes get a fresh node.
            if (node3D == null)
            {
                node3D = SceneManager.CreateGroupNode();

                // Giving the node the object's Guid lets a pick on the node map back to this
                // element.
                node3D.GUID = this.ObjectGuid;
                node3D.LockDispose = true;
                node3D.Selectable = true;

                foreach(Line3 line in this.lineList3)
                {
                    ColoredLine3 col_line = new ColoredLine3();
                    
                    col_line.Color = new Color4(0, 0, 0);

                    col_line.Line.p1.CopyValuesFrom(line.p1);
                    col_line.Line.p2.CopyValuesFrom(line.p2);

                    // The selection state is captured when the node is built. It is not updated
                    // afterwards until the node is rebuilt.
                    col_line.Selected = this.IsSelected;
                    col_line.ParentNode = node3D;
                    node3D.Lines3D.Add(col_line);

                }
                
                viewMan.InsertVisualizationObject(this, node3D);
            }
        }

        #region Construct Geometry และ Optimize

        public override void ConstructSolidGeometry()
        {
            try
            {
                // The old visualization, solid geometry, scene node and lines are all cleared
                // first. A failure later in the method therefore leaves the tile empty rather than
                // showing stale lines.
                if (this.visualizationObject != null)
                {
                    this.DisposeVisualizationObject(false);
                }
                this.ClearSolidGeometry();
                if (node3D != null)
                {
                    node3D.LockDispose = false;
                    SceneManager.DisposeSceneNode(node3D);
                    node3D = null;
                }
                this.lineList3.Clear();
                //Crease Parent
                BaseRoofCrease creaseParent = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                // The tile uses the crease's global matrix. mClip is its inverse, so each surface
                // is fetched in crease-local coordinates, where the axes are easy to place.
                this.Transformation.Matrix = new Matrix4(creaseParent.GetGlobalMatrix());
                Matrix34 mClip = this.Transformation.InverseMatrix.GetMatrix34();

                //----------------------------- Line Section--------------------------//
                
                //List for Surface SubElement
                BaseObjectCollList surfaces = creaseParent.FindChildren(typeof(BaseRoofSurface), false);
                // A crease with no direct surface children throws. The catch below logs it, and
                // the tile stays without lines.
                if (surfaces.Count < 1)
                {
                    throw (new Exception("can't find surfaces under this crease"));
                }
                ((RoofTileSeperateProperties)this.TileProperties).InitLayerDistances(surfaces[0] as BaseRoofSurface);
                foreach (BaseObject bo in surfaces)
                {
                    BaseRoofSurface brs = (BaseRoofSurface)bo;
                    DoubleCollection dists = TileProperties.GetAxisDists();
                    if (brs == null)
                    {
                        return;
                    }
                    CyRoofSurface rs = brs.GetRoofSurface(mClip);
                    if (rs != null)
                    {
                        

                        RayXYZArray axis = new RayXYZArray();

                        // Builds one ray per distance. Only the first value differs between rays,
                        // so distances such as 0.3 and 0.6 give two parallel rays per surface.
                        for(int i = 0; i < dists.Count; i++)
                        {
                            axis.Add(new RayXYZ(dists[i].Value, 0, 0, 0, 1, 0, null));
                        }
                        Matrix4 m4 = Transformation.Matrix;

                        // The clipped list may hold more or fewer rays than the input. Each
                        // clipped ray becomes one line whose ends are mapped back to world space
                        // with m4.
                        RayXYZArray clippedAxis = AxisClipping.ClippAxisList(axis, rs);
                        if (clippedAxis != null)
                        {
                            foreach(RayXYZ ray in clippedAxis.Rays)
                            {
                                lineList3.Add(new Line3(m4 * ray.Org, m4 * ray.End));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        #endregion

        #region Erstellung der Gruppen

        /// <summary>
        /// Keeps one tile per crease. Only direct children are searched, and when a tile exists the
        /// first one found is updated in place instead of adding another.
        /// </summary>
        private static void RefreshTile(ToolMulti3D theTool, BaseRoofSurface surface, RoofTileSeperateProperties props)
        {
            try
            {
                Document doc = theTool.Document;
                BFoil foil = theTool.FoilRef;
                string strUndo = theTool.UndoTextRef;

                BaseRoofCrease crease_parent = surface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                if (crease_parent == null)
                {
                    return;
                }
                BaseObjectCollList list = crease_parent.FindChildren(typeof(BaseRoofTileSeperate), false);
                if (list.Count > 0)
                {
                    BaseRoofTileSeperate tile = list[0] as BaseRoofTileSeperate;
                    // The tile is removed from the views before its properties are copied and its
                    // geometry rebuilt, then inserted again so the views show the new lines.
                    doc.ViewManRemove(tile, true);
                    tile.TileProperties.CopyValuesFrom(props);
                    tile.ConstructSolidGeometry();
                    doc.ViewManInsert(tile, true);
                } 
                else
                {
                    BaseRoofTileSeperate new_tile = new BaseRoofTileSeperate(doc, surface, props);
                    crease_parent.AddChildElement(new_tile, false);
                    // The matrix is set before ConstructSolidGeometry. That method sets it again
                    // from the same crease matrix.
                    new_tile.Transformation.Matrix = new Matrix4(crease_parent.GetGlobalMatrix());
                    new_tile.ConstructSolidGeometry();
                    doc.ViewManInsert(new_tile, true);
                }                
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
        }

        public static void CreateAndInsert(ToolMulti3D theTool, BaseRoofSurface surface, RoofTileSeperateProperties properties)
        {
            try
            {
                Document doc = theTool.Document;
                BFoil foil = theTool.FoilRef;
                string strUndo = theTool.UndoTextRef;

                // The caller's properties are cloned so that edits in the dialog do not change
                // them. The layer distances are then initialized for the chosen surface.
                RoofTileSeperateProperties rop = properties.Clone() as RoofTileSeperateProperties;
                rop.InitLayerDistances(surface);

                BaseRoofTileSeperate obj = new BaseRoofTileSeperate(doc, surface, rop);

                if (obj != null)
                {
                    if (DialogResult.OK == obj.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window))
                    {
                        // The dialog element is only a carrier for the edited properties.
                        // RefreshTile applies them to the crease's real tile.
                        RefreshTile(theTool, surface, obj.TileProperties);
                    }
                    else
                    {
                        obj.Dispose();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Applies the edited properties to every surface of the surrounding roof shape, searched
        /// recursively. Several surfaces under the same crease refresh the same tile, so that tile
        /// is rebuilt once per such surface.
        /// </summary>
        public static void CreateAndInsertOnRoof(ToolMulti3D theTool, BaseRoofSurface surface, RoofTileSeperateProperties properties)
        {
            bool disable = false;
            Document doc = theTool.Document;
            try
            {
                BFoil foil = theTool.FoilRef;
                string strUndo = theTool.UndoTextRef;

                RoofTileSeperateProperties rop = properties.Clone() as RoofTileSeperateProperties;
                rop.InitLayerDistances(surface);

                BaseRoofTileSeperate obj = new BaseRoofTileSeperate(doc, surface, rop);

                if (obj != null)
                {
                    if (DialogResult.OK == obj.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window))
                    {
                        // 3D views are disabled during the bulk update. The finally block enables
                        // them again only if this call is the one that disabled them, including
                        // after the early return below.
                        disable = doc.DisableAllViewMans(ViewManEnableToggleFlags.All3D);

                        BaseRoofShape roofShape = surface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        if (roofShape == null)
                        {
                            return;
                        }

                        // One undo entry records the roof shape before any tile changes, so a
                        // single undo reverts all surfaces.
                        doc.DocUndoManager.OpenEntry(UndoManager.UndoType.UTUpdateObjects, strUndo);
                        doc.DocUndoManager.AddElement(roofShape);
                        doc.DocUndoManager.CloseEntry();

                        // The whole roof tree is taken out of the document while the tiles change,
                        // then inserted again on the tool's foil.
                        roofShape.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                        foreach (BaseObject bo in roofShape.FindChildren(typeof(BaseRoofSurface), true))
                        {
                            BaseRoofSurface brs = (BaseRoofSurface)bo;

                            RefreshTile(theTool, brs, obj.TileProperties);
                        }

                        roofShape.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
                    }
                    else
                    {
                        obj.Dispose();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
            finally
            {
                if (doc != null & disable)
                {
                    doc.EnableAllViewMans(true);
                }
            }
        }

        #endregion

        public override bool IsMutableBy(Modifications modification)
        {
            // Only transform modifications are accepted. Every other kind of modification returns
            // false.
            if (FlagSet.AnyFlagsSet(modification, Modifications.TransformMask))
            {
                return true;
            }
            return false;
        }
    }
}
